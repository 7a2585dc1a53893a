<%@ Page Language="vb" AutoEventWireup="false" Codebehind="Terms.aspx.vb" Inherits="WebSuite.Terms"%>
<HTML>
<HEAD>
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
        <asp:DataGrid id="gridTerm" runat="server" AutoGenerateColumns="False">
            <Columns>
            </Columns>
        </asp:DataGrid>
    </form>
</body>
</HTML>
