''' <summary>
''' Sends the browser's top-level window to default.aspx on every load, which also takes it out of
''' any frame.
''' </summary>
Public Class RedirectPage
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.Page.ClientScript.RegisterClientScriptBlock(Me.GetType(), "redirect", "<script type=text/javascript>window.top.location.href='default.aspx'; </script>")
    End Sub

End Class
