<%@ Page Language="vb" AutoEventWireup="false" Codebehind="frmCompanyLogo.aspx.vb" Inherits="WebSuite.frmCompanyLogo"%>
<HTML>
<HEAD>
    <title>Company Logo</title>
</HEAD>
<body>
    <form id="form1" method="post" runat="server">
        <asp:Image id="Image1" runat="server" />
    </form>
</body>
</HTML>
