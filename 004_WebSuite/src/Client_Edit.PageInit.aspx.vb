' Configures the page's custom-field helper during Init, before Load and later events, giving it
' five text boxes, a "Client" module ID and the postback state.
Imports System.Data.SqlClient
Imports System.Web.UI.WebControls
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared


Partial Public Class Client_Edit
    Inherits System.Web.UI.Page

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Init
        ' This value matches the five text boxes passed on the next lines.
        gi_CustomCount = 5
        objCustomUIClient = New clsCustomFields
        objCustomUIClient.CustomTextBoxes = New TextBox() {txtOther1, txtOther2, txtOther3, txtOther4, txtOther5}
        objCustomUIClient.CustomModuleID = "Client"
        ' The postback flag is copied once here, so later reads see its value as of Init.
        objCustomUIClient.IsPagePostBack = Me.Page.IsPostBack

        ' CODEGEN: This call is required by the ASP.NET Web Form Designer.
        InitializeComponent()

    End Sub

End Class
