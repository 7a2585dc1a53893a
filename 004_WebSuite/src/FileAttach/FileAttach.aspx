<%@ Page Language="vb" AutoEventWireup="false" Codebehind="FileAttach.aspx.vb" Inherits="WebSuite.FileAttach_FileAttach"%>
<HTML>
<HEAD>
    <script src="../INC/clientScripts.js" type="text/javascript"></script>
    <script src="../includes/help.js" type="text/javascript"></script>
    <title>Linked Files</title>
</HEAD>
<body>
    <form id="form1" method="post" runat="server">
        <asp:Panel id="pnlTB" runat="server"></asp:Panel>
        <asp:LinkButton id="lnkHelp" runat="server" />
        <asp:ImageButton id="cmdNew" runat="server" />
        <asp:LinkButton id="lnkNew" runat="server" />
        <asp:ImageButton id="cmdRefresh" runat="server" />
        <asp:LinkButton id="lnkRefresh" runat="server" />
        <asp:ImageButton id="cmdClose" runat="server" />
        <asp:LinkButton id="lnkClose" runat="server" />
        <asp:GridView id="gridFileAttach" runat="server" AutoGenerateColumns="False" AllowSorting="True">
            <Columns>
                <asp:TemplateField HeaderText="File"><ItemTemplate><asp:HyperLink id="FileLink" runat="server" Text='<%# Eval("FileName") %>' /></ItemTemplate></asp:TemplateField>
                <asp:BoundField DataField="Location" HeaderText="Location" />
                <asp:TemplateField HeaderText="Description"><ItemTemplate><asp:TextBox id="txtDescription" runat="server" Text='<%# Eval("Description") %>' /></ItemTemplate></asp:TemplateField>
                <asp:BoundField DataField="LastUpdated" HeaderText="Last Updated" />
                <asp:BoundField DataField="LinkedFileID" />
                <asp:BoundField DataField="LinkedRecordID" Visible="False" />
                <asp:BoundField DataField="EntryType" Visible="False" />
                <asp:BoundField DataField="FileURL" Visible="False" />
                <asp:BoundField DataField="IsDirty" Visible="False" />
                <asp:CommandField ShowSelectButton="True" SelectText="Save" />
                <asp:CommandField ShowDeleteButton="True" />
            </Columns>
        </asp:GridView>
        <asp:Panel id="pnlMsg" runat="server"></asp:Panel>
        <asp:Label id="Label1" runat="server" />
    </form>
</body>
</HTML>
