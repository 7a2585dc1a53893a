Option Strict On
Option Explicit On


Partial Public Class GlobalSettings
    Inherits System.Web.UI.Page

End Class
