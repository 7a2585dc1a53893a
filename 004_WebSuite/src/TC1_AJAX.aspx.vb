' Declares the server controls and per-instance state of a web page class derived from
' System.Web.UI.Page. The shown code holds no logic, only fields that the page's handlers can read
' and set.
#Region "Imports"
Imports System
Imports System.Data
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Web.UI.WebControls
Imports System.Web.UI
Imports Microsoft.VisualBasic
Imports System.Net.Mail
Imports System.Web
Imports System.Web.HttpServerUtility
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Math
Imports CrystalDecisions.Web

#End Region

Partial Public Class TC1_AJAX
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' WithEvents lets event handlers bind to these controls through Handles clauses.
    ''' </summary>
    Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents pnlTB As System.Web.UI.WebControls.Panel
    Protected WithEvents lblRows As System.Web.UI.WebControls.Label
    Protected WithEvents cmdHelp As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkHelp As System.Web.UI.WebControls.LinkButton

    ''' <summary>
    ''' Hidden fields send their Value through the browser and back, so they keep data across
    ''' postbacks when ordinary page fields do not.
    ''' </summary>
    Protected WithEvents txtDecPlaces As System.Web.UI.WebControls.HiddenField
    Protected WithEvents HiddenField1 As System.Web.UI.WebControls.HiddenField

    Protected WithEvents pnlTotal As System.Web.UI.WebControls.Panel
    Protected WithEvents lblBillableHours As System.Web.UI.WebControls.Label
    Protected WithEvents lblNonBillableHours As System.Web.UI.WebControls.Label
    Protected WithEvents lblBillablePercentage As System.Web.UI.WebControls.Label
    Protected WithEvents lblTotHrs As System.Web.UI.WebControls.Label
    Protected WithEvents imgCloseShowTotalPanel As System.Web.UI.WebControls.ImageButton
    Protected WithEvents currentDateString As System.Web.UI.WebControls.HiddenField

    Protected WithEvents CallFromFrmList As System.Web.UI.WebControls.HiddenField
    Protected WithEvents hidSelectedRow As System.Web.UI.WebControls.HiddenField
    Protected WithEvents pnlSummary As System.Web.UI.WebControls.Panel
    Protected WithEvents lblSummary As System.Web.UI.WebControls.Label

    Private designerPlaceholderDeclaration As System.Object

    ''' <summary>
    ''' Each request builds a new page instance, so these tables start empty every time and nothing
    ''' stored in them survives a postback.
    ''' </summary>
    Dim dt As New DataTable
    Dim dt_Emp As New DataTable
    Dim dt_Proj As New DataTable
    Dim dt_Activity As New DataTable
    Dim dt_Vendor As New DataTable
    Dim dt_Emp_Ven As New DataTable
    ''' <summary>
    ''' Unlike the tables above, these two start as Nothing and must be assigned before use.
    ''' </summary>
    Dim fdt_classification As DataTable
    Dim obj_GetDataTable As AJAXEngine.GetDataTables
    ''' <summary>
    ''' All of these flags and counters start at zero or False on each request.
    ''' </summary>
    Dim fi_isOT As Short = 0
    Dim fi_isComp As Short = 0
    Dim IGNORE_OTRatesFor_COMP_VAC_SICK_HOL As Boolean = False
    Dim fb_EvaluateTEBillableOnly As Boolean = False
    Dim fb_ApplyToBHoursOnly As Boolean = False
    Private fbGridFillInProgress As Boolean = False
    Private fbCopyAsIs As Boolean = False
    Private fbAllowNegativeEntry As Boolean = False


    ''' <summary>
    ''' The constructor body is empty, and the field initializers above run before it.
    ''' </summary>
    Public Sub New()
    End Sub

End Class
