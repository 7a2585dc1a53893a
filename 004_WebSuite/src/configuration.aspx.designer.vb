Partial Public Class GlobalSettings
    Inherits System.Web.UI.Page

    Public Sub New()
    End Sub

End Class
