' Fills the global settings page's controls from stored settings, reading each value through
' gf_GetSettings over the OleDbConnection kept in Session("cnGlobal") and giving a default for
' keys with no stored value. A few flags, the maximum record count and the last invoice number are
' also kept in session. The first bind reads them from the store and later binds reuse the session
' copy, so a value changed elsewhere shows only once that session key is cleared or replaced. Text
' boxes take the strings as stored, and checkboxes take them through CBool, where "0" is unchecked
' and "1" or "-1" checked. Lists take them as selected values or indexes, and the fiscal-year
' dates are split into month, day and year lists inside Try blocks that swallow every exception.
Imports System.Data.OleDb
Imports System.Web

Partial Public Class GlobalSettings
    Inherits System.Web.UI.Page


	''' <summary>
	''' Only reads: no setting is written back to the store here, though several session keys are
	''' created or refreshed along the way. Every read casts Session("cnGlobal") with CType, so that
	''' entry must be an OleDbConnection or Nothing, since any other type throws
	''' InvalidCastException.
	''' </summary>
	Private Sub fp_BindControlsToPage()
		Dim stStartDate As String, stEndDate As String
		Dim arStartDate() As String, arEndDate() As String
		' Holds each of the four hourly activity codes in turn and is overwritten before each
		' gf_HandleMissingComboItem call.
		Dim stHrlyActcode As String

		' Assigned without CBool, so the returned value is converted to Boolean implicitly, the
		' same conversion CBool performs, with "0" giving False.
		chkAllowZeroHrTE.Checked = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_ALLOW_ZEROHOUR_ENTRY", "0", False, "")
		'Settings are cached in the session to avoid calling gf_GetSettings repeatedly
		If Session("AutoCompleted") IsNot Nothing Then
			' The cached value is an Object, so this comparison is late-bound, and whatever sits
			' under this key must convert to Boolean.
			If Session("AutoCompleted") = True Then
				ichkAutoCompleteProject.Checked = True
			Else
				ichkAutoCompleteProject.Checked = False
			End If
		Else
			' On a session's first bind the stored flag, default "0", is converted once and kept
			' as a Boolean so that later binds skip the store.
			Session("AutoCompleted") = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMBILLREV_AUTO_COMPLETED", "0", False, ""))
			ichkAutoCompleteProject.Checked = CBool(Session("AutoCompleted"))
		End If
		'Max no of records to be returned
		If Session("MaximumRecords") IsNot Nothing Then
			' Reuses the session copy even if MAX_RECORDS has since changed in the store.
			itxtMaxRecords.Text = Session("MaximumRecords")
		Else
			' The default is "1000", cached exactly as gf_GetSettings returns it with no numeric
			' conversion, so code reading this key later gets that same value.
			Session("MaximumRecords") = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "MAX_RECORDS", "1000", False, "")
			itxtMaxRecords.Text = Session("MaximumRecords")
		End If
		If Session("LastInvNum") IsNot Nothing Then
			itxtLastPrintInvoice.Text = Session("LastInvNum").ToString()
		Else
			' Reads the stored last invoice number into the session, as sign-in does.
			gp_GetLastInvNum(Session, -1)
			' Relies on gp_GetLastInvNum having set Session("LastInvNum"); ToString is called on
			' whatever it left there.
			itxtLastPrintInvoice.Text = Session("LastInvNum").ToString()
		End If
		' These four date limits each default to "365" and are read fresh on every bind rather
		' than cached: time entries back and forward, then expense log entries back and forward.
		itxtDateEntOlder.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_TEDATELIMIT", "365", False, "")
		itxtDateEntGreater.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_TEDATELIMITFORWARD", "365", False, "")
		itxtDateEntOlderexp.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMEXPLOG_ELDATELIMIT", "365", False, "")
		itxtDateEntGreaterexp.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMEXPLOG_ELDATELIMITFORWARD", "365", False, "")
		' Same cache-or-load pattern as AutoCompleted, so only the first bind of a session reads
		' FRMTIMECARD_ALLOW_NEGATIVE_ENTRY.
		If Session("AllowNegTE") IsNot Nothing Then
			If Session("AllowNegTE") = True Then
				ichkAllowNegTE.Checked = True
			Else
				ichkAllowNegTE.Checked = False
			End If
		Else
			Session("AllowNegTE") = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_ALLOW_NEGATIVE_ENTRY", "0", False, ""))
			ichkAllowNegTE.Checked = CBool(Session("AllowNegTE"))
		End If
		If Session("DoNotShowTotalsSys") IsNot Nothing Then
			If Session("DoNotShowTotalsSys") = True Then
				ichkDoNotShowTotals.Checked = True
			Else
				ichkDoNotShowTotals.Checked = False
			End If
		Else
			' The key is SHOW_TOTALS_SYS with default "1", and its value checks
			' ichkDoNotShowTotals directly without inversion, so with nothing stored the box
			' starts checked.
			Session("DoNotShowTotalsSys") = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "SHOW_TOTALS_SYS", "1", False, ""))
			ichkDoNotShowTotals.Checked = CBool(Session("DoNotShowTotalsSys"))
		End If
		If Session("GlobalShowWeekends") IsNot Nothing Then
			If Session("GlobalShowWeekends") = True Then
				ichkShowWeekends.Checked = True
			Else
				ichkShowWeekends.Checked = False
			End If
		Else
			' Default "1" leaves ichkShowWeekends checked unless the store holds "0".
			Session("GlobalShowWeekends") = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "GLOBAL_SHOW_WEEKENDS", "1", False, ""))
			ichkShowWeekends.Checked = CBool(Session("GlobalShowWeekends"))
		End If
		''Sort by project id in show timecard entry ***START***
		If Session("SortRecentProjectInSTC") IsNot Nothing Then
			If Session("SortRecentProjectInSTC") = True Then
				chkSortRecentProjectInSTC.Checked = True
			Else
				chkSortRecentProjectInSTC.Checked = False
			End If
		Else
			' Default "0" leaves this box unchecked until the store says otherwise; it is cached
			' like the flags above.
			Session("SortRecentProjectInSTC") = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "GLOBAL_SORTPROJECTID_STC", "0", False, ""))
			chkSortRecentProjectInSTC.Checked = CBool(Session("SortRecentProjectInSTC"))
		End If
		''Sort by project id in show timecard entry ***END***
		'Hide A hours in timecard entry *** START***
		If Session("ShowAHrs") IsNot Nothing Then
			If Session("ShowAHrs") = True Then
				ichkShowAHrs.Checked = True
			Else
				ichkShowAHrs.Checked = False
			End If
		Else
			' The A and B hour flags both default to "1", so both boxes start checked; each is
			' cached under its own session key.
			Session("ShowAHrs") = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "SHOW_A_HRS", "1", False, ""))
			ichkShowAHrs.Checked = CBool(Session("ShowAHrs"))
		End If
		'Hide A hours in timecard entry *** END***
		'Hide B hours in timecard entry *** START***
		If Session("ShowBHrs") IsNot Nothing Then
			If Session("ShowBHrs") = True Then
				ichkShowBHrs.Checked = True
			Else
				ichkShowBHrs.Checked = False
			End If
		Else
			Session("ShowBHrs") = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "SHOW_B_HRS", "1", False, ""))
			ichkShowBHrs.Checked = CBool(Session("ShowBHrs"))
		End If
        'Hide B hours in timecard entry *** END***
        chkCompareAmountSpentWithBudget.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "GENERAL_COMPAREAMOUNTSPENTWITHBUDGET", "0", False, ""))
		chkTEMemoRequired.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMPROJECT_TE_MEMO_REQUIRED", "0", False, ""))
		chkAutoApproveTEEmp.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMEMP_AUTO_APPROVE_TE_EMP", "0", False, ""))
		chkIgnoreOT.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_IGNORE_OT", "0", False, ""))
		chkAutoApproveELEmp.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMEMP_AUTO_APPROVE_EL_EMP", "0", False, ""))
		chkELMemoRequired.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMPROJECT_EL_MEMO_REQUIRED", "0", False, ""))
		chkPromptSubmitTEEntries.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_PROMPT_SUBMIT_TE_ENTRIES", "0", False, ""))
		chkShowXtra.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_SHOW_XTRA", "0", False, ""))
		' Project code auto-increment has three paths. A cached True re-reads the last project ID
		' and fills the text box, and a cached False does the same. An uncached flag fills the
		' text box only when the freshly loaded flag is True, and leaves it untouched when False.
		If Session("AUTO_INCR_PROJ_CODE") IsNot Nothing Then
			If Session("AUTO_INCR_PROJ_CODE") = True Then
				chkAutoIncrProjCode.Checked = True
				' The last project ID is read from the store on each bind even when the flag is
				' cached, so Session("LastProjectID") is refreshed whenever this path runs.
				Session("LastProjectID") = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "MODULE_LAST_PROJECTID", "", False, "")
				If Not Session("LastProjectID") Is Nothing Then
					txtAutoIncrProjCode.Text = Session("LastProjectID").ToString()
				Else
					txtAutoIncrProjCode.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "MODULE_LAST_PROJECTID", "", False, "")
				End If
			Else
				chkAutoIncrProjCode.Checked = False
				Session("LastProjectID") = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "MODULE_LAST_PROJECTID", "", False, "")
				txtAutoIncrProjCode.Text = Session("LastProjectID").ToString()
			End If
		Else
			' The flag comes from AUTO_PROJECTID with default "0", while the number comes from
			' MODULE_LAST_PROJECTID with an empty default.
			Session("AUTO_INCR_PROJ_CODE") = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "AUTO_PROJECTID", "0", False, ""))
			chkAutoIncrProjCode.Checked = CBool(Session("AUTO_INCR_PROJ_CODE"))
			If Session("AUTO_INCR_PROJ_CODE") = True Then
				Session("LastProjectID") = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "MODULE_LAST_PROJECTID", "", False, "")
				txtAutoIncrProjCode.Text = Session("LastProjectID").ToString()
			End If
		End If
		' Standard weekly and daily hours have empty defaults, so the text boxes are blank when
		' nothing is stored.
		txtEmpStndHrsWeek.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMEMP_STDWEEKHRS", "", False, "")
		txtEmpStndHrsDay.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMEMP_STDDAYHRS", "", False, "")

		stHrlyActcode = ""
		' Each hourly activity code defaults to a GEN: code for VAC, SICK, HOL or COMP and is
		' passed with its dropdown to gf_HandleMissingComboItem; the dropdowns are not set
		' directly here.
		stHrlyActcode = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "ACTIVITY_VAC", "GEN:VAC", False, "")
		gf_HandleMissingComboItem(ddVacationTime, stHrlyActcode)

		stHrlyActcode = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "ACTIVITY_SICK", "GEN:SICK", False, "")
		gf_HandleMissingComboItem(ddSickTime, stHrlyActcode)

		stHrlyActcode = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "ACTIVITY_HOL", "GEN:HOL", False, "")
		gf_HandleMissingComboItem(ddHolidayTime, stHrlyActcode)

		stHrlyActcode = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "ACTIVITY_COMP", "GEN:COMP", False, "")
		gf_HandleMissingComboItem(ddCompTime, stHrlyActcode)

		' The same four activity keys are read a second time and stored under the gs_Default
		' session keys, replacing any earlier values. HttpContext.Current.Session is the same
		' session object the page's Session property returns during this request.
		HttpContext.Current.Session("gs_DefaultGENVAC") = gf_GetSettings(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), "ACTIVITY_VAC", "GEN:VAC", False, "")
		HttpContext.Current.Session("gs_DefaultGENSICK") = gf_GetSettings(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), "ACTIVITY_SICK", "GEN:SICK", False, "")
		HttpContext.Current.Session("gs_DefaultGENHOL") = gf_GetSettings(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), "ACTIVITY_HOL", "GEN:HOL", False, "")
		HttpContext.Current.Session("gs_DefaultGENCOMP") = gf_GetSettings(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), "ACTIVITY_COMP", "GEN:COMP", False, "")

		' Decimal place settings default to "2". The stored value must equal one of the list's
		' item values, because a ListControl throws ArgumentOutOfRangeException when SelectedValue
		' names an absent item, and these calls sit outside any Try.
		ddDecNo.SelectedValue = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "MISC_DECIMAL_PLACES", "2", False, "")
		ddDecNoUnits.SelectedValue = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "MISC_DECIMAL_PLACES_UNITS", "2", False, "")
		ddDecNoRate.SelectedValue = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "MISC_DECIMAL_PLACES_RATE", "2", False, "")
		' With nothing stored, the default is the current culture's first day name in upper case,
		' for example "SUNDAY" under en-US, so the list values must use that same form and
		' language.
		ddDaysofWeek.SelectedValue = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "WEEK_WEEKBEGINDAY", System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.DayNames(0).ToUpper(), False, "")
		' Tax rates default to "0" and are shown as stored, with no decimal conversion, unlike the
		' interest settings below.
		txtRate1.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "TAXES_TAX1AMT", "0", False, "")
		txtRate2.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "TAXES_TAX2AMT", "0", False, "")
		txtRate3.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "TAXES_TAX3AMT", "0", False, "")

		' The default comes from MakeUSDATE ten years back. The value is split on "/" as month,
		' day and year, so a value shaped "MM/DD/YYYY" yields three parts in that order for the
		' three lists.
		stStartDate = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "DATE_FYBEGIN", MakeUSDATE(Now.AddYears(-10), False), False, "")
		' Every exception here is swallowed. A value with fewer than three parts, or a part not
		' found in its list, stops assignment at that point and keeps the lists already set.
		Try
			If stStartDate <> "" Then
				arStartDate = stStartDate.Split("/")
				ddFDOYMonth.Text = arStartDate(0)
				ddFDOYDay.Text = arStartDate(1)
				ddFDOYYear.Text = arStartDate(2)
			Else
				' On an empty setting, the text of whichever item is currently selected is
				' rewritten to a placeholder; with no item selected, SelectedItem is Nothing and
				' the exception is caught below.
				ddFDOYMonth.SelectedItem.Text = "MM"
				ddFDOYDay.SelectedItem.Text = "DD"
				ddFDOYYear.SelectedItem.Text = "YYYY"
			End If
		Catch
			'Error while assigning the value to the menu
		End Try
		' The fiscal year end follows the same split and placeholder rules, with a default one
		' year ahead from MakeUSDATE.
		stEndDate = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "DATE_FYEND", MakeUSDATE(Now.AddYears(1), False), False, "")
		Try
			If stEndDate <> "" Then
				arEndDate = stEndDate.Split("/")
				ddLDOYMonth.Text = arEndDate(0)
				ddLDOYDay.Text = arEndDate(1)
				ddLDOYYear.Text = arEndDate(2)
			Else
				ddLDOYMonth.SelectedItem.Text = "MM"
				ddLDOYDay.SelectedItem.Text = "DD"
				ddLDOYYear.SelectedItem.Text = "YYYY"
			End If
		Catch
			'Error while assigning the value to the menu
		End Try

		' Interest rate and days, defaults "1.5" and "45", pass through
		' gf_ConvertUSNumToGlobalDecimal before display; the defaults are written with a period as
		' decimal separator.
		txtInterestRate.Text = gf_ConvertUSNumToGlobalDecimal(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "INTEREST_RATE", "1.5", False, ""))
		txtIntrestDays.Text = gf_ConvertUSNumToGlobalDecimal(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "INTEREST_DAYS", "45", False, ""))
		' The calculation method is chosen by value, so the default string must match one of the
		' list's item values exactly.
		ddCalculationMethod.SelectedValue = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "GENERAL_ELECTRONIC_INVOICE_CALC_METHOD", "137 Method", False, "")
		chkShowReferenceNoOnInvoices.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "GENERAL_SHOW_ELECTRONIC_REFERENCENO_ON_INVOICE", "0", False, ""))
		chkDCAACompliant.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "GENERAL_CMPT", "0", False, ""))
		txtMinBillAmt.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMBILLREV_MINAMT", "0", False, "")
		txtAgingPeriod.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMREPORTS_AGING", "0", False, "")
		chkContAmtIncTax.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMBILLREV_CONTRACT_AMOUNT_TAX", "0", False, ""))
		' Reads the same FRMBILLREV_AUTO_COMPLETED key as ichkAutoCompleteProject, but straight
		' from the store, whereas that box used the session copy.
		chkMrkProCompWenBilled.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMBILLREV_AUTO_COMPLETED", "0", False, ""))
		chkRevWrtUpWrtDwnWenInvRev.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMINVREV_REVERSE_WUD", "0", False, ""))
		chkVoidInvPayOnDel.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMINVREV_VOIDINVOICES", "0", False, ""))
		chkShowProjMemoOnInv.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMBILLREV_USEMEMO2", "0", False, ""))
		chkShowBillingThruOnInv.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMBILLREV_BILLINGTHROUGH", "0", False, ""))
		chkAutoApplyRet.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMBILLREV_AUTOAPPLYRETAINER", "0", False, ""))
		chkDisplayErrorMsg.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "BQWS2009_DISPLAY_ERROR_MESSAGE", "0", False, ""))
		' A default of "-1" converts to True, so this box and the others defaulting to "-1" start
		' checked when nothing is stored.
		saveUpdateMsgAlerts.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "BQWS2009_TURN_OFF_SAVEUPDATE_MESSAGE", "-1", False, ""))
		chkAllowZeroRatesSFS.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "GENERAL_ALLOW_ZERO_RATES_IN_SFS", "0", False, ""))
		chkPreprintStatement.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMINVREV_PREPRINTSTATEMENT", "0", False, ""))
		chkShowAccountSummary.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMPROJECT_SHOW_ACCOUNT_SUMMARY", "-1", False, ""))
		chkShowTEMemo.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMPROJECT_SHOW_TE_MEMO", "0", False, ""))
		chkShowGST.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMPROJECT_SHOW_GST", "0", False, ""))
		chkShowRetainerSummary.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMPROJECT_SHOW_RETAINER_SUMMARY", "0", False, ""))
		chkShowRates.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMPROJECT_SHOW_RATES", "-1", False, ""))

		chkPasswordRule.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "GENERAL_MPCS", "0", False, ""))
		chkHNBTEI.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "MISC_HIDE_NO_CHARGE_TIMEENTRIES", "0", False, ""))
		chkHNBEEI.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "MISC_HIDE_NO_CHARGE_EXPENTRIES", "0", False, ""))
		chkUseRatesInActivityCodes.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMPROJECT_USE_RATES_IN_ACTIVITY_CODES", "0", False, ""))
		chkAllowReceiveUnapprovedPO.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMPURCHASEORDER_ALLOWRECEIVEUNAPPROVEDPO", "0", False, ""))
		chkApplyDiscountToPreTaxAmount.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "GENERAL_APPLYDISCOUNTTOPRETAXAMOUNT", "0", False, ""))
		chkEmailInvoiceOnPaymentReceive.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "GENERAL_EMAIL_INVOICE_ON_PAYMENT_RECEIVE", "-1", False, ""))
		Dim stTimeIncr As String

		' The minimum time increment defaults to "0.25" and is shown through
		' gf_ConvertDecimalInToTime; an empty stored value leaves the text box as it was.
		stTimeIncr = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_TIMEINCR", "0.25", False, "")
		If stTimeIncr <> "" Then txtMinTIncVal.Text = gf_ConvertDecimalInToTime(stTimeIncr)

		chkTETax1.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_TAX1HIDE", "0", False, ""))
		chkTETax2.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_TAX2HIDE", "0", False, ""))
		chkTETax3.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_TAX3HIDE", "0", False, ""))
		chkELTax1.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMEXPLOG_TAX1HIDE", "0", False, ""))
		chkELTax2.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMEXPLOG_TAX2HIDE", "0", False, ""))
		chkELTax3.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMEXPLOG_TAX3HIDE", "0", False, ""))
		chkTEAuto.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_AUTOPOST", "0", False, ""))
		chkAppExpLog.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMEXPLOG_AUTOPOST", "0", False, ""))
		chkTnEentryEval.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_SKIP_EVAL", "0", False, ""))

		' Default invoice report paths are relative and use backslashes, and several invoice types
		' share the hourly or fixed invoice default.
		txtDIFixed.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_FIXEDINV", "Fixed Invoices\Fixed Invoice.rpc", False, "")
		txtDIHourly.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_HOURLYINV", "Hourly Invoices\Hourly Invoice.rpc", False, "")
		txtDIHnte.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_HNTEINV", "Hourly Invoices\Hourly Invoice.rpc", False, "")
		txtDIMarketing.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_MARKETINGINV", "Hourly Invoices\Hourly Invoice.rpc", False, "")
		txtDIOverhead.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_OVERHEADINV", "Hourly Invoices\Hourly Invoice.rpc", False, "")
		txtDIPercent.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_PERCENTAGEINV", "Fixed Invoices\Fixed Invoice.rpc", False, "")
		txtRecurring.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_RECURRINGINV", "Fixed Invoices\Fixed Invoice.rpc", False, "")
		txtDITnte.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_RNTEINV", "Fixed Invoices\Fixed Invoice.rpc", False, "")
		txtDIManual.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_MANUALINV", "Manual Invoices\Manual Invoice.rpc", False, "")
		txtDIJoin.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_JOINTINV", "Joint Invoices\Joint Invoice.rpc", False, "")
		txtCostPlus.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_COSTPLUSINV", "Cost Plus Invoices\Cost Plus(by emp title).rpc", False, "")

		' Every statement type defaults to the same statement report, while the retainer invoice
		' below has its own default.
		txtDSFixed.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_FIXEDST", "Billing\Statement(by project).rpt", False, "")
		txtDSHourly.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_HOURLYST", "Billing\Statement(by project).rpt", False, "")
		txtDSHnte.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_HNTEST", "Billing\Statement(by project).rpt", False, "")
		txtDSMarketing.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_MARKETINGST", "Billing\Statement(by project).rpt", False, "")
		txtDSOverhead.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_OVERHEADST", "Billing\Statement(by project).rpt", False, "")
		txtDSPercent.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_PERCENTAGEST", "Billing\Statement(by project).rpt", False, "")
		txtDSRecurring.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_RECURRINGST", "Billing\Statement(by project).rpt", False, "")
		txtDSRnte.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_RNTEST", "Billing\Statement(by project).rpt", False, "")
		txtDSManual.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_MANUALST", "Billing\Statement(by project).rpt", False, "")

		txtDSRetainer.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_RETAINERINVOICE", "Payment\Retainer Invoice.rpt", False, "")

		txtMainServiceTaxCT.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "TAXES_MSTCEILING", "0", False, "")
		txtMainExpenseTaxCT.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "TAXES_METCEILING", "0", False, "")

		' Each Dim with upper bound 2 gives three elements. The lists are bound before the Select
		' Case blocks so their items exist when SelectedIndex is set, since DataBind replaces the
		' items.
		Dim arDeliveryMethod(2) As String, arAuthenticate(2) As String, stAuthtype As String, stDeliverymethodtype As String
		arDeliveryMethod(0) = "Network"
		arDeliveryMethod(1) = "Specified Pickup Directory"
		arDeliveryMethod(2) = "Pickup from IIS"
		arAuthenticate(0) = "Anonymous"
		arAuthenticate(1) = "Basic"
		arAuthenticate(2) = "NTLM"
		ddAuthenticate.DataSource = arAuthenticate
		ddDeliveryMethod.DataSource = arDeliveryMethod
		ddAuthenticate.DataBind()
		ddDeliveryMethod.DataBind()
		' The mail server settings default to empty, so these boxes stay blank when nothing is
		' stored.
		txtOutGoingMailServer.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "smtpOutGoingMailServer", "", False, "")
		txtLoginID.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "smtpLoginID", "", False, "")
		txtPassword.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "smtpPassword", "", False, "")
		txtOutGoingEmailAdd.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "smtpOutGoingEmailAdd", "", False, "")
		chkUseSMTPServerAuth.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "smtpUseAuthentication", "0", False, ""))

		' Stored codes are one-based: "1" selects Anonymous at index 0, "2" Basic and "3" NTLM.
		' Any other value, including the empty default, leaves the selection as DataBind left it.
		stAuthtype = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "smtpAuthType", "", False, "")
		Select Case stAuthtype
			Case "1"
				ddAuthenticate.SelectedIndex = 0
			Case "2"
				ddAuthenticate.SelectedIndex = 1
			Case "3"
				ddAuthenticate.SelectedIndex = 2
		End Select

		stDeliverymethodtype = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "smtpDeliveryMethod", "", False, "")

		' Same one-based mapping: "1" is Network, "2" Specified Pickup Directory and "3" Pickup
		' from IIS, with any other value leaving the selection unchanged.
		Select Case stDeliverymethodtype
			Case "1"
				ddDeliveryMethod.SelectedIndex = 0
			Case "2"
				ddDeliveryMethod.SelectedIndex = 1
			Case "3"
				ddDeliveryMethod.SelectedIndex = 2
		End Select

		txtUserName.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "smtpUserName", "", False, "")
		txtUserPassword.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "smtpUserPassword", "", False, "")
		txtPortNo.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "smtpPortNo", "", False, "")
		txtDirName.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "smtpPickupDirname", "", False, "")
		chkUseSSL.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "smtpUseSSL", "0", False, ""))

		' The SS time increment defaults to "15" and is shown raw, unlike the minimum increment
		' above, which goes through gf_ConvertDecimalInToTime.
		txtSSTimeIncr.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_SSTIMEINCR", "15", False, "")
		' The VB and PO last numbers default to the literal string "{1000}" and are shown exactly
		' as returned.
		txtLstVB.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "VB_LASTVBNUM", "{1000}", False, "")
		txtLastPurchaseOrderNo.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "PO_LASTPONUM", "{1000}", False, "")
		txtRIPrefix.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "RETAINER_INV_NUMBER_PREFIX", "", False, "")
		txtRISuffix.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "RETAINER_INV_NUMBER_SUFIX", "", False, "")
		' Retainer invoice prefix and suffix default to empty and the number to "1000"; the three
		' fill separate boxes and are not joined here.
		txtRetainerInvoiceNumber.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "RETAINER_INV_NUMBER", "1000", False, "")
		chkMSTExcludeServTax.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "MSTEXCLUDESERVICETAX", "0", False, ""))
		chkMETExcludeExpTax.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "METEXCLUDEEXPENSESTAX", "0", False, ""))
		' These timecard and memo flags mix defaults: three of them default to "-1" and start
		' checked, and the other two default to "0".
		chkEvalTEBillableHrs.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_EVALTEBILLABLEHRSONLY", "-1", False, ""))
		chkBHrsOnly.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_B_HOURS_ONLY", "0", False, ""))
		chkStartStopBHrs.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_START_STOP_B_HOURS_ONLY", "-1", False, ""))
		chkShowMemoOnInvoice.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARDMEMO_MEMOONINVOICES", "-1", False, ""))
		chkShowMemoOnJournal.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARDMEMO_MEMOONJOURNAL", "0", False, ""))
		' Both text values default to empty and are shown as stored.
		txtShowPatchUpdate.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "SHOWPATCHUPDATEMESSAGE", "", False, "")
		txtCurrencyExRatesURL.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "CURRENCY_EXCHANGE_RATES_URL", "", False, "")


	End Sub


End Class
