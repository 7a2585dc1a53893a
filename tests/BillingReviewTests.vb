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
        AddProject("BR100", "'N', NULL", "5, 2.5")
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

    ' Cost + fixed fee: 1000 of time and a 200 fee (10000 of a 50000 contract). The amount due typed as 1100 leaves
    ' the fee whole and 900 of service.
    <Fact>
    Public Sub AmountDueTypedKeepsTheFixedFeeOnce()
        AddProject("BR300", "'N', NULL", "5, 5")
        host.Sql("UPDATE Project SET ProjectConType = 'Cost + Fixed Fee', FixedFee = 10000, ProjectConAmt = 50000 WHERE ProjectID = 'BR300'")
        Try
            Dim b = OpenReview("BR300")
            Assert.Contains("value=""1,200.00""", b.Html)
            b.Post(Nothing, "__EVENTTARGET", "gridBR$ctl02$txtAmtNextDue", "gridBR$ctl02$txtAmtNextDue", "1100")
            Assert.Contains("$1,100.00", b.Html)
            Assert.DoesNotContain("$1,300.00", b.Html)
        Finally
            host.Sql("DELETE FROM TimeEntry WHERE ProjectID = 'BR300';")
        End Try
    End Sub

    ' Monthly recurring 250, last billed 65 days ago: two months are due. A late-fee invoice of 5 days ago is no billing.
    <Fact>
    Public Sub RecurringBillIsDueWhateverALateFeeInvoice()
        AddProject("BR400", "'N', NULL", "0")
        host.Sql("DELETE FROM TimeEntry WHERE ProjectID = 'BR400';
            UPDATE Project SET ProjectConType = 'Recurring', ProjectBillSchedFreq = 'Monthly', ProjectBillSchedRecurrAmt = 250 WHERE ProjectID = 'BR400';
            INSERT INTO TransactionTable (TransactionID, ProjectID, ClientID, TransactionInvNum, InvoiceDate, TransactionInvBillAmt, IsDraft, IsLateFeeInvoice)
              VALUES (gen_random_uuid(), 'BR400', 'BRC', '4001', now() - interval '65 days', 250, 0, 0), (gen_random_uuid(), 'BR400', 'BRC', '4002', now() - interval '5 days', 10, 0, 1);")
        Try
            Assert.Contains("$500.00", OpenReview("BR400").Html)
        Finally
            host.Sql("DELETE FROM TransactionTable WHERE ProjectID = 'BR400'; UPDATE Project SET ProjectStatus = 'Inactive' WHERE ProjectID = 'BR400';")
        End Try
    End Sub

    ''' <summary>Billing review of the one project, over all dates.</summary>
    Private Function OpenReview(id As String) As Browser
        Dim b = host.SignIn()
        b.Get("Billing/BR.aspx")
        b.Post(Nothing, "__EVENTTARGET", "cmbViewBy", "cmbViewBy", "Project")
        b.Post(Nothing, "__EVENTTARGET", "lnkRefresh", "txtIDFrom", id, "txtIDTo", id, "cmbPeriod", "Custom", "txtDateFrom", "1/1/2000", "txtDateTo", "12/31/2099")
        Return b
    End Function

    ' An entry left held (BRID) by a manual invoice it was unticked on makes billing review ask to unlock it; OK
    ' releases it and shows the review again, which lists it.
    <Fact>
    Public Sub UnlockOnTheLockConfirmListsTheHeldEntry()
        AddProject("BR200", "'L', gen_random_uuid()", "4")
        Try
            Using c = Chrome.SignIn(host)
                c.Open("Billing/BR.aspx?ID=BR200&ScheduledDate=12/31/2099")
                c.AcceptPrompt()
                c.WaitFor("return document.readyState == 'complete' && !document.getElementById('divProcessing')")
                c.ClickAndWait("#lnkRefresh")
                Assert.Contains("value=""400.00""", CStr(c.Run("return document.body.innerHTML")))
                Assert.Empty(c.Errors())
            End Using
        Finally
            host.Sql("DELETE FROM TimeEntry WHERE ProjectID = 'BR200';")
        End Try
    End Sub

    ' Closing one's billing review releases only the entries that review held, not an entry another review holds.
    <Fact>
    Public Sub ClosingTheReviewKeepsAnEntryAnotherReviewHolds()
        AddProject("BRG8", "'L', gen_random_uuid()", "2")
        Try
            Dim b = host.SignIn()
            b.Get("Billing/BR.aspx")
            b.Post(Nothing, "__EVENTTARGET", "lnkClose")
            Assert.Equal("L 1", host.Sql("SELECT TEBillStatus || ' ' || count(BRID) FROM TimeEntry WHERE ProjectID = 'BRG8' GROUP BY TEBillStatus"))
        Finally
            host.Sql("DELETE FROM TimeEntry WHERE ProjectID = 'BRG8';")
        End Try
    End Sub

    ''' <summary>A project as its screen saves it (numeric settings 0) with an approved billable entry at 100 an hour for
    ''' each of the hours listed, of the given bill status and hold (BRID).</summary>
    Private Sub AddProject(id As String, statusAndHold As String, hours As String)
        host.Sql("INSERT INTO Client (ClientID, ClientCompany) VALUES ('BRC', 'Review Client') ON CONFLICT DO NOTHING;
            INSERT INTO Project (ProjectID, ProjectName, ClientID, ProjectConType, ProjectStatus, EmployeeID) VALUES ('" & id & "', 'Review project', 'BRC', 'Hourly', 'Active', 'SUPERVISOR');
            DO $$ DECLARE c text; BEGIN FOR c IN SELECT column_name FROM information_schema.columns WHERE table_name = 'project' AND data_type IN ('smallint', 'integer', 'numeric')
                LOOP EXECUTE format('UPDATE project SET %I = COALESCE(%I, 0) WHERE projectid = ''" & id & "''', c, c); END LOOP; END $$;
            INSERT INTO TimeEntry (TEID, EmployeeID, ProjectID, ActivityID, TEDate, TEHours, TEBillRate, WUD, TEBill, TEPosted, TEBillStatus, BRID, TEXtraWork, TETax1, TETax2, TETax3)
              SELECT gen_random_uuid(), 'SUPERVISOR', '" & id & "', 'DESIGN', current_date, h, 100, 1, -1, -1, " & statusAndHold & ", 0, 0, 0, 0
              FROM unnest(ARRAY[" & hours & "]) h;")
    End Sub
End Class
