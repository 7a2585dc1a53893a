<%@ Page Language="vb" AutoEventWireup="false" Codebehind="FilterPage.aspx.vb" Inherits="WebSuite.FilterPage"%>
<HTML>
<HEAD>
    <title>Activity Filter</title>
</HEAD>
<body>
    <form id="Form1" method="post" runat="server">
        <asp:Label id="Label1" runat="server" />
        <asp:Label id="Label2" runat="server" />
        <asp:LinkButton id="LinkReturn" runat="server">Return</asp:LinkButton>
        <asp:LinkButton id="lnkSaveFilters" runat="server">Save</asp:LinkButton>
        <asp:CheckBoxList id="chkFilterList" runat="server" />
    </form>
</body>
</HTML>
