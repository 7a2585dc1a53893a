<%@ Page Language="vb" AutoEventWireup="false" Codebehind="ChangeClientAddress.aspx.vb" Inherits="WebSuite.Client_ChangeClientAddress"%>
<HTML>
<HEAD>
    <script src="../INC/clientScripts.js" type="text/javascript"></script>
    <script src="../includes/help.js" type="text/javascript"></script>
    <script src="../includes/ServerEventHA.js" type="text/javascript"></script>
    <title>Change Client Address</title>
</HEAD>
<body>
    <form id="form1" method="post" runat="server">
        <asp:Panel id="Panel2" runat="server" />
        <asp:ImageButton id="cmdNewHelp" runat="server" AlternateText="NewHelp" />
        <asp:LinkButton id="lnkNewHelp" runat="server" Text="NewHelp" />
        <asp:ImageButton id="cmdSave" runat="server" AlternateText="Save" />
        <asp:LinkButton id="lnkSave" runat="server" Text="Save" />
        <asp:ImageButton id="cmdClose" runat="server" AlternateText="Close" />
        <asp:LinkButton id="lnkClose" runat="server" Text="Close" />
        <asp:Panel id="plnMainPanel" runat="server" />
        <asp:Label id="lblClientID" runat="server" />
        <asp:TextBox id="txtClientID" runat="server" />
        <asp:Image id="lstClientID" runat="server" />
        <asp:Label id="Label36" runat="server" />
        <asp:DropDownList id="ddClientSalute" runat="server" />
        <asp:Label id="Label37" runat="server" />
        <asp:TextBox id="txtFName" runat="server" />
        <asp:Label id="Label38" runat="server" />
        <asp:TextBox id="txtMI" runat="server" />
        <asp:Label id="Label39" runat="server" />
        <asp:TextBox id="txtLastName" runat="server" />
        <asp:Label id="lblStreet" runat="server" />
        <asp:TextBox id="txtCliSt1" runat="server" />
        <asp:TextBox id="txtCliSt2" runat="server" />
        <asp:Label id="LblCity" runat="server" />
        <asp:TextBox id="txtCliCity" runat="server" />
        <asp:Label id="lblClientState" runat="server" />
        <asp:TextBox id="txtCliState" runat="server" />
        <asp:Label id="lblClientZip" runat="server" />
        <asp:TextBox id="txtCliZip" runat="server" />
        <asp:Label id="Label7" runat="server" />
        <asp:TextBox id="txtCliCountry" runat="server" />
        <asp:Label id="LblEmail" runat="server" />
        <asp:TextBox id="txtCliEmail" runat="server" />
        <asp:Label id="LblFax" runat="server" />
        <asp:TextBox id="txtFax" runat="server" />
        <asp:Label id="LblMobile" runat="server" />
        <asp:TextBox id="txtCliMobile" runat="server" />
        <asp:Label id="LblHome" runat="server" />
        <asp:TextBox id="txtCliPhone" runat="server" />
        <asp:TextBox id="txtWeb" runat="server" />
        <asp:Label id="LblWeb" runat="server" />
    </form>
</body>
</HTML>
