<%@ Page Language="vb" AutoEventWireup="false" Codebehind="RedirectPage.aspx.vb" Inherits="WebSuite.RedirectPage"%>
<HTML>
<HEAD>
    <title>Web Suite</title>
</HEAD>
<body>
    <form id="form1" method="post" runat="server">

    </form>
</body>
</HTML>
