<%@ Page Language="vb" AutoEventWireup="false" Codebehind="CustomLabel_CustomList.aspx.vb" Inherits="WebSuite.CustomLabel_CustomList"%>
<HTML>
<HEAD>
    <script src="../INC/clientScripts.js" type="text/javascript"></script>
    <script src="../includes/help.js" type="text/javascript"></script>
    <title>Custom List</title>
</HEAD>
<body>
    <form id="form1" method="post" runat="server">
        <asp:Panel id="Panel2" runat="server"></asp:Panel>
        <asp:ImageButton id="cmdHelp" runat="server" />
        <asp:LinkButton id="lnkHelp" runat="server" />
        <asp:ImageButton id="cmdDelete" runat="server" />
        <asp:LinkButton id="lnkDelete" runat="server" />
        <asp:ImageButton id="cmdSave" runat="server" />
        <asp:LinkButton id="lnkSave" runat="server" />
        <asp:ImageButton id="cmdNew" runat="server" />
        <asp:LinkButton id="lnkNew" runat="server" />
        <asp:ImageButton id="cmdCancel" runat="server" />
        <asp:LinkButton id="lnkCancel" runat="server" />
        <asp:ImageButton id="cmdClose" runat="server" />
        <asp:LinkButton id="lnkClose" runat="server" />
        <asp:Panel id="plnMain" runat="server"></asp:Panel>
        <asp:Label id="lblListName" runat="server" />
        <asp:DropDownList id="ddItemList" runat="server" AutoPostBack="True" />
        <asp:TextBox id="txtItemName" runat="server" />
        <asp:DataGrid id="gridList" runat="server" AutoGenerateColumns="False" ShowFooter="True">
            <Columns>
                <asp:TemplateColumn HeaderText="Description">
                    <ItemTemplate><asp:Label id="lblListDetailID" runat="server" Visible="False" Text='<%# Eval("ListDetailID") %>' /><asp:Label id="lblDescription" runat="server" Text='<%# Eval("Description") %>' /></ItemTemplate>
                    <EditItemTemplate><asp:Label id="lblListDetailID" runat="server" Visible="False" Text='<%# Eval("ListDetailID") %>' /><asp:TextBox id="txtEditDescription" runat="server" Text='<%# Eval("Description") %>' /></EditItemTemplate>
                    <FooterTemplate><asp:TextBox id="txtNewDescription" runat="server" /><asp:LinkButton id="lnkInsert" runat="server" CommandName="Insert" Text="Add" /></FooterTemplate>
                </asp:TemplateColumn>
                <asp:EditCommandColumn EditText="Edit" UpdateText="Update" CancelText="Cancel" />
                <asp:ButtonColumn CommandName="Delete" Text="Delete" />
            </Columns>
        </asp:DataGrid>
    </form>
</body>
</HTML>
