<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="Budget.aspx.vb" Inherits="WebSuite.Budget" %>
<html>
<head>
    <script src="../Shared/jquery-1.8.3.js" type="text/javascript"></script>
    <script src="../INC/clientScripts.js" type="text/javascript"></script>
    <script src="../includes/help.js" type="text/javascript"></script>
    <script src="../includes/ServerEventHA.js" type="text/javascript"></script>
    <script src="../Shared/CustomDateValidation.js" type="text/javascript"></script>
    <script src="../Shared/calendarDateInput_V3_2009.js" type="text/javascript"></script><title>Budget</title></head>
<body>
<form id="Form1" method="post" runat="server">
<asp:LinkButton ID="lnkAddNewActPnlEdit" runat="server">Add New Act Pnl Edit</asp:LinkButton>
<asp:ImageButton ID="cmdNewClose" runat="server" AlternateText="New Close" />
<asp:LinkButton ID="lnkNewClose" runat="server">New Close</asp:LinkButton>
<asp:Panel ID="pnlEditPanel" runat="server"></asp:Panel>
<asp:Label ID="Label25" runat="server" />
<asp:Label ID="Label13" runat="server" />
<asp:TextBox ID="txtEmp" runat="server" AutoPostBack="True" />
<asp:Image ID="lnkEmpList" runat="server" />
<asp:Label ID="lblEC" runat="server" />
<asp:TextBox ID="txtExp" runat="server" AutoPostBack="True" />
<asp:Image ID="lnkactList" runat="server" />
<asp:Image ID="lnkExpList" runat="server" />
<asp:Label ID="lblAC" runat="server" />
<asp:TextBox ID="txtact" runat="server" AutoPostBack="True" />
<asp:Label ID="lblHrs" runat="server" />
<asp:TextBox ID="txtHrs" runat="server" />
<asp:Label ID="lblUnit" runat="server" />
<asp:TextBox ID="txtUnit" runat="server" />
<asp:Label ID="Label14" runat="server" />
<asp:DropDownList ID="ddEmpGroupId" runat="server" />
<asp:Label ID="lblAGID" runat="server" />
<asp:DropDownList ID="ddAGID" runat="server" />
<asp:Label ID="lblXGID" runat="server" />
<asp:DropDownList ID="ddXGID" runat="server" />
<asp:Label ID="lblCost" runat="server" />
<asp:TextBox ID="txtCost" runat="server" />
<asp:Label ID="lblCostRate" runat="server" />
<asp:TextBox ID="TxtCostRate" runat="server" />
<asp:Label ID="Label17" runat="server" />
<asp:TextBox ID="txtDesc" runat="server" />
<asp:Label ID="lblRate" runat="server" />
<asp:TextBox ID="txtRate" runat="server" />
<asp:Label ID="Label5" runat="server" />
<asp:Panel ID="PanelCustomFields22" runat="server"></asp:Panel>
<asp:Label ID="Lbl1Other1" runat="server" />
<asp:TextBox ID="TxtOther1" runat="server" style="position:absolute;top:425px;left:120px;width:150px;" />
<asp:Image ID="imgCustom1" runat="server" />
<asp:Label ID="Lbl1Other2" runat="server" />
<asp:TextBox ID="TxtOther2" runat="server" style="position:absolute;top:450px;left:120px;width:150px;" />
<asp:Image ID="imgCustom2" runat="server" />
<asp:Label ID="Lbl1Other3" runat="server" />
<asp:TextBox ID="TxtOther3" runat="server" style="position:absolute;top:475px;left:120px;width:150px;" />
<asp:Image ID="imgCustom3" runat="server" />
<asp:Label ID="lblTax1" runat="server" />
<asp:TextBox ID="txtTax1" runat="server" />
<asp:Label ID="Label24" runat="server" />
<asp:TextBox ID="txtDone" runat="server" />
<asp:Label ID="lblTax2" runat="server" />
<asp:TextBox ID="txtTax2" runat="server" />
<asp:Label ID="lblMU" runat="server" />
<asp:TextBox ID="txtMU" runat="server" />
<asp:Label ID="lblTax3" runat="server" />
<asp:TextBox ID="txtTax3" runat="server" />
<asp:Label ID="Label6" runat="server" />
<asp:Panel ID="Panel8" runat="server"></asp:Panel>
<asp:TextBox ID="txtBudget_ItemMemo" runat="server" />
<asp:LinkButton ID="lnkCancel0" runat="server">Cancel0</asp:LinkButton>
<asp:LinkButton ID="lnkShowCustomFields" runat="server">Show Custom Fields</asp:LinkButton>
<asp:Image ID="imgBudget" runat="server" Visible="False" />
<asp:HiddenField ID="txtDecPlaces" runat="server" />
<asp:HiddenField ID="currentDateString" runat="server" />
<asp:Panel ID="pnlBottom" runat="server"></asp:Panel>
<div id="toolbar" runat="server"></div>
<img id="cmdHelp" runat="server" />
<asp:LinkButton ID="lnkHelp" runat="server">Help</asp:LinkButton>
<asp:ImageButton ID="cmdPrint" runat="server" AlternateText="Print" />
<asp:LinkButton ID="lnkPrint" runat="server">Print</asp:LinkButton>
<asp:ImageButton ID="cmdAttachFiles" runat="server" AlternateText="Attach Files" />
<asp:LinkButton ID="lnkAttachFiles" runat="server">Attach Files</asp:LinkButton>
<asp:ImageButton ID="imgaddAct" runat="server" AlternateText="imgadd Act" />
<asp:LinkButton ID="lnkAddNewAct" runat="server">Add New Act</asp:LinkButton>
<asp:ImageButton ID="imgaddExp" runat="server" AlternateText="imgadd Exp" />
<asp:LinkButton ID="lnkAddNewExp" runat="server">Add New Exp</asp:LinkButton>
<asp:ImageButton ID="cmdEstimate" runat="server" AlternateText="Estimate" />
<asp:LinkButton ID="lnkCreateEst" runat="server">Create Est</asp:LinkButton>
<asp:ImageButton ID="cmdDeleteBudget" runat="server" AlternateText="Delete Budget" />
<asp:LinkButton ID="lnkDeleteBudget" runat="server">Delete Budget</asp:LinkButton>
<asp:ImageButton ID="cmdNew" runat="server" AlternateText="New" />
<asp:LinkButton ID="lnkNew" runat="server">New</asp:LinkButton>
<asp:ImageButton ID="cmdClose" runat="server" AlternateText="Close" />
<asp:LinkButton ID="lnkClose" runat="server">Close</asp:LinkButton>
<asp:ImageButton ID="cmdDelete" runat="server" AlternateText="Delete" />
<asp:LinkButton ID="lnkDelete" runat="server">Delete</asp:LinkButton>
<asp:ImageButton ID="cmdInvoice" runat="server" AlternateText="Invoice" />
<asp:LinkButton ID="lnkInvoice" runat="server">Invoice</asp:LinkButton>
<asp:ImageButton ID="cmdAssign" runat="server" AlternateText="Assign" />
<asp:LinkButton ID="lnkAssign" runat="server">Assign</asp:LinkButton>
<asp:Panel ID="pnlMain" runat="server"></asp:Panel>
<asp:Label ID="lblBudgetID" runat="server" />
<asp:DropDownList ID="ddBudgetId" runat="server" AutoPostBack="True" />
<asp:Label ID="Label11" runat="server" />
<asp:DropDownList ID="ddStatus" runat="server"><asp:ListItem>Active</asp:ListItem><asp:ListItem>Inactive</asp:ListItem></asp:DropDownList>
<asp:Label ID="Label8" runat="server" />
<asp:TextBox ID="txtCreatedby" runat="server" />
<asp:Image ID="lstEmp" runat="server" />
<asp:Label ID="Label10" runat="server" />
<asp:TextBox ID="txtBudgetDesc" runat="server" />
<asp:Label ID="Label9" runat="server" />
<asp:DropDownList ID="ddSFS" runat="server" />
<asp:Label ID="Label12" runat="server" />
<asp:DropDownList ID="ddEFS" runat="server" />
<asp:CheckBox ID="chkShowVendors" runat="server" />
<asp:CheckBox ID="chkApprove" runat="server" />
<asp:LinkButton ID="lnkbtnshowEst" runat="server">btnshow Est</asp:LinkButton>
<asp:CheckBox ID="ChkApprovedOnly" runat="server" />
<asp:Panel ID="pnlTotalSummary" runat="server"></asp:Panel>
<asp:Label ID="Label1" runat="server" />
<asp:TextBox ID="txtLabTotal" runat="server" />
<asp:Label ID="Label2" runat="server" />
<asp:TextBox ID="txtExpTotal" runat="server" />
<asp:Label ID="Label3" runat="server" />
<asp:TextBox ID="txtMiscAmt" runat="server" />
<asp:Label ID="Label4" runat="server" />
<asp:TextBox ID="txtTotal" runat="server" />
<asp:CheckBox ID="chkGetRatesFromActivity" runat="server" />
<asp:Panel ID="Panel1" runat="server"></asp:Panel>
<asp:Panel ID="pnlExpense" runat="server"></asp:Panel>
<asp:LinkButton ID="btnExpense" runat="server">Expense</asp:LinkButton>
<asp:Panel ID="pnlService" runat="server"></asp:Panel>
<asp:LinkButton ID="btnService" runat="server">Service</asp:LinkButton>
<asp:DataGrid ID="gridService" runat="server" AutoGenerateColumns="False" AllowPaging="True" AllowSorting="True">
<Columns>
<asp:BoundColumn DataField="BAID" HeaderText="BAID" />
<asp:TemplateColumn><ItemTemplate><asp:LinkButton ID="lnkSelectSrvc" runat="server" CommandName="Select" CommandArgument="SelectRow" Text="Edit" /></ItemTemplate></asp:TemplateColumn>
<asp:BoundColumn DataField="EmployeeID" HeaderText="Employee" SortExpression="EmployeeID" />
<asp:BoundColumn DataField="EGID" HeaderText="Employee Group" SortExpression="EGID" />
<asp:BoundColumn DataField="ActivityID" HeaderText="Activity" SortExpression="ActivityID" />
<asp:BoundColumn DataField="AGID" HeaderText="Activity Group" SortExpression="AGID" />
<asp:BoundColumn DataField="BADescription" HeaderText="Description" />
<asp:BoundColumn DataField="BAHours" HeaderText="Hours" />
<asp:BoundColumn DataField="BARate" HeaderText="Rate" />
<asp:BoundColumn DataField="BACostRate" HeaderText="Cost Rate" />
<asp:BoundColumn DataField="PercentComplete" HeaderText="% Complete" />
<asp:TemplateColumn HeaderText="Amount"><ItemTemplate><asp:TextBox ID="txtAmt" runat="server" ReadOnly="True" /></ItemTemplate></asp:TemplateColumn>
<asp:TemplateColumn><ItemTemplate><asp:ImageButton ID="imgDeleteButtonSrvc" runat="server" CommandName="Select" CommandArgument="DeleteRow" AlternateText="Delete" /></ItemTemplate></asp:TemplateColumn>
</Columns>
</asp:DataGrid>
<asp:DataGrid ID="GridExpense" runat="server" AutoGenerateColumns="False" AllowPaging="True" AllowSorting="True">
<Columns>
<asp:BoundColumn DataField="BEID" HeaderText="BEID" />
<asp:TemplateColumn><ItemTemplate><asp:LinkButton ID="lnkSelectExpense" runat="server" CommandName="Select" CommandArgument="SelectRow" Text="Edit" /></ItemTemplate></asp:TemplateColumn>
<asp:BoundColumn DataField="EmployeeID" HeaderText="Employee" SortExpression="EmployeeID" />
<asp:BoundColumn DataField="EGID" HeaderText="Employee Group" SortExpression="EGID" />
<asp:BoundColumn DataField="ExpID" HeaderText="Expense" SortExpression="ExpID" />
<asp:BoundColumn DataField="XGID" HeaderText="Expense Group" SortExpression="XGID" />
<asp:BoundColumn DataField="BEDescription" HeaderText="Description" />
<asp:BoundColumn DataField="BEUnits" HeaderText="Units" />
<asp:BoundColumn DataField="BEAmt" HeaderText="Amount" />
<asp:BoundColumn DataField="BEMarkup" HeaderText="Markup" />
<asp:BoundColumn DataField="PercentComplete" HeaderText="% Complete" />
<asp:TemplateColumn HeaderText="Amount"><ItemTemplate><asp:TextBox ID="txtAmountExp" runat="server" ReadOnly="True" /></ItemTemplate></asp:TemplateColumn>
<asp:TemplateColumn><ItemTemplate><asp:ImageButton ID="imgDeleteButtonExpense" runat="server" CommandName="Select" CommandArgument="DeleteRow" AlternateText="Delete" /></ItemTemplate></asp:TemplateColumn>
</Columns>
</asp:DataGrid>
<asp:Panel ID="pnlToolBarNewEdit" runat="server"></asp:Panel>
<img id="cmdHelpPnlEdit" runat="server" />
<asp:LinkButton ID="lnkHelpPnlEdit" runat="server">Help Pnl Edit</asp:LinkButton>
<asp:ImageButton ID="cmdPrintPnlEdit" runat="server" AlternateText="Print Pnl Edit" />
<asp:LinkButton ID="lnkPrintPnlEdit" runat="server">Print Pnl Edit</asp:LinkButton>
<asp:ImageButton ID="cmdCancel" runat="server" AlternateText="Cancel" />
<asp:LinkButton ID="lnkCancel" runat="server">Cancel</asp:LinkButton>
<asp:ImageButton ID="cmdUpdate" runat="server" AlternateText="Update" />
<asp:LinkButton ID="lnkUpdate" runat="server">Update</asp:LinkButton>
<asp:ImageButton ID="cmdSave" runat="server" AlternateText="Save" />
<asp:LinkButton ID="lnkSave" runat="server">Save</asp:LinkButton>
<asp:ImageButton ID="imgaddExpPnlEdit" runat="server" AlternateText="imgadd Exp Pnl Edit" />
<asp:LinkButton ID="lnkAddNewExpPnlEdit" runat="server">Add New Exp Pnl Edit</asp:LinkButton>
<asp:ImageButton ID="imgaddActPnlEdit" runat="server" AlternateText="imgadd Act Pnl Edit" />
        <input type="hidden" id="Hidden2" name="Hidden2" value="0" />
</form>
</body>
</html>
