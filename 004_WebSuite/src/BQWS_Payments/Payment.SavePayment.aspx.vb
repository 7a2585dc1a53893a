' Records a customer payment from the form, either as a retainer or spread over the invoices
' ticked in grdApplyPayments, and then runs the follow-up work. SavePayment sets the client,
' project, invoice or reference keys according to the ddViewBy index. It then either saves a
' retainer, or saves one record per ticked invoice through SavePmntTransactionTable and keeps any
' positive remainder as a retainer. fp_PostSaveOperations is meant to run after a save because it
' reads the PayID that SavePmntTransactionTable leaves on Obj_DL_Payment. Every step shares that
' one Obj_DL_Payment object, plus session values for the connection, user ID, labels and report
' path. The rest of the file shows a wait panel, reloads grids, prints a report and deletes and
' re-enters an edited payment.
Imports System.Data.OleDb
Imports WebSuite.BQENUMS
Imports WebSuite.Common

Namespace BQWS_Payments
Partial Public Class Payment
    Inherits System.Web.UI.Page
#Region "Global Variables"
#End Region
#Region "Controls"
#End Region
#Region "Save Payment"
    ''' <summary>
    ''' Returns True only when a retainer or payment write reported success. An empty client ID in
    ''' views 0 and 1, a retainer shortfall, or any exception returns False. The status is passed
    ''' ByRef into SavePmntTransactionTable, which sets it row by row.
    ''' </summary>
    Private Function SavePayment() As Boolean
        Dim gblnStatus As Boolean = False
        ''''''''CHECK WHICH MODE
        Select Case ddViewBy.SelectedIndex
            ' Views 0 and 1 are the client and project views (see the GridPreviousPaymentsLoad
            ' mapping in ReenterPayment). Both need a client ID in the box. If the box is empty
            ' after trimming, the save stops with a status-bar message instead of an alert.
            Case 0, 1
                'SET PROPERTIES ACCORDING TO CLIENT OR REFERENCE MODE 
                Obj_DL_Payment.ProjectID = txtProjectID.Text.Trim
                Obj_DL_Payment.ClientID = txtInv_ClientID.Text.Trim
                If txtInv_ClientID.Text.Trim.Length <= 0 Then
                    Page.ClientScript.RegisterStartupScript(Page.GetType(), "Alert Message", "<script language=Javascript>window.status='Please specify " & Session("Client_CustomLabel") & " ID or Invoice ID'</script>")
                    Return False
                End If
            Case 2
                ' In invoice view the client comes from a session value that is read once and then
                ' cleared, so a later save cannot reuse it. When the value is absent, ProjectID
                ' and ClientID keep whatever Obj_DL_Payment already held.
                If IsNothing(Session("Projects_ClientForInvoiceMode")) = False Then
                    Obj_DL_Payment.ProjectID = txtProjectID.Text.Trim
                    Obj_DL_Payment.ClientID = CType(Session("Projects_ClientForInvoiceMode"), String)
                    Session("Projects_ClientForInvoiceMode") = Nothing
                End If
                ' The test is on the untrimmed text, so a box holding only spaces still passes and
                ' assigns an empty string after Trim.
                If txtInv_ClientID.Text <> String.Empty Then
                    Obj_DL_Payment.InvoiceNo = txtInv_ClientID.Text.Trim
                End If
            Case 3
                If IsNothing(Session("Projects_ClientForReferenceMode")) = False Then
                    Obj_DL_Payment.ProjectID = txtProjectID.Text.Trim
                    Obj_DL_Payment.ClientID = CType(Session("Projects_ClientForReferenceMode"), String)
                    Session("Projects_ClientForReferenceMode") = Nothing
                End If
                If txtInv_ClientID.Text <> String.Empty Then
                    Obj_DL_Payment.ReferenceNum = txtInv_ClientID.Text.Trim
                End If
        End Select
        Obj_DL_Payment.PayModifiedBy = Session("gs_UserID")
        ' A blank remainder box counts as 0. Otherwise the text goes through
        ' gf_ConvertUSNumToGlobalDecimal and then to Double. A value above 0 later routes the save
        ' into the invoice-plus-retainer branch.
        Dim gdec_Rem As Double = 0.0
        If txtrem.Text = "" Then
            gdec_Rem = 0.0
        Else
            gdec_Rem = Convert.ToDouble(gf_ConvertUSNumToGlobalDecimal(txtrem.Text))
        End If
        ' Only method code 10 is checked here; the inline note calls it the retainer case.
        Select Case PaymentMethod()
            Case 10 'retainer case
                Obj_DL_Payment.PayAmtApplied = gf_ConvertUSNumToGlobalDecimal(txtAmount.Text.Trim)
                ' When CheckRetainer returns False, the code treats PayAmtApplied after the call
                ' as the available retainer. It quotes that value in the message and copies it
                ' into txtAmount, so the user sees the adjusted amount and must submit again.
                If Not Obj_DL_Payment.CheckRetainer Then 'CHECK IF RETAINER WAS RETURNING FALSE THEN SHOW THE ERROR MESSAGE
                    obj_PM = True
                    Dim MSG_RETAINER_NewText As String = "The retainer Amount available for this " & Session("gs_Project_CusLabels_0")
                    MSG_RETAINER_NewText += " is " & Obj_DL_Payment.PayAmtApplied & " .You are trying to apply a retainer amount of " & txtAmount.Text & "."
                    MSG_RETAINER_NewText += " This Amount is greater than the available retainer Amount. System will "
                    MSG_RETAINER_NewText += "adjust your entry to match the available retainer Amount."
                    txtAmount.Text = Obj_DL_Payment.PayAmtApplied
                    btnCancel.Enabled = True
                    lnkCancel.Enabled = True
                    chkApplyRet.Checked = False
                    ' The message includes a session label and the typed amount, so it is
                    ' JavaScript-string-encoded before going into alert(). The script then ticks
                    ' chkAutoApply and calls the page's AutoApply function.
                    Page.ClientScript.RegisterStartupScript(Page.GetType(), "Alert Message", "<script language=Javascript> alert('" & System.Web.HttpUtility.JavaScriptStringEncode(MSG_RETAINER_NewText) & "');document.getElementById('chkAutoApply').checked=true; AutoApply()</script>")
                    Return False
                End If
        End Select
        ' Any exception ends the save. The function then returns False.
        Try
            ' With chkApplyRet ticked, the whole amount is written as a retainer through
            ' SaveRetainerTransactionTable(True), and no invoice rows are touched.
            If chkApplyRet.Checked = True Then
                ' -----SAVING OF RETAINER
                Obj_DL_Payment.PayAmtApplied = gf_ConvertUSNumToGlobalDecimal(txtAmount.Text.Trim)
                Obj_DL_Payment.PayMethod = PaymentMethod()
                Obj_DL_Payment.PayRef = txtReference.Text
                Obj_DL_Payment.PayMemo = txtMemo.Text
                Obj_DL_Payment.PayDate = Payment_DateControl.PDate
                'saving the payment records
                If Obj_DL_Payment.SaveRetainerTransactionTable(True) = True Then
                    Page.ClientScript.RegisterStartupScript(GetType(Payment), "Alert Message", "<script language=Javascript> alert('Retainer recorded successfully.');document.getElementById('chkApplyRet').checked=false; </script>")
                    gblnStatus = True
                    WriteToEventLogFile(Session("gs_UserID").ToString(), "Payment", "New", txtInv_ClientID.Text.Trim + ":" + txtProjectID.Text.Trim)
                End If
            Else
                ' A positive remainder means invoice rows are saved first and the leftover is then
                ' saved as a retainer. For example, a remainder of 150 becomes a retainer record
                ' of 150 after the ticked invoices are recorded.
                If gdec_Rem > 0 Then  'remainder greater than 0
                    'get payid
                    SavePmntTransactionTable(gblnStatus)
                    'SAVING OF LEFT AMOUNT as RETAINER
                    Obj_DL_Payment.PayAmtApplied = gf_ConvertUSNumToGlobalDecimal(txtrem.Text.Trim)
                    Obj_DL_Payment.PayRemainder = gf_ConvertUSNumToGlobalDecimal(txtrem.Text.Trim)
                    Obj_DL_Payment.PayMethod = PaymentMethod()
                    Obj_DL_Payment.PayRef = txtReference.Text
                    Obj_DL_Payment.PayMemo = txtMemo.Text
                    Obj_DL_Payment.PayDate = Payment_DateControl.PDate
                    ' In views 2 and 3, SavePmntTransactionTable blanks ProjectID. It is restored
                    ' from the textbox for the retainer record and blanked again afterwards, so
                    ' later steps see the same empty value.
                    If (ddViewBy.SelectedIndex = 2) Or (ddViewBy.SelectedIndex = 3) Then
                        Obj_DL_Payment.ProjectID = txtProjectID.Text.Trim
                    End If
                    'saving the payment records
                    If gblnStatus AndAlso Obj_DL_Payment.SaveRetainerTransactionTable(False) = True Then
                        Page.ClientScript.RegisterStartupScript(GetType(Payment), "Alert Message", "<script language=Javascript> alert('Payment recorded successfully with unused amount as retainer payment.'); </script>")
                        gblnStatus = True
                        WriteToEventLogFile(Session("gs_UserID").ToString(), "Payment", "New", txtInv_ClientID.Text.Trim + ":" + txtProjectID.Text.Trim)
                    End If
                    If (ddViewBy.SelectedIndex = 2) Or (ddViewBy.SelectedIndex = 3) Then
                        Obj_DL_Payment.ProjectID = String.Empty
                    End If
                Else
                    ' -----SAVING OF PAYMENT.  
                    SavePmntTransactionTable(gblnStatus)
                End If
            End If
        Catch Err As Exception
            ' Any success recorded before the exception is discarded, and the error goes to
            ' gp_ExceptionHandler.
            gblnStatus = False
            gp_ExceptionHandler(Err)
        End Try
        SavePayment = gblnStatus
    End Function
    'Function that save the Journal
    Private Sub fp_SaveJournal()
        Dim oCmd As OleDbCommand
        oCmd = Nothing
        ' -----SAVING OF PAYMENT.  
        Dim intCountme As Integer
        Dim lintCounter As String
        Dim chkSelInv As CheckBox
        Dim pSelPayID As String
        Dim sqlstring As String
        Dim strGridColCount As String
        ' For each ticked grid row, this rewrites ProjectJournal rows whose LinkID is the invoice
        ' number from cell 4 followed by "{}" to the plain invoice number. For example, invoice
        ' 1001 turns LinkID "1001{}" into "1001".
        intCountme = grdApplyPayments.Items.Count
        strGridColCount = String.Empty
        For rowCounter As Integer = 0 To intCountme - 1
            If (rowCounter + 3 < 10) Then
                strGridColCount = "0" + CStr((rowCounter + 3))
            Else
                strGridColCount = CStr((rowCounter + 3))
            End If
            lintCounter = "grdApplyPayments$ctl" + strGridColCount + "$chkSelInv"
            chkSelInv = CType(grdApplyPayments.Items(rowCounter).FindControl("chkSelInv"), CheckBox)
            If Not chkSelInv Is Nothing Then
                If (chkSelInv.Checked) Then
                    pSelPayID = grdApplyPayments.Items(rowCounter).Cells(4).Text + "{}"
                    sqlstring = "UPDATE ProjectJournal Set LinkID=? WHERE LinkID=?"
                    ' Each command runs on the shared Session("cnGlobal") connection. OleDb binds
                    ' ? placeholders by position, so the first AddWithValue fills the SET value
                    ' and the second fills the WHERE value; swapping them reverses the update.
                    oCmd = New OleDbCommand(sqlstring, CType(Session("cnGlobal"), System.Data.OleDb.OleDbConnection))
                    oCmd.CommandText = sqlstring
                    oCmd.Parameters.AddWithValue("@NewLinkID", grdApplyPayments.Items(rowCounter).Cells(4).Text)
                    oCmd.Parameters.AddWithValue("@OldLinkID", pSelPayID)
                    oCmd.ExecuteNonQuery()
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Must follow a successful save. It uses Obj_DL_Payment.PayID, which SavePmntTransactionTable
    ''' sets to a new GUID, and fdt_PayDetails for the time and expense disbursements. The order is:
    ''' journal relink, disbursements, clearing the JSON hidden field, the receipt, then the grid
    ''' reloads.
    ''' </summary>
    Public Function fp_PostSaveOperations()
        fp_SaveJournal()
        Obj_DL_Payment.SaveTEAndELDisbursements(fdt_PayDetails, Obj_DL_Payment.PayID.ToString)
        'Clear JSON Data hidden field after save
        If hdnjson.Value <> "" Then
            hdnjson.Value = ""
        End If
        System.Threading.Thread.Sleep(4000)
        ' A receipt is emailed only when the displayed pay method text is none of Credit,
        ' Writeoff, Debit, Use Retainer or NSF. Because the match is on item text, renaming a list
        ' item changes which methods send receipts.
        If ddPayMethod.SelectedItem.Text.Trim <> "Credit" And ddPayMethod.SelectedItem.Text.Trim <> "Writeoff" And ddPayMethod.SelectedItem.Text.Trim <> "Debit" And ddPayMethod.SelectedItem.Text.Trim <> "Use Retainer" And ddPayMethod.SelectedItem.Text.Trim <> "NSF" Then
            fp_SendPaymentReceipt(Obj_DL_Payment.PayID.ToString)
        End If
        RefreshGridP()
        ' Only the client and project views reload the previous-payments grid here; the invoice
        ' and reference views refresh just the main grid.
        If ddViewBy.SelectedIndex = 0 Then
            GridPreviousPaymentsLoad(BQWS_ViewBY.Client)
        ElseIf ddViewBy.SelectedIndex = 1 Then
            GridPreviousPaymentsLoad(BQWS_ViewBY.Project)
        End If
    End Function
    Private Function fp_SendPaymentReceipt(ByVal pPayIDGUID As String)
        Dim pstr_Subject As String = ""
        Dim lstr_Messagebody As String = ""
        Dim ls_Sql As String
        Dim lstr_body As String = ""
        ' The setting defaults to "0", and any non-zero number turns receipts on. CInt raises an
        ' error if the stored value is not numeric.
        pstr_Subject = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "GENERAL_EMAIL_INVOICE_ON_PAYMENT_RECEIVE", "0")
        If pstr_Subject.ToString.Trim <> "" Then
            If CInt(pstr_Subject) <> 0 Then
                If txtInv_ClientID.Text.Trim <> "" Then
                    ' Despite its name, lstr_Messagebody holds the recipient address. The client's
                    ' own email is tried first, and single quotes are doubled before the value
                    ' goes into the SQL text.
                    lstr_Messagebody = gf_ExecuteQueryScalar("SELECT ClientEmail FROM Client WHERE ClientID = '" & txtInv_ClientID.Text.Trim.Replace("'", "''") & "';", CType(Session("cnGlobal"), OleDbConnection))
                End If
                If lstr_Messagebody.Trim = "" Then
                    ' This falls back to the client's main contact, the row with CliConMain = -1.
                    ' With no address from either query, nothing is sent.
                    ls_Sql = "SELECT CliConEmail FROM ClientContact WHERE ClientID='" & txtInv_ClientID.Text.Trim.Replace("'", "''") & "' AND CliConMain=-1;"
                    lstr_Messagebody = gf_ExecuteQueryScalar(ls_Sql, CType(Session("cnGlobal"), OleDbConnection))
                End If
                If lstr_Messagebody.Trim <> "" Then
                    Dim ls_file As String
                    ls_file = Session("ReportsPath") & "Payment\Invoice Payment Details.rpl"
                    ' The recipient address, subject and message are packed into one string
                    ' separated by tab characters (Chr(9)). The amount is formatted with
                    ' gs_DecimalPlacesForAmounts decimal places.
                    lstr_body = lstr_Messagebody + Chr(9) + Chr(9)
                    lstr_body += " Thank you for your payment " + Chr(9) + " Thank you for your payment of " + FormatCurrency(txtAmount.Text, gs_DecimalPlacesForAmounts) + " against the Invoice no. " + Obj_DL_Payment.InvoiceNo
                    Dim auarrFormulas() As String = New String(0) {}
                    Dim auarrData() As String = New String(0) {}
                    ' Guid.ToString gives no braces, so they are added. The selection formula then
                    ' matches TransactionTable.PayID against a value such as '{xxxxxxxx-...}'.
                    gp_PrintReport("EMAIL", ls_file, "{TransactionTable.PayID} = '{" + pPayIDGUID + "}'", 0, auarrFormulas, auarrData, lstr_body, False, "", False, Nothing, True, False, "", Obj_DL_Payment.InvoiceNo, "")
                End If
            End If
        End If
    End Function
    ''' <summary>
    ''' Method to Save the payment transaction table
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SavePmntTransactionTable(ByRef _rtnstatus As Boolean)
        ' A fresh GUID per call is shared by every invoice row saved below and by the final
        ' UpdatePaymentTable. fp_PostSaveOperations and the receipt later read this same PayID.
        Obj_DL_Payment.PayID = System.Guid.NewGuid
        Obj_DL_Payment.PayMethod = PaymentMethod()

        Dim intCountme As Integer
        Dim lintCounter As String
        Dim chkSelInv As CheckBox
        Dim strGridColCount As String
        intCountme = grdApplyPayments.Items.Count
        strGridColCount = String.Empty
        ' Each ticked row becomes one Save() call. The applied amount comes from the TextBox that
        ' is the second control in cell 1.
        For rowCounter As Integer = 0 To intCountme - 1
            If (rowCounter + 3 < 10) Then
                strGridColCount = "0" + CStr((rowCounter + 3))
            Else
                strGridColCount = CStr((rowCounter + 3))
            End If
            lintCounter = "grdApplyPayments$ctl" + strGridColCount + "$chkSelInv"
            chkSelInv = CType(grdApplyPayments.Items(rowCounter).FindControl("chkSelInv"), CheckBox)
            If Not chkSelInv Is Nothing Then
                If (chkSelInv.Checked) Then
                    Obj_DL_Payment.PayAmtApplied = gf_ConvertUSNumToGlobalDecimal(CType(grdApplyPayments.Items(rowCounter).Cells(1).Controls(1), TextBox).Text)
                    ' Let P be cell 7, T be cell 6, R be cell 12 and A be the applied amount. If P
                    ' + A exceeds T − R, the retainage is P + A − (T − R) while P is still under T
                    ' − R, and otherwise it is all of A. For example, with T=1000, R=100, P=800
                    ' and A=200, 1000 > 900 and −100 < 0, so the retainage is 100. With P=950 the
                    ' retainage is 200. With P=800 and A=50 it is 0.
                    If (CType(grdApplyPayments.Items(rowCounter).Cells(7).Text, Double) + Obj_DL_Payment.PayAmtApplied) > (CType(grdApplyPayments.Items(rowCounter).Cells(6).Text, Double) - CType(grdApplyPayments.Items(rowCounter).Cells(12).Text, Double)) Then
                        If (CType(grdApplyPayments.Items(rowCounter).Cells(7).Text, Double) - (CType(grdApplyPayments.Items(rowCounter).Cells(6).Text, Double) - CType(grdApplyPayments.Items(rowCounter).Cells(12).Text, Double))) < 0 Then
                            Obj_DL_Payment.RetainagePayAmt = (CType(grdApplyPayments.Items(rowCounter).Cells(7).Text, Double)) + (Obj_DL_Payment.PayAmtApplied) - (CType(grdApplyPayments.Items(rowCounter).Cells(6).Text, Double) - CType(grdApplyPayments.Items(rowCounter).Cells(12).Text, Double))
                        Else
                            Obj_DL_Payment.RetainagePayAmt = Obj_DL_Payment.PayAmtApplied
                        End If
                    Else
                        Obj_DL_Payment.RetainagePayAmt = "0"
                    End If
                    ' TotalPaid accumulates across rows on the shared object and is not reset in
                    ' this method, so it starts from whatever value the object already held.
                    Obj_DL_Payment.TotalPaid = Obj_DL_Payment.TotalPaid + Obj_DL_Payment.PayAmtApplied
                    Obj_DL_Payment.ProjectID = grdApplyPayments.Items(rowCounter).Cells(3).Text
                    Obj_DL_Payment.InvoiceNo = grdApplyPayments.Items(rowCounter).Cells(4).Text
                    Obj_DL_Payment.PayDate = Payment_DateControl.PDate
                    Obj_DL_Payment.PayInvDate = CType(grdApplyPayments.Items(rowCounter).Cells(5).Text, Date)
                    Obj_DL_Payment.IsLateFeeInvoice = CInt(grdApplyPayments.Items(rowCounter).Cells(13).Text)
                    ' A failed Save returns False at once. It skips the remaining rows and the
                    ' payment table update, while rows already saved stay saved.
                    If Obj_DL_Payment.Save() = False Then
                        _rtnstatus = False
                        Exit Sub
                    Else
                        _rtnstatus = True
                        WriteToEventLogFile(Session("gs_UserID").ToString(), "Payment", "New", txtInv_ClientID.Text.Trim + ":" + txtProjectID.Text.Trim)
                    End If
                End If
            End If
        Next
        ' After the loop, InvoiceNo still holds the last ticked row's number unless the
        ' invoice-view case below replaces it. ProjectID is overwritten in every view.
        Obj_DL_Payment.PayDate = Payment_DateControl.PDate
        Obj_DL_Payment.PayMethod = PaymentMethod()
        Obj_DL_Payment.PayRef = txtReference.Text
        Obj_DL_Payment.PayMemo = txtMemo.Text
        'saving the transaction table
        Select Case ddViewBy.SelectedIndex
            Case 0, 1
                Obj_DL_Payment.ClientID = txtInv_ClientID.Text.Trim
                Obj_DL_Payment.ProjectID = txtProjectID.Text.Trim
            Case 2
                If (txtInv_ClientID.Text <> String.Empty) Then
                    Obj_DL_Payment.InvoiceNo = txtInv_ClientID.Text.Trim
                End If
                Obj_DL_Payment.ProjectID = String.Empty
            Case 3
                If (txtInv_ClientID.Text <> String.Empty) Then
                    Obj_DL_Payment.ReferenceNum = txtInv_ClientID.Text.Trim
                End If
                Obj_DL_Payment.ProjectID = String.Empty
        End Select
        ' Success here sets the status to True. On failure, the status keeps the value from the
        ' last row, or the caller's value when no row was ticked.
        If Obj_DL_Payment.UpdatePaymentTable() = True Then
            Page.ClientScript.RegisterStartupScript(GetType(Payment), "Alert Message", "<script language=Javascript> alert('Payment recorded successfully.'); </script>")
            _rtnstatus = True
        End If
    End Sub
#End Region
#Region "Payments to show on selecting a invoice"
    Protected Sub ShowWaitPanel(ByVal pTextToDiaplay As String)
        ' The markup and script are written straight into the response and flushed, so the browser
        ' can show the panel before the rest of the request finishes. HideWaitPanel later hides
        ' the element by the same divProcessing id.
        Response.Write("<div id='divProcessing' style='z-index: 5; left: 30%; visibility: visible; position: absolute;top: 5%'>")
        Response.Write("<table bordercolor='#999999' height='100' cellspacing='0' cellpadding='0' width='300' bgcolor='#FFFFFF' border='0'>")
        Response.Write("<tr>")
        Response.Write("<td valign='middle' align='center' width='100%' bgcolor='#FFFFFF' height='100%'>")
        Response.Write("<br>")
        Response.Write("<br>")
        Response.Write("<img src='../Images/loadingBar.gif' align='middle'>")
        Response.Write("<br>")
        Response.Write("<font face='Lucida Grande, Verdana, Arial, sans-serif' color='#999999' size='2'><b>" & pTextToDiaplay & "</b></font>")
        Response.Write("<br>")
        Response.Write("<br>")
        Response.Write("</td>")
        Response.Write("</tr>")
        Response.Write("</table>")
        Response.Write("</div>")

        Response.Write("<script> ")
        Response.Write(" var mydiv = document.getElementById('divProcessing'); ")
        Response.Write("</script>")

        Response.Write("<script language=javascript>")
        Response.Write("function ShowProcessingDiv() ")
        Response.Write("{ ")
        Response.Write(" mydiv.style.visibility = 'visible'; ")
        Response.Write("}")
        Response.Write("ShowProcessingDiv(); ")
        Response.Write("</script>")

        Response.Flush()
    End Sub

    Protected Sub HideWaitPanel()
        Response.Write("<script language='javascript'>")
        Response.Write(" document.getElementById('divProcessing').style.visibility = 'hidden';")
        Response.Write("</script>")
    End Sub

    Protected Sub ChkShowVoidPayments_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ChkShowVoidPayments.CheckedChanged
        ' Re-runs the text-changed handler for the active view so the lists reload under the
        ' checkbox's new state. The invoice and reference views share the client ID box handler.
        If ddViewBy.SelectedIndex = 0 Or ddViewBy.SelectedIndex = 2 Or ddViewBy.SelectedIndex = 3 Then
            txtInv_ClientID_TextChanged(Nothing, Nothing)
        ElseIf ddViewBy.SelectedIndex = 1 Then
            txtProjectID_TextChanged(Nothing, Nothing)
        End If

    End Sub

#End Region
#Region "Print Payment Disbursement Report"
    'Print the Payment Disbursements Report
    Private Sub fp_PrintReport(ByVal ls_report As String, Optional ByVal ls_reportSelectioFormula As String = "")
        Dim ls_Printfile As String = ""
        Dim ls_ExportFile As String = ""
        Dim ls_ExportPath As String = ""
        Dim li_noOfCopies As Int16 = 0
        Dim larrFormulas As String() = Nothing
        Dim larrData As String() = Nothing

        Dim ls_fullReportName As String = ""
        Dim lstr_reportParameters As String = "{?PARAM"
        'string to store error message
        Dim lstr_errMsg As String = ""
        If ls_report <> "" Then
            Dim ls_formulavalue As String
            'call the function to Print report
            Try
                'Getting Report Name to set Report Window Name
                ls_fullReportName = Session("ReportsPath") & "\" & ls_report
                Dim lstr_FullReportNameWithOutExtension As String = System.IO.Path.GetFileNameWithoutExtension(ls_fullReportName)
                Dim lstr_ReportName As String = ""
                lstr_ReportName = lstr_FullReportNameWithOutExtension
                ' The window name is the file name with spaces, parentheses, hyphens, commas,
                ' ampersands and plus signs removed. For example, "Payment Disbursement - Summary"
                ' becomes "PaymentDisbursementSummary".
                lstr_ReportName = Replace(lstr_ReportName, " ", "")
                lstr_ReportName = Replace(lstr_ReportName, "(", "")
                lstr_ReportName = Replace(lstr_ReportName, ")", "")
                lstr_ReportName = Replace(lstr_ReportName, "-", "")
                lstr_ReportName = Replace(lstr_ReportName, ",", "")
                lstr_ReportName = Replace(lstr_ReportName, "-", "")
                lstr_ReportName = Replace(lstr_ReportName, "&", "")
                lstr_ReportName = Replace(lstr_ReportName, "+", "")


                ls_formulavalue = gp_PrintReportNET("PV", ls_fullReportName, ls_reportSelectioFormula, li_noOfCopies, larrFormulas, larrData, "", False, "", False, Nothing, "", False, False, "", Nothing, "", "")
                ' An empty result opens the report viewer window. The text "False" shows nothing,
                ' and any other text is shown as an alert.
                If ls_formulavalue <> "" Then
                    If ls_formulavalue <> "False" Then
                        Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Payment), "Alert Message", "<script language=Javascript> alert('" + System.Web.HttpUtility.JavaScriptStringEncode(ls_formulavalue) + "' ); </script>")
                    End If
                Else
                    Page.ClientScript.RegisterClientScriptBlock(GetType(Payment), "MyWin", "<script language=Javascript> var RptWnd=window.open('../ReportCenter/Report_View.aspx','" + lstr_ReportName + "','status=0,top=20,left=70,toolbar=0,height=800,scrollbars=1,resizable=1, width=900');RptWnd.focus();</script>")
                End If
            Catch ex As Exception
                gp_ExceptionHandler(ex)
            Finally
            End Try
        End If
    End Sub

#End Region
    'Re-Enter payment after deleting a payment
    Private Sub ReenterPayment()
        Try
            ' Acts only when the amount box is disabled. The form values are captured before
            ' DeletePayment(True) so they can be written back afterwards when ViewState
            ' fb_IsInEditMode is set.
            If txtAmount.Enabled = False Then   'Amount textbox is disabled when we are editing the payment so just deleting the payment and Allow user to Re enter 
                Dim lstr_ClientId As String = txtInv_ClientID.Text.Trim
                Dim lstr_ProjectId As String = txtProjectID.Text.Trim
                Dim lstr_AmountApplied As Double
                Dim lstr_PayMethod As String
                Dim lstr_Reference As String
                Dim lstr_Memo As String
                Dim lstr_DatePaid As Date
                lstr_PayMethod = ddPayMethod.SelectedItem.Text
                ' A non-numeric amount makes this conversion throw, and the Catch below hands the
                ' error to gp_ExceptionHandler.
                lstr_AmountApplied = CType(txtAmount.Text.Trim, Double)
                lstr_Reference = txtReference.Text
                lstr_Memo = txtMemo.Text
                lstr_DatePaid = Payment_DateControl.PDate
                DeletePayment(True)
                gridPreviousPayments.SelectedIndex = -1
                If CBool(Me.ViewState("fb_IsInEditMode")) Then
                    txtInv_ClientID.Text = lstr_ClientId
                    txtProjectID.Text = lstr_ProjectId
                    ddPayMethod.SelectedItem.Text = lstr_PayMethod
                    txtAmount.Text = CType(lstr_AmountApplied, String)
                    txtReference.Text = lstr_Reference
                    txtMemo.Text = lstr_Memo
                    Payment_DateControl.PDate = lstr_DatePaid
                    ' The view, client and project selectors are locked so the re-entered payment
                    ' stays on the same target as the deleted one.
                    ddViewBy.Enabled = False
                    txtInv_ClientID.Enabled = False
                    txtProjectID.Enabled = False
                    chkShowActiveClientOnly.Enabled = False
                End If
                RefreshGridP()
                ' Index 0 maps to Client, 1 to Project, 2 to Invoice and 3 to ReferenceNum.
                If ddViewBy.SelectedIndex = 0 Then
                    GridPreviousPaymentsLoad(BQWS_ViewBY.Client)
                ElseIf ddViewBy.SelectedIndex = 1 Then
                    GridPreviousPaymentsLoad((BQWS_ViewBY.Project))
                ElseIf ddViewBy.SelectedIndex = 2 Then
                    GridPreviousPaymentsLoad(BQWS_ViewBY.Invoice)
                ElseIf ddViewBy.SelectedIndex = 3 Then
                    GridPreviousPaymentsLoad(BQWS_ViewBY.ReferenceNum)
                End If
            End If
        Catch ex As Exception
            gp_ExceptionHandler(ex)
        End Try
    End Sub
    'On cancel button click Re-Enter payment after deleting a payment
    Private Sub cmdDeleteAndReenter_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdDeleteAndReenter.Click
        ReenterPayment()
    End Sub

    Private Sub lnkDeleteAndReenter_Click(sender As Object, e As EventArgs) Handles lnkDeleteAndReenter.Click
        ' The link runs the same delete-and-re-enter path as the image button.
        cmdDeleteAndReenter_Click(Nothing, Nothing)
    End Sub

    Protected Function GetPostBackUrl(ByVal pInvNum As String, ByVal pProject As String)
        ' With an invoice number, this returns the disbursement page with both values in the query
        ' string; for example ("1001","P1") gives
        ' ~/Payments/PaymentDisbursement.aspx?pInvNum=1001&pProjectId=P1. With an empty invoice
        ' number it returns the payment page itself.
        If pInvNum <> "" Then
            Return String.Format("~/Payments/PaymentDisbursement.aspx?pInvNum={0}&pProjectId={1}", pInvNum, pProject)
        Else
            Return "~/Payments/Payment.aspx"
        End If
    End Function
End Class
End Namespace
