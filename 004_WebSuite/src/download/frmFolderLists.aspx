<%@ Page Language="vb" AutoEventWireup="false" Codebehind="frmFolderLists.aspx.vb" Inherits="WebSuite.download.frmFolderLists"%>
<HTML>
<HEAD>
    <script src="../INC/clientScripts.js" type="text/javascript"></script>
    <script src="../includes/help.js" type="text/javascript"></script>
    <title>Files</title>
</HEAD>
<body>
    <form id="form1" method="post" runat="server">
        <asp:Panel id="Panel1" runat="server"></asp:Panel>
        <asp:DataList id="filegrid" runat="server"><ItemTemplate><a href='<%# Eval("Name") %>'><%# Eval("Name") %></a> <%# Eval("Length") %></ItemTemplate></asp:DataList>
    </form>
</body>
</HTML>
