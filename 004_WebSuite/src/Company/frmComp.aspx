<%@ Page Language="vb" AutoEventWireup="false" Codebehind="frmComp.aspx.vb" Inherits="WebSuite.frmComp"%>
<HTML>
<HEAD>
    <script src="../Shared/jquery-1.8.3.js" type="text/javascript"></script>
    <script src="../INC/clientScripts.js" type="text/javascript"></script>
    <script src="../includes/help.js" type="text/javascript"></script>
    <script src="../Shared/CustomDateValidation.js" type="text/javascript"></script>
    <script src="../Shared/calendarDateInput_V3_2009.js" type="text/javascript"></script>
    <title>Company</title>
</HEAD>
<body>
    <form id="FormCompany" method="post" runat="server" enctype="multipart/form-data">
        <asp:Panel id="pnlBottom" runat="server"></asp:Panel>
        <asp:ImageButton id="cmdHelp" runat="server" />
        <asp:LinkButton id="lnkHelp" runat="server" />
        <asp:ImageButton id="cmdAdd" runat="server" />
        <asp:LinkButton id="lnkAdd" runat="server" />
        <asp:ImageButton id="cmdRemove" runat="server" />
        <asp:LinkButton id="lnkRemove" runat="server" />
        <asp:ImageButton id="cmdSave" runat="server" />
        <asp:LinkButton id="lnkSave" runat="server" />
        <asp:ImageButton id="cmdClose" runat="server" />
        <asp:LinkButton id="lnkClose" runat="server" />
        <asp:LinkButton id="lnkLicense" runat="server" />
        <asp:Panel id="Panel2" runat="server"></asp:Panel>
        <asp:Label id="lblCompName" runat="server" />
        <asp:TextBox id="txtCompName" runat="server" />
        <asp:Label id="lblAddress" runat="server" />
        <asp:TextBox id="txtAddress" runat="server" />
        <asp:TextBox id="txtAddress2" runat="server" />
        <asp:Label id="lblcity" runat="server" />
        <asp:TextBox id="txtCity" runat="server" />
        <asp:Label id="lblState" runat="server" />
        <asp:TextBox id="txtState" runat="server" />
        <asp:Label id="lblZip" runat="server" />
        <asp:TextBox id="txtZip" runat="server" />
        <asp:Label id="lblCountry" runat="server" />
        <asp:TextBox id="txtCountry" runat="server" />
        <asp:Label id="lblPhone" runat="server" />
        <asp:TextBox id="txtPhone" runat="server" />
        <asp:Label id="lblFax" runat="server" />
        <asp:TextBox id="txtFax" runat="server" />
        <asp:Label id="lblEmpEmail" runat="server" />
        <asp:TextBox id="txtEmail" runat="server" />
        <asp:Label id="lblWeb" runat="server" />
        <asp:TextBox id="txtweb" runat="server" />
        <asp:Label id="lblTaxID" runat="server" />
        <asp:TextBox id="txtTaxID" runat="server" />
        <asp:Label id="lblEmployee" runat="server" />
        <asp:TextBox id="txtEmpID" runat="server" />
        <asp:Label id="lblHomeCurrency" runat="server" />
        <asp:DropDownList id="ddHomeCurrency" runat="server" />
        <asp:Label id="lblCustom1" runat="server" />
        <asp:TextBox id="txtCust1" runat="server" style="position:absolute;top:400px;left:120px;width:150px;" />
        <asp:Label id="lblCustom2" runat="server" />
        <asp:TextBox id="txtCust2" runat="server" style="position:absolute;top:425px;left:120px;width:150px;" />
        <asp:Label id="lblCustom3" runat="server" />
        <asp:TextBox id="txtCust3" runat="server" style="position:absolute;top:450px;left:120px;width:150px;" />
        <asp:Label id="lblCustom4" runat="server" />
        <asp:TextBox id="txtCust4" runat="server" style="position:absolute;top:475px;left:120px;width:150px;" />
        <asp:Label id="lblCustom5" runat="server" />
        <asp:TextBox id="txtcust5" runat="server" style="position:absolute;top:500px;left:120px;width:150px;" />
        <asp:Label id="Label13" runat="server" />
        <asp:TextBox id="txtMsgOnInvoice" runat="server" />
        <asp:ImageButton id="btnImgApply" runat="server" />
        <asp:Label id="Label19" runat="server" />
        <asp:Label id="lblLogo" runat="server" />
        <asp:Label id="Label1" runat="server" />
        <asp:Panel id="pnlLogo" runat="server"></asp:Panel>
        <asp:Image id="LogoPic" runat="server" />
        <asp:Label id="Label2" runat="server" />
        <asp:TextBox id="txtMST" runat="server" />
        <asp:Label id="Label4" runat="server" />
        <asp:Label id="Label3" runat="server" />
        <asp:TextBox id="txtMET" runat="server" />
        <asp:Label id="Label5" runat="server" />
        <asp:Label id="Label6" runat="server" />
        <asp:DropDownList id="cmbStartDay" runat="server" />
        <asp:DropDownList id="cmbStartMonth" runat="server" />
        <asp:DropDownList id="cmbStartYear" runat="server" />
        <asp:Label id="Label8" runat="server" />
        <asp:DropDownList id="cmbDDDay" runat="server" />
        <asp:DropDownList id="cmbDDMonth" runat="server" />
        <asp:DropDownList id="cmbDDYear" runat="server" />
        <asp:Label id="Label7" runat="server" />
        <asp:DropDownList id="ddClosingDay" runat="server" />
        <asp:DropDownList id="ddClosingMonth" runat="server" />
        <asp:DropDownList id="ddClosingYear" runat="server" />
        <asp:Panel id="conformationPanel" runat="server">
        <asp:Label id="lblconformationText" runat="server" />
        <asp:Button id="btnYes" runat="server" />
        <asp:Button id="btnYesToAll" runat="server" />
        <asp:Button id="btnNo" runat="server" />
        </asp:Panel>
        <asp:Panel id="PanelAlert" runat="server" Visible="False">
        <asp:Label id="lblTextDesc" runat="server" />
        <asp:Button id="cmdPnlOk" runat="server" />
        <asp:Button id="cmdPnlCancel" runat="server" />
        </asp:Panel>
        <asp:Panel id="pnlAddLogo" runat="server" style="display:none;">
        <asp:Label id="Label10" runat="server" />
        <asp:Button id="cmdCancel" runat="server" />
        <asp:Button id="cmdAddLogo" runat="server" />
        <input type="file" id="myFile" runat="server" />
        </asp:Panel>
        <asp:HiddenField id="HiddenField1" runat="server" />
        <asp:HiddenField id="currentDateString" runat="server" />
    </form>
</body>
</HTML>
