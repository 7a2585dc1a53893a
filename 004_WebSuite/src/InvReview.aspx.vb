' Declares the server controls and per-request fields of an ASP.NET page class that inherits
' System.Web.UI.Page. Each control field is Protected WithEvents, so the page framework assigns it
' the markup control with the matching ID, and handlers in this class can attach to its events
' with a Handles clause. Most commands come as an ImageButton and LinkButton pair, and the filter
' inputs mix check boxes, text boxes and list boxes. The fields under Variables start as empty
' strings, zero or Nothing on every request, because a new page instance is built for each
' request.
Imports System.Drawing.Printing
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Net.Mail
Imports System.Web.UI
Imports System.Drawing

Imports System.Web.Script.Serialization
Imports System.Web.Services
Imports System.Web.Configuration
Imports WebSuite.Billing

Imports System.Data.Sql

Partial Public Class InvReview
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Protected access lets the class generated from the page markup, which inherits from this
    ''' class, set these fields. Each name must match a control ID in the markup exactly, or the
    ''' field stays Nothing and any use of it throws NullReferenceException.
    ''' </summary>
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents pnlTB As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents Label8 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents ddRows As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents lnkHelp As Global.System.Web.UI.WebControls.LinkButton
    ''' <summary>
    ''' Because both members of a pair are WithEvents, one handler can list both in its Handles
    ''' clause (for example Handles cmdPrint.Click, lnkPrint.Click), so the icon and the text behave
    ''' the same. Renaming either control ID means updating that clause too.
    ''' </summary>
    Protected WithEvents cmdPrint As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkPrint As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdEmail As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkEmail As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdUpdateInvNo As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkUpdateInvNo As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdRefresh As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkRefresh As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdClose As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkClose As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdMemo As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkMemo As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdMarkPrinted As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkMarkPrinted As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkClientFilters As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkProjFilter As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkColChooser As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkWorkFlow As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents LinkInvoiceDetails As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents ImgBtnChangeInvoice As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents LnkBtnChangeInvoice As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdSubmit As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkSubmit As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdApprove As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkApprove As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdReverse As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkReverse As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdMemorize As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkMemorize As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdClient As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkClient As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdClientManager As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkClientManager As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdProjectManager As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkProjectManager As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdSWPreview As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkSWPreview As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdOther As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkOther As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdLinkFile As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkAttachFiles As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdSelectExisting As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkSelectExisting As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lblCompany As Global.System.Web.UI.WebControls.Label
    ''' <summary>
    ''' HtmlGenericControl is used for server-side HTML elements that have no dedicated control
    ''' class. Code can toggle its Visible property or edit its Attributes, but it raises no click
    ''' events.
    ''' </summary>
    Protected WithEvents Div_viewbyid As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents pnlMain As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents Panel3 As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents lnkCalLateFee As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lblLateFeeUpTo As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtLateFeeDate As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents chkLateFee As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkUseBalance As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents lblViewBy As Global.System.Web.UI.WebControls.Label
    Protected WithEvents chkInv As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents txtInvNo As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lbInvNo As Global.System.Web.UI.WebControls.ListBox
    Protected WithEvents Label1 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents chkProj As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents txtProj As Global.System.Web.UI.WebControls.TextBox
    ''' <summary>
    ''' lstproj is a WebControls.Image, not a ListBox or ImageButton. It renders only an img element
    ''' and has no Click event, so any click on it must be handled on the client side.
    ''' </summary>
    Protected WithEvents lstproj As Global.System.Web.UI.WebControls.Image
    Protected WithEvents lstMatch As Global.System.Web.UI.WebControls.ListBox
    Protected WithEvents Label2 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents chkClient As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents txtClient As Global.System.Web.UI.WebControls.TextBox
    ''' <summary>
    ''' Like lstproj, lstclient is a plain Image with no server-side events.
    ''' </summary>
    Protected WithEvents lstclient As Global.System.Web.UI.WebControls.Image
    Protected WithEvents lbClient As Global.System.Web.UI.WebControls.ListBox
    Protected WithEvents pnlStatus As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents chkISO As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkISC As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkPrinted As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkUnprinted As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkDraftInv As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkShowLateFeeInv As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkShowVoidInvoices As Global.System.Web.UI.WebControls.CheckBox
    ''' <summary>
    ''' ListBox selections are posted back and restored from view state on each request. Their
    ''' Items, however, exist only if the markup declares them or code fills them.
    ''' </summary>
    Protected WithEvents lbPM As Global.System.Web.UI.WebControls.ListBox
    Protected WithEvents lbPG As Global.System.Web.UI.WebControls.ListBox
    Protected WithEvents lbCG As Global.System.Web.UI.WebControls.ListBox
    Protected WithEvents pnlMore As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents Label3 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtPM As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents chkPG As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents Label4 As Global.System.Web.UI.WebControls.Label
    ''' <summary>
    ''' txtPG is the last control field. Any control added to the markup needs a matching field here
    ''' before the code can reach it.
    ''' </summary>
    Protected WithEvents txtPG As Global.System.Web.UI.WebControls.TextBox

#Region "Variables"

    ''' <summary>
    ''' A class-level Dim is Private, so fi_Rows cannot be seen outside this class. It is 0 on each
    ''' new request until code assigns it.
    ''' </summary>
    Dim fi_Rows As Integer
    ''' <summary>
    ''' These file-name fields are set at declaration. Any value assigned during one postback is
    ''' lost by the next unless it is also stored in view state or session.
    ''' </summary>
    Private fs_ProjectInvoiceFile As String = ""
    Private fs_ProjectStatementFile As String = ""
    Private fs_ProjectMIFile As String = ""
    Private fs_JointInvFile As String = ""
    ''' <summary>
    ''' obj_GetDataTable is Nothing until it is created or assigned. It must be set before first use
    ''' in every request, since a page instance is never reused.
    ''' </summary>
    Dim obj_GetDataTable As AJAXEngine.GetDataTables
    ''' <summary>
    ''' These ID arrays are Nothing until assigned, not zero-length. Reading Length or looping over
    ''' one before assignment throws NullReferenceException, so callers must check for Nothing
    ''' first.
    ''' </summary>
    Dim getProjectIds As String()
    Dim getEmplyeeIds As String()
    Dim getClientIds As String()
    Dim getInvNums As String()
    Dim getPGIds As String()
    Dim getCGIds As String()
    ''' <summary>
    ''' The seven REPORTS_ fields are writable instance fields, not constants, so they can be given
    ''' values at run time. Each starts as String.Empty on every request.
    ''' </summary>
    Private REPORTS_FIXEDINV As String = String.Empty
    Private REPORTS_HOURLYINV As String = String.Empty
    Private REPORTS_HNTEINV As String = String.Empty
    Private REPORTS_MARKETINGINV As String = String.Empty
    Private REPORTS_OVERHEADINV As String = String.Empty
    Private REPORTS_PERCENTAGEINV As String = String.Empty
    Private REPORTS_COSTPLUSINV As String = String.Empty
#End Region

End Class
