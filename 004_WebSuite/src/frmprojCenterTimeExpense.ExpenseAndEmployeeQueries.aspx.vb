' Builds the SQL text for the expense rows on the time and expense review page, and handles two
' events of the reviewer grid. ff_getELQuery builds the whole query from the page's date
' dropdowns, filter checkboxes, session permissions and the view-by choice, and calls
' ff_GetEmpQuery for the IN subquery that limits projects or employees. ff_GetEmpQuery reads the
' user's security string on every call to decide whether that subquery must be joined to the
' user's assigned projects. The grid handlers keep the sort choice in ViewState and label the
' header cells by their position.
Imports System.Data.OleDb
Imports System.Web.UI.WebControls
Imports Microsoft.VisualBasic.Strings
Imports System.Web.UI
Imports System.Web


Partial Public Class ProjectCenter_frmprojCenterTimeExpense
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Returns the full SELECT for expense rows and also stores its WHERE clause in session state;
    ''' any failure is rethrown, so the caller sees it.
    ''' </summary>
    Private Function ff_getELQuery() As String
        Dim ls_SQL As String
        Dim ls_Where As String
        Dim ldt_FromDate As String
        Dim ldt_ToDate As String

        ls_Where = String.Empty

        Try

            ' Every column is aliased to a shared name (TYPE, ID, dDate, CRate, BRate and so on),
            ' so the grid can bind to these names rather than to ExpenseLog's own column names.
            ls_SQL = "SELECT 'Expense' as TYPE, ExpenseLog.ELID as ID, ExpenseLog.EmployeeID as EmployeeID, " & _
                         "ExpenseLog.ProjectID  as ProjectID, " & _
                         "ExpenseLog.ExpID as ItemID, " & _
                         "ExpenseLog.ELUnits  as Units, " & _
                         "ExpenseLog.ELDescription as Description, " & _
                         " ExpenseLog.ELDate as dDate, " & _
                         "ExpenseLog.ELBillable as  Billed, " & _
                         "ExpenseLog.ELCost as CRate," & _
                         "ExpenseLog.ELChgAmt  as BRate, " & _
                         "ExpenseLog.ApprovalStatus  as ApprovalStatus, " & _
                         "ExpenseLog.ApprovedBy  as ApprovedBy, " & _
                         "ExpenseLog.ELPosted as Approved, " & _
                         " TransactionTable.TransactionInvNum as InvNum, ExpenseLog.ELBilled as BillStatus, " & _
                         "ELMemoFlag as MemoExists, " & _
                         "ShowMemoOnInvoice, ShowMemoOnJournal, " & _
                         "ExpenseLog.VendorBillID as VendorBillID, CreatedOn," & _
                         "ELMemo AS Memo22, " & _
                         " ExpenseLog.Other1, ExpenseLog.Other2, ExpenseLog.Other3 "

            ' OT and CT are constant zeros here, so each expense row still carries the columns
            ' that the grid's Over Time and Comp Time cells use.
            ls_SQL = ls_SQL & " ,ExpenseLog.ELMarkup as MU, " & _
                    "ExpenseLog.ELChgAmt as ChgAmount, " & _
                    "ExpenseLog.ELXtra as Xtra, " & _
                    "0 as OT, " & _
                    "0 as CT, " & _
                    " "

            ' CAmount is computed per row as cost times units, for example 12.50 × 4 = 50, and
            ' aHours repeats ELUnits under a second name.
            ls_SQL = ls_SQL & " ExpenseLog.ELFlag1 as Flag1, " & _
                    "ExpenseLog.ELFlag2 as Flag2, " & _
                    "ExpenseLog.ELFlag3 as Flag3,ExpenseLog.ELCost*ExpenseLog.ELUnits as CAmount,ExpenseLog.HasLinkedFiles, ExpenseLog.Classification,ExpenseLog.ELUnits as aHours"

            ' The LEFT JOIN keeps expense rows that have no transaction, and InvNum is then NULL.
            ls_SQL = ls_SQL & " FROM ExpenseLog " & _
                         " LEFT JOIN TransactionTable ON ExpenseLog.TransactionID = " & _
                         " TransactionTable.TransactionID "


            ' Where Clause start
            ls_Where = " WHERE (ExpenseLog.ELDate BETWEEN "

            ' Each bound of the date range is built from three dropdowns (day, month, year) and
            ' then put into US form by MakeUSDATE before it goes into the SQL.
            ldt_FromDate = mdlGProc.gf_ConvertDateToString(ddFromDay.SelectedValue.Trim, _
                                ddFromMonth.SelectedValue.Trim, _
                                ddFromYear.SelectedValue.Trim)
            ldt_ToDate = mdlGProc.gf_ConvertDateToString(ddToDay.SelectedValue.Trim, _
                                ddToMonth.SelectedValue.Trim, _
                                ddToYear.SelectedValue.Trim)

            ' The date literal delimiters depend on the provider: any value other than "SQL" gets
            ' Access-style #date#, and SQL Server gets quoted 'date' strings.
            If UCase(Session("gs_DataProvider")) <> "SQL" Then
                'For OleDb
                ls_Where = ls_Where & "#" & mdlGProc.MakeUSDATE(ldt_FromDate, False) & "# AND #" & _
                                mdlGProc.MakeUSDATE(ldt_ToDate, False) & "#)"
            Else
                'For SQL
                ls_Where = ls_Where & "'" & mdlGProc.MakeUSDATE(ldt_FromDate, False) & "' AND '" & _
                                mdlGProc.MakeUSDATE(ldt_ToDate, False) & "')"
            End If

            ' Each checked box adds one more AND condition, so opposite pairs cancel out: with
            ' both Billed Only and UnBilled Only checked, ELBilled must be 'P' and also NULL or
            ' not 'P', which returns no rows.
            If chkBilledOnly.Checked = True Then
                ls_Where = ls_Where & " AND (ExpenseLog.ELBilled = 'P') "
            End If
            If chkUnBilledOnly.Checked = True Then
                ls_Where = ls_Where & " AND (ExpenseLog.ELBilled IS NULL OR ExpenseLog.ELBilled <> 'P') "
            End If
            ' Approved is stored as -1, the Access-style True value.
            If chkApprovedOnly.Checked = True Then
                ls_Where = ls_Where & " AND (ExpenseLog.ELPosted = -1) "
            End If
            If chkUnApprovedOnly.Checked = True Then
                ' Under SQL comparison rules, rows whose ELPosted is NULL do not satisfy <> -1, so
                ' they are left out here.
                ls_Where = ls_Where & " AND (ExpenseLog.ELPosted <> -1) "
            End If
            If chkSubmittedOnly.Checked = True Then
                ls_Where = ls_Where & " AND (ExpenseLog.ApprovalStatus = 1) "
            End If
            If chkUnSubmittedOnly.Checked = True Then
                ' "Not submitted" covers both a NULL status and 0; 1 means submitted and 4
                ' rejected.
                ls_Where = ls_Where & " AND ((ExpenseLog.ApprovalStatus IS NULL) OR (ExpenseLog.ApprovalStatus = 0)) "
            End If
            If chkRejectedOnly.Checked = True Then
                ls_Where = ls_Where & " AND (ExpenseLog.ApprovalStatus = 4) "
            End If
            If Chck_ShowVendorBills.Checked = True Then
                ls_Where = ls_Where & " AND (ExpenseLog.VendorBillID is not null) "
            End If
            If Chck_ShowBillableOnly.Checked = True Then
                ls_Where = ls_Where & " AND (ExpenseLog.ELBillable=-1) "
            End If
            If Chck_ShowNonBillableOnly.Checked = True Then
                ls_Where = ls_Where & " AND (ExpenseLog.ELBillable=0) "
            End If

            ' Without the read-all-employees permission, the user sees only their own rows, or,
            ' with the manager permission, their own rows plus those of employees whose EmpManager
            ' is this user.
            If Session("giELReadAllEmpData") = False Then
                If Session("gi_ELAllow_RUD_EmpMNGR") = True Then
                    ls_Where = ls_Where & " AND ((ExpenseLog.EmployeeID = '" & Session("gs_UserID").ToString & "') " & _
                        "OR (ExpenseLog.EmployeeID in (Select EmployeeID from Employee where EmpManager='" & Session("gs_UserID").ToString & "'))) "
                Else
                    ls_Where = ls_Where & " AND (ExpenseLog.EmployeeID = '" & Session("gs_UserID").ToString & "') "
                End If
            End If

            'If View By is Project
            If cmbViewBy.Text = Session("gs_Project_CusLabels_0") & "s" Or _
                cmbViewBy.Text = Session("gs_Project_CusLabels_0") & " Groups" Then
                ' For the project views, the subquery from ff_GetEmpQuery returns ProjectIDs, so
                ' the filter applies to ExpenseLog.ProjectID.
                ls_Where = ls_Where & " AND ExpenseLog.ProjectID IN (" & ff_GetEmpQuery() & ")"
            Else
                ' Let Approved By options show all data
                If cmbViewBy.Text <> "Approved By" Then
                    ' For any other view except Approved By, ff_GetEmpQuery returns every
                    ' EmployeeID, so this condition only removes rows whose employee is not in the
                    ' Employee table.
                    ls_Where = ls_Where & " AND ExpenseLog.EmployeeID IN (" & ff_GetEmpQuery() & ")"
                Else
                    ' Approved By skips the employee subquery and shows only rows with
                    ' ApprovalStatus 2, optionally within an ApprovedBy range.
                    ls_Where = ls_Where & " AND ExpenseLog.ApprovalStatus=2 "
                    If txtFrom.Text <> "" And txtTo.Text <> "" Then
                        ' The range applies only when both boxes are filled; single quotes are
                        ' doubled so that a name like O'Neil stays one literal.
                        ls_Where = ls_Where & " AND (ExpenseLog.ApprovedBy Between '" & txtFrom.Text.Replace("'", "''") & "' and  '" & txtTo.Text.Replace("'", "''") & "')"
                    End If
                End If

            End If

            If Me.ViewState("giViewTEndExpForProjsImanage") = True Then
                ' The ViewState flag limits rows to projects whose Project.EmployeeID is the
                ' current user.
                ls_Where = ls_Where & " AND ( ExpenseLog.ProjectID IN (SELECT ProjectID FROM Project WHERE EmployeeID='" & Session("gs_UserID").ToString & "')) "
            End If

            ' The WHERE clause alone is kept in session state, separate from the full SQL this
            ' function returns.
            Session("ELRevSqlWherePC") = ls_Where

            ls_SQL = ls_SQL & ls_Where


            ff_getELQuery = ls_SQL

        Catch ex As Exception

            ' The failure goes on to the caller, whose Catch tells the user.
            Throw

        End Try
    End Function

    ''' <summary>
    ''' Returns the subquery for ff_getELQuery's IN list: ProjectIDs for the project views, or all
    ''' EmployeeIDs otherwise; any exception yields an empty string.
    ''' </summary>
    Private Function ff_GetEmpQuery() As String
        Dim ls_SQL As String
        Dim li_FieldType As Short
        Dim lb_HasRowFilter As Boolean
        Dim lb_TimeExpPriv As Boolean

        Const lk_SecLength As Short = 16 'SQL server user table (UserSecurity column) has 16 columns
        Dim lr_Security(lk_SecLength - 1) As Byte
        Dim li_BytePos As Short
        Dim ls_DefaultSettings, ls_SecuritySettings As String

        Dim currentID As String

        Try
            currentID = cmbViewBy.Text
            ' This default is returned unchanged whenever the view-by text matches neither project
            ' label.
            ls_SQL = "SELECT EmployeeID FROM Employee"

            'default security level of 'granted'
            For li_BytePos = 0 To lr_Security.Length - 1
                ' All 16 security positions start as granted; the string "1" converts to the byte
                ' value 1.
                lr_Security(li_BytePos) = "1"
            Next
            ' The settings come back as single-character flags separated by pipes, and an empty
            ' flag shows up as two adjacent pipes.
            ls_DefaultSettings = gf_GetSecuritySettings(16, Session("gs_UserID"), Session("cnGlobal"), True, False) ' True = For  getting Security Settings


            'Replacing blank entries with '1'

            ls_SecuritySettings = ls_DefaultSettings

            ' Replace does not reuse the pipe it has just inserted, so one pass turns "1|||0" into
            ' "1|1||0" and a second pass gives "1|1|1|0". Three passes fill runs of up to four
            ' empty flags.
            ls_SecuritySettings = ls_SecuritySettings.Replace("||", "|1|")
            ls_SecuritySettings = ls_SecuritySettings.Replace("||", "|1|")
            ls_SecuritySettings = ls_SecuritySettings.Replace("||", "|1|")

            ' A leading pipe is taken to mean the string is wrapped in pipes, so both the first
            ' and the last character are dropped: "|1|0|" becomes "1|0".
            If Left(ls_SecuritySettings, 1) = "|" Then ls_SecuritySettings = Mid(ls_SecuritySettings, 2, ls_SecuritySettings.Length - 2)

            'for access rights of flags and memo
            For li_BytePos = 0 To Len(Trim(ls_SecuritySettings)) - 1 Step 2
                Try
                    ' The loop steps by two to read only the flag characters between pipes;
                    ' li_FieldType counts flags, and any flag past the 16th throws and is ignored
                    ' by the empty Catch.
                    lr_Security(li_FieldType) = "1"
                Catch ex As System.Exception
                End Try
                Try
                    lr_Security(li_FieldType) = ls_SecuritySettings.Substring(li_BytePos, 1)
                Catch ex As System.Exception
                End Try

                li_FieldType = li_FieldType + 1
            Next

            'Checking Time and Expense Administrative Privileges
            lb_TimeExpPriv = True
            ' Below five paid users the admin privilege is always granted; otherwise flag 14
            ' decides, so a missing or blank flag 14 (reset to 1) also grants it.
            If TimeLockRegLic.gvi_NumOfPaidUsers < 5 Then
                lb_TimeExpPriv = True
            Else
                If lr_Security(14) = 1 Then 'If user has privilege
                    lb_TimeExpPriv = True
                Else
                    lb_TimeExpPriv = False
                End If
            End If

            ' Only the two project views, matched against the custom project label plus "s" or "
            ' Groups", replace the default subquery.
            Select Case cmbViewBy.SelectedItem.Text
                '---- Project 
                Case Session("gs_Project_CusLabels_0") & "s", Session("gs_Project_CusLabels_0") & " Groups"

                    lb_HasRowFilter = True
                    'NOTES HERE EC is the employee control table
                    If txtFrom.Text = "" Or txtTo.Text = "" Then

                        ' With either range box empty, every project is eligible, subject only to
                        ' the security join.
                        ls_SQL = "SELECT ProjectID " & _
                                 "FROM Project "

                        'Adding employee settings to filter 
                        If (lb_TimeExpPriv = False And Session("gb_SecurityOn") = True) And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                            ' The join applies only for a user without the admin privilege while
                            ' security is on, and never for SUPERVISOR; it restricts projects to
                            ' the user's EmployeeControl entries with ControlType 1.
                            ls_SQL = ls_SQL + "INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE ControlType = 1 AND EmployeeControl.EmployeeID = '" & Session("gs_UserID") & "') EC "
                            ls_SQL = ls_SQL + "ON Project.ProjectID = EC.ControlID "
                        End If
                    Else

                        ls_SQL = "SELECT ProjectID  " & _
                                "FROM Project "

                        'Adding employee settings to filter 
                        If (lb_TimeExpPriv = False And Session("gb_SecurityOn") = True) And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                            ls_SQL = ls_SQL + "INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE ControlType = 1 AND EmployeeControl.EmployeeID = '" & Session("gs_UserID") & "') EC "
                            ls_SQL = ls_SQL + "ON Project.ProjectID = EC.ControlID "
                        End If

                        ' The range is compared as text, so BETWEEN follows string order: 'P10'
                        ' sorts before 'P9'.
                        ls_SQL = ls_SQL + "WHERE ProjectID BETWEEN '" & txtFrom.Text.Replace("'", "''") & "' AND '" & txtTo.Text.Replace("'", "''") & "' "
                    End If

            End Select

            ff_GetEmpQuery = ls_SQL

        Catch ex As Exception

            ' An empty result leaves the caller's IN list without a subquery.
            ff_GetEmpQuery = String.Empty

        End Try
    End Function

    ''' <summary>
    ''' Only a Sort command with the SortApproved argument sets the sort expression; any other grid
    ''' command clears it, so the sort goes back to default.
    ''' </summary>
    Protected Sub grdReviewer_ItemCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles grdReviewer.ItemCommand
        If (e.CommandName = "Sort") And (e.CommandArgument = "SortApproved") Then
            Me.ViewState("SortExpression") = "Approved"
        Else
            Me.ViewState("SortExpression") = Nothing
        End If

    End Sub
    ''' <summary>
    ''' Tooltips are set by cell position, so they must follow the grid's column order; adding or
    ''' moving a column means shifting these indices.
    ''' </summary>
    Private Sub grdReviewer_ItemCreated(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles grdReviewer.ItemCreated
        If e.Item.ItemType = ListItemType.Header Then
            ' The first header cell is the select-all checkbox.
            e.Item.Cells(0).ToolTip = "click to select all"
            e.Item.Cells(1).ToolTip = "Time / Expense Date"
            e.Item.Cells(2).ToolTip = "Employee ID"
            e.Item.Cells(3).ToolTip = "Project ID"
            e.Item.Cells(4).ToolTip = "Service / Expense ID"
            e.Item.Cells(5).ToolTip = "Description"
            e.Item.Cells(6).ToolTip = "Hrs./ Units"
            e.Item.Cells(7).ToolTip = "Cost Rate"
            e.Item.Cells(8).ToolTip = "Bill Rate"
            e.Item.Cells(9).ToolTip = "Invoice Number"
            e.Item.Cells(10).ToolTip = "Amount"
            e.Item.Cells(11).ToolTip = "Billable"
            e.Item.Cells(12).ToolTip = "Memo Status"
            e.Item.Cells(13).ToolTip = "Type (Time or Expense)"
            e.Item.Cells(14).ToolTip = "Approval Status"
            e.Item.Cells(15).ToolTip = "Bill Status"
            e.Item.Cells(16).ToolTip = "TEEXPID"
            e.Item.Cells(17).ToolTip = "Approved By"
            e.Item.Cells(18).ToolTip = "Approved Entries"
            e.Item.Cells(19).ToolTip = "Memo On Invoice"
            e.Item.Cells(20).ToolTip = "Memo On Journal"
            e.Item.Cells(21).ToolTip = "Vendor Bill"
            e.Item.Cells(22).ToolTip = "Cost Amount"
            e.Item.Cells(23).ToolTip = "Save your memo"
            e.Item.Cells(24).ToolTip = "Other 1"
            e.Item.Cells(25).ToolTip = "Other 2"
            e.Item.Cells(26).ToolTip = "Other 3"
            e.Item.Cells(27).ToolTip = "Mark Up / Write Up Write Down"
            e.Item.Cells(28).ToolTip = "Xtra"
            e.Item.Cells(29).ToolTip = "Over Time"
            e.Item.Cells(30).ToolTip = "Comp Time"
            e.Item.Cells(31).ToolTip = "Flag 1"
            e.Item.Cells(32).ToolTip = "Flag 2"
            e.Item.Cells(33).ToolTip = "Flag 3"
            e.Item.Cells(34).ToolTip = "Created On Date"
            e.Item.Cells(35).ToolTip = "Link File attached if any"
            e.Item.Cells(36).ToolTip = "Classification"
            e.Item.Cells(37).ToolTip = "aHours"
            e.Item.Cells(38).ToolTip = "Click the Blue icon to view more details"
        End If

    End Sub
End Class
