<%@ Page Language="vb" AutoEventWireup="false" Codebehind="../changePwd.aspx.vb" Inherits="WebSuite.changePwd"%>
<HTML>
<HEAD>
    <script src="../INC/clientScripts.js" type="text/javascript"></script>
    <script src="../includes/help.js" type="text/javascript"></script>
    <title>Change Password</title>
</HEAD>
<body>
    <form id="form1" method="post" runat="server">
        <asp:Panel id="pnlTop" runat="server" />
        <asp:LinkButton id="lnkHelp" runat="server" Text="Help" />
        <asp:ImageButton id="cmdSave" runat="server" AlternateText="Save" />
        <asp:LinkButton id="lnkSave" runat="server" Text="Save" />
        <asp:ImageButton id="cmdClose" runat="server" AlternateText="Close" />
        <asp:LinkButton id="lnkClose" runat="server" Text="Close" />
        <asp:Panel id="pnlMiddle" runat="server" />
        <asp:Label id="Label1" runat="server" />
        <asp:TextBox id="txtID" runat="server" />
        <asp:Label id="lblOldPwd" runat="server" />
        <asp:TextBox id="txtPW" runat="server" TextMode="Password" />
        <asp:Label id="lblNewPwd" runat="server" />
        <asp:TextBox id="txtNewPwd" runat="server" TextMode="Password" />
        <asp:Label id="lblConfirmPwd" runat="server" />
        <asp:TextBox id="txtConfirmPwd" runat="server" TextMode="Password" />
        <asp:Label id="lblStatus" runat="server" />
    </form>
</body>
</HTML>
