<%@ Page Language="vb" AutoEventWireup="false" Codebehind="ClientContact.aspx.vb" Inherits="WebSuite.Client_ClientContact"%>
<HTML>
<HEAD id="Head1" runat="server">
    <script src="../Shared/jquery-1.8.3.js" type="text/javascript"></script>
    <script src="../INC/clientScripts.js" type="text/javascript"></script>
    <script src="../includes/help.js" type="text/javascript"></script>
    <script src="../includes/ServerEventHA.js" type="text/javascript"></script>
    <script src="../Shared/CustomDateValidation.js" type="text/javascript"></script>
    <script src="../Shared/calendarDateInput_V3_2009.js" type="text/javascript"></script>
    <title id="title1" runat="server">Client_ClientContact</title>
</HEAD>
<body>
    <form id="Form1" method="post" runat="server">
        <asp:Panel id="pnlactionstrip" runat="server" />
        <asp:ImageButton id="cmdFind" runat="server" />
        <asp:TextBox id="txtFind" runat="server" />
        <asp:ImageButton id="cmdHelp" runat="server" />
        <asp:LinkButton id="lnkHelp" runat="server" Text="Help" />
        <asp:ImageButton id="cmdPrint" runat="server" />
        <asp:LinkButton id="lnkPrint" runat="server" Text="Print" />
        <asp:ImageButton id="cmdAddNew" runat="server" />
        <asp:LinkButton id="lnkAddNew" runat="server" Text="AddNew" />
        <asp:ImageButton id="cmdCloseAction" runat="server" />
        <asp:LinkButton id="lnkCloseAction" runat="server" Text="CloseAction" />
        <asp:Label id="LbLClient" runat="server" />
        <asp:TextBox id="txtcClientID" runat="server" AutoPostBack="True" />
        <asp:Image id="imgListCli" runat="server" />
        <asp:Label id="Label11" runat="server" />
        <asp:DropDownList id="ddRows" runat="server" AutoPostBack="True" />
        <asp:DataGrid id="gridClientContact" runat="server" AutoGenerateColumns="False" AllowPaging="True" AllowCustomPaging="True" AllowSorting="True">
            <Columns>
                <asp:TemplateColumn>
                    <ItemTemplate>
                        <asp:ImageButton id="imgDeleteButton" runat="server" CommandName="Delete" AlternateText="Delete" />
                    </ItemTemplate>
                </asp:TemplateColumn>
                <asp:BoundColumn DataField="CliConID" HeaderText="ID" />
                <asp:ButtonColumn DataTextField="CliConID" CommandName="Select" SortExpression="CliConID" HeaderText="Contact ID" />
                <asp:BoundColumn DataField="CliConCompany" SortExpression="CliConCompany" HeaderText="Company" />
                <asp:BoundColumn DataField="CliConLName" SortExpression="CliConLName" HeaderText="Last Name" />
                <asp:BoundColumn DataField="CliConFName" SortExpression="CliConFName" HeaderText="First Name" />
                <asp:BoundColumn DataField="CliConMain" HeaderText="Main" />
            </Columns>
        </asp:DataGrid>
        <asp:Panel id="pnlBottom" runat="server" />
        <asp:ImageButton id="cmdEditHelp" runat="server" />
        <asp:LinkButton id="lnkEditHelp" runat="server" Text="EditHelp" />
        <asp:ImageButton id="cmdLinkFile" runat="server" />
        <asp:LinkButton id="lnkAttachFiles" runat="server" Text="AttachFiles" />
        <asp:ImageButton id="cmdClone" runat="server" />
        <asp:LinkButton id="lnkClone" runat="server" Text="Clone" />
        <asp:ImageButton id="cmdSave" runat="server" />
        <asp:LinkButton id="lnkSave" runat="server" Text="Save" />
        <asp:ImageButton id="cmdUpdate" runat="server" />
        <asp:LinkButton id="lnkUpdate" runat="server" Text="Update" />
        <asp:ImageButton id="cmdCancel" runat="server" />
        <asp:LinkButton id="lnkCancel" runat="server" Text="Cancel" />
        <asp:ImageButton id="cmdNew" runat="server" />
        <asp:LinkButton id="lnkNew" runat="server" Text="New" />
        <asp:ImageButton id="cmdClose" runat="server" />
        <asp:LinkButton id="lnkClose" runat="server" Text="Close" />
        <asp:ImageButton id="cmdDelete" runat="server" />
        <asp:LinkButton id="lnkDelete" runat="server" Text="Delete" />
        <asp:Panel id="ClientGeneral" runat="server" />
        <asp:ImageButton id="cmdNext" runat="server" />
        <asp:LinkButton id="lnkNext" runat="server" Text="Next" />
        <asp:ImageButton id="cmdPrevious" runat="server" />
        <asp:LinkButton id="lnkPrevious" runat="server" Text="Previous" />
        <asp:CheckBox id="chkCliMainContact" runat="server" Text="CliMainContact" />
        <asp:Label id="lblCliID" runat="server" />
        <asp:TextBox id="txtCliConID" runat="server" />
        <asp:Label id="LblWork" runat="server" />
        <asp:TextBox id="TxtCliWork" runat="server" />
        <asp:Label id="Label12" runat="server" />
        <asp:TextBox id="txtExt" runat="server" />
        <asp:Label id="lblName" runat="server" />
        <asp:DropDownList id="ddClientSalute" runat="server">
            <asp:ListItem></asp:ListItem>
            <asp:ListItem>Mr.</asp:ListItem>
            <asp:ListItem>Mrs.</asp:ListItem>
            <asp:ListItem>Ms.</asp:ListItem>
            <asp:ListItem>Dr.</asp:ListItem>
        </asp:DropDownList>
        <asp:Label id="LblFirstname" runat="server" />
        <asp:TextBox id="txtFName" runat="server" />
        <asp:Label id="LblMi" runat="server" />
        <asp:TextBox id="txtMI" runat="server" />
        <asp:Label id="LblLastname" runat="server" />
        <asp:TextBox id="txtLastName" runat="server" />
        <asp:Label id="LblHome" runat="server" />
        <asp:TextBox id="txtCliHomePhone" runat="server" />
        <asp:Label id="LblFax" runat="server" />
        <asp:TextBox id="txtFax" runat="server" />
        <asp:Label id="lblCompany" runat="server" />
        <asp:TextBox id="txtCliCo" runat="server" />
        <asp:Label id="LblMobile" runat="server" />
        <asp:TextBox id="txtCliMobile" runat="server" />
        <asp:Label id="LblHomeFax" runat="server" />
        <asp:Label id="LblDeptt" runat="server" />
        <asp:TextBox id="txtCliDeptt" runat="server" />
        <asp:Label id="LblTilte" runat="server" />
        <asp:TextBox id="txtCliTitle" runat="server" />
        <asp:Label id="LblEmail" runat="server" />
        <asp:TextBox id="txtCliEmail" runat="server" />
        <asp:Label id="LblPagar" runat="server" />
        <asp:TextBox id="TxtCliPager" runat="server" />
        <asp:Label id="Label19" runat="server" />
        <asp:Label id="Label3" runat="server" />
        <asp:Label id="lblStreet" runat="server" />
        <asp:TextBox id="txtCliSt" runat="server" />
        <asp:Label id="Lbl1Other1" runat="server" />
        <asp:TextBox id="TxtOther1" runat="server" style="top:10px;left:0px;width:150px;" />
        <asp:Label id="Lbl1Other2" runat="server" />
        <asp:TextBox id="TxtOther2" runat="server" style="top:20px;left:0px;width:150px;" />
        <asp:Label id="Label18" runat="server" />
        <asp:TextBox id="txtStreet2" runat="server" />
        <asp:Label id="LblCity" runat="server" />
        <asp:TextBox id="txtCliCity" runat="server" />
        <asp:Label id="Lbl1Other3" runat="server" />
        <asp:TextBox id="TxtOther3" runat="server" style="top:30px;left:0px;width:150px;" />
        <asp:Label id="lblClientState" runat="server" />
        <asp:TextBox id="txtCliState" runat="server" />
        <asp:Label id="lblClientZip" runat="server" />
        <asp:TextBox id="txtCliZip" runat="server" />
        <asp:Label id="lblMemo" runat="server" />
        <asp:TextBox id="txtCliMemo" runat="server" TextMode="MultiLine" />
        <img id="memoTimeStamp" runat="server" />
        <asp:TextBox id="TxtCliHomeFax" runat="server" />
        <asp:HiddenField id="currentDateString" runat="server" />
        <input type="hidden" id="HdnChkReportWinFocus" name="HdnChkReportWinFocus" value="0" />
        <input type="hidden" id="Hidden2" name="Hidden2" value="0" />
        <input type="hidden" id="Hidden1" name="Hidden1" value="0" />
    </form>
</body>
</HTML>
