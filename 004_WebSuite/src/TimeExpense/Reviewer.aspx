<%@ Page Language="vb" AutoEventWireup="false" Codebehind="Reviewer.aspx.vb" Inherits="WebSuite.Reviewer"%>
<HTML>
<HEAD>
    <script src="../INC/clientScripts.js" type="text/javascript"></script>
    <script src="../includes/help.js" type="text/javascript"></script>
    <script src="../includes/ServerEventHA.js" type="text/javascript"></script>
    <script src="../Shared/CustomDateValidation.js" type="text/javascript"></script>
    <title>Reviewer</title>
</HEAD>
<body>
    <form id="form1" method="post" runat="server">
        <asp:LinkButton id="LnkBtnMarkUnBilled" runat="server" Text="LnkBtnMarkUnBilled" />
        <asp:LinkButton id="LnkBtnShowMoreCols" runat="server" Text="LnkBtnShowMoreCols" />
        <asp:Panel id="pnlSelectionPanel" runat="server" />
        <asp:Label id="lblViewBy" runat="server" />
        <asp:DropDownList id="cmbViewBy" runat="server" AutoPostBack="True" />
        <asp:Label id="lblFrom" runat="server" />
        <asp:TextBox id="txtFrom" runat="server" />
        <asp:DropDownList id="cmbFrom" runat="server" />
        <asp:Image id="imgListFrom" runat="server" />
        <asp:Label id="lblTo" runat="server" />
        <asp:TextBox id="txtTo" runat="server" />
        <asp:DropDownList id="cmbTo" runat="server" />
        <asp:Image id="imgListTo" runat="server" />
        <asp:ImageButton id="cmdRefresh" runat="server" AlternateText="Refresh" />
        <asp:LinkButton id="lnkRefresh" runat="server" Text="Refresh" />
        <asp:LinkButton id="lnkShowFilters" runat="server" Text="ShowFilters" />
        <asp:Label id="Label3" runat="server" />
        <asp:DropDownList id="ddFromMonth" runat="server" />
        <asp:DropDownList id="ddFromDay" runat="server" />
        <asp:DropDownList id="ddFromYear" runat="server" />
        <asp:Label id="lblToday" runat="server" />
        <asp:DropDownList id="ddToMonth" runat="server" />
        <asp:DropDownList id="ddToDay" runat="server" />
        <asp:DropDownList id="ddToYear" runat="server" />
        <asp:Panel id="PanelMoreFilters" runat="server" />
        <asp:CheckBox id="chkApprovedOnly" runat="server" Text="ApprovedOnly" />
        <asp:CheckBox id="chkUnApprovedOnly" runat="server" Text="UnApprovedOnly" />
        <asp:CheckBox id="chkBilledOnly" runat="server" Text="BilledOnly" />
        <asp:CheckBox id="chkUnBilledOnly" runat="server" Text="UnBilledOnly" />
        <asp:CheckBox id="chkSubmittedOnly" runat="server" Text="SubmittedOnly" />
        <asp:CheckBox id="chkUnSubmittedOnly" runat="server" Text="UnSubmittedOnly" />
        <asp:CheckBox id="chkRejectedOnly" runat="server" Text="RejectedOnly" />
        <asp:CheckBox id="Chck_ShowVendorBills" runat="server" />
        <asp:CheckBox id="Chck_ShowBillableOnly" runat="server" />
        <asp:CheckBox id="Chck_ShowNonBillableOnly" runat="server" />
        <asp:CheckBox id="Chck_ShowTEntryOnly" runat="server" />
        <asp:CheckBox id="Chck_ShowExpenseEntryOnly" runat="server" />
        <asp:TextBox id="TxtBxID_Hidden" runat="server" />
        <asp:TextBox id="LblHidden_Type" runat="server" />
        <asp:HiddenField id="HiddenFieldProjectID" runat="server" />
        <asp:LinkButton id="lnkPrintRV1" runat="server" Text="PrintRV1" />
        <asp:LinkButton id="lnkPrintRV2" runat="server" Text="PrintRV2" />
        <asp:DropDownList id="ddRows" runat="server" AutoPostBack="True" />
        <asp:DataGrid id="grdReviewer" runat="server" AutoGenerateColumns="False" AllowPaging="True" AllowSorting="True" ShowFooter="True">
            <Columns>
                <asp:TemplateColumn><HeaderTemplate><asp:CheckBox id="chkSelectHeader" runat="server" /></HeaderTemplate><ItemTemplate><asp:CheckBox id="chkSelected" runat="server" /></ItemTemplate><FooterTemplate><asp:Label id="LblTotFooter" runat="server" /></FooterTemplate></asp:TemplateColumn>
                <asp:BoundColumn DataField="dDate" HeaderText="Date" SortExpression="dDate" DataFormatString="{0:d}" />
                <asp:BoundColumn DataField="EmployeeID" HeaderText="Employee ID" SortExpression="EmployeeID" />
                <asp:BoundColumn DataField="ProjectID" HeaderText="Project ID" SortExpression="ProjectID" />
                <asp:BoundColumn DataField="ItemID" HeaderText="Activity / Expense" SortExpression="ItemID" />
                <asp:BoundColumn DataField="Description" HeaderText="Description" SortExpression="Description" />
                <asp:TemplateColumn HeaderText="Hrs / Units"><ItemTemplate><asp:Label id="lblHrs" runat="server" Text='<%# Eval("Units") %>' /></ItemTemplate><FooterTemplate><asp:Label id="lblTotHrs" runat="server" /> <asp:Label id="LblTotUnits" runat="server" /></FooterTemplate></asp:TemplateColumn>
                <asp:TemplateColumn HeaderText="Cost Rate"><ItemTemplate><asp:Label id="LblCostRate" runat="server" Text='<%# Eval("CRate") %>' /></ItemTemplate><FooterTemplate><asp:Label id="LblTotCostRate" runat="server" /></FooterTemplate></asp:TemplateColumn>
                <asp:TemplateColumn HeaderText="Bill Rate"><ItemTemplate><asp:Label id="LblBillRate" runat="server" Text='<%# Eval("BRate") %>' /></ItemTemplate><FooterTemplate><asp:Label id="LblTotBillRate" runat="server" /></FooterTemplate></asp:TemplateColumn>
                <asp:BoundColumn DataField="InvNum" HeaderText="Invoice" SortExpression="InvNum" />
                <asp:TemplateColumn HeaderText="Amount"><ItemTemplate><asp:Label id="LblChrgAmount" runat="server" Text='<%# Eval("ChgAmount") %>' /></ItemTemplate><FooterTemplate><asp:Label id="LblTotChrgAmount" runat="server" /></FooterTemplate></asp:TemplateColumn>
                <asp:TemplateColumn HeaderText="Billable"><ItemTemplate><asp:CheckBox id="chkBilled" runat="server" Enabled="False" Checked='<%# Eval("Billed").ToString() = "-1" %>' /></ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn HeaderText="Memo"><ItemTemplate><asp:LinkButton id="LnkMemo" runat="server" Text="Memo" /></ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn HeaderText="Type"><ItemTemplate><asp:Label id="LBLType" runat="server" Text='<%# Eval("TYPE") %>' /><asp:Image id="imgType" runat="server" /></ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn HeaderText="Approval"><ItemTemplate><asp:HiddenField id="HdnApprovalSatus" runat="server" Value='<%# Eval("ApprovalStatus") %>' /><asp:HiddenField id="HdnApprovalSatusValue" runat="server" Value='<%# Eval("ApprovalStatus") %>' /><asp:Image id="imgSubmit" runat="server" /></ItemTemplate></asp:TemplateColumn>
                <asp:BoundColumn DataField="BillStatus" HeaderText="Bill Status" SortExpression="BillStatus" />
                <asp:BoundColumn DataField="ID" HeaderText="TEEXPID" />
                <asp:BoundColumn DataField="ApprovedBy" HeaderText="Approved By" SortExpression="ApprovedBy" />
                <asp:TemplateColumn><HeaderTemplate><asp:CheckBox id="chkSelectHeaderApprove" runat="server" /></HeaderTemplate><ItemTemplate><asp:CheckBox id="chkApproved" runat="server" Checked='<%# Eval("Approved").ToString() = "-1" %>' /></ItemTemplate></asp:TemplateColumn>
                <asp:BoundColumn DataField="ShowMemoOnInvoice" HeaderText="Memo On Invoice" />
                <asp:BoundColumn DataField="ShowMemoOnJournal" HeaderText="Memo On Journal" />
                <asp:TemplateColumn HeaderText="Vendor Bill"><ItemTemplate><asp:Image id="imgVendorBill" runat="server" /></ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn HeaderText="Cost Amount"><ItemTemplate><asp:Label id="LblCostAmount" runat="server" Text='<%# Eval("CAmount") %>' /></ItemTemplate><FooterTemplate><asp:Label id="LblTotCostAmount" runat="server" /></FooterTemplate></asp:TemplateColumn>
                <asp:TemplateColumn />
                <asp:BoundColumn DataField="Other1" HeaderText="Other 1" />
                <asp:BoundColumn DataField="Other2" HeaderText="Other 2" />
                <asp:BoundColumn DataField="Other3" HeaderText="Other 3" />
                <asp:TemplateColumn HeaderText="MU/WUD"><ItemTemplate><asp:Label id="Lblwud" runat="server" Text='<%# Eval("MU") %>' /></ItemTemplate></asp:TemplateColumn>
                <asp:BoundColumn DataField="Xtra" HeaderText="Xtra" />
                <asp:BoundColumn DataField="OT" HeaderText="OT" />
                <asp:BoundColumn DataField="CT" HeaderText="CT" />
                <asp:BoundColumn DataField="Flag1" HeaderText="Flag 1" />
                <asp:BoundColumn DataField="Flag2" HeaderText="Flag 2" />
                <asp:BoundColumn DataField="Flag3" HeaderText="Flag 3" />
                <asp:BoundColumn DataField="CreatedOn" HeaderText="Created On" />
                <asp:TemplateColumn HeaderText="Files"><ItemTemplate><asp:ImageButton id="imgBtnAddLinkFile" runat="server" AlternateText="Files" /><asp:TextBox id="TeEl_ID" runat="server" style="display:none" Text='<%# Eval("ID") %>' /></ItemTemplate></asp:TemplateColumn>
                <asp:BoundColumn DataField="Classification" HeaderText="Classification" />
                <asp:BoundColumn DataField="aHours" HeaderText="aHours" />
                <asp:TemplateColumn />
            </Columns>
        </asp:DataGrid>
        <asp:Panel id="pnlMemo" runat="server" />
        <asp:TextBox id="txtMemo" runat="server" />
        <asp:LinkButton id="lnkSaveMemo" runat="server" Text="SaveMemo" />
        <asp:Panel id="pnlDetails" runat="server" />
        <asp:Label id="lblCurrentID" runat="server" />
        <asp:Label id="lblCostRate" runat="server" />
        <asp:Label id="txtCostRate" runat="server" />
        <asp:Label id="lblBillRate" runat="server" />
        <asp:Label id="txtBillRate" runat="server" />
        <asp:Label id="lblInvNum" runat="server" />
        <asp:Label id="txtInvNum" runat="server" />
        <asp:Label id="lblApprovedBy" runat="server" />
        <asp:Label id="txtApprovedBy" runat="server" />
        <asp:Label id="lblBilled" runat="server" />
        <asp:Label id="txtBilled" runat="server" />
        <asp:CheckBox id="chkMemoOnInv" runat="server" />
        <asp:CheckBox id="chkMemoOnJournal" runat="server" />
        <asp:CheckBox id="chkExtra" runat="server" />
        <asp:CheckBox id="chkOT" runat="server" />
        <asp:CheckBox id="chkCT" runat="server" />
        <asp:CheckBox id="chkFlag1" runat="server" />
        <asp:CheckBox id="chkFlag2" runat="server" />
        <asp:CheckBox id="chkFlag3" runat="server" />
        <asp:Label id="lblVendorBill" runat="server" />
        <asp:LinkButton id="lnkVendorBill" runat="server" Text="VendorBill" />
        <asp:Label id="lblCostAmount" runat="server" />
        <asp:Label id="txtCostAmount" runat="server" />
        <asp:Label id="lblMarkup" runat="server" />
        <asp:Label id="txtMarkup" runat="server" />
        <asp:Label id="lblOther1" runat="server" />
        <asp:Label id="txtOther1" runat="server" />
        <asp:Label id="lblOther2" runat="server" />
        <asp:Label id="txtOther2" runat="server" />
        <asp:Label id="lblOther3" runat="server" />
        <asp:CheckBox id="chkFilters" runat="server" />
        <asp:HiddenField id="hdnTEOtherCustomLabels" runat="server" />
        <asp:HiddenField id="hdnELOtherCustomLabels" runat="server" />
        <asp:Panel id="pnlToolBar" runat="server" />
        <asp:Label id="lblRows" runat="server" />
        <asp:LinkButton id="lnkHelp" runat="server" Text="Help" />
        <asp:ImageButton id="cmdPrint" runat="server" AlternateText="Print" />
        <asp:LinkButton id="lnkPrint" runat="server" Text="Print" />
        <asp:ImageButton id="cmdSubmit" runat="server" AlternateText="Submit" />
        <asp:LinkButton id="lnkSubmit" runat="server" Text="Submit" />
        <asp:ImageButton id="cmdApprove" runat="server" AlternateText="Approve" />
        <asp:LinkButton id="lnkApprove" runat="server" Text="Approve" />
        <asp:ImageButton id="cmdClose" runat="server" AlternateText="Close" />
        <asp:LinkButton id="lnkClose" runat="server" Text="Close" />
        <asp:LinkButton id="lnkFilterEmpVen" runat="server" Text="FilterEmpVen" />
        <asp:LinkButton id="lnkFilterProj" runat="server" Text="FilterProj" />
        <asp:LinkButton id="LnkBtnMarkBilled" runat="server" Text="LnkBtnMarkBilled" />
        <asp:Label id="txtOther3" runat="server" />
        <asp:Label id="lblCreatedOn" runat="server" />
        <asp:Label id="txtCreatedOn" runat="server" />
        <asp:Label id="lblLinkFile" runat="server" />
        <asp:LinkButton id="lnkLinkFile" runat="server" Text="LinkFile" />
        <asp:Label id="lblClassification" runat="server" />
        <asp:Label id="txtClassification" runat="server" />
        <asp:Label id="lblAhoursUnits" runat="server" />
        <asp:Label id="txtAhoursUnits" runat="server" />
        <asp:HiddenField id="HidenFocus" runat="server" />
        <asp:HiddenField id="HdnChkSecurity_ShowExpnsCostAmunt" runat="server" />
        <asp:HiddenField id="HdnChkScrity_ShowBillCostRate" runat="server" />
        <asp:HiddenField id="HdnChkSecurity_HideCostRate" runat="server" />
        <asp:HiddenField id="HdnTEAcessToOther123" runat="server" />
        <asp:HiddenField id="HdnELAcessToOther123" runat="server" />
        <asp:HiddenField id="HdnChkScrity_ShowAHours" runat="server" />
    </form>
</body>
</HTML>
