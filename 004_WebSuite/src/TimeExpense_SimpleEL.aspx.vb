' Partial code-behind class for an ASP.NET Web Forms page that declares its server-control fields
' and several private per-instance state fields. The only logic in this part is a constructor that
' calls the base Page constructor. The control fields rely on the markup part of the page to
' assign them.
Imports System
Imports System.Web
Imports System.Web.UI.WebControls
Imports System.Web.UI
Imports System.Globalization
Imports Jayrock.Json
Imports Jayrock.Json.Conversion
Imports System.Web.Services
Imports System.Web.Script.Services
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Data

Partial Public Class TimeExpense_SimpleEL
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Protected WithEvents fields are matched by ID to controls declared in the page markup, and
    ''' WithEvents lets Handles clauses attach event handlers to them.
    ''' </summary>
    Protected WithEvents form1 As System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents txtMsg As System.Web.UI.WebControls.TextBox
    Protected WithEvents pnlTB As System.Web.UI.WebControls.Panel
    Protected WithEvents cmdHelp As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkHelp As System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdWorkFlow As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkWorkFlow As System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdAttachFiles As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkAttachFiles As System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdPrint As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkPrint As System.Web.UI.WebControls.LinkButton

    ' Options Panel

    Protected WithEvents pnlOptions As System.Web.UI.HtmlControls.HtmlGenericControl
    ''' <summary>
    ''' Each option checkbox carries its checked state across postbacks through the page's normal
    ''' control state.
    ''' </summary>
    Protected WithEvents chkShowMemo As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkShowTotals As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkShowControlUnits As System.Web.UI.WebControls.CheckBox
    Protected WithEvents lnkClearBlankRows As System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdSubmit As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkSubmit As System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdNew As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkNew As System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdSave As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkSave As System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdClose As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkClose As System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdPrevious As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkPrevious As System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdNext As System.Web.UI.WebControls.ImageButton

    ''' <summary>
    ''' ASP.NET builds a new page object for each request, so this table starts empty on every
    ''' request, including postbacks.
    ''' </summary>
    Private dtNew As New System.Data.DataTable()
    Private IGNORE_OTRatesFor_COMP_VAC_SICK_HOL As Boolean = False
    ''' <summary>
    ''' These strings start as empty strings rather than Nothing, so each request begins with no
    ''' accumulated content.
    ''' </summary>
    Private fs_InsertedGUIDArray As String = ""
    Private fs_deletedGUIDArray As String = ""
    Private fs_notdeletedGUIDArray As String = ""
    Private fs_updatedGUIDArray As String = ""
    Private fs_notupdatedGUIDArray As String = ""
    Private fs_MissingCostGUIDArray As String = ""
    ''' <summary>
    ''' Like the other Boolean flag, this starts False for every new page instance.
    ''' </summary>
    Private fb_EvaluateTEBillableOnly As Boolean = False

    ''' <summary>
    ''' In Visual Basic, the field initializers above run right after this MyBase.New call, before
    ''' any page event fires.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub
End Class
