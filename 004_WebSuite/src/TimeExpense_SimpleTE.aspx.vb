' Declares one part of an ASP.NET page class: its toolbar, option and selection controls, plus
' private fields for grid data and for save tracking. WithEvents lets Handles clauses bind event
' handlers to these controls, and the fields keep their state only for a single request.
Imports System.Globalization
Imports System.Web
Imports System.Web.UI
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Data.SqlClient
Imports System
Imports System.Data
Imports System.Web.UI.WebControls

Partial Public Class TimeExpense_SimpleTE
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Most toolbar actions come as an image button paired with a link button.
    ''' </summary>
    Protected WithEvents form1 As System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents txtMsg As System.Web.UI.WebControls.TextBox
    Protected WithEvents pnlTB As System.Web.UI.WebControls.Panel
    Protected WithEvents cmdHelp As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkHelp As System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdAttachFiles As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkAttachFiles As System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdWorkFlow As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkWorkFlow As System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdCopy As System.Web.UI.WebControls.ImageButton
    Protected WithEvents LnkCopy As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkPrint As System.Web.UI.WebControls.LinkButton
    Protected WithEvents chkMemoOnJournal As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkMatchByName As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkShowMemo As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkSTCMoreOptions As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkMemoOnInvoice As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkShowControlHours As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkShowWeekends As System.Web.UI.WebControls.CheckBox
    Protected WithEvents lnkClearBlankRows As System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdSubmit As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkSubmit As System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdNew As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkNew As System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdSave As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkSave As System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdClose As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkClose As System.Web.UI.WebControls.LinkButton
    Protected WithEvents pnlSelection As System.Web.UI.WebControls.Panel
    Protected WithEvents lblViewBy As System.Web.UI.WebControls.Label

    ' Grid filling Fields    
    Private f_dtNew As New DataTable
    ''' <summary>
    ''' It is declared without New, so it stays Nothing until something assigns it, and any use
    ''' before that throws a NullReferenceException.
    ''' </summary>
    Private obj_GetDataTable As WebSuite.AJAXEngine.GetDataTables
    ''' <summary>
    ''' A Dim at class level is a private field, and this one starts as False.
    ''' </summary>
    Dim IGNORE_OTRatesFor_COMP_VAC_SICK_HOL As Boolean = False

    'when saving is done, we need to update PM and Acct with inserted timekeys after saveing is started.
    Private fs_InsertedGUIDArray As String = ""
    ''' <summary>
    ''' These tracking strings start empty rather than as Nothing, just like the inserted list
    ''' above.
    ''' </summary>
    Private fs_deletedGUIDArray As String = ""
    Private fs_notdeletedGUIDArray As String = ""
    Private fs_updatedGUIDArray As String = ""
    Private fs_notupdatedGUIDArray As String = ""
    Private fb_EvaluateTEBillableOnly As Boolean = False
    ''' <summary>
    ''' A bound of 6 makes seven elements, indexed 0 through 6, and each starts as Nothing until it
    ''' is assigned.
    ''' </summary>
    Private fb_ColumnTotals(6) As String

    ''' <summary>
    ''' The constructor is parameterless and empty, so only the base Page constructor and the field
    ''' initializers above run.
    ''' </summary>
    Public Sub New()
    End Sub
End Class
