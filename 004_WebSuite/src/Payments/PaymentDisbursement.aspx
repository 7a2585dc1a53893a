<%@ Page Language="vb" AutoEventWireup="false" Codebehind="Payment_Disbursement.aspx.vb" Inherits="WebSuite.PaymentDisbursement"%>
<HTML>
<HEAD>
    <script src="../INC/clientScripts.js" type="text/javascript"></script>
    <script src="../includes/help.js" type="text/javascript"></script>
    <title>Payment Disbursement</title>
</HEAD>
<body>
    <form id="form1" method="post" runat="server">
        <asp:Panel id="pnlTB" runat="server" />
        <asp:ImageButton id="cmdHelp" runat="server" AlternateText="Help" />
        <asp:LinkButton id="lnkHelp" runat="server" Text="Help" />
        <asp:ImageButton id="btnSave" runat="server" AlternateText="Save" />
        <asp:LinkButton id="lnkSave" runat="server" Text="Save" />
        <asp:ImageButton id="btnCancel" runat="server" AlternateText="Cancel" />
        <asp:LinkButton id="lnkCancel" runat="server" Text="Cancel" />
        <asp:Label id="Label11" runat="server" />
        <asp:DropDownList id="ddRows" runat="server" />
        <asp:Panel id="pnlTotal" runat="server" />
        <asp:Label id="lblIvoiceNo" runat="server" />
        <asp:Label id="lblIvoiceNoDisplay" runat="server" />
        <asp:Label id="lblAmountAvailable" runat="server" />
        <asp:Label id="lblAmountAppliedDisplay" runat="server" />
        <asp:Label id="lblUnusedPayment" runat="server" />
        <asp:Label id="lblUnusedPaymentDisplay" runat="server" />
        <asp:Label id="lblTotalUnPaidServices" runat="server" />
        <asp:Label id="lblTotalUnPaidServicesDisplay" runat="server" />
        <asp:Label id="lblTotalUnPaidExpenses" runat="server" />
        <asp:Label id="lblTotalUnPaidExpensesDisplay" runat="server" />
        <asp:Label id="lblApplyToServices" runat="server" />
        <asp:TextBox id="txtApplyToServices" runat="server" />
        <asp:Label id="lblApplyToExpenses" runat="server" />
        <asp:TextBox id="txtApplyToExpenses" runat="server" />
        <asp:Button id="btnApplyServices" runat="server" Text="ApplyServices" />
        <asp:Button id="btnApplyExpenses" runat="server" Text="ApplyExpenses" />
        <asp:DataGrid id="gridDetails" runat="server" AutoGenerateColumns="False" AllowPaging="True" ShowFooter="True">
            <Columns>
                <asp:BoundColumn DataField="Date" HeaderText="Date" DataFormatString="{0:d}" />
                <asp:BoundColumn DataField="ProjectID" HeaderText="Project ID" />
                <asp:BoundColumn DataField="EmployeeID" HeaderText="Employee ID" />
                <asp:BoundColumn DataField="ActExpID" HeaderText="Activity / Expense" />
                <asp:BoundColumn DataField="Description" HeaderText="Description" />
                <asp:TemplateColumn HeaderText="Amount"><ItemTemplate><asp:Label id="lblAmount" runat="server" /></ItemTemplate><FooterTemplate><asp:Label id="lblAmountFooter" runat="server" /></FooterTemplate></asp:TemplateColumn>
                <asp:TemplateColumn HeaderText="Paid"><ItemTemplate><asp:Label id="lblPaid" runat="server" Text='<%# Eval("Paid") %>' /></ItemTemplate><FooterTemplate><asp:Label id="lblPaidFooter" runat="server" /></FooterTemplate></asp:TemplateColumn>
                <asp:TemplateColumn HeaderText="Balance"><ItemTemplate><asp:Label id="lblBalance" runat="server" Text='<%# Eval("Balance") %>' /></ItemTemplate><FooterTemplate><asp:Label id="lblBalanceFooter" runat="server" /></FooterTemplate></asp:TemplateColumn>
                <asp:TemplateColumn HeaderText="Amount Applied"><ItemTemplate><asp:TextBox id="AmountApplied" runat="server" Text='<%# Eval("AmountApplied") %>' /></ItemTemplate><FooterTemplate><asp:Label id="lblAmountAppliedFooter" runat="server" /></FooterTemplate></asp:TemplateColumn>
                <asp:TemplateColumn HeaderText="Apply"><ItemTemplate><asp:CheckBox id="chkApply" runat="server" /></ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn><ItemTemplate><asp:Image id="imgType" runat="server" /></ItemTemplate></asp:TemplateColumn>
                <asp:BoundColumn DataField="Inv #" HeaderText="Invoice" />
                <asp:BoundColumn DataField="Type" Visible="False" />
                <asp:BoundColumn DataField="ID" Visible="False" />
            </Columns>
        </asp:DataGrid>
    </form>
</body>
</HTML>
