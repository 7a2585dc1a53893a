' Forwards a submitted entry to the approver role picked in cmbEmp, and prepares the submit
' panel's controls. fp_ForwardWorkFlow reads the role, checks the latest WorkFlow row for the
' record, then sets ApprovalStatus to 3 on the table that matches pEntryType and logs the step
' through gf_WriteToWorkFlow. fp_SqlText and fp_SqlGuid shape request values before they are
' joined into the SQL strings. The other methods set the radio buttons' browser behavior, disable
' options, apply custom labels from the session and build a confirm message.
Imports System.Web.UI.WebControls

Partial Public Class SubmitForm
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Works only from request parameters pEntryType, pLinkedRecordID and pWorkFlowType, the
    ''' session connection, and the cmbEmp and txtMemo controls; both count checks must return "0"
    ''' before anything is written.
    ''' </summary>
    Private Sub fp_ForwardWorkFlow()
        Dim lsSql As String
        Dim lsCnt As String
        Dim lsTextMemo As String
        Dim ltxtBox As TextBox
        Dim lsSentTo_Role As String = Nothing

        ' IndexOf > 0 needs at least one character before the "|. " separator; the text before it,
        ' trimmed, is the role, so "Lead |. 42" gives "Lead". With no separator, or one at
        ' position 0, only the text "SUPERVISOR" in any case is kept, and otherwise lsSentTo_Role
        ' stays Nothing.
        If cmbEmp.SelectedItem.Text.IndexOf("|. ") > 0 Then
            lsSentTo_Role = cmbEmp.SelectedItem.Text.Substring(0, cmbEmp.SelectedItem.Text.IndexOf("|. ")).Trim
        Else
            If cmbEmp.SelectedItem.Text.ToUpper = "SUPERVISOR" Then
                lsSentTo_Role = cmbEmp.SelectedItem.Text
            End If
        End If

        ' Any exception, such as a missing or non-numeric pEntryType in CDbl, ends the method
        ' and is passed on to the caller.
        Try
            ' this cannot Forward , if entry is already, Approved
            lsSql = "SELECT Count(*) FROM WorkFlow "
            ' The derived table WF holds, for each LinkedRecordID of this workflow type, its
            ' latest LastUpdated; joining on both columns keeps only each record's newest WorkFlow
            ' row.
            lsSql = lsSql & " INNER JOIN (SELECT WorkFlow.LinkedRecordID, Max(WorkFlow.LastUpdated) AS MaxOfLastUpdated"
            lsSql = lsSql & " FROM WorkFlow WHERE WorkFlowType = '" & fp_SqlText(Request.Params("pWorkFlowType")) & "'"
            lsSql = lsSql & " GROUP BY WorkFlow.LinkedRecordID) AS WF "
            lsSql = lsSql & " ON ((WorkFlow.LinkedRecordID = WF.LinkedRecordID) "
            lsSql = lsSql & " AND (WorkFlow.LastUpdated = WF.MaxOfLastUpdated)) "
            lsSql = lsSql & " WHERE "
            lsSql = lsSql & " EntryType = " & CDbl(Request.Params("pEntryType"))
            lsSql = lsSql & " AND WorkFlow.LinkedRecordID = '" & fp_SqlText(Request.Params("pLinkedRecordID")) & "'"
            lsSql = lsSql & " AND WorkFlowType = '" & fp_SqlText(Request.Params("pWorkFlowType")) & "'"
            lsSql = lsSql & " AND WorkFlowAction = 3"
            lsSql = lsSql & ";"
            lsCnt = mdlGProc.gf_ExecuteQueryScalar(lsSql, Session("cnGlobal"))
            ' The scalar is compared as text, so any count other than "0" leaves the method with
            ' no update and no log.
            If lsCnt <> "0" Then
                Exit Sub
            End If
            lsSql = "SELECT Count(*) FROM WorkFlow "
            lsSql = lsSql & " INNER JOIN (SELECT WorkFlow.LinkedRecordID, Max(WorkFlow.LastUpdated) AS MaxOfLastUpdated"
            lsSql = lsSql & " FROM WorkFlow WHERE WorkFlowType = '" & fp_SqlText(Request.Params("pWorkFlowType")) & "'"
            lsSql = lsSql & " GROUP BY WorkFlow.LinkedRecordID) AS WF "
            lsSql = lsSql & " ON ((WorkFlow.LinkedRecordID = WF.LinkedRecordID) "
            lsSql = lsSql & " AND (WorkFlow.LastUpdated = WF.MaxOfLastUpdated)) "
            lsSql = lsSql & " WHERE "
            lsSql = lsSql & " EntryType = " & CDbl(Request.Params("pEntryType"))
            lsSql = lsSql & " AND WorkFlow.LinkedRecordID = '" & fp_SqlText(Request.Params("pLinkedRecordID")) & "'"
            lsSql = lsSql & " AND WorkFlowType = '" & fp_SqlText(Request.Params("pWorkFlowType")) & "'"
            ' Blocks when the newest row has any action other than 1, or is action 1 already sent
            ' to this same role. Forwarding goes on only when there is no newest row for this
            ' entry type, or it is action 1 sent to a different role.
            lsSql = lsSql & " AND ((WorkFlowAction <> 1 ) OR (WorkFlowAction = 1 AND SentTo = '" & fp_SqlText(lsSentTo_Role) & "' ))"
            lsSql = lsSql & ";"
            lsCnt = mdlGProc.gf_ExecuteQueryScalar(lsSql, Session("cnGlobal"))
            If lsCnt <> "0" Then
                Exit Sub
            End If

            ' Entry types 8, 7, 9, 15 and 11 update TimeEntry, ExpenseLog, TransactionTable,
            ' PurchaseOrder and VendorBill; any other type passes both checks and changes nothing.
            If CDbl(Request.Params("pEntryType")) = 8 Then
                lsSql = "UPDATE TimeEntry SET "
                lsSql = lsSql & " ApprovalStatus = 3 "
                lsSql = lsSql & " , ApprovedBy = '" & fp_SqlText(lsSentTo_Role.Trim) & "'"
                ' The ApprovalStatus = 1 filter means only rows still in that status move to 3.
                lsSql = lsSql & " WHERE (ApprovalStatus = 1) AND TEID = "
                ' Jet takes a {guid {...}} literal, while other providers get the id as a quoted
                ' string in braces; either way the id is only inserted when fp_SqlGuid accepts it.
                If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                    lsSql = lsSql & " {guid {" & fp_SqlGuid(Request.Params("pLinkedRecordID")) & "}}"
                Else
                    lsSql = lsSql & " '{" & fp_SqlGuid(Request.Params("pLinkedRecordID")) & "}'"
                End If
                lsSql = lsSql & ";"
                ' The UPDATE runs through the scalar helper and its result is not used.
                mdlGProc.gf_ExecuteQueryScalar(lsSql, Session("cnGlobal"))
                'add workflow log
                ltxtBox = txtMemo : lsTextMemo = ltxtBox.Text
                ' Logs action 3 for entry type 8 with the current user, the target role, the memo
                ' text and the workflow type; the last four arguments are fixed.
                gf_WriteToWorkFlow(Request.Params("pLinkedRecordID"), 8, 3, Session("gs_UserID"), lsSentTo_Role, lsTextMemo, Request.Params("pWorkFlowType"), Nothing, Nothing, "", -1)
                ltxtBox.Text = lsTextMemo

            ElseIf CDbl(Request.Params("pEntryType")) = 7 Then
                lsSql = "UPDATE ExpenseLog SET "
                lsSql = lsSql & " ApprovalStatus = 3 "
                lsSql = lsSql & " , ApprovedBy = '" & fp_SqlText(lsSentTo_Role.Trim) & "'"
                lsSql = lsSql & " WHERE (ApprovalStatus = 1) AND ELID = "
                If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                    lsSql = lsSql & " {guid {" & fp_SqlGuid(Request.Params("pLinkedRecordID")) & "}}"
                Else
                    lsSql = lsSql & " '{" & fp_SqlGuid(Request.Params("pLinkedRecordID")) & "}'"
                End If
                lsSql = lsSql & ";"
                mdlGProc.gf_ExecuteQueryScalar(lsSql, Session("cnGlobal"))
                'add workflow log
                ltxtBox = txtMemo : lsTextMemo = ltxtBox.Text
                gf_WriteToWorkFlow(Request.Params("pLinkedRecordID"), 7, 3, Session("gs_UserID"), lsSentTo_Role, lsTextMemo, Request.Params("pWorkFlowType"), Nothing, Nothing, "", -1)
                ltxtBox.Text = lsTextMemo

            ElseIf CDbl(Request.Params("pEntryType")) = 9 Then
                ' Transactions are matched on the invoice number as text, not as a GUID, and only
                ' rows with no PayID, so every unpaid row sharing that number is updated;
                ' SubmittedBy also becomes the current user, with a missing user turned into an
                ' empty string by & "".
                lsSql = "Update TransactionTable SET ApprovalStatus = 3, SubmittedBy='" & fp_SqlText(Session("gs_UserID") & "") & "', ApprovedBy='" & fp_SqlText(lsSentTo_Role) & "'"
                lsSql = lsSql & " WHERE (ApprovalStatus = 1) "
                lsSql = lsSql & " AND TransactionInvNum= '" & fp_SqlText(Request.Params("pLinkedRecordID")) & "' AND (PayID IS NULL);"
                ' gf_ExecuteQuery takes the connection first, the reverse of the argument order
                ' used for gf_ExecuteQueryScalar.
                mdlGProc.gf_ExecuteQuery(Session("cnGlobal"), lsSql)

                'add workflow log
                ltxtBox = txtMemo : lsTextMemo = ltxtBox.Text
                gf_WriteToWorkFlow(Request.Params("pLinkedRecordID"), 9, 3, Session("gs_UserID"), lsSentTo_Role, lsTextMemo, Request.Params("pWorkFlowType"), Nothing, Nothing, "", -1)
                ltxtBox.Text = lsTextMemo

            ElseIf CDbl(Request.Params("pEntryType")) = 15 Then
                lsSql = "Update PurchaseOrder SET ApprovalStatus = 3, SubmittedBy='" & fp_SqlText(Session("gs_UserID") & "") & "', ApprovedBy='" & fp_SqlText(lsSentTo_Role) & "'"
                lsSql = lsSql & " WHERE (ApprovalStatus = 1) "
                lsSql = lsSql & " AND POID = "
                If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                    lsSql = lsSql & " {guid {" & fp_SqlGuid(Request.Params("pLinkedRecordID")) & "}}"
                Else
                    lsSql = lsSql & " '{" & fp_SqlGuid(Request.Params("pLinkedRecordID")) & "}'"
                End If
                lsSql = lsSql & ";"
                mdlGProc.gf_ExecuteQuery(Session("cnGlobal"), lsSql)

                'add workflow log
                ltxtBox = txtMemo : lsTextMemo = ltxtBox.Text
                gf_WriteToWorkFlow(Request.Params("pLinkedRecordID"), 15, 3, Session("gs_UserID"), lsSentTo_Role, lsTextMemo, Request.Params("pWorkFlowType"), Nothing, Nothing, "", -1)
                ltxtBox.Text = lsTextMemo
            ElseIf CDbl(Request.Params("pEntryType")) = 11 Then
                lsSql = "Update VendorBill SET ApprovalStatus = 3, SubmittedBy='" & fp_SqlText(Session("gs_UserID") & "") & "', ApprovedBy='" & fp_SqlText(lsSentTo_Role) & "'"
                lsSql = lsSql & " WHERE (ApprovalStatus = 1) "
                lsSql = lsSql & " AND VendorBillID = "
                If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                    lsSql = lsSql & " {guid {" & fp_SqlGuid(Request.Params("pLinkedRecordID")) & "}}"
                Else
                    lsSql = lsSql & " '{" & fp_SqlGuid(Request.Params("pLinkedRecordID")) & "}'"
                End If
                lsSql = lsSql & ";"
                mdlGProc.gf_ExecuteQuery(Session("cnGlobal"), lsSql)

                'add workflow log
                ltxtBox = txtMemo : lsTextMemo = ltxtBox.Text
                gf_WriteToWorkFlow(Request.Params("pLinkedRecordID"), 11, 3, Session("gs_UserID"), lsSentTo_Role, lsTextMemo, Request.Params("pWorkFlowType"), Nothing, Nothing, "", -1)
                ltxtBox.Text = lsTextMemo
            End If

        Catch ex As Exception
            Throw
        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Nothing becomes an empty string, then each single quote is doubled so the value can sit
    ''' inside a quoted SQL literal: it's becomes it''s.
    ''' </summary>
    Private Function fp_SqlText(ByVal pValue As String) As String
        Return (pValue & "").Replace("'", "''")
    End Function

    ''' <summary>
    ''' Accepts only the "D" layout, 32 hex digits in 8-4-4-4-12 groups with hyphens and no braces,
    ''' and returns the input unchanged; anything else, braced or unhyphenated forms included,
    ''' returns an empty string. Callers add the braces themselves.
    ''' </summary>
    Private Function fp_SqlGuid(ByVal pValue As String) As String
        Dim lGuid As Guid
        If Guid.TryParseExact(pValue & "", "D", lGuid) Then
            Return pValue
        End If
        Return ""
    End Function

    ''' <summary>
    ''' The approver list is only used with "Submit to": picking that choice turns the list on in the
    ''' browser, and any other choice turns it off.
    ''' </summary>
    Private Sub addattributes()
        ' ClientID is used because the id rendered in the page can differ from the server-side
        ' control name; these handlers change only the browser state, not cmbEmp.Enabled on the
        ' server.
        For Each rb As RadioButton In New RadioButton() {rbClientmanager, rbProjManager, rbEmpManager, rbApprove, rbReject, rbUnSubmit}
            rb.Attributes.Add("onclick", "document.getElementById('" & cmbEmp.ClientID & "').disabled=true;")
        Next
        rbSubmitTo.Attributes.Add("onclick", "document.getElementById('" & cmbEmp.ClientID & "').disabled=false;")
    End Sub

    ''' <summary>
    ''' rbSubmitTo is the one radio button here that is left enabled, and cmbSubmitType is locked as
    ''' well.
    ''' </summary>
    Private Sub fp_handleSumbitPanelWorkFlow()
        rbClientmanager.Enabled = False
        rbEmpManager.Enabled = False
        rbProjManager.Enabled = False
        rbReject.Enabled = False
        rbUnSubmit.Enabled = False
        rbApprove.Enabled = False
        cmbSubmitType.Enabled = False
    End Sub
    Private Sub fp_setCustomLabels()

        ' Appending "" turns a missing session value into an empty string, so the default text
        ' stays; a label of "Customer" gives "Customer Manager".
        If Session("Client_CustomLabel") & "" <> "" Then
            rbClientmanager.Text = Session("Client_CustomLabel") & " Manager"
        End If

        If Session("gs_Project_CusLabels_0") & "" <> "" Then
            rbProjManager.Text = Session("gs_Project_CusLabels_0") & " Manager"
        End If

        If Session("VNDRCustonLabel") & "" <> "" Then
            ' The plural is formed by appending "s", so "Supplier" gives "Show Suppliers".
            chk_ShowVendors.Text = "Show " & Session("VNDRCustonLabel") & "s"
        End If
    End Sub

    ''' <summary>
    ''' A non-empty custom label wins over pMsgFor: pMsgFor "Project" with an empty label gives "Do
    ''' you want to submit to Project Manager?".
    ''' </summary>
    Private Function fp_getMsgForSubmitingToManager(ByVal pMsgFor As String, ByVal pCustomLabel As String) As String
        Dim pMsg As String = String.Empty
        If (pCustomLabel & "" <> "") Then
            pMsg = "Do you want to submit to " & pCustomLabel & " Manager?"
        Else
            pMsg = "Do you want to submit to " & pMsgFor & " Manager?"
        End If
        Return pMsg
    End Function

End Class
