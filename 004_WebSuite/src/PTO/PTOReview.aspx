<%@ Page Language="vb" AutoEventWireup="false" Codebehind="PTO_PTOReview.aspx.vb" Inherits="WebSuite.PTO_PTOReview"%>
<HTML>
<HEAD>
    <script src="../INC/clientScripts.js" type="text/javascript"></script>
    <script src="../includes/help.js" type="text/javascript"></script>
    <script src="../includes/ServerEventHA.js" type="text/javascript"></script>
    <script src="../Shared/CustomDateValidation.js" type="text/javascript"></script>
    <title>PTO Review</title>
</HEAD>
<body>
    <form id="form1" method="post" runat="server">
        <asp:Panel id="pnlCommands" runat="server" />
        <asp:LinkButton id="lnkHelp" runat="server" Text="Help" />
        <asp:ImageButton id="cmdPrint" runat="server" AlternateText="Print" />
        <asp:LinkButton id="lnkPrint" runat="server" Text="Print" />
        <asp:ImageButton id="cmdDelete" runat="server" AlternateText="Delete" />
        <asp:LinkButton id="lnkDelete" runat="server" Text="Delete" />
        <asp:ImageButton id="cmdWorkFlow" runat="server" AlternateText="WorkFlow" />
        <asp:LinkButton id="lnkWorkFlow" runat="server" Text="WorkFlow" />
        <asp:ImageButton id="cmdForward" runat="server" AlternateText="Forward" />
        <asp:LinkButton id="lnkForward" runat="server" Text="Forward" />
        <asp:ImageButton id="cmdUnapprove" runat="server" AlternateText="Unapprove" />
        <asp:LinkButton id="lnkUnapprove" runat="server" Text="Unapprove" />
        <asp:ImageButton id="cmdSave" runat="server" AlternateText="Save" />
        <asp:LinkButton id="lnkSave" runat="server" Text="Save" />
        <asp:ImageButton id="cmdNew" runat="server" AlternateText="New" />
        <asp:LinkButton id="lnkNew" runat="server" Text="New" />
        <asp:ImageButton id="cmdRefresh" runat="server" AlternateText="Refresh" />
        <asp:LinkButton id="lnkRefresh" runat="server" Text="Refresh" />
        <asp:ImageButton id="cmdClose" runat="server" AlternateText="Close" />
        <asp:LinkButton id="lnkClose" runat="server" Text="Close" />
        <asp:ImageButton id="cmdApprove" runat="server" AlternateText="Approve" />
        <asp:LinkButton id="lnkApprove" runat="server" Text="Approve" />
        <asp:ImageButton id="cmdReject" runat="server" AlternateText="Reject" />
        <asp:LinkButton id="lnkReject" runat="server" Text="Reject" />
        <asp:LinkButton id="lnkPrintPTO1" runat="server" Text="PrintPTO1" />
        <asp:LinkButton id="lnkPrintPTO2" runat="server" Text="PrintPTO2" />
        <asp:LinkButton id="lnkPrintPTO3" runat="server" Text="PrintPTO3" />
        <asp:Panel id="pnlMain" runat="server" />
        <asp:Label id="lblViewBy" runat="server" />
        <asp:DropDownList id="ddViewBy" runat="server" AutoPostBack="True" />
        <asp:Label id="lblFrom" runat="server" />
        <asp:TextBox id="txtFrom" runat="server" />
        <asp:Image id="imgListFrom" runat="server" />
        <asp:Label id="lblTo" runat="server" />
        <asp:TextBox id="txtTo" runat="server" />
        <asp:Image id="imgListTo" runat="server" />
        <asp:TextBox id="txtEmployeeIDS" runat="server" />
        <asp:ImageButton id="Image1" runat="server" AlternateText="Image1" />
        <asp:Panel id="PanFilter" runat="server" />
        <asp:CheckBox id="chkApprovedOnly" runat="server" Text="ApprovedOnly" />
        <asp:CheckBox id="chkUnApprovedOnly" runat="server" Text="UnApprovedOnly" />
        <asp:CheckBox id="chkSubmittedOnly" runat="server" Text="SubmittedOnly" />
        <asp:CheckBox id="chkRejectedOnly" runat="server" Text="RejectedOnly" />
        <asp:Label id="lblPeriod" runat="server" />
        <asp:DropDownList id="ddPTOPeriod" runat="server" AutoPostBack="True"><asp:ListItem>All</asp:ListItem><asp:ListItem>This Month</asp:ListItem><asp:ListItem>Last Month</asp:ListItem><asp:ListItem>As Of Last Month</asp:ListItem><asp:ListItem>This Year To Date</asp:ListItem><asp:ListItem>This Year</asp:ListItem><asp:ListItem>This Fiscal Year To Date</asp:ListItem><asp:ListItem>This Fiscal Year</asp:ListItem><asp:ListItem>Last 2 Months</asp:ListItem><asp:ListItem>Last 3 Months</asp:ListItem><asp:ListItem>Custom</asp:ListItem></asp:DropDownList>
        <asp:Label id="Label4" runat="server" />
        <asp:Panel id="pnlDateFrom" runat="server" />
        <asp:DropDownList id="ddMonthFrom" runat="server" />
        <asp:DropDownList id="ddDayFrom" runat="server" />
        <asp:DropDownList id="ddYearFrom" runat="server" />
        <img id="ImgCalendarFrom" runat="server" />
        <asp:Label id="lblToday" runat="server" />
        <asp:Panel id="pnlDateTo" runat="server" />
        <asp:DropDownList id="ddMonthTo" runat="server" />
        <asp:DropDownList id="ddDayTo" runat="server" />
        <asp:DropDownList id="ddYearTo" runat="server" />
        <img id="ImgCalendarTo" runat="server" />
        <asp:Panel id="pnlTextBox" runat="server" />
        <asp:Label id="lblRequestText" runat="server" />
        <textarea id="txtAreaPTORequest" runat="server"></textarea>
        <asp:Label id="lblApprovedNote" runat="server" />
        <textarea id="txtAreaPTOApproval" runat="server"></textarea>
        <asp:DataGrid id="gridPTOReview" runat="server" AutoGenerateColumns="False" AllowPaging="True" AllowCustomPaging="True" AllowSorting="True" PageSize="15">
            <Columns>
                <asp:BoundColumn DataField="PTOID" Visible="False" />
                <asp:TemplateColumn>
                    <HeaderTemplate><asp:CheckBox id="chkSelectHeader" runat="server" /></HeaderTemplate>
                    <ItemTemplate><asp:CheckBox id="chkSelect" runat="server" AutoPostBack="True" OnCheckedChanged="chkSelect_Clicked" /></ItemTemplate>
                </asp:TemplateColumn>
                <asp:TemplateColumn HeaderText="Status"><ItemTemplate><asp:Image id="imgStatusButton" runat="server" /></ItemTemplate></asp:TemplateColumn>
                <asp:BoundColumn DataField="DateRequested" HeaderText="Requested" SortExpression="DateRequested" DataFormatString="{0:d}" />
                <asp:BoundColumn DataField="EmployeeID" HeaderText="Employee" SortExpression="EmployeeID" />
                <asp:BoundColumn DataField="StartDate" HeaderText="From" SortExpression="StartDate" DataFormatString="{0:d}" />
                <asp:BoundColumn DataField="EndDate" HeaderText="To" SortExpression="EndDate" DataFormatString="{0:d}" />
                <asp:BoundColumn DataField="TotalHours" HeaderText="Hours" SortExpression="TotalHours" />
                <asp:BoundColumn DataField="PaidHours" HeaderText="Paid" SortExpression="PaidHours" />
                <asp:BoundColumn DataField="UnPaidHours" HeaderText="Unpaid" SortExpression="UnPaidHours" />
                <asp:BoundColumn DataField="CompTimeHours" HeaderText="Comp time" SortExpression="CompTimeHours" />
                <asp:BoundColumn DataField="ApprovedBy" HeaderText="Approved by" SortExpression="ApprovedBy" />
                <asp:BoundColumn DataField="ApprovalStatus" Visible="False" />
                <asp:BoundColumn DataField="AdminMemo" Visible="False" />
                <asp:ButtonColumn CommandName="Select" Text="Select" />
            </Columns>
        </asp:DataGrid>
        <asp:HiddenField id="HiddenMessage" runat="server" />
    </form>
</body>
</HTML>
