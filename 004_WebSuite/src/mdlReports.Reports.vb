Imports System.Data.OleDb
Imports System.Text.RegularExpressions
Imports System.Web

' Report field names shown to the user (report viewer filters, report center field lists) and the
' data an invoice template is printed from.
Partial Public Module mdlReports

    ''' <summary>
    ''' The caption a user sees for a report field "{Table.Field}": its custom label when the
    ''' field has one, else pDefault, else the bare field name.
    ''' </summary>
    Public Function gf_GetReportFieldEasyName(ByVal pField As String, ByVal pDefault As String) As String
        Dim ls_Parts() As String = (pField & "").Trim("{"c, "}"c, " "c).Split("."c)
        Dim ls_Field As String = ls_Parts(ls_Parts.Length - 1)
        Dim ls_Table As String = If(ls_Parts.Length > 1, ls_Parts(0), "")
        Dim ls_Caption As String = gf_GetSingleCustomLabelSetting(ls_Table, ls_Field, "cFieldCaption", "")
        If ls_Caption <> "" Then Return ls_Caption
        If pDefault & "" <> "" Then Return pDefault
        Return ls_Field
    End Function

    ''' <summary>
    ''' The unpaid invoice rows named in an invoice selection formula
    ''' ({TransactionTable.TransactionInvNum} = '…', joined by "or") with their time entries.
    ''' </summary>
    Public Function gf_GetInvoiceData(ByVal pSelection As String) As DataSet
        Dim ds As New DataSet
        Dim cn As OleDbConnection = HttpContext.Current.Session("cnGlobal")
        For Each m As Match In Regex.Matches(pSelection & "", "\{TransactionTable\.TransactionInvNum\}\s*=\s*'((?:[^']|'')*)'")
            Dim ls_InvNum As String = m.Groups(1).Value.Replace("''", "'")
            fp_FillInvoiceTable(ds, "TransactionTable", "SELECT * FROM TransactionTable WHERE TransactionInvNum = ? AND PayID IS NULL", ls_InvNum, cn)
            fp_FillInvoiceTable(ds, "TimeEntry", "SELECT TimeEntry.* FROM TimeEntry INNER JOIN TransactionTable ON TimeEntry.TransactionID = TransactionTable.TransactionID WHERE TransactionTable.TransactionInvNum = ? AND TransactionTable.PayID IS NULL", ls_InvNum, cn)
        Next
        Return ds
    End Function

    Private Sub fp_FillInvoiceTable(ByVal ds As DataSet, ByVal pTable As String, ByVal pSQL As String, ByVal pValue As String, ByVal cn As OleDbConnection)
        Using cmd As New OleDbCommand(pSQL, cn)
            cmd.Parameters.AddWithValue("?", pValue)
            Using da As New OleDbDataAdapter(cmd)
                da.Fill(ds, pTable)
            End Using
        End Using
    End Sub
End Module
