Imports System.Data.OleDb
Imports System.Web
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared

' Report helpers: preparing a report for the viewer (ReportCenter/Report_View.aspx) or a file.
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

    ''' <summary>
    ''' Loads a report with its record selection formula, formula field texts (pNames(i) = pValues(i))
    ''' and, when given, its data (a DataSet or DataTable). For preview ("PV") it is kept in
    ''' Session("crReportDocument") for the report viewer; with an output file it is exported there
    ''' as PDF. Returns "" when done, else the reason it was not.
    ''' </summary>
    Public Function gp_PrintReportNET(ByVal pDestination As String, ByVal pReportPath As String, ByVal pSelectionFormula As String, ByVal pCount As Object,
                                      ByVal pNames As Object, ByVal pValues As Object, Optional ByVal pTitle As Object = "", Optional ByVal pUseDefault As Object = False,
                                      Optional ByVal pPrinterName As Object = "", Optional ByVal pLandscape As Object = False, Optional ByVal pData As Object = Nothing,
                                      Optional ByVal pFooter As Object = "", Optional ByVal pSummarize As Object = False, Optional ByVal pDefault As Object = False,
                                      Optional ByVal pOutputFilePath As Object = "", Optional ByVal pOther As Object = Nothing, Optional ByVal pParameters As Object = "",
                                      Optional ByVal pFromPage As Object = "") As String
        Try
            Dim rpt As New ReportDocument
            rpt.Load(pReportPath)
            rpt.RecordSelectionFormula = pSelectionFormula & ""
            If IsArray(pNames) AndAlso IsArray(pValues) Then
                For i As Integer = 0 To Math.Min(UBound(pNames), UBound(pValues))
                    If pNames(i) & "" <> "" Then rpt.DataDefinition.FormulaFields(pNames(i) & "").Text = pValues(i) & ""
                Next
            End If
            If TypeOf pData Is DataSet OrElse TypeOf pData Is DataTable Then rpt.SetDataSource(pData)
            If pOutputFilePath & "" <> "" Then
                rpt.ExportToDisk(ExportFormatType.PortableDocFormat, pOutputFilePath & "")
                Return ""
            End If
            If (pDestination & "").ToUpper = "EMAIL" Then
                ' pTitle holds "address<tab><tab>subject"; the report itself is the message.
                Dim ls_Mail() As String = (pTitle & "").Split(vbTab)
                Dim ls_Body As String = New IO.StreamReader(rpt.ExportToStream(ExportFormatType.PortableDocFormat)).ReadToEnd()
                ' One line per cell: mail servers refuse lines over 1000 characters.
                ls_Body = System.Text.RegularExpressions.Regex.Replace(ls_Body, "(</t[dhr]>|</table>)", "$1" & vbCrLf)
                Dim ls_Sent As String = gf_SendEmail(ls_Mail(0).Trim, "", gf_GetSettings(HttpContext.Current.Session("cnGlobal"), "smtpOutGoingEmailAdd", "", False), ls_Mail(ls_Mail.Length - 1).Trim, ls_Body)
                Return If(ls_Sent = "Mail Sent Successfully.", "", ls_Sent)
            End If
            If (pDestination & "").ToUpper <> "PV" Then Return "The report cannot be sent to " & pDestination & "."
            HttpContext.Current.Session("crReportDocument") = rpt
            Return ""
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function
End Module
