' Runs a search page over the application's data tables and hands the composed query to
' Wbfrm_result.aspx. On the first request, fp_getUserSecurity writes per-table permission flags
' into ViewState, and fp_FillList reads them to fill lb_DataTables. fp_FillCombo then loads the
' field names into ddl_values and stores in session the two halves of the client link for each
' result. TextBox1 carries the chosen table key across postbacks. fp_FindValues reads it, picks a
' SELECT and turns up to five keyword rows into a WHERE clause, either for one field
' (ff_MakeSQLCompatible or inline LIKE) or across all columns (ff_FilterAll). The query halves go
' into Session("sSQl") and Session("ls_criteria") before the redirect.
#Region " Imports statements "
Imports System
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Collections
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Math
Imports System.Data.OleDb
#End Region

Partial Public Class Wbfrm_Find
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Table key passed to ff_FilterAll and ff_MakeSQLCompatible. fp_FindValues recomputes it on
    ''' each search, and it must match their Select Case labels, for example "TimeEntry" rather than
    ''' "Time Entry".
    ''' </summary>
    Private fs_Table As String = String.Empty
    ''' <summary>
    ''' Holds the empty schema result of the last ff_FilterAll or ff_MakeSQLCompatible call. Each
    ''' call replaces it, and only its Columns collection is read.
    ''' </summary>
    Dim dtCmbFields As DataTable
    ''' <summary>
    ''' Table key copied from TextBox1 or from the list selection before it is dispatched on.
    ''' </summary>
    Dim getTable As String = String.Empty
    Dim dAdapter As OleDbDataAdapter
    Dim lArrayCombo() As String


#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    ''' <summary>
    ''' Init handler that only forwards to the empty designer InitializeComponent.
    ''' </summary>
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

#Region " Page Load "

    ''' <summary>
    ''' Every request first passes the session-identity check and then the Find permission check;
    ''' either failure writes a message and ends the response. The one-time setup runs only on the
    ''' first GET. The tail then syncs TextBox1 with the selected table on every request. Control
    ''' events such as SelectedIndexChanged and the button clicks run after this method, so they see
    ''' TextBox1 already updated.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
        If Session("ID") <> Session.SessionID Then
            ' Reached when the session's stored ID differs from the current SessionID, for example
            ' after the session expired and a new one began.
            gp_DisplaySessionTimeOutMessage()

            'restart the page
            Response.Write(gs_SessionExpireMessageRoot)
            ' Response.End stops page processing here, so nothing below runs for an expired
            ' session.
            Response.End()
        End If
        ' A module-level switch held in session. When it is False, the page renders only the
        ' permission message.
        If Session("MainSecurity_Find") = False Then
            'disable server side ScrollPosition Restoration
            MaintainScrollPositionOnPostBack = False

            Response.Write(gs_SecurityPermissionMessageRoot)
            Response.End()
        End If

        ' The setup steps depend on their order: fp_getUserSecurity must fill the ViewState flags
        ' before fp_FillList tests them. ViewState then carries those flags and the list contents
        ' across later postbacks.
        If Not IsPostBack Then
            ' This call can itself end the response when the user lacks the general read flag.
            Call fp_getUserSecurity()
            fp_ControlAttributes()
            ' Binds the table list and selects index 0. The requestedBy branch below may override
            ' that selection.
            fp_FillList()

            ' A caller can preselect a table through the requestedBy query parameter. The value is
            ' kept in session so that the Close handlers later know the page was opened by another
            ' screen.
            If Request.QueryString("requestedBy") IsNot Nothing Then

                Session("Find_requestedBy") = Request.QueryString("requestedBy")

                ' "SV" preselects Time Entry and "EL" preselects Expense Log. The selection
                ' changes only if that item was added, that is, if the user has rights to that
                ' table.
                If Session("Find_requestedBy") = "SV" Then
                    If lb_DataTables.Items.FindByValue("Time Entry") IsNot Nothing Then
                        ' Clears the current selection first, so that setting Selected on the
                        ' target item leaves it as the only selected entry.
                        lb_DataTables.SelectedIndex = -1
                        lb_DataTables.Items.FindByValue("Time Entry").Selected = True
                    End If
                ElseIf Session("Find_requestedBy") = "EL" Then
                    If lb_DataTables.Items.FindByValue("Expense Log") IsNot Nothing Then
                        lb_DataTables.SelectedIndex = -1
                        lb_DataTables.Items.FindByValue("Expense Log").Selected = True
                    End If
                End If
            Else

                'this will only work if not from ELHistroy, cuz "qrystring ELid will be set in EL1.aspx page load 
                If Session("Find_DoNotKillSession") Is Nothing Then
                    ' Without a requestedBy parameter, and unless the keep flag is set, the
                    ' requester marker is dropped, so Close later calls LogoutNavigator(false).
                    Session("Find_requestedBy") = Nothing
                    Session("Find_DoNotKillSession") = Nothing
                End If


            End If

            ' Loads the field names for whichever table ended up selected, because no
            ' SelectedIndexChanged event fires on a first GET.
            If lb_DataTables.SelectedIndex <> -1 Then
                Call fp_FillCombo(lb_DataTables.SelectedItem.Value)
            End If

            lb_DataTables.Focus()
        End If

        ' SelectedIndex is -1 when nothing is selected, for example when the user has rights to no
        ' table, so the list bound empty.
        If lb_DataTables.SelectedIndex <> -1 Then

            ' TextBox1 still holds the table key from the previous request. A different key means
            ' the user switched tables, so a status message left from the last search is hidden.
            If TextBox1.Text <> lb_DataTables.SelectedItem.Value Then

                lblStatus.Visible = False
                lblStatus.Attributes.Add("display", "none")

            End If

            ' Stores the selected key, not the display label. fp_FindValues dispatches on this
            ' value.
            TextBox1.Text = lb_DataTables.SelectedItem.Value

        Else
            ' With no table selected there are no fields to search on, so both search buttons and
            ' the field list are disabled.
            cmdFind.Enabled = False
            cmdSearch.Enabled = False
            ddl_values.Enabled = False
        End If

    End Sub

#End Region
#Region "fp_FillList"
    ''' <summary>
    ''' Fills lb_DataTables with the tables this user may search. A table is added only when three
    ''' conditions hold: its ViewState flag from fp_getUserSecurity is true, its module switch in
    ''' session is true, and the gf_GetSingleSecuritySetting check with the given three numbers
    ''' returns true. The Hashtable key is the fixed table name that every Select Case in this page
    ''' matches on; the value is the label the user sees.
    ''' </summary>
    Private Sub fp_FillList()
        ' Each key is a distinct literal, so Add cannot hit a duplicate-key exception here.
        Dim HT As New Hashtable
        ' VB's And is not short-circuiting. All three operands are evaluated, so
        ' gf_GetSingleSecuritySetting is called even when the ViewState flag is already false.
        If CBool(ViewState("giFind_AllowActivity")) = True And _
        Session("MainSecurity_AC") = True And _
            gf_GetSingleSecuritySetting(1, 0, 12) Then
            ' The display text is the user's custom label from session. If that session entry is
            ' missing, the item's text is taken from a Nothing value.
            HT.Add("Activity", Session("Activity_CustomLabel"))
        End If
        If CBool(ViewState("giFind_AllowExpense")) = True And _
        Session("MainSecurity_EC") = True And _
            gf_GetSingleSecuritySetting(21, 0, 12) Then
            HT.Add("Expense", Session("EC_CustomLabel"))
        End If
        If CBool(ViewState("giFind_AllowClient")) = True And _
        Session("MainSecurity_CLIENT") = True And _
            gf_GetSingleSecuritySetting(6, 0, 16) Then
            HT.Add("Client", Session("Client_CustomLabel"))
        End If
        If CBool(ViewState("giFind_AllowProject")) = True And _
        Session("MainSecurity_PROJECT") = True And _
            gf_GetSingleSecuritySetting(16, 0, 15) Then
            HT.Add("Project", Session("gs_Project_CusLabels_0"))
        End If
        If CBool(ViewState("giFind_AllowTimeEntry")) = True And _
        Session("MainSecurity_TC") = True And _
            gf_GetSingleSecuritySetting(8, 0, 28) Then
            HT.Add("Time Entry", Session("TECustomLabel"))
        End If
        If CBool(ViewState("giFind_AllowExpenseLog")) = True And _
        Session("MainSecurity_EL") = True And _
            gf_GetSingleSecuritySetting(10, 0, 28) Then
            HT.Add("Expense Log", Session("ELCustomLabel"))
        End If
        If CBool(ViewState("giFind_AllowBudget")) = True And _
       Session("MainSecurity_BUDGET") = True And _
           gf_GetSingleSecuritySetting(5, 0, 9) Then
            HT.Add("Budget", Session("Budget_CustomLabel"))
        End If

        If CBool(ViewState("giFind_AllowEstimate")) = True And _
        Session("MainSecurity_ESTIMATE") = True And _
            gf_GetSingleSecuritySetting(33, 0, 9) Then
            HT.Add("Estimate", Session("Estimate_CustomLabel"))
        End If
        ' Client Contact shares the Client module switch but uses a different middle number in its
        ' setting check than Client does.
        If CBool(ViewState("giFind_AllowClientContact")) = True And _
        Session("MainSecurity_CLIENT") = True And _
            gf_GetSingleSecuritySetting(6, 8, 16) Then
            HT.Add("Client Contact", Session("ClientCon_CustomLabel"))
        End If
        If CBool(ViewState("giFind_AllowEmployee")) = True And _
        Session("MainSecurity_EMPLOYEE") = True And _
            gf_GetSingleSecuritySetting(9, 0, 13) Then
            HT.Add("Employee", Session("gs_Employee_CusLabels_0"))
        End If

        If CBool(ViewState("giFind_AllowVendor")) = True And _
        Session("MainSecurity_Vendor") = True And _
                gf_GetSingleSecuritySetting(29, 0, 4) Then
            HT.Add("Vendor", Session("VNDRCustonLabel"))
        End If
        If CBool(ViewState("giFind_AllowFS")) = True And _
        Session("MainSecurity_SFS") = True And _
        gf_GetSingleSecuritySetting(11, 0, 7) Then
            ' Fee Schedule, Payment, Transaction, Chart of Accounts and Personal Time Off show
            ' fixed English text instead of a session label.
            HT.Add("Fee Schedule", "Fee Schedule")
        End If
        If CBool(ViewState("giFind_AllowExpenseFS")) = True And _
      Session("MainSecurity_EFS") = True And _
        gf_GetSingleSecuritySetting(12, 0, 7) Then
            ' The Expense custom label followed by " Fee Schedule", so a renamed Expense module
            ' renames this entry as well.
            HT.Add("Expense Fee Schedule", Session("EC_CustomLabel") & " Fee Schedule")
        End If
        If CBool(ViewState("giFind_AllowPayment")) = True And _
        Session("MainSecurity_PAYMENT") = True And _
            gf_GetSingleSecuritySetting(14, 0, 11) Then
            HT.Add("Payment", "Payment")
        End If

        If CBool(ViewState("giFind_AllowTransaction")) = True And _
        Session("MainSecurity_IR") = True And _
            gf_GetSingleSecuritySetting(13, 0, 16) Then
            HT.Add("Transaction", "Transaction")
        End If

        If CBool(ViewState("giFind_AllowPurchaseOrder")) = True And _
        Session("MainSecurity_PurchaseOrder") = True And _
            gf_GetSingleSecuritySetting(44, 0, 12) Then
            HT.Add("Purchase Order", Session("PurchaseOrder_CustomLabel"))
        End If

        If CBool(ViewState("giFind_AllowVendorBill")) = True And _
       Session("MainSecurity_VendorBill") = True And _
           gf_GetSingleSecuritySetting(46, 0, 12) Then
            ' Built from the Vendor custom label plus " Bill"; the key stays "Vendor Bill" for the
            ' Select Case dispatch.
            HT.Add("Vendor Bill", Session("VNDRCustonLabel") & " Bill")
        End If

        If CBool(ViewState("giFind_AllowChartOfAccounts")) = True And _
         Session("MainSecurity_CHARTOFACCOUNTS") = True And _
         gf_GetSingleSecuritySetting(45, 0, 5) Then
            HT.Add("Chart of Accounts", "Chart of Accounts")
        End If
        If CBool(ViewState("giFind_AllowPersonalTimeOff")) = True And _
         Session("MainSecurity_PTO") = True And _
         gf_GetSingleSecuritySetting(49, 0, 6) Then
            HT.Add("Personal Time Off", "Personal Time Off")
        End If

        ' Clears any earlier items so that the DataBind below does not add duplicates.
        lb_DataTables.Items.Clear()
        ' Binding a Hashtable enumerates DictionaryEntry objects. "Value" becomes the item text
        ' (the label) and "Key" becomes the item value (the table name), so labels can change
        ' without affecting any code path.
        lb_DataTables.DataTextField = "Value"
        lb_DataTables.DataValueField = "Key"
        lb_DataTables.DataSource = HT
        lb_DataTables.DataBind()
        ' Hashtable enumeration does not follow insertion order, so index 0 is whichever key the
        ' table yields first, not necessarily Activity. When no item was added, no item ends up
        ' selected and Page_Load disables the search controls.
        lb_DataTables.SelectedIndex = 0
    End Sub
#End Region

#Region " List Box Table Name Changed "

    ''' <summary>
    ''' Runs after Page_Load on a postback caused by choosing a different table. It records the new
    ''' key and reloads the field list for it.
    ''' </summary>
    Private Sub lb_datatables_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lb_DataTables.SelectedIndexChanged
        ' The text assignment is overwritten at once by the value. TextBox1 ends up holding the
        ' table key, which fp_FindValues expects.
        TextBox1.Text = lb_DataTables.SelectedItem.Text
        TextBox1.Text = lb_DataTables.SelectedItem.Value

        ' Reads the key back out of TextBox1, so the name passed on is the same one a later search
        ' will use.
        getTable = TextBox1.Text


        Call fp_FillCombo(getTable)
        ' Keeps keyboard focus on the table list after the postback.
        lb_DataTables.Focus()
    End Sub

#End Region

#Region " Fill Value "

    ''' <summary>
    ''' Given a table key from the list, binds the searchable field names of that table into
    ''' ddl_values and stores a client link split into two halves. Part 1 ends just after "...ID="
    ''' inside a quoted URL, and Part 2 starts with "'," to close that quote and finish the call, so
    ''' a record key placed between them completes the script. A key that matches no case leaves
    ''' both halves Nothing and ddl_values unchanged.
    ''' </summary>
    Private Sub fp_FillCombo(ByVal getTable As String)
        Dim tablewanted As String = getTable
        fs_Table = tablewanted
        ' Both halves are cleared first, so a stale link from the previously chosen table cannot
        ' survive a switch.
        Session("FindURLPart1") = Nothing
        Session("FindURLPart2") = Nothing
        ' The case labels are the display keys from fp_FillList, such as "Time Entry", not the
        ' internal names assigned to fs_Table.
        Select Case tablewanted
            Case "Activity"
                fs_Table = "Activity"
                ' ddl_values shows these strings as both text and value. fp_FindValues puts the
                ' selected text into the WHERE clause as a column name, so each entry must be a
                ' real column of the table that is queried.
                Dim lArrayCombo() As String = New String(6) {"ActivityID", "ActivityDescription", _
                 "AC_CostRate", "AC_BillRate", "Other1", "Other2", "Other3"}
                ddl_values.DataSource = lArrayCombo
                ddl_values.DataBind()
                'careful. if you add other parameters to link, datagrid.js CheckChanges needs to be updated for comparison only against the first 2 parameters
                Session("FindURLPart1") = "javascript: parent.pageLoad('Activity/ActivityCodes.aspx?ActivityID="
                ' Passes the tab strip, tab caption and tab id twice: once to pageLoad along with
                ' the URL, and once to pageLoadfromTabs with null as the first argument.
                Session("FindURLPart2") = "','ts_list', '" & Session("Activity_CustomLabel") & "', 'tab_activity'); parent.pageLoadfromTabs(null, 'ts_list', '" & Session("Activity_CustomLabel") & "', 'tab_activity');"

            Case "Expense"
                fs_Table = "Expense"
                Dim lArrayCombo() As String = New String(6) {"ExpID", "ExpDescription", _
                    "ExpCost", "ExpMarkup", "Other1", "Other2", "Other3"}
                ddl_values.DataSource = lArrayCombo
                ddl_values.DataBind()

                'Activity and Expense are double link of Activity code edit has been used
                'careful. if you add other parameters to link, datagrid.js CheckChanges needs to be updated for comparison only against the first 2 parameters
                Session("FindURLPart1") = "javascript: parent.pageLoad('ExpenseCode/ExpenseCode.aspx?ExpenseID="
                Session("FindURLPart2") = "','ts_list', '" & Session("EC_CustomLabel") & "', 'tab_expense'); parent.pageLoadfromTabs(null, 'ts_list', '" & Session("EC_CustomLabel") & "', 'tab_expense');"

            Case "Client"
                fs_Table = "Client"
                Dim lArrayCombo() As String = New String(14) {"ClientID", "ClientCompany", "ClientFName", "ClientLName", "ClientMainPhone", _
                    "ClientMainFax", "ClientEmail", "ClientStreet", "ClientCity", "ClientZip", "ClientOther1", _
                    "ClientOther2", "ClientOther3", "ClientOther4", "ClientOther5"}
                ddl_values.DataSource = lArrayCombo
                ddl_values.DataBind()
                Session("FindURLPart1") = "javascript: parent.pageLoad('Client/client_Edit.aspx?ClientID="
                Session("FindURLPart2") = "','ts_list', '" & Session("Client_CustomLabel") & "', 'tab_client'); parent.pageLoadfromTabs(null, 'ts_list', '" & Session("Client_CustomLabel") & "', 'tab_client');"



            Case "Project"
                fs_Table = "Project"
                Dim lArrayCombo() As String = New String(16) {"ProjectID", "ProjectName", "ProjectStreet", "ProjectCity", "ProjectState", "ProjectZip", _
                "ClientID", "EmployeeID", "FSID", "ProjectConAmt", "ProjectOther1", _
                 "ProjectOther2", "ProjectOther3", "ProjectOther4", "ProjectOther5", "ProjectOther6", "ProjectOther7"}
                ddl_values.DataSource = lArrayCombo
                ddl_values.DataBind()
                Session("FindURLPart1") = "javascript: parent.pageLoad('Project/ProjectEdit.aspx?ProjectID="
                Session("FindURLPart2") = "','ts_list', '" & Session("gs_Project_CusLabels_0") & "', 'tab_project'); parent.pageLoadfromTabs(null, 'ts_list', '" & Session("gs_Project_CusLabels_0") & "', 'tab_project');"


            Case "Time Entry"
                ' fs_Table gets the table name without a space, which is the form ff_FilterAll and
                ' ff_MakeSQLCompatible match on.
                fs_Table = "TimeEntry"
                Dim lArrayCombo() As String = New String(13) {"TEDate", "EmployeeID", "ProjectID", "ActivityID", "TEHours", "aHours", _
                    "TECostRate", "TEBillRate", "TEDescription", "ProjectName", "TEMemo", _
                  "Other1", "Other2", "Other3"}
                ddl_values.DataSource = lArrayCombo
                ddl_values.DataBind()

                ' Session switches set before navigation so that the opened sheet shows submitted
                ' entries under the "All" filter.
                Session("ShowSubmitted") = True
                Session("SelectSubmittedFilter") = "All"
                ' Here the link's key parameter is ShowSubmittedEmpID, so the value inserted
                ' between the halves lands in that parameter.
                Session("FindURLPart1") = "javascript: parent.pageLoad('TimeExpense/TC1_AJAX.aspx?ShowSubmittedEmpID="
                Session("FindURLPart2") = "','ts_time', 'Sheet View', 'tab_sheetview'); parent.pageLoadfromTabs(null, 'ts_time', 'Sheet View', 'tab_sheetview');"


            Case "Expense Log"
                fs_Table = "ExpenseLog"
                Dim lArrayCombo() As String = New String(11) {"ELDate", "ExpID", "EmployeeID", "ProjectID", "ELUnits", _
                     "ELChgAmt", "ELCost", "ELDescription", "ELMemo", "Other1", "Other2", "Other3"}
                ddl_values.DataSource = lArrayCombo
                ddl_values.DataBind()

                Session("ShowSubmitted") = True
                Session("SelectSubmittedFilter") = "All"

                'careful. if you add other parameters to link, datagrid.js CheckChanges needs to be updated for comparison only against the first 2 parameters
                Session("FindURLPart1") = "javascript: parent.pageLoad('TimeExpense/EL1.aspx?ShowSubmittedEmpID="
                Session("FindURLPart2") = "','ts_time', '" & Session("ELCustomLabel") & "', 'tab_expenselog'); parent.pageLoadfromTabs(null, 'ts_time', '" & Session("ELCustomLabel") & "', 'tab_expenselog');"

            Case "Budget"
                fs_Table = "Budget"
                Dim lArrayCombo() As String = New String(5) {"BudgetID", "BudgetGroupDesc", "FSID", "BudgetMiscAmt", _
                  "EmployeeID", "FSExpID"}

                ddl_values.DataSource = lArrayCombo
                ddl_values.DataBind()

                Session("FindURLPart1") = "javascript: parent.pageLoad('Budget/Budget.aspx?NewBudgetIDCreatedFromEstimate="
                Session("FindURLPart2") = "','ts_management', '" & Session("Budget_CustomLabel") & "', 'tab_budget'); parent.pageLoadfromTabs(null, 'ts_management', '" & Session("Budget_CustomLabel") & "', 'tab_budget');"

            Case "Estimate"
                ' Estimate reads the same Budget table. fp_FindValues tells the two apart through
                ' the IsEstimate test.
                fs_Table = "Budget"
                Dim lArrayCombo() As String = New String(5) {"BudgetID", "BudgetGroupDesc", "FSID", "BudgetMiscAmt", _
                "EmployeeID", "FSExpID"}

                ddl_values.DataSource = lArrayCombo
                ddl_values.DataBind()

                Session("FindURLPart1") = "javascript: parent.pageLoad('Estimate/Estimate.aspx?NewlyCreatdBudgetIDFrmEstimate="
                Session("FindURLPart2") = "','ts_management', '" & Session("Estimate_CustomLabel") & "', 'tab_estimate'); parent.pageLoadfromTabs(null, 'ts_management', '" & Session("Estimate_CustomLabel") & "', 'tab_estimate');"

            Case "Client Contact"
                fs_Table = "ClientContact"
                Dim lArrayCombo() As String = New String(24) {"CliConID", "ClientID", "CliConFName", "CliConLName", "CliConMI",
                     "CliConWPhone", "CliConExt", "CliConWFax", "CliConEmail", "CliConPager", "CliConMobile", "CliConHFax",
                     "CliConHPhone", "CliConTitle", "CliConDept", "CliConDept", "CliConCompany", "CliConStreet",
                     "CliConCity", "CliConZip", "CliConState", "CliConCountry", "Other1", "Other2", "Other3"}
                ddl_values.DataSource = lArrayCombo
                ddl_values.DataBind()

                ' For Client Contact, Part 1 is the marker "ClientContactFromFind" instead of a
                ' script prefix, while Part 2 keeps the same shape as the other tables.
                Session("FindURLPart1") = "ClientContactFromFind"
                Session("FindURLPart2") = "','ts_list', '" & Session("ClientCon_CustomLabel") & "', 'tab_clientcontact'); parent.pageLoadfromTabs(null, 'ts_list', '" & Session("ClientCon_CustomLabel") & "', 'tab_clientcontact');"

            Case "Employee"
                fs_Table = "Employee"
                Dim lArrayCombo() As String = New String(18) {"EmployeeID", "EmpFName", "EmpLName", "EmpTitle", "EmpMI",
                    "EmpSSN", "EmpStreet", "EmpCity", "EmpState", "EmpZip", "EmpContact", "EmpContactRelation",
                "EmpDepartment", "EmpContactPhone", "EmpOther1", "EmpOther2", "EmpOther3", "EmpOther4", "EmpOther5"}
                ddl_values.DataSource = lArrayCombo
                ddl_values.DataBind()
                Session("FindURLPart1") = "javascript: parent.pageLoad('Employee/EmployeeView.aspx?EmployeeID="
                Session("FindURLPart2") = "','ts_list', '" & Session("gs_Employee_CusLabels_0") & "', 'tab_employee'); parent.pageLoadfromTabs(null, 'ts_list', '" & Session("gs_Employee_CusLabels_0") & "', 'tab_employee');"

            Case "Vendor"
                ' Vendor records live in the Employee table; fp_FindValues separates them from
                ' employees through IsSub.
                fs_Table = "Employee"
                Dim lArrayCombo() As String = New String(17) {"EmployeeID", "EmpLName", "EmpMI", "EmpFName", "EmpSSN", "EmpTitle",
                        "EmpStreet", "EmpCity", "EmpState", "EmpZip", "EmpContact", "EmpContactRelation",
                "EmpDepartment", "EmpOther1", "EmpOther2", "EmpOther3", "EmpOther4", "EmpOther5"}
                ddl_values.DataSource = lArrayCombo
                ddl_values.DataBind()
                Session("FindURLPart1") = "javascript: parent.pageLoad('Vendor/VendorEdit.aspx?EmployeeID="
                Session("FindURLPart2") = "','ts_list', '" & Session("VNDRCustonLabel") & "', 'tab_vendor'); parent.pageLoadfromTabs(null, 'ts_list', '" & Session("VNDRCustonLabel") & "', 'tab_vendor');"


            Case "Fee Schedule"
                fs_Table = "FeeScheduleDetail"
                Dim lArrayCombo() As String = New String(5) {"FSID", "ActivityID", "EmployeeID", "EGID", "AGID", _
                       "FSBillRate"}
                ddl_values.DataSource = lArrayCombo
                ddl_values.DataBind()
                Session("FindURLPart1") = "javascript: parent.pageLoad('FeeSchedule/ServiceFeeSchedule.aspx?FSID="
                Session("FindURLPart2") = "','ts_management', 'Fee Schedule', 'tab_sfs'); parent.pageLoadfromTabs(null, 'ts_management', 'Fee Schedule', 'tab_sfs');"

            Case "Payment"
                fs_Table = "Payment"
                Dim lArrayCombo() As String = New String(8) {"PayDate", "PayAmt", "PayMemo", "ClientID", "PayMethod", _
                       "PayRef", "PayRetainer", "PayEnteredBy", "PayModifiedBy"}
                ddl_values.DataSource = lArrayCombo
                ddl_values.DataBind()
                ' The inserted value lands in pClientID, after a flag parameter already fixed in
                ' Part 1.
                Session("FindURLPart1") = "javascript: parent.pageLoad('Payments/Payment.aspx?pViewPaymentFrmRetHistory=true&pClientID="
                Session("FindURLPart2") = "','ts_billing', 'Payment', 'tab_payment'); parent.pageLoadfromTabs(null, 'ts_billing', 'Payment', 'tab_payment');"


            Case "Transaction"
                fs_Table = "Transaction"
                Dim lArrayCombo() As String = New String(15) {"TransactionID", "PayID", "ProjectID", "ClientID", "CliConID", "EmployeeID", "TransactionDate", _
           "InvoiceDate", "TransactionInvBillAmt", "TransactionInvNum", "TransactionManInv", _
              "TransactionPayAmtApplied", "ServiceAmt", "ExpAmt", "ServiceTaxAmt", "ExpTaxAmt"}
                ddl_values.DataSource = lArrayCombo
                ddl_values.DataBind()

                Session("ShowSubmitted") = True
                Session("ShowDraftOnly") = False
                ' Also sets ShowSubmitted on and ShowDraftOnly off before the link is followed.
                Session("FindURLPart1") = "javascript: parent.pageLoad('Billing/InvReview.aspx?ShowSubmittedInvNum="
                Session("FindURLPart2") = "','ts_billing', 'Invoice Review', 'tab_invoicereview'); parent.pageLoadfromTabs(null, 'ts_billing', 'Invoice Review', 'tab_invoicereview');"

            Case "Purchase Order"
                fs_Table = "PurchaseOrder"
                Dim lArrayCombo() As String = New String(7) {"PONumber", "VendorID", "ClientID", "ProjectID", "CliConID", "ApprovedBy", "ShipToAddress", "PODate"}
                ddl_values.DataSource = lArrayCombo
                ddl_values.DataBind()
                Session("FindURLPart1") = "javascript: parent.pageLoad('PurchaseOrder/PurchaseOrder.aspx?PONumberFrmVendorHistory="
                Session("FindURLPart2") = "','ts_accounting', '" & Session("PurchaseOrder_CustomLabel") & "', 'tab_purchaseorder'); parent.pageLoadfromTabs(null, 'ts_accounting', '" & Session("PurchaseOrder_CustomLabel") & "', 'tab_purchaseorder');"


            Case "Vendor Bill"
                fs_Table = "VendorBill"
                Dim lArrayCombo() As String = New String(5) {"BillNumber", "VendorID", "BillMemo", "BillDate", "BillDueDate", "BillRef"}
                ddl_values.DataSource = lArrayCombo
                ddl_values.DataBind()
                Session("FindURLPart1") = "javascript: parent.pageLoad('VendorBills/frmVendorBills.aspx?VendorBillIDFrmOtherScreen="
                Session("FindURLPart2") = "','ts_accounting', '" & Session("VNDRCustonLabel") & " Bills', 'tab_vendorbill'); parent.pageLoadfromTabs(null, 'ts_accounting', '" & Session("VNDRCustonLabel") & " Bills', 'tab_vendorbill');"

            Case "Chart of Accounts"
                fs_Table = "AccountList"
                Dim lArrayCombo() As String = New String(4) {"AccountID", "AccountName", "AccountDesc", "ParentAccountID", "OpenBalance"}
                ddl_values.DataSource = lArrayCombo
                ddl_values.DataBind()
                Session("FindURLPart1") = "javascript: parent.pageLoad('ChartofAccounts/ChartofAccounts.aspx?AccountID="
                Session("FindURLPart2") = "','ts_accounting', 'Chart of Accounts', 'tab_chartofaccount'); parent.pageLoadfromTabs(null, 'ts_accounting', 'Chart of Accounts', 'tab_chartofaccount');"

            Case "Personal Time Off"
                fs_Table = "PTORequests"
                Dim lArrayCombo() As String = New String(5) {"DateRequested", "EmployeeID", "StartDate", "EndDate", "TotalHours", "ApprovedBy"}
                ddl_values.DataSource = lArrayCombo
                ddl_values.DataBind()
                Session("FindURLPart1") = "javascript: parent.pageLoad('PTO/PTOReview.aspx?PTOID="
                Session("FindURLPart2") = "','ts_time', 'PTO Review', 'tab_ptoreview'); parent.pageLoadfromTabs(null, 'ts_time', 'PTO Review', 'tab_ptoreview');"

            Case "Expense Fee Schedule"
                fs_Table = "FeeScheduleDetailExp"
                Dim lArrayCombo() As String = New String(5) {"FSExpID", "ExpID", "EmployeeID", "EGID", "XGID", _
                       "Amount"}
                ddl_values.DataSource = lArrayCombo
                ddl_values.DataBind()

                Session("FindURLPart1") = "javascript: parent.pageLoad('FeeSchedule/ExpenseFeeSchedule.aspx?FSExpID="
                Session("FindURLPart2") = "','ts_management', 'Expense Fee Schedule', 'tab_efs'); parent.pageLoadfromTabs(null, 'ts_management', 'Expense Fee Schedule', 'tab_efs');"

        End Select
    End Sub

#End Region

#Region " Fnd Values "

    ''' <summary>
    ''' Composes the search query for the table key in TextBox1. lsSQL receives the SELECT and FROM,
    ''' plus a join for restricted client contacts. lstr_1 receives the WHERE clause built from the
    ''' checked keyword rows. lsCriteriaEmp holds an extra AND condition and lsSortBy an ORDER BY.
    ''' Both strings go to session and the page redirects to Wbfrm_result.aspx. If nothing is
    ''' checked and the show-all option is off, a message is shown instead.
    ''' </summary>
    Private Sub fp_FindValues()
        Dim lAND As Boolean = True
        Dim lsSQL As String = String.Empty
        Dim lstr_CriteriaAll As String = String.Empty
        Dim lstr_Criteria As String = String.Empty
        Dim lsCriteriaEmp As String = String.Empty
        Dim lsSortBy As String = String.Empty
        Dim lsCriteriaCustom As String = String.Empty

        ' Square brackets are stripped from all five keyword boxes, and the cleaned text is
        ' written back into the controls before it is used in any pattern.
        txt_keyword1.Text = txt_keyword1.Text.Replace("[", "")
        txt_keyword2.Text = txt_keyword2.Text.Replace("[", "")
        txt_keyword3.Text = txt_keyword3.Text.Replace("[", "")
        txt_keyword4.Text = txt_keyword4.Text.Replace("[", "")
        txt_keyword5.Text = txt_keyword5.Text.Replace("[", "")

        ' TextBox1 was refreshed in Page_Load on this same request, so it matches the table
        ' currently selected in the list.
        getTable = TextBox1.Text
        Dim tableWanted As String = getTable
        ' Starts as the display key. Only the first six cases reassign it, for example "Time
        ' Entry" becomes "TimeEntry"; the other keys pass through unchanged to ff_FilterAll and
        ' ff_MakeSQLCompatible, whose labels use the same spellings.
        fs_Table = tableWanted
        Select Case getTable

            Case "Activity"
                fs_Table = "Activity"
                ' Key columns are renamed with AS aliases, so the result grid shows names such as
                ' ID and Description instead of the raw column names.
                lsSQL = "SELECT ActivityID as ID, ActivityDescription as Description"

                ' The rate columns are included when the user is SUPERVISOR, when security is off,
                ' or when the setting check passes. For example, a non-supervisor with security on
                ' and a false setting gets the negated condition Not(True And True And True),
                ' which is False, so the columns are left out.
                If Not (Session("gs_UserID").ToUpper <> "SUPERVISOR" And Session("gb_SecurityOn") = True And _
                        Not gf_GetSingleSecuritySetting(1, 10, 12)) Then
                    lsSQL += ", AC_CostRate as CR, AC_BillRate as BR"
                End If
                ' The three generic columns are relabelled Custom1 to Custom3 for every table that
                ' has them.
                lsSQL += ", Other1 AS Custom1, Other2 AS Custom2, Other3 AS Custom3 "

                lsSQL += " FROM Activity"

                ' Only some tables get an ORDER BY. Tables without a lsSortBy value are returned
                ' in the database's own order.
                lsSortBy = " ORDER BY ActivityID"

            Case "Expense"
                fs_Table = "Expense"
                lsSQL = "SELECT ExpID as ID, ExpDescription as Description"

                If Not (Session("gs_UserID").ToUpper <> "SUPERVISOR" And Session("gb_SecurityOn") = True And _
                        Not gf_GetSingleSecuritySetting(21, 10, 12)) Then
                    lsSQL += ", ExpCost as Cost, ExpMarkup as Markup"
                End If
                lsSQL += ", Other1 AS Custom1,  Other2 AS Custom2, Other3 AS Custom3 "

                lsSQL += " FROM Expense"

                lsSortBy = " ORDER BY ExpID"

            Case "Client"
                fs_Table = "Client"
                lsSQL = "SELECT ClientID as ID, ClientCompany as Company, ClientFName as First_Name, ClientLName as Last_Name, "
                lsSQL += "ClientMainPhone as Phone, ClientMainFax as Fax, ClientEmail as Email, "
                lsSQL += "ClientStreet as Street,ClientCity as City,ClientZip as Zip, ClientOther1 AS Custom1,"
                lsSQL += " ClientOther2 AS Custom2, ClientOther3 AS Custom3, ClientOther4 AS Custom4, ClientOther5 AS Custom5 FROM Client"
                lsSortBy = " ORDER BY ClientID"

            Case "Project"
                fs_Table = "Project"
                lsSQL = "SELECT ProjectID as ID, ProjectName as Name, ProjectStreet as Street, ProjectCity as City, "
                lsSQL += "ProjectState as State, ProjectZip as Zip, ClientID, EmployeeID, "
                lsSQL += "FSID, "
                lsSQL += "ProjectOther1 AS Custom1, ProjectOther2 AS Custom2, ProjectOther3 AS Custom3, ProjectOther4 AS Custom4, ProjectOther5  AS Custom5, ProjectOther6 AS Custom6, ProjectOther7 AS Custom7 "
                lsSQL += "FROM Project "
                lsSortBy = " ORDER BY ProjectID"

            Case "Time Entry"
                fs_Table = "TimeEntry"
                lsSQL = "SELECT EmployeeID, ProjectID,"
                lsSQL += "ActivityID, TEDate, TEHours as BHrs,aHours as AHrs, "

                ' The bill-rate column is selected only when this session switch is on; cost rate
                ' is not selected for Time Entry in either branch.
                If Session("gi_TEShowBill_CostRates") = False Then
                    lsSQL += "TEDescription as Description, ProjectName,  "
                Else
                    lsSQL += "TEBillRate as Bill_Rate,TEDescription as Description, ProjectName, "
                End If
                lsSQL += "Other1 AS Custom1, Other2 AS Custom2, Other3 AS Custom3 FROM TimeEntry"
                lsSortBy = " ORDER BY TEDate"

                ' Non-supervisors under active security, without the read-all flag, see only their
                ' own rows. lsCriteriaEmp begins with " AND", so it is valid only after a WHERE,
                ' and every path below that uses it provides one.
                If CBool(Session("gb_SecurityOn")) = True And Not (Session("gs_UserID").ToUpper = "SUPERVISOR") Then
                    'check if allowed to read only their time
                    If Session("giTERUDNUrTEs") = False Then
                        ' Single quotes in the user ID are doubled so the ID stays inside the
                        ' string literal.
                        lsCriteriaEmp = " AND (EmployeeID = '" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') "
                    End If
                End If

            Case "Expense Log"
                fs_Table = "ExpenseLog"
                lsSQL = "SELECT EmployeeID, ProjectID, ExpID AS [ExpenseID], ELDate,  ELUnits "

                ' Charge amount and cost are each added separately, depending on its own setting
                ' check. Supervisors and users with security off get both.
                If Not (Session("gs_UserID").ToUpper = "SUPERVISOR") And Session("gb_SecurityOn") = True Then

                    If gf_GetSingleSecuritySetting(10, 24, 28) Then
                        lsSQL += ", ELChgAmt as Charge_Amount"
                    End If
                    If gf_GetSingleSecuritySetting(10, 26, 28) Then
                        lsSQL += ", ELCost as Cost"
                    End If
                Else
                    lsSQL += ", ELChgAmt as Charge_Amount"
                    lsSQL += ", ELCost as Cost"
                End If
                lsSQL += ",ELDescription as Description, "
                lsSQL += "Other1 AS Custom1, Other2 AS Custom2, Other3 AS Custom3 FROM ExpenseLog"
                lsSortBy = " ORDER BY ELDate"

                If CBool(Session("gb_SecurityOn")) = True And Not (Session("gs_UserID").ToUpper = "SUPERVISOR") Then
                    'check if allowed to read only their time
                    If Session("giELReadAllEmpData") = False Then
                        lsCriteriaEmp = " AND (EmployeeID = '" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') "
                    End If
                End If

            Case "Budget"
                ' Budget gets no sort order, and its extra condition limits the rows to
                ' non-estimates.
                lsSQL = "SELECT BudgetID, BudgetGroupDesc as Description, FSID as [Fee Schedule], BudgetMiscAmt as [Misc Amount], "
                lsSQL += "EmployeeID, Status, "
                lsSQL += "FSExpID as [Expense Fee Schedule] "
                lsSQL += "FROM Budget"
                ' IsEstimate = 0 marks budgets. The Estimate case below uses the opposite test on
                ' the same table.
                lsCriteriaEmp = " AND IsEstimate = 0"

            Case "Estimate"
                lsSQL = "SELECT BudgetID as EstimateID , BudgetGroupDesc as Description, FSID as [Fee Schedule], BudgetMiscAmt as [Misc Amount], "
                lsSQL += "EmployeeID, Status, "
                lsSQL += "FSExpID as [Expense Fee Schedule] "
                lsSQL += "FROM Budget"
                ' Any nonzero IsEstimate counts as an estimate.
                lsCriteriaEmp = " AND IsEstimate <> 0"


            Case "Client Contact"
                lsSQL = "SELECT CliConID as ContactID, ClientContact.ClientID, CliConFName as [First Name], "
                lsSQL += "CliConLName as [Last Name], CliConMI as MI, CliConWPhone as [Work Phone], "
                lsSQL += "CliConExt as Extension, CliConWFax as [Work Fax], CliConEmail as Email, "
                lsSQL += "CliConPager as Pager, CliConMobile as Mobile, CliConHFax as [Home Fax], "
                lsSQL += "CliConDept as Department, "
                lsSQL += "CliConHPhone as [Home Phone], CliConTitle as Title,  "
                lsSQL += "CliConCompany as Company, CliConStreet as Street, "
                lsSQL += "CliConCity as City, CliConState as State, CliConZip as Zip, "
                lsSQL += "CliConCountry as Country, "
                lsSQL += "Other1 as Custom1, Other2 as Custom2, Other3 as Custom3 "
                lsSQL += "FROM ClientContact "

                ' Restricts the contacts for a non-supervisor when security is on and the client
                ' employee-control skip flag is off. The join is placed after FROM and before the
                ' WHERE appended later, so the keyword criteria still apply.
                If Session("giClient_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True _
                   And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then

                    ' The inner subquery takes the ControlID values of this user's EmployeeControl
                    ' rows with ControlType = 1 and matches them to Project.ProjectID. The
                    ' distinct ClientIDs of those projects then filter ClientContact through the
                    ' inner join.
                    lsSQL += "INNER JOIN (SELECT DISTINCT CLIENTID AS ECClientID FROM Project INNER JOIN "
                    lsSQL += "(SELECT ControlID FROM EmployeeControl WHERE ControlType =1 AND "
                    lsSQL += "EmployeeControl.EmployeeID = '" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') EC2 "
                    lsSQL += "ON Project.ProjectID = EC2.ControlID) EC "
                    lsSQL += "ON ClientContact.ClientID = EC.ECClientID "
                End If

            Case "Employee"
                lsSQL = "SELECT EmployeeID, EmpFName as [First Name], EmpLName as [Last Name], EmpTitle as Title, EmpStreet as Street, "
                lsSQL += " EmpCity as City, EmpState as State, EmpZip as Zip, EmpContact as Contact, EmpDepartment as Department, "
                lsSQL += "EmpContactPhone as [Contact Phone], EmpHPhone as [Home Phone], EmpHFax as [Home Fax], "
                lsSQL += "EmpOther1 as Custom1, EmpOther2 as Custom2, EmpOther3 as Custom3, EmpOther4 as Custom4, EmpOther5 as Custom5 FROM Employee "
                ' Employee and Vendor share the Employee table and are split on IsSub: zero here,
                ' nonzero in the Vendor case.
                lsCriteriaEmp = " AND IsSub = 0"

            Case "Vendor"
                lsSQL = "SELECT EmployeeID as VendorID, EmpFName as [First Name], EmpLName as [Last Name], EmpTitle as Title, EmpStreet as Street, "
                lsSQL += " EmpCity as City, EmpState as State, EmpZip as Zip, EmpContact as Contact, EmpDepartment as Department, "
                lsSQL += "EmpContactPhone as [Contact Phone], EmpHPhone as [Home Phone], EmpHFax as [Home Fax], "
                lsSQL += "EmpOther1 as Custom1, EmpOther2 as Custom2, EmpOther3 as Custom3, EmpOther4 as Custom4, EmpOther5 as Custom5 FROM Employee "
                lsCriteriaEmp = " AND IsSub <> 0"


            ' From Fee Schedule down, the cases add neither a sort order nor an extra condition.
            Case "Fee Schedule"
                lsSQL = "SELECT FSID as ID, ActivityID, "
                lsSQL += "FSBillRate as [Bill Rate], FSOTMulti as [OT Multiplier], EmployeeID, "
                lsSQL += "FSDirectMulti as [Direct Multiplier], EGID as [Expense GroupID], AGID as [Activity GroupID], "
                lsSQL += "FSBRMarkup as Markup, FSCostRate as [Cost Rate], FSMinHours as [Minimum Hours] "
                lsSQL += "FROM FeeScheduleDetail"

            Case "Payment"
                lsSQL = "SELECT Payment.ClientID, PayAmt as [Payment Amount], PayDate as [Payment Date], PayMethod as [Payment Method], "
                lsSQL += "PayRef as Reference, PayRetainer as Retainer FROM Payment "

            Case "Transaction"
                lsSQL = "SELECT TransactionInvNum as [Invoice Number], ProjectID, ClientID, CliConID as [Client ContactID], TransactionDate as [Transaction Date], "
                lsSQL += "InvoiceDate as [Invoice Date], TransactionInvBillAmt as [Bill Amount], "
                lsSQL += "InvRetainerAmtApplied as [Retainer Amount Applied], TransactionInvStatus as [Invoice Status], TransactionJointInv as [Is Joint Invoice], "
                lsSQL += "TransactionManInv as [Is ManualInvoice], TransactionPayAmtApplied as [Pay Amount Applied], ServiceAmt as [Service Amount], ExpAmt as [Expense Amount], "
                lsSQL += "ServiceTaxAmt as [Service Tax Amount], ExpTaxAmt as [Expense Tax Amount] FROM TransactionTable "

            Case "Purchase Order"
                lsSQL = "SELECT PONumber as [PurchaseOrder Number], PODate as [PurchaseOrder Date], VendorID, ClientID, ProjectID, "
                lsSQL += "CliConID as [Client ContactID], ShipToAddress, ApprovedBy "
                lsSQL += " FROM PurchaseOrder "

            Case "Vendor Bill"
                lsSQL = "SELECT VendorBillID, BillNumber as [VendorBill Number], BillDate as [VendorBill Date], VendorID, BillDueDate, BillRef "
                lsSQL += " FROM VendorBill "

            Case "Chart of Accounts"
                lsSQL = "SELECT AccountID, AccountName, ParentAccountID, AccountDesc, OpenBalance "
                lsSQL += " FROM AccountList "

            Case "Personal Time Off"
                lsSQL = "SELECT PTOID, DateRequested, EmployeeID, StartDate, EndDate, TotalHours, ApprovedBy "
                lsSQL += " FROM PTORequests "

            Case "Expense Fee Schedule"
                lsSQL = "SELECT FSExpID as ID, ExpID as ExpenseID, "
                lsSQL += "Amount, EmployeeID, "
                lsSQL += "EGID as [Employee GroupID], XGID as [Expense GroupID], "
                lsSQL += "FSExpMarkup as Markup, ExpCost as [Expense Cost] "
                lsSQL += "FROM FeeScheduleDetailExp "

        End Select


        ' The key held in fs_Table selects the schema query inside ff_FilterAll and
        ' ff_MakeSQLCompatible.
        lstr_Criteria = fs_Table
        Dim lstr_1 As String = ""
        Dim lstr_2 As String = ""
        ' Each of the five rows is used only when its checkbox is on. Every row searches the same
        ' field, the one chosen in ddl_values, with its own keyword and match type; only the
        ' all-fields option changes that.
        If ckb_1.Checked Then
            If lstr_1 = "" Then
                lstr_1 = " WHERE "
            End If

            ' This value is replaced in both branches below before it is used.
            lstr_2 = Trim(txt_keyword1.Text) + ""
            ' The first chk_optall option switches from the single chosen field to an OR across
            ' every column that ff_FilterAll finds for the table.
            If chk_optall.Items(0).Selected = True Then
                lstr_2 = ff_FilterAll(lstr_Criteria, Trim(txt_keyword1.Text), Trim(cmbMatch1.SelectedItem.Text))
            Else
                ' The field name gets a trailing space. ff_MakeSQLCompatible trims it when
                ' matching columns, and the inline patterns below rely on it to separate the field
                ' from the operator.
                lstr_2 = Trim(ddl_values.SelectedItem.Text) + " "

                ' Providers other than "SQL" get plain LIKE or = patterns inline. SQL goes through
                ' ff_MakeSQLCompatible so that Decimal columns can be compared as text through
                ' CONVERT.
                Select Case UCase(Session("gs_DataProvider"))
                    Case "SQL"
                        Select Case cmbMatch1.SelectedItem.Text
                            Case "Any Part of Field"
                                ' All three SQL match types call the same function, which receives
                                ' the match text and branches on it internally.
                                lstr_2 = ff_MakeSQLCompatible(lstr_Criteria, lstr_2, txt_keyword1.Text, Trim(cmbMatch1.SelectedItem.Text))
                            Case "Whole Field"
                                lstr_2 = ff_MakeSQLCompatible(lstr_Criteria, lstr_2, txt_keyword1.Text, Trim(cmbMatch1.SelectedItem.Text))
                            Case "Start of Field"
                                lstr_2 = ff_MakeSQLCompatible(lstr_Criteria, lstr_2, txt_keyword1.Text, Trim(cmbMatch1.SelectedItem.Text))
                        End Select
                    ' Example for a provider other than SQL: field ActivityDescription, Any Part
                    ' of Field, keyword pay. The term becomes "ActivityDescription  LIKE '%pay%'".
                    Case Else
                        Select Case cmbMatch1.SelectedItem.Text
                            Case "Any Part of Field"
                                lstr_2 = lstr_2 + " LIKE '%" + Replace(txt_keyword1.Text, "'", "''") + "%'"
                            Case "Whole Field"
                                ' Whole Field is an exact equality against the quoted keyword,
                                ' with no wildcards added.
                                lstr_2 = lstr_2 + " = '" + Replace(txt_keyword1.Text, "'", "''") + "'"
                            Case "Start of Field"
                                ' Start of Field anchors the keyword at the start by adding % only
                                ' at the end.
                                lstr_2 = lstr_2 + " LIKE '" + Replace(txt_keyword1.Text, "'", "''") + "%'"
                        End Select
                End Select
            End If
            ' Each row's term is wrapped in its own parentheses, so an OR inside an all-fields
            ' term cannot bind to the neighbouring AND or OR.
            lstr_1 = lstr_1 + "(" + lstr_2 + ")"
        End If

        ' Rows 2 to 5 open the WHERE clause themselves when every earlier row was off. Otherwise
        ' they join the clause with the connector chosen in chk1 to chk4; row 2 uses chk1, row 3
        ' uses chk2, and so on.
        If ckb_2.Checked Then
            If lstr_1 = "" Then
                lstr_1 = " WHERE "
            Else
                ' The first item of the connector list selected means AND; anything else joins
                ' with OR.
                If chk1.Items(0).Selected = True Then
                    lstr_1 = lstr_1 + " AND "
                Else
                    lstr_1 = lstr_1 + " OR "
                End If
            End If

            ' Same construction as row 1, but with the second keyword box and match list.
            If chk_optall.Items(0).Selected = True Then
                lstr_2 = ff_FilterAll(lstr_Criteria, Trim(txt_keyword2.Text), Trim(cmbMatch2.SelectedItem.Text))
            Else
                lstr_2 = Trim(ddl_values.SelectedItem.Text) + " "

                Select Case UCase(Session("gs_DataProvider"))
                    Case "SQL"
                        Select Case cmbMatch2.SelectedItem.Text
                            Case "Any Part of Field"
                                lstr_2 = ff_MakeSQLCompatible(lstr_Criteria, lstr_2, txt_keyword2.Text, Trim(cmbMatch2.SelectedItem.Text))
                            Case "Whole Field"
                                lstr_2 = ff_MakeSQLCompatible(lstr_Criteria, lstr_2, txt_keyword2.Text, Trim(cmbMatch2.SelectedItem.Text))
                            Case "Start of Field"
                                lstr_2 = ff_MakeSQLCompatible(lstr_Criteria, lstr_2, txt_keyword2.Text, Trim(cmbMatch2.SelectedItem.Text))
                        End Select
                    Case Else
                        Select Case cmbMatch2.SelectedItem.Text
                            Case "Any Part of Field"
                                lstr_2 = lstr_2 + " LIKE '%" + Replace(txt_keyword2.Text, "'", "''") + "%'"
                            Case "Whole Field"
                                lstr_2 = lstr_2 + " = '" + Replace(txt_keyword2.Text, "'", "''") + "'"
                            Case "Start of Field"
                                lstr_2 = lstr_2 + " LIKE '" + Replace(txt_keyword2.Text, "'", "''") + "%'"
                        End Select
                End Select
            End If
            lstr_1 = lstr_1 + "(" + lstr_2 + ")"
        End If

        ' Row 3 builds the same way as row 2, connected through chk2.
        If ckb_3.Checked Then
            If lstr_1 = "" Then
                lstr_1 = " WHERE "
            Else
                If chk2.Items(0).Selected = True Then
                    lstr_1 = lstr_1 + " AND "
                Else
                    lstr_1 = lstr_1 + " OR "
                End If
            End If

            If chk_optall.Items(0).Selected = True Then
                lstr_2 = ff_FilterAll(lstr_Criteria, Trim(txt_keyword3.Text), Trim(cmbMatch3.SelectedItem.Text))
            Else
                lstr_2 = Trim(ddl_values.SelectedItem.Text) + " "

                Select Case UCase(Session("gs_DataProvider"))
                    Case "SQL"
                        Select Case cmbMatch3.SelectedItem.Text
                            Case "Any Part of Field"
                                lstr_2 = ff_MakeSQLCompatible(lstr_Criteria, lstr_2, txt_keyword3.Text, Trim(cmbMatch3.SelectedItem.Text))
                            Case "Whole Field"
                                lstr_2 = ff_MakeSQLCompatible(lstr_Criteria, lstr_2, txt_keyword3.Text, Trim(cmbMatch3.SelectedItem.Text))
                            Case "Start of Field"
                                lstr_2 = ff_MakeSQLCompatible(lstr_Criteria, lstr_2, txt_keyword3.Text, Trim(cmbMatch3.SelectedItem.Text))
                        End Select
                    Case Else
                        Select Case cmbMatch3.SelectedItem.Text
                            Case "Any Part of Field"
                                lstr_2 = lstr_2 + " LIKE '%" + Replace(txt_keyword3.Text, "'", "''") + "%'"
                            Case "Whole Field"
                                lstr_2 = lstr_2 + " = '" + Replace(txt_keyword3.Text, "'", "''") + "'"
                            Case "Start of Field"
                                lstr_2 = lstr_2 + " LIKE '" + Replace(txt_keyword3.Text, "'", "''") + "%'"
                        End Select
                End Select
            End If
            lstr_1 = lstr_1 + "(" + lstr_2 + ")"
        End If

        ' Row 4 builds the same way, connected through chk3.
        If ckb_4.Checked Then
            If lstr_1 = "" Then
                lstr_1 = " WHERE "
            Else
                If chk3.Items(0).Selected = True Then
                    lstr_1 = lstr_1 + " AND "
                Else
                    lstr_1 = lstr_1 + " OR "
                End If
            End If

            If chk_optall.Items(0).Selected = True Then
                lstr_2 = ff_FilterAll(lstr_Criteria, Trim(txt_keyword4.Text), Trim(cmbMatch4.SelectedItem.Text))
            Else
                lstr_2 = Trim(ddl_values.SelectedItem.Text) + " "

                Select Case UCase(Session("gs_DataProvider"))
                    Case "SQL"
                        Select Case cmbMatch4.SelectedItem.Text
                            Case "Any Part of Field"
                                lstr_2 = ff_MakeSQLCompatible(lstr_Criteria, lstr_2, txt_keyword4.Text, Trim(cmbMatch4.SelectedItem.Text))
                            Case "Whole Field"
                                lstr_2 = ff_MakeSQLCompatible(lstr_Criteria, lstr_2, txt_keyword4.Text, Trim(cmbMatch4.SelectedItem.Text))
                            Case "Start of Field"
                                lstr_2 = ff_MakeSQLCompatible(lstr_Criteria, lstr_2, txt_keyword4.Text, Trim(cmbMatch4.SelectedItem.Text))
                        End Select
                    Case Else
                        Select Case cmbMatch4.SelectedItem.Text
                            Case "Any Part of Field"
                                lstr_2 = lstr_2 + " LIKE '%" + Replace(txt_keyword4.Text, "'", "''") + "%'"
                            Case "Whole Field"
                                lstr_2 = lstr_2 + " = '" + Replace(txt_keyword4.Text, "'", "''") + "'"
                            Case "Start of Field"
                                lstr_2 = lstr_2 + " LIKE '" + Replace(txt_keyword4.Text, "'", "''") + "%'"
                        End Select
                End Select
            End If
            lstr_1 = lstr_1 + "(" + lstr_2 + ")"
        End If

        ' Row 5 builds the same way, connected through chk4.
        If ckb_5.Checked Then
            If lstr_1 = "" Then
                lstr_1 = " WHERE "
            Else
                If chk4.Items(0).Selected = True Then
                    lstr_1 = lstr_1 + " AND "
                Else
                    lstr_1 = lstr_1 + " OR "
                End If
            End If

            If chk_optall.Items(0).Selected = True Then
                lstr_2 = ff_FilterAll(lstr_Criteria, Trim(txt_keyword5.Text), Trim(cmbMatch5.SelectedItem.Text))
            Else

                lstr_2 = Trim(ddl_values.SelectedItem.Text) + " "

                Select Case UCase(Session("gs_DataProvider"))
                    Case "SQL"
                        Select Case cmbMatch5.SelectedItem.Text
                            Case "Any Part of Field"
                                lstr_2 = ff_MakeSQLCompatible(lstr_Criteria, lstr_2, txt_keyword5.Text, Trim(cmbMatch5.SelectedItem.Text))
                            Case "Whole Field"
                                lstr_2 = ff_MakeSQLCompatible(lstr_Criteria, lstr_2, txt_keyword5.Text, Trim(cmbMatch5.SelectedItem.Text))
                            Case "Start of Field"
                                lstr_2 = ff_MakeSQLCompatible(lstr_Criteria, lstr_2, txt_keyword5.Text, Trim(cmbMatch5.SelectedItem.Text))
                        End Select
                    Case Else
                        Select Case cmbMatch5.SelectedItem.Text
                            Case "Any Part of Field"
                                lstr_2 = lstr_2 + " LIKE '%" + Replace(txt_keyword5.Text, "'", "''") + "%'"
                            Case "Whole Field"
                                lstr_2 = lstr_2 + " = '" + Replace(txt_keyword5.Text, "'", "''") + "'"
                            Case "Start of Field"
                                lstr_2 = lstr_2 + " LIKE '" + Replace(txt_keyword5.Text, "'", "''") + "%'"
                        End Select
                End Select
            End If
            lstr_1 = lstr_1 + "(" + lstr_2 + ")"
        End If

        ' Any earlier status message is hidden before deciding which of the three outcomes below
        ' applies.
        lblStatus.Attributes.Add("display", "none")
        lblStatus.Visible = False
        ' With no row checked and the second chk_optall option selected, every record is requested
        ' through a LIKE '%' test on the chosen field. In SQL that test excludes rows whose field
        ' is NULL. This branch appends no sort order.
        If lstr_1 = "" And chk_optall.Items(1).Selected = True Then

            ' lsCriteriaEmp is appended here too, so the own-rows and IsEstimate/IsSub limits hold
            ' even when everything is listed.
            lstr_1 = " WHERE " + Trim(ddl_values.SelectedItem.Text) + " LIKE '%'" + lsCriteriaEmp

            Session("sSQl") = lsSQL
            Session("ls_criteria") = lstr_1
            ' Response.Redirect ends the current response, so nothing after it runs for this
            ' branch.
            Response.Redirect("Wbfrm_result.aspx")
        ElseIf lstr_1 = "" Then
            ' No row checked and show-all off: no query is built, and the message asks for a
            ' keyword.
            lblStatus.Attributes.Add("display", "block")
            lblStatus.Visible = True
            lblStatus.InnerText = "Please make sure you have entered the keyword to search for in the above search criteria panel."

        Else
            ' Substring(7) drops the leading " WHERE " (seven characters) so the whole clause can
            ' be parenthesised before the extra condition and sort are added. Example: " WHERE (A)
            ' OR (B)" becomes " WHERE ((A) OR (B)) AND IsSub = 0", so the AND applies to both
            ' rows.
            lstr_1 = " WHERE (" + lstr_1.Substring(7) + ")" + lsCriteriaEmp + lsSortBy
            ' A * or ? typed by the user turns on wildcard mode for the whole clause, including
            ' the parts built from other rows.
            If lstr_1.Contains("*") = True Or lstr_1.Contains("?") = True Then
                ' Every % is removed, including the ones added automatically for Any Part or Start
                ' of Field. Only the user's own wildcards then remain.
                lstr_1 = lstr_1.Replace("%", "")
                lstr_1 = lstr_1.Replace("*", "%")
                ' Example: Any Part of Field with keyword ab* first gives LIKE '%ab*%'. Removing %
                ' gives 'ab*', and mapping * to % gives LIKE 'ab%'. A ? becomes the
                ' single-character wildcard _.
                lstr_1 = lstr_1.Replace("?", "_")
            End If
            ' The SELECT and the WHERE/ORDER part are stored separately. The result page receives
            ' them only through these session keys.
            Session("sSQl") = lsSQL
            Session("ls_criteria") = lstr_1
            Response.Redirect("Wbfrm_result.aspx")
        End If
    End Sub

#End Region

#Region " Filter All "
    ''' <summary>
    ''' Builds an OR of match tests across every column of the table. It finds the columns by
    ''' running a schema-only SELECT (WHERE 1=2) and reading the DataTable's columns, not a
    ''' hard-coded list. The columns of this query can differ from the display SELECT in
    ''' fp_FindValues. The string stops growing once it passes 1149 characters, so columns after
    ''' that point are not searched.
    ''' </summary>
    Private Function ff_FilterAll(ByVal tablewanted As String, ByVal ValToFind As String, ByVal matchtype As String) As String
        Dim lsCriteria As String = String.Empty
        Dim lAdapter As OleDbDataAdapter
        Dim lsField As String
        Dim lCount As Integer
        Dim lOpt As String = String.Empty
        Dim liCount As Integer
        Dim lsSelect As String = String.Empty
        Dim lsCompare As String = "" 'temp compare string
        Dim liCountLoop As Integer = 0

        Dim ltype As Type
        ' Single quotes in the keyword are doubled once here. Every pattern built below embeds
        ' ValToFind inside a quoted literal.
        ValToFind = Replace(ValToFind, "'", "''")
        lsField = ""
        ' The labels must match fs_Table as fp_FindValues sets it, for example "ExpenseLog" and
        ' "TimeEntry" but "Client Contact" with its space.
        Select Case tablewanted
            Case "Activity"
                ' WHERE 1=2 returns no rows, but the column names and types still come back, and
                ' those are all this function needs.
                lsSelect = "SELECT ActivityID, ActivityDescription, Other1, Other2, Other3, "
                lsSelect += "AC_BillRate FROM Activity WHERE 1=2;"

            Case "Expense"
                lsSelect = "SELECT ExpID, ExpDescription, Other1,  Other2, Other3, "
                lsSelect += "ExpMarkup FROM Expense WHERE 1=2;"

            Case "Client"
                lsSelect = "SELECT ClientID, ClientCompany, ClientFName, ClientLName, ClientOther1, "
                lsSelect += "ClientOther2, ClientOther3, ClientOther4, ClientOther5, "
                lsSelect += "ClientMainPhone, ClientMainFax, ClientEmail, "
                lsSelect += "ClientStreet,ClientCity,"
                lsSelect += "ClientZip FROM Client WHERE 1=2;"

            Case "ExpenseLog"
                lsSelect = "SELECT ELDate, ExpID, EmployeeID, ProjectID, ELUnits, "
                lsSelect += "Other1, Other2, Other3, "
                lsSelect += "ELChgAmt,ELDescription FROM ExpenseLog WHERE 1=2;"

            Case "Project"
                lsSelect = "SELECT Project.ProjectID, Project.ProjectName, Project.ProjectStreet, Project.ProjectCity, "
                lsSelect += "Project.ProjectOther1, Project.ProjectOther2, Project.ProjectOther3, Project.ProjectOther4, Project.ProjectOther5, Project.ProjectOther6, Project.ProjectOther7, "
                lsSelect += "Project.ProjectState, Project.ProjectZip, Project.ClientID, Project.EmployeeID, "
                lsSelect += "Project.FSID, Project.ProjectConAmt FROM Project WHERE 1=2;"

            Case "TimeEntry"
                lsSelect = "SELECT TimeEntry.TEDate, TimeEntry.EmployeeID, TimeEntry.ProjectID, TimeEntry.ActivityID,TimeEntry.TEHours, "
                lsSelect += "TimeEntry.aHours, TimeEntry.TECostRate,TimeEntry.TEBillRate, TimeEntry.TEDescription, TimeEntry.ProjectName, "
                lsSelect += "TimeEntry.Other1, TimeEntry.Other2, TimeEntry.Other3 "
                lsSelect += "FROM TimeEntry WHERE 1=2; "

            Case "Budget"
                lsSelect = "SELECT BudgetID, BudgetGroupDesc, FSID, BudgetMiscAmt, "
                lsSelect += "EmployeeID, Status, "
                lsSelect += "FSExpID "
                lsSelect += "FROM Budget WHERE 1=2"

            Case "Estimate"
                lsSelect = "SELECT BudgetID, BudgetGroupDesc, FSID, BudgetMiscAmt, "
                lsSelect += "EmployeeID, Status, "
                lsSelect += "FSExpID "
                lsSelect += "FROM Budget WHERE 1=2"

            Case "Client Contact"
                lsSelect = "SELECT CliConID, ClientContact.ClientID, CliConFName, "
                lsSelect += "CliConLName, CliConMI, CliConWPhone, "
                lsSelect += "CliConExt, CliConWFax, CliConEmail, "
                lsSelect += "CliConPager, CliConMobile, CliConHFax, "
                lsSelect += "CliConDept, CliConHPhone, CliConTitle,  "
                lsSelect += "CliConCompany, CliConStreet, CliConStreet2, "
                lsSelect += "CliConCity, CliConState, CliConZip, CliConCountry, "
                lsSelect += "Other1, Other2, Other3 "
                lsSelect += "FROM ClientContact WHERE 1=2"

            Case "Employee"
                lsSelect = "SELECT EmployeeID, EmpFName, EmpLName, EmpTitle, EmpStreet, EmpSSN, "
                lsSelect += "EmpStreet2, EmpCity, EmpState, EmpZip, EmpContact, EmpDepartment, "
                lsSelect += "EmpContactPhone, EmpHPhone, EmpHFax, "
                lsSelect += "EmpOther1, EmpOther2, EmpOther3, EmpOther4, EmpOther5 "
                lsSelect += "FROM Employee WHERE 1=2"

            Case "Vendor"
                lsSelect = "SELECT EmployeeID, EmpFName, EmpLName, EmpTitle, EmpStreet, EmpSSN, "
                lsSelect += "EmpStreet2, EmpCity, EmpState, EmpZip, EmpContact, EmpDepartment, "
                lsSelect += "EmpContactPhone, EmpHPhone, EmpHFax, "
                lsSelect += "EmpOther1, EmpOther2, EmpOther3, EmpOther4, EmpOther5 "
                lsSelect += "FROM Employee WHERE 1=2"

            Case "Fee Schedule"
                lsSelect = "SELECT FSID, ActivityID, "
                lsSelect += "FSBillRate, FSOTMulti, EmployeeID, "
                lsSelect += "FSDirectMulti, EGID, AGID, "
                lsSelect += "FSBRMarkup, FSCostRate, FSMinHours "
                lsSelect += "FROM FeeScheduleDetail WHERE 1=2"

            Case "Payment"
                lsSelect = "SELECT PayID, Payment.ClientID, PayAmt, PayDate, PayMethod, "
                lsSelect += "PayRef, PayRetainer FROM Payment WHERE 1=2"

            Case "Transaction"
                lsSelect = "SELECT TransactionID, PayID, ProjectID, ClientID, CliConID, TransactionDate, "
                lsSelect += "InvoiceDate, TransactionInvBillAmt, TransactionInvNum, "
                lsSelect += "InvRetainerAmtApplied, TransactionInvStatus, TransactionJointInv, "
                lsSelect += "TransactionManInv, TransactionPayAmtApplied, ServiceAmt, ExpAmt, "
                lsSelect += "ServiceTaxAmt, ExpTaxAmt FROM TransactionTable WHERE 1=2"

            Case "Purchase Order"
                lsSelect = "SELECT PONumber, PODate, VendorID, ClientID, ProjectID, "
                lsSelect += "CliConID, ShipToAddress, ApprovedBy "
                lsSelect += " FROM PurchaseOrder WHERE 1=2"

            Case "Vendor Bill"
                lsSelect = "SELECT BillNumber, BillDate, VendorID, BillDueDate, BillRef "
                lsSelect += " FROM VendorBill WHERE 1=2"

            Case "Chart of Accounts"
                lsSelect = "SELECT AccountID, AccountName, ParentAccountID, AccountDesc, OpenBalance "
                lsSelect += " FROM AccountList WHERE 1=2"

            Case "Personal Time Off"
                lsSelect = "SELECT DateRequested, EmployeeID, StartDate, EndDate, TotalHours, ApprovedBy "
                lsSelect += " FROM PTORequests WHERE 1=2"

            Case "Expense Fee Schedule"
                lsSelect = "SELECT FSExpID, ExpID, "
                lsSelect += "Amount, EmployeeID, "
                lsSelect += "EGID, XGID, "
                lsSelect += "FSExpMarkup, ExpCost "
                lsSelect += "FROM FeeScheduleDetailExp WHERE 1=2"

        End Select

        ' The shared session connection is cast to OleDbConnection. A data adapter opens a closed
        ' connection for Fill and closes it again afterwards.
        lAdapter = New OleDbDataAdapter(lsSelect, CType(Session("cnGlobal"), OleDbConnection))
        dtCmbFields = Nothing
        dtCmbFields = New DataTable("Fields")

        ' Fill adds one column per selected field, typed to the provider's .NET type, even though
        ' no row is returned.
        lAdapter.Fill(dtCmbFields)

        ' The loop visits the columns in SELECT order. The 1149-character cap can therefore cut
        ' off the columns listed last.
        lCount = dtCmbFields.Columns.Count
        lOpt = ""
        For liCount = 0 To lCount - 1
            ' For Project and Client, columns of other types jump straight to the generic clause
            ' at the label. The Decimal CONVERT block below applies only to four other tables, so
            ' for these two tables both routes produce the same generic clause.
            If UCase(tablewanted) = "PROJECT" Or UCase(tablewanted) = "CLIENT" Then
                ltype = dtCmbFields.Columns(liCount).DataType

                ' The SQL provider also treats TimeSpan as text-like; other providers accept only
                ' DateTime and String before the label.
                Select Case CStr(Session("gs_DataProvider")).ToUpper
                    Case "SQL"
                        If Not (ltype Is System.Type.GetType("System.TimeSpan")) And _
                            Not (ltype Is System.Type.GetType("System.String")) And _
                            Not (ltype Is System.Type.GetType("System.DateTime")) Then

                            GoTo filterIntOrData
                        End If
                    Case Else
                        If Not (ltype Is System.Type.GetType("System.DateTime")) And _
                            Not (ltype Is System.Type.GetType("System.String")) Then

                            GoTo filterIntOrData
                        End If
                End Select
            End If

            ' Only the SQL provider and only TimeEntry, ExpenseLog, Activity and Expense receive
            ' the extra CONVERT clause for Decimal columns.
            Select Case CStr(Session("gs_DataProvider")).ToUpper
                Case "SQL"
                    If UCase(tablewanted) = "TIMEENTRY" Or UCase(tablewanted) = "EXPENSELOG" Or _
                         UCase(tablewanted) = "ACTIVITY" Or UCase(tablewanted) = "EXPENSE" Then

                        ltype = dtCmbFields.Columns(liCount).DataType
                        ' For such a Decimal column, a CONVERT clause is added here and then the
                        ' plain clause after the label is added too, so the column appears twice
                        ' in the OR list.
                        If ltype Is System.Type.GetType("System.Decimal") Then

                            If lsCriteria <> "" Then lsCriteria += " OR "
                            lsField = dtCmbFields.Columns(liCount).Caption
                            ' CONVERT to char(20) lets a LIKE pattern run against a numeric
                            ' column. The name is bracketed, for example
                            ' CONVERT(char(20),[TEHours]).
                            lsField = "CONVERT(char(20),[" & Trim(lsField) & "])"

                            Select Case matchtype
                                Case "Any Part of Field"
                                    lsField = lsField + " LIKE '%" + ValToFind + "%'"
                                Case "Whole Field"
                                    lsField = lsField + " = '" + ValToFind + "'"
                                Case "Start of Field"
                                    lsField = lsField + " LIKE '" + ValToFind + "%'"
                            End Select

                            lsCriteria += lsField
                            ' Once the string passes 1149 characters the loop stops. The current
                            ' column's clause is already included, but no further column is added.
                            If Len(lsCriteria) > 1149 Then
                                Exit For
                            End If

                        End If
                    End If
            End Select
' Both jump paths and the fall-through meet here, so every column visited in the loop gets this
' generic clause.
filterIntOrData:
            'already been processed by convert(char(20),numbercol) for SQL, continuing her for Access too
            If lsCriteria <> "" Then lsCriteria += " OR "

            ' Caption equals the column name unless something has changed it. The name is not
            ' bracketed here, unlike in the CONVERT clause.
            lsField = dtCmbFields.Columns(liCount).Caption
            lsField = Trim(lsField) + " "

            Select Case matchtype
                Case "Any Part of Field"
                    lsField = lsField + " LIKE '%" + ValToFind + "%'"
                Case "Whole Field"
                    ' In the all-fields mode, Whole Field uses LIKE with no wildcards rather than
                    ' =, which gives an exact text match.
                    lsField = lsField + " LIKE '" + ValToFind + "'"
                Case "Start of Field"
                    lsField = lsField + " LIKE '" + ValToFind + "%'"
            End Select

            lsCriteria += lsField
            ' The same cap is applied after each generic clause.
            If Len(lsCriteria) > 1149 Then
                Exit For
            End If

        Next liCount
        ' Returns the raw OR list. The caller wraps it in parentheses before joining it to other
        ' rows.
        ff_FilterAll = lsCriteria
    End Function

#End Region

#Region " Make SQL Compatible "

    ''' <summary>
    ''' Builds the SQL-provider condition for one chosen field. The field's type is looked up in a
    ''' schema-only query on the same table list as ff_FilterAll. The comparison form depends on
    ''' that type, the match type and whether the keyword is numeric. A field missing from the
    ''' schema query still gets a plain text condition from the fallback at the end.
    ''' </summary>
    Private Function ff_MakeSQLCompatible(ByVal tablewanted As String, ByVal FieldName As String, ByVal ValToFind As String, ByVal matchtype As String) As String

        Dim lsSelect As String = String.Empty
        Dim lAdapter As OleDbDataAdapter
        Dim lsCriteria As String = String.Empty
        Dim lsField As String = String.Empty
        Dim lsFieldOnlyName As String = String.Empty

        Dim ltype As Type = Nothing
        Dim lsCompare As String = String.Empty 'temp compare string
        ff_MakeSQLCompatible = ""
        lsField = ""
        ' Quotes are doubled before the IsNumeric checks below, so those checks see the escaped
        ' text.
        ValToFind = Replace(ValToFind, "'", "''")

        ' Same table keys and column lists as ff_FilterAll; the two must stay in step with
        ' fs_Table.
        Select Case tablewanted

            Case "Activity"
                lsSelect = "SELECT ActivityID, ActivityDescription, Other1, Other2, Other3, "
                lsSelect += "AC_BillRate FROM Activity WHERE 1=2;"

            Case "Expense"
                lsSelect = "SELECT ExpID, ExpDescription, Other1,  Other2, Other3, "
                lsSelect += "ExpMarkup FROM Expense WHERE 1=2;"

            Case "Client"
                lsSelect = "SELECT ClientID, ClientCompany, ClientFName, ClientLName, ClientOther1, "
                lsSelect += "ClientOther2, ClientOther3, ClientOther4, ClientOther5, "
                lsSelect += "ClientMainPhone, ClientMainFax, ClientEmail, "
                lsSelect += "ClientStreet,ClientCity,"
                lsSelect += "ClientZip FROM Client WHERE 1=2;"

            Case "ExpenseLog"
                lsSelect = "SELECT ELDate, ExpID, EmployeeID, ProjectID, ELUnits, "
                lsSelect += "Other1, Other2, Other3, "
                lsSelect += "ELChgAmt,ELDescription FROM ExpenseLog WHERE 1=2;"

            Case "Project"
                lsSelect = "SELECT Project.ProjectID, Project.ProjectName, Project.ProjectStreet, Project.ProjectCity, "
                lsSelect += "Project.ProjectOther1, Project.ProjectOther2, Project.ProjectOther3, Project.ProjectOther4, Project.ProjectOther5, Project.ProjectOther6, Project.ProjectOther7, "
                lsSelect += "Project.ProjectState, Project.ProjectZip, Project.ClientID, Project.EmployeeID, "
                lsSelect += "Project.FSID, Project.ProjectConAmt FROM Project WHERE 1=2;"

            Case "TimeEntry"
                lsSelect = "SELECT TimeEntry.TEDate, TimeEntry.EmployeeID, TimeEntry.ProjectID, TimeEntry.ActivityID,TimeEntry.TEHours, "
                lsSelect += "TimeEntry.aHours, TimeEntry.TECostRate,TimeEntry.TEBillRate, TimeEntry.TEDescription, TimeEntry.ProjectName, "
                lsSelect += "TimeEntry.Other1, TimeEntry.Other2, TimeEntry.Other3 "
                lsSelect += "FROM TimeEntry WHERE 1=2; "

            Case "Budget"
                lsSelect = "SELECT BudgetID, BudgetGroupDesc, FSID, BudgetMiscAmt, "
                lsSelect += "EmployeeID, Status, "
                lsSelect += "FSExpID "
                lsSelect += "FROM Budget WHERE 1=2;"

            Case "Estimate"
                lsSelect = "SELECT BudgetID, BudgetGroupDesc, FSID, BudgetMiscAmt, "
                lsSelect += "EmployeeID, Status, "
                lsSelect += "FSExpID "
                lsSelect += "FROM Budget WHERE 1=2;"

            Case "Client Contact"
                lsSelect = "SELECT CliConID, ClientContact.ClientID, CliConFName, "
                lsSelect += "CliConLName, CliConMI, CliConWPhone, "
                lsSelect += "CliConExt, CliConWFax, CliConEmail, "
                lsSelect += "CliConPager, CliConMobile, CliConHFax, "
                lsSelect += "CliConDept, CliConHPhone, CliConTitle,  "
                lsSelect += "CliConCompany, CliConStreet, CliConStreet2, "
                lsSelect += "CliConCity, CliConState, CliConZip, CliConCountry, "
                lsSelect += "Other1, Other2, Other3 "
                lsSelect += "FROM ClientContact WHERE 1=2;"


            Case "Employee"
                lsSelect = "SELECT EmployeeID, EmpFName, EmpLName, EmpTitle, EmpStreet, EmpSSN, "
                lsSelect += "EmpStreet2, EmpCity, EmpState, EmpZip, EmpContact, EmpDepartment, "
                lsSelect += "EmpContactPhone, EmpHPhone, EmpHFax, "
                lsSelect += "EmpOther1, EmpOther2, EmpOther3, EmpOther4, EmpOther5 "
                lsSelect += "FROM Employee WHERE 1=2;"

            Case "Vendor"
                lsSelect = "SELECT EmployeeID, EmpFName, EmpLName, EmpTitle, EmpStreet, EmpSSN, "
                lsSelect += "EmpStreet2, EmpCity, EmpState, EmpZip, EmpContact, EmpDepartment, "
                lsSelect += "EmpContactPhone, EmpHPhone, EmpHFax, "
                lsSelect += "EmpOther1, EmpOther2, EmpOther3, EmpOther4, EmpOther5 "
                lsSelect += "FROM Employee WHERE 1=2;"

            Case "Fee Schedule"
                lsSelect = "SELECT FSID, ActivityID, "
                lsSelect += "FSBillRate, FSOTMulti, EmployeeID, "
                lsSelect += "FSDirectMulti, EGID, AGID, "
                lsSelect += "FSBRMarkup, FSCostRate, FSMinHours "
                lsSelect += "FROM FeeScheduleDetail WHERE 1=2;"

            Case "Payment"
                lsSelect = "SELECT PayID, Payment.ClientID, PayAmt, PayDate, PayMethod, "
                lsSelect += "PayRef, PayRetainer FROM Payment WHERE 1=2;"

            Case "Transaction"
                lsSelect = "SELECT TransactionID, PayID, ProjectID, ClientID, CliConID, TransactionDate, "
                lsSelect += "InvoiceDate, TransactionInvBillAmt, TransactionInvNum, "
                lsSelect += "InvRetainerAmtApplied, TransactionInvStatus, TransactionJointInv, "
                lsSelect += "TransactionManInv, TransactionPayAmtApplied, ServiceAmt, ExpAmt, "
                lsSelect += "ServiceTaxAmt, ExpTaxAmt FROM TransactionTable WHERE 1=2;"

            Case "Purchase Order"
                lsSelect = "SELECT PONumber, PODate, VendorID, ClientID, ProjectID, "
                lsSelect += "CliConID, ShipToAddress, ApprovedBy "
                lsSelect += " FROM PurchaseOrder WHERE 1=2;"

            Case "Vendor Bill"
                lsSelect = "SELECT BillNumber, BillDate, VendorID, BillDueDate, BillRef "
                lsSelect += " FROM VendorBill WHERE 1=2;"

            Case "Chart of Accounts"
                lsSelect = "SELECT AccountID, AccountName, ParentAccountID, AccountDesc, OpenBalance "
                lsSelect += " FROM AccountList WHERE 1=2;"

            Case "Personal Time Off"
                lsSelect = "SELECT DateRequested, EmployeeID, StartDate, EndDate, TotalHours, ApprovedBy "
                lsSelect += " FROM PTORequests WHERE 1=2;"

            Case "Expense Fee Schedule"
                lsSelect = "SELECT FSExpID, ExpID, "
                lsSelect += "Amount, EmployeeID, "
                lsSelect += "EGID, XGID, "
                lsSelect += "FSExpMarkup, ExpCost "
                lsSelect += "FROM FeeScheduleDetailExp WHERE 1=2;"


        End Select

        lAdapter = New OleDbDataAdapter(lsSelect, CType(Session("cnGlobal"), OleDbConnection))
        dtCmbFields = Nothing
        dtCmbFields = New DataTable("Fields")
        ' Only the column names and types are used; WHERE 1=2 returns no rows.
        lAdapter.Fill(dtCmbFields)

        Dim lCount As Integer = dtCmbFields.Columns.Count
        lsFieldOnlyName = ""
        Dim lsDataType As String = String.Empty
        Dim lsGtr As String
        Dim lsGtr2 As String
        Dim liCount As Integer

        For liCount = 0 To lCount - 1
            ' The comparison ignores case and trims the caller's trailing space. At most one
            ' column normally matches, so the loop body produces one condition.
            If UCase(dtCmbFields.Columns(liCount).Caption) = Trim(UCase(FieldName)) Then
                ' For Project and Client, a chosen field that is not text or date skips straight
                ' to the generic clause at filterIntDate.
                If UCase(tablewanted) = "PROJECT" Or UCase(tablewanted) = "CLIENT" Then
                    ltype = dtCmbFields.Columns(liCount).DataType
                    Select Case CStr(Session("gs_DataProvider")).ToUpper
                        Case "SQL"
                            If Not (ltype Is System.Type.GetType("System.TimeSpan")) And _
                                Not (ltype Is System.Type.GetType("System.String")) And _
                                Not (ltype Is System.Type.GetType("System.DateTime")) Then
                                GoTo filterIntDate
                            End If
                        Case Else
                            If Not (ltype Is System.Type.GetType("System.DateTime")) And _
                                Not (ltype Is System.Type.GetType("System.String")) Then
                                GoTo filterIntDate
                            End If
                    End Select
                End If
                ' Same provider, table and Decimal gate as in ff_FilterAll. This function is
                ' called only for the SQL provider, so the Case "SQL" branch decides.
                Select Case CStr(Session("gs_DataProvider")).ToUpper
                    Case "SQL"

                        If UCase(tablewanted) = "TIMEENTRY" Or UCase(tablewanted) = "EXPENSELOG" Or _
                             UCase(tablewanted) = "ACTIVITY" Or UCase(tablewanted) = "EXPENSE" Then
                            ltype = dtCmbFields.Columns(liCount).DataType
                            ' Example for Activity: AC_BillRate as Decimal, Any Part of Field,
                            ' keyword 40 gives "CONVERT(char(20),[AC_BillRate]) LIKE '%40%' OR
                            ' AC_BillRate  LIKE '%40%'", the second part coming from the generic
                            ' clause below.
                            If ltype Is System.Type.GetType("System.Decimal") Then

                                If lsCriteria <> "" Then lsCriteria += " OR "
                                lsFieldOnlyName = dtCmbFields.Columns(liCount).Caption
                                'do not do the converstion until form criteria string is being created
                                'otherwise the string will be to long, exp time entering, select wrong field returns w/ invalid syntax err
                                Select Case matchtype
                                    Case "Any Part of Field"
                                        lsFieldOnlyName = "CONVERT(char(20),[" & Trim(lsFieldOnlyName) & "])"
                                        lsFieldOnlyName = lsFieldOnlyName + " LIKE '%" + ValToFind + "%'"
                                    Case "Whole Field"
                                        ' A numeric keyword compared as Whole Field against a
                                        ' Decimal uses an unquoted numeric equality. For 40 the
                                        ' pieces are "AC_BillRate = 40" here and "AC_BillRate  =
                                        ' 40" from the generic clause.
                                        If ltype Is System.Type.GetType("System.Decimal") And IsNumeric(ValToFind) Then
                                            lsFieldOnlyName = lsFieldOnlyName + " = " + ValToFind + ""
                                        Else
                                            lsFieldOnlyName = "CONVERT(char(20),[" & Trim(lsFieldOnlyName) & "])"
                                            lsFieldOnlyName = lsFieldOnlyName + " = '" + ValToFind + "'"
                                        End If
                                    Case "Start of Field"
                                        lsFieldOnlyName = "CONVERT(char(20),[" & Trim(lsFieldOnlyName) & "])"
                                        lsFieldOnlyName = lsFieldOnlyName + " LIKE '" + ValToFind + "%'"
                                End Select
                                ' The cap is checked before the trailing OR is added. Exiting here
                                ' leaves no dangling OR.
                                lsCriteria += lsFieldOnlyName
                                If Len(lsCriteria) > 1149 Then
                                    Exit For
                                End If

                                ' The OR is added here because the jump below skips the separator
                                ' line just before the label.
                                lsCriteria += " OR "
                                ' Jumps into the generic clause for the same column, so the
                                ' CONVERT form and the plain form end up ORed together.
                                GoTo filterIntDate
                            End If
                        End If
                End Select

                ' Skipped by both jumps. With a single matching column, lsCriteria is still empty
                ' here, so normally no OR is added.
                If lsCriteria <> "" Then lsCriteria += " OR "
' Every matched column ends here, whether it arrived by a jump or by falling through.
filterIntDate:
                ltype = dtCmbFields.Columns(liCount).DataType
                lsFieldOnlyName = dtCmbFields.Columns(liCount).Caption
                lsFieldOnlyName = Trim(lsFieldOnlyName) + " "

                Select Case matchtype
                    Case "Any Part of Field"
                        lsFieldOnlyName = lsFieldOnlyName + " LIKE '%" + ValToFind + "%'"
                    Case "Whole Field"
                        ' Whole Field picks one of three forms: unquoted numeric equality for a
                        ' Decimal with a numeric keyword, a CONVERT text equality for a Decimal
                        ' with a non-numeric keyword, and a quoted equality for other types.
                        If ltype Is System.Type.GetType("System.Decimal") And IsNumeric(ValToFind) Then
                            lsFieldOnlyName = lsFieldOnlyName + " = " + ValToFind + ""
                        ElseIf ltype Is System.Type.GetType("System.Decimal") Then
                            lsFieldOnlyName = "CONVERT(char(20),[" & Trim(lsFieldOnlyName) & "]) = '" + ValToFind + "'"
                        Else
                            lsFieldOnlyName = lsFieldOnlyName + " = '" + ValToFind + "'"
                        End If
                    Case "Start of Field"
                        lsFieldOnlyName = lsFieldOnlyName + " LIKE '" + ValToFind + "%'"
                End Select

                lsCriteria += lsFieldOnlyName
                If Len(lsCriteria) > 1149 Then
                    Exit For
                End If

            End If
        Next liCount

        ' The fallback runs when no schema column matched the chosen field, for example
        ' AC_CostRate, which ddl_values offers for Activity but the schema query does not select.
        If lsCriteria = "" Then
            Select Case matchtype
                Case "Any Part of Field"
                    lsCriteria = Trim(FieldName) + " LIKE '%" + ValToFind + "%'"
                Case "Whole Field"
                    ' In the fallback a numeric keyword still gets a quoted equality; for example
                    ' Whole Field with 12.5 gives "AC_CostRate = '12.5'". A non-numeric keyword
                    ' gets a LIKE with no wildcards.
                    If IsNumeric(ValToFind) Then
                        lsCriteria = Trim(FieldName) + " = '" + ValToFind + "'"
                    Else
                        lsCriteria = Trim(FieldName) + " LIKE '" + ValToFind + "'"
                    End If
                Case "Start of Field"
                    lsCriteria = Trim(FieldName) + " LIKE '" + ValToFind + "%'"
            End Select
        End If

        ' Returns one condition without outer parentheses; fp_FindValues adds them.
        ff_MakeSQLCompatible = lsCriteria

    End Function

#End Region

#Region " Buttons "

    ''' <summary>
    ''' cmdClear and cmdClear2 both reset the search rows through fp_clearValues.
    ''' </summary>
    Private Sub cmdClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClear.Click
        fp_clearValues()
    End Sub

    ''' <summary>
    ''' cmdSearch and cmdFind both run the same search and redirect.
    ''' </summary>
    Private Sub cmdSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSearch.Click
        Call fp_FindValues()
    End Sub

    ''' <summary>
    ''' Empties the five keyword boxes, clears the match-type selections and unchecks every row. The
    ''' table, field, connector and show-all choices are kept.
    ''' </summary>
    Private Sub fp_clearValues()
        txt_keyword1.Text = ""
        txt_keyword2.Text = ""
        txt_keyword3.Text = ""
        txt_keyword4.Text = ""
        txt_keyword5.Text = ""

        cmbMatch1.ClearSelection()
        cmbMatch2.ClearSelection()
        cmbMatch3.ClearSelection()
        cmbMatch4.ClearSelection()
        cmbMatch5.ClearSelection()

        ckb_1.Checked = False
        ckb_2.Checked = False
        ckb_3.Checked = False
        ckb_4.Checked = False
        ckb_5.Checked = False

    End Sub

    ''' <summary>
    ''' Image-button counterpart of cmdSearch.
    ''' </summary>
    Private Sub cmdFind_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdFind.Click
        Call fp_FindValues()
    End Sub

    ''' <summary>
    ''' Image-button counterpart of cmdClear.
    ''' </summary>
    Private Sub cmdClear2_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClear2.Click
        fp_clearValues()
    End Sub
#End Region

#Region ""
    ''' <summary>
    ''' Adds client-side handlers once on the first GET. The attributes are kept in ViewState, so
    ''' postbacks keep them without running this again.
    ''' </summary>
    Private Sub fp_ControlAttributes()
        ' The Help link opens find.htm through the client function DisplayHelp.
        cmdHelp.Attributes.Add("href", "javascript:DisplayHelp('/find.htm',true)")
        ' Each keyword box calls the client function CheckMe when it loses focus.
        txt_keyword1.Attributes.Add("onblur", "javascript:CheckMe()")
        txt_keyword2.Attributes.Add("onblur", "javascript:CheckMe()")
        txt_keyword3.Attributes.Add("onblur", "javascript:CheckMe()")
        txt_keyword4.Attributes.Add("onblur", "javascript:CheckMe()")
        txt_keyword5.Attributes.Add("onblur", "javascript:CheckMe()")

        ' The field list calls CheckMe_ddl when its selection changes.
        ddl_values.Attributes.Add("onchange", "javascript:CheckMe_ddl()")
        ' Starts with the status label hidden; fp_FindValues shows it only when no criteria were
        ' given.
        lblStatus.Attributes.Add("display", "none")
        lblStatus.Visible = False
    End Sub
    ''' <summary>
    ''' Applies fixed pixel widths to the table list, keyword boxes, match lists and field list
    ''' through inline styles.
    ''' </summary>
    Private Sub fp_ControlStyles()
        lb_DataTables.Style.Add("width", "144px")
        txt_keyword1.Style.Add("width", "175px")
        txt_keyword2.Style.Add("width", "148px")
        txt_keyword3.Style.Add("width", "148px")
        txt_keyword4.Style.Add("width", "148px")
        txt_keyword5.Style.Add("width", "148px")
        cmbMatch1.Style.Add("width", "142px")
        cmbMatch2.Style.Add("width", "142px")
        cmbMatch3.Style.Add("width", "142px")
        cmbMatch4.Style.Add("width", "142px")
        cmbMatch5.Style.Add("width", "142px")
        ddl_values.Style.Add("width", "142px")
    End Sub
#End Region

    ''' <summary>
    ''' Added on every request, just before rendering, so the first keyword box always carries its
    ''' keypress handler. The handler returns the result of AlphaNumericOnly, and a false return
    ''' cancels the key.
    ''' </summary>
    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        txt_keyword1.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
    End Sub

    ''' <summary>
    ''' Derives the Find permission flags from the user's security string and stores them in
    ''' ViewState for fp_FillList. Every flag starts as allowed. A flag is turned off only when
    ''' security is on, the user is not SUPERVISOR, and the matching position in the string is 0. If
    ''' the general read flag ends up off, the response is ended with the permission message.
    ''' </summary>
    Private Function fp_getUserSecurity() As Boolean
        Dim lsPermissions As String
        Dim i As Short
        Dim liIndex As Short
        Dim liCount As Short
        Dim liTempPosition As Short
        ' Slots 0 to 20. Every slot is preset to 1, so a flag missing from a short string counts
        ' as allowed.
        Dim lyPermissions(20) As Byte

        ' All flags default to allowed. Supervisors and users with security off keep these values,
        ' because the block below is skipped for them.
        ViewState("giFind_AllowRead") = True
        ViewState("giFind_AllowActivity") = True
        ViewState("giFind_AllowBudget") = True
        ViewState("giFind_AllowClient") = True
        ViewState("giFind_AllowClientContact") = True
        ViewState("giFind_AllowEmployee") = True
        ViewState("giFind_AllowExpense") = True
        ViewState("giFind_AllowExpenseLog") = True
        ViewState("giFind_AllowFS") = True
        ViewState("giFind_AllowPayment") = True
        ViewState("giFind_AllowProject") = True
        ViewState("giFind_AllowTimeEntry") = True
        ViewState("giFind_AllowTransaction") = True
        ViewState("giFind_AllowEstimate") = True
        ViewState("giFind_AllowVendor") = True
        ViewState("giFind_AllowPurchaseOrder") = True
        ViewState("giFind_AllowVendorBill") = True
        ViewState("giFind_AllowChartOfAccounts") = True
        ViewState("giFind_AllowPersonalTimeOff") = True
        ViewState("giFind_AllowExpenseFS") = True

        ' The string "1" is converted to the Byte 1 by implicit conversion.
        For liIndex = 0 To 20
            lyPermissions(liIndex) = "1"
        Next
        ' Reads security group 27 for the current user over the session connection. The result is
        ' a string of single-character flags, read below by position.
        lsPermissions = gf_GetSecuritySettings(27, Session("gs_UserID"), Session("cnGlobal"), True, False)
        ' Replace does not re-scan its own output, so one pass turns "|||" into "|1||". Three
        ' passes fill up to three adjacent empty fields; for example "0|||1" becomes "0|1||1",
        ' then "0|1|1|1".
        lsPermissions = lsPermissions.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|") 'remove the enable/disable control

        'get individual flag info and put into list
        liCount = 0
        ' Reads the characters at positions 0, 2, 4 and so on, which assumes one-character flags
        ' separated by one-character delimiters. i counts the flags read and selects the slot.
        For liIndex = 0 To Len(Trim(lsPermissions)) - 1 Step 2
            Try
                ' A character that CByte cannot convert, or an index past slot 20, raises an error
                ' that is caught and ignored. The slot keeps its default 1 and the extra flags are
                ' dropped.
                lyPermissions(i) = CByte(lsPermissions.Substring(liIndex, 1))
            Catch ex As Exception

            End Try
            ' i advances even when the conversion failed, so later flags stay aligned with their
            ' positions.
            i = i + 1
        Next

        ' Only here can a flag become False. Position 0 is the general read right, and positions 1
        ' to 19 map one by one to the tables in the order of the checks below.
        If CBool(Session("gb_SecurityOn")) = True And Not (Session("gs_UserID").ToUpper = "SUPERVISOR") Then
            'see if allowed to read
            If lyPermissions(0) = 0 Then
                ' Turning this off makes the check at the end of the method end the response.
                ViewState("giFind_AllowRead") = False
            End If
            If lyPermissions(1) = 0 Then
                ViewState("giFind_AllowActivity") = False
            End If
            If lyPermissions(2) = 0 Then
                ViewState("giFind_AllowBudget") = False
            End If
            If lyPermissions(3) = 0 Then
                ViewState("giFind_AllowClient") = False
            End If
            If lyPermissions(4) = 0 Then
                ViewState("giFind_AllowClientContact") = False
            End If
            If lyPermissions(5) = 0 Then
                ViewState("giFind_AllowEmployee") = False
            End If
            If lyPermissions(6) = 0 Then
                ViewState("giFind_AllowExpense") = False
            End If
            If lyPermissions(7) = 0 Then
                ViewState("giFind_AllowExpenseLog") = False
            End If
            If lyPermissions(8) = 0 Then
                ViewState("giFind_AllowFS") = False
            End If
            If lyPermissions(9) = 0 Then
                ViewState("giFind_AllowPayment") = False
            End If
            If lyPermissions(10) = 0 Then
                ViewState("giFind_AllowProject") = False
            End If
            If lyPermissions(11) = 0 Then
                ViewState("giFind_AllowTimeEntry") = False
            End If
            If lyPermissions(12) = 0 Then
                ViewState("giFind_AllowTransaction") = False
            End If
            If lyPermissions(13) = 0 Then
                ViewState("giFind_AllowEstimate") = False
            End If
            If lyPermissions(14) = 0 Then
                ViewState("giFind_AllowVendor") = False
            End If
            If lyPermissions(15) = 0 Then
                ViewState("giFind_AllowPurchaseOrder") = False
            End If
            If lyPermissions(16) = 0 Then
                ViewState("giFind_AllowVendorBill") = False
            End If
            If lyPermissions(17) = 0 Then
                ViewState("giFind_AllowChartOfAccounts") = False
            End If
            If lyPermissions(18) = 0 Then
                ViewState("giFind_AllowPersonalTimeOff") = False
            End If
            If lyPermissions(19) = 0 Then
                ViewState("giFind_AllowExpenseFS") = False
            End If


        End If

        ' Runs for every user, but the flag can be False only if the restricted block above
        ' cleared it.
        If ViewState("giFind_AllowRead") = False Then
            'disable server side ScrollPosition Restoration
            MaintainScrollPositionOnPostBack = False

            ' Writes the permission message and ends the response, so Page_Load's remaining setup
            ' does not run.
            Response.Write(gs_SecurityPermissionMessageRoot)
            Response.End()
        End If

    End Function


    ''' <summary>
    ''' Registers a script that calls LogoutNavigator. It passes true and drops the requester marker
    ''' when another screen opened this page with requestedBy; otherwise it passes false.
    ''' </summary>
    Protected Sub cmdClose_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClose.Click
        If Session("Find_requestedBy") IsNot Nothing Then
            ' The script key "Alert Message" is registered once per type, so only one such block
            ' is emitted per request.
            Page.ClientScript.RegisterClientScriptBlock(GetType(Wbfrm_Find), "Alert Message", "<script language=Javascript> LogoutNavigator(true); </script>")
            ' The marker is removed after use, so a later Close in the same session passes false
            ' unless requestedBy is supplied again.
            Session.Remove("Find_requestedBy")
        Else
            Page.ClientScript.RegisterClientScriptBlock(GetType(Wbfrm_Find), "Alert Message", "<script language=Javascript> LogoutNavigator(false); </script>")
        End If

    End Sub

    ''' <summary>
    ''' Link version of cmdClose_Click with the same requester check and script.
    ''' </summary>
    Protected Sub lnkClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkClose.Click
        If Session("Find_requestedBy") IsNot Nothing Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(Wbfrm_Find), "Alert Message", "<script language=Javascript> LogoutNavigator(true); </script>")
            Session.Remove("Find_requestedBy")
        Else
            Page.ClientScript.RegisterClientScriptBlock(GetType(Wbfrm_Find), "Alert Message", "<script language=Javascript> LogoutNavigator(false); </script>")
        End If
    End Sub
End Class
