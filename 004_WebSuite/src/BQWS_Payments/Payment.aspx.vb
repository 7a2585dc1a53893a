#Region "  Imports "
Imports System.Data
Imports System.Data.OleDb
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Imports Microsoft.VisualBasic
Imports System.Web.UI
Imports WebSuite.BQENUMS
#End Region
Namespace BQWS_Payments
Partial Public Class Payment
    Inherits System.Web.UI.Page

#Region "Controls"
    '''<summary>Form1 control.</summary>
    Protected WithEvents Form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>pnlTB control.</summary>
    Protected WithEvents pnlTB As Global.System.Web.UI.WebControls.Panel

    '''<summary>lblRows control.</summary>
    Protected WithEvents lblRows As Global.System.Web.UI.WebControls.Label

    '''<summary>ddRows control.</summary>
    Protected WithEvents ddRows As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>lnkHelp control.</summary>
    Protected WithEvents lnkHelp As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>btnPrint control.</summary>
    Protected WithEvents btnPrint As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>lnkPrint control.</summary>
    Protected WithEvents lnkPrint As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>btnDelete control.</summary>
    Protected WithEvents btnDelete As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>lnkDelete control.</summary>
    Protected WithEvents lnkDelete As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>cmdDeleteAndReenter control.</summary>
    Protected WithEvents cmdDeleteAndReenter As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>lnkDeleteAndReenter control.</summary>
    Protected WithEvents lnkDeleteAndReenter As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>btnCancel control.</summary>
    Protected WithEvents btnCancel As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>lnkCancel control.</summary>
    Protected WithEvents lnkCancel As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>btnSave control.</summary>
    Protected WithEvents btnSave As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>lnkSave control.</summary>
    Protected WithEvents lnkSave As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>btnNew control.</summary>
    Protected WithEvents btnNew As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>lnkNew control.</summary>
    Protected WithEvents lnkNew As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>cmdRefresh control.</summary>
    Protected WithEvents cmdRefresh As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>lnkRefresh control.</summary>
    Protected WithEvents lnkRefresh As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>btnClose control.</summary>
    Protected WithEvents btnClose As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>lnkClose control.</summary>
    Protected WithEvents lnkClose As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>pnlMain control.</summary>
    Protected WithEvents pnlMain As Global.System.Web.UI.WebControls.Panel

    '''<summary>lstbxReference control.</summary>
    Protected WithEvents lstbxReference As Global.System.Web.UI.WebControls.ListBox

    '''<summary>imgbtnPaymentgrid control.</summary>
    Protected WithEvents imgbtnPaymentgrid As Global.System.Web.UI.HtmlControls.HtmlImage

    '''<summary>chkHidePaidInvoices control.</summary>
    Protected WithEvents chkHidePaidInvoices As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>lblReference control.</summary>
    Protected WithEvents lblReference As Global.System.Web.UI.WebControls.Label

    '''<summary>ddViewBy control.</summary>
    Protected WithEvents ddViewBy As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>lblClient_Inv_ID control.</summary>
    Protected WithEvents lblClient_Inv_ID As Global.System.Web.UI.WebControls.Label

    '''<summary>lblProjectID control.</summary>
    Protected WithEvents lblProjectID As Global.System.Web.UI.WebControls.Label

    '''<summary>chkShowActiveClientOnly control.</summary>
    Protected WithEvents chkShowActiveClientOnly As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>chkShowActiveProjectIDonly control.</summary>
    Protected WithEvents chkShowActiveProjectIDonly As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>chkApplyRet control.</summary>
    Protected WithEvents chkApplyRet As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>ddPayMethod control.</summary>
    Protected WithEvents ddPayMethod As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>chkAutoApply control.</summary>
    Protected WithEvents chkAutoApply As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>txtAmount control.</summary>
    Protected WithEvents txtAmount As Global.System.Web.UI.WebControls.TextBox

    '''<summary>lblMemo control.</summary>
    Protected WithEvents lblMemo As Global.System.Web.UI.WebControls.Label

    '''<summary>DatePannel control.</summary>
    Protected WithEvents DatePannel As Global.System.Web.UI.WebControls.Panel

    '''<summary>Payment_DateControl control.</summary>
    Protected WithEvents Payment_DateControl As DateControl

    '''<summary>lblClientRetainerAvailable control.</summary>
    Protected WithEvents lblClientRetainerAvailable As Global.System.Web.UI.WebControls.Label

    '''<summary>lblProjectRetainerAvailable control.</summary>
    Protected WithEvents lblProjectRetainerAvailable As Global.System.Web.UI.WebControls.Label

    '''<summary>txtClientRetainerAvailable control.</summary>
    Protected WithEvents txtClientRetainerAvailable As Global.System.Web.UI.WebControls.TextBox

    '''<summary>txtProjectRetainerAvailable control.</summary>
    Protected WithEvents txtProjectRetainerAvailable As Global.System.Web.UI.WebControls.TextBox

    '''<summary>lblBalance control.</summary>
    Protected WithEvents lblBalance As Global.System.Web.UI.WebControls.Label

    '''<summary>lblUnUsedPayment control.</summary>
    Protected WithEvents lblUnUsedPayment As Global.System.Web.UI.WebControls.Label

    '''<summary>txtBalance control.</summary>
    Protected WithEvents txtBalance As Global.System.Web.UI.WebControls.TextBox

    '''<summary>txtrem control.</summary>
    Protected WithEvents txtrem As Global.System.Web.UI.WebControls.TextBox

    '''<summary>lblprojname control.</summary>
    Protected WithEvents lblprojname As Global.System.Web.UI.WebControls.Label

    '''<summary>lstproject control.</summary>
    Protected WithEvents lstproject As Global.System.Web.UI.WebControls.Image

    '''<summary>lblPreviousPayments control.</summary>
    Protected WithEvents lblPreviousPayments As Global.System.Web.UI.WebControls.Label

    '''<summary>lblPaymethod control.</summary>
    Protected WithEvents lblPaymethod As Global.System.Web.UI.WebControls.Label

    '''<summary>lblAmount control.</summary>
    Protected WithEvents lblAmount As Global.System.Web.UI.WebControls.Label

    '''<summary>txtPreviousPayment control.</summary>
    Protected WithEvents txtPreviousPayment As Global.System.Web.UI.WebControls.TextBox

    '''<summary>txtReference control.</summary>
    Protected WithEvents txtReference As Global.System.Web.UI.WebControls.TextBox

    '''<summary>txtMemo control.</summary>
    Protected WithEvents txtMemo As Global.System.Web.UI.WebControls.TextBox

    '''<summary>txtInv_ClientID control.</summary>
    Protected WithEvents txtInv_ClientID As Global.System.Web.UI.WebControls.TextBox

    '''<summary>txtProjectID control.</summary>
    Protected WithEvents txtProjectID As Global.System.Web.UI.WebControls.TextBox

    '''<summary>DivPrevPaymnt control.</summary>
    Protected WithEvents DivPrevPaymnt As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>gridPreviousPayments control.</summary>
    Protected WithEvents gridPreviousPayments As Global.System.Web.UI.WebControls.DataGrid

    '''<summary>lstclient control.</summary>
    Protected WithEvents lstclient As Global.System.Web.UI.WebControls.Image

    '''<summary>ChkShowVoidPayments control.</summary>
    Protected WithEvents ChkShowVoidPayments As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>lstReporttypes control.</summary>
    Protected WithEvents lstReporttypes As Global.System.Web.UI.WebControls.ListBox

    '''<summary>lstbxmemo control.</summary>
    Protected WithEvents lstbxmemo As Global.System.Web.UI.WebControls.ListBox

    '''<summary>grdApplyPayments control.</summary>
    Protected WithEvents grdApplyPayments As Global.System.Web.UI.WebControls.DataGrid

    '''<summary>lblJsRtn control.</summary>
    Protected WithEvents lblJsRtn As Global.System.Web.UI.WebControls.TextBox

    '''<summary>imgcover control.</summary>
    Protected WithEvents imgcover As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>hdnConfirm control.</summary>
    Protected WithEvents hdnConfirm As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>hdnjson control.</summary>
    Protected WithEvents hdnjson As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>hdnAmountAvailable control.</summary>
    Protected WithEvents hdnAmountAvailable As Global.System.Web.UI.WebControls.HiddenField
#End Region

#Region "Declaration"
    ''' <summary>
    ''' Declaration of Variables
    ''' </summary>
    Protected da_applypayments As OleDb.OleDbDataAdapter
    ''' <summary>
    ''' Adapter for transaction rows, declared next to cb_Transaction. An OleDbCommandBuilder only
    ''' produces insert, update and delete commands for an adapter once it is tied to that adapter.
    ''' Those commands come from the adapter's SelectCommand, and that select must return a primary
    ''' key or unique column, or Update throws when it needs a generated command.
    ''' </summary>
    Protected da_Transaction As OleDb.OleDbDataAdapter
    ''' <summary>
    ''' Holds no builder until one is created. Once tied to da_Transaction, it rebuilds its commands
    ''' from the adapter's current SelectCommand. If that select text changes after commands were
    ''' generated, the builder has to be refreshed before the next Update.
    ''' </summary>
    Protected cb_Transaction As OleDb.OleDbCommandBuilder
    ''' <summary>
    ''' Left as Nothing by this declaration and by the empty constructor, so any member reached
    ''' through it needs an instance assigned first in the same request. Protected access lets the
    ''' markup-derived page class and inline code in the page see it.
    ''' </summary>
    Protected Obj_BL_Payment As BL_Payments
    ''' <summary>
    ''' Boolean flag that starts as False on every request, because the initializer runs with each
    ''' new page instance. A True set during one postback is therefore gone on the next unless it is
    ''' saved in view state, session or a hidden field.
    ''' </summary>
    Protected obj_PM As Boolean = False
    ''' <summary>
    ''' Boolean flag with the same per-request lifetime as obj_PM: False at the start of every
    ''' request, whatever an earlier postback set it to.
    ''' </summary>
    Protected obj_PreviousPayment As Boolean = False
    ''' <summary>
    ''' Like Obj_BL_Payment, this is Nothing until assigned, and it is not shared between requests
    ''' or users because each request builds its own page object.
    ''' </summary>
    Protected Obj_DL_Payment As DL_Payments
    ''' <summary>
    ''' Declared with Dim at class level, so it is Private to Payment and starts at 0 on every
    ''' request. As a Short, it holds values from -32768 to 32767, and assigning a larger Integer
    ''' throws an OverflowException.
    ''' </summary>
    Dim liStatusProj As Short
    ''' <summary>
    ''' Private String that starts as Nothing, not as an empty string, on each request. VB's =
    ''' comparison treats Nothing and an empty string as equal, but calling a String method on it
    ''' directly, such as .Trim, throws a NullReferenceException.
    ''' </summary>
    Dim lstrShowActiveCli As String
    ''' <summary>
    ''' A single Dim declares both tables as DataTable, and each is Nothing until a table is
    ''' assigned. Because they are fields of the page instance, a table loaded in one request is not
    ''' there on the next postback unless it is stored somewhere that outlives the request.
    ''' </summary>
    Dim fdt_TransactionTable, fdt_PaymentTable As DataTable
    ''' <summary>
    ''' Private Object field that starts as Nothing. Nothing in the code shown here reads or writes
    ''' it.
    ''' </summary>
    Private designerPlaceholderDeclaration As System.Object
#End Region

    ''' <summary>
    ''' Parameterless constructor with an empty body. ASP.NET builds the page by creating a class
    ''' from the markup that derives from Payment, and that class calls this constructor. VB runs
    ''' the field initializers, such as obj_PM = False and obj_PreviousPayment = False, after the
    ''' base Page constructor and before this body. Controls and the OleDb, BL_Payments and
    ''' DL_Payments fields are still Nothing at this point, so code added here must not touch them.
    ''' </summary>
    Public Sub New()
    End Sub

End Class
End Namespace
