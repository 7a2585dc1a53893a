' Sets up the payment page for each request and holds the payment-detail table in the user's
' session. Page_Load ends the response early if the session ID or payment permission check fails.
' Otherwise it builds the business and data objects over the shared session connection and chooses
' the database type from the session's provider name. On first load it fills lists, caches clients
' and projects in the session, and may pre-select a view from query-string parameters by calling
' the text-changed handlers directly. On postback it handles report printing and reverting
' disbursements for the grid control that raised the event.
Imports WebSuite.BQENUMS
Imports System.Data.OleDb
Namespace BQWS_Payments
Partial Public Class Payment
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "
    ''' <summary>
    ''' Kept in the session, so each user's requests read and write their own table.
    ''' </summary>
    Friend Shared Property fdt_PayDetails As DataTable
        Get
            ' The getter reads and the setter writes the same session key, "Payment_PayDetails",
            ' so a table assigned here is the one read back on later requests.
            Return gf_SessionTable("Payment_PayDetails")
        End Get
        Set(ByVal value As DataTable)
            HttpContext.Current.Session("Payment_PayDetails") = value
        End Set
    End Property

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

#End Region

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#Region "Page Load"

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        'Put user code to initialize the page here

        If Session("ID") <> Session.SessionID Then
            ' Response.End stops the request here, so nothing below runs when the stored session
            ' ID no longer matches the current one.
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If

        ' A False payment permission flag in the session also ends the response before any data
        ' objects are built.
        If Session("MainSecurity_PAYMENT") = False Then
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If

        ' Both objects are built on every request over the connection kept in the session, with
        ' False as the last argument; on first load they are replaced by objects built with True.
        Obj_BL_Payment = New BQENUMS.BL_Payments(CType(Session("cnGlobal"), System.Data.OleDb.OleDbConnection), False)
        Obj_DL_Payment = New DL_Payments(CType(Session("cnGlobal"), System.Data.OleDb.OleDbConnection), False)
        ' ToUpper makes the test case-insensitive, so "Jet" or "jet" selects MSAccess and any
        ' other provider selects SQL; only the business object gets a database type.
        If Session("gs_DataProvider").ToUpper = "JET" Then
            Obj_BL_Payment.DatabaseType = BQWS_DataBaseType.MSAccess
        Else
            Obj_BL_Payment.DatabaseType = BQWS_DataBaseType.SQL
        End If

        ' Copies a posted value back only when the form contains a field with this name; otherwise
        ' the control keeps its current text.
        If Request.Form("lblprojname") IsNot Nothing Then
            lblprojname.Text = Request.Form("lblprojname")
        End If

        If Request.Form("txtrem") IsNot Nothing Then
            txtrem.Text = Request.Form("txtrem")
        End If

        gp_AddGlobalClientVar(Page)
        ' Writes two client-side script globals holding the session's client and project labels.
        Response.Write("<script language=javascript>var Client_CustomLabel = '" & Session("Client_CustomLabel") & "'; var gs_Project_CusLabels='" & Session("gs_Project_CusLabels_0") & "';</script>")

        ' Called on every request before the postback branch, so the postback handlers below run
        ' after it.
        fp_CreateDataTableForDetails()

        If Not Me.Page.IsPostBack Then
            '"PostBack" property represents whether a pagehas already been created or not. If the page is being loaded for the first time, 
            'the value of this property would be False and the code for all static fields on the page can be written as being in this 
            'section. It would be loaded only for the first time. If you do a postback from the page,the value of this property would 
            'become true. This is because the page has already been created and loaded. The code in this section would not be executed 
            'any more.
            Obj_BL_Payment = New BQENUMS.BL_Payments(CType(Session("cnGlobal"), System.Data.OleDb.OleDbConnection), True)
            Obj_DL_Payment = New DL_Payments(CType(Session("cnGlobal"), System.Data.OleDb.OleDbConnection), True)
            If Session("gs_DataProvider").ToUpper = "JET" Then
                Obj_BL_Payment.DatabaseType = BQWS_DataBaseType.MSAccess
            Else
                Obj_BL_Payment.DatabaseType = BQWS_DataBaseType.SQL
            End If
            gp_FillNumofGridRowsDropdown(ddRows)
            ' ViewState keeps this flag across postbacks, so edit mode starts off only on first
            ' load.
            Me.ViewState("fb_IsInEditMode") = False
            GetPaymentSecurity(Session("gs_UserID").ToUpper())
            ' When the void-invoices setting is on, only the delete link and button captions and
            ' tooltips change to Void; the handlers stay the same.
            If gf_GetSettings(CType(Session("cnGlobal"), System.Data.OleDb.OleDbConnection), "FRMINVREV_VOIDINVOICES", "0", False, "") = True Then
                lnkDelete.Text = "Void"
                lnkDelete.ToolTip = "Void Payment"
                btnDelete.ToolTip = "Void Payment"
            End If

            SetCustomLabels()
            AddAttributesToControls()

            lstbxReference.DataSource = Obj_BL_Payment.GetReferences()
            lstbxReference.DataBind()
            lstbxmemo.DataSource = Obj_BL_Payment.GetMemo

            lstbxmemo.DataBind()

            ' ShowActiveOnly is shared: it comes from the client checkbox before GetClients and is
            ' reset from the project checkbox before projects are fetched, so this order must be
            ' kept.
            If chkShowActiveClientOnly.Checked = True Then
                Obj_BL_Payment.ShowActiveOnly = True
            Else
                Obj_BL_Payment.ShowActiveOnly = False
            End If
            Obj_BL_Payment.EmployeeID = Session("gs_UserID").ToUpper()
            Obj_BL_Payment.SkipEmployeeControl = CType(Session("giPayment_SkipEmployeeControl"), Boolean)
            ' The client list is cached in the session for use on later requests.
            Session("PayClients") = Obj_BL_Payment.GetClients()
            If chkShowActiveProjectIDonly.Checked = True Then
                Obj_BL_Payment.ShowActiveOnly = True
            Else
                Obj_BL_Payment.ShowActiveOnly = False
            End If
            ' Both grids load only if the client ID box already holds text on first load.
            If txtInv_ClientID.Text.Trim <> "" Then
                GridPLoad(BQWS_ViewBY.Client)
                GridPreviousPaymentsLoad(BQWS_ViewBY.Client)
            End If
            UIChange(False)
            fp_GetPaymentSettings()
            'Checking security based on project grid
            Obj_BL_Payment.EmployeeID = Session("gs_UserID").ToUpper()
            Obj_BL_Payment.SkipEmployeeControl = CType(Session("giPayment_SkipEmployeeControl"), Boolean)
            ' Reads the fifth character (index 4) of the security string, so that string must have
            ' at least five characters. "0" restricts projects to those of the employee; otherwise
            ' RetrieveEmployeeProjectsOnly keeps the value it already had.
            If CType(Session("PaymentSecurity"), String).Substring(4, 1) = "0" Then
                'Retrieve Projects based upon employee security table - if the profile isn't flagged for accessto all projects. 
                Obj_BL_Payment.RetrieveEmployeeProjectsOnly = True
                Session("PayProjects") = Obj_BL_Payment.GetProjects()
            Else
                'If profile administrator then don't use employee table, all projects accessible.
                Session("PayProjects") = Obj_BL_Payment.GetProjects()
            End If
            If Not IsNothing(Request.QueryString("PaymentcalledFrom")) Then
                If Request.QueryString("PaymentcalledFrom").ToUpper() = "POHISTORY" Then
                    ' Index 2 is the invoice-number view; ddViewBy_Load relabels the ID box as
                    ' "Invoice No.:".
                    ddViewBy.SelectedIndex = 2
                    txtInv_ClientID.Text = Request.QueryString("pItemID")
                    ' The handler is called directly with Nothing arguments, so it must not depend
                    ' on sender or e.
                    txtInv_ClientID_TextChanged(Nothing, Nothing)
                End If
            End If
            If Not IsNothing(Request.QueryString("PaymentcalledFrom")) Then
                If Request.QueryString("PaymentcalledFrom").ToUpper() = "RETAINERHISTORY" Then
                    ' String.Concat with "" turns a missing parameter into "", so absent and empty
                    ' count the same. Here the client ID wins over the project ID.
                    If String.Concat(Request.QueryString("pClientID"), "") <> "" Then
                        ddViewBy.SelectedIndex = 0
                        txtInv_ClientID.Text = Request.QueryString("pClientID")
                        txtInv_ClientID_TextChanged(Nothing, Nothing)
                    ElseIf String.Concat(Request.QueryString("pProjectID"), "") <> "" Then
                        ddViewBy.SelectedIndex = 1
                        txtProjectID.Text = Request.QueryString("pProjectID")
                        txtProjectID_TextChanged(Nothing, Nothing)
                    End If
                End If
            End If
            If Not IsNothing(Request.QueryString("PaymentcalledFrom")) Then
                If Request.QueryString("PaymentcalledFrom").ToUpper() = "RETAINERINVOICE" Then
                    ' For retainer invoices the project ID wins over the client ID, the reverse of
                    ' retainer history.
                    If String.Concat(Request.QueryString("pProjectID"), "") <> "" Then
                        ddViewBy.SelectedIndex = 1
                        txtProjectID.Text = Request.QueryString("pProjectID")
                        ' The amount is set before the handler runs, so the handler sees it.
                        If Request.QueryString("pPayAmount") IsNot Nothing Then
                            txtAmount.Text = Request.QueryString("pPayAmount")
                        End If
                        txtProjectID_TextChanged(Nothing, Nothing)
                    ElseIf String.Concat(Request.QueryString("pClientID"), "") <> "" Then
                        ddViewBy.SelectedIndex = 0
                        txtInv_ClientID.Text = Request.QueryString("pClientID")
                        If Request.QueryString("pPayAmount") IsNot Nothing Then
                            txtAmount.Text = Request.QueryString("pPayAmount")
                        End If
                        txtInv_ClientID_TextChanged(Nothing, Nothing)
                    End If
                End If
            End If
            If Not IsNothing(Request.QueryString("PaymentcalledFrom")) Then
                If (Request.QueryString("PaymentcalledFrom").ToUpper() = "CREDITMEMO") Then
                    If String.Concat(Request.QueryString("pProjectID"), "") <> "" Then
                        ddViewBy.SelectedIndex = 1
                        txtProjectID.Text = Request.QueryString("pProjectID")
                        txtProjectID_TextChanged(Nothing, Nothing)
                    End If
                End If
            End If
            gp_MessageAlert(1, Page, False)
            ' A single click posts back only when the selected value is 'Cancel', while a
            ' double-click posts back any value. Both use the list's ID as the event source, which
            ' is tested on postback below.
            lstReporttypes.Attributes.Add("onClick", "if (document.getElementById('lstReporttypes').value=='Cancel'){__doPostBack('lstReporttypes',this.value);}")
            lstReporttypes.Attributes.Add("ondblclick", "__doPostBack('lstReporttypes',this.value);")
        Else
            ' The event argument is the selected report type.
            If Request.Form(postEventSourceID).Equals("lstReporttypes") Then
                fp_PrintDetails(Request.Form(postEventArgumentID))
            End If
            ' Contains matches any control whose ID includes these fragments, such as per-row grid
            ' controls. The event argument is passed through, and any hidden JSON value is then
            ' cleared.
            If Request.Form(postEventSourceID).Contains("txtAmntApp") Or Request.Form(postEventSourceID).Contains("chkSelInv") Then
                Obj_DL_Payment.RevertPaymentDisbursements(fdt_PayDetails, Request.Form(postEventArgumentID))
                If hdnjson.Value <> "" Then hdnjson.Value = ""
            End If
        End If

    End Sub

#End Region

#Region "Set Labels et al"
    Private Sub SetCustomLabels()

        ' Assumes the pay-method list has at least 13 items. Item 12 gets an "E-" prefix, e.g.
        ' "Check" becomes "E-Check".
        ddPayMethod.Items(0).Text = Session("CMainCheck")
        ddPayMethod.Items(12).Text = "E-" & Session("CMainCheck")

    End Sub
#End Region

#Region "Set Recently Saved Settings"

    ''' <summary>
    ''' The saved value is only the selected pay-method index as text, e.g. index 3 gives "3". It is
    ''' stored under "Payment_DisplaySettings" for the upper-cased login, and any exception is
    ''' caught and ignored.
    ''' </summary>
    Private Sub fp_SaveDisplaySettings()
        Dim ls_SettingValues As String
        Dim ls_Login As String

        Try
            ls_Login = Session("gs_UserID").ToUpper
            ls_SettingValues = ""
            ls_SettingValues = ls_SettingValues & ddPayMethod.SelectedIndex.ToString
            gf_WriteSettings(CType(Session("cnGlobal"), System.Data.OleDb.OleDbConnection), "Payment_DisplaySettings", ls_SettingValues, True, ls_Login)     'Save settings 
        Catch ex As Exception

        End Try

    End Sub

#End Region

#Region "Change Header Ddview"

    ''' <summary>
    ''' Runs on the dropdown's own Load event on every request and renames the first two items from
    ''' the session labels.
    ''' </summary>
    Protected Sub ddViewBy_Load(ByVal sender As Object, ByVal e As EventArgs) Handles ddViewBy.Load

        ddViewBy.Items(0).Text = Session("Client_CustomLabel")
        ddViewBy.Items(1).Text = Session("gs_Project_CusLabels_0")

        ' Indexes are 0 client, 1 project, 2 invoice number and 3 reference number. Each branch
        ' sets only some controls, and the rest keep their previous state; index 1 leaves the ID
        ' label unchanged.
        If ddViewBy.SelectedIndex = 0 Then
            lblClient_Inv_ID.Text = Session("Client_CustomLabel") & " ID:"
            txtProjectID.Enabled = True
            lstproject.Enabled = True
            lstclient.Enabled = True
        ElseIf ddViewBy.SelectedIndex = 1 Then
            txtProjectID.Enabled = True
            lstproject.Enabled = True
            lstclient.Enabled = False
            txtInv_ClientID.Enabled = False
        ElseIf ddViewBy.SelectedIndex = 2 Then
            lblClient_Inv_ID.Text = "Invoice No.:"
            txtProjectID.Enabled = False
            lstproject.Enabled = False
        ElseIf ddViewBy.SelectedIndex = 3 Then
            lblClient_Inv_ID.Text = "Reference No.:"
            txtProjectID.Enabled = False
            lstproject.Enabled = False
        End If

    End Sub
#End Region

End Class
End Namespace
