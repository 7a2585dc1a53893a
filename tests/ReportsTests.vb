Imports Xunit

''' <summary>The older report chooser (ReportCenter/Reports.aspx): built-in report lists by area.</summary>
<Collection("WebSuite")>
Public Class ReportsTests
    Private ReadOnly host As WebSuiteHost

    Public Sub New(host As WebSuiteHost)
        Me.host = host
    End Sub

    ' Under a custom label the list shows the label, and the report opened is the one of the default name.
    <Fact>
    Public Sub AReportPickedUnderACustomLabelOpensTheDefaultNamedReport()
        host.Sql("INSERT INTO CustomLabel (CustomLabelID, cTableName, cFieldName, cFieldCaption) VALUES ('a2111111-2222-3333-4444-555555555555', 'Activity Code', 'CAPTION', 'Task') ON CONFLICT DO NOTHING")
        Try
            Dim b = host.SignIn()
            b.Get("ReportCenter/Reports.aspx")
            b.Post(Nothing, "__EVENTTARGET", "lstreports", "lstreports", "Task Codes Master File(Billable)")
            b.Post("cmdViewReports")
            Assert.Contains("window.open('../ReportCenter/Report_View.aspx','ActivityCodesMasterFileBillable", b.Html)
        Finally
            host.Sql("DELETE FROM CustomLabel WHERE CustomLabelID = 'a2111111-2222-3333-4444-555555555555'")
        End Try
    End Sub

    ' A report opened by its name shows in the viewer: its file from the report list, the project range chosen as its selection.
    <Fact>
    Public Sub AReportOpenedByNameShowsItsCatalogueFileWithTheChosenProjectRange()
        host.Sql("INSERT INTO ReportList (ReportID, ReportName, ReportFileName, ReportGroup, isSystemReport) VALUES ('a3111111-2222-3333-4444-555555555555', 'Project Master File (List)', 'Project List.rpt', 'Projects', -1) ON CONFLICT DO NOTHING")
        Dim b = host.SignIn()
        b.Get("ReportCenter/Reports.aspx")
        b.Post(Nothing, "__EVENTTARGET", "LinkButtonProject")
        b.Post(Nothing, "__EVENTTARGET", "lstreports", "lstreports", "Project Master File (List)")
        b.Post("cmdViewReports", "optOther1a", Nothing, "optother1b", "optother1b", "txt1a", "P100", "txt1b", "P200")
        b.Get("ReportCenter/Report_View.aspx")
        Assert.Contains("<h2>Project List.rpt</h2>", b.Html)
        Assert.Contains("{Project.ProjectID} in &#39;P100&#39; to &#39;P200&#39;", b.Html)
    End Sub

    ' The chooser opened again on the analysis area lists the analysis reports.
    <Fact>
    Public Sub TheChooserReopenedOnTheAnalysisAreaListsItsReports()
        Dim b = host.SignIn()
        b.Get("ReportCenter/Reports.aspx")
        b.Post(Nothing, "__EVENTTARGET", "LinkButtonAnalysis")
        b.Get("ReportCenter/Reports.aspx")
        Assert.Contains(">Gross Margins</option>", b.Html)
    End Sub
End Class
