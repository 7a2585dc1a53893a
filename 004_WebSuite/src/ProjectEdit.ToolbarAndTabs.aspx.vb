' Sets up the toolbar, the tabs and the input fields of the project edit page and handles its New
' and Close actions. fp_ControlAttributes attaches client-side JavaScript to the controls, and
' Session permission flags and the ProjectLevel request value decide which handlers are added or
' removed. New and Close store state in Session, and for Close also ViewState, then redirect, so
' those values are what the next page load sees. fp_CancelCP puts the page back to an idle state,
' and ff_Emp_Cli_Exists stops the response when no active employee or client exists. The task
' links read Session("ProjectID") while attributes are built, so that value must be set before
' fp_ControlAttributes runs.
Imports System
Imports System.Data
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Math
Imports Microsoft.VisualBasic
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports WebSuite.clsSP_Project

Partial Public Class Project_ProjectEdit
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Each toolbar action has an image button (cmd…) and a link button (lnk…). Both get the same
    ''' script or the same handler, so a change to one should be copied to the other.
    ''' </summary>
    Protected WithEvents cmdHelp As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkHelp As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdClone As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkClone As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdGroup As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkGroup As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdNew As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkNew As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdTasks As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkTasks As Global.System.Web.UI.WebControls.LinkButton
    ''' <summary>
    ''' The tab buttons are Panels, not buttons, so they cannot post back. A tab switches only
    ''' through the onclick script set in fp_ControlAttributes, and a Panel with that attribute
    ''' removed does nothing when clicked.
    ''' </summary>
    Protected WithEvents btnGeneral As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents btnBilling As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents btnOptions As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents btnTemplates As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents btnAccount As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents pnlGeneralTab As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents txtMangr As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtClientAjax As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtStreet2 As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtCode As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtPhase As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents cmbContractType As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents cmbStatus As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents txtContractAmt As Global.System.Web.UI.WebControls.TextBox
    ''' <summary>
    ''' fp_CancelCP resets this to 1, the same number the General tab passes to setTextValue. The
    ''' tabs pass 1 to 5 in the order General, Billing, Account, Options, Templates.
    ''' </summary>
    Protected WithEvents txtpnl As Global.System.Web.UI.WebControls.TextBox

#Region " Procedures & Functions "

    ''' <summary>
    ''' Builds every client-side handler on the page. Billing, Account and Options get their tab
    ''' script only when their Session flag is True, and otherwise lose any onclick, so a user
    ''' without access sees the tab but cannot open it. Phase controls depend on the ProjectLevel
    ''' request value.
    ''' </summary>
    Private Sub fp_ControlAttributes()
        cmdGroup.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../Groups/GroupingMain.aspx?VWBY=Project','Project','status=0,top=150,left=212,toolbar=0,height=675,scrollbars=0,resizable=0, width=805');Nwnd.focus();return false;")
        lnkGroup.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../Groups/GroupingMain.aspx?VWBY=Project','Project','status=0,top=150,left=212,toolbar=0,height=675,scrollbars=0,resizable=0, width=805');Nwnd.focus();return false;")
        ' When an element with id lblID exists, the General tab puts focus on txtName. Otherwise
        ' it focuses txtCode.
        btnGeneral.Attributes.Add("onclick", "javascript: if(document.getElementById('lblID') != null)showPanel('pnlGeneralTab', 'btnGeneral', 'txtName');else showPanel('pnlGeneralTab', 'btnGeneral', 'txtCode');setTextValue('1');return false;")
        If Session("AllowSetBillingInfo_Proj") = True Then
            btnBilling.Attributes.Add("onclick", "javascript: showPanel('pnlBillingTab','btnBilling','mskRecurring');setTextValue('2');return false;")
        Else
            btnBilling.Attributes.Remove("onclick")
        End If
        If Session("AccessToAccTab_Proj") = True Then
            btnAccount.Attributes.Add("onclick", "javascript: showPanel('pnlAccountTab','btnAccount');setTextValue('3');return false;")
        Else
            btnAccount.Attributes.Remove("onclick")
        End If
        If Session("AccessToDetailTab_Proj") = True Then
            btnOptions.Attributes.Add("onclick", "javascript: showPanel('pnlOptionTab','btnOptions','txtProjPhase');setTextValue('4');return false;")
        Else
            btnOptions.Attributes.Remove("onclick")
        End If
        btnTemplates.Attributes.Add("onclick", "javascript: showPanel('pnlTemplates','btnTemplates');setTextValue('5');return false;")
        cmdHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/Project_Details.htm',false);return false;")
        lnkHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/Project_Details.htm',false); return false;")
        ' The task links get their handler only when this security check passes. When it fails
        ' nothing is added or removed. Unlike the other window-opening scripts, this one has no
        ' "return false", so the control's own click still goes ahead after the window opens.
        If mdlGProc.gf_GetSingleSecuritySetting(55, 1, 5) Then
            ' EntryType is fixed at 3. The project ID from Session is URL-encoded so that any
            ' characters it holds cannot break the query string.
            lnkTasks.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../ToDo/TasksNew.aspx?EntryType=" & CStr(3) & "&pLinkedrecordID=" & Server.UrlEncode(CStr(Session("ProjectID"))) & "','TasksNew','status=0,top=230,left=212,toolbar=0,height=600,scrollbars=0,resizable=0, width=795');Nwnd.focus();")
            cmdTasks.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../ToDo/TasksNew.aspx?EntryType=" & CStr(3) & "&pLinkedrecordID=" & Server.UrlEncode(CStr(Session("ProjectID"))) & "','TasksNew','status=0,top=230,left=212,toolbar=0,height=600,scrollbars=0,resizable=0, width=795');Nwnd.focus();")
        End If
        ' Clone handlers are added only when AllowAddNew_Proj equals True and removed only when it
        ' equals False. Any other value leaves the attributes as they were.
        If Session("AllowAddNew_Proj") = True Then
            lnkClone.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../Project/ProjectClone.aspx','ProjectClone','status=0,top=300,left=200,toolbar=0,height=250,scrollbars=0,resizable=0, width=455');Nwnd.focus();return false;")
            cmdClone.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../Project/ProjectClone.aspx','ProjectClone','status=0,top=300,left=200,toolbar=0,height=250,scrollbars=0,resizable=0, width=455');Nwnd.focus();return false;")
        ElseIf Session("AllowAddNew_Proj") = False Then
            lnkClone.Attributes.Remove("onclick")
            cmdClone.Attributes.Remove("onclick")
        End If
        ' The zip mask is looked up and cached in Session("Pro_Zip"), then applied. When
        ' gf_SetMaskAttributes reports False, a keypress filter (checkPhoneFax) is used in place
        ' of the mask.
        Session("Pro_Zip") = mdlGProc.gf_chkMask("Project", "Zip")
        If Not mdlGProc.gf_SetMaskAttributes(txtZip, CStr(Session("Pro_Zip"))) Then
            txtZip.Attributes.Add("onkeypress", "javascript:return checkPhoneFax(event)")
        End If
        txtProjectSettelementAmt.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtProjectSettelementAmt.Attributes.Add("onblur", "javascript:SettelementAmt();")
        ' Setting skipWarning here, and on txtName blur, is the only server-set change to that
        ' client flag in this file.
        cmbContractType.Attributes.Add("onchange", "javascript:skipWarning=true;")
        ' Each amount field calls Focused on focus and its own recalculation function on blur
        ' (contractAmt, laborAmt, expenseAmt).
        txtContractAmt.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtLaborAmt.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtExpAmt.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtContractAmt.Attributes.Add("onblur", "javascript:contractAmt();")
        txtLaborAmt.Attributes.Add("onblur", "javascript:laborAmt();")
        txtExpAmt.Attributes.Add("onblur", "javascript:expenseAmt();")
        txtCode.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtCode.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txtPhase.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtPhase.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txtName.Attributes.Add("onblur", "javascript:CleanString(this),skipWarning=true;")
        txtStreet.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtStreet2.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtCity.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtState.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtCountry.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtOther1.Attributes.Add("onblur", "javascript:CleanString(this); ")
        txtOther2.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtOther3.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtOther4.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtMemo.Attributes.Add("onblur", "javascript:CleanStringMemoNotes(this)")
        txtProfileCode.Attributes.Add("onblur", "javascript:CleanString(this)")
        mskRetainerAmt.Attributes.Add("onfocus", "javascript:Focused(this)")
        mskRetainerAmt.Attributes.Add("onblur", "javascript:ValidRetainer(this)")
        mskRecurring.Attributes.Add("onfocus", "javascript:Focused(this)")
        mskRecurring.Attributes.Add("onblur", "javascript:RatesEdited('mskRecurring')")
        txtRetainageMaxAmt.Attributes.Add("onblur", "javascript:EnforceNumberOfGlobalDecimals(this,'Amount',true);")
        txtMinRetainer.Attributes.Add("onblur", "javascript:EnforceNumberOfGlobalDecimals(this,'Amount',true);")
        txtInterestDays.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtInterestDays.Attributes.Add("onblur", "javascript:RatesEdited('txtInterestDays')")
        txtInterestMonthly.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtInterestMonthly.Attributes.Add("onblur", "javascript:RatesEdited('txtInterestMonthly')")
        MainServiceTax.Attributes.Add("onfocus", "javascript:Focused(this)")
        MainServiceTax.Attributes.Add("onblur", "javascript:RatesEdited('MainServiceTax')")
        MainExpenseTax.Attributes.Add("onfocus", "javascript:Focused(this)")
        MainExpenseTax.Attributes.Add("onblur", "javascript:RatesEdited('MainExpenseTax')")
        txtPhasePercent.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtPhasePercent.Attributes.Add("onblur", "javascript:RatesEdited('txtPhasePercent')")
        txtPhaseDescription.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtOther5.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtOther6.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtOther7.Attributes.Add("onblur", "javascript:CleanString(this)")
        ' All three day, month and year lists pass the same three IDs, so a change to any part
        ' revalidates the whole start date. The due-date lists below work the same way.
        cmbStartDay.Attributes.Add("onchange", "javascript:validateDates2('cmbStartDay', 'cmbStartMonth', 'cmbStartYear')")
        cmbStartMonth.Attributes.Add("onchange", "javascript:validateDates2('cmbStartDay', 'cmbStartMonth', 'cmbStartYear')")
        cmbStartYear.Attributes.Add("onchange", "javascript:validateDates2('cmbStartDay', 'cmbStartMonth', 'cmbStartYear')")
        cmbDDDay.Attributes.Add("onchange", "javascript:validateDates2('cmbDDDay', 'cmbDDMonth', 'cmbDDYear')")
        cmbDDMonth.Attributes.Add("onchange", "javascript:validateDates2('cmbDDDay', 'cmbDDMonth', 'cmbDDYear')")
        cmbDDYear.Attributes.Add("onchange", "javascript:validateDates2('cmbDDDay', 'cmbDDMonth', 'cmbDDYear')")
        txtLastInvNo.Attributes.Add("onKeyup", "javascript:NoOnly(this)")
        txtProjPercentComplete.Attributes.Add("onblur", "javascript:RatesEdited('txtProjPercentComplete');")
        cmbBudget.Attributes.Add("onmouseover", "javascript:gf_SetDDLToolTip(this)")
        ddlEstimate.Attributes.Add("onmouseover", "javascript:gf_SetDDLToolTip(this)")
        cmbDFS2.Attributes.Add("onmouseover", "javascript:gf_SetDDLToolTip(this)")
        cmbFS2.Attributes.Add("onmouseover", "javascript:gf_SetDDLToolTip(this)")
        cmbFSExp2.Attributes.Add("onmouseover", "javascript:gf_SetDDLToolTip(this)")
        ddlTriggerType.Attributes.Add("onmouseover", "javascript:gf_SetDDLToolTip(this)")
        ' The session date pattern is inserted into the script as text inside single quotes, so
        ' the pattern has to contain no single quote.
        memoTimeStamp.Attributes.Add("onclick", "javascript:insertTimeStamp('txtMemo','" & Session("ShortDateTimePattern") & "');")
        ' An absent or empty ProjectLevel skips this block, leaving the phase controls and
        ' btnCreatePhase as they were.
        If Request.Params("ProjectLevel") <> Nothing Then
            ' Level "4" blocks phase creation. The button's onclick is swapped for an alert, and
            ' the phase checkbox, phase text and project list are disabled.
            If Request.Params("ProjectLevel") = "4" Then
                btnCreatePhase.Attributes.Remove("onclick")
                btnCreatePhase.Attributes.Add("onclick", "javascript:alert('Creating Phase for this project is not allowed.');return false;")
                chkProjectIsPhase.Enabled = False
                txtProjPhase.Enabled = False
                lstProject.Enabled = False
                lstProject.Attributes.Remove("href")
            Else
                ' Any earlier onclick is cleared first and re-added only with AllowAddNew_Proj.
                ' Without that permission the button keeps no script of its own, yet the phase
                ' fields are still enabled.
                btnCreatePhase.Attributes.Remove("onclick")
                If Session("AllowAddNew_Proj") = True Then
                    btnCreatePhase.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../Project/frmProjectPhase.aspx','ProjectPhase','status=0,top=230,left=250,toolbar=0,scrollbars=0,resizable=0,width=660,Height=440'); Nwnd.focus();return false;")
                End If
                chkProjectIsPhase.Enabled = True
                txtProjPhase.Enabled = True
                lstProject.Enabled = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Only the "New" mode in Session reliably survives the redirect. The reloaded ProjectEdit.aspx
    ''' reads it, and control changes made on this request are not rendered because Redirect ends
    ''' the response.
    ''' </summary>
    Private Sub cmdNew_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdNew.Click
        Session("ProjectMode") = "New"
        fp_EnableDisableControls()
        Response.Redirect("ProjectEdit.aspx")
    End Sub

    ''' <summary>
    ''' Clears the selected project from Session and returns to the list page with its paging state.
    ''' The row index is reduced by one: RowIndexForSelection 3 gives rowIndex=2, and an empty
    ''' ViewState gives CInt(Nothing) - 1 = -1. cmbStatus must have a selected item, because its
    ''' text is read directly.
    ''' </summary>
    Private Sub cmdClose_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClose.Click
        Session("ProjectID") = ""
        Session("ProjectName") = ""
        Session("ViewBYAssign") = ""
        Session("TempTableProjectID") = Nothing
        Response.Redirect("Project.aspx?CurrentPageNo=" & Me.ViewState("CurrentPageNo") & "&rowIndex=" & (CInt(Me.ViewState("RowIndexForSelection")) - 1) & "&Status=" & cmbStatus.SelectedItem.Text.Trim())
    End Sub

    ''' <summary>
    ''' Reuses the image-button handler and passes Nothing for both arguments, which works because
    ''' cmdClose_Click uses neither.
    ''' </summary>
    Private Sub lnkClose_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles lnkClose.Click
        cmdClose_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' On Error Resume Next lets any failing step be skipped silently. The logout script is
    ''' registered as a client script block under the key "Alert Message", and a second registration
    ''' with the same type and key on one request is ignored.
    ''' </summary>
    Private Sub fp_NavigateToHome()
        On Error Resume Next
        dt = Nothing
        MaintainScrollPositionOnPostBack = False
        Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Project_ProjectEdit), "Alert Message", "<script language=Javascript> LogoutNavigator(); </script>")
    End Sub

    ''' <summary>
    ''' Returns the page to its idle state after a cancel. The tabs are shown again, Clone and Group
    ''' are disabled, and New follows AllowAddNew_Proj. ProjectMode is cleared, the summary figures
    ''' show the text "Refresh" in place of amounts, and the General tab number is restored.
    ''' </summary>
    Public Sub fp_CancelCP()
        btnGeneral.Visible = True
        btnBilling.Visible = True
        btnAccount.Visible = True
        btnOptions.Visible = True
        cmdClone.Enabled = False
        lnkClone.Enabled = False
        lnkClone.Attributes.Remove("onclick")
        ' Group is disabled twice: by this startup script on the client, and by Enabled = False
        ' just after.
        Me.Page.ClientScript.RegisterStartupScript(GetType(Project_ProjectEdit), "Alert Message", "<script language=Javascript> document.getElementById('cmdGroup').disabled = true; </script>")
        cmdGroup.Enabled = False
        lnkGroup.Enabled = False
        ' CBool turns a missing Session flag (Nothing) into False, so New stays disabled when the
        ' permission was never set.
        cmdNew.Enabled = CBool(Session("AllowAddNew_Proj"))
        lnkNew.Enabled = CBool(Session("AllowAddNew_Proj"))
        fp_ProcessControlData(True, False, "")
        Session("ProjectMode") = ""
        txtCode.BackColor = System.Drawing.Color.LightYellow
        txtPhase.BackColor = System.Drawing.Color.LightYellow
        txtClientAjax.BackColor = System.Drawing.Color.LightYellow
        txtMangr.BackColor = System.Drawing.Color.LightYellow
        txtName.BackColor = System.Drawing.Color.LightYellow
        lblNetLaborCost.Text = "Refresh"
        lblExtraLaborCost.Text = "Refresh"
        lblTotLbrCostAmt.Text = "Refresh"
        lblNetLaborBillAmt.Text = "Refresh"
        lblExtraLaborAmt.Text = "Refresh"
        lblTotLbrBillAmt.Text = "Refresh"
        lblNonReimbExpCost.Text = "Refresh"
        lblReimbExpCost.Text = "Refresh"
        lblTotExpCostAmt.Text = "Refresh"
        lblTotalCost.Text = "Refresh"
        lblTotExpBillAmt.Text = "Refresh"
        lblTotAmtBillable.Text = "Refresh"
        lblTotAmtBilled.Text = "Refresh"
        LblTotalAHours.Text = "Refresh"
        LblTotalBHours.Text = "Refresh"
        lblTotAmtPaid.Text = "Refresh"
        lblRetainerPaid.Text = "Refresh"
        lblTotalAmtOwed.Text = "Refresh"
        lblCliRetainerAvl.Text = "Refresh"
        lblProjRetainerAvl.Text = "Refresh"
        lblRetUsed.Text = "Refresh"
        lblEarnedValue.Text = "Refresh"
        lblEarnedValuePercent.Text = "Refresh"
        lblServiceAmtBilledToDt.Text = "Refresh"
        lblExpenseAmtBilledToDt.Text = "Refresh"
        lblBillAmt.Text = "Refresh"
        lblGrossBilled.Text = "Refresh"
        lblServicesUnBilled.Text = "Refresh"
        lblExtraServicesUnBilled.Text = "Refresh"
        lblTotalServicesUnBilled.Text = "Refresh"
        lblExpUnBilled.Text = "Refresh"
        lblExtraExpUnBilled.Text = "Refresh"
        lblTotalExpUnBilled.Text = "Refresh"
        lblTotalUnBilled.Text = "Refresh"
        txtpnl.Text = CStr(1)
        ' Removing onchange from txtContractAmt leaves only the onfocus and onblur handlers added
        ' in fp_ControlAttributes.
        txtContractAmt.Attributes.Remove("onchange")
    End Sub

    ''' <summary>
    ''' Uses the OleDbConnection stored in Session("cnGlobal"), which must already be open, and one
    ''' command whose text is swapped between the two checks. An employee or client counts when its
    ''' Status is NULL or 'Active'. With a count of 0, a message is written and Response.End stops
    ''' the page before the second check or any later processing.
    ''' </summary>
    Private Sub ff_Emp_Cli_Exists()
        Dim cmd As OleDbCommand = Nothing
        cmd = New OleDbCommand("SELECT COUNT(EmployeeID) FROM Employee WHERE Status Is NULL OR Status='Active';", CType(Session("cnGlobal"), OleDbConnection))
        ' VB's Or does not short-circuit, so ExecuteScalar runs twice here. COUNT returns 0, not
        ' NULL, on an empty table, so the "< 1" test is the one that decides.
        If IsDBNull(cmd.ExecuteScalar()) Or cmd.ExecuteScalar() < 1 Then
            Response.Write("<P><P><B><CENTER><FONT Face= 'Arial' color ='Blue'>There are no Employees in your data file.</B></FONT><br><P><P>If Employee(s) exist then make sure at least one Employee is having Status: Active prior to using Webi Project<BR> <P><A href ='wbfrmMain.aspx'>Try Again</A></CENTER>")
            ' The command is disposed before Response.End because End does not return to this
            ' method.
            cmd.Dispose()
            Response.End()
        End If
        cmd.CommandText = "SELECT COUNT(ClientID) FROM Client WHERE Status IS Null OR Status='Active';"
        ' Same test as for employees, now run against the Client table with the reused command.
        If IsDBNull(cmd.ExecuteScalar()) Or cmd.ExecuteScalar() < 1 Then
            Response.Write("<P><P><B><CENTER><FONT Face= 'Arial' color ='Blue'>There are no Clients in your data file.</B></FONT><br><P><P>If Client(s) exist then make sure at least one Client is having Status: Active prior to using Webi Project<BR> <P><A href ='wbfrmMain.aspx'>Try Again</A></CENTER>")
            cmd.Dispose()
            Response.End()
        End If
        cmd.Dispose()
    End Sub

    ''' <summary>
    ''' Does the same as cmdNew_Click for the link-style New button: sets the mode in Session, then
    ''' reloads the page.
    ''' </summary>
    Private Sub lnkNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkNew.Click
        Session("ProjectMode") = "New"
        fp_EnableDisableControls()
        Response.Redirect("ProjectEdit.aspx")
    End Sub

#End Region

End Class
