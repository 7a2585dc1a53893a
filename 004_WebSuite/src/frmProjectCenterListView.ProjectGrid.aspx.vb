' Builds the project list's SQL from session flags, the active-only check box and an optional
' manager filter, then loads one page of projects into gridProject using the grid's custom paging.
' fp_PopulateProjectGrid first counts matching rows with a parameterized query. It then builds the
' page query with the user ID inlined as a quoted literal and stores the finished text in
' Session("pfs_sSQL"). Paging, refresh and row binding reuse that query,
' Session("ProjectVirtualCount") and Session("TempTableProjectID") instead of rebuilding them, so
' fp_PopulateProjectGrid must run first. Each bound row also counts its child phases to choose the
' tree expander icon.
Imports Microsoft.VisualBasic
Imports System
Imports System.Configuration
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web
Imports Utilities = WebSuite.clsUtilities
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Math
Imports System.Runtime.InteropServices.Marshal
Imports Microsoft.VisualBasic.CallType
Imports System.String
Imports System.Web.UI

Partial Class ProjectCenter_frmProjectCenterListView
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Rebuilds both the count query and the page query from scratch. PageNumber is the zero-based
    ''' grid page passed on to gf_GetDataTable, and the default of 0 shows the first page.
    ''' </summary>
    Private Sub fp_PopulateProjectGrid(Optional ByVal PageNumber As Integer = 0)
        If PageNumber = 0 Then
            gridProject.CurrentPageIndex = 0
        Else
            gridProject.CurrentPageIndex = PageNumber
        End If
        ' The page size must be set before binding, because it drives both the grid's pager and
        ' the row range requested from gf_GetDataTable.
        gridProject.PageSize = ddRows.SelectedValue
        Dim lspercom As String
        Dim lscommand As OleDb.OleDbCommand
        Dim lsSQL As String
        Dim li_Count As Integer
        ' Counts the ? placeholders added to the count query. OleDb binds parameters by position,
        ' so each placeholder gets one copy of the user ID, in the order the placeholders were
        ' added.
        Dim li_UserIDParams As Integer = 0
        ' Users with read/update/delete-all rights count every non-phase project. Other users
        ' count only the projects whose EmployeeID equals their user ID.
        If Session("AllowReadUpdateDeleteAll_Proj") = True Then
            lsSQL = "SELECT COUNT(*) FROM Project "
            ' The EmployeeControl join limits rows to the projects listed for this user with
            ' ControlType 1. The join is skipped when employee control is skipped, when security
            ' is off, or when the user is SUPERVISOR (compared case-insensitively).
            If Session("giProject_SkipEmployeeControl") = False _
                And Session("gb_SecurityOn") = True _
                And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                lsSQL += "INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = ?) EC "
                li_UserIDParams += 1
                lsSQL = lsSQL & "ON Project.ProjectID = EC.ControlID "
            End If
            ' ProjectIsPhase <> -1 keeps phases out of the top-level list, so only parent projects
            ' are counted.
            If chkShowActive.Checked = True Then
                lsSQL = lsSQL & " WHERE (ProjectStatus = 'Active' or ProjectStatus = 'Main') AND ProjectIsPhase <> -1;"
            Else
                lsSQL = lsSQL & "WHERE ProjectIsPhase <> -1;"
            End If
        Else
            lsSQL = "SELECT COUNT(*) FROM Project "
            If Session("giProject_SkipEmployeeControl") = False _
                And Session("gb_SecurityOn") = True _
                And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                lsSQL += "INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = ?) EC "
                li_UserIDParams += 1
                lsSQL = lsSQL & "ON Project.ProjectID = EC.ControlID "
            End If
            ' In this branch the WHERE is appended after any join, so the count always ends with a
            ' single outer condition on EmployeeID.
            lsSQL += " WHERE EmployeeID= ?;"
            li_UserIDParams += 1

        End If

        Try
            lscommand = New OleDb.OleDbCommand(lsSQL, Session("cnGlobal"))
            ' Example: a restricted user under employee control gets two placeholders, one in the
            ' join and one in the WHERE. The loop therefore adds @EmployeeID1 and @EmployeeID2,
            ' both holding the same user ID.
            For li_Param As Integer = 1 To li_UserIDParams
                lscommand.Parameters.AddWithValue("@EmployeeID" & li_Param, Session("gs_UserID").ToString())
            Next
            'Setting the default count as 1 when the result of count(*) is null or nothing, 
            'doesn't return zero for performance reason
            If Not IsDBNull(lscommand.ExecuteScalar) Then
                ' The scalar is read a second time here, so the count query runs twice. A DBNull
                ' result goes to the else branch and is counted as 1.
                li_Count = lscommand.ExecuteScalar
            Else
                li_Count = 1
            End If

            lscommand.Dispose()
            lscommand = Nothing
        Catch ex As Exception
            ' Disposes the command before rethrowing, so the caller still receives the original
            ' exception.
            If lscommand IsNot Nothing Then lscommand.Dispose()
            Throw
        End Try

        ' VirtualItemCount tells the DataGrid how many rows exist in total. With it, the pager can
        ' show links for every page although only one page of rows is bound.
        gridProject.VirtualItemCount = li_Count
        ' Cached for fp_RefreshGrid, which rebinds an existing table without counting again.
        Session("ProjectVirtualCount") = li_Count
        If li_Count > 0 Then gridProject.Visible = True
        If Session("AllowReadUpdateDeleteAll_Proj") = True Then
            ' Mirrors the count query, but the user ID is inlined through fp_SqlLiteralText
            ' instead of being a parameter. A constant FLAG column of 0.00 is also added.
            lspercom = "SELECT Project.ProjectID,Project.ProjectName,Project.EmployeeID,Project.ClientID,Project.LastUpdated,Project.ProjectStatus,Project.ParentProjectID,Project.ProjectIsPhase,Project.ProjectConType ,percentcomplete,0.00 AS FLAG,UseBudgetComparison FROM Project "

            If Session("giProject_SkipEmployeeControl") = False _
                And Session("gb_SecurityOn") = True _
                And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                lspercom += "INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = '" & _
                            fp_SqlLiteralText(Session("gs_UserID")) & "') EC "
                lspercom = lspercom & "ON Project.ProjectID = EC.ControlID "
            End If
            If chkShowActive.Checked = True Then
                lspercom = lspercom & " WHERE (ProjectStatus = 'Active' or ProjectStatus = 'Main') AND ProjectIsPhase <> -1"
            Else
                lspercom = lspercom & " WHERE ProjectIsPhase <> -1"
            End If
        Else
            ' For restricted users no WHERE is added at this point; the ownership filter is
            ' appended further down.
            lspercom = "SELECT Project.ProjectID,Project.ProjectName,Project.EmployeeID,Project.ClientID,Project.LastUpdated,Project.ProjectStatus,Project.ParentProjectID,Project.ProjectIsPhase,Project.ProjectConType,percentcomplete,0.00 AS FLAG,UseBudgetComparison  FROM Project "
            If Session("giProject_SkipEmployeeControl") = False _
                And Session("gb_SecurityOn") = True _
                And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                lspercom += "INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = '" & _
                            fp_SqlLiteralText(Session("gs_UserID")) & "') EC "
                lspercom = lspercom & "ON Project.ProjectID = EC.ControlID "
            End If
        End If

        ' Session("PROJECTMANAGERS_filters") holds a comma-terminated list of manager IDs. It
        ' affects only this one load, because the method clears it at the end.
        If Session("PROJECTMANAGERS_filters") <> Nothing Then
            Dim lsFilterValues As String = CType(Session("PROJECTMANAGERS_filters"), String)
            Dim indexofComma As Integer = lsFilterValues.LastIndexOf(",")
            ' Drops the last comma, so a stored list such as 'A','B', becomes 'A','B' for the IN
            ' clause.
            lsFilterValues = lsFilterValues.Remove(indexofComma, 1)
            ' Both provider branches append the same filter. It is skipped only when employee
            ' control applies and the user has all-access rights. IIf starts with AND or WHERE
            ' depending on whether the query already contains a WHERE.
            If Session("gs_DataProvider").ToUpper = "JET" Then  ' access
                If Session("giProject_SkipEmployeeControl") = False Then
                    If Session("AllowReadUpdateDeleteAll_Proj") = False Then
                        lspercom += IIf(lspercom.Contains("WHERE"), " AND project.EmployeeID in (" & lsFilterValues & ")", " WHERE project.EmployeeID in (" & lsFilterValues & ")")
                    End If
                Else
                    lspercom += IIf(lspercom.Contains("WHERE"), " AND project.EmployeeID in (" & lsFilterValues & ")", " WHERE project.EmployeeID in (" & lsFilterValues & ")")
                End If
            Else
                If Session("giProject_SkipEmployeeControl") = False Then
                    If Session("AllowReadUpdateDeleteAll_Proj") = False Then
                        lspercom += IIf(lspercom.Contains("WHERE"), " AND project.EmployeeID in (" & lsFilterValues & ")", " WHERE project.EmployeeID in (" & lsFilterValues & ")")
                    End If
                Else
                    lspercom += IIf(lspercom.Contains("WHERE"), " AND project.EmployeeID in(" & lsFilterValues & ")", " WHERE project.EmployeeID in(" & lsFilterValues & ")")
                End If
            End If
        ElseIf Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
            ' With no manager filter, non-supervisors see only their own projects. Under employee
            ' control this applies only to users without all-access rights, and their query has no
            ' WHERE yet, so this line starts one.
            If Session("giProject_SkipEmployeeControl") = False Then
                If Session("AllowReadUpdateDeleteAll_Proj") = False Then
                    lspercom += "WHERE project.EmployeeID  ='" & fp_SqlLiteralText(Session("gs_UserID")) & "'"
                End If
            Else
                lspercom += IIf(lspercom.Contains("WHERE"), " AND project.EmployeeID ='" & fp_SqlLiteralText(Session("gs_UserID")) & "'", " WHERE project.EmployeeID ='" & fp_SqlLiteralText(Session("gs_UserID")) & "'")
            End If
        End If
        ' Session("pfs_Select") keeps the query without its ORDER BY. Session("pfs_sSQL") below
        ' holds the complete statement that paging replays.
        Session("pfs_Select") = lspercom
        ' Session("projcenter_OrderBy") must hold a whole clause beginning with ORDER BY, because
        ' it is appended as it stands.
        If Session("projcenter_OrderBy") <> "" Then
            lsSQL = (Session("projcenter_OrderBy"))
        Else
            'Default to last updated, newest first
            lsSQL = " ORDER BY Project.LastUpdated DESC"
        End If
        Session("pfs_sSQL") = lspercom & lsSQL & ";"
        ' fs_GridWhereClause takes the text from the last WHERE onward, so "... WHERE
        ' ProjectIsPhase <> -1" gives "WHERE ProjectIsPhase <> -1". lspercom has no ORDER BY here,
        ' so the trim below only matters in fp_RefreshGrid.
        If lspercom.Contains("WHERE") Then
            fs_GridWhereClause = lspercom.Substring(lspercom.LastIndexOf("WHERE"))
        Else
            fs_GridWhereClause = ""
        End If
        If fs_GridWhereClause.Contains("ORDER BY") Then
            fs_GridWhereClause = fs_GridWhereClause.Remove(fs_GridWhereClause.LastIndexOf("ORDER BY"))
            Session(" fs_GridWhereClause") = fs_GridWhereClause
        End If
        ' gf_GetDataTable receives the page index, the page size and fs_MaxRecords, so only the
        ' current page's rows are fetched, matching the virtual count.
        dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDb.OleDbConnection), Session("pfs_sSQL"), PageNumber, ddRows.SelectedValue, fs_MaxRecords, True)
        fp_ComparisonDataTable(Session("comp_table"))
        BindGrid(gridProject, dt)

        'Now we have to add the projectID to the temporary table so that the right-click menu events can reference it
        fp_CopyProjectIDToTempTable(dt)
        ' After this reset, the next load, including a reload from fp_RefreshGrid with pGetAll,
        ' falls back to the ownership rules unless the filter is set again.
        Session("PROJECTMANAGERS_filters") = Nothing

        fp_EfficiencyGridProjects()
    End Sub

    ''' <summary>
    ''' Writes a new percent complete for the project held in Session("ProjectCenter_projID"), using
    ''' a parameterized UPDATE. The value is first passed through gf_ConvertNumToUSDecimal.
    ''' </summary>
    Private Function fp_updateCP(ByVal percentcomplete As String) As Boolean
        fp_ComparisonDataTable(Session("comp_table"))
        Dim lscommand As OleDb.OleDbCommand
        Dim lsSQL As String
        Dim str As String
        percentcomplete = gf_ConvertNumToUSDecimal(percentcomplete)
        lsSQL = "update project set percentcomplete=? where projectID=?;"
        lscommand = New OleDb.OleDbCommand(lsSQL, Session("cnGlobal"))
        lscommand.Parameters.AddWithValue("@percentcomplete", percentcomplete)
        lscommand.Parameters.AddWithValue("@projectID", Microsoft.VisualBasic.Trim(Session("ProjectCenter_projID")))
        Try
            ' An UPDATE returns no result set, so ExecuteScalar gives Nothing, which VB compares
            ' as equal to "". That path logs the change and returns False. A non-empty scalar
            ' clears ProjectMode and returns True.
            If lscommand.ExecuteScalar <> "" Then

                Session("ProjectMode") = ""

                Return True
            Else
                'For tracking project center updates
                Try
                    ' Errors from the log write are swallowed, so logging can never turn the
                    ' result into an exception.
                    WriteToEventLogFile(Session("gs_UserID").ToString(), "Projectcenter", "Updated percentcomplete", _
                            Session("ProjectCenter_projID").ToString.Trim & " ")
                Catch ex As Exception

                End Try
                Return False
            End If

        Catch ex As Exception
            ' A failed update is logged with the exception message and reported as False rather
            ' than rethrown.
            WriteToEventLogFile(Session("gs_UserID").ToString(), "Projectcenter", "Update percentcomplete error", ex.Message)
            Return False
        Finally
            lscommand = Nothing
            lsSQL = Nothing
            str = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Rebinds the grid after an action. pGetAll reloads from the database. Any other page index
    ''' rebinds the given table against the cached count, and -1 skips binding entirely. In every
    ''' case the where clause is recomputed from Session("pfs_sSQL").
    ''' </summary>
    Private Sub fp_RefreshGrid(pDataTable As DataTable, Optional pGetAll As Boolean = False, Optional pCurrentPageIndex As Integer = 0, Optional pSkipRowIndexing As Boolean = True)
        fp_ComparisonDataTable(Session("comp_table"))
        If pGetAll Then
            fp_PopulateProjectGrid(gridProject.CurrentPageIndex)
        ElseIf pCurrentPageIndex <> -1 Then
            gridProject.VirtualItemCount = Session("ProjectVirtualCount")
            ' A page index of zero defers to the CurrentPageNo request value when one is present.
            If pCurrentPageIndex = 0 _
                AndAlso Request.Params("CurrentPageNo") <> "" Then
                gridProject.CurrentPageIndex = Request.Params("CurrentPageNo")
            Else
                gridProject.CurrentPageIndex = pCurrentPageIndex
            End If
            gridProject.PageSize = ddRows.SelectedValue
            BindGrid(gridProject, pDataTable)
            'Now we have to add the projectID to the temporary table so that the right-click menu events can reference it
            fp_CopyProjectIDToTempTable(pDataTable)
            ' rowIndex may be an absolute row number, so values at or beyond the page size are
            ' mapped onto the current page. Example: page size 10, page index 2 and rowIndex 23
            ' give SelectedIndex 3.
            If Not pSkipRowIndexing _
                AndAlso Request.Params("rowIndex") <> "" Then
                ViewState("rowIndex") = Request.Params("rowIndex")
                If CInt(ViewState("rowIndex")) >= gridProject.PageSize Then
                    gridProject.SelectedIndex = CInt(ViewState("rowIndex")) - (gridProject.CurrentPageIndex * gridProject.PageSize)
                Else
                    gridProject.SelectedIndex = ViewState("rowIndex")
                End If
            End If
        End If
        ' Unlike the text used in fp_PopulateProjectGrid, this one includes the ORDER BY, so the
        ' trim applies. "... WHERE ProjectIsPhase <> -1 ORDER BY Project.LastUpdated DESC;"
        ' becomes "WHERE ProjectIsPhase <> -1 ".
        If Session("pfs_sSQL").Contains("WHERE") Then
            fs_GridWhereClause = Session("pfs_sSQL").Substring(Session("pfs_sSQL").LastIndexOf("WHERE"))
        Else
            fs_GridWhereClause = ""
        End If
        If fs_GridWhereClause.Contains("ORDER BY") Then
            fs_GridWhereClause = fs_GridWhereClause.Remove(fs_GridWhereClause.LastIndexOf("ORDER BY"))
            Session(" fs_GridWhereClause") = fs_GridWhereClause
        End If
        fp_EfficiencyGridProjects()

    End Sub

    ''' <summary>
    ''' Stores the current page's project IDs, in grid order, as a one-column table in
    ''' Session("TempTableProjectID"). A DBNull ProjectID becomes "" through &amp; "", so it is
    ''' skipped like an empty one.
    ''' </summary>
    Private Sub fp_CopyProjectIDToTempTable(pdt As DataTable)
        Dim ldt_Table As New DataTable
        ldt_Table.Columns.Add("ProjectID", System.Type.GetType("System.String"))

        For i = 0 To pdt.Rows.Count - 1 Step 1
            If pdt.Rows(i)("ProjectID") & "" <> "" Then
                ldt_Table.Rows.Add(pdt.Rows(i)("ProjectID"))
            End If
        Next

        Session("TempTableProjectID") = ldt_Table
        ldt_Table = Nothing
    End Sub

    ''' <summary>
    ''' Doubles single quotes so the value can sit inside a quoted SQL literal; for example, A'B
    ''' becomes A''B. Nothing and DBNull become an empty string through &amp; "".
    ''' </summary>
    Private Function fp_SqlLiteralText(ByVal pValue As Object) As String
        Return CStr(pValue & "").Replace("'", "''")
    End Function

    Protected Sub gridProject_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridProject.ItemDataBound
        ' Only item, alternating and edit rows are decorated; header, footer and pager rows are
        ' skipped.
        If e.Item.ItemType = ListItemType.Item Or _
                e.Item.ItemType = ListItemType.EditItem Or _
                e.Item.ItemType = ListItemType.AlternatingItem Then
            Dim ldRows() As DataRow
            If fdt_ProjectFlags IsNot Nothing Then
                ' Column 2 holds the project ID, with quotes doubled for DataTable.Select syntax.
                ' The red flag shows only when the matching Profit is negative. A missing table,
                ' no matching row or a DBNull profit hides it.
                ldRows = fdt_ProjectFlags.Select("ID='" & e.Item.Cells(2).Text.Replace("'", "''") & "'")
                If ldRows.Length > 0 Then
                    If Not IsDBNull(ldRows(0)("Profit")) Then
                        If ldRows(0)("Profit") >= 0 Then
                            CType(e.Item.FindControl("imgflagButton"), ImageButton).Visible = False
                        Else
                            CType(e.Item.FindControl("imgflagButton"), ImageButton).Visible = True
                            CType(e.Item.FindControl("imgflagButton"), ImageButton).ImageUrl = "~/imagescss/red_flag_16.png"
                        End If
                    Else
                        CType(e.Item.FindControl("imgflagButton"), ImageButton).Visible = False
                    End If
                Else
                    CType(e.Item.FindControl("imgflagButton"), ImageButton).Visible = False
                End If
            Else
                CType(e.Item.FindControl("imgflagButton"), ImageButton).Visible = False
            End If

            Dim ptotal As Object

            ' Runs one count query per bound row. A project with at least one row that has this
            ' ParentProjectID and ProjectIsPhase = -1 gets the plus icon.
            ptotal = gf_ExecuteQueryScalar("SELECT Count(ProjectID) FROM Project WHERE ParentProjectID = '" & fp_SqlLiteralText(Microsoft.VisualBasic.Trim(e.Item.Cells(2).Text)) & "' AND ProjectIsPhase = -1;", Session("cnGlobal"))

            If CInt(ptotal) > 0 Then
                CType(e.Item.FindControl("ImageP"), ImageButton).ImageUrl = "~/images/treeLineImages/tplus.gif"
            End If

            ' The DataGrid renders an empty cell as &nbsp;, so a row without an ID gets no click
            ' handler. Otherwise, RowIndexForSelection is the one-based absolute row: page size
            ' 10, page index 2 and item 4 give 25. pRowindex is the zero-based position on the
            ' page.
            If e.Item.Cells(2).Text = "&nbsp;" Then
                CType(e.Item.FindControl("ImageP"), ImageButton).Attributes.Remove("onclick")
            Else
                ' The ID opens the project's details, which step Previous / Next from pRowindex through Session("TempTableProjectID").
                e.Item.Cells(2).Attributes.Add("onclick", "javascript:window.location.href='frmProjectCenterDetailsView.aspx?RowIndexForSelection=" & CType(gridProject.PageSize * gridProject.CurrentPageIndex + e.Item.ItemIndex + 1, String) & "&ProjectID=" & System.Web.HttpUtility.UrlEncode(e.Item.Cells(2).Text) & "&CurrentPageNo=" & gridProject.CurrentPageIndex & "&pRowindex=" & e.Item.ItemIndex & "';")
                e.Item.Cells(2).Attributes.Add("onMouseOver", "this.style.cursor='pointer'")
            End If

            ' The expander is enabled only when it shows a plus or minus icon; any other row keeps
            ' the enabled state set in the markup.
            If CType(e.Item.FindControl("ImageP"), ImageButton).ImageUrl = "~/images/treeLineImages/tminus.gif" Or CType(e.Item.FindControl("ImageP"), ImageButton).ImageUrl = "~/images/treeLineImages/tplus.gif" Then
                CType(e.Item.FindControl("ImageP"), ImageButton).Enabled = True
            End If

        End If

    End Sub

    ''' <summary>
    ''' Moves to another page by replaying the stored Session("pfs_sSQL"), so the filters and sort
    ''' order of the last full load carry over without a recount. The row cap here comes from
    ''' Session("MaximumRecords"), not fs_MaxRecords.
    ''' </summary>
    Private Sub gridProject_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles gridProject.PageIndexChanged
        fp_ComparisonDataTable(Session("comp_table"))
        gridProject.CurrentPageIndex = e.NewPageIndex
        Session("pPageNumber") = e.NewPageIndex
        dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDb.OleDbConnection), Session("pfs_sSQL"), gridProject.CurrentPageIndex, ddRows.SelectedValue, Session("MaximumRecords"), False)
        BindGrid(gridProject, dt)

        ' Refreshes the session ID list so it matches the rows now shown.
        fp_CopyProjectIDToTempTable(dt)

        ' Clears the selection, because item indexes from the previous page no longer point to the
        ' same projects.
        gridProject.SelectedIndex = -1
        fp_ProcessControlData(True, False, "")
    End Sub
End Class
