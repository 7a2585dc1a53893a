<%@ Page Language="vb" AutoEventWireup="false" Codebehind="Report_View.aspx.vb" Inherits="WebSuite.Report_View"%>
<%@ Register TagPrefix="CR" Namespace="CrystalDecisions.Web" Assembly="WebSuite" %>
<HTML>
<HEAD>
    <script src="../INC/clientScripts.js" type="text/javascript"></script>
    <script src="../includes/help.js" type="text/javascript"></script>
    <title>Report Viewer</title>
</HEAD>
<body>
    <form id="Form1" method="post" runat="server">
        <asp:Panel ID="pnlToolBar" runat="server">
            <asp:Panel ID="pnlHeaderLeft" runat="server">
                <asp:LinkButton ID="lnkfirst" runat="server">First</asp:LinkButton>
                <asp:LinkButton ID="lnkprev" runat="server">Previous</asp:LinkButton>
                <asp:LinkButton ID="lnknext" runat="server">Next</asp:LinkButton>
                <asp:LinkButton ID="lnklnklast" runat="server">Last</asp:LinkButton>
                <asp:Label ID="lblSortText" runat="server" Text="Sort by"></asp:Label>
                <asp:DropDownList ID="cmbSort" runat="server"></asp:DropDownList>
                <asp:ImageButton ID="btnSortAsc" runat="server" AlternateText="Ascending" />
                <asp:ImageButton ID="btnSortDesc" runat="server" AlternateText="Descending" />
                <asp:Label ID="lblTotalRecords" runat="server"></asp:Label>
            </asp:Panel>
            <asp:Panel ID="pnlHeaderRight" runat="server">
                <asp:DropDownList ID="cmbExportType" runat="server"></asp:DropDownList>
                <asp:LinkButton ID="lnkExport" runat="server">Export</asp:LinkButton>
                <asp:ImageButton ID="cmdPrint" runat="server" AlternateText="Print" />
                <asp:LinkButton ID="lnkPrint" runat="server">Print</asp:LinkButton>
                <asp:ImageButton ID="cmdEmail" runat="server" AlternateText="E-mail" />
                <asp:ListBox ID="ListEmail" runat="server" style="display:none"><asp:ListItem Value="0">PDF</asp:ListItem><asp:ListItem Value="1">Excel</asp:ListItem><asp:ListItem Value="2">Word</asp:ListItem></asp:ListBox>
                <asp:LinkButton ID="lnkHelp" runat="server">Help</asp:LinkButton>
                <asp:ImageButton ID="cmdClose" runat="server" AlternateText="Close" />
                <asp:LinkButton ID="lnkClose" runat="server">Close</asp:LinkButton>
                <asp:ImageButton ID="cmdClosepage" runat="server" AlternateText="Close page" />
            </asp:Panel>
        </asp:Panel>
        <asp:Panel ID="Panel3" runat="server">
            <asp:Panel ID="Panel22" runat="server">
                <asp:Label ID="Label3" runat="server"></asp:Label>
                <asp:Label ID="Label2" runat="server"></asp:Label>
                <asp:Label ID="lblReportIndex" runat="server" style="display:none"></asp:Label>
            </asp:Panel>
            <asp:Label ID="Label1" runat="server"></asp:Label>
            <asp:Panel ID="pnlReportViewer" runat="server">
                <CR:CrystalReportViewer ID="CrystalReportViewer1" runat="server" />
            </asp:Panel>
        </asp:Panel>
        <asp:Panel ID="Panel1" runat="server" Visible="false">
            <asp:Button ID="Button1" runat="server" Text="OK" />
        </asp:Panel>
    </form>
</body>
</HTML>
