<%@ Page Language="vb" AutoEventWireup="false" Codebehind="CollectionInvoices.aspx.vb" Inherits="WebSuite.CollectionInvoices"%>


<HTML>
<HEAD>
    <meta http-equiv="X-UA-Compatible" content="IE=8">
    <title>Collection Invoices</title>
    <script src="../includes/help.js"></script>
    <Style>
        /*CSS for tab controls*/
        .TabbedPanels {
            margin: 0px;
            padding: 0px;
            clear: both;
            border-bottom-style: solid;
            border-bottom-width: 1px;
            border-right-style: solid;
            border-right-width: 1px;
        }

        /*CSS for preview control*/
        #divPreviewPopup {
            padding: 0px;
            clear: both;
            width: 98%;
            margin: 0px;
        }

        .TabbedPanels {
            border-bottom-style: none;
            border-right-style: none;
        }

        .launchPageControls {
            top: 50%;
            left: 50%;
            position: fixed !important;
            z-index: 2000;
            margin: -65px 0 0 -141px;
        }

        .launchPage {
            clear: both;
            margin: 0px;
            padding: 0px;
            background-repeat: repeat;
            background-position: center top;
            border: 0px;
            background-color: white;
            position: fixed !important;
            left: 0;
            right: 0;
            bottom: 0;
            top: 0;
            overflow-y: auto;
            padding-top: 105px;
            opacity: 0.9;
            z-index: 20;
        }
    </Style>
    <link href="../tabcontrol/TabPanelControl.css" type="text/css" rel="Stylesheet" />
    <link href="../datepicker/datepicker.css" type="text/css" rel="Stylesheet" />
    <link rel="stylesheet" type="text/css" href="../tabcontrol/TabControl.css">
    <LINK REL="stylesheet" TYPE="text/css" HREF="../PreviewControl/PreviewCntrl.css">

    <Meta http-equiv="Page-Enter" content="revealTrans(Duration=0,Transition=1)">
    <Meta http-equiv="Page-Exit" content="revealTrans(Duration=2,Transition=3)">
    <script src="../Shared/jquery-1.8.3.js" type="text/javascript"></script>
    <script src="../Shared/calendarDateInput_V3_2009.js" type="text/javascript"></script>
    <script src="../INC/clientScripts.js" type="text/javascript"></script>
    <script src="../Shared/CustomDateValidation.js" type="text/javascript"></script>

    <script src="../includes/help.js"></script>
    <script type="text/javascript">

        var pagename;
        var dropdowncaldtfrom;

        var dtGridDate;
        var regcheckBox;

        var gi_NoOfBoxesChecked = 0;

        function fpSetCheckBoxStatus(i_NoOfBoxesChecked) {
            if (event.srcElement.checked) {
                gi_NoOfBoxesChecked = gi_NoOfBoxesChecked + 1
            } else {
                gi_NoOfBoxesChecked = gi_NoOfBoxesChecked - 1
            }
        }

        // To enable/disable Reverse and Close lnkButtons
        function gp_setenableLnkorDisableLnk(lnkid, callfrom) {
            if (lnkid != null) {
                if (callfrom == "gv") {
                    if (eval("document.all." + lnkid).disabled == true) {
                        eval("document.all.lnk" + lnkid).disabled = true;
                        eval("document.all.lnk" + lnkid).className = "aDisabled";

                    }
                    else {
                        eval("document.all.lnk" + lnkid).disabled = false;
                        eval("document.all.lnk" + lnkid).className = "";

                    }

                }
                else {
                    eval("document.all.lnk" + lnkid).disabled = true;
                    eval("document.all.lnk" + lnkid).className = "aDisabled";
                }
            }

        }

        // To enable/disable Approve, Reverse and Close lnkButtons
        function gp_setenableLnkorDisableLnkApprv(lnkid, callfrom) {

            if (lnkid != null) {
                if (callfrom == "gv" && eval("document.all." + lnkid).disabled == false) {
                    eval("document.all.lnk" + lnkid).disabled = false;
                    eval("document.all.lnk" + lnkid).className = "";
                }

                else if (callfrom == "lost") {
                    eval("document.all.lnk" + lnkid).disabled = false;
                    eval("document.all.lnk" + lnkid).className = "";
                    eval("document.all.cmd" + lnkid).disabled = false;
                    eval("document.all.cmd" + lnkid).className = "cmdButton";
                }
                else {
                    eval("document.all.lnk" + lnkid).disabled = true;
                    eval("document.all.lnk" + lnkid).className = "aDisabled";
                    eval("document.all.cmd" + lnkid).disabled = true;
                    eval("document.all.cmd" + lnkid).className = "cmdButtonDisabled";
                }
           }
         }

        function fsOpenHistory(ophistory)
        {
            var CurInvNumber;
            var intLen;
            intLen = (ophistory + "_gridIR__ctl").length;
            CurInvNumber = currentTargetId.id.substring(parseInt(intLen), currentTargetId.id.substring(parseInt(intLen)).indexOf("_") + intLen);
            parent.parent.OnClickMenu('../collection/Collectionevents.aspx?screenID=30&sheight=803&swidth='+ (screen.availWidth-10) + '&InvNumber='+ CurInvNumber+"'");

        }

        function accessClientTime() {
            var d;
            //# the client time was removed from the system, cannot get the time from the browser anymore
        }

        //code added to update server hidden fields on client changes
        function fp_UpdateHdnFields(ctrlClientId, ctrlServerId) {
            $('[id$=' + ctrlServerId + ']').val($('[id$=' + ctrlClientId + ']').val());
        }

        // code added to clear session variable for the first time loading of page and datagrid
        function setSessionVal() {
            $('[id$=Hdn_postback]').val('Save');
        }


        function fs_hideTSS(Result) {
            var ClearSS;
            ClearSS = $('[id$=Hdn_postback]').val();
            hidTSS(ClearSS);
            fp_SetFieldEditable(parseInt(g_CurrentControlRowID));
            return false;

        }

    </script>
    <script src="../collection/CalculateLateFee.js" type="text/javascript"></script>
    <script src="../includes/ServerEventHA.js" type="text/javascript"></script>
</HEAD>
<body class="previewbody" id="bdy" onunload="Non_Modal_GoodbyeMessage()">

    <form id="frmCollectionInvoices" method="post" runat="server">
        <table id="launchPageControl" style="background-color: #ffffff; height: 97%; position: fixed; width: 98%;" align="center">
            <tr>
                <td>
                    <div id="tcDataEntry" class="TabControls" style="height: 40px;">
                        <div id="pnlDataEntry">
                            <div id="pnlInvoiceEmailPreview" class="shadow" style="width: 98%; top: 10%; margin-top: 0px !important; padding-top: 0px !important;"></div>
                            <div id="pnlInvoicePreviewDetails">

                                <ul class="table-toolbar" id="tb1" style="display: inline-block; height: 25px;">
                                    <li>
                                        <div id="CalLateFee"></div>
                                    </li>
                                    <li style="float: right;">
                                        <div id="div_close"></div>
                                    </li>
                                    <li style="float: right;">
                                        <div id="div_help"></div>
                                    </li>
                                    <li style="float: right;">
                                        <div id="div_print"></div>
                                    </li>
                                    <li style="float: right;">
                                        <div id="div_approve"></div>
                                    </li>
                                    <li style="float: right;">
                                        <div id="div_reverse"></div>
                                    </li>
                                </ul>

            <div style="top: 10%; margin-top: 0px !important; padding-top: 0px !important;">
                <asp:DropDownList ID="ddRows" runat="server" Width="60px" AutoPostBack="True" class="textField" Style="display: none;"></asp:DropDownList>
            </div>
            <table cellspacing="0" cellpadding="0" height="15" width="100%" border="0" class="table-responsive" style="margin: -5px 0px;">
                <tr style="height:10px;">
                     <td valign="middle" rowspan="1" style="width: 220px;" class="text_10pt" align="left"> Billing PtO<asp:DropDownList ID="ddPTOPeriod" runat="server" onChange="return fs_SetPTO()" class="select" style="width:110px !important"><asp:ListItem>All</asp:ListItem><asp:ListItem>This Month</asp:ListItem><asp:ListItem>Last Month</asp:ListItem><asp:ListItem>As Of Last Month</asp:ListItem><asp:ListItem>This Year To Date</asp:ListItem><asp:ListItem>This Year</asp:ListItem><asp:ListItem>This Fiscal Year To Date</asp:ListItem><asp:ListItem>This Fiscal Year</asp:ListItem><asp:ListItem>Last 2 Months</asp:ListItem><asp:ListItem>Last 3 Months</asp:ListItem><asp:ListItem>Custom</asp:ListItem><asp:ListItem>As Of</asp:ListItem></asp:DropDownList>
                        <asp:TextBox ID="txtDateTo1" runat="server" class="TextField" onchange="javascript:AttachDateValidation(this);" Style="width:146px;" ></asp:TextBox>
                        <asp:TextBox ID="txtDateFrom1" runat="server" class="TextField" onchange="javascript:AttachDateValidation(this);"></asp:TextBox>
                    </td>
                   
                    <td valign="middle" align="left" style="width: 180px;">
                        <asp:Label ID="lblDateFrom" runat="server" Text="From"></asp:Label>
                        <asp:Label ID="lblDateTo" runat="server" Text="To"></asp:Label>

                    </td>
                </tr>
            </table>
            <Table cellspacing="0" cellpadding="0" width="100%" border="0">
                <tr>
                    <td class="TabbedPanelsTabSelected" onmouseup="fp_ReSizePanelDetail()" width="200" onclick="TogglePanelDetail(1);" id="Tab1">View Data</TD>
                    <!-- Empty Tab Added for the correct formating -->
                    <td class="textField" width="200" id="tablast" style="visibility:hidden" onclick="TogglePanelDetail(1);"></TD>
                    <TD class="TabbedPanelsContentVisible" id="Tabbedbutton" width="95%">
                        <Table class="TabbedPanels" cellspacing="0" cellpadding="0" width="100%">

                            <TR id="row0">
                                <TD height="0" id="row0a" class="TabbedPanels" valign="top">
                                </TD>
                            </TR>
                            <TR id="row2">
                                <TD height="100%" id="row2a" class="TabbedPanels" valign="top">
                                    <fieldset style="width: 98%">
                                        <Legend>
                                            <P class="PanelCaption">Press <font color='GREEN'>'Tab'</font>to mark updates on textboxes.Click
            <a href="javascript:DisplayHelp('/collection.htm',false,this)">
                <img title="Help" style="cursor:pointer" src="../images/help.png" align="middle" border="0"></a> if help is needed on screen.
          For updating data from summary system level use the administration screens under the Setup Module.  To modify a specific invoice use the
          'Invoice Info' tab.</P>
                                        </Legend>
                                        <asp:Panel runat="server" ID="pnlDetails" style="margin:0px;padding:0px;clear:both;width:100%; "></asp:Panel>
                                        <div class="divcontentheader" id="divc1">
                                            <table width="100%">
                                                <tr>
                                                    <td width="50%">
                                                        <asp:Label ID="lblCurrentID" Font-Names="Verdana,Arial,Helvetica,sans-serif" Font-Size="8pt" Font-Bold="True" runat="server"></asp:Label></td>
                                                    <td align="right" width="50%">
                                                        <input type="textbox" style="border:1px solid #579cda;" onblur="javascript: return validatepage();" class="numericField" tabindex="10000" size="2" maxlength="6" Value="1" id="pagenumber">
                                                        <font style="height:25px;color:gray;padding-right:5px;" id="pageCount">of 0 </font>
                                                    </td>

                                                </tr>
                                            </table>
                                        </div>

                                    </fieldset>
                                </TD>
                            </TR>
                        </Table>
                    </TD>
                </tr>
            </Table>
        </div>

        <div id="divPreviewPopup" style="display: none;"></div>
        <span id="span_Msg" class="Spn_HidMsg"></span>
        <hr style="height: 0.2px;">
        <div style="text-align: center;">
            <div id="WebPartPopupNotificationContainer"></div>
            <div id="WebPartPopupNotificationTemplate">
                <div style=" height:100%;" sys:id="#notificationIcon"></div>
                <div style="overflow: auto; height: 60px; margin-left: 27px;" sys:id="#notificationInfo">
                </div>
            </div>
        </div>


</div></div></td></tr></table>
<%-- Controls the code-behind declares (filters, toolbar, invoice grid, statistics): below the fixed toolbar table (97% of the window high) and drawn over it as the page scrolls --%>
<div style="position: relative; top: 97vh; background-color: #ffffff">
<asp:LinkButton ID="lnkProjectManager" runat="server" Text="ProjectManager" />
<asp:ImageButton ID="cmdSWPreview" runat="server" />
<asp:LinkButton ID="lnkSWPreview" runat="server" Text="SWPreview" />
<asp:ImageButton ID="cmdOther" runat="server" />
<asp:LinkButton ID="lnkOther" runat="server" Text="Other" />
<asp:ImageButton ID="cmdLinkFile" runat="server" />
<asp:LinkButton ID="lnkAttachFiles" runat="server" Text="AttachFiles" />
<asp:ImageButton ID="cmdSelectExisting" runat="server" />
<asp:LinkButton ID="lnkSelectExisting" runat="server" Text="SelectExisting" />
<div id="Div_viewbyid" runat="server"></div>
<div id="Div1" runat="server"></div>
<asp:Panel ID="pnlMain" runat="server" />
<asp:Panel ID="Panel3" runat="server" />
<asp:LinkButton ID="lnkCalLateFee" runat="server" Text="CalLateFee" />
<asp:Label ID="lblLateFeeUpTo" runat="server" />
<asp:TextBox ID="txtLateFeeDate" runat="server" />
<asp:CheckBox ID="chkLateFee" runat="server" />
<asp:CheckBox ID="chkUseBalance" runat="server" />
<asp:CheckBox ID="chkProj" runat="server" />
<asp:Label ID="Label1" runat="server" />
<asp:TextBox ID="txtProj" runat="server" />
<asp:CheckBox ID="chkClient" runat="server" />
<asp:Label ID="Label2" runat="server" />
<asp:TextBox ID="txtClient" runat="server" />
<asp:ListBox ID="lbClient" runat="server" />
<asp:ListBox ID="lbInvNo" runat="server" />
<asp:Label ID="lblViewBy" runat="server" />
<asp:CheckBox ID="chkInv" runat="server" />
<asp:TextBox ID="txtInvNo" runat="server" />
<asp:Image ID="lstproj" runat="server" />
<asp:Image ID="lstclient" runat="server" />
<asp:Label ID="lblViewBy0" runat="server" />
<asp:Panel ID="pnlStatus" runat="server" />
<asp:CheckBox ID="chkISO" runat="server" />
<asp:CheckBox ID="chkISC" runat="server" />
<asp:CheckBox ID="chkPrinted" runat="server" />
<asp:CheckBox ID="chkUnprinted" runat="server" />
<asp:CheckBox ID="chkDraftInv" runat="server" AutoPostBack="True" />
<asp:CheckBox ID="chkShowLateFeeInv" runat="server" AutoPostBack="True" />
<asp:CheckBox ID="chkShowVoidInvoices" runat="server" />
<asp:LinkButton ID="lnkColChooser" runat="server" Text="ColChooser" />
<asp:Panel ID="pnlSelectionPanel" runat="server" />
<asp:Label ID="lblFrom" runat="server" />
<asp:TextBox ID="txtFrom" runat="server" />
<asp:DropDownList ID="cmbFrom" runat="server" />
<asp:Image ID="imgListFrom" runat="server" />
<asp:Label ID="lblTo" runat="server" />
<asp:TextBox ID="txtTo" runat="server" />
<asp:DropDownList ID="cmbTo" runat="server" />
<asp:Image ID="imgListTo" runat="server" />
<asp:DropDownList ID="cmbViewBy" runat="server" AutoPostBack="True" />
<asp:Label ID="lblViewBy2" runat="server" />
<asp:Label ID="lblPeriod" runat="server" />
<asp:Panel ID="pnlMore" runat="server" />
<asp:Label ID="Label3" runat="server" />
<asp:TextBox ID="txtPM" runat="server" />
<asp:ListBox ID="lbPM" runat="server" />
<asp:CheckBox ID="chkPG" runat="server" />
<asp:Label ID="Label4" runat="server" />
<asp:TextBox ID="txtPG" runat="server" />
<asp:ListBox ID="lbPG" runat="server" />
<asp:CheckBox ID="chkCG" runat="server" />
<asp:Label ID="Label5" runat="server" />
<asp:TextBox ID="txtCG" runat="server" />
<asp:ListBox ID="lbCG" runat="server" />
<asp:Label ID="Label7" runat="server" />
<asp:Label ID="Label6" runat="server" />
<asp:TextBox ID="txtDateFrom" runat="server" />
<asp:CheckBox ID="chkDated" runat="server" />
<asp:TextBox ID="txtDateTo" runat="server" />
<asp:CheckBox ID="chkPM" runat="server" />
<asp:LinkButton ID="lnkPMFilters" runat="server" Text="PMFilters" />
<asp:Image ID="lstemp" runat="server" />
<div id="DivgridHeaderid" runat="server"></div>
<div id="Divgrid" runat="server"></div>
<asp:Panel ID="pnlTB" runat="server" />
<asp:Label ID="Label8" runat="server" />
<asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
<asp:ImageButton ID="cmdPrint" runat="server" />
<asp:LinkButton ID="lnkPrint" runat="server" Text="Print" />
<asp:ImageButton ID="cmdRefresh" runat="server" />
<asp:LinkButton ID="lnkRefresh" runat="server" Text="Refresh" />
<asp:ImageButton ID="cmdClose" runat="server" />
<asp:LinkButton ID="lnkClose" runat="server" Text="Close" />
<asp:Panel ID="Panel4" runat="server" />
<asp:ImageButton ID="cmdSubmit" runat="server" />
<asp:LinkButton ID="lnkSubmit" runat="server" Text="Submit" />
<asp:ImageButton ID="cmdApprove" runat="server" />
<asp:LinkButton ID="lnkApprove" runat="server" Text="Approve" />
<asp:ImageButton ID="cmdReverse" runat="server" />
<asp:LinkButton ID="lnkReverse" runat="server" Text="Reverse" />
<asp:ImageButton ID="cmdMemorize" runat="server" />
<asp:LinkButton ID="lnkMemorize" runat="server" Text="Memorize" />
<asp:ImageButton ID="cmdClient" runat="server" />
<asp:LinkButton ID="lnkClient" runat="server" Text="Client" />
<asp:ImageButton ID="cmdClientManager" runat="server" />
<asp:LinkButton ID="lnkClientManager" runat="server" Text="ClientManager" />
<asp:ImageButton ID="cmdProjectManager" runat="server" />
<asp:HiddenField ID="currentDateString" runat="server" />
<asp:HiddenField ID="Hdn_viewbyfilter" runat="server" />
<asp:HiddenField ID="Hdn_postback" runat="server" />
<asp:HiddenField ID="Hdn_Morefilters" runat="server" />
<asp:HiddenField ID="HdngridCellInvNum" runat="server" />
<asp:Panel ID="Panel1" runat="server" />
<asp:Label ID="lblAvrgHrlyRate" runat="server" />
<asp:Label ID="lblFrom2" runat="server" />
<asp:Label ID="lblAvgInvValue" runat="server" />
<asp:Label ID="lblFrom4" runat="server" />
<asp:Label ID="lblDaysToBill" runat="server" />
<asp:Label ID="lblFrom6" runat="server" />
<asp:Label ID="lblFrom7" runat="server" />
<asp:Label ID="lblRetainerBalance" runat="server" />
<asp:Label ID="lblFrom10" runat="server" />
<asp:Label ID="lblFrom11" runat="server" />
<asp:Label ID="lblDaysToPay" runat="server" />
<asp:Label ID="lblDaysFrmWrkToPay" runat="server" />
<asp:HiddenField ID="Hdn_CheckTemplateChange" runat="server" />
<asp:HiddenField ID="Hdn_PreviousInvTemplate" runat="server" />
<asp:HiddenField ID="Hdn_ConvertToPdfFlag" runat="server" />
<asp:HiddenField ID="Hdn_AllowReadPayment" runat="server" />
<asp:DataGrid ID="gridIR" runat="server" AutoGenerateColumns="False" AllowPaging="True" AllowSorting="True" ShowFooter="True">
<Columns>
<asp:TemplateColumn><ItemTemplate><asp:ImageButton ID="chkSelect" runat="server" OnClick="chkSelect_Clicked" AlternateText="Select" /><asp:LinkButton ID="lstProjJournal" runat="server" Text="Journal" /></ItemTemplate></asp:TemplateColumn>
<asp:TemplateColumn><ItemTemplate><asp:CheckBox ID="chkIsVoid" runat="server" Enabled="False" /></ItemTemplate></asp:TemplateColumn>
<asp:TemplateColumn HeaderText="Inv#" SortExpression="Inv#"><ItemTemplate><asp:TextBox ID="txtInvoiceNo" runat="server" ReadOnly="True" Text='<%# Eval("Inv#") %>' /><asp:HiddenField ID="hdnTransactionID" runat="server" Value='<%# Eval("TransactionID") %>' /></ItemTemplate></asp:TemplateColumn>
<asp:BoundColumn DataField="Date" HeaderText="Date" SortExpression="Date" DataFormatString="{0:d}" />
<asp:BoundColumn DataField="Project ID" HeaderText="Project ID" SortExpression="Project ID" />
<asp:BoundColumn DataField="Project Name" HeaderText="Project Name" SortExpression="Project Name" />
<asp:BoundColumn DataField="Amount" HeaderText="Amount" SortExpression="Amount" />
<asp:BoundColumn DataField="Paid" HeaderText="Paid" SortExpression="Paid" />
<asp:BoundColumn DataField="Balance" HeaderText="Balance" SortExpression="Balance" />
<asp:BoundColumn DataField="TotalTaxAmt" HeaderText="TotalTaxAmt" SortExpression="TotalTaxAmt" />
<asp:BoundColumn DataField="Client ID" HeaderText="Client ID" SortExpression="Client ID" />
<asp:BoundColumn DataField="TotalAmount" HeaderText="TotalAmount" SortExpression="TotalAmount" />
<asp:BoundColumn DataField="ProjectManager" HeaderText="ProjectManager" SortExpression="ProjectManager" />
<asp:BoundColumn DataField="Emp ID" HeaderText="Emp ID" SortExpression="Emp ID" />
<asp:BoundColumn DataField="ReferenceNum" HeaderText="ReferenceNum" SortExpression="ReferenceNum" />
<asp:BoundColumn DataField="Due Date" HeaderText="Due Date" SortExpression="Due Date" />
<asp:BoundColumn DataField="Days Past Due" HeaderText="Days Past Due" SortExpression="Days Past Due" />
<asp:TemplateColumn HeaderText="Invoice Template"><ItemTemplate><asp:TextBox ID="txtInvoiceTemplate" runat="server" Text='<%# Eval("InvFile") %>' /><asp:ImageButton ID="cmdBrowseInvTemplate" runat="server" AlternateText="..." /></ItemTemplate></asp:TemplateColumn>
<asp:BoundColumn DataField="ProjectStatus" HeaderText="ProjectStatus" SortExpression="ProjectStatus" />
<asp:BoundColumn DataField="ProjectPO" HeaderText="ProjectPO" SortExpression="ProjectPO" />
<asp:BoundColumn DataField="MainServiceTaxAmt" HeaderText="MainServiceTaxAmt" SortExpression="MainServiceTaxAmt" />
<asp:BoundColumn DataField="MainExpenseTaxAmt" HeaderText="MainExpenseTaxAmt" SortExpression="MainExpenseTaxAmt" />
<asp:BoundColumn DataField="TransactionInvDiscount" HeaderText="TransactionInvDiscount" SortExpression="TransactionInvDiscount" />
<asp:BoundColumn DataField="ServiceAmt" HeaderText="ServiceAmt" SortExpression="ServiceAmt" />
<asp:BoundColumn DataField="ExpAmt" HeaderText="ExpAmt" SortExpression="ExpAmt" />
<asp:BoundColumn DataField="ApprovalStatus" HeaderText="ApprovalStatus" SortExpression="ApprovalStatus" />
<asp:BoundColumn DataField="SubmittedBy" HeaderText="SubmittedBy" SortExpression="SubmittedBy" />
<asp:BoundColumn DataField="ApprovedBy" HeaderText="ApprovedBy" SortExpression="ApprovedBy" />
<asp:BoundColumn DataField="LastPrintedOn" HeaderText="LastPrintedOn" SortExpression="LastPrintedOn" />
<asp:BoundColumn DataField="LastEmailedOn" HeaderText="LastEmailedOn" SortExpression="LastEmailedOn" />
<asp:BoundColumn DataField="RFNumber" HeaderText="RFNumber" SortExpression="RFNumber" />
<asp:BoundColumn DataField="StatementType" HeaderText="StatementType" SortExpression="StatementType" />
<asp:BoundColumn DataField="TransactionJointInv" HeaderText="TransactionJointInv" SortExpression="TransactionJointInv" />
<asp:BoundColumn DataField="ManInv" HeaderText="ManInv" SortExpression="ManInv" />
<asp:BoundColumn DataField="EmailFlag" HeaderText="EmailFlag" SortExpression="EmailFlag" />
<asp:BoundColumn DataField="Paid" HeaderText="Payments" SortExpression="Paid" />
<asp:BoundColumn DataField="PayInv" HeaderText="Pay IDs" SortExpression="PayInv" />
<asp:BoundColumn DataField="TransactionInvSendBill" HeaderText="Sta" SortExpression="TransactionInvSendBill" />
<asp:BoundColumn DataField="TermID" HeaderText="TermID" SortExpression="TermID" />
<asp:BoundColumn DataField="IsLateFeeInvoice" HeaderText="IsLateFeeInvoice" SortExpression="IsLateFeeInvoice" />
<asp:BoundColumn DataField="ProjectConType" HeaderText="ProjectConType" SortExpression="ProjectConType" />
<asp:BoundColumn DataField="InvType" HeaderText="InvType" SortExpression="InvType" />
<asp:BoundColumn DataField="RetainageAmount" HeaderText="RetainageAmount" SortExpression="RetainageAmount" />
<asp:BoundColumn DataField="RetainagePayAmt" HeaderText="RetainagePayAmt" SortExpression="RetainagePayAmt" />
<asp:BoundColumn DataField="FixedFee" HeaderText="FixedFee" SortExpression="FixedFee" />
<asp:BoundColumn DataField="InvRetainerAmtApplied" HeaderText="InvRetainerAmtApplied" SortExpression="InvRetainerAmtApplied" />
</Columns>
</asp:DataGrid>
<asp:DataGrid ID="grdPaymentHistory" runat="server" />
</div>
    </form>
</body>
</HTML>
