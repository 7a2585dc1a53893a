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
                crReportDocument.SetDataSource(gf_GetInvoiceData(ls_Selection))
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

End Class
