<%@ Page Language="vb" AutoEventWireup="false" Codebehind="UserManagement.aspx.vb" Inherits="WebSuite.UserManagement"%>
<HTML>
<HEAD runat="server">
    <script src="INC/clientScripts.js" type="text/javascript"></script>
    <script src="includes/help.js" type="text/javascript"></script>
    <title>UserManagement</title>
</HEAD>
<body>
    <form id="Form1" method="post" runat="server">
        <asp:Panel id="pnlTop" runat="server" />
        <asp:LinkButton id="lnkHelp" runat="server" Text="Help" />
        <asp:ImageButton id="ibtnSave" runat="server" />
        <asp:LinkButton id="ilnkbtnSave" runat="server" Text="ilnkbtnSave" />
        <asp:ImageButton id="ibtnRefresh" runat="server" />
        <asp:LinkButton id="ilnkbtnRefresh" runat="server" Text="ilnkbtnRefresh" />
        <asp:ImageButton id="ibtnReturn" runat="server" />
        <asp:LinkButton id="ilnkbtnReturn" runat="server" Text="ilnkbtnReturn" />
        <asp:Label id="lblRows" runat="server" />
        <asp:DropDownList id="ddRows" runat="server" AutoPostBack="True">
            <asp:ListItem>15</asp:ListItem>
            <asp:ListItem>20</asp:ListItem>
            <asp:ListItem>30</asp:ListItem>
            <asp:ListItem>40</asp:ListItem>
            <asp:ListItem>50</asp:ListItem>
            <asp:ListItem>100</asp:ListItem>
        </asp:DropDownList>
        <asp:Label id="lblShow" runat="server" />
        <asp:DropDownList id="ddShowList" runat="server" AutoPostBack="True">
            <asp:ListItem>All</asp:ListItem>
            <asp:ListItem>Employees Only</asp:ListItem>
            <asp:ListItem>Vendors Only</asp:ListItem>
            <asp:ListItem>Web Users Only</asp:ListItem>
        </asp:DropDownList>
        <asp:Panel id="Panel1" runat="server" />
        <asp:Label id="Label1" runat="server" />
        <asp:TextBox id="itxtnoOfLicense" runat="server" />
        <asp:Label id="Label2" runat="server" />
        <asp:TextBox id="itxtNoOfAssignedUsers" runat="server" />
        <asp:Label id="Label3" runat="server" />
        <asp:TextBox id="itxtNoOfAvailableLicense" runat="server" />
        <asp:DataGrid id="igridWebUsers" runat="server" AutoGenerateColumns="False" AllowPaging="True" AllowSorting="True" PageSize="15">
            <PagerStyle Position="TopAndBottom" />
            <Columns>
                <asp:TemplateColumn SortExpression="IsWebSuiteUser">
                    <HeaderTemplate>
                        <asp:CheckBox id="chkSelectHeader" runat="server" />
                    </HeaderTemplate>
                    <ItemTemplate>
                        <asp:CheckBox id="ichkWebUsers" runat="server" />
                    </ItemTemplate>
                </asp:TemplateColumn>
                <asp:BoundColumn DataField="EmployeeID" SortExpression="EmployeeID" HeaderText="ID" />
                <asp:BoundColumn DataField="EmpLName" SortExpression="EmpLName" HeaderText="Last Name" />
                <asp:BoundColumn DataField="EmpFName" SortExpression="EmpFName" HeaderText="First Name" />
                <asp:BoundColumn DataField="LoginID" SortExpression="LoginID" HeaderText="Login ID" />
                <asp:ButtonColumn CommandName="Select" Text="Password" />
            </Columns>
        </asp:DataGrid>
        <asp:Panel id="pnlMiddle" runat="server" />
        <asp:Label id="lblNewPwd" runat="server" />
        <asp:TextBox id="txtNewPwd" runat="server" TextMode="Password" />
        <asp:Label id="lblConfirmPwd" runat="server" />
        <asp:TextBox id="txtConfirmPwd" runat="server" TextMode="Password" />
        <asp:Button id="btnSavePassword" runat="server" />
        <asp:Button id="btnCancelPassword" runat="server" />
    </form>
</body>
</HTML>
