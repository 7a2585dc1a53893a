<%@ Page Language="vb" AutoEventWireup="false" Codebehind="BR.aspx.vb" Inherits="WebSuite.br"%>
<HTML>
<HEAD>
    <script src="../INC/clientScripts.js" type="text/javascript"></script>
    <script src="../includes/help.js" type="text/javascript"></script>
    <script src="../includes/ServerEventHA.js" type="text/javascript"></script>
    <title>Billing Review</title>
</HEAD>
<body>
    <form id="BR" method="post" runat="server">
        <asp:Panel id="pnlactionstrip" runat="server" />
        <asp:ImageButton id="cmdHelp" runat="server" AlternateText="Help" />
        <asp:LinkButton id="lnkHelp" runat="server" Text="Help" />
        <asp:ImageButton id="cmdPrint" runat="server" AlternateText="Print" />
        <asp:LinkButton id="lnkPrint" runat="server" Text="Print" />
        <asp:ImageButton id="cmdProcessDraft" runat="server" AlternateText="ProcessDraft" />
        <asp:LinkButton id="lnkProcessDraft" runat="server" Text="ProcessDraft" />
        <asp:ImageButton id="cmdProcess" runat="server" AlternateText="Process" />
        <asp:LinkButton id="lnkProcess" runat="server" Text="Process" />
        <asp:ImageButton id="cmdClose" runat="server" AlternateText="Close" />
        <asp:LinkButton id="lnkClose" runat="server" Text="Close" />
        <asp:CheckBox id="chkFilters" runat="server" />
        <asp:Panel id="selectionPanel" runat="server" />
        <asp:Label id="lblViewBy" runat="server" />
        <asp:DropDownList id="cmbViewBy" runat="server" AutoPostBack="true" />
        <asp:Label id="lblItemFrom" runat="server" />
        <asp:TextBox id="txtIDFrom" runat="server" />
        <asp:Image id="lnkListIDFrom" runat="server" />
        <asp:Label id="lblItemTo" runat="server" />
        <asp:TextBox id="txtIDTo" runat="server" />
        <asp:Image id="lnkListIDTo" runat="server" />
        <asp:Label id="lblPeriod" runat="server" />
        <asp:DropDownList id="cmbPeriod" runat="server" AutoPostBack="True"><asp:ListItem>All</asp:ListItem><asp:ListItem>As Of</asp:ListItem><asp:ListItem>This Month</asp:ListItem><asp:ListItem>Last Month</asp:ListItem><asp:ListItem>As Of Last Month</asp:ListItem><asp:ListItem>This Year To Date</asp:ListItem><asp:ListItem>This Year</asp:ListItem><asp:ListItem>This Fiscal Year To Date</asp:ListItem><asp:ListItem>This Fiscal Year</asp:ListItem><asp:ListItem>Last 2 Months</asp:ListItem><asp:ListItem>Last 3 Months</asp:ListItem><asp:ListItem>Custom</asp:ListItem></asp:DropDownList>
        <asp:Label id="lblDateFrom" runat="server" />
        <asp:TextBox id="txtDateFrom" runat="server" />
        <asp:Label id="lblDateTo" runat="server" />
        <asp:TextBox id="txtDateTo" runat="server" />
        <asp:TextBox id="txtminBillAmt" runat="server" />
        <asp:LinkButton id="lnkRefresh" runat="server" Text="Refresh" />
        <asp:ImageButton id="cmdRefresh" runat="server" AlternateText="Refresh" />
        <asp:LinkButton id="lnkFilter" runat="server" Text="Filter" />
        <asp:Panel id="pnlBRGrid" runat="server" />
        <asp:GridView id="gridBR" runat="server" AutoGenerateColumns="false" ClientIDMode="AutoID">
            <Columns>
                <asp:TemplateField HeaderText="Bill"><ItemTemplate><asp:CheckBox id="chkBill" runat="server" /></ItemTemplate></asp:TemplateField>
                <asp:TemplateField><ItemTemplate><asp:ImageButton id="lnkProjJournal" runat="server" AlternateText="Journal" /> <asp:ImageButton id="gridTimeDetails" runat="server" AlternateText="Time" OnClick="ShowTimeDetails" /> <asp:ImageButton id="gridExpenseDetails" runat="server" AlternateText="Expenses" OnClick="ShowExpenseDetails" /> <asp:LinkButton id="lnkWUD" runat="server" Text="WUD" OnClick="lnkWUD_Click" /></ItemTemplate></asp:TemplateField>
                <asp:BoundField DataField="ProjectID" HeaderText="ProjectID" />
                <asp:BoundField DataField="Description" HeaderText="Description" />
                <asp:BoundField DataField="AmtBillable" HeaderText="AmtBillable" />
                <asp:BoundField DataField="Hrs" HeaderText="Hrs" />
                <asp:TemplateField HeaderText="ExpAmt"><ItemTemplate><asp:TextBox id="txtExpenses" runat="server" AutoPostBack="true" OnTextChanged="txtExpenses_TextChanged" Text='<%# Eval("ExpAmt", "{0:N2}") %>' /></ItemTemplate></asp:TemplateField>
                <asp:TemplateField HeaderText="Retainer"><ItemTemplate><asp:TextBox id="txtRetainer" runat="server" AutoPostBack="true" OnTextChanged="txtRetainer_TextChanged" Text='<%# Eval("Retainer") %>' /></ItemTemplate></asp:TemplateField>
                <asp:TemplateField HeaderText="AmtNextDue"><ItemTemplate><asp:TextBox id="txtAmtNextDue" runat="server" AutoPostBack="true" OnTextChanged="txtAmtNextDue_TextChanged" Text='<%# Eval("AmtNextDue", "{0:N2}") %>' /></ItemTemplate></asp:TemplateField>
                <asp:TemplateField HeaderText="Discount"><ItemTemplate><asp:TextBox id="txtDiscount" runat="server" AutoPostBack="true" OnTextChanged="txtDiscount_TextChanged" Text='<%# Eval("Discount") %>' /></ItemTemplate></asp:TemplateField>
                <asp:TemplateField HeaderText="PercentComplete"><ItemTemplate><asp:TextBox id="txtPercentComplete" runat="server" AutoPostBack="true" OnTextChanged="txtPercentComplete_TextChanged" Text='<%# Eval("PercentComplete") %>' /></ItemTemplate></asp:TemplateField>
                <asp:TemplateField HeaderText="InvDate"><ItemTemplate><asp:TextBox id="txtInvDate" runat="server" AutoPostBack="true" OnTextChanged="txtInvDate_TextChanged" Text='<%# Eval("InvDate", "{0:d}") %>' /></ItemTemplate></asp:TemplateField>
                <asp:BoundField DataField="ContractType" HeaderText="ContractType" />
                <asp:BoundField DataField="ClientID" HeaderText="ClientID" />
                <asp:BoundField DataField="DueDate" HeaderText="DueDate" />
                <asp:BoundField DataField="ProjectPONum" HeaderText="ProjectPONum" />
                <asp:BoundField DataField="ContractAmount" HeaderText="ContractAmount" />
                <asp:BoundField DataField="Inv" HeaderText="Inv" />
                <asp:BoundField DataField="AmtBilled" HeaderText="AmtBilled" />
                <asp:BoundField DataField="AmtPaid" HeaderText="AmtPaid" />
                <asp:BoundField DataField="AmtOwed" HeaderText="AmtOwed" />
                <asp:BoundField DataField="ExpTaxAmt" HeaderText="ExpTaxAmt" />
                <asp:BoundField DataField="RetPaid" HeaderText="RetPaid" />
                <asp:BoundField DataField="RetApply" HeaderText="RetApply" />
                <asp:BoundField DataField="RetAvail" HeaderText="RetAvail" />
                <asp:BoundField DataField="ClientRetAvail" HeaderText="ClientRetAvail" />
                <asp:BoundField DataField="RetainageAmt" HeaderText="RetainageAmt" />
                <asp:BoundField DataField="G" HeaderText="G" />
                <asp:BoundField DataField="RetainageTillDate" HeaderText="RetainageTillDate" />
                <asp:BoundField DataField="Joint" HeaderText="Joint" />
                <asp:BoundField DataField="ParentProject" HeaderText="ParentProject" />
                <asp:BoundField DataField="PhaseDescription" HeaderText="PhaseDescription" />
                <asp:BoundField DataField="Row" HeaderText="Row" />
                <asp:BoundField DataField="ProjectStatus" HeaderText="ProjectStatus" />
                <asp:BoundField DataField="ProjMgr" HeaderText="ProjMgr" />
                <asp:BoundField DataField="BillSched" HeaderText="BillSched" />
                <asp:BoundField DataField="BSDCounter" HeaderText="BSDCounter" />
                <asp:BoundField DataField="MaxRetainageAmt" HeaderText="MaxRetainageAmt" />
                <asp:BoundField DataField="ExpAmt" HeaderText="ExpAmt" />
                <asp:BoundField DataField="ServiceAmt" HeaderText="ServiceAmt" />
                <asp:BoundField DataField="FixedFeeAmt" HeaderText="FixedFeeAmt" />
                <asp:BoundField DataField="Memo" HeaderText="Memo" />
                <asp:BoundField DataField="Memo2" HeaderText="Memo2" />
                <asp:BoundField DataField="ServiceTaxAmt" HeaderText="ServiceTaxAmt" />
                <asp:BoundField DataField="MainExpenseTaxAmt" HeaderText="MainExpenseTaxAmt" />
                <asp:BoundField DataField="ProjJointFlag" HeaderText="ProjJointFlag" />
                <asp:BoundField DataField="CliConID" HeaderText="CliConID" />
                <asp:BoundField DataField="MainServiceTaxAmt" HeaderText="MainServiceTaxAmt" />
                <asp:BoundField DataField="Exp" HeaderText="Exp" />
                <asp:BoundField DataField="MST" HeaderText="MST" />
                <asp:BoundField DataField="MET" HeaderText="MET" />
                <asp:BoundField DataField="TermID" HeaderText="TermID" />
                <asp:BoundField DataField="CurrencyID" HeaderText="CurrencyID" />
                <asp:BoundField DataField="PercentComplete" HeaderText="PercentComplete" />
                <asp:BoundField DataField="TotalLabour" HeaderText="TotalLabour" />
                <asp:BoundField DataField="TotalExpense" HeaderText="TotalExpense" />
                <asp:BoundField DataField="ServiceAmtBilledtoDate" HeaderText="ServiceAmtBilledtoDate" />
                <asp:BoundField DataField="MSTBilledToDate" HeaderText="MSTBilledToDate" />
                <asp:BoundField DataField="ExpAmtBilledtoDate" HeaderText="ExpAmtBilledtoDate" />
                <asp:BoundField DataField="ExtraExpAmount" HeaderText="ExtraExpAmount" />
                <asp:BoundField DataField="ServiceTaxAmtBilledtoDate" HeaderText="ServiceTaxAmtBilledtoDate" />
                <asp:BoundField DataField="METBilledToDate" HeaderText="METBilledToDate" />
                <asp:BoundField DataField="ExpTaxAmtBilledToDate" HeaderText="ExpTaxAmtBilledToDate" />
                <asp:BoundField DataField="TaxAmt" HeaderText="TaxAmt" />
                <asp:BoundField DataField="ExtraAmount" HeaderText="ExtraAmount" />
                <asp:BoundField DataField="ExtraAmountBilledToDate" HeaderText="ExtraAmountBilledToDate" />
                <asp:BoundField DataField="ExtraTaxAmount" HeaderText="ExtraTaxAmount" />
                <asp:BoundField DataField="ExtraExpTaxAmount" HeaderText="ExtraExpTaxAmount" />
                <asp:BoundField DataField="ExtraTaxAmtBilledToDate" HeaderText="ExtraTaxAmtBilledToDate" />
                <asp:BoundField DataField="ExtraExpAmountBilledToDate" HeaderText="ExtraExpAmountBilledToDate" />
                <asp:BoundField DataField="ExtraExpTaxAmtBilledToDate" HeaderText="ExtraExpTaxAmtBilledToDate" />
            </Columns>
        </asp:GridView>
        <asp:Panel id="pnlTEDToolbar" runat="server" />
        <asp:ImageButton id="ImgHelp_ted" runat="server" AlternateText="ImgHelp_ted" />
        <asp:LinkButton id="lnkHelp_ted" runat="server" Text="Help_ted" />
        <asp:ImageButton id="imgExcludeAll" runat="server" AlternateText="imgExcludeAll" />
        <asp:LinkButton id="lnkExcludeAll" runat="server" Text="ExcludeAll" />
        <asp:ImageButton id="ImgClose_ted" runat="server" AlternateText="ImgClose_ted" />
        <asp:LinkButton id="lnkClose_ted" runat="server" Text="Close_ted" />
        <asp:Panel id="divTEDetails" runat="server" />
        <asp:HiddenField id="CurrentRowIndex" runat="server" />
        <asp:HiddenField id="currentMode" runat="server" />
        <asp:GridView id="gridTEDetails" runat="server" AutoGenerateColumns="false">
            <Columns>
                <asp:TemplateField HeaderText="Billable"><ItemTemplate><asp:CheckBox id="chkBillable" runat="server" Checked='<%# CBool(Eval("Billable")) %>' /></ItemTemplate></asp:TemplateField>
                <asp:TemplateField HeaderText="Exclude"><ItemTemplate><asp:CheckBox id="chkExclude" runat="server" /></ItemTemplate></asp:TemplateField>
                <asp:TemplateField HeaderText="Mark Billed"><ItemTemplate><asp:CheckBox id="chkMarkBilled" runat="server" /></ItemTemplate></asp:TemplateField>
                <asp:BoundField DataField="TEID" HeaderText="TEID" />
                <asp:BoundField DataField="TEDate" HeaderText="Date" DataFormatString="{0:d}" />
                <asp:BoundField DataField="EmployeeID" HeaderText="Employee" />
                <asp:BoundField DataField="ActivityID" HeaderText="Activity ID" />
                <asp:BoundField DataField="TEHours" HeaderText="Hours" />
                <asp:BoundField DataField="Amount" HeaderText="Amount" />
                <asp:BoundField DataField="TEBillRate" HeaderText="Bill Rate" />
                <asp:BoundField DataField="TECostRate" HeaderText="Cost Rate" />
                <asp:BoundField DataField="TEOT" HeaderText="<span Title='Overtime'>OT</span>" HtmlEncode="false" />
                <asp:BoundField DataField="Billable" HeaderText="Billable" />
            </Columns>
        </asp:GridView>
        <asp:Panel id="pnlDetails" runat="server" />
        <asp:Label id="lblCurrentID" runat="server" />
        <asp:Label id="lblProjectID" runat="server" />
        <asp:Label id="txtProjectID" runat="server" />
        <asp:Label id="lblConType" runat="server" />
        <asp:Label id="txtConType" runat="server" />
        <asp:Label id="lblConAmount" runat="server" />
        <asp:Label id="txtConAmount" runat="server" />
        <asp:Label id="lblProjectName" runat="server" />
        <asp:Label id="txtProjectName" runat="server" />
        <asp:Label id="lblManager" runat="server" />
        <asp:Label id="txtManager" runat="server" />
        <asp:Label id="lblClientID" runat="server" />
        <asp:Label id="txtClientID" runat="server" />
        <asp:Label id="lblBilled" runat="server" />
        <asp:Label id="txtBilled" runat="server" />
        <asp:Label id="lblPaid" runat="server" />
        <asp:Label id="txtPaid" runat="server" />
        <asp:Label id="lblOwed" runat="server" />
        <asp:Label id="txtOwed" runat="server" />
        <asp:Label id="lblFixedFee" runat="server" />
        <asp:Label id="txtFixedFee" runat="server" />
        <asp:Label id="lblRetainage" runat="server" />
        <asp:Label id="txtRetainage" runat="server" />
        <asp:Label id="lblProjectRetainer" runat="server" />
        <asp:Label id="txtProjectRetainer" runat="server" />
        <asp:Label id="lblClientRetainer" runat="server" />
        <asp:Label id="txtClientRetainer" runat="server" />
        <asp:Label id="lblMST" runat="server" />
        <asp:Label id="txtMST" runat="server" />
        <asp:ListBox id="lstDetails" runat="server" />
        <asp:HiddenField id="txtBufferState" runat="server" />
        <asp:HiddenField id="currentDateString" runat="server" />
    </form>
</body>
</HTML>
