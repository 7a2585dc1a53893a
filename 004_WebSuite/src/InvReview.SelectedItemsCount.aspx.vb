' Counts the rows of gridIR whose chkSelected check box in the second cell is ticked.
Imports System.Web.UI.WebControls

Partial Public Class InvReview
    Inherits System.Web.UI.Page


#Region " Procedure(s) "

    '''''''''''''''''''''  Function(s)  ''''''''''''''''''''''''''''''''''''''

    Private Function fp_getGridSelectedItemsCount() As Integer
        'purpose : Give out number of selected records
        Dim l_count As Integer = 0
        Try
            ' An empty grid skips the loop and returns 0.
            For l_loopIndex As Integer = 0 To gridIR.Items.Count - 1
                If CType(gridIR.Items(l_loopIndex).Cells(1).FindControl("chkSelected"), CheckBox).Checked Then
                    l_count += 1
                End If
            Next
            fp_getGridSelectedItemsCount = l_count
        Catch ex As Exception
            ' Any failure, such as a row lacking chkSelected, returns 0 rather than the partial
            ' count.
            fp_getGridSelectedItemsCount = 0
        End Try

    End Function

#End Region

End Class
