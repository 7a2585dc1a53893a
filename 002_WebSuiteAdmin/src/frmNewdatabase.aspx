<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="frmNewdatabase.aspx.vb" Inherits="WebSuiteAdmin.frmNewdatabase" %>

<HTML>
<HEAD>
    <title>Company Data File</title>
</HEAD>
<body>
    <form id="Form1" method="post" runat="server">
        <asp:Label id="lblCompany" runat="server">Company Data File</asp:Label>
        <asp:HyperLink id="Hyperlink1" runat="server">Home</asp:HyperLink>
        <asp:Label id="lblVersion" runat="server"></asp:Label>
        <asp:Panel id="Panel1" runat="server">
            <asp:Label id="lblCaption" runat="server"></asp:Label>
            <asp:LinkButton id="lnkHelp" runat="server">Help</asp:LinkButton>
            <asp:ImageButton id="cmdHelp" runat="server" AlternateText="Help"></asp:ImageButton>
        </asp:Panel>
        <asp:Label id="lblTips" runat="server"></asp:Label>
        <asp:Panel id="pnlLogin" runat="server">
            <asp:Label id="lblCompanyName" runat="server">Company Name</asp:Label>
            <asp:TextBox id="txtCompanyName" runat="server"></asp:TextBox><br>
            <asp:Label id="lblDBName" runat="server">Database Name</asp:Label>
            <asp:TextBox id="txtDatabaseName" runat="server"></asp:TextBox>
            <asp:Image id="cmdBrowse" runat="server" AlternateText="Browse"></asp:Image><br>
            <asp:Label id="lblPassword" runat="server">Data File Password</asp:Label>
            <asp:TextBox id="txtPassword" runat="server" TextMode="Password"></asp:TextBox><br>
            <asp:CheckBox id="chkSQLDB" runat="server" Text="SQL Server database"></asp:CheckBox>
        </asp:Panel>
        <asp:Panel id="pnlSQLServer" runat="server">
            <asp:Label id="lblServerName" runat="server">SQL Server Name</asp:Label>
            <asp:TextBox id="txtSQLServerName" runat="server"></asp:TextBox><br>
            <asp:CheckBox id="chkUseWinAuth" runat="server" Text="Use Windows authentication"></asp:CheckBox><br>
            <asp:Label id="lblSQLUserID" runat="server">User ID</asp:Label>
            <asp:TextBox id="txtSQLUserID" runat="server"></asp:TextBox><br>
            <asp:Label id="lblSQLPassword" runat="server">Password</asp:Label>
            <asp:TextBox id="txtSQLPassword" runat="server" TextMode="Password"></asp:TextBox>
        </asp:Panel>
        <asp:Panel id="pnlFileAttachment" runat="server">
            <asp:Label id="lblFileAttachment" runat="server">File Attachment Folder</asp:Label>
            <asp:TextBox id="txtFileAttachment" runat="server"></asp:TextBox>
            <asp:Image id="cmdBrowseFileLink" runat="server" AlternateText="Browse"></asp:Image>
        </asp:Panel>
        <asp:Panel id="pnlReportsLocation" runat="server">
            <asp:Label id="lblReportsLocation" runat="server">Reports Folder</asp:Label>
            <asp:TextBox id="txtReportsLocation" runat="server"></asp:TextBox>
            <asp:Image id="cmdBrowseReports" runat="server" AlternateText="Browse"></asp:Image><br>
            <asp:Label id="lblInvoicesLocation" runat="server">Invoices Folder</asp:Label>
            <asp:TextBox id="txtInvoicesLocation" runat="server"></asp:TextBox>
            <asp:Image id="cmdBrowseInvoices" runat="server" AlternateText="Browse"></asp:Image>
        </asp:Panel>
        <asp:Panel id="pnlLogFile" runat="server">
            <asp:CheckBox id="chkLogPath" runat="server" Text="Log events"></asp:CheckBox>
            <asp:Label id="lblLogPath" runat="server">Log Folder</asp:Label>
            <asp:TextBox id="txtLogPath" runat="server"></asp:TextBox>
            <asp:Image id="cmdBrowseLogPath" runat="server" AlternateText="Browse"></asp:Image>
        </asp:Panel>
        <asp:CheckBox id="chkMigratePreviousFilterSettings" runat="server" Text="Migrate last year's filter settings"></asp:CheckBox><br>
        <asp:Label id="txtMessage" runat="server"></asp:Label><br>
        <asp:Button id="cmdOK" runat="server" Text="OK"></asp:Button>
        <asp:Button id="cmdCancel" runat="server" Text="Cancel"></asp:Button>
    </form>
</body>
</HTML>
