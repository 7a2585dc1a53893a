' Declares the working state of the manual invoice page: data tables, data adapters, totals and
' flags, along with the server controls it binds to. Plain instance fields are rebuilt for each
' request. The two Session-backed properties keep their values across postbacks for the same user.
' The Shared fields hold a single value for the whole application domain. Nothing here reads or
' writes the database; the adapters are only constructed.
Imports System.Data.OleDb 'for OleDbDataAdapter and OleDbCommand
Imports System.data.Odbc
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Data
Imports System.Web.UI.WebControls
Imports System.Xml.Serialization
Imports System.Web.Script.Serialization

Partial Public Class ManualInvoice
    Inherits System.Web.UI.Page

    'Variables declared for AJAXEngine DLL
    Dim obj_GetDataTable As AJAXEngine.GetDataTables
    ''' <summary>
    ''' Starts as Nothing rather than an empty table, so any use has to check for Nothing first; the
    ''' tables declared below start as empty DataTable objects instead.
    ''' </summary>
    Dim f_dtManInv As DataTable = Nothing
    ''' <summary>
    ''' Each new page instance creates these tables empty, so their rows are lost on postback unless
    ''' they are filled again.
    ''' </summary>
    Dim dtBudget As New DataTable
    Dim dtProject As New DataTable
    Dim dtEstimate As New DataTable
    Dim dtInvoice As New DataTable
    Dim dtitems As New DataTable
    Dim dtBS As New DataTable

    'var maxrows for grid
    Const MAXROWS As Integer = 200

    'Variables declared for Criteria transferring from calendar and Timeandexpense pages
    Shared f_dtLastRefreshed As DateTime
    ''' <summary>
    ''' A Guid field holds Guid.Empty until it is assigned, and is reset with every new page
    ''' instance.
    ''' </summary>
    Dim fg_TermID As Guid 'Invoice working Term
    Dim fg_CurID As Guid 'Project working currency ID
    Dim fg_CurrTransID As Guid 'Transaction currency ID


    'Variables declared for Criteria transferring from timeandEl pages
    ''' <summary>
    ''' -1 once a billing schedule line is picked: kept in the session until Process associates the
    ''' line with the invoice (fp_AssocBillSched).
    ''' </summary>
    Private Property fi_CurrBSProcessed() As Integer
        Get
            ' If the key has never been set, Session returns Nothing and CInt(Nothing) gives 0, so
            ' a new session reads 0 here, not -1.
            Return CInt(Session("ManInv_CurrBSProcessed"))
        End Get
        Set(ByVal value As Integer)
            ' Stored under a fixed key, so every ManualInvoice page open in the same session reads
            ' and writes the same value.
            Session("ManInv_CurrBSProcessed") = value
        End Set
    End Property
    ''' <summary>
    ''' Plain Boolean fields start as False on every request, unlike the Session-backed properties
    ''' around them.
    ''' </summary>
    Dim fb_IsInvByEstimate As Boolean
    Dim fb_IsInvByBudget As Boolean


    ''' <summary>
    ''' As with fi_CurrBSProcessed, a missing key reads as False because CBool(Nothing) is False.
    ''' </summary>
    Private Property fb_ELDetailsClicked() As Boolean
        Get
            Return CBool(Session("ManInv_ELDetailsClicked"))
        End Get
        Set(ByVal value As Boolean)
            Session("ManInv_ELDetailsClicked") = value
        End Set
    End Property

    ''' <summary>
    ''' Because it is Shared, one copy exists per application domain, and it is seen and overwritten
    ''' by every request and session using this class.
    ''' </summary>
    Shared li_RetAvail As Double


    'variable for Grid update
    Shared fs_GotFocusText As String

    '******RealID related fields
    Dim fb_flag As Boolean
    'Grid Sort Related fields
    Dim sortField As String = String.Empty
    'end of RealID

    'can be more useful where ever Project table data is required

    Dim f_dsProject As New DataSet
    ''' <summary>
    ''' A new OleDbDataAdapter has no connection or SelectCommand, so one must be assigned before
    ''' Fill is called on f_dsProject.
    ''' </summary>
    Dim f_daProject As New OleDbDataAdapter


    ''' <summary>
    ''' Decimal fields start at 0D on each request until code assigns them.
    ''' </summary>
    Dim MET As Decimal
    Dim MST As Decimal
    Dim fb_ExcludeServiceLineTaxes As Boolean
    Dim fb_ExcludeExpenseLineTaxes As Boolean

    Dim fb_Expensepartofcontract As Boolean
    'Fixed fee variables
    Dim fb_isfixedfee As Boolean
    ''' <summary>
    ''' The fixed fee decimals below all start at 0 on each request, so a percent or amount left
    ''' unset counts as zero.
    ''' </summary>
    Dim fb_IsoldInv As Boolean
    Dim fd_fixedfeepercent As Decimal
    Dim fd_fixedfeeTillDate As Decimal
    Dim fd_Maxfixedfee As Decimal
    Dim fd_fixedfeeamount As Decimal

    ''' <summary>
    ''' Despite the name, this is an ordinary instance field, not a Session entry, so it returns to
    ''' Guid.Empty on every request.
    ''' </summary>
    Private ManInv_SessionGUID As Guid
    ''' <summary>
    ''' The retainage values are held as strings, so arithmetic needs a conversion first; until
    ''' assigned they are Nothing, not "".
    ''' </summary>
    Dim fs_MaxRetainageAmt As String
    Dim fs_retainageTillDate As String
    Dim fs_RetainagePercent As String
    Dim fs_RetainageAmt As String
    ''' <summary>
    ''' Constructed like the project adapter, with no connection or command yet.
    ''' </summary>
    Dim l_daTransaction As New OleDbDataAdapter
    Dim l_dsTransaction As New DataSet
    Dim mblnEnableDisableControls As Boolean = False

    'Invoice container controls
    Protected WithEvents Form2 As System.Web.UI.HtmlControls.HtmlForm
    ''' <summary>
    ''' HiddenField values post back with the form, so whatever the browser writes into them can be
    ''' read on the server after postback.
    ''' </summary>
    Protected WithEvents otherfilters As System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnContrilIdToFocus As System.Web.UI.WebControls.HiddenField
    Protected WithEvents pnlToolBar As System.Web.UI.WebControls.Panel
    Protected WithEvents lblRows As System.Web.UI.WebControls.Label
    Protected WithEvents ddRows As System.Web.UI.WebControls.DropDownList
    Protected WithEvents lnkHelp As System.Web.UI.WebControls.LinkButton
    ''' <summary>
    ''' Most toolbar actions have both an ImageButton and a LinkButton; WithEvents lets event
    ''' handlers attach to either one through Handles clauses.
    ''' </summary>
    Protected WithEvents cmdPreview As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkPreview As System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdProcess As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkProcess As System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdNew As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkNew As System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdClose As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkClose As System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdPrint As System.Web.UI.WebControls.ImageButton
    ''' <summary>
    ''' Although several names start with "lbl", these totals are TextBox controls, so they hold
    ''' posted Text values.
    ''' </summary>
    Protected WithEvents lblsubtotal As System.Web.UI.WebControls.TextBox
    Protected WithEvents Label15 As System.Web.UI.WebControls.Label
    Protected WithEvents Label14 As System.Web.UI.WebControls.Label
    Protected WithEvents Label13 As System.Web.UI.WebControls.Label
    Protected WithEvents Label4 As System.Web.UI.WebControls.Label
    Protected WithEvents Label2 As System.Web.UI.WebControls.Label
    Protected WithEvents txtExpAmt As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtServiceAmt As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtRetAva As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtClientRetainer As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblTax As System.Web.UI.WebControls.Label
    Protected WithEvents lblTaxTot As System.Web.UI.WebControls.TextBox
    Protected WithEvents Label1 As System.Web.UI.WebControls.Label
    Protected WithEvents mskMisc As System.Web.UI.WebControls.TextBox
    Protected WithEvents Label3 As System.Web.UI.WebControls.Label
    Protected WithEvents mskDisc As System.Web.UI.WebControls.TextBox
    Protected WithEvents mskRetainer As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblFixedFee As System.Web.UI.WebControls.Label
    Protected WithEvents Label8 As System.Web.UI.WebControls.Label
    Protected WithEvents lblTotal As System.Web.UI.WebControls.TextBox
    Protected WithEvents Label5 As System.Web.UI.WebControls.Label
    Protected WithEvents lblPaidToday As System.Web.UI.WebControls.LinkButton
    Protected WithEvents mskPaidToday As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblMET As System.Web.UI.WebControls.Label
    Protected WithEvents lblMST As System.Web.UI.WebControls.Label
    Protected WithEvents Label12 As System.Web.UI.WebControls.Label
    Protected WithEvents txtRetainage As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblBalDue As System.Web.UI.WebControls.TextBox
    Protected WithEvents Label9 As System.Web.UI.WebControls.Label
    Protected WithEvents txtServiceTaxAmt As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtExpTaxAmt As System.Web.UI.WebControls.TextBox
    Protected WithEvents Label18 As System.Web.UI.WebControls.Label
    Protected WithEvents TaxAmt As System.Web.UI.WebControls.TextBox
    ''' <summary>
    ''' The confirmation panel offers three separate buttons, Yes, No and Cancel, rather than a
    ''' two-way choice.
    ''' </summary>
    Protected WithEvents conformationPanel As System.Web.UI.WebControls.Panel
    Protected WithEvents lblconformationCap As System.Web.UI.WebControls.Label
    Protected WithEvents lblconformationText As System.Web.UI.WebControls.Label
    Protected WithEvents btnYes As System.Web.UI.WebControls.Button
    Protected WithEvents btnNo As System.Web.UI.WebControls.Button
    Protected WithEvents btnCancel As System.Web.UI.WebControls.Button
    Protected WithEvents pnlMemo As System.Web.UI.WebControls.Panel
    Protected WithEvents txtMemo As System.Web.UI.WebControls.TextBox
    Protected WithEvents Label10 As System.Web.UI.WebControls.Label
    Protected WithEvents memoTimeStamp As System.Web.UI.WebControls.Image
    Protected WithEvents lblBillTo As System.Web.UI.WebControls.Label
    Protected WithEvents lblClient As System.Web.UI.WebControls.TextBox
    Protected WithEvents hdnScrollPos As System.Web.UI.WebControls.HiddenField

    ''' <summary>
    ''' In Visual Basic, field initializers such as the New DataTable calls run inside this
    ''' constructor after the base Page constructor, so each page instance ASP.NET creates gets
    ''' fresh instance fields.
    ''' </summary>
    Public Sub New()
    End Sub

End Class
