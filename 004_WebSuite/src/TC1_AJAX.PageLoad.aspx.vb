' Serves the AJAX time-card page: Page_Init prepares a custom-field helper with three text boxes,
' and Page_Load does the rest. Page_Load first ends the response when the session has timed out or
' lacks time-card permission. It then builds a data-table fetcher for the session's provider. On a
' first load, or whenever SessionExpired is "True", it clears the cached lookup tables and
' configures the view-by choice, filters and project control on the fetcher. It then reloads six
' lookup tables into session and, only when SessionExpired is "False", sets up dates, buttons and
' the dashboard handoff. Every request then rereads timecard settings and runs any pending
' paste-special once.
Imports System.data.oledb
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Drawing
Imports System.Data.Sql
Imports System.Data.SqlClient
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Globalization
Imports System.Web.UI.DataVisualization.Charting

Partial Public Class TC1_AJAX
    Inherits System.Web.UI.Page

    
    
    
    
    
    
    
    
    
    
    
    
    
    
    
    
    

    
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub


    ''' <summary>
    ''' Init runs before Load, so the custom-field helper already holds its text boxes, module ID
    ''' and postback flag when Page_Load and later handlers use it.
    ''' </summary>
    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        gi_CustomCount = 3

        objCustomUITimeEntry = New clsCustomFields
        ' gi_CustomCount is set to 3 just above to match these three boxes, so change the two
        ' together.
        objCustomUITimeEntry.CustomTextBoxes = New TextBox() {txtOther1, txtOther2, txtOther3}
        objCustomUITimeEntry.CustomModuleID = "Time Entry"
        ' IsPostBack is read at Init and copied, so the helper sees the same first-load or
        ' postback state as Page_Load.
        objCustomUITimeEntry.IsPagePostBack = Page.IsPostBack
        InitializeComponent()
    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim sGetThisMonth As String = ""
        Dim sGetThisYear As String = ""
        Dim sSumThisMonth As String = ""

        ' Stamps the time of every request that reaches Load, before the session checks.
        Session("Timercount") = Now

        'Check Session State - if timed out then redirect to login page
        gp_HandleSessionTimeout(ViewState)
        ' When the stored "ID" differs from the current SessionID, the timeout message is written
        ' and Response.End stops the request, so nothing below runs.
        If Session("ID") <> Session.SessionID Then
            Page.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If

        ' Same early stop for users without the time-card permission.
        If Session("MainSecurity_TC") = False Then
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If

        Session("IS_FRMTC1_LOADED") = True

        ' Labels come from custom label text, so a project label of "Job" shows "Job Name:".
        lblProjectName.Text = CStr(Session("gs_Project_CusLabels_0") + " Name:")
        lblActivityID.Text = CStr(Session("Activity_CustomLabel") + ":")

        ' The provider is upper-cased first, so "jet" or "Jet" also selects the Access dialect;
        ' any other value selects SQL, and both use the same OleDb connection from session.
        If CStr(Session("gs_DataProvider").ToString).ToUpper = "JET" Then
            obj_GetDataTable = New AJAXEngine.GetDataTables(DirectCast(Session("cnGlobal"), OleDbConnection), BQENUMS.DORVEDOR_DataBaseType.MSAccess)
        Else
            obj_GetDataTable = New AJAXEngine.GetDataTables(DirectCast(Session("cnGlobal"), OleDbConnection), BQENUMS.DORVEDOR_DataBaseType.SQL)
        End If

        txtDecPlaces.Value = CStr(Session("No_Decimals"))

        gp_AddGlobalClientVar(Page)

        ' Reset on every request; only the show-submitted branch further down sets it to True, so
        ' it is True only on the request that handled that handoff.
        ViewState("DashBoard_ShowSubmittedTime") = "False"

        ' With SessionExpired "True" this block still clears and reloads the cached tables, but
        ' each step guarded by SessionExpired = "False" is skipped, including labels, date lists
        ' and the final refresh.
        If Not IsPostBack OrElse CStr(Session("SessionExpired")) = "True" Then

            gp_FillNumofGridRowsDropdown(ddRows)
            gp_MessageAlert(3, Page)

            'Session State variables
            Session("TcSVEmpVenTableAJAX") = Nothing
            ' Cleared here and refilled by the GetDataTable calls later in this block, so no table
            ' from an earlier visit survives.
            Session("TcSVEmployeeTableAJAX") = Nothing
            Session("TcSVVendorTableAJAX") = Nothing
            Session("TcSVProjectTableAJAX") = Nothing
            Session("TcSVActivityTableAJAX") = Nothing
            Session("TcSVIncomeExpenseAccountTableAJAX") = Nothing

            Context.Session("LastAjaxSenderID") = Nothing
            Context.Session("LastAjaxEmployeeID") = Nothing
            Context.Session("LastAjaxProjectID") = Nothing
            Context.Session("LastAjaxFilterOn") = Nothing
            Context.Session("LastAjaxActivityID") = Nothing

            hdnIsLocked.Value = CStr(False)
            If CStr(Session("SessionExpired")) = "False" Then
                lblCompany.Text = CStr(Session("CoName"))
                Session("ReturnURL") = "TimeExpense/TC1_ajax.aspx"
                cmbViewBy.Items(0).Text = CStr(Session("gs_Employee_CusLabels_0"))
                cmbViewBy.Items(1).Text = CStr(Session("gs_Project_CusLabels_0"))

                cmbViewBy.Items(2).Text = CStr(Session("VNDRCustonLabel"))

                chkFlag1.Text = CStr(Session("TECustomLabelFlag1"))
                chkFlag2.Text = CStr(Session("TECustomLabelFlag2"))
                chkFlag3.Text = CStr(Session("TECustomLabelFlag3"))

                ' A pattern such as "M/d/yyyy" is lowered to "m/d/yyyy" and then shortened to
                ' "m/d/yy" for client use.
                currentDateString.Value = CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.ToLower
                currentDateString.Value = currentDateString.Value.Replace("yyyy", "yy")

                fp_ControlStylesforMAC()
            End If

            Session("ViewMode") = "View"
            Session("ReturnURL") = "TimeExpense/TC1_AJAX.aspx"

            ''''''''   Time and Expense pages - special code.    '''''''''''''
            fp_GetTimeCardUserSecurity(CStr(Session("gs_UserID")))
            fp_GetOtherSettings()

            'Get custom fields for the time card
            fp_GetCustomLabelAndTypes_CustomFields()

            If CStr(Session("SessionExpired")) = "False" Then
                PopulateStartTimeAndEndTimeCombos(ddStartTime, ddStopTime, CDbl(Session("SSTimeIncr")), True)
            End If

            ''''''''   Employee and Project row filters   '''''''''''''
            fp_BuildEmpMgrFilterString()

            Dim bFiltersON As Boolean
            bFiltersON = chkFilters.Checked

            ''''''''   Time and Expense pages - special code.    '''''''''''''
            Session("TCSV_Select") = "SELECT TEID, TEDate, ProjectID, EmployeeID, ActivityID, aHours, TEHours, TEDescription, ProjectName, TEBill, TEPosted, TEBillStatus, TEMemoExists,CreatedOn FROM TimeEntry "
            ' EmployeeID = '' matches only rows with an empty EmployeeID, so the initial query
            ' lists nothing for a real employee until the where clause is replaced.
            Session("TCSV_Where") = "WHERE EmployeeID = '' "

            ' The query is built as select, where, employee filter and order-by, then ";"; a
            ' missing session part adds nothing, since & treats Nothing as an empty string.
            Session("TCSV_sSQL") = Session("TCSV_Select") & Session("TCSV_Where") & Session("gs_EmpFilter") & Session("TCSV_OrderBy") & ";"
            Session("TCSV_CurrentProjectID") = ""
            Session("TCSV_CurrentEmployeeID") = ""
            Session("TCSV_CurrentActivityID") = ""

            If CStr(Session("SessionExpired")) = "False" Then
                gp_FillDateDropdowns(ddMonth, ddDay, ddYear, True)
                gp_FillDateDropdowns(ddMonth2, ddDay2, ddYear2, True)
                fp_GetLastUserInfo()
                fp_ControlAttributes()

                ' When the system setting DoNotShowTotalsSys is True, the totals checkbox is
                ' disabled and the panel hidden; otherwise the checkbox decides. The unchecked
                ' case sets only display, not visibility.
                If Not Session("DoNotShowTotalsSys") Is Nothing Then
                    If CBool(Session("DoNotShowTotalsSys")) = True Then
                        chkShowTotals.Enabled = False
                        chkShowTotals.Checked = False
                        pnlTotal.Style("visibility") = "hidden"
                        pnlTotal.Style("display") = "none"
                    Else
                        If chkShowTotals.Checked = True Then
                            pnlTotal.Style("visibility") = "visible"
                            pnlTotal.Style("display") = "block"
                        Else
                            pnlTotal.Style("display") = "none"
                        End If
                    End If
                Else
                    If chkShowTotals.Checked = True Then
                        pnlTotal.Style("visibility") = "visible"
                        pnlTotal.Style("display") = "block"
                    Else
                        pnlTotal.Style("display") = "none"
                    End If
                End If

                ' A hidden grid always hides the totals panel, whichever branch ran above.
                If Not gridTE.Visible Then pnlTotal.Style("visibility") = "hidden"
            End If

            Session("TCSV_ReFillDDs") = True
            Session("TCSV_LastProjectID") = ""
            Session("TCSV_LastEmployeeID") = ""
            Session("TCSV_LastActivityID") = ""

            ' Indexes 0 and 2 are the employee and vendor views, where txtEmpProj holds the person
            ' and txtEmpProj2 the project; index 1, the project view, swaps the two boxes.
            If cmbViewBy.SelectedIndex = 0 Or cmbViewBy.SelectedIndex = 2 Then
                obj_GetDataTable.CurrentEmployeeID = txtEmpProj.Text
                obj_GetDataTable.CurrentProjectID = txtEmpProj2.Text
            Else
                obj_GetDataTable.CurrentEmployeeID = txtEmpProj2.Text
                obj_GetDataTable.CurrentProjectID = txtEmpProj.Text
            End If

            obj_GetDataTable.CurrentUserLoggedIn = CStr(Session("gs_UserID"))


            obj_GetDataTable.EmpFilter = CStr(Session("gs_EmpFilter"))
            obj_GetDataTable.FiltersONOFF = chkFilters.Checked
            ' Each project appears as ID and name joined by " |. ", e.g. "P100 |. Design", the
            ' same separator that is split off when a dashboard ID is applied below.
            obj_GetDataTable.ProjectFieldNames = "ProjectID + ' |. ' + ProjectName"
            ' Falls back to 1000 records when no session limit exists.
            If Session("MaximumRecords") IsNot Nothing Then
                obj_GetDataTable.MaximumRecords = CInt(Session("MaximumRecords"))
            Else
                obj_GetDataTable.MaximumRecords = 1000
            End If

            ' Project control is looked up for whichever box holds the project in the current
            ' view; with no project entered it defaults to True.
            If cmbViewBy.SelectedIndex = 1 Then
                If txtEmpProj.Text <> "" Then
                    Session("UseProjectCtrl") = gf_IsProjectControlON(txtEmpProj.Text.Trim, DirectCast(Session("cnGlobal"), OleDbConnection))
                Else
                    Session("UseProjectCtrl") = True
                End If

                chkMatchByName.Visible = False
            Else
                If txtEmpProj2.Text <> "" Then
                    Session("UseProjectCtrl") = gf_IsProjectControlON(txtEmpProj2.Text.Trim, DirectCast(Session("cnGlobal"), OleDbConnection))
                Else
                    Session("UseProjectCtrl") = True
                End If
            End If
            ' CBool turns a missing session flag into False, so absent settings switch these
            ' options off.
            obj_GetDataTable.ProjectControl = CBool(Session("UseProjectCtrl"))
            obj_GetDataTable.SkipEmployeeControl = CBool(Session("giTE_SkipEmployeeControl"))
            obj_GetDataTable.ProjectControlOnEmployeeControl = CBool(Session("giTE_ApplyPConEC"))
            obj_GetDataTable.GetAllEmployeeData = CBool(Session("giTERUDNUrTEs"))
            obj_GetDataTable.EmployeeManagerSecurity = CBool(Session("gi_TEAllow_RUD_EmpMNGR"))

            'Get Employee Vendor
            Session("TcSVEmpVenTableAJAX") = obj_GetDataTable.GetDataTable(BQENUMS.DORVEDOR_TableName.EmpVen, BQENUMS.DORVEDOR_Status.Active, BQENUMS.DORVEDOR_CallingPage.TimeCardPage)

            'Get employee ONLY
            Session("TcSVEmployeeTableAJAX") = obj_GetDataTable.GetDataTable(BQENUMS.DORVEDOR_TableName.Employees, BQENUMS.DORVEDOR_Status.Active, BQENUMS.DORVEDOR_CallingPage.TimeCardPage)

            'Get Vendor ONLY
            Session("TcSVVendorTableAJAX") = obj_GetDataTable.GetDataTable(BQENUMS.DORVEDOR_TableName.Vendors, BQENUMS.DORVEDOR_Status.Active, BQENUMS.DORVEDOR_CallingPage.TimeCardPage)

            'Get Project
            Session("TcSVProjectTableAJAX") = obj_GetDataTable.GetDataTable(BQENUMS.DORVEDOR_TableName.Projects, BQENUMS.DORVEDOR_Status.Active, BQENUMS.DORVEDOR_CallingPage.TimeCardPage)

            'Get Activity
            Session("TcSVActivityTableAJAX") = obj_GetDataTable.GetDataTable(BQENUMS.DORVEDOR_TableName.Activities, BQENUMS.DORVEDOR_Status.Active, BQENUMS.DORVEDOR_CallingPage.TimeCardPage)

            'Get IncomeExpenseAccount
            Session("TcSVIncomeExpenseAccountTableAJAX") = obj_GetDataTable.GetDataTable(BQENUMS.DORVEDOR_TableName.IncomeExpenseAccount, BQENUMS.DORVEDOR_Status.Active, BQENUMS.DORVEDOR_CallingPage.TimeCardPage)

            If CStr(Session("SessionExpired")) = "False" Then
                ' On Error Resume Next stays in force for the rest of Page_Load, so any statement
                ' below that raises an error is skipped and the next one runs. This includes a
                ' date that is missing from a dropdown.
                On Error Resume Next
                ddMonth2.SelectedValue = Month(Now)
                ddDay2.SelectedValue = Microsoft.VisualBasic.DateAndTime.Day(Now)
                ddYear2.SelectedValue = Microsoft.VisualBasic.DateAndTime.Year(Now)

                ' Every action button is enabled first and setSecurity runs after, so whatever it
                ' sets on them wins.
                cmdCancelAll.Enabled = True
                lnkCancelAll.Enabled = True
                cmdDelete.Enabled = True
                lnkDelete.Enabled = True
                cmdSubmit.Enabled = True
                lnkSubmit.Enabled = True
                cmdPrint.Enabled = True
                lnkPrint.Enabled = True
                cmdUpdate.Enabled = True
                lnkUpdate.Enabled = True
                cmdSave.Enabled = True
                lnkSave.Enabled = True

                setSecurity()

                If CStr(Session("ShowSubmitted")) = "True" Then

                    ViewState("DashBoard_ShowSubmittedTime") = True

                    ' A non-empty ShowSubmittedEmpID in the query string replaces the session
                    ' value; an empty one leaves it.
                    If Not Request.QueryString("ShowSubmittedEmpID") Is Nothing Then
                        If CStr(Request.QueryString("ShowSubmittedEmpID")) <> "" Then
                            Session("ShowSubmittedEmpID") = CStr(Request.QueryString("ShowSubmittedEmpID"))
                        End If
                    End If

                    If Session("ShowSubmittedEmpID") <> "" Then
                        If CStr(Session("ShowSubmittedEmpID")).ToString.Length > 0 Then

                            Dim bIS_SUP As Boolean = False

                            ' Single quotes are doubled before the ID goes into the query, so
                            ' O'Neil becomes O''Neil. A subcontractor (isSub True) opens the
                            ' vendor view (index 2), anyone else the employee view (index 0).
                            bIS_SUP = CBool(gf_ExecuteQueryScalar("SELECT isSub FROM Employee WHERE EmployeeID='" & Replace(CStr(Session("ShowSubmittedEmpID")), "'", "''") & "';", DirectCast(Session("cnGlobal"), OleDbConnection)))
                            If bIS_SUP = True Then
                                cmbViewBy.SelectedIndex = 2
                            Else
                                cmbViewBy.SelectedIndex = 0
                            End If


                            ' Keeps only the ID before " |. ", e.g. "E01 |. Smith" gives "E01".
                            txtEmpProj.Text = Split(CStr(Session("ShowSubmittedEmpID")), " |. ")(0)
                        End If
                    Else
                        ' A project ID is used only when no employee ID was given, and it switches
                        ' to the project view.
                        If (CStr(Session("ShowSubmittedProjectID") & "")).ToString.Length > 0 Then
                            cmbViewBy.SelectedIndex = 1
                            txtEmpProj.Text = Split(CStr(Session("ShowSubmittedProjectID")), " |. ")(0)
                        End If
                    End If

                    ' Builds a filter fragment such as " AND ApprovedBy='jdoe' " for the signed-in
                    ' user, with quotes doubled.
                    Session("ApprovedBy") = " AND ApprovedBy='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "' "
                    cmbPeriod.SelectedValue = "All"

                    If Not Session("SelectSubmittedFilter") Is Nothing Then
                        ddApplyFilters.SelectedValue = Session("SelectSubmittedFilter")
                    Else
                        ddApplyFilters.SelectedValue = "Submitted"
                    End If

                    ' Both IDs are cleared so the dashboard selection applies to this load only.
                    Session("ShowSubmittedEmpID") = ""
                    Session("ShowSubmittedProjectID") = ""

                End If

                ' Arriving from InvoiceDetails.aspx forces the project view and records the origin
                ' in ViewState.
                If Me.Page.Request.UrlReferrer IsNot Nothing AndAlso Me.Page.Request.UrlReferrer.ToString().Contains("InvoiceDetails.aspx") Then
                    ViewState("CalledFromInvoiceDetails") = True
                    cmbViewBy.SelectedIndex = 1
                End If
                ' The refresh runs first; then, when New is enabled, its click handler is called
                ' directly with no event args to start a blank entry.
                fp_Refresh()
                If cmdNew.Enabled Then cmdNew_Click(cmdNew, Nothing)

                gp_SetDDmonthDDdayLocation(ddMonth, ddDay)
                gp_SetDDmonthDDdayLocation(ddMonth2, ddDay2)

                ' The memo-on-invoice setting defaults to "-1" and the memo-on-journal setting to
                ' 0 when not stored.
                chkMemoOnInvoice.Checked = gf_GetSettings(DirectCast(Session("cnGlobal"), OleDbConnection), "FRMTIMECARDMEMO_MEMOONINVOICES", "-1", False)
                chkMemoOnJournal.Checked = gf_GetSettings(DirectCast(Session("cnGlobal"), OleDbConnection), "FRMTIMECARDMEMO_MEMOONJOURNAL", 0, False)
                fp_HideEditPanel(True)
            End If
        Else

            ' On postback only the cover image and project name are handled here; the setup above
            ' is not repeated.
            If Session("NewEntry") = True Then
                ImgCover.Visible = False
            End If

            ' The project name is taken straight from the posted form field under its control
            ' name.
            txtProjectName.Text = Request.Form("txtProjectName")
        End If

        ' Everything from here runs on every request, postback or not, so these settings are
        ' reread each time.
        fp_GetCurrentIDs()

        fb_ApplyToBHoursOnly = gf_GetSettings(DirectCast(Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_B_HOURS_ONLY", "0", False)

        fb_EvaluateTEBillableOnly = gf_GetSettings(DirectCast(Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_EVALTEBILLABLEHRSONLY", "0", False)

        Session("IGNORE_OTRatesFor_COMP_VAC_SICK_HOL") = gf_GetSettings(DirectCast(Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_IGNORE_OT", 0, False)

        'Added to keep this setting available at other part of application that does not refresh whole grid.
        Session("IGNORE_OTRatesFor_COMP_VAC_SICK_HOL_GlobalSettings") = CStr(Session("IGNORE_OTRatesFor_COMP_VAC_SICK_HOL"))

        ' Paste Special is disabled on every request before any pending paste runs.
        cmdPasteSpecial.Enabled = False
        LnkPasteSpecial.Enabled = False
        ' A pending paste-special in session is pasted with fbCopyAsIs False, then cleared so it
        ' runs only once.
        If CStr(Session("pastespecial_okdetails")) <> "" OrElse Not IsNothing(Session("pastespecial_okdetails")) Then
            fbCopyAsIs = False
            fp_PasteTEntries(Nothing)
            Session("pastespecial_okdetails") = Nothing
        End If

        LnkPaste.ToolTip = "Copy selected entries"
    End Sub
End Class
