Partial Public Class GlobalEmail
    ''' <summary>The report handed over in Session (ReportDoc query value, else RptInEmail) that the e-mail exports and attaches.</summary>
    Private f_ReportObj As CrystalDecisions.CrystalReports.Engine.ReportDocument
End Class
