<%@ Page Language="vb" AutoEventWireup="false" Codebehind="Terms.aspx.vb" Inherits="WebSuite.Terms"%>
<HTML>
<HEAD>
    <title>Terms</title>
</HEAD>
<body>
    <form id="Form1" method="post" runat="server">
        <asp:Panel id="pnlTB" runat="server" />
        <asp:TextBox id="txtFind" runat="server" />
        <asp:ImageButton id="cmdFind" runat="server" AlternateText="Find" />
        <asp:LinkButton id="lnkHelp" runat="server" Text="Help" />
        <asp:ImageButton id="cmdPrint" runat="server" AlternateText="Print" />
        <asp:LinkButton id="lnkPrint" runat="server" Text="Print" />
        <asp:ImageButton id="cmdClose" runat="server" AlternateText="Close" />
        <asp:LinkButton id="lnkClose" runat="server" Text="Close" />
        <asp:DataGrid id="gridTerm" runat="server" AutoGenerateColumns="False" ShowFooter="True" AllowSorting="True">
            <Columns>
                <asp:TemplateColumn Visible="False"><ItemTemplate><asp:Label id="lblTermID" runat="server" Text='<%# Eval("TermID") %>' /></ItemTemplate><EditItemTemplate><asp:Label id="lblTermID" runat="server" Text='<%# Eval("TermID") %>' /></EditItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn HeaderText="Name" SortExpression="Name"><ItemTemplate><%# Eval("Name") %></ItemTemplate><EditItemTemplate><asp:TextBox id="txtEditName" runat="server" Text='<%# Eval("Name") %>' /></EditItemTemplate><FooterTemplate><asp:TextBox id="txtNewName" runat="server" /></FooterTemplate></asp:TemplateColumn>
                <asp:TemplateColumn HeaderText="Grace days" SortExpression="GraceDays"><ItemTemplate><%# Eval("GraceDays") %></ItemTemplate><EditItemTemplate><asp:TextBox id="txtEditDays" runat="server" Text='<%# Eval("GraceDays") %>' /></EditItemTemplate><FooterTemplate><asp:TextBox id="txtNewDays" runat="server" /></FooterTemplate></asp:TemplateColumn>
                <asp:EditCommandColumn EditText="Edit" UpdateText="Update" CancelText="Cancel" />
                <asp:TemplateColumn><ItemTemplate><asp:ImageButton id="imgDeleteButton" runat="server" CommandName="Delete" AlternateText="Delete" /></ItemTemplate><FooterTemplate><asp:LinkButton id="lnkAddNew" runat="server" CommandName="Insert" Text="Add" /></FooterTemplate></asp:TemplateColumn>
            </Columns>
        </asp:DataGrid>
    </form>
</body>
</HTML>
