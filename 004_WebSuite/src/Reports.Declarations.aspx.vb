' Holds the Reports page's server-control fields and the state it keeps across postbacks. The
' controls are report-area links, from/to date pickers, criteria rows and help/find/close links,
' and their handlers live in the other parts of this partial class. Page_Init runs before
' Page_Load and any click handler. It takes the report-name table from Session, creating it on the
' first request of a session, so a list filled on one request can be looked up on the next. The
' connection field is made with each page instance.
Imports System.Data.OleDb

Partial Public Class Reports
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Each WithEvents field must carry the same ID as its control in the page markup for ASP.NET
    ''' to bind it. WithEvents also lets methods in the other parts of the class attach to its
    ''' events with Handles clauses.
    ''' </summary>
    Protected WithEvents Form1 As Global.System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents lblwarning As Global.System.Web.UI.WebControls.Label
    Protected WithEvents Panel1 As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents cmdViewReports As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkHelp As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkFind As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkClose As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdClose As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents Label1 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents Panel2 As Global.System.Web.UI.WebControls.Panel
    ''' <summary>
    ''' Nine links, one per report area. Per the Page_Init comment, a click can fill a second area's
    ''' list on the same postback that Page_Load filled one.
    ''' </summary>
    Protected WithEvents LinkButtonAging As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents LinkButtonActivity As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents LinkButtonExpense As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents LinkButtonEmp As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents LinkButtonProject As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents LinkButtonClient As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents LinkButtonPayments As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents LinkButtonCompany As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents LinkButtonBilling As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents pnlBody As Global.System.Web.UI.WebControls.Panel
    ''' <summary>
    ''' Two full from/to date sets of year, month and day lists, one set with suffix 1 and one
    ''' without. Each set is paired with its own From/To labels and its prev-day, today and next-day
    ''' links.
    ''' </summary>
    Protected WithEvents ddToYear1 As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents ddToDay1 As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents ddToMonth1 As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents ddFromYear1 As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents ddFromDay1 As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents ddFromMonth1 As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents ddToYear As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents ddToDay As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents ddToMonth As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents LabelTo3 As Global.System.Web.UI.WebControls.Label
    ''' <summary>
    ''' Radio buttons come in a/b pairs per criteria row, matching the a/b suffixes on the txt,
    ''' lnkList and cboOther controls.
    ''' </summary>
    Protected WithEvents optother3b As Global.System.Web.UI.WebControls.RadioButton
    Protected WithEvents optOther3a As Global.System.Web.UI.WebControls.RadioButton
    Protected WithEvents LabelTo2 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents optother2b As Global.System.Web.UI.WebControls.RadioButton
    Protected WithEvents optOther2a As Global.System.Web.UI.WebControls.RadioButton
    Protected WithEvents LabelTo1 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents optother1b As Global.System.Web.UI.WebControls.RadioButton
    Protected WithEvents lblother As Global.System.Web.UI.WebControls.Label
    Protected WithEvents optOther1a As Global.System.Web.UI.WebControls.RadioButton
    Protected WithEvents lbldate As Global.System.Web.UI.WebControls.Label
    Protected WithEvents Date2b As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents LabelTo5 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents Date2a As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents optdate2b As Global.System.Web.UI.WebControls.RadioButton
    Protected WithEvents optDate2a As Global.System.Web.UI.WebControls.RadioButton
    Protected WithEvents LabelTo4 As Global.System.Web.UI.WebControls.Label
    ''' <summary>
    ''' Each txt box has an lnkList link with the same row and a/b suffix.
    ''' </summary>
    Protected WithEvents txt1b As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lnkList1b As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents txt2a As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txt2b As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txt1a As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txt3a As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txt3b As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lnkList1a As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkList2a As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkList2b As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkList3a As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkList3b As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents ToLabel2 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents FromLabel2 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents ToLabel1 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lnkToNextDay1 As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkToToday1 As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkToPrevDay1 As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkFromNextDay1 As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkFromToday1 As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkFromPrevDay1 As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkToNextDay As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkToToday As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkToPrevDay As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkFromNextDay As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkFromToday As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkFromPrevDay As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents ddFromYear As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents ddFromDay As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents ddFromMonth As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents FromLabel1 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents Label11 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents Label9 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents Label7 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents Label5 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents cboOther3b As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents cboOther3a As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents cboOther2b As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents cboOther2a As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents cboOther1b As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents cboOther1a As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents Label3 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents LnkHowDoI As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents Label4 As Global.System.Web.UI.WebControls.Label

    ''' <summary>
    ''' ASP.NET builds a new page instance for each request, so this resets to 0 on every postback.
    ''' It is not restored from Session the way the name table is.
    ''' </summary>
    Dim ArrayElement As Integer = 0
    ''' <summary>
    ''' Declared without bounds, so it stays Nothing until Page_Init assigns it from Session. Any
    ''' use before Init would fail.
    ''' </summary>
    Dim ReportActualNameArray(,) As String

    ''' <summary>
    ''' The name table a list choice is looked up in on the next postback, so it is kept in Session
    ''' (see ArrayElement). Rows: the longest area list (20 reports) twice, since a postback can fill
    ''' one area in Page_Load and another in a link's click.
    ''' </summary>
    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
        ' New String(39, 2) gives indices 0 to 39 by 0 to 2, which is 40 rows of 3 columns. The 40
        ' rows fit two 20-report areas. The check means only the first request in a session
        ' creates the table. Later requests reuse it.
        If Session("ReportActualNameArray") Is Nothing Then Session("ReportActualNameArray") = New String(39, 2) {}
        ' The field points at the array object Session returns. Session yields Object, so this
        ' assignment compiles only with Option Strict Off.
        ReportActualNameArray = Session("ReportActualNameArray")
    End Sub
    Private designerPlaceholderDeclaration As System.Object
    ''' <summary>
    ''' Made with no connection string, so ConnectionString must be set before Open, which otherwise
    ''' throws InvalidOperationException.
    ''' </summary>
    Dim con As New OleDbConnection

    ''' <summary>
    ''' ASP.NET creates the page through this parameterless constructor. The field initializers,
    ''' such as ArrayElement and con, run before its empty body.
    ''' </summary>
    Public Sub New()
    End Sub

End Class
