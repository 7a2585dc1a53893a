' Serves the simple expense log page: Page_Load checks that the session is valid and the user has
' permission, then decides between a fresh start and a postback. On a fresh start, or when the
' SessionExpired flag reads "True", it reads user and company settings and resets the session
' caches used by the lookups. It then builds the entry table with blank rows, fills the employee,
' vendor, project and expense lookup tables into session through one GetDataTables helper, and
' binds the grid. On a postback it only restores the entry table from ViewState. On every load it
' shows or hides the ID/Name and weekend columns from the checkbox states, and GetDateFilter turns
' a date into a one-week ELDate filter.
Option Explicit On

Partial Public Class TimeExpense_SimpleEL
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Created on every load, using the connection in Session("cnGlobal"), and configured with
    ''' filters before each GetDataTable call in the first-load branch.
    ''' </summary>
    Private obj_GetDataTable As AJAXEngine.GetDataTables
    Protected WithEvents chkFilters As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkMemoOnJournal As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkMemoOnInvoice As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkMatchByName As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkShowWeekends As System.Web.UI.WebControls.CheckBox
#Region " Page Load "

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        Dim intCtr As Integer = 0
        Dim strFilter As String = ""

        Dim strFilterText As String = ""
        Dim rwLoop As DataRow
        Dim lResult As Object
        Dim lCurrentGlobVar As String = ""

        Dim lb_FiltersOnOFF As Boolean = False

        ' A session whose stored ID differs from the current SessionID is treated as expired: the
        ' timeout message is written and the response ends before any data work.
        gp_HandleSessionTimeout(Me.ViewState)
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessage)
            Response.End()

            Exit Sub
        End If


        ' Both flags must be True to use this page; if either is False, the request stops with the
        ' permission message.
        If Session("MainSecurity_EL") = False OrElse Session("Module_AllowToUse_SEL_Only") = False Then
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
            Exit Sub
        End If


        ' Only the provider name "JET" (compared case-insensitively) selects the Access database
        ' type; any other value selects SQL.
        If CType(Session("gs_DataProvider").ToString.ToUpper, String) = "JET" Then
            obj_GetDataTable = New AJAXEngine.GetDataTables(Session("cnGlobal"), BQENUMS.BQWS_DataBaseType.MSAccess)
        Else
            obj_GetDataTable = New AJAXEngine.GetDataTables(Session("cnGlobal"), BQENUMS.BQWS_DataBaseType.SQL)
        End If

        Session("IS_FRMST_LOADED") = True


        Session("ViewBy") = Session("gs_Employee_CusLabels_0")
        txtDecPlaces.Value = CType(Session("No_Decimals"), String)

        'DUE to no dynamic vars approch we have to hard code 
        gp_AddGlobalClientVar(Page)

        ' The setting defaults to "-1". A blank value or any nonzero number makes
        ' fb_EvaluateTEBillableOnly True; only 0 makes it False.
        lResult = gf_GetSettings(Session("cnGlobal"), "FRMTIMECARD_EVALTEBILLABLEHRSONLY", "-1")

        If Trim(CType(lResult, String)) <> "" Then
            If CInt(lResult) = 0 Then
                fb_EvaluateTEBillableOnly = False
            Else
                fb_EvaluateTEBillableOnly = True
            End If
        Else
            fb_EvaluateTEBillableOnly = True
        End If

        ' Runs on the first request and also on a postback after the SessionExpired flag was set
        ' to "True", so an expired session is rebuilt as if it were a fresh load.
        If Not Page.IsPostBack Or Session("SessionExpired") = "True" Then

            ' These two settings are read per user (the user ID is upper-cased), while the
            ' compliance flag below is company-wide and kept in ViewState, not in session.
            Session("AUTOFILL_SIMPLE_TC") = CType(gf_GetSettings(Session("cnGlobal"), "AUTOFILL_SIMPLE_TC", "1", True, Session("gs_UserID").ToUpper), Boolean)
            Session("AUTOFILL_SIMPLE_ROWCOUNT") = gf_GetSettings(Session("cnGlobal"), "AUTOFILL_SIMPLE_ROWCOUNT", "10", True, Session("gs_UserID").ToUpper)
            ViewState("DCAA_Compliant") = CType(gf_GetSettings(Session("cnGlobal"), "GENERAL_CMPT", "0"), Boolean)

            ' These lookup caches and last-AJAX markers are cleared here and rebuilt further down,
            ' so nothing from an earlier visit in this session carries over.
            Session("ELSTEmployeeTableAJAX") = Nothing
            Session("ELSTVendorTableAJAX") = Nothing
            Session("ELSTProjectTableAJAX") = Nothing
            Session("ELSTProjectNameTableAJAX") = Nothing
            Session("ExpenseTableAJAX") = Nothing
            Context.Session("LastAjaxSenderID") = Nothing
            Context.Session("LastAjaxEmployeeID") = Nothing
            Context.Session("LastAjaxProjectID") = Nothing
            Context.Session("LastAjaxFilterOn") = Nothing
            Context.Session("LastAjaxExpenseID") = Nothing


            DefineDataTable()
            'Viewstate to store datatable.

            ViewState.Add("CurrentTable", dtNew)


            'Following loop Add new blank row to datable
            'which results to create textbox for data entry.
            For intCtr = 0 To 4
                ' ViewState holds a reference to dtNew, so these five blank rows are also saved
                ' with it. Each row becomes one empty entry line in the grid.
                rwLoop = dtNew.NewRow
                dtNew.Rows.Add(rwLoop)
            Next

            Call fp_GetExpenseLogUserSecurity(CType(Session("gs_UserID"), String))
            Call fp_SetExpenseLogUserSecurity()


            ' Column headers take the custom labels from session; the trailing breaks keep the
            ' header height fixed.
            gridELSimple.Columns(0).HeaderText = Session("gs_Project_CusLabels_0") & " ID <BR><BR>"
            gridELSimple.Columns(1).HeaderText = Session("gs_Project_CusLabels_0") & " Name <BR><BR>"
            gridELSimple.Columns(2).HeaderText = Session("EC_CustomLabel") & " ID <BR><BR>"
            gridELSimple.Columns(3).HeaderText = "Description <BR><BR>"
            chkMatchByName.Text = chkMatchByName.Text.Replace("Project", CType(Session("gs_Project_CusLabels_0"), String))

            If CType(Session("SessionExpired"), String) = "False" Then
                gridELSimple.DataSource = dtNew
                gridELSimple.DataBind()
            End If

            gp_FillDateDropdowns(ddMonth, ddDay, ddYear, True)

            Session("ReturnURL") = "TimeExpense/SimpleEL.aspx"

            cmbViewBy.Items(0).Text = CType(Session("gs_Employee_CusLabels_0"), String)
            cmbViewBy.Items(1).Text = CType(Session("VNDRCustonLabel"), String)

            Call fp_GetOtherSettings()
            Call fp_ControlAttributes()


            ' Users who may read all employee data, or who have the manager permission, get an
            ' empty filter. Everyone else is limited to rows whose EmployeeID equals their own
            ' user ID, with single quotes doubled so the value stays a valid SQL literal.
            If Session("giELReadAllEmpData") = False Then
                If Session("gi_ELAllow_RUD_EmpMNGR") = True Then
                    Session("gs_EmpFilter") = ""
                Else
                    Session("gs_EmpFilter") = " AND (EmployeeID='" & Replace(CType(Session("gs_UserID"), String), "'", "''") & "') "
                End If
            Else
                Session("gs_EmpFilter") = ""
            End If

            lb_FiltersOnOFF = chkFilters.Checked

            'Fill out employee or project dropdown
            Session("ELST_CurrentProjectID") = ""
            Session("ELST_CurrentEmployeeID") = ""
            Session("ELST_CurrentExpID") = ""

            fp_GetLastUserInfo()

            ' Both list items (employee label at 0, vendor label at 1) use txtEmpProj as the
            ' current employee, after fp_GetLastUserInfo has had the chance to fill it.
            If cmbViewBy.SelectedIndex() = 0 Or cmbViewBy.SelectedIndex() = 1 Then
                obj_GetDataTable.CurrentEmployeeID = txtEmpProj.Text
            End If

            obj_GetDataTable.CurrentProjectID = CType(Session("ELST_CurrentProjectID"), String)
            obj_GetDataTable.CurrentUserLoggedIn = CType(Session("gs_UserID"), String)
            obj_GetDataTable.EmpFilter = CType(Session("gs_EmpFilter"), String)
            obj_GetDataTable.FiltersONOFF = (chkFilters.Checked)
            obj_GetDataTable.ProjectFieldNames = "ProjectID + ' |. ' + ProjectName"

            If Not Session("MaximumRecords") Is Nothing Then
                obj_GetDataTable.MaximumRecords = CType(Session("MaximumRecords"), Integer)
            Else
                ' When no limit is stored in session, each lookup returns at most 1000 records.
                obj_GetDataTable.MaximumRecords = 1000
            End If

            ' Project control defaults to on. If a temporary project ID is in session, that
            ' project's own setting replaces the default.
            Session("UseProjectCtrl") = True

            If Session("SEL_TempProjectID_PC") IsNot Nothing Then
                Session("UseProjectCtrl") = gf_IsProjectControlON(Session("SEL_TempProjectID_PC").ToString.Trim, Session("cnGlobal"))
            End If

            If Not Session("UseProjectCtrl") Is Nothing Then
                obj_GetDataTable.ProjectControl = CType(Session("UseProjectCtrl"), Boolean)
            Else
                obj_GetDataTable.ProjectControl = False
            End If
            obj_GetDataTable.SkipEmployeeControl = CType(Session("giEL_SkipEmployeeControl"), Boolean)
            obj_GetDataTable.ProjectControlOnEmployeeControl = CType(Session("giEL_ApplyPConEC"), Boolean)
            obj_GetDataTable.GetAllEmployeeData = CType(Session("giELReadAllEmpData"), Boolean)
            obj_GetDataTable.EmployeeManagerSecurity = CType(Session("gi_ELAllow_RUD_EmpMNGR"), Boolean)

            ' Each GetDataTable call reads the helper's current properties, so every filter above
            ' must be set before these calls.
            Session("ELSTEmployeeTableAJAX") = obj_GetDataTable.GetDataTable(BQENUMS.BQWS_TableName.Employees, BQENUMS.BQWS_Status.Active, BQENUMS.BQWS_CallingPage.TimeCardPage)
            Session("ELSTVendorTableAJAX") = obj_GetDataTable.GetDataTable(BQENUMS.BQWS_TableName.Vendors, BQENUMS.BQWS_Status.Active, BQENUMS.BQWS_CallingPage.TimeCardPage)

            ' The project-by-name table is built with the name first, and the field list is then
            ' set back to ID first before the ID-ordered project table and the expense table are
            ' built.
            obj_GetDataTable.ProjectFieldNames = "ProjectName + ' |. ' + ProjectID"
            Session("ELSTProjectNameTableAJAX") = obj_GetDataTable.GetDataTable(BQENUMS.BQWS_TableName.Projects, BQENUMS.BQWS_Status.Active, BQENUMS.BQWS_CallingPage.TimeCardPage, "ByProjectName")

            obj_GetDataTable.ProjectFieldNames = "ProjectID + ' |. ' + ProjectName"
            Session("ELSTProjectTableAJAX") = obj_GetDataTable.GetDataTable(BQENUMS.BQWS_TableName.Projects, BQENUMS.BQWS_Status.Active, BQENUMS.BQWS_CallingPage.TimeCardPage)
            Session("ExpenseTableAJAX") = obj_GetDataTable.GetDataTable(BQENUMS.BQWS_TableName.Expenses, BQENUMS.BQWS_Status.Active, BQENUMS.BQWS_CallingPage.TimeCardPage)

            ' These markers are reset together with the caches rebuilt above, so the next lookup
            ' starts with no previous project, employee or expense.
            Session("ELST_ReFillDDs") = True
            Session("ELST_LastProjectID") = ""
            Session("ELST_LastEmployeeID") = ""
            Session("ELST_LastExpID") = ""

            System.Web.HttpContext.Current.Session("PreviousELIDCol") = 0
            System.Web.HttpContext.Current.Session("PreviousRow") = 0

            If CType(Session("SessionExpired"), String) = "False" Then

                ' With an employee or project already chosen, fp_Refresh loads its entries.
                ' Otherwise the blank rows are only given their dates and bound.
                If txtEmpProj.Text <> "" Then

                    Call fp_Refresh()
                Else
                    Call fp_FloodDateInGrid()

                    gridELSimple.DataBind()

                End If

            End If


            ' During the focus lookup below only, a runtime error moves on to the next statement
            ' instead of stopping the page load.
            On Error Resume Next

            ' The focus target is the first data row (ctl02): the name box when matching by name,
            ' the ID box otherwise. When both the last row's project ID and txtEmpProj are empty,
            ' no focus is set.
            If CType(gridELSimple.Rows(gridELSimple.Rows.Count - 1).FindControl("txtProjectID"), System.Web.UI.WebControls.TextBox).Text = "" And txtEmpProj.Text = "" Then
                Session("gs_STFocusID") = ""


            ElseIf txtEmpProj.Text <> "" AndAlso chkMatchByName.Checked Then
                Session("gs_STFocusID") = "gridELSimple_ctl02_txtProjectName"


            ElseIf txtEmpProj.Text <> "" Then
                Session("gs_STFocusID") = "gridELSimple_ctl02_txtProjectID"

            Else
                Session("gs_STFocusID") = ""

            End If

            On Error GoTo 0

            gp_SetDDmonthDDdayLocation(ddMonth, ddDay)

            ' The invoice memo setting defaults to "-1", which converts to checked; the journal
            ' setting defaults to "0", which converts to unchecked.
            chkMemoOnInvoice.Checked = CType(gf_GetSettings(Session("cnGlobal"), "FRMTIMECARDMEMO_MEMOONINVOICES", "-1"), Boolean)
            chkMemoOnJournal.Checked = CType(gf_GetSettings(Session("cnGlobal"), "FRMTIMECARDMEMO_MEMOONJOURNAL", "0"), Boolean)

            gp_MessageAlert(4, Me.Page)

            'Setting session level variable for View State encryption key verification.
            Session("SessionEditKey") = Guid.NewGuid.ToString()

            ' A new GUID is made on each fresh load, so the ViewState copy matches only the
            ' current session value.
            ViewState.Add("SessionEditKey", Session("SessionEditKey"))
        Else
            ' On a postback the entry table comes back from ViewState rather than being rebuilt,
            ' so rows typed earlier are kept.
            dtNew = Me.ViewState("CurrentTable")

        End If

        ' Exactly one of the project ID column (0) and the project name column (1) is visible,
        ' depending on whether matching by name is checked.
        If chkMatchByName.Checked Then
            gridELSimple.Columns(0).HeaderStyle.CssClass = "hiddenColumn"
            gridELSimple.Columns(0).ItemStyle.CssClass = "hiddenColumn"
            gridELSimple.Columns(0).FooterStyle.CssClass = "hiddenColumn"
            gridELSimple.Columns(1).HeaderStyle.CssClass = "BQGridSimpleCell"
            gridELSimple.Columns(1).ItemStyle.CssClass = "BQGridSimpleCell"
            gridELSimple.Columns(1).FooterStyle.CssClass = "BQGridSimpleCell"
        Else
            gridELSimple.Columns(0).HeaderStyle.CssClass = "BQGridSimpleCell"
            gridELSimple.Columns(0).ItemStyle.CssClass = "BQGridSimpleCell"
            gridELSimple.Columns(0).FooterStyle.CssClass = "BQGridSimpleCell"
            gridELSimple.Columns(1).HeaderStyle.CssClass = "hiddenColumn"
            gridELSimple.Columns(1).ItemStyle.CssClass = "hiddenColumn"
            gridELSimple.Columns(1).FooterStyle.CssClass = "hiddenColumn"
        End If
        ' The Saturday and Sunday column indexes come from ViewState. Each day has a second column
        ' right after it (+1), and all four columns are hidden or shown together.
        If Not chkShowWeekends.Checked Then
            gridELSimple.Columns(CType(Me.ViewState("tempSaturday"), Integer)).ItemStyle.CssClass = "BQGridCellDisplayNone"
            gridELSimple.Columns(CType(Me.ViewState("tempSaturday"), Integer)).HeaderStyle.CssClass = "BQGridCellDisplayNone"
            gridELSimple.Columns(CType(Me.ViewState("tempSaturday"), Integer)).FooterStyle.CssClass = "BQGridCellDisplayNone"

            gridELSimple.Columns(CType(Me.ViewState("tempSaturday") + 1, Integer)).ItemStyle.CssClass = "BQGridCellDisplayNone"
            gridELSimple.Columns(CType(Me.ViewState("tempSaturday") + 1, Integer)).HeaderStyle.CssClass = "BQGridCellDisplayNone"
            gridELSimple.Columns(CType(Me.ViewState("tempSaturday") + 1, Integer)).FooterStyle.CssClass = "BQGridCellDisplayNone"

            gridELSimple.Columns(CType(Me.ViewState("tempSunday"), Integer)).ItemStyle.CssClass = "BQGridCellDisplayNone"
            gridELSimple.Columns(CType(Me.ViewState("tempSunday"), Integer)).HeaderStyle.CssClass = "BQGridCellDisplayNone"
            gridELSimple.Columns(CType(Me.ViewState("tempSunday"), Integer)).FooterStyle.CssClass = "BQGridCellDisplayNone"

            gridELSimple.Columns(CType(Me.ViewState("tempSunday") + 1, Integer)).ItemStyle.CssClass = "BQGridCellDisplayNone"
            gridELSimple.Columns(CType(Me.ViewState("tempSunday") + 1, Integer)).HeaderStyle.CssClass = "BQGridCellDisplayNone"
            gridELSimple.Columns(CType(Me.ViewState("tempSunday") + 1, Integer)).FooterStyle.CssClass = "BQGridCellDisplayNone"
        Else
            gridELSimple.Columns(CType(Me.ViewState("tempSaturday"), Integer)).ItemStyle.CssClass = "BQGridSimpleCellCenter"
            gridELSimple.Columns(CType(Me.ViewState("tempSaturday"), Integer)).HeaderStyle.CssClass = "BQGridSimpleCellCenter"
            gridELSimple.Columns(CType(Me.ViewState("tempSaturday"), Integer)).FooterStyle.CssClass = "BQGridSimpleCellCenter"

            gridELSimple.Columns(CType(Me.ViewState("tempSaturday") + 1, Integer)).ItemStyle.CssClass = "BQGridSimpleCellCenter"
            gridELSimple.Columns(CType(Me.ViewState("tempSaturday") + 1, Integer)).HeaderStyle.CssClass = "BQGridSimpleCellCenter"
            gridELSimple.Columns(CType(Me.ViewState("tempSaturday") + 1, Integer)).FooterStyle.CssClass = "BQGridSimpleCellCenter"

            gridELSimple.Columns(CType(Me.ViewState("tempSunday"), Integer)).ItemStyle.CssClass = "BQGridSimpleCellCenter"
            gridELSimple.Columns(CType(Me.ViewState("tempSunday"), Integer)).HeaderStyle.CssClass = "BQGridSimpleCellCenter"
            gridELSimple.Columns(CType(Me.ViewState("tempSunday"), Integer)).FooterStyle.CssClass = "BQGridSimpleCellCenter"

            gridELSimple.Columns(CType(Me.ViewState("tempSunday") + 1, Integer)).ItemStyle.CssClass = "BQGridSimpleCellCenter"
            gridELSimple.Columns(CType(Me.ViewState("tempSunday") + 1, Integer)).HeaderStyle.CssClass = "BQGridSimpleCellCenter"
            gridELSimple.Columns(CType(Me.ViewState("tempSunday") + 1, Integer)).FooterStyle.CssClass = "BQGridSimpleCellCenter"
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Refresh reloads the grid through the same fp_Refresh used on first load.
    ''' </summary>
    Protected Sub cmdRefresh_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdRefresh.Click
        fp_Refresh()
    End Sub


    ''' <summary>
    ''' Moves pDate back to the start of its week (Session("FirstDayOfWeek"), on the Sunday = 1
    ''' scale) and returns an ELDate BETWEEN filter covering seven days. The week's first and last
    ''' dates are also passed back through fromDate and toDate.
    ''' </summary>
    Private Function GetDateFilter(ByVal pPeriod As String, ByVal pDate As Date, Optional ByVal RptPrint As Boolean = False, Optional ByRef fromDate As String = "", Optional ByRef toDate As String = "") As String

        Dim lsFilter As String
        Dim lsFromDate As String = "01/01/1900"
        Dim lsToDate As String = "01/01/2099"
        Dim liWeekDay As Short
        Dim lsDateFrom As String

        lsFromDate = CType(pDate, String)


        ' Example: FirstDayOfWeek 2 (Monday) and a Wednesday (4) gives -(4-2) = -2, which lands on
        ' Monday. A Sunday (1) gives +1, which would be the next Monday, so the positive branch
        ' subtracts 7 to reach the Monday before.
        If Weekday(CDate(lsFromDate), Microsoft.VisualBasic.FirstDayOfWeek.Sunday) <> CType(Session("FirstDayOfWeek"), Integer) Then
            liWeekDay = CType(-1 * (Weekday(CDate(lsFromDate), Microsoft.VisualBasic.FirstDayOfWeek.Sunday) - CType(Session("FirstDayOfWeek"), Integer)), Short)
            lsFromDate = DateAdd(DateInterval.Day, CType(liWeekDay, Double), CDate(lsFromDate))
            If liWeekDay > 0 Then
                lsFromDate = DateAdd(DateInterval.Day, -7, CDate(lsFromDate))
            End If
        End If

        ' The week ends six days after its start, so both ends are included in the BETWEEN range.
        lsToDate = DateAdd("d", 6, CDate(lsFromDate))

        ' The week start is kept in session for other code on this page.
        Session("DateFrom") = lsFromDate
        lsDateFrom = lsFromDate
        fromDate = lsDateFrom
        toDate = lsToDate

        lsFromDate = CDate(lsFromDate)
        lsToDate = CDate(lsToDate)
        'missing closing and opening of date that fix the problem of access database.
        If RptPrint = False Then

            ' A provider of "SQL" quotes the dates with apostrophes; any other provider uses #
            ' delimiters, the Access date-literal form.
            Select Case UCase(CType(Session("gs_DataProvider"), String))

                Case "SQL"
                    lsFilter = "ELDate BETWEEN '" & MakeUSDATE(CDate(lsFromDate), False) & "' AND '" & MakeUSDATE(CDate(lsToDate), False) & "'"

                Case Else
                    lsFilter = "ELDate BETWEEN #" & MakeUSDATE(CDate(lsFromDate), False) & "# AND #" & MakeUSDATE(CDate(lsToDate), False) & "#"

            End Select
        ElseIf RptPrint = True Then


            ' For report printing no filter is built; only the week's start and end dates are
            ' passed back to the caller.
            fromDate = lsFromDate
            toDate = lsToDate
            lsFilter = ""

        Else
            lsFilter = String.Empty
        End If

        Return lsFilter

    End Function

End Class
