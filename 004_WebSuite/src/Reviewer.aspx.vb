' Declares the page's toolbar, label, link and hidden-field controls, along with working fields
' for rows, sorting, dates and a running sum. ASP.NET builds a new page object on every request,
' so the plain fields start empty or zero each time. Only the sort direction is carried across
' postbacks, through view state. The WithEvents controls let Handles clauses bind event handlers
' to them by name.
Option Explicit On
Imports System.Drawing
Imports System.Data
Imports System.Data.SqlClient
Imports CrystalDecisions
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.Shared
Imports CrystalDecisions.Web
Imports System.Drawing.Color


Partial Class Reviewer
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Each field is assigned the markup control with the same ID when the page is built, and
    ''' WithEvents lets methods hook its events with Handles clauses.
    ''' </summary>
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents pnlToolBar As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents lblRows As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lnkHelp As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdPrint As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkPrint As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdSubmit As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkSubmit As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdApprove As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkApprove As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdClose As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkClose As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkFilterEmpVen As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkFilterProj As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents LnkBtnMarkBilled As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents txtOther3 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblCreatedOn As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtCreatedOn As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblLinkFile As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lnkLinkFile As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lblClassification As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtClassification As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblAhoursUnits As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtAhoursUnits As Global.System.Web.UI.WebControls.Label
    ''' <summary>
    ''' Hidden field values are written into the rendered page and posted back with each request, so
    ''' they carry state that the browser can read and return.
    ''' </summary>
    Protected WithEvents HidenFocus As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents HdnChkSecurity_ShowExpnsCostAmunt As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents HdnChkScrity_ShowBillCostRate As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents HdnChkSecurity_HideCostRate As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents HdnTEAcessToOther123 As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents HdnELAcessToOther123 As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents HdnChkScrity_ShowAHours As Global.System.Web.UI.WebControls.HiddenField

    ''' <summary>
    ''' Starts at zero on every request, since it is a plain field.
    ''' </summary>
    Dim fs_MaxRecords As Integer

    ''' <summary>
    ''' A new empty table is made for each page instance, so rows must be loaded again on every
    ''' request before they are read.
    ''' </summary>
    Dim f_DT As New DataTable

    ''' <summary>
    ''' Unlike fb_Toggle, this sort key is a plain field and is empty again on each postback.
    ''' </summary>
    Dim fs_sortField As String = String.Empty
    ''' <summary>
    ''' The sort direction, kept in the page's view state, so each sort flips it only for the
    ''' user's own page.
    ''' </summary>
    Private Property fb_Toggle As Boolean
        Get
            ' A missing key, as on the first visit, reads as False, and AndAlso keeps CBool from
            ' running when the entry is absent.
            Return ViewState("fb_Toggle") IsNot Nothing AndAlso CBool(ViewState("fb_Toggle"))
        End Get
        Set(ByVal value As Boolean)
            ' The stored Boolean is serialized into the page's view state and comes back on the
            ' next postback.
            ViewState("fb_Toggle") = value
        End Set
    End Property

    ''' <summary>
    ''' Held as strings rather than dates, and both reset on each request.
    ''' </summary>
    Dim fs_tempdatefrom As String
    Dim fs_tempdateto As String

    Dim fs_SelectedListAll As String = String.Empty

    ''' <summary>
    ''' Starts at 0 on each request, and Double allows fractional values in the sum.
    ''' </summary>
    Dim sumHrs As Double
    'blnFilter used to track the employee user of vendor user filters used
    Dim blnFilter As Boolean = False

    ''' <summary>
    ''' ASP.NET creates the page through this parameterless constructor.
    ''' </summary>
    Public Sub New()
    End Sub

End Class
