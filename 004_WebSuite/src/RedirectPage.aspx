<%@ Page Language="vb" AutoEventWireup="false" Codebehind="RedirectPage.aspx.vb" Inherits="WebSuite.RedirectPage"%>
<HTML>
<HEAD>
    <script src="INC/clientScripts.js" type="text/javascript"></script>
    <script src="includes/help.js" type="text/javascript"></script>
    <title>Web Suite</title>
</HEAD>
<body>
    <form id="form1" method="post" runat="server">

    </form>
</body>
</HTML>
