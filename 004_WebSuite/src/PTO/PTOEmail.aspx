<%@ Page Language="vb" AutoEventWireup="false" Codebehind="PTO_PTOEmail.aspx.vb" Inherits="WebSuite.PTO_PTOEmail"%>
<HTML>
<HEAD>
    <script src="../INC/clientScripts.js" type="text/javascript"></script>
    <script src="../includes/help.js" type="text/javascript"></script>
    <title>PTO E-mail</title>
</HEAD>
<body>
    <form id="form1" method="post" runat="server">
        <asp:Panel id="pnlBottom" runat="server" />
        <asp:ImageButton id="cmdHelp" runat="server" AlternateText="Help" />
        <asp:LinkButton id="lnkHelp" runat="server" Text="Help" />
        <asp:ImageButton id="cmdSend" runat="server" AlternateText="Send" />
        <asp:LinkButton id="lnkSend" runat="server" Text="Send" />
        <asp:ImageButton id="cmdClose" runat="server" AlternateText="Close" />
        <asp:LinkButton id="lnkClose" runat="server" Text="Close" />
        <asp:Panel id="Panel1" runat="server" />
        <asp:TextBox id="txtTo" runat="server" />
        <asp:Label id="lblTo" runat="server" />
        <asp:Label id="lblBody" runat="server" />
        <textarea id="txtAreaBody" runat="server"></textarea>
    </form>
</body>
</HTML>
