' Declares the page class br: its server controls and the per-instance state its event handlers
' share, with no logic of its own in this part. The controls are Protected WithEvents fields, so
' ASP.NET fills them from controls of the same ID in the markup, and Handles clauses can attach to
' their events. Every other field belongs to one page object, and ASP.NET builds a new page object
' for each request, so these values last only for that request unless code saves and restores
' them. Every array is declared without bounds and stays Nothing until code sizes it with ReDim.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Math
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Web.UI.HtmlControls
Imports System.Web.Mail
Imports WebSuite.BRREPTaxComponent

Imports System.Drawing
Imports System.Drawing.Printing
Imports System.Web.Script.Serialization

Partial Public Class br
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Each field name here must equal a control ID in the markup. If one side is renamed without
    ''' the other, the field is left Nothing and any use of it throws NullReferenceException.
    ''' </summary>
    Protected WithEvents BR As Global.System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents pnlactionstrip As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents cmdHelp As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkHelp As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdPrint As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkPrint As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdProcessDraft As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkProcessDraft As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdProcess As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkProcess As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdClose As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkClose As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents chkFilters As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents selectionPanel As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents lblViewBy As Global.System.Web.UI.WebControls.Label
    Protected WithEvents cmbViewBy As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents lblItemFrom As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtIDFrom As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lnkListIDFrom As Global.System.Web.UI.WebControls.Image
    Protected WithEvents lblItemTo As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtIDTo As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lnkListIDTo As Global.System.Web.UI.WebControls.Image
    Protected WithEvents lblPeriod As Global.System.Web.UI.WebControls.Label
    Protected WithEvents cmbPeriod As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents lblDateFrom As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtDateFrom As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lblDateTo As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtDateTo As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtminBillAmt As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lnkRefresh As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdRefresh As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkFilter As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents pnlBRGrid As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents gridBR As Global.System.Web.UI.WebControls.GridView
    Protected WithEvents pnlTEDToolbar As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents ImgHelp_ted As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkHelp_ted As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents imgExcludeAll As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkExcludeAll As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents ImgClose_ted As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkClose_ted As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents divTEDetails As Global.System.Web.UI.WebControls.Panel
    ''' <summary>
    ''' A HiddenField posts its Value back with the form, so unlike the plain fields further down it
    ''' keeps its value across requests. The Value is a string, so an index stored here has to be
    ''' parsed before use.
    ''' </summary>
    Protected WithEvents CurrentRowIndex As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents currentMode As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents gridTEDetails As Global.System.Web.UI.WebControls.GridView
    Protected WithEvents pnlDetails As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents lblCurrentID As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblProjectID As Global.System.Web.UI.WebControls.Label
    ''' <summary>
    ''' Despite the txt prefix, this field and the other txt fields in this block are Labels. They
    ''' only display text and post no edits back to the server.
    ''' </summary>
    Protected WithEvents txtProjectID As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblConType As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtConType As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblConAmount As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtConAmount As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblProjectName As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtProjectName As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblManager As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtManager As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblClientID As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtClientID As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblBilled As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtBilled As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblPaid As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtPaid As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblOwed As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtOwed As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblFixedFee As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtFixedFee As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblRetainage As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtRetainage As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblProjectRetainer As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtProjectRetainer As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblClientRetainer As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtClientRetainer As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblMST As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtMST As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lstDetails As Global.System.Web.UI.WebControls.ListBox
    ''' <summary>
    ''' Like CurrentRowIndex, this string survives postbacks because the browser sends it back with
    ''' the form.
    ''' </summary>
    Protected WithEvents txtBufferState As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents currentDateString As Global.System.Web.UI.WebControls.HiddenField

    'global data table for billing review data set
    Dim f_dtBillingReview As New DataTable("f_dtBillingReview")
    ''' <summary>
    ''' Both strings start as Nothing, not as empty text, until code assigns them.
    ''' </summary>
    Dim fs_UnApprovedTE As String
    Dim fs_UnApprovedEL As String

    Dim fb_TEDetailsClicked As Boolean = False
    Dim fb_ELDetailsClicked As Boolean = False
    ''' <summary>
    ''' This is the only flag in this group that starts True. fb_PercentageChanged has no
    ''' initializer, so it starts False like the two above it.
    ''' </summary>
    Dim fb_DeleteJournalEntries As Boolean = True
    Dim fb_PercentageChanged As Boolean
    ''' <summary>
    ''' Being Public, this can be set by other code that holds the page instance before the page's
    ''' events run.
    ''' </summary>
    Public ls_ProjectFromReminder As String = ""

#Region "Global Variable for Processing Invoice"
    Dim strTempInvNum As String
    ''' <summary>
    ''' fi_Rows, fi_LastRow and the other fi_ counters in this class are Short, so they hold at most
    ''' 32,767. Under Visual Basic's default overflow checking, going one higher raises
    ''' OverflowException rather than wrapping.
    ''' </summary>
    Dim fi_Rows As Short
    Dim fd_ClientRetainerMinus As Decimal
    Dim fb_pretaxdiscount As Boolean
    ''' <summary>
    ''' The brackets escape the keyword, so this declares an ordinary Boolean that starts False.
    ''' </summary>
    Dim blnUsePercent As [Boolean]
    ''' <summary>
    ''' Friend fields, here and among the arrays below, are visible to other types in the same
    ''' assembly. Code outside this page can therefore read or change them, so keep their meaning
    ''' stable when editing.
    ''' </summary>
    Friend decMSTCeil As Decimal
    Dim decMETCeil As Decimal
    ''' <summary>
    ''' Unlike fb_pretaxdiscount and blnUsePercent above, this flag starts True when no code changes
    ''' it.
    ''' </summary>
    Dim blnConAmtIncTax As Boolean = True
    Dim fb_validProcess As Boolean
    Dim fb_DraftInvoice As Boolean = False
    Dim fi_LastRow As Short
#End Region

#Region "Global Variables for Transaction Handling"
    ''' <summary>
    ''' WithEvents lets Handles clauses bind to these objects. The variables are Nothing until
    ''' assigned, and assigning a new object moves those handlers to it automatically.
    ''' </summary>
    Dim WithEvents f_daTransaction As OleDbDataAdapter
    Dim WithEvents f_cmdTranSel As OleDbCommand
    Dim WithEvents f_cmdTranIns As OleDbCommand
    Dim WithEvents f_cmdTranUpd As OleDbCommand
    Dim WithEvents f_cmdTranDel As OleDbCommand
    Dim WithEvents f_BillSchedUpdCmd As OleDbCommand
    ''' <summary>
    ''' A new, empty DataSet is created with each page instance, so it holds no tables until code
    ''' fills it.
    ''' </summary>
    Dim f_dsTransaction As New DataSet
#End Region
    ''' <summary>
    ''' Guid is a structure, so this starts as Guid.Empty rather than Nothing.
    ''' </summary>
    Dim BR_SessionGUID As Guid

#Region "Global Variables to handle the confirmation to quit form"
    ''' <summary>
    ''' This starts False on each request; any code that needs it set must set it during the same
    ''' request.
    ''' </summary>
    Dim fb_Confirm As Boolean = False
#End Region

    ' Declar Project Arrays
#Region "Projects and Project Arrays"
    ''' <summary>
    ''' ReDim without Preserve discards an array's earlier contents. Code that grows these arrays
    ''' one entry at a time needs ReDim Preserve to keep what is already stored.
    ''' </summary>
    Dim fs_Grp() As String
    Dim fs_ProjID() As String
    Dim fs_Description() As String
    Dim fs_ConType() As String
    Dim fs_ConAmt() As String
    Dim fs_InvNum() As String
    Dim fs_DueDate() As String
    Dim fs_VenServiceAmt() As String
    Dim fs_VenServiceTaxAmt() As String
    Dim fs_VenExpAmt() As String
    Dim fs_VenExpTaxAmt() As String
    Dim fs_HasRules() As String
    Friend fs_WUD() As String
    Dim fs_ExpMarkup() As String
    Dim fs_ClientRetAvail() As String
    Dim fs_ClientRetApplied() As String
    Dim fs_ActualServiceAmt() As String
    Dim fs_PONum() As String
    Dim fs_Memo2() As String
    Dim fs_TermID() As String
    Dim fs_CurID() As String
    Dim fs_AmtBilled() As String
    Dim fs_AmtPaid() As String
    Dim fs_AmtOwed() As String
    Dim fs_Hrs() As String
    Dim fs_AmtBillable() As String
    Dim fs_Exp() As String
    Dim fs_Retainer() As String
    Dim fs_Discount() As String
    Friend fs_AmtNextDue() As String
    Dim fs_Bill() As String
    Dim fs_Joint() As String
    Dim fs_ClientID() As String
    Dim fs_ParentProject() As String
    Dim fs_PhaseDescription() As String
    Dim fs_ProjectStatus() As String 'COMPLETED/NOT COMPLETED IF BILL BY PHASE
    Dim fs_ProjMgr() As String
    Dim fs_Row() As String
    Dim fs_BillSched() As String    'the unique key
    ''' <summary>
    ''' After ReDim the elements are Guid.Empty, not Nothing. For example, ReDim fs_BSDCounter(2)
    ''' gives three elements, indices 0 to 2, each Guid.Empty.
    ''' </summary>
    Dim fs_BSDCounter() As Guid
    ''' <summary>
    ''' Short array elements start at 0 after ReDim, and like the fi_ counters they cannot exceed
    ''' 32,767.
    ''' </summary>
    Dim fi_BSDInclExp() As Short
    Dim fi_BSDInclExtra() As Short
    Dim fs_Memo() As String
    ''' <summary>
    ''' Amounts in these arrays are stored as strings, so any arithmetic on them goes through a
    ''' conversion to a number first.
    ''' </summary>
    Friend fs_ServiceAmt() As String
    Dim fs_ExpAmt() As String
    Friend fs_ServiceTaxAmt() As String
    Dim fs_ExpTaxAmt() As String
    ''' <summary>
    ''' Despite the fs_ prefix, this array holds Booleans, and each element starts False after
    ''' ReDim.
    ''' </summary>
    Dim fs_ProjJointFlag() As Boolean
    Dim fs_InvDate() As String
    Dim fs_CliConID() As String
    ''' <summary>
    ''' This counter is a Short, separate from the arrays beside it. Nothing in the declarations
    ''' ties its value to their lengths.
    ''' </summary>
    Dim fi_BillSchedCount As Short
    Dim fs_BillSchedProjects() As String
    Dim fs_bsRetainer() As String
    Dim fs_BillSchedAmount() As String
    ''' <summary>
    ''' Like fs_BSDCounter, each element of this array is Guid.Empty until assigned.
    ''' </summary>
    Dim fs_BSDCounterReal() As Guid
    Dim fs_BSDNotes() As String
    Dim fs_TotalLabour() As String
    Dim fs_TotalExpense() As String
    Dim fs_ServiceAmtBilledtoDate() As String
    Dim fs_ServiceTaxAmtBilledtoDate() As String
    Dim fs_RetApply() As String
    Dim fs_RetPaid() As String
    Dim fs_RetAvail() As String
    Dim fs_MainServiceTax() As String
    Dim fs_MainExpenseTax() As String
    Friend fs_MainServiceTaxAmt() As String
    Friend fs_MainExpenseTaxAmt() As String
    Dim fs_PercentComplete() As String
    Dim fs_PercentCompleteValueWithoutRounding() As String
    Friend fs_RetainageAmt() As String
    Dim fs_retainageTillDate() As String
    Dim fs_MaxRetainageAmt() As String
    Friend fs_fixedFee() As String
    Dim fs_fixedFeeToDate() As String
    Dim fs_ProjectFixedFee() As String
    Friend fs_ExcludeServiceLineTaxes() As String
    Friend fs_ExcludeExpenseLineTaxes() As String
    Dim fs_ExpensesPartOfContract() As String
    Dim fs_SkipCustomInvoiceUpdate() As String
    Dim fs_RetainagePayAmtToDate() As String
    Friend fs_ExtraTaxAmount() As String
    Dim fs_ExtraTaxAmtBilledToDate() As String
    Friend fs_ExtraExpAmount() As String
    Dim fs_ExtraExpAmountBilledToDate() As String
    Friend fs_ExtraExpTaxAmount() As String
    Dim fs_ExtraExpTaxAmtBilledToDate() As String
    Friend fs_ExtraAmount() As String
    Dim fs_ExtraAmountBilledToDate() As String
    Dim fs_MSTBilledToDate() As String
    Dim fs_METBilledToDate() As String
    Dim fs_ExpTaxAmtBilledToDate() As String
    Dim fs_ExpAmtBilledtoDate() As String
    ''' <summary>
    ''' This is Friend like fs_WUD, so other types in the assembly can read and change it.
    ''' </summary>
    Friend fs_USEDWUD() As String
#End Region

#Region "Projects and Project Arrays for Grouping Invoices"
    ''' <summary>
    ''' These arrays start as Nothing like the project arrays above, and fi_GroupCount is a separate
    ''' Short counter.
    ''' </summary>
    Dim fs_GroupID() As String
    Dim fs_GroupInv() As String
    Dim fi_GroupCount As Short
    Dim fs_GroupCLient() As String
#End Region

#Region "const for printing"
    ''' <summary>
    ''' fi_PrintCount is a Short separate from these arrays.
    ''' </summary>
    Dim fs_PrintInvoiceNum() As String
    Dim fs_PrintContractType() As String
    Dim fi_PrintCount As Short
    ''' <summary>
    ''' Despite the fl prefix, this array holds Guids, and each element starts as Guid.Empty after
    ''' ReDim.
    ''' </summary>
    Dim fl_PrintTransactionID() As Guid
#End Region

    ''' <summary>
    ''' The constructor body is empty. The field initializers above, such as the new DataTable and
    ''' DataSet, still run when it is called, before any page event.
    ''' </summary>
    Public Sub New()
    End Sub

End Class
