Imports System.Data.OleDb
Imports System.Web

' Report helpers. The Crystal report printing (gp_PrintReportNET) is not here yet.
Partial Public Module mdlReports

    ''' <summary>One column (e.g. cFieldCaption) of a custom label of a screen's field, or pDefault when it has none.</summary>
    Public Function gf_GetSingleCustomLabelSetting(ByVal pTableName As String, ByVal pFieldName As String, ByVal pColumn As String, ByVal pDefault As String) As String
        If Not System.Text.RegularExpressions.Regex.IsMatch(pColumn & "", "^\w+$") Then Return pDefault
        Using cmd As New OleDbCommand("SELECT " & pColumn & " FROM CustomLabel WHERE cTableName = ? AND cFieldName = ?", CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))
            cmd.Parameters.AddWithValue("@cTableName", pTableName & "")
            cmd.Parameters.AddWithValue("@cFieldName", pFieldName & "")
            Dim value As String = cmd.ExecuteScalar & ""
            Return If(value = "", pDefault, value)
        End Using
    End Function
End Module
