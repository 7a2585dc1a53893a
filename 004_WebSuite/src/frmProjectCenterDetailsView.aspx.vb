' Declares a web page's server controls and per-instance state (data tables, an OLE DB adapter,
' SQL text and flags), with an empty constructor and no logic of its own.
Imports System.Data.OleDb
Partial Public Class ProjectCenter_frmProjectCenterDetailsView
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' WithEvents lets this page's methods attach to these controls' events through Handles
    ''' clauses.
    ''' </summary>
    Protected WithEvents Form1 As Global.System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents lbl_id As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lbl_name As Global.System.Web.UI.WebControls.Label
    Protected WithEvents pnlBottom As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents cmdHelp As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkHelp As Global.System.Web.UI.WebControls.LinkButton
    ''' <summary>
    ''' Hidden field values go to the browser and come back on postback, so they keep data across
    ''' requests that plain page fields lose.
    ''' </summary>
    Protected WithEvents advancedfilters As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdn_memo As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnprojid As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnMore As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents lnkRetainerInvoice1 As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkRetainerInvoice2 As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkRetainerInvoice3 As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents hiddenconfirmRetainerInvoice As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents txtRulesPanelFlag As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents ContractAmountValue As Global.System.Web.UI.WebControls.HiddenField

    ''' <summary>
    ''' ASP.NET builds a new page object for each request, so these tables start empty every time.
    ''' </summary>
    Dim dt As New DataTable
    Dim fs_MaxRecords As Integer
    Private f_dtProject As New DataTable
    Dim dAdapterDest As OleDbDataAdapter

    Dim ls_HierarcyData As String = String.Empty

    Dim FSChildNodes As New ArrayList
    Dim lsSQL As String
    Dim objCustomUIProject As clsCustomFields

    Private fs_isUpdate As Boolean = False
    ''' <summary>
    ''' Both flags start False by language default until set.
    ''' </summary>
    Private fb_HasBudgetNumbers As Boolean
    Private fb_HasContractNumbers As Boolean

    ''' <summary>
    ''' ASP.NET needs a public parameterless constructor to create the page.
    ''' </summary>
    Public Sub New()
    End Sub

End Class
