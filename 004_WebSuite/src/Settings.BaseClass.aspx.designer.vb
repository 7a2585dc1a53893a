Partial Public Class GlobalSettings
    Inherits Global.System.Web.UI.Page

End Class
