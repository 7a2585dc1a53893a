Imports System.IO
Imports Xunit

''' <summary>Invoices and reports: invoice review (list, print), report viewer, report center, report catalogue.</summary>
<Collection("WebSuite")>
Public Class BillingReportsTests
    Private ReadOnly host As WebSuiteHost

    Public Sub New(host As WebSuiteHost)
        Me.host = host
    End Sub

    ' A client, a project and its invoice 1001 with one time entry, as billing leaves them.
    Private Sub SeedInvoice()
        Sql("INSERT INTO Client (ClientID, ClientCompany, ClientEmail) VALUES ('ACME', 'Acme Corp', 'ap@acme.example') ON CONFLICT DO NOTHING;
             INSERT INTO Project (ProjectID, ProjectName, ClientID, ProjectConType, ProjectStatus, Email_Invoice) VALUES ('P100', 'Bridge design', 'ACME', 'Hourly', 'Active', 0) ON CONFLICT DO NOTHING;
             INSERT INTO TransactionTable (TransactionID, ProjectID, ClientID, TransactionInvNum, InvoiceDate, TransactionDate, TransactionInvBillAmt, ServiceAmt, ExpAmt,
                 TransactionInvSendBillFlag, InvSendStatementFlag, IsDraft, IsLateFeeInvoice, TransactionJointInv, TransactionManInv, EmployeeID)
               VALUES ('11111111-2222-3333-4444-555555555555', 'P100', 'ACME', '1001', now(), now(), 1500, 1500, 0, 'Y', 'Y', 0, 0, 0, 0, 'SUPERVISOR') ON CONFLICT DO NOTHING;
             INSERT INTO TimeEntry (TEID, EmployeeID, ProjectID, TEDate, TEHours, TransactionID, TEBillStatus)
               VALUES ('21111111-2222-3333-4444-555555555555', 'SUPERVISOR', 'P100', now(), 10, '11111111-2222-3333-4444-555555555555', 'P') ON CONFLICT DO NOTHING;")
    End Sub

    Private Function Sql(command As String) As String
        host.EnsureDataFile()
        Dim psi As New ProcessStartInfo("psql", "-h 127.0.0.1 -p 5539 -U sa -At -d " & host.DataFile & " -c """ & command.Replace("""", "\""") & """") With {
            .UseShellExecute = False, .RedirectStandardOutput = True}
        psi.EnvironmentVariables("PGPASSWORD") = "sa"
        Using p = Process.Start(psi)
            Dim output = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Return output.Trim()
        End Using
    End Function

    <Fact>
    Public Sub InvoiceReviewListsAnInvoiceAndPrintsItFromItsOwnData()
        SeedInvoice()
        Dim b = host.SignIn()
        b.Get("Billing/InvReview.aspx")
        b.Post(Nothing, "__EVENTTARGET", "lnkRefresh")
        Assert.Contains("Bridge design", b.Html)
        b.Post(Nothing, "__EVENTTARGET", "gridIR$ctl02$lnkSelect")
        b.Post(Nothing, "__EVENTTARGET", "lnkPrint", "gridIR$ctl02$chkSelected", "on")
        Assert.Contains("ReportCenter/Report_View.aspx", b.Html)
        Assert.NotEqual("", Sql("SELECT LastPrintedOn FROM TransactionTable WHERE TransactionInvNum = '1001'"))
        b.Get("ReportCenter/Report_View.aspx")
        Assert.Contains("{TransactionTable.TransactionInvNum} = &#39;1001&#39;", b.Html)
        Assert.Contains("<td>1500.0000</td>", b.Html)
        Assert.Contains("<td>21111111-2222-3333-4444-555555555555</td>", b.Html)
    End Sub

    <Fact>
    Public Sub PrintingWithNoInvoiceTickedPrintsNothing()
        SeedInvoice()
        Dim b = host.SignIn()
        b.Get("Billing/InvReview.aspx")
        b.Post(Nothing, "__EVENTTARGET", "lnkRefresh")
        b.Post(Nothing, "__EVENTTARGET", "lnkPrint")
        Assert.Contains("Please select atleast one Invoice", b.Html)
        Assert.DoesNotContain("Report_View.aspx", b.Html)
    End Sub

    <Fact>
    Public Sub ReportCatalogueEntryIsAddedAndRenamed()
        Dim b = host.SignIn()
        b.Get("ReportCenter/ReportList.aspx")
        b.Post(Nothing, "__EVENTTARGET", "lnkSave", "txtReportName", "Project Profit", "txtGroupName", "Projects", "txtReportFile", "Project Profit.rpt")
        Assert.Contains("Project Profit.rpt", b.Html)
        b.Post(Nothing, "__EVENTTARGET", "gridReportList$ctl02$ctl00")
        b.Post(Nothing, "__EVENTTARGET", "lnkUpdate", "txtReportName", "Project Profitability")
        Assert.Equal("Project Profitability|Projects", Sql("SELECT ReportName || '|' || ReportGroup FROM ReportList WHERE ReportFileName = 'Project Profit.rpt'"))
    End Sub

    <Fact>
    Public Sub ReportCenterOpensACatalogueReportInTheViewer()
        Sql("INSERT INTO ReportList (ReportID, ReportName, ReportFileName, ReportGroup, isSystemReport) VALUES ('31111111-2222-3333-4444-555555555555', 'Invoice Register', 'Invoice Register.rpt', 'Billing', -1) ON CONFLICT DO NOTHING")
        Dim folder = Path.Combine(WebSuiteHost.Root, "004_WebSuite", "src", "Reports", "Billing")
        Directory.CreateDirectory(folder)
        File.WriteAllText(Path.Combine(folder, "Invoice Register.rpt"), "layout")
        Try
            Dim b = host.SignIn()
            b.Get("ReportCenter/MoreReports.aspx")
            Dim group = Text.RegularExpressions.Regex.Match(b.Html, "&#39;tv&#39;,&#39;(0_\d+)&#39;,&#39;Billing&#39;").Groups(1).Value
            b.Post(Nothing, "__EVENTTARGET", "tv", "__EVENTARGUMENT", "ec|" & group)
            Dim node = Text.RegularExpressions.Regex.Match(b.Html, "sel\|(" & group & "_\d+)&#39;\)""[^>]*>Invoice Register<").Groups(1).Value
            Assert.NotEqual("", node)
            b.Post(Nothing, "__EVENTTARGET", "tv", "__EVENTARGUMENT", "sel|" & node)
            Assert.Contains("Invoice Register.rpt", b.Text("lblReportName"))
            b.Post(Nothing, "__EVENTTARGET", "lnkViewReport")
            Assert.Contains("window.open('Report_View.aspx'", b.Html)
            b.Get("ReportCenter/Report_View.aspx")
            Assert.Contains("<h2>Invoice Register.rpt</h2>", b.Html)
        Finally
            Directory.Delete(folder, True)
        End Try
    End Sub
End Class
