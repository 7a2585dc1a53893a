Partial Public Class Client_Edit
    Inherits System.Web.UI.Page

End Class
