<%@ Page Language="vb" AutoEventWireup="false" Codebehind="frmVendorBills.aspx.vb" Inherits="WebSuite.frmVendorBills"%>
<HTML>
<head>
    <script src="../INC/clientScripts.js" type="text/javascript"></script>
    <script src="../includes/help.js" type="text/javascript"></script>
    <script src="../includes/ServerEventHA.js" type="text/javascript"></script>
    <script src="../Shared/CustomDateValidation.js" type="text/javascript"></script>
    <title>Vendor Bills</title>
</head>
<body>
    <form id="form1" method="post" runat="server">
        <asp:ImageButton ID="imgJournal" runat="server" AlternateText="imgJournal" />
        <asp:LinkButton ID="lnklistProjJournal" runat="server">listProjJournal</asp:LinkButton>
        <asp:ImageButton ID="cmdHelp" runat="server" AlternateText="Help" />
        <asp:LinkButton ID="lnkHelp" runat="server">Help</asp:LinkButton>
        <asp:ImageButton ID="cmdPrint" runat="server" AlternateText="Print" />
        <asp:LinkButton ID="lnkPrint" runat="server">Print</asp:LinkButton>
        <asp:ImageButton ID="cmdWorkFlow" runat="server" AlternateText="WorkFlow" />
        <asp:LinkButton ID="lnkWorkFlow" runat="server">WorkFlow</asp:LinkButton>
        <asp:ImageButton ID="cmdTD" runat="server" AlternateText="TD" />
        <asp:LinkButton ID="lnkTD" runat="server">TD</asp:LinkButton>
        <asp:ImageButton ID="cmdSubmit" runat="server" AlternateText="Submit" />
        <asp:LinkButton ID="lnkSubmit" runat="server">Submit</asp:LinkButton>
        <asp:ImageButton ID="cmdDelete" runat="server" AlternateText="Delete" />
        <asp:LinkButton ID="lnkDelete" runat="server">Delete</asp:LinkButton>
        <asp:ImageButton ID="cmdCancel" runat="server" AlternateText="Cancel" />
        <asp:LinkButton ID="lnkCancel" runat="server">Cancel</asp:LinkButton>
        <asp:ImageButton ID="cmdSave" runat="server" AlternateText="Save" />
        <asp:Panel ID="Panel4" runat="server" />
        <asp:Label ID="lblTitle" runat="server" />
        <asp:Panel ID="Panel5" runat="server" />
        <asp:ImageButton ID="cmdPORecvHelp" runat="server" AlternateText="PORecvHelp" />
        <asp:LinkButton ID="lnkPORecvHelp" runat="server">PORecvHelp</asp:LinkButton>
        <asp:LinkButton ID="lnkPORecvPrint" runat="server">PORecvPrint</asp:LinkButton>
        <asp:ImageButton ID="cmdPORecvPrint" runat="server" AlternateText="PORecvPrint" />
        <asp:LinkButton ID="lnkPORecvClose" runat="server">PORecvClose</asp:LinkButton>
        <asp:ImageButton ID="cmdPORecvClose" runat="server" AlternateText="PORecvClose" />
        <asp:ImageButton ID="cmdOk" runat="server" AlternateText="Ok" />
        <asp:LinkButton ID="lnkOk" runat="server">Ok</asp:LinkButton>
        <asp:Panel ID="Panel7" runat="server" />
        <asp:Label ID="Label3" runat="server" />
        <asp:Panel ID="Panel8" runat="server" />
        <asp:ImageButton ID="btnHelpTE" runat="server" AlternateText="btnHelpTE" />
        <asp:LinkButton ID="lnkHelpTE" runat="server">HelpTE</asp:LinkButton>
        <asp:LinkButton ID="lnkPrintTE" runat="server">PrintTE</asp:LinkButton>
        <asp:ImageButton ID="btnPrintTE" runat="server" AlternateText="btnPrintTE" />
        <asp:LinkButton ID="lnkCloseTE" runat="server">CloseTE</asp:LinkButton>
        <asp:ImageButton ID="btnCloseTE" runat="server" AlternateText="btnCloseTE" />
        <asp:ImageButton ID="btnOkTE" runat="server" AlternateText="btnOkTE" />
        <asp:LinkButton ID="lnkOkTE" runat="server">OkTE</asp:LinkButton>
        <asp:Panel ID="PnlUnbilledTes" runat="server" Visible="False" />
        <asp:Label ID="LblMsgUnbilledTendEl" runat="server" />
        <asp:Button ID="BtnOkPnlMsgOnbilled" runat="server" Text="BtnOkPnlMsgOnbilled" />
        <asp:Button ID="BtnCancelPnlMsgOnbilled" runat="server" Text="BtnCancelPnlMsgOnbilled" />
        <asp:HiddenField ID="HiddenField1" runat="server" />
        <asp:HiddenField ID="HiddenField2" runat="server" />
        <asp:HiddenField ID="hdnCancel2" runat="server" Value="0" />
        <asp:Panel ID="PanelAlert" runat="server" />
        <asp:CheckBox ID="chk_DeleteTEndEXP_OnVendorBillDelelete" runat="server" />
        <asp:Label ID="lblAlertTextDesc" runat="server" />
        <asp:Button ID="cmdAlertOk" runat="server" Text="AlertOk" />
        <asp:Button ID="cmdAlertCancel" runat="server" Text="AlertCancel" />
        <asp:Label ID="LblDetails" runat="server" />
        <asp:Panel ID="PanelViewGeneralTab" runat="server" />
        <asp:LinkButton ID="lnkViewGeneralTab" runat="server">ViewGeneralTab</asp:LinkButton>
        <asp:Panel ID="PanelViewPreviousBillsTab" runat="server" />
        <asp:LinkButton ID="lnkEPreviousBillsTab" runat="server">EPreviousBillsTab</asp:LinkButton>
        <div id="hrDetails" runat="server"></div>
        <asp:LinkButton ID="lnkSave" runat="server">Save</asp:LinkButton>
        <asp:ImageButton ID="cmdNew" runat="server" AlternateText="New" />
        <asp:LinkButton ID="lnkNew" runat="server">New</asp:LinkButton>
        <asp:ImageButton ID="cmdClose" runat="server" AlternateText="Close" />
        <asp:LinkButton ID="lnkClose" runat="server">Close</asp:LinkButton>
        <asp:Panel ID="Panel1" runat="server" />
        <asp:TextBox ID="txtVendorID" runat="server" AutoPostBack="True" />
        <asp:TextBox ID="txtReference" runat="server" />
        <asp:Label ID="lblVendorID" runat="server" />
        <asp:Label ID="lblDate" runat="server" />
        <asp:DropDownList ID="ddday" runat="server" />
        <asp:DropDownList ID="ddMonth" runat="server" />
        <asp:DropDownList ID="ddYear" runat="server" />
        <asp:Label ID="lblMemo" runat="server" />
        <asp:Label ID="lblBillNo" runat="server" />
        <asp:TextBox ID="txtBillNo" runat="server" AutoPostBack="True" />
        <img id="ImgCalendar" runat="server" />
        <asp:Label ID="lblDueDate" runat="server" />
        <asp:DropDownList ID="ddDueDay" runat="server" />
        <asp:DropDownList ID="ddDuemonth" runat="server" />
        <asp:DropDownList ID="ddDueYear" runat="server" />
        <img id="Img1" runat="server" />
        <asp:LinkButton ID="FilterEmpVen" runat="server">FilterEmpVen</asp:LinkButton>
        <asp:Image ID="imgListVendorID" runat="server" />
        <asp:Image ID="imgBillNo" runat="server" />
        <asp:TextBox ID="txtMemo" runat="server" />
        <asp:Label ID="lblReference" runat="server" />
        <asp:LinkButton ID="LnkBtnViewVB" runat="server">View Previous Bills</asp:LinkButton>
        <asp:LinkButton ID="lnkAttachFiles" runat="server">AttachFiles</asp:LinkButton>
        <asp:Image ID="imgSubmitVB" runat="server" />
        <asp:CheckBox ID="chkFilters" runat="server" AutoPostBack="True" />
        <asp:CheckBox ID="chkChangeBillNo" runat="server" AutoPostBack="True" />
        <asp:TextBox ID="txtChangeBillNo" runat="server" />
        <asp:Panel ID="Panel3" runat="server" Visible="False" />
        <asp:Label ID="lblTextDesc" runat="server" />
        <asp:Button ID="cmdPnlOk" runat="server" Text="PnlOk" />
        <asp:Button ID="Button1" runat="server" Text="Button1" />
        <asp:Panel ID="PanelAdEditSFSdetail" runat="server">
        <asp:TextBox ID="txtrate" runat="server" />
        <asp:TextBox ID="txtUnits" runat="server" />
        <asp:Label ID="lblItem" runat="server" />
        <asp:Label ID="lblRate" runat="server" />
        <asp:Label ID="lblUnits" runat="server" />
        <asp:Label ID="Lblproject" runat="server" />
        <asp:TextBox ID="txtProj" runat="server" AutoPostBack="True" />
        <asp:Image ID="imgListPro" runat="server" />
        <asp:TextBox ID="txtActivity" runat="server" AutoPostBack="True" />
        <asp:Image ID="ImgListActivity" runat="server" />
        <asp:TextBox ID="txtAmount" runat="server" />
        <asp:Label ID="lblAmount" runat="server" />
        <asp:TextBox ID="TxtDescription" runat="server" />
        <asp:Label ID="lblDescription" runat="server" />
        <asp:TextBox ID="txtNewMemo" runat="server" />
        <asp:Label ID="Label1" runat="server" />
        <asp:LinkButton ID="FilterAct" runat="server">FilterAct</asp:LinkButton>
        <asp:LinkButton ID="FilterExp" runat="server">FilterExp</asp:LinkButton>
        <asp:CheckBox ID="chkdServiceOrExp" runat="server" />
        <asp:CheckBox ID="chkXtra" runat="server" />
        <asp:LinkButton ID="FilterProject" runat="server">FilterProject</asp:LinkButton>
        <asp:CheckBox ID="chkBillable" runat="server" />
        <asp:TextBox ID="txtClassification" runat="server" />
        <asp:TextBox ID="txtMarkUp" runat="server" />
        <asp:Label ID="lblMarkUp" runat="server" />
        </asp:Panel>
        <asp:DataGrid ID="gridVendorBills" runat="server" AutoGenerateColumns="False">
        <Columns>
            <asp:TemplateColumn HeaderText="Type"><ItemTemplate><asp:LinkButton ID="lnkSelect" runat="server" CommandName="Select" CommandArgument="SelectRow">Edit</asp:LinkButton><asp:Image ID="imgSubmit" runat="server" /></ItemTemplate></asp:TemplateColumn>
            <asp:TemplateColumn HeaderText=""><HeaderTemplate><asp:ImageButton ID="btnAdd" runat="server" OnClick="btnAdd_Click" AlternateText="Add" /></HeaderTemplate><ItemTemplate><asp:ImageButton ID="btnDel" runat="server" CommandName="Select" CommandArgument="DeleteRow" AlternateText="Delete" /><asp:ImageButton ID="btnDel2" runat="server" Visible="False" /></ItemTemplate></asp:TemplateColumn>
            <asp:BoundColumn DataField="dDate" HeaderText="Date" />
            <asp:BoundColumn DataField="ProjectID" HeaderText="ProjectID" />
            <asp:BoundColumn DataField="ItemID" HeaderText="ItemID" />
            <asp:BoundColumn DataField="Description" HeaderText="Description" />
            <asp:BoundColumn DataField="Units" HeaderText="Units" />
            <asp:BoundColumn DataField="Cost" HeaderText="Cost" />
            <asp:BoundColumn DataField="MarkUp" HeaderText="MarkUp" />
            <asp:BoundColumn DataField="Amount" HeaderText="Amount" />
            <asp:BoundColumn DataField="bMemo" HeaderText="Memo" />
            <asp:BoundColumn DataField="gID" HeaderText="gID" />
            <asp:BoundColumn DataField="VendorBillID" HeaderText="VendorBillID" />
            <asp:TemplateColumn HeaderText="Service"><ItemTemplate><asp:CheckBox ID="chkService" runat="server" Enabled="False" Checked='<%# Convert.ToString(DataBinder.Eval(Container.DataItem, "IsService")) = "1" OrElse Convert.ToString(DataBinder.Eval(Container.DataItem, "IsService")) = "-1" %>' /></ItemTemplate></asp:TemplateColumn>
            <asp:TemplateColumn HeaderText="Xtra"><ItemTemplate><asp:CheckBox ID="chkXtrag" runat="server" Enabled="False" Checked='<%# Convert.ToString(DataBinder.Eval(Container.DataItem, "Xtra")) = "1" OrElse Convert.ToString(DataBinder.Eval(Container.DataItem, "Xtra")) = "-1" %>' /></ItemTemplate></asp:TemplateColumn>
            <asp:TemplateColumn HeaderText="Billable"><ItemTemplate><asp:CheckBox ID="chkBillable" runat="server" Enabled="False" Checked='<%# Convert.ToString(DataBinder.Eval(Container.DataItem, "Billable")) = "1" OrElse Convert.ToString(DataBinder.Eval(Container.DataItem, "Billable")) = "-1" %>' /></ItemTemplate></asp:TemplateColumn>
            <asp:BoundColumn DataField="Type" HeaderText="Type" />
            <asp:BoundColumn DataField="ApprovalStatus" HeaderText="ApprovalStatus" />
            <asp:BoundColumn DataField="dDate" HeaderText="Entry Date" />
            <asp:BoundColumn DataField="BillStatus" HeaderText="BillStatus" />
            <asp:BoundColumn DataField="Classification" HeaderText="Classification" />
        </Columns>
</asp:DataGrid>
        <asp:DataGrid ID="gridShowVendorBillsOnly" runat="server" AutoGenerateColumns="False">
        <Columns>
            <asp:TemplateColumn HeaderText=""><ItemTemplate><asp:Image ID="imgSubmit" runat="server" /><asp:HiddenField ID="HdnApprovalSatusValue" runat="server" Value='<%# DataBinder.Eval(Container.DataItem, "ApprovalStatus") %>' /></ItemTemplate></asp:TemplateColumn>
            <asp:BoundColumn DataField="VendorBillID" HeaderText="VendorBillID" />
            <asp:TemplateColumn HeaderText="Bill Number"><ItemTemplate><asp:LinkButton ID="LnkBillNumber" runat="server" CommandName="Select" Text='<%# DataBinder.Eval(Container.DataItem, "BillNumber") %>' /></ItemTemplate></asp:TemplateColumn>
            <asp:BoundColumn DataField="BillDate" HeaderText="BillDate" />
            <asp:BoundColumn DataField="VendorID" HeaderText="VendorID" />
            <asp:BoundColumn DataField="VBAmount" HeaderText="Amount" />
        </Columns>
</asp:DataGrid>
        <asp:Panel ID="Panel2" runat="server" />
        <asp:Label ID="lblTotAmt" runat="server" />
        <asp:Panel ID="pnlPODetails" runat="server" />
        <asp:HiddenField ID="HiddenFieldUnReceivedPOs" runat="server" />
        <asp:DataGrid ID="gridPORecv" runat="server" AutoGenerateColumns="False">
        <Columns>
            <asp:TemplateColumn HeaderText=""><HeaderTemplate><asp:CheckBox ID="chkSelAll" runat="server" /></HeaderTemplate><ItemTemplate><asp:CheckBox ID="chkSel" runat="server" /></ItemTemplate></asp:TemplateColumn>
            <asp:BoundColumn DataField="PONumber" HeaderText="PONumber" />
            <asp:BoundColumn DataField="PODate" HeaderText="PODate" />
            <asp:BoundColumn DataField="POID" HeaderText="POID" />
        </Columns>
</asp:DataGrid>
        <asp:HiddenField ID="hdnCancel" runat="server" Value="0" />
        <asp:Panel ID="pnlBottom" runat="server" />
        <asp:Panel ID="pnlfrmTE" runat="server" />
        <asp:HiddenField ID="HiddenFieldUnbilledTE" runat="server" />
        <asp:DataGrid ID="grdFrmTE" runat="server" AutoGenerateColumns="False">
        <Columns>
            <asp:TemplateColumn HeaderText=""><HeaderTemplate><asp:CheckBox ID="chkSelAll" runat="server" /></HeaderTemplate><ItemTemplate><asp:CheckBox ID="chkSel" runat="server" /></ItemTemplate></asp:TemplateColumn>
            <asp:BoundColumn DataField="ProjectID" HeaderText="ProjectID" />
            <asp:BoundColumn DataField="ItemID" HeaderText="ItemID" />
            <asp:BoundColumn DataField="Description" HeaderText="Description" />
            <asp:BoundColumn DataField="Units" HeaderText="Units" />
            <asp:BoundColumn DataField="Cost" HeaderText="Cost" />
            <asp:BoundColumn DataField="gID" HeaderText="gID" />
            <asp:BoundColumn DataField="dDate" HeaderText="dDate" />
        </Columns>
</asp:DataGrid>
        <input type="hidden" id="HiddencDoPostBackProject" name="HiddencDoPostBackProject" value="0" />
        <input type="hidden" id="HiddnDoPostBkActivity" name="HiddnDoPostBkActivity" value="0" />
    </form>
</body>
</HTML>
