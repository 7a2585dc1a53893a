' Host fix, not program code: makes up for Mono's TreeView (the web server here), which raises SelectedNodeChanged
' whenever code sets a node's Selected; ASP.NET raises it only for a node the user clicked. Compiled into 004 and put in
' place of every asp:TreeView by 004's web.config (tagMapping).

''' <summary>
''' A TreeView that raises SelectedNodeChanged once, for the click of a node (the tree's own post back), and not when code
''' selects or clears a node (e.g. the chart of accounts' New clearing the picked account).
''' </summary>
Public Class ClickOnlyTreeView
    Inherits System.Web.UI.WebControls.TreeView

    Private clicked As Boolean

    Protected Overrides Sub RaisePostBackEvent(ByVal eventArgument As String)
        clicked = True
        MyBase.RaisePostBackEvent(eventArgument)
        clicked = False
    End Sub

    Protected Overrides Sub OnSelectedNodeChanged(ByVal e As EventArgs)
        If Not clicked Then Exit Sub
        clicked = False
        MyBase.OnSelectedNodeChanged(e)
    End Sub
End Class
