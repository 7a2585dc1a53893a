<%@ Page Language="vb" AutoEventWireup="false" Codebehind="ClientContactClone.aspx.vb" Inherits="WebSuite.ClientContactClone"%>
<HTML>
<HEAD id="Head1" runat="server">
    <script src="../INC/clientScripts.js" type="text/javascript"></script>
    <script src="../includes/help.js" type="text/javascript"></script>
    <script src="../includes/ServerEventHA.js" type="text/javascript"></script>
    <title id="title1" runat="server">ClientContactClone</title>
</HEAD>
<body>
    <form id="Form1" method="post" runat="server">
        <asp:Panel id="pnlMain" runat="server" />
        <asp:Panel id="pnlBottom" runat="server" />
        <asp:ImageButton id="cmbSave" runat="server" />
        <asp:LinkButton id="lnkSave" runat="server" Text="Save" />
        <asp:ImageButton id="cmbCancel" runat="server" />
        <asp:LinkButton id="lnkCancel" runat="server" Text="Cancel" />
        <asp:TextBox id="txtcClientConID" runat="server" />
        <asp:Image id="imgListCli" runat="server" />
        <asp:Label id="Label1" runat="server" />
        <asp:Label id="Label2" runat="server" />
        <asp:TextBox id="txtCloneID" runat="server" />
    </form>
</body>
</HTML>
