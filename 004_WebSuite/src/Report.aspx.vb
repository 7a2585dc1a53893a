' Declares the ASP.NET page class MoreReports: a parameterless constructor, a few per-instance
' fields, and protected WithEvents fields for the server controls in its markup. It imports the
' web, Crystal Reports, resource, math and SqlClient namespaces. ASP.NET creates a new page
' instance for every request, so the fields restart from their initializers each time. Only posted
' values, control state and view state carry data across postbacks.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared

Imports System.Resources
Imports System.Math
Imports System.Web.HttpContext
Imports System.Web.UI.WebControls.WebControl
Imports System.Web.UI.Page
Imports System.Data.SqlClient

Partial Public Class MoreReports
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Page instances are created through a parameterless constructor. This one adds nothing beyond
    ''' the implicit call to the Page base constructor, after which the field initializers below
    ''' run.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Holds an empty string for each new request until something assigns it during that request.
    ''' </summary>
    Dim gs_ReportDir As String = ""

    ''' <summary>
    ''' A new DataSet with no tables is created for each page instance, so indexing Tables(0) before
    ''' a table is added or loaded throws.
    ''' </summary>
    Dim ds_Filters As New DataSet()

    ''' <summary>
    ''' Both flags start as False on every request, so a True value set during one postback does not
    ''' survive into the next unless it is stored elsewhere.
    ''' </summary>
    Dim fb_ReportNotInDB As Boolean = False
    Dim fb_saveFilterSettings As Boolean = False

    ''' <summary>
    ''' Protected so the page class generated from the markup can reach it. ASP.NET links each field
    ''' to the markup control with the same ID, and WithEvents lets handlers attach through Handles
    ''' clauses.
    ''' </summary>
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm
    ''' <summary>
    ''' Hidden fields render as hidden inputs, so client script can change their values and the
    ''' server reads the posted value back on each postback.
    ''' </summary>
    Protected WithEvents postback As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents morefilters As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents groupfilters As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents customquery As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents otherFilters As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents dateFilters As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents SimilarReports As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents FiltersState As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents HiddenFind As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnBQOnlineCustomReportPath As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents Panel3 As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents txtFind As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lnkHelp As Global.System.Web.UI.WebControls.LinkButton
    ''' <summary>
    ''' Commands appear as ImageButton and LinkButton pairs, and each button raises its own Click
    ''' event.
    ''' </summary>
    Protected WithEvents cmdDelete As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkDelete As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdFavorite As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkFavorite As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents ImgAdd As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkAdd As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdMemorize As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkMemorize As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdSaveAs As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkSaveAs As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdSave As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkSave As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdViewReports As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkViewReport As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdClose As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkClose As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdClear As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkClear As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdClearAll As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkClearAll As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdAddReports As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkAddreports As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents VScrollPos As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents HScrollPos As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents DivleftTree As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents Panel2 As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents pnlStandardTab As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents pnlMemorizedTab As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents pnlFavoritesTab As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents divLegacyView As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents chkLegacyView As Global.System.Web.UI.WebControls.CheckBox
    ''' <summary>
    ''' Three TreeView controls follow the three tab panels declared above.
    ''' </summary>
    Protected WithEvents tv As Global.System.Web.UI.WebControls.TreeView
    Protected WithEvents tvMemorized As Global.System.Web.UI.WebControls.TreeView
    Protected WithEvents tvFavorites As Global.System.Web.UI.WebControls.TreeView
    Protected WithEvents DivRightPanel As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents Panelmorereports As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents Label12 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblReportName As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblBQOnline_reportName As Global.System.Web.UI.WebControls.Label
    Protected WithEvents divFilters As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents Label1 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents LabelNot1 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents Label2 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents Label3 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents chk1 As Global.System.Web.UI.WebControls.CheckBox
    ''' <summary>
    ''' A RadioButton raises CheckedChanged on postback only when its checked state actually
    ''' changes.
    ''' </summary>
    Protected WithEvents opt1a As Global.System.Web.UI.WebControls.RadioButton
    Protected WithEvents opt1o As Global.System.Web.UI.WebControls.RadioButton
    Protected WithEvents chkNOT1 As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents lblDateFrom As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblDateTo As Global.System.Web.UI.WebControls.Label
    ''' <summary>
    ''' The date is split across separate month, day and year DropDownList controls, so a date read
    ''' from them has to be assembled from three selected values.
    ''' </summary>
    Protected WithEvents ddFromMonth1 As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents ddFromDay1 As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents ddFromYear1 As Global.System.Web.UI.WebControls.DropDownList
    ''' <summary>
    ''' HtmlImage is a server-side img element, so its Src can be set from code before the page
    ''' renders.
    ''' </summary>
    Protected WithEvents Img1 As Global.System.Web.UI.HtmlControls.HtmlImage
End Class
