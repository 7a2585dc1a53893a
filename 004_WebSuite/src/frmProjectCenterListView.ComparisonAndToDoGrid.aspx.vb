' Supports the project list page: it computes a per-project profit figure under one of three
' comparison modes, fills and applies a manager filter grid, and binds a paged To-Do grid. The
' refresh, paging and selection handlers all go through fp_GetManagers_filters. That method
' rebuilds the comparison table into fdt_ProjectFlags from Session("comp_table"), then rebinds the
' project grid. fp_CopyprofitTOTempTable later copies those figures onto a project table by ID.
' Queries use IIF syntax when Session("gs_DataProvider") is "JET" and CASE otherwise. State is
' shared through page fields, hidden fields and Session keys such as cnGlobal,
' PROJECTMANAGERS_filters and f_TodoListDt.
Option Explicit On

Imports System
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data.OleDb

Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Web
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared
Partial Public Class ProjectCenter_frmProjectCenterListView
    Inherits System.Web.UI.Page
    '/*
    '   Name:           frmProjectCenterListView
    '   Date Created:   April 05 2010
    '   Purpose:        Contains code for interactions on GUI
    '*/



    Private Sub fp_ComparisonDataTable(ByVal p1 As String)
        ' p1 must be "Profit", "Budget" or "Contract"; for any other value no query text is built
        ' before gf_GetDataTable is called.
        Dim strSQL As String
        Try

            ' Per project, billed value minus cost over joined TimeExpense rows. For an 'EL' row
            ' with TEHours 2, TECostRate 50 and ELMarkUp 10, billed is 100+10=110 and cost is 100,
            ' so it adds 10. Other rows bill TEHours*TEBillRate*WUD and cost aHours*TECostRate.
            ' Rows with TEBill = 0 add no billing but still add cost.
            If p1 = "Profit" Then
                ' Both branches compute the same result; Jet needs nested IIF where other
                ' providers accept CASE.
                If Session.Item("gs_DataProvider").ToUpper() = "JET" Then
                    strSQL += "SELECT MAX(Project.ProjectID) AS ID," & _
                        "SUM(IIF(TimeExpense.TEBill <> 0,IIF(TimeExpense.DataTbl='EL',(TEHours*TECostRate)+(TEHours*TECostRate*ELMarkUp/100),(TEHours*TEBillRate*WUD)),0)) - " & _
                        "SUM(IIF(TimeExpense.DataTbl='EL',(TEHours*TECostRate),aHours*TECostRate)) AS Profit "
                Else
                    strSQL += "SELECT MAX(Project.ProjectID) AS ID," & _
                           "SUM(CASE " & _
                           " WHEN TimeExpense.TEBill <>  0 THEN " & _
                               "CASE  WHEN TimeExpense.DataTbl='EL'THEN " & _
                               " (TEHours*TECostRate)+(TEHours*TECostRate*ELMarkUp/100) " & _
                               "ELSE (TEHours*TEBillRate*WUD) END " & _
                           "ELSE 0 END)" & _
                           "- SUM(CASE " & _
                               " WHEN TimeExpense.DataTbl='EL'" & _
                               " THEN (TEHours*TECostRate) " & _
                               "ELSE (aHours*TECostRate) " & _
                               "END) AS Profit "
                End If
                ' Both joined tables have a ProjectID column, so the filter below replaces its
                ' [ProjectID] token with the qualified name to avoid an ambiguous column.
                strSQL += "FROM TimeExpense INNER JOIN Project ON Project.ProjectID=TimeExpense.ProjectID "
                'sets the Where clause
                If Not (fs_GridWhereClause Is Nothing) Then
                    ' fs_GridWhereClause is expected to carry its own WHERE keyword, since nothing
                    ' else is added before GROUP BY.
                    strSQL += fs_GridWhereClause.Replace("[ProjectID]", If(Session.Item("gs_DataProvider").ToUpper() = "JET", "[Project.ProjectID]", "Project.ProjectID")) + " "
                End If
                strSQL += "GROUP BY Project.ProjectID "
            ElseIf p1 = "Budget" Then
                If Session.Item("gs_DataProvider").ToUpper() = "JET" Then
                    strSQL = "SELECT MAX(p.ID) AS ID, IIF(SUM(p.BudgetService)+SUM(p.BudgetExpense)> 0," & _
                       "(SUM(p.BudgetService)+SUM(p.BudgetExpense))- " & _
                       "(SUM(p.SpentService)+SUM(p.SpentExpense)),0) AS [PROFIT] " & _
                       "FROM "
                Else
                    ' The outer SELECT is only the head here; the derived table p follows after
                    ' FROM.
                    strSQL = "SELECT MAX(p.ID)" & _
                                     " AS ID, CASE WHEN SUM(p.BudgetService)+SUM(p.BudgetExpense) > 0 THEN" & _
                                     " (SUM(p.BudgetService)+SUM(p.BudgetExpense))-" & _
                                     " (SUM(p.SpentService)+SUM(p.SpentExpense)) ELSE 0 END AS [PROFIT]" & _
                                     " FROM "
                End If
                'Sub Service query
                strSQL += "(SELECT MAX(Project.ProjectID) AS ID,SUM(BudgetComparisonByActivity.BudgetedAmount) AS BudgetService,0 AS BudgetExpense,SUM(BudgetComparisonByActivity.SpentAmount) AS SpentService,0 AS SpentExpense " & _
                      "FROM Project LEFT JOIN BudgetComparisonByActivity " & _
                      "ON Project.ProjectID=BudgetComparisonByActivity.ProjectID "

                If Not (fs_GridWhereClause Is Nothing) Then
                    strSQL += fs_GridWhereClause.Replace("[ProjectID]", If(Session.Item("gs_DataProvider").ToUpper() = "JET", "[Project.ProjectID]", "Project.ProjectID")) + " "
                End If
                strSQL += "GROUP BY Project.ProjectID "

                strSQL += "UNION ALL "

                'Sub Expense guery

                strSQL += "SELECT MAX(Project.ProjectID) AS ID,0 AS BudgetService,SUM(BudgetComparisonByExpense.BudgetedAmount) AS BudgetExpense,0 AS SpentService,SUM(BudgetComparisonByExpense.SpentAmount) AS SpentExpense " + _
                "FROM Project LEFT JOIN BudgetComparisonByExpense " + _
                "ON Project.ProjectID=BudgetComparisonByExpense.ProjectID "
                'sets the Where clause
                If Not (fs_GridWhereClause Is Nothing) Then
                    strSQL += fs_GridWhereClause.Replace("[ProjectID]", If(Session.Item("gs_DataProvider").ToUpper() = "JET", "[Project.ProjectID]", "Project.ProjectID")) + " "
                End If
                ' The closing parenthesis ends the derived table that opened after FROM and names
                ' it p; the outer grouping must follow it.
                strSQL += "GROUP BY Project.ProjectID) p "
                strSQL += "GROUP BY p.ID "
            ElseIf p1 = "Contract" Then
                If Session.Item("gs_DataProvider").ToUpper() = "JET" Then
                    ' MAX is used on ProjectConAmt because it is constant within a project but
                    ' must be aggregated under GROUP BY.
                    strSQL = "SELECT MAX(Project.ProjectID) AS [ID],IIF(MAX(Project.ProjectConAmt) > 0,(MAX(Project.ProjectConAmt) - " & _
                       "SUM(IIF(DataTbl='TE',TEHours*TEBillRate,TEHours*TECostRate))),0) AS [PROFIT] "
                Else
                    strSQL = "SELECT MAX(Project.ProjectID) AS [ID]," & _
                        "CASE WHEN MAX(Project.ProjectConAmt) > 0 THEN" & _
                        " (MAX(Project.ProjectConAmt) - SUM(" & _
                        "CASE WHEN DataTbl='TE' THEN TEHours*TEBillRate ELSE TEHours*TECostRate END))" & _
                        " ELSE 0 END" & _
                        " AS [PROFIT] "
                End If
                strSQL += "FROM PROJECT LEFT JOIN TimeExpense ON Project.ProjectID=TimeExpense.ProjectID "
                'sets the Where clause
                If Not (fs_GridWhereClause Is Nothing) Then
                    ' The extra-work filter is appended with AND when a WHERE clause already
                    ' exists and opens its own WHERE otherwise, so the query stays valid in both
                    ' cases.
                    strSQL += fs_GridWhereClause.Replace("[ProjectID]", If(Session.Item("gs_DataProvider").ToUpper() = "JET", "[Project.ProjectID]", "Project.ProjectID")) + " "
                    strSQL += " AND TimeExpense.TEXtraWork=0 "
                Else
                    strSQL += "WHERE TimeExpense.TEXtraWork=0 "
                End If


                strSQL += "GROUP BY Project.ProjectID"
            End If


            ' The result replaces fdt_ProjectFlags, which fp_CopyprofitTOTempTable reads. The page
            ' index, the ddRows selection and MaximumRecords are passed through unchanged.
            fdt_ProjectFlags = gf_GetDataTable(CType(Session.Item("cnGlobal"), OleDbConnection), strSQL, gridProject.CurrentPageIndex, ddRows.SelectedValue, Session.Item("MaximumRecords"), False)


        Catch ex As Exception
            ' Failures are reported through gp_ExceptionHandler rather than rethrown, so
            ' fdt_ProjectFlags keeps its previous value.
            gp_ExceptionHandler(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Adds a Profit column to pdt and fills it from fdt_ProjectFlags by matching ProjectID to ID.
    ''' pdt must not already contain a Profit column, or Columns.Add throws.
    ''' </summary>
    Private Sub fp_CopyprofitTOTempTable(ByVal pdt As DataTable)
        pdt.Columns.Add("Profit", Type.GetType(" System.Decimal"))
        If Not fdt_ProjectFlags Is Nothing Then
            ' Nested scan, rows × flags comparisons. Projects with no matching ID keep DBNull in
            ' Profit.
            For i = 0 To pdt.Rows.Count - 1

                For j = 0 To fdt_ProjectFlags.Rows.Count - 1
                    If pdt.Rows(i)("ProjectID") = fdt_ProjectFlags.Rows(j)("ID") Then
                        ' Reading "Profit" also finds the [PROFIT] alias used in Budget and
                        ' Contract mode, because DataTable column lookup ignores case when there
                        ' is no exact match.
                        pdt.Rows(i)("Profit") = fdt_ProjectFlags.Rows(j)("Profit")
                    End If
                Next
            Next
            ' The table is stored in Session only when comparison data exists; otherwise the
            ' session copy is left as it was.
            Session.Item("TempTableprofit") = pdt
        End If
        pdt = Nothing
    End Sub

    ''' <summary>
    ''' Fills gridEmployee with one row per employee who manages at least one project. Each row has
    ''' the ID, a Sel flag of 0, a display name and a project count. It also sets the filter label
    ''' text.
    ''' </summary>
    Private Sub fp_populateManagerfilter()
        Dim ls_Sql As String = ""
        Dim da_empmgr As OleDbDataAdapter = Nothing

        Try

            ls_Sql = "SELECT MAX(Employee.EmployeeID)  as ID,0 As Sel,"

            If Session.Item("gs_DataProvider").ToUpper() = "JET" Then
                ' Null name parts are skipped. For example, "Ann", "B", "Lee" become "Ann B.Lee",
                ' and "Ann", null, "Lee" become "Ann Lee". MAX is needed because only EmployeeID
                ' is grouped.
                ls_Sql &= "MAX(" & _
                            "IIF(EmpFName IS NOT NULL," & _
                                "EmpFName + ' ',''" & _
                            ")" & _
                            " + IIF(EmpMI IS NOT NULL," & _
                                    "EmpMI + '.',''" & _
                                ")" & _
                            "+ IIF(EmpLName IS NOT NULL," & _
                                    "EmpLName ,''" & _
                               ")) AS [Manager Name],"

            Else
                ls_Sql += "MAX(" & _
                            "CASE WHEN EmpFName IS NOT NULL THEN EmpFName + ' ' ELSE '' END" & _
                            " + " & _
                            "CASE WHEN EmpMI IS NOT NULL THEN EmpMI + '.' ELSE '' END" & _
                            "+ " & _
                            "CASE WHEN EmpLName IS NOT NULL THEN EmpLName ELSE ''" & _
                                "END) AS [Manager Name],"

            End If
            ' COUNT(*) counts the joined Project rows, that is, the number of projects per
            ' manager.
            ls_Sql &= "COUNT(*) AS [Projects] "

            ls_Sql &= "FROM Employee INNER JOIN Project ON Employee.EmployeeID=Project.EmployeeID " & _
                       "GROUP BY Employee.EmployeeID " & _
                       "ORDER BY Employee.EmployeeID;"

            da_empmgr = New OleDbDataAdapter(ls_Sql, CType(Session.Item("cnGlobal"), OleDbConnection))

            ' Rows are cleared before Fill so a second call does not append duplicate managers
            ' into the same table.
            If Not (dsetEmpMgr.Tables("EmployeeMgr") Is Nothing) Then
                dsetEmpMgr.Tables("EmployeeMgr").Rows.Clear()
            End If
            da_empmgr.Fill(dsetEmpMgr, "EmployeeMgr")
            If dsetEmpMgr.Tables("EmployeeMgr").Rows.Count > 0 Then
                gridEmployee.DataSource = dsetEmpMgr.Tables("EmployeeMgr")
                gridEmployee.DataBind()
            End If

            ' The label reads "Filter Managers" when no row has a non-false Sel; otherwise it
            ' shows the count. For example, 3 gives "3 Manager(s) Selected", and CountHiddenField
            ' gets "3Manager(s)".
            If dsetEmpMgr.Tables("EmployeeMgr").Select("Sel <> False").Length = 0 Then
                txtSelectEmp.Text = "Filter Managers"
            Else
                txtSelectEmp.Text = dsetEmpMgr.Tables("EmployeeMgr").Select("Sel <> False").Length & " Manager(s) Selected"
                CountHiddenField.Value = dsetEmpMgr.Tables("EmployeeMgr").Select("Sel <> False").Length & "Manager(s)"
            End If

        Catch ex As Exception
            gp_ExceptionHandler(ex)
        Finally

            If Not da_empmgr Is Nothing Then
                da_empmgr.Dispose()
            End If
            dsetEmpMgr.Dispose()
        End Try

    End Sub
    ''' <summary>
    ''' Recomputes comparison data, then rebuilds the manager filter from the checked rows of
    ''' gridEmployee before repopulating the project grid.
    ''' </summary>
    Private Sub fp_GetManagers_filters()

        fp_ComparisonDataTable(CStr(Session("comp_table")))
        ' Cleared first so the filter string is rebuilt from scratch on each call instead of
        ' growing across postbacks.
        Session("PROJECTMANAGERS_filters") = Nothing

        If CountHiddenField.Value = "0" Then
            txtSelectEmp.Text = "Filter Managers"
        End If

        ' With no manager selected, only the project grid is refreshed; the chart flag and
        ' fp_EfficiencyGridProjects are skipped.
        If txtSelectEmp.Text.Trim() = "Filter Managers" Then
            fp_PopulateProjectGrid(gridProject.CurrentPageIndex)
            Exit Sub
        End If
        ' Process post backs

        txtSelectEmp.Enabled = True
        txtSelectEmp.BackColor = System.Drawing.Color.White


        For lp_YearCounter As Integer = 0 To gridEmployee.Items.Count - 1

            ' The checkbox is taken as the second control of each row's first cell, so the item
            ' template must keep that layout.
            ls_Checked = CType(gridEmployee.Items(lp_YearCounter).Cells(0).Controls(1), CheckBox).Checked
            If ls_Checked = True Then

                ' Builds a quoted, comma-terminated list from the second cell's text. For example,
                ' two checked rows give "'A','B',", with the trailing comma kept.
                Session.Item("PROJECTMANAGERS_filters") = Session.Item("PROJECTMANAGERS_filters") & "'" & gridEmployee.Items(lp_YearCounter).Cells(1).Text.Trim & "',"
            End If

        Next
        ' Runs after the filter string is complete, and Session("bindchart") is cleared before
        ' fp_EfficiencyGridProjects runs.
        fp_PopulateProjectGrid(gridProject.CurrentPageIndex)
        Session.Item("bindchart") = Nothing
        fp_EfficiencyGridProjects()

    End Sub

    '/*-------------------------------------------------------------------------------------
    '   Name:               fp_getDetailsInGrid
    '   Purpose:            This function populates the datagrid with latest records of To Do Lists 
    Private Sub fp_getDetailsInGrid()
        BindGrids()
    End Sub


    '/*-------------------------------------------------------------------------------------
    '   Name:               gridToDoLists_ItemDataBound
    '   Inputs:             (ByVal sender As Object, ByVal e As DataGridItemEventArgs) 
    '   Returns:            NONE 
    '   Calls:              NONE
    '   Called by:          NONE
    '   Parameters:         sender, e
    '   Date:               April 04 2010
    '   Purpose:            Shows the priority of each To-Do item as text
    '----------------------------------------------------------------------------------------
    Private Sub gridToDoLists_ItemDataBound(ByVal sender As Object, ByVal e As DataGridItemEventArgs) Handles gridToDoLists.ItemDataBound
        ' Only data rows are rewritten; header, footer and pager items are skipped.
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.EditItem Or e.Item.ItemType = ListItemType.SelectedItem Or e.Item.ItemType = ListItemType.AlternatingItem Then

            ' The seventh cell holds a numeric priority: 0, 1 and 2 become High, Medium and Low.
            ' Any other value is left as stored.
            If e.Item.Cells(6).Text = "0" Then
                e.Item.Cells(6).Text = "High"
            ElseIf e.Item.Cells(6).Text = "1" Then
                e.Item.Cells(6).Text = "Medium"
            ElseIf e.Item.Cells(6).Text = "2" Then
                e.Item.Cells(6).Text = "Low"
            End If

        End If
    End Sub

    '/*-------------------------------------------------------------------------------------
    '   Name:               gridToDoLists_PageIndexChanged
    '   Purpose:            This function populates the datagrid with latest records of pages 
    '   Calls:              NONE
    '   Called by:          NONE
    '   Parameters:         sender, e
    '   Date:               April 04 2010
    '----------------------------------------------------------------------------------------
    '*/

    Private Sub gridToDoLists_PageIndexChanged(ByVal source As Object, ByVal e As DataGridPageChangedEventArgs) Handles gridToDoLists.PageIndexChanged
        ' The manager filter and project grid are refreshed before the To-Do grid moves to the new
        ' page.
        fp_GetManagers_filters()
        Try
            gridToDoLists.CurrentPageIndex = e.NewPageIndex
            ' The empty Catch drops any error from rebinding, so the hidden fields below are set
            ' whether or not the bind succeeded.
            BindGrids(False, "", enTables.All, "", e.NewPageIndex)
        Catch
        End Try

        hdn_todolist.Value = 1
        Me.postback.Value = 1
    End Sub
    Protected Sub gridToDoLists_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles gridToDoLists.SelectedIndexChanged

        fp_GetManagers_filters()
        Session.Item("ToDoMode") = "Edit"
        ' The second cell is read as the task's ID and kept in ViewState. The third cell holds the
        ' entry-type image markup.
        ViewState("ExistingTaskGuid") = gridToDoLists.SelectedItem.Cells(1).Text
        fp_DetermineEntryType(gridToDoLists.SelectedItem.Cells(2).Text)
    End Sub
    Protected Sub btnRefresh_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnRefresh.Click

        fp_GetManagers_filters()
    End Sub

    Protected Sub lnkRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkRefresh.Click

        fp_GetManagers_filters()
    End Sub
#Region "To - Do Lists"
    '   Name:               fp_DetermineEntryType
    '   Inputs:             pEntryImagename as String  
    '   Returns:            Nothing 
    '   Purpose:            This function compares the string containing the image name indicating the entry type
    '                       and assigns the entrytype value accordingly.
    '----------------------------------------------------------------------------------------
    Private Sub fp_DetermineEntryType(Optional ByVal pEntryImagename As String = "")

        ' Matching is on exact markup text; any other string, including the default "", leaves
        ' Session("EditEntryType") at its previous value.
        Select Case pEntryImagename
            Case "<img src=../Images/profile.png border=0/>"
                Session.Item("EditEntryType") = 0
            Case "<img src=../Images/suppliers.png border=0/>"
                Session.Item("EditEntryType") = 1
            Case "<img src=../Images/clients.png border=0/>"
                Session.Item("EditEntryType") = 2
            Case "<img src=../Images/projects.png border=0/>"
                Session.Item("EditEntryType") = 3
            Case "<img src=../Images/general.png border=0/>"
                Session.Item("EditEntryType") = 17

        End Select
    End Sub
    '   Name:               BindGrids
    '   Inputs:             pbSchemaOnly — Optional Boolean — if true returns only the schema of the returned table without any existent records
    '                       pToDoID — Optional String — if supplied, will filter based on to Do ID (this will return only 1 record)
    '                       pModuleID — Optional enTables — if supplied, will filter based on to Do EntryType
    '                       pParticularLinkedRecordID — Optional String — if supplied and pModuleID is also supplied, will filter based on to Do LinkedRecordID
    '   Returns:            Nothing 
    '   Purpose:            This function is used to bind the grid of ToDoLists.
    '
    Private Sub BindGrids(Optional ByVal pbSchemaOnly As Boolean = False, Optional ByVal pToDoID As String = "", Optional ByVal pModuleID As enTables = enTables.All, Optional ByVal pParticularLinkedRecordID As String = "", Optional ByVal pPageNumber As Integer = 0)
        Try

            Dim dtTaskGrid As New DataTable
            Dim strSQL As String 'Stores the dynamically created SQL statement


            strSQL = "SELECT * FROM ToDoTable "

            If pbSchemaOnly = False Then
                ' "1=1" lets every later filter start with AND whether or not earlier ones were
                ' added.
                strSQL = strSQL & " WHERE 1=1 "
                strSQL = strSQL & " AND Status = 'Active' "
                ' Unless the session allows access to all employees' data, only tasks the user
                ' owns or is assigned to are returned. Quotes in the user ID are doubled.
                If Session.Item("giToDo_AllowRUDForAllEmpData") = False Then
                    strSQL = strSQL & " AND (OwnerID = '" & Session.Item("gs_UserID").ToString.Replace("'", "''") & "' OR AssignedTo = '" & Session.Item("gs_UserID").ToString.Replace("'", "''") & "')"
                End If
                If pToDoID <> "" Then
                    If UCase(Session.Item("gs_DataProvider")) = "SQL" Then
                        ' The SQL provider takes the ID as a braced string, while other providers
                        ' use the {guid {...}} literal form.
                        strSQL = strSQL & " AND ToDoID = '{" & pToDoID.Replace("'", "''") & "}'" 'braces not for a Guid but for the db to process the string properly.
                    Else
                        strSQL = strSQL & " AND ToDoID = {guid {" & pToDoID & "}}" 'braces not for a Guid but for the db to process the string properly.
                    End If
                ElseIf pParticularLinkedRecordID <> "" Then
                    strSQL = strSQL & " AND LinkedRecordID = '" & pParticularLinkedRecordID.Replace("'", "''") & "' "
                    ' EntryType is filtered only when a specific module is given alongside a
                    ' linked record ID.
                    If Not pModuleID = enTables.All Then
                        strSQL = strSQL & " AND EntryType = " & pModuleID & " "
                    End If
                End If

            Else
                ' "1=2" matches no rows, so only the column layout comes back.
                strSQL = strSQL & " WHERE 1=2 "
            End If
            strSQL = strSQL & ";"

            Dim dooResult As Object
            dooResult = gf_ExecuteQueryScalar("SELECT COUNT(ToDoID)" & strSQL.Substring("SELECT *".Length), Session.Item("cnGlobal"))
            If dooResult <> "" Then
                ' With custom paging the DataGrid uses VirtualItemCount for its page count. For
                ' example, 45 tasks at 20 per page show 3 pages.
                gridToDoLists.VirtualItemCount = dooResult
            Else
                gridToDoLists.VirtualItemCount = 0
            End If
            gridToDoLists.CurrentPageIndex = pPageNumber
            ' Only the requested page is fetched; the literal 20 is passed with the page number.
            ' The table is also kept in Session("f_TodoListDt").
            dtTaskGrid = gf_GetDataTable(CType(Session.Item("cnGlobal"), OleDbConnection), strSQL, pPageNumber, 20, fs_MaxRecords, False)
            Session.Item("f_TodoListDt") = dtTaskGrid
            gridToDoLists.DataSource = dtTaskGrid
            gridToDoLists.DataBind()

        Catch ex As Exception
            gp_ExceptionHandler(ex)
        Finally
            ' Runs even after an exception, so an empty or failed bind hides the grid.
            If gridToDoLists.Items.Count > 0 Then
                gridToDoLists.Visible = True
            Else
                gridToDoLists.Visible = False
            End If
        End Try

    End Sub
#End Region

End Class
