<%@ Page Language="vb" AutoEventWireup="false" Codebehind="HelpSearch.aspx.vb" Inherits="WebSuite.HelpSearch"%>
<HTML>
<HEAD>
    <script src="INC/clientScripts.js" type="text/javascript"></script>
    <script src="includes/help.js" type="text/javascript"></script>
    <title>Help Search</title>
</HEAD>
<body>
    <form id="form1" method="post" runat="server">
    </form>
</body>
</HTML>
