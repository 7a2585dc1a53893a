' Runs the project edit page's setup on each request. Init hands seven custom-field text boxes to
' a clsCustomFields helper before Load runs. Load first stops the response for an expired session
' or a user without project permission. On the first request it loads security and dropdowns, then
' either loads the project named by the ProjectID query value or starts a new one, and fills
' totals and combos. On a postback it saves when hidden flags report phase changes. Both paths
' then set tooltips, contract-type fields, the journal icon and session navigation values.
Imports System.Data.OleDb
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Web
Imports CrystalDecisions.Shared
Imports System.Math
Imports System.Web.UI.WebControls
Imports System.Web.UI


Partial Public Class Project_ProjectEdit
    Inherits System.Web.UI.Page

    Protected Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
        ' Kept equal to the number of text boxes in the array assigned below.
        gi_CustomCount = 7
        objCustomUIProject = New clsCustomFields()
        With objCustomUIProject
            .CustomTextBoxes = New TextBox() {txtOther1, txtOther2, txtOther3, txtOther4, txtOther5, txtOther6, txtOther7}
            .CustomModuleID = "Project"
            ' Captured at Init, so the helper sees the postback state before Load runs.
            .IsPagePostBack = Page.IsPostBack

        End With
    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        ' The session ID stored under "ID" must match the live session, or the timeout message is
        ' written and Response.End stops the rest of this handler.
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If

        ' Same early stop when the user lacks main project permission.
        If Session("MainSecurity_PROJECT") = False Then
            MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If

        ' Runs on every request, so the decimal count and the hidden helper fields are reapplied
        ' after each postback.
        txtDecPlaces.Value = Session("No_Decimals")
        txtpnl.Style.Add("visibility", "hidden")
        txtTemp.Style.Add("visibility", "hidden")
        txtRulesPanelFlag.Style.Add("visibility", "hidden")

        gp_AddGlobalClientVar(Page)

        If Not Page.IsPostBack Then


            fp_GetProjectSecurity(Session("gs_UserID").ToString)
            fp_GetClientSecurity(Session("gs_UserID").ToString)
            fp_ImplementProjectSecurity()

            gp_FillDateDropdowns(cmbDDMonth, cmbDDDay, cmbDDYear, False)
            gp_FillDateDropdowns(cmbStartMonth, cmbStartDay, cmbStartYear, True)

            Session("pfs_LastSortOrder") = "ASC"



            ' The Ajax table fill is skipped whenever the dblPostBack session flag is set.
            If Not Session("dblPostBack") Then
                fp_PopulateAjaxTable(False)

            End If

            fp_GetProjectCustomLabel()
            proFillLstGroup()
            fp_FillProjGroups()
            ' The culture's short date pattern is lowercased and its four-digit year shortened,
            ' for example "M/d/yyyy" becomes "m/d/yy".
            currentDateString.Value = System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.ToLower()
            currentDateString.Value = currentDateString.Value.Replace("yyyy", "yy")

            Label40.Text = Session("Budget_CustomLabel") & ":"
            lbEstimate.Text = Session("Estimate_CustomLabel") & ":"
            Label14.Text = Session("Client_CustomLabel") & ":"

            fp_GetProjectSettings()
            fp_HideShowControls()
            lblID.Visible = True
            lblProject.Visible = True
            btnCreatePhase.Visible = True
            lblProjCode.Visible = False
            txtPhase.Visible = False
            lblProjPhase.Visible = False

            ' A ProjectID in the request means an existing project is loaded; otherwise the page
            ' starts a new record.
            If Request.Params("ProjectID") <> Nothing Then
                If Request.Params("pRowindex") <> Nothing Then
                    ' Integer.Parse throws if pRowindex or RowIndexForSelection is not numeric.
                    ViewState("rowIndex") = Integer.Parse(Request.Params("pRowindex"))
                    If Request.Params("RowIndexForSelection") IsNot Nothing Then
                        ViewState("RowIndexForSelection") = Integer.Parse(Request.Params("RowIndexForSelection"))
                    End If
                    ViewState("CurrentPageNo") = Request.Params("CurrentPageNo")
                End If
                gp_GetLstGroup(Request.Params("ProjectID").ToString().Trim, "Project", lstGroups)
                fp_ProcessControlData(True, True, Request.Params("ProjectID").ToString().Trim)
                ContractAmountValue.Value = txtContractAmt.Text
                txtName.Focus()
                ' The onclick clears txtProjGrp and then shows the project groups panel.
                imgGroups.Attributes.Add("onclick", "javascript:document.getElementById('txtProjGrp').value='';gf_showHidePannel('" & PnlProjectGroups.ID & "','140','90')")
                ' The Memorize link follows a single security setting for an existing project and
                ' is always hidden for a new one.
                lnkMemorize.Visible = gf_GetSingleSecuritySetting(53, 1, 4)
            Else
                ' For a new project, both New controls are disabled and the groups popup is
                ' detached from the image.
                fp_ClickNew()
                ContractAmountValue.Value = txtContractAmt.Text
                cmdNew.Enabled = False
                lnkNew.Enabled = False
                imgGroups.Attributes.Remove("onclick")
                lnkMemorize.Visible = False
            End If

            fp_ControlAttributes()
            fp_EnableDisableControls()
            fp_RefreshProjectTotals()
            fp_PopulateCombos()
            Chk_Auto_Inc()
            ' The term currency combo is filled only when no project term is already selected.
            If ddProjectTerm.SelectedValue <> "" Then

            Else
                fp_TermCurrencyCombo()
            End If

            Call gp_SetDDmonthDDdayLocation(cmbDDMonth, cmbDDDay)
            Call gp_SetDDmonthDDdayLocation(cmbStartMonth, cmbStartDay)
            fp_GetAttachmentsAndTasksCount()
        Else
            'this is on post back


            If Session("NewPCloneID") <> "" Then
                Session("NewPCloneID") = ""

            End If
            ' Hidden flag set on the client when phase status changed, so the project is saved on
            ' this postback.
            If hdnPrjPhasesStatusChange.Value = "True" Then

                fp_Update()

            End If

            ' The project is saved before the recalculation so that it works from the stored
            ' values.
            If hdnContractAmountPhaseChanged.Value = "True" Then

                fp_Update()

                fp_RecalcContractAmountsAndPercentages()
                ' Done once: a later postback or save must not add the same change to the parent again,
                ' nor write back the percentage the recalculation replaced.
                hdnContractAmountPhaseChanged.Value = ""
                ' The hidden contract amount and the phase percent are refreshed from the
                ' recalculated data; the appended "" turns a null PhasePercent into an empty
                ' string.
                ContractAmountValue.Value = txtContractAmt.Text
                txtPhasePercent.Text = fp_CreateCommand("SELECT PhasePercent FROM Project WHERE ProjectID = ?", lblID.Text).ExecuteScalar() & ""

            End If
            If Not Session("dblPostBack") Then
                fp_PopulateAjaxTable(False)

            End If

        End If

        '-- clone and group button tooltips
        cmdClone.ToolTip = "Clone Current " & Session("gs_Project_CusLabels_0") & ""
        ' Tooltips use the project's custom label, so they follow a renamed module.
        cmdGroup.ToolTip = "Edit " & Session("gs_Project_CusLabels_0") & " Group"
        lnkClone.ToolTip = "Clone Current " & Session("gs_Project_CusLabels_0") & ""
        lnkGroup.ToolTip = "Edit " & Session("gs_Project_CusLabels_0") & " Group"

        ' When the session value is neither False nor True, the button keeps its current state.
        If Session("MainSecurity_CLIENT") = False Then
            cmdAddNewClient.Enabled = False
        ElseIf Session("MainSecurity_CLIENT") = True Then
            cmdAddNewClient.Enabled = True
        End If

        ' Cost + Fixed Fee shows the fee amount, Cost + Percentage shows the percent box with the
        ' fee label, and any other type hides all four.
        If cmbContractType.SelectedValue = "Cost + Fixed Fee" Then
            lblPercent.Visible = False
            txtFixedFeePercentage.Visible = False
            lblFixedFee.Visible = True
            txtFixedFee.Visible = True
        ElseIf cmbContractType.SelectedValue = "Cost + Percentage" Then
            txtFixedFee.Visible = False
            lblPercent.Visible = True
            lblFixedFee.Visible = True
            txtFixedFeePercentage.Visible = True
        Else
            lblPercent.Visible = False
            lblFixedFee.Visible = False
            txtFixedFee.Visible = False
            txtFixedFeePercentage.Visible = False
        End If

        Try
            ' Single quotes are doubled before the ProjectID goes into the SQL text; a count above
            ' zero turns the journal icon into a popup link.
            Dim strQuery As String = "SELECT COUNT(*) FROM ProjectJournal WHERE ProjectID = '" & Replace(Request.Params("ProjectID"), "'", "''") & "'"
            Dim iCount As Integer = gf_ExecuteQueryScalar(strQuery, Session("cnGlobal"))
            If iCount > 0 Then
                imgJournal.Visible = True
                lblJournal.Visible = True
                Dim intImgAttach As Int32 = 1
                imgJournal.ImageUrl = "~/Images/Buttons/ProjectJournal_24x24.gif"
                ' The ProjectID is URL-encoded and then JavaScript-escaped, because it sits inside
                ' a quoted script string.
                imgJournal.Attributes.Add("onClick", "javascript:var Nwnd= window.open('../Project/ProjectJournal.aspx?jProjectID=" & System.Web.HttpUtility.JavaScriptStringEncode(System.Web.HttpUtility.UrlEncode(Request.Params("ProjectID"))) & "&ViewBy=4','ProjectJournal','status=0,top=200,left=50,toolbar=0,width=920,height=540,scrollbars=0,resizable=0');Nwnd.focus();")
            End If

            ' With no journal entries, the icon is blanked, loses its click handler and is hidden
            ' with its label.
            If iCount <= 0 Then
                imgJournal.ImageUrl = "~/Images/Buttons/0.png"
                imgJournal.Attributes.Remove("onclick")
                imgJournal.Visible = False
                lblJournal.Visible = False
            End If


        Catch exAS As Exception

        End Try

        ' Leaves the view-by labels and return URL in the session for pages opened from here.
        Session("ViewBYAssign") = Session("gs_Project_CusLabels_0")
        Session("Viewby") = Session("gs_Project_CusLabels_0")
        Session("ReturnURLPC") = "Project\ProjectEdit.aspx"

    End Sub


    ''' <summary>
    ''' Attachments are counted by Session("ProjectID"), but to-do lists by the query-string
    ''' ProjectID, which becomes an empty string when absent.
    ''' </summary>
    Private Sub fp_GetAttachmentsAndTasksCount()
        ' getting the attachments count
        Dim intImg As Int32 = 3
        Dim strRefVal As String = Session("ProjectID").ToString()
        Dim strKey As String
        Dim iCnt As Integer = 0
        strKey = gf_GetLinkFilesCount(intImg, strRefVal, iCnt)
        cmdLinkFile.ToolTip = strKey
        lnkAttachFiles.ToolTip = strKey
        ' getting the to-do lists count
        Dim intImgList As Int32 = 3 'projectid
        Dim strRefValList As String = IIf(Request.QueryString("ProjectID") = Nothing, "", Request.QueryString("ProjectID")) 'projectid
        iCnt = 0
        Dim strToDoText As String = gf_GetTodoListsCount(intImgList, strRefValList, iCnt)
        cmdViewTasks.ToolTip = strToDoText
        lnkViewTasks.ToolTip = strToDoText
    End Sub

    ''' <summary>
    ''' Task buttons are enabled only when the code text box is disabled, and all four are disabled
    ''' while it is editable.
    ''' </summary>
    Private Sub fp_EnableDisableControls()
        If txtCode.Enabled = False Then
            cmdTasks.Enabled = True
            lnkTasks.Enabled = True
            cmdViewTasks.Enabled = True
            lnkViewTasks.Enabled = True
        Else
            cmdTasks.Enabled = False
            lnkTasks.Enabled = False
            cmdViewTasks.Enabled = False
            lnkViewTasks.Enabled = False
        End If
    End Sub
End Class
