<%@ Page Language="vb" AutoEventWireup="false" Codebehind="MessageView.aspx.vb" Inherits="WebSuite.Message_MessageView"%>
<HTML>
<HEAD>
    <script src="../INC/clientScripts.js" type="text/javascript"></script>
    <script src="../includes/help.js" type="text/javascript"></script>
    <title>Message</title>
</HEAD>
<body>
    <form id="MessageViewForm" method="post" runat="server">
        <asp:Panel id="Panel2" runat="server"></asp:Panel>
        <asp:LinkButton id="lnkComposeMessage" runat="server" PostBackUrl="MessageCompose.aspx" />
        <asp:LinkButton id="lnkInbox" runat="server" />
        <asp:LinkButton id="lnkSendItem" runat="server" />
        <asp:Panel id="Panel3" runat="server"></asp:Panel>
        <asp:TextBox id="txtMessage" runat="server" TextMode="MultiLine" />
        <asp:Label id="Label1" runat="server" />
        <asp:TextBox id="txtFromID" runat="server" />
        <asp:Panel id="pnlTB" runat="server"></asp:Panel>
        <asp:LinkButton id="lnkHelp" runat="server" />
        <asp:ImageButton id="cmdDelete" runat="server" />
        <asp:LinkButton id="lnkDelete" runat="server" />
        <asp:ImageButton id="cmdLinkFile" runat="server" />
        <asp:LinkButton id="lnkLinkFile" runat="server" />
        <asp:ImageButton id="cmdReply" runat="server" PostBackUrl="MessageCompose.aspx?ComposeType=Reply" />
        <asp:LinkButton id="lnkReply" runat="server" PostBackUrl="MessageCompose.aspx?ComposeType=Reply" />
        <asp:ImageButton id="cmdForward" runat="server" PostBackUrl="MessageCompose.aspx?ComposeType=Forward" />
        <asp:LinkButton id="lnkForward" runat="server" PostBackUrl="MessageCompose.aspx?ComposeType=Forward" />
        <asp:ImageButton id="cmdCancel" runat="server" />
        <asp:LinkButton id="lnkCancel" runat="server" />
    </form>
</body>
</HTML>
