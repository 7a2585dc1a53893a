' Runs the approval step of the submit page for purchase orders and vendor bills. The vendor
' checkbox handler rebinds the approver drop-down. The two submit routines read a record's current
' approval status and approver from request parameters and pick a new status and approver from
' whichever radio button is checked. They write both back with one UPDATE on the connection passed
' in, then send a notification e-mail. Both routines parse the chosen approver out of cmbEmp's
' selected text, so cmbEmp must be bound with an item selected before they run. Page_PreRender
' sets a client-side confirmation on both OK controls to match the selected option.
Imports System.Web.UI.WebControls
Imports System.Web.HttpUtility
Imports System.Data.OleDb
Imports WebSuite.iTextSharp.text.pdf
Imports WebSuite.iTextSharp.text
Imports Jayrock.Json
Imports Jayrock
Imports Jayrock.Json.Conversion

Partial Public Class SubmitForm
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Rebinds cmbEmp from ff_Build_ddTables using the session filter, user, record limit,
    ''' provider, connection, project and employee; the two branches differ only in the last
    ''' argument, which follows the checkbox state.
    ''' </summary>
    Protected Sub chk_ShowVendors_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chk_ShowVendors.CheckedChanged
        If chk_ShowVendors.Checked = True Then
            cmbEmp.DataSource = ff_Build_ddTables(Session("SubmitFilterOn"), UCase(Session("gs_UserID")), Session("MaximumRecords"), UCase(Session("gs_DataProvider")), Session("cnGlobal"), Session("TCSV_CurrentProjectID"), Session("TCSV_CurrentEmployeeID"), True)
        Else
            cmbEmp.DataSource = ff_Build_ddTables(Session("SubmitFilterOn"), UCase(Session("gs_UserID")), Session("MaximumRecords"), UCase(Session("gs_DataProvider")), Session("cnGlobal"), Session("TCSV_CurrentProjectID"), Session("TCSV_CurrentEmployeeID"), False)
        End If

        ' Value and text both come from the ID column; the submit routines later take the approver
        ' from the text, cutting it at a "|. " marker when present.
        cmbEmp.DataValueField = "ID"
        cmbEmp.DataTextField = "ID"
        cmbEmp.DataBind()

        ' SUPERVISOR is inserted after DataBind so it sits last and survives each rebind; the
        ' submit routines accept it by its text alone, because it has no "|. " marker.
        cmbEmp.Items.Insert(cmbEmp.Items.Count, "SUPERVISOR")

        ' The list is only usable for the Submit To option, so it is re-enabled or disabled on
        ' every rebind to match that radio button.
        If rbSubmitTo.Checked = True Then
            cmbEmp.Enabled = True
        Else
            cmbEmp.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Moves one purchase order through the workflow: the current status, approver, vendor, client
    ''' and project arrive as request parameters, the checked radio button chooses the transition,
    ''' and the result is written to PurchaseOrder before notification.
    ''' </summary>
    Private Sub fp_SubmitPO(ByVal conn As OleDbConnection)
        Dim lv_LoadWebPage As Boolean
        Dim lv_ApprovalStatus As String
        Dim lv_NewApprovalStatus As Integer
        Dim lv_ShipToAdres_ProjCliOrCliCon As String
        Dim lv_ApprovedBy As String
        Dim lv_NewApprovedBy As String
        Dim lv_VendorIDPO As String
        Dim lv_RejFlag As Boolean
        Dim lv_UnSubFlag As Boolean
        Dim lv_ProjectID As String
        Dim lv_ClientID As String
        Dim lv_SubmittedBy As String
        Dim lv_Query As String
        Dim lv_Message As String
        Dim lv_AlreadyApproved As Boolean
        Dim lv_AlertMsg As String
        Dim lv_alertMessage As String
        Dim lv_EmailList() As String
        Dim lv_EmailList_Approval() As String
        Dim lv_POID As Guid

        Try

            lv_LoadWebPage = True
            If lv_LoadWebPage = False Then
                Return
            End If

            ' Starts with no approval e-mail list and no alert text, so the notification step at
            ' the end does nothing unless a branch below fills them.
            lv_EmailList_Approval = Nothing
            lv_alertMessage = ""

            ' These request parameters describe the order's state before this submission; an empty
            ' status is treated as a record that was never submitted.
            lv_ApprovalStatus = Request.Params("pPO_ApprovalStatus")
            lv_ApprovedBy = Request.Params("pPO_ApprovedBy")
            lv_ShipToAdres_ProjCliOrCliCon = Request.Params("pShipToAdres_ProjCliOrCliCon")
            lv_VendorIDPO = Request.Params("pVendorIDPO")
            lv_ClientID = Request.Params("pClientID")
            lv_ProjectID = Request.Params("pProjectID")
            lv_SubmittedBy = ""
            lv_AlreadyApproved = False
            Dim lv_cmbEmp_SelectedItem_Text As String = Nothing
            ' Takes the approver ID before the "|. " marker, e.g. "JDOE |. John Doe" gives "JDOE";
            ' the test is > 0, so text starting with the marker is not cut. Text with no marker
            ' stays Nothing unless it is SUPERVISOR, and a missing SelectedItem throws into the
            ' Catch before any update.
            If cmbEmp.SelectedItem.Text.IndexOf("|. ") > 0 Then
                lv_cmbEmp_SelectedItem_Text = cmbEmp.SelectedItem.Text.Substring(0, cmbEmp.SelectedItem.Text.IndexOf("|. ")).Trim
            ElseIf cmbEmp.SelectedItem.Text.ToUpper = "SUPERVISOR" Then
                lv_cmbEmp_SelectedItem_Text = cmbEmp.SelectedItem.Text
            End If

            lv_LoadWebPage = True

            lv_AlertMsg = "Selected entries are successfully Submitted for Approval"
            ' Hands the order's GUID, status, vendor, project and client to the shared workflow
            ' routine under the "PurchaseOrder" type, together with the approval e-mail list
            ' variable.
            mdlGProc.gp_ProcessWorkFlow(Me.Page, New Object() {Request.Params("pPOID"), Request.Params("pPO_ApprovalStatus"), Request.Params("pVendorIDPO"), Request.Params("pProjectID"), Request.Params("pClientID")}, "PurchaseOrder", Nothing, lv_EmailList_Approval)
            If lv_ApprovalStatus = "" Then lv_NewApprovalStatus = 0
            ' A status of "2" is what Approve writes; such an order skips every transition and is
            ' flagged as already approved, so the method exits before the update.
            If lv_ApprovalStatus <> "2" Then
                If rbUnSubmit.Checked = True Then
                    ' Un-submit resets to status 0 only from an empty or "1" status, and records
                    ' the current user as approver.
                    If lv_ApprovalStatus = "" Or lv_ApprovalStatus = "1" Then
                        lv_NewApprovalStatus = 0
                        lv_NewApprovedBy = Session("gs_UserID")
                        lv_SubmittedBy = ""
                        lv_UnSubFlag = True
                    End If
                ElseIf rbApprove.Checked = True Then         'FROM APPROVE
                    If lv_LoadWebPage = True Then
                        ' Approve sets status 2 with the current user as approver; the vendor's
                        ' e-mail list is built, and "Approved" is only kept as alert text when
                        ' that build returns True.
                        lv_NewApprovalStatus = 2
                        lv_NewApprovedBy = Session("gs_UserID")
                        lv_SubmittedBy = ""
                        If ff_BuildEmailList(lv_EmailList, lv_VendorIDPO.Trim) = True Then
                            lv_alertMessage = "Approved"
                        Else
                            lv_alertMessage = ""
                        End If
                    End If
                ElseIf rbReject.Checked = True Then
                    ' Reject applies only to status "1" or "3" and moves the order to status 4
                    ' with the current user as approver, notifying the vendor list the same way as
                    ' Approve.
                    If lv_ApprovalStatus <> "" AndAlso (lv_ApprovalStatus = "1" Or lv_ApprovalStatus = "3") Then
                        lv_NewApprovalStatus = 4
                        lv_NewApprovedBy = Session("gs_UserID")
                        lv_SubmittedBy = ""
                        lv_RejFlag = True
                        If ff_BuildEmailList(lv_EmailList, lv_VendorIDPO.Trim) = True Then
                            lv_alertMessage = "Rejected"
                        Else
                            lv_alertMessage = ""
                        End If
                    End If
                Else
                    ' Any other option that is not Submit To routes the order to the approver that
                    ' gp_GetSubmitToID_PO returns for this project and client.
                    If rbSubmitTo.Checked = False Then
                        Dim lv_PrjSpecificApprver As String = ""
                        '=============== Project Specific Approver Check =======================
                        lv_PrjSpecificApprver = mdlGProc.gp_GetSubmitToID_PO(Me.Page, lv_ProjectID, lv_ClientID)

                        ' From an empty, "0" or "4" status the order goes to status 1 with the
                        ' project approver; a status of "3" matches no case here.
                        If lv_ApprovalStatus = "" Then
                            lv_NewApprovalStatus = 1
                            lv_NewApprovedBy = lv_PrjSpecificApprver
                            lv_SubmittedBy = lv_PrjSpecificApprver
                        ElseIf lv_ApprovalStatus = "0" Then
                            lv_NewApprovalStatus = 1
                            lv_NewApprovedBy = lv_PrjSpecificApprver
                            lv_SubmittedBy = lv_PrjSpecificApprver
                        ElseIf lv_ApprovalStatus = "1" Then
                            ' Case-insensitive: if the project approver differs from the current
                            ' one, e.g. "jdoe" against "JDOE" does not count as different, the
                            ' order moves to status 3 with the new approver; otherwise status and
                            ' approver are kept. A missing pPO_ApprovedBy throws here.
                            If lv_PrjSpecificApprver.ToUpper <> lv_ApprovedBy.ToUpper Then
                                lv_NewApprovalStatus = 3
                                lv_NewApprovedBy = lv_PrjSpecificApprver
                                lv_SubmittedBy = lv_PrjSpecificApprver
                            Else
                                lv_NewApprovalStatus = lv_ApprovalStatus
                                lv_NewApprovedBy = lv_ApprovedBy
                                lv_SubmittedBy = ""
                            End If

                        ElseIf lv_ApprovalStatus = "4" Then
                            lv_NewApprovalStatus = 1
                            lv_NewApprovedBy = lv_PrjSpecificApprver
                            lv_SubmittedBy = lv_PrjSpecificApprver
                        End If

                    Else
                        '=========== SUBMIT TO =============

                        If lv_ApprovalStatus = "" Then
                            ' Submit To uses the ID parsed from cmbEmp: an empty or "0" status
                            ' becomes 1 with that person as approver.
                            lv_NewApprovalStatus = 1
                            lv_NewApprovedBy = lv_cmbEmp_SelectedItem_Text
                            lv_SubmittedBy = lv_cmbEmp_SelectedItem_Text
                        ElseIf lv_ApprovalStatus = "0" Then
                            lv_NewApprovalStatus = 1
                            lv_NewApprovedBy = lv_cmbEmp_SelectedItem_Text
                            lv_SubmittedBy = lv_cmbEmp_SelectedItem_Text
                        ElseIf lv_ApprovalStatus = "1" Then
                            ' Compared case-sensitively here, unlike the project branch, so "jdoe"
                            ' against "JDOE" gives status 3; either way the chosen person becomes
                            ' the approver.
                            If lv_cmbEmp_SelectedItem_Text <> lv_ApprovedBy Then
                                lv_NewApprovalStatus = 3
                            Else
                                lv_NewApprovalStatus = lv_ApprovalStatus
                            End If
                            lv_NewApprovedBy = lv_cmbEmp_SelectedItem_Text
                            lv_SubmittedBy = lv_cmbEmp_SelectedItem_Text
                        ElseIf lv_ApprovalStatus = "4" Then
                            ' A rejected order (status 4) is re-submitted as status 1 to the
                            ' chosen person.
                            lv_NewApprovalStatus = 1
                            lv_NewApprovedBy = lv_cmbEmp_SelectedItem_Text
                            lv_SubmittedBy = lv_cmbEmp_SelectedItem_Text
                        ElseIf lv_ApprovalStatus = "3" Then
                            ' Status 3 is kept with its current approver; if the chosen person
                            ' already is that approver, the order is treated as already approved
                            ' and nothing is written.
                            lv_NewApprovalStatus = lv_ApprovalStatus
                            lv_NewApprovedBy = lv_ApprovedBy
                            lv_SubmittedBy = lv_cmbEmp_SelectedItem_Text
                            If lv_cmbEmp_SelectedItem_Text = lv_ApprovedBy Then
                                lv_AlreadyApproved = True
                            End If
                        End If
                    End If

                    ' Runs after either submit path, including the project-specific one, and
                    ' builds the list from the cmbEmp selection; "Submit" is the alert text only
                    ' when the build returns True.
                    If ff_BuildEmailList(lv_EmailList_Approval, lv_cmbEmp_SelectedItem_Text) = True Then
                        lv_alertMessage = "Submit"
                    Else
                        lv_alertMessage = ""
                    End If
                End If
            Else
                lv_AlreadyApproved = True
            End If

            '-----------------------                


            If lv_RejFlag = True Or lv_UnSubFlag = True Then
                If lv_RejFlag = True Then
                    lv_Message = "Do you want to give reasons for rejection?"
                Else
                    lv_Message = "Do you want to give reasons for Un-Submit?"
                End If
            End If
            ' A status of "2" keeps status 2 and the existing approver; the already-approved flag
            ' set earlier still ends the method before the update.
            If lv_ApprovalStatus = "2" Then
                lv_NewApprovalStatus = 2
                lv_NewApprovedBy = lv_ApprovedBy
            End If
            lv_UnSubFlag = False
            lv_Query = ""


            ' Leaving here skips both the database update and every notification.
            If lv_AlreadyApproved Then
                Exit Sub
            End If
            ' ApprovalStatus gets the computed number and ApprovedBy the new approver, with single
            ' quotes doubled; the SubmittedBy column is always written from the session user, not
            ' from lv_SubmittedBy.
            lv_Query = "Update PurchaseOrder set ApprovalStatus=" & lv_NewApprovalStatus _
                        & ", SubmittedBy='" & Replace(Session("gs_UserID"), "'", "''") & "', " _
                        & " ApprovedBy='" & Replace(lv_NewApprovedBy, "'", "''") & "' WHERE POID= "
            ' The pPOID parameter is parsed into a Guid so the key literal is built from its
            ' canonical hyphenated form.
            Guid.TryParse(Request.Params("pPOID"), lv_POID)
            ' Jet takes the GUID as an escaped {guid {…}} literal; every other provider gets it as
            ' a quoted '{…}' string.
            If UCase(Session("gs_DataProvider")) = "JET" Then
                lv_Query = lv_Query & " {guid {" & lv_POID.ToString() & "}}"
            Else
                lv_Query = lv_Query & " '{" & lv_POID.ToString() & "}'"
            End If


            If mdlGProc.gf_ExecuteQuery(conn, lv_Query) > 0 Then
            End If

            '-----------------------            
            '====================== Mail Facility=============================

            If lv_alertMessage <> "" And (Not IsNothing(lv_EmailList) AndAlso lv_EmailList.Length > 0) Then
                ' The Approve/Reject list wins over the approval list; the submit path uses the
                ' fixed "Submit" text and a shorter subject.
                fp_SendNotification(lv_EmailList, Session("gs_UserID"), "Submit Purchase Order", conn, lv_alertMessage)
            ElseIf lv_alertMessage <> "" And (Not IsNothing(lv_EmailList_Approval) AndAlso lv_EmailList_Approval.Length > 0) Then
                fp_SendNotification(lv_EmailList_Approval, Session("gs_UserID"), "Submit PO", conn, "Submit")
            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Vendor-bill counterpart of fp_SubmitPO with the same transitions, reading pVB_ parameters,
    ''' taking the bill GUID from the query string only, and writing to VendorBill.
    ''' </summary>
    Private Sub fp_SubmitVB(ByVal conn As OleDbConnection)
        Dim lv_LoadWebPage As Boolean
        Dim lv_ApprovalStatus As String
        Dim lv_NewApprovalStatus As Integer
        Dim lv_ApprovedBy As String
        Dim lv_NewApprovedBy As String
        Dim lv_VendorID As String
        Dim lv_RejFlag As Boolean
        Dim lv_UnSubFlag As Boolean
        Dim lv_ProjectID As String
        Dim lv_SubmittedBy As String
        Dim lv_Query As String
        Dim lv_AlreadyApproved As Boolean
        Dim lv_AlertMsg As String
        Dim lv_EmailList() As String
        Dim lv_alertMessage As String
        Dim lv_EmailList_Approval() As String
        Dim lv_VBID As Guid


        Try

            lv_LoadWebPage = True
            If lv_LoadWebPage = False Then

                Return
            End If

            Dim lv_cmbEmp_SelectedItem_Text As String = Nothing
            If cmbEmp.SelectedItem.Text.IndexOf("|. ") > 0 Then
                ' Same approver parsing as for purchase orders: the ID before "|. ", the
                ' SUPERVISOR entry as is, otherwise Nothing.
                lv_cmbEmp_SelectedItem_Text = cmbEmp.SelectedItem.Text.Substring(0, cmbEmp.SelectedItem.Text.IndexOf("|. ")).Trim
            ElseIf cmbEmp.SelectedItem.Text.ToUpper = "SUPERVISOR" Then
                lv_cmbEmp_SelectedItem_Text = cmbEmp.SelectedItem.Text
            End If

            lv_ApprovalStatus = Request.Params("pVB_ApprovalStatus")
            lv_ApprovedBy = Request.Params("pVB_ApprovedBy")
            lv_VendorID = Request.Params("pVB_VendorID")
            ' The submitter read here is replaced by an empty string two lines down, so every
            ' transition starts with no submitter.
            lv_SubmittedBy = Request.Params("pVB_SubmittedBy")
            lv_ProjectID = Request.Params("pVB_ProjectID")
            lv_alertMessage = ""
            lv_SubmittedBy = ""
            lv_AlreadyApproved = False

            lv_LoadWebPage = True

            lv_AlertMsg = "Selected entries are successfully Submitted for Approval"
            ' Passes the bill GUID, status, vendor and project to the shared workflow routine
            ' under the "VendorBills" type; no client is sent, unlike the purchase-order call.
            mdlGProc.gp_ProcessWorkFlow(Me.Page, New Object() {Request.QueryString("pVB_GuidID"), Request.Params("pVB_ApprovalStatus"), Request.Params("pVB_VendorID"), Request.Params("pVB_ProjectID")}, "VendorBills", Nothing, lv_EmailList_Approval)
            If lv_ApprovalStatus = "" Then lv_NewApprovalStatus = 0
            ' Status "2" marks the bill as already approved and leads to an exit without an
            ' update.
            If lv_ApprovalStatus <> "2" Then
                If rbUnSubmit.Checked = True Then
                    If lv_ApprovalStatus = "" Or lv_ApprovalStatus = "1" Then
                        lv_NewApprovalStatus = 0
                        lv_NewApprovedBy = Session("gs_UserID")
                        lv_SubmittedBy = ""
                        lv_UnSubFlag = True
                    End If
                ElseIf rbApprove.Checked = True Then         'FROM APPROVE
                    If lv_LoadWebPage = True Then
                        ' Approve sets status 2 with the current user; the vendor's list decides
                        ' whether "Approved" is sent.
                        lv_NewApprovalStatus = 2
                        lv_NewApprovedBy = Session("gs_UserID")
                        lv_SubmittedBy = ""
                        If ff_BuildEmailList(lv_EmailList, lv_VendorID.Trim) = True Then
                            lv_alertMessage = "Approved"
                        Else
                            lv_alertMessage = ""
                        End If
                    End If
                ElseIf rbReject.Checked = True Then
                    ' Reject only moves a bill at status "1" or "3" to status 4.
                    If lv_ApprovalStatus <> "" AndAlso (lv_ApprovalStatus = "1" Or lv_ApprovalStatus = "3") Then
                        lv_NewApprovalStatus = 4
                        lv_NewApprovedBy = Session("gs_UserID")
                        lv_SubmittedBy = ""
                        lv_RejFlag = True
                        If ff_BuildEmailList(lv_EmailList, lv_VendorID.Trim) = True Then
                            lv_alertMessage = "Rejected"
                        Else
                            lv_alertMessage = ""
                        End If
                    End If
                Else
                    If rbSubmitTo.Checked = False Then

                        Dim lv_PrjSpecificApprver As String = ""


                        '=============== Project Specific Approver Check =======================
                        lv_PrjSpecificApprver = mdlGProc.gp_GetSubmitToID_VB(Me.Page, lv_ProjectID, lv_VendorID)

                        If lv_ApprovalStatus = "" Then
                            lv_NewApprovalStatus = 1
                            lv_NewApprovedBy = lv_PrjSpecificApprver
                            lv_SubmittedBy = lv_PrjSpecificApprver
                        ElseIf lv_ApprovalStatus = "0" Then
                            lv_NewApprovalStatus = 1
                            lv_NewApprovedBy = lv_PrjSpecificApprver
                            lv_SubmittedBy = lv_PrjSpecificApprver
                        ElseIf lv_ApprovalStatus = "1" Then
                            ' A different approver, compared case-insensitively, moves the bill to
                            ' status 3; a matching one keeps status and approver.
                            If lv_PrjSpecificApprver.ToUpper <> lv_ApprovedBy.ToUpper Then
                                lv_NewApprovalStatus = 3
                                lv_NewApprovedBy = lv_PrjSpecificApprver
                                lv_SubmittedBy = lv_PrjSpecificApprver
                            Else
                                lv_NewApprovalStatus = lv_ApprovalStatus
                                lv_NewApprovedBy = lv_ApprovedBy
                            End If

                        ElseIf lv_ApprovalStatus = "4" Then
                            lv_NewApprovalStatus = 1
                            lv_NewApprovedBy = lv_PrjSpecificApprver
                            lv_SubmittedBy = lv_PrjSpecificApprver
                        End If

                    Else
                        '=========== SUBMIT TO =============


                        If lv_ApprovalStatus = "" Then
                            lv_NewApprovalStatus = 1
                            lv_NewApprovedBy = lv_cmbEmp_SelectedItem_Text
                            lv_SubmittedBy = lv_cmbEmp_SelectedItem_Text
                        ElseIf lv_ApprovalStatus = "0" Then
                            lv_NewApprovalStatus = 1
                            lv_NewApprovedBy = lv_cmbEmp_SelectedItem_Text
                            lv_SubmittedBy = lv_cmbEmp_SelectedItem_Text
                        ElseIf lv_ApprovalStatus = "1" Then
                            ' Trimmed and upper-cased on the dropdown side, so unlike the
                            ' purchase-order path "jdoe" against "JDOE" keeps status 1.
                            If lv_cmbEmp_SelectedItem_Text.Trim.ToUpper <> lv_ApprovedBy.ToUpper Then
                                lv_NewApprovalStatus = 3
                            Else
                                lv_NewApprovalStatus = lv_ApprovalStatus
                            End If
                            lv_NewApprovedBy = lv_cmbEmp_SelectedItem_Text
                            lv_SubmittedBy = lv_cmbEmp_SelectedItem_Text
                        ElseIf lv_ApprovalStatus = "4" Then
                            lv_NewApprovalStatus = 1
                            lv_NewApprovedBy = lv_cmbEmp_SelectedItem_Text
                            lv_SubmittedBy = lv_cmbEmp_SelectedItem_Text
                        ElseIf lv_ApprovalStatus = "3" Then
                            ' As for purchase orders, status 3 is kept, and choosing the current
                            ' approver again ends the method with no update.
                            lv_NewApprovalStatus = lv_ApprovalStatus
                            lv_NewApprovedBy = lv_ApprovedBy
                            lv_SubmittedBy = lv_cmbEmp_SelectedItem_Text
                            If lv_cmbEmp_SelectedItem_Text = lv_ApprovedBy Then
                                lv_AlreadyApproved = True
                            End If

                        End If
                    End If

                    ' The approval list is built for the chosen dropdown entry after any submit
                    ' path.
                    If ff_BuildEmailList(lv_EmailList_Approval, lv_cmbEmp_SelectedItem_Text) = True Then
                        lv_alertMessage = "Submit"
                    Else
                        lv_alertMessage = ""
                    End If

                End If
            Else
                lv_AlreadyApproved = True
            End If

            '-----------------------                


            If lv_ApprovalStatus = "2" Then
                lv_NewApprovalStatus = 2
                lv_NewApprovedBy = lv_ApprovedBy
            End If
            ' Status 2 or a repeat submission to the same approver leaves the bill untouched and
            ' sends nothing.
            If lv_AlreadyApproved Then
                Exit Sub
            End If

            lv_Query = ""
            ' The update has the same shape as for purchase orders, keyed on VendorBillID, with
            ' SubmittedBy taken from the session user.
            lv_Query = "Update VendorBill set ApprovalStatus=" & lv_NewApprovalStatus _
                        & ", SubmittedBy='" & Replace(Session("gs_UserID"), "'", "''") & "', " _
                        & " ApprovedBy='" & Replace(lv_NewApprovedBy, "'", "''") & "' WHERE VendorBillID= "
            ' The key is read from the query string, not Request.Params, so a value posted only in
            ' the form body is not used.
            Guid.TryParse(Request.QueryString("pVB_GuidID"), lv_VBID)
            If UCase(Session("gs_DataProvider")) = "JET" Then
                ' Jet gets the {guid {…}} escape; other providers get the quoted '{…}' string.
                lv_Query = lv_Query & " {guid {" & lv_VBID.ToString() & "}}"
            Else
                lv_Query = lv_Query & " '{" & lv_VBID.ToString() & "}'"

            End If


            If mdlGProc.gf_ExecuteQuery(conn, lv_Query) > 0 Then
            End If

            '-----------------------            

            '====================== Mail Facility=============================
            If lv_alertMessage <> "" And (Not IsNothing(lv_EmailList) AndAlso lv_EmailList.Length > 0) Then
                ' The vendor list from Approve or Reject takes precedence; otherwise the approval
                ' list receives the "Submit" notice.
                fp_SendNotification(lv_EmailList, Session("gs_UserID"), "Submit Vendor Bill", conn, lv_alertMessage)
            ElseIf lv_alertMessage <> "" And (Not IsNothing(lv_EmailList_Approval) AndAlso lv_EmailList_Approval.Length > 0) Then
                fp_SendNotification(lv_EmailList_Approval, Session("gs_UserID"), "Submit VB", conn, "Submit")
            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Runs on every request just before rendering, so the confirmation reflects the option checked
    ''' at that point; each branch gives imgbtnOK and lnkOK the same onclick.
    ''' </summary>
    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        '==Set Reject / unsubmit Variables.


        Dim lv_ManagerName As String = String.Empty

        ' With nothing selected in cmbEmp, no onclick is attached and both controls post back
        ' without a prompt.
        If cmbEmp.SelectedIndex <> -1 Then
            If rbReject.Checked = True Then
                imgbtnOK.Attributes.Add("onclick", "javascript:return confirm('Are you sure you want to reject the entries?');")
                lnkOK.Attributes.Add("onclick", "javascript:return confirm('Are you sure you want to reject the entries?');")
            ElseIf rbUnSubmit.Checked = True Then
                imgbtnOK.Attributes.Add("onclick", "javascript:return confirm('Are you sure, you want to Unsubmit the entries?');")
                lnkOK.Attributes.Add("onclick", "javascript:return confirm('Are you sure you want to Unsubmit the entries?');")
            ElseIf rbApprove.Checked = True Then
                imgbtnOK.Attributes.Add("onclick", "javascript:return confirm('Are you sure you want to approve the entries?');")
                lnkOK.Attributes.Add("onclick", "javascript:return confirm('Are you sure you want to approve the entries?');")
            ElseIf rbClientmanager.Checked = True Then
                ' The manager options build their prompt from fp_getMsgForSubmitingToManager with
                ' the custom label kept in session for clients, employees or projects.
                lv_ManagerName = fp_getMsgForSubmitingToManager("Client", Session("Client_CustomLabel"))
                imgbtnOK.Attributes.Add("onclick", "javascript:return confirm('" & lv_ManagerName & "');")
                lnkOK.Attributes.Add("onclick", "javascript:return confirm('" & lv_ManagerName & "');")
            ElseIf rbEmpManager.Checked = True Then
                lv_ManagerName = fp_getMsgForSubmitingToManager("Employee", Session("gs_Employee_CusLabels_0"))
                imgbtnOK.Attributes.Add("onclick", "javascript:return confirm('" & lv_ManagerName & "');")
                lnkOK.Attributes.Add("onclick", "javascript:return confirm('" & lv_ManagerName & "');")
            ElseIf rbProjManager.Checked = True Then
                ' When custom submittal validation is on, the project-manager option calls
                ' CustomSubmitalValidate on cmbCustomValidationDropDown instead of a confirm.
                If Session("UseCustomSubmitalValidation") = True Then
                    imgbtnOK.Attributes.Add("onclick", "javascript:return CustomSubmitalValidate('cmbCustomValidationDropDown');")
                    lnkOK.Attributes.Add("onclick", "javascript:return CustomSubmitalValidate('cmbCustomValidationDropDown');")
                Else
                    lv_ManagerName = fp_getMsgForSubmitingToManager("Project", Session("gs_Project_CusLabels_0"))
                    imgbtnOK.Attributes.Add("onclick", "javascript:return confirm('" & lv_ManagerName & "');")
                    lnkOK.Attributes.Add("onclick", "javascript:return confirm('" & lv_ManagerName & "');")
                End If
            ElseIf rbSubmitTo.Checked = True Then
                imgbtnOK.Attributes.Add("onclick", "javascript:return confirm('Are you sure you want to submit the entries?');")
                lnkOK.Attributes.Add("onclick", "javascript:return confirm('Are you sure you want to submit the entries?');")
                ' In a workflow session the second Add replaces the submit prompt just set with a
                ' forward prompt.
                If Session("FROM_Workflow") = True Then
                    imgbtnOK.Attributes.Add("onclick", "javascript:return confirm('Are you sure you want to forward the entry?');")
                    lnkOK.Attributes.Add("onclick", "javascript:return confirm('Are you sure you want to forward the entry?');")
                End If
            Else
                ' With no option checked, the script shows an alert and returns false, so the
                ' click never posts back.
                imgbtnOK.Attributes.Add("onclick", "javascript:alert('Please specify whom to submit the entries to');return false;")
                lnkOK.Attributes.Add("onclick", "javascript:alert('Please specify whom to submit the entries to');return false;")
            End If
        End If


    End Sub

End Class
