<%@ Page Language="vb" AutoEventWireup="false" Codebehind="ProjectAddNewClient.aspx.vb" Inherits="WebSuite.ProjectAddNewClient"%>
<HTML>
<HEAD>
    <script src="../INC/clientScripts.js" type="text/javascript"></script>
    <script src="../includes/help.js" type="text/javascript"></script>
    <script src="../includes/ServerEventHA.js" type="text/javascript"></script>
    <title>ProjectAddNewClient</title>
</HEAD>
<body>
    <form id="form1" method="post" runat="server">
        <asp:Panel ID="pnlAddNew" runat="server"></asp:Panel>
        <asp:Panel ID="pnlBottom" runat="server"></asp:Panel>
        <asp:ImageButton ID="cmdCancel" runat="server" AlternateText="cmdCancel" />
        <asp:ImageButton ID="cmdOk" runat="server" AlternateText="cmdOk" />
        <asp:LinkButton ID="lnkCancel" runat="server">lnkCancel</asp:LinkButton>
        <asp:LinkButton ID="lnkOk" runat="server">lnkOk</asp:LinkButton>
        <asp:LinkButton ID="lnkHelp" runat="server">lnkHelp</asp:LinkButton>
        <asp:ImageButton ID="cmdHelp" runat="server" AlternateText="cmdHelp" />
        <asp:Label ID="Label26" runat="server" />
        <asp:Label ID="Label27" runat="server" />
        <asp:Label ID="Label28" runat="server" />
        <asp:Label ID="Label29" runat="server" />
        <asp:TextBox ID="txtCliCom" runat="server" />
        <asp:TextBox ID="txtCliID" runat="server" />
        <asp:Label ID="Label22" runat="server" />
        <asp:Image ID="imgList" runat="server" />
        <asp:TextBox ID="txtMangr" runat="server" />
        <asp:LinkButton ID="lnklistClient" runat="server">lnklistClient</asp:LinkButton>
    </form>
</body>
</HTML>
