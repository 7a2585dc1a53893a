' Applies one approval action chosen on the page (withdraw, approve, reject or submit to an
' approver) to the expense or time entries whose IDs the session holds, then saves them and sends
' one notification. Each method loads rows with a SELECT built from session filter text and finds
' each requested ID in the loaded table. It changes ApprovalStatus, ApprovedBy, the posted flag
' and LastUpdated in memory, and hands each found row to mdlGProc.gp_ProcessWorkFlow. Changed rows
' are written back in one adapter update after the loop, and the mail goes out last, using the
' action and email list left by the final entry processed.
Imports System.Data.OleDb

Partial Public Class SubmitForm
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Handles expense entries through the open connection passed in. Session SubmitELIDs must hold
    ''' a string array, because For Each over Nothing throws. The radio buttons and combos are read
    ''' per entry, but since they do not change during the call, every entry takes the same branch.
    ''' </summary>
    Friend Sub cmdSubmit_ClickEL(ByVal conn As OleDbConnection)
        Dim ls_EmailList() As String
        Dim lo_Rows() As DataRow
        Dim lo_DS As DataSet
        Dim ls_ID As String
        Dim ls_IDs() As String
        Dim lo_CmdBuilder As OleDbCommandBuilder
        Dim ls_PrevApprover As String = ""
        Dim ls_NotifyEmpID, ls_Message As String
        Dim lo_Adapter As OleDbDataAdapter
        Dim ls_SQL As String
        Dim ls_Action As String = ""
        Dim ls_SubmitTo, ls_SpecifiedID As String
        Dim lo_Modified() As DataRow

        ls_NotifyEmpID = Nothing
        ls_IDs = CType(Session("SubmitELIDs"), String())
        lo_DS = New DataSet
        ' The SELECT reads ExpenseLog alone, so the command builder below can derive the UPDATE
        ' that Update issues after the loop from it.
        ls_SQL = "SELECT ExpenseLog.ELID, ExpenseLog.EmployeeID, ExpenseLog.ProjectID, ExpenseLog.ExpID, ExpenseLog.ELDescription, ExpenseLog.ELCost, ExpenseLog.ELMarkup, ExpenseLog.ELBillable, ExpenseLog.ELChgAmt, ExpenseLog.ELMemo, ExpenseLog.ELBilled, ExpenseLog.ELBilled, ExpenseLog.ELDate, ExpenseLog.TransactionID, ExpenseLog.ELUnits, ExpenseLog.TransNumOld, ExpenseLog.ELMemoFlag, ExpenseLog.ELPosted, ExpenseLog.ELFlag1, ExpenseLog.ELFlag2, ExpenseLog.ELFlag3, ExpenseLog.ELTax1, ExpenseLog.ELTax2, ExpenseLog.ELTax3, ExpenseLog.ELTaxFlag, ExpenseLog.Reimbursable, ExpenseLog.ELPaid, ExpenseLog.IsProduct, ExpenseLog.isSub, ExpenseLog.LastUpdated, ExpenseLog.ApprovedBy, ExpenseLog.ApprovalStatus FROM ExpenseLog "
        ' The session text is appended as the rest of the statement, so it limits which rows are
        ' loaded. A requested ID whose row was not loaded finds no match below and is passed over
        ' without a message.
        If Session("TEReviewer") = False Then
            ls_SQL = ls_SQL + Session("EL_Where")
        Else
            ls_SQL = ls_SQL + Session("ELRevSqlWhere")
        End If
        lo_Adapter = New OleDbDataAdapter(ls_SQL, conn)
        ' The builder generates the UPDATE command from the adapter's SELECT when
        ' lo_Adapter.Update runs, so it must be created on this adapter before that call.
        lo_CmdBuilder = New OleDbCommandBuilder(lo_Adapter)
        lo_Adapter.Fill(lo_DS, "DataEL")
        ls_Message = "Selected entries were successfully Submitted for Approval"

        For Each ls_ID In ls_IDs
            If ls_ID IsNot Nothing Then
                ' The ID is placed in quotes in a DataTable filter expression. Only the first
                ' matching row is used afterwards.
                lo_Rows = lo_DS.Tables("DataEL").Select("ELID='" & ls_ID.ToString() & "'")
            Else
                lo_Rows = Nothing
            End If

            If lo_Rows IsNot Nothing AndAlso lo_Rows.Length > 0 Then
                ' Only entries whose ELPosted is 0 are changed. Any other value leaves the row as
                ' loaded and replaces the success message.
                If lo_Rows(0)("ELPosted") = 0 Then
                    ' Withdraw returns an entry to status 0 only from DBNull or 1. Entries at 2, 3
                    ' or 4 keep their status.
                    If rbUnSubmit.Checked Then
                        If IsDBNull(lo_Rows(0)("ApprovalStatus")) OrElse lo_Rows(0)("ApprovalStatus") = 1 Then
                            lo_Rows(0).BeginEdit()
                            lo_Rows(0)("ApprovalStatus") = 0
                            ls_NotifyEmpID = CStr(lo_Rows(0)("EmployeeID"))
                            lo_Rows(0).EndEdit()
                        End If
                    ElseIf rbApprove.Checked Then
                        ' Approving one's own entry takes this branch only when own-time approval
                        ' is on. And evaluates both sides, so the employee ID comparison runs even
                        ' when the flag is off. Approve does not check the current status, so an
                        ' entry at any status becomes 2.
                        If Session("gi_ELAllowApproveOwnTime") = True And lo_Rows(0)("EmployeeID").ToString().ToUpper() = Session("gs_UserID").ToUpper() Then
                            lo_Rows(0).BeginEdit()
                            lo_Rows(0)("ApprovalStatus") = 2
                            ' With the Payroll choice, ELPosted stays 0, so the entry can still be
                            ' changed by later runs. Any other choice sets -1, which the ELPosted
                            ' = 0 test above then excludes.
                            If cmbSubmitType.SelectedValue = "Payroll" Then
                                lo_Rows(0)("ELPosted") = 0
                            Else
                                lo_Rows(0)("ELPosted") = -1
                            End If
                            ls_PrevApprover = lo_Rows(0)("ApprovedBy") & ""
                            lo_Rows(0)("ApprovedBy") = Session("gs_UserID")
                            ' ls_EmpEntryBelongTo is not a local of this method, so the value
                            ' written here stays set after the call returns.
                            ls_EmpEntryBelongTo = lo_Rows(0)("EmployeeID") & ""
                            ls_NotifyEmpID = ls_EmpEntryBelongTo
                            lo_Rows(0).EndEdit()
                            ' ls_Action is overwritten for each approved entry, so only the last
                            ' one counts. For example, if three entries are approved and
                            ' ff_BuildEmailList returns False for the third, ls_Action ends as ""
                            ' and no notification is sent for any of them.
                            If ff_BuildEmailList(ls_EmailList, ls_EmpEntryBelongTo.Trim()) Then
                                ls_Action = "Approve Expense"
                            Else
                                ls_Action = ""
                            End If
                        ElseIf Not (Session("giELAllowPost") = False Or (Session("gi_ELAllowApproveOwnTime") = False And lo_Rows(0)("EmployeeID").ToString().ToUpper() = Session("gs_UserID").ToUpper())) Then
                            lo_Rows(0).BeginEdit()
                            lo_Rows(0)("ApprovalStatus") = 2
                            If cmbSubmitType.SelectedValue = "Payroll" Then
                                lo_Rows(0)("ELPosted") = 0
                            Else
                                lo_Rows(0)("ELPosted") = -1
                            End If
                            ls_PrevApprover = lo_Rows(0)("ApprovedBy") & ""
                            lo_Rows(0)("ApprovedBy") = Session("gs_UserID")
                            ls_EmpEntryBelongTo = lo_Rows(0)("EmployeeID") & ""
                            ls_NotifyEmpID = ls_EmpEntryBelongTo
                            lo_Rows(0).EndEdit()
                            If ff_BuildEmailList(ls_EmailList, ls_EmpEntryBelongTo.Trim()) Then
                                ls_Action = "Approve Expense"
                            Else
                                ls_Action = ""
                            End If
                        End If
                    ElseIf rbReject.Checked Then
                        ' Reject acts only on status 1 or 3. The IsDBNull test runs first through
                        ' AndAlso, so the numeric comparisons never see DBNull.
                        If Not IsDBNull(lo_Rows(0)("ApprovalStatus")) AndAlso (lo_Rows(0)("ApprovalStatus") = 1 Or lo_Rows(0)("ApprovalStatus") = 3) Then
                            lo_Rows(0).BeginEdit()
                            lo_Rows(0)("ApprovalStatus") = 4
                            ls_PrevApprover = lo_Rows(0)("ApprovedBy") & ""
                            ls_EmpEntryBelongTo = lo_Rows(0)("EmployeeID") & ""
                            ls_NotifyEmpID = ls_EmpEntryBelongTo
                            lo_Rows(0).EndEdit()
                            If ff_BuildEmailList(ls_EmailList, ls_EmpEntryBelongTo.Trim()) Then
                                ls_Action = "Reject Expense"
                            Else
                                ls_Action = ""
                            End If
                        End If
                    Else
                        ' BeginEdit here pairs with the EndEdit after the LastUpdated assignment
                        ' below, so both submit options and the timestamp form one edit.
                        lo_Rows(0).BeginEdit()
                        ls_SubmitTo = ""
                        If rbClientmanager.Checked Or rbProjManager.Checked Or rbEmpManager.Checked Then
                            ' The approver is looked up from the entry's project, so entries from
                            ' different projects in one call can go to different approvers.
                            ls_SubmitTo = mdlGProc.gp_GetSubmitToID(Me.Page, lo_Rows(0)("ProjectID").ToString(), "")
                            ' Transitions: DBNull, 0 or 4 go to 1 with the new approver. 1 goes to
                            ' 3 when the approver changes and otherwise stays 1. Entries at 2 or 3
                            ' keep their status and ApprovedBy and only get a new LastUpdated.
                            If IsDBNull(lo_Rows(0)("ApprovalStatus")) Then
                                lo_Rows(0)("ApprovalStatus") = 1
                                lo_Rows(0)("ApprovedBy") = ls_SubmitTo
                                ls_NotifyEmpID = ls_SubmitTo
                            ElseIf lo_Rows(0)("ApprovalStatus") = 0 Then
                                lo_Rows(0)("ApprovalStatus") = 1
                                lo_Rows(0)("ApprovedBy") = ls_SubmitTo
                                ls_NotifyEmpID = ls_SubmitTo
                            ElseIf lo_Rows(0)("ApprovalStatus") = 1 Then
                                ' For example, if an entry at 1 is approved by A and is
                                ' resubmitted to B, it becomes 3 with ApprovedBy B. Resubmitted to
                                ' A, it stays 1 and ApprovedBy is rewritten with the same value.
                                If ls_SubmitTo <> lo_Rows(0)("ApprovedBy") Then
                                    lo_Rows(0)("ApprovalStatus") = 3
                                End If
                                lo_Rows(0)("ApprovedBy") = ls_SubmitTo
                                ls_NotifyEmpID = ls_SubmitTo
                            ElseIf lo_Rows(0)("ApprovalStatus") = 4 Then
                                lo_Rows(0)("ApprovalStatus") = 1
                                lo_Rows(0)("ApprovedBy") = ls_SubmitTo
                                ls_NotifyEmpID = ls_SubmitTo
                            End If
                            If ff_BuildEmailList(ls_EmailList, ls_SubmitTo) Then
                                ls_Action = "Submit Expense"
                            Else
                                ls_Action = ""
                            End If
                        End If
                        ' This check is a separate If and not an ElseIf of the manager options, so
                        ' it relies on the radio buttons being exclusive.
                        If rbSubmitTo.Checked Then
                            If cmbEmp.Items.Count = 0 Then
                                ' Returning here skips the save and the notification, so any rows
                                ' changed for earlier IDs in this call are not written.
                                Exit Sub
                            End If
                            ls_SpecifiedID = cmbEmp.SelectedValue.ToString().ToUpper().Trim()
                            If ls_SpecifiedID <> "SUPERVISOR" Then
                                ' Values other than SUPERVISOR must contain the separator. For
                                ' example, "E42|. NAME" gives "E42". Without the separator,
                                ' IndexOf returns -1 and Substring throws.
                                ls_SpecifiedID = ls_SpecifiedID.Substring(0, ls_SpecifiedID.IndexOf("|. "))
                            End If
                            ls_NotifyEmpID = ls_SpecifiedID
                            If IsDBNull(lo_Rows(0)("ApprovalStatus")) Then
                                lo_Rows(0)("ApprovalStatus") = 1
                                lo_Rows(0)("ApprovedBy") = ls_SpecifiedID
                                ls_NotifyEmpID = ls_SpecifiedID
                            ElseIf lo_Rows(0)("ApprovalStatus") = 0 Then
                                lo_Rows(0)("ApprovalStatus") = 1
                                lo_Rows(0)("ApprovedBy") = ls_SpecifiedID
                                ls_NotifyEmpID = ls_SpecifiedID
                            ElseIf lo_Rows(0)("ApprovalStatus") = 1 Then
                                If ls_SpecifiedID <> lo_Rows(0)("ApprovedBy") Then
                                    lo_Rows(0)("ApprovalStatus") = 3
                                End If
                                lo_Rows(0)("ApprovedBy") = ls_SpecifiedID
                                ls_NotifyEmpID = ls_SpecifiedID
                            ElseIf lo_Rows(0)("ApprovalStatus") = 4 Then
                                lo_Rows(0)("ApprovalStatus") = 1
                                lo_Rows(0)("ApprovedBy") = ls_SpecifiedID
                                ls_NotifyEmpID = ls_SpecifiedID
                            End If
                            ' The ID is kept in ViewState, so it is carried in the page across the
                            ' postback as well as used for the email list.
                            ViewState("Specified_ID") = ls_SpecifiedID.Trim()
                            If ff_BuildEmailList(ls_EmailList, CStr(ViewState("Specified_ID"))) Then
                                ls_Action = "Submit Expense"
                            Else
                                ls_Action = ""
                            End If
                        End If
                    End If
                    ' This runs for every unposted entry, whichever action was taken. As a result,
                    ' each such row ends up Modified and is saved even when its status did not
                    ' change. The server's local time is converted to UTC.
                    lo_Rows(0)("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)
                    lo_Rows(0).EndEdit()
                Else
                    ' The message is only set here. The loop continues, and the row still goes to
                    ' the workflow call below.
                    ls_Message = "Some of the Entries were skipped because they were already Approved"
                End If
                ' The workflow runs for each entry that was found, sent to the approver chosen
                ' above (none for withdraw, approve and reject), and it is handed ls_EmailList.
                mdlGProc.gp_ProcessWorkFlow(Me.Page, lo_Rows(0), "ExpenseLog", If(rbSubmitTo.Checked, ls_SpecifiedID, ls_SubmitTo), ls_EmailList)
            End If
        Next

        ' Only rows in the ModifiedCurrent state are sent to Update, so rows that were loaded but
        ' not touched issue no commands. Update sends one command per row.
        If lo_DS.HasChanges(DataRowState.Modified) Then
            lo_Modified = lo_DS.Tables("DataEL").Select(Nothing, Nothing, DataViewRowState.ModifiedCurrent)
            lo_Adapter.Update(lo_DS.Tables("DataEL").Select(Nothing, Nothing, DataViewRowState.ModifiedCurrent))
        End If
        lo_Rows = Nothing

        ' The OrElse checks for Nothing before Length is read. The mail goes to the list built for
        ' the final qualifying entry, sent once with the current user as sender.
        If ls_Action <> "" And Not (IsNothing(ls_EmailList) OrElse ls_EmailList.Length <= 0) Then
            fp_SendNotification(ls_EmailList, CStr(Session("gs_UserID")), ls_Action, conn, "Submit")
        End If
    End Sub

    ''' <summary>
    ''' Follows the same flow as cmdSubmit_ClickEL, for time entries listed in SubmitTEIDs. It adds
    ''' an optional Other1 value. An error in the loop, the save or the notification is passed on,
    ''' as in cmdSubmit_ClickEL, so the caller does not go back to its screen as though it had saved.
    ''' </summary>
    Friend Sub cmdSubmit_ClickTC(ByVal conn As OleDbConnection)
        Dim ls_EmailList() As String
        Dim lo_DS As DataSet
        Dim lo_CmdBuilder As OleDbCommandBuilder
        Dim ls_PrevApprover, ls_NotifyEmpID As String
        Dim lo_Adapter As OleDbDataAdapter
        Dim ls_SQL, ls_Action As String
        ' As with the expense IDs, Session SubmitTEIDs must hold a string array for the loop
        ' below.
        Dim ls_TEIDs() As String = CType(Session("SubmitTEIDs"), String())

        lo_DS = New DataSet
        ls_Action = ""
        ls_NotifyEmpID = ""
        ls_SQL = "SELECT TimeEntry.ProjectID, TimeEntry.EmployeeID,TimeEntry.TEPosted, TimeEntry.LastUpdated,TimeEntry.TEBillStatus,TimeEntry.TEID,TimeEntry.ApprovedBy, TimeEntry.ApprovalStatus "
        ' Other1 is selected only when the custom validation flag is set, so the writes to Other1
        ' further down must run under the same flag, or the column will not exist in dataTE.
        If Session("UseCustomSubmitalValidation") = True Then
            ls_SQL &= ",TimeEntry.Other1 "
        End If
        ls_SQL &= " FROM TimeEntry "
        ' The flags are tried in order and the first True one picks the filter. If none is True,
        ' nothing is appended and the whole TimeEntry table is loaded.
        If Session("FROM_TCSV") = True Then
            ls_SQL = ls_SQL + Session("TCSV_Where")
        ElseIf Session("FROM_TCWV") = True Then
            ls_SQL = ls_SQL + Session("TCWV_Where")
        ElseIf Session("SIMPLETE") = True Then
            ls_SQL = ls_SQL + Session("TCST_Where")
        ElseIf Session("TEReviewer") = True Then
            ls_SQL = ls_SQL + Session("TERevSqlWhere")
        End If
        lo_Adapter = New OleDbDataAdapter(ls_SQL, conn)
        lo_CmdBuilder = New OleDbCommandBuilder(lo_Adapter)
        ' Constraint checking on the filled set is turned off, so the in-memory rows are not
        ' checked against the dataset's key and null rules when they are filled or edited.
        lo_DS.EnforceConstraints = False
        lo_Adapter.Fill(lo_DS, "dataTE")

        Dim lo_Rows() As DataRow
        Dim ls_Message, ls_ID, ls_SubmitTo, ls_SpecifiedID As String
        Dim lo_Modified() As DataRow

        Try
            ls_Message = "Selected entries were successfully Submitted for Approval"

            For Each ls_ID In ls_TEIDs
                If ls_ID IsNot Nothing Then
                    lo_Rows = lo_DS.Tables("dataTE").Select("TEID='" & ls_ID.ToString() & "'")
                Else
                    lo_Rows = Nothing
                End If

                If lo_Rows IsNot Nothing AndAlso lo_Rows.Length > 0 Then
                    ' Unlike the expense method, an already posted entry is still updated when
                    ' custom validation is on; see the ElseIf after this block.
                    If lo_Rows(0)("TEPosted") = 0 Then
                        If rbUnSubmit.Checked Then
                            If IsDBNull(lo_Rows(0)("ApprovalStatus")) OrElse lo_Rows(0)("ApprovalStatus") = 1 Then
                                lo_Rows(0).BeginEdit()
                                lo_Rows(0)("ApprovalStatus") = 0
                                ls_NotifyEmpID = lo_Rows(0)("EmployeeID") & ""
                                lo_Rows(0).EndEdit()
                            End If
                        ElseIf rbApprove.Checked Then
                            ' The approval rules match the expense method, but they read the
                            ' time-entry own-approval flag.
                            If Session("gi_TEAllowApproveOwnTime") = True And lo_Rows(0)("EmployeeID").ToString().ToUpper() = Session("gs_UserID").ToUpper() Then
                                lo_Rows(0).BeginEdit()
                                lo_Rows(0)("ApprovalStatus") = 2
                                If cmbSubmitType.SelectedValue = "Payroll" Then
                                    lo_Rows(0)("TEPosted") = 0
                                Else
                                    lo_Rows(0)("TEPosted") = -1
                                End If
                                ls_PrevApprover = lo_Rows(0)("ApprovedBy") & ""
                                lo_Rows(0)("ApprovedBy") = Session("gs_UserID")
                                ls_EmpEntryBelongTo = lo_Rows(0)("EmployeeID") & ""
                                ls_NotifyEmpID = ls_EmpEntryBelongTo
                                lo_Rows(0).EndEdit()
                                If ff_BuildEmailList(ls_EmailList, ls_EmpEntryBelongTo.Trim()) Then
                                    ls_Action = "Approve Time"
                                Else
                                    ls_Action = ""
                                End If
                            ElseIf Not (Session("giAllowToApproveTEs") = False Or (Session("gi_TEAllowApproveOwnTime") = False And lo_Rows(0)("EmployeeID").ToString().ToUpper() = Session("gs_UserID").ToUpper())) Then
                                lo_Rows(0).BeginEdit()
                                lo_Rows(0)("ApprovalStatus") = 2
                                If cmbSubmitType.SelectedValue = "Payroll" Then
                                    lo_Rows(0)("TEPosted") = 0
                                Else
                                    lo_Rows(0)("TEPosted") = -1
                                End If
                                ls_PrevApprover = lo_Rows(0)("ApprovedBy") & ""
                                lo_Rows(0)("ApprovedBy") = Session("gs_UserID")
                                ls_EmpEntryBelongTo = lo_Rows(0)("EmployeeID") & ""
                                ls_NotifyEmpID = ls_EmpEntryBelongTo
                                lo_Rows(0).EndEdit()
                                If ff_BuildEmailList(ls_EmailList, ls_EmpEntryBelongTo.Trim()) Then
                                    ls_Action = "Approve Time"
                                Else
                                    ls_Action = ""
                                End If
                            End If
                        ElseIf rbReject.Checked Then
                            ' The employee is recorded as the one to notify before the status
                            ' test, so it is set even when the entry is not at 1 or 3 and stays
                            ' unchanged.
                            ls_NotifyEmpID = lo_Rows(0)("EmployeeID") & ""
                            If Not IsDBNull(lo_Rows(0)("ApprovalStatus")) AndAlso (lo_Rows(0)("ApprovalStatus") = 1 Or lo_Rows(0)("ApprovalStatus") = 3) Then
                                lo_Rows(0).BeginEdit()
                                lo_Rows(0)("ApprovalStatus") = 4
                                ls_PrevApprover = lo_Rows(0)("ApprovedBy") & ""
                                ls_EmpEntryBelongTo = lo_Rows(0)("EmployeeID") & ""
                                ls_NotifyEmpID = ls_EmpEntryBelongTo
                                lo_Rows(0).EndEdit()
                                If ff_BuildEmailList(ls_EmailList, ls_EmpEntryBelongTo.Trim()) Then
                                    ls_Action = "Reject Time"
                                Else
                                    ls_Action = ""
                                End If
                            End If
                        Else
                            lo_Rows(0).BeginEdit()
                            ls_SubmitTo = ""
                            If rbClientmanager.Checked Or rbProjManager.Checked Or rbEmpManager.Checked Then
                                ls_SubmitTo = mdlGProc.gp_GetSubmitToID(Me.Page, lo_Rows(0)("ProjectID").ToString(), "")
                                If IsDBNull(lo_Rows(0)("ApprovalStatus")) Then
                                    lo_Rows(0)("ApprovalStatus") = 1
                                    lo_Rows(0)("ApprovedBy") = ls_SubmitTo
                                    ls_NotifyEmpID = ls_SubmitTo
                                ElseIf lo_Rows(0)("ApprovalStatus") = 0 Then
                                    lo_Rows(0)("ApprovalStatus") = 1
                                    lo_Rows(0)("ApprovedBy") = ls_SubmitTo
                                    ls_NotifyEmpID = ls_SubmitTo
                                ElseIf lo_Rows(0)("ApprovalStatus") = 1 Then
                                    ' Here, unlike the expense method, ApprovedBy and the notify
                                    ' target are only rewritten when the approver changes. An
                                    ' entry at 1 that is resubmitted to the same approver keeps
                                    ' its values.
                                    If ls_SubmitTo <> lo_Rows(0)("ApprovedBy") Then
                                        lo_Rows(0)("ApprovalStatus") = 3
                                        lo_Rows(0)("ApprovedBy") = ls_SubmitTo
                                        ls_NotifyEmpID = ls_SubmitTo
                                    End If
                                ElseIf lo_Rows(0)("ApprovalStatus") = 4 Then
                                    lo_Rows(0)("ApprovalStatus") = 1
                                    lo_Rows(0)("ApprovedBy") = ls_SubmitTo
                                    ls_NotifyEmpID = ls_SubmitTo
                                End If
                                ' The custom value is stored only on the manager submit path. It
                                ' is stored only when the column was added to the SELECT.
                                If Session("UseCustomSubmitalValidation") = True Then
                                    lo_Rows(0)("Other1") = cmbCustomValidationDropDown.SelectedValue
                                End If
                                If ff_BuildEmailList(ls_EmailList, ls_SubmitTo) Then
                                    ls_Action = "Submit Time"
                                Else
                                    ls_Action = ""
                                End If
                            End If
                            If rbSubmitTo.Checked Then
                                If cmbEmp.Items.Count = 0 Then
                                    Exit Sub
                                End If
                                ls_SpecifiedID = cmbEmp.SelectedValue.ToString().ToUpper().Trim()
                                If ls_SpecifiedID <> "SUPERVISOR" Then
                                    ' The same parsing as for expenses applies: a value other than
                                    ' SUPERVISOR must contain "|. ", or Substring throws.
                                    ls_SpecifiedID = ls_SpecifiedID.Substring(0, ls_SpecifiedID.IndexOf("|. "))
                                End If
                                ls_NotifyEmpID = ls_SpecifiedID
                                If IsDBNull(lo_Rows(0)("ApprovalStatus")) Then
                                    lo_Rows(0)("ApprovalStatus") = 1
                                    lo_Rows(0)("ApprovedBy") = ls_SpecifiedID
                                    ls_NotifyEmpID = ls_SpecifiedID
                                ElseIf lo_Rows(0)("ApprovalStatus") = 0 Then
                                    lo_Rows(0)("ApprovalStatus") = 1
                                    lo_Rows(0)("ApprovedBy") = ls_SpecifiedID
                                    ls_NotifyEmpID = ls_SpecifiedID
                                ElseIf lo_Rows(0)("ApprovalStatus") = 1 Then
                                    If ls_SpecifiedID <> lo_Rows(0)("ApprovedBy") Then
                                        lo_Rows(0)("ApprovalStatus") = 3
                                    End If
                                    lo_Rows(0)("ApprovedBy") = ls_SpecifiedID
                                    ls_NotifyEmpID = ls_SpecifiedID
                                ElseIf lo_Rows(0)("ApprovalStatus") = 4 Then
                                    lo_Rows(0)("ApprovalStatus") = 1
                                    lo_Rows(0)("ApprovedBy") = ls_SpecifiedID
                                    ls_NotifyEmpID = ls_SpecifiedID
                                End If
                                ViewState("Specified_ID") = ls_SpecifiedID.Trim()
                                If ff_BuildEmailList(ls_EmailList, CStr(ViewState("Specified_ID"))) Then
                                    ls_Action = "Submit Time"
                                Else
                                    ls_Action = ""
                                End If
                            End If
                        End If
                        lo_Rows(0)("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)
                        lo_Rows(0).EndEdit()
                    ElseIf Session("UseCustomSubmitalValidation") = True Then
                        lo_Rows(0).BeginEdit()
                        lo_Rows(0)("Other1") = cmbCustomValidationDropDown.SelectedValue
                        lo_Rows(0)("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)
                        lo_Rows(0).EndEdit()
                    Else
                        ls_Message = "Some of the Time Entries were skipped because they were already Approved"
                    End If
                    ' This runs for every found row, including posted entries that were skipped or
                    ' only had Other1 set.
                    mdlGProc.gp_ProcessWorkFlow(Me.Page, lo_Rows(0), "TimeEntry", If(rbSubmitTo.Checked, ls_SpecifiedID, ls_SubmitTo), ls_EmailList)
                End If
            Next

            If lo_DS.HasChanges(DataRowState.Modified) Then
                lo_Modified = lo_DS.Tables("dataTE").Select(Nothing, Nothing, DataViewRowState.ModifiedCurrent)
                ' As in the expense method, only rows edited in the loop are written, through the
                ' command built from the TimeEntry SELECT.
                lo_Adapter.Update(lo_DS.Tables("dataTE").Select(Nothing, Nothing, DataViewRowState.ModifiedCurrent))
            End If
            lo_Rows = Nothing

            If ls_Action <> "" And Not (IsNothing(ls_EmailList) OrElse ls_EmailList.Length <= 0) Then
                fp_SendNotification(ls_EmailList, CStr(Session("gs_UserID")), ls_Action, conn, "Submit")
            End If
        Catch ex As Exception
            ' Throw without an argument rethrows the same exception and keeps its original stack
            ' trace.
            Throw
        End Try
    End Sub
End Class
