<%@ Page Language="vb" AutoEventWireup="false" Codebehind="Change_ID.aspx.vb" Inherits="WebSuite.ChangeID"%>
<HTML>
<HEAD>
    <script src="../INC/clientScripts.js" type="text/javascript"></script>
    <script src="../includes/help.js" type="text/javascript"></script>
    <script src="../includes/ServerEventHA.js" type="text/javascript"></script>
    <title>Change ID</title>
</HEAD>
<body>
    <form id="form1" method="post" runat="server">
        <asp:HiddenField id="confirmstatus" runat="server" />
        <asp:HiddenField id="Hidden1" runat="server" />
        <asp:Panel id="pnlTop" runat="server"></asp:Panel>
        <asp:ImageButton id="cmdHelp" runat="server" />
        <asp:LinkButton id="lnkHelp" runat="server" />
        <asp:ImageButton id="cmdSave" runat="server" />
        <asp:LinkButton id="lnkSave" runat="server" />
        <asp:ImageButton id="cmdClose" runat="server" />
        <asp:LinkButton id="lnkClose" runat="server" />
        <asp:Panel id="pnlMiddle" runat="server"></asp:Panel>
        <asp:Label id="Label1" runat="server" />
        <asp:RadioButtonList id="SelectIDtoChange" runat="server" AutoPostBack="True"><asp:ListItem Value="Client" Selected="True">Client ID</asp:ListItem><asp:ListItem Value="Activity">Activity ID</asp:ListItem><asp:ListItem Value="Employee">Employee ID</asp:ListItem><asp:ListItem Value="SFS">Service Fee Schedule ID</asp:ListItem><asp:ListItem Value="Budget">Budget ID</asp:ListItem><asp:ListItem Value="Project">Project ID</asp:ListItem><asp:ListItem Value="Expense">Expense ID</asp:ListItem><asp:ListItem Value="Vendor">Vendor ID</asp:ListItem><asp:ListItem Value="EFS">Expense Fee Schedule ID</asp:ListItem><asp:ListItem Value="Estimate">Estimate ID</asp:ListItem></asp:RadioButtonList>
        <asp:Label id="Label2" runat="server" />
        <asp:TextBox id="txtOldID" runat="server" />
        <asp:Image id="imgListOld" runat="server" />
        <asp:Label id="Label3" runat="server" />
        <asp:TextBox id="txtNewID" runat="server" />
        <asp:TextBox id="CmbMergeID" runat="server" Visible="False" />
        <asp:Image id="imglistNew" runat="server" />
        <asp:CheckBox id="chkMerge" runat="server" AutoPostBack="True" />
    </form>
</body>
</HTML>
