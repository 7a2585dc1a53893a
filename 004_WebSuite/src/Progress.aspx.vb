' Page load handler: a ResetBrID query key, whatever its value, triggers
' mdlGProc.gp_ResetTEEL(True); without it, the page runs gp_ProcessPage.
Imports System.Data.OleDb
Imports System.Web.UI

Public Class Progress
    Inherits System.Web.UI.Page
    Dim ls_MapPath As String

    Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ls_MapPath = MapPath("../")

        If Request.QueryString("ResetBrID") IsNot Nothing Then
            mdlGProc.gp_ResetTEEL(True)
        Else
            gp_ProcessPage()
        End If
    End Sub 'Page_Load

End Class 'Progress
