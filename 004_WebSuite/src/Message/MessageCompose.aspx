<%@ Page Language="vb" AutoEventWireup="false" Codebehind="MessageCompose.aspx.vb" Inherits="WebSuite.Message_MessageCompose"%>
<HTML>
<HEAD>
    <script src="../INC/clientScripts.js" type="text/javascript"></script>
    <script src="../includes/help.js" type="text/javascript"></script>
    <title>Message</title>
</HEAD>
<body>
    <form id="form1" method="post" runat="server">
        <asp:Panel id="pnlTB" runat="server"></asp:Panel>
        <asp:LinkButton id="lnkHelp" runat="server" />
        <asp:ImageButton id="cmdLinkFile" runat="server" />
        <asp:LinkButton id="lnkLinkFile" runat="server" />
        <asp:ImageButton id="cmdSend" runat="server" />
        <asp:LinkButton id="lnkSend" runat="server" />
        <asp:ImageButton id="cmdCancel" runat="server" />
        <asp:LinkButton id="lnkCancel" runat="server" />
        <asp:ImageButton id="cmdClose" runat="server" />
        <asp:LinkButton id="lnkClose" runat="server" />
        <asp:Panel id="Panel2" runat="server"></asp:Panel>
        <asp:LinkButton id="lnkComposeMessage" runat="server" />
        <asp:LinkButton id="lnkSendItem" runat="server" />
        <asp:LinkButton id="lnkInbox" runat="server" />
        <asp:ImageButton id="icon_compose" runat="server" />
        <asp:Panel id="Panel3" runat="server"></asp:Panel>
        <asp:Label id="Label1" runat="server" />
        <asp:TextBox id="txtEmployeeIDS" runat="server" />
        <asp:ImageButton id="Image1" runat="server" />
        <asp:Panel id="PanEmp" runat="server"></asp:Panel>
        <asp:DataGrid id="gridEmployee" runat="server" AutoGenerateColumns="False">
            <Columns>
                <asp:TemplateColumn><ItemTemplate><asp:CheckBox id="chkSelect" runat="server" /></ItemTemplate></asp:TemplateColumn>
                <asp:BoundColumn DataField="EmployeeID" HeaderText="Employee" />
            </Columns>
        </asp:DataGrid>
        <asp:DropDownList id="ddEmployeeGroup" runat="server" />
        <asp:Label id="Label3" runat="server" />
        <asp:DropDownList id="ddDiplayOption" runat="server" />
        <asp:TextBox id="txtMessage" runat="server" TextMode="MultiLine" />
        <asp:RadioButton id="radioEmployee" runat="server" GroupName="SendTo" Checked="True" AutoPostBack="True" />
        <asp:RadioButton id="radioEmployeeGroup" runat="server" GroupName="SendTo" AutoPostBack="True" />
        <asp:Label id="Label2" runat="server" />
        <asp:HiddenField id="CountHiddenField" runat="server" />
    </form>
</body>
</HTML>
