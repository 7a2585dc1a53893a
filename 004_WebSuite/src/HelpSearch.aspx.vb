''' <summary>
''' Defines a Web Forms page that adds nothing to the base Page behavior.
''' </summary>
Public Class HelpSearch
    Inherits System.Web.UI.Page

End Class
