' Serves the simple time-entry page: it checks the session and the time-card permissions, then
' sets up the grid and the lookup data that the page's AJAX calls use. On a first request, or when
' the session-expired flag is "True", it reads settings, clears and rebuilds the cached employee,
' vendor, project and activity tables in Session, and builds a five-row table kept in ViewState.
' It then fills the grid through fp_Refresh or by flooding dates. On later postbacks it only
' restores that table from ViewState. On every request it reads the billable-hours flag and shows
' or hides the ID, name and weekend columns by swapping CSS classes.
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Data.OleDb
Imports WebSuite.BQENUMS

Partial Public Class TimeExpense_SimpleTE
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        Dim li_RowSaved As Integer = 0
        Dim ls_Row As String = ""
        Dim ls_ShowErrInGrid As String
        Dim li_PrevTEIDCol As Integer
        Dim li_PrevRow As Integer
        Dim s_EmployeeID As String = ""
        Dim s_ProjectEntryAtEmployeeLevel As String = ""
        Dim ls_EvaluateTEBillableHrsOnly As String
        Dim IsEditable As Boolean = False
        Call gp_HandleSessionTimeout(ViewState)
        ' A stored ID that differs from the current SessionID means the session was lost, so the
        ' timeout message is written and Response.End stops the rest of the request.
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            Call gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If
        ' Both flags must be True; if either is False the permission message is written and
        ' processing ends.
        If Session("MainSecurity_TC") = False OrElse Session("Module_AllowToUse_STC_Only") = False Then
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If
        ' A provider of "JET", in any letter case, selects the MSAccess database type, and any
        ' other provider selects SQL.
        If Session("gs_DataProvider").ToString().ToUpper() = "JET" Then
            obj_GetDataTable = New AJAXEngine.GetDataTables(Session("cnGlobal"), BQWS_DataBaseType.MSAccess)
        Else
            obj_GetDataTable = New AJAXEngine.GetDataTables(Session("cnGlobal"), BQWS_DataBaseType.SQL)
        End If
        Session("IS_FRMST_LOADED") = True
        Session("ViewBy") = Session("gs_Employee_CusLabels_0")

        txtDecPlaces.Value = Session("No_Decimals")
        Call gp_AddGlobalClientVar(Me.Page)

        ' Or evaluates both sides, so this full initialisation also runs on a postback whenever
        ' SessionExpired is "True".
        If Not Page.IsPostBack Or Session("SessionExpired") = "True" Then

            ' These two settings are read per user, keyed by the upper-cased user ID, with
            ' defaults "1" and "10"; CBool turns "1" into True.
            Session("AUTOFILL_SIMPLE_TC") = CBool(gf_GetSettings(Session("cnGlobal"), _
                                                "AUTOFILL_SIMPLE_TC", "1", True, Session("gs_UserID").ToUpper()))


            Session("AUTOFILL_SIMPLE_ROWCOUNT") = gf_GetSettings(Session("cnGlobal"), _
                                                "AUTOFILL_SIMPLE_ROWCOUNT", "10", True, Session("gs_UserID").ToUpper())

            ' Unlike the two calls above, this one passes no user ID.
            ViewState("DCAA_Compliant") = CBool(gf_GetSettings(Session("cnGlobal"), _
                               "GENERAL_CMPT", "0", False, ""))

            ViewState("RefreshCallCounter") = 0

            'Reset Session values that store tables in TimeCardAJAX to force cache to update them if needed
            Session("TcSTEmployeeTableAJAX") = Nothing
            ' These caches are refilled further down in this branch after obj_GetDataTable has
            ' been configured.
            Session("TcSTEmpVenTableAJAX") = Nothing
            Session("TcSTProjectTableAJAX") = Nothing
            Session("TcSTProjectNameTableAJAX") = Nothing
            Session("TcSTActivityTableAJAX") = Nothing
            MyBase.Context.Session("LastAjaxSenderID") = Nothing
            MyBase.Context.Session("LastAjaxEmployeeID") = Nothing
            MyBase.Context.Session("LastAjaxProjectID") = Nothing
            MyBase.Context.Session("LastAjaxFilterOn") = Nothing
            MyBase.Context.Session("LastAjaxActivityID") = Nothing

            Call DefineDataTable()
            ' The table is added to ViewState before it gets rows; ViewState is serialized when
            ' the page saves state, so the rows added next are kept.
            ViewState.Add("CurrentTable", f_dtNew) 'Keep the data table in ViewState

            Dim dr_Start As DataRow
            ' 0 To 4 gives five blank starting rows.
            For Rows As Integer = 0 To 4 Step 1
                dr_Start = f_dtNew.NewRow
                f_dtNew.Rows.Add(dr_Start)
            Next Rows

            ' Headers use the custom labels; each "<BR><BR>" appends two line breaks under the
            ' header text.
            gridTESimple.Columns(0).HeaderText = Session("gs_Project_CusLabels_0") & " ID" & " <BR><BR>"
            gridTESimple.Columns(1).HeaderText = Session("gs_Project_CusLabels_0") & " Name" & " <BR><BR>"
            gridTESimple.Columns(2).HeaderText = Session("Activity_CustomLabel") & " ID" & " <BR><BR>"
            gridTESimple.Columns(3).HeaderText = "Description" & " <BR><BR>"
            chkMatchByName.Text = chkMatchByName.Text.Replace("Project", Session("gs_Project_CusLabels_0"))
            ' Security is read for the user first and then applied to the controls, so these two
            ' calls must stay in this order.
            Call fp_GetTimeCardUserSecurity(Session("gs_UserID"))
            Call fp_SetTimeCardUserSecurity()
            ' The grid is bound here only when SessionExpired is exactly "False".
            If Session("SessionExpired") = "False" Then
                gridTESimple.DataSource = f_dtNew
                gridTESimple.DataBind()
            End If

            Call gp_FillDateDropdowns(ddMonth, ddDay, ddYear, True)
            Call gp_FillDateDropdowns(ddCopyPasteMonth, ddCopyPasteDay, ddCopyPasteYear, True)
            Session("ReturnURL") = "TimeExpense/SimpleTE.aspx"

            cmbViewBy.Items(0).Text = Session("gs_Employee_CusLabels_0")
            cmbViewBy.Items(1).Text = Session("VNDRCustonLabel")
            fp_GetOtherSettings()
            fp_ControlAttributes()

            If Session("giTERUDNUrTEs") = False Then
                If Session("gi_TEAllow_RUD_EmpMNGR") = True Then
                    ' Without the read-all flag, rows are limited to the user's own EmployeeID,
                    ' plus, with the manager flag, employees whose EmpManager is the user. Each
                    ' single quote is doubled to stay inside the SQL literal; for example, O'Neil
                    ' becomes 'O''Neil'.
                    Session("gs_EmpFilter") = " AND ((EmployeeID='" & Replace(CStr(Session("gs_UserID")), "'", "''") & _
                     "') OR (EmployeeID IN ( SELECT EmployeeID FROM Employee WHERE Employee.EmpManager='" & _
                     Replace(CStr(Session("gs_UserID")), "'", "''") & "')) )"
                Else
                    Session("gs_EmpFilter") = " AND (EmployeeID='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') "
                End If
            Else
                ' With the read-all flag set, no employee filter is added.
                Session("gs_EmpFilter") = ""
            End If

            IsEditable = chkFilters.Checked

            Session("IGNORE_OTRatesFor_COMP_VAC_SICK_HOL") = CBool(gf_GetSettings(Session("cnGlobal"), _
                   "FRMTIMECARD_IGNORE_OT", "0", False, ""))

            ' These are cleared before fp_GetLastUserInfo runs, so the CurrentProjectID passed to
            ' obj_GetDataTable below is empty unless that call sets it.
            Session("TCST_CurrentProjectID") = ""
            Session("TCST_CurrentEmployeeID") = ""
            Session("TCST_CurrentActivityID") = "" 'Used in GetCostRt Ajax call (fp_GetLastUserInfo)
            If Session("SessionExpired") = "False" Then
                Call fp_GetLastUserInfo()
            End If

            ' Every property here must be set before the GetDataTable calls below, because they
            ' shape the tables those calls return.
            obj_GetDataTable.CurrentEmployeeID = txtEmpProj.Text
            obj_GetDataTable.CurrentProjectID = Session("TCST_CurrentProjectID")
            obj_GetDataTable.CurrentUserLoggedIn = Session("gs_UserID")
            obj_GetDataTable.EmpFilter = Session("gs_EmpFilter")
            obj_GetDataTable.FiltersONOFF = chkFilters.Checked
            obj_GetDataTable.ProjectFieldNames = "ProjectID + ' |. ' + ProjectName" 'Used to display the project in Description for auto get description

            ' When no limit is in Session, lookups are capped at 1000 records.
            If Session("MaximumRecords") IsNot Nothing Then
                obj_GetDataTable.MaximumRecords = Session("MaximumRecords")
            Else
                obj_GetDataTable.MaximumRecords = 1000
            End If

            ' Project control is recomputed only when a temporary project ID exists; otherwise any
            ' earlier UseProjectCtrl value is used, and False if there is none.
            If Session("STC_TempProjectID_PC") IsNot Nothing Then
                Session("UseProjectCtrl") = gf_IsProjectControlON(Session("STC_TempProjectID_PC").ToString().Trim(), Session("cnGlobal"))
            End If
            If Session("UseProjectCtrl") IsNot Nothing Then
                obj_GetDataTable.ProjectControl = Session("UseProjectCtrl")
            Else
                obj_GetDataTable.ProjectControl = False
            End If
            obj_GetDataTable.SkipEmployeeControl = Session("giTE_SkipEmployeeControl")
            obj_GetDataTable.ProjectControlOnEmployeeControl = Session("giTE_ApplyPConEC") 'Show Projects on Employee
            obj_GetDataTable.GetAllEmployeeData = Session("giTERUDNUrTEs")
            obj_GetDataTable.EmployeeManagerSecurity = Session("gi_TEAllow_RUD_EmpMNGR")

            ' Employees and vendors are fetched with the same settings, as active records for the
            ' time-card page.
            Session("TcSTEmployeeTableAJAX") = obj_GetDataTable.GetDataTable(BQWS_TableName.Employees, BQWS_Status.Active, BQWS_CallingPage.TimeCardPage, "")
            Session("TcSTEmpVenTableAJAX") = obj_GetDataTable.GetDataTable(BQWS_TableName.Vendors, BQWS_Status.Active, BQWS_CallingPage.TimeCardPage, "")

            obj_GetDataTable.ProjectFieldNames = "ProjectID + ' |. ' + ProjectName" 'All We want is the ProjectID and Project Name fields. 
            Session("TcSTProjectTableAJAX") = obj_GetDataTable.GetDataTable(BQWS_TableName.Projects, BQWS_Status.Active, BQWS_CallingPage.TimeCardPage, "")

            ' The second project table swaps the order to name first and passes "ByProjectName",
            ' so lookups can match by name as well as by ID.
            obj_GetDataTable.ProjectFieldNames = "ProjectName + ' |. ' + ProjectID"
            Session("TcSTProjectNameTableAJAX") = obj_GetDataTable.GetDataTable(BQWS_TableName.Projects, BQWS_Status.Active, BQWS_CallingPage.TimeCardPage, "ByProjectName")

            Session("TcSTActivityTableAJAX") = obj_GetDataTable.GetDataTable(BQWS_TableName.Activities, BQWS_Status.Active, BQWS_CallingPage.TimeCardPage, "")

            Session("TCST_ReFillDDs") = True

            ' The last and previous trackers start empty or zero on each full initialisation.
            Session("TCST_LastProjectID") = ""
            Session("TCST_LastEmployeeID") = "" 'Used in GetCostRt Ajax call (fp_GetLastUserInfo)
            Session("TCST_LastActivityID") = ""
            Session("PreviousTEIDCol") = 0
            Session("PreviousRow") = 0

            ' When txtEmpProj already holds an entry, fp_Refresh loads the grid; otherwise the
            ' dates are flooded into the blank rows and the grid is rebound.
            If Session("SessionExpired") = "False" Then
                If txtEmpProj.Text <> "" Then
                    Call fp_Refresh(False)
                Else
                    Call fp_FloodDateInGrid()
                    gridTESimple.DataBind()
                End If
            End If

            ' Runtime errors in the focus lookup below are skipped instead of raised, including
            ' the last-row lookup when the grid has no rows.
            On Error Resume Next
            ' With no employee and an empty project ID in the last row, no field gets focus. With
            ' an employee, the first data row (client ID ctl02, after the header's ctl01) gets
            ' focus on its project ID, or on its project name when matching by name.
            If CType(gridTESimple.Rows(gridTESimple.Rows.Count - 1).FindControl("txtProjectID"), TextBox).Text = "" And _
                            txtEmpProj.Text = "" Then
                Session("gs_STFocusID") = ""
            ElseIf txtEmpProj.Text <> "" AndAlso chkMatchByName.Checked = False Then
                Session("gs_STFocusID") = "gridTESimple_ctl02_txtProjectID"
            ElseIf txtEmpProj.Text <> "" Then
                Session("gs_STFocusID") = "gridTESimple_ctl02_txtProjectName"
            Else
                Session("gs_STFocusID") = ""
            End If
            On Error GoTo 0

            Call gp_SetDDmonthDDdayLocation(ddMonth, ddDay)

            Call gp_SetDDmonthDDdayLocation(ddCopyPasteMonth, ddCopyPasteDay)

            ' Checked takes the setting string; the default "-1" converts to True and "0" to
            ' False.
            chkMemoOnInvoice.Checked = gf_GetSettings(Session("cnGlobal"), _
                         "FRMTIMECARDMEMO_MEMOONINVOICES", "-1", False, "")

            chkMemoOnJournal.Checked = gf_GetSettings(Session("cnGlobal"), _
                                      "FRMTIMECARDMEMO_MEMOONJOURNAL", "0", False, "")

            Call gp_MessageAlert(3, Page, False)

            ' A new key is kept both in Session and in this page's ViewState; a later full load
            ' replaces the Session copy but not the one already sent with this page.
            Session("SessionEditKey") = Guid.NewGuid.ToString
            ViewState.Add("SessionEditKey", Session("SessionEditKey"))


        Else
            ' Page fields are not kept between requests, so on a postback the working table comes
            ' back from ViewState.
            f_dtNew = CType(ViewState("CurrentTable"), DataTable)
        End If 'If not Postback

        'Retrieve this flag on every postback, asp takes very very very long to toggle a hidden checkbox
        ls_EvaluateTEBillableHrsOnly = gf_GetSettings(Session("cnGlobal"), _
            "FRMTIMECARD_EVALTEBILLABLEHRSONLY", "0", False, "")
        ' An empty setting becomes "0", because CBool("") would throw instead of giving False.
        If ls_EvaluateTEBillableHrsOnly = "" Then ls_EvaluateTEBillableHrsOnly = "0"
        fb_EvaluateTEBillableOnly = CBool(ls_EvaluateTEBillableHrsOnly)


        ' This runs on every request so that toggling match-by-name takes effect. Column 0 (ID)
        ' and column 1 (name) swap visibility through the hidden and simple cell classes.
        If chkMatchByName.Checked Then
            gridTESimple.Columns(0).HeaderStyle.CssClass = "BQGridCellDisplayNone"
            gridTESimple.Columns(0).ItemStyle.CssClass = "BQGridCellDisplayNone"
            gridTESimple.Columns(0).FooterStyle.CssClass = "BQGridCellDisplayNone"
            gridTESimple.Columns(1).HeaderStyle.CssClass = "BQGridSimpleCell"
            gridTESimple.Columns(1).ItemStyle.CssClass = "BQGridSimpleCell"
            gridTESimple.Columns(1).FooterStyle.CssClass = "BQGridSimpleCell"

        Else
            gridTESimple.Columns(0).HeaderStyle.CssClass = "BQGridSimpleCell"
            gridTESimple.Columns(0).ItemStyle.CssClass = "BQGridSimpleCell"
            gridTESimple.Columns(0).FooterStyle.CssClass = "BQGridSimpleCell"
            gridTESimple.Columns(1).ItemStyle.CssClass = "BQGridCellDisplayNone"
            gridTESimple.Columns(1).HeaderStyle.CssClass = "BQGridCellDisplayNone"
            gridTESimple.Columns(1).FooterStyle.CssClass = "BQGridCellDisplayNone"
        End If


        ' The weekend column indexes come from ViewState. If weekends are off globally, the
        ' checkbox is hidden along with both columns; otherwise the columns follow
        ' chkShowWeekends.
        If Session("GlobalShowWeekends") = False Then
            chkShowWeekends.Visible = False
            gridTESimple.Columns(ViewState("tempSaturday")).ItemStyle.CssClass = "BQGridCellDisplayNone"
            gridTESimple.Columns(ViewState("tempSaturday")).HeaderStyle.CssClass = "BQGridCellDisplayNone"
            gridTESimple.Columns(ViewState("tempSaturday")).FooterStyle.CssClass = "BQGridCellDisplayNone"
            gridTESimple.Columns(ViewState("tempSunday")).ItemStyle.CssClass = "BQGridCellDisplayNone"
            gridTESimple.Columns(ViewState("tempSunday")).HeaderStyle.CssClass = "BQGridCellDisplayNone"
            gridTESimple.Columns(ViewState("tempSunday")).FooterStyle.CssClass = "BQGridCellDisplayNone"
        Else
            chkShowWeekends.Visible = True
            If chkShowWeekends.Checked = False Then
                gridTESimple.Columns(ViewState("tempSaturday")).ItemStyle.CssClass = "BQGridCellDisplayNone"
                gridTESimple.Columns(ViewState("tempSaturday")).HeaderStyle.CssClass = "BQGridCellDisplayNone"
                gridTESimple.Columns(ViewState("tempSaturday")).FooterStyle.CssClass = "BQGridCellDisplayNone"
                gridTESimple.Columns(ViewState("tempSunday")).ItemStyle.CssClass = "BQGridCellDisplayNone"
                gridTESimple.Columns(ViewState("tempSunday")).HeaderStyle.CssClass = "BQGridCellDisplayNone"
                gridTESimple.Columns(ViewState("tempSunday")).FooterStyle.CssClass = "BQGridCellDisplayNone"
            Else
                gridTESimple.Columns(ViewState("tempSaturday")).ItemStyle.CssClass = "BQGridSimpleCellCenter"
                gridTESimple.Columns(ViewState("tempSaturday")).HeaderStyle.CssClass = "BQGridSimpleCellCenter"
                gridTESimple.Columns(ViewState("tempSaturday")).FooterStyle.CssClass = "BQGridSimpleCellCenter"
                gridTESimple.Columns(ViewState("tempSunday")).ItemStyle.CssClass = "BQGridSimpleCellCenter"
                gridTESimple.Columns(ViewState("tempSunday")).HeaderStyle.CssClass = "BQGridSimpleCellCenter"
                gridTESimple.Columns(ViewState("tempSunday")).FooterStyle.CssClass = "BQGridSimpleCellCenter"
            End If
        End If

    End Sub 'PAGE_LOAD

    ''' <summary>
    ''' Reloads the grid with the same fp_Refresh(False) call that the first load uses when an entry
    ''' is already in txtEmpProj.
    ''' </summary>
    Protected Sub cmdRefresh_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdRefresh.Click

        Call fp_Refresh(False)

    End Sub

End Class
