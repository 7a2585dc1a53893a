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
    <script src="../shared/calendarDateInput_V3_2009.js" type="text/javascript"></script>
    <script src="../INC/clientScripts.js" type="text/javascript"></script>
    <script src="../shared/CustomDateValidation.js" type="text/javascript"></script>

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
                     <td valign="middle" rowspan="1" style="width: 220px;" class="text_10pt" align="left"> Billing PtO<asp:DropDownList ID="ddPTOPeriod" runat="server" onChange="return fs_SetPTO()" class="select" style="width:110px !important"></asp:DropDownList>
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


    </form>
</body>
</HTML>
