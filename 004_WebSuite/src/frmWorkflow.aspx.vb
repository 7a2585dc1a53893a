' Code-behind for a workflow page that shows a filterable grid of workflow records with action
' buttons and links around it. Page_Load stops the request early if the session ID no longer
' matches or the workflow permission flag in Session is false. On a first, non-postback load it
' fills the dropdowns, loads security and defaults, sets the date, and then loads the grid.
' Page_PreRender runs afterwards on every request and attaches client-side scripts that drive the
' "action by" lookup box and its popup list.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Partial Class Workflow_frmWorkflow
    Inherits System.Web.UI.Page

#Region "Controls"
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents pnlBottom As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents cmdHelp As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkHelp As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdPrint As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkPrint As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdRefresh As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkRefresh As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdClose As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkClose As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkPrintWF1 As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkPrintWF2 As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdApprove As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkApprove As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdReject As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkReject As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdForward As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkForward As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents Label3 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents ddRows As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents pnlMain As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents lblMemo As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblTo As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblFrom As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblPeriod As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblActionBy As Global.System.Web.UI.WebControls.Label
    Protected WithEvents cmbTimeFrame As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents cmbModuleId As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents lblMuduleID As Global.System.Web.UI.WebControls.Label
    Protected WithEvents cmbActionType As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents lblActionType As Global.System.Web.UI.WebControls.Label
    Protected WithEvents dateFrom As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents dateTo As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtActionBy As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents imgList As Global.System.Web.UI.WebControls.Image
    Protected WithEvents txtMemo As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents gridWorkFlow As Global.System.Web.UI.WebControls.DataGrid
    Protected WithEvents currentDateString As Global.System.Web.UI.WebControls.HiddenField
#End Region

#Region "Variables"
    ''' <summary>
    ''' Each permission flag starts as True. This one is Friend, so other code in the same assembly
    ''' can read it.
    ''' </summary>
    Friend fbAllowRead As Boolean = True
    Dim fbAllowRUDForAllEmpData As Boolean = True
    Dim fbAllowTE As Boolean = True
    Dim fbAllowEL As Boolean = True
    Dim fbAllowIR As Boolean = True
    Dim fbAllowPO As Boolean = True
    Dim fbAllowVB As Boolean = True
    Dim fbAllowPTO As Boolean = True
    Dim ls_INModules As String = ""
    Dim fbAllIsValid As Boolean = True
    Dim fs_ParticularLinkedRecordID As String = ""
    Private fs_FirstDay As String
    Private fs_FirstDayStr As String
#End Region

    Public Sub New()
    End Sub

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' A stored ID that no longer matches the live session ID means the session was recreated
        ' or has expired, so the page writes the timeout message in place of its content.
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessage)
            ' Response.End stops page processing here, so the security check and data loading
            ' below never run for an expired session.
            Response.End()
        End If

        ' Late-bound comparison: a missing Session value converts to False as well, so a user with
        ' no permission entry is also blocked.
        If Session("MainSecurity_WorkFlow") = False Then
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If
        ' Filling the dropdowns, security and defaults happens only on the first request. On
        ' postbacks the controls keep their state from view state.
        If Not IsPostBack Then
            gp_FillNumofGridRowsDropdown(ddRows)
            fp_FillCombos()
            fp_GetSecurity(Session("gs_UserID").ToString)
            fp_GetDefaults()
            fp_SetDate()
            ' Lowercases the culture's short date pattern and then shortens the year to two
            ' digits. For example, "M/d/yyyy" becomes "m/d/yyyy" and then "m/d/yy". This happens
            ' after fp_SetDate and before the grid is loaded.
            currentDateString.Value = System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.ToLower()
            currentDateString.Value = currentDateString.Value.Replace("yyyy", "yy")
            ' Setting Text on a DropDownList selects the item whose value is "All", so the combo
            ' must already hold that item. That is why fp_FillCombos runs first.
            cmbTimeFrame.Text = "All"
            txtActionBy.Text = "All"
            fp_getDetailsInGrid(True, "", False, Nothing)
            ' When the query string says the user came back from the submit screen, the grid is
            ' loaded a second time, after the first call and with True changed to False.
            If Request.Params("pReturnFromSubmitScreen") = "True" Then
                fp_getDetailsInGrid(False, "", False, Nothing)
            End If
        End If
    End Sub

    ''' <summary>
    ''' PreRender runs on every request, postbacks included, so these client attributes are set each
    ''' time the page renders.
    ''' </summary>
    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        txtActionBy.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'WorkflowActionByData',false)")
        ' Turning off the browser's own autocomplete keeps its suggestions from competing with the
        ' scripted lstMatch list.
        txtActionBy.Attributes.Add("autocomplete", "off")
        txtActionBy.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtActionBy')")
        ' Opens the list page in a fixed-size popup and passes the target textbox name,
        ' txtActionBy, in the query string.
        imgList.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=2&ReqObj=1&reqtextbxName=txtActionBy&flts=True&SkipEmployeeControl=True&ShowSupervisor=False','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();")
    End Sub

End Class
