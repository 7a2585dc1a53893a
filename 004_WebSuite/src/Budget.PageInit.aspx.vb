Imports System.Data.OleDb
Imports System.Web.UI.WebControls

Partial Public Class Budget
    Inherits System.Web.UI.Page

#Region "All Common Code"

#Region " Web Form Designer Generated Code "

    '''Required by the Web Form Designer

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    '''NOTE: The following procedure is required by the Web Form Designer
    '''It can be modified using the Web Form Designer.  
    '''Do not modify it using the code editor.

#End Region

    ''' <summary>
    ''' Runs at Init, before view state and posted values load, so later page events find the
    ''' custom-field object ready.
    ''' </summary>
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Init

        'This object is used in cutom user control for Custom field. So creating just to avoid breaking of lines of code.
        'When Adding new control show Custom Controls
        mdlGProc.gi_CustomCount = 3

        objCustomUIBudget = New clsCustomFields
        ' Three boxes, the same count as gi_CustomCount above, in slot order from TxtOther1.
        objCustomUIBudget.CustomTextBoxes = New TextBox() {TxtOther1, TxtOther2, TxtOther3}
        objCustomUIBudget.CustomModuleID = "Budget"
        objCustomUIBudget.IsPagePostBack = Me.Page.IsPostBack

        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub


#End Region
End Class
