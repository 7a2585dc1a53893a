' Attaches client-side script handlers, tooltips and key filters to the employee view page's
' controls, so panel switching, pop-up windows, field checks and formatting run in the browser.
' One routine does the work by writing attribute strings onto server controls, which are rendered
' into the page markup; the JavaScript functions named in those strings must exist on the client.
' Several branches depend on session and view-state flags, so those values must be set before the
' routine runs. Two hidden fields, PanelToShow and hdnEmpViewFocus, receive small numeric codes
' from the handlers so that later requests can read which panel or control was active.
Imports System
Imports System.Web.UI.WebControls
Imports System.Web.UI
Imports System.Data.SqlClient
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports CrystalDecisions.Web

Partial Class Employee_EmployeeView
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Runs top to bottom and returns nothing. Each Attributes.Add stores a key in the control's
    ''' attribute collection, and a later Add with the same key on the same control overwrites the
    ''' earlier value, so the last line for a given control and event decides what is rendered.
    ''' Besides setting attributes, it writes four mask values into session state: Emp_Zip,
    ''' EmpMobile, EmpPhone and EmpFax.
    ''' </summary>
    Private Sub fp_ControlAttributes()

        ' The custom label from session is joined with &, so a missing value adds an empty string
        ' and the tooltip reads just "Clone Current ". Clone and group each have a button and a
        ' link, and both get identical text.
        cmdClone.ToolTip = "Clone Current " & Session("gs_Employee_CusLabels_0") & ""
        cmdGroup.ToolTip = "Edit " & Session("gs_Employee_CusLabels_0") & " Group"
        lnkClone.ToolTip = "Clone Current " & Session("gs_Employee_CusLabels_0") & ""
        lnkGroup.ToolTip = "Edit " & Session("gs_Employee_CusLabels_0") & " Group"

        ' Each panel button runs its show function, then writes its own code into the hidden
        ' PanelToShow field (general 1, rate 2, detail 3, tax 4, allowance 5, performance 7). It
        ' returns false so the click does not submit the form.
        btnEmpGeneral.Attributes.Add("onclick", "javascript: showGeneralPanel();document.getElementById('PanelToShow').value=1;return false;")
        ' The session value is turned into text and then into a Boolean, so it must be present and
        ' hold text that CBool accepts, such as "True" or "False". A missing value makes ToString
        ' fail, and other text makes CBool throw.
        If CBool(Session("AllowReadRate_Emp").ToString()) Then
            btnEmpRate.Attributes.Add("onclick", "javascript: showRateAllowancePanel();document.getElementById('PanelToShow').value=2;return false;")
        Else
            ' Removing the handler leaves the rate button without the panel-switching script, so
            ' it neither shows the rate panel on the client nor updates PanelToShow.
            btnEmpRate.Attributes.Remove("onclick")
        End If
        btnEmpTax.Attributes.Add("onclick", "javascript: showTaxPanel();document.getElementById('PanelToShow').value=4;return false;")
        btnEmpDetail.Attributes.Add("onclick", "javascript: showDetailPanel();document.getElementById('PanelToShow').value=3;return false;")
        btnEmpAllowance.Attributes.Add("onclick", "javascript: showAllowancePanel();document.getElementById('PanelToShow').value=5;return false;")
        btnPerformance.Attributes.Add("onclick", "javascript: showPerformancePanel();document.getElementById('PanelToShow').value=7;return false;")
        ' The group button and link open a window with the same name, 'EmployeeGroup', so a repeat
        ' click loads into the existing window, and focus() brings it to the front.
        cmdGroup.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../Groups/GroupingMain.aspx?VWBY=Employee','EmployeeGroup','status=0,top=230,left=212,toolbar=0,height=640,scrollbars=0,resizable=0, width=805');Nwnd.focus();return false;")
        lnkGroup.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../Groups/GroupingMain.aspx?VWBY=Employee','EmployeeGroup','status=0,top=230,left=212,toolbar=0,height=640,scrollbars=0,resizable=0, width=805');Nwnd.focus();return false;")
        ' Both help controls pass the same topic path to DisplayHelp and cancel the default click.
        cmdHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/Employee_Details.htm',false);return false;")
        lnkHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/Employee_Details.htm',false);return false;")

        ' The task handlers are added only when this security check returns True; otherwise
        ' nothing here adds or removes onclick for lnkTasks or cmdTasks.
        If gf_GetSingleSecuritySetting(55, 1, 5) = True Then
            ' The employee ID from session is URL-encoded before it goes into the query string, so
            ' characters such as & or spaces in an ID do not break the pLinkedrecordID parameter.
            ' EntryType is always "0" here.
            lnkTasks.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../ToDo/TasksNew.aspx?EntryType=" + CStr(0) + "&pLinkedrecordID=" + Server.UrlEncode(CStr(Session("txtEmpID"))) + "','TasksNew','status=0,top=230,left=212,toolbar=0,height=600,scrollbars=0,resizable=0, width=795');Nwnd.focus();return false;")
            cmdTasks.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../ToDo/TasksNew.aspx?EntryType=" + CStr(0) + "&pLinkedrecordID=" + Server.UrlEncode(CStr(Session("txtEmpID"))) + "','TasksNew','status=0,top=230,left=212,toolbar=0,height=600,scrollbars=0,resizable=0, width=795');Nwnd.focus();return false;")
        End If

        ' This is a late-bound compare, so a missing session value counts as False. Both lnkClone
        ' and cmdClone are gated here.
        If Session("AllowAddNew_Emp") = True Then
            lnkClone.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../Employee/EmployeeClone.aspx','EmployeeClone','status=0,top=300,left=250,toolbar=0,height=185,scrollbars=0,resizable=0, width=362');Nwnd.focus();return false;")
            cmdClone.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../Employee/EmployeeClone.aspx','EmployeeClone','status=0,top=300,left=250,toolbar=0,height=185,scrollbars=0,resizable=0, width=362');Nwnd.focus();return false;")
        Else
            ' Without the add-new permission, both clone controls lose any client handler, so
            ' nothing set here opens the clone window.
            lnkClone.Attributes.Remove("onclick")
            cmdClone.Attributes.Remove("onclick")
        End If

        ' The zip field first gets the checkPhoneFax key filter. gf_chkMask then looks up the mask
        ' for the Employee Zip field, and the result is kept in session under Emp_Zip before being
        ' read back with CStr.
        txtEmpZip.Attributes.Add("onkeypress", "javascript:return checkPhoneFax(event)")
        Session("Emp_Zip") = gf_chkMask("Employee", "Zip")
        ' When gf_SetMaskAttributes returns False, onkeypress is set to checkPhoneFax again, so
        ' the field ends up with that filter whatever the call changed. When it returns True,
        ' whatever the call left in place stays.
        If Not gf_SetMaskAttributes(txtEmpZip, CStr(Session("Emp_Zip"))) Then
            txtEmpZip.Attributes.Add("onkeypress", "javascript:return checkPhoneFax(event)")
        End If

        ' The SS field always gets the checkPhoneFax filter and has no mask lookup.
        txtEmpSS.Attributes.Add("onkeypress", "javascript:return checkPhoneFax(event)")

        ' Unlike zip and phone, no filter is set beforehand here, so txtMobNo gets checkPhoneFax
        ' only when the mask call returns False.
        Session("EmpMobile") = gf_chkMask("Employee", "Mobile")
        If Not gf_SetMaskAttributes(txtMobNo, CStr(Session("EmpMobile"))) Then
            txtMobNo.Attributes.Add("onkeypress", "javascript:return checkPhoneFax(event)")
        End If

        ' Phone follows the zip pattern. Fax, like mobile, has no filter set before its mask call.
        txtEmpPhone.Attributes.Add("onkeypress", "javascript:return checkPhoneFax(event)")
        Session("EmpPhone") = gf_chkMask("Employee", "Phone")
        If Not gf_SetMaskAttributes(txtEmpPhone, CStr(Session("EmpPhone"))) Then
            txtEmpPhone.Attributes.Add("onkeypress", "javascript:return checkPhoneFax(event)")
        End If
        Session("EmpFax") = gf_chkMask("Employee", "Fax")
        If Not gf_SetMaskAttributes(txtEmpFax, CStr(Session("EmpFax"))) Then
            txtEmpFax.Attributes.Add("onkeypress", "javascript:return checkPhoneFax(event)")
        End If

        ' On each key release, a value containing '[' is cleared before GetItemsEmp is called, and
        ' hdnEmpViewFocus is set to 4 to record this field. cmdPrint writes 1 to the same hidden
        ' field.
        txtEmployeeDefaultGroup.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItemsEmp(this,event);document.getElementById('hdnEmpViewFocus').value=4;")
        ' Turning off autocomplete keeps the browser's stored suggestions from appearing in this
        ' lookup field.
        txtEmployeeDefaultGroup.Attributes.Add("autocomplete", "off")
        ' Leaving the field calls hideListbox for lstMatch, passing this text box's id.
        txtEmployeeDefaultGroup.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtEmployeeDefaultGroup');")
        ' The icon calls GetFullList with a query-style parameter string naming
        ' txtEmployeeDefaultGroup as the requesting text box and divFullList as the container.
        imgLstDefaultGroup.Attributes.Add("OnClick", "javascript:GetFullList('txtBx=6&ReqObj=0&reqtextbxName=txtEmployeeDefaultGroup&flts=True','divFullList','txtEmployeeDefaultGroup');")

        ' Double-click and blur both call validateEmail; the blur call passes an extra false
        ' argument.
        txtEmpEmail.Attributes.Add("ondblclick", "javascript:validateEmail(this,true)")
        txtEmpEmail.Attributes.Add("onblur", "javascript:validateEmail(this,true,false)")
        txtEmpEmail.Attributes.Add("onkeypress", "javascript:return OpenDefaultEmailClient(this,event)")
        txtEmpEmail.Attributes.Add("onmouseover", "this.style.cursor='hand'")
        txtEmpEmail.Attributes.Add("onmouseout", "this.style.cursor='default'")
        txtEmpExt.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtEmpExt.Attributes.Add("onkeypress", "javascript:return checkPhoneFax(event)")

        ' Text fields get a pair of handlers: AlphaNumericOnly checks each key as it is typed, and
        ' CleanString runs on blur against the finished value.
        txtEmpID.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtEmpID.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txtEmpFName.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtEmpFName.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txtEmpState.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txtEmpLName.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txtEmpLName.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtEmpDept.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtEmpDept.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txtEmpTitle.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txtEmpTitle.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtEmpStreet.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txtEmpstreet2.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txtEmpCity.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txtEmpState.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txtEmpCountry.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txtEmpEmail.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txtEmpOther1.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txtEmpOther2.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")


        ' The blur cleanup for the address and other fields is set in a separate block after their
        ' key filters. The order of the two blocks does not matter, because they set different
        ' attribute keys.
        txtEmpStreet.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtEmpstreet2.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtEmpCity.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtEmpState.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtEmpCountry.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtEmpOther1.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtEmpOther2.Attributes.Add("onblur", "javascript:CleanString(this)")
        ' The memo uses CleanStringMemoNotes instead of CleanString and gets no key filter.
        txtEmpMemo.Attributes.Add("onblur", "javascript:CleanStringMemoNotes(this)")

        ' The tax allowance and extra fields call RatesEdited with only the field id and no
        ' decimal-places argument, unlike the rate and amount fields further down. Focused runs
        ' when each field is entered.
        txtEmpFedAllow.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtEmpFedAllow.Attributes.Add("onblur", "javascript:RatesEdited('txtEmpFedAllow')")
        txtEmpFedExtra.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtEmpFedExtra.Attributes.Add("onblur", "javascript:RatesEdited('txtEmpFedExtra')")

        txtEmpStateAllow.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtEmpStateAllow.Attributes.Add("onblur", "javascript:RatesEdited('txtEmpStateAllow')")
        txtEmpStateExtra.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtEmpStateExtra.Attributes.Add("onblur", "javascript:RatesEdited('txtEmpStateExtra')")
        txtEmpLocalAllow.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtEmpLocalAllow.Attributes.Add("onblur", "javascript:RatesEdited('txtEmpLocalAllow')")
        txtEmpStateDis.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtEmpStateDis.Attributes.Add("onblur", "javascript:RatesEdited('txtEmpStateDis')")
        txtEmpStateUnemp.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtEmpStateUnemp.Attributes.Add("onblur", "javascript:RatesEdited('txtEmpStateUnemp')")
        txtEmpStateWith.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtEmpStateWith.Attributes.Add("onblur", "javascript:RatesEdited('txtEmpStateWith')")
        txtEmpStateMisc.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtEmpStateMisc.Attributes.Add("onblur", "javascript:RatesEdited('txtEmpStateMisc')")

        ' These state and local fields get the same key filter and blur cleanup as the name
        ' fields.
        txtEmpStateDI.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txtStateUnemp.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txtEmpStateAllow.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtEmpStateAllow.Attributes.Add("onblur", "javascript:RatesEdited('txtEmpStateAllow')")
        txtEmpStateW2.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txtStateWith.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txtEmpLocalW2.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")

        txtEmpStateDI.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtStateUnemp.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtEmpStateW2.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtStateWith.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtEmpLocalW2.Attributes.Add("onblur", "javascript:CleanString(this)")

        ' Each date is three drop-downs, and each one calls validateDates2 with the ids of all
        ' three, so changing the day, month or year rechecks the whole date.
        ddHireDay.Attributes.Add("onchange", "javascript:validateDates2('ddHireDay','ddHireMonth','ddHireYear')")
        ddHireMonth.Attributes.Add("onchange", "javascript:validateDates2('ddHireDay','ddHireMonth','ddHireYear')")
        ddHireYear.Attributes.Add("onchange", "javascript:validateDates2('ddHireDay','ddHireMonth','ddHireYear')")
        ddNxtRemindDay.Attributes.Add("onchange", "javascript:validateDates2('ddNxtRemindDay','ddNxtRemindMonth','ddNxtRemindYear')")
        ddNxtRemindMonth.Attributes.Add("onchange", "javascript:validateDates2('ddNxtRemindDay','ddNxtRemindMonth','ddNxtRemindYear')")
        ddNxtRemindYear.Attributes.Add("onchange", "javascript:validateDates2('ddNxtRemindDay','ddNxtRemindMonth','ddNxtRemindYear')")
        ddRaiseday.Attributes.Add("onchange", "javascript:validateDates2('ddRaiseday','ddRaiseMonth','ddRaiseYear')")
        ddRaiseMonth.Attributes.Add("onchange", "javascript:validateDates2('ddRaiseday','ddRaiseMonth','ddRaiseYear')")
        ddRaiseYear.Attributes.Add("onchange", "javascript:validateDates2('ddRaiseday','ddRaiseMonth','ddRaiseYear')")
        ddReleaseDay.Attributes.Add("onchange", "javascript:validateDates2('ddReleaseDay','ddReleaseMonth','ddReleaseYear')")
        ddReleaseMonth.Attributes.Add("onchange", "javascript:validateDates2('ddReleaseDay','ddReleaseMonth','ddReleaseYear')")
        ddReleaseYear.Attributes.Add("onchange", "javascript:validateDates2('ddReleaseDay','ddReleaseMonth','ddReleaseYear')")
        ddRemindDay.Attributes.Add("onchange", "javascript:validateDates2('ddRemindDay','ddRemindMonth','ddRemindYear')")
        ddRemindMonth.Attributes.Add("onchange", "javascript:validateDates2('ddRemindDay','ddRemindMonth','ddRemindYear')")
        ddRemindYear.Attributes.Add("onchange", "javascript:validateDates2('ddRemindDay','ddRemindMonth','ddRemindYear')")

        ' Rate fields combine three handlers: Focused on entry, ValidateForNumerical on each key
        ' release, and RatesEdited on blur with the configured decimal count.
        txtEmpBR.Attributes.Add("onfocus", "javascript:Focused(this)")
        ' gs_DecimalPlacesForRates is embedded as a quoted string argument; with a value of 2 the
        ' script reads RatesEdited('txtEmpBR','2'). FillEmpOTRates then receives the base field
        ' and its overtime field, txtEmpBROT. The second javascript: prefix parses as a JavaScript
        ' label, so that statement still runs.
        txtEmpBR.Attributes.Add("onblur", "javascript:RatesEdited('txtEmpBR','" & gs_DecimalPlacesForRates & "');javascript:FillEmpOTRates('txtEmpBR','txtEmpBROT')")
        txtEmpBR.Attributes.Add("onkeyup", "javascript:return ValidateForNumerical('txtEmpBR')")

        txtOverHeadMult.Attributes.Add("onfocus", "javascript:Focused(this)")
        ' The overhead multiplier uses chkOverHeadMult on blur instead of RatesEdited.
        txtOverHeadMult.Attributes.Add("onblur", "javascript:chkOverHeadMult('txtOverHeadMult')")
        txtOverHeadMult.Attributes.Add("onkeyup", "javascript:return ValidateForNumerical('txtOverHeadMult')")

        txtEmpBROT.Attributes.Add("onfocus", "javascript:Focused(this)")
        ' Overtime fields get RatesEdited with the rate decimal count, but no FillEmpOTRates call
        ' is attached to them.
        txtEmpBROT.Attributes.Add("onblur", "javascript:RatesEdited('txtEmpBROT','" & gs_DecimalPlacesForRates & "')")
        txtEmpBROT.Attributes.Add("onkeyup", "javascript:return ValidateForNumerical('txtEmpBROT')")

        txtEmpCR.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtEmpCR.Attributes.Add("onblur", "javascript:RatesEdited('txtEmpCR','" & gs_DecimalPlacesForRates & "');javascript:FillEmpOTRates('txtEmpCR','txtEmpCROT')")
        txtEmpCR.Attributes.Add("onkeyup", "javascript:return ValidateForNumerical('txtEmpCR')")

        txtEmpCROT.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtEmpCROT.Attributes.Add("onblur", "javascript:RatesEdited('txtEmpCROT','" & gs_DecimalPlacesForRates & "')")
        txtEmpCROT.Attributes.Add("onkeyup", "javascript:return ValidateForNumerical('txtEmpCROT')")

        ' Amount fields pass gs_DecimalPlacesForAmounts rather than the rate setting, so amounts
        ' and rates can be given different decimal counts.
        txtEmpPayAmt.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtEmpPayAmt.Attributes.Add("onblur", "javascript:RatesEdited('txtEmpPayAmt','" & gs_DecimalPlacesForAmounts & "')")
        txtEmpPayAmt.Attributes.Add("onkeyup", "javascript:return ValidateForNumerical('txtEmpPayAmt')")


        ' Percentage fields pass no decimal count to RatesEdited. Each deduction below comes as a
        ' Perc field followed by an Amt field that uses the amount decimal count.
        txtEmpPensPerc.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtEmpPensPerc.Attributes.Add("onblur", "javascript:RatesEdited('txtEmpPensPerc')")
        txtEmpPensPerc.Attributes.Add("onkeyup", "javascript:return ValidateForNumerical('txtEmpPensPerc')")

        txtEmpPensAmt.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtEmpPensAmt.Attributes.Add("onblur", "javascript:RatesEdited('txtEmpPensAmt','" & gs_DecimalPlacesForAmounts & "')")
        txtEmpPensAmt.Attributes.Add("onkeyup", "javascript:return ValidateForNumerical('txtEmpPensAmt')")

        txtEmpMedPerc.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtEmpMedPerc.Attributes.Add("onblur", "javascript:RatesEdited('txtEmpMedPerc')")
        txtEmpMedPerc.Attributes.Add("onkeyup", "javascript:return ValidateForNumerical('txtEmpMedPerc')")

        ' From here to the last deduction field, only Focused and RatesEdited are attached; none
        ' of these fields gets a ValidateForNumerical key handler.
        txtEmpMedAmt.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtEmpMedAmt.Attributes.Add("onblur", "javascript:RatesEdited('txtEmpMedAmt','" & gs_DecimalPlacesForAmounts & "')")

        txtEmpDentalPerc.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtEmpDentalPerc.Attributes.Add("onblur", "javascript:RatesEdited('txtEmpDentalPerc')")

        txtEmpDentalAmt.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtEmpDentalAmt.Attributes.Add("onblur", "javascript:RatesEdited('txtEmpDentalAmt','" & gs_DecimalPlacesForAmounts & "')")

        txtEmpVisionPerc.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtEmpVisionPerc.Attributes.Add("onblur", "javascript:RatesEdited('txtEmpVisionPerc')")

        txtEmpVisionAmt.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtEmpVisionAmt.Attributes.Add("onblur", "javascript:RatesEdited('txtEmpVisionAmt','" & gs_DecimalPlacesForAmounts & "')")

        txtEmpDeferPerc.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtEmpDeferPerc.Attributes.Add("onblur", "javascript:RatesEdited('txtEmpDeferPerc')")

        txtEmpDeferAmt.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtEmpDeferAmt.Attributes.Add("onblur", "javascript:RatesEdited('txtEmpDeferAmt','" & gs_DecimalPlacesForAmounts & "')")

        txtEmpCafPerc.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtEmpCafPerc.Attributes.Add("onblur", "javascript:RatesEdited('txtEmpCafPerc')")

        txtEmpCafAmt.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtEmpCafAmt.Attributes.Add("onblur", "javascript:RatesEdited('txtEmpCafAmt','" & gs_DecimalPlacesForAmounts & "')")

        txtEmpDedAmt1Perc.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtEmpDedAmt1Perc.Attributes.Add("onblur", "javascript:RatesEdited('txtEmpDedAmt1Perc')")

        txtEmpDedAmt1Amt.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtEmpDedAmt1Amt.Attributes.Add("onblur", "javascript:RatesEdited('txtEmpDedAmt1Amt','" & gs_DecimalPlacesForAmounts & "')")

        txtEmpDedAmt2Perc.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtEmpDedAmt2Perc.Attributes.Add("onblur", "javascript:RatesEdited('txtEmpDedAmt2Perc')")

        txtEmpDedAmt2Amt.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtEmpDedAmt2Amt.Attributes.Add("onblur", "javascript:RatesEdited('txtEmpDedAmt2Amt','" & gs_DecimalPlacesForAmounts & "')")


        ' These three fields get the usual key filter, followed by blur cleanup in the next block.
        txtEmpPayPeriod.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txtEmpAccNo.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txtEmpBankRoute.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")

        txtEmpPayPeriod.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtEmpAccNo.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtEmpBankRoute.Attributes.Add("onblur", "javascript:CleanString(this)")


        ' This field gets only the checkPhoneFax key filter; no mask lookup is made for it.
        txtEmpPh.Attributes.Add("onkeypress", "javascript:return checkPhoneFax(event)")

        ' The fields from here to txtEmpPerWeek get Focused and RatesEdited without a decimal
        ' count, like the percentage fields.
        txtEmpVacc.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtEmpVacc.Attributes.Add("onblur", "javascript:RatesEdited('txtEmpVacc')")

        txtCTHrs.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtCTHrs.Attributes.Add("onblur", "javascript:RatesEdited('txtCTHrs')")

        txtEmpHol.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtEmpHol.Attributes.Add("onblur", "javascript:RatesEdited('txtEmpHol')")

        txtEmpSick.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtEmpSick.Attributes.Add("onblur", "javascript:RatesEdited('txtEmpSick')")

        txtEmpOthHour1.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtEmpOthHour1.Attributes.Add("onblur", "javascript:RatesEdited('txtEmpOthHour1')")

        txtEmpOthHour2.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtEmpOthHour2.Attributes.Add("onblur", "javascript:RatesEdited('txtEmpOthHour2')")

        txtEmpPerDay.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtEmpPerDay.Attributes.Add("onblur", "javascript:RatesEdited('txtEmpPerDay')")

        txtEmpPerWeek.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtEmpPerWeek.Attributes.Add("onblur", "javascript:RatesEdited('txtEmpPerWeek')")

        ' These text fields get the key filter and then blur cleanup, set in two separate blocks.
        txtEmpDetFName.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txtEmpRelation.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txtEmpRemindMess.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txtEmpOther3.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txtEmpOther4.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txtEmpOther5.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")

        txtEmpDetFName.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtEmpRelation.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtEmpRemindMess.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtEmpOther3.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtEmpOther4.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtEmpOther5.Attributes.Add("onblur", "javascript:CleanString(this)")

        ' Printing writes 1 into hdnEmpViewFocus, the same hidden field the default-group lookup
        ' sets to 4. The handler does not return false, so the click still performs its normal
        ' action.
        cmdPrint.Attributes.Add("onclick", "javascript: document.getElementById('hdnEmpViewFocus').value=1;")

        ' The flag is compared late-bound, so a missing view-state value counts as False and falls
        ' through to the ElseIf branch, producing GiveConfirmation('false'). The same string goes
        ' on both cmdSave and lnkSave.
        If ViewState("SFSUpdateSecurity") = True Then
            cmdSave.Attributes.Add("onclick", "javascript:GiveConfirmation('true');")
            lnkSave.Attributes.Add("onclick", "javascript:GiveConfirmation('true');")
        ElseIf ViewState("SFSUpdateSecurity") = False Then
            cmdSave.Attributes.Add("onclick", "javascript:GiveConfirmation('false');")
            lnkSave.Attributes.Add("onclick", "javascript:GiveConfirmation('false');")
        End If

        ' The session date-time pattern is embedded as a quoted argument, so insertTimeStamp
        ' receives it together with the memo field's id.
        memoTimeStamp.Attributes.Add("OnClick", "javascript:insertTimeStamp('txtEmpMemo','" & Session("ShortDateTimePattern") & "');")

    End Sub

End Class
