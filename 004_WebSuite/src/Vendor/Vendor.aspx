<%@ Page Language="vb" AutoEventWireup="false" Codebehind="Vendor.aspx.vb" Inherits="WebSuite.Vendor_Vendor"%>
<HTML>
<HEAD>
    <script src="../INC/clientScripts.js" type="text/javascript"></script>
    <script src="../includes/help.js" type="text/javascript"></script>
    <title>Vendors</title>
</HEAD>
<body>
    <form id="form1" method="post" runat="server">
        <asp:HiddenField ID="hdnVendorFocus" runat="server" />
        <asp:Panel ID="pnlBottom" runat="server">
            <asp:TextBox ID="txtFind" runat="server" />
            <asp:ImageButton ID="cmdFind" runat="server" AlternateText="Find" />
            <asp:ImageButton ID="cmdNew" runat="server" AlternateText="New" />
            <asp:LinkButton ID="lnkNew" runat="server">New</asp:LinkButton>
            <asp:ImageButton ID="cmdPrint" runat="server" AlternateText="Print" />
            <asp:LinkButton ID="lnkPrint" runat="server">Print</asp:LinkButton>
            <asp:ImageButton ID="cmdHelp" runat="server" AlternateText="Help" />
            <asp:LinkButton ID="lnkHelp" runat="server">Help</asp:LinkButton>
            <asp:ImageButton ID="cmdClose" runat="server" AlternateText="Close" />
            <asp:LinkButton ID="lnkClose" runat="server">Close</asp:LinkButton>
            <asp:Label ID="Label3" runat="server">Rows:</asp:Label>
            <asp:DropDownList ID="ddRows" runat="server" AutoPostBack="True" />
            <asp:CheckBox ID="chk_Status" runat="server" Text="Active only" AutoPostBack="True" />
        </asp:Panel>
        <asp:DataGrid ID="gridEmp" runat="server" AutoGenerateColumns="False" AllowPaging="True" AllowCustomPaging="True" AllowSorting="True">
            <Columns>
                <asp:TemplateColumn>
                    <ItemTemplate>
                        <asp:ImageButton ID="imgDeleteButton" runat="server" CommandName="Delete" AlternateText="Delete" />
                    </ItemTemplate>
                </asp:TemplateColumn>
                <asp:BoundColumn DataField="EmployeeID" SortExpression="EmployeeID" HeaderText="ID" />
                <asp:BoundColumn DataField="EmpCompany" SortExpression="EmpCompany" HeaderText="Company Name" />
                <asp:BoundColumn DataField="EmpLName" SortExpression="EmpLName" HeaderText="Last Name" />
                <asp:BoundColumn DataField="EmpFName" SortExpression="EmpFName" HeaderText="First Name" />
                <asp:BoundColumn DataField="EmpTitle" SortExpression="EmpTitle" HeaderText="Title" />
                <asp:BoundColumn DataField="Status" SortExpression="Status" HeaderText="Status" />
            </Columns>
        </asp:DataGrid>
    </form>
</body>
</HTML>
