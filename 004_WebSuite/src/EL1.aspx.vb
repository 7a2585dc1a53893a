' Holds the server-side state of a web form page: the controls it exposes for totals, unit counts,
' row choice, filters and print links, plus DataTables and a data helper. Implementing
' ICallbackEventHandler lets browser script call the page without a full postback, and ASP.NET
' then calls RaiseCallbackEvent before GetCallbackResult in the same request.
Imports System.Data.SqlClient
Imports Jayrock.Json
Imports System.Web.Script.Serialization
Partial Public Class EL1
    Inherits System.Web.UI.Page
    Implements System.Web.UI.ICallbackEventHandler

    ''' <summary>
    ''' ASP.NET binds protected fields whose names match control IDs in the markup, and WithEvents
    ''' lets methods attach to their events with Handles clauses.
    ''' </summary>
    Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents pnlTB As System.Web.UI.WebControls.Panel
    Protected WithEvents lblRows As System.Web.UI.WebControls.Label
    Protected WithEvents ddRows As System.Web.UI.WebControls.DropDownList
    Protected WithEvents cmdHelp As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkHelp As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lblBillableUnits As System.Web.UI.WebControls.Label
    Protected WithEvents lblCaptionNonBillableUnits As System.Web.UI.WebControls.Label
    Protected WithEvents lblNonBillableUnits As System.Web.UI.WebControls.Label
    Protected WithEvents lblCaptionTotalCostAmount As System.Web.UI.WebControls.Label
    Protected WithEvents lblTotalCostAmt As System.Web.UI.WebControls.Label
    Protected WithEvents lblCaptionTotalUnits As System.Web.UI.WebControls.Label
    Protected WithEvents lblTotalUnits As System.Web.UI.WebControls.Label
    Protected WithEvents lblCaptionTotalBillableAmt As System.Web.UI.WebControls.Label
    Protected WithEvents lblTotalBillableAmt As System.Web.UI.WebControls.Label
    Protected WithEvents lblCaptionTotalNonBillableAmt As System.Web.UI.WebControls.Label
    Protected WithEvents lblTotalNonBillableAmt As System.Web.UI.WebControls.Label
    Protected WithEvents chkFilters As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkShowTotals As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkShowControlUnits As System.Web.UI.WebControls.CheckBox
    Protected WithEvents pnlSummary As System.Web.UI.WebControls.Panel
    Protected WithEvents lblSummary As System.Web.UI.WebControls.Label
    Protected WithEvents lnkPrintEL1 As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkPrintEL2 As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkPrintEL3 As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkPrintEL4 As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkPrintEL5 As System.Web.UI.WebControls.LinkButton
    ''' <summary>
    ''' A hidden field's value goes back to the server on each postback and can also be set by
    ''' client script.
    ''' </summary>
    Protected WithEvents hdnIsLocked As System.Web.UI.WebControls.HiddenField
#Region "Code added for Custom fields"
    Private objCustomUIExpenseLog As clsCustomFields
#End Region
#Region " Web Form Designer Generated Code "

    Private designerPlaceholderDeclaration As System.Object

#End Region

    ''' <summary>
    ''' Dim at class level makes this field Private, and unlike the tables below it starts as
    ''' Nothing, so it must be assigned before use.
    ''' </summary>
    Dim fdt_classification As DataTable
    ''' <summary>
    ''' A Page object is built anew for each request, so these tables start empty every time and
    ''' keep nothing across postbacks on their own.
    ''' </summary>
    Private dt As New DataTable
    Dim fi_isOT As Int16 = 0, fi_isComp As Int16 = 0
    Private dt_Emp As New DataTable
    Private dt_Proj As New DataTable
    Private dt_Expense As New DataTable
    Private dt_vendor As New DataTable
    Private dt_emp_ven As New DataTable

    ''' <summary>
    ''' Declared without New, so it is Nothing until assigned.
    ''' </summary>
    Private obj_GetDataTable As WebSuite.AJAXEngine.GetDataTables
    Private fs_callBackResponse As String


End Class
