<%@ Page Language="vb" AutoEventWireup="false" Codebehind="HelpSearch.aspx.vb" Inherits="WebSuite.HelpSearch"%>
<HTML>
<HEAD>
    <title>Help Search</title>
</HEAD>
<body>
    <form id="form1" method="post" runat="server">
    </form>
</body>
</HTML>
