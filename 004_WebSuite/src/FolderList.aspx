<%@ Page Language="vb" AutoEventWireup="false" Codebehind="FolderList.aspx.vb" Inherits="WebSuite.FolderList"%>
<HTML>
<HEAD>
    <script src="INC/clientScripts.js" type="text/javascript"></script>
    <script src="includes/help.js" type="text/javascript"></script>
    <title>Folders</title>
    <script type="text/javascript">
        // The picked folder or file goes back into the calling screen's box.
        function updateWin(value, box) {
            var t = window.opener && window.opener.document.getElementById(box);
            if (t) t.value = value;
        }
    </script>
</HEAD>
<body>
    <form id="form1" method="post" runat="server">
        <asp:LinkButton id="LinkButton1" runat="server" />
        <asp:TreeView id="tv" runat="server" />
    </form>
</body>
</HTML>
