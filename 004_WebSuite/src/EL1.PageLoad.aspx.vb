Imports System.Globalization
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports WebSuite.BQENUMS
Imports WebSuite.CP
Imports WebSuite.Reports
Imports WebSuite.VB
Imports WebSuite.AJAXEngine
Imports WebSuite.JavaScript

Partial Public Class EL1
    Inherits System.Web.UI.Page
    Implements System.Web.UI.ICallbackEventHandler

    'NOTE: The following procedure is required by the Web Form Designer
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Init
        ' The count must match the three custom text boxes assigned below.
        gi_CustomCount = 3
        objCustomUIExpenseLog = New clsCustomFields
        objCustomUIExpenseLog.CustomTextBoxes = New TextBox() {TxtCstm1, TxtCstm2, TxtCstm3}
        objCustomUIExpenseLog.CustomModuleID = "Expense Log"
        ' The postback state is captured during Init, before Load runs.
        objCustomUIExpenseLog.IsPagePostBack = Page.IsPostBack

        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#Region "Page Load"
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' A session ID that no longer matches means the session expired. Response.End stops the
        ' request before any session value below is read.
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If

        'check to see if we're allowed...
        If Session("MainSecurity_EL") = False OrElse Session("Module_AllowToUse_EL_Only") = False Then
            ' Access needs both the module security flag and the per-user module permission.
            ' Either one being False ends the request.
            MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If

        txtDecPlaces.Value = Session("No_Decimals")

        gp_AddGlobalClientVar(Page)

        'Set labels
        lblProjectName.Text = Session("gs_Project_CusLabels_0") & " Name :"
        lblExpenseID.Text = Session("EC_CustomLabel") & ":"

        ' Only the JET provider is treated as Access. Every other provider value is treated as
        ' SQL.
        If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
            obj_GetDataTable = New WebSuite.AJAXEngine.GetDataTables(Session("cnGlobal"), WebSuite.BQENUMS.BQWS_DataBaseType.MSAccess)
        Else
            obj_GetDataTable = New WebSuite.AJAXEngine.GetDataTables(Session("cnGlobal"), WebSuite.BQENUMS.BQWS_DataBaseType.SQL)
        End If

        txtDecPlaces.Value = Session("No_Decimals")
        gp_AddGlobalClientVar(Page)

        ' Reset on every request, so this flag is True only on the first load that came from the
        ' dashboard.
        ViewState("DashBoard_ShowSubmittedTime") = "False"

        If Page.IsPostBack = False Then
            gp_FillNumofGridRowsDropdown(ddRows)
            Context.Session("LastAjaxSenderID") = Nothing
            Context.Session("LastAjaxEmployeeID") = Nothing
            Context.Session("LastAjaxProjectID") = Nothing
            Context.Session("LastAjaxFilterOn") = Nothing
            Context.Session("LastAjaxExpenseID") = Nothing

            'Reset the ELIncomeExpenseAccountTableAJAX
            Session("ELIncomeExpenseAccountTableAJAX") = Nothing

            'set the view mode
            Session("ViewMode") = "View"

            'Set return URL
            Session("ReturnURL") = "TimeExpense/EL1.aspx"
            ' Items 0, 1 and 2 are Employee, Project and Vendor. The SelectedIndex checks below
            ' depend on this order.
            cmbViewBy.Items.Item(0).Text = Session("gs_Employee_CusLabels_0")
            cmbViewBy.Items.Item(1).Text = Session("gs_Project_CusLabels_0")

            cmbViewBy.Items.Item(2).Text = Session("VNDRCustonLabel")

            'Hide Lock - At page load we do not show LOCK option.
            hdnIsLocked.Value = False

            'Get User Security information
            fp_GetExpenseLogUserSecurity(CStr(Session("gs_UserID")))

            'Get date format in .NET compatible format
            currentDateString.Value = CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.ToLower
            ' The client date pattern uses a two-digit year, so "m/d/yyyy" becomes "m/d/yy".
            currentDateString.Value = currentDateString.Value.Replace("yyyy", "yy")

            'Build filter string for Employee List based on Manager
            fp_BuildEmpMgrFilterString()

            fp_GetCustomLabelAndTypes_CustomFields()

            'Get miscellaneous settings.
            fp_GetOtherSettings()

            ' On first load this is the checkbox's markup default.
            Dim bChecked As Boolean = chkFilters.Checked

            'Sets some of the static type of things for the Filter
            Session("EL_Select") = "SELECT ELID, ELDate, ProjectID, EmployeeID, ExpID, ELUnits, ELCostForeign, ELDescription, ELChgAmt, ELBillable, ELPosted, ELBilled, "
            Session("EL_Select") += "ELMemoFlag, VendorBillID, CreatedOn,'' AS [TransactionInvNum], Classification, ExpenseLog.CurrencyID AS CurrencyID, "
            ' ForeignAmount strips purchase tax from the foreign cost, then adds markup and the
            ' three sales taxes. For example, 2 units at 110 with a 10% purchase tax give 200; a
            ' 10% markup gives 220; taxes totalling 5% give 231.
            Session("EL_Select") += "((ELunits*ELCostForeign)/(1+PurchaseTaxRate/100)) * (1 + (ELMarkup/100)) * (1 + ((ELTax1 + ELTax2 + ELTax3)/100)) AS ForeignAmount,"
            Session("EL_Select") += "CurrencyMultiplier.CurrencySymbol FROM ExpenseLog "
            Session("EL_Select") += " LEFT JOIN CurrencyMultiplier ON ExpenseLog.CurrencyID = CurrencyMultiplier.CurrencyID "

            ' An empty EmployeeID matches no rows, so the first query lists nothing until an
            ' employee or project is chosen.
            Session("EL_Where") = "WHERE EmployeeID = '' "

            ' The manager-based employee filter is added to the query only while filters are
            ' turned on.
            If bChecked Then
                Session("EL_sSQL") = Session("EL_Select") & Session("EL_Where") & Session("EL_EmpFilter") & Session("EL_OrderByEL") & ";"
            Else
                Session("EL_sSQL") = Session("EL_Select") & Session("EL_Where") & Session("EL_OrderByEL") & ";"
            End If

            If Session("Use_EmpfromBudgetOnly") = True Then
            End If

            Session("EL_CurrentProjectID") = ""
            Session("EL_CurrentEmployeeID") = ""
            Session("EL_CurrentExpenseID") = ""

            'FilL Date dropdowns
            gp_FillDateDropdowns(ddMonth, ddDay, ddYear, True)
            gp_FillDateDropdowns(ddMonth2, ddDay2, ddYear2, True)
            gp_FillDateDropdowns(ddMonthPaid, ddDayPaid, ddYearPaid, False)

            'Get info on the last entry and use these defaults in the Date fields
            fp_GetLastUserInfo()

            ' This runs after the saved view is restored and before the labels, IDs, project control
            ' and lookup tables are built, so a visit from InvoiceDetails opens in View By Project.
            If Page.Request.UrlReferrer IsNot Nothing AndAlso Page.Request.UrlReferrer.ToString.Contains("InvoiceDetails.aspx") Then
                ViewState("CalledFromInvoiceDetails") = True
                cmbViewBy.SelectedIndex = 1
            End If

            'Fill Employee or Project dropdown based on View By
            If cmbViewBy.SelectedIndex = 0 Then
                lblEmpProj.Text = Session("gs_Employee_CusLabels_0") & ":"
                lblEmpProj2.Text = Session("gs_Project_CusLabels_0") & ":"
                Session("ViewBy") = Session("gs_Employee_CusLabels_0")
                'Separated the View By Employee and Vendor. "cmbViewby.SelectedIndex = 2" is the case of the View By Vendor.
            ElseIf cmbViewBy.SelectedIndex = 2 Then
                lblEmpProj.Text = Session("VNDRCustonLabel") & ":"
                lblEmpProj2.Text = Session("gs_Project_CusLabels_0") & ":"
                Session("ViewBy") = Session("gs_Employee_CusLabels_0")
            Else
                lblEmpProj.Text = Session("gs_Project_CusLabels_0") & ":"
                lblEmpProj2.Text = Session("gs_Employee_CusLabels_0") & "/" & Session("VNDRCustonLabel") & ":"
                Session("ViewBy") = Session("gs_Project_CusLabels_0")
            End If

            'Control Attributes that are placed here are not fired if the object is disabled
            'therefore, none of the AJAX client-side events fire.
            'We Place this at the bottom, so that properties are not overriden.
            fp_ControlAttributes()

            ' The last-used IDs are cleared so the first refresh fills the dropdowns again.
            Session("EL_ReFillDDs") = True
            Session("EL_LastProjectID") = ""
            Session("EL_LastEmployeeID") = ""
            Session("EL_LastExpenseID") = ""

            'Default the To date to current date
            ddMonth2.SelectedValue = DateAndTime.Month(Now())
            ' The To date defaults to today. The dropdowns filled above must contain these day,
            ' month and year values.
            ddDay2.SelectedValue = DateAndTime.Day(Now())
            ddYear2.SelectedValue = DateAndTime.Year(Now())

            'Set Controls with Security
            fp_SetSecurity()

            If Session("ShowSubmitted") = True Then
                ViewState("DashBoard_ShowSubmittedTime") = True
                ' An employee ID in the query string takes priority over one already in the
                ' session.
                If Not Request.QueryString("ShowSubmittedEmpID") Is Nothing AndAlso Request.QueryString("ShowSubmittedEmpID") <> "" Then
                    Session("ShowSubmittedEmpID") = Request.QueryString("ShowSubmittedEmpID")
                End If
                ' In VB a Nothing session value compares equal to "", so a missing ID skips this
                ' branch.
                If Session("ShowSubmittedEmpID") <> "" AndAlso Session("ShowSubmittedEmpID").ToString.Length > 0 Then

                    Dim isVendor As Boolean = False
                    ' Single quotes are doubled so the ID stays inside the SQL literal. Rows with
                    ' isSub set are vendors and open in View By Vendor.
                    isVendor = CType(gf_ExecuteQueryScalar("SELECT isSub FROM Employee WHERE EmployeeID='" & Split(Session("ShowSubmittedEmpID"), " |. ")(0).Replace("'", "''") & "';", Session("cnGlobal")), Boolean)
                    If (isVendor) Then
                        cmbViewBy.SelectedIndex = 2
                    Else
                        cmbViewBy.SelectedIndex = 0
                    End If
                    ' Stored IDs use the "ID |. Name" form, the same as ProjectFieldNames, so the
                    ' part before the separator is the bare ID.
                    txtEmpProj.Text = Split(Session("ShowSubmittedEmpID"), " |. ")(0)
                ElseIf (Session("ShowSubmittedProjectID") & "").ToString.Length > 0 Then
                    cmbViewBy.SelectedIndex = 1
                    txtEmpProj.Text = Split(Session("ShowSubmittedProjectID"), " |. ")(0)
                End If

                ' Restricts the list to entries that name the current user as approver.
                Session("ApprovedBy") = " AND ApprovedBy='" & Session("gs_UserID") & "' "
                ' Cleared so the dashboard preselection applies only once.
                Session("ShowSubmittedEmpID") = ""
                Session("ShowSubmittedProjectID") = ""

                ' Submitted entries are shown for all periods so older submissions are not hidden.
                cmbPeriod.SelectedValue = "All"
                If Not Session("SelectSubmittedFilter") Is Nothing Then
                    ddApplyFilters.SelectedValue = Session("SelectSubmittedFilter")
                Else
                    ddApplyFilters.SelectedValue = "Submitted"
                End If
            End If

            ' For Employee (0) and Vendor (2), the first box holds the employee or vendor and the
            ' second the project. For Project (1) the roles swap.
            If cmbViewBy.SelectedIndex = 0 Or cmbViewBy.SelectedIndex = 2 Then
                obj_GetDataTable.CurrentEmployeeID = txtEmpProj.Text
                obj_GetDataTable.CurrentProjectID = txtEmpProj2.Text
            Else
                obj_GetDataTable.CurrentEmployeeID = txtEmpProj2.Text
                obj_GetDataTable.CurrentProjectID = txtEmpProj.Text
            End If
            obj_GetDataTable.CurrentUserLoggedIn = Session("gs_UserID")
            obj_GetDataTable.EmpFilter = Session("gs_EmpFilter")
            obj_GetDataTable.FiltersONOFF = chkFilters.Checked
            obj_GetDataTable.ProjectFieldNames = "ProjectID + ' |. ' + ProjectName"
            ' Falls back to 1000 rows when no limit is set in the session.
            If Not Session("MaximumRecords") Is Nothing Then
                obj_GetDataTable.MaximumRecords = Session("MaximumRecords")
            Else
                obj_GetDataTable.MaximumRecords = 1000
            End If

            ' Defaults to True. Project control is looked up only when a project is already
            ' entered.
            Session("UseProjectCtrl") = True
            If cmbViewBy.SelectedIndex = 1 Then
                If txtEmpProj.Text <> "" Then
                    Session("UseProjectCtrl") = gf_IsProjectControlON(txtEmpProj.Text.Trim, CType(Session("cnGlobal"), System.Data.OleDb.OleDbConnection))
                End If
            Else
                If txtEmpProj2.Text <> "" Then
                    Session("UseProjectCtrl") = gf_IsProjectControlON(txtEmpProj2.Text.Trim, CType(Session("cnGlobal"), System.Data.OleDb.OleDbConnection))
                End If
            End If
            obj_GetDataTable.ProjectControl = Session("UseProjectCtrl")
            obj_GetDataTable.SkipEmployeeControl = Session("giEL_SkipEmployeeControl")
            obj_GetDataTable.ProjectControlOnEmployeeControl = Session("giEL_ApplyPConEC")
            obj_GetDataTable.GetAllEmployeeData = Session("giELReadAllEmpData")
            obj_GetDataTable.EmployeeManagerSecurity = Session("gi_ELAllow_RUD_EmpMNGR")
            ' These lookup tables are cached in the session for the AJAX callbacks. They are built
            ' after the View By choice and the current IDs are final.
            Session("ExpEmpVenTableAJAX") = obj_GetDataTable.GetDataTable(WebSuite.BQENUMS.BQWS_TableName.EmpVen, WebSuite.BQENUMS.BQWS_Status.Active, WebSuite.BQENUMS.BQWS_CallingPage.ExpenseLogPage, "")
            Session("ExpEmployeeTableAJAX") = obj_GetDataTable.GetDataTable(WebSuite.BQENUMS.BQWS_TableName.Employees, WebSuite.BQENUMS.BQWS_Status.Active, WebSuite.BQENUMS.BQWS_CallingPage.ExpenseLogPage, "")
            Session("ExpVendorTableAJAX") = obj_GetDataTable.GetDataTable(WebSuite.BQENUMS.BQWS_TableName.Vendors, WebSuite.BQENUMS.BQWS_Status.Active, WebSuite.BQENUMS.BQWS_CallingPage.ExpenseLogPage, "")
            Session("ExpProjectTableAJAX") = obj_GetDataTable.GetDataTable(WebSuite.BQENUMS.BQWS_TableName.Projects, WebSuite.BQENUMS.BQWS_Status.Active, WebSuite.BQENUMS.BQWS_CallingPage.ExpenseLogPage, "")
            Session("ExpenseTableAJAX") = obj_GetDataTable.GetDataTable(WebSuite.BQENUMS.BQWS_TableName.Expenses, WebSuite.BQENUMS.BQWS_Status.Active, WebSuite.BQENUMS.BQWS_CallingPage.ExpenseLogPage, "")
            '//Get the IncomeExpenseAccountTable to decide to display Tax1,Tax2,Tax3
            Session("ELIncomeExpenseAccountTableAJAX") = obj_GetDataTable.GetDataTable(WebSuite.BQENUMS.BQWS_TableName.IncomeExpenseAccount, WebSuite.BQENUMS.BQWS_Status.Active, WebSuite.BQENUMS.BQWS_CallingPage.TimeCardPage, "")


            ' Runs only after the View By selection and all lookup tables are set, because the
            ' refresh reads them.
            fp_Refresh(0)

            'Due to Internet Explorer not setting the .selectedvalue property correctly when used
            'in conjunction with Selected="True" in the asp:listitem.
            gp_SetDDmonthDDdayLocation(ddMonth2, ddDay2)
            gp_SetDDmonthDDdayLocation(ddMonth, ddDay)
            gp_SetDDmonthDDdayLocation(ddMonthPaid, ddDayPaid)

            'Hide expense details panel
            fp_HideEditPanel(True)

            'Report message on the bottom of the screen to explain any filtering
            'that happens silently.
            gp_MessageAlert(4, Page, False)

            '//Fill Currency Combo
            fp_FillCurrencyCombo()

        Else
            ' The project name is restored from the posted form on every postback.
            txtProjectName.Text = Request.Form("txtProjectName")
        End If
    End Sub
#End Region

End Class
