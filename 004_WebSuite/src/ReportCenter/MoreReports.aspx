<%@ Page Language="vb" AutoEventWireup="false" Codebehind="moreReports.aspx.vb" Inherits="WebSuite.MoreReports"%>
<HTML>
<HEAD>
    <script src="../INC/clientScripts.js" type="text/javascript"></script>
    <script src="../includes/help.js" type="text/javascript"></script>
    <script src="../includes/ServerEventHA.js" type="text/javascript"></script>
    <script src="../Shared/CustomDateValidation.js" type="text/javascript"></script>
    <title>Report Center</title>
</HEAD>
<body>
    <form id="form1" method="post" runat="server">
        <asp:DropDownList ID="ddToMonth1" runat="server" />
        <asp:DropDownList ID="ddToDay1" runat="server" />
        <asp:DropDownList ID="ddToYear1" runat="server" />
        <img id="Img3" runat="server" />
        <asp:DropDownList ID="cmbField1" runat="server" />
        <asp:DropDownList ID="cmbDate1" runat="server" />
        <asp:Label ID="Label16" runat="server" Text="Label16" />
        <asp:Label ID="LabelNot2" runat="server" Text="LabelNot2" />
        <asp:Label ID="Label18" runat="server" Text="Label18" />
        <asp:Label ID="Label19" runat="server" Text="Label19" />
        <asp:CheckBox ID="chk2" runat="server" />
        <asp:RadioButton ID="opt2a" runat="server" />
        <asp:RadioButton ID="opt2o" runat="server" />
        <asp:CheckBox ID="chkNOT2" runat="server" />
        <asp:DropDownList ID="cmbField2" runat="server" />
        <asp:DropDownList ID="cmbDate2" runat="server" />
        <asp:Label ID="Label14" runat="server" Text="Label14" />
        <asp:Label ID="Label15" runat="server" Text="Label15" />
        <asp:DropDownList ID="ddFromMonth2" runat="server" />
        <asp:DropDownList ID="ddFromDay2" runat="server" />
        <asp:DropDownList ID="ddFromYear2" runat="server" />
        <img id="Img2" runat="server" />
        <asp:DropDownList ID="ddToMonth2" runat="server" />
        <asp:DropDownList ID="ddToDay2" runat="server" />
        <asp:DropDownList ID="ddToYear2" runat="server" />
        <img id="Img4" runat="server" />
        <div id="divoFilters" runat="server"></div>
        <asp:Label ID="Label7" runat="server" Text="Label7" />
        <asp:Label ID="Label6" runat="server" Text="Label6" />
        <asp:Label ID="LabelNot3" runat="server" Text="LabelNot3" />
        <asp:Label ID="Label8" runat="server" Text="Label8" />
        <asp:CheckBox ID="chk3" runat="server" />
        <asp:RadioButton ID="Opt3a" runat="server" />
        <asp:RadioButton ID="Opt3o" runat="server" />
        <asp:CheckBox ID="chkNOT3" runat="server" />
        <asp:DropDownList ID="cmbField3" runat="server" />
        <asp:Label ID="Label4" runat="server" Text="Label4" />
        <asp:Label ID="Label5" runat="server" Text="Label5" />
        <asp:RadioButton ID="OptRange1" runat="server" />
        <asp:TextBox ID="TxtFrom1" runat="server" />
        <asp:Image ID="ImgListFrom1" runat="server" />
        <asp:DropDownList ID="cmbFrom3" runat="server" />
        <asp:TextBox ID="TxtTo1" runat="server" />
        <asp:Image ID="ImgListTo1" runat="server" />
        <asp:DropDownList ID="cmbTo3" runat="server" />
        <asp:Panel ID="pnlOpt1" runat="server"></asp:Panel>
        <asp:RadioButton ID="OptDiscrete1" runat="server" />
        <asp:TextBox ID="txtDiscrete1" runat="server" />
        <asp:ImageButton ID="btnSelectItems1" runat="server" AlternateText="btnSelectItems1" />
        <asp:Label ID="Label20" runat="server" Text="Label20" />
        <asp:Label ID="Label21" runat="server" Text="Label21" />
        <asp:Label ID="LabelNot4" runat="server" Text="LabelNot4" />
        <asp:Label ID="Label23" runat="server" Text="Label23" />
        <asp:CheckBox ID="chk4" runat="server" />
        <asp:RadioButton ID="Opt4a" runat="server" />
        <asp:RadioButton ID="Opt4o" runat="server" />
        <asp:CheckBox ID="chkNOT4" runat="server" />
        <asp:DropDownList ID="cmbField4" runat="server" />
        <asp:Label ID="Label24" runat="server" Text="Label24" />
        <asp:Label ID="Label25" runat="server" Text="Label25" />
        <asp:RadioButton ID="OptRange2" runat="server" />
        <asp:TextBox ID="TxtFrom2" runat="server" />
        <asp:Image ID="ImgListFrom2" runat="server" />
        <asp:DropDownList ID="cmbFrom4" runat="server" />
        <asp:TextBox ID="TxtTo2" runat="server" />
        <asp:Image ID="ImgListTo2" runat="server" />
        <asp:DropDownList ID="cmbTo4" runat="server" />
        <asp:Panel ID="pnlOpt2" runat="server"></asp:Panel>
        <asp:RadioButton ID="OptDiscrete2" runat="server" />
        <asp:TextBox ID="txtDiscrete2" runat="server" />
        <asp:ImageButton ID="btnSelectItems2" runat="server" AlternateText="btnSelectItems2" />
        <div id="divmfilters" runat="server"></div>
        <asp:Label ID="Label26" runat="server" Text="Label26" />
        <asp:Label ID="Label27" runat="server" Text="Label27" />
        <asp:Label ID="LabelNot5" runat="server" Text="LabelNot5" />
        <asp:Label ID="Label29" runat="server" Text="Label29" />
        <asp:CheckBox ID="chk5" runat="server" />
        <asp:RadioButton ID="Opt5a" runat="server" />
        <asp:RadioButton ID="Opt5o" runat="server" />
        <asp:CheckBox ID="chkNOT5" runat="server" />
        <asp:DropDownList ID="cmbField5" runat="server" />
        <asp:Label ID="Label30" runat="server" Text="Label30" />
        <asp:Label ID="Label31" runat="server" Text="Label31" />
        <asp:RadioButton ID="OptRange3" runat="server" />
        <asp:TextBox ID="TxtFrom3" runat="server" />
        <asp:Image ID="ImgListFrom3" runat="server" />
        <asp:DropDownList ID="cmbFrom5" runat="server" />
        <asp:TextBox ID="TxtTo3" runat="server" />
        <asp:Image ID="ImgListTo3" runat="server" />
        <asp:DropDownList ID="cmbTo5" runat="server" />
        <asp:Panel ID="pnlOpt3" runat="server"></asp:Panel>
        <asp:RadioButton ID="OptDiscrete3" runat="server" />
        <asp:TextBox ID="txtDiscrete3" runat="server" />
        <asp:ImageButton ID="btnSelectItems3" runat="server" AlternateText="btnSelectItems3" />
        <asp:Label ID="Label32" runat="server" Text="Label32" />
        <asp:Label ID="Label33" runat="server" Text="Label33" />
        <asp:Label ID="LabelNot6" runat="server" Text="LabelNot6" />
        <asp:Label ID="Label35" runat="server" Text="Label35" />
        <asp:CheckBox ID="chk6" runat="server" />
        <asp:RadioButton ID="Opt6a" runat="server" />
        <asp:RadioButton ID="Opt6o" runat="server" />
        <asp:CheckBox ID="chkNOT6" runat="server" />
        <asp:DropDownList ID="cmbField6" runat="server" />
        <asp:Label ID="Label37" runat="server" Text="Label37" />
        <asp:Label ID="Label38" runat="server" Text="Label38" />
        <asp:RadioButton ID="OptRange4" runat="server" />
        <asp:TextBox ID="TxtFrom4" runat="server" />
        <asp:Image ID="ImgListFrom4" runat="server" />
        <asp:DropDownList ID="cmbFrom6" runat="server" />
        <asp:TextBox ID="TxtTo4" runat="server" />
        <asp:Image ID="ImgListTo4" runat="server" />
        <asp:DropDownList ID="cmbTo6" runat="server" />
        <asp:Panel ID="pnlOpt4" runat="server"></asp:Panel>
        <asp:RadioButton ID="OptDiscrete4" runat="server" />
        <asp:TextBox ID="txtDiscrete4" runat="server" />
        <asp:ImageButton ID="btnSelectItems4" runat="server" AlternateText="btnSelectItems4" />
        <div id="divgfilters" runat="server"></div>
        <asp:Label ID="Label39" runat="server" Text="Label39" />
        <asp:Label ID="Label40" runat="server" Text="Label40" />
        <asp:Label ID="LabelNot7" runat="server" Text="LabelNot7" />
        <asp:Label ID="Label42" runat="server" Text="Label42" />
        <asp:CheckBox ID="chk7" runat="server" />
        <asp:RadioButton ID="Opt7a" runat="server" />
        <asp:RadioButton ID="Opt7o" runat="server" />
        <asp:CheckBox ID="chkNOT7" runat="server" />
        <asp:DropDownList ID="cmbField7" runat="server" />
        <asp:Label ID="Label43" runat="server" Text="Label43" />
        <asp:Label ID="Label44" runat="server" Text="Label44" />
        <asp:RadioButton ID="OptRange5" runat="server" />
        <asp:TextBox ID="TxtFrom5" runat="server" />
        <asp:Image ID="ImgListFrom5" runat="server" />
        <asp:TextBox ID="TxtTo5" runat="server" />
        <asp:Image ID="ImgListTo5" runat="server" />
        <asp:Panel ID="pnlOpt5" runat="server"></asp:Panel>
        <asp:RadioButton ID="OptDiscrete5" runat="server" />
        <asp:TextBox ID="txtDiscrete5" runat="server" />
        <asp:ImageButton ID="btnSelectItems5" runat="server" AlternateText="btnSelectItems5" />
        <asp:Label ID="Label45" runat="server" Text="Label45" />
        <asp:Label ID="Label46" runat="server" Text="Label46" />
        <asp:Label ID="LabelNot8" runat="server" Text="LabelNot8" />
        <asp:Label ID="Label48" runat="server" Text="Label48" />
        <asp:CheckBox ID="chk8" runat="server" />
        <asp:RadioButton ID="Opt8a" runat="server" />
        <asp:RadioButton ID="Opt8o" runat="server" />
        <asp:CheckBox ID="chkNOT8" runat="server" />
        <asp:DropDownList ID="cmbField8" runat="server" />
        <asp:Label ID="Label49" runat="server" Text="Label49" />
        <asp:Label ID="Label50" runat="server" Text="Label50" />
        <asp:RadioButton ID="OptRange6" runat="server" />
        <asp:TextBox ID="TxtFrom6" runat="server" />
        <asp:Image ID="ImgListFrom6" runat="server" />
        <asp:TextBox ID="TxtTo6" runat="server" />
        <asp:Image ID="ImgListTo6" runat="server" />
        <asp:Panel ID="pnlOpt6" runat="server"></asp:Panel>
        <asp:RadioButton ID="OptDiscrete6" runat="server" />
        <asp:TextBox ID="txtDiscrete6" runat="server" />
        <div id="divcquery" runat="server"></div>
        <asp:Label ID="Label10" runat="server" Text="Label10" />
        <asp:TextBox ID="txtReportDescription" runat="server" />
        <asp:Label ID="Label9" runat="server" Text="Label9" />
        <asp:Panel ID="pnlMemorizeReport" runat="server"></asp:Panel>
        <asp:Panel ID="Panel1" runat="server"></asp:Panel>
        <asp:ImageButton ID="cmdMemorizeHelp" runat="server" AlternateText="cmdMemorizeHelp" />
        <asp:LinkButton ID="lnkMemorizeHelp" runat="server" Text="lnkMemorizeHelp" />
        <asp:ImageButton ID="cmdMemorizeOk" runat="server" AlternateText="cmdMemorizeOk" />
        <asp:LinkButton ID="lnkMemorizeOk" runat="server" Text="lnkMemorizeOk" />
        <asp:ImageButton ID="cmdMemorizeCancel" runat="server" AlternateText="cmdMemorizeCancel" />
        <asp:LinkButton ID="lnkMemorizeCancel" runat="server" Text="lnkMemorizeCancel" />
        <asp:Label ID="Label36" runat="server" Text="Label36" />
        <asp:Panel ID="overlayDiv" runat="server"></asp:Panel>
        <div id="Div1" runat="server"></div>
        <asp:HiddenField ID="hdnFieldPanelGridTop" runat="server" />
        <asp:HiddenField ID="hdnFieldPanelGridLeft" runat="server" />
        <asp:HiddenField ID="postback" runat="server" Value="0" />
        <asp:HiddenField ID="morefilters" runat="server" Value="0" />
        <asp:HiddenField ID="groupfilters" runat="server" Value="0" />
        <asp:HiddenField ID="customquery" runat="server" Value="0" />
        <asp:HiddenField ID="otherFilters" runat="server" Value="0" />
        <asp:HiddenField ID="dateFilters" runat="server" Value="0" />
        <asp:HiddenField ID="SimilarReports" runat="server" Value="0" />
        <asp:HiddenField ID="FiltersState" runat="server" Value="0" />
        <asp:HiddenField ID="HiddenFind" runat="server" />
        <asp:HiddenField ID="hdnBQOnlineCustomReportPath" runat="server" />
        <asp:Panel ID="Panel3" runat="server"></asp:Panel>
        <asp:TextBox ID="txtFind" runat="server" />
        <asp:LinkButton ID="lnkHelp" runat="server" Text="lnkHelp" />
        <asp:ImageButton ID="cmdDelete" runat="server" AlternateText="cmdDelete" />
        <asp:LinkButton ID="lnkDelete" runat="server" Text="lnkDelete" />
        <asp:ImageButton ID="cmdFavorite" runat="server" AlternateText="cmdFavorite" />
        <asp:LinkButton ID="lnkFavorite" runat="server" Text="lnkFavorite" />
        <asp:ImageButton ID="ImgAdd" runat="server" AlternateText="ImgAdd" />
        <asp:LinkButton ID="lnkAdd" runat="server" Text="lnkAdd" />
        <asp:ImageButton ID="cmdMemorize" runat="server" AlternateText="cmdMemorize" />
        <asp:LinkButton ID="lnkMemorize" runat="server" Text="lnkMemorize" />
        <asp:ImageButton ID="cmdSaveAs" runat="server" AlternateText="cmdSaveAs" />
        <asp:LinkButton ID="lnkSaveAs" runat="server" Text="lnkSaveAs" />
        <asp:ImageButton ID="cmdSave" runat="server" AlternateText="cmdSave" />
        <asp:LinkButton ID="lnkSave" runat="server" Text="lnkSave" />
        <asp:ImageButton ID="cmdViewReports" runat="server" AlternateText="cmdViewReports" />
        <asp:LinkButton ID="lnkViewReport" runat="server" Text="lnkViewReport" />
        <asp:ImageButton ID="cmdClose" runat="server" AlternateText="cmdClose" />
        <asp:LinkButton ID="lnkClose" runat="server" Text="lnkClose" />
        <asp:ImageButton ID="cmdClear" runat="server" AlternateText="cmdClear" />
        <asp:LinkButton ID="lnkClear" runat="server" Text="lnkClear" />
        <asp:ImageButton ID="cmdClearAll" runat="server" AlternateText="cmdClearAll" />
        <asp:LinkButton ID="lnkClearAll" runat="server" Text="lnkClearAll" />
        <asp:ImageButton ID="cmdAddReports" runat="server" AlternateText="cmdAddReports" />
        <asp:LinkButton ID="lnkAddreports" runat="server" Text="lnkAddreports" />
        <asp:HiddenField ID="VScrollPos" runat="server" />
        <asp:HiddenField ID="HScrollPos" runat="server" />
        <div id="DivleftTree" runat="server"></div>
        <asp:Panel ID="Panel2" runat="server"></asp:Panel>
        <asp:Panel ID="pnlStandardTab" runat="server"></asp:Panel>
        <asp:Panel ID="pnlMemorizedTab" runat="server"></asp:Panel>
        <asp:Panel ID="pnlFavoritesTab" runat="server"></asp:Panel>
        <div id="divLegacyView" runat="server"></div>
        <asp:CheckBox ID="chkLegacyView" runat="server" />
        <asp:TreeView ID="tv" runat="server"></asp:TreeView>
        <asp:TreeView ID="tvMemorized" runat="server"></asp:TreeView>
        <asp:TreeView ID="tvFavorites" runat="server"></asp:TreeView>
        <div id="DivRightPanel" runat="server"></div>
        <asp:Panel ID="Panelmorereports" runat="server"></asp:Panel>
        <asp:Label ID="Label12" runat="server" Text="Label12" />
        <asp:Label ID="lblReportName" runat="server" Text="lblReportName" />
        <asp:Label ID="lblBQOnline_reportName" runat="server" Text="lblBQOnline_reportName" />
        <div id="divFilters" runat="server"></div>
        <asp:Label ID="Label1" runat="server" Text="Label1" />
        <asp:Label ID="LabelNot1" runat="server" Text="LabelNot1" />
        <asp:Label ID="Label2" runat="server" Text="Label2" />
        <asp:Label ID="Label3" runat="server" Text="Label3" />
        <asp:CheckBox ID="chk1" runat="server" />
        <asp:RadioButton ID="opt1a" runat="server" />
        <asp:RadioButton ID="opt1o" runat="server" />
        <asp:CheckBox ID="chkNOT1" runat="server" />
        <asp:Label ID="lblDateFrom" runat="server" Text="lblDateFrom" />
        <asp:Label ID="lblDateTo" runat="server" Text="lblDateTo" />
        <asp:DropDownList ID="ddFromMonth1" runat="server" />
        <asp:DropDownList ID="ddFromDay1" runat="server" />
        <asp:DropDownList ID="ddFromYear1" runat="server" />
        <img id="Img1" runat="server" />
        <asp:ImageButton ID="btnSelectItems6" runat="server" AlternateText="btnSelectItems6" />
        <asp:Panel ID="pnlgrid" runat="server"></asp:Panel>
        <asp:DataGrid ID="gridSI" runat="server" />
        <asp:RadioButton ID="OptQSa" runat="server" />
        <asp:RadioButton ID="OptQSo" runat="server" />
        <asp:CheckBox ID="chkAppend" runat="server" />
        <asp:TextBox ID="txtQuery" runat="server" />
        <asp:HiddenField ID="txtpnl" runat="server" Value="1" />
        <asp:TextBox ID="txtMemorizeReportName" runat="server" />
        <asp:TextBox ID="txtMemorizeReportGroupName" runat="server" />
        <asp:CheckBox ID="chkMemorizeReportGroup" runat="server" />
        <asp:CheckBox ID="chkNewGroup" runat="server" />
        <asp:DropDownList ID="ddReportGroupList" runat="server" />
        <asp:DataList ID="DataList1" runat="server">
            <ItemTemplate><asp:LinkButton ID="link" runat="server" Text='<%# Eval("ReportName") %>' CommandArgument='<%# Eval("ReportName") %>' /></ItemTemplate>
        </asp:DataList>
    </form>
</body>
</HTML>
