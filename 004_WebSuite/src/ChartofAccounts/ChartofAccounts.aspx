<%@ Page Language="vb" AutoEventWireup="false" Codebehind="ChartOfAccounts.aspx.vb" Inherits="WebSuite.ChartOfAccounts_ChartOfAccounts"%>
<HTML>
<HEAD>
    <script src="../INC/clientScripts.js" type="text/javascript"></script>
    <script src="../includes/help.js" type="text/javascript"></script>
    <script src="../Shared/CustomDateValidation.js" type="text/javascript"></script>
    <title>Chart of Accounts</title>
</HEAD>
<body>
    <form id="form1" method="post" runat="server">
        <asp:Panel id="pnlToolBar" runat="server"></asp:Panel>
        <asp:ImageButton id="cmdHelp" runat="server" />
        <asp:LinkButton id="LnkHelp" runat="server" />
        <asp:ImageButton id="cmdPrint" runat="server" />
        <asp:LinkButton id="lnkPrint" runat="server" />
        <asp:ImageButton id="cmdDelete" runat="server" />
        <asp:LinkButton id="lnkDelete" runat="server" />
        <asp:ImageButton id="cmdUpdate" runat="server" />
        <asp:LinkButton id="lnkUpdate" runat="server" />
        <asp:ImageButton id="cmdSave" runat="server" />
        <asp:LinkButton id="lnkSave" runat="server" />
        <asp:ImageButton id="cmdNew" runat="server" />
        <asp:LinkButton id="LnkNew" runat="server" />
        <asp:ImageButton id="CmdClose" runat="server" />
        <asp:LinkButton id="lnkClose" runat="server" />
        <asp:Panel id="pnlAccountEdit" runat="server"></asp:Panel>
        <asp:Label id="Label10" runat="server" />
        <asp:Label id="Label1" runat="server" />
        <asp:DropDownList id="DDAcctype" runat="server" AutoPostBack="True" DataValueField="AccountTypeID" DataTextField="AccountTypeName" />
        <asp:Label id="Label2" runat="server" />
        <asp:TextBox id="txtaccname" runat="server" />
        <asp:Label id="lblNewGroupID" runat="server" />
        <asp:TextBox id="txtaccno" runat="server" />
        <asp:Label id="Label9" runat="server" />
        <asp:Label id="Label3" runat="server" />
        <asp:DropDownList id="DDSubAcctOf" runat="server" DataValueField="AccountID" DataTextField="Name" />
        <asp:Label id="Label4" runat="server" />
        <asp:TextBox id="txtaccBlnc" runat="server" />
        <asp:Label id="Label5" runat="server" />
        <asp:DropDownList id="cmbMonth" runat="server" />
        <asp:DropDownList id="cmbDay" runat="server" />
        <asp:DropDownList id="cmbYear" runat="server" />
        <asp:Label id="Label6" runat="server" />
        <asp:CheckBox id="chkinactive" runat="server" />
        <asp:Label id="Label7" runat="server" />
        <asp:TextBox id="txtaccDescrpsn" runat="server" />
        <asp:Panel id="pnlAccountTree" runat="server"></asp:Panel>
        <asp:Label id="Label8" runat="server" />
        <asp:TreeView id="TreeView1" runat="server" />
        <asp:HiddenField id="txtDecPlaces" runat="server" />
    </form>
</body>
</HTML>
