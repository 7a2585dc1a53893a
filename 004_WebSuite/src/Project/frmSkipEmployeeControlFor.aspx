<%@ Page Language="vb" AutoEventWireup="false" Codebehind="frmSkipEmployeeControlFor.aspx.vb" Inherits="WebSuite.Project_frmSkipEmployeeControlFor"%>
<HTML>
<HEAD>
    <title>Skip Control</title>
</HEAD>
<body>
    <form id="Form1" method="post" runat="server">
        <asp:Panel ID="pnlMiddle" runat="server">
            <asp:CheckBox ID="chkActivityScreen" runat="server" SkinID="1,11" Text="ActivityScreen" />
            <asp:CheckBox ID="chkBillingSchedule" runat="server" SkinID="2,5" Text="BillingSchedule" />
            <asp:CheckBox ID="chkBillingFunctions" runat="server" SkinID="4,12" Text="BillingFunctions" />
            <asp:CheckBox ID="chkBudgetScreen" runat="server" SkinID="5,8" Text="BudgetScreen" />
            <asp:CheckBox ID="chkClientScreen" runat="server" SkinID="6,15" Text="ClientScreen" />
            <asp:CheckBox ID="chkTimeEntryScreen" runat="server" SkinID="8,22" Text="TimeEntryScreen" />
            <asp:CheckBox ID="chkExpenseLogScreen" runat="server" SkinID="10,22" Text="ExpenseLogScreen" />
            <asp:CheckBox ID="chkServiceFeeSchedule" runat="server" SkinID="11,6" Text="ServiceFeeSchedule" />
            <asp:CheckBox ID="chkExpenseFeeSchedule" runat="server" SkinID="12,6" Text="ExpenseFeeSchedule" />
            <asp:CheckBox ID="chkInvoiceReview" runat="server" SkinID="13,11" Text="InvoiceReview" />
            <asp:CheckBox ID="chkPaymentScreen" runat="server" SkinID="14,10" Text="PaymentScreen" />
            <asp:CheckBox ID="chkProjectScreen" runat="server" SkinID="16,14" Text="ProjectScreen" />
            <asp:CheckBox ID="chkStandardReports" runat="server" SkinID="17,12" Text="StandardReports" />
            <asp:CheckBox ID="chkCustomReports" runat="server" SkinID="18,4" Text="CustomReports" />
            <asp:CheckBox ID="chkAllReports" runat="server" SkinID="19,4" Text="AllReports" />
            <asp:CheckBox ID="chkExpenseScreen" runat="server" SkinID="21,11" Text="ExpenseScreen" />
            <asp:CheckBox ID="chkTimer" runat="server" SkinID="23,8" Text="Timer" />
            <asp:CheckBox ID="chkCreditMemo" runat="server" SkinID="41,5" Text="CreditMemo" />
            <asp:CheckBox ID="chkPurchaseOrder" runat="server" SkinID="44,6" Text="PurchaseOrder" />
            <asp:CheckBox ID="chkVendorBill" runat="server" SkinID="46,5" Text="VendorBill" />
        </asp:Panel>
        <asp:CheckBox ID="chkImport" runat="server" />
        <asp:CheckBox ID="chkExport" runat="server" />
        <asp:CheckBox ID="chkRetainerHistory" runat="server" />
        <asp:CheckBox ID="chkAllocateScreen" runat="server" />
        <asp:CheckBox ID="chkEstimate" runat="server" />
        <asp:CheckBox ID="chkDocumentManagement" runat="server" />
        <asp:Label ID="lblTitle1" runat="server" />
        <asp:Label ID="lblTitle0" runat="server" />
        <asp:Label ID="lblTitle6" runat="server" />
        <asp:Label ID="lblTitle5" runat="server" />
        <asp:Label ID="lblTitle2" runat="server" />
        <asp:Label ID="lblTitle7" runat="server" />
        <asp:Label ID="lblTitle4" runat="server" />
        <asp:Label ID="lblTitle3" runat="server" />
        <asp:Panel ID="Panel1" runat="server"></asp:Panel>
        <asp:Label ID="lblTitle" runat="server" />
        <asp:Panel ID="pnlBottom" runat="server"></asp:Panel>
        <asp:ImageButton ID="cmdClose" runat="server" AlternateText="cmdClose" />
        <asp:ImageButton ID="cmdSave" runat="server" AlternateText="cmdSave" />
        <asp:LinkButton ID="lnkClose" runat="server">lnkClose</asp:LinkButton>
        <asp:LinkButton ID="lnkSave" runat="server">lnkSave</asp:LinkButton>
        <asp:LinkButton ID="lnkHelp" runat="server">lnkHelp</asp:LinkButton>
        <asp:ImageButton ID="cmdHelp" runat="server" AlternateText="cmdHelp" />
    </form>
</body>
</HTML>
