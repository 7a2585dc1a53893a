' Declares the server controls and per-request state of an ASP.NET Web Forms page built around two
' data grids, a toolbar of paired image and link buttons, summary labels and hidden fields. Every
' control field is declared WithEvents, so handler methods can attach to its events with Handles
' clauses. ASP.NET creates a new page instance for each request, so the private fields below start
' over every time. Any value that must survive a postback has to travel in view state or in the
' hidden fields.
Imports System
Imports WebSuite.AJAXEngine
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports WebSuite.DBEngine.Collections

Partial Public Class CollectionInvoices
    Inherits System.Web.UI.Page

    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents pnlTB As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents Label8 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents ddRows As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents lnkHelp As Global.System.Web.UI.WebControls.LinkButton
    ''' <summary>
    ''' Each toolbar action has both an ImageButton and a LinkButton, so the icon and the text can
    ''' raise separate click events for the same command.
    ''' </summary>
    Protected WithEvents cmdPrint As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkPrint As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdRefresh As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkRefresh As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdClose As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkClose As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents Panel4 As Global.System.Web.UI.WebControls.Panel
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
    ''' <summary>
    ''' Filling this DataGrid only shows rows once DataBind is called on it.
    ''' </summary>
    Protected WithEvents gridIR As Global.System.Web.UI.WebControls.DataGrid
    ''' <summary>
    ''' Hidden fields post their values back with the form, so client script and server code can
    ''' both read and write them across round trips.
    ''' </summary>
    Protected WithEvents currentDateString As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents Hdn_viewbyfilter As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents Hdn_postback As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents Hdn_Morefilters As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents HdngridCellInvNum As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents Panel1 As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents lblAvrgHrlyRate As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblFrom2 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblAvgInvValue As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblFrom4 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblDaysToBill As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblFrom6 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblFrom7 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblRetainerBalance As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblFrom10 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblFrom11 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblDaysToPay As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblDaysFrmWrkToPay As Global.System.Web.UI.WebControls.Label
    Protected WithEvents pnlDetails As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents lblCurrentID As Global.System.Web.UI.WebControls.Label
    Protected WithEvents grdPaymentHistory As Global.System.Web.UI.WebControls.DataGrid
    Protected WithEvents Hdn_CheckTemplateChange As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents Hdn_PreviousInvTemplate As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents Hdn_ConvertToPdfFlag As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents Hdn_AllowReadPayment As Global.System.Web.UI.WebControls.HiddenField

    ''' <summary>
    ''' Both flags default to False at the start of each request.
    ''' </summary>
    Private fbIsDraftInvs, fbIsLateFeeInvs As Boolean
    ''' <summary>
    ''' A new empty DataSet is created with every page instance, so nothing it holds carries over to
    ''' the next request.
    ''' </summary>
    Dim dsIR As New DataSet
    ''' <summary>
    ''' Unassigned Integer fields start at 0.
    ''' </summary>
    Dim fi_Rows As Integer
    ''' <summary>
    ''' Starts as Nothing, so any member access on it before a table is assigned throws a
    ''' NullReferenceException.
    ''' </summary>
    Dim dtIR As DataTable = Nothing
    Dim fi_LastRow As Integer
    ''' <summary>
    ''' These file-name fields start as empty strings rather than Nothing, so string operations on
    ''' them need no null check.
    ''' </summary>
    Dim fs_ProjectInvoiceFile As String = "", fs_ProjectStatementFile As String = "", fs_ProjectMIFile As String = ""
    Dim fs_JointInvFile As String = ""
    ''' <summary>
    ''' Declared without New, so the field stays Nothing until an instance is assigned.
    ''' </summary>
    Dim obj_GetDataTable As AJAXEngine.GetDataTables
    ''' <summary>
    ''' The arrays are declared without bounds, so each is Nothing, and reading Length before
    ''' assignment throws.
    ''' </summary>
    Dim getProjectIds() As String, getEmplyeeIds() As String, getClientIds() As String, getInvNums() As String, getPGIds() As String, getCGIds() As String

    ''' <summary>
    ''' ASP.NET builds the page through this parameterless constructor, and the field initializers
    ''' above run as part of it even though the body is empty.
    ''' </summary>
    Public Sub New()

    End Sub

End Class
