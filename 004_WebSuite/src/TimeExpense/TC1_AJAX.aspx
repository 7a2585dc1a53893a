<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="TC1_AJAX.aspx.vb" Inherits="WebSuite.TC1_AJAX" %>
<html>
<head><title>Sheet View</title></head>
<body>
<form id="Form1" method="post" runat="server">
<asp:Panel ID="pnlTB" runat="server"></asp:Panel>
<asp:Label ID="lblRows" runat="server" />
<asp:ImageButton ID="cmdHelp" runat="server" />
<asp:LinkButton ID="lnkHelp" runat="server" />
<asp:HiddenField ID="txtDecPlaces" runat="server" />
<asp:HiddenField ID="HiddenField1" runat="server" />
<asp:Panel ID="pnlTotal" runat="server"></asp:Panel>
<asp:Label ID="lblBillableHours" runat="server" />
<asp:Label ID="lblNonBillableHours" runat="server" />
<asp:Label ID="lblBillablePercentage" runat="server" />
<asp:Label ID="lblTotHrs" runat="server" />
<asp:ImageButton ID="imgCloseShowTotalPanel" runat="server" />
<asp:HiddenField ID="currentDateString" runat="server" />
<asp:HiddenField ID="CallFromFrmList" runat="server" />
<asp:HiddenField ID="hidSelectedRow" runat="server" />
<asp:Panel ID="pnlSummary" runat="server"></asp:Panel>
<asp:Label ID="lblSummary" runat="server" />
<asp:LinkButton ID="lnkAttachFiles" runat="server" />
<asp:ImageButton ID="cmdPaste" runat="server" />
<asp:LinkButton ID="LnkPaste" runat="server" />
<asp:ImageButton ID="cmdPasteSpecial" runat="server" />
<asp:LinkButton ID="LnkPasteSpecial" runat="server" />
<asp:ImageButton ID="cmdPrint" runat="server" />
<asp:LinkButton ID="lnkPrint" runat="server" />
<asp:ImageButton ID="cmdDelete" runat="server" />
<asp:LinkButton ID="lnkDelete" runat="server" />
<asp:ImageButton ID="cmdFind" runat="server" />
<asp:LinkButton ID="lnkFind" runat="server" />
<asp:ImageButton ID="cmdSubmit" runat="server" />
<asp:LinkButton ID="lnkSubmit" runat="server" />
<asp:ImageButton ID="cmdUpdate" runat="server" />
<asp:LinkButton ID="lnkUpdate" runat="server" />
<asp:ImageButton ID="cmdSave" runat="server" />
<asp:LinkButton ID="lnkSave" runat="server" />
<asp:ImageButton ID="cmdNew" runat="server" />
<asp:LinkButton ID="lnkNew" runat="server" />
<asp:ImageButton ID="cmdClose" runat="server" />
<asp:LinkButton ID="lnkClose" runat="server" />
<asp:ImageButton ID="cmdCancelAll" runat="server" />
<asp:LinkButton ID="lnkCancelAll" runat="server" />
<asp:CheckBox ID="chkFilters" runat="server" />
<asp:CheckBox ID="chkSetStartTime" runat="server" />
<asp:CheckBox ID="chkShowTotals" runat="server" />
<asp:CheckBox ID="chkShowControlHours" runat="server" />
<asp:LinkButton ID="lnkPrintSV1" runat="server" />
<asp:LinkButton ID="lnkPrintSV2" runat="server" />
<asp:LinkButton ID="lnkPrintSV3" runat="server" />
<asp:LinkButton ID="lnkPrintSV4" runat="server" />
<asp:LinkButton ID="lnkPrintSV5" runat="server" />
<asp:LinkButton ID="lnkPrintSV6" runat="server" />
<asp:LinkButton ID="lnkPrintSV7" runat="server" />
<asp:LinkButton ID="lnkPrintSV8" runat="server" />
<asp:LinkButton ID="lnkPrintSV9" runat="server" />
<asp:LinkButton ID="lnkPrintSV10" runat="server" />
<asp:DataGrid ID="gridTE" runat="server" AutoGenerateColumns="False" AllowPaging="True" AllowSorting="True">
<Columns>
<asp:ButtonColumn CommandName="Select" Text="Edit" />
<asp:TemplateColumn><ItemTemplate> <asp:CheckBox ID="chkSelected" runat="server" /></ItemTemplate></asp:TemplateColumn>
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
<asp:TemplateColumn><ItemTemplate><asp:Image ID="imgVendorBill" runat="server" /></ItemTemplate></asp:TemplateColumn>
<asp:BoundColumn DataField="CreatedOn" HeaderText="Created" />
<asp:BoundColumn DataField="TransactionInvNum" HeaderText="Invoice" Visible="False" />
</Columns>
</asp:DataGrid>
<div id="txtMsg" runat="server"></div>
<asp:Panel ID="pnlSelection" runat="server"></asp:Panel>
<asp:LinkButton ID="lnkToday" runat="server" />
<asp:Label ID="lblPeriod" runat="server" />
<asp:Label ID="lblPeriodIncl" runat="server" />
<asp:ImageButton ID="cmdRefresh" runat="server" />
<asp:DropDownList ID="cmbPeriod" runat="server"><asp:ListItem>Day</asp:ListItem><asp:ListItem Selected="True">Week</asp:ListItem><asp:ListItem>Bi-Weekly</asp:ListItem><asp:ListItem>Semi-Monthly</asp:ListItem><asp:ListItem>Month</asp:ListItem><asp:ListItem>Year</asp:ListItem><asp:ListItem>All</asp:ListItem></asp:DropDownList>
<asp:DropDownList ID="ddMonth" runat="server" />
<asp:DropDownList ID="ddDay" runat="server" />
<asp:DropDownList ID="ddYear" runat="server" />
<asp:LinkButton ID="lnkRefresh" runat="server" />
<asp:LinkButton ID="lnkNextDay" runat="server" />
<asp:LinkButton ID="lnkPreviousDay" runat="server" />
<asp:DropDownList ID="ddApplyFilters" runat="server"><asp:ListItem Value="All">Show All</asp:ListItem><asp:ListItem>Submitted</asp:ListItem><asp:ListItem>Un-Submitted</asp:ListItem><asp:ListItem>Approved</asp:ListItem><asp:ListItem>Un-Approved</asp:ListItem><asp:ListItem>Rejected</asp:ListItem></asp:DropDownList>
<asp:Label ID="Label4" runat="server" />
<asp:Panel ID="pnlEdit" runat="server"></asp:Panel>
<asp:Panel ID="pnlMain" runat="server"></asp:Panel>
<asp:TextBox ID="txtActivity" runat="server" />
<asp:TextBox ID="txtEmpProj2" runat="server" />
<asp:Label ID="Label2" runat="server" />
<asp:DropDownList ID="ddStartTime" runat="server" />
<asp:LinkButton ID="lnkNextDay2" runat="server" />
<asp:DropDownList ID="ddRows" runat="server" AutoPostBack="True"><asp:ListItem>10</asp:ListItem><asp:ListItem Selected="True">25</asp:ListItem><asp:ListItem>50</asp:ListItem><asp:ListItem>100</asp:ListItem></asp:DropDownList>
<asp:ImageButton ID="cmdWorkFlow" runat="server" />
<asp:LinkButton ID="lnkWorkFlow" runat="server" />
<asp:ImageButton ID="cmdAttachFiles" runat="server" />
<asp:Image ID="ImgCover" runat="server" />
<asp:HiddenField ID="txtBufferState" runat="server" />
<asp:HiddenField ID="hdnIsLocked" runat="server" />
<asp:LinkButton ID="lnkToday2" runat="server" />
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
<asp:LinkButton ID="lnkEmpProj2Filters" runat="server" />
<asp:Label ID="Label1" runat="server" />
<asp:DropDownList ID="ddStopTime" runat="server" />
<asp:LinkButton ID="lnkPreviousDay2" runat="server" />
<asp:DropDownList ID="ddMonth2" runat="server" />
<asp:LinkButton ID="lnkActivityFilters" runat="server" />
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
<asp:LinkButton ID="LnkEmpProjFilters" runat="server" />
<asp:TextBox ID="txtEmpProj" runat="server" />
<asp:Image ID="lstcmbEmp1" runat="server" />
<asp:ImageButton ID="cmdPrevious" runat="server" />
<asp:LinkButton ID="lnkPrevious" runat="server" />
<asp:ImageButton ID="cmdNext" runat="server" />
<asp:LinkButton ID="lnkNext" runat="server" />
<asp:Label ID="lblCompany" runat="server" />
<asp:TextBox ID="txtTEID" runat="server" />
</form>
</body>
</html>
