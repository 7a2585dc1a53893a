<%@ Page Language="vb" AutoEventWireup="false" Codebehind="frmCompanyLogo.aspx.vb" Inherits="WebSuite.frmCompanyLogo"%>
<HTML>
<HEAD>
    <script src="../INC/clientScripts.js" type="text/javascript"></script>
    <script src="../includes/help.js" type="text/javascript"></script>
    <title>Company Logo</title>
</HEAD>
<body>
    <form id="form1" method="post" runat="server">
        <asp:Image id="Image1" runat="server" />
    </form>
</body>
</HTML>
