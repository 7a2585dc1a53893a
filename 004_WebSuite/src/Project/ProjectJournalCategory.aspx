<%@ Page Language="vb" AutoEventWireup="false" Codebehind="ProjectJournalCategory.aspx.vb" Inherits="WebSuite.Project_ProjectJournalCategory"%>
<HTML>
<HEAD>
    <script src="../INC/clientScripts.js" type="text/javascript"></script>
    <script src="../includes/help.js" type="text/javascript"></script>
    <title>Journal Categories</title>
</HEAD>
<body>
    <form id="form1" method="post" runat="server">
        <asp:Panel ID="pnlTB" runat="server"></asp:Panel>
        <asp:LinkButton ID="lnkHelp" runat="server">lnkHelp</asp:LinkButton>
        <asp:ImageButton ID="cmdPrint" runat="server" AlternateText="cmdPrint" />
        <asp:LinkButton ID="lnkPrint" runat="server">lnkPrint</asp:LinkButton>
        <asp:ImageButton ID="cmdNew" runat="server" AlternateText="cmdNew" />
        <asp:LinkButton ID="lnkNew" runat="server">lnkNew</asp:LinkButton>
        <asp:ImageButton ID="cmdClose" runat="server" AlternateText="cmdClose" />
        <asp:LinkButton ID="lnkClose" runat="server">lnkClose</asp:LinkButton>
        <asp:DataGrid ID="gridJournalCategory" runat="server" AutoGenerateColumns="False" AllowPaging="True" AllowCustomPaging="True" AllowSorting="True" PageSize="15">
            <Columns>
                <asp:TemplateColumn>
                    <ItemTemplate>
                        <asp:Label ID="lblJTypeID" runat="server" Visible="False" Text='<%# Eval("JTypeID") %>'></asp:Label>
                        <asp:Label ID="IsSystemType" runat="server" Visible="False" Text='<%# Eval("IsSystemType") %>'></asp:Label>
                        <asp:Label ID="lblisInActive" runat="server" Visible="False" Text='<%# Eval("IsInActive") %>'></asp:Label>
                    </ItemTemplate>
                </asp:TemplateColumn>
                <asp:TemplateColumn HeaderText="Type" SortExpression="JType">
                    <ItemTemplate><asp:Label ID="JType" runat="server" Text='<%# Eval("JType") %>'></asp:Label></ItemTemplate>
                </asp:TemplateColumn>
                <asp:TemplateColumn HeaderText="Description" SortExpression="Description">
                    <ItemTemplate><asp:Label ID="lblJournalDescription" runat="server" Text='<%# Eval("Description") %>'></asp:Label></ItemTemplate>
                    <EditItemTemplate>
                        <asp:Label ID="lblJournalDescription" runat="server" Visible="False" Text='<%# Eval("Description") %>'></asp:Label>
                        <asp:TextBox ID="txtEditDescription" runat="server" Text='<%# Eval("Description") %>'></asp:TextBox>
                    </EditItemTemplate>
                    <FooterTemplate><asp:TextBox ID="txtNewDescription" runat="server"></asp:TextBox></FooterTemplate>
                </asp:TemplateColumn>
                <asp:TemplateColumn HeaderText="Inactive">
                    <ItemTemplate><asp:CheckBox ID="chkInActive" runat="server" /></ItemTemplate>
                    <FooterTemplate><asp:CheckBox ID="chkNewInActive" runat="server" /></FooterTemplate>
                </asp:TemplateColumn>
                <asp:BoundColumn DataField="LastUpdated" HeaderText="Last Updated" ReadOnly="True"></asp:BoundColumn>
                <asp:EditCommandColumn EditText="Edit" UpdateText="Update" CancelText="Cancel"></asp:EditCommandColumn>
                <asp:TemplateColumn>
                    <ItemTemplate><asp:ImageButton ID="imgDeleteButton" runat="server" CommandName="Delete" AlternateText="Delete" /></ItemTemplate>
                    <FooterTemplate><asp:LinkButton ID="lnkInsert" runat="server" CommandName="Insert">Add</asp:LinkButton></FooterTemplate>
                </asp:TemplateColumn>
            </Columns>
        </asp:DataGrid>
    </form>
</body>
</HTML>
