<%@ Page Language="vb" AutoEventWireup="false" Codebehind="ProjectJournal.aspx.vb" Inherits="WebSuite.ProjectJournal"%>
<HTML>
<head id="Head1" runat="server">
    <script src="../INC/clientScripts.js" type="text/javascript"></script>
    <script src="../includes/help.js" type="text/javascript"></script>
    <script src="../includes/ServerEventHA.js" type="text/javascript"></script>
    <script src="../Shared/CustomDateValidation.js" type="text/javascript"></script>
    <title id="title1" runat="server">Project Journal</title>
</head>
<body>
    <form id="Form1" method="post" runat="server">
        <asp:HiddenField ID="HiddenMultiProjectCountField" runat="server" />
        <asp:Panel ID="pnlProjJournal1" runat="server"></asp:Panel>
        <asp:Panel ID="pnlBottom" runat="server"></asp:Panel>
        <asp:ImageButton ID="cmdHelp" runat="server" AlternateText="cmdHelp" />
        <asp:LinkButton ID="lnkHelp" runat="server">lnkHelp</asp:LinkButton>
        <asp:ImageButton ID="cmdPrint" runat="server" AlternateText="cmdPrint" />
        <asp:LinkButton ID="lnkPrint" runat="server">lnkPrint</asp:LinkButton>
        <asp:ImageButton ID="cmdDelete" runat="server" AlternateText="cmdDelete" />
        <asp:LinkButton ID="lnkDelete" runat="server">lnkDelete</asp:LinkButton>
        <asp:ImageButton ID="cmdLinkFile" runat="server" AlternateText="cmdLinkFile" />
        <asp:LinkButton ID="lnkLinkFile" runat="server">lnkLinkFile</asp:LinkButton>
        <asp:ImageButton ID="cmdSave" runat="server" AlternateText="cmdSave" />
        <asp:LinkButton ID="lnkSave" runat="server">lnkSave</asp:LinkButton>
        <asp:ImageButton ID="cmdAddJournalCategory" runat="server" AlternateText="cmdAddJournalCategory" />
        <asp:LinkButton ID="lnkAddJournalCategory" runat="server">lnkAddJournalCategory</asp:LinkButton>
        <asp:ImageButton ID="cmdNew" runat="server" AlternateText="cmdNew" />
        <asp:LinkButton ID="lnkNew" runat="server">lnkNew</asp:LinkButton>
        <asp:ImageButton ID="cmdRefresh" runat="server" AlternateText="cmdRefresh" />
        <asp:LinkButton ID="lnkRefresh" runat="server">lnkRefresh</asp:LinkButton>
        <asp:ImageButton ID="cmdClose" runat="server" AlternateText="cmdClose" />
        <asp:LinkButton ID="lnkClose" runat="server">lnkClose</asp:LinkButton>
        <asp:Label ID="Label2" runat="server" />
        <asp:DropDownList ID="ddRows" runat="server" AutoPostBack="True"><asp:ListItem>15</asp:ListItem><asp:ListItem>20</asp:ListItem><asp:ListItem>30</asp:ListItem><asp:ListItem>40</asp:ListItem><asp:ListItem>50</asp:ListItem><asp:ListItem>60</asp:ListItem><asp:ListItem>70</asp:ListItem><asp:ListItem>80</asp:ListItem><asp:ListItem>90</asp:ListItem><asp:ListItem>100</asp:ListItem><asp:ListItem>150</asp:ListItem><asp:ListItem>200</asp:ListItem><asp:ListItem>300</asp:ListItem><asp:ListItem>400</asp:ListItem><asp:ListItem>500</asp:ListItem></asp:DropDownList>
        <asp:Panel ID="PnlProjCtlFilters" runat="server"></asp:Panel>
        <asp:Label ID="lblViewBy" runat="server" />
        <asp:DropDownList ID="ddViewBy" runat="server" AutoPostBack="True"></asp:DropDownList>
        <asp:Label ID="lblProjectID" runat="server" />
        <asp:TextBox ID="txtProjectID" runat="server" AutoPostBack="True" />
        <asp:Image ID="lstProjID" runat="server" />
        <asp:CheckBox ID="chkShowChildProjectNotes" runat="server" AutoPostBack="True" />
        <asp:Label ID="lblPeriod" runat="server" />
        <asp:DropDownList ID="ddPeriod" runat="server" AutoPostBack="True"><asp:ListItem>This Month</asp:ListItem><asp:ListItem>Last Month</asp:ListItem><asp:ListItem>As of Last Month</asp:ListItem><asp:ListItem>All</asp:ListItem><asp:ListItem>Custom</asp:ListItem></asp:DropDownList>
        <asp:CheckBox ID="chkActiveJournals" runat="server" AutoPostBack="True" />
        <asp:Panel ID="pnlFromTo" runat="server"></asp:Panel>
        <asp:Label ID="lblFrom" runat="server" />
        <asp:DropDownList ID="ddFromMonth" runat="server"></asp:DropDownList>
        <asp:DropDownList ID="ddFromDay" runat="server"></asp:DropDownList>
        <asp:DropDownList ID="ddFromYear" runat="server"></asp:DropDownList>
        <asp:Label ID="lblTo" runat="server" />
        <asp:DropDownList ID="ddToMonth" runat="server"></asp:DropDownList>
        <asp:DropDownList ID="ddToDay" runat="server"></asp:DropDownList>
        <asp:DropDownList ID="ddToYear" runat="server"></asp:DropDownList>
        <asp:Panel ID="PanList" runat="server"></asp:Panel>
        <asp:ImageButton ID="Image1" runat="server" AlternateText="Image1" />
        <asp:TextBox ID="txtMultiProjectIDS" runat="server" />
        <asp:Panel ID="PanListProject" runat="server"></asp:Panel>
        <asp:DataGrid ID="gridProjectList" runat="server" AutoGenerateColumns="False">
            <Columns>
                <asp:TemplateColumn><ItemTemplate><asp:CheckBox ID="chkSelect" runat="server" /></ItemTemplate></asp:TemplateColumn>
                <asp:BoundColumn DataField="ProjectID" HeaderText="ID"></asp:BoundColumn>
                <asp:BoundColumn DataField="ID" HeaderText="Name"></asp:BoundColumn>
            </Columns>
        </asp:DataGrid>
        <asp:ListBox ID="lstReporttypes" runat="server"></asp:ListBox>
        <asp:Panel ID="Panel3" runat="server"></asp:Panel>
        <asp:TextBox ID="txtJournalNotes" runat="server" />
        <asp:Label ID="lblJournalNotes" runat="server" />
        <asp:CheckBox ID="chkEditJournalActive" runat="server" />
        <asp:DataGrid ID="grdProjectJournal" runat="server" AutoGenerateColumns="False" AllowPaging="True" AllowCustomPaging="True" AllowSorting="True">
            <Columns>
                <asp:ButtonColumn CommandName="Select" Text="Select"></asp:ButtonColumn>
                <asp:BoundColumn DataField="JournalID" Visible="False"></asp:BoundColumn>
                <asp:BoundColumn DataField="Notes" HeaderText="Notes"></asp:BoundColumn>
                <asp:BoundColumn DataField="jDate" SortExpression="jDate" HeaderText="Date" DataFormatString="{0:d}"></asp:BoundColumn>
                <asp:BoundColumn DataField="EmployeeID" SortExpression="EmployeeID" HeaderText="Employee ID:"></asp:BoundColumn>
                <asp:BoundColumn DataField="Description" SortExpression="Description" HeaderText="Type"></asp:BoundColumn>
                <asp:TemplateColumn HeaderText="Active">
                    <ItemTemplate><asp:CheckBox ID="chkActive" runat="server" Enabled="False" Checked='<%# CInt(Eval("Status")) <> 0 %>' /></ItemTemplate>
                </asp:TemplateColumn>
            </Columns>
        </asp:DataGrid>
        <asp:Panel ID="pnlNewProjJoornal" runat="server"></asp:Panel>
        <asp:Panel ID="Panel1" runat="server"></asp:Panel>
        <asp:ImageButton ID="cmdNewJournalHelp" runat="server" AlternateText="cmdNewJournalHelp" />
        <asp:LinkButton ID="lnkNewJournalHelp" runat="server">lnkNewJournalHelp</asp:LinkButton>
        <asp:ImageButton ID="cmdNewLinkFile" runat="server" AlternateText="cmdNewLinkFile" />
        <asp:LinkButton ID="lnkNewLinkFile" runat="server">lnkNewLinkFile</asp:LinkButton>
        <asp:ImageButton ID="cmdNewJournalSave" runat="server" AlternateText="cmdNewJournalSave" />
        <asp:LinkButton ID="lnkNewJournalSave" runat="server">lnkNewJournalSave</asp:LinkButton>
        <asp:ImageButton ID="cmdNewJournalClose" runat="server" AlternateText="cmdNewJournalClose" />
        <asp:LinkButton ID="lnkNewJournalClose" runat="server">lnkNewJournalClose</asp:LinkButton>
        <asp:Panel ID="panel2" runat="server"></asp:Panel>
        <asp:Label ID="lblDate" runat="server" />
        <asp:DropDownList ID="cmbDay" runat="server"></asp:DropDownList>
        <asp:DropDownList ID="cmbMonth" runat="server"></asp:DropDownList>
        <asp:DropDownList ID="cmbYear" runat="server"></asp:DropDownList>
        <asp:Label ID="lblType" runat="server" />
        <asp:Label ID="lblProjID" runat="server" />
        <asp:TextBox ID="txtProjID" runat="server" AutoPostBack="True" />
        <asp:Label ID="lblEmployee" runat="server" />
        <asp:Label ID="txtEmployee" runat="server" />
        <asp:Panel ID="Panel4" runat="server"></asp:Panel>
        <asp:TextBox ID="txtNewJournalNote" runat="server" />
        <asp:Label ID="lblJournalNote" runat="server" />
        <asp:CheckBox ID="chkNewJournalActive" runat="server" AutoPostBack="True" Checked="True" />
        <asp:DropDownList ID="ddJournalType" runat="server" AutoPostBack="True"></asp:DropDownList>
        <asp:Image ID="lstNewProjID" runat="server" />
        <input type="hidden" id="Hidden2" name="Hidden2" value="0" />
    </form>
</body>
</HTML>
