<%@ Page Language="vb" AutoEventWireup="false" Codebehind="..\frmWorkflow.aspx.vb" Inherits="WebSuite.Workflow_frmWorkflow" %>
<HTML>
<HEAD>
    <script src="../INC/clientScripts.js" type="text/javascript"></script>
    <script src="../includes/help.js" type="text/javascript"></script>
    <script src="../includes/ServerEventHA.js" type="text/javascript"></script>
    <title>Workflow</title>
</HEAD>
<body>
<form id="form1" method="post" runat="server">
    <asp:Panel ID="pnlBottom" runat="server">
        <asp:ImageButton ID="cmdApprove" runat="server" /><asp:LinkButton ID="lnkApprove" runat="server" Text="Approve" />
        <asp:ImageButton ID="cmdReject" runat="server" /><asp:LinkButton ID="lnkReject" runat="server" Text="Reject" />
        <asp:ImageButton ID="cmdForward" runat="server" /><asp:LinkButton ID="lnkForward" runat="server" Text="Forward" />
        <asp:ImageButton ID="cmdRefresh" runat="server" /><asp:LinkButton ID="lnkRefresh" runat="server" Text="Refresh" />
        <asp:ImageButton ID="cmdPrint" runat="server" /><asp:LinkButton ID="lnkPrint" runat="server" Text="Print" />
        <asp:LinkButton ID="lnkPrintWF1" runat="server" Text="Workflow list" /><asp:LinkButton ID="lnkPrintWF2" runat="server" Text="Workflow history" />
        <asp:ImageButton ID="cmdHelp" runat="server" /><asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
        <asp:ImageButton ID="cmdClose" runat="server" /><asp:LinkButton ID="lnkClose" runat="server" Text="Close" />
        <asp:Label ID="Label3" runat="server" Text="Rows:" /><asp:DropDownList ID="ddRows" runat="server" AutoPostBack="True" />
    </asp:Panel>
    <asp:Panel ID="pnlMain" runat="server">
        <asp:Label ID="lblMuduleID" runat="server" Text="Module:" /><asp:DropDownList ID="cmbModuleId" runat="server" />
        <asp:Label ID="lblActionType" runat="server" Text="Action:" /><asp:DropDownList ID="cmbActionType" runat="server" />
        <asp:Label ID="lblPeriod" runat="server" Text="Period:" /><asp:DropDownList ID="cmbTimeFrame" runat="server" AutoPostBack="True" />
        <asp:Label ID="lblFrom" runat="server" Text="From:" /><asp:TextBox ID="dateFrom" runat="server" />
        <asp:Label ID="lblTo" runat="server" Text="To:" /><asp:TextBox ID="dateTo" runat="server" />
        <asp:Label ID="lblActionBy" runat="server" Text="Action by:" /><asp:TextBox ID="txtActionBy" runat="server" /><asp:Image ID="imgList" runat="server" AlternateText="..." />
        <asp:DataGrid ID="gridWorkFlow" runat="server" AutoGenerateColumns="False" AllowPaging="True" AllowSorting="True">
            <Columns>
                <asp:TemplateColumn><ItemTemplate>
                    <asp:ImageButton ID="ImageP" runat="server" CommandName="Expand" AlternateText="+" />
                    <asp:DataGrid ID="WorkflowGridChild1" runat="server" AutoGenerateColumns="False" style="display:none" OnSelectedIndexChanged="WrkFlowGridChild_SelectedIndexChanged" OnDeleteCommand="gridWorkFlow_DeleteCommand">
                        <Columns>
                            <asp:ButtonColumn CommandName="Select" Text="Select" />
                            <asp:BoundColumn DataField="EventDate" HeaderText="Date" />
                            <asp:BoundColumn DataField="EntryType" HeaderText="Module" />
                            <asp:BoundColumn DataField="ActionBy" HeaderText="Action by" />
                            <asp:BoundColumn DataField="ActionBy" Visible="False" />
                            <asp:BoundColumn DataField="WorkFlowAction" HeaderText="Action" />
                            <asp:BoundColumn DataField="WorkFlowType" Visible="False" />
                            <asp:BoundColumn DataField="LinkedRecordID" Visible="False" />
                            <asp:BoundColumn DataField="SentTo" HeaderText="Sent to" />
                            <asp:BoundColumn DataField="Notes" HeaderText="Notes" />
                            <asp:BoundColumn DataField="WorkFlowId" Visible="False" />
                            <asp:ButtonColumn CommandName="Delete" Text="Delete" />
                        </Columns>
                    </asp:DataGrid>
                </ItemTemplate></asp:TemplateColumn>
                <asp:ButtonColumn CommandName="Select" Text="Select" />
                <asp:BoundColumn DataField="EventDate" HeaderText="Date" SortExpression="EventDate" />
                <asp:BoundColumn DataField="EntryType" HeaderText="Module" SortExpression="EntryType" />
                <asp:BoundColumn DataField="ActionBy" HeaderText="Action by" SortExpression="ActionBy" />
                <asp:BoundColumn DataField="EmpID" HeaderText="Employee" SortExpression="EmpID" />
                <asp:BoundColumn DataField="WorkFlowAction" HeaderText="Action" SortExpression="WorkFlowAction" />
                <asp:BoundColumn DataField="WorkFlowType" Visible="False" />
                <asp:BoundColumn DataField="LinkedRecordID" Visible="False" />
                <asp:BoundColumn DataField="RecordDate" HeaderText="Record date" SortExpression="RecordDate" />
                <asp:BoundColumn DataField="Notes" Visible="False" />
                <asp:BoundColumn DataField="WorkFlowId" Visible="False" />
                <asp:BoundColumn DataField="RecordDate" Visible="False" />
                <asp:BoundColumn DataField="RecordDate" Visible="False" />
                <asp:BoundColumn DataField="RecordDate" Visible="False" />
                <asp:BoundColumn DataField="RecordDate" Visible="False" />
                <asp:BoundColumn DataField="RecordDate" Visible="False" />
                <asp:ButtonColumn CommandName="Delete" Text="Delete" />
            </Columns>
        </asp:DataGrid>
        <asp:Label ID="lblMemo" runat="server" Text="Notes:" /><asp:TextBox ID="txtMemo" runat="server" TextMode="MultiLine" />
        <asp:HiddenField ID="currentDateString" runat="server" />
    </asp:Panel>
</form>
</body>
</HTML>
