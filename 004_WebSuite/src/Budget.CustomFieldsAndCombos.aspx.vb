' Fills the budget page's dropdown lists and the session-cached lookup tables, and copies custom
' "Other" field values from a query into three text boxes. Every lookup query puts an ID and its
' description into one display column, written with + and coalesce when the session provider is
' "SQL" and with & otherwise. Lists bound here get an empty first row, while the employee,
' activity and expense tables go only into Session for the AJAX extenders. fp_FillCombos runs
' fp_FillBudgetCombo first, then fp_FillEmpCombo, which stores the table that fp_FillEmployeeCombo
' reads, so that order must be kept. Each method catches every exception and does nothing with it,
' so a failed query just leaves its controls unfilled.
Imports Microsoft.VisualBasic
Imports System
Imports System.Web
Imports System.Web.UI.WebControls
Imports Microsoft.VisualBasic.CompilerServices
Imports System.Math
Imports CrystalDecisions
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared

Partial Public Class Budget
    Inherits System.Web.UI.Page

#Region " Custom Fields Code"

    ''' <summary>
    ''' Reads each row of sSQL and sets TxtOther1 to TxtOther3 according to the type the caller
    ''' gives for each field. "String", "Text" or "" copies the value as is. "Numeric", "Date" or
    ''' "Currency" copies it only when CustomLabel lists the same cFieldType for that field of
    ''' str_cTablename, and otherwise clears the box. For example, Other1Type "Date" against a
    ''' stored "Numeric" gives "". Any other type leaves the box untouched. With several rows, each
    ''' row overwrites the boxes, so the last row wins.
    ''' </summary>
    Protected Sub fp_OnTextChangeCheckCustomFieldsFromActivity_Expense(ByVal sSQL As String, ByVal Other1Type As String, ByVal Other2Type As String, ByVal Other3Type As String, ByVal str_cTablename As String)


        Dim cmdFillFields As OleDb.OleDbCommand
        Dim drFillFields As OleDb.OleDbDataReader = Nothing
        cmdFillFields = Nothing
        ' Doubles single quotes so the table name can sit inside the quoted literals of the
        ' CustomLabel lookups below; O'Brien becomes O''Brien.
        str_cTablename = Replace(str_cTablename, "'", "''")

        Try
            cmdFillFields = New OleDb.OleDbCommand(sSQL, Session("cnGlobal"))
            drFillFields = cmdFillFields.ExecuteReader
            If drFillFields.HasRows = True Then

                While drFillFields.Read

                    Select Case Other1Type

                        Case "String", "Text", ""

                            ' Appending "" turns a DBNull column into an empty string, which Text
                            ' can take.
                            TxtOther1.Text = drFillFields.Item("Other1") & ""

                        Case "Numeric"

                            ' IIf evaluates both branches, so the column is read even when the
                            ' type does not match, and the CustomLabel lookup runs again for every
                            ' row read.
                            TxtOther1.Text = IIf(gf_ExecuteQueryScalar("Select cFieldType from CustomLabel where cTablename='" & str_cTablename & "' and cFieldName='Other1'", Session("cnGlobal")).ToString = "Numeric", drFillFields.Item("Other1") & "", "")
                        Case "Date"

                            TxtOther1.Text = IIf(gf_ExecuteQueryScalar("Select cFieldType from CustomLabel where cTablename='" & str_cTablename & "' and cFieldName='Other1'", Session("cnGlobal")).ToString = "Date", drFillFields.Item("Other1") & "", "")


                        Case "Currency"

                            TxtOther1.Text = IIf(gf_ExecuteQueryScalar("Select cFieldType from CustomLabel where cTablename='" & str_cTablename & "' and cFieldName='Other1'", Session("cnGlobal")).ToString = "Currency", drFillFields.Item("Other1") & "", "")

                    End Select

                    Select Case Other2Type

                        Case "String", "Text", ""

                            TxtOther2.Text = drFillFields.Item("Other2") & ""

                        Case "Numeric"

                            TxtOther2.Text = IIf(gf_ExecuteQueryScalar("Select cFieldType from CustomLabel where cTablename='" & str_cTablename & "' and cFieldName='Other2'", Session("cnGlobal")).ToString = "Numeric", drFillFields.Item("Other2") & "", "")
                        Case "Date"

                            TxtOther2.Text = IIf(gf_ExecuteQueryScalar("Select cFieldType from CustomLabel where cTablename='" & str_cTablename & "' and cFieldName='Other2'", Session("cnGlobal")).ToString = "Date", drFillFields.Item("Other2") & "", "")

                        Case "Currency"

                            TxtOther2.Text = IIf(gf_ExecuteQueryScalar("Select cFieldType from CustomLabel where cTablename='" & str_cTablename & "' and cFieldName='Other2'", Session("cnGlobal")).ToString = "Currency", drFillFields.Item("Other2") & "", "")

                    End Select

                    Select Case Other3Type

                        Case "String", "Text", ""

                            TxtOther3.Text = drFillFields.Item("Other3") & ""

                        Case "Numeric"

                            TxtOther3.Text = IIf(gf_ExecuteQueryScalar("Select cFieldType from CustomLabel where cTablename='" & str_cTablename & "' and cFieldName='Other3'", Session("cnGlobal")).ToString = "Numeric", drFillFields.Item("Other3") & "", "")
                        Case "Date"

                            TxtOther3.Text = IIf(gf_ExecuteQueryScalar("Select cFieldType from CustomLabel where cTablename='" & str_cTablename & "' and cFieldName='Other3'", Session("cnGlobal")).ToString = "Date", drFillFields.Item("Other3") & "", "")


                        Case "Currency"

                            TxtOther3.Text = IIf(gf_ExecuteQueryScalar("Select cFieldType from CustomLabel where cTablename='" & str_cTablename & "' and cFieldName='Other3'", Session("cnGlobal")).ToString = "Currency", drFillFields.Item("Other3") & "", "")

                    End Select

                End While ' While drFillFields.Read

            End If ' If drFillFields.HasRows = True Then
            ' Setting the reader to Nothing after closing it keeps the Finally block from closing
            ' it a second time; on an exception, Finally does the close instead.
            drFillFields.Close()
            drFillFields = Nothing
        Catch ex As Exception
        Finally
            If Not drFillFields Is Nothing Then
                drFillFields.Close()
                drFillFields = Nothing
            End If
            cmdFillFields = Nothing
            sSQL = Nothing
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Hides the employee, activity and expense inputs and their group lists while imgBudget is
    ''' visible, and shows them all otherwise; nothing else is changed.
    ''' </summary>
    Private Sub HideShowCombos()
        If imgBudget.Visible = True Then
            txtEmp.Visible = False
            ddEmpGroupId.Visible = False
            txtact.Visible = False
            lnkactList.Visible = False
            ddAGID.Visible = False
            txtExp.Visible = False
            lnkExpList.Visible = False
            ddXGID.Visible = False
        Else
            txtEmp.Visible = True
            ddEmpGroupId.Visible = True
            txtact.Visible = True
            lnkactList.Visible = True
            ddAGID.Visible = True
            txtExp.Visible = True
            lnkExpList.Visible = True
            ddXGID.Visible = True
        End If
    End Sub

    Private Sub fp_FillEmpCombo()

        Try


            ' The SQL form wraps the nullable columns in coalesce so a NULL name does not blank
            ' the whole display string.
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                sSql = "Select EmployeeID,  EmployeeID + ' |. ' + coalesce(EmpLName,'') + ' |. ' + coalesce(EmpFName,'') + ' |. ' +  coalesce(EmpTitle,'') as ID  "
            Else
                sSql = "SELECT EmployeeID, EmployeeID & "" |. "" & EmpLName & "" |. "" & EmpFName & "" |. "" & EmpTitle as ID  "
            End If
            ' Employees whose IsSub is non-zero appear only when chkShowVendors is checked; only
            ' Status 'Active' rows are read either way.
            If chkShowVendors.Checked = True Then ''ckecked on
                sSql &= " from Employee WHERE Status ='Active'"

            Else ''ckecked off
                sSql &= " from Employee WHERE Status ='Active'and IsSub = 0"

            End If

            dt = gf_GetDataTable(Session("cnGlobal"), sSql, 1, 10, Session("MaximumRecords"), True)
            ' The table is not bound here; it is kept in Session for the employee combo to pick
            ' up.
            Session("BudgetEmployeeTableAJAX") = dt


        Catch ex As Exception
        End Try


    End Sub

    Private Sub fp_FillCombos()

        Try

            ' Only the budget, fee schedule, employee group and expense group lists depend on this
            ' flag, which is compared with the string "False"; everything after End If runs even
            ' when the session has expired.
            If Session.Item("SessionExpired") = "False" Then '''The current session is not expired
                fp_FillBudgetCombo(ddBudgetId)

                If UCase(Session("gs_DataProvider")) = "SQL" Then
                    sSql = "Select FSID,  FSID + ' |. ' + coalesce(FSName,'') as myText  "
                Else
                    sSql = "SELECT FSID, FSID & "" |. "" & FSName as myText  "
                End If
                sSql &= " from FeeSchedule WHERE Status ='Active'"

                ddSFS.DataValueField = "FSID"
                ddSFS.DataTextField = "myText"

                dt = gf_GetDataTable(Session("cnGlobal"), sSql, 1, 10, Session("MaximumRecords"), True)


                ' A new row whose first column is an empty string goes in at position 0, so the
                ' list opens on a blank choice instead of the first fee schedule.
                dr = dt.NewRow()
                dr.Item(0) = ""

                dt.Rows.InsertAt(dr, 0)

                ddSFS.DataSource = dt
                ddSFS.DataBind()

                If UCase(Session("gs_DataProvider")) = "SQL" Then
                    sSql = "Select FSExpID,  FSExpID + ' |. ' + coalesce(FSName,'') as myText  "
                Else
                    sSql = "SELECT FSExpID, FSExpID & "" |. "" & FSName as myText  "
                End If

                sSql &= " from FeeScheduleExp WHERE Status ='Active'"

                ddEFS.DataValueField = "FSExpID"
                ddEFS.DataTextField = "myText"

                dt = gf_GetDataTable(Session("cnGlobal"), sSql, 1, 10, Session("MaximumRecords"), True)


                ' Same blank first entry for the expense fee schedule list.
                dr = dt.NewRow()
                dr.Item(0) = ""

                dt.Rows.InsertAt(dr, 0)

                ddEFS.DataSource = dt
                ddEFS.DataBind()


                If UCase(Session("gs_DataProvider")) = "SQL" Then
                    sSql = "Select EGID,  EGID + ' |. ' + coalesce(EGName,'') as ID  "
                Else
                    sSql = "SELECT EGID, EGID & "" |. "" & EGName as ID  "
                End If
                sSql &= " from EmployeeGroup"
                sSql &= " WHERE IsInActive = 0 "

                ddEmpGroupId.DataValueField = "EGID"
                ddEmpGroupId.DataTextField = "ID"
                dt = gf_GetDataTable(Session("cnGlobal"), sSql, 1, 10, Session("MaximumRecords"), True)
                ' Employee and expense groups get the same blank first entry and list only rows
                ' with IsInActive = 0.
                dr = dt.NewRow()
                dr.Item(0) = ""
                dt.Rows.InsertAt(dr, 0)
                ddEmpGroupId.DataSource = dt
                ddEmpGroupId.DataBind()

                If UCase(Session("gs_DataProvider")) = "SQL" Then
                    sSql = "Select XGID,  XGID + ' |. ' + coalesce(XGName,'') as ID  "
                Else
                    sSql = "SELECT XGID, XGID & "" |. "" & XGName as ID  "
                End If
                sSql &= " from ExpenseGroup"
                sSql &= " WHERE IsInActive = 0 "

                ddXGID.DataValueField = "XGID"
                ddXGID.DataTextField = "ID"
                dt = gf_GetDataTable(Session("cnGlobal"), sSql, 1, 10, Session("MaximumRecords"), True)
                dr = dt.NewRow()
                dr.Item(0) = ""
                dt.Rows.InsertAt(dr, 0)
                ddXGID.DataSource = dt
                ddXGID.DataBind()
            End If

            ' fill combo for AJAX extender
            fp_FillEmpCombo() 'get the table from here
            fp_FillEmployeeCombo() 'fill the combo box from here

            If UCase(Session("gs_DataProvider")) = "SQL" Then
                sSql = "SELECT ActivityID,  ActivityID + ' |. ' + coalesce(ActivityDescription,'') as ID  "
            Else
                sSql = "SELECT ActivityID, ActivityID & "" |. "" & ActivityDescription as ID  "
            End If
            sSql &= " FROM Activity "


            ' When the skip flag is off, security is on and the user is not SUPERVISOR (checked
            ' without regard to case), activities are limited to those listed for this user in
            ' EmployeeControl with ControlType 2. For example, user jsmith sees only the
            ' ActivityIDs in rows where EmployeeID = 'jsmith'.
            If Session("giBudget_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                sSql += " INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 2 AND EmployeeControl.EmployeeID = '" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') EC "
                sSql += " ON Activity.ActivityID = EC.ControlID "
            End If

            ' The WHERE clause is appended after the optional join, so the inactive filter holds
            ' with or without the security restriction.
            sSql &= " WHERE IsInActive = 0 "

            dt = gf_GetDataTable(Session("cnGlobal"), sSql, 1, 10, Session("MaximumRecords"), True)
            Session("BudgetActTableAJAX") = dt

            If UCase(Session("gs_DataProvider")) = "SQL" Then
                sSql = "Select AGID,  AGID + ' |. ' + coalesce(AGDesc,'') as ID  "
            Else
                sSql = "SELECT AGID, AGID & "" |. "" & AGDesc as ID  "
            End If
            sSql &= " from ActivityGroup"
            sSql &= " WHERE IsInActive = 0 "

            ddAGID.DataValueField = "AGID"
            ddAGID.DataTextField = "ID"
            dt = gf_GetDataTable(Session("cnGlobal"), sSql, 1, 10, Session("MaximumRecords"), True)
            ' The activity group table is cached for the AJAX extender and also bound to ddAGID
            ' with a blank first row.
            Session("BudgetAGTableAJAX") = dt
            dr = dt.NewRow()
            dr.Item(0) = ""
            dt.Rows.InsertAt(dr, 0)
            ddAGID.DataSource = dt
            ddAGID.DataBind()


            If UCase(Session("gs_DataProvider")) = "SQL" Then
                sSql = "Select ExpID,  ExpID + ' |. ' + coalesce(ExpDescription,'') as ID  "
            Else
                sSql = "SELECT ExpID, ExpID & "" |. "" & ExpDescription as ID  "
            End If

            sSql &= " FROM Expense "
            ' Same user restriction as for activities, but on ControlType 3 and ExpID.
            If Session("giBudget_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                sSql += " INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 3 AND EmployeeControl.EmployeeID = '" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') EC "
                sSql += " ON Expense.ExpID = EC.ControlID "
            End If

            sSql &= " WHERE IsInActive=0 "
            dt = gf_GetDataTable(Session("cnGlobal"), sSql, 1, 10, Session("MaximumRecords"), True)
            Session("BudgetExpTableAJAX") = dt
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Binds active budgets into whichever list is passed in, with no blank first row. Estimates
    ''' are always left out, and the list is sorted by BudgetID.
    ''' </summary>
    Private Sub fp_FillBudgetCombo(ByVal budgetCombo As DropDownList)

        Try

            If UCase(Session("gs_DataProvider")) = "SQL" Then
                sSql = "Select BudgetID,  BudgetID + ' |. ' + coalesce(BudgetGroupDesc,'') as myText  "
            Else
                sSql = "SELECT BudgetID, BudgetID & "" |. "" & BudgetGroupDesc  as myText  "
            End If
            ' With ChkApprovedOnly checked, the clause reads "WHERE isLocked=-1 AND IsEstimate=0",
            ' so only locked budgets are listed. Unchecked, only the estimate filter remains.
            sSql += " from Budget WHERE " & IIf(ChkApprovedOnly.Checked = True, " isLocked=-1 AND ", "")
            sSql &= " IsEstimate=0 ORDER BY BudgetID;"

            budgetCombo.DataValueField = "BudgetID"
            budgetCombo.DataTextField = "myText"
            budgetCombo.DataSource = gf_GetDataTable(Session("cnGlobal"), sSql, 1, 10, Session("MaximumRecords"), True)
            budgetCombo.DataBind()
        Catch ex As Exception
        End Try
    End Sub

End Class
