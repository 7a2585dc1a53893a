' Declares the code-behind class for a purchase order web page, holding fields for its form, its
' paired image and link buttons and its labels, plus working state and an empty constructor.
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls

Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared


Partial Public Class PurchaseOrder_PurchaseOrder
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' WithEvents lets methods in other parts of this partial class attach to these controls'
    ''' events through Handles clauses.
    ''' </summary>
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents cmdDelete As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkDelete As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdWorkFlow As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkWorkFlow As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdSubmit As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkSubmit As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdCancel As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkCancel As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdNew As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents LnkNewRecord As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lblScheduleStatus As Global.System.Web.UI.WebControls.Label
    Protected WithEvents LblEmp As Global.System.Web.UI.WebControls.Label
    Protected WithEvents Label1 As Global.System.Web.UI.WebControls.Label

    Private lsTemp As String
    Private dt As DataTable
    Private OldPNum
    Dim msg As String = ""
    Private sortfield As String = ""
    ''' <summary>
    ''' Shared, so one value is kept across every instance of the page and across all requests in
    ''' the application, while the other fields start afresh with each new page instance.
    ''' </summary>
    Private Shared toggle As Boolean
    ''' <summary>
    ''' Holds Date.MinValue until it is assigned.
    ''' </summary>
    Dim ls_PODate2 As Date

    Public Sub New()
    End Sub
End Class
