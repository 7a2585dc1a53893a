Imports System.Data.OleDb
Imports System.Security.Cryptography
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared

Partial Public Class ProjectCenter_frmprojCenterTimeExpense
    Inherits System.Web.UI.Page

    '''<summary>
    '''form1 control.
    '''</summary>
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''pnlToolBar control.
    '''</summary>
    Protected WithEvents pnlToolBar As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''lblRows control.
    '''</summary>
    Protected WithEvents lblRows As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lnkHelp control.
    '''</summary>
    Protected WithEvents lnkHelp As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''cmdPrint control.
    '''</summary>
    Protected WithEvents cmdPrint As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''lnkPrint control.
    '''</summary>
    Protected WithEvents lnkPrint As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''cmdSubmit control.
    '''</summary>
    Protected WithEvents cmdSubmit As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''lnkSubmit control.
    '''</summary>
    Protected WithEvents lnkSubmit As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''cmdApprove control.
    '''</summary>
    Protected WithEvents cmdApprove As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''lnkApprove control.
    '''</summary>
    Protected WithEvents lnkApprove As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''cmdClose control.
    '''</summary>
    Protected WithEvents cmdClose As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''lnkClose control.
    '''</summary>
    Protected WithEvents lnkClose As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''lnkFilterEmpVen control.
    '''</summary>
    Protected WithEvents lnkFilterEmpVen As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''lnkFilterProj control.
    '''</summary>
    Protected WithEvents lnkFilterProj As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''chkFilters control.
    '''</summary>
    Protected WithEvents chkFilters As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''LnkBtnMarkBilled control.
    '''</summary>
    Protected WithEvents LnkBtnMarkBilled As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''txtOther2 control.
    '''</summary>
    Protected WithEvents txtOther2 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblOther3 control.
    '''</summary>
    Protected WithEvents lblOther3 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtOther3 control.
    '''</summary>
    Protected WithEvents txtOther3 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblCreatedOn control.
    '''</summary>
    Protected WithEvents lblCreatedOn As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtCreatedOn control.
    '''</summary>
    Protected WithEvents txtCreatedOn As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblLinkFile control.
    '''</summary>
    Protected WithEvents lblLinkFile As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lnkLinkFile control.
    '''</summary>
    Protected WithEvents lnkLinkFile As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''lblClassification control.
    '''</summary>
    Protected WithEvents lblClassification As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtClassification control.
    '''</summary>
    Protected WithEvents txtClassification As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblAhoursUnits control.
    '''</summary>
    Protected WithEvents lblAhoursUnits As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtAhoursUnits control.
    '''</summary>
    Protected WithEvents txtAhoursUnits As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''HidenFocus control.
    '''</summary>
    Protected WithEvents HidenFocus As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''HdnChkSecurity_ShowExpnsCostAmunt control.
    '''</summary>
    Protected WithEvents HdnChkSecurity_ShowExpnsCostAmunt As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''HdnChkScrity_ShowBillCostRate control.
    '''</summary>
    Protected WithEvents HdnChkScrity_ShowBillCostRate As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''HdnChkSecurity_HideCostRate control.
    '''</summary>
    Protected WithEvents HdnChkSecurity_HideCostRate As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''HdnTEAcessToOther123 control.
    '''</summary>
    Protected WithEvents HdnTEAcessToOther123 As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''HdnELAcessToOther123 control.
    '''</summary>
    Protected WithEvents HdnELAcessToOther123 As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''HdnChkScrity_ShowAHours control.
    '''</summary>
    Protected WithEvents HdnChkScrity_ShowAHours As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''hdnTEOtherCustomLabels control.
    '''</summary>
    Protected WithEvents hdnTEOtherCustomLabels As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''hdnELOtherCustomLabels control.
    '''</summary>
    Protected WithEvents hdnELOtherCustomLabels As Global.System.Web.UI.WebControls.HiddenField

    ''' <summary>
    ''' Integer fields default to 0. Nothing is kept between requests, so this is 0 at the start of
    ''' every request until the current one sets it.
    ''' </summary>
    Dim fs_MaxRecords As Integer
    ''' <summary>
    ''' ASP.NET builds a new page object for every request, including postbacks. This table
    ''' therefore starts empty each time and keeps nothing from the previous request unless it is
    ''' filled again during the current one.
    ''' </summary>
    Dim f_DT As DataTable = New DataTable
    ''' <summary>
    ''' This starts as String.Empty on every request. A sort chosen on an earlier request is lost
    ''' unless it is set again during the current one.
    ''' </summary>
    Dim fs_sortField As String = String.Empty
    ''' <summary>
    ''' The sort direction, kept in the page's view state, so each sort flips it only for the
    ''' user's own page.
    ''' </summary>
    Private Property fb_Toggle As Boolean
        Get
            Return ViewState("fb_Toggle") IsNot Nothing AndAlso CBool(ViewState("fb_Toggle"))
        End Get
        Set(ByVal value As Boolean)
            ViewState("fb_Toggle") = value
        End Set
    End Property
    ''' <summary>
    ''' This is left uninitialised, so it holds Nothing rather than String.Empty until assigned.
    ''' Code that reads it before assignment must allow for Nothing.
    ''' </summary>
    Dim fs_tempdatefrom As String
    ''' <summary>
    ''' Like the from-date field above, this holds Nothing, not an empty string, until it is
    ''' assigned in the current request.
    ''' </summary>
    Dim fs_tempdateto As String
    ''' <summary>
    ''' This is initialised to String.Empty, unlike the two date strings above, so it can be used
    ''' without a Nothing check.
    ''' </summary>
    Dim fs_SelectedListAll As String = String.Empty
    ''' <summary>
    ''' These running totals are instance fields. They start at 0 on every request and only
    ''' accumulate within that single request.
    ''' </summary>
    Dim sumHrs As Double
    ''' <summary>
    ''' This is set to False on every new page object, so a filter state from one request never
    ''' carries into the next through this field.
    ''' </summary>
    Dim blnFilter As Boolean = False

    ''' <summary>
    ''' ASP.NET creates the page through this parameterless constructor. Visual Basic runs the
    ''' instance field initializers above at the start of the constructor, before its body. The new
    ''' DataTable and the String.Empty and False defaults are in place before any page event runs.
    ''' </summary>
    Public Sub New()
    End Sub
End Class
