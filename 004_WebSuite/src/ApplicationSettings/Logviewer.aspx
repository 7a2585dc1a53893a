<%@ Page Language="vb" AutoEventWireup="false" Codebehind="Logviewer.aspx.vb" Inherits="WebSuite.Logviewer"%>
<HTML>
<HEAD>
    <title>Log Viewer</title>
</HEAD>
<body>
    <form id="Form1" method="post" runat="server">
        <asp:Panel id="pnlTB" runat="server"></asp:Panel>
        <asp:LinkButton id="lnkHelp" runat="server" />
        <asp:ImageButton id="cmdPrint" runat="server" />
        <asp:LinkButton id="lnkPrint" runat="server" />
        <asp:ImageButton id="cmdRefresh" runat="server" />
        <asp:LinkButton id="lnkRefresh" runat="server" />
        <asp:ImageButton id="cmdClose" runat="server" />
        <asp:LinkButton id="lnkClose" runat="server" />
        <asp:Label id="lblRows" runat="server" />
        <asp:DropDownList id="ddRows" runat="server" />
        <asp:Panel id="Panel2" runat="server"></asp:Panel>
        <asp:Label id="lblViewBy" runat="server" />
        <asp:DropDownList id="cmbViewBy" runat="server" />
        <asp:Label id="lblAction" runat="server" />
        <asp:DropDownList id="cmbAction" runat="server" />
        <asp:Label id="Label1" runat="server" />
        <asp:DropDownList id="cmbPeriod" runat="server" />
        <asp:Panel id="pnlTo" runat="server"></asp:Panel>
        <asp:Label id="Label6" runat="server" />
        <asp:DropDownList id="ddToYear" runat="server" />
        <asp:DropDownList id="ddToDay" runat="server" />
        <asp:DropDownList id="ddToMonth" runat="server" />
        <asp:Panel id="pnlFrom" runat="server"></asp:Panel>
        <asp:Label id="Label7" runat="server" />
        <asp:DropDownList id="ddFromYear" runat="server" />
        <asp:DropDownList id="ddFromDay" runat="server" />
        <asp:DropDownList id="ddFromMonth" runat="server" />
        <asp:DataGrid id="gridLogviewer" runat="server" AutoGenerateColumns="False">
            <Columns>
            </Columns>
        </asp:DataGrid>
        <asp:Label id="lblStatus" runat="server" />
        <asp:HiddenField id="HiddenField1" runat="server" />
    </form>
</body>
</HTML>
