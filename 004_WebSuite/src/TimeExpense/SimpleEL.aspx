<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="TimeExpense_SimpleEL.aspx.vb" Inherits="WebSuite.TimeExpense_SimpleEL" %>
<html>
<head>
    <script src="../INC/clientScripts.js" type="text/javascript"></script>
    <script src="../includes/help.js" type="text/javascript"></script>
    <script src="../includes/ServerEventHA.js" type="text/javascript"></script>
    <script src="../Shared/CustomDateValidation.js" type="text/javascript"></script><title>Simple Expense Log</title></head>
<body>
<form id="form1" method="post" runat="server">
<asp:TextBox ID="txtMsg" runat="server" />
<asp:Panel ID="pnlTB" runat="server"></asp:Panel>
<asp:ImageButton ID="cmdHelp" runat="server" AlternateText="Help" />
<asp:LinkButton ID="lnkHelp" runat="server">Help</asp:LinkButton>
<asp:ImageButton ID="cmdWorkFlow" runat="server" AlternateText="Work Flow" />
<asp:LinkButton ID="lnkWorkFlow" runat="server">Work Flow</asp:LinkButton>
<asp:ImageButton ID="cmdAttachFiles" runat="server" AlternateText="Attach Files" />
<asp:LinkButton ID="lnkAttachFiles" runat="server">Attach Files</asp:LinkButton>
<asp:ImageButton ID="cmdPrint" runat="server" AlternateText="Print" />
<asp:LinkButton ID="lnkPrint" runat="server">Print</asp:LinkButton>
<div id="pnlOptions" runat="server"></div>
<asp:CheckBox ID="chkShowMemo" runat="server" />
<asp:CheckBox ID="chkShowTotals" runat="server" />
<asp:CheckBox ID="chkShowControlUnits" runat="server" />
<asp:LinkButton ID="lnkClearBlankRows" runat="server">Clear Blank Rows</asp:LinkButton>
<asp:ImageButton ID="cmdSubmit" runat="server" AlternateText="Submit" />
<asp:LinkButton ID="lnkSubmit" runat="server">Submit</asp:LinkButton>
<asp:ImageButton ID="cmdNew" runat="server" AlternateText="New" />
<asp:LinkButton ID="lnkNew" runat="server">New</asp:LinkButton>
<asp:ImageButton ID="cmdSave" runat="server" AlternateText="Save" />
<asp:LinkButton ID="lnkSave" runat="server">Save</asp:LinkButton>
<asp:ImageButton ID="cmdClose" runat="server" AlternateText="Close" />
<asp:LinkButton ID="lnkClose" runat="server">Close</asp:LinkButton>
<asp:ImageButton ID="cmdPrevious" runat="server" AlternateText="Previous" />
<asp:LinkButton ID="lnkPrevious" runat="server">Previous</asp:LinkButton>
<asp:ImageButton ID="cmdNext" runat="server" AlternateText="Next" />
<asp:CheckBox ID="chkFilters" runat="server" />
<asp:CheckBox ID="chkMemoOnJournal" runat="server" />
<asp:CheckBox ID="chkMemoOnInvoice" runat="server" />
<asp:CheckBox ID="chkMatchByName" runat="server" />
<asp:CheckBox ID="chkShowWeekends" runat="server" />
<asp:LinkButton ID="lnkNext" runat="server">Next</asp:LinkButton>
<asp:Panel ID="pnlSelection" runat="server"></asp:Panel>
<asp:Label ID="lblViewBy" runat="server" />
<asp:DropDownList ID="cmbViewBy" runat="server" AutoPostBack="True"><asp:ListItem>Employee</asp:ListItem><asp:ListItem>Vendor</asp:ListItem></asp:DropDownList>
<asp:Label ID="lblEmpProj" runat="server" />
<asp:TextBox ID="txtEmpProj" runat="server" />
<asp:Image ID="lstcmbEmp1" runat="server" />
<asp:LinkButton ID="LnkEmpProjFilters" runat="server">Emp Proj Filters</asp:LinkButton>
<asp:Label ID="lblPeriodIncl" runat="server" />
<asp:LinkButton ID="lnkPreviousDay" runat="server">Previous Day</asp:LinkButton>
<asp:LinkButton ID="lnkNextDay" runat="server">Next Day</asp:LinkButton>
<asp:LinkButton ID="lnkToday" runat="server">Today</asp:LinkButton>
<asp:DropDownList ID="ddMonth" runat="server" />
<asp:DropDownList ID="ddDay" runat="server" />
<asp:DropDownList ID="ddYear" runat="server" />
<asp:Calendar ID="Calendar1" runat="server" />
<asp:RadioButton ID="optAmount" runat="server" GroupName="EntryMode" Text="Amount" />
<asp:RadioButton ID="optUnits" runat="server" GroupName="EntryMode" Text="Units" Checked="True" />
<asp:ImageButton ID="cmdRefresh" runat="server" AlternateText="Refresh" />
<asp:LinkButton ID="lnkRefresh" runat="server">Refresh</asp:LinkButton>
<asp:Label ID="lblMoreFilters" runat="server" />
<asp:DropDownList ID="ddApplyFilters" runat="server"><asp:ListItem Value="All">Show All</asp:ListItem><asp:ListItem>Submitted</asp:ListItem><asp:ListItem>Un-Submitted</asp:ListItem><asp:ListItem>Approved</asp:ListItem><asp:ListItem>Un-Approved</asp:ListItem><asp:ListItem>Rejected</asp:ListItem></asp:DropDownList>
<asp:GridView ID="gridELSimple" runat="server" AutoGenerateColumns="False" ShowFooter="True">
<Columns>
<asp:TemplateField HeaderText="ProjectID"><ItemTemplate> <asp:TextBox ID="txtProjectID" runat="server" Text='<%# Eval("ProjectID") %>' /></ItemTemplate></asp:TemplateField>
<asp:TemplateField HeaderText="ProjectName"><ItemTemplate> <asp:TextBox ID="txtProjectName" runat="server" Text='<%# Eval("ProjectName") %>' /></ItemTemplate></asp:TemplateField>
<asp:TemplateField HeaderText="ExpID"><ItemTemplate> <asp:TextBox ID="txtExpID" runat="server" Text='<%# Eval("ExpID") %>' /></ItemTemplate></asp:TemplateField>
<asp:TemplateField HeaderText="ELDescription"><ItemTemplate> <asp:TextBox ID="txtELDescription" runat="server" Text='<%# Eval("ELDescription") %>' /></ItemTemplate></asp:TemplateField>
<asp:TemplateField><ItemTemplate> <asp:TextBox ID="H0" runat="server" Text='<%# Eval("H0") %>' /><asp:TextBox ID="ELID0" runat="server" Text='<%# Eval("ELID0") %>' style="display:none" /><asp:TextBox ID="ELMemo0" runat="server" Text='<%# Eval("ELMemo0") %>' style="display:none" /><asp:HiddenField ID="hdnELMoreOptions0" runat="server" Value='<%# Eval("ELMoreOptions0") %>' /></ItemTemplate></asp:TemplateField>
<asp:TemplateField><ItemTemplate> <asp:TextBox ID="A0" runat="server" Text='<%# Eval("A0") %>' /></ItemTemplate></asp:TemplateField>
<asp:TemplateField><ItemTemplate> <asp:TextBox ID="H1" runat="server" Text='<%# Eval("H1") %>' /><asp:TextBox ID="ELID1" runat="server" Text='<%# Eval("ELID1") %>' style="display:none" /><asp:TextBox ID="ELMemo1" runat="server" Text='<%# Eval("ELMemo1") %>' style="display:none" /><asp:HiddenField ID="hdnELMoreOptions1" runat="server" Value='<%# Eval("ELMoreOptions1") %>' /></ItemTemplate></asp:TemplateField>
<asp:TemplateField><ItemTemplate> <asp:TextBox ID="A1" runat="server" Text='<%# Eval("A1") %>' /></ItemTemplate></asp:TemplateField>
<asp:TemplateField><ItemTemplate> <asp:TextBox ID="H2" runat="server" Text='<%# Eval("H2") %>' /><asp:TextBox ID="ELID2" runat="server" Text='<%# Eval("ELID2") %>' style="display:none" /><asp:TextBox ID="ELMemo2" runat="server" Text='<%# Eval("ELMemo2") %>' style="display:none" /><asp:HiddenField ID="hdnELMoreOptions2" runat="server" Value='<%# Eval("ELMoreOptions2") %>' /></ItemTemplate></asp:TemplateField>
<asp:TemplateField><ItemTemplate> <asp:TextBox ID="A2" runat="server" Text='<%# Eval("A2") %>' /></ItemTemplate></asp:TemplateField>
<asp:TemplateField><ItemTemplate> <asp:TextBox ID="H3" runat="server" Text='<%# Eval("H3") %>' /><asp:TextBox ID="ELID3" runat="server" Text='<%# Eval("ELID3") %>' style="display:none" /><asp:TextBox ID="ELMemo3" runat="server" Text='<%# Eval("ELMemo3") %>' style="display:none" /><asp:HiddenField ID="hdnELMoreOptions3" runat="server" Value='<%# Eval("ELMoreOptions3") %>' /></ItemTemplate></asp:TemplateField>
<asp:TemplateField><ItemTemplate> <asp:TextBox ID="A3" runat="server" Text='<%# Eval("A3") %>' /></ItemTemplate></asp:TemplateField>
<asp:TemplateField><ItemTemplate> <asp:TextBox ID="H4" runat="server" Text='<%# Eval("H4") %>' /><asp:TextBox ID="ELID4" runat="server" Text='<%# Eval("ELID4") %>' style="display:none" /><asp:TextBox ID="ELMemo4" runat="server" Text='<%# Eval("ELMemo4") %>' style="display:none" /><asp:HiddenField ID="hdnELMoreOptions4" runat="server" Value='<%# Eval("ELMoreOptions4") %>' /></ItemTemplate></asp:TemplateField>
<asp:TemplateField><ItemTemplate> <asp:TextBox ID="A4" runat="server" Text='<%# Eval("A4") %>' /></ItemTemplate></asp:TemplateField>
<asp:TemplateField><ItemTemplate> <asp:TextBox ID="H5" runat="server" Text='<%# Eval("H5") %>' /><asp:TextBox ID="ELID5" runat="server" Text='<%# Eval("ELID5") %>' style="display:none" /><asp:TextBox ID="ELMemo5" runat="server" Text='<%# Eval("ELMemo5") %>' style="display:none" /><asp:HiddenField ID="hdnELMoreOptions5" runat="server" Value='<%# Eval("ELMoreOptions5") %>' /></ItemTemplate></asp:TemplateField>
<asp:TemplateField><ItemTemplate> <asp:TextBox ID="A5" runat="server" Text='<%# Eval("A5") %>' /></ItemTemplate></asp:TemplateField>
<asp:TemplateField><ItemTemplate> <asp:TextBox ID="H6" runat="server" Text='<%# Eval("H6") %>' /><asp:TextBox ID="ELID6" runat="server" Text='<%# Eval("ELID6") %>' style="display:none" /><asp:TextBox ID="ELMemo6" runat="server" Text='<%# Eval("ELMemo6") %>' style="display:none" /><asp:HiddenField ID="hdnELMoreOptions6" runat="server" Value='<%# Eval("ELMoreOptions6") %>' /></ItemTemplate></asp:TemplateField>
<asp:TemplateField><ItemTemplate> <asp:TextBox ID="A6" runat="server" Text='<%# Eval("A6") %>' /></ItemTemplate></asp:TemplateField>
<asp:TemplateField HeaderText="RowTotal"><ItemTemplate> <asp:Label ID="RowTotal" runat="server" Text='<%# Eval("RowTotal") %>' /></ItemTemplate></asp:TemplateField>
<asp:TemplateField HeaderText="RowTotalCost"><ItemTemplate> <asp:Label ID="RowTotalCost" runat="server" Text='<%# Eval("RowTotalCost") %>' /></ItemTemplate></asp:TemplateField>
</Columns>
</asp:GridView>
<asp:Image ID="lstProject" runat="server" />
<asp:Image ID="lstExpense" runat="server" />
<asp:TextBox ID="txtMemo" runat="server" />
<asp:CheckBox ID="chkSELShowMore" runat="server" />
<asp:CheckBox ID="chkBillable" runat="server" />
<asp:CheckBox ID="chkApproved" runat="server" />
<asp:CheckBox ID="chkBillStatus" runat="server" />
<asp:CheckBox ID="chkReimb" runat="server" />
<asp:CheckBox ID="chkPaid" runat="server" />
<asp:CheckBox ID="chkELXtra" runat="server" />
<asp:CheckBox ID="chkCostIncludesPurchaseTax" runat="server" />
<asp:HiddenField ID="txtDecPlaces" runat="server" />
<asp:HiddenField ID="txtHiddenIsDirty" runat="server" />
<asp:HiddenField ID="txtShowAmount" runat="server" />
<asp:HiddenField ID="txtBufferState" runat="server" />
<asp:HiddenField ID="HiddenF1" runat="server" />
<asp:Panel ID="pnlSummary" runat="server"></asp:Panel>
<asp:Label ID="lblSummary" runat="server" />
<asp:Panel ID="pnlTotal" runat="server"></asp:Panel>
<asp:ImageButton ID="imgCloseShowTotalPanel" runat="server" AlternateText="img Close Show Total Panel" />
<asp:Label ID="lblTotalBillablePerc" runat="server" />
<asp:Label ID="lblCaptionBillableUnits" runat="server" />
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
<asp:LinkButton ID="lnkPrintEL1" runat="server">Print EL1</asp:LinkButton>
<asp:LinkButton ID="lnkPrintEL2" runat="server">Print EL2</asp:LinkButton>
<asp:LinkButton ID="lnkPrintEL3" runat="server">Print EL3</asp:LinkButton>
<asp:LinkButton ID="lnkPrintEL4" runat="server">Print EL4</asp:LinkButton>
<asp:LinkButton ID="lnkPrintEL5" runat="server">Print EL5</asp:LinkButton>
<asp:HiddenField ID="CallFromFrmList" runat="server" />
<asp:HiddenField ID="hdnSELOPtionalPanelSecurity" runat="server" />
<asp:HiddenField ID="hdnCostIncludesPurchaseTax" runat="server" Value="False" />
</form>
</body>
</html>
