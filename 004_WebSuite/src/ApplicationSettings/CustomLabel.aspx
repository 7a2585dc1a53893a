<%@ Page Language="vb" AutoEventWireup="false" Codebehind="CustomLabel.aspx.vb" Inherits="WebSuite.CustomLabel"%>
<HTML>
<HEAD>
    <script src="../INC/clientScripts.js" type="text/javascript"></script>
    <script src="../includes/help.js" type="text/javascript"></script>
    <title>Custom Labels</title>
</HEAD>
<body>
    <form id="form1" method="post" runat="server">
        <asp:Panel id="Panel1" runat="server"></asp:Panel>
        <asp:Label id="lblMsg" runat="server" />
        <asp:ImageButton id="cmdHelp" runat="server" />
        <asp:LinkButton id="lnkHelp" runat="server" />
        <asp:ImageButton id="cmdPrint" runat="server" />
        <asp:LinkButton id="lnkPrint" runat="server" />
        <asp:ImageButton id="cmdDelete" runat="server" />
        <asp:LinkButton id="lnkDelete" runat="server" />
        <asp:ImageButton id="cmdUpdate" runat="server" />
        <asp:LinkButton id="lnkUpdate" runat="server" />
        <asp:ImageButton id="cmdClose" runat="server" />
        <asp:LinkButton id="lnkClose" runat="server" />
        <asp:HiddenField id="hidoprstatus" runat="server" />
        <asp:Panel id="Panel3" runat="server"></asp:Panel>
        <asp:Label id="Label2" runat="server" />
        <asp:TextBox id="txtcaption" runat="server" />
        <asp:Label id="Label8" runat="server" />
        <asp:DropDownList id="cmbMask" runat="server" />
        <asp:TextBox id="txtMask" runat="server" />
        <asp:Label id="Label1" runat="server" />
        <asp:DropDownList id="cmbDataType" runat="server" />
        <asp:TextBox id="txtSize" runat="server" />
        <asp:Label id="Label9" runat="server" />
        <asp:DropDownList id="cmbUIType" runat="server"><asp:ListItem Value="TextBox">Text Box</asp:ListItem><asp:ListItem Value="Date">Date</asp:ListItem><asp:ListItem Value="ddListAuto">Auto List</asp:ListItem><asp:ListItem Value="ddListCustom">Custom List</asp:ListItem></asp:DropDownList>
        <asp:DropDownList id="cmbCustomList" runat="server" />
        <asp:Label id="Label11" runat="server" />
        <asp:Label id="Label10" runat="server" />
        <asp:LinkButton id="lnkAddNewList" runat="server" />
        <asp:Panel id="pnlTreeview" runat="server"></asp:Panel>
        <asp:TreeView id="trvCustomLabel" runat="server" />
        <asp:Label id="Label3" runat="server" />
        <asp:Label id="Label4" runat="server" />
        <asp:TextBox id="lblTableName" runat="server" />
        <asp:TextBox id="lblFieldName" runat="server" />
        <asp:HiddenField id="HiddenField1" runat="server" />
    </form>
</body>
</HTML>
