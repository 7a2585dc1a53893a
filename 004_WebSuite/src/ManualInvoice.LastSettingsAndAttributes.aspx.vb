' Restores the manual invoice form from values kept in session, loads the user's saved
' time-and-expense date range, works out the next invoice number, and attaches client-side script
' to the page's controls. fp_getLastSettings drops the cached session tables and rebuilds the
' combos. It then resets the page globals while keeping the current client IDs, copies session
' values into the controls and zeroes the totals. fp_AddControlAttributes decides whether
' refreshing from time and expense first asks for confirmation, which depends on the current total
' and the previous-invoice selection. It also enables the payment detail link only when both
' security checks pass. Both New handlers clear the edit-mode flag in view state before calling
' fp_NewMInvoice.
Imports System.Data.OleDb
Imports System.Math
Imports System.Web.UI.WebControls
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Web
Imports CrystalDecisions.Shared
Imports System.Web.Mail

Partial Public Class ManualInvoice
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' These fields are held per page instance, not shared across requests or sessions.
    ''' </summary>
    Private fs_CurrTaxAmt, fs_CurrTotal As String
    ''' <summary>
    ''' Set once the refresh confirmation has been attached, so a later call of
    ''' fp_AddControlAttributes on the same instance removes the confirmation instead of adding it
    ''' again.
    ''' </summary>
    Private fb_WarningDisplayed As Boolean

    ''' <summary>
    ''' The outer Catch ends the method silently on any exception, so a failure at one step leaves
    ''' every later control as it was.
    ''' </summary>
    Private Sub fp_getLastSettings()
        Try
            Dim ldt_StartDate, ldt_EndDate As DateTime
            Dim ls_CurrUser, ls_ClientId, ls_CliConID As String

            ' These session tables are dropped before the combos are rebuilt; the 'MInvdtProject'
            ' key is also the one the project box's client lookup reads.
            Session("MInvdtBudget") = Nothing
            Session("MInvdtProject") = Nothing
            Session("MInvdtEstimate") = Nothing
            Session("MInvdtInvoice") = Nothing
            Session("MInvdtBS") = Nothing
            fp_PopulateComboProject()
            fp_PopulateComboBudget()
            fp_PopulateComboEstimate()
            fp_FillInvCombo()
            fp_PopulateComboitems()
            ddBudget.SelectedValue = ""
            ddEstimate.SelectedValue = ""
            ddPrevInvoice.SelectedValue = ""
            ' The client and client contact IDs are saved around fp_ResetGlobalVariables and
            ' written back afterwards, so the reset does not lose the current client.
            ls_ClientId = fs_CurrClientID
            ls_CliConID = fs_CurrCliConID
            fp_ResetGlobalVariables(False)
            fs_CurrClientID = ls_ClientId
            fs_CurrCliConID = ls_CliConID
            ' Marks the time-and-expense list as edited for the rest of the page's logic.
            fb_IsTEELEdited = True

            txtProjectID.Text = Session("TEProjID")
            txtInv.Text = Session("TEInvNO")
            ddInvNum.SelectedValue = Session("TransID")
            txtInv.Attributes("InvNoWithBraces") = Session("TEInvNoBraces")

            Try
                ' A session value that cannot convert to Boolean is swallowed by the inner Catch,
                ' and the checkbox keeps its current state.
                If Session("chkNonBilllableItems") IsNot Nothing Then
                    chkNonBilllableItems.Checked = Session("chkNonBilllableItems")
                End If
            Catch ex As Exception

            End Try
            ' BS_AT_3152 Checkbox replacement
            Try
                If Session("chkShowDates") IsNot Nothing Then
                    chkShowDates.Checked = Session("chkShowDates")
                End If
            Catch ex As Exception
            End Try
            ' A missing session value converts to the default DateTime, so the day, month and year
            ' written below come from that default rather than from a saved range.
            ldt_StartDate = Session("TEdtFrom")
            ldt_EndDate = Session("TEdtTo")

            ' Appending "" turns a missing session value into an empty string instead of Nothing.
            lblClient.Text = Session("Clientaddress") & ""
            txtClientRetainer.Text = Session("MIClientRet") & ""
            txtRetAva.Text = Session("MIProjRetAva") & ""

            ' The invoice date always starts at today, whatever date was used before.
            ddMonth.SelectedValue = Today.Month
            ddday.SelectedValue = Today.Day
            ddYear.SelectedValue = Today.Year

            ddTEDayFrom.SelectedValue = ldt_StartDate.Day
            ddTEMonthFrom.SelectedValue = ldt_StartDate.Month
            ddTEYearFrom.SelectedValue = ldt_StartDate.Year

            ddTEDayTo.SelectedValue = ldt_EndDate.Day
            ddTEMonthTo.SelectedValue = ldt_EndDate.Month
            ddTEYearTo.SelectedValue = ldt_EndDate.Year
            ddPrevInvoice.SelectedValue = ""

            ' Totals restart at zero, formatted with gs_DecimalPlacesForAmounts decimal places.
            lblTotal.Text = FormatCurrency("0", gs_DecimalPlacesForAmounts)
            lblsubtotal.Text = FormatCurrency("0", gs_DecimalPlacesForAmounts)
            lblTaxTot.Text = FormatCurrency("0", gs_DecimalPlacesForAmounts)

            mskMisc.Text = ""
            mskDisc.Text = ""
            mskPaidToday.Text = ""
            mskRetainer.Text = ""
            txtRetAva.Text = "" 'BS_AT_2979
            txtClientRetainer.Text = "" 'BS_AT_2979
            txtServiceAmt.Text = "" 'BS_AT_2979
            txtExpAmt.Text = "" 'BS_AT_2979

            lblBalDue.Text = "" 'BS_AT_2979

            ' The running tax and total strings go back to "0" to match the zeroed labels.
            fs_CurrTaxAmt = "0"
            fs_CurrTotal = "0"
            ' The project's billing schedule lines, with the one picked before the details.
            FillBillingScheduleCombo(txtProjectID.Text.Trim)
            ' The schedule list must be filled before this selection; appending "" selects the
            ' empty entry when no schedule was saved.
            ddBillingSchedule.SelectedValue = Session("TEBillSched") & ""
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Reads the per-user "MI_DisplaySettings" value as "start,end" and applies both dates to the
    ''' from/to dropdowns.
    ''' </summary>
    Private Sub fp_GetLastUserInfo()
        Dim lds_MISettings As DataSet
        Dim ls_Selected As String
        Dim ls_CurrUser As String

        Dim ls_Record() As String
        Dim ldt_StartDate, ldt_EndDate As DateTime
        Try
            ' The user ID is upper-cased before it is passed to the settings lookup.
            ls_CurrUser = UCase(Session("gs_UserID"))
            ' The default "0" splits into a single element, so UBound is 0 and the dropdowns stay
            ' unchanged.
            ls_Selected = gf_GetSettings(Session("cnGlobal"), "MI_DisplaySettings", "0", True, ls_CurrUser)
            ls_Record = Split(ls_Selected, ",")
            If UBound(ls_Record) > 0 Then
                ' Each part converts from text to a date; a part that does not parse throws, is
                ' swallowed, and the from/to dropdowns are left as they were or half updated.
                ' Parts after the second are ignored.
                ldt_StartDate = ls_Record(0)
                ldt_EndDate = ls_Record(1)
                ddTEDayFrom.SelectedValue = ldt_StartDate.Day
                ddTEMonthFrom.SelectedValue = ldt_StartDate.Month
                ddTEYearFrom.SelectedValue = ldt_StartDate.Year

                ddTEDayTo.SelectedValue = ldt_EndDate.Day
                ddTEMonthTo.SelectedValue = ldt_EndDate.Month
                ddTEYearTo.SelectedValue = ldt_EndDate.Year
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Produces the next invoice number. A project's custom numbering replaces the global sequence,
    ''' and the project memo can fill the memo box.
    ''' </summary>
    Private Sub GetNewInvNumberMI()
        Dim li_len As Integer
        Dim ls_string, ls_InvNoWithBraces As String
        Dim lrow_ProjectInvoiceInfo As DataRow
        ' Session("LastInvNum") must be set; calling ToString on a missing value throws, and
        ' nothing here catches it.
        ls_string = gf_AutoIncrement(Session, Session("LastInvNum").ToString, "LastInvNum", False, "INV_NEXT")

        If ls_string <> "" Then
            ' The generated number is cut to its first 95 characters.
            If ls_string.Length > 95 Then
                ls_string = ls_string.Substring(0, 95)
            End If
        End If
        ' The braced form is kept in an attribute, while the text box shows it with every brace
        ' removed; for example "A{12}" is displayed as "A12".
        txtInv.Attributes.Add("InvNoWithBraces", ls_string)

        ls_string = Replace(Replace(ls_string, "{", ""), "}", "")

        txtInv.Text = ls_string
        ' Reset first, so the flag ends up True only when the project's custom numbering is
        ' applied below.
        Session("CustomInvoiceNumber") = False
        If txtProjectID.Text.Trim <> "" Then
            ' Single quotes in the project ID are doubled before it goes into the SQL text;
            ' Rows(0) throws when no project matches.
            lrow_ProjectInvoiceInfo = gf_GetDataTable(Session("cnGlobal"), "SELECT UseCustomInvNum, InvPrefix, InvNum, InvPostFix, UseProjectMemoOnInv, ProjectMemo " & _
                        " FROM Project WHERE ProjectID = '" & Replace(txtProjectID.Text.Trim, "'", "''") & "'", 0, 0, 0, True).Rows(0)
            ' The flag is compared as text with "-1". The number is prefix, stored InvNum plus
            ' one, then postfix; prefix "P-", InvNum 41 and postfix "/A" give "P-42/A", with "42"
            ' stored in the attribute.
            If lrow_ProjectInvoiceInfo("UseCustomInvNum").ToString.Trim = "-1" Then
                ls_string = lrow_ProjectInvoiceInfo("InvPrefix") & "" & (Convert.ToInt64(lrow_ProjectInvoiceInfo("InvNum")) + 1).ToString & "" + lrow_ProjectInvoiceInfo("InvPostfix") & ""
                txtInv.Attributes("CustomInvoiceNumber") = (Convert.ToInt64(lrow_ProjectInvoiceInfo("InvNum")) + 1).ToString

                txtInv.Text = ls_string.Trim
                ' For custom numbers the braced attribute holds the same text as the box, with no
                ' braces.
                txtInv.Attributes("InvNoWithBraces") = txtInv.Text
                Session("CustomInvoiceNumber") = True
            End If

            ' Applied only when the project's memo flag is "-1"; otherwise the memo box keeps its
            ' current text.
            If lrow_ProjectInvoiceInfo("UseProjectMemoOnInv").ToString.Trim = "-1" Then
                ' The memo is converted from RTF to plain text. A result of "&nbsp;" is treated as
                ' empty.
                txtMemo.Text = CRTF2Text(lrow_ProjectInvoiceInfo("ProjectMemo").ToString & "")
                If txtMemo.Text = "&nbsp;" Then txtMemo.Text = ""
            End If
        End If
    End Sub

    ''' <summary>
    ''' Clears the grid selection so no existing line is marked as being edited.
    ''' </summary>
    Private Sub fp_Addnew()
        grdManualInv.SelectedIndex = -1
    End Sub

    ''' <summary>
    ''' Same steps as lnkNew_Click: leave edit mode, start a new invoice, and put the cursor in the
    ''' project box.
    ''' </summary>
    Protected Sub cmdNew_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdNew.Click
        ViewState("EditModeMI") = False
        fp_NewMInvoice()
        txtProjectID.Focus()
    End Sub

    ''' <summary>
    ''' Attaches client-side script to the page's controls: date pickers, keypress filters,
    ''' postbacks on the amount fields, popup windows and confirmations, then applies security.
    ''' </summary>
    Private Sub fp_AddControlAttributes()
        lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/manual_invoice.htm',false)")
        lnkdtToday.Attributes.Add("href", "javascript:ChangeDate2('ddday','ddMonth','ddYear','today')")
        lnkdtNext.Attributes.Add("href", "javascript:ChangeDate2('ddday','ddMonth','ddYear','next')")
        lnkdtPrev.Attributes.Add("href", "javascript:ChangeDate2('ddday','ddMonth','ddYear','previous')")
        ddday.Attributes.Add("onchange", "javascript:validateDates2('ddday','ddMonth','ddYear')")
        ddMonth.Attributes.Add("onchange", "javascript:validateDates2('ddday','ddMonth','ddYear')")
        ddYear.Attributes.Add("onchange", "javascript:validateDates2('ddday','ddMonth','ddYear')")

        ddTEDayFrom.Attributes.Add("onchange", "javascript:validateDates2('ddTEDayFrom','ddTEMonthFrom','ddTEYearFrom')")
        ddTEMonthFrom.Attributes.Add("onchange", "javascript:validateDates2('ddTEDayFrom','ddTEMonthFrom','ddTEYearFrom')")
        ddTEYearFrom.Attributes.Add("onchange", "javascript:validateDates2('ddTEDayFrom','ddTEMonthFrom','ddTEYearFrom')")
        ddTEDayTo.Attributes.Add("onchange", "javascript:validateDates2('ddTEDayTo','ddTEMonthTo','ddTEYearTo')")
        ddTEMonthTo.Attributes.Add("onchange", "javascript:validateDates2('ddTEDayTo','ddTEMonthTo','ddTEYearTo')")
        ddTEYearTo.Attributes.Add("onchange", "javascript:validateDates2('ddTEDayTo','ddTEMonthTo','ddTEYearTo')")

        lnkTEFromToday.Attributes.Add("href", "javascript:ChangeDate2('ddTEDayFrom','ddTEMonthFrom','ddTEYearFrom','today')")
        lnkTEFromNext.Attributes.Add("href", "javascript:ChangeDate2('ddTEDayFrom','ddTEMonthFrom','ddTEYearFrom','next')")
        lnkTEFromPrev.Attributes.Add("href", "javascript:ChangeDate2('ddTEDayFrom','ddTEMonthFrom','ddTEYearFrom','previous')")
        lnkTEToToday.Attributes.Add("href", "javascript:ChangeDate2('ddTEDayTo','ddTEMonthTo','ddTEYearTo','today')")
        lnkTEToNext.Attributes.Add("href", "javascript:ChangeDate2('ddTEDayTo','ddTEMonthTo','ddTEYearTo','next')")
        lnkTEToPrev.Attributes.Add("href", "javascript:ChangeDate2('ddTEDayTo','ddTEMonthTo','ddTEYearTo','previous')")

        lblClient.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        mskDisc.Attributes.Add("onkeypress", "javascript:return NumericOnly(event)")
        mskMisc.Attributes.Add("onkeypress", "javascript:return NumericOnly(event)")
        mskPaidToday.Attributes.Add("onkeypress", "javascript:return NumericOnly(event)")
        mskRetainer.Attributes.Add("onkeypress", "javascript:return NumericOnly(event)")
        txtInv.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")

        txtProjectID.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'MInvdtProject',true)")
        txtProjectID.Attributes.Add("autocomplete", "off")
        txtProjectID.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtProjectID')")

        imgListProjectID.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/ListGlow.gif')")
        imgListProjectID.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/List.gif')")


        ' Each amount field posts back under its own event target name when it loses focus, so the
        ' server can tell which value changed and recalculate the total.
        mskMisc.Attributes.Add("onblur", "__doPostBack('calTotalAmt_Misc','');")
        mskDisc.Attributes.Add("onblur", "__doPostBack('calTotalAmt_Disc','');")
        mskRetainer.Attributes.Add("onblur", "__doPostBack('calTotalAmt_Retainer','');")
        mskPaidToday.Attributes.Add("onblur", "__doPostBack('calTotalAmt_PaidToday','');")
        txtRetainage.Attributes.Add("onblur", "__doPostBack('calTotalAmt_Retainage','');")

        ' Verify  if there is any data exists
        Dim li_PrevInv As Integer
        Dim lrow_InvoiceTran As DataRow
        Dim ls As String = ""
        Try
            ' CDbl reads the formatted currency label; a blank label or a total of zero or less
            ' counts as having no existing invoice data.
            If lblTotal.Text = "" OrElse CDbl(lblTotal.Text) <= 0 Then
                li_PrevInv = 0
            Else
                li_PrevInv = 1
            End If
            ' Integer And Boolean is a bitwise And here: 1 And True is nonzero, 0 gives False. The
            ' confirmation is added only for a positive total, no earlier warning and no previous
            ' invoice selected.
            If li_PrevInv And Not fb_WarningDisplayed And ddPrevInvoice.Text.Trim = "" Then
                ls = "Creating a Manual Invoice from Time and Expense data will\n"
                ls = ls & "delete the contents of this invoice and fill it with matching "
                ls = ls & "time and expense data.\n"
                ls = ls & "Are you sure you want to do that?"
                fb_WarningDisplayed = True
                ' The \n sequences become line breaks inside the JavaScript confirm text.
                cmdRefreshTE.Attributes.Add("onclick", "return confirm('" + ls + "')")
                lnkRefreshTE.Attributes.Add("onclick", "return confirm('" + ls + "')")
            Else
                cmdRefreshTE.Attributes.Remove("onclick")
                lnkRefreshTE.Attributes.Remove("onclick")
                ' With a previous invoice selected, DisableManualInvoice(False) runs and no
                ' confirmation is attached.
                If ddPrevInvoice.Text.Trim <> "" Then
                    DisableManualInvoice(False)
                End If
            End If
        Catch ex As Exception

        End Try
        memoTimeStamp.Attributes.Add("onclick", "javascript:insertTimeStamp('txtMemo','" & Session("ShortDateTimePattern") & "')")
        'Added BS_AT_1468
        txtProjectID.Attributes.Add("onfocus", "if( document.getElementById('hdnPostback').value==1) __doPostBack('txtProjectID','');")
        ' The two popup URLs differ only in the flts parameter, which follows chkFilters.
        If chkFilters.Checked Then
            imgListProjectID.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=1&ReqObj=1&reqtextbxName=txtProjectID&flts=True&MIProjStat=True" _
             & "&status=False&SkipEmployeeControl=" & Session("giBR_SkipEmployeeControl") _
                & "','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();document.getElementById('hdnPostback').value=1;")
        Else
            imgListProjectID.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=1&ReqObj=1&reqtextbxName=txtProjectID&flts=False&MIProjStat=True" _
             & "&status=False&SkipEmployeeControl=" & Session("giBR_SkipEmployeeControl") _
                & "','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();document.getElementById('hdnPostback').value=1;")
        End If

        Dim ls_TEInvNO As String
        If txtProjectID.Text <> "" Then
            If txtInv.Text.Trim = "" Then
                ' With no invoice number yet, "ManInv{}" is sent as the journal link ID.
                ls_TEInvNO = "ManInv{}"
            Else
                ls_TEInvNO = txtInv.Text.Trim
            End If
            cmdProjJournal.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../Project/ProjectJournal.aspx?jProjectID=" & fp_JsUrlValue(txtProjectID.Text) & "&jLinkID=" & fp_JsUrlValue(ls_TEInvNO) & "&JType=5','ProjectJournal','status=0,top=200,left=50," _
            & "toolbar=0,width=930,height=260,scrollbars=0,resizable=0');Nwnd.focus();return false;")
            lnkProjJournal.Attributes.Add("href", "javascript:var Nwnd= window.open('../Project/ProjectJournal.aspx?jProjectID=" & fp_JsUrlValue(txtProjectID.Text) & "&jLinkID=" & fp_JsUrlValue(ls_TEInvNO) & "&JType=5','ProjectJournal','status=0,top=200,left=50," _
            & "toolbar=0,width=930,height=260,scrollbars=0,resizable=0');Nwnd.focus();")
        End If
        ' Both the security setting and the session payment flag must be True; otherwise the link
        ' shows a permission alert and the paid-today field is disabled.
        If gf_GetSingleSecuritySetting(14, 3, 12) = True AndAlso Session("MainSecurity_PAYMENT") = True Then
            lblPaidToday.Attributes.Add("href", "JavaScript:var Nwnd= window.open('../Billing/frmPaymentDetail.aspx?pPaidToday=" + fp_JsUrlValue(mskPaidToday.Text) + "" _
                & "&pTotal=" + fp_JsUrlValue(lblTotal.Text) + "" _
                & "','PaymentDetail','status=0,top=230,left=250,toolbar=0,scrollbars=0,resizable=0,width=660,Height=390'); Nwnd.focus();")
            mskPaidToday.Enabled = True
        Else
            lblPaidToday.Attributes.Add("onclick", "JavaScript:alert('You do not have permission to access this page.Please contact your System Administrator.');return false;")
            mskPaidToday.Enabled = False
        End If
        ' Runs last, after all attributes are in place.
        fp_ImplementSecurity()
    End Sub

    ''' <summary>
    ''' URL-encodes first so the value fits in a query string, then escapes it for a single-quoted
    ''' JavaScript literal; "A B&amp;C" becomes "A+B%26C". Appending "" maps Nothing to an empty
    ''' string.
    ''' </summary>
    Private Shared Function fp_JsUrlValue(ByVal as_Value As String) As String
        Return System.Web.HttpUtility.JavaScriptStringEncode(System.Web.HttpUtility.UrlEncode(as_Value & ""))
    End Function

    ''' <summary>
    ''' Same steps as cmdNew_Click, for the link version of the New command.
    ''' </summary>
    Protected Sub lnkNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkNew.Click
        ViewState("EditModeMI") = False
        fp_NewMInvoice()
        txtProjectID.Focus()
    End Sub

End Class
