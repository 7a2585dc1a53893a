<%@ Page Language="vb" AutoEventWireup="false" Codebehind="PurchaseOrder.aspx.vb" Inherits="WebSuite.PurchaseOrder_PurchaseOrder"%>
<HTML>
<head>
    <script src="../INC/clientScripts.js" type="text/javascript"></script>
    <script src="../includes/help.js" type="text/javascript"></script>
    <script src="../includes/ServerEventHA.js" type="text/javascript"></script>
    <script src="../Shared/CustomDateValidation.js" type="text/javascript"></script>
    <title>Purchase Order</title>
</head>
<body>
    <form id="form1" method="post" runat="server">
        <asp:ImageButton ID="cmdUpdate" runat="server" AlternateText="Update" />
        <asp:ImageButton ID="cmdClose" runat="server" AlternateText="Close" />
        <asp:LinkButton ID="LnlClose" runat="server">LnlClose</asp:LinkButton>
        <asp:LinkButton ID="lnkUpdate" runat="server">Update</asp:LinkButton>
        <asp:Label ID="lblVendorID" runat="server" />
        <asp:LinkButton ID="LinkBtnRI" runat="server">LinkBtnRI</asp:LinkButton>
        <asp:ImageButton ID="cmdRI" runat="server" AlternateText="RI" />
        <asp:LinkButton ID="lnkPrint" runat="server">Print</asp:LinkButton>
        <asp:ImageButton ID="cmdPrint" runat="server" AlternateText="Print" />
        <asp:LinkButton ID="LnkClone" runat="server">LnkClone</asp:LinkButton>
        <asp:ImageButton ID="CmdClone" runat="server" AlternateText="CmdClone" />
        <asp:Label ID="lblTotAmt" runat="server" />
        <asp:Panel ID="CommandPanel" runat="server" />
        <asp:ImageButton ID="cmdHelp" runat="server" AlternateText="Help" />
        <asp:LinkButton ID="lnkHelp" runat="server">Help</asp:LinkButton>
        <asp:ImageButton ID="cmdSave" runat="server" AlternateText="Save" />
        <asp:LinkButton ID="LnkSave" runat="server">LnkSave</asp:LinkButton>
        <asp:Panel ID="pnlSchedule" runat="server" />
        <asp:ImageButton ID="cmdDelete" runat="server" AlternateText="Delete" />
        <asp:LinkButton ID="lnkDelete" runat="server">Delete</asp:LinkButton>
        <asp:ImageButton ID="cmdWorkFlow" runat="server" AlternateText="WorkFlow" />
        <asp:LinkButton ID="lnkWorkFlow" runat="server">WorkFlow</asp:LinkButton>
        <asp:ImageButton ID="cmdSubmit" runat="server" AlternateText="Submit" />
        <asp:LinkButton ID="lnkSubmit" runat="server">Submit</asp:LinkButton>
        <asp:ImageButton ID="cmdCancel" runat="server" AlternateText="Cancel" />
        <asp:LinkButton ID="lnkCancel" runat="server">Cancel</asp:LinkButton>
        <asp:ImageButton ID="cmdNew" runat="server" AlternateText="New" />
        <asp:LinkButton ID="LnkNewRecord" runat="server">LnkNewRecord</asp:LinkButton>
        <asp:Label ID="lblScheduleStatus" runat="server" />
        <asp:Label ID="LblEmp" runat="server" />
        <asp:Label ID="Label1" runat="server" />
        <asp:Label ID="lblShipTo" runat="server" />
        <asp:TextBox ID="txtShipToAjx" runat="server" AutoPostBack="True" />
        <asp:Image ID="ImgListShipToAddress" runat="server" />
        <asp:Image ID="Image1" runat="server" />
        <asp:Label ID="Label2" runat="server" />
        <asp:TextBox ID="txtShipAddress" runat="server" />
        <asp:Label ID="lblMemo" runat="server" />
        <asp:TextBox ID="TxtAjxVendor" runat="server" AutoPostBack="True" />
        <asp:Image ID="imgListVendorID" runat="server" />
        <asp:DropDownList ID="cmbShipTo" runat="server" AutoPostBack="True" DataTextField="ShipTo" />
        <asp:DropDownList ID="cmbPaymenterm" runat="server" />
        <asp:TextBox ID="TxtPONOAjx" runat="server" />
        <asp:DropDownList ID="DDPONo" runat="server" />
        <asp:LinkButton ID="LnkBtnViewPO" runat="server">LnkBtnViewPO</asp:LinkButton>
        <asp:DropDownList ID="cmbDay" runat="server" />
        <asp:DropDownList ID="cmbMonth" runat="server" />
        <asp:DropDownList ID="cmbYear" runat="server" />
        <img id="Img1" runat="server" />
        <asp:Label ID="Label5" runat="server" />
        <asp:CheckBox ID="ChkIsActive" runat="server" />
        <asp:TextBox ID="TxtBxAjxListPON" runat="server" AutoPostBack="True" />
        <asp:LinkButton ID="FilterEmpVen" runat="server">FilterEmpVen</asp:LinkButton>
        <asp:HiddenField ID="txtDecPlaces" runat="server" />
        <asp:Image ID="imgSubmit" runat="server" />
        <asp:Image ID="ImgListPONOS" runat="server" />
        <asp:LinkButton ID="LnkBttnPOhistory" runat="server">LnkBttnPOhistory</asp:LinkButton>
        <asp:CheckBox ID="chkFilters" runat="server" AutoPostBack="True" />
        <asp:TextBox ID="TxtMemmo" runat="server" />
        <asp:LinkButton ID="FilterClient" runat="server">FilterClient</asp:LinkButton>
        <asp:LinkButton ID="FilterProjAddrs" runat="server">FilterProjAddrs</asp:LinkButton>
        <asp:ListBox ID="lstReporttypes" runat="server" />
        <asp:Label ID="LblCreatedBy" runat="server" />
        <asp:Panel ID="PanelEditPOdetail" runat="server" />
        <asp:TextBox ID="txtUnits" runat="server" />
        <asp:TextBox ID="txtrate" runat="server" />
        <asp:Label ID="lblOTMul" runat="server" />
        <asp:TextBox ID="txtProjectIDajxForPoDet" runat="server" AutoPostBack="True" />
        <asp:Label ID="lblProjID" runat="server" />
        <asp:Label ID="lblMinHrs" runat="server" />
        <asp:Image ID="ImgListprojectForPoDet" runat="server" />
        <asp:TextBox ID="txtItemIDajxForPoDet" runat="server" AutoPostBack="True" />
        <asp:Label ID="LBLItemID" runat="server" />
        <asp:Image ID="ImgListItemForPoDet" runat="server" />
        <asp:TextBox ID="TxtDescription" runat="server" />
        <asp:Label ID="Label3" runat="server" />
        <asp:TextBox ID="txtAmount" runat="server" />
        <asp:Label ID="Label4" runat="server" />
        <asp:CheckBox ID="chkdServiceOrExp" runat="server" />
        <asp:LinkButton ID="FilterAct" runat="server">FilterAct</asp:LinkButton>
        <asp:LinkButton ID="FilterProject" runat="server">FilterProject</asp:LinkButton>
        <asp:LinkButton ID="FilterExp" runat="server">FilterExp</asp:LinkButton>
        <asp:ImageButton ID="cmdLinkFile" runat="server" AlternateText="LinkFile" />
        <asp:LinkButton ID="lnkAttachFiles" runat="server">AttachFiles</asp:LinkButton>
        <asp:TextBox ID="TxtLineItemMemo" runat="server" />
        <asp:Label ID="Label8" runat="server" />
        <asp:Label ID="LblDetails" runat="server" />
        <div id="hrDetails" runat="server"></div>
        <asp:DataGrid ID="GridPODetail" runat="server" AutoGenerateColumns="False" AllowPaging="True" AllowCustomPaging="True" AllowSorting="True">
        <Columns>
            <asp:TemplateColumn><ItemTemplate><asp:LinkButton ID="lnkSelect" runat="server" CommandName="Select" CommandArgument="SelectRow">Select</asp:LinkButton></ItemTemplate></asp:TemplateColumn>
            <asp:BoundColumn DataField="PODetailID" HeaderText="PODetailID" SortExpression="PODetailID" />
            <asp:BoundColumn DataField="POID" HeaderText="POID" SortExpression="POID" />
            <asp:BoundColumn DataField="PODMemo" HeaderText="PODMemo" SortExpression="PODMemo" />
            <asp:BoundColumn DataField="ProjectID" HeaderText="ProjectID" SortExpression="ProjectID" />
            <asp:BoundColumn DataField="ClientID" HeaderText="ClientID" SortExpression="ClientID" />
            <asp:BoundColumn DataField="ItemID" HeaderText="ItemID" SortExpression="ItemID" />
            <asp:BoundColumn DataField="Description" HeaderText="Description" SortExpression="Description" />
            <asp:BoundColumn DataField="Units" HeaderText="Units" SortExpression="Units" />
            <asp:BoundColumn DataField="Rate" HeaderText="Rate" SortExpression="Rate" />
            <asp:BoundColumn DataField="Amount" HeaderText="Amount" SortExpression="Amount" />
            <asp:BoundColumn DataField="ItemType" HeaderText="ItemType" SortExpression="ItemType" />
            <asp:TemplateColumn><ItemTemplate><asp:ImageButton ID="imgEditButton" runat="server" CommandName="Select" CommandArgument="SelectRow" AlternateText="Edit" /></ItemTemplate></asp:TemplateColumn>
            <asp:TemplateColumn><ItemTemplate><asp:ImageButton ID="imgDeleteButton" runat="server" CommandName="Select" CommandArgument="DeleteRow" AlternateText="Delete" /></ItemTemplate></asp:TemplateColumn>
        </Columns>
</asp:DataGrid>
        <asp:Panel ID="PanelAlert" runat="server" />
        <asp:Label ID="lblTextDesc" runat="server" />
        <asp:Button ID="cmdPnlOk" runat="server" Text="PnlOk" />
        <asp:Button ID="cmdAlertCancel" runat="server" Text="AlertCancel" />
        <input type="hidden" id="Hidden3" name="Hidden3" value="0" />
        <input type="hidden" id="Hidden2" name="Hidden2" value="0" />
        <input type="hidden" id="HiddnDoPostBkPONO" name="HiddnDoPostBkPONO" value="0" />
        <input type="hidden" id="HiddencDoPostBackProject" name="HiddencDoPostBackProject" value="0" />
        <input type="hidden" id="HiddencDoPostBackActivity" name="HiddencDoPostBackActivity" value="0" />
    </form>
</body>
</HTML>
