<%@ Page Language="vb" AutoEventWireup="false" Codebehind="LinkedDocuments.aspx.vb" Inherits="WebSuite.FileAttach_LinkedDocuments"%>
<HTML>
<HEAD>
    <script src="../INC/clientScripts.js" type="text/javascript"></script>
    <script src="../includes/help.js" type="text/javascript"></script>
    <script src="../includes/ServerEventHA.js" type="text/javascript"></script>
    <script src="../Shared/CustomDateValidation.js" type="text/javascript"></script>
    <title>Linked Documents</title>
</HEAD>
<body>
    <form id="form1" method="post" runat="server">
        <asp:Panel id="pnlCommands" runat="server"></asp:Panel>
        <asp:LinkButton id="lnkHelp" runat="server" />
        <asp:ImageButton id="cmdRefresh" runat="server" />
        <asp:LinkButton id="lnkRefresh" runat="server" />
        <asp:ImageButton id="cmdClose" runat="server" />
        <asp:LinkButton id="lnkClose" runat="server" />
        <asp:Panel id="pnlMain" runat="server"></asp:Panel>
        <asp:Label id="lblViewBy" runat="server" />
        <asp:DropDownList id="ddViewBy" runat="server" AutoPostBack="True" />
        <asp:Label id="lblPeriod" runat="server" />
        <asp:DropDownList id="ddPeriod" runat="server" AutoPostBack="True"><asp:ListItem>All</asp:ListItem><asp:ListItem>This Month</asp:ListItem><asp:ListItem>Last Month</asp:ListItem><asp:ListItem>As of Last Month</asp:ListItem><asp:ListItem>Custom</asp:ListItem></asp:DropDownList>
        <asp:Label id="Label4" runat="server" />
        <asp:Panel id="pnlDateFrom" runat="server"></asp:Panel>
        <asp:DropDownList id="ddMonthFrom" runat="server" />
        <asp:DropDownList id="ddDayFrom" runat="server" />
        <asp:DropDownList id="ddYearFrom" runat="server" />
        <img id="ImgCalendarFrom" runat="server" />
        <asp:Label id="lblToday" runat="server" />
        <asp:Panel id="pnlDateTo" runat="server"></asp:Panel>
        <asp:DropDownList id="ddMonthTo" runat="server" />
        <asp:DropDownList id="ddDayTo" runat="server" />
        <asp:DropDownList id="ddYearTo" runat="server" />
        <img id="ImgCalendarTo" runat="server" />
        <div id="divFromTo" runat="server"></div>
        <asp:TextBox id="txtFrom" runat="server" />
        <asp:Image id="lstFromID" runat="server" />
        <asp:Label id="Label5" runat="server" />
        <asp:TextBox id="txtTo" runat="server" />
        <asp:Image id="lstToID" runat="server" />
        <asp:Label id="lblToday0" runat="server" />
        <asp:DataGrid id="gridLinkedDocuments" runat="server" AutoGenerateColumns="False" AllowPaging="True" AllowCustomPaging="True" AllowSorting="True" PageSize="15">
            <Columns>
                <asp:BoundColumn DataField="LinkedFileID" Visible="False" />
                <asp:BoundColumn DataField="LinkedRecordID" Visible="False" />
                <asp:BoundColumn DataField="EntryType" Visible="False" />
                <asp:BoundColumn DataField="LastUpdated" HeaderText="Date" SortExpression="LastUpdated" />
                <asp:BoundColumn DataField="LinkedRecordID" HeaderText="Item ID" SortExpression="LinkedRecordID" />
                <asp:BoundColumn HeaderText="Module" />
                <asp:TemplateColumn HeaderText="Description"><ItemTemplate><asp:TextBox id="txtDescription" runat="server" Text='<%# Eval("Description") %>' /></ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn HeaderText="File"><ItemTemplate><asp:HyperLink id="FileLink" runat="server" /></ItemTemplate></asp:TemplateColumn>
                <asp:BoundColumn DataField="EmployeeID" HeaderText="User" SortExpression="EmployeeID" />
                <asp:BoundColumn DataField="FileURL" Visible="False" />
                <asp:ButtonColumn CommandName="Select" Text="Save" />
                <asp:ButtonColumn CommandName="Delete" Text="Delete" />
            </Columns>
        </asp:DataGrid>
    </form>
</body>
</HTML>
