<%@ Page Language="vb" AutoEventWireup="false" Codebehind="ProjectClone.aspx.vb" Inherits="WebSuite.ProjectClone"%>
<HTML>
<HEAD>
    <script src="../INC/clientScripts.js" type="text/javascript"></script>
    <script src="../includes/help.js" type="text/javascript"></script>
    <script src="../includes/ServerEventHA.js" type="text/javascript"></script>
    <title>ProjectClone</title>
</HEAD>
<body>
    <form id="Form1" method="post" runat="server">
        <asp:Panel ID="pnlClone" runat="server"></asp:Panel>
        <asp:CheckBox ID="chkClonePhase" runat="server" />
        <asp:CheckBox ID="chkSkipCopyingMemos" runat="server" />
        <asp:TextBox ID="txtProjClone" runat="server" AutoPostBack="True" />
        <asp:Image ID="imgList" runat="server" />
        <asp:TextBox ID="txtCloneID" runat="server" />
        <asp:TextBox ID="txtCloneCode" runat="server" />
        <asp:TextBox ID="txtClonePhase" runat="server" />
        <asp:TextBox ID="txtCloneDescrpt" runat="server" />
        <asp:Label ID="Label2" runat="server" />
        <asp:Label ID="Label3" runat="server" />
        <asp:Label ID="Label4" runat="server" />
        <asp:Label ID="Label5" runat="server" />
        <asp:Label ID="Label1" runat="server" />
        <asp:Label ID="lblPrj" runat="server" />
        <asp:Panel ID="pnlBottom" runat="server"></asp:Panel>
        <asp:ImageButton ID="cmdSave" runat="server" AlternateText="cmdSave" />
        <asp:LinkButton ID="lnkSave" runat="server">lnkSave</asp:LinkButton>
        <asp:ImageButton ID="cmdCancel" runat="server" AlternateText="cmdCancel" />
        <asp:LinkButton ID="lnkCancel" runat="server">lnkCancel</asp:LinkButton>
        <asp:HiddenField ID="ProjectControlMesgStatus" runat="server" />
    </form>
</body>
</HTML>
