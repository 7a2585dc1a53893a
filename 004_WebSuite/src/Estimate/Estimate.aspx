<%@ Page Language="vb" AutoEventWireup="false" Codebehind="Estimate.aspx.vb" Inherits="WebSuite.Estimate"%>
<HTML>
<HEAD>
    <script src="../Shared/jquery-1.8.3.js" type="text/javascript"></script>
    <script src="../INC/clientScripts.js" type="text/javascript"></script>
    <script src="../includes/help.js" type="text/javascript"></script>
    <script src="../includes/ServerEventHA.js" type="text/javascript"></script>
    <script src="../Shared/CustomDateValidation.js" type="text/javascript"></script>
    <script src="../Shared/calendarDateInput_V3_2009.js" type="text/javascript"></script>
    <title>Estimate</title>
</HEAD>
<body>
    <form id="Form1" method="post" runat="server">
        <asp:LinkButton id="lnkNew" runat="server" Text="New" />
        <asp:ImageButton id="cmdClose" runat="server" AlternateText="Close" />
        <asp:LinkButton id="lnkClose" runat="server" Text="Close" />
        <asp:ImageButton id="ImageButton2" runat="server" AlternateText="ImageButton2" />
        <asp:LinkButton id="LinkButton2" runat="server" Text="LinkButton2" />
        <asp:ImageButton id="cmdInvoice" runat="server" AlternateText="Invoice" />
        <asp:LinkButton id="lnkInvoice" runat="server" Text="Invoice" />
        <asp:ImageButton id="ImageButton1" runat="server" AlternateText="Create budget" OnClick="cmdConbudget_Click" />
        <asp:LinkButton id="LinkButton1" runat="server" Text="Create budget" OnClick="lnkCreatebudget_Click" />
        <asp:ImageButton id="cmdAssign" runat="server" AlternateText="Assign" />
        <asp:LinkButton id="lnkAssign" runat="server" Text="Assign" />
        <asp:ImageButton id="cmdEmail" runat="server" AlternateText="Email" />
        <asp:LinkButton id="lnkEmail" runat="server" Text="Email" />
        <asp:Panel id="pnlMain" runat="server" />
        <asp:Label id="lblEstimateID" runat="server" />
        <asp:DropDownList id="ddEstimateId" runat="server" AutoPostBack="True" />
        <asp:Label id="Label10" runat="server" />
        <asp:TextBox id="txEstimateDesc" runat="server" />
        <asp:Label id="Label8" runat="server" />
        <asp:TextBox id="txtcreatedby" runat="server" />
        <asp:Image id="lstEmp" runat="server" />
        <asp:Label id="Label11" runat="server" />
        <asp:DropDownList id="ddStatus" runat="server"><asp:ListItem>Active</asp:ListItem><asp:ListItem>Inactive</asp:ListItem></asp:DropDownList>
        <asp:CheckBox id="chkApprove" runat="server" />
        <asp:LinkButton id="lnkbtnshowbudget" runat="server" Text="btnshowbudget" />
        <asp:Panel id="Panel1" runat="server" />
        <asp:CustomValidator id="CVMiscAmt" runat="server" />
        <asp:Label id="Label1" runat="server" />
        <asp:TextBox id="txtLabTotal" runat="server" />
        <asp:Label id="Label2" runat="server" />
        <asp:TextBox id="txtExpTotal" runat="server" />
        <asp:Label id="Label3" runat="server" />
        <asp:TextBox id="txtMiscAmt" runat="server" />
        <asp:Label id="Label4" runat="server" />
        <asp:TextBox id="txtTotal" runat="server" />
        <asp:DataGrid id="gridService" runat="server" AutoGenerateColumns="False" AllowPaging="True" AllowCustomPaging="True" AllowSorting="True">
<Columns>
<asp:BoundColumn DataField="BAID" HeaderText="BAID" />
<asp:TemplateColumn><ItemTemplate><asp:LinkButton ID="lnkSelectSrvc" runat="server" CommandName="Select" CommandArgument="SelectRow" Text="Edit" /></ItemTemplate></asp:TemplateColumn>
<asp:BoundColumn DataField="ActivityID" HeaderText="Activity" SortExpression="ActivityID" />
<asp:BoundColumn DataField="BADescription" HeaderText="Description" />
<asp:BoundColumn DataField="BAHours" HeaderText="Hours" />
<asp:BoundColumn DataField="BARate" HeaderText="Rate" />
<asp:BoundColumn DataField="PercentComplete" HeaderText="% Complete" />
<asp:TemplateColumn HeaderText="Amount"><ItemTemplate><asp:TextBox ID="txtAmt" runat="server" ReadOnly="True" /></ItemTemplate></asp:TemplateColumn>
<asp:TemplateColumn><ItemTemplate><asp:ImageButton ID="imgDeleteButtonSrvc" runat="server" CommandName="Select" CommandArgument="DeleteRow" AlternateText="Delete" /></ItemTemplate></asp:TemplateColumn>
</Columns>
</asp:DataGrid>
        <asp:DataGrid id="GridExpense" runat="server" AutoGenerateColumns="False" AllowPaging="True" AllowCustomPaging="True" AllowSorting="True">
<Columns>
<asp:BoundColumn DataField="BEID" HeaderText="BEID" />
<asp:TemplateColumn><ItemTemplate><asp:LinkButton ID="lnkSelectExpense" runat="server" CommandName="Select" CommandArgument="SelectRow" Text="Edit" /></ItemTemplate></asp:TemplateColumn>
<asp:BoundColumn DataField="ExpID" HeaderText="Expense" SortExpression="ExpID" />
<asp:BoundColumn DataField="BEDescription" HeaderText="Description" />
<asp:BoundColumn DataField="BEUnits" HeaderText="Units" />
<asp:BoundColumn DataField="BEAmt" HeaderText="Cost" />
<asp:BoundColumn DataField="BEMarkup" HeaderText="Markup" />
<asp:BoundColumn DataField="PercentComplete" HeaderText="% Complete" />
<asp:TemplateColumn HeaderText="Amount"><ItemTemplate><asp:TextBox ID="txtAmountExp" runat="server" ReadOnly="True" /></ItemTemplate></asp:TemplateColumn>
<asp:TemplateColumn><ItemTemplate><asp:ImageButton ID="imgDeleteButtonExpense" runat="server" CommandName="Select" CommandArgument="DeleteRow" AlternateText="Delete" /></ItemTemplate></asp:TemplateColumn>
</Columns>
</asp:DataGrid>
        <asp:Panel id="pnlEditTB" runat="server" />
        <asp:ImageButton id="cmdHelpEditTB" runat="server" AlternateText="HelpEditTB" />
        <asp:LinkButton id="lnkHelpEditTB" runat="server" Text="HelpEditTB" />
        <asp:ImageButton id="cmdPrintEditTB" runat="server" AlternateText="PrintEditTB" />
        <asp:LinkButton id="lnkPrintEditTB" runat="server" Text="PrintEditTB" />
        <asp:ImageButton id="cmdDelete" runat="server" AlternateText="Delete" />
        <asp:LinkButton id="lnkDelete" runat="server" Text="Delete" />
        <asp:ImageButton id="cmdCancel" runat="server" AlternateText="Cancel" />
        <asp:LinkButton id="lnkCancel" runat="server" Text="Cancel" />
        <asp:ImageButton id="cmdUpdate" runat="server" AlternateText="Update" />
        <asp:LinkButton id="lnkUpdate" runat="server" Text="Update" />
        <asp:ImageButton id="cmdSave" runat="server" AlternateText="Save" />
        <asp:LinkButton id="lnkSave" runat="server" Text="Save" />
        <asp:ImageButton id="cmdAddNewExpenseEditTB" runat="server" AlternateText="AddNewExpenseEditTB" />
        <asp:LinkButton id="lnkAddNewExpenseEditTB" runat="server" Text="AddNewExpenseEditTB" />
        <asp:ImageButton id="cmdAddNewActivityEditTB" runat="server" AlternateText="AddNewActivityEditTB" />
        <asp:LinkButton id="lnkAddNewActivityEditTB" runat="server" Text="AddNewActivityEditTB" />
        <asp:ImageButton id="cmdReturnEditTB" runat="server" AlternateText="ReturnEditTB" />
        <asp:LinkButton id="lnkReturnEditTB" runat="server" Text="ReturnEditTB" />
        <asp:Panel id="pnlEditPanel" runat="server" />
        <asp:Label id="Label25" runat="server" />
        <asp:Label id="lblAC" runat="server" />
        <asp:TextBox id="txtact" runat="server" AutoPostBack="True" />
        <asp:Label id="lblEC" runat="server" />
        <asp:ImageButton id="imgaddExp" runat="server" AlternateText="imgaddExp" />
        <asp:LinkButton id="lnkAddNewExp" runat="server" Text="AddNewExp" />
        <asp:ImageButton id="imgaddAct" runat="server" AlternateText="imgaddAct" />
        <asp:LinkButton id="lnkAddNewAct" runat="server" Text="AddNewAct" />
        <div id="toolbar" runat="server"></div>
        <asp:ImageButton id="cmdDeletEstimate" runat="server" AlternateText="DeletEstimate" />
        <asp:LinkButton id="lnkDeleteEstimate" runat="server" Text="DeleteEstimate" />
        <asp:ImageButton id="cmdNew" runat="server" AlternateText="New" />
        <asp:Panel id="pnlBottom" runat="server" />
        <asp:ImageButton id="cmdHelp" runat="server" AlternateText="Help" />
        <asp:LinkButton id="lnkHelp" runat="server" Text="Help" />
        <asp:TextBox id="txtExp" runat="server" AutoPostBack="True" />
        <asp:Image id="lstexp" runat="server" />
        <asp:Image id="lstact" runat="server" />
        <asp:Label id="lblUnit" runat="server" />
        <asp:TextBox id="txtUnit" runat="server" />
        <asp:Label id="lblHrs" runat="server" />
        <asp:TextBox id="txtHrs" runat="server" />
        <asp:Label id="lblTax1" runat="server" />
        <asp:TextBox id="txtTax1" runat="server" />
        <asp:Label id="Label17" runat="server" />
        <asp:TextBox id="txtDesc" runat="server" />
        <asp:Label id="lblRate" runat="server" />
        <asp:TextBox id="txtRate" runat="server" />
        <asp:Label id="lblCost" runat="server" />
        <asp:TextBox id="txtCost" runat="server" />
        <asp:Label id="lblTax2" runat="server" />
        <asp:TextBox id="txtTax2" runat="server" />
        <asp:Label id="Label24" runat="server" />
        <asp:TextBox id="txtDone" runat="server" />
        <asp:Label id="lblTax3" runat="server" />
        <asp:TextBox id="txtTax3" runat="server" />
        <asp:Label id="lblMU" runat="server" />
        <asp:TextBox id="txtMU" runat="server" />
        <asp:Label id="Label5" runat="server" />
        <asp:Panel id="PanelCustomFields22" runat="server" />
        <asp:Label id="Lbl1Other1" runat="server" />
        <asp:Label id="Lbl1Other2" runat="server" />
        <asp:TextBox id="TxtOther1" runat="server" style="top:0px;left:0px;width:150px;" />
        <asp:TextBox id="TxtOther2" runat="server" style="top:0px;left:0px;width:150px;" />
        <asp:Label id="Lbl1Other3" runat="server" />
        <asp:TextBox id="TxtOther3" runat="server" style="top:0px;left:0px;width:150px;" />
        <asp:Image id="imgCustom1" runat="server" />
        <asp:Image id="imgCustom2" runat="server" />
        <asp:Image id="imgCustom3" runat="server" />
        <asp:Label id="lblMemo" runat="server" />
        <asp:Panel id="PanelMemo" runat="server" />
        <asp:TextBox id="txtEstimateItemMemo" runat="server" />
        <asp:CustomValidator id="CVDone" runat="server" />
        <asp:CustomValidator id="CVMu" runat="server" />
        <asp:CustomValidator id="CVTax3" runat="server" />
        <asp:CustomValidator id="CVTax2" runat="server" />
        <asp:CustomValidator id="CVTax1" runat="server" />
        <asp:CustomValidator id="CVCost" runat="server" />
        <asp:CustomValidator id="CVRate" runat="server" />
        <asp:CustomValidator id="CVUnit" runat="server" />
        <asp:CustomValidator id="CVHrs" runat="server" />
        <asp:LinkButton id="lnkExpandMemo" runat="server" Text="ExpandMemo" />
        <asp:LinkButton id="lnkShowCustomFields" runat="server" Text="ShowCustomFields" />
        <asp:HiddenField id="txtDecPlaces" runat="server" />
        <asp:Panel id="Panel3" runat="server" />
        <asp:LinkButton id="lnkservices" runat="server" Text="services" />
        <asp:Panel id="Panel4" runat="server" />
        <asp:LinkButton id="lnkExpenses" runat="server" Text="Expenses" />
        <asp:HiddenField id="currentDateString" runat="server" />
        <div id="Conformationdiv" runat="server"></div>
        <input type="hidden" id="Hidden2" name="Hidden2" value="0" />
    </form>
</body>
</HTML>
