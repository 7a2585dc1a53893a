<%@ Page Language="vb" AutoEventWireup="false" Codebehind="Employee.aspx.vb" Inherits="WebSuite.Employee_Employee"%>
<HTML>
<HEAD runat="server">
    <script src="../INC/clientScripts.js" type="text/javascript"></script>
    <script src="../includes/help.js" type="text/javascript"></script>
    <title>Employee_Employee</title>
</HEAD>
<body>
    <form id="form1" method="post" runat="server">
        <asp:Panel id="pnlBottom" runat="server" />
        <asp:TextBox id="txtFind" runat="server" />
        <asp:ImageButton id="cmdFind" runat="server" />
        <asp:ImageButton id="cmdHelp" runat="server" />
        <asp:LinkButton id="lnkHelp" runat="server" Text="Help" />
        <asp:ImageButton id="cmdPrint" runat="server" />
        <asp:LinkButton id="lnkPrint" runat="server" Text="Print" />
        <asp:ImageButton id="cmdNew" runat="server" />
        <asp:LinkButton id="lnkNew" runat="server" Text="New" />
        <asp:ImageButton id="cmdClose" runat="server" />
        <asp:LinkButton id="lnkClose" runat="server" Text="Close" />
        <asp:Label id="Label2" runat="server" />
        <asp:DropDownList id="ddRows" runat="server" AutoPostBack="True" />
        <asp:CheckBox id="chk_Status" runat="server" Text="Active only" AutoPostBack="True" />
        <asp:DataGrid id="gridEmp" runat="server" AutoGenerateColumns="False" AllowPaging="True" AllowCustomPaging="True" AllowSorting="True">
            <Columns>
                <asp:TemplateColumn>
                    <ItemTemplate>
                        <asp:ImageButton id="imgDeleteButton" runat="server" CommandName="Delete" AlternateText="Delete" />
                    </ItemTemplate>
                </asp:TemplateColumn>
                <asp:BoundColumn DataField="EmployeeID" SortExpression="EmployeeID" HeaderText="Employee ID" />
                <asp:BoundColumn DataField="EmpDepartment" SortExpression="EmpDepartment" HeaderText="Department" />
                <asp:BoundColumn DataField="EmpLName" SortExpression="EmpLName" HeaderText="Last Name" />
                <asp:BoundColumn DataField="EmpFName" SortExpression="EmpFName" HeaderText="First Name" />
                <asp:BoundColumn DataField="EmpTitle" SortExpression="EmpTitle" HeaderText="Title" />
                <asp:BoundColumn DataField="Status" SortExpression="Status" HeaderText="Status" />
            </Columns>
        </asp:DataGrid>
        <asp:HiddenField id="txtDecPlaces" runat="server" />
        <asp:HiddenField id="hidSelectedRow" runat="server" />
        <asp:ImageButton id="cmdChange" runat="server" />
        <asp:LinkButton id="lnkChange" runat="server" Text="Change" />
    </form>
</body>
</HTML>
