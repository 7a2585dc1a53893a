<%@ Page Language="vb" AutoEventWireup="false" Codebehind="expense_batch_change.aspx.vb" Inherits="WebSuite.ExpenseCodesBatchChange"%>
<HTML>
<head>
    <script src="../INC/clientScripts.js" type="text/javascript"></script>
    <script src="../includes/help.js" type="text/javascript"></script>
    <title>Expense Batch Change</title>
</head>
<body>
    <form id="form1" method="post" runat="server">
        <asp:HiddenField ID="txtDecPlaces" runat="server" />
        <asp:Panel ID="pnlMain" runat="server" />
        <asp:Panel ID="pnlBottom" runat="server" />
        <asp:ImageButton ID="cmdHelp" runat="server" AlternateText="Help" />
        <asp:LinkButton ID="lnkHelp" runat="server">Help</asp:LinkButton>
        <asp:ImageButton ID="cmbSave" runat="server" AlternateText="cmbSave" />
        <asp:LinkButton ID="lnkSave" runat="server">Save</asp:LinkButton>
        <asp:ImageButton ID="cmbCancel" runat="server" AlternateText="cmbCancel" />
        <asp:LinkButton ID="lnkCancel" runat="server">Cancel</asp:LinkButton>
        <asp:Label ID="lblChangeExpense" runat="server" />
        <asp:CheckBox ID="chkCost" runat="server" />
        <asp:TextBox ID="txtCost" runat="server" />
        <asp:CheckBox ID="chkIncAccID" runat="server" />
        <asp:CheckBox ID="chkMU" runat="server" />
        <asp:TextBox ID="txtMU" runat="server" />
        <asp:CheckBox ID="chkExpAccID" runat="server" />
        <asp:DropDownList ID="cmbChangeExpAccID" runat="server" />
        <asp:CheckBox ID="cHkTax1" runat="server" />
        <asp:TextBox ID="txtTax1" runat="server" />
        <asp:CheckBox ID="uchkExpenseType" runat="server" />
        <asp:DropDownList ID="ucmbExpenseType" runat="server" />
        <asp:DropDownList ID="cmbChangeIncAccID" runat="server" />
        <asp:CheckBox ID="chkTax2" runat="server" />
        <asp:TextBox ID="txtTax2" runat="server" />
        <asp:CheckBox ID="ChkTax3" runat="server" />
        <asp:TextBox ID="txtTax3" runat="server" />
        <asp:CheckBox ID="chkInactive" runat="server" />
        <asp:CheckBox ID="chkInactive1" runat="server" />
        <asp:CheckBox ID="chkDescription" runat="server" />
        <asp:TextBox ID="txtDescription" runat="server" />
        <asp:CheckBox ID="chkBillable" runat="server" />
        <asp:CheckBox ID="chkBill1" runat="server" />
        <asp:CheckBox ID="chkReimb" runat="server" />
        <asp:CheckBox ID="chkRemb" runat="server" />
    </form>
</body>
</HTML>
