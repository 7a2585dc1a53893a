' Declares the state and server controls of the Budget page but contains no page logic of its own.
' Class-level fields hold a SQL string, OleDb command and reader, table, row and column objects,
' and three running totals, so any methods of the class can share them within one request. Most of
' the class is WithEvents control fields, which the page framework fills from the markup by
' matching control IDs. The constructor is empty.
Imports System.Data.OleDb
Imports System.Web.UI

Partial Public Class Budget
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Typed by the project's clsCustomFields class. It stays Nothing until some code assigns it.
    ''' </summary>
    Dim objCustomUIBudget As clsCustomFields
    Private designerPlaceholderDeclaration As System.Object

    ''' <summary>
    ''' These data-access fields are shared by every method of one page instance. ASP.NET builds a
    ''' new instance for each request, so none of these values survive a postback.
    ''' </summary>
    Dim sSql As String
    Dim dt As DataTable
    Dim dr As DataRow
    ''' <summary>
    ''' The command and the reader are reused across calls. An open reader must be closed before the
    ''' same connection can run another command.
    ''' </summary>
    Dim cmd As System.Data.OleDb.OleDbCommand
    Dim dreader As System.Data.OleDb.OleDbDataReader
    ''' <summary>
    ''' All three totals start at 0 on each request. Each must be reset before it is summed again
    ''' within the same request, or the new sum adds to the old one.
    ''' </summary>
    Dim totalExp, totalLab, totalMisc As Double
    Dim dc As DataColumn
    ''' <summary>
    ''' Starts as an empty string rather than Nothing, so string calls on it cannot raise a null
    ''' reference before it is assigned.
    ''' </summary>
    Dim strLastUpdated As String = ""

    ''' <summary>
    ''' WithEvents lets handlers attach to these controls through Handles clauses. Each field name
    ''' must match a server control ID in the markup, otherwise the field stays Nothing and any
    ''' handler bound to it never runs.
    ''' </summary>
    Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents pnlBottom As System.Web.UI.WebControls.Panel
    ''' <summary>
    ''' The main toolbar gives each action both an ImageButton and a LinkButton. The two usually
    ''' share one handler, so both must be changed together.
    ''' </summary>
    Protected WithEvents toolbar As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents cmdHelp As System.Web.UI.HtmlControls.HtmlImage
    Protected WithEvents lnkHelp As System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdPrint As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkPrint As System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdAttachFiles As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkAttachFiles As System.Web.UI.WebControls.LinkButton
    Protected WithEvents imgaddAct As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkAddNewAct As System.Web.UI.WebControls.LinkButton
    Protected WithEvents imgaddExp As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkAddNewExp As System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdEstimate As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkCreateEst As System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdDeleteBudget As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkDeleteBudget As System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdNew As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkNew As System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdClose As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkClose As System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdDelete As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkDelete As System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdInvoice As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkInvoice As System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdAssign As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkAssign As System.Web.UI.WebControls.LinkButton
    ''' <summary>
    ''' The main panel holds the budget header: ID, status, creator, description and the two period
    ''' dropdowns.
    ''' </summary>
    Protected WithEvents pnlMain As System.Web.UI.WebControls.Panel
    Protected WithEvents lblBudgetID As System.Web.UI.WebControls.Label
    Protected WithEvents ddBudgetId As System.Web.UI.WebControls.DropDownList
    Protected WithEvents Label11 As System.Web.UI.WebControls.Label
    Protected WithEvents ddStatus As System.Web.UI.WebControls.DropDownList
    Protected WithEvents Label8 As System.Web.UI.WebControls.Label
    Protected WithEvents txtCreatedby As System.Web.UI.WebControls.TextBox
    ''' <summary>
    ''' Declared as a plain Image and not a list, so it raises no server events of its own.
    ''' </summary>
    Protected WithEvents lstEmp As System.Web.UI.WebControls.Image
    Protected WithEvents Label10 As System.Web.UI.WebControls.Label
    Protected WithEvents txtBudgetDesc As System.Web.UI.WebControls.TextBox
    Protected WithEvents Label9 As System.Web.UI.WebControls.Label
    Protected WithEvents ddSFS As System.Web.UI.WebControls.DropDownList
    Protected WithEvents Label12 As System.Web.UI.WebControls.Label
    Protected WithEvents ddEFS As System.Web.UI.WebControls.DropDownList
    Protected WithEvents chkShowVendors As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkApprove As System.Web.UI.WebControls.CheckBox
    Protected WithEvents lnkbtnshowEst As System.Web.UI.WebControls.LinkButton
    Protected WithEvents ChkApprovedOnly As System.Web.UI.WebControls.CheckBox
    ''' <summary>
    ''' The summary panel shows the labour, expense, miscellaneous and overall totals in text boxes.
    ''' </summary>
    Protected WithEvents pnlTotalSummary As System.Web.UI.WebControls.Panel
    Protected WithEvents Label1 As System.Web.UI.WebControls.Label
    Protected WithEvents txtLabTotal As System.Web.UI.WebControls.TextBox
    Protected WithEvents Label2 As System.Web.UI.WebControls.Label
    Protected WithEvents txtExpTotal As System.Web.UI.WebControls.TextBox
    Protected WithEvents Label3 As System.Web.UI.WebControls.Label
    Protected WithEvents txtMiscAmt As System.Web.UI.WebControls.TextBox
    Protected WithEvents Label4 As System.Web.UI.WebControls.Label
    Protected WithEvents txtTotal As System.Web.UI.WebControls.TextBox
    Protected WithEvents chkGetRatesFromActivity As System.Web.UI.WebControls.CheckBox
    Protected WithEvents Panel1 As System.Web.UI.WebControls.Panel
    Protected WithEvents pnlExpense As System.Web.UI.WebControls.Panel
    Protected WithEvents btnExpense As System.Web.UI.WebControls.LinkButton
    Protected WithEvents pnlService As System.Web.UI.WebControls.Panel
    Protected WithEvents btnService As System.Web.UI.WebControls.LinkButton
    ''' <summary>
    ''' The service and expense grids are DataGrid controls. Any paging, editing or item events on
    ''' them are handled in this class.
    ''' </summary>
    Protected WithEvents gridService As System.Web.UI.WebControls.DataGrid
    Protected WithEvents GridExpense As System.Web.UI.WebControls.DataGrid
    ''' <summary>
    ''' A second toolbar with Cancel, Update and Save, separate from the main toolbar's controls.
    ''' </summary>
    Protected WithEvents pnlToolBarNewEdit As System.Web.UI.WebControls.Panel
    Protected WithEvents cmdHelpPnlEdit As System.Web.UI.HtmlControls.HtmlImage
    Protected WithEvents lnkHelpPnlEdit As System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdPrintPnlEdit As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkPrintPnlEdit As System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdCancel As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkCancel As System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdUpdate As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkUpdate As System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdSave As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkSave As System.Web.UI.WebControls.LinkButton
    Protected WithEvents imgaddExpPnlEdit As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkAddNewExpPnlEdit As System.Web.UI.WebControls.LinkButton
    Protected WithEvents imgaddActPnlEdit As System.Web.UI.WebControls.ImageButton

    ''' <summary>
    ''' The empty constructor only runs the base Page constructor. Controls are not yet assigned at
    ''' this point, so code placed here must not touch them.
    ''' </summary>
    Public Sub New()
    End Sub

End Class
