<%@ Page Language="vb" AutoEventWireup="false" Codebehind="GlobalEmail.aspx.vb" Inherits="WebSuite.GlobalEmail"%>
<HTML>
<HEAD>
    <script src="INC/clientScripts.js" type="text/javascript"></script>
    <script src="includes/help.js" type="text/javascript"></script>
    <title>E-mail</title>
</HEAD>
<body>
    <form id="form1" method="post" runat="server">
        <asp:Panel id="pnlBottom" runat="server"></asp:Panel>
        <asp:ImageButton id="btnHelp" runat="server" />
        <asp:LinkButton id="lnkHelp" runat="server" />
        <asp:ImageButton id="btnSend" runat="server" />
        <asp:LinkButton id="lnkSend" runat="server" />
        <asp:ImageButton id="btnAttach" runat="server" />
        <asp:LinkButton id="lnkAttach" runat="server" />
        <asp:ImageButton id="btnCancel" runat="server" />
        <asp:LinkButton id="lnkCancel" runat="server" />
        <asp:Panel id="Panel1" runat="server"></asp:Panel>
        <asp:TextBox id="txtSubject" runat="server" />
        <asp:TextBox id="txtTo" runat="server" />
        <asp:TextBox id="txtCC" runat="server" />
        <asp:Panel id="pnlUserAttachments" runat="server" Height="24px"></asp:Panel>
        <asp:TextBox id="txtMessage" runat="server" Height="200px" style="top: 0px" />
        <asp:TextBox id="txtAttachment" runat="server" />
        <asp:Label id="lblTo" runat="server" />
        <asp:Label id="lblCC" runat="server" />
        <asp:Label id="lblSubject" runat="server" />
        <asp:Label id="lblAttachment" runat="server" />
        <asp:HiddenField id="AttachmentTempName" runat="server" />
        <asp:HiddenField id="DynamicCheckBoxState" runat="server" />
    </form>
</body>
</HTML>
