' Formats each row of the gridEL data grid as it binds, and handles the return command for the EL1
' page. Binding the header wires the select-all checkbox script. Data rows get a delete
' confirmation, a delete permission taken from session, currency symbols on three amount cells,
' and parentheses around negative amounts. Both return controls call fp_Return, which hides the
' edit panel and, in view mode, rebinds the grid.
#Region " Imports "

Imports System.Data.SqlClient
Imports System.Web.UI
Imports System.Web.UI.WebControls

#End Region

Partial Public Class EL1
    Inherits System.Web.UI.Page
    Implements System.Web.UI.ICallbackEventHandler

#Region " Grid Events "

    Private Sub gridEL_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridEL.ItemDataBound

        Select Case e.Item.ItemType

            Case ListItemType.Header
                If Not e.Item.FindControl("chkSelectHeader") Is Nothing Then
                    ' Passes the header checkbox's own client ID, the row checkbox ID fragment and
                    ' the grid ID to the client-side selectAllChk script.
                    CType(e.Item.FindControl("chkSelectHeader"), System.Web.UI.WebControls.CheckBox).Attributes.Add("onclick", "javascript:selectAllChk('" & (CType(e.Item.FindControl("chkSelectHeader"), System.Web.UI.WebControls.CheckBox).ClientID) & "','chkSelected','gridEL',3)")
                End If
            Case ListItemType.Item, ListItemType.AlternatingItem, ListItemType.SelectedItem, ListItemType.EditItem

                If Not CType(e.Item.FindControl("imgDeleteButton"), System.Web.UI.WebControls.ImageButton) Is Nothing Then
                    ' The click returns gfConfirm's result, so a false answer cancels the postback
                    ' before the delete runs.
                    CType(e.Item.FindControl("imgDeleteButton"), System.Web.UI.WebControls.ImageButton).Attributes.Add("onclick", "javascript: return gfConfirm('" & (CType(e.Item.FindControl("chkSelected"), System.Web.UI.WebControls.CheckBox)).ClientID & "');")
                    ' CBool of a missing session value gives False, so the button stays disabled
                    ' unless the flag is set.
                    CType(e.Item.FindControl("imgDeleteButton"), System.Web.UI.WebControls.ImageButton).Enabled = CBool(Session("giELAllowDelete"))
                End If

                If Not Session("HomeCurrencySymbol") Is Nothing Then
                    e.Item.Cells(10).Text = Session("HomeCurrencySymbol") & "" & gf_ExtractNumberFromString(e.Item.Cells(10).Text, gs_decChar)
                End If
                ' An empty cell renders as "&nbsp;", so it is stripped before testing. A blank
                ' foreign symbol in cell 19 falls back to the home currency symbol.
                e.Item.Cells(18).Text = (If(e.Item.Cells(19).Text.Replace("&nbsp;", "") = "", Session("HomeCurrencySymbol"), e.Item.Cells(19).Text)) & gf_ExtractNumberFromString(e.Item.Cells(18).Text, gs_decChar)
                ' Cells 9 and 18 both take their symbol from cell 19, while cell 10 always uses
                ' the home symbol.
                e.Item.Cells(9).Text = (If(e.Item.Cells(19).Text.Replace("&nbsp;", "") = "", Session("HomeCurrencySymbol"), e.Item.Cells(19).Text)) & gf_ExtractNumberFromString(e.Item.Cells(9).Text, gs_decChar)
        End Select
        ' Header rows have no DataItem, so this runs only for bound rows. It tests the raw bound
        ' value, not the formatted cell. For example, a cell showing "$12.50" whose value starts
        ' with "-" becomes "($12.50)".
        If Not e.Item.DataItem Is Nothing Then
            If DataBinder.Eval(e.Item.DataItem, "ELCostForeign").ToString().StartsWith("-") Then
                e.Item.Cells(9).Text = "(" & e.Item.Cells(9).Text & ")"
            End If
            If DataBinder.Eval(e.Item.DataItem, "ELchgAmt").ToString().StartsWith("-") Then
                e.Item.Cells(10).Text = "(" & e.Item.Cells(10).Text & ")"
            End If
            If DataBinder.Eval(e.Item.DataItem, "ForeignAmount").ToString().StartsWith("-") Then
                e.Item.Cells(18).Text = "(" & e.Item.Cells(18).Text & ")"
            End If
        End If
    End Sub

#End Region

#Region " Button Events "

    Private Sub cmdReturn_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdReturn.Click

        fp_Return()

    End Sub

    Private Sub lnkReturn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkReturn.Click

        fp_Return()

    End Sub

#End Region

#Region " Private Functions "

    Private Sub fp_Return()

        fp_HideEditPanel(True)
        ' Rebinds only in view mode, passing the grid's current page index.
        If Session("ViewMode") = "View" Then
            fp_Refresh(gridEL.CurrentPageIndex)
        End If

    End Sub

#End Region

End Class
