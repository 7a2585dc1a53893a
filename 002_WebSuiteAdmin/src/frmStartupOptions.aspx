<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="frmStartupOptions.aspx.vb" Inherits="WebSuiteAdmin.frmStartupOptions" %>

<HTML>
<HEAD>
    <title>Company File Options</title>
</HEAD>
<body>
    <form id="Form1" method="post" runat="server">
        <asp:Label id="lblCompany" runat="server">Company File Options</asp:Label>
        <asp:HyperLink id="Hyperlink1" runat="server">Home</asp:HyperLink>
        <asp:Label id="lblVersion" runat="server"></asp:Label>
        <asp:Panel id="Panel3" runat="server">
            <asp:Label id="lblCaption" runat="server">Choose how to start</asp:Label>
            <asp:LinkButton id="lnkHelp" runat="server">Help</asp:LinkButton>
            <asp:ImageButton id="cmdHelp" runat="server" AlternateText="Help"></asp:ImageButton>
        </asp:Panel>
        <asp:Panel id="pnlLogin" runat="server">
            <asp:RadioButtonList id="radCompanyFileOptions" runat="server">
                <asp:ListItem Value="0">Open an existing data file</asp:ListItem>
                <asp:ListItem Value="1" Selected="True">Create a new data file</asp:ListItem>
                <asp:ListItem Value="2">Open the sample data file</asp:ListItem>
            </asp:RadioButtonList>
            <asp:Panel id="Panel1" runat="server">
                <asp:RadioButton id="radStandard" runat="server" GroupName="DataProvider" Text="Standard (Access)"></asp:RadioButton><br>
                <asp:RadioButton id="radSQL" runat="server" GroupName="DataProvider" Text="SQL Server" Checked="True"></asp:RadioButton><br>
                <asp:RadioButton id="radMSDE" runat="server" GroupName="DataProvider" Text="MSDE"></asp:RadioButton>
            </asp:Panel>
        </asp:Panel>
        <asp:Label id="txtMessage" runat="server"></asp:Label>
        <asp:Label id="lblStatus" runat="server"></asp:Label>
        <asp:Panel id="Panel2" runat="server">
            <asp:Button id="cmdOK" runat="server" Text="OK"></asp:Button>
            <asp:Button id="cmdCancel" runat="server" Text="Cancel"></asp:Button>
        </asp:Panel>
    </form>
</body>
</HTML>
