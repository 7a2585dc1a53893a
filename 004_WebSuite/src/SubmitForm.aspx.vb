' Declares the server controls of a web page offering recipient choices, approve, reject and
' unsubmit options, a submit type list and a memo box, plus two per-request fields; during
' initialization it runs an empty designer routine.
Imports System.Data.SqlClient


Partial Public Class SubmitForm
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' WithEvents lets methods attach to these controls' events with Handles clauses; ASP.NET fills
    ''' each field with the control whose ID matches its name.
    ''' </summary>
    Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents imgbtnOK As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkOK As System.Web.UI.WebControls.LinkButton
    Protected WithEvents imgbtnCancel As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkCancel As System.Web.UI.WebControls.LinkButton
    Protected WithEvents Panel1 As System.Web.UI.WebControls.Panel
    Protected WithEvents Label35 As System.Web.UI.WebControls.Label
    Protected WithEvents divSubmitTo As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents rbClientmanager As System.Web.UI.WebControls.RadioButton
    Protected WithEvents rbProjManager As System.Web.UI.WebControls.RadioButton
    Protected WithEvents rbEmpManager As System.Web.UI.WebControls.RadioButton
    Protected WithEvents rbSubmitTo As System.Web.UI.WebControls.RadioButton
    Protected WithEvents cmbEmp As System.Web.UI.WebControls.DropDownList
    Protected WithEvents chk_ShowVendors As System.Web.UI.WebControls.CheckBox
    Protected WithEvents divCustom As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents lblCustom As System.Web.UI.WebControls.Label
    Protected WithEvents cmbCustomValidationDropDown As System.Web.UI.WebControls.DropDownList
    Protected WithEvents rbApprove As System.Web.UI.WebControls.RadioButton
    Protected WithEvents rbReject As System.Web.UI.WebControls.RadioButton
    Protected WithEvents rbUnSubmit As System.Web.UI.WebControls.RadioButton
    Protected WithEvents Label58 As System.Web.UI.WebControls.Label
    Protected WithEvents cmbSubmitType As System.Web.UI.WebControls.DropDownList
    Protected WithEvents Label56 As System.Web.UI.WebControls.Label
    Protected WithEvents memoTimeStamp As System.Web.UI.HtmlControls.HtmlImage
    Protected WithEvents txtMemo As System.Web.UI.WebControls.TextBox

    ''' <summary>
    ''' Instance fields start over at 0 and an empty string on every request, since a new page
    ''' object is built per request.
    ''' </summary>
    Dim _ReqPage As Integer = 0
    Dim ls_EmpEntryBelongTo As String = ""

    Private designerPlaceholderDeclaration As System.Object

    ''' <summary>
    ''' ASP.NET needs a public parameterless constructor to create the page; it adds no setup.
    ''' </summary>
    Public Sub New()
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    ''' <summary>
    ''' Runs on the Init event, before Load; InitializeComponent is empty, so no state changes here.
    ''' </summary>
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        '
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        '
        InitializeComponent()
    End Sub

End Class
