<%@ Page Language="vb" AutoEventWireup="false" Codebehind="ActivityCodesBatchChange.aspx.vb" Inherits="WebSuite.ActivityCodesBatchChange"%>
<HTML>
<head>
    <script src="../INC/clientScripts.js" type="text/javascript"></script>
    <script src="../includes/help.js" type="text/javascript"></script>
    <title>Activity Batch Change</title>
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
        <asp:Label ID="lblChangeActivity" runat="server" />
        <asp:CheckBox ID="chkCostRate" runat="server" />
        <asp:TextBox ID="txtCostRate" runat="server" />
        <asp:CheckBox ID="chkIncAccIDActivity" runat="server" />
        <asp:TextBox ID="txtMinHrs" runat="server" />
        <asp:CheckBox ID="chkBillrate" runat="server" />
        <asp:TextBox ID="txtBillRate" runat="server" />
        <asp:CheckBox ID="chkExpAccIDActivity" runat="server" />
        <asp:DropDownList ID="cmbChangeACTExpAccID" runat="server" />
        <asp:CheckBox ID="cHkTax1" runat="server" />
        <asp:TextBox ID="txTAx1" runat="server" />
        <asp:CheckBox ID="chkMinHrs" runat="server" />
        <asp:DropDownList ID="cmbChangeACTIncAccID" runat="server" />
        <asp:CheckBox ID="chkTax2" runat="server" />
        <asp:TextBox ID="Txtax2" runat="server" />
        <asp:CheckBox ID="ChkTax3" runat="server" />
        <asp:TextBox ID="txTax3" runat="server" />
        <asp:CheckBox ID="chkInactive" runat="server" />
        <asp:CheckBox ID="chkInactive1" runat="server" />
        <asp:CheckBox ID="ChkAcDescription" runat="server" />
        <asp:TextBox ID="txtDesc" runat="server" />
        <asp:CheckBox ID="chkBill" runat="server" />
        <asp:CheckBox ID="chkBill1" runat="server" />
    </form>
</body>
</HTML>
