' Pairs each image button with a link so both run the same action: saving calls Update_ID, and
' closing sends the browser a script that calls LogoutNavigator.
Imports System.Data.OleDb
Imports System.Security.Cryptography
Partial Public Class ChangeID
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Both save handlers only delegate to Update_ID, so save logic changes in one place.
    ''' </summary>
    Protected Sub cmdSave_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSave.Click
        Update_ID()
    End Sub
    Protected Sub lnkSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        Update_ID()
    End Sub

    Protected Sub cmdClose_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClose.Click
        ' The block is registered under this page type and the key "Alert Message", so only one
        ' copy is rendered in each response.
        Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ChangeID), "Alert Message", "<script language=Javascript>  LogoutNavigator(); </script>")
    End Sub
    Protected Sub lnkClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkClose.Click
        Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ChangeID), "Alert Message", "<script language=Javascript>  LogoutNavigator(); </script>")
    End Sub
End Class
