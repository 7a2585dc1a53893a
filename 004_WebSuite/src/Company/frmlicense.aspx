<%@ Page Language="vb" AutoEventWireup="false" Codebehind="../frmLicense.aspx.vb" Inherits="WebSuite.frmLicense"%>
<HTML>
<HEAD>
    <script src="../INC/clientScripts.js" type="text/javascript"></script>
    <script src="../includes/help.js" type="text/javascript"></script>
    <title>License</title>
</HEAD>
<body>
    <form id="form1" method="post" runat="server">
        <asp:ImageButton id="cmdHelp" runat="server" AlternateText="Help" />
        <asp:LinkButton id="lnkHelp" runat="server" Text="Help" />
        <asp:ImageButton id="cmdValidate" runat="server" AlternateText="Validate" />
        <asp:LinkButton id="lnkValidate" runat="server" Text="Validate" />
        <asp:ImageButton id="cmdSave" runat="server" AlternateText="Save" />
        <asp:LinkButton id="lnkSave" runat="server" Text="Save" />
        <asp:ImageButton id="cmdClose" runat="server" AlternateText="Close" />
        <asp:LinkButton id="lnkClose" runat="server" Text="Close" />
        <asp:Panel id="Panel1" runat="server" />
        <asp:Label id="Label1" runat="server" />
        <asp:Label id="lblCompName" runat="server" />
        <asp:TextBox id="txtCompName" runat="server" />
        <asp:Label id="lblAddress" runat="server" />
        <asp:TextBox id="txtLicKey" runat="server" />
        <asp:Label id="Label19" runat="server" />
        <asp:TextBox id="txtRegKey" runat="server" />
        <asp:Label id="lblMessage" runat="server" />
    </form>
</body>
</HTML>
