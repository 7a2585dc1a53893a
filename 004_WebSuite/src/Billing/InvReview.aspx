<%@ Page Language="vb" AutoEventWireup="false" Codebehind="InvReview.aspx.vb" Inherits="WebSuite.InvReview"%>
<HTML>
<HEAD>
    <script src="../INC/clientScripts.js" type="text/javascript"></script>
    <script src="../includes/help.js" type="text/javascript"></script>
    <script src="../includes/ServerEventHA.js" type="text/javascript"></script>
    <title>Invoice Review</title>
</HEAD>
<body>
    <form id="form1" method="post" runat="server">
        <asp:Panel ID="pnlTB" runat="server"></asp:Panel>
        <asp:Label ID="Label8" runat="server" Text="Label8" />
        <asp:DropDownList ID="ddRows" runat="server" />
        <asp:LinkButton ID="lnkHelp" runat="server" Text="lnkHelp" />
        <asp:ImageButton ID="cmdPrint" runat="server" AlternateText="cmdPrint" />
        <asp:LinkButton ID="lnkPrint" runat="server" Text="lnkPrint" />
        <asp:ImageButton ID="cmdEmail" runat="server" AlternateText="cmdEmail" />
        <asp:LinkButton ID="lnkEmail" runat="server" Text="lnkEmail" />
        <asp:ImageButton ID="cmdUpdateInvNo" runat="server" AlternateText="cmdUpdateInvNo" />
        <asp:LinkButton ID="lnkUpdateInvNo" runat="server" Text="lnkUpdateInvNo" />
        <asp:ImageButton ID="cmdRefresh" runat="server" AlternateText="cmdRefresh" />
        <asp:LinkButton ID="lnkRefresh" runat="server" Text="lnkRefresh" />
        <asp:ImageButton ID="cmdClose" runat="server" AlternateText="cmdClose" />
        <asp:LinkButton ID="lnkClose" runat="server" Text="lnkClose" />
        <asp:ImageButton ID="cmdMemo" runat="server" AlternateText="cmdMemo" />
        <asp:LinkButton ID="lnkMemo" runat="server" Text="lnkMemo" />
        <asp:ImageButton ID="cmdMarkPrinted" runat="server" AlternateText="cmdMarkPrinted" />
        <asp:LinkButton ID="lnkMarkPrinted" runat="server" Text="lnkMarkPrinted" />
        <asp:LinkButton ID="lnkClientFilters" runat="server" Text="lnkClientFilters" />
        <asp:LinkButton ID="lnkProjFilter" runat="server" Text="lnkProjFilter" />
        <asp:LinkButton ID="lnkColChooser" runat="server" Text="lnkColChooser" />
        <asp:LinkButton ID="lnkWorkFlow" runat="server" Text="lnkWorkFlow" />
        <asp:LinkButton ID="LinkInvoiceDetails" runat="server" Text="LinkInvoiceDetails" />
        <asp:ImageButton ID="ImgBtnChangeInvoice" runat="server" AlternateText="ImgBtnChangeInvoice" />
        <asp:LinkButton ID="LnkBtnChangeInvoice" runat="server" Text="LnkBtnChangeInvoice" />
        <asp:ImageButton ID="cmdSubmit" runat="server" AlternateText="cmdSubmit" />
        <asp:LinkButton ID="lnkSubmit" runat="server" Text="lnkSubmit" />
        <asp:ImageButton ID="cmdApprove" runat="server" AlternateText="cmdApprove" />
        <asp:LinkButton ID="lnkApprove" runat="server" Text="lnkApprove" />
        <asp:ImageButton ID="cmdReverse" runat="server" AlternateText="cmdReverse" />
        <asp:LinkButton ID="lnkReverse" runat="server" Text="Reverse" />
        <asp:ImageButton ID="cmdMemorize" runat="server" AlternateText="cmdMemorize" />
        <asp:LinkButton ID="lnkMemorize" runat="server" Text="lnkMemorize" />
        <asp:ImageButton ID="cmdClient" runat="server" AlternateText="cmdClient" />
        <asp:LinkButton ID="lnkClient" runat="server" Text="lnkClient" />
        <asp:ImageButton ID="cmdClientManager" runat="server" AlternateText="cmdClientManager" />
        <asp:LinkButton ID="lnkClientManager" runat="server" Text="lnkClientManager" />
        <asp:ImageButton ID="cmdProjectManager" runat="server" AlternateText="cmdProjectManager" />
        <asp:LinkButton ID="lnkProjectManager" runat="server" Text="lnkProjectManager" />
        <asp:ImageButton ID="cmdSWPreview" runat="server" AlternateText="cmdSWPreview" />
        <asp:LinkButton ID="lnkSWPreview" runat="server" Text="lnkSWPreview" />
        <asp:ImageButton ID="cmdOther" runat="server" AlternateText="cmdOther" />
        <asp:LinkButton ID="lnkOther" runat="server" Text="lnkOther" />
        <asp:ImageButton ID="cmdLinkFile" runat="server" AlternateText="cmdLinkFile" />
        <asp:LinkButton ID="lnkAttachFiles" runat="server" Text="lnkAttachFiles" />
        <asp:ImageButton ID="cmdSelectExisting" runat="server" AlternateText="cmdSelectExisting" />
        <asp:LinkButton ID="lnkSelectExisting" runat="server" Text="lnkSelectExisting" />
        <asp:Label ID="lblCompany" runat="server" Text="lblCompany" />
        <div id="Div_viewbyid" runat="server"></div>
        <asp:Panel ID="pnlMain" runat="server"></asp:Panel>
        <asp:Panel ID="Panel3" runat="server"></asp:Panel>
        <asp:LinkButton ID="lnkCalLateFee" runat="server" Text="lnkCalLateFee" />
        <asp:Label ID="lblLateFeeUpTo" runat="server" Text="lblLateFeeUpTo" />
        <asp:TextBox ID="txtLateFeeDate" runat="server" />
        <asp:CheckBox ID="chkLateFee" runat="server" />
        <asp:CheckBox ID="chkUseBalance" runat="server" />
        <asp:Label ID="lblViewBy" runat="server" Text="lblViewBy" />
        <asp:CheckBox ID="chkInv" runat="server" />
        <asp:TextBox ID="txtInvNo" runat="server" />
        <asp:ListBox ID="lbInvNo" runat="server" SelectionMode="Multiple" />
        <asp:Label ID="Label1" runat="server" Text="Label1" />
        <asp:CheckBox ID="chkProj" runat="server" />
        <asp:TextBox ID="txtProj" runat="server" />
        <asp:Image ID="lstproj" runat="server" />
        <asp:ListBox ID="lstMatch" runat="server" SelectionMode="Multiple" />
        <asp:Label ID="Label2" runat="server" Text="Label2" />
        <asp:CheckBox ID="chkClient" runat="server" />
        <asp:TextBox ID="txtClient" runat="server" />
        <asp:Image ID="lstclient" runat="server" />
        <asp:ListBox ID="lbClient" runat="server" SelectionMode="Multiple" />
        <asp:Panel ID="pnlStatus" runat="server"></asp:Panel>
        <asp:CheckBox ID="chkISO" runat="server" />
        <asp:CheckBox ID="chkISC" runat="server" />
        <asp:CheckBox ID="chkPrinted" runat="server" />
        <asp:CheckBox ID="chkUnprinted" runat="server" />
        <asp:CheckBox ID="chkDraftInv" runat="server" />
        <asp:CheckBox ID="chkShowLateFeeInv" runat="server" />
        <asp:CheckBox ID="chkShowVoidInvoices" runat="server" />
        <asp:ListBox ID="lbPM" runat="server" SelectionMode="Multiple" />
        <asp:ListBox ID="lbPG" runat="server" SelectionMode="Multiple" DataTextField="ID" DataValueField="ID" />
        <asp:ListBox ID="lbCG" runat="server" SelectionMode="Multiple" DataTextField="ID" DataValueField="ID" />
        <asp:Panel ID="pnlMore" runat="server"></asp:Panel>
        <asp:Label ID="Label3" runat="server" Text="Label3" />
        <asp:TextBox ID="txtPM" runat="server" />
        <asp:CheckBox ID="chkPG" runat="server" />
        <asp:Label ID="Label4" runat="server" Text="Label4" />
        <asp:TextBox ID="txtPG" runat="server" />
        <asp:CheckBox ID="chkCG" runat="server" />
        <asp:Label ID="Label5" runat="server" Text="Label5" />
        <asp:TextBox ID="txtCG" runat="server" />
        <asp:Label ID="Label7" runat="server" Text="Label7" />
        <asp:Label ID="Label6" runat="server" Text="Label6" />
        <asp:TextBox ID="txtDateFrom" runat="server" />
        <asp:CheckBox ID="chkDated" runat="server" />
        <asp:TextBox ID="txtDateTo" runat="server" />
        <asp:CheckBox ID="chkPM" runat="server" />
        <asp:LinkButton ID="lnkPMFilters" runat="server" Text="lnkPMFilters" />
        <asp:Image ID="lstemp" runat="server" />
        <div id="DivgridHeaderid" runat="server"></div>
        <asp:HiddenField ID="currentDateString" runat="server" />
        <asp:HiddenField ID="Hdn_viewbyfilter" runat="server" />
        <asp:HiddenField ID="Hdn_postback" runat="server" />
        <asp:HiddenField ID="Hdn_Morefilters" runat="server" />
        <asp:HiddenField ID="Hdn_CheckTemplateChange" runat="server" />
        <asp:HiddenField ID="Hdn_PreviousInvTemplate" runat="server" />
        <asp:HiddenField ID="Hdn_ConvertToPdfFlag" runat="server" />
        <asp:CheckBox ID="chkFilters" runat="server" />
        <div id="Divgrid" runat="server">
        <asp:DataGrid ID="gridIR" runat="server" AutoGenerateColumns="False" AllowPaging="True" AllowSorting="True">
            <Columns>
                <asp:TemplateColumn>
                    <ItemTemplate>
                        <asp:LinkButton ID="lnkSelect" runat="server" CommandName="Select" Text="Select" />
                        <asp:TextBox ID="txtEditNetAmnt" runat="server" Text='<%# Eval("Net Amount") %>' />
                        <asp:TextBox ID="txtProjectPONumber" runat="server" Text='<%# Eval("ProjectPO") %>' />
                    </ItemTemplate>
                </asp:TemplateColumn>
                <asp:TemplateColumn>
                    <HeaderTemplate><asp:CheckBox ID="chkSelectHeader" runat="server" /></HeaderTemplate>
                    <ItemTemplate><asp:CheckBox ID="chkSelected" runat="server" AutoPostBack="True" OnCheckedChanged="chkSelect_Clicked" /></ItemTemplate>
                </asp:TemplateColumn>
                <asp:TemplateColumn HeaderText="Inv#" SortExpression="Inv#">
                    <ItemTemplate><asp:TextBox ID="txtInvoiceNo" runat="server" Text='<%# Eval("Inv#") %>' /></ItemTemplate>
                </asp:TemplateColumn>
                <asp:TemplateColumn HeaderText="Date" SortExpression="Date">
                    <ItemTemplate><asp:TextBox ID="txtInvoiceDate" runat="server" ReadOnly="True" Text='<%# Eval("Date", "{0:d}") %>' /></ItemTemplate>
                </asp:TemplateColumn>
                <asp:BoundColumn DataField="Project ID" HeaderText="Project ID" SortExpression="Project ID" />
                <asp:BoundColumn DataField="Project Name" HeaderText="Project Name" SortExpression="Project Name" />
                <asp:BoundColumn DataField="Net Amount" HeaderText="Net Amount" SortExpression="Net Amount" />
                <asp:BoundColumn DataField="Paid" HeaderText="Paid" SortExpression="Paid" />
                <asp:BoundColumn DataField="Balance" HeaderText="Balance" SortExpression="Balance" />
                <asp:BoundColumn DataField="Late Fee" HeaderText="Late Fee" SortExpression="Late Fee" />
                <asp:BoundColumn DataField="Client ID" HeaderText="Client ID" SortExpression="Client ID" />
                <asp:BoundColumn DataField="Amount" HeaderText="Amount" SortExpression="Amount" />
                <asp:BoundColumn DataField="MST" HeaderText="MST" SortExpression="MST" />
                <asp:BoundColumn DataField="MET" HeaderText="MET" SortExpression="MET" />
                <asp:BoundColumn DataField="Total Tax" HeaderText="Total Tax" SortExpression="Total Tax" />
                <asp:BoundColumn DataField="Due Date" HeaderText="Due Date" SortExpression="Due Date" DataFormatString="{0:d}" />
                <asp:BoundColumn DataField="OverDue" HeaderText="Over Due" SortExpression="OverDue" />
                <asp:TemplateColumn HeaderText="Void">
                    <ItemTemplate><asp:CheckBox ID="chkIsVoid" runat="server" Enabled="False" Checked='<%# Eval("IsVoid") IsNot DBNull.Value AndAlso CBool(Eval("IsVoid")) %>' /></ItemTemplate>
                </asp:TemplateColumn>
                <asp:TemplateColumn HeaderText="Journal">
                    <ItemTemplate><asp:LinkButton ID="lstProjJournal" runat="server" Text="Journal" /></ItemTemplate>
                </asp:TemplateColumn>
                <asp:BoundColumn DataField="ProjectManager" HeaderText="Project Manager" SortExpression="ProjectManager" />
                <asp:BoundColumn DataField="RetainagePaid" HeaderText="Retainage Paid" SortExpression="RetainagePaid" />
                <asp:BoundColumn DataField="Retainage" HeaderText="Retainage" SortExpression="Retainage" />
                <asp:BoundColumn DataField="FixedFee" HeaderText="Fixed Fee" SortExpression="FixedFee" />
                <asp:BoundColumn DataField="SubmittedBy" HeaderText="Submitted By" SortExpression="SubmittedBy" />
                <asp:BoundColumn DataField="ApprovedBy" HeaderText="Approved By" SortExpression="ApprovedBy" />
                <asp:BoundColumn DataField="ApprovalStatus" HeaderText="Approval Status" SortExpression="ApprovalStatus" />
                <asp:TemplateColumn HeaderText="Invoice Template">
                    <ItemTemplate>
                        <asp:TextBox ID="txtInvoiceTemplate" runat="server" Text='<%# Eval("InvFile") %>' />
                        <asp:ImageButton ID="cmdBrowseInvTemplate" runat="server" AlternateText="Browse" />
                    </ItemTemplate>
                </asp:TemplateColumn>
                <asp:BoundColumn DataField="Row" HeaderText="Row" />
                <asp:TemplateColumn HeaderText="Printed On">
                    <ItemTemplate><asp:TextBox ID="txtPrintedOn" runat="server" Text='<%# Eval("LastPrintedOn") %>' /></ItemTemplate>
                </asp:TemplateColumn>
                <asp:TemplateColumn HeaderText="Emailed On">
                    <ItemTemplate><asp:TextBox ID="txtEmailedOn" runat="server" Text='<%# Eval("LastEmailedOn") %>' /></ItemTemplate>
                </asp:TemplateColumn>
                <asp:BoundColumn DataField="ReferenceNum" HeaderText="Reference Number" />
                <asp:BoundColumn DataField="RFNumber" HeaderText="Referal Number" />
                <asp:BoundColumn DataField="TransactionJointInv" HeaderText="Joint" />
                <asp:BoundColumn DataField="IsManualInv" HeaderText="Manual" />
            </Columns>
        </asp:DataGrid>
        </div>
    </form>
</body>
</HTML>
