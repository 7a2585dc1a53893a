' Holds the server control references and string fields of a report page, and hooks the page's
' Init and Disposed events. On Init, Page_Init calls InitializeComponent, whose body is empty, so
' no set-up beyond the field initialisers happens here. Each instance string starts as
' String.Empty on every request because a new page object serves each one. LastPageNumber is
' Shared, so it outlives any single request.
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Web.Configuration

Partial Public Class Report_View
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' WithEvents lets methods in this class bind to each control's events with Handles clauses.
    ''' </summary>
    Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents Panel3 As System.Web.UI.WebControls.Panel
    Protected WithEvents lnkExport As System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmbExportType As System.Web.UI.WebControls.DropDownList
    Protected WithEvents cmdClose As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkPrint As System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdPrint As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkHelp As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkClose As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkfirst As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnknext As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkprev As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnklnklast As System.Web.UI.WebControls.LinkButton
    Protected WithEvents Label3 As System.Web.UI.WebControls.Label
    Protected WithEvents Label1 As System.Web.UI.WebControls.Label
    Protected WithEvents lblReportIndex As System.Web.UI.WebControls.Label
    Protected WithEvents pnlReportViewer As System.Web.UI.WebControls.Panel
    Protected WithEvents pnlHeaderLeft As System.Web.UI.WebControls.Panel
    Protected WithEvents pnlHeaderRight As System.Web.UI.WebControls.Panel
    Protected WithEvents Panel22 As System.Web.UI.WebControls.Panel
    Protected WithEvents pnlToolBar As System.Web.UI.WebControls.Panel
    Protected WithEvents cmbSort As System.Web.UI.WebControls.DropDownList
    Protected WithEvents btnSortAsc As System.Web.UI.WebControls.ImageButton
    Protected WithEvents btnSortDesc As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lblTotalRecords As System.Web.UI.WebControls.Label
    Protected WithEvents lblSortText As System.Web.UI.WebControls.Label
    Protected WithEvents ListEmail As System.Web.UI.WebControls.ListBox
    Protected WithEvents cmdEmail As System.Web.UI.WebControls.ImageButton
    Protected WithEvents cmdClosepage As System.Web.UI.WebControls.ImageButton
    ''' <summary>
    ''' Shared, so one value serves the whole application domain and is read and overwritten by
    ''' every request and user of this page at once, unlike the instance fields around it.
    ''' </summary>
    Private Shared LastPageNumber As Int32
    Protected WithEvents Panel1 As System.Web.UI.WebControls.Panel
    Protected WithEvents Button1 As System.Web.UI.WebControls.Button
    Protected WithEvents Label2 As System.Web.UI.WebControls.Label

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    Private designerPlaceholderDeclaration As System.Object

    ''' <summary>
    ''' These start empty for each request, so no value carries from one postback to the next unless
    ''' it is stored elsewhere.
    ''' </summary>
    Private Selection_Formula As String = String.Empty
    Private Record_Selection As String = String.Empty
    Private s_RName As String = String.Empty
    Private date1a As String = String.Empty, date1b As String = String.Empty, date2a As String = String.Empty, date2b As String = String.Empty
    Private hash As String = String.Empty

    Public Sub New()
    End Sub

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    ''' <summary>
    ''' Bound to the page's Disposed event through Handles; with an empty body, disposal does
    ''' nothing beyond the base page's own work.
    ''' </summary>
    Protected Sub Page_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
    End Sub

    ''' <summary>
    ''' Runs on Init, before Load, so anything InitializeComponent set up would be in place for the
    ''' later page events.
    ''' </summary>
    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
        'Required by the Web Form Designer
        InitializeComponent()
    End Sub
End Class
