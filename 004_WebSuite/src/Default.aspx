<%@ Page Language="vb" AutoEventWireup="false" Codebehind="Default.Login.aspx.vb" Inherits="WebSuite.wbFrmLogin"%>
<HTML>
<HEAD>
    <script src="INC/clientScripts.js" type="text/javascript"></script>
    <script src="includes/help.js" type="text/javascript"></script>
    <title>Login</title>
</HEAD>
<body>
    <form id="Form1" method="post" runat="server">
        <asp:Label id="lblCompany" runat="server" />
        <asp:HyperLink id="Hyperlink1" runat="server" />
        <asp:Label id="lblVersion" runat="server" />
        <asp:Label id="txtMessage" runat="server" />
        <asp:Panel id="pnlLogin" runat="server">
            <asp:Label id="Label3" runat="server">Login</asp:Label>
            <asp:Label id="lblID" runat="server">User ID</asp:Label>
            <asp:TextBox id="txtID" runat="server" />
            <asp:Label id="lblPwd" runat="server">Password</asp:Label>
            <asp:TextBox id="txtPW" runat="server" TextMode="Password" />
            <asp:ImageButton id="cmdOK" runat="server" AlternateText="Login" />
            <asp:Button id="cmdOK_old" runat="server" Text="Login" Visible="False" />
        </asp:Panel>
        <asp:Panel id="Panel2" runat="server">
            <asp:LinkButton id="lnkStartUpOptions" runat="server">Startup options</asp:LinkButton>
            <asp:LinkButton id="lnkHelp" runat="server">Help</asp:LinkButton>
            <asp:LinkButton id="lnkLicense" runat="server">Enter license</asp:LinkButton>
        </asp:Panel>
        <asp:Label id="lblStatus" runat="server" />
        <asp:Panel id="pnlDisclaimer" runat="server">
            <asp:TextBox id="txtDisclaimer" runat="server" TextMode="MultiLine" ReadOnly="True" />
            <asp:CheckBox id="chkDisclaimer" runat="server" Text="I agree" />
        </asp:Panel>
        <asp:Panel id="pnlEvalAlert" runat="server" Visible="False">
            <asp:Label id="lblEvalMsg" runat="server" />
            <asp:LinkButton id="lnkReadyToBuy" runat="server">Ready to buy</asp:LinkButton>
        </asp:Panel>
    </form>
</body>
</HTML>
