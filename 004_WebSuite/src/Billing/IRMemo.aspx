<%@ Page Language="vb" AutoEventWireup="false" Codebehind="IRMemo.aspx.vb" Inherits="WebSuite.IRMemo"%>
<HTML>
<HEAD>
    <script src="../INC/clientScripts.js" type="text/javascript"></script>
    <script src="../includes/help.js" type="text/javascript"></script>
    <title>Memo</title>
</HEAD>
<body>
    <form id="Form1" method="post" runat="server">
        <asp:Panel ID="pnlMain" runat="server"></asp:Panel>
        <asp:TextBox ID="txtMemo" runat="server" />
        <asp:Label ID="Label1" runat="server" Text="Label1" />
        <asp:Label ID="lblTop" runat="server" Text="lblTop" />
        <asp:TextBox ID="txtMemo2" runat="server" />
        <asp:Label ID="lblProjectID" runat="server" Text="lblProjectID" />
        <asp:DropDownList ID="cmbProjectID" runat="server" />
        <asp:Panel ID="pnlBottom" runat="server"></asp:Panel>
        <asp:ImageButton ID="cmdSave" runat="server" AlternateText="cmdSave" />
        <asp:LinkButton ID="lnkSave" runat="server" Text="lnkSave" />
        <asp:ImageButton ID="cmdClose" runat="server" AlternateText="cmdClose" />
        <asp:LinkButton ID="LnkClose" runat="server" Text="LnkClose" />
    </form>
</body>
</HTML>
