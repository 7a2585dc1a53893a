<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="EL1.aspx.vb" Inherits="WebSuite.EL1" %>
<html>
<head>
    <script src="../Shared/jquery-1.8.3.js" type="text/javascript"></script>
    <script src="../INC/clientScripts.js" type="text/javascript"></script>
    <script src="../includes/help.js" type="text/javascript"></script>
    <script src="../includes/ServerEventHA.js" type="text/javascript"></script>
    <script src="../Shared/CustomDateValidation.js" type="text/javascript"></script>
    <script src="../Shared/calendarDateInput_V3_2009.js" type="text/javascript"></script><title>Expense Log</title>
</head>
<body>
<form id="Form1" method="post" runat="server">
<asp:Label ID="lblExpenseID" runat="server" />
<asp:TextBox ID="txtExpense" runat="server" />
<asp:LinkButton ID="lnkExpenseFilters" runat="server">Expense Filters</asp:LinkButton>
<asp:Image ID="lstExpense" runat="server" />
<asp:Label ID="lblELDescription" runat="server" />
<asp:TextBox ID="txtELDescription" runat="server" />
<asp:Label ID="lblUnits" runat="server" />
<asp:TextBox ID="txtUnits" runat="server" />
<asp:Label ID="lblCost" runat="server" />
<asp:TextBox ID="txtCost" runat="server" style="display:none" />
<asp:TextBox ID="txtForeignCost" runat="server" />
<asp:Label ID="lblmu" runat="server" />
<asp:TextBox ID="txtMU" runat="server" />
<asp:Label ID="lblchgAmt" runat="server" />
<asp:TextBox ID="txtchgAmt" runat="server" />
<asp:Label ID="lblForeignAmount" runat="server" />
<asp:TextBox ID="txtForeignAmount" runat="server" />
<asp:Label ID="lblPurchaseTaxRate" runat="server" />
<asp:TextBox ID="txtELPurchaseTaxRate" runat="server" />
<asp:Label ID="lblClassification" runat="server" />
<asp:TextBox ID="txtClassification" runat="server" />
<asp:Image ID="lstClassification" runat="server" />
<asp:HiddenField ID="hdnActualMU" runat="server" />
<asp:HiddenField ID="hdnActualUnits" runat="server" />
<asp:HiddenField ID="hdnActualForeignAmount" runat="server" />
<asp:HiddenField ID="hdnActualChargeAmt" runat="server" />
<asp:HiddenField ID="hdnActualForeignCost" runat="server" />
<div id="TaxPanel" runat="server"></div>
<asp:Label ID="lblELTax1" runat="server" />
<asp:Label ID="lblELTax2" runat="server" />
<asp:Label ID="lblELTax3" runat="server" />
<asp:TextBox ID="txtELTax1" runat="server" />
<asp:TextBox ID="txtELTax2" runat="server" />
<asp:TextBox ID="txtELTax3" runat="server" />
<asp:TextBox ID="txtIncomeAccount" runat="server" />
<asp:TextBox ID="txtExpenseAccount" runat="server" />
<asp:Label ID="lblIncomeAcount" runat="server" />
<asp:Label ID="lblExpenseAccount" runat="server" />
<asp:Image ID="lstIncomeAccount" runat="server" />
<asp:Image ID="lstExpenseAccount" runat="server" />
<asp:Label ID="lblCurrency" runat="server" />
<asp:DropDownList ID="ddELCurrency" runat="server" />
<asp:Label ID="lblCM" runat="server" />
<asp:TextBox ID="txtCurrencyMultiplier" runat="server" />
<div id="pnlMemo" runat="server"></div>
<asp:Label ID="Label1" runat="server" />
<img id="memoTimeStamp" runat="server" />
<asp:TextBox ID="txtELMemo" runat="server" />
<asp:CheckBox ID="chkShowELMemoOnInvoice" runat="server" />
<asp:CheckBox ID="chkShowELMemoOnJournal" runat="server" />
<asp:CheckBox ID="chkReimb" runat="server" />
<asp:CheckBox ID="chkSubmit" runat="server" />
<asp:CheckBox ID="chkBillable" runat="server" />
<asp:CheckBox ID="chkBillStatus" runat="server" />
<asp:CheckBox ID="chkCostIncludesPurchaseTax" runat="server" />
<asp:CheckBox ID="chkELXtra" runat="server" />
<asp:CheckBox ID="chkFlag1" runat="server" />
<asp:CheckBox ID="chkFlag2" runat="server" />
<asp:CheckBox ID="chkFlag3" runat="server" />
<asp:CheckBox ID="chkPaid" runat="server" />
<asp:Label ID="lblPaidDate" runat="server" />
<asp:DropDownList ID="ddMonthPaid" runat="server" />
<asp:DropDownList ID="ddDayPaid" runat="server" />
<asp:DropDownList ID="ddYearPaid" runat="server" />
<img id="imgDatePaid" runat="server" />
<asp:Label ID="lblVB" runat="server" />
<asp:Image ID="imgVB" runat="server" />
<div id="pnlOtherFields" runat="server"></div>
<asp:Label ID="LblExpnsOthr1" runat="server" />
<asp:TextBox ID="TxtCstm1" runat="server" style="position:absolute;top:425px;left:120px;width:150px;" />
<asp:Label ID="LblExpnsOthr2" runat="server" />
<asp:TextBox ID="TxtCstm2" runat="server" style="position:absolute;top:450px;left:120px;width:150px;" />
<asp:Label ID="LblExpnsOthr3" runat="server" />
<asp:TextBox ID="TxtCstm3" runat="server" style="position:absolute;top:475px;left:120px;width:150px;" />
<div id="txtMsg" runat="server"></div>
<asp:TextBox ID="txtELID" runat="server" />
<asp:HiddenField ID="txtDecPlaces" runat="server" />
<asp:HiddenField ID="txtBufferState" runat="server" />
<asp:HiddenField ID="currentDateString" runat="server" />
<asp:HiddenField ID="CallFromFrmList" runat="server" />
<asp:Panel ID="pnlTotal" runat="server"></asp:Panel>
<asp:ImageButton ID="imgCloseShowTotalPanel" runat="server" AlternateText="img Close Show Total Panel" />
<asp:Label ID="lblTotalBillablePerc" runat="server" />
<asp:Label ID="lblCaptionBillableUnits" runat="server" />
<asp:ImageButton ID="cmdWorkFlow" runat="server" AlternateText="Work Flow" />
<asp:LinkButton ID="lnkWorkFlow" runat="server">Work Flow</asp:LinkButton>
<asp:ImageButton ID="cmdAttachFiles" runat="server" AlternateText="Attach Files" />
<asp:LinkButton ID="lnkAttachFiles" runat="server">Attach Files</asp:LinkButton>
<asp:ImageButton ID="cmdPrint" runat="server" AlternateText="Print" />
<asp:LinkButton ID="lnkPrint" runat="server">Print</asp:LinkButton>
<asp:ImageButton ID="cmdSubmit" runat="server" AlternateText="Submit" />
<asp:LinkButton ID="lnkSubmit" runat="server">Submit</asp:LinkButton>
<asp:ImageButton ID="cmdFind" runat="server" AlternateText="Find" />
<asp:LinkButton ID="lnkFind" runat="server">Find</asp:LinkButton>
<asp:ImageButton ID="cmdSave" runat="server" AlternateText="Save" />
<asp:LinkButton ID="lnkSave" runat="server">Save</asp:LinkButton>
<asp:ImageButton ID="cmdNew" runat="server" AlternateText="New" />
<asp:LinkButton ID="lnkNew" runat="server">New</asp:LinkButton>
<asp:ImageButton ID="cmdDelete" runat="server" AlternateText="Delete" />
<asp:LinkButton ID="lnkDelete" runat="server">Delete</asp:LinkButton>
<asp:ImageButton ID="cmdReturn" runat="server" AlternateText="Return" />
<asp:LinkButton ID="lnkReturn" runat="server">Return</asp:LinkButton>
<asp:ImageButton ID="cmdClose" runat="server" AlternateText="Close" />
<asp:LinkButton ID="lnkClose" runat="server">Close</asp:LinkButton>
<asp:Panel ID="pnlSelection" runat="server"></asp:Panel>
<asp:LinkButton ID="LnkEmpProjFilters" runat="server">Emp Proj Filters</asp:LinkButton>
<asp:Label ID="lblViewBy" runat="server" />
<asp:Label ID="lblEmpProj" runat="server" />
<asp:DropDownList ID="cmbViewBy" runat="server" AutoPostBack="True"><asp:ListItem>Employee</asp:ListItem><asp:ListItem>Project</asp:ListItem><asp:ListItem>Vendor</asp:ListItem></asp:DropDownList>
<asp:TextBox ID="txtEmpProj" runat="server" />
<asp:Image ID="lstcmbEmp1" runat="server" />
<div id="pnlinnerSelection" runat="server"></div>
<asp:Label ID="lblPeriod" runat="server" />
<asp:Label ID="lblPeriodIncl" runat="server" />
<asp:LinkButton ID="lnkPreviousDay" runat="server">Previous Day</asp:LinkButton>
<asp:LinkButton ID="lnkNextDay" runat="server">Next Day</asp:LinkButton>
<asp:LinkButton ID="lnkToday" runat="server">Today</asp:LinkButton>
<asp:DropDownList ID="cmbPeriod" runat="server"><asp:ListItem>Day</asp:ListItem><asp:ListItem Selected="True">Week</asp:ListItem><asp:ListItem>Bi-Weekly</asp:ListItem><asp:ListItem>Semi-Monthly</asp:ListItem><asp:ListItem>Month</asp:ListItem><asp:ListItem>Year</asp:ListItem><asp:ListItem>All</asp:ListItem></asp:DropDownList>
<asp:DropDownList ID="ddMonth" runat="server" />
<asp:DropDownList ID="ddDay" runat="server" />
<asp:DropDownList ID="ddYear" runat="server" />
<asp:ImageButton ID="cmdRefresh" runat="server" AlternateText="Refresh" />
<asp:LinkButton ID="lnkRefresh" runat="server">Refresh</asp:LinkButton>
<asp:Label ID="Label4" runat="server" />
<asp:DropDownList ID="ddApplyFilters" runat="server"><asp:ListItem>Show All</asp:ListItem><asp:ListItem>Submitted</asp:ListItem><asp:ListItem>Un-Submitted</asp:ListItem><asp:ListItem>Approved</asp:ListItem><asp:ListItem>Un-Approved</asp:ListItem><asp:ListItem>Rejected</asp:ListItem></asp:DropDownList>
<asp:ImageButton ID="cmdPrevious" runat="server" AlternateText="Previous" />
<asp:LinkButton ID="lnkPrevious" runat="server">Previous</asp:LinkButton>
<asp:ImageButton ID="cmdNext" runat="server" AlternateText="Next" />
<asp:LinkButton ID="lnkNext" runat="server">Next</asp:LinkButton>
<asp:DataGrid ID="gridEL" runat="server" AutoGenerateColumns="False" AllowPaging="True" AllowSorting="True">
<Columns>
<asp:ButtonColumn CommandName="Select" Text="Edit" />
<asp:TemplateColumn><HeaderTemplate><asp:CheckBox ID="chkSelectHeader" runat="server" /></HeaderTemplate><ItemTemplate> <asp:CheckBox ID="chkSelected" runat="server" /></ItemTemplate></asp:TemplateColumn>
<asp:BoundColumn DataField="ELID" HeaderText="ELID" />
<asp:BoundColumn DataField="ELDate" HeaderText="Date" SortExpression="ELDate" DataFormatString="{0:d}" />
<asp:BoundColumn DataField="ProjectID" HeaderText="Project" SortExpression="ProjectID" />
<asp:BoundColumn DataField="EmployeeID" HeaderText="Employee" SortExpression="EmployeeID" />
<asp:BoundColumn DataField="ExpID" HeaderText="Expense" SortExpression="ExpID" />
<asp:BoundColumn DataField="ELUnits" HeaderText="Units" />
<asp:BoundColumn DataField="ELDescription" HeaderText="Description" />
<asp:BoundColumn DataField="ELCostForeign" HeaderText="Cost" />
<asp:BoundColumn DataField="ELChgAmt" HeaderText="Charge" />
<asp:BoundColumn DataField="ELBillable" HeaderText="Billable" />
<asp:BoundColumn DataField="ELPosted" HeaderText="Posted" />
<asp:BoundColumn DataField="ELBilled" HeaderText="Status" />
<asp:BoundColumn DataField="ELMemoFlag" HeaderText="Memo" />
<asp:TemplateColumn><ItemTemplate><asp:Image ID="imgVendorBill" runat="server" /></ItemTemplate></asp:TemplateColumn>
<asp:BoundColumn DataField="CreatedOn" HeaderText="Created" />
<asp:BoundColumn DataField="TransactionInvNum" HeaderText="Invoice" Visible="False" />
<asp:BoundColumn DataField="ForeignAmount" HeaderText="Amount" />
<asp:BoundColumn DataField="CurrencySymbol" HeaderText="Currency" />
<asp:TemplateColumn><ItemTemplate><asp:ImageButton ID="imgDeleteButton" runat="server" CommandName="Delete" AlternateText="Delete" /></ItemTemplate></asp:TemplateColumn>
</Columns>
</asp:DataGrid>
<asp:Panel ID="pnlChkApproved" runat="server"></asp:Panel>
<asp:CheckBox ID="chkApproved" runat="server" />
<asp:Panel ID="pnlEdit" runat="server"></asp:Panel>
<asp:Label ID="lblTEDate" runat="server" />
<asp:DropDownList ID="ddMonth2" runat="server" />
<asp:DropDownList ID="ddDay2" runat="server" />
<asp:DropDownList ID="ddYear2" runat="server" />
<img id="Img1" runat="server" />
<asp:LinkButton ID="lnkPreviousDay2" runat="server">Previous Day2</asp:LinkButton>
<asp:LinkButton ID="lnkToday2" runat="server">Today2</asp:LinkButton>
<asp:LinkButton ID="lnkNextDay2" runat="server">Next Day2</asp:LinkButton>
<asp:CheckBox ID="chkMatchByName" runat="server" />
<asp:Label ID="lblEmpProj2" runat="server" />
<asp:LinkButton ID="lnkEmpProj2Filters" runat="server">Emp Proj2 Filters</asp:LinkButton>
<asp:TextBox ID="txtEmpProj2" runat="server" />
<asp:Image ID="lstcmbEmp2" runat="server" />
<asp:Label ID="lblProjectName" runat="server" />
<asp:TextBox ID="txtProjectName" runat="server" />
<asp:Panel ID="pnlTB" runat="server"></asp:Panel>
<asp:Label ID="lblRows" runat="server" />
<asp:DropDownList ID="ddRows" runat="server" AutoPostBack="True" />
<asp:ImageButton ID="cmdHelp" runat="server" AlternateText="Help" />
<asp:LinkButton ID="lnkHelp" runat="server">Help</asp:LinkButton>
<asp:Label ID="lblBillableUnits" runat="server" />
<asp:Label ID="lblCaptionNonBillableUnits" runat="server" />
<asp:Label ID="lblNonBillableUnits" runat="server" />
<asp:Label ID="lblCaptionTotalCostAmount" runat="server" />
<asp:Label ID="lblTotalCostAmt" runat="server" />
<asp:Label ID="lblCaptionTotalUnits" runat="server" />
<asp:Label ID="lblTotalUnits" runat="server" />
<asp:Label ID="lblCaptionTotalBillableAmt" runat="server" />
<asp:Label ID="lblTotalBillableAmt" runat="server" />
<asp:Label ID="lblCaptionTotalNonBillableAmt" runat="server" />
<asp:Label ID="lblTotalNonBillableAmt" runat="server" />
<asp:CheckBox ID="chkFilters" runat="server" />
<asp:CheckBox ID="chkShowTotals" runat="server" />
<asp:CheckBox ID="chkShowControlUnits" runat="server" />
<asp:Panel ID="pnlSummary" runat="server"></asp:Panel>
<asp:Label ID="lblSummary" runat="server" />
<asp:LinkButton ID="lnkPrintEL1" runat="server">Print EL1</asp:LinkButton>
<asp:LinkButton ID="lnkPrintEL2" runat="server">Print EL2</asp:LinkButton>
<asp:LinkButton ID="lnkPrintEL3" runat="server">Print EL3</asp:LinkButton>
<asp:LinkButton ID="lnkPrintEL4" runat="server">Print EL4</asp:LinkButton>
<asp:LinkButton ID="lnkPrintEL5" runat="server">Print EL5</asp:LinkButton>
<asp:HiddenField ID="hdnIsLocked" runat="server" />
</form>
</body>
</html>
