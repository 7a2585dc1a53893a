<%@ Page Language="vb" AutoEventWireup="false" Codebehind="Groups.aspx.vb" Inherits="WebSuite.Groups"%>
<HTML>
<HEAD>
    <script src="../INC/clientScripts.js" type="text/javascript"></script>
    <script src="../includes/help.js" type="text/javascript"></script>
    <title>Groups</title>
</HEAD>
<body>
    <form id="Form1" method="post" runat="server">
        <asp:Panel id="pnlBottom" runat="server"></asp:Panel>
        <asp:ImageButton id="cmdHelp" runat="server" />
        <asp:LinkButton id="lnkHelp" runat="server" />
        <asp:ImageButton id="cmdOk" runat="server" />
        <asp:LinkButton id="lnkOk" runat="server" />
        <asp:ImageButton id="cmdCancel" runat="server" />
        <asp:LinkButton id="lnkCancel" runat="server" />
        <asp:Panel id="pnlCtrls" runat="server"></asp:Panel>
        <asp:Label id="LblGroupId" runat="server" />
        <asp:Label id="lblGroupName" runat="server" />
        <asp:TextBox id="txtGrpID" runat="server" />
        <asp:TextBox id="txtGrpName" runat="server" />
        <asp:CheckBox id="chkBasedOn" runat="server" />
        <asp:Label id="lblBasedOnL" runat="server" />
        <asp:DropDownList id="ddBasedOnPrevGrps" runat="server" DataTextField="GNAME" DataValueField="GID" />
        <asp:Panel id="Panel1" runat="server"></asp:Panel>
        <asp:Label id="lblTitle" runat="server" />
        <asp:Label id="lblBasedOn" runat="server" />
    </form>
</body>
</HTML>
