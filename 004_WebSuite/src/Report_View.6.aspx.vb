Imports System.Data.OleDb
Imports System.Text.RegularExpressions
Imports CrystalDecisions.CrystalReports.Engine

Partial Public Class Report_View
    Inherits System.Web.UI.Page

    ' The report this page loaded itself (invoice review); its FileName stays "" when the report
    ' came ready-made in the session.
    Private crReportDocument As New ReportDocument

    ''' <summary>
    ''' Puts the report to show in the viewer. From invoice review the template chosen by
    ''' ff_SetReportFile (Session("Report_Name")) is loaded with the selected invoices' selection
    ''' formula and their data; any other caller has left its report in Session("crReportDocument").
    ''' </summary>
    Private Function InitCrystalViewer() As Boolean
        Try
            If Session("CalledFrom") & "" = "Billing\InvReview.aspx" Then
                Dim ls_Selection As String = Session("IR_Selection_FormlaPrintMoreThanOne") & ""
                crReportDocument.Load(Session("Report_Name") & "")
                crReportDocument.RecordSelectionFormula = ls_Selection
                crReportDocument.SetDataSource(ff_GetInvoiceData(ls_Selection))
                Session("crReportDocument") = crReportDocument
            ElseIf Session("crReportDocument") Is Nothing Then
                Return False
            End If
            Dim lo_Report As ReportDocument = Session("crReportDocument")
            If Not gp_CheckEmployeeControl(lo_Report) Then
                fp_HandleRASAPIFilterLimit_Access()
                Return False
            End If
            CrystalReportViewer1.ReportSource = lo_Report
            Return True
        Catch ex As Exception
            Label1.Visible = True
            Label1.Text = gf_BuildHTMLErrMsg(ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>The invoices named in the selection formula ({TransactionTable.TransactionInvNum} = '…') with their time entries.</summary>
    Private Function ff_GetInvoiceData(ByVal pSelection As String) As DataSet
        Dim ds As New DataSet
        Dim cn As OleDbConnection = Session("cnGlobal")
        For Each m As Match In Regex.Matches(pSelection, "\{TransactionTable\.TransactionInvNum\}\s*=\s*'((?:[^']|'')*)'")
            Dim ls_InvNum As String = m.Groups(1).Value.Replace("''", "'")
            ff_FillTable(ds, "TransactionTable", "SELECT * FROM TransactionTable WHERE TransactionInvNum = ? AND PayID IS NULL", ls_InvNum, cn)
            ff_FillTable(ds, "TimeEntry", "SELECT TimeEntry.* FROM TimeEntry INNER JOIN TransactionTable ON TimeEntry.TransactionID = TransactionTable.TransactionID WHERE TransactionTable.TransactionInvNum = ? AND TransactionTable.PayID IS NULL", ls_InvNum, cn)
        Next
        Return ds
    End Function

    Private Sub ff_FillTable(ByVal ds As DataSet, ByVal pTable As String, ByVal pSQL As String, ByVal pValue As String, ByVal cn As OleDbConnection)
        Using cmd As New OleDbCommand(pSQL, cn)
            cmd.Parameters.AddWithValue("?", pValue)
            Using da As New OleDbDataAdapter(cmd)
                da.Fill(ds, pTable)
            End Using
        End Using
    End Sub
End Class
