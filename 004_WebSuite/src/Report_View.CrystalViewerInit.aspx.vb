Imports CrystalDecisions.CrystalReports.Engine

Partial Public Class Report_View
    Inherits System.Web.UI.Page

    ' The report this page loaded itself (invoice review); its FileName stays "" when the report
    ' came ready-made in the session.
    Private crReportDocument As New ReportDocument

    ''' <summary>
    ''' Puts the report to show in the viewer. From invoice review the template chosen by
    ''' ff_SetReportFile (Session("Report_Name")) is loaded with the selected invoices' selection
    ''' formula and their data, likewise the manual invoice screen's invoice; a report opened by its
    ''' name is loaded from the report list; any other caller has left its report in
    ''' Session("crReportDocument").
    ''' </summary>
    Private Function InitCrystalViewer() As Boolean
        Try
            If Session("CalledFrom") & "" = "Billing\InvReview.aspx" OrElse Session("Report_Name") & "" = "Manual Invoice" Then
                Dim ls_Selection As String = Session("IR_Selection_FormlaPrintMoreThanOne") & ""
                Dim ls_File As String = Session("Report_Name") & ""
                ' The manual invoice screen leaves its template and invoice number (MI_*).
                If ls_File = "Manual Invoice" Then
                    ls_Selection = "{TransactionTable.TransactionInvNum} = '" & Replace(Session("MI_InvNum") & "", "'", "''") & "'"
                    ls_File = Session("InvoicesPath") & "\Manual Invoices\" & Session("MI_ProjectInvoiceFile")
                End If
                crReportDocument.Load(ls_File)
                crReportDocument.RecordSelectionFormula = ls_Selection
                crReportDocument.SetDataSource(gf_GetInvoiceData(ls_Selection))
                Session("crReportDocument") = crReportDocument
            ElseIf Session("crReportDocument") Is Nothing AndAlso Session("CalledFrom") & "" <> "Billing\BR.aspx" Then
                ' A report opened by its name (gp_OpenReport): the report list gives its file, under
                ' ReportsPath\<group> as the report center builds it, and the project, client and
                ' employee ranges chosen are its selection. The date ranges are left out: which date
                ' field of the report they apply to is not known here.
                Using lo_Command As New OleDb.OleDbCommand("SELECT ReportGroup, ReportFileName FROM ReportList WHERE ReportName = ?", CType(Session("cnGlobal"), OleDb.OleDbConnection))
                    lo_Command.Parameters.AddWithValue("@ReportName", Session("Report_Name") & "")
                    Using lo_Reader As OleDb.OleDbDataReader = lo_Command.ExecuteReader()
                        If Not lo_Reader.Read() Then Throw New Exception("The report " & Session("Report_Name") & " is not in the report list.")
                        crReportDocument.Load(Session("ReportsPath") & "\" & lo_Reader("ReportGroup") & "\" & lo_Reader("ReportFileName"))
                    End Using
                End Using
                filterProjectID("Project.ProjectID")
                filterClientID("Client.ClientID")
                filterEmployeeID("Employee.EmployeeID")
                crReportDocument.RecordSelectionFormula = Selection_Formula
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
