' Runs a web stopwatch page that records elapsed work time against an employee, project and
' activity and saves it as a time entry. Page_Load checks access, reads per-user security masks
' into session flags, applies those flags to controls and fills session-held employee, project and
' activity lookup tables. It does this heavy setup only on a first request or after a session
' expiry. Logging goes through fp_LogTime for required-field, sign and compliance checks, then
' saveTimeEntry for date limits and for building the entry from the form, settings and looked-up
' rows. Session keys written here carry rights and settings between the security readers, the
' event handlers and Page_PreRender, which rebuilds the list-button scripts last.
Imports System
Imports System.Data.OleDb
Imports System.Collections.Generic
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports CyraVex.PRESRules.BQWS_TimeAndExpense
Imports System.Web.HttpContext

Partial Public Class WebiTimer
    Inherits System.Web.UI.Page
    Public Event Leave As EventHandler
    ''' <summary>
    ''' Lookup helper rebuilt on every request in Page_Load for the configured database type;
    ''' txtempProj_TextChanged reconfigures the same instance, which works because ASP.NET runs Load
    ''' before control change events on a postback.
    ''' </summary>
    Dim obj_GetDataTable As WebSuite.AJAXEngine.GetDataTables
#Region "local variables"

    Friend WithEvents f_dsTimeEntry As New DataSet
    Friend WithEvents f_daTimeEntry As OleDb.OleDbDataAdapter
    Friend WithEvents f_TESelectCmd As OleDb.OleDbCommand
    Friend WithEvents f_TEInsertCmd As OleDb.OleDbCommand
    Friend WithEvents f_TEUpdateCmd As OleDb.OleDbCommand
    Friend WithEvents f_TEDelCmd As OleDb.OleDbCommand
    Friend WithEvents f_dsCommon As New DataSet
    Friend WithEvents f_daCommon As New OleDb.OleDbDataAdapter
    Public gs_DataProvider As String = "JET" 'This Variable is used to define the dataprovider used in the application whether JET or SQL


    ' PURPOSE:      Initializes local variables
    Dim fs_LastTotProjID As String = String.Empty
    Dim fs_CurrProjName As String = String.Empty
    Dim fs_CurrProjFS As String = String.Empty
    Dim fs_CurrProjectConType As String = String.Empty
    Dim fs_CurrProjectConAmt As String = String.Empty
    Dim fs_CurrCalc_TotalLaborBillAmtWOExtra As String = String.Empty
    Dim fs_CurrCalc_TotNonReimbExpCost As String = String.Empty
    Dim fs_BillRateFromEmp As String = String.Empty
    Dim fs_CostRateFromEmp As String = String.Empty
    Dim fdbl_TimeIncr As Double
    Dim fs_lasttime As String = String.Empty 'This can be Start or stop. Used in Javascript
    ''' <summary>
    ''' Set on each save in saveTimeEntry; True only when the chosen activity is one of the four
    ''' leave-type activities, overtime is ticked and the session exemption flag is already True.
    ''' </summary>
    Dim IGNORE_OTRatesFor_COMP_VAC_SICK_HOL As Boolean = False
    ''' <summary>
    ''' Read from a global setting on every load, so each save passes the current value to the time
    ''' entry object.
    ''' </summary>
    Dim fb_EvaluateTEBillableOnly As Boolean = False
#End Region



#Region "Page_Load"
    ''' <summary>
    ''' Work here runs in two tiers. The access check, labels and the lookup helper run on every
    ''' request. Control wiring, security loading, default dates and the session lookup tables run
    ''' only on a first request or when SessionExpired is set. The closing block, billable-hours
    ''' visibility and the time-box lock, runs every time because the startup script that disables
    ''' lnk1 is not kept between requests.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        gp_HandleSessionTimeout(ViewState)
        ' When the timer right in session is False, the permission message is written and
        ' Response.End stops the request, so nothing below runs for that user.
        If Session("MainSecurity_TIMER") = False Then
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If
        ' Kept in ViewState so the compliance checks in fp_LogTime and txtempproj2_TextChanged can
        ' read it during later event handlers; the setting string goes through CBool, so a stored
        ' 0 gives False.
        Me.ViewState("DCAA_Compliant") = CBool(gf_GetSettings(Session("cnGlobal"), "GENERAL_CMPT", "0", False, ""))

        lbl_ProjName.Text = Session("gs_Project_CusLabels_0") & " Name:"
        lbl_Activity.Text = Session("Activity_CustomLabel") & ":"
        lbl_ActDesc.Text = Session("Activity_CustomLabel") & " Description:"
        ' Fp_NavigateToHome removes this marker when the page is closed.
        Session("IS_FRMTIMER_LOADED") = True
        ' The provider name in session picks the database type handed to the helper; any value
        ' other than JET, compared without case, is treated as SQL.
        If Session("gs_DataProvider").ToString.ToUpper.Equals("JET") Then
            obj_GetDataTable = New WebSuite.AJAXEngine.GetDataTables(Session("cnGlobal"), WebSuite.BQENUMS.BQWS_DataBaseType.MSAccess)
        Else
            obj_GetDataTable = New WebSuite.AJAXEngine.GetDataTables(Session("cnGlobal"), WebSuite.BQENUMS.BQWS_DataBaseType.SQL)
        End If
        'This function will add global javascript variable on page
        gp_AddGlobalClientVar(Page)
        ' Registered on every request so a page left open during a long-running timer keeps
        ' pinging the server.
        AddKeepAlive()
        ' Setup below runs on the first GET or when an expired session has been restored; ordinary
        ' postbacks reuse control state instead of reloading settings and security.
        If (Page.IsPostBack = False Or Session("SessionExpired") = True) Then
            ' These AJAX tracking keys are reset to Nothing so no sender, employee, project,
            ' filter or activity from an earlier use of the page carries into this one.
            Context.Session("LastAjaxSenderID") = Nothing
            Context.Session("LastAjaxEmployeeID") = Nothing
            Context.Session("LastAjaxProjectID") = Nothing
            Context.Session("LastAjaxFilterOn") = Nothing
            Context.Session("LastAjaxActivityID") = Nothing
            If Not (Page.IsPostBack) Then
                ' Only non-IE browsers get these handlers. The filter checkbox submits the form,
                ' and the two links click the image buttons btnLog and btnClose so the server
                ' click handlers still run.
                If Request.Browser.Browser.ToString().ToUpper() <> "IE" Then
                    'Below lines do the server side postback for Chrome and Firefox browsers.
                    chkFilters.Attributes.Add("onClick", "Javascript:document.forms[0].submit();")
                    lnkLog.Attributes.Add("onClick", "Javascript:var btn = document.getElementById('btnLog'); if (btn != null){ btn.click();}")
                    lnkClose.Attributes.Add("onClick", "Javascript:var btn = document.getElementById('btnClose'); if (btn != null){ btn.click();}")
                End If

            End If

            lbl_emp.Text = Session("gs_Employee_CusLabels_0") & "/" & Session("VNDRCustonLabel") & ":"
            lbl_Project.Text = Session("gs_Project_CusLabels_0") & ":"
            chkFlag1.Text = Session("TECustomLabelFlag1")
            chkFlag2.Text = Session("TECustomLabelFlag2")
            chkFlag3.Text = Session("TECustomLabelFlag3")

            ' Read once per setup; saveTimeEntry later checks this session value when deciding
            ' whether the overtime-rate exemption applies.
            Session("IGNORE_OTRatesFor_COMP_VAC_SICK_HOL") = CBool(gf_GetSettings(Session("cnGlobal"), "FRMTIMECARD_IGNORE_OT", "0", False, ""))
            ' Must run before fp_ControlAttributes, which reads the ShowTax session keys set here
            ' to decide whether to attach tax-field handlers.
            fp_GetOtherSettings()
            fp_ControlAttributes()
            fp_ControlStyleforMAC()
            If Not (Page.IsPostBack) Then
                ' Rate and tax boxes start blank on the first GET. Blank rates leave the entry's
                ' rates unset, and blank visible tax fields send the fixed fallback value in
                ' saveTimeEntry.
                txtBR.Text = ""
                txtCR.Text = ""
                TxtTax1.Text = ""
                TxtTax2.Text = ""
                TxtTax3.Text = ""
            End If
            ' Both security readers fill the session flags that fp_SetSecurity and the helper
            ' settings below depend on, so they must run first.
            fp_GetTimerUserSecurity(Session("gs_UserID"))
            fp_GetTimeCardUserSecurity(Session("gs_UserID"))
            fp_SetSecurity()

            gp_FillDateDropdowns(ddMonth, ddDay, ddYear, True)
            If Not Page.IsPostBack Then
                ' Today's date is selected only on the first GET; on postbacks the dropdowns keep
                ' the user's choice.
                ddMonth.SelectedValue = Month(Now)
                ddDay.SelectedValue = Day(Now)
                ddYear.SelectedValue = Year(Now)
            End If

            ' During setup the helper is primed from the TCSV session keys rather than from the
            ' textboxes; txtempProj_TextChanged later uses the textbox values instead.
            obj_GetDataTable.CurrentEmployeeID = Session("TCSV_CurrentEmployeeID")
            obj_GetDataTable.CurrentProjectID = Session("TCSV_CurrentProjectID")
            obj_GetDataTable.CurrentUserLoggedIn = Session("gs_UserID")
            obj_GetDataTable.EmpFilter = Session("gs_EmpFilter")
            obj_GetDataTable.FiltersONOFF = chkFilters.Checked
            ' Project rows combine ID and name with the " |. " separator, so project P1 named Main
            ' shows as "P1 |. Main".
            obj_GetDataTable.ProjectFieldNames = "ProjectID + ' |. ' + ProjectName"
            ' A missing session limit falls back to 1000 rows per lookup.
            If Session("MaximumRecords") IsNot Nothing Then
                obj_GetDataTable.MaximumRecords = CInt(Session("MaximumRecords"))
            Else
                obj_GetDataTable.MaximumRecords = 1000
            End If

            ' Project control is on when the project-control items query returns a non-empty
            ' trimmed string for the current project text.
            If Not gf_GetProjectCtrlItems(1, txtempProj.Text.Trim, Session("cnGlobal")).Trim = "" Then
                obj_GetDataTable.ProjectControl = True
            Else
                obj_GetDataTable.ProjectControl = False
            End If
            ' These three flags come from the timer security read above and are passed straight to
            ' the helper.
            obj_GetDataTable.SkipEmployeeControl = Session("giTimer_SkipEmployeeControl")
            obj_GetDataTable.ProjectControlOnEmployeeControl = Session("giTimer_ApplyPConEC")
            obj_GetDataTable.GetAllEmployeeData = Session("giTimerEmpData")
            obj_GetDataTable.EmployeeManagerSecurity = False
            'Put below tables in session so that same search query for tables is not used twice for one table.
            Session("TimerEmpVenTableAJAX") = obj_GetDataTable.GetDataTable(WebSuite.BQENUMS.BQWS_TableName.EmpVen, WebSuite.BQENUMS.BQWS_Status.Active, WebSuite.BQENUMS.BQWS_CallingPage.TimeCardPage, "")
            Session("TimerProjectTableAJAX") = obj_GetDataTable.GetDataTable(WebSuite.BQENUMS.BQWS_TableName.Projects, WebSuite.BQENUMS.BQWS_Status.Active, WebSuite.BQENUMS.BQWS_CallingPage.TimeCardPage, "")
            Session("TimerActivityTableAJAX") = obj_GetDataTable.GetDataTable(WebSuite.BQENUMS.BQWS_TableName.Activities, WebSuite.BQENUMS.BQWS_Status.Active, WebSuite.BQENUMS.BQWS_CallingPage.TimeCardPage, "")

            If Not Page.IsPostBack Then
                ' When the reminder box starts checked, the beep and timer values saved in session
                ' are restored into the form.
                If chkRem.Checked Then
                    txtBeep.Text = Session("txtBeep")
                    txtTime.Text = Session("txttime")
                End If
            End If

            ' A blank increment falls back to 0.25 hours before conversion.
            If Session("MinTimeIncrement") = "" Then
                Session("MinTimeIncrement") = 0.25
            End If
            ' The increment is stored in hours but shown in minutes: 0.25 hours becomes 15. This
            ' overwrites the hour value that fp_GetOtherSettings put in the same box.
            txtMinTimeIncrement.Text = CDec(gf_ConvertUSNumToGlobalDecimal(Session("MinTimeIncrement"))) * 60

            gp_SetDDmonthDDdayLocation(ddMonth, ddDay)
            ddMonth.Focus()
            ' Keeps the logged-in user ID in ViewState for later postbacks.
            ViewState.Add("UserID", Session("gs_UserID"))
        End If
        'Added two Global settings
        fb_EvaluateTEBillableOnly = CBool(gf_GetSettings(Session("cnGlobal"), "FRMTIMECARD_EVALTEBILLABLEHRSONLY", "0", False, ""))
        ' Both controls follow the giTimerHideBHrs flag directly, so a False flag removes them
        ' from the page. When they are shown, the hours box stays hidden by style until its
        ' checkbox is ticked.
        chkBhrs.Visible = Session("giTimerHideBHrs")
        txtBhrs.Visible = Session("giTimerHideBHrs")
        If Not chkBhrs.Checked Then
            txtBhrs.Style("visibility") = "hidden"
        Else
            txtBhrs.Style("visibility") = "visible"
        End If
        ' When the user may not adjust the timer, keypresses in txtTime are swallowed and lnk1 is
        ' disabled on the client. The script key matches the one fp_SetSecurity uses, and
        ' ClientScriptManager ignores a second registration under the same type and key. So when
        ' fp_SetSecurity has already registered it, that earlier script is the one sent; both
        ' carry the same value for the same flag.
        If Session("giTimerAllowAjust") = False Then
            txtTime.Attributes.Add("onkeypress", "javascript:return false;")
            txtTime.BackColor = System.Drawing.Color.AliceBlue
            Page.ClientScript.RegisterStartupScript(Me.GetType(), "code execute", "<script language=Javascript> document.getElementById('lnk1').disabled=true; </script>")
        Else
            Page.ClientScript.RegisterStartupScript(Me.GetType(), "code execute", "<script language=Javascript> document.getElementById('lnk1').disabled=false; </script>")
            txtTime.Attributes.Remove("onkeypress")
        End If
    End Sub

    ''' <summary>
    ''' Resets project control to True and re-evaluates it only when a project ID is typed, so an
    ''' empty project box leaves control on. The tax visibility reads pass True and the upper-cased
    ''' user ID, unlike the other reads here, which pass False and an empty string. The date-window
    ''' and increment reads default to 365 days and 0.25 hours.
    ''' </summary>
    Private Sub fp_GetOtherSettings()
        Session("UseProjectCtrl") = True
        If (txtempProj.Text <> "") Then
            Session("UseProjectCtrl") = gf_IsProjectControlON(txtempProj.Text.Trim, Session("cnGlobal"))
        End If

        Session("ShowTax1FieldforTE") = gf_GetSettings(Session("cnGlobal"), "SHOW_TAX1_FLD_TE", "False", True, UCase(Session("gs_UserID")))
        ' A setting equal to True shows both the tax box and its label; any other value hides
        ' both, and saveTimeEntry then sends 0 for that tax.
        If Session("ShowTax1FieldforTE") = True Then
            TxtTax1.Visible = True
            lbl_tax1.Visible = True
        Else
            TxtTax1.Visible = False
            lbl_tax1.Visible = False
        End If
        Session("ShowTax2FieldforTE") = gf_GetSettings(Session("cnGlobal"), "SHOW_TAX2_FLD_TE", "False", True, UCase(Session("gs_UserID")))
        If Session("ShowTax2FieldforTE") = True Then
            TxtTax2.Visible = True
            lbl_tax2.Visible = True
        Else
            TxtTax2.Visible = False
            lbl_tax2.Visible = False
        End If
        Session("ShowTax3FieldforTE") = gf_GetSettings(Session("cnGlobal"), "SHOW_TAX3_FLD_TE", "False", True, UCase(Session("gs_UserID")))
        If Session("ShowTax3FieldforTE") = True Then
            TxtTax3.Visible = True
            lbl_tax3.Visible = True
        Else
            TxtTax3.Visible = False
            lbl_tax3.Visible = False
        End If

        ' Used by saveTimeEntry only when the user may not adjust the date. Entries older than
        ' DATE_ENT_OLDER days, or more than DATE_ENT_GREATER days ahead, are refused.
        Session("DATE_ENT_OLDER") = gf_GetSettings(Session("cnGlobal"), "FRMTIMECARD_TEDATELIMIT", "365", False, "")
        Session("DATE_ENT_GREATER") = gf_GetSettings(Session("cnGlobal"), "FRMTIMECARD_TEDATELIMITFORWARD", "365", False, "")
        Session("MinTimeIncrement") = gf_GetSettings(Session("cnGlobal"), "FRMTIMECARD_TIMEINCR", "0.25", False, "")
        ' Converted from US number format with gf_ConvertUSNumToGlobalDecimal, as every other
        ' numeric field on the page is.
        Session("MinTimeIncrement") = gf_ConvertUSNumToGlobalDecimal(Session("MinTimeIncrement"))
        txtMinTimeIncrement.Text = Session("MinTimeIncrement")
    End Sub

#End Region

#Region "lnkClear_Click"
    ''' <summary>
    ''' Shares fp_Clear with the image button btnClear.
    ''' </summary>
    Private Sub lnkClear_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkClear.Click
        fp_Clear()
    End Sub

#End Region

#Region "fp_Clear"
    ''' <summary>
    ''' Resets the timer form for a new run. On Error Resume Next lets each later reset still happen
    ''' if one assignment fails. The log controls are re-enabled only as far as giTimerAllowLog
    ''' permits, while start and stop are enabled unconditionally.
    ''' </summary>
    Private Sub fp_Clear()
        On Error Resume Next
        chkXtra.Checked = 0
        chkOT.Checked = 0
        chkRem.Checked = 0
        txtTEMemo.Text = ""
        txtBhrs.Text = ""
        btnLog.Enabled = Session("giTimerAllowLog")
        lnkLog.Enabled = Session("giTimerAllowLog")
        cmdStart.Enabled = True
        cmdStop.Enabled = True
        lnkStop.Enabled = True
        ' Zero hours and a 00:00:00 clock. saveTimeEntry reads txtTime, and it reads the clock
        ' label when the hours-only setting is on.
        txtTime.Text = 0
        chkFlag1.Checked = 0
        chkFlag2.Checked = 0
        chkFlag3.Checked = 0
        time.Text = "00:00:00"
    End Sub
#End Region

#Region "lnkLog_Click"
    ''' <summary>
    ''' Shares fp_LogTime with the image button btnLog.
    ''' </summary>
    Private Sub lnkLog_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkLog.Click
        fp_LogTime()
    End Sub
#End Region

#Region "fp_LogTime"

    ''' <summary>
    ''' Checks the date, then builds a time entry object from the form, settings and single-row
    ''' lookups of the activity, employee and project, and inserts it; the outcome is shown in
    ''' lblStatus. fp_LogTime must run first, because it enforces the required-field, sign,
    ''' zero-hour and compliance rules that this function does not repeat.
    ''' </summary>
    Private Function saveTimeEntry() As Boolean
        Dim lb_NegEntryAllowed, lb_ZeroEntryAllowed As Boolean
        Dim li_DateDiff As Integer
        Dim ls_TEDate As String = ""
        ls_TEDate = gf_ConvertDateToString(ddDay.SelectedValue, ddMonth.SelectedValue, ddYear.SelectedValue)
        ' A date on or before the closing date in session is refused before any other check or
        ' setting lookup.
        If CDate(ls_TEDate) <= Session("gs_ClosingDate") Then
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(WebiTimer), "Alert Message", "<script language=Javascript> alert('Time Entry with date prior to the closing date is not permitted.'); </script>")
            Return False
        End If
        Dim li_all As Integer
        Dim li_DaysOlder As Integer
        Dim li_DaysGreater As Integer
        Dim ls_Msg, ls_Msg2 As String
        Dim DTSplitString As Object
        Dim lo_TimeEntry As WebSuite.BQWS_TimeEntry.TimeEntry
        Dim li_tfrom, li_tto As Integer
        Dim LastTimeSlot As String
        Dim pint_TEapproved As Integer
        ' Days from the entry date to today: positive for a past entry, negative for a future one.
        ' An entry dated 10 days ago gives 10 and passes a 365-day limit, and one 400 days ago is
        ' refused. An entry 30 days ahead gives -30, which is compared as 30 against the forward
        ' limit.
        li_DateDiff = DateDiff(DateInterval.Day, CDate(ls_TEDate), CDate(Now.ToShortDateString))
        ' The window applies only when timer security forbids date adjustment; users with that
        ' right can log any date after the closing date.
        If Session("giTimerAllowAdjustDate") = False Then
            li_DaysOlder = CInt(Session("DATE_ENT_OLDER"))
            li_DaysGreater = CInt(Session("DATE_ENT_GREATER"))
            Select Case li_DateDiff
                Case Is = 0
                'do nothing
                Case Is > 0
                    If li_DateDiff <= li_DaysOlder Then
                        ' do nothing
                    Else
                        ' The \n inside the JavaScript string literal becomes a line break in the
                        ' alert.
                        ls_Msg = "Your security settings restrict you from recording a time entry \n"
                        ls_Msg = ls_Msg & "that is more than " & CStr(li_DaysOlder) & " days old."
                        Me.Page.ClientScript.RegisterStartupScript(GetType(WebiTimer), "Alert1Message", "<script language=Javascript>alert('" & ls_Msg & "') </script>")
                        Return False
                    End If
                Case Is < 0
                    If -li_DateDiff <= li_DaysGreater Then
                        ' do nothing
                    Else
                        ls_Msg2 = "Your security settings restrict you from recording a time entry \n"
                        ls_Msg2 = ls_Msg2 & "that is more than " & CStr(li_DaysGreater) & " days in advance."
                        Me.Page.ClientScript.RegisterStartupScript(GetType(WebiTimer), "Alert1Message", "<script language=Javascript>alert('" & ls_Msg2 & "') </script>")
                        Return False
                    End If
            End Select
        End If

        Dim ls_Act As String = txtActivity.Text

        ' Activity IDs for vacation, sick, holiday and comp time come from settings, defaulting to
        ' GEN:VAC, GEN:SICK, GEN:HOL and GEN:COMP.
        Session("gs_DefaultGENVAC") = gf_GetSettings(Session("cnGlobal"), "ACTIVITY_VAC", "GEN:VAC", False, "")
        Session("gs_DefaultGENSICK") = gf_GetSettings(Session("cnGlobal"), "ACTIVITY_SICK", "GEN:SICK", False, "")
        Session("gs_DefaultGENHOL") = gf_GetSettings(Session("cnGlobal"), "ACTIVITY_HOL", "GEN:HOL", False, "")
        Session("gs_DefaultGENCOMP") = gf_GetSettings(Session("cnGlobal"), "ACTIVITY_COMP", "GEN:COMP", False, "")
        ' The exemption holds only when all three conditions are met: the typed activity matches
        ' one of those four IDs, overtime is ticked, and the session flag is True. Otherwise both
        ' the field and the session key become False, and the entry object receives the session
        ' value below.
        If (ls_Act = Session("gs_DefaultGENVAC") Or ls_Act = Session("gs_DefaultGENSICK") Or ls_Act = Session("gs_DefaultGENHOL") Or ls_Act = Session("gs_DefaultGENCOMP")) And chkOT.Checked = True And Session("IGNORE_OTRatesFor_COMP_VAC_SICK_HOL") = True Then
            Session("IGNORE_OTRatesFor_COMP_VAC_SICK_HOL") = True
            IGNORE_OTRatesFor_COMP_VAC_SICK_HOL = True
        Else
            IGNORE_OTRatesFor_COMP_VAC_SICK_HOL = False
            Session("IGNORE_OTRatesFor_COMP_VAC_SICK_HOL") = False
        End If
        ' Same provider rule as in Page_Load.
        If Session("gs_DataProvider").ToString.ToUpper.Equals("JET") Then
            lo_TimeEntry = New WebSuite.BQWS_TimeEntry.TimeEntry(Session("cnGlobal"), WebSuite.BQENUMS.BQWS_DataBaseType.MSAccess)
        Else
            lo_TimeEntry = New WebSuite.BQWS_TimeEntry.TimeEntry(Session("cnGlobal"), WebSuite.BQENUMS.BQWS_DataBaseType.SQL)
        End If
        lo_TimeEntry.AllowOverTime = Session("gi_TEAllow_OT")
        lo_TimeEntry.EvaluateTEBillableOnly = fb_EvaluateTEBillableOnly 'Added two user Global settings so that when checked time entry hours are recorded as per their current billable/ NonBillable status, instead of the selected time entry screen hours
        ' Each lookup doubles single quotes in the typed ID before embedding it in the SQL text.
        ' These three tables supply the billable status, memo text, accounts and memo rule used
        ' below.
        lo_TimeEntry.ActivityTable = gf_GetDataTable(Session("cnGlobal"), "SELECT * FROM Activity WHERE ActivityID='" & txtActivity.Text.Replace("'", "''") & "'", 0, 10, 10, False)
        lo_TimeEntry.EmployeeTable = gf_GetDataTable(Session("cnGlobal"), "SELECT * FROM Employee WHERE EmployeeID='" & txtempproj2.Text.Replace("'", "''") & "'", 0, 10, 10, False)
        lo_TimeEntry.ProjectTable = gf_GetDataTable(Session("cnGlobal"), "SELECT * FROM Project WHERE ProjectID='" & txtempProj.Text.Replace("'", "''") & "'", 0, 10, 10, False)
        ' The description is set only when the user may edit it, and is cut to its first 100
        ' characters, so a 130-character text keeps characters 1 to 100.
        If Session("gi_TEAllowDescriptionEdit") = True Then
            If txtTEDescription.Text <> String.Empty AndAlso txtTEDescription.Text.Length > 100 Then
                txtTEDescription.Text = txtTEDescription.Text.Substring(0, 100)
            End If
            lo_TimeEntry.Description = txtTEDescription.Text
        End If
        lo_TimeEntry.GeneralTimeEntry = New WebSuite.BQWS_TimeEntry.GeneralTimeEntry(Session("cnGlobal"))
        lo_TimeEntry.GetCorrectRates = New WebSuite.DORVEDOR_TimeEntry.RatesForTimeEntry(Session("cnGlobal"))

        lo_TimeEntry.IsOverTime = chkOT.Checked
        lo_TimeEntry.ExtraWork = chkXtra.Checked

        ' With the billable box disabled by security, billable status comes from the activity's
        ' ActivityBillable column; if no activity row is found, Billable is left unset.
        If chkBillable.Enabled = False Then
            If lo_TimeEntry.ActivityTable IsNot Nothing AndAlso lo_TimeEntry.ActivityTable.Rows.Count > 0 Then lo_TimeEntry.Billable = lo_TimeEntry.ActivityTable.Rows(0).Item("ActivityBillable")
        Else
            lo_TimeEntry.Billable = chkBillable.Checked
        End If

        ' A typed tax is converted. A hidden tax field sends 0, and a shown but blank field sends
        ' the fixed value 1234567890 instead; the same rule repeats for all three taxes.
        If TxtTax1.Text <> "" Then
            lo_TimeEntry.Tax1 = gf_ConvertUSNumToGlobalDecimal(TxtTax1.Text)
        Else
            If Session("ShowTax1FieldforTE") = False Then
                lo_TimeEntry.Tax1 = 0
            Else
                lo_TimeEntry.Tax1 = 1234567890
            End If
        End If
        If TxtTax2.Text <> "" Then
            lo_TimeEntry.Tax2 = gf_ConvertUSNumToGlobalDecimal(TxtTax2.Text)
        Else
            If Session("ShowTax2FieldforTE") = False Then
                lo_TimeEntry.Tax2 = 0
            Else
                lo_TimeEntry.Tax2 = 1234567890
            End If
        End If
        If TxtTax3.Text <> "" Then
            lo_TimeEntry.Tax3 = gf_ConvertUSNumToGlobalDecimal(TxtTax3.Text)
        Else
            If Session("ShowTax3FieldforTE") = False Then
                lo_TimeEntry.Tax3 = 0
            Else
                lo_TimeEntry.Tax3 = 1234567890
            End If
        End If

        li_tfrom = gf_TimeSlotValue(txtStartTime.Text.Trim, Session("MinTimeIncrement"))
        li_tto = gf_TimeSlotValue(Now.ToLongTimeString, Session("MinTimeIncrement"))

        ' The start time joins today's date with the typed start time; the stop time is the
        ' current time of day.
        lo_TimeEntry.StartTime = CStr((Now.ToShortDateString & " " & txtStartTime.Text.Trim)).ToString
        lo_TimeEntry.StopTime = Now.ToLongTimeString
        If txtBR.Text <> "" Then lo_TimeEntry.BillRate = gf_ConvertUSNumToGlobalDecimal(txtBR.Text)
        If txtCR.Text <> "" Then lo_TimeEntry.CostRate = gf_ConvertUSNumToGlobalDecimal(txtCR.Text)
        lo_TimeEntry.IGNORE_OTRatesFor_COMP_VAC_SICK_HOL = Session("IGNORE_OTRatesFor_COMP_VAC_SICK_HOL")

        ' Actual hours come from txtTime. Billed hours come from txtBhrs only when its checkbox is
        ' ticked and the box is not blank, so ticking it but leaving it empty bills the timer
        ' hours.
        lo_TimeEntry.aHours = gf_ConvertUSNumToGlobalDecimal(txtTime.Text)
        If chkBhrs.Checked = True Then lo_TimeEntry.TEHours = gf_ConvertUSNumToGlobalDecimal(IIf(txtBhrs.Text = "", txtTime.Text, txtBhrs.Text)) Else lo_TimeEntry.TEHours = gf_ConvertUSNumToGlobalDecimal(txtTime.Text)
        ' Repeats the 0.25-hour fallback so the entry never receives a blank increment.
        If Session("MinTimeIncrement") = "" Then Session("MinTimeIncrement") = "0.25"
        Session("MinTimeIncrement") = gf_ConvertUSNumToGlobalDecimal(Session("MinTimeIncrement"))
        lo_TimeEntry.MinimumTimeIncrement = Session("MinTimeIncrement")
        Dim ls_Temp As String = ""
        ' A non-numeric setting counts as 0. When the setting is nonzero, actual hours are
        ' recomputed from the clock label instead of txtTime: "01:45:30" gives 1 + 45/60 = 1.75,
        ' formatted to two decimals, and seconds are ignored. The flag itself is passed as the
        ' string "True" or "False".
        ls_Temp = gf_GetSettings(Session("cnGlobal"), "FRMTIMECARD_B_HOURS_ONLY", 0, False, "")
        If Not IsNumeric(ls_Temp) Then ls_Temp = 0
        If CInt(ls_Temp) = 0 Then
            lo_TimeEntry.EvaluateApplyToBHoursOnly = CStr(False)
        Else
            lo_TimeEntry.EvaluateApplyToBHoursOnly = CStr(True)
            Dim DTHrs As Object
            ' Hours come from the first two characters and minutes from the two after the first
            ' colon, so the label must be in HH:MM:SS form.
            DTHrs = Val(Left(time.Text, 2)) 'get Hours value before ":"
            Dim x2 As Short
            x2 = InStr(1, time.Text, ":")
            DTSplitString = Val(Mid(time.Text, x2 + 1, 2)) 'Get Minutes After ":"
            DTSplitString = DTSplitString / 60
            DTHrs = CDbl(DTHrs) + CDbl(DTSplitString)
            lo_TimeEntry.aHours = FormatNumber(DTHrs, 2)
        End If
        lo_TimeEntry.ApprovedBy = UCase(Session("gs_UserID"))
        lo_TimeEntry.TEDate = ls_TEDate
        lo_TimeEntry.Memo = txtTEMemo.Text
        Dim MemoRequired As Integer
        ' Takes the MAX over the project's rows. Appending "" turns DBNull into an empty string,
        ' which Val reads as 0, so a project with no value does not require a memo.
        MemoRequired = Val(lo_TimeEntry.ProjectTable.Compute("MAX(TEMemoRequired)", "ProjectID='" & txtempProj.Text.Replace("'", "''") & "'") & "")
        If MemoRequired Then
            ' A blank memo on a memo-required project is filled from the activity's AC_Memo,
            ' converted from RTF to text; the save is refused only when the activity has no memo
            ' either.
            If txtTEMemo.Text.Trim() = "" Then
                If lo_TimeEntry.ActivityTable IsNot Nothing AndAlso lo_TimeEntry.ActivityTable.Rows.Count > 0 AndAlso lo_TimeEntry.ActivityTable.Rows(0).Item("AC_Memo") & "" <> "" Then
                    txtTEMemo.Text = CRTF2Text(lo_TimeEntry.ActivityTable.Rows(0).Item("AC_Memo").ToString)
                Else
                    Alert.Show("Memo is a required field.", "alert")
                    Return False
                End If
            End If
        End If
        ' The 2 new B.Q. Front-End switches will be honored at this point in the Time Entry process.
        If Not CBool(gf_GetSettings(Session("cnGlobal"), "FRMTIMECARDMEMO_MEMOONJOURNAL", "0", False, "")) Then
            lo_TimeEntry.ShowMemoOnJournal = False
        Else
            lo_TimeEntry.ShowMemoOnJournal = True
        End If
        If Not CBool(gf_GetSettings(Session("cnGlobal"), "FRMTIMECARDMEMO_MEMOONINVOICES", "-1", False, "")) Then
            lo_TimeEntry.ShowMemoOnInvoice = False
        Else
            lo_TimeEntry.ShowMemoOnInvoice = True
        End If
        If chkFlag1.Checked = True Then
            lo_TimeEntry.Flag1 = True
        Else
            lo_TimeEntry.Flag1 = 0
        End If
        If chkFlag2.Checked = True Then
            lo_TimeEntry.Flag2 = True
        Else
            lo_TimeEntry.Flag2 = False
        End If
        If chkFlag3.Checked = True Then
            lo_TimeEntry.Flag3 = True
        Else
            lo_TimeEntry.Flag3 = False
        End If
        ' Accounts and the Other1 to Other3 fields come from the activity row; appending "" turns
        ' DBNull columns into empty strings.
        If Not lo_TimeEntry.ActivityTable Is Nothing Then
            If lo_TimeEntry.ActivityTable.Rows.Count > 0 Then
                lo_TimeEntry.TEIncomeAccountID = lo_TimeEntry.ActivityTable.Rows(0).Item("IncomeAccountID") & ""
                lo_TimeEntry.TEExpenseAccountID = lo_TimeEntry.ActivityTable.Rows(0).Item("ExpenseAccountID") & ""
                lo_TimeEntry.Other1 = lo_TimeEntry.ActivityTable.Rows(0).Item("Other1") & ""
                lo_TimeEntry.Other2 = lo_TimeEntry.ActivityTable.Rows(0).Item("Other2") & ""
                lo_TimeEntry.Other3 = lo_TimeEntry.ActivityTable.Rows(0).Item("Other3") & ""
            End If
        End If
        ' Classification is found in two steps: first from project, activity and employee, then
        ' that result is passed with project and employee to gf_GetClassification, whose return
        ' replaces it.
        lo_TimeEntry.TEClassification = gf_CheckSFSClassification(txtempProj.Text.Trim, txtActivity.Text.Trim, txtempproj2.Text.Trim)
        lo_TimeEntry.TEClassification = gf_GetClassification(lo_TimeEntry.TEClassification, txtempProj.Text.Trim, txtempproj2.Text.Trim)
        ' The status label shows the entry object's ReturnMessage either way; on success the hours
        ' and clock are reset so the next run starts from zero.
        pint_TEapproved = lo_TimeEntry.InsertTimeEntry()
        If pint_TEapproved = True Then
            lblStatus.Text = "Status: " & lo_TimeEntry.ReturnMessage
            txtTime.Text = 0
            time.Text = "00:00:00"
        Else
            lblStatus.Text = "Status: " & lo_TimeEntry.ReturnMessage
        End If

    End Function

    ''' <summary>
    ''' Inserts or updates a row in BQSTable keyed by "BQWS2009_", the upper-cased user ID, "_" and
    ''' the upper-cased parameter name, so user "user1" and parameter "width" give
    ''' BQWS2009_USER1_WIDTH. A count query chooses between UPDATE and INSERT. A value that is empty
    ''' after gf_CleanString trims it is stored as NULL. Both statements run on the session
    ''' connection.
    ''' </summary>
    Public Sub gf_WriteSettings(ByRef pcnGlobal As OleDb.OleDbConnection, ByVal UserID As String, ByVal ParamName As String, ByVal pValue As String) '06/06/2008 gf_WriteSettings changes
        Dim ls_SQLStatement As String = String.Empty
        Dim li_count As Long = 0
        Dim ls_ParamName As String = String.Empty
        Dim lcmd_Update As OleDbCommand
        ls_ParamName = "BQWS2009_" & UserID.ToUpper & "_" & ParamName.ToUpper
        ls_ParamName = ls_ParamName.Replace("'", "''")
        ls_SQLStatement = "SELECT Count(ParamName) FROM BQSTable" & " WHERE ParamName = '" & ls_ParamName & "';"
        lcmd_Update = New OleDbCommand(ls_SQLStatement, Session("cnGlobal"))
        ' On Error GoTo 0 turns off any unstructured handler, so a failing count or write raises
        ' to the caller.
        On Error GoTo 0
        li_count = CLng(lcmd_Update.ExecuteScalar)
        ' The same command object is reused for the write by swapping its CommandText after the
        ' count.
        lcmd_Update.Cancel()
        Err.Clear()
        pValue = gf_CleanString(pValue)
        If li_count > 0 Then
            If pValue <> "" Then
                ls_SQLStatement = "UPDATE BQSTable SET ParamValue ='" & _
                                                pValue & "' WHERE ParamName = '" & ls_ParamName & "'"
            Else
                ls_SQLStatement = "UPDATE BQSTable SET ParamValue = NULL WHERE ParamName = '" & ls_ParamName & "'"
            End If
        Else
            If pValue <> "" Then
                ls_SQLStatement = "INSERT INTO BQSTable (ParamValue ,ParamName) VALUES ('" & pValue & "','" & ls_ParamName & "')"
            Else
                ls_SQLStatement = "INSERT INTO BQSTable (ParamValue ,ParamName) VALUES ( NULL ,'" & ls_ParamName & "')"
            End If
        End If
        lcmd_Update.CommandText = ls_SQLStatement
        lcmd_Update.ExecuteNonQuery()
        lcmd_Update = Nothing
    End Sub

    ''' <summary>
    ''' Trims the input and doubles each single quote so the result can sit inside a single-quoted
    ''' SQL literal; " it's " becomes "it''s". An empty or all-space input returns an empty string.
    ''' </summary>
    Function gf_CleanString(ByVal sInput As String) As String

        Dim sTemp As String            'Temporary working string to hold characters
        Dim x As Integer               'For loop counter for parsing data

        sTemp = String.Empty

        sInput = Trim$(sInput)
        For x = 1 To Len(Trim$(sInput)) Step 1
            'Update the sTemp string with the cleaned data by:
            'Changing single ' to a double '' for SQL insert statement purposes
            If Mid$(sInput, x, 1) = "'" Then
                sTemp = sTemp & "''"
            Else
                sTemp = sTemp & Mid$(sInput, x, 1)

            End If
        Next x

        gf_CleanString = sTemp
    End Function

    ''' <summary>
    ''' Image-button twin of lnkClear_Click.
    ''' </summary>
    Private Sub btnClear_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnClear.Click
        fp_Clear()
    End Sub

    Private Sub btnLog_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnLog.Click
        fp_LogTime()
    End Sub
#End Region

#Region "fp_SetSecurity"
    ''' <summary>
    ''' Applies the loaded session rights to controls, but only when gb_SecurityOn is True; with
    ''' security off the controls keep their markup state. It relies on both security readers having
    ''' filled the session flags first.
    ''' </summary>
    Private Sub fp_SetSecurity()
        ' check to make sure security if on
        If Session("gb_SecurityOn") = True Then
            ' how do they see billing information
            If Session("giTimerAllowBillCol") = False Then
                chkBillable.Enabled = False
            Else
                chkBillable.Enabled = True
            End If
            ' can they update  billable information
            If Session("giTimerAllowLog") = False Then
                btnLog.Enabled = False
                lnkLog.Enabled = False
                cmdStart.Enabled = False
                cmdStop.Enabled = False
            Else
                btnLog.Enabled = Session("giTimerAllowLog")
                lnkLog.Enabled = Session("giTimerAllowLog")
                cmdStart.Enabled = True
                cmdStop.Enabled = True

            End If
            ' Rate boxes and labels follow the time-card right to show billing and cost rates.
            If Session("gi_TEShowBill_CostRates") = False Then
                txtBR.Visible = False
                txtCR.Visible = False
                lbl_BR.Visible = False
                lbl_CR.Visible = False
            Else
                txtBR.Visible = True
                txtCR.Visible = True
                lbl_BR.Visible = True
                lbl_CR.Visible = True
            End If

            ' Same lock as the end of Page_Load, registered under the same script key.
            If Session("giTimerAllowAjust") = False Then
                txtTime.Attributes.Add("onkeypress", "javascript:return false;")
                txtTime.BackColor = System.Drawing.Color.AliceBlue

                Page.ClientScript.RegisterStartupScript(Me.GetType(), "code execute", "<script language=Javascript> " & _
                                                                                vbTab & "document.getElementById('lnk1').disabled=true; </script>")
            Else
                Page.ClientScript.RegisterStartupScript(Me.GetType(), "code execute", "<script language=Javascript> " & _
                                                                                vbTab & "document.getElementById('lnk1').disabled=false; </script>")

                txtTime.Attributes.Remove("onkeypress")

            End If

            ' With the multiple-timer right, both New controls open another timer page in a popup
            ' and return false so no postback happens; without it their handlers are removed and
            ' the controls disabled.
            If Session("giAllowMutipleTimer") = False Then
                btnNew.Enabled = False
                lnkNew.Enabled = False
                btnNew.Attributes.Remove("onclick")
                lnkNew.Attributes.Remove("onclick")
            Else
                btnNew.Enabled = True
                lnkNew.Enabled = True
                btnNew.Attributes.Add("onclick", "javascript:var Nwnd = window.open(" & "'../WbfrmMain.aspx?pageLink=TimeExpense/WbfrmTimer.aspx&currentTabStrip=ts_time&pagetitle=Timer&currentBtn=btntime&currentTabButton=tab_timer','','status=0,top=20,left=70,toolbar=0,width=1000,height=800,scrollbars=1,resizable=1');Nwnd.focus(); return false;")
                lnkNew.Attributes.Add("onclick", "javascript:var Nwnd = window.open(" & "'../WbfrmMain.aspx?pageLink=TimeExpense/WbfrmTimer.aspx&currentTabStrip=ts_time&pagetitle=Timer&currentBtn=btntime&currentTabButton=tab_timer','','status=0,top=20,left=70,toolbar=0,width=1000,height=800,scrollbars=1,resizable=1');Nwnd.focus(); return false;")
            End If
        End If
    End Sub
#End Region

#Region "btnClose_Click, lnkClose_Click"
    Private Sub btnClose_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnClose.Click
        Fp_NavigateToHome()
    End Sub

    ''' <summary>
    ''' Emits a client script that, at each interval, requests ../Reconnect.aspx as a 1x1 image to
    ''' keep the session alive. The interval is the session timeout in milliseconds less 30 seconds,
    ''' so a 20-minute timeout gives 20 x 60000 - 30000 = 1,170,000 ms. The counter allows four
    ''' pings: on the fifth call count equals max and no request is made.
    ''' </summary>
    Private Sub AddKeepAlive()
        Dim ri_RefreshTime As Integer
        ri_RefreshTime = Session.Timeout * 60000 - 30000

        Dim rs_JavaScrpt As String = String.Empty
        rs_JavaScrpt = " <script type='text/javascript'> " & vbNewLine _
        & " //Number of Reconnects " & vbNewLine _
        & " var count=0; " & _
        " //Maximum reconnects setting " & vbNewLine _
        & " var max = 5; " & vbNewLine _
        & " function Reconnect(){ " & vbNewLine _
        & " count++; " & vbNewLine _
        & " if (count < max) " & vbNewLine _
        & " { " & vbNewLine _
        & " window.status = 'Link to Server Refreshed ' + count.toString() + ' time(s)' ; " & vbNewLine _
        & " var img = new Image(1,1); " & vbNewLine _
        & " img.src = '../Reconnect.aspx'; " & vbNewLine _
        & " } " & vbNewLine _
        & " } " & vbNewLine _
        & " window.setInterval(""Reconnect()""," & ri_RefreshTime.ToString() & "); " & vbNewLine _
        & " //Set to length required " & vbNewLine _
        & " </script>"
        Page.ClientScript.RegisterClientScriptBlock(GetType(WebiTimer), "Reconnect", rs_JavaScrpt)
    End Sub
#End Region

#Region "fp_ControlAttributes"
    ''' <summary>
    ''' Wires client handlers for the date links, list lookup on the three ID boxes, time and rate
    ''' validation, stopwatch start and stop, and list-button hover images.
    ''' </summary>
    Private Sub fp_ControlAttributes()
        lnkToday.Attributes.Add("href", "javascript:ChangeDate2('ddDay','ddMonth','ddYear','today');")
        lnkNextDay.Attributes.Add("href", "javascript:ChangeDate2('ddDay','ddMonth','ddYear','next');")
        lnkPreviousDay.Attributes.Add("href", "javascript:ChangeDate2('ddDay','ddMonth','ddYear','previous');")

        ' Each ID box calls GetItemsTimer on key up and hides the shared lstMatch list on blur;
        ' browser autocomplete is turned off on all three.
        txtActivity.Attributes.Add("onkeyup", "javascript:GetItemsTimer(this,event);")
        txtActivity.Attributes.Add("autocomplete", "off")
        'Call Javascript function to hide list box onblur if it is not clicked
        txtActivity.Attributes.Add("onblur", "javascript:hideTimerListbox('lstMatch','txtActivity');")

        txtempProj.Attributes.Add("onkeyup", "javascript:GetItemsTimer(this,event);")
        txtempProj.Attributes.Add("autocomplete", "off")
        'Call Javascript function to hide list box onblur if it is not clicked
        txtempProj.Attributes.Add("onblur", "javascript:hideTimerListbox('lstMatch','txtempProj');")

        txtempproj2.Attributes.Add("onkeyup", "javascript:GetItemsTimer(this,event);")
        txtempproj2.Attributes.Add("autocomplete", "off")
        'Call Javascript function to hide list box onblur if it is not clicked
        txtempproj2.Attributes.Add("onblur", "javascript:hideTimerListbox('lstMatch','txtempproj2');")

        chkBhrs.Attributes.Add("onclick", "javascript:onClickBhrs();")

        btnHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/timer.htm','false');return false;")
        lnkHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/timer.htm','false');return false;")

        ddDay.Attributes.Add("onchange", "javascript:validateDates2('ddDay','ddMonth','ddYear');calDate();")
        ddMonth.Attributes.Add("onchange", "javascript:validateDates2('ddDay','ddMonth','ddYear');calDate();")
        ddYear.Attributes.Add("onchange", "javascript:validateDates2('ddDay','ddMonth','ddYear');calDate();")

        txtTime.Attributes.Add("onchange", "javascript:IsNumeric2(this);")

        ' The start and stop handlers return the stopwatch's result, so a false result cancels the
        ' button's postback.
        cmdStart.Attributes.Add("onclick", "javascript:return stopWatch.start();")
        lnkStart.Attributes.Add("onclick", "javascript:return stopWatch.start();")
        cmdStop.Attributes.Add("onclick", "javascript:return stopWatch.stop();")
        lnkStop.Attributes.Add("onclick", "javascript:return stopWatch.stop();")


        'validateNumbers() used while inputting rates and EnforceNumberOfGlobalDecimals() is used to convert decimal entry to global decimal
        txtBR.Attributes.Add("onblur", "javascript:validateNumbers(this);EnforceNumberOfGlobalDecimals(this,'Rate');")
        txtCR.Attributes.Add("onblur", "javascript:validateNumbers(this);EnforceNumberOfGlobalDecimals(this,'Rate');")
        txtBhrs.Attributes.Add("onblur", "javascript:CheckNumeric(this);")

        ' Tax handlers are attached only for visible tax fields, which is why fp_GetOtherSettings
        ' must run first.
        If Session("ShowTax1FieldforTE") = True Then
            'validateNumbers() used while inputting tax and RestorePreviousTax() is called so that if letter is typed in tax textbox, it is replaced by existing value in textbox
            TxtTax1.Attributes.Add("onfocus", "javascript:FocusedTEandEL(this);")
            TxtTax1.Attributes.Add("onblur", "javascript:validateNumbers(this);RestorePreviousTax(this);")
        End If
        If Session("ShowTax2FieldforTE") = True Then
            'validateNumbers() used while inputting tax and RestorePreviousTax() is called so that if letter is typed in tax textbox, it is replaced by existing value in textbox
            TxtTax2.Attributes.Add("onfocus", "javascript:FocusedTEandEL(this);")
            TxtTax2.Attributes.Add("onblur", "javascript:validateNumbers(this);RestorePreviousTax(this);")
        End If
        If Session("ShowTax3FieldforTE") = True Then
            'validateNumbers() used while inputting tax and RestorePreviousTax() is called so that if letter is typed in tax textbox, it is replaced by existing value in textbox
            TxtTax3.Attributes.Add("onfocus", "javascript:FocusedTEandEL(this);")
            TxtTax3.Attributes.Add("onblur", "javascript:validateNumbers(this);RestorePreviousTax(this);")
        End If

        'Update list images mouse events
        lstProject.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/ListGlow.gif');")
        lstProject.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/List.gif');")
        lstEmp.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/ListGlow.gif');")
        lstEmp.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/List.gif');")
        lstActivity.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/ListGlow.gif');")
        lstActivity.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/List.gif');")
        ' Typing into the project name is blocked; txtempProj_TextChanged fills it from the
        ' Project table.
        txtProjectName.Attributes.Add("onKeyDown", "javascript:return false;") 'Avoid the typing of the text
    End Sub
#End Region

#Region "fp_ControlStyleforMAC"
    ' if mac then show the timer in drop downs instead of using the probar
    Private Sub fp_ControlStyleforMAC()
        lbHrs.Style("visibility") = "hidden"
        lbMins.Style("visibility") = "hidden"
        lbSecs.Style("visibility") = "hidden"
        lblHrs.Style("visibility") = "hidden"
        lblMins.Style("visibility") = "hidden"
        lblSecs.Style("visibility") = "hidden"

    End Sub
#End Region

#Region "fp_GetTimerUserSecurity"
    ''' <summary>
    ''' Starts with every timer right True and returns at once for SUPERVISOR. For other users it
    ''' parses security mask 23 into a 12-slot byte array defaulting to 1. Only when gb_SecurityOn
    ''' is True does it turn off each right whose slot is 0. Slot 10 sets the self-editing flag in
    ''' ViewState rather than in session.
    ''' </summary>
    Private Function fp_GetTimerUserSecurity(ByVal UID As String) As Boolean

        Dim li_location As Short
        Dim ls_Mask As String = String.Empty
        Dim la_TimerSecurity() As Byte
        ReDim la_TimerSecurity(11)
        Dim li_Cnt As Short
        ' Set security back to false
        Session("giTimerAllowRun") = True
        Session("giTimerAllowLog") = True
        Session("giAllowMutipleTimer") = True
        Session("giTimerEmpData") = True
        Session("giTimerAllowBillCol") = True
        Session("giTimerAllowAjust") = True
        Session("giTimerAllowAdjustDate") = True
        Session("giTimerHideBHrs") = True
        Session("giTimer_SkipEmployeeControl") = True
        Session("giTimer_ApplyPConEC") = True
        ViewState("giTimer_SelfEditingOnly") = True


        'check if they are supervisor if so give them all rights
        If Session("gs_UserID").ToUpper = "SUPERVISOR" Then Exit Function

        For li_Cnt = 0 To la_TimerSecurity.Length - 1
            la_TimerSecurity(li_Cnt) = "1"
        Next


        'get the timecard security mask
        ls_Mask = gf_GetSecuritySettings(23, UID, Session("cnGlobal"), True, False)
        'Convert Null entries (24s) to 1 entries
        ls_Mask = ls_Mask.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
        ' A leading pipe means the mask is wrapped on both sides; Mid drops the first and last
        ' characters, so "|1|0|1|" becomes "1|0|1".
        If Left(ls_Mask, 1) = "|" Then
            ls_Mask = Mid(ls_Mask, 2, ls_Mask.Length - 2)
        End If
        ' Every second character is a flag digit, so li_Cnt 0, 2 and 4 fill slots 0, 1 and 2; from
        ' "1|0|1" slot 1 becomes 0. Each slot is first reset to 1, then overwritten by its digit.
        ' A non-digit leaves 1, and indexes past the array end are swallowed by the Catch blocks.
        For li_Cnt = 0 To Len(Trim(ls_Mask)) - 1 Step 2
            Try
                la_TimerSecurity(li_location) = "1"
            Catch ex As Exception
                'do nothing
            End Try

            Try
                la_TimerSecurity(li_location) = Convert.ToByte(ls_Mask.Substring(li_Cnt, 1))
            Catch ex As Exception
                'leave as whatever it is ---

            End Try

            li_location = CType(li_location + 1, Short)
        Next
        ' 0 = Allow to use timer tool
        ' 1 = Allow to log time
        ' 2 = Allow multiple timers to run
        ' 3 = Employee data only
        ' 4 = Allow The ability for them to see and change billable time
        ' 5 = Allow the ability to adjust TIME ON TIMER.
        ' 6 = Allow the ability to adjust DATE on time log
        ' 7 = Hide billable hours
        ' 8 = Skip Employee Control
        ' 9 = Apply Project Control on Employee Control
        ' 10 =  Self Edit Only
        If Session("gb_SecurityOn") = True Then
            If la_TimerSecurity(0) = 0 Then Session("giTimerAllowRun") = False

            If la_TimerSecurity(1) = 0 Then Session("giTimerAllowLog") = False

            If la_TimerSecurity(2) = 0 Then Session("giAllowMutipleTimer") = False

            If la_TimerSecurity(3) = 0 Then Session("giTimerEmpData") = False

            If la_TimerSecurity(4) = 0 Then Session("giTimerAllowBillCol") = False

            If la_TimerSecurity(5) = 0 Then Session("giTimerAllowAjust") = False

            If la_TimerSecurity(6) = 0 Then Session("giTimerAllowAdjustDate") = False

            If la_TimerSecurity(7) = 0 Then Session("giTimerHideBHrs") = False

            '****** Check For the number of users on the licence *****
            If TimeLockRegLic.gvi_NumOfPaidUsers < 5 Then
                Session("giTimer_SkipEmployeeControl") = True
            Else
                Session("giTimer_SkipEmployeeControl") = CBool(la_TimerSecurity(8))
            End If

            If la_TimerSecurity(9) = 0 Then Session("giTimer_ApplyPConEC") = False

            If la_TimerSecurity(10) = 0 Then ViewState("giTimer_SelfEditingOnly") = False
            ' Losing the run right ends the response here, before Page_Load continues.
            If Session("giTimerAllowRun") = False Then

                Response.Write(gs_SecurityPermissionMessage)
                Response.End()
            End If
        End If
    End Function
#End Region


    Private Sub lnkClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkClose.Click
        Fp_NavigateToHome()
    End Sub

    ''' <summary>
    ''' Drops the shared timer session keys only when neither IS_FRMTC1_LOADED nor IS_FRMTC2_LOADED
    ''' is set. It removes this page's own load marker in every case, then calls the client
    ''' LogoutNavigator function.
    ''' </summary>
    Private Sub Fp_NavigateToHome()
        If Session("IS_FRMTC1_LOADED") Is Nothing And Session("IS_FRMTC2_LOADED") Is Nothing Then
            Session.Remove("IGNORE_OTRatesFor_COMP_VAC_SICK_HOL")
            Session.Remove("txtBeep")
            Session.Remove("txttime")
            Session.Remove("gs_DefaultGENVAC")
            Session.Remove("gs_DefaultGENHOL")
            Session.Remove("gs_DefaultGENCOMP")
            Session.Remove("gs_DefaultGENSICK")
        End If

        Session.Remove("IS_FRMTIMER_LOADED")
        Me.Page.ClientScript.RegisterClientScriptBlock(GetType(WebiTimer), "Close Window", "<script language=Javascript> LogoutNavigator();</script>")
    End Sub

#Region "EmployeID_Project_ActivityChanged"

    ''' <summary>
    ''' Fires for both a project change and the filter checkbox. Unlike Page_Load, it feeds the
    ''' helper the textbox employee and project and sets project control from UseProjectCtrl,
    ''' recomputed when a project is typed. It then reloads all three session lookup tables.
    ''' </summary>
    Protected Sub txtempProj_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtempProj.TextChanged, chkFilters.CheckedChanged
        obj_GetDataTable.CurrentEmployeeID = txtempproj2.Text
        obj_GetDataTable.CurrentProjectID = txtempProj.Text
        obj_GetDataTable.CurrentUserLoggedIn = Session("gs_UserID")
        obj_GetDataTable.EmpFilter = Session("gs_EmpFilter")
        obj_GetDataTable.FiltersONOFF = chkFilters.Checked
        obj_GetDataTable.ProjectFieldNames = "ProjectID + ' |. ' + ProjectName"
        If Session("MaximumRecords") IsNot Nothing Then
            obj_GetDataTable.MaximumRecords = CInt(Session("MaximumRecords"))
        Else
            obj_GetDataTable.MaximumRecords = 1000
        End If
        obj_GetDataTable.ProjectControl = True

        If (txtempProj.Text <> "") Then
            Session("UseProjectCtrl") = gf_IsProjectControlON(txtempProj.Text.Trim, Session("cnGlobal"))
        End If
        obj_GetDataTable.ProjectControl = Session("UseProjectCtrl")
        obj_GetDataTable.SkipEmployeeControl = Session("giTimer_SkipEmployeeControl")
        obj_GetDataTable.GetAllEmployeeData = Session("giTimerEmpData")
        obj_GetDataTable.EmployeeManagerSecurity = False
        'Put below tables in session so that same search query for tables is not used twice for one table.
        Session("TimerEmpVenTableAJAX") = obj_GetDataTable.GetDataTable(WebSuite.BQENUMS.BQWS_TableName.EmpVen, WebSuite.BQENUMS.BQWS_Status.Active, WebSuite.BQENUMS.BQWS_CallingPage.TimeCardPage, "")
        Session("TimerProjectTableAJAX") = obj_GetDataTable.GetDataTable(WebSuite.BQENUMS.BQWS_TableName.Projects, WebSuite.BQENUMS.BQWS_Status.Active, WebSuite.BQENUMS.BQWS_CallingPage.TimeCardPage, "")
        Session("TimerActivityTableAJAX") = obj_GetDataTable.GetDataTable(WebSuite.BQENUMS.BQWS_TableName.Activities, WebSuite.BQENUMS.BQWS_Status.Active, WebSuite.BQENUMS.BQWS_CallingPage.TimeCardPage, "")
        txtempproj2.Focus()

        ' With project control on and exactly one employee row, that employee is filled in
        ' automatically by cutting the row at " |. ", so "E01 |. Name" becomes "E01"; the first
        ' column must contain that separator.
        If obj_GetDataTable.ProjectControl And Session("TimerEmpVenTableAJAX").Rows.Count = 1 Then
            txtempproj2.Text = Session("TimerEmpVenTableAJAX").Rows(0).Item(0).ToString()
            txtempproj2.Text = txtempproj2.Text.Substring(0, txtempproj2.Text.IndexOf(" |. "))
        ElseIf Session("giTimerEmpData") = False And Not (Session("gs_UserID").ToString.ToUpper = "SUPERVISOR") Then
            txtempproj2.Text = Session("gs_UserID").ToString.Trim()
        End If

        If txtempProj.Text.Trim <> "" Then
            ' The project name is fetched with single quotes in the ID doubled, keeping
            ' txtProjectName in step with the typed project.
            txtProjectName.Text = gf_ExecuteQueryScalar("SELECT ProjectName FROM Project WHERE ProjectID='" & txtempProj.Text.Trim.Replace("'", "''") & "';", Session("cnGlobal"))
        End If
        'Update the employee list attribute as it may not be updated when project is changed.
        lstEmp.Attributes.Add("onclick", "javascript:OpenCustomizedPage('frmList.aspx?frm=tmr&txtBx=2&ReqObj=1&EmpMNGR=False&TERUDNUrTEs=" & Session("giTimerEmpData") & "&cEID=" & txtempproj2.Text & "&CRul=" & True & "&cPID=" & txtempProj.Text & "&PC=" & Session("UseProjectCtrl") & "&reqtextbxName=txtempproj2&flts=" & chkFilters.Checked & "','List_Form','status=1,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0')")
    End Sub

    ''' <summary>
    ''' Runs after all event handlers, so it sees the final box values. For non-SUPERVISOR users
    ''' without the all-employee right, the employee box is forced to their own ID and disabled. It
    ''' then re-evaluates project control and rebuilds the three list-button scripts, escaping the
    ''' typed IDs with JavaScriptStringEncode because they sit inside a quoted script string.
    ''' </summary>
    Protected Sub Page_PreRender(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.PreRender
        If Session("gs_UserID") <> "" AndAlso Not Session("gs_UserID").ToString.ToUpper.Equals("SUPERVISOR") Then
            If Session("giTimerEmpData") = False Then
                txtempproj2.Text = Session("gs_UserID")
                txtempproj2.ReadOnly = True
                txtempproj2.Enabled = False
                txtempProj.ReadOnly = False
            End If
            ' Reset to True on each pass and recomputed only when a project is typed, so it holds
            ' a value before the list scripts read it.
            Session("UseProjectCtrl") = True
            If Session("UseProjectCtrl") IsNot Nothing Then
                If (txtempProj.Text <> "") Then
                    Session("UseProjectCtrl") = gf_IsProjectControlON(txtempProj.Text.Trim, Session("cnGlobal"))
                End If
                If Session("UseProjectCtrl") = True Then
                End If
            End If
        End If

        ' The three popups differ in ReqObj (0 for project, 1 for employee, blank for activity),
        ' in the target textbox name and in which security flags are appended; all carry the
        ' filter state and the project-control flag.
        lstProject.Attributes.Add("onclick", "javascript:OpenCustomizedPage('frmList.aspx?frm=tmr&txtBx=2&ReqObj=0&EmpMNGR=False&TERUDNUrTEs=" & Session("giTimerEmpData") & "&cEID=" & HttpUtility.JavaScriptStringEncode(txtempproj2.Text) & "&CRul=" & True & "&cPID=" & HttpUtility.JavaScriptStringEncode(txtempProj.Text) & "&PC=" & Session("UseProjectCtrl") & "&reqtextbxName=txtempProj" & "&flts=" & chkFilters.Checked & "&SkipEmployeeControl=" & Session("giTimer_SkipEmployeeControl") & "','List_Form','status=1,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');")
        lstEmp.Attributes.Add("onclick", "javascript:OpenCustomizedPage('frmList.aspx?frm=tmr&txtBx=2&ReqObj=1&EmpMNGR=False&TERUDNUrTEs=" & Session("giTimerEmpData") & "&cEID=" & HttpUtility.JavaScriptStringEncode(txtempproj2.Text) & "&CRul=" & True & "&cPID=" & HttpUtility.JavaScriptStringEncode(txtempProj.Text) & "&PC=" & Session("UseProjectCtrl") & "&reqtextbxName=txtempproj2&flts=" & chkFilters.Checked & "','List_Form','status=1,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');")
        lstActivity.Attributes.Add("onclick", "javascript:OpenCustomizedPage('frmList.aspx?frm=tmr&txtBx=3&ReqObj=&EmpMNGR=False&TERUDNUrTEs=" & Session("giTimerEmpData") & "&cEID=" & HttpUtility.JavaScriptStringEncode(txtempproj2.Text) & "&CRul=" & True & "&cPID=" & HttpUtility.JavaScriptStringEncode(txtempProj.Text) & "&PC=" & Session("UseProjectCtrl") & "&reqtextbxName=txtActivity&flts=" & chkFilters.Checked & "&SkipEmployeeControl=" & Session("giTimer_SkipEmployeeControl") & "&PConEcSecurity=" & Session("giTimer_ApplyPConEC") & "','List_Form','status=1,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');")

        ' The client variable is inverted: it is "false" when the user may log and "true" when
        ' logging is denied. Response.Write during PreRender sends this script ahead of the page's
        ' own markup.
        Response.Write("<script language=Javascript>var giTimerAllowLog = " & IIf(CBool(Session("giTimerAllowLog")), "false", "true") & ";</script>")
    End Sub

    ''' <summary>
    ''' Runs guards in order, and each failure stops the save with a message. A limited user's
    ''' employee is first forced to their own ID. Then all three IDs must be present, negative hours
    ''' are refused unless allowed, zero hours likewise, and in compliance mode only the logged-in
    ''' user's own ID may be logged.
    ''' </summary>
    Private Sub fp_LogTime()
        If Session("gs_UserID") <> "" AndAlso Not Session("gs_UserID").ToString.ToUpper.Equals("SUPERVISOR") Then
            If Session("giTimerEmpData") = False Then
                txtempproj2.Text = Session("gs_UserID")
            End If
        End If
        If txtActivity.Text.Trim.Equals(String.Empty) Or txtempProj.Text.Trim.Equals(String.Empty) Or txtempproj2.Text.Trim.Equals(String.Empty) Then
            lblStatus.Text = "<Font color = red> All Fields are Required.</font>"
            Exit Sub
        End If

        Dim lb_NegEntryAllowed, lb_ZeroEntryAllowed As Boolean
        ' Blank hours count as 0, so an empty box falls under the zero-hour rule.
        Dim ldbl_HoursActual As Double = IIf(txtTime.Text.Length > 0, gf_ConvertUSNumToGlobalDecimal(txtTime.Text), 0)

        ' Both settings default to "0", so negative and zero-hour entries are refused unless
        ' enabled; the zero check runs only when the negative check passes.
        lb_NegEntryAllowed = gf_GetSettings(Session("cnGlobal"), "FRMTIMECARD_ALLOW_NEGATIVE_ENTRY", "0", False, "")
        If lb_NegEntryAllowed = False And ldbl_HoursActual < 0 Then
            lblStatus.Text = "<Font color = red> Negative Time Entry Not Allowed.</font>"
            Exit Sub
        Else
            lb_ZeroEntryAllowed = gf_GetSettings(Session("cnGlobal"), "FRMTIMECARD_ALLOW_ZEROHOUR_ENTRY", "0", False, "")
            If lb_ZeroEntryAllowed = False AndAlso ldbl_HoursActual = 0 Then
                lblStatus.Text = "<Font color = red> Zero Hour Time Entry Not Allowed.</font>"
                Exit Sub
            End If
        End If

        ' In compliance mode a different employee ID is cleared and an alert shown instead of
        ' saving.
        If ViewState("DCAA_Compliant") = True And (Session("gs_UserID") <> txtempproj2.Text) Then
            lstEmp.Attributes.Remove("onclick")
            txtempproj2.Text = ""
            Alert.Show("DCAA Compliant setting is enabled in 'Global Setting' screen. You cannot log time", "alert")
            Exit Sub
        End If
        ' The return value is not used; saveTimeEntry reports through lblStatus and alerts.
        saveTimeEntry()
    End Sub


    ''' <summary>
    ''' Uses the same mask parsing as fp_GetTimerUserSecurity, first for mask 8 into a 39-slot
    ''' array, then for mask 31 into a 5-slot array for project control. SUPERVISOR returns before
    ''' either mask is read. With security off the time-card rights stay True, but the
    ''' project-control check at the end still applies.
    ''' </summary>
    Private Sub fp_GetTimeCardUserSecurity(ByVal UID As String)
        Dim li_location As Short
        Dim ls_Mask As String = ""
        Dim la_SFSTimeCardSecurity(), la_TimeCardSecurity(38) As Byte
        Dim li_Cnt As Short

        '**INITIALIZE SECURITY TO 1. THAT SETS ALL TO TRUE
        Session("giAllowToUseTC") = True
        Session("giTEAllowUpdate") = True
        Session("giTEAllowDelete") = True
        Session("giTEAllowAddNew") = True
        Session("giTERUDNUrTEs") = True
        Session("giAllowToApproveTEs") = True
        Session("giAllowBN_NB") = True
        Session("giTEAllowPrint") = True
        Session("giTEAdjustDateBeyondSystemSettings") = True
        Session("gi_TEAllowBilledEdit") = True
        Session("giTEAllowMemo") = True
        Session("gi_TEShowBill_CostRates") = True
        Session("gi_TEAllowPostedEdit") = True
        Session("gi_TEAllowDescriptionEdit") = True
        Session("gi_TEAllow_RUD_EmpMNGR") = True
        Session("gi_TEAllow_OT") = True
        Session("giTEAccesTopEval") = True
        Session("gi_TEAllowApproveOwnTime") = True
        Session("gi_ShowSubmitOptionsWhenSubmittingTime") = True
        Session("giTE_SkipEmployeeControl") = True

        '***** CHECK IF THE USER LOGGED IN IS THE SUPERVISOR
        If Session("gs_UserID").ToUpper = "SUPERVISOR" Then Exit Sub

        '*****IT IS NOT THE SUPERVISOR, PULL IN SECURITY FOR USER
        '*****INITIALIZE LOCAL TIME CARD ARRAY***********
        For li_Cnt = 0 To la_TimeCardSecurity.Length - 1
            la_TimeCardSecurity(li_Cnt) = "1"
        Next

        ' get the time card security mask
        ls_Mask = gf_GetSecuritySettings(8, UID, Session("cnGlobal"), True, False)
        'Convert Null entries (24s) to 1 entries
        ls_Mask = ls_Mask.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")

        If Left(ls_Mask, 1) = "|" Then
            ls_Mask = Mid(ls_Mask, 2, ls_Mask.Length - 2)
        End If

        For li_Cnt = 0 To Len(Trim(ls_Mask)) - 1 Step 2
            Try
                'Check if this is an error condition
                la_TimeCardSecurity(li_location) = "1"
            Catch
                'do nothing cause we have a error in our security mask
            End Try
            Try
                la_TimeCardSecurity(li_location) = Convert.ToByte(ls_Mask.Substring(li_Cnt, 1))
            Catch
                'leave as whatever it is ---
            End Try
            li_location = CType(li_location + 1, Short)
        Next

        'am I using security
        '0 - ' Allow time card
        '1 - ' Is time card allow update
        '2 - ' Is time card delete
        '3 - ' Is time card allow add new
        '4 - ' Limit employees that user can view time entries to those in their ERU/ DNU lists and on projects they are assigned to Employee, Project, Vendor (In most cases admin level) 1 / Subset of 1
        '5 - '
        '6 - ' Allow user to approve time entries (Y/N)
        '7 - ' Allow user to bill/ not bill all time entries (Y/N) 1 / Subset of 1
        '8 - ' 
        '9 - '
        '10 - ' Allow User Access to Top (Evaluate Time) 
        '11 - '
        '12 - ' Allow User to adjust date beyond system settings 
        '13 - ' Allow User to edit Activity on Billed Time Entries
        '14 - ' Allow User to use the Memo Field
        '15 - ' Show Billing / Cost Rates
        '16 - ' Allow User to Edit Posted Time
        '17 - ' Allow User to edit description at activity level (INCLUDE IN BASIC SECURITY)
        '18 - ' Limit employees that user can view time entries to those in their ERU/ DNU lists and their own Employee record 2 / Subset of 2
        '19 - ' Allow User to use Overtime
        '20 - ' Show / Hide submit options when submitting time entries for approval
        '21 - ' Ability to approve own time entry
        '22 - ' Skip Employee Control - Time Card
        If Session("gb_SecurityOn") = True Then
            ' Slot 9 sets giTEAccesTopEval and slot 10 sets giTEAllowPrint; slots 5, 8 and 11 set
            ' no flag here.
            If la_TimeCardSecurity(0) = 0 Then Session("giAllowToUseTC") = False
            If la_TimeCardSecurity(1) = 0 Then Session("giTEAllowUpdate") = False
            If la_TimeCardSecurity(2) = 0 Then Session("giTEAllowDelete") = False
            If la_TimeCardSecurity(3) = 0 Then Session("giTEAllowAddNew") = False
            If la_TimeCardSecurity(4) = 0 Then Session("giTERUDNUrTEs") = False
            If la_TimeCardSecurity(6) = 0 Then Session("giAllowToApproveTEs") = False
            If la_TimeCardSecurity(7) = 0 Then Session("giAllowBN_NB") = False
            If la_TimeCardSecurity(9) = 0 Then Session("giTEAccesTopEval") = False
            If la_TimeCardSecurity(10) = 0 Then Session("giTEAllowPrint") = False 'Print
            If la_TimeCardSecurity(12) = 0 Then Session("giTEAdjustDateBeyondSystemSettings") = False
            If la_TimeCardSecurity(13) = 0 Then Session("gi_TEAllowBilledEdit") = False
            If la_TimeCardSecurity(14) = 0 Then Session("giTEAllowMemo") = False
            If la_TimeCardSecurity(15) = 0 Then Session("gi_TEShowBill_CostRates") = False
            If la_TimeCardSecurity(16) = 0 Then Session("gi_TEAllowPostedEdit") = False
            If la_TimeCardSecurity(17) = 0 Then Session("gi_TEAllowDescriptionEdit") = False
            If la_TimeCardSecurity(18) = 0 Then Session("gi_TEAllow_RUD_EmpMNGR") = False
            If la_TimeCardSecurity(19) = 0 Then Session("gi_TEAllow_OT") = False
            If la_TimeCardSecurity(20) = 0 Then Session("gi_ShowSubmitOptionsWhenSubmittingTime") = False
            If la_TimeCardSecurity(21) = 0 Then Session("gi_TEAllowApproveOwnTime") = False
            '****** Check For the number of users on the licence *****
            If TimeLockRegLic.gvi_NumOfPaidUsers < 5 Then
                Session("giTE_SkipEmployeeControl") = True
            Else
                Session("giTE_SkipEmployeeControl") = CBool(la_TimeCardSecurity(22))
            End If
        End If

        '*****************BEGIN SFS SECURITY WORK***************************
        ReDim la_SFSTimeCardSecurity(4)
        For li_Cnt = 0 To la_SFSTimeCardSecurity.Length - 1
            la_SFSTimeCardSecurity(li_Cnt) = "1"
        Next

        '***IF USER GOT CALL BQ SECURITY IS ON 
        ls_Mask = gf_GetSecuritySettings(31, UID, Session("cnGlobal"), True, False)

        'Convert Null entries (24s) to 1 entries
        ls_Mask = ls_Mask.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")

        If Left(ls_Mask, 1) = "|" Then
            ls_Mask = Mid(ls_Mask, 2, ls_Mask.Length - 2)
        End If

        ' li_location must be reset because the time-card loop left it past that mask's last slot.
        li_location = 0
        For li_Cnt = 0 To Len(Trim(ls_Mask)) - 1 Step 2
            Try
                'Check if this is an error condition
                la_SFSTimeCardSecurity(li_location) = "1"
            Catch
                'do nothing cause we have a error in our security mask
            End Try
            Try
                la_SFSTimeCardSecurity(li_location) = Convert.ToByte(ls_Mask.Substring(li_Cnt, 1))
            Catch
                'leave as whatever it is ---
            End Try
            li_location = CType(li_location + 1, Short)
        Next

        '       0 - ' Allow user to set Project Control Level
        '       1 - ' Allow user to update Project Control Level (have the ability to save current settings)
        '       2 - ' COMPANY SETUP - Enforce Billing Start Date (BQS/SFS)
        '       3 - ' COMPAy SETUP - Enforce Billable/ Not Billable (BQS/SFS)
        '       4 - ' COMPANY SETUP - Set Billing Start Date
        '       5 - ' COMPANY SETUP - Set Billable/ Not Billable
        '       6 - ' Use Download Feature
        '       7 - ' Overtime Pay TEs is user has role of Allow to pay TEs
        '       8 - ' Business Development Manager This user has the ability to enable/disable "Hide from BD Manager" field. (Same security as enabling/disabling field on Project tab)
        '       9 - ' Business Development Billing Rates Allows business development users to see billing rates for their business development projects when creating a new travel booking request.

        If la_SFSTimeCardSecurity(0) = 0 Then Session("gi_AllowProjectControl") = False
        If la_SFSTimeCardSecurity(1) = 0 Then Session("gi_AllowProjectControl") = False
    End Sub

#End Region

    ''' <summary>
    ''' Applies the compliance rule as soon as the employee box changes rather than waiting for a
    ''' save; fp_LogTime repeats the check before saving.
    ''' </summary>
    Protected Sub txtempproj2_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtempproj2.TextChanged
        'DCAA compliant: Don't allow to change employee ID, if form DCAA Compliant is enabled in global settings.
        If ViewState("DCAA_Compliant") = True And (Session("gs_UserID") <> txtempproj2.Text) Then
            lstEmp.Attributes.Remove("onclick")
            txtempproj2.Text = ""
            Alert.Show("DCAA Compliant setting is enabled in 'Global Setting' screen. You cannot log time", "alert")
        End If
    End Sub
End Class
