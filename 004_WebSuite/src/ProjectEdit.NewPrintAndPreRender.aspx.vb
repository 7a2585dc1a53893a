' Puts the project edit page into new-project mode, handles its print and help buttons, and wires
' up client-side JavaScript in the pre-render step on every request. The session is where these
' methods share state: "ProjectMode" holds "New", "Edit" or "", and flags such as AllowAddNew_Proj
' and Show_Proj_History control what is enabled. fp_ClickNew resets the form, then sets the mode
' to "New". Page_PreRender runs later in the same request and reads that mode, the permission
' flags and the hidden focus field to choose handlers and where the cursor goes. The image save
' button delegates to the link save handler.
Imports System.Web.Security
Imports System
Imports System.Web.UI
Imports System.Web.UI.Page
Imports System.Web.UI.WebControls
Imports System.Data.OleDb
Imports System.IO
Imports Microsoft.VisualBasic
Imports System.Resources
Imports WebSuite.clsCustomFields
Imports System.Drawing
Partial Public Class Project_ProjectEdit
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Resets the form for a new project, then makes the code and phase boxes visible and editable
    ''' and tints the code, phase, client, manager and name boxes light yellow.
    ''' </summary>
    Private Sub fp_ClickNew()
        ' Runs first, so the visibility, colour and enabled settings below are applied on top of
        ' whatever state the cancel leaves.
        fp_CancelCP()
        txtCode.BackColor = Color.LightYellow
        txtPhase.BackColor = Color.LightYellow
        txtClientAjax.BackColor = Color.LightYellow
        txtMangr.BackColor = Color.LightYellow
        txtName.BackColor = Color.LightYellow
        lblID.Visible = False
        lblProject.Visible = False
        btnCreatePhase.Visible = False
        lblProjCode.Visible = True
        txtPhase.Visible = True
        lblProjPhase.Visible = True
        txtCode.Visible = True
        ' Reads ProjectMode before it is overwritten with "New" further down, so the file-link
        ' controls follow the mode the page was in when New was clicked.
        If Session("ProjectMode") = "Edit" Then
            cmdLinkFile.Visible = True
            lnkAttachFiles.Visible = True
        Else
            cmdLinkFile.Visible = False
            lnkAttachFiles.Visible = False
        End If
        ' The session flags are converted implicitly to Boolean, so the save button and link are
        ' enabled only for users allowed to add projects.
        cmdSave.Enabled = Session("AllowAddNew_Proj")
        lnkSave.Enabled = Session("AllowAddNew_Proj")
        ' Sets the browser-side disabled state of the cmdGroup element to match the group
        ' permission, alongside the server-side Enabled set below. The script tag is written
        ' inline, and each branch registers under the same type and key.
        If Session("AllowGroupToUse_Proj") = True Then
            Page.ClientScript.RegisterStartupScript(GetType(Project_ProjectEdit), "Alert Message", "<script language=Javascript> document.getElementById('cmdGroup').disabled = false; </script>")
        Else
            Page.ClientScript.RegisterStartupScript(GetType(Project_ProjectEdit), "Alert Message", "<script language=Javascript> document.getElementById('cmdGroup').disabled = true; </script>")
        End If
        cmdGroup.Enabled = Session("AllowGroupToUse_Proj")
        lnkGroup.Enabled = Session("AllowGroupToUse_Proj")
        ' ProjectMode is changed to "New" only after this call, so the call still sees the
        ' previous mode.
        fp_ProcessControlData(True, False, "")
        ' Page_PreRender reads this value later in the request: when hdnSetFocus is 2, mode "New"
        ' puts focus on the code box.
        Session("ProjectMode") = "New"
        txtCode.Enabled = True
        txtCode.Focus()
        lnkProjHistory.Enabled = Session("Show_Proj_History")

        ' The button is enabled only when the flag equals True. A missing session value compares
        ' as False and leaves it disabled.
        If Session("AllowAddNew_ClientProjScreen") = True Then
            cmdAddNewClient.Enabled = Session("AllowAddNew_ClientProjScreen")
        Else
            cmdAddNewClient.Enabled = False
        End If
        ' The tax-exclusion and activity-code-rate checkboxes start from global settings read
        ' through the session's OleDb connection, with "0" as the default. CBool converts the
        ' returned string, so a stored value must be one CBool accepts, such as "0", "1", "True"
        ' or "False".
        Me.chkMSTExcServiceTax.Checked = CBool(mdlGProc.gf_GetSettings(DirectCast(Session("cnGlobal"), OleDbConnection), "MSTEXCLUDESERVICETAX", "0", False, ""))
        Me.chkMETExcExpenseTax.Checked = CBool(mdlGProc.gf_GetSettings(DirectCast(Session("cnGlobal"), OleDbConnection), "METEXCLUDEEXPENSESTAX", "0", False, ""))
        Me.chkACRateSwitch.Checked = CBool(mdlGProc.gf_GetSettings(DirectCast(Session("cnGlobal"), OleDbConnection), "FRMPROJECT_USE_RATES_IN_ACTIVITY_CODES", "0", False, ""))
        txtContractAmt.Visible = True
        txtContAmtHide.Visible = False
    End Sub

    ''' <summary>
    ''' Clears ProjectMode before opening the details report. lnkPrint opens the same report but
    ''' leaves the mode unchanged.
    ''' </summary>
    Private Sub cmdPrint_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdPrint.Click
        Session("ProjectMode") = ""
        mdlGProc.gp_OpenReport("Project Master File (Details)", Session, Page, True, False)
    End Sub


    Private Sub lnkPrint_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrint.Click
        mdlGProc.gp_OpenReport("Project Master File (Details)", Session, Page, True, False)
    End Sub

    ''' <summary>
    ''' The help handlers only reset the mode to an empty string and do nothing else on the server.
    ''' </summary>
    Private Sub cmdHelp_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdHelp.Click
        Session("ProjectMode") = ""
    End Sub

    Private Sub lnkHelp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkHelp.Click
        Session("ProjectMode") = ""
    End Sub
    ''' <summary>
    ''' Runs after the click handlers of the same postback, so the attributes set here reflect their
    ''' changes, for example mode "New" from fp_ClickNew or the enabled state of the tasks and clone
    ''' buttons.
    ''' </summary>
    Protected Sub Page_PreRender(sender As Object, e As EventArgs) Handles Me.PreRender
        ' The invoice, joint and MI browse buttons pass the id of the textbox to fill to
        ' openInvoiceTemplate. The statement button opens the folder picker directly, limited to
        ' rpt files under Reports.
        Me.cmdBrowseInv.Attributes.Add("onclick", "javascript:openInvoiceTemplate('txtInvFile');")
        Me.cmdBrowseJoint.Attributes.Add("onclick", "javascript:openInvoiceTemplate('txtJointFile');")
        Me.cmdBrowseStat.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../FolderList.aspx?frm=Statements&txtBox=txtStatFile&RootFolder=Reports&FileType=rpt&SelMode=File&IsAbsolutePath=False','List_Form','status=0,top=20,left=70,toolbar=0,width=580,height=600,scrollbars=1,resizable=1');Nwnd.focus();")
        Me.cmdBrowseMI.Attributes.Add("onclick", "javascript:openInvoiceTemplate('txtMIFile');")
        ' All list pickers open in a window named 'List_Form', so a second click reuses the same
        ' popup. txtBx selects the list and reqtextbxName names the box that receives the choice.
        imgList.Attributes.Add("onClick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=2&ReqObj=1&reqtextbxName=txtMangr&flts=True','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();")
        ' The session SkipEmployeeControl value is concatenated into the URL as it is; a missing
        ' value becomes an empty parameter.
        imgLstClient.Attributes.Add("onClick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=5&ReqObj=&reqtextbxName=txtClientAjax&flts=True&ShowActiveClientsOnly=yes&SkipEmployeeControl=" & Session("giProject_SkipEmployeeControl") & "','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();")
        ' chkFilters decides the flts parameter of every picker. Adding an existing attribute key
        ' replaces its value, so these branches override the imgList and imgLstClient handlers set
        ' just above.
        If chkFilters.Checked = True Then
            lnklistClient.Attributes.Add("href", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=5&ReqObj=&reqtextbxName=txtClientAjax&flts=True','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();")
            imgLstClient.Attributes.Add("onClick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=5&ReqObj=&reqtextbxName=txtClientAjax&flts=True&ShowActiveClientsOnly=yes&SkipEmployeeControl=" & Session("giProject_SkipEmployeeControl") & "','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();")
            listlinkMgr.Attributes.Add("href", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=2&ReqObj=1&reqtextbxName=txtMangr&flts=True','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();")
            imgList.Attributes.Add("onClick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=2&ReqObj=1&reqtextbxName=txtMangr&flts=True','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();")
        Else
            lnklistClient.Attributes.Add("href", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=5&ReqObj=&reqtextbxName=txtClientAjax&flts=False','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();")
            imgLstClient.Attributes.Add("onClick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=5&ReqObj=&reqtextbxName=txtClientAjax&flts=False&ShowActiveClientsOnly=yes&SkipEmployeeControl=" & Session("giProject_SkipEmployeeControl") & "','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();")
            listlinkMgr.Attributes.Add("href", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=2&ReqObj=1&reqtextbxName=txtMangr&flts=False','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();")
            imgList.Attributes.Add("onClick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=2&ReqObj=1&reqtextbxName=txtMangr&flts=False','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();")
        End If
        ' Typing in the manager box records 4 in hdnSetFocus, and typing in the client box records
        ' 3. After the postback, the focus block below reads these numbers to restore the cursor.
        ' Leaving the manager box moves focus to the contract type.
        txtMangr.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'ManagerData',true);skipWarning=true;document.getElementById('hdnSetFocus').value =4;")
        txtMangr.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtMangr');document.getElementById('cmbContractType').focus();")
        txtMangr.Attributes.Add("autocomplete", "off")

        txtClientAjax.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'ClientData',true);skipWarning=true;document.getElementById('hdnSetFocus').value =3;")
        txtClientAjax.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtClientAjax')")
        txtClientAjax.Attributes.Add("autocomplete", "off")

        ' The project/phase picker uses list 17 and fills txtProjPhase, which also gets type-ahead
        ' lookup.
        lstProject.Attributes.Add("href", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=17&ReqObj=&reqtextbxName=txtProjPhase&flts=False&SkipEmployeeControl=" & Session("giProject_SkipEmployeeControl") & "','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();")
        txtProjPhase.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'ProjPhaseData',true)")
        txtProjPhase.Attributes.Add("autocomplete", "off")
        txtProjPhase.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtProjPhase');")

        ' Returns false so the image button opens the add-client popup without posting the page
        ' back.
        cmdAddNewClient.Attributes.Add("onclick", "javascript:skipWarning=true;var Nwnd= window.open('../Project/ProjectAddNewClient.aspx','ProjectAddNewClient','status=0,top=300,left=200,toolbar=0,height=300,scrollbars=0,resizable=0, width=400');Nwnd.focus();return false;")

        ' The history link gets its popup handler only when history is allowed; otherwise the
        ' handler is stripped so the disabled link does nothing.
        If Session("Show_Proj_History") = True Then
            lnkProjHistory.Enabled = True
            lnkProjHistory.Attributes.Add("onclick", "javascript:openProjectHistory('ProjectHistory.aspx');return false;")
        Else
            lnkProjHistory.Enabled = False
            lnkProjHistory.Attributes.Remove("onclick")
        End If

        imgList.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/ListGlow.gif')")
        imgList.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/List.gif')")
        imgLstClient.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/ListGlow.gif')")
        imgLstClient.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/List.gif')")
        ' A setting of "0", which is also the default, hides the assign link. Any other value
        ' makes the link navigate to ProjectControl.aspx with return parameters.
        If mdlGProc.gf_GetSettings(DirectCast(Session("cnGlobal"), OleDbConnection), "SHOW_PROJECT_ASSIGN_TAB", "0", False, "") = DirectCast("0", String) Then
            lnkAssign.Attributes.Remove("onclick")
            lnkAssign.Visible = False
        Else
            lnkAssign.Attributes.Add("onclick", "Javascript:window.location='../Project/ProjectControl.aspx?pSViewBY=pPC&pReturnFrom=pProject';" & "return false;")
        End If
        ' Numeric keystroke checks. The retainage box passes its element name instead of this.
        txtRetainage.Attributes.Add("onkeyup", "javascript:IsNumeric2(txtRetainage)")
        txtRetainageMaxAmt.Attributes.Add("onkeyup", "javascript:IsNumeric2(this)")
        txtFixedFee.Attributes.Add("onkeyup", "javascript:IsNumeric2(this)")
        txtFixedFeePercentage.Attributes.Add("onkeyup", "javascript:IsNumeric2(this)")
        ' The second argument to chkProAddrsss identifies the field: 0 to 5 for the address parts,
        ' 6 to 8 for the fee schedules, 9 and 10 for the taxes, and 11 and 12 for interest. The
        ' message asks whether the change applies to all phases.
        txtStreet.Attributes.Add("onblur", "javascript:return chkProAddrsss(this,0,'Would you like to change in Address to be applied to all the phases of this project?'); ")
        txtStreet2.Attributes.Add("onblur", "javascript:return chkProAddrsss(this,1,'Would you like to change in Address to be applied to all the phases of this project?')")
        txtCity.Attributes.Add("onblur", "javascript:return chkProAddrsss(this,2,'Would you like to change in Address to be applied to all the phases of this project?')")
        txtState.Attributes.Add("onblur", "javascript:return chkProAddrsss(this,3,'Would you like to change in Address to be applied to all the phases of this project?')")
        txtZip.Attributes.Add("onblur", "javascript:return chkProAddrsss(this,4,'Would you like to change in Address to be applied to all the phases of this project?')")
        txtCountry.Attributes.Add("onblur", "javascript:return chkProAddrsss(this,5,'Would you like to change in Address to be applied to all the phases of this project?')")
        MainServiceTax.Attributes.Add("onblur", "javascript:return chkProAddrsss(this,9,'Would you like to change in Taxes to be applied to all the phases of this project')")
        MainExpenseTax.Attributes.Add("onblur", "javascript:return chkProAddrsss(this,10,'Would you like to change in Taxes to be applied to all the phases of this project')")

        cmbFS2.Attributes.Add("onblur", "javascript:return chkProAddrsss(this,6,'Would you like to change in Fee Schedule to be applied to all the phases of this project')")
        cmbFSExp2.Attributes.Add("onblur", "javascript:return chkProAddrsss(this,7,'Would you like to change in Fee Schedule to be applied to all the phases of this project')")
        cmbDFS2.Attributes.Add("onblur", "javascript:return chkProAddrsss(this,8,'Would you like to change in Fee Schedule to be applied to all the phases of this project')")
        txtInterestMonthly.Attributes.Add("onblur", "javascript:return chkProAddrsss(this,11,'Would you like to change in Interest rate to be applied to all the phases of this project')")
        txtInterestDays.Attributes.Add("onblur", "javascript:return chkProAddrsss(this,12,'Would you like to change in Interest rate to be applied to all the phases of this project')")
        ' Each template file box is paired with its type dropdown on both focus and blur.
        txtMIFile.Attributes.Add("onfocus", "javascript:chkAutoChk(this,ddMIType)")
        txtMIFile.Attributes.Add("onblur", "javascript:chkAutoChk(this,ddMIType)")
        txtStatFile.Attributes.Add("onfocus", "javascript:chkAutoChk(this,ddStatType)")
        txtStatFile.Attributes.Add("onblur", "javascript:chkAutoChk(this,ddStatType)")
        txtJointFile.Attributes.Add("onfocus", "javascript:chkAutoChk(this,ddJointType)")
        txtJointFile.Attributes.Add("onblur", "javascript:chkAutoChk(this,ddJointType)")
        txtInvFile.Attributes.Add("onfocus", "javascript:chkAutoChk(this,ddInvType)")
        txtInvFile.Attributes.Add("onblur", "javascript:chkAutoChk(this,ddInvType)")

        lnkProjJournal.Attributes.Add("onclick", "javascript:var Nwnd=window.open('ProjectJournal.aspx','ProjectJournal','status=0,top=70,left=20,toolbar=0,scrollbars=1,resizable=1,width=840');Nwnd.focus();return false;")

        ' Restores focus from the client-written hdnSetFocus: 3 goes to the manager box, 4 to the
        ' contract type, and 2 to the code box in New mode or the name box in Edit mode.
        If hdnSetFocus.Value = 3 Then
            txtMangr.Focus()
        ElseIf hdnSetFocus.Value = 4 Then
            cmbContractType.Focus()
        ElseIf hdnSetFocus.Value = 2 Then
            If Session("ProjectMode") = "New" Then
                txtCode.Focus()
            ElseIf Session("ProjectMode") = "Edit" Then
                txtName.Focus()
            End If
        End If

        ' Reset to 1 so the focus choice applies only to the postback that requested it.
        hdnSetFocus.Value = 1

        txtDefaultGroup.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'ProjGroupData',true)")
        txtDefaultGroup.Attributes.Add("autocomplete", "off")
        txtDefaultGroup.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtDefaultGroup');")
        ' Every keystroke in the group filter box posts the page back, with the box as the event
        ' target.
        txtProjGrp.Attributes.Add("onkeyup", "javascript: __doPostBack('txtProjGrp','');")
        Dim count As String = String.Empty
        ' Counts the phases of the project in the query string: rows whose ParentProjectID matches
        ' and whose ProjectIsPhase is -1, with single quotes doubled. Without a ProjectID the
        ' count is "0".
        If Request.Params("ProjectID") IsNot Nothing Then
            count = mdlGProc.gf_ExecuteQueryScalar("SELECT Count(ProjectID) FROM Project WHERE ParentProjectID = '" & Request.Params("ProjectID").ToString.Trim.Replace("'", "''") & "' AND ProjectIsPhase = -1;", DirectCast(Session("cnGlobal"), OleDbConnection))
        Else
            count = "0"
        End If
        ' For example, a project with two phases gives "2", so edits to status, invoice numbering
        ' and contract amount call fillProPhaseStatus, and saving runs chkProPhaseStatus before
        ' DoConfirm. With no phases these handlers are removed and the contract amount keeps only
        ' contractAmt.
        If CInt(count) > 0 Then
            cmbStatus.Attributes.Add("onchange", "javascript:fillProPhaseStatus(this);")
            cmbStatus.Attributes.Add("onfocus", "javascript:fp_getPrvPrjPhaseStatus(this);")
            chkCustInvoiceNo.Attributes.Add("onclick", "javascript:fillProPhaseStatus(this);")
            txtLastInvNo.Attributes.Add("onchange", "javascript:fillProPhaseStatus(this);")
            txtLastInvNoPrefix.Attributes.Add("onchange", "javascript:fillProPhaseStatus(this);")
            txtLastInvNoSuffix.Attributes.Add("onchange", "javascript:fillProPhaseStatus(this);")
            lnkSave.Attributes.Add("onclick", "javascript:chkProPhaseStatus();DoConfirm('chkProjectIsPhase','txtPhasePercent','cmbContractType');")
            cmdSave.Attributes.Add("onclick", "javascript:chkProPhaseStatus();DoConfirm('chkProjectIsPhase','txtPhasePercent','cmbContractType');")
            txtContractAmt.Attributes.Add("onchange", "javascript:contractAmt(),fillProPhaseStatus(this);")
        Else
            cmbStatus.Attributes.Remove("onchange")
            cmbStatus.Attributes.Remove("onfocus")
            chkCustInvoiceNo.Attributes.Remove("onclick")
            txtLastInvNo.Attributes.Remove("onchange")
            txtLastInvNoPrefix.Attributes.Remove("onchange")
            txtLastInvNoSuffix.Attributes.Remove("onchange")
            cmdSave.Attributes.Remove("onclick")
            lnkSave.Attributes.Remove("onclick")
            txtContractAmt.Attributes.Remove("onchange")
            txtContractAmt.Attributes.Add("onchange", "javascript:contractAmt();")
        End If
        ' The default-group picker fills txtDefaultGroup from list 9.
        lstGpID.Attributes.Add("OnClick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=9&ReqObj=0&reqtextbxName=txtDefaultGroup&flts=True','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();")
        ' When AllowGroupUpdate_Proj is missing, none of the group controls are changed here; only
        ' an explicit True or another value toggles them.
        If Session("AllowGroupUpdate_Proj") IsNot Nothing Then
            If Session("AllowGroupUpdate_Proj") = True Then
                txtDefaultGroup.Enabled = True
                lstGpID.Enabled = True
                txtProjGrp.Enabled = True
                lstGroups.Enabled = True
                ' Clears the group filter box and shows or hides the project-groups panel by its
                ' server ID.
                imgGroups.Attributes.Add("onclick", "javascript:document.getElementById('txtProjGrp').value='';gf_showHidePannel('" & PnlProjectGroups.ID & "','140','90')")
            Else
                txtDefaultGroup.Enabled = False
                lstGpID.Enabled = False
                txtProjGrp.Enabled = False
                lstGroups.Enabled = False
                imgGroups.Attributes.Remove("onclick")
                lstGpID.Attributes.Remove("onclick")
            End If
        End If
        ' The custom field list is rebuilt and then rendered on every pre-render.
        objCustomUIProject.CreateCustomList()
        objCustomUIProject.RenderCustomFields("")
        ' Link twins of disabled buttons lose their click handlers, so they cannot act when their
        ' image buttons are off.
        If Not cmdTasks.Enabled Then lnkTasks.Attributes.Remove("onclick")
        If Not cmdClone.Enabled Then lnkClone.Attributes.Remove("onclick")
    End Sub
    ''' <summary>
    ''' Passes Nothing for both arguments, so lnkSave_Click must not depend on sender or e.
    ''' </summary>
    Protected Sub cmdSave_Click(sender As Object, e As System.Web.UI.ImageClickEventArgs) Handles cmdSave.Click
        lnkSave_Click(Nothing, Nothing)
    End Sub
End Class
