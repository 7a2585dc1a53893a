' Handles a manual invoice's expense drill-down, processing and posting, duplicate invoice-number
' checks and on-screen total recalculation. State passes through page controls, Session keys and
' ViewState flags. fp_ED_Click copies project, invoice, date-range and retainer values into
' Session before opening the expense details screen in a client window. ff_process checks the
' number with ff_DupeInv, reverses a same-numbered invoice being reprocessed, adds the invoice,
' relinks journal rows and advances the invoice counter. Fields fi_CurrTEProcessed and
' fi_CurrExpProcessed hold -1 once their pending entries have been handled, and fp_RecalcAmountDue
' derives the total and balance due from the money fields.
Imports System.Data
Imports System.Data.OleDb
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Math
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Drawing

Partial Public Class ManualInvoice
    Inherits System.Web.UI.Page

#Region " Private Methods "

    ''' <summary>
    ''' Collects the current invoice context into Session and opens the expense details screen,
    ''' which reads these keys and returns to ReturnURL. The flag is set before the project check,
    ''' so it is True even when the method exits early.
    ''' </summary>
    Private Sub fp_ED_Click()

        'If no project is selected then display an error message
        'and exit the procedure..

        fb_ELDetailsClicked = True

        ' The alert text takes its wording from the custom label in Session key
        ' gs_Project_CusLabels_0.
        If txtProjectID.Text.Trim = "" Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(ManualInvoice), "Alert Message", "<script language=Javascript> alert('Please select a " & Session("gs_Project_CusLabels_0") & "  to view its Details'); </script>")
            Exit Sub
        End If

        Session("BR_TEDProjectID") = Trim(txtProjectID.Text)

        ' -1 means pending expense entries are already handled. Any other value runs
        ' fp_CurrExpProcessedForL once with empty arguments and then resets to -1, so opening the
        ' screen twice does not repeat that work.
        If fi_CurrExpProcessed = -1 Then
        Else
            fp_CurrExpProcessedForL("", "")
            fi_CurrExpProcessed = -1
        End If

        'Open the expense detailed screen
        If Session("BR_TEDProjectID") IsNot Nothing Then
            ' The details screen shares this page's session GUID, and fb_IsTEELEdited marks that
            ' details may have changed while it was open.
            Session("ReturnURL") = "ManualInvoice.aspx"
            Session("ExpDetails_SessionGUID") = Session("ManInv_SessionGUID")
            fb_IsTEELEdited = True

            Session("TEProjID") = Me.txtProjectID.Text.Trim()
            Session("TEInvNO") = txtInv.Text.Trim()
            Session("TEInvNoBraces") = txtInv.Attributes("InvNoWithBraces")
            Dim StartDate As String
            Dim EndDate As String
            Dim Client As String
            ' Each date is built from separate day, month and year dropdowns by
            ' gf_ConvertDateToString.
            StartDate = gf_ConvertDateToString(ddTEDayFrom.SelectedValue, ddTEMonthFrom.SelectedValue, ddTEYearFrom.SelectedValue)
            EndDate = gf_ConvertDateToString(ddTEDayTo.SelectedValue, ddTEMonthTo.SelectedValue, ddTEYearTo.SelectedValue)

            Session("TEdtFrom") = StartDate
            Session("TEdtTo") = EndDate
            ' Appending "" keeps Client a String.
            Client = lblClient.Text.Trim() & ""
            Session("Clientaddress") = CStr(Client)

            Session("MIClientRet") = Me.txtClientRetainer.Text.Trim
            Session("MIProjRetAva") = Me.txtRetAva.Text.Trim

            ' TransID carries the value of the selected invoice in the dropdown, not the typed
            ' invoice number.
            Session("TransID") = ddInvNum.SelectedValue
            Session("TEBillSched") = ddBillingSchedule.SelectedValue

            Session("chkNonBilllableItems") = chkNonBilllableItems.Checked
            Session("chkShowDates") = chkShowDates.Checked
            ' The client window opens only when fp_ExpenseEntriesExist returns True. Otherwise the
            ' Session keys stay set but nothing opens.
            If fp_ExpenseEntriesExist() Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(ManualInvoice), "keyExpDetails_Click", "<script language=Javascript> OpenTEELDetailsScreen('../Billing/ExpDetails.aspx');</script>")
            End If
        End If


    End Sub

    ''' <summary>
    ''' Validates that a project is chosen, saves a line item added in edit mode, then calls
    ''' DiablePageControls(0). Any exception becomes one generic alert.
    ''' </summary>
    Protected Sub cmdProcess_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdProcess.Click
        Try

            ' A project must be selected before processing!
            If txtProjectID.Text.Trim = "" Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(ManualInvoice), "AlertMsg", "<script language=Javascript> alert('You must enter a " & Session("gs_Project_CusLabels_0") & " and other details before processing/Printing an invoice.')</script>")
                txtProjectID.Focus()

                Exit Sub
            End If

            'When there is no balance due do not process...
            If Not lblBalDue.Text.Trim = "" Then
                ' ViewState values are Objects, so an unset key compares as False here. EditModeMI
                ' is cleared only for the duration of fp_GeneralSave(0) and then restored, so the
                ' page stays in edit mode afterwards.
                If Me.ViewState("EditModeMI") <> False Then
                    If Me.ViewState("ADDLineItemINEditMode") = True Then

                        Me.ViewState("EditModeMI") = False
                        fp_GeneralSave(0)
                        Me.ViewState("EditModeMI") = True
                    End If
                End If

                ' Runs only when the balance-due label is not blank, whether or not a save
                ' happened above.
                DiablePageControls(0)

            End If
        Catch ex As Exception
            ' The exception detail is discarded, and the user sees the same message for every
            ' failure.
            Page.ClientScript.RegisterClientScriptBlock(GetType(ManualInvoice), "ProcessErrorMsg", "<script language=Javascript> alert('The invoice could not be processed. Please check the invoice details and try again.')</script>")
        End Try
    End Sub

    ''' <summary>
    ''' Returns an Object that is False on any stop and True after the invoice is added.
    ''' ConfirmStatus is False for Process and True for Print, and it decides whether pending time
    ''' and expense entries are handled here.
    ''' </summary>
    Private Function ff_process(ByVal ConfirmStatus As Boolean)
        'Purpose : To Confirm & Post...
        Dim lb_DuplicateStatus As Boolean
        Dim lb_Return As Object = False
        ' A duplicate number is accepted only when the dropdown has a selection whose text equals
        ' the typed number, meaning the invoice already on screen is being reprocessed. That
        ' invoice is then reversed before it is re-added.
        If ff_DupeInv() = True Then

            If ddInvNum.SelectedItem Is Nothing Then
                lb_DuplicateStatus = True
            Else
                If txtInv.Text.Trim() <> ddInvNum.SelectedItem.Text Then
                    lb_DuplicateStatus = True
                End If
            End If
            If lb_DuplicateStatus Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(ManualInvoice), "AlertMsg", "<script>alert('Duplicate invoice number. Please enter a different invoice number.')</script>")
                Return lb_Return
            End If
            'Reverse the manual invoice.
            Dim lb_Reversed As Boolean
            'Have to Reverse the grid Value
            lb_Reversed = fp_ReverseInvoice(txtInv.Text.Trim())
            ' If reversal fails, nothing is posted and False is returned.
            If lb_Reversed = False Then Return lb_Return
        End If

        If Trim(txtProjectID.Text) = "" Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(ManualInvoice), "AlertMsg", "<script>alert('You must enter a " & Session("gs_Project_CusLabels_0") & " before processing/Printing an invoice.')</script>")
            txtProjectID.Focus()

        Else

            ' For Process both markers are forced to -1, so the two blocks below are skipped. For
            ' Print, a marker of 0 triggers its handler once.
            If ConfirmStatus = False Then 'This would be False for Process and True for Print...
                'Set default value...
                fi_CurrTEProcessed = -1
                fi_CurrExpProcessed = -1
            End If
            If fi_CurrTEProcessed = 0 Then
                fp_CurrTEProcessedForL("", "")
                fi_CurrTEProcessed = -1
            End If

            If fi_CurrExpProcessed = 0 Then
                fp_CurrExpProcessedForL("", "")
                fi_CurrExpProcessed = -1

            End If

            ' fp_AddNewInv runs before the journal relink and counter update, which rely on the
            ' invoice number now being used.
            fp_AddNewInv()

            Dim strQuery As String

            ' Journal rows saved under the placeholder LinkID 'ManInv{}' are relinked to the real
            ' invoice number. Single quotes are doubled because the SQL is built as a string.
            If fb_DeleteJournalEntries Then
                strQuery = "UPDATE ProjectJournal SET LinkID='" & Replace(txtInv.Text, "'", "''") & "' WHERE LinkID='ManInv{}'"
                gf_ExecuteQuery(Session("cnGlobal"), strQuery)
            End If
            lb_Return = True

            If Session("CustomInvoiceNumber") = True Then
                ' The counter advances only when the typed number matches the suggested one
                ' without braces. For example, an attribute of "{1042}" becomes "1042", so typing
                ' 1042 advances the counter and typing 2000 leaves it.
                If txtInv.Text.Trim() = txtInv.Attributes("InvNoWithBraces").Replace("{", "").Replace("}", "").Trim() Then
                    Dim ls_Query As String
                    ' With custom numbering, the CustomInvoiceNumber attribute is stored on the
                    ' Project row as its InvNum.
                    ls_Query = "Update Project Set InvNum='" & Replace(txtInv.Attributes("CustomInvoiceNumber"), "'", "''") & "' WHERE ProjectID='" & Replace(Me.txtProjectID.Text.Trim(), "'", "''") & "'"
                    gf_ExecuteQuery(Session("cnGlobal"), ls_Query)
                End If
            Else
                If txtInv.Text.Trim() = txtInv.Attributes("InvNoWithBraces").Replace("{", "").Replace("}", "").Trim() Then
                    ' Otherwise the shared "INV" counter is updated from the braced suggested
                    ' value.
                    gp_UpdateInvoiceNum(Session, "INV", txtInv.Attributes("InvNoWithBraces"))
                End If
            End If

            ' A logging failure is swallowed, so it cannot change the result after the invoice is
            ' posted.
            Try
                WriteToEventLogFile(Session("gs_UserID").ToString(), "Manual Invoice", "Bill", txtProjectID.Text)
            Catch pException As Exception
            End Try

            Me.ViewState("fb_MSTEdit") = True
            Me.ViewState("fb_METEdit") = True
        End If

        Return lb_Return
    End Function

    ''' <summary>
    ''' Returns True when the typed invoice number already exists in TransactionTable. Errors return
    ''' False, which callers treat as no duplicate.
    ''' </summary>
    Private Function ff_DupeInv() As Boolean

        Dim objCommand As New OleDbCommand
        Dim sTempInvoice, sDupeID As String
        Dim lb_return As Boolean = False
        lb_return = False

        Try
            ' Starts True inside the Try, and every path below overwrites it.
            lb_return = True
            objCommand.Connection = Session("cnGlobal")
            objCommand.CommandType = Data.CommandType.Text

            ' Find the next invoice number to assign (for this particular project)

            Dim strMessage As String

            sTempInvoice = Trim(txtInv.Text) & ""

            ' A blank number asks GetNewInvNumberMI for one. The query then re-reads txtInv rather
            ' than sTempInvoice, so it checks the number just generated.
            If sTempInvoice = "" Then
                GetNewInvNumberMI()
            End If

            ' Build the string to search for duplicate invoice numbers:
            Dim sql As String = "SELECT TransactionTable.TransactionInvNum FROM TransactionTable "
            sql = sql & "WHERE TransactionTable.TransactionInvNum = ?;"

            objCommand.CommandText = sql
            ' OleDb binds parameters by position to the ?, so the parameter name does not affect
            ' matching.
            objCommand.Parameters.AddWithValue("@TransactionInvNum", Trim(txtInv.Text))

            ' ExecuteScalar yields Nothing when no row matches, and appending "" turns that into
            ' an empty string.
            sDupeID = objCommand.ExecuteScalar & ""

            'If a duplicate invoice number was found then alert the user
            If sDupeID <> "" Then

                ' A duplicate invoice number was found.
                ' Allow the user to use the duplicate number or enter a new one
                ' or let the system generate a new number for them.

                If txtInv.Text.Trim() = "" Then

                    ' This message is built only when the box is blank at this point. Either
                    ' branch returns True.
                    strMessage = "You have entered a duplicate invoice number.\n"
                    strMessage = strMessage & "Please select a different invoice number. You can\n"
                    strMessage = strMessage & "leave the invoice number blank and " + Session("gs_MyProductName") + " will\n"
                    strMessage = strMessage + "pick one for you automatically.\n\n"

                    'Show message to the user
                    Page.ClientScript.RegisterClientScriptBlock(GetType(ManualInvoice), "Message", "<script language=Javascript> alert('" & strMessage & "'); </script>")
                    lb_return = True
                Else
                    lb_return = True

                End If
            Else
                lb_return = False
            End If

            objCommand.Dispose()
            Exit Try
        Catch ex As Exception
            ' A failed query or connection reports no duplicate.
            lb_return = False
            Exit Try
        Finally
            ' Make sure the command is disposed of...
            ff_DupeInv = lb_return
            ' The return value is assigned in Finally, so it holds on both the success and the
            ' exception path.
            objCommand.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Forwards to the image-button handler, which does not use its arguments, so Nothing is passed
    ''' for both.
    ''' </summary>
    Protected Sub lnkProcess_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkProcess.Click
        Call cmdProcess_Click(Nothing, Nothing)
    End Sub
    ''' <summary>
    ''' Normalises the five editable money boxes, caps and splits the retainer, then writes the
    ''' total and balance due. The argument only picks one box to reformat at the end.
    ''' </summary>
    Private Sub fp_RecalcAmountDue(ByVal pControlName As String)
        'Purpose: Recalcs the Amount Due when a value is entered into any of the fields.
        On Error Resume Next
        ' On Error Resume Next is active, so a failed conversion skips to the next statement
        ' instead of raising.
        Dim ar_Total As Decimal
        Dim dc_PreRetAva As Double = 0
        ' The first pass converts US-style input to the local decimal format. Non-numeric results
        ' are reset to "0" below and formatted again.
        mskMisc.Text = FormatCurrency(gf_ConvertUSNumToGlobalDecimal(mskMisc.Text), gs_DecimalPlacesForAmounts)
        mskDisc.Text = FormatCurrency(gf_ConvertUSNumToGlobalDecimal(mskDisc.Text), gs_DecimalPlacesForAmounts)
        mskRetainer.Text = FormatCurrency(gf_ConvertUSNumToGlobalDecimal(mskRetainer.Text), gs_DecimalPlacesForAmounts)
        txtRetainage.Text = FormatCurrency(gf_ConvertUSNumToGlobalDecimal(txtRetainage.Text), gs_DecimalPlacesForAmounts)
        mskPaidToday.Text = FormatCurrency(gf_ConvertUSNumToGlobalDecimal(mskPaidToday.Text), gs_DecimalPlacesForAmounts)

        If IsNumeric(mskMisc.Text) = False Then
            mskMisc.Text = "0"
        End If
        If IsNumeric(mskDisc.Text) = False Then
            mskDisc.Text = "0"
        End If
        If IsNumeric(mskRetainer.Text) = False Then
            mskRetainer.Text = "0"
        End If
        If IsNumeric(txtRetainage.Text) = False Then
            txtRetainage.Text = "0"
        End If
        If IsNumeric(mskPaidToday.Text) = False Then
            mskPaidToday.Text = "0"
        End If

        mskMisc.Text = FormatCurrency(mskMisc.Text, gs_DecimalPlacesForAmounts)
        mskDisc.Text = FormatCurrency(mskDisc.Text, gs_DecimalPlacesForAmounts)
        mskRetainer.Text = FormatCurrency(mskRetainer.Text, gs_DecimalPlacesForAmounts)
        txtRetainage.Text = FormatCurrency(txtRetainage.Text, gs_DecimalPlacesForAmounts)
        mskPaidToday.Text = FormatCurrency(mskPaidToday.Text, gs_DecimalPlacesForAmounts)

        Dim di_BalanceDue As Decimal

        ' Blank retainer boxes become zero, so the CDbl comparisons below have values to work
        ' with.
        If txtClientRetainer.Text.Trim = "" Then
            txtClientRetainer.Text = FormatCurrency("0", gs_DecimalPlacesForAmounts)
        End If
        If txtRetAva.Text.Trim = "" Then
            txtRetAva.Text = FormatCurrency("0", gs_DecimalPlacesForAmounts)
        End If
        ' The retainer cannot exceed client plus project availability. With client 100, project 50
        ' and an entry of 200, the user is alerted and the entry is set to 150.
        If CDbl(mskRetainer.Text) > CDbl(txtClientRetainer.Text) + CDbl(txtRetAva.Text) Then
            Dim lsAvailRet As String
            lsAvailRet = "The retainer amount available for this project is:" & FormatCurrency(CDbl(txtClientRetainer.Text) + CDbl(txtRetAva.Text), -1)
            lsAvailRet = lsAvailRet & "\nYou are trying to apply a retainer amount of:" & FormatCurrency((CDbl(mskRetainer.Text)), -1)
            lsAvailRet = lsAvailRet & "\nThis amount is greater than the available retaineramount."
            lsAvailRet = lsAvailRet + ("\n" + Session("gs_MyProductName") + " will adjust your entry to match the available retainer amount.")
            Page.ClientScript.RegisterClientScriptBlock(GetType(ManualInvoice), "Message", "<script language=Javascript> alert('" & lsAvailRet & "') </script>")
            mskRetainer.Text = FormatCurrency(CDbl(txtClientRetainer.Text) + CDbl(txtRetAva.Text), gs_DecimalPlacesForAmounts)
            mskRetainer.Text = FormatCurrency(mskRetainer.Text, gs_DecimalPlacesForAmounts)
        End If
        ' Project availability is used first. Applying 150 with 50 project available gives PRA 50
        ' and CRA 100. Applying 30 gives PRA 30 and CRA 0.
        If CDbl(mskRetainer.Text) > CDbl(txtRetAva.Text) Then
            fi_CurrentPRA = FormatNumber(CDbl(txtRetAva.Text), gs_DecimalPlacesForAmounts, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)
            fi_CurrentCRA = FormatNumber(CDbl(mskRetainer.Text) - fi_CurrentPRA, gs_DecimalPlacesForAmounts, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)
        Else
            fi_CurrentPRA = FormatNumber(CDbl(mskRetainer.Text), gs_DecimalPlacesForAmounts, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)
            fi_CurrentCRA = 0
        End If

        Dim dc_Subtotal, dc_TaxTot, dc_Misc, dc_Disc, dc_Retainer, dc_Retainage, dc_PaidToday As Decimal
        ' Each blank label or box counts as 0 in the sums.
        If lblsubtotal.Text <> "" Then
            dc_Subtotal = FormatNumber(CDec(lblsubtotal.Text), gs_DecimalPlacesForAmounts, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)
        Else
            dc_Subtotal = 0
        End If

        If lblTaxTot.Text <> "" Then
            dc_TaxTot = FormatNumber(CDec(lblTaxTot.Text), gs_DecimalPlacesForAmounts, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)
        Else
            dc_TaxTot = 0
        End If
        If mskMisc.Text <> "" Then
            dc_Misc = FormatNumber(CDec(mskMisc.Text), gs_DecimalPlacesForAmounts, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)
        Else
            dc_Misc = 0
        End If
        If mskDisc.Text <> "" Then
            dc_Disc = FormatNumber(CDec(mskDisc.Text), gs_DecimalPlacesForAmounts, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)
        Else
            dc_Disc = 0
        End If
        If mskRetainer.Text <> "" Then
            dc_Retainer = FormatNumber(CDec(mskRetainer.Text), gs_DecimalPlacesForAmounts, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)
        Else
            dc_Retainer = 0
        End If
        If txtRetainage.Text <> "" Then
            dc_Retainage = FormatNumber(CDec(txtRetainage.Text), gs_DecimalPlacesForAmounts, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)
        Else
            dc_Retainage = 0
        End If
        If mskPaidToday.Text <> "" Then
            dc_PaidToday = FormatNumber(CDec(mskPaidToday.Text), gs_DecimalPlacesForAmounts, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)
        Else
            dc_PaidToday = 0
        End If
        ' Subtotal 1000, tax 80, misc 20, discount 50 and retainer 150, with fixed fee, MET and
        ' MST all 0, give a total of 900. Paid today of 100 leaves 800.
        ar_Total = (dc_Subtotal + dc_TaxTot + dc_Misc - dc_Disc - dc_Retainer) + CDbl(txtFixedFee.Text) + CDbl(txtMET.Text) + CDbl(txtMST.Text)
        di_BalanceDue = ar_Total - dc_PaidToday

        lblTotal.Text = FormatCurrency(ar_Total, gs_DecimalPlacesForAmounts)
        ' Retainage reduces only the balance due, not the total. In the example above, retainage
        ' of 40 gives a balance of 760.
        lblBalDue.Text = FormatCurrency(di_BalanceDue - dc_Retainage, gs_DecimalPlacesForAmounts)

        ' Reformats only the box named by pControlName, with blank treated as 0. Names not listed
        ' change nothing here.
        Select Case pControlName
            Case "calTotalAmt_Misc"
                If mskMisc.Text.Trim = "" Then
                    mskMisc.Text = 0
                End If
                mskMisc.Text = FormatCurrency(mskMisc.Text, gs_DecimalPlacesForAmounts)
            Case "calTotalAmt_Disc"
                If mskDisc.Text.Trim = "" Then
                    mskDisc.Text = 0
                End If
                mskDisc.Text = FormatCurrency(mskDisc.Text, gs_DecimalPlacesForAmounts)
            Case "calTotalAmt_Retainer"
                If mskRetainer.Text.Trim = "" Then
                    mskRetainer.Text = 0
                End If
                mskRetainer.Text = FormatCurrency(mskRetainer.Text, gs_DecimalPlacesForAmounts)
            Case "calTotalAmt_PaidToday"
                If mskPaidToday.Text.Trim = "" Then
                    mskPaidToday.Text = 0
                End If
                mskPaidToday.Text = FormatCurrency(mskPaidToday.Text, gs_DecimalPlacesForAmounts)
            Case "calTotalAmt_Retainage"
                If txtRetainage.Text.Trim = "" Then
                    txtRetainage.Text = 0
                End If
                txtRetainage.Text = FormatCurrency(txtRetainage.Text, gs_DecimalPlacesForAmounts)
        End Select
    End Sub

#End Region

End Class
