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
        <asp:TreeView id="trvCustomLabel" runat="server">
            <%-- Record types (cTableName) and their fields (cFieldName; "(Label)" is the type's own caption) that the program reads. --%>
            <Nodes><asp:TreeNode Text="Custom Label">
                <asp:TreeNode Text="Company"><asp:TreeNode Text="(Label)" Value="Caption" /><asp:TreeNode Text="Main Expense Tax (MET)" /><asp:TreeNode Text="Main Service Tax (MST)" /><asp:TreeNode Text="Net Bill" /><asp:TreeNode Text="Hours" /><asp:TreeNode Text="Invoice" /><asp:TreeNode Text="Late Fee" /><asp:TreeNode Text="Check" /><asp:TreeNode Text="State Label" /><asp:TreeNode Text="Zip Label" /><asp:TreeNode Text="Fax" /><asp:TreeNode Text="CoTaxID" /></asp:TreeNode>
                <asp:TreeNode Text="Employee"><asp:TreeNode Text="(Label)" Value="Caption" /><asp:TreeNode Text="Other1" /><asp:TreeNode Text="Other2" /><asp:TreeNode Text="Other3" /><asp:TreeNode Text="Other4" /><asp:TreeNode Text="Other5" /><asp:TreeNode Text="Phone" /><asp:TreeNode Text="Mobile" /><asp:TreeNode Text="Fax" /><asp:TreeNode Text="State" /><asp:TreeNode Text="Zip" /><asp:TreeNode Text="State Label" /><asp:TreeNode Text="Zip Label" /><asp:TreeNode Text="SSN Label" /></asp:TreeNode>
                <asp:TreeNode Text="Vendor"><asp:TreeNode Text="(Label)" Value="Caption" /><asp:TreeNode Text="Other1" /><asp:TreeNode Text="Other2" /><asp:TreeNode Text="Other3" /><asp:TreeNode Text="Other4" /><asp:TreeNode Text="Other5" /><asp:TreeNode Text="Deduct1Amt" /><asp:TreeNode Text="Deduct2Amt" /><asp:TreeNode Text="Phone" /><asp:TreeNode Text="Fax" /><asp:TreeNode Text="State" /><asp:TreeNode Text="Zip" /><asp:TreeNode Text="State Label" /><asp:TreeNode Text="Zip Label" /></asp:TreeNode>
                <asp:TreeNode Text="Client"><asp:TreeNode Text="(Label)" Value="Caption" /><asp:TreeNode Text="Other1" /><asp:TreeNode Text="Other2" /><asp:TreeNode Text="Other3" /><asp:TreeNode Text="Other4" /><asp:TreeNode Text="Other5" /><asp:TreeNode Text="Phone" /><asp:TreeNode Text="Fax" /><asp:TreeNode Text="State" /><asp:TreeNode Text="Zip" /><asp:TreeNode Text="State Label" /><asp:TreeNode Text="Zip Label" /><asp:TreeNode Text="FedID Label" /><asp:TreeNode Text="Main Service Tax (MST)" /><asp:TreeNode Text="Main Expense Tax (MET)" /></asp:TreeNode>
                <asp:TreeNode Text="Client Contact"><asp:TreeNode Text="(Label)" Value="Caption" /><asp:TreeNode Text="Other1" /><asp:TreeNode Text="Other2" /><asp:TreeNode Text="Other3" /><asp:TreeNode Text="State" /><asp:TreeNode Text="Zip" /><asp:TreeNode Text="State Label" /><asp:TreeNode Text="Zip Label" /></asp:TreeNode>
                <asp:TreeNode Text="Project"><asp:TreeNode Text="(Label)" Value="Caption" /><asp:TreeNode Text="Other1" /><asp:TreeNode Text="Other2" /><asp:TreeNode Text="Other3" /><asp:TreeNode Text="Other4" /><asp:TreeNode Text="Other5" /><asp:TreeNode Text="Other6" /><asp:TreeNode Text="Other7" /><asp:TreeNode Text="State" /><asp:TreeNode Text="Zip" /><asp:TreeNode Text="State Label" /><asp:TreeNode Text="Zip Label" /></asp:TreeNode>
                <asp:TreeNode Text="Activity Code"><asp:TreeNode Text="(Label)" Value="Caption" /><asp:TreeNode Text="Other1" /><asp:TreeNode Text="Other2" /><asp:TreeNode Text="Other3" /></asp:TreeNode>
                <asp:TreeNode Text="Expense Code"><asp:TreeNode Text="(Label)" Value="Caption" /><asp:TreeNode Text="Other1" /><asp:TreeNode Text="Other2" /><asp:TreeNode Text="Other3" /></asp:TreeNode>
                <asp:TreeNode Text="Time Entry"><asp:TreeNode Text="(Label)" Value="Caption" /><asp:TreeNode Text="Other1" /><asp:TreeNode Text="Other2" /><asp:TreeNode Text="Other3" /><asp:TreeNode Text="Flag1" /><asp:TreeNode Text="Flag2" /><asp:TreeNode Text="Flag3" /><asp:TreeNode Text="B-Hrs" /></asp:TreeNode>
                <asp:TreeNode Text="Expense Log"><asp:TreeNode Text="(Label)" Value="Caption" /><asp:TreeNode Text="Other1" /><asp:TreeNode Text="Other2" /><asp:TreeNode Text="Other3" /><asp:TreeNode Text="Flag1" /><asp:TreeNode Text="Flag2" /><asp:TreeNode Text="Flag3" /></asp:TreeNode>
                <asp:TreeNode Text="Budget"><asp:TreeNode Text="(Label)" Value="Caption" /><asp:TreeNode Text="Other1" /><asp:TreeNode Text="Other2" /><asp:TreeNode Text="Other3" /></asp:TreeNode>
                <asp:TreeNode Text="Estimate"><asp:TreeNode Text="(Label)" Value="Caption" /></asp:TreeNode>
                <asp:TreeNode Text="Purchase Order"><asp:TreeNode Text="(Label)" Value="Caption" /></asp:TreeNode>
                <asp:TreeNode Text="Vendor Bill"><asp:TreeNode Text="(Label)" Value="Caption" /></asp:TreeNode>
            </asp:TreeNode></Nodes>
        </asp:TreeView>
        <asp:Label id="Label3" runat="server" />
        <asp:Label id="Label4" runat="server" />
        <asp:TextBox id="lblTableName" runat="server" />
        <asp:TextBox id="lblFieldName" runat="server" />
        <asp:HiddenField id="HiddenField1" runat="server" />
    </form>
</body>
</HTML>
