<%@ Page Language="vb" AutoEventWireup="false" Codebehind="Billing_InvoiceTemplate.aspx.vb" Inherits="WebSuite.Billing_InvoiceTemplate"%>
<HTML>
<HEAD>
    <script src="../INC/clientScripts.js" type="text/javascript"></script>
    <script src="../includes/help.js" type="text/javascript"></script>
    <title>Invoice Template</title>
</HEAD>
<body>
    <form id="form1" method="post" runat="server">
        <asp:Panel ID="pnlTB" runat="server"></asp:Panel>
        <asp:ImageButton ID="cmdAddInvoice" runat="server" AlternateText="cmdAddInvoice" />
        <asp:LinkButton ID="lnkAddInvoice" runat="server" Text="lnkAddInvoice" />
        <asp:LinkButton ID="lnkHelp" runat="server" Text="lnkHelp" />
        <asp:ImageButton ID="cmdOk" runat="server" AlternateText="cmdOk" />
        <asp:LinkButton ID="lnkOk" runat="server" Text="lnkOk" />
        <asp:ImageButton ID="cmdCancel" runat="server" AlternateText="cmdCancel" />
        <asp:LinkButton ID="lnkCancel" runat="server" Text="lnkCancel" />
        <div id="pnlHide" runat="server"></div>
        <div id="DivleftTree" runat="server"></div>
        <asp:Panel ID="pnlTreeView" runat="server"></asp:Panel>
        <asp:TreeView ID="tv" runat="server"></asp:TreeView>
        <div id="divInfo" runat="server"></div>
        <asp:TextBox ID="txtFind" runat="server" />
        <asp:HiddenField ID="VScrollPos" runat="server" />
        <asp:HiddenField ID="hdnSelectedInvoiceImage" runat="server" />
    </form>
</body>
</HTML>
