' Code-behind for the estimate web page: it checks the session and the estimate permission, fills
' the page on its first request, and rebuilds state on later postbacks. Page_Init wires three
' custom-field textboxes into a clsCustomFields helper before Load runs. On the first request,
' Page_Load stores the grid sort clauses in Session, applies security, fills the combos, hides the
' edit panel and loads the selected estimate. On postbacks, Session values are copied back from
' ViewState after a session expiry. The form field hid_f and one-shot Session keys then choose
' between deleting attachments, opening a budget window and selecting a newly created estimate.
Imports WebSuite.mdlGProc
Imports System.Web.UI.WebControls
Imports Microsoft.VisualBasic
Partial Public Class Estimate
    Inherits System.Web.UI.Page

    Protected WithEvents txtExp As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lstexp As Global.System.Web.UI.WebControls.Image
    Protected WithEvents lstact As Global.System.Web.UI.WebControls.Image
    Protected WithEvents lblUnit As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtUnit As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lblHrs As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtHrs As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lblTax1 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtTax1 As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Label17 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtDesc As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lblRate As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtRate As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lblCost As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtCost As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lblTax2 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtTax2 As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Label24 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtDone As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lblTax3 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtTax3 As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lblMU As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtMU As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Label5 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents PanelCustomFields22 As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents Lbl1Other1 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents Lbl1Other2 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents TxtOther1 As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents TxtOther2 As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Lbl1Other3 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents TxtOther3 As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents imgCustom1 As Global.System.Web.UI.WebControls.Image
    Protected WithEvents imgCustom2 As Global.System.Web.UI.WebControls.Image
    Protected WithEvents imgCustom3 As Global.System.Web.UI.WebControls.Image
    Protected WithEvents lblMemo As Global.System.Web.UI.WebControls.Label
    Protected WithEvents PanelMemo As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents txtEstimateItemMemo As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents CVDone As Global.System.Web.UI.WebControls.CustomValidator
    Protected WithEvents CVMu As Global.System.Web.UI.WebControls.CustomValidator
    Protected WithEvents CVTax3 As Global.System.Web.UI.WebControls.CustomValidator
    Protected WithEvents CVTax2 As Global.System.Web.UI.WebControls.CustomValidator
    Protected WithEvents CVTax1 As Global.System.Web.UI.WebControls.CustomValidator
    Protected WithEvents CVCost As Global.System.Web.UI.WebControls.CustomValidator
    Protected WithEvents CVRate As Global.System.Web.UI.WebControls.CustomValidator
    Protected WithEvents CVUnit As Global.System.Web.UI.WebControls.CustomValidator
    Protected WithEvents CVHrs As Global.System.Web.UI.WebControls.CustomValidator
    Protected WithEvents lnkExpandMemo As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkShowCustomFields As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents txtDecPlaces As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents Panel3 As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents lnkservices As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents Panel4 As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents lnkExpenses As Global.System.Web.UI.WebControls.LinkButton
    ''' <summary>
    ''' Hidden field that passes the culture's short date pattern, lower-cased and with a two-digit
    ''' year, to client script.
    ''' </summary>
    Protected WithEvents currentDateString As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents Conformationdiv As Global.System.Web.UI.HtmlControls.HtmlGenericControl

#Region "WebForm Designer Generated Code"

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

#End Region

#Region "Page_Event"

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        ' The count of 3 matches the three textboxes given to CustomTextBoxes just below.
        gi_CustomCount = 3
        objCustomUIEstimate = New clsCustomFields
        objCustomUIEstimate.CustomTextBoxes = New TextBox() {TxtOther1, TxtOther2, TxtOther3}
        objCustomUIEstimate.CustomModuleID = "Estimate"
        ' Page.IsPostBack can already be read during Init, so the helper knows the request type
        ' before Load runs.
        objCustomUIEstimate.IsPagePostBack = Page.IsPostBack
        'This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        gp_HandleSessionTimeout(Me.ViewState)
        ' Session.Item returns Object, so a missing "ID" compares as an empty string and also
        ' fails this test. Response.End stops the request, so nothing below it runs for a stale
        ' session.
        If Session.Item("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If


        ' A missing permission entry is Nothing, and Nothing = False is True in Visual Basic, so
        ' an absent key is refused just like an explicit False.
        If Session.Item("MainSecurity_ESTIMATE") = False Then
            MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If
        'txtDecPlaces stores No_Decimal value that come from System Setting
        txtDecPlaces.Value = Session.Item("No_Decimals")
        'Register All Global client variables
        gp_AddGlobalClientVar(Page)

        ' First request only: the service grid is shown and the expense grid is hidden, and Cancel
        ' stays disabled until an edit begins.
        If Not IsPostBack Then
            GridExpense.Visible = False
            gridService.Visible = True
            cmdCancel.Enabled = False
            lnkCancel.Enabled = False

            ' The setting is prefixed with "ORDER BY ", so a stored field of "ExpID" becomes the
            ' clause "ORDER BY ExpID". Settings are looked up by the upper-cased user ID.
            Session.Item("fs_EstExpOrderBy") = "ORDER BY " & gf_GetSettings(CType(Session.Item("cnGlobal"), System.Data.OleDb.OleDbConnection), "ESTEXP_GRID_SORTFLD", "ExpID", True, Session.Item("gs_UserID").ToUpper)
            Session.Item("fs_EstServOrderBy") = "ORDER BY " & gf_GetSettings(CType(Session.Item("cnGlobal"), System.Data.OleDb.OleDbConnection), "ESTSERV_GRID_SORTFLD", "ActivityID", True, Session.Item("gs_UserID").ToUpper)

            'Security
            fp_EstimateSecurity(Session.Item("gs_UserID").ToString)
            fp_SetEstimateSecurity()
            ' The assign button and its link are both enabled from the same ViewState flag, read
            ' after this call has run.
            fp_GetSecurityForAssignModule(52, "ESTIMATE", Me.ViewState.Item("AllowAssigntoProjects_Estimate"))
            cmdAssign.Enabled = Me.ViewState("AllowAssigntoProjects_Estimate")
            lnkAssign.Enabled = Me.ViewState("AllowAssigntoProjects_Estimate")
            'Call to fill the form with data
            Call fp_FillCombos()

            'Hide edit Controls
            Call HideControls("Hide Edit Panel")
            ' Example: "dd/MM/yyyy" is lower-cased to "dd/mm/yyyy", and the replace below turns it
            ' into "dd/mm/yy".
            currentDateString.Value = System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.ToLower
            currentDateString.Value = currentDateString.Value.Replace("yyyy", "yy")

            fp_SelectEstimateDetails()
            fp_EstimateCustomLabel()
            fp_MacSettings()

            fp_JavascriptValadation()

            ' The mode is kept in Session. After a session expiry it is restored from
            ' ViewState("EstimateMode").
            Session.Item("EstimateMode") = "New Activity"
            ' The combos are refilled first so the new estimate ID is in the list. A ListControl
            ' throws when SelectedValue is set to a value it does not contain. The details are
            ' then reloaded for that ID.
            If Request.QueryString("NewEstimateIDCreatedFromBudget") <> "" Then
                fp_FillCombos()
                ddEstimateId.SelectedValue = Request.QueryString("NewEstimateIDCreatedFromBudget")
                fp_SelectEstimateDetails()
            End If
        Else
            ' When the session was marked as expired, security and the combos are rebuilt, and the
            ' state below is brought back from ViewState.
            If Session.Item("SessionExpired") = "True" Then
                fp_EstimateSecurity(Session.Item("gs_UserID").ToString)
                fp_GetSecurityForAssignModule(52, "ESTIMATE", Me.ViewState.Item("AllowAssigntoProjects_Estimate"))
                Call fp_FillCombos()
                Session.Item("EstimateMode") = Me.ViewState("EstimateMode")

                If Request.QueryString("NewEstimateIDCreatedFromBudget") <> "" Then
                    fp_FillCombos()
                    ddEstimateId.SelectedValue = Request.QueryString("NewEstimateIDCreatedFromBudget")
                    fp_SelectEstimateDetails()
                End If

                ' Each Session key takes the ViewState entry of the same name. This carries the
                ' approval flag, SQL text and sort settings across the lost session.
                Session.Item("chkApproveEstimateChkd") = Me.ViewState("chkApproveEstimateChkd")
                Session.Item("ls_EstServSql") = Me.ViewState("ls_EstServSql")
                Session.Item("fs_EstServOrderBy") = Me.ViewState("fs_EstServOrderBy")
                Session.Item("fs_EstExpOrderBy") = Me.ViewState("fs_EstExpOrderBy")
                Session.Item("ls_EstExpSql") = Me.ViewState("ls_EstExpSql")
                Session.Item("EstGridExp_LastSortOrder") = Me.ViewState("EstGridExp_LastSortOrder")
                Session.Item("EstGridServ_LastSortField") = Me.ViewState("EstGridServ_LastSortField")
            End If

            ' A value of "1" in hid_f sends this postback to deleting the attachments of the
            ' estimate whose ID is held in ViewState("selctd_estimateId"). Any other value takes
            ' the Else branch.
            If Request.Form("hid_f") <> Nothing AndAlso Request.Form("hid_f") = "1" Then
                Call gp_DeleteAttachedFiles(Me.ViewState("selctd_estimateId"), "Esimate", mdlGProc.FileAttachmentEntryType.Estimate)
            Else
                If Session.Item("NewlyCreatdBudgetIDFrmEstimate") <> "" Then
                    ' The script tries to close the opener window and then opens Budget.aspx for
                    ' the new budget ID. The key is cleared right after, so the window opens only
                    ' once.
                    Call Page.ClientScript.RegisterClientScriptBlock(GetType(Estimate), "MyWin", "<script language=Javascript>try{window.opener.close();}catch(e){};var Nwnd= window.open('../Budget/Budget.aspx?NewBudgetIDCreatedFromEstimate=" & Session.Item("NewlyCreatdBudgetIDFrmEstimate") & "&BgtCalledFrm=Estimate','CreateNewBudgetFromEstimate','status=0,top=100,left=100,toolbar=0,height=600,scrollbars=1,resizable=0, width=1000');Nwnd.focus(); </script>")
                    Session.Item("NewlyCreatdBudgetIDFrmEstimate") = ""
                End If


                ' This key is also used only once. It is cleared after the estimate is selected,
                ' so later postbacks keep the user's own choice in the dropdown.
                If Session.Item("NewEstimateID") <> "" Then
                    Call fp_FillCombos()
                    ddEstimateId.SelectedValue = Session.Item("NewEstimateID")
                    fp_SelectEstimateDetails()
                    Session.Item("NewEstimateID") = ""
                End If

                ' Every postback that is not deleting attachments makes the toolbar and the main
                ' panels visible again.
                Call DisableControlsOnNoEstimate(True)

            End If
        End If
    End Sub


    ''' <summary>
    ''' True makes the toolbar, pnlMain, Panel3 and Panel4 visible. False hides all four.
    ''' </summary>
    Private Sub DisableControlsOnNoEstimate(ByVal pBlnEnable As Boolean)
        toolbar.Visible = pBlnEnable
        pnlMain.Visible = pBlnEnable
        Panel3.Visible = pBlnEnable
        Panel4.Visible = pBlnEnable
    End Sub

    Private Sub fp_MacSettings()

    End Sub

#End Region

End Class
