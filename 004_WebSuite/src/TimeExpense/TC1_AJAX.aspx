<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="TC1_AJAX.aspx.vb" Inherits="WebSuite.TC1_AJAX" %>
<html>
<head>
    <script src="../Shared/jquery-1.8.3.js" type="text/javascript"></script>
    <script src="../INC/clientScripts.js" type="text/javascript"></script>
    <script src="../includes/help.js" type="text/javascript"></script>
    <script src="../includes/ServerEventHA.js" type="text/javascript"></script>
    <script src="../Shared/CustomDateValidation.js" type="text/javascript"></script>
    <script src="../Shared/calendarDateInput_V3_2009.js" type="text/javascript"></script><title>Sheet View</title>
</head>
<body>
<form id="Form1" method="post" runat="server">
<asp:Panel ID="pnlTB" runat="server"></asp:Panel>
<asp:Label ID="lblRows" runat="server" />
<asp:ImageButton ID="cmdHelp" runat="server" AlternateText="Help" />
<asp:LinkButton ID="lnkHelp" runat="server">Help</asp:LinkButton>
<asp:HiddenField ID="txtDecPlaces" runat="server" />
<asp:HiddenField ID="HiddenField1" runat="server" />
<asp:Panel ID="pnlTotal" runat="server"></asp:Panel>
<asp:Label ID="lblBillableHours" runat="server" />
<asp:Label ID="lblNonBillableHours" runat="server" />
<asp:Label ID="lblBillablePercentage" runat="server" />
<asp:Label ID="lblTotHrs" runat="server" />
<asp:ImageButton ID="imgCloseShowTotalPanel" runat="server" AlternateText="img Close Show Total Panel" />
<asp:HiddenField ID="currentDateString" runat="server" />
<asp:HiddenField ID="CallFromFrmList" runat="server" />
<asp:HiddenField ID="hidSelectedRow" runat="server" />
<asp:Panel ID="pnlSummary" runat="server"></asp:Panel>
<asp:Label ID="lblSummary" runat="server" />
<asp:LinkButton ID="lnkAttachFiles" runat="server">Attach Files</asp:LinkButton>
<asp:ImageButton ID="cmdPaste" runat="server" AlternateText="Paste" />
<asp:LinkButton ID="LnkPaste" runat="server">Copy</asp:LinkButton>
<asp:ImageButton ID="cmdPasteSpecial" runat="server" AlternateText="Paste Special" />
<asp:LinkButton ID="LnkPasteSpecial" runat="server">Paste Special</asp:LinkButton>
<asp:ImageButton ID="cmdPrint" runat="server" AlternateText="Print" />
<asp:LinkButton ID="lnkPrint" runat="server">Print</asp:LinkButton>
<asp:ImageButton ID="cmdDelete" runat="server" AlternateText="Delete" />
<asp:LinkButton ID="lnkDelete" runat="server">Delete</asp:LinkButton>
<asp:ImageButton ID="cmdFind" runat="server" AlternateText="Find" />
<asp:LinkButton ID="lnkFind" runat="server">Find</asp:LinkButton>
<asp:ImageButton ID="cmdSubmit" runat="server" AlternateText="Submit" />
<asp:LinkButton ID="lnkSubmit" runat="server">Submit</asp:LinkButton>
<asp:ImageButton ID="cmdUpdate" runat="server" AlternateText="Update" />
<asp:LinkButton ID="lnkUpdate" runat="server">Update</asp:LinkButton>
<asp:ImageButton ID="cmdSave" runat="server" AlternateText="Save" />
<asp:LinkButton ID="lnkSave" runat="server">Save</asp:LinkButton>
<asp:ImageButton ID="cmdNew" runat="server" AlternateText="New" />
<asp:LinkButton ID="lnkNew" runat="server">New</asp:LinkButton>
<asp:ImageButton ID="cmdClose" runat="server" AlternateText="Close" />
<asp:LinkButton ID="lnkClose" runat="server">Close</asp:LinkButton>
<asp:ImageButton ID="cmdCancelAll" runat="server" AlternateText="Cancel All" />
<asp:LinkButton ID="lnkCancelAll" runat="server">Cancel All</asp:LinkButton>
<asp:CheckBox ID="chkFilters" runat="server" />
<asp:CheckBox ID="chkSetStartTime" runat="server" />
<asp:CheckBox ID="chkShowTotals" runat="server" />
<asp:CheckBox ID="chkShowControlHours" runat="server" />
<asp:LinkButton ID="lnkPrintSV1" runat="server">Print SV1</asp:LinkButton>
<asp:LinkButton ID="lnkPrintSV2" runat="server">Print SV2</asp:LinkButton>
<asp:LinkButton ID="lnkPrintSV3" runat="server">Print SV3</asp:LinkButton>
<asp:LinkButton ID="lnkPrintSV4" runat="server">Print SV4</asp:LinkButton>
<asp:LinkButton ID="lnkPrintSV5" runat="server">Print SV5</asp:LinkButton>
<asp:LinkButton ID="lnkPrintSV6" runat="server">Print SV6</asp:LinkButton>
<asp:LinkButton ID="lnkPrintSV7" runat="server">Print SV7</asp:LinkButton>
<asp:LinkButton ID="lnkPrintSV8" runat="server">Print SV8</asp:LinkButton>
<asp:LinkButton ID="lnkPrintSV9" runat="server">Print SV9</asp:LinkButton>
<asp:LinkButton ID="lnkPrintSV10" runat="server">Print SV10</asp:LinkButton>
<asp:DataGrid ID="gridTE" runat="server" AutoGenerateColumns="False" AllowPaging="True" AllowSorting="True">
<Columns>
<asp:ButtonColumn CommandName="Select" Text="Edit" />
<asp:TemplateColumn><HeaderTemplate><asp:CheckBox ID="chkSelectHeader" runat="server" /></HeaderTemplate><ItemTemplate> <asp:CheckBox ID="chkSelected" runat="server" /></ItemTemplate></asp:TemplateColumn>
<asp:BoundColumn DataField="TEID" HeaderText="TEID" />
<asp:BoundColumn DataField="TEDate" HeaderText="Date" SortExpression="TEDate" DataFormatString="{0:d}" />
<asp:BoundColumn DataField="EmployeeID" HeaderText="Employee" SortExpression="EmployeeID" />
<asp:BoundColumn DataField="ProjectID" HeaderText="Project" SortExpression="ProjectID" />
<asp:BoundColumn DataField="ActivityID" HeaderText="Activity" SortExpression="ActivityID" />
<asp:BoundColumn DataField="aHours" HeaderText="Actual Hours" />
<asp:BoundColumn DataField="TEHours" HeaderText="Billable Hours" />
<asp:BoundColumn DataField="TEDescription" HeaderText="Description" />
<asp:BoundColumn DataField="ProjectName" HeaderText="Name" />
<asp:BoundColumn DataField="TEBill" HeaderText="Billable" />
<asp:BoundColumn DataField="TEPosted" HeaderText="Posted" />
<asp:BoundColumn DataField="TEBillStatus" HeaderText="Status" />
<asp:BoundColumn DataField="TEMemoExists" HeaderText="Memo" />
<asp:BoundColumn DataField="VendorBillID" HeaderText="Vendor Bill" Visible="False" />
<asp:BoundColumn DataField="CreatedOn" HeaderText="Created" />
<asp:BoundColumn DataField="TransactionInvNum" HeaderText="Invoice" Visible="False" />
<asp:TemplateColumn><ItemTemplate><asp:Image ID="imgVendorBill" runat="server" /></ItemTemplate></asp:TemplateColumn>
<asp:TemplateColumn><ItemTemplate><asp:ImageButton ID="imgDeleteButton" runat="server" CommandName="Delete" AlternateText="Delete" /></ItemTemplate></asp:TemplateColumn>
</Columns>
</asp:DataGrid>
<div id="txtMsg" runat="server"></div>
<asp:Panel ID="pnlSelection" runat="server"></asp:Panel>
<asp:LinkButton ID="lnkToday" runat="server">Today</asp:LinkButton>
<asp:Label ID="lblPeriod" runat="server" />
<asp:Label ID="lblPeriodIncl" runat="server" />
<asp:ImageButton ID="cmdRefresh" runat="server" AlternateText="Refresh" />
<asp:DropDownList ID="cmbPeriod" runat="server"><asp:ListItem>Day</asp:ListItem><asp:ListItem Selected="True">Week</asp:ListItem><asp:ListItem>Bi-Weekly</asp:ListItem><asp:ListItem>Semi-Monthly</asp:ListItem><asp:ListItem>Month</asp:ListItem><asp:ListItem>Year</asp:ListItem><asp:ListItem>All</asp:ListItem></asp:DropDownList>
<asp:DropDownList ID="ddMonth" runat="server" />
<asp:DropDownList ID="ddDay" runat="server" />
<asp:DropDownList ID="ddYear" runat="server" />
<asp:LinkButton ID="lnkRefresh" runat="server">Refresh</asp:LinkButton>
<asp:LinkButton ID="lnkNextDay" runat="server">Next Day</asp:LinkButton>
<asp:LinkButton ID="lnkPreviousDay" runat="server">Previous Day</asp:LinkButton>
<asp:DropDownList ID="ddApplyFilters" runat="server"><asp:ListItem Value="All">Show All</asp:ListItem><asp:ListItem>Submitted</asp:ListItem><asp:ListItem>Un-Submitted</asp:ListItem><asp:ListItem>Approved</asp:ListItem><asp:ListItem>Un-Approved</asp:ListItem><asp:ListItem>Rejected</asp:ListItem></asp:DropDownList>
<asp:Label ID="Label4" runat="server" />
<asp:Panel ID="pnlEdit" runat="server"></asp:Panel>
<asp:Panel ID="pnlMain" runat="server"></asp:Panel>
<asp:TextBox ID="txtActivity" runat="server" />
<asp:TextBox ID="txtEmpProj2" runat="server" />
<asp:Label ID="Label2" runat="server" />
<asp:DropDownList ID="ddStartTime" runat="server" />
<asp:LinkButton ID="lnkNextDay2" runat="server">Next Day2</asp:LinkButton>
<asp:DropDownList ID="ddRows" runat="server" AutoPostBack="True"><asp:ListItem>10</asp:ListItem><asp:ListItem Selected="True">25</asp:ListItem><asp:ListItem>50</asp:ListItem><asp:ListItem>100</asp:ListItem></asp:DropDownList>
<asp:ImageButton ID="cmdWorkFlow" runat="server" AlternateText="Work Flow" />
<asp:LinkButton ID="lnkWorkFlow" runat="server">Work Flow</asp:LinkButton>
<asp:ImageButton ID="cmdAttachFiles" runat="server" AlternateText="Attach Files" />
<asp:Image ID="ImgCover" runat="server" />
<asp:HiddenField ID="txtBufferState" runat="server" />
<asp:HiddenField ID="hdnIsLocked" runat="server" />
<asp:LinkButton ID="lnkToday2" runat="server">Today2</asp:LinkButton>
<asp:CheckBox ID="chkSubmit" runat="server" />
<asp:DropDownList ID="ddYear2" runat="server" />
<asp:DropDownList ID="ddDay2" runat="server" />
<asp:Label ID="lblTEDate" runat="server" />
<asp:Label ID="lblEmpProj2" runat="server" />
<asp:Label ID="lblActivityID" runat="server" />
<asp:Label ID="lblTEDescription" runat="server" />
<asp:TextBox ID="txtTEDescription" runat="server" />
<asp:Label ID="lblClassification" runat="server" />
<asp:TextBox ID="txtClassification" runat="server" />
<asp:Image ID="lstClassification" runat="server" />
<asp:Label ID="lblaHours" runat="server" />
<asp:Label ID="lblTEHours" runat="server" />
<asp:Label ID="lblTECostRate" runat="server" />
<asp:Label ID="lblTEBillRate" runat="server" />
<asp:Label ID="lblTETax1" runat="server" />
<asp:Label ID="lblTETax2" runat="server" />
<asp:Label ID="lblTETax3" runat="server" />
<asp:Label ID="lblProjectName" runat="server" />
<asp:TextBox ID="txtaHours" runat="server" />
<asp:TextBox ID="txtTEHours" runat="server" />
<asp:TextBox ID="txtTECostRate" runat="server" />
<asp:TextBox ID="txtTEBillRate" runat="server" />
<asp:TextBox ID="txtTETax1" runat="server" />
<asp:TextBox ID="txtTETax2" runat="server" />
<asp:TextBox ID="txtTETax3" runat="server" />
<asp:TextBox ID="txtProjectName" runat="server" />
<asp:CheckBox ID="chkBillable" runat="server" />
<asp:CheckBox ID="chkOT" runat="server" />
<asp:CheckBox ID="chkXtra" runat="server" />
<asp:CheckBox ID="chkComp" runat="server" />
<asp:CheckBox ID="chkBillStatus" runat="server" />
<asp:TextBox ID="txtTEMemo" runat="server" />
<asp:LinkButton ID="lnkEmpProj2Filters" runat="server">Emp Proj2 Filters</asp:LinkButton>
<asp:Label ID="Label1" runat="server" />
<asp:DropDownList ID="ddStopTime" runat="server" />
<asp:LinkButton ID="lnkPreviousDay2" runat="server">Previous Day2</asp:LinkButton>
<asp:DropDownList ID="ddMonth2" runat="server" />
<asp:LinkButton ID="lnkActivityFilters" runat="server">Activity Filters</asp:LinkButton>
<asp:Label ID="Label3" runat="server" />
<asp:Label ID="lblOther1" runat="server" />
<asp:Label ID="lblVB" runat="server" />
<asp:TextBox ID="txtOther1" runat="server" style="position:absolute;top:425px;left:120px;width:150px;" />
<asp:Label ID="lblOther2" runat="server" />
<asp:TextBox ID="txtOther2" runat="server" style="position:absolute;top:450px;left:120px;width:150px;" />
<asp:Label ID="lblOther3" runat="server" />
<asp:TextBox ID="txtOther3" runat="server" style="position:absolute;top:475px;left:120px;width:150px;" />
<asp:CheckBox ID="chkFlag1" runat="server" />
<asp:CheckBox ID="chkFlag2" runat="server" />
<asp:CheckBox ID="chkFlag3" runat="server" />
<asp:CheckBox ID="chkMatchByName" runat="server" />
<asp:Image ID="lstcmbEmp2" runat="server" />
<asp:Image ID="lstActivity" runat="server" />
<img id="Img1" runat="server" />
<asp:Image ID="imgVB" runat="server" />
<asp:CheckBox ID="chkMemoOnInvoice" runat="server" />
<asp:CheckBox ID="chkMemoOnJournal" runat="server" />
<img id="memoTimeStamp" runat="server" />
<asp:Label ID="lblTEOther1" runat="server" />
<asp:TextBox ID="txtTEOther1" runat="server" />
<asp:TextBox ID="txtIncomeAccount" runat="server" />
<asp:TextBox ID="txtExpenseAccount" runat="server" />
<asp:Label ID="lblIncomeAcount" runat="server" />
<asp:Label ID="lblExpenseAccount" runat="server" />
<asp:Image ID="lstIncomeAccount" runat="server" />
<asp:Image ID="lstExpenseAccount" runat="server" />
<asp:CheckBox ID="chkApproved" runat="server" />
<asp:Panel ID="pnlViewBy" runat="server"></asp:Panel>
<asp:Label ID="lblViewBy" runat="server" />
<asp:DropDownList ID="cmbViewBy" runat="server" AutoPostBack="True"><asp:ListItem>Employee</asp:ListItem><asp:ListItem>Project</asp:ListItem><asp:ListItem>Vendor</asp:ListItem></asp:DropDownList>
<asp:Label ID="lblEmpProj" runat="server" />
<asp:LinkButton ID="LnkEmpProjFilters" runat="server">Emp Proj Filters</asp:LinkButton>
<asp:TextBox ID="txtEmpProj" runat="server" />
<asp:Image ID="lstcmbEmp1" runat="server" />
<asp:ImageButton ID="cmdPrevious" runat="server" AlternateText="Previous" />
<asp:LinkButton ID="lnkPrevious" runat="server">Previous</asp:LinkButton>
<asp:ImageButton ID="cmdNext" runat="server" AlternateText="Next" />
<asp:LinkButton ID="lnkNext" runat="server">Next</asp:LinkButton>
<asp:Label ID="lblCompany" runat="server" />
<asp:TextBox ID="txtTEID" runat="server" />
</form>
</body>
</html>
