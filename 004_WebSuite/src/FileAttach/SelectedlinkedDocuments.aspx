<%@ Page Language="vb" AutoEventWireup="false" Codebehind="FileAttach_SelectedLinkedDocuments.aspx.vb" Inherits="WebSuite.FileAttach_SelectedLinkedDocuments"%>
<HTML>
<HEAD>
    <script src="../INC/clientScripts.js" type="text/javascript"></script>
    <script src="../includes/help.js" type="text/javascript"></script>
    <title>Linked Documents</title>
</HEAD>
<body>
    <form id="form1" method="post" runat="server">
        <asp:Panel id="pnlCommands" runat="server"></asp:Panel>
        <asp:LinkButton id="lnkHelp" runat="server" />
        <asp:ImageButton id="cmdSave" runat="server" />
        <asp:LinkButton id="lnkSave" runat="server" />
        <asp:ImageButton id="cmdClose" runat="server" />
        <asp:LinkButton id="lnkClose" runat="server" />
        <asp:TreeView id="TreeView1" runat="server" />
    </form>
</body>
</HTML>
