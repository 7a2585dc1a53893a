<%@ Page Language="vb" AutoEventWireup="false" Codebehind="Reconnect.aspx.vb" Inherits="WebSuite.Reconnect"%>
<HTML>
<HEAD>
    <title>Reconnect</title>
</HEAD>
<body>
    <form id="Form1" method="post" runat="server">

    </form>
</body>
</HTML>
