' Code-behind for the OK and Cancel actions of a shared submit screen, plus the invoice-review
' status update. Session flags record which screen opened this page. OK runs the matching submit
' routine or routines, clears that flag and redirects back. Cancel only clears the flag and
' redirects. The invoice path reads the selected invoice numbers from session, loads their
' transaction rows and changes each row's ApprovalStatus according to the checked radio button. It
' then hands each row to the workflow hook, writes it back with its own UPDATE, and after the loop
' may send one notification.
Imports System.Data.OleDb
Partial Public Class SubmitForm
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Resolves the employee ID to submit to from the checked manager radio button, using only the
    ''' ProjectID of the first row passed in. The three checks are independent Ifs, so if more than
    ''' one button were checked the last one would win; with none checked it returns "". Quotes in
    ''' IDs are doubled so they can sit inside the SQL string literals.
    ''' </summary>
    Private Function fp_getEmpCliProjManager(ByVal drow() As DataRow, ByVal conn As OleDbConnection) As String
        Dim stempId As String = ""

        ' Client manager falls back to the project's own EmployeeID when the client has no
        ' employee or the join finds no client.
        If rbClientmanager.Checked = True Then
            stempId = gf_ExecuteQueryScalar("SELECT Client.EmployeeID FROM Project LEFT JOIN Client ON Project.ClientID = Client.ClientID WHERE Project.ProjectID ='" & Trim(drow(0).Item("ProjectID")).Replace("'", "''") & "'", conn)
            If stempId.Trim = "" Then
                stempId = gf_ExecuteQueryScalar("SELECT Project.EmployeeID FROM Project WHERE Project.ProjectID ='" & Trim(drow(0).Item("ProjectID")).Replace("'", "''") & "'", conn)
            End If
        End If
        If rbProjManager.Checked = True Then
            stempId = gf_ExecuteQueryScalar("SELECT Project.EmployeeID FROM Project WHERE Project.ProjectID ='" & Trim(drow(0).Item("ProjectID")).Replace("'", "''") & "'", conn)
        End If
        ' Employee manager is the current user's EmpManager. The SUPERVISOR login skips that
        ' lookup and always falls through to the project's EmployeeID, as does a user with a blank
        ' manager.
        If rbEmpManager.Checked = True Then
            If Session("gs_UserID").ToUpper = "SUPERVISOR" Then

            Else
                stempId = gf_ExecuteQueryScalar("SELECT Employee.EmpManager FROM Employee WHERE EmployeeID='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "';", conn)
            End If
            If stempId.Trim = "" Or Session("gs_UserID").ToUpper = "SUPERVISOR" Then
                stempId = gf_ExecuteQueryScalar("SELECT Project.EmployeeID FROM Project WHERE Project.ProjectID ='" & Trim(drow(0).Item("ProjectID")).Replace("'", "''") & "'", conn)
            End If
        End If
        Return stempId
    End Function
    ''' <summary>
    ''' The image button and the link button share one handler path so both behave identically.
    ''' </summary>
    Private Sub imgbtnok_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles imgbtnOK.Click
        fp_OK()
    End Sub
    Private Sub lnkOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkOK.Click
        fp_OK()
    End Sub
    ''' <summary>
    ''' Session flags are tested in a fixed order and only the first true one is handled. Each
    ''' branch resets its flag before Response.Redirect, because Redirect ends the response and
    ''' nothing after it runs. The TEVB and reviewer callers submit both time cards and expense
    ''' lines.
    ''' </summary>
    Private Sub fp_OK()
        Dim conn As OleDbConnection = Session.Item("cnGlobal")
        If Session.Item("SIMPLEEL") = True Then
            cmdSubmit_ClickEL(conn)
            Session.Item("SIMPLEEL") = False
            Response.Redirect("..\TimeExpense\SimpleEL.aspx")
        ElseIf Session.Item("SIMPLETE") = True Then
            cmdSubmit_ClickTC(conn)
            Session.Item("SIMPLETE") = False
            Response.Redirect("..\TimeExpense\SimpleTE.aspx")
        ElseIf Session.Item("AJAX") = True Then
            cmdSubmit_ClickTC(conn)
            Session.Item("AJAX") = False
            Response.Redirect("..\TimeExpense\TC1_AJAX.aspx")
        ElseIf Session.Item("TEVB") = True Then
            cmdSubmit_ClickTC(conn)
            cmdSubmit_ClickEL(conn)
            Session.Item("TEVB") = False
            Response.Redirect("..\VendorBills\frmVendorBills.aspx")
        ElseIf Session.Item("TEReviewer") = True Then
            cmdSubmit_ClickTC(conn)
            cmdSubmit_ClickEL(conn)
            Session.Item("TEReviewer") = False
            Response.Redirect("..\TimeExpense\Reviewer.aspx")
        ElseIf Session.Item("TEReviewerPC") = True Then
            cmdSubmit_ClickTC(conn)
            cmdSubmit_ClickEL(conn)
            Session.Item("TEReviewerPC") = False
            Response.Redirect("..\ProjectCenter\frmprojCenterTimeExpense.aspx?pnltoshow=2")
        ElseIf Session.Item("FROM_PO") = True Then
            ' After a PO submit the return target depends on request parameters; if neither
            ' pCalledFrmPO nor pCalledFrmRI matches, no redirect happens and this page renders
            ' again.
            fp_SubmitPO(conn)
            Session.Item("FROM_PO") = False

            If Request.Params("pCalledFrmPO") = "PO" Then
                ' A hidden reminder value of "1" sends the parent frame to the message composer
                ' instead of redirecting, and stores the PO's submitter in session for that page
                ' to read.
                If Request.Form("HiddenShowReminder") = "1" Then
                    Response.Write("<SCRIPT LANGUAGE=JAVASCRIPT>javascript:parent.location.href='../wbFrmMain.aspx?pageLink=Message/MessageCompose.aspx?CalledFrm=PO&currentTabStrip=ts_home&pagetitle=Message&currentBtn=btnhome&currentTabButton=tab_message';</SCRIPT>")
                    Session("pSubmittedBy") = Request.Params("pPO_SubmittedBy")
                Else
                    Response.Redirect("..\PurchaseOrder\PurchaseOrder.aspx")
                End If
            ElseIf Request.Params("pCalledFrmRI") = "RI" Then
                Response.Redirect("..\PurchaseOrder\RecieveItemsCreateVendorBill.aspx")
            End If

        ElseIf Session.Item("FROM_VB") = True Then

            fp_SubmitVB(conn)
            Session.Item("FROM_VB") = False

            ' Same reminder handling as the PO path, but keyed to the vendor-bill submitter
            ' parameter.
            If Request.Form("HiddenShowReminder") = "1" Then
                Response.Write("<SCRIPT LANGUAGE=JAVASCRIPT>javascript:parent.location.href='../wbFrmMain.aspx?pageLink=Message/MessageCompose.aspx?CalledFrm=VB&currentTabStrip=ts_home&pagetitle=Message&currentBtn=btnhome&currentTabButton=tab_message';</SCRIPT>")
                Session("pSubmittedBy") = Request.Params("pVB_SubmittedBy")
            Else
                Response.Redirect("..\VendorBills\frmVendorBills.aspx")
            End If

        ElseIf Session.Item("SubmitFromIR") = True Then
            fp_SubmitIR(conn)
            Session.Item("SubmitFromIR") = False
            Response.Redirect("..\Billing\InvReview.aspx")
        Else
            ' The TC2, TC1 and EL1 cases are told apart by which of the V1/V2/V3 flag triples is
            ' set. A matching case redirects, so the workflow block below runs only when none of
            ' them matched.
            If Session.Item("FROM_TCSV2") = False And Session.Item("FROM_EL2") = False And Session.Item("FROM_TCWV2") = True Then
                cmdSubmit_ClickTC(conn)
                Response.Redirect("..\TimeExpense\TC2.aspx")
            ElseIf Session.Item("FROM_TCSV1") = True And Session.Item("FROM_EL1") = False And Session.Item("FROM_TCWV1") = False Then

                cmdSubmit_ClickTC(conn)
                Response.Redirect("..\TimeExpense\TC1.aspx")

            ElseIf Session.Item("FROM_TCSV3") = False And Session.Item("FROM_EL3") = True And Session.Item("FROM_TCWV3") = False Then
                Session.Item("FROM_EL3") = False
                cmdSubmit_ClickEL(conn)
                Response.Redirect("..\TimeExpense\EL1.aspx")
            End If
            ' The workflow return passes the linked record ID from the request back to the
            ' workflow screen.
            If Session.Item("FROM_Workflow") = True Then
                fp_ForwardWorkFlow()
                Session.Item("FROM_Workflow") = False
                Response.Redirect("..\Workflow\frmWorkflow.aspx?pReturnFromSubmitScreen=True&pFromScreen=fromTEScreen" & "&pTEID=" & Request.Params("pLinkedRecordID") & "")
            End If

        End If
    End Sub
    ''' <summary>
    ''' Applies the chosen approval action to each selected invoice's unpaid transaction rows. Every
    ''' invoice is written with a separate UPDATE, so earlier invoices stay updated even if a later
    ''' one throws.
    ''' </summary>
    Private Sub fp_SubmitIR(ByVal conn As OleDbConnection)
        Try
            Dim IntIsDBNull As Boolean
            Dim istart As Boolean = True
            Dim CheckApprovalResp As Boolean
            Dim strApproveEmail() As String
            Dim dsIR As DataSet
            Dim drIR() As DataRow
            Dim LstrResult As String
            Dim lddaIR As OleDbDataAdapter
            Dim lcbIR As OleDbCommandBuilder


            Dim tstrSQLQuery As String
            Dim strSubmiteMail() As String
            ' Without selected invoice numbers it shows a browser alert and returns without
            ' touching the database.
            If Session.Item("IRInvoiceNos") Is Nothing Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(SubmitForm), "Alert Message", "<script language=Javascript> alert('Please select at least one row '); </script>")
                Exit Sub
            End If
            Dim strSubmitToLoginId As String = Nothing
            ' The approver login is the text before the "|. " separator in the employee combo, for
            ' example "abc |. Some Name" gives "abc". A missing separator or an empty prefix
            ' leaves it Nothing.
            If cmbEmp.SelectedItem.Text.IndexOf("|. ") > 0 Then
                strSubmitToLoginId = cmbEmp.SelectedItem.Text.Substring(0, cmbEmp.SelectedItem.Text.IndexOf("|. ")).Trim
            End If
            Dim lstrMailApprovalStatus As String = ""
            Dim strApproveID As String = Nothing
            Dim lblnIsArray() As String
            lblnIsArray = Session.Item("IRInvoiceNos")
            ' The session entry is replaced by a comma-joined string, so later readers see text
            ' rather than the array.
            Session.Item("IRInvoiceNos") = String.Join(",", lblnIsArray)
            ' Only entries that pass fp_IsInvoiceLiteral go into the IN list. For example {"101",
            ' "'A''B'", "x"} becomes 101,'A''B'.
            Dim lstrInvoiceList As String = String.Join(",", Array.FindAll(lblnIsArray, AddressOf fp_IsInvoiceLiteral))

            dsIR = New DataSet
            LstrResult = "Selected entries are successfully Submitted for Approval"
            tstrSQLQuery = ""
            tstrSQLQuery = "SELECT TransactionTable.TransactionInvNum,TransactionTable.ApprovalStatus,TransactionTable.SubmittedBy,TransactionTable.ApprovedBy,TransactionTable.ProjectID " & "FROM TransactionTable WHERE TransactionInvNum IN (" & lstrInvoiceList & ") AND (PayID IS NULL);"

            ' The rows filled here are changed in memory and saved by the explicit UPDATE built
            ' later in the loop, not by the adapter.
            lddaIR = New OleDbDataAdapter(tstrSQLQuery, conn)
            lcbIR = New OleDbCommandBuilder(lddaIR)
            dsIR.EnforceConstraints = False

            lddaIR.Fill(dsIR, "dataIR")

            Dim DbNoRowAffected As Integer
            Dim invNumber As String = ""
            ' The loop walks the original array, so entries rejected by the literal check are
            ' skipped here as well.
            For Each invNumber In CType(lblnIsArray, String())
                If Not fp_IsInvoiceLiteral(invNumber) Then
                    drIR = Nothing
                    Continue For
                Else
                    ' The literal is reused unchanged in the DataTable filter, so a quoted value
                    ' is compared as a string and a bare number as a number. Only the first
                    ' matching row is used.
                    drIR = dsIR.Tables("dataIR").Select("TransactionInvNum=" & invNumber.ToString() & "")
                End If

                If Not drIR Is Nothing AndAlso drIR.Length > 0 Then
                    ' A null status becomes 0 so the numeric comparisons below treat a
                    ' never-submitted row like status 0.
                    If drIR(0).Item("ApprovalStatus") Is DBNull.Value Then
                        drIR(0).Item("ApprovalStatus") = 0
                    End If
                Else
                    Continue For
                End If
                '  If ever submitted before or changed
                If drIR(0).item("ApprovalStatus") <> 2 Then
                    ' Reached only for rows whose status is not 2. Unsubmit resets only status 1,
                    ' back to 0, and blanks both the submitter and the approver.
                    If rbUnSubmit.Checked = True Then
                        If IsDBNull(drIR(0).item("ApprovalStatus")) Or drIR(0).item("ApprovalStatus") = 1 Then
                            drIR(0).item("SubmittedBy") = ""
                            drIR(0).item("ApprovalStatus") = 0
                            drIR(0).item("ApprovedBy") = ""
                            strApproveID = ""
                            IntIsDBNull = True
                        End If
                    ElseIf rbApprove.Checked = True Then
                        ' istart is never changed in this method, so every row reaching this
                        ' branch is set to 2 with the current user as approver.
                        If istart Then
                            drIR(0).item("ApprovalStatus") = 2
                            drIR(0).item("ApprovedBy") = Session.Item("gs_UserID")
                            strApproveID = Session.Item("gs_UserID")
                        End If
                    ElseIf rbReject.Checked = True Then
                        '  If status is pending or inprocess and change status is rejected then
                        If Not IsDBNull(drIR(0).Item("ApprovalStatus")) AndAlso (drIR(0).Item("ApprovalStatus") = 1 Or drIR(0).Item("ApprovalStatus") = 3) Then

                            '  change status to rejected and set submitted to approver
                            drIR(0).item("ApprovalStatus") = 4
                            ' Reject moves status 1 or 3 to 4 and records the current user as
                            ' approver; other statuses are left alone.
                            drIR(0).item("ApprovedBy") = Session.Item("gs_UserID")
                            Session("gs_UserID") = Session.Item("gs_UserID")
                            strApproveID = Session.Item("gs_UserID")
                            CheckApprovalResp = True
                        End If
                    ElseIf rbSubmitTo.Checked = True Then
                        ' Submit-to moves statuses 0 and 4 to 1 with the current user as
                        ' submitter. For status 1 the approver is always replaced, and the status
                        ' becomes 3 only when the trimmed chosen login differs from the stored
                        ' approver. For example, status 1 with approver "x" resubmitted to "y"
                        ' becomes 3, approver "y". Status 3 is not changed.
                        If IsDBNull(drIR(0).item("ApprovalStatus")) Then
                            drIR(0).item("SubmittedBy") = Session.Item("gs_UserID")
                            drIR(0).item("ApprovalStatus") = 1
                            drIR(0).item("ApprovedBy") = strSubmitToLoginId
                            strApproveID = strSubmitToLoginId

                        ElseIf drIR(0).item("ApprovalStatus") = 0 Then
                            drIR(0).item("SubmittedBy") = Session.Item("gs_UserID")
                            drIR(0).item("ApprovalStatus") = 1
                            drIR(0).item("ApprovedBy") = strSubmitToLoginId

                            strApproveID = strSubmitToLoginId

                        ElseIf drIR(0).item("ApprovalStatus") = 1 Then

                            If strSubmitToLoginId.Trim <> drIR(0).item("ApprovedBy") Then

                                drIR(0).item("SubmittedBy") = Session.Item("gs_UserID")
                                drIR(0).item("ApprovalStatus") = 3

                            End If
                            drIR(0).item("ApprovedBy") = strSubmitToLoginId

                            strApproveID = strSubmitToLoginId
                        ElseIf drIR(0).item("ApprovalStatus") = 4 Then

                            drIR(0).item("SubmittedBy") = Session.Item("gs_UserID")
                            drIR(0).item("ApprovalStatus") = 1
                            drIR(0).item("ApprovedBy") = strSubmitToLoginId

                            strApproveID = strSubmitToLoginId
                        End If

                        ' The mail label is overwritten on every invoice, so the last invoice
                        ' processed decides whether a notification goes out after the loop.
                        If ff_BuildEmailList(strSubmiteMail, strSubmitToLoginId) Then
                            lstrMailApprovalStatus = "Submit Invoice"
                        Else
                            lstrMailApprovalStatus = ""
                        End If

                    Else
                        ' With no action button checked, the approver comes from gp_GetSubmitToID
                        ' for the row's project. The transitions match the submit-to branch,
                        ' except that the comparison ignores case and the approver is only
                        ' replaced when it differs.
                        Dim strSubmitToId As String = ""
                        strSubmitToId = gp_GetSubmitToID(Page, drIR(0).Item("ProjectID").ToString(), "")

                        If IsDBNull(drIR(0).Item("ApprovalStatus")) Then
                            drIR(0).Item("SubmittedBy") = Session.Item("gs_UserID")
                            drIR(0).Item("ApprovalStatus") = 1
                            drIR(0).Item("ApprovedBy") = strSubmitToId
                            strApproveID = strSubmitToId
                        ElseIf drIR(0).Item("ApprovalStatus") = 0 Then
                            drIR(0).Item("SubmittedBy") = Session.Item("gs_UserID")
                            drIR(0).Item("ApprovalStatus") = 1
                            drIR(0).Item("ApprovedBy") = strSubmitToId
                            strApproveID = strSubmitToId
                        ElseIf drIR(0).Item("ApprovalStatus") = 1 Then
                            If strSubmitToId.ToUpper <> drIR(0).Item("ApprovedBy").ToString().ToUpper Then
                                drIR(0).Item("SubmittedBy") = Session.Item("gs_UserID")
                                drIR(0).Item("ApprovalStatus") = 3
                                drIR(0).Item("ApprovedBy") = strSubmitToId
                                strApproveID = strSubmitToId
                            End If
                        ElseIf drIR(0).Item("ApprovalStatus") = 4 Then
                            drIR(0).Item("SubmittedBy") = Session.Item("gs_UserID")
                            drIR(0).Item("ApprovalStatus") = 1
                            drIR(0).Item("ApprovedBy") = strSubmitToId
                            strApproveID = strSubmitToId
                        End If
                    End If
                End If
                If Not drIR Is Nothing AndAlso drIR.Length > 0 Then
                    ' The workflow hook runs only for invoices the fill query actually returned. A
                    ' submitted invoice's row is sent to the approver chosen above.
                    gp_ProcessWorkFlow(Page, drIR(0), "InvReview", If(rbApprove.Checked Or rbReject.Checked Or rbUnSubmit.Checked, "", drIR(0).Item("ApprovedBy") & ""), strSubmiteMail)
                End If
                '  update items to selected status
                tstrSQLQuery = "Update TransactionTable set ApprovalStatus=" & drIR(0).Item("ApprovalStatus").ToString() & ", SubmittedBy='" & drIR(0).Item("SubmittedBy").ToString().Replace("'", "''") & "',  ApprovedBy='" & drIR(0).Item("ApprovedBy").ToString().Replace("'", "''") & "' WHERE TransactionInvNum= '" & drIR(0).Item("TransactionInvNum").ToString().Replace("'", "''") & "' AND (PayID IS NULL);"

                ' The UPDATE writes back the row's in-memory values and keeps the PayID IS NULL
                ' filter, so rows paid since the fill are not touched. The affected-row count is
                ' not acted on.
                DbNoRowAffected = gf_ExecuteQuery(conn, tstrSQLQuery)
                If DbNoRowAffected > 0 Then
                End If

            Next invNumber


            'Send Notification
            If Not lstrMailApprovalStatus = "" AndAlso Not IsNothing(strApproveEmail) AndAlso strApproveEmail.Length > 0 Then
                ' Notification is sent at most once, after every invoice has been written. The
                ' second branch passes the label and "Submit" in the opposite argument positions
                ' from the first.
                fp_SendNotification(strApproveEmail, Session("gs_UserID"), "INVOICERVW", conn, lstrMailApprovalStatus)
            ElseIf Not lstrMailApprovalStatus = "" AndAlso Not IsNothing(strSubmiteMail) AndAlso strSubmiteMail.Length > 0 Then
                fp_SendNotification(strSubmiteMail, Session("gs_UserID"), lstrMailApprovalStatus, conn, "Submit")
            End If

        Catch e As Exception
            ' Rethrowing keeps the original exception and stack for the caller.
            Throw
        End Try

    End Sub
    ''' <summary>
    ''' Accepts an invoice value that can be placed into SQL unchanged. A plain number may have an
    ''' optional leading sign and a decimal point, parsed in invariant culture ("-12.5" passes,
    ''' "1,000" and "1e3" fail). Otherwise the value must be single-quoted with every inner quote
    ''' doubled. For example "'O''K'" passes and "'a'b'" fails. Surrounding spaces are trimmed
    ''' first, and "''" passes as an empty string.
    ''' </summary>
    Private Function fp_IsInvoiceLiteral(ByVal value As String) As Boolean
        If value Is Nothing Then Return False
        Dim v As String = value.Trim
        If v = "" Then Return False
        Dim d As Decimal
        If Decimal.TryParse(v, Globalization.NumberStyles.AllowLeadingSign Or Globalization.NumberStyles.AllowDecimalPoint, Globalization.CultureInfo.InvariantCulture, d) Then Return True
        If v.Length >= 2 AndAlso v.StartsWith("'") AndAlso v.EndsWith("'") Then
            Return v.Substring(1, v.Length - 2).Replace("''", "").IndexOf("'"c) < 0
        End If
        Return False
    End Function
    Private Sub imgbtnCancel_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles imgbtnCancel.Click
        fp_Cancel()
    End Sub
    Private Sub lnkCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkCancel.Click
        fp_Cancel()
    End Sub
    ''' <summary>
    ''' The submitted TE IDs are dropped first so a later visit starts clean. The flags are then
    ''' checked in order, and the first one that redirects ends the request.
    ''' </summary>
    Private Sub fp_Cancel()
        Session.Remove("SubmitTEIDs")
        If Session.Item("AJAX") = True Then
            Session.Item("AJAX") = False
            Response.Redirect("..\TimeExpense\TC1_AJAX.aspx")
        Else
            ' Unlike OK, Cancel resets the V1/V2/V3 flag it matched before returning to TC2, TC1
            ' or EL1.
            If Session.Item("FROM_TCSV2") = False And Session.Item("FROM_EL2") = False And Session.Item("FROM_TCWV2") = True Then
                Session.Item("FROM_TCWV2") = False
                Response.Redirect("..\TimeExpense\TC2.aspx")
            ElseIf Session.Item("FROM_TCSV1") = True And Session.Item("FROM_EL1") = False And Session.Item("FROM_TCWV1") = False Then
                Session.Item("FROM_TCSV1") = False
                Response.Redirect("..\TimeExpense\TC1.aspx")
            ElseIf Session.Item("FROM_TCSV3") = False And Session.Item("FROM_EL3") = True And Session.Item("FROM_TCWV3") = False Then
                Session.Item("FROM_EL3") = False
                Response.Redirect("..\TimeExpense\EL1.aspx")
            End If
            If Session.Item("SIMPLETE") = True Then
                Session.Item("SIMPLETE") = False
                Response.Redirect("..\TimeExpense\SimpleTE.aspx")
            Else
                If Session.Item("TEReviewer") = True Then
                    Session.Item("TEReviewer") = False
                    Response.Redirect("..\TimeExpense\Reviewer.aspx")
                End If
                If Session.Item("TEVB") = True Then
                    Session.Item("TEVB") = False
                    Response.Redirect("..\VendorBills\frmVendorBills.aspx")
                End If
                If Session.Item("SimpleEL") = True Then
                    Session.Item("SimpleEL") = False
                    Response.Redirect("..\TimeExpense\SimpleEL.aspx")
                End If
                If Session.Item("FROM_PO") = True Then
                    Session.Item("FROM_PO") = False
                    Response.Redirect("..\PurchaseOrder\PurchaseOrder.aspx")
                End If
                If Session.Item("FROM_VB") = True Then
                    Session.Item("FROM_VB") = False
                    Response.Redirect("..\VendorBills\frmVendorBills.aspx")
                End If
                If Session.Item("SubmitFromIR") = True Then
                    ' Clearing the invoice selection keeps stale numbers from being resubmitted
                    ' when the user comes back to invoice review.
                    Session.Item("IRInvoiceNos") = Nothing

                    Session.Item("SubmitFromIR") = False
                    Response.Redirect("..\Billing\InvReview.aspx")
                End If
                If Session.Item("TEReviewerPC") = True Then
                    Session.Item("TEReviewerPC") = False
                    Response.Redirect("..\ProjectCenter\frmprojCenterTimeExpense.aspx?pnltoshow=2")
                ElseIf Session.Item("FROM_Workflow") = True Then
                    Session.Item("FROM_Workflow") = Nothing
                    Session.Item("FROM_Workflow") = False
                    ' Unlike the OK path, this return URL carries no linked record ID.
                    Response.Redirect("..\Workflow\frmWorkflow.aspx?pReturnFromSubmitScreen=True&pFromScreen=fromTEScreen ")
                End If
            End If
        End If
    End Sub

End Class
