<%@ Page Language="vb" AutoEventWireup="false" Codebehind="Project.aspx.vb" Inherits="WebSuite.Project"%>
<HTML>
<HEAD>
    <script src="../INC/clientScripts.js" type="text/javascript"></script>
    <script src="../includes/help.js" type="text/javascript"></script>
    <title>Projects</title>
</HEAD>
<body>
    <form id="form1" method="post" runat="server">
        <asp:Panel ID="pnlBottom" runat="server">
            <asp:TextBox ID="txtFind" runat="server"></asp:TextBox>
            <asp:ImageButton ID="cmdFind" runat="server" AlternateText="Find" />
            <asp:ImageButton ID="cmdNew" runat="server" AlternateText="New" /><asp:LinkButton ID="lnkNew" runat="server">New</asp:LinkButton>
            <asp:ImageButton ID="cmdChange" runat="server" AlternateText="Change" /><asp:LinkButton ID="lnkChange" runat="server">Project Change</asp:LinkButton>
            <asp:ImageButton ID="cmdPrint" runat="server" AlternateText="Print" /><asp:LinkButton ID="lnkPrint" runat="server">Print</asp:LinkButton>
            <asp:ImageButton ID="cmdHelp" runat="server" AlternateText="Help" /><asp:LinkButton ID="lnkHelp" runat="server">Help</asp:LinkButton>
            <asp:ImageButton ID="cmdClose" runat="server" AlternateText="Close" /><asp:LinkButton ID="lnkClose" runat="server">Close</asp:LinkButton>
            <asp:Label ID="Label3" runat="server" Text="Rows"></asp:Label>
            <asp:DropDownList ID="ddRows" runat="server" AutoPostBack="True"></asp:DropDownList>
            <asp:CheckBox ID="chkShowActive" runat="server" Text="Show active only" AutoPostBack="True" />
            <asp:LinkButton ID="LnkBtnShowMoreCols" runat="server">More columns</asp:LinkButton>
        </asp:Panel>
        <asp:DataGrid ID="gridProject" runat="server" AutoGenerateColumns="False" AllowPaging="True" AllowCustomPaging="True" AllowSorting="True">
            <Columns>
                <asp:TemplateColumn>
                    <ItemTemplate>
                        <asp:ImageButton ID="ImageP" runat="server" CommandName="Expand" ImageUrl="~/images/treeLineImages/tplus.gif" Enabled="False" />
                        <asp:DataGrid ID="projGridChild1" runat="server" AutoGenerateColumns="False" OnItemDataBound="HprojGridChild_ItemDataBound" OnSelectedIndexChanged="HprojGridChild_SelectedIndexChanged" style="display:none">
                            <Columns>
                                <asp:TemplateColumn>
                                    <ItemTemplate>
                                        <asp:ImageButton ID="ImageP" runat="server" CommandName="Select" ImageUrl="~/images/treeLineImages/tplus.gif" Enabled="False" />
                                        <asp:DataGrid ID="projGridChild2" runat="server" AutoGenerateColumns="False" OnItemDataBound="HprojGridChild2_ItemDataBound" OnSelectedIndexChanged="HprojGridChild_SelectedIndexChanged">
                                            <Columns>
                                                <asp:TemplateColumn>
                                                    <ItemTemplate>
                                                        <asp:ImageButton ID="ImageP" runat="server" CommandName="Select" ImageUrl="~/images/treeLineImages/tplus.gif" Enabled="False" />
                                                        <asp:DataGrid ID="projGridChild3" runat="server" AutoGenerateColumns="False" OnItemDataBound="HprojGridChild3_ItemDataBound">
                                                            <Columns>
                                                                <asp:TemplateColumn><ItemTemplate><asp:ImageButton ID="ImageP" runat="server" ImageUrl="~/images/treeLineImages/tplus.gif" Enabled="False" /></ItemTemplate></asp:TemplateColumn>
                                                                <asp:TemplateColumn></asp:TemplateColumn>
                                                                <asp:BoundColumn DataField="ProjectID" HeaderText="Project ID"></asp:BoundColumn>
                                                                <asp:BoundColumn DataField="ProjectName" HeaderText="Name"></asp:BoundColumn>
                                                                <asp:BoundColumn DataField="EmployeeID" HeaderText="Manager"></asp:BoundColumn>
                                                                <asp:BoundColumn DataField="ClientID" HeaderText="Client"></asp:BoundColumn>
                                                                <asp:BoundColumn DataField="ProjectStatus" HeaderText="Status"></asp:BoundColumn>
                                                            </Columns>
                                                        </asp:DataGrid>
                                                    </ItemTemplate>
                                                </asp:TemplateColumn>
                                                <asp:TemplateColumn></asp:TemplateColumn>
                                                <asp:BoundColumn DataField="ProjectID" HeaderText="Project ID"></asp:BoundColumn>
                                                <asp:BoundColumn DataField="ProjectName" HeaderText="Name"></asp:BoundColumn>
                                                <asp:BoundColumn DataField="EmployeeID" HeaderText="Manager"></asp:BoundColumn>
                                                <asp:BoundColumn DataField="ClientID" HeaderText="Client"></asp:BoundColumn>
                                                <asp:BoundColumn DataField="ProjectStatus" HeaderText="Status"></asp:BoundColumn>
                                            </Columns>
                                        </asp:DataGrid>
                                    </ItemTemplate>
                                </asp:TemplateColumn>
                                <asp:TemplateColumn></asp:TemplateColumn>
                                <asp:BoundColumn DataField="ProjectID" HeaderText="Project ID"></asp:BoundColumn>
                                <asp:BoundColumn DataField="ProjectName" HeaderText="Name"></asp:BoundColumn>
                                <asp:BoundColumn DataField="EmployeeID" HeaderText="Manager"></asp:BoundColumn>
                                <asp:BoundColumn DataField="ClientID" HeaderText="Client"></asp:BoundColumn>
                                <asp:BoundColumn DataField="ProjectStatus" HeaderText="Status"></asp:BoundColumn>
                            </Columns>
                        </asp:DataGrid>
                    </ItemTemplate>
                </asp:TemplateColumn>
                <asp:TemplateColumn>
                    <ItemTemplate><asp:ImageButton ID="imgDeleteButton" runat="server" CommandName="Delete" AlternateText="Delete" ImageUrl="~/images/delete.gif" /></ItemTemplate>
                </asp:TemplateColumn>
                <asp:BoundColumn DataField="ProjectID" SortExpression="ProjectID" HeaderText="Project ID"></asp:BoundColumn>
                <asp:BoundColumn DataField="ProjectName" SortExpression="ProjectName" HeaderText="Project Name"></asp:BoundColumn>
                <asp:BoundColumn DataField="EmployeeID" SortExpression="EmployeeID" HeaderText="Manager"></asp:BoundColumn>
                <asp:BoundColumn DataField="ClientID" SortExpression="ClientID" HeaderText="Client"></asp:BoundColumn>
                <asp:BoundColumn DataField="ProjectStatus" SortExpression="ProjectStatus" HeaderText="Status"></asp:BoundColumn>
                <asp:BoundColumn DataField="LastUpdated" SortExpression="LastUpdated" HeaderText="Last Updated"></asp:BoundColumn>
                <asp:BoundColumn DataField="ParentProjectID" SortExpression="ParentProjectID" HeaderText="Parent"></asp:BoundColumn>
                <asp:BoundColumn DataField="ProjectConType" SortExpression="ProjectConType" HeaderText="Contract Type"></asp:BoundColumn>
            </Columns>
        </asp:DataGrid>
        <asp:HiddenField ID="Hidden3" runat="server" />
        <asp:HiddenField ID="hidSelectedRow" runat="server" />
        <asp:HiddenField ID="hdnScrollPos" runat="server" />
    </form>
</body>
</HTML>
