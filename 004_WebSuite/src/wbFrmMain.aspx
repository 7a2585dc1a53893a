<%@ Page Language="vb" AutoEventWireup="false" Codebehind="wbfrmmain.aspx.vb" Inherits="WebSuite.wbFrmMain"%>
<HTML>
<HEAD>
    <script src="INC/clientScripts.js" type="text/javascript"></script>
    <script src="includes/help.js" type="text/javascript"></script>
    <title>Web Suite</title>
    <script type="text/javascript">
        // the menu and the server's start-up script open a screen in the frame
        function pageLoad(link) { if (link) { document.getElementById('f1').src = link; document.getElementById('Hidden1').value = link; } }
        function pageLoadfromTabs(link) { pageLoad(link); }
    </script>
</HEAD>
<body>
    <form id="Form1" method="post" runat="server">
        <asp:Panel id="pnlHdrTop" runat="server" />
        <asp:Label id="lblCompany" runat="server" />
        <asp:Label id="lblUser" runat="server" />
        <asp:LinkButton id="lnkLogOut" runat="server">Logout</asp:LinkButton>
        <asp:Label id="lblVersion" runat="server" />
        <a id="btnhome" runat="server" href="javascript:pageLoad('Home.aspx')">home</a>
        <a id="btntime" runat="server" href="javascript:pageLoad('TimeExpense/TC1_AJAX.aspx')">time</a>
        <a id="btnlist" runat="server">list</a>
        <a id="btnbilling" runat="server" href="javascript:pageLoad('Billing/BR.aspx')">billing</a>
        <a id="btnmanagement" runat="server">management</a>
        <a id="btnaccounting" runat="server" href="javascript:pageLoad('PurchaseOrder/PurchaseOrder.aspx')">accounting</a>
        <a id="btnreport" runat="server" href="javascript:pageLoad('ReportCenter/MoreReports.aspx')">report</a>
        <a id="btnsetting" runat="server" href="javascript:pageLoad('ApplicationSettings/GlobalSettings.aspx')">setting</a>
        <a id="tab_dashboard" runat="server" href="javascript:pageLoad('Home.aspx')">dashboard</a>
        <a id="tab_message" runat="server" href="javascript:pageLoad('Message/MessageList.aspx')">message</a>
        <a id="tab_help" runat="server" href="javascript:pageLoad('WebSuiteHelp/websuite.htm')">help</a>
        <a id="tab_find" runat="server" href="javascript:pageLoad('Wbfrm_Find.aspx')">find</a>
        <a id="tab_simpletc" runat="server" href="javascript:pageLoad('TimeExpense/SimpleTE.aspx')">simpletc</a>
        <a id="tab_simpleel" runat="server" href="javascript:pageLoad('TimeExpense/SimpleEL.aspx')">simpleel</a>
        <a id="tab_timer" runat="server" href="javascript:pageLoad('TimeExpense/WbfrmTimer.aspx')">timer</a>
        <a id="tab_sheetview" runat="server" href="javascript:pageLoad('TimeExpense/TC1_AJAX.aspx')">sheetview</a>
        <a id="tab_expenselog" runat="server">expenselog</a>
        <a id="tab_reviewer" runat="server" href="javascript:pageLoad('TimeExpense/Reviewer.aspx')">reviewer</a>
        <a id="tab_ptorequest" runat="server" href="javascript:pageLoad('PTO/PTORequest.aspx')">ptorequest</a>
        <a id="tab_ptoreview" runat="server" href="javascript:pageLoad('PTO/PTOReview.aspx')">ptoreview</a>
        <a id="tab_employee" runat="server">employee</a>
        <a id="tab_vendor" runat="server">vendor</a>
        <a id="tab_client" runat="server">client</a>
        <a id="tab_clientcontact" runat="server">clientcontact</a>
        <a id="tab_project" runat="server">project</a>
        <a id="tab_projectcenter" runat="server" href="javascript:pageLoad('ProjectCenter/frmProjectCenterListView.aspx')">projectcenter</a>
        <a id="tab_activity" runat="server">activity</a>
        <a id="tab_expense" runat="server">expense</a>
        <a id="tab_term" runat="server" href="javascript:pageLoad('ApplicationSettings/Terms.aspx')">term</a>
        <a id="tab_linkedDocuments" runat="server" href="javascript:pageLoad('FileAttach/LinkedDocuments.aspx')">linkedDocuments</a>
        <a id="tab_Workflow" runat="server" href="javascript:pageLoad('Workflow/frmWorkflow.aspx')">Workflow</a>
        <a id="tab_todo" runat="server" href="javascript:pageLoad('ToDo/frmTasks.aspx')">todo</a>
        <a id="tab_billingschedule" runat="server" href="javascript:pageLoad('Billing/BillingSchedule.aspx')">billingschedule</a>
        <a id="tab_billingreview" runat="server" href="javascript:pageLoad('Billing/BR.aspx')">billingreview</a>
        <a id="tab_manualinvoice" runat="server" href="javascript:pageLoad('Billing/ManualInvoice.aspx')">manualinvoice</a>
        <a id="tab_invoicereview" runat="server" href="javascript:pageLoad('Billing/InvReview.aspx')">invoicereview</a>
        <a id="tab_memorizedinvoices" runat="server" href="javascript:pageLoad('Billing/MemorizedInvoicesMain.aspx')">memorizedinvoices</a>
        <a id="tab_payment" runat="server" href="javascript:pageLoad('Payments/Payment.aspx')">payment</a>
        <a id="tab_Statements" runat="server" href="javascript:pageLoad('Billing/Statements.aspx')">Statements</a>
        <a id="tab_retainerhistory" runat="server" href="javascript:pageLoad('Billing/RetainerHistory.aspx')">retainerhistory</a>
        <a id="tab_creditmemo" runat="server" href="javascript:pageLoad('Payments/CreditMemo.aspx')">creditmemo</a>
        <a id="tab_collection" runat="server" href="javascript:pageLoad('Collection.htm')">collection</a>
        <a id="tab_budget" runat="server">budget</a>
        <a id="tab_estimate" runat="server">estimate</a>
        <a id="tab_sfs" runat="server" href="javascript:pageLoad('FeeSchedule/ServiceFeeSchedule.aspx')">sfs</a>
        <a id="tab_efs" runat="server" href="javascript:pageLoad('FeeSchedule/ExpenseFeeSchedule.aspx')">efs</a>
        <a id="tab_projectcontrol" runat="server">projectcontrol</a>
        <a id="tab_employeecontrol" runat="server">employeecontrol</a>
        <a id="tab_projectjournal" runat="server">projectjournal</a>
        <a id="tab_allocate" runat="server" href="javascript:pageLoad('Project/AllocateHrsUnits.aspx')">allocate</a>
        <a id="tab_assign" runat="server" href="javascript:pageLoad('Project/Assign.aspx')">assign</a>
        <a id="tab_currencymanager" runat="server" href="javascript:pageLoad('ApplicationSettings/CurrencyMultiplier.aspx')">currencymanager</a>
        <a id="tab_chartofaccount" runat="server" href="javascript:pageLoad('ChartofAccounts/ChartofAccounts.aspx')">chartofaccount</a>
        <a id="tab_vendorbill" runat="server">vendorbill</a>
        <a id="tab_purchaseorder" runat="server">purchaseorder</a>
        <a id="tab_receiveitem" runat="server">receiveitem</a>
        <a id="tab_rptaging" runat="server" href="javascript:pageLoad('ReportCenter/MoreReports.aspx')">rptaging</a>
        <a id="tab_userpreference" runat="server" href="javascript:pageLoad('ApplicationSettings/UserPreference.aspx')">userpreference</a>
        <a id="tab_globalsetting" runat="server" href="javascript:pageLoad('ApplicationSettings/GlobalSettings.aspx')">globalsetting</a>
        <a id="tab_company" runat="server">company</a>
        <a id="tab_security" runat="server" href="javascript:pageLoad('Employee/Security.aspx')">security</a>
        <a id="tab_managewebuser" runat="server" href="javascript:pageLoad('UserManagement.aspx')">managewebuser</a>
        <a id="tab_customlabel" runat="server" href="javascript:pageLoad('ApplicationSettings/CustomLabel.aspx')">customlabel</a>
        <a id="tab_logviewer" runat="server" href="javascript:pageLoad('ApplicationSettings/Logviewer.aspx')">logviewer</a>
        <a id="tab_password" runat="server" href="javascript:pageLoad('ApplicationSettings/changePwd.aspx')">password</a>
        <a id="tab_changeidfeature" runat="server" href="javascript:pageLoad('ApplicationSettings/ChangeID.aspx')">changeidfeature</a>
        <a id="tab_reassignemployee" runat="server" href="javascript:pageLoad('Project/Re-AssignEmployee.aspx')">reassignemployee</a>
        <a id="tab_autocomplete" runat="server" href="javascript:pageLoad('ApplicationSettings/AutoComplete.aspx')">autocomplete</a>
        <asp:LinkButton id="lnkMessages" runat="server" />
        <div id="info" runat="server"></div>
        <asp:Label id="lblMainMessage" runat="server" />
        <asp:Panel id="pnliFrame" runat="server" />
        <iframe id="f1" name="f1" runat="server" style="width:100%;height:80%"></iframe>
        <asp:Panel id="pnlEvalAlert" runat="server" />
        <asp:Label id="lblEvalMsg" runat="server" />
        <asp:LinkButton id="lnkLicense" runat="server">Enter license</asp:LinkButton>
        <asp:LinkButton id="lnkReadyToBuy" runat="server" />
        <asp:HiddenField id="Hidden1" runat="server" />
    </form>
</body>
</HTML>
