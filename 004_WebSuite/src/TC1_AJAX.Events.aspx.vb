' The time card grid's row binding, as the expense log screen (EL1) binds its rows.
Partial Public Class TC1_AJAX
    Inherits System.Web.UI.Page

    ' Header box ticks every row; a row's delete button asks first and follows the delete right.
    Private Sub gridTE_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridTE.ItemDataBound
        Dim chkHeader As CheckBox = e.Item.FindControl("chkSelectHeader")
        If chkHeader IsNot Nothing Then chkHeader.Attributes.Add("onclick", "javascript:selectAllChk('" & chkHeader.ClientID & "','chkSelected','gridTE',3)")
        Dim imgDelete As ImageButton = e.Item.FindControl("imgDeleteButton")
        If imgDelete IsNot Nothing Then
            imgDelete.Attributes.Add("onclick", "javascript: return gfConfirm('" & e.Item.FindControl("chkSelected").ClientID & "');")
            imgDelete.Enabled = CBool(Session("giTEAllowDelete"))
        End If
    End Sub

End Class
