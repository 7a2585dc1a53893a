' Lists the IDs that can be changed for the entity type picked in SelectIDtoChange, stores them in
' Session("SelectedID") and wires the list-picker popup buttons. fp_FillSelectedID picks one of
' ten branches by the list's SelectedIndex. Each branch sets three values: the SQL text, the list
' code and the index of the text box that gets the result. The shared tail then uses those three
' values. Session("gs_DataProvider") decides between SQL Server syntax (+ and coalesce) and &
' concatenation, and session custom labels are spliced into the SQL as string literals.
Imports System.Data.OleDb
Imports System.Web.UI.WebControls
Imports System.Web.UI
Partial Public Class ChangeID
    Inherits System.Web.UI.Page

#Region "Procedure: fp_FillSelectedID"
    ''' <summary>
    ''' Builds the query and the popup scripts from SelectIDtoChange, then loads the rows. If
    ''' SelectedIndex matches no case (for example -1 when nothing is selected), lsSql stays Nothing
    ''' and liWhich and liTextBox stay 0, and those values are passed on unchanged. Any exception is
    ''' only shown as an alert, so Session("SelectedID") keeps its previous value.
    ''' </summary>
    Private Sub fp_FillSelectedID()
        Dim lsSql As String
        Dim ldt As DataTable
        Dim liWhich As Integer
        Dim liTextBox As Integer
        Try

            ' The index order of SelectIDtoChange must match these cases: 0 Client, 1 Activity, 2
            ' Employee, 3 fee schedule, 4 budget group, 5 Project, 6 Expense, 7 vendor, 8 expense
            ' fee schedule, 9 budget expense.
            Select Case SelectIDtoChange.SelectedIndex
                Case 0 'Client 
                    ' The provider check compares the upper-cased session value with "SQL", so
                    ' "sql" and "Sql" also take the SQL Server branch.
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        ' Each part is wrapped in coalesce because in SQL Server a NULL operand
                        ' makes a whole + chain NULL. For example, a client with no company would
                        ' otherwise lose its entire display label.
                        lsSql = "SELECT ClientID AS ProjectID," & _
                                "ClientID + ' |. '  +  coalesce(ClientLName,'') + ' |. '  +   coalesce(ClientFName,'')  + ' |. ' + coalesce(ClientCompany,'') + ' |. ' +  " & _
                                "'" & Replace(CStr(Session("Client_CustomLabel")), "'", "''") & "' AS ID,0 AS IsGroup"
                    Else
                        ' Inside the VB string, "" produces a literal double quote, so the other
                        ' provider receives " |. " as a quoted separator joined with &.
                        lsSql = "SELECT ClientID AS ProjectID," & _
                                     "ClientID & "" |. "" & ClientLName & "" |. "" &   ClientFName  & ""  |. "" & ClientCompany  & ""  |. "" &  " & _
                                     "'" & Replace(CStr(Session("Client_CustomLabel")), "'", "''") & "' AS ID,0 AS IsGroup"
                    End If

                    lsSql = lsSql & " FROM Client WHERE Status = 'Active' "
                    ' UNION needs both SELECTs to return the same number of columns in the same
                    ' order. Here that is ProjectID, ID and IsGroup, with the group rows marked -1
                    ' and the individual rows 0.
                    lsSql = lsSql & " UNION "

                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        ' The group label reuses the custom label with " Group" appended, which
                        ' lets the picker tell groups apart from single clients.
                        lsSql = lsSql & " SELECT CGID AS ProjectID,CGID + ' |. '  +   CGName + ' |. ' +  " & _
                                                        "'" & Replace(CStr(Session("Client_CustomLabel")), "'", "''") & " Group'  AS ID,-1 AS IsGroup" & _
                                                 " FROM ClientGroup WHERE CGID <> 'ALL'"
                    Else
                        lsSql = lsSql & " SELECT CGID AS ProjectID,CGID & "" |. "" &   CGName & "" |. "" &  " & _
                                                "'" & Replace(CStr(Session("Client_CustomLabel")), "'", "''") & " Group' AS ID,-1 AS IsGroup" & _
                                               " FROM ClientGroup WHERE CGID <> 'ALL'"
                    End If

                    ' The sort is ascending, so group rows (IsGroup -1) come before individual
                    ' rows (IsGroup 0).
                    lsSql = lsSql & " ORDER BY IsGroup;"
                    liWhich = 29 'list type code
                    liTextBox = 1 'text box to return data Client

                Case 1 'Activity
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        lsSql = "SELECT  ActivityID AS ProjectID, ActivityID + ' |. ' + ActivityDescription  + ' |. ' +  " & _
                            "'" & Replace(CStr(Session("Activity_CustomLabel")), "'", "''") & "'  AS ID,0 as IsGroup"
                    Else
                        lsSql = "SELECT ActivityID AS ProjectID, ActivityID & "" |. "" & ActivityDescription & "" |. "" & '" & Replace(CStr(Session("Activity_CustomLabel")), "'", "''") & "' AS ID, 0 AS IsGroup"
                    End If

                    lsSql = lsSql & " FROM Activity WHERE IsInActive = 0"

                    lsSql = lsSql & " UNION "

                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        ' Result columns take their names from the first SELECT of a UNION, so the
                        ' alias AGID AS ActivityID still comes out as ProjectID.
                        lsSql = lsSql & " SELECT AGID AS ActivityID, AGID + ' |. ' + AGDesc  + ' |. ' +  " & _
                               "'" & Replace(CStr(Session("Activity_CustomLabel")), "'", "''") & " Group' AS ID, -1 AS IsGroup FROM ActivityGroup WHERE AGID <> 'ALL'"
                    Else
                        lsSql = lsSql & " SELECT AGID AS ActivityID, AGID & "" |. "" & AGDesc  & "" |. "" &  '" & Replace(CStr(Session("Activity_CustomLabel")), "'", "''") & " Group' AS ID, -1 AS IsGroup FROM ActivityGroup WHERE AGID <> 'ALL'"
                    End If


                    lsSql = lsSql & " ORDER BY IsGroup;"

                    liWhich = 29
                    'Activity
                    liTextBox = 4 'text box to return data 
                Case 2  'Employee
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        ' IsSub is part of the employee SELECT, so the group SELECT below must
                        ' also supply a fourth column in this position (IsVendorGroup AS IsSub).
                        lsSql = "SELECT  EmployeeID AS ProjectID, EmployeeID +  ' |. ' +  EmpFName + ' |. ' +   coalesce(EmpLName,'') + ' |. ' +  " & _
                                "'" & Replace(CStr(Session("gs_Employee_CusLabels_0")), "'", "''") & "' AS ID,IsSub, 0 AS IsGroup"
                    Else
                        lsSql = "SELECT EmployeeID AS ProjectID,EmployeeID & "" |. "" &  EmpFName & "" |. "" &   EmpLName & "" |. "" &  " & _
                                     "'" & Replace(CStr(Session("gs_Employee_CusLabels_0")), "'", "''") & "' AS  ID,IsSub, 0 AS IsGroup"
                    End If
                    ' IsSub set to NULL or 0 keeps the ordinary employees. The vendor case (7)
                    ' reads the same table with IsSub = -1.
                    lsSql = lsSql & " FROM Employee WHERE (IsSub IS NULL OR IsSub = 0)"
                    lsSql = lsSql & " UNION "

                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        ' IsVendorGroup = 0 keeps vendor groups out of the employee list, and the
                        ' 'ALL' group is excluded.
                        lsSql = lsSql & " SELECT EGID AS ProjectID, EGID + ' |. ' + EGName  + ' |. ' +  " & _
                                  "'" & Replace(CStr(Session("gs_Employee_CusLabels_0")), "'", "''") & " Group' AS ID,IsVendorGroup AS IsSub, -1 AS IsGroup FROM EmployeeGroup WHERE EGID <> 'ALL' AND IsVendorGroup = 0 "
                    Else
                        lsSql = lsSql & " SELECT EGID AS ProjectID, EGID & "" |. "" & EGName & "" |. "" &  '" & Replace(CStr(Session("gs_Employee_CusLabels_0")), "'", "''") & " Group' AS ID,IsVendorGroup AS IsSub, -1 AS IsGroup FROM EmployeeGroup WHERE EGID <> 'ALL' AND IsVendorGroup = 0 "
                    End If
                    lsSql = lsSql & " ORDER BY IsGroup;"

                    liWhich = 29
                    liTextBox = 0 'text box to return data Employee
                Case 3 'FeeSchedule ProjectID
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        ' The fee-schedule, budget and expense-fee-schedule cases have no groups.
                        ' They select only two columns, have no UNION or ORDER BY, and end the
                        ' statement with a semicolon here.
                        lsSql = "SELECT  FSID AS ProjectID, FSID + ' |. ' + coalesce(FSName,'')  AS ID "

                    Else
                        lsSql = "SELECT FSID AS ProjectID, FSID & "" |. "" & FSName  AS ID "

                    End If
                    lsSql = lsSql & " FROM FeeSchedule WHERE Status = 'Active';"

                    liWhich = 13 'list type code
                    liTextBox = 0 'text box to return data
                Case 4 'Budget GroupId
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        lsSql = "SELECT  BudgetID AS ProjectID, BudgetID + ' |. ' + coalesce(BudgetGroupDesc,'')  AS ID "
                    Else
                        lsSql = "SELECT BudgetID AS ProjectID, BudgetID & "" |. "" & BudgetGroupDesc  AS ID "
                    End If
                    ' Budget rows are split by IsEstimate. Case 4 reads 0 and case 9 reads -1,
                    ' from the same table with the same columns.
                    lsSql = lsSql & " FROM Budget WHERE IsEstimate = 0;"

                    liWhich = 15 'list type code
                    liTextBox = 0 'text box to return data
                Case 5 'Project
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        lsSql = "SELECT  ProjectID, ProjectID + ' |. ' + ProjectName + ' |. ' +  " & _
                                "'" & Replace(CStr(Session("gs_Project_CusLabels_0")), "'", "''") & "' AS ID,0 AS IsGroup"
                    Else
                        lsSql = "SELECT ProjectID,ProjectID & "" |. "" & ProjectName & "" |. "" &  '" & Replace(CStr(Session("gs_Project_CusLabels_0")), "'", "''") & "' AS ID, 0 AS IsGroup"
                    End If
                    lsSql = lsSql & " FROM Project"
                    'Filter project if the control is set
                    If Session("giProject_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                        lsSql = lsSql & " INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = '" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') EC "
                        lsSql = lsSql & " ON Project.ProjectID = EC.ControlID "
                    End If
                    Dim lsProjects As String
                    ' The PROJ_FILTERS setting for the upper-cased user is read and inserted as-is
                    ' into IN(...), so it must already be a list that is valid SQL.
                    lsProjects = gf_GetSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), "PROJ_FILTERS", "", True, UCase(Session("gs_UserID")))
                    ' A trailing comma would leave IN(...) ending in a comma. For example, P1,P2,
                    ' is trimmed to P1,P2.
                    If lsProjects.EndsWith(",") Then
                        lsProjects = lsProjects.Substring(0, lsProjects.Length - 1)
                    End If
                    ' An empty setting adds no filter. The filter is added before UNION, so it
                    ' limits only project rows, not project groups; with no join it starts the WHERE.
                    If lsProjects <> "" Then
                        ' When the join was added, the text ends with its ON clause, so the filter
                        ' is added there with AND.
                        lsSql = lsSql & If(lsSql.EndsWith(" FROM Project"), " WHERE", " AND") & " ProjectID IN(" & lsProjects & ") "
                    End If
                    lsSql = lsSql & " UNION "

                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        lsSql = lsSql & " SELECT PGID AS ProjectID,PGID + ' |. ' + PGName + ' |. ' +  " & _
                                "'" & Replace(CStr(Session("gs_Project_CusLabels_0")), "'", "''") & " Group' AS ID, -1 AS IsGroup FROM ProjectGroup WHERE PGID <> 'ALL'"
                    Else
                        lsSql = lsSql & " SELECT PGID AS ProjectID,PGID & "" |. "" & PGName & "" |. "" &  '" & Replace(CStr(Session("gs_Project_CusLabels_0")), "'", "''") & " Group'  AS ID, -1 AS IsGroup FROM ProjectGroup WHERE PGID <> 'ALL'"
                    End If


                    lsSql = lsSql & " ORDER BY IsGroup;"

                    liWhich = 29 'list type code
                    liTextBox = 3 'text box to return data
                Case 6 'Expense 
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        lsSql = "SELECT  ExpID AS ProjectID, ExpID + ' |. ' + ExpDescription  + ' |. ' +  " & _
                            "'" & Replace(CStr(Session("EC_CustomLabel")), "'", "''") & "' AS ID,0 as IsGroup"
                    Else
                        lsSql = "SELECT ExpID AS ProjectID,ExpID & "" |. "" & ExpDescription  & "" |. "" &  '" & Replace(CStr(Session("EC_CustomLabel")), "'", "''") & "' AS ID, 0 as IsGroup"
                    End If

                    lsSql = lsSql & " FROM Expense"

                    lsSql = lsSql & " UNION "

                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        ' XGID AS ExpID is renamed to ProjectID by the UNION, in the same way as
                        ' the other group SELECTs.
                        lsSql = lsSql & " SELECT XGID as ExpID, XGID + ' |. ' + XGName + ' |. ' +  " & _
                                "'" & Replace(CStr(Session("EC_CustomLabel")), "'", "''") & " Group' AS ID, -1 as IsGroup FROM ExpenseGroup WHERE XGID <> 'ALL'"
                    Else
                        lsSql = lsSql & " SELECT XGID as ExpID, XGID & "" |. "" & XGName & "" |. "" &  '" & Replace(CStr(Session("EC_CustomLabel")), "'", "''") & " Group' AS ID, -1 as IsGroup FROM ExpenseGroup WHERE XGID <> 'ALL'"
                    End If


                    lsSql = lsSql & " ORDER BY IsGroup;"

                    liWhich = 29
                    'Expense
                    liTextBox = 5 'text box to return data 
                Case 7 'vendor
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        lsSql = "SELECT  EmployeeID AS ProjectID, EmployeeID + ' |. ' + coalesce(EmpLName,'') + ' |. ' + coalesce(EmpFName,'') + ' |. ' +  " & _
                                "'" & Replace(CStr(Session("VNDRCustonLabel")), "'", "''") & "'  AS ID,IsSub, 0 AS IsGroup"
                    Else
                        lsSql = "SELECT EmployeeID AS ProjectID,EmployeeID & "" |. "" & EmpLName & "" |. "" & EmpFName  & "" |. "" &  '" & Replace(CStr(Session("VNDRCustonLabel")), "'", "''") & "' AS ID,IsSub, 0 AS IsGroup"
                    End If
                    ' Vendors are Employee rows with IsSub = -1. Unlike case 2, this case also
                    ' requires Status 'Active'.
                    lsSql = lsSql & " FROM Employee WHERE Status = 'Active' AND IsSub = -1"
                    lsSql = lsSql & " UNION "

                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        ' Only vendor groups (IsVendorGroup = -1) are kept, and the group excluded
                        ' here is 'All V' rather than 'ALL'.
                        lsSql = lsSql & " SELECT EGID AS EmployeeID,EGID + ' |. ' + EGName  + ' |. ' +  " & _
                                  "'" & Replace(CStr(Session("VNDRCustonLabel")), "'", "''") & " Group' AS ID,IsVendorGroup AS IsSub, -1 AS IsGroup FROM EmployeeGroup WHERE EGID <> 'All V' AND IsVendorGroup = -1 "
                    Else
                        lsSql = lsSql & " SELECT EGID AS EmployeeID,EGID & "" |. "" & EGName & "" |. "" &  '" & Replace(CStr(Session("VNDRCustonLabel")), "'", "''") & " Group' AS ID,IsVendorGroup AS IsSub, -1 AS IsGroup FROM EmployeeGroup WHERE EGID <> 'All V' AND IsVendorGroup = -1 "
                    End If
                    lsSql = lsSql & " ORDER BY IsGroup;"

                    liWhich = 29
                    liTextBox = 2 'text box to return data
                Case 8 'FeeScheduleExp
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        lsSql = "SELECT  FSExpID AS ProjectID, FSExpID + ' |. ' + coalesce(FSName,'')  AS ID "
                    Else
                        lsSql = "SELECT FSExpID AS ProjectID, FSExpID & "" |. "" & FSName  AS ID "
                    End If
                    lsSql = lsSql & " FROM FeeScheduleExp WHERE Status = 'Active';"

                    liWhich = 14 'list type code
                    liTextBox = 1 'text box to return data
                Case 9 'Budget ExpenseId
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        lsSql = "SELECT  BudgetID AS ProjectID, BudgetID + ' |. ' + coalesce(BudgetGroupDesc,'')  AS ID "
                    Else
                        lsSql = "SELECT BudgetID AS ProjectID, BudgetID & "" |. "" & BudgetGroupDesc  AS ID "
                    End If
                    lsSql = lsSql & " FROM Budget WHERE IsEstimate = -1;"

                    liWhich = 16 'list type code
                    liTextBox = 0 'text box to return data
            End Select

            ' The popup receives liWhich as txtBx, liTextBox as ReqObj and txtOldID as the control
            ' to fill. Setting Hidden1 to 1 marks on the page that the picker was opened.
            imgListOld.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=" & liWhich & "&ReqObj=" & liTextBox & "&reqtextbxName=txtOldID&flts=True','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();document.getElementById('Hidden1').value=1;")
            ' The second picker is shown and wired only while CmbMergeID is visible. It uses the
            ' same list code but fills CmbMergeID.
            If CmbMergeID.Visible = True Then
                imglistNew.Visible = True
                imglistNew.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=" & liWhich & "&ReqObj=" & liTextBox & "&reqtextbxName=CmbMergeID&flts=True','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();document.getElementById('Hidden1').value=1;")
            End If

            Dim cnGlobal As OleDb.OleDbConnection

            cnGlobal = CType(Session("CnGlobal"), OleDb.OleDbConnection)
            ' The query runs on the connection stored in the session, and
            ' Session("MaximumRecords") is passed along with it. The resulting table is kept in
            ' Session("SelectedID").
            ldt = mdlGProc.gf_GetDataTable(cnGlobal, lsSql, 1, 10, Session("MaximumRecords"), True)
            Session("SelectedID") = ldt

        Catch ex As Exception

            ' The exception message is shown to the user, and no rows or popup state are rolled
            ' back.
            Alert.Show(ex.Message, "alert")

        Finally

        End Try
    End Sub
#End Region


End Class
