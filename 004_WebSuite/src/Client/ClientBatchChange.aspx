<%@ Page Language="vb" AutoEventWireup="false" Codebehind="ClientBatchChange.aspx.vb" Inherits="WebSuite.ClientBatchChange"%>
<HTML>
<HEAD runat="server">
    <script src="../INC/clientScripts.js" type="text/javascript"></script>
    <script src="../includes/help.js" type="text/javascript"></script>
    <script src="../includes/ServerEventHA.js" type="text/javascript"></script>
    <script src="../Shared/CustomDateValidation.js" type="text/javascript"></script>
    <title>Client Batch Change</title>
</HEAD>
<body>
    <form id="form1" method="post" runat="server">
        <asp:HiddenField id="CountHiddenField" runat="server" />
        <asp:HiddenField id="txtDecPlaces" runat="server" />
        <asp:Panel id="pnlBottom" runat="server" />
        <asp:ImageButton id="cmdHelp" runat="server" />
        <asp:LinkButton id="lnkHelp" runat="server" Text="Help" />
        <asp:ImageButton id="cmdSave" runat="server" />
        <asp:LinkButton id="lnkSave" runat="server" Text="Save" />
        <asp:ImageButton id="cmdClose" runat="server" />
        <asp:LinkButton id="lnkClose" runat="server" Text="Close" />
        <asp:Panel id="PnlClientBatchChange" runat="server" />
        <asp:Label id="lblApplyChangesTo" runat="server" />
        <asp:RadioButton id="optClients" runat="server" GroupName="ApplyTo" AutoPostBack="True" />
        <asp:TextBox id="txtClientSelections" runat="server" />
        <asp:ImageButton id="Image1" runat="server" />
        <asp:Panel id="PanClient" runat="server" />
        <asp:DataGrid id="gridClient" runat="server" AutoGenerateColumns="False">
            <Columns>
                <asp:TemplateColumn>
                    <ItemTemplate>
                        <asp:CheckBox id="chkSel" runat="server" Text="Sel" />
                    </ItemTemplate>
                </asp:TemplateColumn>
                <asp:BoundColumn DataField="ClientID" HeaderText="ID" />
                <asp:BoundColumn DataField="ClientCompany" HeaderText="Company" />
                <asp:BoundColumn DataField="ClientLName" HeaderText="Last Name" />
                <asp:BoundColumn DataField="ClientFName" HeaderText="First Name" />
            </Columns>
        </asp:DataGrid>
        <asp:RadioButton id="optClientGroup" runat="server" GroupName="ApplyTo" AutoPostBack="True" Text="Group:" />
        <asp:TextBox id="txtClientGroup" runat="server" />
        <asp:Image id="imgListGroups" runat="server" />
        <asp:Label id="lblChange" runat="server" />
        <asp:CheckBox id="chkManager" runat="server" Text="Manager" />
        <asp:TextBox id="txtClientMgr" runat="server" />
        <asp:Image id="imgListMangr" runat="server" />
        <asp:CheckBox id="chkClientSince" runat="server" Text="ClientSince" />
        <asp:DropDownList id="cmbMonth" runat="server" />
        <asp:DropDownList id="cmbDay" runat="server" />
        <asp:DropDownList id="cmbYear" runat="server" />
        <asp:CheckBox id="chkStatus" runat="server" Text="Status" />
        <asp:DropDownList id="ddCliStatus" runat="server">
            <asp:ListItem>Active</asp:ListItem>
            <asp:ListItem>InActive</asp:ListItem>
        </asp:DropDownList>
        <div id="Div1" runat="server" />
        <asp:Label id="lblAddressDetails" runat="server" />
        <asp:CheckBox id="chkCity" runat="server" Text="City" />
        <asp:TextBox id="txtClientCity" runat="server" />
        <asp:CheckBox id="chkClientState" runat="server" Text="ClientState" />
        <asp:TextBox id="txtClientState" runat="server" />
        <asp:CheckBox id="chkClientCountry" runat="server" Text="ClientCountry" />
        <asp:TextBox id="txtClientCountry" runat="server" />
        <asp:CheckBox id="chkClientZIP" runat="server" Text="ClientZIP" />
        <asp:TextBox id="txtClientZip" runat="server" />
        <div id="ContactDiv" runat="server" />
        <asp:Label id="lblContact" runat="server" />
        <asp:CheckBox id="chkFirstName" runat="server" Text="FirstName" />
        <asp:TextBox id="txtFName" runat="server" />
        <asp:CheckBox id="chkLastName" runat="server" Text="LastName" />
        <asp:TextBox id="txtLastName" runat="server" />
        <asp:CheckBox id="chkPhone" runat="server" Text="Phone" />
        <asp:TextBox id="txtContactPhone" runat="server" />
        <asp:CheckBox id="chkFax" runat="server" Text="Fax" />
        <asp:TextBox id="txtMainConFax" runat="server" />
        <asp:CheckBox id="chkExt" runat="server" Text="Ext" />
        <asp:TextBox id="txtMainConExt" runat="server" />
        <asp:Label id="lblChaneOtherSettings" runat="server" />
        <asp:CheckBox id="chkMI" runat="server" Text="MI" />
        <asp:TextBox id="txtMI" runat="server" />
        <asp:CheckBox id="chkSalutation" runat="server" Text="Salutation" />
        <asp:DropDownList id="ddSalutation" runat="server">
            <asp:ListItem>Mr.</asp:ListItem>
            <asp:ListItem>Mrs.</asp:ListItem>
            <asp:ListItem>Ms.</asp:ListItem>
            <asp:ListItem>Dr.</asp:ListItem>
        </asp:DropDownList>
        <asp:CheckBox id="chkPaymentTerm" runat="server" Text="PaymentTerm" />
        <asp:DropDownList id="ddClientTerm" runat="server" />
        <asp:CheckBox id="chkCurrency" runat="server" Text="Currency" />
        <asp:DropDownList id="ddClientCurrency" runat="server" />
        <asp:CheckBox id="chkMST" runat="server" Text="MST" />
        <asp:TextBox id="txtMainServiceTax" runat="server" />
        <asp:CheckBox id="chkMET" runat="server" Text="MET" />
        <asp:TextBox id="txtMainExpenseTax" runat="server" />
        <asp:CheckBox id="chkExemptTaxes" runat="server" Text="ExemptTaxes" />
        <asp:CheckBox id="chkEmailInvoice" runat="server" Text="EmailInvoice" />
        <asp:CheckBox id="chkJointInvoice" runat="server" Text="JointInvoice" />
        <asp:CheckBox id="chkMsgOnInvoices" runat="server" Text="MsgOnInvoices" />
        <asp:TextBox id="txtMsgOnInvoices" runat="server" />
        <asp:CheckBox id="chkMemo" runat="server" Text="Memo" />
        <asp:TextBox id="txtClientMemo" runat="server" TextMode="MultiLine" />
        <asp:RadioButtonList id="MemoTextOptions" runat="server">
            <asp:ListItem Selected="True">Append Top</asp:ListItem>
            <asp:ListItem>Append Bottom</asp:ListItem>
            <asp:ListItem>Overwrite</asp:ListItem>
        </asp:RadioButtonList>
    </form>
</body>
</HTML>
