<%@ Page Language="vb" AutoEventWireup="false" Codebehind="FolderList.aspx.vb" Inherits="WebSuite.FolderList"%>
<HTML>
<HEAD>
    <title>Folders</title>
</HEAD>
<body>
    <form id="form1" method="post" runat="server">
        <asp:LinkButton id="LinkButton1" runat="server" />
        <asp:TreeView id="tv" runat="server" />
    </form>
</body>
</HTML>
