<%@ Page Language="vb" AutoEventWireup="false" Codebehind="frmSkipEmployeeControlFor.aspx.vb" Inherits="WebSuite.Project_frmSkipEmployeeControlFor"%>
<HTML>
<HEAD runat="server">
    <script src="../INC/clientScripts.js" type="text/javascript"></script>
    <script src="../includes/help.js" type="text/javascript"></script>
    <title>Skip Employee Control</title>
</HEAD>
<body>
    <form id="Form1" method="post" runat="server">
        <asp:Panel id="Panel1" runat="server">
            <asp:Label id="lblTitle" runat="server">Skip employee control for:</asp:Label>
            <asp:Label id="lblTitle0" runat="server" />
            <asp:Label id="lblTitle1" runat="server" />
            <asp:Label id="lblTitle2" runat="server" />
            <asp:Label id="lblTitle3" runat="server" />
            <asp:Label id="lblTitle4" runat="server" />
            <asp:Label id="lblTitle5" runat="server" />
            <asp:Label id="lblTitle6" runat="server" />
            <asp:Label id="lblTitle7" runat="server" />
        </asp:Panel>
        <asp:Panel id="pnlMiddle" runat="server">
            <asp:CheckBox id="chkActivityScreen" runat="server" SkinID="1,11" Text="Activity" /><br />
            <asp:CheckBox id="chkBillingSchedule" runat="server" SkinID="2,5" Text="Billing Schedule" /><br />
            <asp:CheckBox id="chkBillingFunctions" runat="server" SkinID="4,12" Text="Billing Functions" /><br />
            <asp:CheckBox id="chkBudgetScreen" runat="server" SkinID="5,8" Text="Budget" /><br />
            <asp:CheckBox id="chkClientScreen" runat="server" SkinID="6,15" Text="Client" /><br />
            <asp:CheckBox id="chkTimeEntryScreen" runat="server" SkinID="8,22" Text="Time Entry" /><br />
            <asp:CheckBox id="chkExpenseLogScreen" runat="server" SkinID="10,22" Text="Expense Log" /><br />
            <asp:CheckBox id="chkServiceFeeSchedule" runat="server" SkinID="11,6" Text="Service Fee Schedule" /><br />
            <asp:CheckBox id="chkExpenseFeeSchedule" runat="server" SkinID="12,6" Text="Expense Fee Schedule" /><br />
            <asp:CheckBox id="chkInvoiceReview" runat="server" SkinID="13,11" Text="Invoice Review" /><br />
            <asp:CheckBox id="chkPaymentScreen" runat="server" SkinID="14,10" Text="Payment" /><br />
            <asp:CheckBox id="chkProjectScreen" runat="server" SkinID="16,14" Text="Project" /><br />
            <asp:CheckBox id="chkExpenseScreen" runat="server" SkinID="21,11" Text="Expense" /><br />
            <asp:CheckBox id="chkTimer" runat="server" SkinID="23,8" Text="Timer" /><br />
            <asp:CheckBox id="chkImport" runat="server" SkinID="24,1" Text="Import" /><br />
            <asp:CheckBox id="chkExport" runat="server" SkinID="25,1" Text="Export" /><br />
            <asp:CheckBox id="chkEstimate" runat="server" SkinID="33,8" Text="Estimate" /><br />
            <asp:CheckBox id="chkDocumentManagement" runat="server" SkinID="34,4" Text="Document Management" /><br />
            <asp:CheckBox id="chkRetainerHistory" runat="server" SkinID="39,1" Text="Retainer History" /><br />
            <asp:CheckBox id="chkCreditMemo" runat="server" SkinID="41,5" Text="Credit Memo" /><br />
            <asp:CheckBox id="chkPurchaseOrder" runat="server" SkinID="44,6" Text="Purchase Order" /><br />
            <asp:CheckBox id="chkVendorBill" runat="server" SkinID="46,5" Text="Vendor Bill" /><br />
            <asp:CheckBox id="chkStandardReports" runat="server" SkinID="17,12" Text="Standard Reports" /><br />
            <asp:CheckBox id="chkAllReports" runat="server" SkinID="18,4" Text="All Reports" /><br />
            <asp:CheckBox id="chkCustomReports" runat="server" SkinID="19,4" Text="Custom Reports" /><br />
            <asp:CheckBox id="chkAllocateScreen" runat="server" SkinID="54,6" Text="Allocate Hours and Units" /><br />
        </asp:Panel>
        <asp:Panel id="pnlBottom" runat="server">
            <asp:ImageButton id="cmdSave" runat="server" AlternateText="Save" />
            <asp:LinkButton id="lnkSave" runat="server">Save</asp:LinkButton>
            <asp:ImageButton id="cmdHelp" runat="server" AlternateText="Help" />
            <asp:LinkButton id="lnkHelp" runat="server">Help</asp:LinkButton>
            <asp:ImageButton id="cmdClose" runat="server" AlternateText="Close" />
            <asp:LinkButton id="lnkClose" runat="server">Close</asp:LinkButton>
        </asp:Panel>
    </form>
</body>
</HTML>
