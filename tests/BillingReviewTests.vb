Imports Xunit

''' <summary>Billing review: unbilled time computed into bills and processed into invoices.</summary>
<Collection("WebSuite")>
Public Class BillingReviewTests
    Private ReadOnly host As WebSuiteHost

    Public Sub New(host As WebSuiteHost)
        Me.host = host
    End Sub

    <Fact>
    Public Sub ProcessingABillInvoicesTheUnbilledTime()
        ' A project as its screen saves it (numeric settings 0) with 7.5 approved billable hours at 100.
        host.Sql("INSERT INTO Client (ClientID, ClientCompany) VALUES ('BRC', 'Review Client');
            INSERT INTO Project (ProjectID, ProjectName, ClientID, ProjectConType, ProjectStatus, EmployeeID) VALUES ('BR100', 'Review project', 'BRC', 'Hourly', 'Active', 'SUPERVISOR');
            DO $$ DECLARE c text; BEGIN FOR c IN SELECT column_name FROM information_schema.columns WHERE table_name = 'project' AND data_type IN ('smallint', 'integer', 'numeric')
                LOOP EXECUTE format('UPDATE project SET %I = COALESCE(%I, 0) WHERE projectid = ''BR100''', c, c); END LOOP; END $$;
            INSERT INTO TimeEntry (TEID, EmployeeID, ProjectID, ActivityID, TEDate, TEHours, TEBillRate, WUD, TEBill, TEPosted, TEBillStatus, TEXtraWork, TETax1, TETax2, TETax3)
              VALUES (gen_random_uuid(), 'SUPERVISOR', 'BR100', 'DESIGN', current_date, 5, 100, 1, -1, -1, 'N', 0, 0, 0, 0),
                     (gen_random_uuid(), 'SUPERVISOR', 'BR100', 'DESIGN', current_date, 2.5, 100, 1, -1, -1, 'N', 0, 0, 0, 0);")
        Dim b = host.SignIn()
        b.Get("Billing/BR.aspx")
        b.Post(Nothing, "__EVENTTARGET", "cmbViewBy", "cmbViewBy", "Project")
        b.Post(Nothing, "__EVENTTARGET", "lnkRefresh", "txtIDFrom", "BR100", "txtIDTo", "BR100", "cmbPeriod", "Custom", "txtDateFrom", "1/1/2000", "txtDateTo", "12/31/2099")
        Assert.Contains("value=""750.00""", b.Html)
        b.Post(Nothing, "__EVENTTARGET", "lnkProcess", "gridBR$ctl02$chkBill", "on")
        ' The review is built again after processing: the billed time is no longer listed.
        Assert.DoesNotContain("Review project", b.Html)
        b.Get("Billing/InvReview.aspx")
        b.Post(Nothing, "__EVENTTARGET", "lnkRefresh")
        Assert.Contains("Review project", b.Html)
        ' Other tests press the first invoice of invoice review.
        host.Sql("DELETE FROM TransactionTable WHERE ProjectID = 'BR100';")
    End Sub
End Class
