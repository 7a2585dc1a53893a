' Applies per-user permissions to the global settings page and attaches client-side behaviour to
' its controls. fp_GetSettingSecurity sets the session flags AllowRead_Setting,
' AllowUpdate_Setting and AllowDelete_Setting from a pipe-delimited permission string, and it ends
' the response when read access is denied. fp_ImplementSettingSecurity then enables or disables
' the save and apply controls from AllowUpdate_Setting, so it depends on those flags already being
' set. fp_ControlAttributes adds JavaScript handlers for popups, tab switching and input
' filtering. It also calls fp_GetLogLinkPath, which loads the log and attachment paths and builds
' their folder-browser links.
Imports System
Imports System.Math
Imports System.Collections
Imports System.Configuration
Imports System.Configuration.ConfigurationSettings
Imports System.Data.OleDb
Imports System.Data.Common
Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports System.Web.HttpRequest


Imports WebSuite.AppMaster


Partial Public Class GlobalSettings
    Inherits System.Web.UI.Page


    Public Sub fp_ImplementSettingSecurity()
        '       Examine security table and implement user permissions
        '       Call this function in every page that needs security or permission implementation. Do not implement security
        '       unless tables and security settings are in place.
        'Disable save button
        cmdSave.Enabled = CType(Session("AllowUpdate_Setting"), Boolean)

        lnkSave.Enabled = CType(Session("AllowUpdate_Setting"), Boolean)

        cmdTEMemoRequired.Enabled = CType(Session("AllowUpdate_Setting"), Boolean)
        cmdAutoApproveTEEmp.Enabled = CType(Session("AllowUpdate_Setting"), Boolean)
        cmdELMemoRequired.Enabled = CType(Session("AllowUpdate_Setting"), Boolean)
        cmdAutoApproveELEmp.Enabled = CType(Session("AllowUpdate_Setting"), Boolean)
        lnkChangeDCAAPassword.Enabled = CType(Session("AllowUpdate_Setting"), Boolean)
        cmdUseRatesInActivityCodes.Enabled = CType(Session("AllowUpdate_Setting"), Boolean)

        'Enable if TE And EL approval Configuration changed
        cmdApplyAutoApproveTE.Enabled = CType(Session("AllowUpdate_Setting"), Boolean)
        cmdApplyAutoApproveEL.Enabled = CType(Session("AllowUpdate_Setting"), Boolean)
    End Sub

    ''' <summary>
    ''' Starts fully permissive: all three session flags are True and all five slots hold 1. When
    ''' security is off, or the stored string is short, the missing permissions therefore stay
    ''' allowed. k is never initialised, so it begins at 0 and advances once per flag read.
    ''' </summary>
    Private Sub fp_GetSettingSecurity(ByVal UID As String)
        Dim lst_result As String
        Dim i As Short
        Dim arr_secure(4) As Byte
        Dim k As Short

        '       The Session("allowXXXX") will globally flag permissions for use on this web form
        Session("AllowRead_Setting") = True
        Session("AllowUpdate_Setting") = True
        Session("AllowDelete_Setting") = True

        '       The following array of numerals "1"-> may be a complete set of permissions for the page
        '       The array is generic for the number of functions which are programmed into the web page. Extra will not hurt any thing
        For i = 0 To 4
            arr_secure(i) = "1"
        Next i

        '       Do Not modify EVEN if it may seem repetitive
        If Session("gb_SecurityOn") = True Then

            ' The returned string is expected to look like "|1|0|1|". Empty slots between pipes
            ' are filled with 1 below.
            lst_result = mdlGProc.gf_GetSecuritySettings(20, UID, Session("cnGlobal"), True, False)

            '           Temporary fix
            lst_result = lst_result.Replace("||", "|1|")
            lst_result = lst_result.Replace("||", "|1|")
            lst_result = lst_result.Replace("||", "|1|")
            '           The replace is solely for support of older format

            If Left(lst_result, 1) = "|" Then
                ' Drops both the first and the last character. "|1|0|1|" has length 7, so Mid(s,
                ' 2, 5) gives "1|0|1". This assumes a trailing pipe is present as well.
                lst_result = Mid(lst_result, 2, lst_result.Length - 2)
            End If

            ' Step 2 lands on each single-character flag between pipes: "1|0|1" reads positions 0,
            ' 2 and 4 and yields 1, 0 and 1. A sixth or later flag overflows arr_secure, and that
            ' error is swallowed by the inner Try.
            For i = 0 To (Len(Trim(lst_result)) - 1) Step 2
                'Read Permission
                Try
                    ' Each slot is reset to 1 before parsing. A character that does not convert to
                    ' a Byte throws, and the slot then stays 1.
                    arr_secure(k) = CType("1", Byte)    'Default
                Catch
                End Try
                Try
                    'First bit
                    arr_secure(k) = CType(lst_result.Substring(i, 1), Byte)
                Catch
                End Try
                k = k + 1
            Next i

            '           Read Permission
            If arr_secure(0) = 0 Then Session("AllowRead_Setting") = False

            If Session("AllowRead_Setting") = False Then
                MaintainScrollPositionOnPostBack = False
                ' Response.End stops page processing after the denial message, so nothing further
                ' from this page is rendered.
                Response.Write(mdlGProc.gs_SecurityPermissionMessageRoot)
                Response.End()
            End If

            '           Update Permission
            If arr_secure(1) = 0 Then Session("AllowUpdate_Setting") = False
            '           Delete Permission
            If arr_secure(2) = 0 Then Session("AllowDelete_Setting") = False
        End If
    End Sub


    Private Sub fp_ControlAttributes()

        ' The upload window opens with a fixed Type value of 22. The "return false" ends the click
        ' on the client, so the button never posts back.
        Dim p_sWinString As String = "JavaScript:var Nwnd= window.open('../FileAttach/UploadFile.aspx?Source=GlobalSettings&Type=" & 22 & "'"
        p_sWinString += ",'FileUpload',"
        p_sWinString += "'status=0,top=200,left=300,toolbar=0,scrollbars=0,resizable=0,width=465, "
        p_sWinString += "Height = 225 '); Nwnd.focus();return false;"
        cmdAddInvoice.Attributes.Add("onclick", p_sWinString)
        lnkAddInvoice.Attributes.Add("onclick", p_sWinString)
        ' openInvoiceTemplate receives the id of the textbox that should get the chosen template.
        cmdBrowseFixed.Attributes.Add("onclick", "javascript:openInvoiceTemplate('txtDIFixed');")
        cmdBrowseHourly.Attributes.Add("onclick", "javascript:openInvoiceTemplate('txtDIHourly');")
        cmdBrowseHnte.Attributes.Add("onclick", "javascript:openInvoiceTemplate('txtDIHnte');")
        cmdBrowseMarketing.Attributes.Add("onclick", "javascript:openInvoiceTemplate('txtDIMarketing');")
        cmdBrowseOverhead.Attributes.Add("onclick", "javascript:openInvoiceTemplate('txtDIOverhead');")
        cmdBrowsePercent.Attributes.Add("onclick", "javascript:openInvoiceTemplate('txtDIPercent');")
        cmdBrowseRecurring.Attributes.Add("onclick", "javascript:openInvoiceTemplate('txtRecurring');")
        cmdBrowseTnte.Attributes.Add("onclick", "javascript:openInvoiceTemplate('txtDITnte');")
        cmdBrowseManual.Attributes.Add("onclick", "javascript:openInvoiceTemplate('txtDIManual');")
        cmdBrowseJoint.Attributes.Add("onclick", "javascript:openInvoiceTemplate('txtDIJoin');")
        cmdBrowseCostPlus.Attributes.Add("onclick", "javascript:openInvoiceTemplate('txtCostPlus');")


        ' Each report browse button opens folderlist.aspx in file mode under the Reports root,
        ' filtered to rpt files, with txtBox naming the textbox to fill. All of them share the
        ' window name List_Form, so a second click reuses the same popup window.
        cmdBrowseSFixed.Attributes.Add("onClick", "javascript:var Nwnd= window.open('../folderlist.aspx?frm=GlobalSettings&txtBox=txtDSFixed&RootFolder=Reports&FileType=rpt&SelMode=File&IsAbsolutePath=False','List_Form','status=0,top=20,left=70,toolbar=0,width=580,height=600,scrollbars=1,resizable=1');Nwnd.focus();")

        cmdBrowseSHourly.Attributes.Add("onClick", "javascript:var Nwnd= window.open('../folderlist.aspx?frm=GlobalSettings&txtBox=txtDSHourly&RootFolder=Reports&FileType=rpt&SelMode=File&IsAbsolutePath=False','List_Form','status=0,top=20,left=70,toolbar=0,width=580,height=600,scrollbars=1,resizable=1');Nwnd.focus();")

        cmdBrowseSHnte.Attributes.Add("onClick", "javascript:var Nwnd= window.open('../folderlist.aspx?frm=GlobalSettings&txtBox=txtDSHnte&RootFolder=Reports&FileType=rpt&SelMode=File&IsAbsolutePath=False','List_Form','status=0,top=20,left=70,toolbar=0,width=580,height=600,scrollbars=1,resizable=1');Nwnd.focus();")

        cmdBrowseSMarketing.Attributes.Add("onClick", "javascript:var Nwnd= window.open('../folderlist.aspx?frm=GlobalSettings&txtBox=txtDSMarketing&RootFolder=Reports&FileType=rpt&SelMode=File&IsAbsolutePath=False','List_Form','status=0,top=20,left=70,toolbar=0,width=580,height=600,scrollbars=1,resizable=1');Nwnd.focus();")

        cmdBrowseSOverhead.Attributes.Add("onClick", "javascript:var Nwnd= window.open('../folderlist.aspx?frm=GlobalSettings&txtBox=txtDSOverhead&RootFolder=Reports&FileType=rpt&SelMode=File&IsAbsolutePath=False','List_Form','status=0,top=20,left=70,toolbar=0,width=580,height=600,scrollbars=1,resizable=1');Nwnd.focus();")

        cmdBrowseSPercent.Attributes.Add("onClick", "javascript:var Nwnd= window.open('../folderlist.aspx?frm=GlobalSettings&txtBox=txtDSPercent&RootFolder=Reports&FileType=rpt&SelMode=File&IsAbsolutePath=False','List_Form','status=0,top=20,left=70,toolbar=0,width=580,height=600,scrollbars=1,resizable=1');Nwnd.focus();")

        cmdBrowseSRecurring.Attributes.Add("onClick", "javascript:var Nwnd= window.open('../folderlist.aspx?frm=GlobalSettings&txtBox=txtDSRecurring&RootFolder=Reports&FileType=rpt&SelMode=File&IsAbsolutePath=False','List_Form','status=0,top=20,left=70,toolbar=0,width=580,height=600,scrollbars=1,resizable=1');Nwnd.focus();")

        cmdBrowseSRnte.Attributes.Add("onClick", "javascript:var Nwnd= window.open('../folderlist.aspx?frm=GlobalSettings&txtBox=txtDSRnte&RootFolder=Reports&FileType=rpt&SelMode=File&IsAbsolutePath=False','List_Form','status=0,top=20,left=70,toolbar=0,width=580,height=600,scrollbars=1,resizable=1');Nwnd.focus();")

        cmdBrowseSManual.Attributes.Add("onClick", "javascript:var Nwnd= window.open('../folderlist.aspx?frm=GlobalSettings&txtBox=txtDSManual&RootFolder=Reports&FileType=rpt&SelMode=File&IsAbsolutePath=False','List_Form','status=0,top=20,left=70,toolbar=0,width=580,height=600,scrollbars=1,resizable=1');Nwnd.focus();")

        cmdBrowseRetainer.Attributes.Add("onClick", "javascript:var Nwnd= window.open('../folderlist.aspx?frm=GlobalSettings&txtBox=txtDSRetainer&RootFolder=Reports&FileType=rpt&SelMode=File&IsAbsolutePath=False','List_Form','status=0,top=20,left=70,toolbar=0,width=580,height=600,scrollbars=1,resizable=1');Nwnd.focus();")

        ' Each tab header shows its panel and calls setTextValue with the tab's position, 1
        ' through 8. Returning false keeps tab switching entirely in the browser.
        pnlTimeExp.Attributes.Add("onclick", "javascript: showPanel('pnlTE','pnlTimeExp');setTextValue('1');return false;")
        pnlTabActivity.Attributes.Add("onclick", "javascript: showPanel('pnlActivity','pnlTabActivity');setTextValue('2');return false;")
        pnlTabTemplate.Attributes.Add("onclick", "javascript: showPanel('pnlTemplate','pnlTabTemplate');setTextValue('3');return false;")
        pnlTabOptions.Attributes.Add("onclick", "javascript: showPanel('pnlOptions','pnlTabOptions');setTextValue('4');return false;")
        pnlTabMisc.Attributes.Add("onclick", "javascript: showPanel('pnlMisc','pnlTabMisc');setTextValue('5');return false;")
        pnlTabMore.Attributes.Add("onclick", "javascript: showPanel('pnlMore','pnlTabMore');setTextValue('6');return false;")
        pnlMailSettings.Attributes.Add("onclick", "javascript: showPanel('pnlMail','pnlMailSettings');setTextValue('7');return false;")
        pnlTabRules.Attributes.Add("onclick", "javascript: showPanel('pnlRules','pnlTabRules');setTextValue('8');return false;")

        ' The onblur handlers validate the typed numbers when focus leaves the field, and the
        ' onkeypress filters below block invalid keys as they are typed.
        itxtMaxRecords.Attributes.Add("onblur", "javascript:IsValidNo(this)")

        itxtDateEntOlder.Attributes.Add("onblur", "javascript:IsNumeric2(this)")

        itxtDateEntGreater.Attributes.Add("onblur", "javascript:IsNumeric2(this)")

        lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/global_settings.htm',false)")

        ichkShowAHrs.Attributes.Add("onclick", "javascript:return chkHrs()")
        ichkShowBHrs.Attributes.Add("onclick", "javascript:return chkHrs()")

        ddVacationTime.Attributes.Add("onclick", "javascript:return VacVal()")

        ddSickTime.Attributes.Add("onclick", "javascript:return SickVal()")

        ddHolidayTime.Attributes.Add("onclick", "javascript:return HoliVal()")

        ddCompTime.Attributes.Add("onclick", "javascript:return CompVal()")

        txtMinTIncVal.Attributes.Add("onblur", "javascript:SetDefaltValue(this.value);")
        txtMinTIncVal.Attributes.Add("onKeyPress", "javascript:return MinTimeFormat(event);")

        txtRate1.Attributes.Add("onkeypress", "javascript:return NumericOnly(event)")
        txtRate1.Attributes.Add("onblur", "javascript:RatesEdited('txtRate1');")
        txtRate2.Attributes.Add("onkeypress", "javascript:return NumericOnly(event)")
        txtRate2.Attributes.Add("onblur", "javascript:RatesEdited('txtRate2');")
        txtRate3.Attributes.Add("onkeypress", "javascript:return NumericOnly(event)")
        txtRate3.Attributes.Add("onblur", "javascript:RatesEdited('txtRate3');")

        txtEmpStndHrsWeek.Attributes.Add("onkeypress", "javascript:return NumericOnly(event)")
        txtEmpStndHrsWeek.Attributes.Add("onblur", "javascript:RatesEdited('txtEmpStndHrsWeek');")
        txtEmpStndHrsDay.Attributes.Add("onkeypress", "javascript:return NumericOnly(event)")
        txtEmpStndHrsDay.Attributes.Add("onblur", "javascript:RatesEdited('txtEmpStndHrsDay');")

        txtRetainerInvoiceNumber.Attributes.Add("onkeypress", "javascript:return NumericPhoneOnly(event)")
        txtIntrestDays.Attributes.Add("onkeypress", "javascript:return NumericPhoneOnly(event)")
        txtInterestRate.Attributes.Add("onkeypress", "javascript:return NumericOnly(event)")

        txtAgingPeriod.Attributes.Add("onkeypress", "javascript:return NumericPhoneOnly(event)")

        txtMinBillAmt.Attributes.Add("onkeypress", "javascript:return NumericOnly(event)")

        txtMainServiceTax.Attributes.Add("onkeypress", "javascript:return NumericOnly(event)")
        txtMainExpenseTax.Attributes.Add("onkeypress", "javascript:return NumericOnly(event)")

        txtMainServiceTaxCT.Attributes.Add("onkeypress", "javascript:return NumericOnly(event)")
        txtMainExpenseTaxCT.Attributes.Add("onkeypress", "javascript:return NumericOnly(event)")

        ' Called here because the log and attachment browse buttons get their onClick only after
        ' their paths are known.
        fp_GetLogLinkPath()

        ' Cancelling every key press makes the two path boxes effectively read-only, so they
        ' change only through the browse popups.
        txtLogPath.Attributes.Add("onKeyDown", "javascript:return false;")
        txtLinkFilePath.Attributes.Add("onKeyDown", "javascript:return false;")


        txtCurrencyExRatesURL.Attributes.Add("ondblclick", "javascript:ValidateUrl(this,true)")
        txtCurrencyExRatesURL.Attributes.Add("onblur", "javascript:ValidateUrlOnly(this,true)")
        txtCurrencyExRatesURL.Attributes.Add("onkeypress", "javascript:return OpenURL(this,event)")

        txtCurrencyExRatesURL.Attributes.Add("onmouseover", "this.style.cursor='hand'")
        txtCurrencyExRatesURL.Attributes.Add("onmouseout", "this.style.cursor='default'")

        ddFDOYDay.Attributes.Add("onchange", "javascript:validateDates2('ddFDOYDay','ddFDOYMonth','ddFDOYYear')")
        ddFDOYMonth.Attributes.Add("onchange", "javascript:validateDates2('ddFDOYDay','ddFDOYMonth','ddFDOYYear')")
        ddFDOYYear.Attributes.Add("onchange", "javascript:validateDates2('ddFDOYDay','ddFDOYMonth','ddFDOYYear')")

        ddLDOYDay.Attributes.Add("onchange", "javascript:validateDates2('ddLDOYDay','ddLDOYMonth','ddLDOYYear')")
        ddLDOYMonth.Attributes.Add("onchange", "javascript:validateDates2('ddLDOYDay','ddLDOYMonth','ddLDOYYear')")
        ddLDOYYear.Attributes.Add("onchange", "javascript:validateDates2('ddLDOYDay','ddLDOYMonth','ddLDOYYear')")

        txtOutGoingEmailAdd.Attributes.Add("onblur", "javascript:validateEmail(this,true,false)")
        ' The confirmation script decides on the client whether the click goes ahead. Only a
        ' completed change posts back to chkTEAuto_CheckedChanged or chkAppExpLog_CheckedChanged.
        chkTEAuto.Attributes.Add("onclick", "javascript:return chkTEAutoConfirmation('TIME');")
        chkAppExpLog.Attributes.Add("onclick", "javascript:return chkTEAutoConfirmation('EXPENSE');")

        txtRIPrefix.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")

        txtRISuffix.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
    End Sub

    ''' <summary>
    ''' Loads the log path and the file-attachment path from the settings file at
    ''' Session("gs_SettingPath"), falling back to the page's own folder when either is empty. From
    ''' each path it derives the root folder passed to the folder browser. The outer Catch swallows
    ''' any error, so a failure partway through leaves the later fields and links unset.
    ''' </summary>
    Private Sub fp_GetLogLinkPath()
        Dim lst_logpath As String
        Dim p_LogFilePath As String
        Dim p_LinkFilepath As String
        Dim l_iTemp As Integer
        Try
            Try
                ' A failed read is treated the same as an empty value, so the Server.MapPath(".")
                ' fallback below is used.
                lst_logpath = TimeLockRegLic.ff_GetSettings("APPSETTINGS", "LogPath", Session("gs_SettingPath"))
            Catch
                lst_logpath = ""
            End Try
            txtLogPath.Text = lst_logpath

            If txtLogPath.Text = "" Then
                txtLogPath.Text = Server.MapPath(".")
            Else
                txtLogPath.Text = txtLogPath.Text
            End If


            Try
                ' A missing or unparsable LogEvents value leaves the checkbox unchecked.
                chkLogPath.Checked = CType(TimeLockRegLic.ff_GetSettings("APPSETTINGS", "LogEvents", Session("gs_SettingPath")), Boolean)
            Catch
                chkLogPath.Checked = False
            End Try


            Dim p_RootFolder As String = ""
            ' Text up to and including the first backslash is dropped. "C:\Data\Logs" becomes
            ' "Data\Logs", then "Data/Logs", and the root passed on is "Data". With no backslash,
            ' IndexOf returns -1, so the whole string is kept.
            p_LogFilePath = txtLogPath.Text.Substring(txtLogPath.Text.IndexOf("\") + 1)

            'No need to hide/unhide on FolderList.aspx page.
            p_LogFilePath = p_LogFilePath.Replace("\", "/")

            ' CInt(True) is -1 and CInt(False) is 0, so the If tests whether the path contains a
            ' "/".
            l_iTemp = CInt(p_LogFilePath.Contains("/") = True)
            If l_iTemp Then
                p_RootFolder = p_LogFilePath.Substring(0, p_LogFilePath.LastIndexOf("/"))
            Else
                p_RootFolder = p_LogFilePath
            End If

            ' The browser opens in folder mode with absolute paths, filtered to mdb files, and
            ' fills txtLogPath.
            cmdBrowseLogPath.Attributes.Add("onClick", "javascript:var Nwnd= window.open('../folderlist.aspx?frm=GlobalSettings&txtBox=txtLogPath&RootFolder=" & p_RootFolder & "&FileType=mdb&SelMode=Folder&IsAbsolutePath=True','List_Form','status=0,top=20,left=70,toolbar=0,width=580,height=600,scrollbars=1,resizable=1');Nwnd.focus();")
            Try
                txtLinkFilePath.Text = TimeLockRegLic.ff_GetSettings("APPSETTINGS", "FileAttachmentPath", Session("gs_SettingPath"))
            Catch
                txtLinkFilePath.Text = ""
            End Try

            If txtLinkFilePath.Text = "" Then
                txtLinkFilePath.Text = Server.MapPath(".")
            Else
                txtLinkFilePath.Text = txtLinkFilePath.Text
            End If

            ' The attachment path goes through the same drive-stripping and root-folder steps as
            ' the log path above.
            p_LinkFilepath = txtLinkFilePath.Text.Substring(txtLinkFilePath.Text.IndexOf("\") + 1)

            'No need to hide/unhide on FolderList.aspx page.
            p_LinkFilepath = p_LinkFilepath.Replace("\", "/")

            l_iTemp = CInt(p_LinkFilepath.Contains("/") = True)
            If l_iTemp Then
                p_RootFolder = p_LinkFilepath.Substring(0, p_LinkFilepath.LastIndexOf("/"))
            Else
                p_RootFolder = p_LinkFilepath
            End If
            ' Same popup as the log path, but it fills txtLinkFilePath and filters to txt files.
            cmdBrowseLinkFilePath.Attributes.Add("onClick", "javascript:var Nwnd= window.open('../folderlist.aspx?frm=GlobalSettings&txtBox=txtLinkFilePath&RootFolder=" & p_RootFolder & "&FileType=txt&SelMode=Folder&IsAbsolutePath=True','List_Form','status=0,top=20,left=70,toolbar=0,width=580,height=600,scrollbars=1,resizable=1');Nwnd.focus();")

        Catch ex As Exception
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Image-button save, which simply calls fp_SaveSettings.
    ''' </summary>
    Protected Sub cmdSave_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSave.Click
        fp_SaveSettings()
    End Sub

End Class
