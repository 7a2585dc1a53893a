<%@ Page Language="vb" AutoEventWireup="false" Codebehind="ReportList.aspx.vb" Inherits="WebSuite.ReportList"%>
<HTML>
<HEAD id="Head1" runat="server">
    <script src="../INC/clientScripts.js" type="text/javascript"></script>
    <script src="../includes/help.js" type="text/javascript"></script>
    <title>Report List</title>
</HEAD>
<body>
    <form id="Form1" method="post" runat="server">
        <asp:Image ID="imgCover" runat="server" />
        <asp:Panel ID="pnlOther" runat="server"></asp:Panel>
        <asp:TextBox ID="txtReportName" runat="server" />
        <asp:Label ID="Label5" runat="server" Text="Label5" />
        <asp:Label ID="Label1" runat="server" Text="Label1" />
        <asp:TextBox ID="txtGroupName" runat="server" />
        <asp:TextBox ID="txtReportFile" runat="server" />
        <asp:Label ID="Label4" runat="server" Text="Label4" />
        <asp:Label ID="Label3" runat="server" Text="Label3" />
        <asp:Button ID="cmdBrowse" runat="server" Text="cmdBrowse" />
        <asp:TextBox ID="Textbox1" runat="server" />
        <asp:FileUpload ID="FileUpload1" runat="server" />
        <asp:Label ID="Label2" runat="server" Text="Label2" />
        <asp:Panel ID="pnlTB" runat="server"></asp:Panel>
        <asp:LinkButton ID="lnkClose" runat="server" Text="lnkClose" />
        <asp:LinkButton ID="lnkCancel" runat="server" Text="lnkCancel" />
        <asp:LinkButton ID="lnkHelp" runat="server" Text="lnkHelp" />
        <asp:LinkButton ID="lnkPrint" runat="server" Text="lnkPrint" />
        <asp:LinkButton ID="lnkDelete" runat="server" Text="lnkDelete" />
        <asp:ImageButton ID="cmdClose" runat="server" AlternateText="cmdClose" />
        <asp:ImageButton ID="cmdCancel" runat="server" AlternateText="cmdCancel" />
        <asp:ImageButton ID="cmdPrint" runat="server" AlternateText="cmdPrint" />
        <asp:ImageButton ID="cmdDelete" runat="server" AlternateText="cmdDelete" />
        <asp:LinkButton ID="lnkNew" runat="server" Text="lnkNew" />
        <asp:ImageButton ID="cmdNew" runat="server" AlternateText="cmdNew" />
        <asp:LinkButton ID="lnkSave" runat="server" Text="lnkSave" />
        <asp:ImageButton ID="cmdSave" runat="server" AlternateText="cmdSave" />
        <asp:ImageButton ID="cmdUpdate" runat="server" AlternateText="cmdUpdate" />
        <asp:LinkButton ID="lnkUpdate" runat="server" Text="lnkUpdate" />
        <asp:HiddenField ID="txtDecPlaces" runat="server" />
        <asp:DataGrid ID="gridReportList" runat="server" AutoGenerateColumns="False" AllowPaging="True" AllowSorting="True">
            <Columns>
                <asp:ButtonColumn CommandName="Select" Text="Select" />
                <asp:BoundColumn DataField="ReportID" HeaderText="ReportID" />
                <asp:BoundColumn DataField="ReportName" HeaderText="Report Name" SortExpression="ReportName" />
                <asp:BoundColumn DataField="ReportFileName" HeaderText="Report File" SortExpression="ReportFileName" />
                <asp:BoundColumn DataField="ReportGroup" HeaderText="Group" SortExpression="ReportGroup" />
            </Columns>
        </asp:DataGrid>
    </form>
</body>
</HTML>
