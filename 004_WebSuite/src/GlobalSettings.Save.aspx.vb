' Saves the global settings form by reading each control and storing one keyed value per setting
' through gf_WriteSettings on the OleDbConnection held in Session("cnGlobal"). Most checkboxes
' become "-1" or "0", a few become "1" or "0", and text boxes and dropdowns are stored mostly as
' entered, with some blank or zero values replaced by defaults. Some values are also copied into
' Session keys, and a few into gs_ variables, so the current user's session picks up the change at
' once. The culture choice goes to web.config instead of the settings store. Checks on the
' brace-wrapped purchase order, vendor bill, invoice and project numbers can stop the save
' part-way with a browser alert.
Imports System.Data.OleDb
Imports System.Web
Imports System.Web.Configuration
Imports System.Globalization
Partial Class GlobalSettings
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Writes happen one call at a time in source order. An Exit Sub in a number check ends the
    ''' whole method, not just that block. Settings written before it stay saved, and the settings
    ''' after it, the event-log entry and the decimal-place refresh at the end are skipped for that
    ''' postback. Problems are reported to the user only through registered client alert scripts;
    ''' the method has no return value.
    ''' </summary>
    Private Sub fp_SaveSettings()
        Dim ll_MaxRecords As Integer
        Dim ls_Date As String
        Dim ls_TIVal As String
        Dim ls_DateT As String
        ' wsc and wsg are used only by the culture block, which edits the globalization section of
        ' the site's web.config.
        Dim wsc As System.Configuration.Configuration
        Dim wsg As GlobalizationSection
        Dim ll_LastPONum As String
        Dim ll_LastVBNum As String
        ' Flags are stored as the strings "-1" and "0", the numeric forms of VB True and False.
        ' This flag and the next three also set a Boolean Session key, so only the current user's
        ' session sees the new value without reloading.
        If Me.ichkAllowNegTE.Checked = True Then
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_ALLOW_NEGATIVE_ENTRY", "-1", False, "")
            Session("AllowNegTE") = True
        Else
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_ALLOW_NEGATIVE_ENTRY", "0", False, "")
            Session("AllowNegTE") = False
        End If

        If Me.ichkDoNotShowTotals.Checked = True Then
            ' In VB, CInt(True) is -1 and CInt(False) is 0, so this stores the same values as the
            ' string literals used for the other flags, but it passes an Integer rather than a
            ' String to gf_WriteSettings.
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "SHOW_TOTALS_SYS", CInt(True), False, "")
            Session("DoNotShowTotalsSys") = True
        Else
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "SHOW_TOTALS_SYS", CInt(False), False, "")
            Session("DoNotShowTotalsSys") = False
        End If

        If Me.ichkShowAHrs.Checked = True Then
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "SHOW_A_HRS", "-1", False, "")
            Session("ShowAHrs") = True
        Else
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "SHOW_A_HRS", "0", False, "")
            Session("ShowAHrs") = False
        End If

        If Me.ichkShowBHrs.Checked = True Then
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "SHOW_B_HRS", "-1", False, "")
            Session("ShowBHrs") = True
        Else
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "SHOW_B_HRS", "0", False, "")
            Session("ShowBHrs") = False
        End If

        ls_Date = itxtDateEntOlder.Text
        ls_Date = Me.itxtDateEntOlder.Text
        ' A blank box skips both the write and the Session update, so clearing the field keeps the
        ' limit already stored. The text is not checked here and is stored exactly as typed.
        If ls_Date <> "" Then
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_TEDATELIMIT", ls_Date, False, "")
            Session("DATE_ENT_OLDER") = ls_Date
        End If

        ' This flag and most of the plain flags that follow are written to the store only; no
        ' Session key is set for them in this method.
        If Me.chkAllowZeroHrTE.Checked = True Then
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_ALLOW_ZEROHOUR_ENTRY", "-1", False, "")
        Else
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_ALLOW_ZEROHOUR_ENTRY", "0", False, "")
        End If

        ' The same rule applies here and to the two expense-log limits below: blank keeps the old
        ' value, and non-blank text is stored and mirrored into Session.
        ls_Date = itxtDateEntGreater.Text
        If ls_Date <> "" Then
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_TEDATELIMITFORWARD", ls_Date, False, "")
            Session("DATE_ENT_GREATER") = ls_Date
        End If

        ls_Date = itxtDateEntOlderexp.Text
        If ls_Date <> "" Then
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMEXPLOG_ELDATELIMIT", ls_Date, False, "")
            Session("DATE_ENT_OLDER_EXP") = ls_Date
        End If

        ls_Date = itxtDateEntGreaterexp.Text
        If ls_Date <> "" Then
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMEXPLOG_ELDATELIMITFORWARD", ls_Date, False, "")
            Session("DATE_ENT_GREATER_EXP") = ls_Date
        End If

        If Me.chkCompareAmountSpentWithBudget.Checked = True Then
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "GENERAL_COMPAREAMOUNTSPENTWITHBUDGET", "-1", False, "")
        Else
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "GENERAL_COMPAREAMOUNTSPENTWITHBUDGET", "0", False, "")
        End If

        If Me.chkTEMemoRequired.Checked = True Then
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMPROJECT_TE_MEMO_REQUIRED", "-1", False, "")
        Else
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMPROJECT_TE_MEMO_REQUIRED", "0", False, "")
        End If

        If Me.chkAutoApproveTEEmp.Checked = True Then
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMEMP_AUTO_APPROVE_TE_EMP", "-1", False, "")
        Else
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMEMP_AUTO_APPROVE_TE_EMP", "0", False, "")
        End If

        If Me.chkIgnoreOT.Checked = True Then
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_IGNORE_OT", "-1", False, "")
        Else
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_IGNORE_OT", "0", False, "")
        End If

        If Me.chkAutoApproveELEmp.Checked = True Then
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMEMP_AUTO_APPROVE_EL_EMP", "-1", False, "")
        Else
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMEMP_AUTO_APPROVE_EL_EMP", "0", False, "")
        End If

        If Me.chkELMemoRequired.Checked = True Then
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMPROJECT_EL_MEMO_REQUIRED", "-1", False, "")
        Else
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMPROJECT_EL_MEMO_REQUIRED", "0", False, "")
        End If

        If Me.chkPromptSubmitTEEntries.Checked = True Then
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_PROMPT_SUBMIT_TE_ENTRIES", "-1", False, "")
        Else
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_PROMPT_SUBMIT_TE_ENTRIES", "0", False, "")
        End If

        If Me.chkShowXtra.Checked = True Then
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_SHOW_XTRA", "-1", False, "")
        Else
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_SHOW_XTRA", "0", False, "")
        End If

        ' Both hide-no-charge flags store "1" for checked, not the "-1" used by most flags in this
        ' method.
        If Me.chkHNBTEI.Checked = True Then
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "MISC_HIDE_NO_CHARGE_TIMEENTRIES", "1", False, "")
        Else
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "MISC_HIDE_NO_CHARGE_TIMEENTRIES", "0", False, "")
        End If

        If Me.chkHNBEEI.Checked = True Then
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "MISC_HIDE_NO_CHARGE_EXPENTRIES", "1", False, "")
        Else
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "MISC_HIDE_NO_CHARGE_EXPENTRIES", "0", False, "")
        End If

        ' A value containing a colon is treated as hours:minutes and converted to decimal hours by
        ' gf_ConvertTimeInToDecimal. Text without a colon goes to the Else branch and is stored
        ' unchanged.
        If Me.txtMinTIncVal.Text.Contains(":") Then
            ls_DateT = gf_ConvertTimeInToDecimal(Me.txtMinTIncVal.Text.Trim, 8)
            ' CDbl parses with the current culture. If the conversion gives zero, for example from
            ' "0:00", the stored value becomes "0" plus gs_DecimalSeperator plus "25", which is
            ' "0.25" where the separator is ".". The box is reset to "0:15", the same quarter
            ' hour, so the page shows what was saved.
            If CDbl(ls_DateT) = 0 Then
                ls_DateT = "0" & gs_DecimalSeperator & "25"
                Me.txtMinTIncVal.Text = "0:15"
            End If
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_TIMEINCR", ls_DateT, False, "")
        Else
            ' Text without a colon gets no zero fallback or format check, so "0" or any other text
            ' is stored as typed.
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_TIMEINCR", Me.txtMinTIncVal.Text, False, "")
        End If

        If Me.chkTEAuto.Checked = True Then
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_AUTOPOST", "-1", False, "")
        Else
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_AUTOPOST", "0", False, "")
        End If

        If Me.chkAppExpLog.Checked = True Then
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMEXPLOG_AUTOPOST", "-1", False, "")
        Else
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMEXPLOG_AUTOPOST", "0", False, "")
        End If

        If Me.chkTnEentryEval.Checked = True Then
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_SKIP_EVAL", "-1", False, "")
        Else
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_SKIP_EVAL", "0", False, "")
        End If

        If Me.chkShowMemoOnJournal.Checked = True Then
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARDMEMO_MEMOONJOURNAL", "-1", False, "")
        Else
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARDMEMO_MEMOONJOURNAL", "0", False, "")
        End If

        If Me.chkShowMemoOnInvoice.Checked = True Then
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARDMEMO_MEMOONINVOICES", "-1", False, "")
        Else
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARDMEMO_MEMOONINVOICES", "0", False, "")
        End If

        If Me.chkEvalTEBillableHrs.Checked = True Then
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_EVALTEBILLABLEHRSONLY", "-1", False, "")
        Else
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_EVALTEBILLABLEHRSONLY", "0", False, "")
        End If

        If Me.chkBHrsOnly.Checked = True Then
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_B_HOURS_ONLY", "-1", False, "")
        Else
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_B_HOURS_ONLY", "0", False, "")
        End If

        If Me.chkStartStopBHrs.Checked = True Then
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_START_STOP_B_HOURS_ONLY", "-1", False, "")
        Else
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_START_STOP_B_HOURS_ONLY", "0", False, "")
        End If
        ' Val reads only the leading numeric part and returns 0 for empty or non-numeric text. For
        ' example, "" or "x5" gives 0 and the box is set to 1 before saving, while "15 min" gives
        ' 15 and the text is kept as typed.
        If Val(Me.txtSSTimeIncr.Text) = 0 Then
            txtSSTimeIncr.Text = 1
        End If
        ' This value passes through gf_ConvertUSNumToGlobalDecimal before it is stored; the time
        ' increment above does not.
        gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_SSTIMEINCR", gf_ConvertUSNumToGlobalDecimal(Me.txtSSTimeIncr.Text), False, "")


        ' The selected values of the four activity dropdowns are stored directly as the vacation,
        ' sick, holiday and comp-time settings.
        gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "ACTIVITY_VAC", ddVacationTime.SelectedValue, False, "")
        gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "ACTIVITY_SICK", ddSickTime.SelectedValue, False, "")
        gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "ACTIVITY_HOL", ddHolidayTime.SelectedValue, False, "")
        gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "ACTIVITY_COMP", ddCompTime.SelectedValue, False, "")

        ' The four values just written are read back with gf_GetSettings into the gs_DefaultGEN*
        ' Session keys, so the session holds what the store returns rather than the raw dropdown
        ' values. Each call passes its own literal such as "GEN:VAC" as the third argument.
        HttpContext.Current.Session.Item("gs_DefaultGENVAC") = gf_GetSettings(CType(System.Web.HttpContext.Current.Session.Item("cnGlobal"), OleDbConnection), "ACTIVITY_VAC", "GEN:VAC", False, "")
        HttpContext.Current.Session.Item("gs_DefaultGENSICK") = gf_GetSettings(CType(System.Web.HttpContext.Current.Session.Item("cnGlobal"), OleDbConnection), "ACTIVITY_SICK", "GEN:SICK", False, "")
        HttpContext.Current.Session.Item("gs_DefaultGENHOL") = gf_GetSettings(CType(System.Web.HttpContext.Current.Session.Item("cnGlobal"), OleDbConnection), "ACTIVITY_HOL", "GEN:HOL", False, "")
        HttpContext.Current.Session.Item("gs_DefaultGENCOMP") = gf_GetSettings(CType(System.Web.HttpContext.Current.Session.Item("cnGlobal"), OleDbConnection), "ACTIVITY_COMP", "GEN:COMP", False, "")

        ' Standard weekly and daily hours are stored as trimmed text with no numeric check here.
        gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMEMP_STDWEEKHRS", Me.txtEmpStndHrsWeek.Text.Trim, False, "")
        gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMEMP_STDDAYHRS", Me.txtEmpStndHrsDay.Text.Trim, False, "")

        ' These three decimal-place choices are also converted with Convert.ToInt16 at the end of
        ' the method to refresh the gs_DecimalPlaces* values and their Session copies.
        gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "MISC_DECIMAL_PLACES", Me.ddDecNo.SelectedValue, False, "")
        gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "MISC_DECIMAL_PLACES_UNITS", Me.ddDecNoUnits.SelectedValue, False, "")
        gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "MISC_DECIMAL_PLACES_RATE", Me.ddDecNoRate.SelectedValue, False, "")
        gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "WEEK_WEEKBEGINDAY", Me.ddDaysofWeek.SelectedValue, False, "")
        ' The three tax rates are stored as raw untrimmed text, so the format typed by the user is
        ' what gets saved.
        gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "TAXES_TAX1AMT", Me.txtRate1.Text, False, "")
        gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "TAXES_TAX2AMT", Me.txtRate2.Text, False, "")
        gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "TAXES_TAX3AMT", Me.txtRate3.Text, False, "")

        Dim StxDate As String = String.Empty
        ' Each fiscal-year bound is built from separate day, month and year dropdowns by
        ' gf_ConvertDateToString, then passed through MakeUSDATE with False before it is stored.
        StxDate = MakeUSDATE((gf_ConvertDateToString(Me.ddFDOYDay.Text, Me.ddFDOYMonth.Text, Me.ddFDOYYear.Text)), False)
        gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "DATE_FYBEGIN", StxDate, False, "")
        StxDate = MakeUSDATE((gf_ConvertDateToString(Me.ddLDOYDay.Text, Me.ddLDOYMonth.Text, Me.ddLDOYYear.Text)), False)
        gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "DATE_FYEND", StxDate, False, "")

        gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "INTEREST_RATE", Me.txtInterestRate.Text, False, "")
        gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "INTEREST_DAYS", Me.txtIntrestDays.Text, False, "")

        ' This stores the dropdown item's display text, not its value, so changing the wording of
        ' a list item changes what gets saved.
        gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "GENERAL_ELECTRONIC_INVOICE_CALC_METHOD", Me.ddCalculationMethod.SelectedItem.Text, False, "")

        If Me.chkShowReferenceNoOnInvoices.Checked = True Then
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "GENERAL_SHOW_ELECTRONIC_REFERENCENO_ON_INVOICE", "-1", False, "")
        Else
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "GENERAL_SHOW_ELECTRONIC_REFERENCENO_ON_INVOICE", "0", False, "")
        End If
        If Me.chkDCAACompliant.Checked = True Then
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "GENERAL_CMPT", "-1", False, "")
        Else
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "GENERAL_CMPT", "0", False, "")
        End If

        ' Only a culture different from the current culture's Name triggers the write, so choosing
        ' the culture already in effect does not touch web.config.
        If Me.ddCulture.SelectedValue <> CultureInfo.CurrentCulture.Name Then
            ' Any exception while opening, casting or saving the configuration is discarded. The
            ' culture then stays as it was, and the rest of the save goes on.
            Try
                wsc = WebConfigurationManager.OpenWebConfiguration("~")
                wsg = CType(wsc.GetSection("system.web/globalization"), GlobalizationSection)
                ' The section is changed only if it exists and is not locked; otherwise the
                ' selection is dropped without any message.
                If Not wsg Is Nothing AndAlso wsg.SectionInformation.IsLocked = False Then
                    wsg.Culture = ddCulture.SelectedValue
                    ' This writes the site's web.config on disk. ASP.NET normally treats such a
                    ' change as a reason to restart the application, while the rest of this
                    ' request still finishes its writes.
                    wsc.Save()
                End If
            Catch

            End Try
        End If


        ' The minimum bill amount and aging period are stored trimmed, with no numeric check.
        gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMBILLREV_MINAMT", Me.txtMinBillAmt.Text.Trim, False, "")
        gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMREPORTS_AGING", Me.txtAgingPeriod.Text.Trim, False, "")

        ' The last purchase order number must contain a non-negative integer inside curly
        ' brackets. An optional prefix or suffix may surround it, for example "PO-{1045}".
        ' Exceptions not handled by the inner checks are caught by the outer Catch and discarded,
        ' so the PO number is then not saved and the method moves on.
        Try

            ll_LastPONum = Me.txtLastPurchaseOrderNo.Text.Trim

            ' A missing brace is added and written back to the box, so a bare "1045" becomes
            ' "{1045}". "PO-1045" becomes "{PO-1045}", which then fails the integer check below.
            If ll_LastPONum.IndexOf("{") < 0 Then
                ll_LastPONum = "{" + ll_LastPONum
                txtLastPurchaseOrderNo.Text = ll_LastPONum
            End If

            If ll_LastPONum.IndexOf("}") < 0 Then
                ll_LastPONum = ll_LastPONum + "}"
                txtLastPurchaseOrderNo.Text = ll_LastPONum
            End If

            If ll_LastPONum.IndexOf("{") < 0 Then
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(GlobalSettings), "Alert Message", "<script language=Javascript> alert('Please enclose Purchase Order Number in curly brackets.'); </script>")
                ' Exit Sub ends fp_SaveSettings itself, so every setting after this point,
                ' including the vendor bill and invoice numbers, is left unsaved.
                Exit Sub
            End If
            ' The closing brace must follow the first opening brace. "}7{" contains both, so
            ' nothing is added, but no "}" comes after the "{" and the alert is shown.
            If ll_LastPONum.IndexOf("}", ll_LastPONum.IndexOf("{") + 1) < 0 Then
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(GlobalSettings), "Alert Message", "<script language=Javascript> alert('Please enclose Purchase Order Number in curly brackets.'); </script>")
                Exit Sub
            End If

            ' The digits are taken between the first "{" and the next "}". For "PO-{1045}", "{" is
            ' at index 3 and "}" is at index 8, so Substring(4, 8 - 3 - 1) returns "1045".
            ll_LastPONum = ll_LastPONum.Substring(ll_LastPONum.IndexOf("{") + 1, ll_LastPONum.IndexOf("}", (ll_LastPONum.IndexOf("{") + 1)) - ll_LastPONum.IndexOf("{") - 1)
            Try
                ' Parse fails on an empty value such as "{}", on non-digit text, and on numbers
                ' outside the Integer range such as "{3000000000}". Each of these shows the alert
                ' and ends the method.
                Integer.Parse(ll_LastPONum)
            Catch ex As Exception
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(GlobalSettings), "Alert Message", "<script language=Javascript> alert('Invalid Purchase Order Number within curly brackets.'); </script>")
                Exit Sub
            End Try
            ' A signed value such as "{-3}" passes Parse, so negatives are rejected here instead.
            If CInt(ll_LastPONum) < 0 Then
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(GlobalSettings), "Alert Message", "<script language=Javascript> alert('Please enter a Purchase Order Number.'); </script>")
                Exit Sub
            End If
            ' The full trimmed text, including any prefix, suffix and braces, is what gets stored,
            ' not the extracted number.
            ll_LastPONum = txtLastPurchaseOrderNo.Text.Trim

            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "PO_LASTPONUM", ll_LastPONum, False, "")
        Catch ex As Exception

        End Try

        ' The last vendor bill number follows the same wrapping, brace, integer and sign rules as
        ' the purchase order number, with its own alert texts. Its unhandled exceptions are
        ' likewise discarded, leaving VB_LASTVBNUM unsaved.
        Try
            ll_LastVBNum = Me.txtLstVB.Text.Trim

            If ll_LastVBNum.IndexOf("{") < 0 Then
                ll_LastVBNum = "{" + ll_LastVBNum
                txtLstVB.Text = ll_LastVBNum
            End If
            If ll_LastVBNum.IndexOf("}") < 0 Then
                ll_LastVBNum = ll_LastVBNum + "}"
                txtLstVB.Text = ll_LastVBNum
            End If
            If ll_LastVBNum.IndexOf("{") < 0 Then
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(GlobalSettings), "Alert Message", "<script language=Javascript> alert('Please enclose the Vendor Bill Number in curly brackets.'); </script>")
                Exit Sub
            End If
            If ll_LastVBNum.IndexOf("}", ll_LastVBNum.IndexOf("{") + 1) < 0 Then
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(GlobalSettings), "Alert Message", "<script language=Javascript> alert('Please enclose the Vendor Bill Number in curly brackets.'); </script>")
                Exit Sub
            End If

            ll_LastVBNum = ll_LastVBNum.Substring(ll_LastVBNum.IndexOf("{") + 1, ll_LastVBNum.IndexOf("}", (ll_LastVBNum.IndexOf("{") + 1)) - ll_LastVBNum.IndexOf("{") - 1)
            Try
                Integer.Parse(ll_LastVBNum)
            Catch ex As Exception
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(GlobalSettings), "Alert Message", "<script language=Javascript> alert('Invalid Vendor Bill Number within curly brackets.'); </script>")
                Exit Sub
            End Try
            If CInt(ll_LastVBNum) < 0 Then
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(GlobalSettings), "Alert Message", "<script language=Javascript> alert('Please enter a valid Vendor Bill Number.'); </script>")
                Exit Sub
            End If
            ' As with the purchase order, the whole trimmed text with braces is saved, for example
            ' "VB{200}".
            ll_LastVBNum = txtLstVB.Text.Trim
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "VB_LASTVBNUM", ll_LastVBNum, False, "")
        Catch ex As Exception

        End Try
        ' The retainer invoice prefix, suffix and number are stored trimmed, without the brace
        ' check applied to the other numbers.
        gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "RETAINER_INV_NUMBER_PREFIX", Me.txtRIPrefix.Text.Trim, False, "")
        gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "RETAINER_INV_NUMBER_SUFIX", Me.txtRISuffix.Text.Trim, False, "")
        gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "RETAINER_INV_NUMBER", Me.txtRetainerInvoiceNumber.Text.Trim, False, "")

        ' These three flags and the three expense-log flags below store "-1" or "0" for each tax
        ' column.
        If Me.chkTETax1.Checked = True Then
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_TAX1HIDE", "-1", False, "")
        Else
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_TAX1HIDE", "0", False, "")
        End If
        If Me.chkTETax2.Checked = True Then
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_TAX2HIDE", "-1", False, "")
        Else
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_TAX2HIDE", "0", False, "")
        End If
        If Me.chkTETax3.Checked = True Then
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_TAX3HIDE", "-1", False, "")
        Else
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_TAX3HIDE", "0", False, "")
        End If

        If Me.chkELTax1.Checked = True Then
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMEXPLOG_TAX1HIDE", "-1", False, "")
        Else
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMEXPLOG_TAX1HIDE", "0", False, "")
        End If
        If Me.chkELTax2.Checked = True Then
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMEXPLOG_TAX2HIDE", "-1", False, "")
        Else
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMEXPLOG_TAX2HIDE", "0", False, "")
        End If
        If Me.chkELTax3.Checked = True Then
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMEXPLOG_TAX3HIDE", "-1", False, "")
        Else
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMEXPLOG_TAX3HIDE", "0", False, "")
        End If
        ' The last invoice number uses the same wrapping and checks as the purchase order number,
        ' but it is not inside a Try. An unexpected exception here is not caught in this method.
        Dim ls_LastInvNum As String
        Dim ls_LastProjID As String
        ls_LastInvNum = Me.itxtLastPrintInvoice.Text.Trim
        If ls_LastInvNum.IndexOf("{") < 0 Then
            ls_LastInvNum = "{" + ls_LastInvNum
            itxtLastPrintInvoice.Text = ls_LastInvNum
        End If
        If ls_LastInvNum.IndexOf("}") < 0 Then
            ls_LastInvNum = ls_LastInvNum + "}"
            itxtLastPrintInvoice.Text = ls_LastInvNum
        End If
        If ls_LastInvNum.IndexOf("{") < 0 Then
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(GlobalSettings), "Alert Message", "<script language=Javascript> alert('Please enclose the numerical part in curly brackets.'); </script>")
            Exit Sub
        End If
        If ls_LastInvNum.IndexOf("}", ls_LastInvNum.IndexOf("{") + 1) < 0 Then
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(GlobalSettings), "Alert Message", "<script language=Javascript> alert('Please enclose the numerical part in curly brackets.'); </script>")
            Exit Sub
        End If

        ' For "INV{0099}", the extracted text is "0099", which parses as 99 and passes the checks.
        ls_LastInvNum = ls_LastInvNum.Substring(ls_LastInvNum.IndexOf("{") + 1, ls_LastInvNum.IndexOf("}", (ls_LastInvNum.IndexOf("{") + 1)) - ls_LastInvNum.IndexOf("{") - 1)
        Try
            Integer.Parse(ls_LastInvNum)
        Catch ex As Exception
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(GlobalSettings), "Alert Message", "<script language=Javascript> alert('Invalid Number within curly brackets.'); </script>")
            Exit Sub
        End Try
        If CInt(ls_LastInvNum) < 0 Then
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(GlobalSettings), "Alert Message", "<script language=Javascript> alert('Please enter a valid Invoice Number.'); </script>")
            Exit Sub
        End If
        ' The invoice number is saved only when its trimmed text differs from
        ' Session("LastInvNum"). It is then written through gp_UpdateInvoiceNum with "INV", not
        ' gf_WriteSettings, so an unchanged number causes no write.
        If Session.Item("LastInvNum").ToString.Trim <> itxtLastPrintInvoice.Text.Trim Then
            Session.Item("LastInvNum") = Me.itxtLastPrintInvoice.Text.Trim
            gp_UpdateInvoiceNum(Session, "INV", Session.Item("LastInvNum"))
        End If

        ' The project code text is checked only when auto-increment is on; unchecking the box
        ' saves it as typed.
        If Me.chkAutoIncrProjCode.Checked Then
            ls_LastProjID = Me.txtAutoIncrProjCode.Text
            ' An empty box passes the checks. Unlike the other numbers, braces are not added
            ' automatically and the inner text is not checked to be numeric, so "P{A}" is
            ' accepted.
            If Me.txtAutoIncrProjCode.Text <> "" Then
                If ls_LastProjID.IndexOf("{") < 0 Then
                    Me.Page.ClientScript.RegisterClientScriptBlock(GetType(GlobalSettings), "Alert Message", "<script language=Javascript> alert('Please enclose the numerical part in curly brackets.'); </script>")
                    Exit Sub
                End If
                If ls_LastProjID.IndexOf("}", ls_LastProjID.IndexOf("{") + 1) < 0 Then
                    Me.Page.ClientScript.RegisterClientScriptBlock(GetType(GlobalSettings), "Alert Message", "<script language=Javascript> alert('Please enclose the numerical part in curly brackets.'); </script>")
                    Exit Sub
                End If
            End If
            ' This flag stores "1" for on, not the "-1" used by most flags here.
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "AUTO_PROJECTID", "1", False, "")
            Session.Item("AUTO_INCR_PROJ_CODE") = True
            Session.Item("LastProjectID") = Me.txtAutoIncrProjCode.Text
            ' The Session value is set first because gp_UpdateInvoiceNum receives
            ' Session("LastProjectID") rather than the box text.
            gp_UpdateInvoiceNum(Session, "PROJ", Session.Item("LastProjectID"))
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "LAST_PROJECTID", ls_LastProjID, False, "")
        Else
            ' With auto-increment off, the flag and Session key are cleared, but the code text is
            ' still stored as typed.
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "AUTO_PROJECTID", "0", False, "")
            Session.Item("AUTO_INCR_PROJ_CODE") = False
            ls_LastProjID = Me.txtAutoIncrProjCode.Text
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "LAST_PROJECTID", ls_LastProjID, False, "")
        End If

        If Me.chkContAmtIncTax.Checked = True Then
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMBILLREV_CONTRACT_AMOUNT_TAX", "-1", False, "")
        Else
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMBILLREV_CONTRACT_AMOUNT_TAX", "0", False, "")
        End If

        If Me.chkMrkProCompWenBilled.Checked = True Then
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMBILLREV_AUTO_COMPLETED", "-1", False, "")
        Else
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMBILLREV_AUTO_COMPLETED", "0", False, "")
        End If

        If Me.chkRevWrtUpWrtDwnWenInvRev.Checked = True Then
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMINVREV_REVERSE_WUD", "-1", False, "")
        Else
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMINVREV_REVERSE_WUD", "0", False, "")
        End If

        If Me.chkVoidInvPayOnDel.Checked = True Then
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMINVREV_VOIDINVOICES", "-1", False, "")
        Else
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMINVREV_VOIDINVOICES", "0", False, "")
        End If

        If Me.chkShowProjMemoOnInv.Checked = True Then
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMBILLREV_USEMEMO2", "-1", False, "")
        Else
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMBILLREV_USEMEMO2", "0", False, "")
        End If

        If Me.chkShowBillingThruOnInv.Checked = True Then
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMBILLREV_BILLINGTHROUGH", "-1", False, "")
        Else
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMBILLREV_BILLINGTHROUGH", "0", False, "")
        End If

        If Me.chkAutoApplyRet.Checked = True Then
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMBILLREV_AUTOAPPLYRETAINER", "-1", False, "")
        Else
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMBILLREV_AUTOAPPLYRETAINER", "0", False, "")
        End If

        ' These two flags are mirrored into Session as the strings "-1" or "0", not as Booleans
        ' like the flags at the top of the method.
        If Me.chkDisplayErrorMsg.Checked = True Then
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "BQWS2009_DISPLAY_ERROR_MESSAGE", "-1", False, "")
            Session.Item("DisplayExceptions") = "-1"
        Else
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "BQWS2009_DISPLAY_ERROR_MESSAGE", "0", False, "")
            Session.Item("DisplayExceptions") = "0"
        End If

        If Me.saveUpdateMsgAlerts.Checked = True Then
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "BQWS2009_TURN_OFF_SAVEUPDATE_MESSAGE", "-1", False, "")
            Session.Item("TurnOffSaveUpdateMsgAlerts") = "-1"
        Else
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "BQWS2009_TURN_OFF_SAVEUPDATE_MESSAGE", "0", False, "")
            Session.Item("TurnOffSaveUpdateMsgAlerts") = "0"
        End If

        If Me.chkAllowZeroRatesSFS.Checked = True Then
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "GENERAL_ALLOW_ZERO_RATES_IN_SFS", "-1", False, "")
        Else
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "GENERAL_ALLOW_ZERO_RATES_IN_SFS", "0", False, "")
        End If

        If Me.chkPreprintStatement.Checked = True Then
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMINVREV_PREPRINTSTATEMENT", "-1", False, "")
        Else
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMINVREV_PREPRINTSTATEMENT", "0", False, "")
        End If
        If Me.chkPasswordRule.Checked = True Then
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "GENERAL_MPCS", "-1", False, "")
        Else
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "GENERAL_MPCS", "0", False, "")
        End If
        If Me.chkShowAccountSummary.Checked = True Then
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMPROJECT_SHOW_ACCOUNT_SUMMARY", "-1", False, "")
        Else
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMPROJECT_SHOW_ACCOUNT_SUMMARY", "0", False, "")
        End If
        If Me.chkShowTEMemo.Checked = True Then
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMPROJECT_SHOW_TE_MEMO", "-1", False, "")
        Else
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMPROJECT_SHOW_TE_MEMO", "0", False, "")
        End If
        If Me.chkShowGST.Checked = True Then
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMPROJECT_SHOW_GST", "-1", False, "")
        Else
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMPROJECT_SHOW_GST", "0", False, "")
        End If
        If Me.chkShowRetainerSummary.Checked = True Then
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMPROJECT_SHOW_RETAINER_SUMMARY", "-1", False, "")
        Else
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMPROJECT_SHOW_RETAINER_SUMMARY", "0", False, "")
        End If
        If Me.chkShowRates.Checked = True Then
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMPROJECT_SHOW_RATES", "-1", False, "")
        Else
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMPROJECT_SHOW_RATES", "0", False, "")
        End If

        If Me.chkApplyDiscountToPreTaxAmount.Checked = True Then
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "GENERAL_APPLYDISCOUNTTOPRETAXAMOUNT", "-1", False, "")
        Else
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "GENERAL_APPLYDISCOUNTTOPRETAXAMOUNT", "0", False, "")
        End If

        If Me.chkAllowReceiveUnapprovedPO.Checked = True Then
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMPURCHASEORDER_ALLOWRECEIVEUNAPPROVEDPO", "-1", False, "")
        Else
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMPURCHASEORDER_ALLOWRECEIVEUNAPPROVEDPO", "0", False, "")
        End If

        If Me.chkMETExcludeExpTax.Checked = True Then
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "METEXCLUDEEXPENSESTAX", "-1", False, "")
        Else
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "METEXCLUDEEXPENSESTAX", "0", False, "")
        End If
        If Me.chkMSTExcludeServTax.Checked = True Then
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "MSTEXCLUDESERVICETAX", "-1", False, "")
        Else
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "MSTEXCLUDESERVICETAX", "0", False, "")
        End If

        If Me.chkEmailInvoiceOnPaymentReceive.Checked = True Then
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "GENERAL_EMAIL_INVOICE_ON_PAYMENT_RECEIVE", "-1", False, "")
        Else
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "GENERAL_EMAIL_INVOICE_ON_PAYMENT_RECEIVE", "0", False, "")
        End If

        If Me.chkUseRatesInActivityCodes.Checked = True Then
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMPROJECT_USE_RATES_IN_ACTIVITY_CODES", "-1", False, "")
        Else
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMPROJECT_USE_RATES_IN_ACTIVITY_CODES", "0", False, "")
        End If

        ' The invoice and statement report names are stored untrimmed and unchecked, so a blank
        ' box saves an empty value.
        gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_FIXEDINV", Me.txtDIFixed.Text, False, "")
        gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_HOURLYINV", Me.txtDIHourly.Text, False, "")
        gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_HNTEINV", Me.txtDIHnte.Text, False, "")
        gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_MARKETINGINV", Me.txtDIMarketing.Text, False, "")
        gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_OVERHEADINV", Me.txtDIOverhead.Text, False, "")
        gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_PERCENTAGEINV", Me.txtDIPercent.Text, False, "")
        gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_RECURRINGINV", Me.txtRecurring.Text, False, "")
        gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_RNTEINV", Me.txtDITnte.Text, False, "")
        gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_MANUALINV", Me.txtDIManual.Text, False, "")
        gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_JOINTINV", Me.txtDIJoin.Text, False, "")
        gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_COSTPLUSINV", Me.txtCostPlus.Text, False, "")

        gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_FIXEDST", Me.txtDSFixed.Text, False, "")
        gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_HOURLYST", Me.txtDSHourly.Text, False, "")
        gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_HNTEST", Me.txtDSHnte.Text, False, "")
        gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_MARKETINGST", Me.txtDSMarketing.Text, False, "")
        gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_OVERHEADST", Me.txtDSOverhead.Text, False, "")
        gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_PERCENTAGEST", Me.txtDSPercent.Text, False, "")
        gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_RECURRINGST", Me.txtDSRecurring.Text, False, "")
        gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_RNTEST", Me.txtDSRnte.Text, False, "")
        gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_MANUALST", Me.txtDSManual.Text, False, "")
        gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_RETAINERINVOICE", Me.txtDSRetainer.Text, False, "")

        ' The SMTP server and login ID are stored as typed; the two passwords that follow are
        ' written only when non-blank.
        gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "smtpOutGoingMailServer", Me.txtOutGoingMailServer.Text, False, "")
        gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "smtpLoginID", Me.txtLoginID.Text, False, "")
        ' A password of exactly one space shows an alert, but the method continues. Trim makes it
        ' empty, so the write below is skipped and the stored password stays as it was.
        If Me.txtPassword.Text = " " Then
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(GlobalSettings), "Alert Message", "<script language=Javascript> alert('Password cannot be blank.'); </script>")
        End If
        If Me.txtPassword.Text.Trim <> "" Then
            ' A blank box leaves the stored value unchanged, so this form cannot clear the
            ' password. This password is encrypted untrimmed, while the user password below is
            ' trimmed first: " secret " keeps its spaces here but becomes "secret" there.
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "smtpPassword", DoEncrypt(Me.txtPassword.Text), False, "")
        End If
        gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "smtpOutGoingEmailAdd", Me.txtOutGoingEmailAdd.Text, False, "")
        If Me.chkUseSMTPServerAuth.Checked = True Then
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "smtpUseAuthentication", "-1", False, "")
        Else
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "smtpUseAuthentication", "0", False, "")
        End If
        ' Authentication type and delivery method are stored as the 1-based position of the chosen
        ' item, so the first item saves "1". Reordering the dropdown items changes what each
        ' stored number means.
        gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "smtpAuthType", CStr(ddAuthenticate.SelectedIndex + 1), False, "")
        gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "smtpDeliveryMethod", CStr(ddDeliveryMethod.SelectedIndex + 1), False, "")
        gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "smtpUserName", Me.txtUserName.Text, False, "")
        If Me.txtUserPassword.Text = " " Then
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(GlobalSettings), "Alert Message", "<script language=Javascript> alert('Password cannot be blank.'); </script>")
        End If
        If Me.txtUserPassword.Text.Trim <> "" Then
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "smtpUserPassword", DoEncrypt(Me.txtUserPassword.Text.Trim), False, "")
        End If

        gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "smtpPortNo", Me.txtPortNo.Text, False, "")
        gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "smtpPickupDirname", Me.txtDirName.Text, False, "")
        If Me.chkUseSSL.Checked = True Then
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "smtpUseSSL", "-1", False, "")
        Else
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "smtpUseSSL", "0", False, "")
        End If

        ' A blank ceiling is stored as "0" instead of an empty value; the expense ceiling below
        ' follows the same rule.
        If Me.txtMainServiceTaxCT.Text.Trim = "" Then
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "TAXES_MSTCEILING", "0", False, "")
        Else
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "TAXES_MSTCEILING", Me.txtMainServiceTaxCT.Text, False, "")
        End If

        If Me.txtMainExpenseTaxCT.Text.Trim = "" Then
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "TAXES_METCEILING", "0", False, "")
        Else
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "TAXES_METCEILING", Me.txtMainExpenseTaxCT.Text, False, "")
        End If

        ' The patch message text and the exchange-rate URL are stored without validation; only the
        ' URL is trimmed.
        gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "SHOWPATCHUPDATEMESSAGE", Me.txtShowPatchUpdate.Text, False, "")
        gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "CURRENCY_EXCHANGE_RATES_URL", Me.txtCurrencyExRatesURL.Text.Trim, False, "")

        ' A blank box is refilled from Session("MaximumRecords"), so the current value is kept and
        ' shown again.
        If Me.itxtMaxRecords.Text = "" Then
            Me.itxtMaxRecords.Text = Session.Item("MaximumRecords")
        End If
        ' Val returns 0 for text with no leading number, so "abc" or "0" becomes 1000 below. Val
        ' gives a Double, and assigning it to an Integer rounds it to the nearest whole number,
        ' with halves going to the even number.
        ll_MaxRecords = Val(Me.itxtMaxRecords.Text)
        If ll_MaxRecords = 0 Then
            ll_MaxRecords = 1000
        End If
        gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "MAX_RECORDS", CStr(ll_MaxRecords), False, "")
        Session.Item("MaximumRecords") = ll_MaxRecords

        ' The event-log entry is written only if no earlier check ended the method. It records the
        ' user from Session("gs_UserID").
        WriteToEventLogFile(Session.Item("gs_UserID").ToString, "Settings", "Modify", "Global Settings")
        ' Convert.ToInt16 throws if a dropdown value is not integer text; by then every setting
        ' has already been written. Each gs_DecimalPlaces* value is copied into Session so later
        ' pages in this session use the new precision.
        gs_DecimalPlacesForRates = Convert.ToInt16(ddDecNoRate.SelectedValue)
        HttpContext.Current.Session.Item("DecimalPlacesForRates") = gs_DecimalPlacesForRates
        gs_DecimalPlacesForUnits = Convert.ToInt16(ddDecNoUnits.SelectedValue)
        HttpContext.Current.Session.Item("DecimalPlacesForUnits") = gs_DecimalPlacesForUnits
        gs_DecimalPlacesForAmounts = Convert.ToInt16(ddDecNo.SelectedValue)
        HttpContext.Current.Session.Item("DecimalPlacesForAmounts") = gs_DecimalPlacesForAmounts
    End Sub
End Class
