<%@ Page Language="vb" AutoEventWireup="false" Codebehind="AutoComplete.aspx.vb" Inherits="WebSuite.AutoComplete"%>
<HTML>
<HEAD>
    <script src="../INC/clientScripts.js" type="text/javascript"></script>
    <script src="../includes/help.js" type="text/javascript"></script>
    <title>Auto Complete</title>
</HEAD>
<body>
    <form id="Form1" method="post" runat="server">
        <asp:Panel id="pnlBottom" runat="server"></asp:Panel>
        <asp:Panel id="divSearch" runat="server"></asp:Panel>
        <asp:TextBox id="txtFind" runat="server" />
        <asp:ImageButton id="cmdFind" runat="server" />
        <asp:ImageButton id="cmdHelp" runat="server" />
        <asp:LinkButton id="lnkHelp" runat="server" />
        <asp:ImageButton id="cmdPrint" runat="server" />
        <asp:LinkButton id="lnkPrint" runat="server" />
        <asp:ImageButton id="cmdSave" runat="server" />
        <asp:LinkButton id="lnkSave" runat="server" />
        <asp:ImageButton id="cmdNew" runat="server" />
        <asp:LinkButton id="lnkNew" runat="server" />
        <asp:ImageButton id="cmdCancel" runat="server" />
        <asp:LinkButton id="lnkCancel" runat="server" />
        <asp:ImageButton id="cmdRefresh" runat="server" />
        <asp:LinkButton id="lnkRefresh" runat="server" />
        <asp:ImageButton id="cmdClose" runat="server" />
        <asp:LinkButton id="lnkClose" runat="server" />
        <asp:Label id="lblRows" runat="server" />
        <asp:DropDownList id="ddRows" runat="server" AutoPostBack="True" />
        <asp:Panel id="pnlMainContainer" runat="server"></asp:Panel>
        <asp:Panel id="pnlEdit" runat="server"></asp:Panel>
        <asp:Label id="lblACompID" runat="server" />
        <asp:TextBox id="txtAutoCompID" runat="server" />
        <asp:Label id="lblAutoCompText" runat="server" />
        <asp:TextBox id="txtAutoCompText" runat="server" />
        <asp:CheckBox id="chkEditIsShared" runat="server" />
        <asp:Panel id="pnlGrid" runat="server"></asp:Panel>
        <asp:DataGrid id="gridAutoComp" runat="server" AutoGenerateColumns="False" AllowPaging="True" AllowSorting="True">
            <Columns>
                <asp:TemplateColumn><HeaderTemplate><asp:CheckBox id="chkSelectHeader" runat="server" /></HeaderTemplate><ItemTemplate><asp:CheckBox id="chkSelected" runat="server" /></ItemTemplate></asp:TemplateColumn>
                <asp:BoundColumn DataField="ACompID" HeaderText="ID" SortExpression="ACompID" />
                <asp:ButtonColumn CommandName="Select" Text="Edit" />
                <asp:BoundColumn DataField="ACompText" HeaderText="Text" SortExpression="ACompText" />
                <asp:TemplateColumn HeaderText="Shared"><ItemTemplate><asp:CheckBox id="chkIsShared" runat="server" Enabled="False" Checked='<%# Convert.ToString(Eval("IsShared")) <> "" AndAlso Convert.ToString(Eval("IsShared")) <> "0" %>' /></ItemTemplate></asp:TemplateColumn>
                <asp:BoundColumn DataField="LastUpdated" HeaderText="Last Updated" SortExpression="LastUpdated" />
                <asp:TemplateColumn><ItemTemplate><asp:ImageButton id="imgDeleteButton" runat="server" CommandName="Delete" AlternateText="Delete" /></ItemTemplate></asp:TemplateColumn>
                <asp:BoundColumn DataField="EmployeeID" HeaderText="Owner" SortExpression="EmployeeID" />
            </Columns>
        </asp:DataGrid>
        <asp:HiddenField id="hdn_secruityshared" runat="server" />
    </form>
</body>
</HTML>
