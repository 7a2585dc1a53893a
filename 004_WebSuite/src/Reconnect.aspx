<%@ Page Language="vb" AutoEventWireup="false" Codebehind="Reconnect.aspx.vb" Inherits="WebSuite.Reconnect"%>
<HTML>
<HEAD>
    <script src="INC/clientScripts.js" type="text/javascript"></script>
    <script src="includes/help.js" type="text/javascript"></script>
    <title>Reconnect</title>
</HEAD>
<body>
    <form id="Form1" method="post" runat="server">

    </form>
</body>
</HTML>
