<%@ Page Language="vb" AutoEventWireup="false" Codebehind="Security_NSS.aspx.vb" Inherits="WebSuite.NSS"%>
<HTML>
<HEAD>
    <script src="../INC/clientScripts.js" type="text/javascript"></script>
    <script src="../includes/help.js" type="text/javascript"></script>
    <title>Security Profiles</title>
</HEAD>
<body>
    <form id="Form1" method="post" runat="server">
        <asp:Panel id="Panel1" runat="server" />
        <asp:Panel id="pnlTB" runat="server" />
        <asp:ImageButton id="btnHelp" runat="server" AlternateText="Help" />
        <asp:LinkButton id="lnkHelp" runat="server" Text="Help" />
        <asp:ImageButton id="btnDel" runat="server" AlternateText="Del" />
        <asp:LinkButton id="lnkDel" runat="server" Text="Del" />
        <asp:ImageButton id="btnSave" runat="server" AlternateText="Save" />
        <asp:LinkButton id="lnkSave" runat="server" Text="Save" />
        <asp:ImageButton id="cmbLoad" runat="server" AlternateText="cmbLoad" />
        <asp:LinkButton id="lnkLoad" runat="server" Text="Load" />
        <asp:ImageButton id="btnClose" runat="server" AlternateText="Close" />
        <asp:LinkButton id="lnkClose" runat="server" Text="Close" />
        <asp:DropDownList id="cmdTemplate" runat="server" DataTextField="myText" DataValueField="myText" />
        <asp:Label id="lbl_first" runat="server" />
        <asp:Label id="lbl_three" runat="server" />
        <asp:Label id="lbl_four" runat="server" />
        <asp:TextBox id="txtTemplate" runat="server" />
        <asp:HiddenField id="hddOverwriteTemplate" runat="server" />
    </form>
</body>
</HTML>
