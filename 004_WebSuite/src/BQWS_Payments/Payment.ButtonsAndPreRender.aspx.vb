' Handles the payment page's toolbar clicks and its pre-render step. Each link button forwards to
' its image-button twin with Nothing arguments, so both controls share one code path. Rights come
' from single characters of the Session("PaymentSecurity") string. Edit state is held in
' ViewState("fb_IsInEditMode"). Handlers change controls and view state first, and Page_PreRender
' then rebuilds labels, pop-up lookup scripts and amount fields from that state. Because ASP.NET
' raises PreRender after the postback event handlers, its settings are the last word on each
' request.
Imports System.Data.OleDb
Imports System.Web.HttpServerUtility
Imports System.Data
Imports System.Web
Imports System.Web.SessionState
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Math

Namespace BQWS_Payments
Partial Public Class Payment
    Inherits System.Web.UI.Page

#Region " Global "
#End Region

#Region "Button Controls"
    ''' <summary>
    ''' New is re-enabled before any check, so it stays usable even when the save is refused below.
    ''' </summary>
    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnSave.Click
        btnNew.Enabled = True
        lnkNew.Enabled = True

        ' For card payments, a "0" at index 8 of the security string refuses the save with a
        ' browser alert. The string must then have at least nine characters. Exit Sub returns
        ' before the wait panel is shown.
        If ddPayMethod.SelectedValue = "Credit Card" Then
            If CStr(Session("PaymentSecurity")).Substring(8, 1) = "0" Then
                Page.ClientScript.RegisterStartupScript(GetType(Payment), "Alert Message", "<script language=Javascript> alert('Cannot save Payment, Please! check your security permissions'); </script>")
                Exit Sub
            End If
        End If

        ' The wait panel is shown before SavePayment and hidden at the end whether or not the save
        ' succeeded.
        ShowWaitPanel("Making Payment.Please Wait...")

        ' On success the cached transaction and payment tables are dropped from view state and the
        ' entry fields are blanked. Save and Cancel are disabled, and stay so until New or
        ' fp_Cancel enables them again.
        If SavePayment() Then
            fp_PostSaveOperations()
            ViewState("dt_TransactionTable") = Nothing
            ViewState("dt_PaymentTable") = Nothing
            txtAmount.Text = String.Empty
            btnSave.Enabled = False
            lnkSave.Enabled = False
            txtReference.Text = String.Empty
            txtrem.Text = String.Empty
            txtPreviousPayment.Text = String.Empty
            txtMemo.Text = String.Empty
            btnCancel.Enabled = False
            lnkCancel.Enabled = False
            ' Display settings are written only after the form has been reset.
            fp_SaveDisplaySettings()
        End If

        HideWaitPanel()

    End Sub
    ''' <summary>
    ''' Overload for the Save link, forwarding with Nothing arguments; the image-button handler
    ''' never reads sender or e.
    ''' </summary>
    Protected Sub btnSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        btnSave_Click(Nothing, Nothing)
    End Sub
    ''' <summary>
    ''' Both delete controls make the same DeletePayment(False) call.
    ''' </summary>
    Private Sub btnDelete_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnDelete.Click
        DeletePayment(False)
    End Sub
    Protected Sub lnkDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkDelete.Click
        DeletePayment(False)
    End Sub

    ''' <summary>
    ''' Rebinds the grid through RefreshGridP whenever the checkbox changes.
    ''' </summary>
    Private Sub chkHidePaidInvoices_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkHidePaidInvoices.CheckedChanged
        RefreshGridP()
    End Sub
    ''' <summary>
    ''' Clears the security string from the session, then picks LogoutNavigator(true) for the four
    ''' listed callers and LogoutNavigator(false) otherwise. RegisterClientScriptBlock emits its
    ''' script near the top of the form, while RegisterStartupScript emits it at the end. Both use
    ''' the key "Alert Message".
    ''' </summary>
    Private Sub btnClose_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnClose.Click
        Page.Dispose()
        Session("PaymentSecurity") = Nothing
        ' In VB a string compared with Nothing is compared with "", so an empty PaymentcalledFrom
        ' also takes the false path. For example, PaymentcalledFrom=CreditMemo takes the true
        ' path.
        If Not Request.Params("PaymentcalledFrom") = Nothing AndAlso (Request.Params("PaymentcalledFrom") = "POHistory" Or Request.Params("PaymentcalledFrom") = "RetainerHistory" Or Request.Params("PaymentcalledFrom") = "RetainerInvoice" Or _
                Request.Params("PaymentcalledFrom") = "CreditMemo") Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(Payment), "Alert Message", "<script language=Javascript> LogoutNavigator(true); </script>")
        Else
            Page.ClientScript.RegisterStartupScript(GetType(Payment), "Alert Message", "<script language=Javascript> LogoutNavigator(false); </script>")
        End If
    End Sub

    ''' <summary>
    ''' Forwards the Close link to the image-button handler.
    ''' </summary>
    Private Sub lnkclose_Click(sender As Object, e As EventArgs) Handles lnkClose.Click
        btnClose_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Forwards the New link to the image-button handler.
    ''' </summary>
    Private Sub lnkNew_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkNew.Click
        btnNew_Click(Nothing, Nothing)
    End Sub


    ''' <summary>
    ''' For the NSF method the grid is rebound first, then the entry UI is switched on and Save,
    ''' Cancel and the lookup inputs are enabled.
    ''' </summary>
    Private Sub btnNew_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnNew.Click
        If ddPayMethod.SelectedValue = "NSF" Then
            RefreshGridP()
        End If
        UIChange(True)
        btnSave.Enabled = True
        lnkSave.Enabled = True
        btnCancel.Enabled = True
        lnkCancel.Enabled = True
        chkApplyRet.Checked = False
        chkApplyRet.Enabled = True
        ddViewBy.Enabled = True
        txtInv_ClientID.Enabled = True
        txtProjectID.Enabled = True
        chkShowActiveClientOnly.Enabled = True
        btnCancel.Enabled = True
        lnkCancel.Enabled = True

        ' Leaving edit mode here lets Page_PreRender blank the amount later in the same request,
        ' unless obj_PM or obj_PreviousPayment is set.
        ViewState("fb_IsInEditMode") = False

    End Sub

    ''' <summary>
    ''' Forwards the Cancel link to the image-button handler.
    ''' </summary>
    Private Sub lnkcancel_Click(sender As Object, e As EventArgs) Handles lnkCancel.Click
        btncancel_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Resets the entry form to today's date with all inputs enabled. Save is enabled only when
    ''' index 1 of the security string is "1". When pSaveEditPayment is True and the page is in edit
    ''' mode, the edited payment is saved through fp_SaveEditPayment and the grids are reloaded. A
    ''' missing ViewState flag compares as False in the late-bound test, so it counts as not in edit
    ''' mode.
    ''' </summary>
    Private Sub fp_Cancel(Optional ByVal pSaveEditPayment As Boolean = False)
        If CStr(Session("PaymentSecurity")).Substring(1, 1) = "1" Then
            btnSave.Enabled = True
            lnkSave.Enabled = True
        Else
            btnSave.Enabled = False
            lnkSave.Enabled = False
        End If
        Payment_DateControl.PDate = Now.ToShortDateString
        txtMemo.Enabled = True
        lstbxmemo.Enabled = True
        txtAmount.Enabled = True
        ddPayMethod.Enabled = True
        txtReference.Enabled = True
        lstbxReference.Enabled = True
        chkApplyRet.Checked = False
        chkApplyRet.Enabled = True
        chkAutoApply.Checked = False
        chkAutoApply.Enabled = True
        txtPreviousPayment.Text = ""
        btnNew.Enabled = True
        lnkNew.Enabled = True
        If pSaveEditPayment Then
            btnCancel.Enabled = False
            lnkCancel.Enabled = False
        Else
            btnCancel.Enabled = True
            lnkCancel.Enabled = True
        End If
        UIChange(False)

        If pSaveEditPayment Then
            If ViewState("fb_IsInEditMode") = True Then
                fp_SaveEditPayment()
                RefreshGridP()
                ' View-by index 0 reloads previous payments by client and index 1 by project;
                ' other indexes reload nothing more here.
                If ddViewBy.SelectedIndex = 0 Then
                    GridPreviousPaymentsLoad(WebSuite.BQENUMS.BQWS_ViewBY.Client)
                ElseIf ddViewBy.SelectedIndex = 1 Then
                    GridPreviousPaymentsLoad(WebSuite.BQENUMS.BQWS_ViewBY.Project)
                End If
            End If
        End If

        ' Rows of fdt_PayDetails and the hidden JSON value are cleared, so nothing from the
        ' finished entry reaches the next one.
        If fdt_PayDetails.Rows.Count > 0 Then
            fdt_PayDetails.Rows.Clear()
        End If

        If hdnjson.Value <> "" Then
            hdnjson.Value = ""
        End If

    End Sub

    ''' <summary>
    ''' fp_Cancel reads the edit flag before this handler clears it. Clearing it first would skip
    ''' fp_SaveEditPayment and the grid reloads.
    ''' </summary>
    Private Sub btncancel_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnCancel.Click
        fp_Cancel(True)
        ViewState("fb_IsInEditMode") = False
        ' Deselecting the grid row also makes fp_PrintDetails and Page_PreRender take their
        ' no-selection paths.
        gridPreviousPayments.SelectedIndex = -1
        fp_SetClearSelection(True)
    End Sub
    Private Sub btnPrint_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnPrint.Click
        fp_PrintDetails("")
    End Sub
    Private Sub lnkPrint_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrint.Click
        fp_PrintDetails("")
    End Sub

    ''' <summary>
    ''' Called once per click, this toggles lstReporttypes. A call while the list is hidden fills it
    ''' if empty and makes it visible. A call while it is visible with a chosen report prints that
    ''' report and hides the list. Choosing "Cancel" only hides the list and resets it to the first
    ''' entry. The list is filled only when empty, so an existing set of entries is kept.
    ''' </summary>
    Private Sub fp_PrintDetails(Optional ls_report As String = "")
        Dim pl_VoidPayment As Boolean
        Dim pyPayID As String = ""
        Try
            If lstReporttypes.SelectedValue.Trim = "Cancel" Then
                lstReporttypes.Visible = False
                lstReporttypes.SelectedIndex = 0
                Exit Sub
            End If
            ' With no selected row or an empty grid, the standard report set is offered. Otherwise
            ' cell 12 equal to "1" marks a void payment, and cell 7 supplies its PayID.
            If gridPreviousPayments.SelectedIndex = -1 OrElse gridPreviousPayments.Items.Count = 0 Then
                If lstReporttypes.Items.Count = 0 Then
                    lstReporttypes.Items.Add("Account Transaction Details")
                    lstReporttypes.Items.Add(Session("Client_CustomLabel") & " Payment Detail")
                    lstReporttypes.Items.Add("Cash Receipt")
                    lstReporttypes.Items.Add("Cancel")
                End If
            Else
                If CStr(gridPreviousPayments.SelectedItem.Cells(12).Text) = "1" Then
                    pl_VoidPayment = True
                    pyPayID = gridPreviousPayments.SelectedItem.Cells(7).Text.Trim
                    If lstReporttypes.Items.Count = 0 Then
                        lstReporttypes.Items.Add(Session("Client_CustomLabel") & " Payment Detail (Void)")
                        lstReporttypes.Items.Add("Payment Detail")
                        lstReporttypes.Items.Add("Cancel")
                    End If
                ElseIf lstReporttypes.Items.Count = 0 Then
                    lstReporttypes.Items.Add("Account Transaction Details")
                    lstReporttypes.Items.Add(Session("Client_CustomLabel") & " Payment Detail")
                    lstReporttypes.Items.Add("Cash Receipt")
                    lstReporttypes.Items.Add("Cancel")
                End If
            End If
            If ls_report = "" Then
                ls_report = lstReporttypes.SelectedValue.Trim
            End If
            ' A Crystal record-selection formula is built. For void payments it is matched on
            ' PayID in TransactionArchive, and otherwise on TransactionTable fields chosen by the
            ' view-by index. Typed text has its single quotes doubled, so the quote stays inside
            ' the quoted literal.
            If (ls_report <> "") And (lstReporttypes.Visible = True) Then
                Dim ls_SelFormula As String
                ls_SelFormula = ""
                If pl_VoidPayment Then
                    ls_SelFormula = " {TransactionArchive.PayID} = '{" & pyPayID & "}' "
                Else
                    ' Indexes 0 and 1 filter by client ID, adding the project ID when one is
                    ' entered; 2 filters by invoice number. Index 3 uses the reference field name
                    ' from view state, or the session's client when no field name is stored.
                    Select Case ddViewBy.SelectedIndex
                        Case 0, 1
                            ls_SelFormula = "{TransactionTable.ClientID} = " + "'" + Trim(txtInv_ClientID.Text).Replace("'", "''") + "'"
                            If Trim(txtProjectID.Text) <> "" Then
                                ls_SelFormula = ls_SelFormula & " and {TransactionTable.ProjectID} = " + "'" + Trim(txtProjectID.Text).Replace("'", "''") + "'"
                            End If
                        Case 2
                            ls_SelFormula = "{TransactionTable.TransactionInvNum} = " + "'" + Trim(txtInv_ClientID.Text).Replace("'", "''") + "'"
                        Case 3
                            If ViewState("lsReferenceField") & "" <> "" Then
                                ls_SelFormula = "{TransactionTable." & ViewState("lsReferenceField") & "} = '" & Trim(txtInv_ClientID.Text).Replace("'", "''") & "'"
                            Else
                                ls_SelFormula = "{TransactionTable.ClientID} = '" & Session("Projects_ClientForReferenceMode") & "'"
                            End If
                    End Select
                End If

                ' The formula is stored in the session and then read back from there for
                ' fp_PrintReport.
                Session("ls_SelFormula") = ls_SelFormula

                ' Display names are matched in upper case, and two of them are built from the
                ' client label at run time. With label "Client", "Client Payment Detail" becomes
                ' "CLIENT PAYMENT DETAIL" and maps to Client Payment Details.rpt. A name with no
                ' match is passed on unchanged.
                Select Case ls_report.ToUpper
                    Case "ACCOUNT TRANSACTION DETAILS"
                        ls_report = "Billing\Account Transaction.rpt"
                    Case Session("Client_CustomLabel").ToString().ToUpper() + " PAYMENT DETAIL"
                        ls_report = "Payment\Client Payment Details.rpt"
                    Case "CASH RECEIPT"
                        ls_report = "Payment\Cash Receipt Journal.rpt"
                    Case Session("Client_CustomLabel").ToString().ToUpper() + " PAYMENT DETAIL (VOID)"
                        ls_report = "Payment\Void Client Payment Details.rpt"
                    Case "PAYMENT DETAIL"
                        ls_report = "Payment\Void Payment Details.rpt"
                End Select
                fp_PrintReport(ls_report, CStr(Session("ls_SelFormula")))
            End If
            lstReporttypes.Visible = Not lstReporttypes.Visible
            lstReporttypes.SelectedIndex = 0
        Catch ex As Exception
            Dim lsalerts As String = "To display report, please re-select the payment or refresh the screen."
            ' Any exception in the method ends in this same alert, and the list's visibility is
            ' left as it was.
            Alert.Show(lsalerts, "alert")
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Runs on every request after the event handlers. It reapplies security and the custom labels,
    ''' then sets the amount, remaining and auto-apply fields, and finally builds the client-side
    ''' onclick scripts for the lookup pop-ups from the current view-by mode.
    ''' </summary>
    Private Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        SetPaymentSecurity()
        lblProjectID.Text = Session("gs_Project_CusLabels_0") & " ID:"
        lblClient_Inv_ID.Text = Session("Client_CustomLabel") & " ID:"
        lblClientRetainerAvailable.Text = Session("Client_CustomLabel") & " Retainer Available:"
        lblProjectRetainerAvailable.Text = Session("gs_Project_CusLabels_0") & " Retainer Available:"

        ' A missing edit flag compares equal to False here. So the amount is blanked unless the
        ' page is in edit mode or one of obj_PM and obj_PreviousPayment is True.
        If ViewState("fb_IsInEditMode") = False Then
            If obj_PM = False And obj_PreviousPayment = False Then
                txtAmount.Text = String.Empty
            End If
        End If
        ' Auto-apply is unchecked on every render and disabled for Debit and NSF.
        chkAutoApply.Checked = False
        chkAutoApply.Enabled = True
        If ddPayMethod.SelectedValue = "Debit" Or ddPayMethod.SelectedValue = "NSF" Then
            chkAutoApply.Enabled = False
        End If
        ' Remaining mirrors the amount, except after a previous-payment load: then remaining and
        ' balance show 0 and the flag is reset, so it affects only this one render.
        If (obj_PreviousPayment = False) Then
            txtrem.Text = txtAmount.Text
        Else
            txtrem.Text = "0"
            txtBalance.Text = "0"
            chkAutoApply.Checked = False
            chkAutoApply.Enabled = False
            obj_PreviousPayment = False
        End If

        chkShowActiveClientOnly.ToolTip = "Choose the " & Session("Client_CustomLabel") & "Status."
        chkShowActiveProjectIDonly.ToolTip = "Choose the " & Session("gs_Project_CusLabels_0") & "Status."
        ddViewBy.Items(0).Text = Session("Client_CustomLabel")
        ddViewBy.Items(1).Text = Session("gs_Project_CusLabels_0")

        ' These two values are passed in the pop-up URLs as the project status filter (1 or 0) and
        ' the active-clients filter ("yes" or "no").
        If chkShowActiveProjectIDonly.Checked Then
            liStatusProj = 1
        Else
            liStatusProj = 0
        End If
        If chkShowActiveClientOnly.Checked Then
            lstrShowActiveCli = "yes"
        Else
            lstrShowActiveCli = "no"
        End If

        ' Index 0 wires client and project lookups. When a client is entered, the project list is
        ' filtered by it, with the ID escaped for JavaScript and the URL. Index 2 opens the
        ' invoice lookup. Index 3 opens the reference lookup and shows "Referral No:" for the
        ' RFNUMBER field. Index 1 and any other index fall to the final Else, which passes index 4
        ' of the security string as EmpMNGR.
        If ddViewBy.SelectedIndex = 0 Then
            lblClient_Inv_ID.Text = Session("Client_CustomLabel") & " ID:"
            If Not txtInv_ClientID.Text = "" Then
                lstproject.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=1&ReqObj=1&reqtextbxName=txtProjectID&CRul=True&flts=" & _
                                                           "False&CLPS=True&status=" & liStatusProj & "&SkipEmployeeControl=" & Session("giPayment_SkipEmployeeControl") & "&ClntID='+escape('" + HttpUtility.JavaScriptStringEncode(Me.txtInv_ClientID.Text) + "'),'List_Form','status=1,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');" + _
                                                           "Nwnd.focus();document.getElementById('HiddenDoPostBackProj').value=1;")
            Else
                lstproject.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=1&ReqObj=1&reqtextbxName=txtProjectID" & _
                                                           "&CRul=True&flts=False&SkipEmployeeControl=" & _
                                                           Session("giPayment_SkipEmployeeControl") & _
                                                           "&status=" & liStatusProj & "','List_Form','status=1,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();document.getElementById('HiddenDoPostBackProj').value=1;")

            End If
            lstclient.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=5&ReqObj=&reqtextbxName=txtInv_ClientID" & _
                                                        "&CRul=True&flts=False&SkipEmployeeControl=" & _
                                                        Session("giPayment_SkipEmployeeControl") & _
                                                        "&ShowActiveClientsOnly=" & lstrShowActiveCli & "','List_Form','status=1,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');")

        ElseIf ddViewBy.SelectedIndex = 2 Then
            lblClient_Inv_ID.Text = "Invoice No:"
            lstclient.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=11&ReqObj=&reqtextbxName=txtInv_ClientID" & _
                                                        "&CRul=True&flts=False&SkipEmployeeControl=" & _
                                                        Session("giPayment_SkipEmployeeControl") & "','List_Form','status=1,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0')")
        ElseIf ddViewBy.SelectedIndex = 3 Then
            lblClient_Inv_ID.Text = "Reference No:"
            If ViewState("lsReferenceField") & "" <> "" Then
                lblClient_Inv_ID.Text = IIf(ViewState("lsReferenceField").ToString.ToUpper() = "RFNUMBER", "Referral No:", "Reference No.:")
            End If
            lstclient.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=30&ReqObj=&reqtextbxName=txtInv_ClientID" & _
                                                       "&CRul=True&flts=False&SkipEmployeeControl=" & _
                                                        Session("giPayment_SkipEmployeeControl") & "&pReferenceField=" & ViewState("lsReferenceField") & "','List_Form','status=1,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0')")
        Else
            lstproject.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=1&ReqObj=1&reqtextbxName=txtProjectID&CRul=True&flts=False&status=" & liStatusProj & _
                                                       "&SkipEmployeeControl=" & Session("giPayment_SkipEmployeeControl") & _
                                                       "&EmpMNGR='+escape('" + Session("PaymentSecurity").Substring(4, 1) + "'),'List_Form','status=1,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();document.getElementById('HiddenDoPostBackProj').value=1;")
        End If
        ' Each project pop-up sets HiddenDoPostBackProj to 1. When focus returns to the project
        ' box, that flag triggers a postback, so the value picked in the pop-up reaches the
        ' server.
        txtProjectID.Attributes.Add("onfocus", "if(document.getElementById('HiddenDoPostBackProj').value==1) __doPostBack('txtProjectID','');")

        ' For a void row, the Delete caption asks for confirmation, while the Void caption alerts
        ' and cancels the click. Any error reading the row is swallowed and leaves the buttons
        ' without these scripts.
        If (gridPreviousPayments.SelectedIndex <> -1) Then
            Try
                If CStr(gridPreviousPayments.SelectedItem.Cells(12).Text) = "1" And lnkDelete.Text = "Delete" Then
                    btnDelete.Attributes.Add("onclick", "javascript:return confirm('Are you sure to delete a void payment');")
                    lnkDelete.Attributes.Add("onclick", "javascript:return confirm('Are you sure to delete a void payment');")
                ElseIf CStr(gridPreviousPayments.SelectedItem.Cells(12).Text) = "1" And lnkDelete.Text = "Void" Then
                    btnDelete.Attributes.Add("onclick", "javascript:alert('Payment Already Void.');return false;")
                    lnkDelete.Attributes.Add("onclick", "javascript:alert('Payment Already Void.');return false;")
                End If
            Catch ex As Exception
            End Try
        End If

        ' When another page opened this one with pPayAmount and no row is selected, that amount
        ' fills the box. This overrides the blanking earlier in this method because it runs later.
        If IsNothing(Request.QueryString("PaymentcalledFrom")) = False AndAlso Request.QueryString.Item("pPayAmount") IsNot Nothing Then
            If gridPreviousPayments.SelectedIndex = -1 Then
                If Request.QueryString.Item("pPayAmount") <> "" Then
                    txtAmount.Text = Request.QueryString.Item("pPayAmount")
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' The chosen row-count index is saved under the upper-cased user ID. The grid goes back to its
    ''' first page before it is rebound, and then the invoice grid layout is rebuilt.
    ''' </summary>
    Private Sub ddRows_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ddRows.SelectedIndexChanged
        Dim cnGlobal As OleDbConnection
        cnGlobal = Session("cnGlobal")
        gf_WriteSettings(cnGlobal, "NUMBER_OF_ROWS_PAYMENT", ddRows.SelectedIndex, True, UCase(Session("gs_UserID")))
        gridPreviousPayments.CurrentPageIndex = 0
        RefreshGridP()
        InitializeLayoutGridInvoices()
    End Sub

End Class
End Namespace
