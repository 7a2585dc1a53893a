<%@ Page Language="vb" AutoEventWireup="false" Codebehind="Terms.aspx.vb" Inherits="WebSuite.Terms"%>
<HTML>
<HEAD>
    <script src="../INC/clientScripts.js" type="text/javascript"></script>
    <script src="../includes/help.js" type="text/javascript"></script>
    <title>Terms</title>
</HEAD>
<body>
    <form id="Form1" method="post" runat="server">
        <asp:Panel id="pnlTB" runat="server"></asp:Panel>
        <asp:TextBox id="txtFind" runat="server" />
        <asp:ImageButton id="cmdFind" runat="server" />
        <asp:LinkButton id="lnkHelp" runat="server" />
        <asp:ImageButton id="cmdPrint" runat="server" />
        <asp:LinkButton id="lnkPrint" runat="server" />
        <asp:ImageButton id="cmdClose" runat="server" />
        <asp:LinkButton id="lnkClose" runat="server" />
        <asp:DataGrid id="gridTerm" runat="server" AutoGenerateColumns="False" ShowFooter="True" AllowPaging="True" PageSize="1000" PagerStyle-Visible="False">
            <Columns>
                <asp:TemplateColumn HeaderText="Name">
                    <ItemTemplate><asp:Label id="lblTermID" runat="server" Visible="False" Text='<%# Eval("TermID") %>' /><asp:Label id="lblName" runat="server" Text='<%# Eval("Name") %>' /></ItemTemplate>
                    <EditItemTemplate><asp:Label id="lblTermID" runat="server" Visible="False" Text='<%# Eval("TermID") %>' /><asp:TextBox id="txtEditName" runat="server" Text='<%# Eval("Name") %>' /></EditItemTemplate>
                    <FooterTemplate><asp:TextBox id="txtNewName" runat="server" /></FooterTemplate>
                </asp:TemplateColumn>
                <asp:TemplateColumn HeaderText="Days">
                    <ItemTemplate><asp:Label id="lblDays" runat="server" Text='<%# Eval("GraceDays") %>' /></ItemTemplate>
                    <EditItemTemplate><asp:TextBox id="txtEditDays" runat="server" Text='<%# Eval("GraceDays") %>' /></EditItemTemplate>
                    <FooterTemplate><asp:TextBox id="txtNewDays" runat="server" /></FooterTemplate>
                </asp:TemplateColumn>
                <asp:BoundColumn DataField="LastUpdated" HeaderText="Last Updated" ReadOnly="True" />
                <asp:EditCommandColumn EditText="Edit" UpdateText="Update" CancelText="Cancel" />
                <asp:TemplateColumn>
                    <ItemTemplate><asp:ImageButton id="imgDeleteButton" runat="server" CommandName="Delete" AlternateText="Delete" /></ItemTemplate>
                    <EditItemTemplate><asp:ImageButton id="imgDeleteButton" runat="server" CommandName="Delete" AlternateText="Delete" /></EditItemTemplate>
                    <FooterTemplate><asp:LinkButton id="lnkInsert" runat="server" CommandName="Insert" Text="Add" /></FooterTemplate>
                </asp:TemplateColumn>
            </Columns>
        </asp:DataGrid>
    </form>
</body>
</HTML>
