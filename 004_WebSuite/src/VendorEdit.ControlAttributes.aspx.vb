' Attaches client-side behaviour to the vendor edit page's server controls by adding HTML event
' attributes that call browser script functions or open popup windows. The work is done in one
' method. It reads permission flags from Session and ViewState, the Enabled state of the clone
' button and a security lookup, and uses them to decide which handlers to add or remove. It also
' looks up input masks for the zip, mobile, phone and fax boxes and caches them in Session. When a
' mask is not applied, the box falls back to a keypress filter. The flags it reads must already be
' set when it runs, because the attributes only reach the browser when the page renders.
Imports System.Web
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Math
Imports System.EventArgs
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Web.SessionState
Imports System.Web.Security
Imports System.Web.Mail
Imports System.Data.SqlClient
Imports System.Object
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Web
Imports CrystalDecisions.Shared
Imports System.Web.UI.DataVisualization.Charting
Imports Jayrock.Json
Imports Jayrock.Json.Conversion
Partial Class Vendor_VendorEdit
    Inherits System.Web.UI.Page

#Region "Methods"
#Region "Foot Print"
    ''' <summary>
    ''' Each Attributes.Add stores its value under the given key and replaces any earlier value for
    ''' that key. So when a control gets the same event more than once in this method, only the last
    ''' value is rendered.
    ''' </summary>
    Private Sub fp_ControlAttributes()
        ' The memo box uses its own cleaning function on blur, not the CleanString handler used by
        ' the other text boxes.
        txtEmpMemo.Attributes.Add("onblur", "javascript:CleanStringMemoNotes(this)")
        '<---*********************** General Panel ******************************-------> 
        btnVenGeneral.Attributes.Add("onclick", "javascript: showGeneralPanel();" & _
            "document.getElementById('PanelToShow').value=1;return false;")
        '<---*********************** Rate/Allowances Panel ******************************--------> 
        If Session("AllowReadRate").ToString = True Then
            ' Each panel button shows its panel in script, writes the panel number (1 to 4) into
            ' the PanelToShow element, and returns false so the click does not submit the form.
            ' Session("AllowReadRate") must be set before this runs, because ToString is called on
            ' it directly. The comparison with True relies on VB's implicit string conversion, so
            ' the text "True" passes.
            btnVenRate.Attributes.Add("onclick", "javascript: showRateAllowancePanel();" & _
            "document.getElementById('PanelToShow').value=2;return false;")
        Else
            btnVenRate.Attributes.Remove("onclick")
        End If

        '<---*********************** Detail Panel ******************************--------> 
        If Session("AllowToReadDetailTab").ToString = True Then
            btnVenDetail.Attributes.Add("onclick", "javascript: showDetailPanel();" & _
           "document.getElementById('PanelToShow').value=3;return false;")
        Else
            ' Without the detail permission the button keeps no onclick script, so it never
            ' switches to the detail panel on the client.
            btnVenDetail.Attributes.Remove("onclick")
        End If

        ' The account panel button is wired without any permission check, unlike the rate and
        ' detail buttons.
        btnVenAccount.Attributes.Add("onclick", "javascript: showAccountPanel();" & _
                    "document.getElementById('PanelToShow').value=4;return false;")


        '<---*********************** Grouping Control ******************************--------> 
        cmdGroup.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../Groups/GroupingMain.aspx?VWBY=Vendor','Vendor','status=0,top=230,left=212,toolbar=0,height=640,scrollbars=0,resizable=0, width=805');Nwnd.focus();return false;")
        ' Opening a window with the fixed name 'Vendor' reuses an already open window of that name
        ' instead of stacking new ones. The focus call brings it forward, and return false cancels
        ' the postback.
        lnkGroup.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../Groups/GroupingMain.aspx?VWBY=Vendor','Vendor','status=0,top=230,left=212,toolbar=0,height=640,scrollbars=0,resizable=0, width=805');Nwnd.focus();return false;")

        '<---*********************** Help/Tasks/Clone Controls ******************************--------> 
        cmdHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/Vendor_Details.htm',false);return false;")
        ' Both help controls open the same help page through DisplayHelp and return false, so
        ' neither posts back.
        lnkHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/Vendor_Details.htm',false); return false;")

        ' The clone link follows the button's Enabled state, so disabling cmdClone also removes
        ' the link's popup. cmdClone itself is always given the handler below.
        If cmdClone.Enabled Then
            lnkClone.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../Vendor/VendorClone.aspx','VendorClone','status=0,top=300,left=250,toolbar=0,height=185,scrollbars=0,resizable=0, width=362');Nwnd.focus();return false;")
        Else
            lnkClone.Attributes.Remove("onclick")
        End If
        cmdClone.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../Vendor/VendorClone.aspx','VendorClone','status=0,top=300,left=250,toolbar=0,height=185,scrollbars=0,resizable=0, width=362');Nwnd.focus();return false;")

        ' When this security lookup returns False, the task controls get nothing here and keep
        ' whatever attributes they already had. EntryType is fixed at 1. The linked record id
        ' comes from Session("txtEmpID") and is URL-encoded, so characters such as & or spaces
        ' cannot break the query string.
        If gf_GetSingleSecuritySetting(55, 1, 5) = True Then 'If the user has access to view MyTasks
            lnkTasks.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../ToDo/TasksNew.aspx?EntryType=" & 1 & "&pLinkedrecordID=" & Server.UrlEncode(Session("txtEmpID")) & "','TasksNew','status=0,top=230,left=212,toolbar=0,height=600,scrollbars=0,resizable=0, width=795');Nwnd.focus();return false;")
            cmdTasks.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../ToDo/TasksNew.aspx?EntryType=" & 1 & "&pLinkedrecordID=" & Server.UrlEncode(Session("txtEmpID")) & "','TasksNew','status=0,top=230,left=212,toolbar=0,height=600,scrollbars=0,resizable=0, width=795');Nwnd.focus();return false;")
        End If

        '<---*********************** Masking ******************************--------> 
        'Caching the masking info into session variables
        Session("Ven_Zip") = gf_chkMask("Vendor", "Zip")
        ' A False result from gf_SetMaskAttributes means no mask was applied. The box then falls
        ' back to the checkPhoneFax keypress filter. The mask looked up just above stays cached in
        ' Session("Ven_Zip").
        If Not gf_SetMaskAttributes(txtEmpZip, Session("Ven_Zip")) Then
            txtEmpZip.Attributes.Add("onkeypress", "javascript:return checkPhoneFax(event)")
        End If

        ' This box has no mask lookup, so it always gets the keypress filter.
        txtEmpSS.Attributes.Add("onkeypress", "javascript:return checkPhoneFax(event)")

        ' The cached masks are stored under differently shaped keys (Ven_Zip versus VenMobile,
        ' VenPhone, VenFax). Any code that reads them must use these exact names.
        Session("VenMobile") = gf_chkMask("Vendor", "Mobile")
        If Not gf_SetMaskAttributes(txtMobNo, Session("VenMobile")) Then
            txtMobNo.Attributes.Add("onkeypress", "javascript:return checkPhoneFax(event)")
        End If


        ' This handler is added whether or not a mask applies. If the mask call below returns
        ' False, the fallback writes the identical value again.
        txtEmpPhone.Attributes.Add("onkeypress", "javascript:return checkPhoneFax(event)")

        Session("VenPhone") = gf_chkMask("Vendor", "Phone")
        If Not gf_SetMaskAttributes(txtEmpPhone, Session("VenPhone")) Then
            txtEmpPhone.Attributes.Add("onkeypress", "javascript:return checkPhoneFax(event)")
        End If

        Session("VenFax") = gf_chkMask("Vendor", "Fax")
        If Not gf_SetMaskAttributes(txtEmpFax, Session("VenFax")) Then
            txtEmpFax.Attributes.Add("onkeypress", "javascript:return checkPhoneFax(event)")
        End If

        ' Double-click and blur both run validateEmail on the box. The blur call passes an extra
        ' false argument.
        txtEmpEmail.Attributes.Add("ondblclick", "javascript:validateEmail(this,true)")
        txtEmpEmail.Attributes.Add("onblur", "javascript:validateEmail(this,true,false)")
        txtEmpEmail.Attributes.Add("onkeypress", "javascript:return OpenDefaultEmailClient(this,event)")
        txtEmpEmail.Attributes.Add("onmouseover", "this.style.cursor='hand'")
        txtEmpEmail.Attributes.Add("onmouseout", "this.style.cursor='default'")

        ' Each rate box passes its own id as a string to RatesEdited, so that id must match the
        ' control's rendered client id.
        txtEmpPerDay.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtEmpPerDay.Attributes.Add("onblur", "javascript:RatesEdited('txtEmpPerDay')")

        txtEmpPerWeek.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtEmpPerWeek.Attributes.Add("onblur", "javascript:RatesEdited('txtEmpPerWeek')")

        txtEmpExt.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtEmpExt.Attributes.Add("onblur", "javascript:RatesEdited('txtEmpExt')")

        ' Each keystroke calls GetItems against VendorGroupDataTable and records 4 in
        ' hdnVenEditFocus. Browser autocomplete is turned off below so the browser's own
        ' suggestions do not cover the lstMatch list, which is hidden again on blur.
        txtVendorDefaultGroup.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'VendorGroupDataTable',false);document.getElementById('hdnVenEditFocus').value=4;")
        txtVendorDefaultGroup.Attributes.Add("autocomplete", "off")
        txtVendorDefaultGroup.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtVendorDefaultGroup')")
        ' The list popup receives the target box name txtVendorDefaultGroup in its query string.
        ' Unlike the other popups, this handler does not return false.
        imgLstDefaultGroup.Attributes.Add("OnClick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=26&ReqObj=0&reqtextbxName=txtVendorDefaultGroup&flts=True','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();")
        ' Name and address boxes pair a CleanString blur handler with an AlphaNumericOnly keypress
        ' filter. Where a box is registered twice with the same value, as txtEmpState is, the
        ' second Add changes nothing.
        txtEmpID.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtEmpID.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txtEmpLName.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txtEmpFName.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txtEmpState.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txtEmpFName.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtEmpLName.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtCompany.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtEmpTitle.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtEmpTitle.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txtEmpStreet.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtEmpStreet.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txtEmpstreet2.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtEmpstreet2.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txtEmpCity.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtEmpCity.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txtEmpState.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtEmpState.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txtEmpCountry.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtEmpCountry.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txtEmpEmail.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txtEmpOther1.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtEmpOther2.Attributes.Add("onblur", "javascript:CleanString(this)")
        ' Each date's day, month and year dropdowns all pass the same three ids to validateDates2,
        ' so changing any one part revalidates the whole date.
        ddHireDay.Attributes.Add("onchange", "javascript:validateDates2('ddHireDay','ddHireMonth','ddHireYear')")
        ddHireMonth.Attributes.Add("onchange", "javascript:validateDates2('ddHireDay','ddHireMonth','ddHireYear')")
        ddHireYear.Attributes.Add("onchange", "javascript:validateDates2('ddHireDay','ddHireMonth','ddHireYear')")
        ddReleaseDay.Attributes.Add("onchange", "javascript:validateDates2('ddReleaseDay','ddReleaseMonth','ddReleaseYear')")
        ddReleaseMonth.Attributes.Add("onchange", "javascript:validateDates2('ddReleaseDay','ddReleaseMonth','ddReleaseYear')")
        ddReleaseYear.Attributes.Add("onchange", "javascript:validateDates2('ddReleaseDay','ddReleaseMonth','ddReleaseYear')")
        ddRemindDay.Attributes.Add("onchange", "javascript:validateDates2('ddRemindDay','ddRemindMonth','ddRemindYear')")
        ddRemindMonth.Attributes.Add("onchange", "javascript:validateDates2('ddRemindDay','ddRemindMonth','ddRemindYear')")
        ddRemindYear.Attributes.Add("onchange", "javascript:validateDates2('ddRemindDay','ddRemindMonth','ddRemindYear')")
        ddNxtRemindDay.Attributes.Add("onchange", "javascript:validateDates2('ddNxtRemindDay','ddNxtRemindMonth','ddNxtRemindYear')")
        ddNxtRemindMonth.Attributes.Add("onchange", "javascript:validateDates2('ddNxtRemindDay','ddNxtRemindMonth','ddNxtRemindYear')")
        ddNxtRemindYear.Attributes.Add("onchange", "javascript:validateDates2('ddNxtRemindDay','ddNxtRemindMonth','ddNxtRemindYear')")

        txtEmpBR.Attributes.Add("onfocus", "javascript:Focused(this)")
        ' The browser parses the second "javascript:" in the string as a statement label, so both
        ' calls run in order. For example, with gs_DecimalPlacesForRates of 2 the blur runs
        ' RatesEdited('txtEmpBR','2') and then FillEmpOTRates('txtEmpBR','txtEmpBROT'), passing
        ' the base rate box and its overtime box.
        txtEmpBR.Attributes.Add("onblur", "javascript:RatesEdited('txtEmpBR','" & gs_DecimalPlacesForRates & "');javascript:FillEmpOTRates('txtEmpBR','txtEmpBROT')")
        txtEmpBR.Attributes.Add("onkeyup", "javascript:return ValidateForNumerical('txtEmpBR')")
        '---> Overhead multiplier
        txtOverHeadMult.Attributes.Add("onfocus", "javascript:Focused(this)")
        ' The overhead multiplier is checked by chkOverHeadMult on blur instead of RatesEdited,
        ' and it receives no decimal-places argument.
        txtOverHeadMult.Attributes.Add("onblur", "javascript:chkOverHeadMult('txtOverHeadMult')")
        txtOverHeadMult.Attributes.Add("onkeyup", "javascript:return ValidateForNumerical('txtOverHeadMult')")
        txtEmpBROT.Attributes.Add("onfocus", "javascript:Focused(this)")
        ' The overtime boxes only run RatesEdited on blur. They do not call FillEmpOTRates, so
        ' editing them never overwrites the base rate.
        txtEmpBROT.Attributes.Add("onblur", "javascript:RatesEdited('txtEmpBROT','" & gs_DecimalPlacesForRates & "')")
        txtEmpBROT.Attributes.Add("onkeyup", "javascript:return ValidateForNumerical('txtEmpBROT')")

        txtEmpCR.Attributes.Add("onfocus", "javascript:Focused(this)")
        ' Uses the same two-call chain as the base rate, pairing txtEmpCR with its overtime box
        ' txtEmpCROT.
        txtEmpCR.Attributes.Add("onblur", "javascript:RatesEdited('txtEmpCR','" & gs_DecimalPlacesForRates & "');javascript:FillEmpOTRates('txtEmpCR','txtEmpCROT')")
        txtEmpCR.Attributes.Add("onkeyup", "javascript:return ValidateForNumerical('txtEmpCR')")

        txtEmpCROT.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtEmpCROT.Attributes.Add("onblur", "javascript:RatesEdited('txtEmpCROT','" & gs_DecimalPlacesForRates & "')")
        txtEmpCROT.Attributes.Add("onkeyup", "javascript:return ValidateForNumerical('txtEmpCROT')")

        '<---*********************** Emergency Contact Information ******************************--------> 
        txtEmpPh.Attributes.Add("onkeypress", "javascript:return checkPhoneFax(event)")
        ' The emergency contact and reminder text boxes only get the CleanString blur handler,
        ' with no keypress filter.
        txtEmpDetFName.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtEmpRelation.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtEmpRemindMess.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtEmpOther3.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtEmpOther4.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtEmpOther5.Attributes.Add("onblur", "javascript:CleanString(this)")

        '<--Print,Saving and Security Alerts---->
        cmdPrint.Attributes.Add("onclick", "javascript: document.getElementById('hdnVenEditFocus').value=1;")
        ' The print controls set hdnVenEditFocus to 1 without returning false, so the click still
        ' posts back.
        lnkPrint.Attributes.Add("onclick", "javascript: document.getElementById('hdnVenEditFocus').value=1;")

        ' The save controls pass the update-security flag to GiveConfirmation as the string 'true'
        ' or 'false'. If the ViewState value satisfies neither comparison, no save handler is
        ' added.
        If ViewState("SFSUpdateSecurity") = True Then
            cmdSave.Attributes.Add("onclick", "javascript:GiveConfirmation('true');")
            lnkSave.Attributes.Add("onclick", "javascript:GiveConfirmation('true');")
        ElseIf ViewState("SFSUpdateSecurity") = False Then
            cmdSave.Attributes.Add("onclick", "javascript:GiveConfirmation('false');")
            lnkSave.Attributes.Add("onclick", "javascript:GiveConfirmation('false');")
        End If

        '<--Time Stamp for memo Notes---->
        memoTimeStamp.Attributes.Add("OnClick", "javascript:insertTimeStamp('txtEmpMemo','" & Session("ShortDateTimePattern") & "');")
    End Sub

#End Region
#End Region
End Class
