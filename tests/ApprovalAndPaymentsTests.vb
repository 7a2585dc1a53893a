' Exercises the web suite end to end through the shared host. Each test seeds rows with raw SQL,
' signs in, then either posts form fields through a Browser or clicks through a scripted browser,
' and finally reads the database or page back. The helpers build on each other: SeedInvoice feeds
' OpenPayments, OpenCollections and SeedSubmittedTime, and SeedSubmittedTime feeds
' SelectWorkflowItem. Each test passes its own number or id so its rows stay apart from other
' tests writing to the same database. Grid control names are scraped from the returned HTML with
' regular expressions because their ctl indexes depend on what else is listed.
Imports Xunit

''' <summary>Approval and workflow (workflow inbox, reviewer, PTO) and payments and collections.</summary>
<Collection("WebSuite")>
Public Class ApprovalAndPaymentsTests
    ''' <summary>
    ''' Every SQL call and sign-in goes through this host. Other tests also write to the database
    ''' behind it, which is why the reviewer test widens its page.
    ''' </summary>
    Private ReadOnly host As WebSuiteHost

    Public Sub New(host As WebSuiteHost)
        Me.host = host
    End Sub

    ' Client PAYCOn and project PAYn with open invoice 200n (1000.00); the row limit the Global Settings screen keeps.
    Private Sub SeedInvoice(n As Integer)
        ' All four inserts run in one call and use ON CONFLICT DO NOTHING, so calling again with
        ' the same n leaves existing rows untouched. For n = 1 this gives client PAYCO1, project
        ' PAY1, invoice number '2001' and a TransactionID ending in 000000000001. Only a
        ' single-digit n keeps that last group at twelve digits.
        host.Sql("INSERT INTO BQSTable (ParamName, ParamValue) VALUES ('BQWS2009_MAX_RECORDS', '1000') ON CONFLICT DO NOTHING;
             INSERT INTO Client (ClientID, ClientCompany, Status) VALUES ('PAYCO" & n & "', 'Pay Co', 'Active') ON CONFLICT DO NOTHING;
             INSERT INTO Project (ProjectID, ProjectName, ClientID, ProjectStatus) VALUES ('PAY" & n & "', 'Payments', 'PAYCO" & n & "', 'Active') ON CONFLICT DO NOTHING;
             INSERT INTO TransactionTable (TransactionID, ProjectID, ClientID, TransactionInvNum, InvoiceDate, TransactionInvBillAmt, CurrentMultiplier, IsDraft, IsLateFeeInvoice, TransactionJointInv, RetainageAmount)
               VALUES ('21000000-0000-0000-0000-00000000000" & n & "', 'PAY" & n & "', 'PAYCO" & n & "', '200" & n & "', now(), 1000, 1, 0, 0, 0, 0) ON CONFLICT DO NOTHING;")
    End Sub

    ' The payment screen with client PAYCOn's open invoice listed.
    Private Function OpenPayments(n As Integer) As Browser
        ' Seeding comes before sign-in so that the client exists when its ID is posted below.
        SeedInvoice(n)
        Dim b = host.SignIn()
        b.Get("Payments/Payment.aspx")
        ' With no button named, the posted pairs raise a postback from the client box, as the
        ' page's own script would on change. That postback loads the client's open invoice into
        ' the apply grid.
        b.Post(Nothing, "__EVENTTARGET", "txtInv_ClientID", "txtInv_ClientID", "PAYCO" & n)
        Return b
    End Function

    ''' <summary>
    ''' Saves a payment of amount, of which applied goes to the first grid row, and returns the
    ''' resulting page for message checks. The remainder field is derived as amount minus applied:
    ''' for 700 and 400 it posts "300".
    ''' </summary>
    Private Function PayInvoice(b As Browser, method As String, amount As String, applied As String) As String
        ' ctl02 is the grid's first data row after the header. The helper therefore pays whichever
        ' invoice is listed first, which is the seeded one.
        b.Post("btnSave", "ddPayMethod", method, "txtAmount", amount, "txtrem", (CDbl(amount) - CDbl(applied)).ToString(),
               "grdApplyPayments$ctl02$chkSelInv", "on", "grdApplyPayments$ctl02$txtAmntApp", applied)
        Return b.Html
    End Function


    <Fact>
    Public Sub PaymentIsAppliedToTheInvoiceAndItsUnusedPartKeptAsClientRetainer()
        Dim b = OpenPayments(1)
        Assert.Contains("Payment recorded successfully.", PayInvoice(b, "Check", "700", "400"))
        ' The two columns are joined with "|" into one string and come back with four decimals.
        ' The 300 here is 700 paid minus 400 applied.
        Assert.Equal("700.0000|300.0000", host.Sql("SELECT PayAmt || '|' || PayRetainer FROM Payment WHERE ClientID = 'PAYCO1'"))
        ' SUM covers every row carrying invoice number 2001, so the check holds whichever of those
        ' rows holds the applied amount.
        Assert.Equal("400.0000", host.Sql("SELECT SUM(TransactionPayAmtApplied) FROM TransactionTable WHERE TransactionInvNum = '2001'"))
        ' The unapplied 300 shows up as a row with invoice number '0' under the client's '{CLIENT
        ' RETAINER}' project.
        Assert.Equal("300.0000", host.Sql("SELECT TransactionPayAmtApplied FROM TransactionTable WHERE TransactionInvNum = '0' AND ProjectID = '{CLIENT RETAINER}' AND ClientID = 'PAYCO1'"))
    End Sub

    ' An invoice saved with no currency multiplier is still listed and paid.
    <Fact>
    Public Sub InvoiceWithoutCurrencyMultiplierIsPaid()
        ' Seeding before OpenPayments matters. The NULL is written afterwards, and the reseed
        ' inside OpenPayments then does nothing because of ON CONFLICT, so the NULL survives.
        SeedInvoice(7)
        host.Sql("UPDATE TransactionTable SET CurrentMultiplier = NULL WHERE TransactionInvNum = '2007'")
        Dim b = OpenPayments(7)
        PayInvoice(b, "Check", "400", "400")
        Assert.Equal("400.0000", host.Sql("SELECT SUM(TransactionPayAmtApplied) FROM TransactionTable WHERE TransactionInvNum = '2007'"))
    End Sub

    <Fact>
    Public Sub RetainerPaysOnlyWhatIsAvailableAndAVoidedPaymentLeavesTheBooks()
        ' Unlike the other seeds, this upsert forces the value to '-1' even when the row already
        ' exists, before the payment screen is opened.
        host.Sql("INSERT INTO BQSTable (ParamName, ParamValue) VALUES ('BQWS2009_FRMINVREV_VOIDINVOICES', '-1') ON CONFLICT (ParamName) DO UPDATE SET ParamValue = '-1'")
        Dim b = OpenPayments(2)
        b.Post(Nothing, "__EVENTTARGET", "txtProjectID", "txtProjectID", "PAY2")
        ' Saves 50 with the retainer box ticked and the invoice row left unticked (Nothing), with
        ' no remainder. The whole 50 is therefore held as PAY2's retainer, matched later by
        ' PayRetainer = 50.
        b.Post("btnSave", "chkApplyRet", "on", "txtAmount", "50", "txtrem", "0", "grdApplyPayments$ctl02$chkSelInv", Nothing)
        ' btnNew clears the form so the next save records a separate payment.
        b.Post("btnNew")
        ' Asking 80 from a retainer holding 50 is refused with the availability message.
        Assert.Contains("The retainer Amount available", PayInvoice(b, "Use Retainer", "80", "80"))
        b.Post("btnNew")
        ' 30 fits within the 50 held, so this payment goes through.
        PayInvoice(b, "Use Retainer", "30", "30")
        ' Only the accepted 30 reaches PRA; the refused 80 added nothing.
        Assert.Equal("30.0000", host.Sql("SELECT SUM(PRA) FROM TransactionTable WHERE ProjectID = 'PAY2'"))

        ' The PayID is read before the delete so the archive can be checked for that same payment
        ' afterwards.
        Dim retainer = host.Sql("SELECT PayID FROM Payment WHERE ProjectID = 'PAY2' AND PayRetainer = 50")
        ' Takes the postback name of the first previous-payments link whose next cell reads 0.
        ' This locates the row by content rather than by a fixed ctl index.
        Dim row = Text.RegularExpressions.Regex.Match(b.Html, "(gridPreviousPayments\$ctl\d+\$ctl00)[^<]*</a></td><td>0</td>").Groups(1).Value
        b.Post(Nothing, "__EVENTTARGET", row)
        b.Post("btnDelete")
        ' With the row gone, the query yields an empty string.
        Assert.Equal("", host.Sql("SELECT PayID FROM Payment WHERE PayID = '" & retainer & "'"))
        Assert.Equal("50.0000", host.Sql("SELECT PayAmt FROM PaymentArchive WHERE PayID = '" & retainer & "'"))
        ' 50 put in, 30 used, then the 50 payment removed: 50 − 30 − 50 = −30.
        Assert.Contains("The retainer of PAY2 is now -30.00", b.Html)
    End Sub

    <Fact>
    Public Sub CollectionsListDraftInvoicesOnlyWhenAsked()
        SeedInvoice(3)
        ' The draft invoice 2009 (IsDraft -1) is dated now(), as is 2003, so both fall inside
        ' "This Month". Only the draft box separates them.
        host.Sql("INSERT INTO TransactionTable (TransactionID, ProjectID, ClientID, TransactionInvNum, InvoiceDate, TransactionInvBillAmt, IsDraft, IsLateFeeInvoice, TransactionJointInv)
               VALUES ('21000000-0000-0000-0000-000000000009', 'PAY3', 'PAYCO3', '2009', now(), 75, -1, 0, 0) ON CONFLICT DO NOTHING")
        Dim b = host.SignIn()
        b.Get("CollectionInvoices.aspx")
        b.Post(Nothing, "__EVENTTARGET", "ddPTOPeriod", "ddPTOPeriod", "This Month")
        b.Post(Nothing, "__EVENTTARGET", "lnkRefresh")
        Assert.Contains("value=""2003""", b.Html)
        Assert.DoesNotContain("value=""2009""", b.Html)
        ' Ticking the draft box lists drafts instead of open invoices: 2009 appears and 2003 drops
        ' out.
        b.Post(Nothing, "__EVENTTARGET", "lnkRefresh", "chkDraftInv", "on")
        Assert.Contains("value=""2009""", b.Html)
        Assert.DoesNotContain("value=""2003""", b.Html)
        ' Unpaid invoice 2003 (no payment applied) is an open invoice; Refresh with both dates cleared asks for a date.
        b.Post(Nothing, "__EVENTTARGET", "chkDraftInv", "chkDraftInv", Nothing)
        ' With chkISO ticked, the unpaid 2003 is listed again.
        b.Post(Nothing, "__EVENTTARGET", "lnkRefresh", "chkISO", "on")
        Assert.Contains("value=""2003""", b.Html)
        b.Post(Nothing, "__EVENTTARGET", "ddPTOPeriod", "ddPTOPeriod", "Custom")
        ' Blank From and To dates under "Custom" make Refresh prompt for a date instead of
        ' listing.
        b.Post(Nothing, "__EVENTTARGET", "lnkRefresh", "txtDateFrom1", "", "txtDateTo1", "")
        Assert.Contains("please enter a date.", b.Html)
    End Sub

    ' The collections tab (the screen in f1 of Collection.htm, the journal frame f2 beside it) with this month's invoices,
    ' open invoice 2008's row marked "row2008" and its Payments cell "pay2008".
    Private Function OpenCollections() As Chrome
        SeedInvoice(8)
        Dim c = Chrome.SignIn(host)
        c.Click("#tab_collection")
        ' The collections screen sits in an #f1 frame nested inside another #f1 frame, so the
        ' switch is made twice.
        c.SwitchFrame("#f1")
        c.SwitchFrame("#f1")
        ' The inner frame loads after the click, so the test waits for lnkRefresh before using the
        ' period list.
        c.WaitFor("return document.readyState == 'complete' && document.getElementById('lnkRefresh') != null")
        c.ClickAndWait("#ddPTOPeriod option[value='This Month']")
        c.ClickAndWait("#lnkRefresh")
        ' Climbs from invoice 2008's number box to its row (cell, then row) and tags the row. It
        ' finds the Payments column by matching header text in the first row and tags that cell.
        ' Looking the column up by header keeps the id right if columns move. The script fails if
        ' 2008 is not listed.
        c.Run("var r = document.querySelector(""input[name$='$txtInvoiceNo'][value='2008']"").parentNode.parentNode; r.id = 'row2008';
               r.cells[[].map.call(r.parentNode.rows[0].cells, function (h) { return h.textContent; }).indexOf('Payments')].id = 'pay2008'")
        Return c
    End Function

    ' A row clicked in the browser opens the row's project journal in f2.
    <Fact>
    Public Sub CollectionsRowOpensItsProjectsJournal()
        ' Using disposes the browser session even when a wait times out.
        Using c = OpenCollections()
            ' ClickAndWait lets the row's postback finish before the frames are searched.
            c.ClickAndWait("#row2008 input[name$='chkSelect']")
            ' With no argument the switch returns to the top document, from which f1 and then f2
            ' are entered.
            c.SwitchFrame()
            c.SwitchFrame("#f1")
            c.SwitchFrame("#f2")
            ' The $ anchor requires PAY8 to be the last thing in the URL. The box check confirms
            ' the journal actually loaded that project.
            c.WaitFor("var t = document.getElementById('txtProjectID'); return /ProjectJournal\.aspx\?jProjectID=PAY8$/.test(location.href) && t != null && t.value == 'PAY8'")
        End Using
    End Sub

    ' With security off, the row's payment cell opens its project's payments and its Journal link shows its journal over
    ' the main page.
    <Fact>
    Public Sub CollectionsPaymentCellAndJournalLinkOpenTheRowsPaymentsAndJournal()
        Using c = OpenCollections()
            c.Click("#pay2008")
            ' The payments page opens in another window. The handle returned here is used to come
            ' back to the main window.
            Dim main = c.SwitchWindow()
            ' The URL must end with pProjectID=PAY8 and name RetainerHistory as the caller.
            c.WaitFor("return /Payment\.aspx\?PaymentcalledFrom=RetainerHistory&pProjectID=PAY8$/.test(location.href)")
            c.SwitchWindow(main)
            ' After returning to the main window, the nested frames are entered again before the
            ' row can be found.
            c.SwitchFrame("#f1")
            c.SwitchFrame("#f1")
            c.Click("#row2008 a[id*='lstProjJournal']")
            c.SwitchFrame()
            ' The journal link shows its page in #ifrOverlay on the top document, not in f2.
            c.SwitchFrame("#ifrOverlay")
            ' The & after PAY8 requires further parameters after the project, unlike the f2
            ' journal URL, which must end there.
            c.WaitFor("var t = document.getElementById('txtProjectID'); return /ProjectJournal\.aspx\?jProjectID=PAY8&/.test(location.href) && t != null && t.value == 'PAY8'")
        End Using
    End Sub

    ' A time entry of 2 hours on project PAY4 submitted by employee emp, and its pending workflow item.
    Private Sub SeedSubmittedTime(teid As String, emp As String)
        ' SeedInvoice(4) provides project PAY4, which the time entry is booked to.
        SeedInvoice(4)
        ' The time entry and workflow inserts carry no conflict clause, and the workflow id is
        ' random, so each caller passes its own teid. The workflow row links to the entry through
        ' LinkedRecordID and is sent to SUPERVISOR with action 1.
        host.Sql("INSERT INTO Employee (EmployeeID, EmpLName, Status, IsSub) VALUES ('" & emp & "', 'Doe', 'Active', 0) ON CONFLICT DO NOTHING;
             INSERT INTO TimeEntry (TEID, EmployeeID, ProjectID, TEDate, TEHours, aHours, TEBillRate, TECostRate, WUD, TETax1, TETax2, TETax3, TEBill, ApprovalStatus, TEPosted)
               VALUES ('" & teid & "', '" & emp & "', 'PAY4', current_date, 2, 2, 100, 50, 1, 0, 0, 0, -1, 1, 0);
             INSERT INTO WorkFlow (WorkFlowId, ActionBy, SentTo, EntryType, EventDate, LastUpdated, LinkedRecordID, WorkFlowAction, WorkFlowType)
               VALUES (gen_random_uuid(), '" & emp & "', 'SUPERVISOR', 8, now(), now(), '" & teid & "', 1, 'Billing and Payroll');")
    End Sub

    ' The workflow inbox with emp's submitted time entry selected.
    Private Function SelectWorkflowItem(teid As String, emp As String) As Browser
        SeedSubmittedTime(teid, emp)
        Dim b = host.SignIn()
        b.Get("Workflow/frmWorkflow.aspx")
        b.Post(Nothing, "__EVENTTARGET", "lnkRefresh")
        ' Finds the first gridWorkFlow link followed by emp's ID before the row's closing tag. The
        ' (?!</tr>) guard keeps the match inside one row, and Singleline lets it span line breaks.
        b.Post(Nothing, "__EVENTTARGET", Text.RegularExpressions.Regex.Match(b.Html, "(gridWorkFlow\$ctl\d+\$ctl00)(?:(?!</tr>).)*" & emp, Text.RegularExpressions.RegexOptions.Singleline).Groups(1).Value)
        Return b
    End Function

    <Fact>
    Public Sub WorkflowInboxApprovesASubmittedTimeEntry()
        Dim b = SelectWorkflowItem("31000000-0000-0000-0000-000000000001", "WDOE")
        b.Post(Nothing, "__EVENTTARGET", "lnkApprove")
        ' The default sign-in acts as SUPERVISOR, which is why ApprovedBy reads SUPERVISOR after
        ' approval.
        Assert.Equal("2|-1|SUPERVISOR", host.Sql("SELECT ApprovalStatus || '|' || TEPosted || '|' || ApprovedBy FROM TimeEntry WHERE TEID = '31000000-0000-0000-0000-000000000001'"))
        ' Exactly one action 2 row shows the approval was logged once for this entry.
        Assert.Equal("1", host.Sql("SELECT COUNT(*) FROM WorkFlow WHERE LinkedRecordID = '31000000-0000-0000-0000-000000000001' AND WorkFlowAction = 2"))
    End Sub

    <Fact>
    Public Sub WorkflowInboxRejectsAPendingTimeEntry()
        Dim b = SelectWorkflowItem("31000000-0000-0000-0000-000000000004", "XDOE")
        b.Post(Nothing, "__EVENTTARGET", "lnkReject")
        Assert.Equal("4", host.Sql("SELECT ApprovalStatus FROM TimeEntry WHERE TEID = '31000000-0000-0000-0000-000000000004'"))
        Assert.Equal("1", host.Sql("SELECT COUNT(*) FROM WorkFlow WHERE LinkedRecordID = '31000000-0000-0000-0000-000000000004' AND WorkFlowAction = 4"))
    End Sub

    ' An item pending in two workflow types is approved (action 2) or rejected (action 4) in both from the parent grid.
    <Theory>
    <InlineData("lnkApprove", 2, "51")>
    <InlineData("lnkReject", 4, "52")>
    Public Sub WorkflowInboxActsOnEveryPendingTypeOfTheSelectedItem(button As String, action As Integer, n As String)
        ' n completes the id's last group: "51" gives a TEID ending in 000000000051.
        Dim teid = "31000000-0000-0000-0000-0000000000" & n
        ' Adds a second pending workflow type for the same linked record, dated one minute before
        ' the row SeedSubmittedTime adds next.
        host.Sql("INSERT INTO WorkFlow (WorkFlowId, ActionBy, SentTo, EntryType, EventDate, LastUpdated, LinkedRecordID, WorkFlowAction, WorkFlowType)
               VALUES (gen_random_uuid(), 'G5DOE" & n & "', 'SUPERVISOR', 8, now(), now() - interval '1 minute', '" & teid & "', 1, 'G5 Review');")
        Dim b = SelectWorkflowItem(teid, "G5DOE" & n)
        b.Post(Nothing, "__EVENTTARGET", button)
        ' A count of 2 means both the 'Billing and Payroll' and 'G5 Review' types received the
        ' action row.
        Assert.Equal("2", host.Sql("SELECT COUNT(DISTINCT WorkFlowType) FROM WorkFlow WHERE LinkedRecordID = '" & teid & "' AND WorkFlowAction = " & action))
    End Sub

    ' The reviewer grid's row of RDOE's entry (rows of one date come in no fixed order).
    Private Shared Function ReviewerRow(b As Browser) As String
        ' Finds RDOE's text and, within the same row, the chkApproved name, keeping the
        ' grdReviewer$ctlNN prefix. The tempered (?!</tr>) keeps the match from crossing into a
        ' later row.
        Return Text.RegularExpressions.Regex.Match(b.Html, "RDOE(?:(?!</tr>).)*name=""(grdReviewer\$ctl\d+)\$chkApproved""", Text.RegularExpressions.RegexOptions.Singleline).Groups(1).Value
    End Function

    <Fact>
    Public Sub ReviewerApprovesAndMarksBilledTheTickedEntry()
        SeedSubmittedTime("31000000-0000-0000-0000-000000000002", "RDOE")
        ' RDOF's pending entry is seeded alongside but never ticked, so the last assertion can
        ' show it was left alone.
        SeedSubmittedTime("31000000-0000-0000-0000-000000000005", "RDOF")
        Dim b = host.SignIn()
        b.Get("TimeExpense/Reviewer.aspx")
        ' The month's entries on one page: other tests' entries of this month can push RDOE's past the first 15 rows.
        b.Post("cmdRefresh", "ddFromDay", "1", "ddRows", "500")
        ' Only RDOE's approve box is posted, so only that entry is approved.
        b.Post("cmdApprove", ReviewerRow(b) & "$chkApproved", "on")
        ' The row is looked up again because the page returned by the approve can list the rows in
        ' a different order.
        b.Post(Nothing, "__EVENTTARGET", "LnkBtnMarkBilled", ReviewerRow(b) & "$chkSelected", "on")
        ' Approval gives status 2, and mark billed gives bill status P.
        Assert.Equal("2|P", host.Sql("SELECT ApprovalStatus || '|' || TEBillStatus FROM TimeEntry WHERE TEID = '31000000-0000-0000-0000-000000000002'"))
        ' The unticked pending entry is left alone: no "cancelled" workflow row (action 5).
        Assert.Equal("1|0", host.Sql("SELECT MAX(ApprovalStatus) || '|' || (SELECT COUNT(*) FROM WorkFlow WHERE LinkedRecordID = '31000000-0000-0000-0000-000000000005' AND WorkFlowAction = 5) FROM TimeEntry WHERE TEID = '31000000-0000-0000-0000-000000000005'"))
    End Sub

    <Fact>
    Public Sub PtoRequestIsSentThenApprovedAndRejectedFromReview()
        ' SeedInvoice(5) supplies a client and project in the database for the PTO screens.
        SeedInvoice(5)
        host.Sql("INSERT INTO Employee (EmployeeID, EmpLName, Status, IsSub) VALUES ('JDOE', 'Doe', 'Active', 0) ON CONFLICT DO NOTHING")
        Dim b = host.SignIn()
        b.Get("PTO/PTORequest.aspx")
        ' Sends an 8-hour request from JDOE to SUPERVISOR, stored with status 1.
        b.Post("cmdSend", "txtEmpFrom", "JDOE", "txtEmpTo", "SUPERVISOR", "txtTOPHours", "8", "txtAreaPTORequest", "holiday")
        Assert.Equal("SUPERVISOR|1", host.Sql("SELECT ApprovedBy || '|' || ApprovalStatus FROM PTORequests WHERE EmployeeID = 'JDOE'"))
        ' The review opens on "All", which lists this month's request.
        b.Get("PTO/PTOReview.aspx")
        ' ctl02 is the first data row, so its presence shows the seeded request is listed.
        Assert.Contains("gridPTOReview$ctl02$chkSelect", b.Html)
        b.Post("cmdApprove", "gridPTOReview$ctl02$chkSelect", "on")
        Assert.Equal("2", host.Sql("SELECT ApprovalStatus FROM PTORequests WHERE EmployeeID = 'JDOE'"))
        ' Rejecting an approved request leaves it at 2.
        b.Post("cmdReject", "gridPTOReview$ctl02$chkSelect", "on")
        Assert.Equal("2", host.Sql("SELECT ApprovalStatus FROM PTORequests WHERE EmployeeID = 'JDOE'"))
        ' Unapprove first, and the reject that follows moves the request to 4.
        b.Post("cmdUnapprove", "gridPTOReview$ctl02$chkSelect", "on")
        b.Post("cmdReject", "gridPTOReview$ctl02$chkSelect", "on")
        Assert.Equal("4", host.Sql("SELECT ApprovalStatus FROM PTORequests WHERE EmployeeID = 'JDOE'"))
    End Sub

    ' A request that can't be saved (the date requested is not a date, or the hours are not a number) says so and isn't sent.
    <Fact>
    Public Sub PtoRequestThatIsNotSavedSaysSo()
        host.Sql("INSERT INTO Employee (EmployeeID, EmpLName, Status, IsSub) VALUES ('P35', 'Doe', 'Active', 0) ON CONFLICT DO NOTHING")
        Dim b = host.SignIn()
        ' Picking the employee fills in the hours from their standard day, so hours are typed after it.
        b.Get("PTO/PTORequest.aspx")
        b.Post(Nothing, "__EVENTTARGET", "txtEmpFrom", "txtEmpFrom", "P35")
        ' "tomorrow" is not a date, so an alert is raised. The hours were filled by the employee
        ' pick above.
        b.Post("cmdSend", "txtEmpTo", "SUPERVISOR", "txtDate", "tomorrow")
        Assert.Contains("alert( '", b.Html)
        ' Today's date is valid, but "8 hours" is not a number, so the request is not saved. The
        ' email-notification prompt therefore never appears.
        b.Post("cmdSend", "txtTOPHours", "8 hours", "txtDate", Today.ToString("M/d/yyyy"))
        Assert.Contains("alert( 'The time off request was not saved.')", b.Html)
        Assert.DoesNotContain("Would you like application to send email notification?", b.Html)
    End Sub

    ' Submitted only lists the submitted request and not the approved one.
    <Fact>
    Public Sub PtoReviewSubmittedOnlyLeavesOutAnApprovedRequest()
        host.Sql("INSERT INTO Employee (EmployeeID, EmpLName, Status, IsSub) VALUES ('P45SUB', 'Doe', 'Active', 0), ('P45APP', 'Doe', 'Active', 0) ON CONFLICT DO NOTHING;
                  INSERT INTO PTORequests (PTOID, EmployeeID, ApprovalStatus, ApprovedBy, DateRequested, StartDate, EndDate, TotalHours) VALUES
                    ('45000000-0000-0000-0000-000000000001', 'P45SUB', 1, 'SUPERVISOR', now(), current_date, current_date, 8),
                    ('45000000-0000-0000-0000-000000000002', 'P45APP', 2, 'SUPERVISOR', now(), current_date, current_date, 8) ON CONFLICT DO NOTHING")
        Dim b = host.SignIn()
        b.Get("PTO/PTOReview.aspx")
        ' With chkSubmittedOnly ticked, the refresh keeps the status 1 request and drops the
        ' status 2 one.
        b.Post("cmdRefresh", "chkSubmittedOnly", "on")
        Assert.Contains("P45SUB", b.Html)
        Assert.DoesNotContain("P45APP", b.Html)
    End Sub

    ' Sorted by employee, the next page goes on in employee order (the requests' dates run the other way).
    <Fact>
    Public Sub PtoReviewNextPageKeepsTheSortChosen()
        ' Twenty employees P79E01 to P79E20, zero-padded so text order matches number order
        ' (P79E02 before P79E10). DateRequested is current_date − 20 + i, so P79E01 has the oldest
        ' request and P79E20 the newest, the reverse of employee order.
        host.Sql("INSERT INTO Employee (EmployeeID, EmpLName, Status, IsSub) SELECT 'P79E' || lpad(i::text, 2, '0'), 'Doe', 'Active', 0 FROM generate_series(1, 20) i ON CONFLICT DO NOTHING;
                  INSERT INTO PTORequests (PTOID, EmployeeID, ApprovalStatus, ApprovedBy, DateRequested, StartDate, EndDate, TotalHours)
                    SELECT ('79000000-0000-0000-0000-0000000000' || lpad(i::text, 2, '0'))::uuid, 'P79E' || lpad(i::text, 2, '0'), 1, 'SUPERVISOR', current_date - 20 + i, current_date, current_date, 8
                    FROM generate_series(1, 20) i ON CONFLICT DO NOTHING")
        Dim b = host.SignIn()
        b.Get("PTO/PTOReview.aspx")
        ' Posts back the header row's first sort link.
        b.Post(Nothing, "__EVENTTARGET", "gridPTOReview$ctl01$ctl01")
        ' The pager link shown as ">" (HTML-encoded &gt;) is taken as the next page.
        b.Post(Nothing, "__EVENTTARGET", Text.RegularExpressions.Regex.Match(b.Html, "(gridPTOReview\$ctl\d+\$ctl\d+)[^>]*>&gt;<").Groups(1).Value)
        Dim ids = Text.RegularExpressions.Regex.Matches(b.Html, "<td>(P79E\d\d)</td>").Cast(Of Text.RegularExpressions.Match)().Select(Function(m) m.Groups(1).Value).ToArray()
        ' At least two IDs are needed for the order check to mean anything.
        Assert.True(ids.Length > 1)
        ' The page's IDs must already be in ascending order, the order the sort was set to, rather
        ' than date order.
        Assert.Equal(ids.OrderBy(Function(i) i).ToArray(), ids)
    End Sub

    ' The review's type-ahead list follows the view picked last: employees only, then vendors only, lists the vendors.
    <Fact>
    Public Sub PtoReviewLookupListFollowsTheLastViewPicked()
        ' V26PR carries IsSub -1, unlike the 0 given to the employees seeded elsewhere.
        host.Sql("INSERT INTO Employee (EmployeeID, EmpLName, Status, IsSub) VALUES ('V26PR', 'Vend', 'Active', -1) ON CONFLICT DO NOTHING")
        Dim b = host.SignIn()
        b.Get("PTO/PTOReview.aspx")
        b.Post(Nothing, "__EVENTTARGET", "ddViewBy", "ddViewBy", "Employee Only")
        b.Post(Nothing, "__EVENTTARGET", "ddViewBy", "ddViewBy", "Vendor Only")
        ' Queries the type-ahead service directly with the prefix V26 after "Vendor Only" was
        ' picked last, and expects V26PR in its response.
        Assert.Contains("V26PR", b.Get("ServerEngines/ActEngine.aspx?ids=V26&SnName=PTOReviewTableAjax&flts=True"))
    End Sub

    ' A web user who may request time off only for their own (PTO rights 4 and 5 off), signed in while security is on.
    Private Sub AsOwnPtoUser(id As String, act As Action(Of Browser))
        ' H3PO is the other employee the limited user must not act on.
        host.Sql("INSERT INTO Employee (EmployeeID, EmpLName, Status, IsSub) VALUES ('H3PO', 'Other', 'Active', 0) ON CONFLICT DO NOTHING")
        Dim b = ClientsAndEmployeesTests.NewEmployee(host.SignIn(), id)
        b.Get("UserManagement.aspx")
        ' 100 rows per page keeps the new user's row on the page for the scrape below.
        b.Post(Nothing, "__EVENTTARGET", "ddRows", "ddRows", "100")
        ' Finds the web-user checkbox in the row whose next cell is id, and saves with it ticked.
        b.Post("ibtnSave", Text.RegularExpressions.Regex.Match(b.Html, "name=""(igridWebUsers\$ctl\d+)\$ichkWebUsers""[^<]*</td><td>" & id & "<").Groups(1).Value & "$ichkWebUsers", "on")
        ' The upsert replaces any earlier settings for this module and user, so reruns start from
        ' the same six values.
        host.Sql("INSERT INTO SecurityTable (ModuleID, EmployeeID, Settings) VALUES (49, '" & id & "', '1|1|1|1|0|0|') ON CONFLICT (EmployeeID, ModuleID) DO UPDATE SET Settings = EXCLUDED.Settings")
        b.Get("Employee/Security.aspx")
        ' Turns security on, which is what makes the module settings apply to the sign-in below.
        b.Post("btnSave", "chkSecurity", "on")
        Try
            ' Signs in as the new user, using the id as password too.
            act(host.SignIn(id, id))
        Finally
            ' Finally turns security off again even when act's assertions throw, so later tests
            ' see it off.
            b.Post("btnSave", "chkSecurity", Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub PtoRequestForAnotherEmployeeIsRefusedToAUserLimitedToTheirOwn()
        AsOwnPtoUser("H3PU", Sub(clerk)
                                 clerk.Get("PTO/PTORequest.aspx")
                                 ' This send for H3PO is expected to be refused; the second send,
                                 ' for the user's own ID, is expected to be stored.
                                 clerk.Post("cmdSend", "txtEmpFrom", "H3PO", "txtEmpTo", "SUPERVISOR", "txtTOPHours", "8")
                                 clerk.Post("cmdSend", "txtEmpFrom", "H3PU", "txtEmpTo", "SUPERVISOR", "txtTOPHours", "8")
                             End Sub)
        ' FILTER counts both IDs across the whole table in one query: none for H3PO and one for
        ' H3PU.
        Assert.Equal("0|1", host.Sql("SELECT COUNT(*) FILTER (WHERE EmployeeID = 'H3PO') || '|' || COUNT(*) FILTER (WHERE EmployeeID = 'H3PU') FROM PTORequests"))
    End Sub

    <Fact>
    Public Sub PtoUsageOfAnotherEmployeeIsNotShownToAUserLimitedToTheirOwn()
        ' Gives H3PO six approved hours under the vacation activity, read from ACTIVITY_VAC or
        ' 'GEN:VAC' when that setting is absent.
        host.Sql("INSERT INTO TimeEntry (TEID, EmployeeID, ActivityID, TEDate, TEHours, ApprovalStatus, TEDescription)
                  VALUES ('69d00000-0000-0000-0000-000000000001', 'H3PO', COALESCE((SELECT ParamValue FROM BQSTable WHERE ParamName = 'ACTIVITY_VAC'), 'GEN:VAC'), current_date, 6, 2, 'H3 vacation') ON CONFLICT DO NOTHING")
        AsOwnPtoUser("H3PV", Sub(clerk)
                                 clerk.Get("PTO/PTORequest.aspx")
                                 clerk.Post(Nothing, "__EVENTTARGET", "txtEmpFrom", "txtEmpFrom", "H3PO")
                                 ' The vacation usage box reads 0, not H3PO's 6 hours. The
                                 ' assertion runs inside act, so security is still reset if it
                                 ' fails.
                                 Assert.Contains("value=""0"" name=""txtPTOUVacation""", clerk.Html)
                             End Sub)
    End Sub

    ' Reject, once confirmed, asks whether to message the employees rejected: yes opens Message Compose with them chosen.
    <Fact>
    Public Sub PtoRejectOpensAMessageToTheRejectedEmployee()
        host.Sql("INSERT INTO Employee (EmployeeID, EmpLName, Status, IsSub, BQUser) VALUES ('PMSG', 'Doe', 'Active', 0, -1) ON CONFLICT DO NOTHING;
                  INSERT INTO PTORequests (PTOID, EmployeeID, ApprovalStatus, ApprovedBy, DateRequested, StartDate, EndDate, TotalHours)
                    VALUES ('41000000-0000-0000-0000-000000000001', 'PMSG', 1, 'SUPERVISOR', now(), current_date, current_date, 8) ON CONFLICT DO NOTHING")
        Using c = Chrome.SignIn(host)
            c.Open("PTO/PTOReview.aspx")
            ' Finds the grid row whose text includes PMSG and clicks its chkSelect box by id.
            c.ClickAndWait("#" & CStr(c.Run("return [].filter.call(document.querySelectorAll('#gridPTOReview tr'), function (r) { return r.innerText.indexOf('PMSG') >= 0 })[0].querySelector(""input[name$='$chkSelect']"").id")))
            ' Replaces confirm so the reject's confirmation and the message question both answer
            ' yes without a dialog.
            c.Run("window.confirm = function () { return true; }")
            c.Click("#lnkReject")
            ' Waits until frame f1 holds Message Compose with one employee chosen.
            c.WaitFor("var f = document.getElementById('f1'), t = f && f.contentDocument && f.contentDocument.getElementById('txtEmployeeIDS'); return t != null && t.value == '1 Selected'")
        End Using
        ' Read after the session is disposed, the request shows status 4.
        Assert.Equal("4", host.Sql("SELECT ApprovalStatus FROM PTORequests WHERE EmployeeID = 'PMSG'"))
    End Sub

    <Fact>
    Public Sub CreditMemoIsAppliedToAnOpenInvoice()
        SeedInvoice(6)
        Dim b = host.SignIn()
        b.Get("Payments/CreditMemo.aspx")
        b.Post(Nothing, "__EVENTTARGET", "txtClientID", "txtClientID", "PAYCO6")
        b.Post(Nothing, "__EVENTTARGET", "txtProjectID", "txtProjectID", "PAY6")
        ' Ticking auto-apply with an amount of 100 lets the save apply it to PAY6's open invoice.
        b.Post(Nothing, "__EVENTTARGET", "chkAutoApply", "chkAutoApply", "on", "txtAmount", "100")
        b.Post("btnSave", "txtReference", "CM-6")
        Assert.Equal("100.0000|3", host.Sql("SELECT PayAmt || '|' || PayMethod FROM Payment WHERE PayRef = 'CM-6'"))
        ' PayID IS NOT NULL picks the row that applies the memo, not the original invoice row.
        Assert.Equal("100.0000", host.Sql("SELECT TransactionPayAmtApplied FROM TransactionTable WHERE TransactionInvNum = '2006' AND PayID IS NOT NULL"))
    End Sub

    <Fact>
    Public Sub SubmitDialogForwardsAWorkflowItemToAnotherApprover()
        Dim b = SelectWorkflowItem("31000000-0000-0000-0000-000000000003", "FDOE")
        ' lnkForward sends the browser to the submit dialog, which the next assertion checks by
        ' URL.
        b.Post(Nothing, "__EVENTTARGET", "lnkForward")
        Assert.Contains("TimeExpense/SubmitForm.aspx", b.Url)
        ' Chooses the submit-to option, forwards to FDOE and posts a memo. The entry then gets
        ' status 3 and a workflow action 3 row carrying the memo as Notes.
        b.Post(Nothing, "__EVENTTARGET", "lnkOK", "grpSubmit", "rbSubmitTo", "cmbEmp", "FDOE |. Doe |. ", "txtMemo", "please check")
        Assert.Equal("3|FDOE", host.Sql("SELECT ApprovalStatus || '|' || ApprovedBy FROM TimeEntry WHERE TEID = '31000000-0000-0000-0000-000000000003'"))
        Assert.Equal("please check", host.Sql("SELECT Notes FROM WorkFlow WHERE LinkedRecordID = '31000000-0000-0000-0000-000000000003' AND WorkFlowAction = 3"))
    End Sub

    ' Each print link opens its own report with the inbox's filters of this print only.
    <Fact>
    Public Sub WorkflowPrintLinksOpenTheirReportWithTheChosenFilters()
        Dim b = host.SignIn()
        b.Get("Workflow/frmWorkflow.aspx")
        b.Post(Nothing, "__EVENTTARGET", "lnkPrintWF1", "cmbModuleId", "8", "cmbActionType", "1")
        ' The report view shows the report file the print link chose, here WorkFlow.rpt.
        Assert.Contains("WorkFlow.rpt", b.Get("ReportCenter/Report_View.aspx"))
        ' Reloading the inbox starts the second print from a fresh page.
        b.Get("Workflow/frmWorkflow.aspx")
        b.Post(Nothing, "__EVENTTARGET", "lnkPrintWF2", "cmbModuleId", "0", "cmbActionType", "2")
        Dim html = b.Get("ReportCenter/Report_View.aspx")
        Assert.Contains("WorkFlow History.rpt", html)
        ' The history print's selection carries action 2 and, with module 0, no EntryType term.
        Assert.Contains("{WorkFlow.WorkFlowAction} = 2", html)
        Assert.DoesNotContain("EntryType", html)
    End Sub

    <Fact>
    Public Sub ClientStatementPrintsWithTheAsOfDateSelection()
        ' Seed 7 is shared with the multiplier test; ON CONFLICT makes reseeding it harmless.
        SeedInvoice(7)
        Dim b = host.SignIn()
        b.Get("Billing/Statements.aspx")
        ' Picks the second date-filter option, "Invoices as of", and posts the statement date with
        ' it.
        b.Post(Nothing, "__EVENTTARGET", "InvoiceDateFilters$1", "InvoiceDateFilters", "Invoices as of", "cmbStatDate", "12/31/2026")
        b.Post("cmdPrint", "cmbStatDate", "12/31/2026")
        ' The print page points to the report view, which is fetched next.
        Assert.Contains("ReportCenter/Report_View.aspx", b.Html)
        b.Get("ReportCenter/Report_View.aspx")
        Assert.Contains("Statement(by Client).rpt", b.Html)
        ' The selection compares InvoiceDate to the posted date; its < comes back HTML-encoded.
        Assert.Contains("{TransactionTable.InvoiceDate} &lt;=(Date(2026,12,31) )", b.Html)
    End Sub
End Class
