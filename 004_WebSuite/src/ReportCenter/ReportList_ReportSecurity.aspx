<%@ Page Language="vb" AutoEventWireup="false" Codebehind="ReportList_ReportSecurity.aspx.vb" Inherits="WebSuite.ReportList_ReportSecurity"%>
<HTML>
<HEAD>
    <script src="../INC/clientScripts.js" type="text/javascript"></script>
    <script src="../includes/help.js" type="text/javascript"></script>
    <title>Report Security</title>
</HEAD>
<body>
    <form id="Form1" method="post" runat="server">
        <div id="Head1" runat="server"></div>
        <asp:Panel ID="Panel2" runat="server"></asp:Panel>
        <asp:Label ID="Label3" runat="server" Text="Label3" />
        <asp:Panel ID="pnlBottom" runat="server"></asp:Panel>
        <asp:Label ID="Label1" runat="server" Text="Label1" />
        <asp:TextBox ID="txtEmpID" runat="server" />
        <asp:Label ID="Label2" runat="server" Text="Label2" />
        <asp:DropDownList ID="ddRows" runat="server" />
        <asp:ImageButton ID="cmdClose" runat="server" AlternateText="cmdClose" />
        <asp:ImageButton ID="cmdPrint" runat="server" AlternateText="cmdPrint" />
        <asp:ImageButton ID="cmdSave" runat="server" AlternateText="cmdSave" />
        <asp:ImageButton ID="cmdHelp" runat="server" AlternateText="cmdHelp" />
        <asp:LinkButton ID="lnkClose" runat="server" Text="lnkClose" />
        <asp:LinkButton ID="lnkHelp" runat="server" Text="lnkHelp" />
        <asp:LinkButton ID="lnkPrint" runat="server" Text="lnkPrint" />
        <asp:LinkButton ID="lnkSave" runat="server" Text="lnkSave" />
        <asp:DataGrid ID="gridReportSecurity" runat="server" AutoGenerateColumns="False" AllowPaging="True" AllowSorting="True">
            <Columns>
                <asp:BoundColumn DataField="ReportID" HeaderText="ReportID" />
                <asp:BoundColumn DataField="ReportName" HeaderText="Report Name" SortExpression="ReportName" />
                <asp:BoundColumn DataField="ReportGroup" HeaderText="Group" SortExpression="ReportGroup" />
                <asp:BoundColumn DataField="ReportFileName" HeaderText="Report File" SortExpression="ReportFileName" />
                <asp:TemplateColumn HeaderText="Allow">
                    <HeaderTemplate><asp:CheckBox ID="chkHeader" runat="server" /></HeaderTemplate>
                    <ItemTemplate><asp:CheckBox ID="ChkAsn" runat="server" Checked='<%# CInt(Eval("Allow")) <> 0 %>' /></ItemTemplate>
                </asp:TemplateColumn>
            </Columns>
        </asp:DataGrid>
    </form>
</body>
</HTML>
