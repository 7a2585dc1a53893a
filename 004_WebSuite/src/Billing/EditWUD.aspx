<%@ Page Language="vb" AutoEventWireup="false" Codebehind="EditWUD.aspx.vb" Inherits="WebSuite.EditWUD"%>
<HTML>
<HEAD>
    <script src="../INC/clientScripts.js" type="text/javascript"></script>
    <script src="../includes/help.js" type="text/javascript"></script>
    <script src="../includes/ServerEventHA.js" type="text/javascript"></script>
    <title>Edit Write Up/Down</title>
</HEAD>
<body>
    <form id="form1" method="post" runat="server">
        <asp:Panel id="pnlTB" runat="server" />
        <asp:ImageButton id="cmdHelp" runat="server" AlternateText="Help" />
        <asp:LinkButton id="lnkHelp" runat="server" Text="Help" />
        <asp:ImageButton id="cmdPrint" runat="server" AlternateText="Print" />
        <asp:LinkButton id="lnkPrint" runat="server" Text="Print" />
        <asp:ImageButton id="cmdClose" runat="server" AlternateText="Close" />
        <asp:LinkButton id="lnkClose" runat="server" Text="Close" />
        <asp:LinkButton id="lnkPrintWUD1" runat="server" Text="PrintWUD1" />
        <asp:LinkButton id="lnkPrintWUD2" runat="server" Text="PrintWUD2" />
        <asp:LinkButton id="lnkPrintWUD3" runat="server" Text="PrintWUD3" />
        <asp:Panel id="pnlSelection" runat="server" />
        <asp:Label id="lblProjectLabel" runat="server" />
        <asp:Label id="lblProjectNameLabel" runat="server" />
        <asp:Label id="lblProjectName" runat="server" />
        <asp:Label id="lblPeriodTo" runat="server" />
        <asp:Label id="lblFrom" runat="server" />
        <asp:Label id="lblTo" runat="server" />
        <asp:Label id="lblPeriodFrom" runat="server" />
        <asp:Label id="lblProject" runat="server" />
        <asp:Panel id="selectionPanel" runat="server" />
        <asp:Label id="lblViewBy" runat="server" />
        <asp:DropDownList id="cmbViewBy" runat="server" AutoPostBack="true" />
        <asp:TextBox id="txtIDFrom" runat="server" />
        <asp:Image id="lnkListIDFrom" runat="server" />
        <asp:TextBox id="txtIDTo" runat="server" />
        <asp:Image id="lnkListIDTo" runat="server" />
        <asp:TextBox id="txtminBillAmt" runat="server" />
        <asp:LinkButton id="lnkRefresh" runat="server" Text="Refresh" />
        <asp:ImageButton id="cmdRefresh" runat="server" AlternateText="Refresh" />
        <asp:Label id="lblItemTo" runat="server" />
        <asp:Label id="lblItemFrom" runat="server" />
        <asp:Panel id="pnlGrid" runat="server" />
        <asp:DataGrid id="grdWUD" runat="server" AutoGenerateColumns="false" AllowPaging="true" ShowFooter="true" ClientIDMode="AutoID">
            <PagerStyle Position="TopAndBottom" />
            <Columns>
                <asp:TemplateColumn><HeaderTemplate><asp:CheckBox id="chkSelectAll" runat="server" /></HeaderTemplate><ItemTemplate><asp:CheckBox id="chkSelect" runat="server" /></ItemTemplate></asp:TemplateColumn>
                <asp:BoundColumn DataField="TEID" HeaderText="TEID" />
                <asp:BoundColumn DataField="TEDate" HeaderText="Date" DataFormatString="{0:d}" />
                <asp:BoundColumn DataField="ProjectID" HeaderText="Project ID" />
                <asp:BoundColumn DataField="EmployeeID" HeaderText="Employee ID" />
                <asp:BoundColumn DataField="ActivityID" HeaderText="Activity ID" />
                <asp:BoundColumn DataField="TEHours" HeaderText="Hours" />
                <asp:BoundColumn DataField="TEDescription" HeaderText="Description" />
                <asp:BoundColumn DataField="TEBillRate" HeaderText="Bill Rate" />
                <asp:BoundColumn DataField="TEBillStatus" HeaderText="Status" />
                <asp:BoundColumn DataField="WUD" HeaderText="WUD %" />
                <asp:BoundColumn DataField="TEAmount" HeaderText="Amount" />
                <asp:TemplateColumn HeaderText="New Amount"><ItemTemplate><asp:TextBox id="txtAmount" runat="server" Text='<%# Eval("TEAmount") %>' /></ItemTemplate><FooterTemplate><asp:Label id="Total" runat="server" /></FooterTemplate></asp:TemplateColumn>
                <asp:ButtonColumn CommandName="Select" Text="Save" />
            </Columns>
        </asp:DataGrid>
        <asp:Panel id="pnlSummary" runat="server" />
        <asp:Label id="lblLabel1" runat="server" />
        <asp:Label id="lblLabel2" runat="server" />
        <asp:Label id="lblLabel3" runat="server" />
        <asp:Label id="lblLabel4" runat="server" />
        <asp:Label id="lblTotalWUD" runat="server" />
        <asp:Label id="lblAmountAfterChange" runat="server" />
        <asp:Label id="lblAmountBeforeChange" runat="server" />
        <asp:TextBox id="txtWUDPercentage" runat="server" />
        <asp:ImageButton id="cmdUpdate" runat="server" AlternateText="Update" />
        <asp:LinkButton id="lnkUpdate" runat="server" Text="Update" />
        <asp:RadioButton id="rbPercentage" runat="server" />
        <asp:RadioButton id="rbAmount" runat="server" />
    </form>
</body>
</HTML>
