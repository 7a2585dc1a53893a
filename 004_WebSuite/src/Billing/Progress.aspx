<%@ Page Language="vb" AutoEventWireup="false" Codebehind="Progress.aspx.vb" Inherits="WebSuite.Progress" %>
<HTML>
<HEAD>
    <script src="../INC/clientScripts.js" type="text/javascript"></script>
    <script src="../includes/help.js" type="text/javascript"></script>
    <title>Progress</title>
</HEAD>
<body>
<form id="Form1" method="post" runat="server">
</form>
</body>
</HTML>
