''' <summary>Data tables in the shape JavaScriptSerializer turns into a JSON array of row objects.</summary>
Public Class JSONHelper
    ''' <summary>One name/value dictionary per row (DBNull as Nothing).</summary>
    Public Shared Function DataTableToJson(ByVal pTable As DataTable) As List(Of Dictionary(Of String, Object))
        Dim rows As New List(Of Dictionary(Of String, Object))
        If pTable Is Nothing Then Return rows
        For Each dr As DataRow In pTable.Rows
            Dim row As New Dictionary(Of String, Object)
            For Each col As DataColumn In pTable.Columns
                row(col.ColumnName) = If(IsDBNull(dr(col)), Nothing, dr(col))
            Next
            rows.Add(row)
        Next
        Return rows
    End Function
End Class
