<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="TimeExpense_SimpleTE.aspx.vb" Inherits="WebSuite.TimeExpense_SimpleTE" %>
<html>
<head>
    <script src="../INC/clientScripts.js" type="text/javascript"></script>
    <script src="../includes/help.js" type="text/javascript"></script>
    <script src="../includes/ServerEventHA.js" type="text/javascript"></script>
    <script src="../Shared/CustomDateValidation.js" type="text/javascript"></script><title>Simple Time Card</title></head>
<body>
<form id="form1" method="post" runat="server">
<asp:ImageButton ID="cmdPrint" runat="server" AlternateText="Print" />
<asp:CheckBox ID="chkFilters" runat="server" />
<asp:CheckBox ID="chkShowTotals" runat="server" />
<asp:DropDownList ID="cmbViewBy" runat="server" AutoPostBack="True"><asp:ListItem>Employee</asp:ListItem><asp:ListItem>Vendor</asp:ListItem></asp:DropDownList>
<asp:TextBox ID="txtMsg" runat="server" />
<asp:Panel ID="pnlTB" runat="server"></asp:Panel>
<asp:ImageButton ID="cmdHelp" runat="server" AlternateText="Help" />
<asp:LinkButton ID="lnkHelp" runat="server">Help</asp:LinkButton>
<asp:ImageButton ID="cmdAttachFiles" runat="server" AlternateText="Attach Files" />
<asp:LinkButton ID="lnkAttachFiles" runat="server">Attach Files</asp:LinkButton>
<asp:ImageButton ID="cmdWorkFlow" runat="server" AlternateText="Work Flow" />
<asp:LinkButton ID="lnkWorkFlow" runat="server">Work Flow</asp:LinkButton>
<asp:ImageButton ID="cmdCopy" runat="server" AlternateText="Copy" />
<asp:LinkButton ID="LnkCopy" runat="server">Copy</asp:LinkButton>
<asp:LinkButton ID="lnkPrint" runat="server">Print</asp:LinkButton>
<asp:CheckBox ID="chkMemoOnJournal" runat="server" />
<asp:CheckBox ID="chkMatchByName" runat="server" />
<asp:CheckBox ID="chkShowMemo" runat="server" />
<asp:CheckBox ID="chkSTCMoreOptions" runat="server" />
<asp:CheckBox ID="chkMemoOnInvoice" runat="server" />
<asp:CheckBox ID="chkShowControlHours" runat="server" />
<asp:CheckBox ID="chkShowWeekends" runat="server" />
<asp:LinkButton ID="lnkClearBlankRows" runat="server">Clear Blank Rows</asp:LinkButton>
<asp:ImageButton ID="cmdSubmit" runat="server" AlternateText="Submit" />
<asp:LinkButton ID="lnkSubmit" runat="server">Submit</asp:LinkButton>
<asp:ImageButton ID="cmdNew" runat="server" AlternateText="New" />
<asp:LinkButton ID="lnkNew" runat="server">New</asp:LinkButton>
<asp:ImageButton ID="cmdSave" runat="server" AlternateText="Save" />
<asp:LinkButton ID="lnkSave" runat="server">Save</asp:LinkButton>
<asp:ImageButton ID="cmdClose" runat="server" AlternateText="Close" />
<asp:LinkButton ID="lnkClose" runat="server">Close</asp:LinkButton>
<asp:Panel ID="pnlSelection" runat="server"></asp:Panel>
<asp:Label ID="lblViewBy" runat="server" />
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
<asp:DropDownList ID="ddApplyFilters" runat="server"><asp:ListItem Value="All">Show All</asp:ListItem><asp:ListItem>Submitted</asp:ListItem><asp:ListItem>Un-Submitted</asp:ListItem><asp:ListItem>Approved</asp:ListItem><asp:ListItem>Un-Approved</asp:ListItem><asp:ListItem>Rejected</asp:ListItem></asp:DropDownList>
<asp:Label ID="lblMoreFilters" runat="server" />
<asp:ImageButton ID="cmdPrevious" runat="server" AlternateText="Previous" />
<asp:LinkButton ID="lnkPrevious" runat="server">Previous</asp:LinkButton>
<asp:ImageButton ID="cmdNext" runat="server" AlternateText="Next" />
<asp:LinkButton ID="lnkNext" runat="server">Next</asp:LinkButton>
<asp:ImageButton ID="cmdRefresh" runat="server" AlternateText="Refresh" />
<asp:LinkButton ID="lnkRefresh" runat="server">Refresh</asp:LinkButton>
<asp:DropDownList ID="ddCopyPasteMonth" runat="server" />
<asp:DropDownList ID="ddCopyPasteDay" runat="server" />
<asp:DropDownList ID="ddCopyPasteYear" runat="server" />
<asp:LinkButton ID="lnkPasteWeekTimeEntries" runat="server">Paste Week Time Entries</asp:LinkButton>
<asp:LinkButton ID="lnkCancelCopy" runat="server">Cancel Copy</asp:LinkButton>
<asp:Label ID="lblCopyPaste" runat="server" />
<asp:GridView ID="gridTESimple" runat="server" AutoGenerateColumns="False" ShowFooter="True">
<Columns>
<asp:TemplateField HeaderText="ProjectID"><ItemTemplate> <asp:TextBox ID="txtProjectID" runat="server" Text='<%# Eval("ProjectID") %>' /></ItemTemplate></asp:TemplateField>
<asp:TemplateField HeaderText="ProjectName"><ItemTemplate> <asp:TextBox ID="txtProjectName" runat="server" Text='<%# Eval("ProjectName") %>' /></ItemTemplate></asp:TemplateField>
<asp:TemplateField HeaderText="ActivityID"><ItemTemplate> <asp:TextBox ID="txtActivityID" runat="server" Text='<%# Eval("ActivityID") %>' /></ItemTemplate></asp:TemplateField>
<asp:TemplateField HeaderText="TEDescription"><ItemTemplate> <asp:TextBox ID="txtTEDescription" runat="server" Text='<%# Eval("TEDescription") %>' /></ItemTemplate></asp:TemplateField>
<asp:TemplateField><ItemTemplate> <asp:TextBox ID="H0" runat="server" Text='<%# Eval("H0") %>' /><asp:TextBox ID="TEID0" runat="server" Text='<%# Eval("TEID0") %>' style="display:none" /><asp:TextBox ID="TEMemo0" runat="server" Text='<%# Eval("TEMemo0") %>' style="display:none" /><asp:HiddenField ID="hdnSTCMoreOptions0" runat="server" Value='<%# Eval("TEBill0") & "|" & Eval("TEOT0") & "|" & Eval("TEXtraWork0") & "|" & Eval("TEBillStatus0") & "|" & Eval("TEHours0") %>' /></ItemTemplate></asp:TemplateField>
<asp:TemplateField><ItemTemplate> <asp:TextBox ID="H1" runat="server" Text='<%# Eval("H1") %>' /><asp:TextBox ID="TEID1" runat="server" Text='<%# Eval("TEID1") %>' style="display:none" /><asp:TextBox ID="TEMemo1" runat="server" Text='<%# Eval("TEMemo1") %>' style="display:none" /><asp:HiddenField ID="hdnSTCMoreOptions1" runat="server" Value='<%# Eval("TEBill1") & "|" & Eval("TEOT1") & "|" & Eval("TEXtraWork1") & "|" & Eval("TEBillStatus1") & "|" & Eval("TEHours1") %>' /></ItemTemplate></asp:TemplateField>
<asp:TemplateField><ItemTemplate> <asp:TextBox ID="H2" runat="server" Text='<%# Eval("H2") %>' /><asp:TextBox ID="TEID2" runat="server" Text='<%# Eval("TEID2") %>' style="display:none" /><asp:TextBox ID="TEMemo2" runat="server" Text='<%# Eval("TEMemo2") %>' style="display:none" /><asp:HiddenField ID="hdnSTCMoreOptions2" runat="server" Value='<%# Eval("TEBill2") & "|" & Eval("TEOT2") & "|" & Eval("TEXtraWork2") & "|" & Eval("TEBillStatus2") & "|" & Eval("TEHours2") %>' /></ItemTemplate></asp:TemplateField>
<asp:TemplateField><ItemTemplate> <asp:TextBox ID="H3" runat="server" Text='<%# Eval("H3") %>' /><asp:TextBox ID="TEID3" runat="server" Text='<%# Eval("TEID3") %>' style="display:none" /><asp:TextBox ID="TEMemo3" runat="server" Text='<%# Eval("TEMemo3") %>' style="display:none" /><asp:HiddenField ID="hdnSTCMoreOptions3" runat="server" Value='<%# Eval("TEBill3") & "|" & Eval("TEOT3") & "|" & Eval("TEXtraWork3") & "|" & Eval("TEBillStatus3") & "|" & Eval("TEHours3") %>' /></ItemTemplate></asp:TemplateField>
<asp:TemplateField><ItemTemplate> <asp:TextBox ID="H4" runat="server" Text='<%# Eval("H4") %>' /><asp:TextBox ID="TEID4" runat="server" Text='<%# Eval("TEID4") %>' style="display:none" /><asp:TextBox ID="TEMemo4" runat="server" Text='<%# Eval("TEMemo4") %>' style="display:none" /><asp:HiddenField ID="hdnSTCMoreOptions4" runat="server" Value='<%# Eval("TEBill4") & "|" & Eval("TEOT4") & "|" & Eval("TEXtraWork4") & "|" & Eval("TEBillStatus4") & "|" & Eval("TEHours4") %>' /></ItemTemplate></asp:TemplateField>
<asp:TemplateField><ItemTemplate> <asp:TextBox ID="H5" runat="server" Text='<%# Eval("H5") %>' /><asp:TextBox ID="TEID5" runat="server" Text='<%# Eval("TEID5") %>' style="display:none" /><asp:TextBox ID="TEMemo5" runat="server" Text='<%# Eval("TEMemo5") %>' style="display:none" /><asp:HiddenField ID="hdnSTCMoreOptions5" runat="server" Value='<%# Eval("TEBill5") & "|" & Eval("TEOT5") & "|" & Eval("TEXtraWork5") & "|" & Eval("TEBillStatus5") & "|" & Eval("TEHours5") %>' /></ItemTemplate></asp:TemplateField>
<asp:TemplateField><ItemTemplate> <asp:TextBox ID="H6" runat="server" Text='<%# Eval("H6") %>' /><asp:TextBox ID="TEID6" runat="server" Text='<%# Eval("TEID6") %>' style="display:none" /><asp:TextBox ID="TEMemo6" runat="server" Text='<%# Eval("TEMemo6") %>' style="display:none" /><asp:HiddenField ID="hdnSTCMoreOptions6" runat="server" Value='<%# Eval("TEBill6") & "|" & Eval("TEOT6") & "|" & Eval("TEXtraWork6") & "|" & Eval("TEBillStatus6") & "|" & Eval("TEHours6") %>' /></ItemTemplate></asp:TemplateField>
<asp:TemplateField HeaderText="Total"><ItemTemplate> <asp:Label ID="RowTotal" runat="server" Text='<%# Eval("RowTotal") %>' /></ItemTemplate></asp:TemplateField>
</Columns>
</asp:GridView>
<asp:Image ID="lstProject" runat="server" />
<asp:Image ID="lstActivity" runat="server" />
<asp:TextBox ID="txtMemo" runat="server" />
<asp:CheckBox ID="chkBillable" runat="server" />
<asp:CheckBox ID="chkOT" runat="server" />
<asp:CheckBox ID="chkXtra" runat="server" />
<asp:Label ID="lblBHrs" runat="server" />
<asp:TextBox ID="txtBHrs" runat="server" />
<asp:HiddenField ID="txtDecPlaces" runat="server" />
<asp:HiddenField ID="HiddenF1" runat="server" />
<asp:HiddenField ID="txtBufferState" runat="server" />
<asp:HiddenField ID="txtHiddenIsDirty" runat="server" />
<asp:Panel ID="pnlSummary" runat="server"></asp:Panel>
<asp:Label ID="lblSummary" runat="server" />
<asp:Panel ID="pnlTotal" runat="server"></asp:Panel>
<asp:ImageButton ID="imgCloseShowTotalPanel" runat="server" AlternateText="img Close Show Total Panel" />
<asp:Label ID="lblBillablePercentage" runat="server" />
<asp:Label ID="lblBillableHours" runat="server" />
<asp:Label ID="lblNonBillableHours" runat="server" />
<asp:Label ID="lblTotHrs" runat="server" />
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
<asp:HiddenField ID="CallFromFrmList" runat="server" />
<asp:HiddenField ID="hdnSTCOPtionalPanelSecurity" runat="server" />
</form>
</body>
</html>
