<%@ Page Language="vb" AutoEventWireup="false" Codebehind="Client_Edit.aspx.vb" Inherits="WebSuite.Client_Edit"%>
<HTML>
<HEAD id="Head1" runat="server">
    <script src="../Shared/jquery-1.8.3.js" type="text/javascript"></script>
    <script src="../INC/clientScripts.js" type="text/javascript"></script>
    <script src="../includes/help.js" type="text/javascript"></script>
    <script src="../includes/ServerEventHA.js" type="text/javascript"></script>
    <script src="../Shared/CustomDateValidation.js" type="text/javascript"></script>
    <script src="../Shared/calendarDateInput_V3_2009.js" type="text/javascript"></script>
    <title id="title1" runat="server">Client_Edit</title>
</HEAD>
<body>
    <form id="Form1" method="post" runat="server">
        <asp:Panel id="pnlBottom" runat="server" />
        <asp:ImageButton id="cmdHelp" runat="server" />
        <asp:LinkButton id="lnkHelp" runat="server" Text="Help" />
        <asp:ImageButton id="cmdPrint" runat="server" />
        <asp:LinkButton id="lnkPrint" runat="server" Text="Print" />
        <asp:ImageButton id="cmdLinkFile" runat="server" />
        <asp:LinkButton id="lnkAttachFiles" runat="server" Text="AttachFiles" />
        <asp:ImageButton id="cmdClone" runat="server" />
        <asp:LinkButton id="lnkClone" runat="server" Text="Clone" />
        <asp:ImageButton id="cmdGroup" runat="server" />
        <asp:LinkButton id="lnkGroup" runat="server" Text="Group" />
        <asp:ImageButton id="cmdSave" runat="server" />
        <asp:LinkButton id="lnkSave" runat="server" Text="Save" />
        <asp:ImageButton id="cmdUpdate" runat="server" />
        <asp:LinkButton id="lnkUpdate" runat="server" Text="Update" />
        <asp:ImageButton id="cmdNew" runat="server" />
        <asp:LinkButton id="lnkNew" runat="server" Text="New" />
        <asp:ImageButton id="cmdClose" runat="server" />
        <asp:LinkButton id="lnkClose" runat="server" Text="Close" />
        <asp:ImageButton id="cmdCancel" runat="server" />
        <asp:LinkButton id="lnkCancel" runat="server" Text="Cancel" />
        <asp:CheckBox id="chk_Status" runat="server" Text="Active only" AutoPostBack="True" />
        <asp:CheckBox id="chkFilters" runat="server" Text="Filters" />
        <asp:ImageButton id="cmdContact" runat="server" />
        <asp:LinkButton id="LnkContact" runat="server" Text="LnkContact" />
        <asp:ImageButton id="cmdTasks" runat="server" />
        <asp:LinkButton id="lnkTasks" runat="server" Text="Tasks" />
        <asp:ImageButton id="cmdViewTasks" runat="server" />
        <asp:LinkButton id="lnkViewTasks" runat="server" Text="ViewTasks" />
        <asp:Panel id="Panel1" runat="server" />
        <asp:Panel id="btnGeneral" runat="server">General</asp:Panel>
        <asp:Panel id="btnBilling" runat="server">Billing</asp:Panel>
        <asp:Panel id="btnOther" runat="server">Other</asp:Panel>
        <asp:Panel id="btnAccount" runat="server">Account</asp:Panel>
        <asp:LinkButton id="lnkClientHistory" runat="server" Text="ClientHistory" />
        <asp:ImageButton id="cmdPrevious" runat="server" />
        <asp:LinkButton id="lnkPrevious" runat="server" Text="Previous" />
        <asp:ImageButton id="cmdNext" runat="server" />
        <asp:LinkButton id="lnkNext" runat="server" Text="Next" />
        <asp:Panel id="ClientGeneral" runat="server">
        <asp:CheckBox id="chkAutoAdd" runat="server" Text="AutoAdd" AutoPostBack="True" />
        <asp:Panel id="pnlAddNewProj" runat="server" />
        <asp:Label id="Label14" runat="server" />
        <asp:TextBox id="txtcProjectID" runat="server" />
        <asp:Image id="ImgListCliProj" runat="server" />
        <asp:Label id="Label3" runat="server" />
        <asp:TextBox id="txtProjCode" runat="server" />
        <asp:Label id="Label5" runat="server" />
        <asp:TextBox id="txtProjPhase" runat="server" />
        <asp:LinkButton id="FilterProject" runat="server" Text="FilterProject" />
        <asp:Label id="lblClient" runat="server" />
        <asp:TextBox id="txtCliID" runat="server" />
        <asp:Label id="lblCompany" runat="server" />
        <asp:TextBox id="txtCliCo" runat="server" />
        <asp:Label id="Label17" runat="server" />
        <asp:TextBox id="txtcClientManager" runat="server" />
        <asp:Image id="imgListCli" runat="server" />
        <asp:Label id="lblClientFedID" runat="server" />
        <asp:TextBox id="txtCliFedId" runat="server" />
        <asp:Label id="Label6" runat="server" />
        <asp:DropDownList id="cmbMonth" runat="server" />
        <asp:DropDownList id="cmbDay" runat="server" />
        <asp:DropDownList id="cmbYear" runat="server" />
        <asp:Label id="Label16" runat="server" />
        <asp:DropDownList id="cmbClientStatus" runat="server">
            <asp:ListItem>Active</asp:ListItem>
            <asp:ListItem>InActive</asp:ListItem>
        </asp:DropDownList>
        <asp:Label id="Label94" runat="server" />
        <asp:TextBox id="txtClientDefaultGroup" runat="server" />
        <asp:Image id="imgLstDefaultGroup" runat="server" />
        <asp:Label id="Label59" runat="server" />
        <asp:Label id="lblStreet" runat="server" />
        <asp:TextBox id="txtCliSt" runat="server" />
        <asp:Label id="Label7" runat="server" />
        <asp:TextBox id="txtCliCountry" runat="server" />
        <asp:Label id="Label18" runat="server" />
        <asp:TextBox id="txtStreet2" runat="server" />
        <asp:Label id="Label4" runat="server" />
        <asp:TextBox id="txtCliCity" runat="server" />
        <asp:Label id="Label8" runat="server" />
        <asp:TextBox id="txtCliPhone" runat="server" />
        <asp:Label id="lblClientState" runat="server" />
        <asp:TextBox id="txtCliState" runat="server" />
        <asp:Label id="lblClientZip" runat="server" />
        <asp:TextBox id="txtCliZip" runat="server" />
        <asp:Label id="Label10" runat="server" />
        <asp:TextBox id="txtCliFax" runat="server" />
        <asp:Label id="Label11" runat="server" />
        <asp:TextBox id="txtCliWeb" runat="server" />
        <asp:Label id="Label9" runat="server" />
        <asp:TextBox id="txtCliEmail" runat="server" />
        <asp:Label id="lblClientOther1" runat="server" />
        <asp:TextBox id="txtOther1" runat="server" style="top:10px;left:0px;width:150px;" />
        <asp:Label id="lblClientOther2" runat="server" />
        <asp:TextBox id="txtOther2" runat="server" style="top:20px;left:0px;width:150px;" />
        <asp:Label id="lblMemo" runat="server" />
        <img id="memoTimeStamp" runat="server" />
        <asp:TextBox id="txtCliMemo" runat="server" TextMode="MultiLine" />
        <asp:LinkButton id="FilterEmpVen" runat="server" Text="FilterEmpVen" />
        </asp:Panel>
        <asp:Panel id="ClientBilling" runat="server">
        <asp:Label id="Label13" runat="server" />
        <asp:Label id="Label20" runat="server" />
        <asp:DropDownList id="ddClientTerm" runat="server" />
        <asp:Label id="Label19" runat="server" />
        <asp:DropDownList id="ddClientCurrency" runat="server" />
        <asp:Label id="Label1" runat="server" />
        <asp:Label id="Label15" runat="server" />
        <asp:DropDownList id="cmbsFS" runat="server" DataValueField="FSID" DataTextField="myText" />
        <asp:Label id="Label47" runat="server" />
        <asp:DropDownList id="cmbFSExp" runat="server" DataValueField="FSExpID" DataTextField="myText" />
        <asp:Label id="Label2" runat="server" />
        <asp:CheckBox id="chkEmailInvoice" runat="server" Text="EmailInvoice" />
        <asp:CheckBox id="chkJointInvoice" runat="server" Text="JointInvoice" />
        <asp:Label id="Label57" runat="server" />
        <asp:TextBox id="txtMsgOnInvoice" runat="server" />
        </asp:Panel>
        <asp:Panel id="ClientAccounts" runat="server">
        <asp:TextBox id="lblTEHours" runat="server" />
        <asp:Label id="LabelCostth" runat="server" />
        <asp:Label id="Label63" runat="server" />
        <asp:Label id="Label64" runat="server" />
        <asp:Label id="Label12" runat="server" />
        <asp:Label id="Label65" runat="server" />
        <asp:TextBox id="lblNetLaborCost" runat="server" />
        <asp:TextBox id="lblNetLaborBillAmt" runat="server" />
        <asp:TextBox id="lblServicesBilled" runat="server" />
        <asp:TextBox id="lblServicesUnbilled" runat="server" />
        <asp:Label id="Label66" runat="server" />
        <asp:TextBox id="lblExtraLaborCost" runat="server" />
        <asp:TextBox id="lblExtraLaborAmt" runat="server" />
        <asp:TextBox id="lblExtraServicesBilled" runat="server" />
        <asp:TextBox id="lblExtraServicesUnbilled" runat="server" />
        <asp:Label id="Label67" runat="server" />
        <asp:TextBox id="lblTotLbrCostAmt" runat="server" />
        <asp:TextBox id="lblTotLbrBillAmt" runat="server" />
        <asp:TextBox id="lblTotalServicesBilled" runat="server" />
        <asp:TextBox id="lblTotalServicesUnbilled" runat="server" />
        <asp:Label id="Label74" runat="server" />
        <asp:TextBox id="lblExpCost" runat="server" />
        <asp:TextBox id="lblNonReimbExpCost" runat="server" />
        <asp:TextBox id="lblExpBilled" runat="server" />
        <asp:TextBox id="lblExpUnbilled" runat="server" />
        <asp:Label id="Label75" runat="server" />
        <asp:TextBox id="lblExtraExpCost" runat="server" />
        <asp:TextBox id="lblReimbExpCost" runat="server" />
        <asp:TextBox id="lblExtraExpBilled" runat="server" />
        <asp:TextBox id="lblExtraExpUnbilled" runat="server" />
        <asp:Label id="Label76" runat="server" />
        <asp:TextBox id="lblTotExpCostAmt" runat="server" />
        <asp:TextBox id="lblTotExpBillAmt" runat="server" />
        <asp:TextBox id="lblTotalExpBilled" runat="server" />
        <asp:TextBox id="lblTotalExpUnbilled" runat="server" />
        <asp:Label id="Label80" runat="server" />
        <asp:TextBox id="lblTotalCost" runat="server" />
        <asp:TextBox id="lblTotAmtBillable" runat="server" />
        <asp:TextBox id="lblTotalBilled" runat="server" />
        <asp:TextBox id="lblTotalUnbilled" runat="server" />
        <asp:Label id="LabelTotHrs5" runat="server" />
        <asp:Label id="Label90" runat="server" />
        <asp:Label id="LabelRetPaid2" runat="server" />
        <asp:Label id="Label91" runat="server" />
        <asp:Label id="LabelRetPaid3" runat="server" />
        <asp:Label id="Label89" runat="server" />
        <asp:Label id="LabelRetUsed2" runat="server" />
        <asp:TextBox id="lblaHours" runat="server" />
        <asp:TextBox id="lblRetainerPaid" runat="server" />
        <asp:TextBox id="lblRetainerUsed" runat="server" />
        <asp:TextBox id="lblRetainerAvail" runat="server" />
        <asp:Label id="LabelBilledPre_Tax" runat="server" />
        <asp:Label id="LabelNetBilled2" runat="server" />
        <asp:Label id="LabelTotBilled2" runat="server" />
        <asp:Label id="LabelTotPaid2" runat="server" />
        <asp:TextBox id="lblPreTaxBilled" runat="server" />
        <asp:TextBox id="lblNetAmtBilled" runat="server" />
        <asp:TextBox id="lblTotAmtPaid" runat="server" />
        <asp:Label id="Label104" runat="server" />
        <asp:TextBox id="lblTotalAmtOwed" runat="server" />
        <asp:ImageButton id="btnPrint" runat="server" />
        <asp:LinkButton id="Linkbutton1" runat="server" Text="Linkbutton1" />
        <asp:ImageButton id="btnRefresh" runat="server" />
        <asp:LinkButton id="lnkRefresh" runat="server" Text="Refresh" />
        <asp:Label id="lbl_TotalSpent" runat="server" />
        <asp:TextBox id="lbl_TotalSpents" runat="server" />
        <asp:TextBox id="lblTotAmtBilled" runat="server" />
        </asp:Panel>
        <asp:Panel id="ClientDetails" runat="server">
        <asp:Label id="Label35" runat="server" />
        <asp:Label id="Label36" runat="server" />
        <asp:DropDownList id="ddClientSalute" runat="server">
            <asp:ListItem></asp:ListItem>
            <asp:ListItem>Mr.</asp:ListItem>
            <asp:ListItem>Mrs.</asp:ListItem>
            <asp:ListItem>Ms.</asp:ListItem>
            <asp:ListItem>Dr.</asp:ListItem>
        </asp:DropDownList>
        <asp:Label id="Label37" runat="server" />
        <asp:TextBox id="txtFName" runat="server" />
        <asp:Label id="Label38" runat="server" />
        <asp:TextBox id="txtMI" runat="server" />
        <asp:Label id="Label39" runat="server" />
        <asp:TextBox id="txtLastName" runat="server" />
        <asp:Label id="Label40" runat="server" />
        <asp:TextBox id="txtPhone" runat="server" />
        <asp:Label id="Label41" runat="server" />
        <asp:TextBox id="txtExt" runat="server" />
        <asp:Label id="Label42" runat="server" />
        <asp:TextBox id="txtFax" runat="server" />
        <asp:Label id="Label56" runat="server" />
        <asp:TextBox id="txtMobile" runat="server" />
        <asp:Label id="Label43" runat="server" />
        <asp:Label id="lblClientMST" runat="server" />
        <asp:TextBox id="MainServiceTax" runat="server" />
        <asp:Label id="lblClientMET" runat="server" />
        <asp:TextBox id="MainExpenseTax" runat="server" />
        <asp:CheckBox id="chkTaxExempted" runat="server" Text="TaxExempted" />
        <asp:CheckBox id="ChckMstToExcludeSrvctax" runat="server" Text="ChckMstToExcludeSrvctax" />
        <asp:CheckBox id="ChckMetToExcludeExpnstax" runat="server" Text="ChckMetToExcludeExpnstax" />
        <asp:Label id="Label44" runat="server" />
        <asp:Label id="lblClientOther3" runat="server" />
        <asp:TextBox id="txtOther3" runat="server" style="top:30px;left:0px;width:150px;" />
        <asp:Label id="lblClientOther4" runat="server" />
        <asp:TextBox id="txtOther4" runat="server" style="top:40px;left:0px;width:150px;" />
        <asp:Label id="lblClientOther5" runat="server" />
        <asp:TextBox id="txtOther5" runat="server" style="top:50px;left:0px;width:150px;" />
        </asp:Panel>
        <asp:Panel id="ClientHistory" runat="server" />
        <iframe id="ifClientHistory" runat="server"></iframe>
        <asp:HiddenField id="txtDecPlaces" runat="server" />
        <asp:HiddenField id="hdnClientViewFocus" runat="server" />
        <asp:HiddenField id="txtBufferState" runat="server" />
        <asp:HiddenField id="PanelToShow" runat="server" />
        <asp:HiddenField id="currentDateString" runat="server" />
        <input type="hidden" id="Hidden1" name="Hidden1" />
    </form>
</body>
</HTML>
