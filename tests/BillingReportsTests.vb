' Drives the web suite's billing and report screens end to end through a shared host: rows are
' seeded with raw SQL, pages are fetched and posted back as a browser would, and both the returned
' HTML and the database are checked afterwards. Most tests build on three helpers. SeedInvoice
' inserts a client, a project, invoice 1001 and its time entry, and can run again without error;
' SignedInAt seeds, signs in and opens a page; OpenInvoiceReview adds the refresh postback that
' fills the grid. Tests that need real script, such as pop-ups and confirm boxes, drive Chrome
' instead. Rows beyond the seed are removed in Finally blocks, because the database outlives each
' test and grid row names like gridIR$ctl02 depend on which invoices are listed.
Imports System.IO
Imports Xunit

''' <summary>Invoices and reports: invoice review (list, print), report viewer, report center, report catalogue.</summary>
<Collection("WebSuite")>
Public Class BillingReportsTests
    ''' <summary>
    ''' The collection fixture that xUnit injects for the "WebSuite" collection. Every SQL call,
    ''' sign-in and path goes through it, so anything it holds, the database included, carries over
    ''' from one test of the collection to the next.
    ''' </summary>
    Private ReadOnly host As WebSuiteHost

    ''' <summary>
    ''' xUnit builds a new instance of this class for each test but passes the same host every time.
    ''' </summary>
    Public Sub New(host As WebSuiteHost)
        Me.host = host
    End Sub

    ' A client, a project and its invoice 1001 with one time entry, as billing leaves them.
    Private Sub SeedInvoice()
        ' Each insert is guarded with ON CONFLICT so the seed can run before every test. The time
        ' entry alone uses DO UPDATE: if an earlier test left it unbilled and unlinked, it is tied
        ' back to transaction 1111… with status 'P'. The invoice row is only re-created when a
        ' test has deleted it. The client e-mail here is the recipient that the e-mail test
        ' expects.
        host.Sql("INSERT INTO Client (ClientID, ClientCompany, ClientEmail) VALUES ('ACME', 'Acme Corp', 'ap@acme.example') ON CONFLICT DO NOTHING;
             INSERT INTO Project (ProjectID, ProjectName, ClientID, ProjectConType, ProjectStatus, Email_Invoice) VALUES ('P100', 'Bridge design', 'ACME', 'Hourly', 'Active', 0) ON CONFLICT DO NOTHING;
             INSERT INTO TransactionTable (TransactionID, ProjectID, ClientID, TransactionInvNum, InvoiceDate, TransactionDate, TransactionInvBillAmt, ServiceAmt, ExpAmt,
                 TransactionInvSendBillFlag, InvSendStatementFlag, IsDraft, IsLateFeeInvoice, TransactionJointInv, TransactionManInv, EmployeeID)
               VALUES ('11111111-2222-3333-4444-555555555555', 'P100', 'ACME', '1001', now(), now(), 1500, 1500, 0, 'Y', 'Y', 0, 0, 0, 0, 'SUPERVISOR') ON CONFLICT DO NOTHING;
             INSERT INTO TimeEntry (TEID, EmployeeID, ProjectID, TEDate, TEHours, TransactionID, TEBillStatus)
               VALUES ('21111111-2222-3333-4444-555555555555', 'SUPERVISOR', 'P100', now(), 10, '11111111-2222-3333-4444-555555555555', 'P')
               ON CONFLICT (TEID) DO UPDATE SET TransactionID = EXCLUDED.TransactionID, TEBillStatus = 'P';")
    End Sub

    ' A second invoice of the project, 1000: listed below 1001 (numbers descending), then deleted (other tests press the first invoice).
    Private Sub WithSecondInvoice(test As Action)
        ' Invoice 1000 bills 700 on the same project and client as 1001. Sorted by number
        ' descending, it lands in the second grid row, gridIR$ctl03.
        host.Sql("INSERT INTO TransactionTable (TransactionID, ProjectID, ClientID, TransactionInvNum, InvoiceDate, TransactionDate, TransactionInvBillAmt, ServiceAmt, ExpAmt,
                 TransactionInvSendBillFlag, InvSendStatementFlag, IsDraft, IsLateFeeInvoice, TransactionJointInv, TransactionManInv, EmployeeID)
               VALUES ('12111111-2222-3333-4444-555555555555', 'P100', 'ACME', '1000', now(), now(), 700, 700, 0, 'Y', 'Y', 0, 0, 0, 0, 'SUPERVISOR') ON CONFLICT DO NOTHING;")
        ' The Finally block removes the invoice even when the test's assertions fail. Other tests
        ' then find 1001 alone in the first row, ctl02.
        Try
            test()
        Finally
            host.Sql("DELETE FROM TransactionTable WHERE TransactionID = '12111111-2222-3333-4444-555555555555'")
        End Try
    End Sub

    ' A screen opened signed in, with the seeded invoice in place.
    Private Function SignedInAt(path As String) As Browser
        ' The seed goes in before sign-in, so the first page already sees the invoice.
        SeedInvoice()
        Dim b = host.SignIn()
        b.Get(path)
        Return b
    End Function

    ' Invoice review signed in, with the seeded invoice listed.
    Private Function OpenInvoiceReview() As Browser
        Dim b = SignedInAt("Billing/InvReview.aspx")
        ' Setting __EVENTTARGET to a control's name is how an ASP.NET WebForms postback reports
        ' which link was pressed. Here it presses lnkRefresh, which lists the invoices.
        b.Post(Nothing, "__EVENTTARGET", "lnkRefresh")
        Return b
    End Function

    ' Presses an image button of the first row of a grid.
    Private Shared Sub PressFirstRowButton(b As Browser, grid As String, button As String)
        ' The regex returns the first match in page order, so it picks the lowest ctl number,
        ' which is the first data row. For example, grid "gridRI" and button "imgDeleteButton"
        ' match name="gridRI$ctl02$imgDeleteButton". The grid and button names go into the pattern
        ' unescaped, and those passed in contain no regex metacharacters. With no match, an empty
        ' name is posted.
        b.Post(Text.RegularExpressions.Regex.Match(b.Html, "name=""(" & grid & "\$ctl\d+\$" & button & ")""").Groups(1).Value)
    End Sub


    <Fact>
    Public Sub InvoiceReviewListsAnInvoiceAndPrintsItFromItsOwnData()
        ' The expense row is tied to invoice 1001's transaction, so the printed report must also
        ' show the invoice's expenses.
        host.Sql("INSERT INTO ExpenseLog (ELID, EmployeeID, ProjectID, ExpID, ELDescription, ELCost, ELUnits, ELDate, TransactionID)
               VALUES ('41111111-2222-3333-4444-555555555555', 'SUPERVISOR', 'P100', 'MILEAGE', 'Site visit mileage', 0.5, 120, now(), '11111111-2222-3333-4444-555555555555') ON CONFLICT DO NOTHING")
        Dim b = OpenInvoiceReview()
        Assert.Contains("Bridge design", b.Html)
        ' In a WebForms GridView the header takes ctl01, so ctl02 is the first data row, here
        ' invoice 1001. Selecting the row comes before ticking and printing it.
        b.Post(Nothing, "__EVENTTARGET", "gridIR$ctl02$lnkSelect")
        ' Printing needs the row's checkbox sent as ticked. Without it, the page answers with the
        ' warning that another test checks.
        b.Post(Nothing, "__EVENTTARGET", "lnkPrint", "gridIR$ctl02$chkSelected", "on")
        ' The response only carries the script that opens the viewer. The report itself is fetched
        ' by a separate GET below.
        Assert.Contains("ReportCenter/Report_View.aspx", b.Html)
        ' Printing stamps the invoice. An empty string is what the SQL helper returns when
        ' LastPrintedOn is NULL.
        Assert.NotEqual("", host.Sql("SELECT LastPrintedOn FROM TransactionTable WHERE TransactionInvNum = '1001'"))
        b.Get("ReportCenter/Report_View.aspx")
        ' The selection formula is HTML-encoded, so its quotes appear as &#39;. It filters on
        ' invoice number 1001.
        Assert.Contains("{TransactionTable.TransactionInvNum} = &#39;1001&#39;", b.Html)
        ' The bill amount is printed with the four decimals stored in the database (1500 becomes
        ' 1500.0000). The time entry's ID and the expense's description show that the report reads
        ' rows linked to the invoice.
        Assert.Contains("<td>1500.0000</td>", b.Html)
        Assert.Contains("<td>21111111-2222-3333-4444-555555555555</td>", b.Html)
        Assert.Contains("<td>Site visit mileage</td>", b.Html)
    End Sub

    <Fact>
    Public Sub ViewerExportsThePrintedInvoiceAsAFile()
        Dim b = OpenInvoiceReview()
        b.Post(Nothing, "__EVENTTARGET", "gridIR$ctl02$lnkSelect")
        b.Post(Nothing, "__EVENTTARGET", "lnkPrint", "gridIR$ctl02$chkSelected", "on")
        b.Get("ReportCenter/Report_View.aspx")
        ' The export type is chosen by its list value, "1". The two checks expect a column name in
        ' quotes and no HTML form, which means the response is the exported file rather than a
        ' page.
        b.Post(Nothing, "__EVENTTARGET", "lnkExport", "cmbExportType", "1")
        Assert.Contains("""TransactionInvNum""", b.Html)
        Assert.DoesNotContain("<form", b.Html)
    End Sub

    <Fact>
    Public Sub RenumberChangesTheTickedInvoicesNumber()
        WithSecondInvoice(
            Sub()
                Dim b = OpenInvoiceReview()
                ' Invoice 1000 sits in the second row because of the descending order. Its number
                ' box carries value 1000.
                Assert.Contains("value=""1000"" name=""gridIR$ctl03$txtInvoiceNo""", b.Html)
                ' The checkbox is both the postback target and a posted field, as an auto-postback
                ' tick sends.
                b.Post(Nothing, "__EVENTTARGET", "gridIR$ctl03$chkSelected", "gridIR$ctl03$chkSelected", "on")
                ' Only the ticked row's number box carries the new number, 2000. The check reads
                ' it back by transaction ID, since the number itself has changed.
                b.Post(Nothing, "__EVENTTARGET", "lnkUpdateInvNo", "gridIR$ctl03$txtInvoiceNo", "2000")
                Assert.Equal("2000", host.Sql("SELECT TransactionInvNum FROM TransactionTable WHERE TransactionID = '12111111-2222-3333-4444-555555555555'"))
            End Sub)
    End Sub

    <Fact>
    Public Sub InvoiceEmailReachesTheClient()
        ' These settings send mail to the host's local SMTP listener. The upsert overwrites values
        ' left by earlier runs. The outgoing sender address is required, along with the server,
        ' port and delivery settings.
        host.Sql("INSERT INTO BQSTable (ParamName, ParamValue) VALUES ('BQWS2009_SMTPOUTGOINGMAILSERVER', '127.0.0.1'), ('BQWS2009_SMTPPORTNO', '" & WebSuiteHost.SmtpPort & "'),
               ('BQWS2009_SMTPDELIVERYMETHOD', '1'), ('BQWS2009_SMTPAUTHTYPE', '1'), ('BQWS2009_SMTPOUTGOINGEMAILADD', 'billing@example.com') ON CONFLICT (ParamName) DO UPDATE SET ParamValue = EXCLUDED.ParamValue")
        Dim b = OpenInvoiceReview()
        ' Only invoice 1001 is ticked, so the confirmation reports one invoice.
        b.Post(Nothing, "__EVENTTARGET", "lnkEmail", "gridIR$ctl02$chkSelected", "on")
        Assert.Contains("1 invoice(s) e-mailed", b.Html)
        ' The listener writes what it receives to smtp.log, in a per-port folder under the run
        ' directory.
        Dim log = Path.Combine(WebSuiteHost.Root, "run", WebSuiteHost.Port.ToString(), "smtp.log")
        ' The mail can reach the log after the page has answered. Polling 50 times at 100 ms waits
        ' up to about 5 seconds before the final check.
        For i = 1 To 50
            If File.ReadAllText(log).Contains("Subject: Invoice 1001") Then Exit For
            Threading.Thread.Sleep(100)
        Next
        ' \r?\n accepts either line ending between the To and Subject headers. The recipient is
        ' the client's e-mail from the seed.
        Assert.Matches("To: ap@acme.example\r?\nSubject: Invoice 1001", File.ReadAllText(log))
    End Sub

    <Fact>
    Public Sub PrintingWithNoInvoiceTickedPrintsNothing()
        Dim b = OpenInvoiceReview()
        ' No row checkbox is posted, so no invoice is ticked.
        b.Post(Nothing, "__EVENTTARGET", "lnkPrint")
        ' The message text is matched exactly as the page spells it.
        Assert.Contains("Please select atleast one Invoice", b.Html)
        Assert.DoesNotContain("Report_View.aspx", b.Html)
    End Sub

    <Fact>
    Public Sub ReportCatalogueEntryIsAddedRenamedAndDeniedToAnEmployee()
        Dim b = host.SignIn()
        b.Get("ReportCenter/ReportList.aspx")
        ' A new catalogue entry: name, group and report file. The file name then appears in the
        ' listing.
        b.Post(Nothing, "__EVENTTARGET", "lnkSave", "txtReportName", "Project Profit", "txtGroupName", "Projects", "txtReportFile", "Project Profit.rpt")
        Assert.Contains("Project Profit.rpt", b.Html)
        ' This presses the first auto-named control in the first row of the catalogue grid. The
        ' update that follows relies on it loading that entry into the edit fields.
        b.Post(Nothing, "__EVENTTARGET", "gridReportList$ctl02$ctl00")
        b.Post(Nothing, "__EVENTTARGET", "lnkUpdate", "txtReportName", "Project Profitability")
        ' Name and group are joined with '|' so one query checks both. The entry is found by its
        ' unchanged file name.
        Assert.Equal("Project Profitability|Projects", host.Sql("SELECT ReportName || '|' || ReportGroup FROM ReportList WHERE ReportFileName = 'Project Profit.rpt'"))
        ' The employee must exist before the security page can be opened for it through VWBY.
        host.Sql("INSERT INTO Employee (EmployeeID) VALUES ('JSMITH') ON CONFLICT DO NOTHING")
        b.Get("ReportCenter/ReportList_ReportSecurity.aspx?VWBY=JSMITH")
        ' The catalogue a new data file starts with fills more than the first page of 15 rows.
        b.Post(Nothing, "__EVENTTARGET", "ddRows", "ddRows", "200")
        ' This finds the name of the checkbox in the row whose file cell is Project Profit.rpt.
        ' The row position varies with the size of the catalogue, so it is matched by file name.
        Dim box = Text.RegularExpressions.Regex.Match(b.Html, "Project Profit\.rpt</td><td>\s*<input id=""[^""]*"" type=""checkbox"" name=""([^""]*ChkAsn)""").Groups(1).Value
        ' The box is posted with no value. The check that follows expects a ReportControl row for
        ' this employee and report, which the test name reads as the report being denied.
        b.Post(Nothing, "__EVENTTARGET", "lnkSave", box, Nothing)
        Assert.Equal("JSMITH", host.Sql("SELECT ReportControl.EmployeeID FROM ReportControl INNER JOIN ReportList ON ReportControl.ReportID = ReportList.ReportID WHERE ReportFileName = 'Project Profit.rpt'"))
    End Sub

    ' An entry updated with its own file name typed again is no duplicate: the new name is saved.
    <Fact>
    Public Sub ACatalogueEntryUpdatedWithItsOwnFileNameIsSaved()
        Dim b = host.SignIn()
        b.Get("ReportCenter/ReportList.aspx")
        ' Here the file name is posted in the Textbox1 field, not in txtReportFile.
        b.Post(Nothing, "__EVENTTARGET", "lnkSave", "txtReportName", "G5 Margins", "txtGroupName", "Projects", "Textbox1", "G5 Margins.rpt")
        b.Post(Nothing, "__EVENTTARGET", "gridReportList$ctl02$ctl00")
        ' The same file name is sent again with the new report name. The check then expects the
        ' rename to be saved, not rejected.
        b.Post(Nothing, "__EVENTTARGET", "lnkUpdate", "txtReportName", "G5 Margin Summary", "Textbox1", "G5 Margins.rpt")
        Assert.Equal("G5 Margin Summary", host.Sql("SELECT ReportName FROM ReportList WHERE ReportFileName = 'G5 Margins.rpt'"))
    End Sub

    <Fact>
    Public Sub ReportCenterOpensACatalogueReportInTheViewerAndMemorizesIt()
        ' A new data file's catalogue: the report's placeholder file ships under the reports folder.
        Dim b = host.SignIn()
        b.Get("ReportCenter/MoreReports.aspx")
        ' The tree view writes each node's value path into its postback script, with quotes
        ' HTML-encoded. This finds the path of the Billing group, something like 0_N.
        Dim group = Text.RegularExpressions.Regex.Match(b.Html, "&#39;tv&#39;,&#39;(0_\d+)&#39;,&#39;Billing&#39;").Groups(1).Value
        ' "ec|" followed by a node path is the TreeView argument that expands or collapses a node.
        ' The Billing group must be expanded before its children are rendered.
        b.Post(Nothing, "__EVENTTARGET", "tv", "__EVENTARGUMENT", "ec|" & group)
        ' This finds the child node, with path group_N, whose text is Account Transaction, from
        ' its "sel|" link. An empty result fails the next check.
        Dim node = Text.RegularExpressions.Regex.Match(b.Html, "sel\|(" & group & "_\d+)&#39;\)""[^>]*>Account Transaction<").Groups(1).Value
        Assert.NotEqual("", node)
        b.Post(Nothing, "__EVENTTARGET", "tv", "__EVENTARGUMENT", "sel|" & node)
        ' The label shows the report's path under the reports folder, with a backslash between the
        ' Billing group and the file.
        Assert.Contains("Billing\Account Transaction.rpt", b.Text("lblReportName"))
        ' The checked path is the report's placeholder file, inside the source tree under the
        ' host's root.
        Assert.True(File.Exists(Path.Combine(WebSuiteHost.Root, "004_WebSuite", "src", "Reports", "Billing", "Account Transaction.rpt")))
        b.Post(Nothing, "__EVENTTARGET", "lnkViewReport")
        ' The viewer opens in a new window through script. The report is fetched with a separate
        ' GET further down.
        Assert.Contains("window.open('Report_View.aspx'", b.Html)
        b.Post(Nothing, "__EVENTTARGET", "lnkMemorize")
        ' The memorize dialog is opened, then confirmed with a name. The saved query is found by
        ' that name.
        b.Post(Nothing, "__EVENTTARGET", "lnkMemorizeOk", "txtMemorizeReportName", "My account report")
        ' The saved query keeps only the file name, without the group folder.
        Assert.Equal("Account Transaction.rpt", host.Sql("SELECT QueryReport FROM Query WHERE QueryName = 'My account report'"))
        b.Get("ReportCenter/Report_View.aspx")
        Assert.Contains("<h2>Account Transaction.rpt</h2>", b.Html)
    End Sub

    <Fact>
    Public Sub ExpenseLogPrintLinkOpensTheViewerWithItsReportFile()
        Dim b = host.SignIn()
        b.Get("TimeExpense/EL1.aspx")
        ' The print link needs the employee filter typed in. Here it is the SUPERVISOR employee.
        b.Post(Nothing, "__EVENTTARGET", "lnkPrintEL1", "txtEmpProj", "SUPERVISOR")
        ' The viewer is opened in a window named EmployeeExpenses.
        Assert.Contains("Report_View.aspx','EmployeeExpenses'", b.Html)
        b.Get("ReportCenter/Report_View.aspx")
        Assert.Contains("<h2>Employee Expenses.rpt</h2>", b.Html)
        ' The filter typed on the page becomes the report's selection formula on
        ' ExpenseLog.EmployeeID.
        Assert.Contains("{ExpenseLog.EmployeeID} = &#39;SUPERVISOR&#39;", b.Html)
    End Sub
    <Fact>
    Public Sub EmployeeChartShowsThisMonthsBilledAndUnbilledHours()
        ' Both entries fall in the current month, 2 and 3 days after its first day. There are 6
        ' hours with status 'N' and 2 hours with status 'P', which the chart is expected to show
        ' as unbilled and billed.
        host.Sql("INSERT INTO Employee (EmployeeID) VALUES ('CHARTEMP') ON CONFLICT DO NOTHING;
             INSERT INTO TimeEntry (TEID, EmployeeID, ProjectID, TEDate, TEHours, aHours, TEBill, TEBillStatus) VALUES
               ('61111111-2222-3333-4444-555555555555', 'CHARTEMP', 'P100', date_trunc('month', now()) + interval '2 days', 6, 6, -1, 'N'),
               ('71111111-2222-3333-4444-555555555555', 'CHARTEMP', 'P100', date_trunc('month', now()) + interval '3 days', 2, 2, -1, 'P') ON CONFLICT DO NOTHING;")
        Dim b = host.SignIn()
        b.Get("Chart.aspx?ID=CHARTEMP")
        ' Every tag is replaced by '|', so table cells become '|'-separated text. The patterns
        ' then allow one cell between the label and the figure.
        Dim rows = Text.RegularExpressions.Regex.Replace(b.Html, "<[^>]+>", "|")
        ' The trailing '|' stops the figure 6 from matching the start of a longer number such as
        ' 60.
        Assert.Matches("Unbilled Hours\|+[^|]+\|+6\|", rows)
        Assert.Matches("Billed Hours\|+[^|]+\|+2\|", rows)
    End Sub

    ' Expense rows of the employee in the month leave each day's hours as they are.
    <Fact>
    Public Sub EmployeeChartHoursAreNotMultipliedByTheMonthsExpenses()
        ' Two expense rows fall on the same day as the 6-hour entry. The checks still expect 6 and
        ' 2: if each time entry were counted once per expense row, 6 would read as 12.
        host.Sql("INSERT INTO Employee (EmployeeID) VALUES ('CHARTJ40') ON CONFLICT DO NOTHING;
             INSERT INTO TimeEntry (TEID, EmployeeID, ProjectID, TEDate, TEHours, aHours, TEBill, TEBillStatus) VALUES
               ('61111111-2222-3333-4444-000000000040', 'CHARTJ40', 'P100', date_trunc('month', now()) + interval '2 days', 6, 6, -1, 'N'),
               ('71111111-2222-3333-4444-000000000040', 'CHARTJ40', 'P100', date_trunc('month', now()) + interval '3 days', 2, 2, -1, 'P') ON CONFLICT DO NOTHING;
             INSERT INTO ExpenseLog (ELID, EmployeeID, ELDate, ELUnits, ELCost, ELBilled, ELDescription) VALUES
               ('81111111-2222-3333-4444-000000000040', 'CHARTJ40', date_trunc('month', now()) + interval '2 days', 1, 10, 'N', 'Taxi'),
               ('91111111-2222-3333-4444-000000000040', 'CHARTJ40', date_trunc('month', now()) + interval '2 days', 1, 15, 'N', 'Lunch') ON CONFLICT DO NOTHING;")
        Dim b = host.SignIn()
        b.Get("Chart.aspx?ID=CHARTJ40")
        Dim rows = Text.RegularExpressions.Regex.Replace(b.Html, "<[^>]+>", "|")
        Assert.Matches("Unbilled Hours\|+[^|]+\|+6\|", rows)
        Assert.Matches("Billed Hours\|+[^|]+\|+2\|", rows)
    End Sub
    ' Two invoices ticked in the browser, Change, a memo and OK: the pop-up's OK posts the review page, which writes the memo on both.
    <Fact>
    Public Sub InvoiceChangeWritesTheMemoOfTheTickedInvoices()
        WithSecondInvoice(
            Sub()
                ' WithSecondInvoice adds invoice 1000 without the base seed, so the seed runs here
                ' to put 1001 and its project in place.
                SeedInvoice()
                ' A real browser is needed here because Change opens a pop-up window whose script
                ' posts the review page.
                Using c = Chrome.SignIn(host)
                    c.Open("Billing/InvReview.aspx")
                    c.ClickAndWait("#lnkRefresh")
                    For Each invoice In {"1000", "1001"}
                        ' Each invoice's row is found by the value of its number box. Its id, with
                        ' txtInvoiceNo replaced by chkSelected, gives the row's checkbox, and each
                        ' tick waits for its postback.
                        c.ClickAndWait("#" & CStr(c.Run("return document.querySelector(""input[name$='$txtInvoiceNo'][value='" & invoice & "']"").id")).Replace("txtInvoiceNo", "chkSelected"))
                    Next
                    ' A page load wipes this script flag. It stays true until the review page is
                    ' posted again, and the wait further down relies on that.
                    c.Run("window.leftPage = true")
                    c.Click("#LnkBtnChangeInvoice")
                    ' The handle of the review window is kept so the test can return to it after
                    ' the pop-up.
                    Dim review = c.SwitchWindow()
                    c.Click("#chkChangMemo")
                    c.Type("#txtChangeMemoTo", "Thanks for your business")
                    ' The pop-up's OK link is clicked from script.
                    c.Run("document.getElementById('lnkOk').click()")
                    c.SwitchWindow(review)
                    ' This waits until the review page has been reloaded by the pop-up's OK and
                    ' has finished loading, and only then reads the database.
                    c.WaitFor("return !window.leftPage && document.readyState == 'complete'")
                    ' The memos are joined in invoice-number order, 1000 then 1001. COALESCE turns
                    ' a missing memo into an empty part, so the string changes when either invoice
                    ' is unchanged.
                    Assert.Equal("Thanks for your business|Thanks for your business", host.Sql("SELECT string_agg(COALESCE(TransactionMemo, ''), '|' ORDER BY TransactionInvNum) FROM TransactionTable WHERE TransactionInvNum IN ('1000', '1001')"))
                End Using
            End Sub)
    End Sub
    ' A column unticked in Invoice Review's column chooser: OK closes the pop-up and posts the review page, whose grid no longer shows it.
    <Fact>
    Public Sub ColumnHiddenInTheChooserIsHiddenOnInvoiceReview()
        SeedInvoice()
        Try
            Using c = Chrome.SignIn(host)
                c.Open("Billing/InvReview.aspx")
                c.ClickAndWait("#lnkRefresh")
                ' The same script reads the grid's text before and after the chooser.
                Const grid = "return document.getElementById('gridIR').textContent"
                Assert.Contains("Bridge design", c.Run(grid))
                c.Run("window.leftPage = true")
                c.Click("#lnkColChooser")
                Dim review = c.SwitchWindow()
                ' Unticking the Project Name column hides both its heading and its values, such as
                ' "Bridge design".
                c.Click("#chkColumns input[value='Project Name']")
                c.Run("document.getElementById('cmdOK').click()")
                c.SwitchWindow(review)
                c.WaitFor("return !window.leftPage && document.readyState == 'complete'")
                Assert.DoesNotContain("Project Name", c.Run(grid))
                Assert.DoesNotContain("Bridge design", c.Run(grid))
            End Using
        Finally
            ' The column choice is saved as a parameter. It is deleted so later tests see the full
            ' grid again.
            host.Sql("DELETE FROM BQSTable WHERE ParamName = 'BQWS2009_SUPERVISOR_CCGRIDIRIR'")
        End Try
    End Sub
    <Fact>
    Public Sub BillingScheduleSavedWithNoProjectAsksForOne()
        Dim b = SignedInAt("Billing/BillingSchedule.aspx")
        ' A bill number and an amount are posted with no project chosen.
        b.Post(Nothing, "__EVENTTARGET", "lnkSave", "txtBill", "1", "txtAmtEdtble", "2500")
        Assert.Contains("alert('Please select the project first')", b.Html)
    End Sub
    <Fact>
    Public Sub BillingScheduleKeepsADatedAmountForAProject()
        Dim b = SignedInAt("Billing/BillingSchedule.aspx")
        ' Entering the project posts back, so the page loads that project's schedule before New is
        ' pressed.
        b.Post(Nothing, "__EVENTTARGET", "txtProj", "txtProj", "P100")
        ' Posting with only a button name presses cmdNew, which opens a new line.
        b.Post("cmdNew")
        ' The date is sent as separate month, day and year picks. The amount and percent are
        ' posted with the note, and the note is then shown in the page.
        b.Post(Nothing, "__EVENTTARGET", "lnkSave", "txtBill", "1", "ddMonth", "3", "ddDay", "15", "ddYear", "2019", "txtAmtEdtble", "2500", "txtPerCntAmtEdtble", "25", "txtBSNotesEdtble", "First phase")
        Assert.Contains("First phase", b.Html)
        ' A line with its date picks left as New leaves them is stored undated.
        b.Post("cmdNew")
        ' MM, DD and YYYY are the placeholder picks, meaning no date was chosen.
        b.Post(Nothing, "__EVENTTARGET", "lnkSave", "txtBill", "2", "ddMonth", "MM", "ddDay", "DD", "ddYear", "YYYY", "txtAmtEdtble", "700", "txtBSNotesEdtble", "Second phase")
        Assert.Contains("Second phase", b.Html)
        ' The lines are joined in bill-number order with a space between them. Amounts come back
        ' with four decimals, and COALESCE leaves the undated second line with an empty date part.
        Assert.Equal("1|2500.0000|2019-03-15 2|700.0000|", host.Sql("SELECT string_agg(BSDBillNum || '|' || BSDAmount || '|' || COALESCE(to_char(BSDDate, 'YYYY-MM-DD'), ''), ' ' ORDER BY BSDBillNum) FROM BillingScheduleDetail WHERE ProjectID = 'P100'"))
    End Sub
    <Fact>
    Public Sub ReversedInvoiceIsGoneAndItsTimeIsUnbilledAgain()
        Dim b = OpenInvoiceReview()
        b.Post(Nothing, "__EVENTTARGET", "gridIR$ctl02$lnkSelect")
        ' Reverse acts on the selected, ticked invoice 1001.
        b.Post(Nothing, "__EVENTTARGET", "lnkReverse", "gridIR$ctl02$chkSelected", "on")
        ' The reversed invoice's transaction row is deleted outright.
        Assert.Equal("0", host.Sql("SELECT COUNT(*) FROM TransactionTable WHERE TransactionInvNum = '1001'"))
        ' The time entry is back to status 'N' with no transaction. The empty part after '|' shows
        ' that TransactionID is NULL.
        Assert.Equal("N|", host.Sql("SELECT TEBillStatus || '|' || COALESCE(TransactionID::text, '') FROM TimeEntry WHERE TEID = '21111111-2222-3333-4444-555555555555'"))
    End Sub
    ' A project on two transactions of one invoice: the invoice's picker of linked files lists each of the project's two files once.
    <Fact>
    Public Sub InvoiceFilePickerListsEachProjectFileOnce()
        SeedInvoice()
        ' Project PG5 is billed by two transactions that share invoice number G5001. Two files are
        ' linked to the project, with EntryType 3. The check is that the picker counts the files
        ' once each, not once per transaction.
        host.Sql("INSERT INTO Project (ProjectID, ProjectName, ClientID, ProjectConType, ProjectStatus, Email_Invoice) VALUES ('PG5', 'G5 survey', 'ACME', 'Hourly', 'Active', 0) ON CONFLICT DO NOTHING;
             INSERT INTO TransactionTable (TransactionID, ProjectID, ClientID, TransactionInvNum, InvoiceDate, TransactionDate, TransactionInvBillAmt, ServiceAmt, ExpAmt,
                 TransactionInvSendBillFlag, InvSendStatementFlag, IsDraft, IsLateFeeInvoice, TransactionJointInv, TransactionManInv, EmployeeID)
               VALUES ('15111111-2222-3333-4444-555555555555', 'PG5', 'ACME', 'G5001', now(), now(), 300, 300, 0, 'Y', 'Y', 0, 0, 0, 0, 'SUPERVISOR'),
                      ('15211111-2222-3333-4444-555555555555', 'PG5', 'ACME', 'G5001', now(), now(), 200, 200, 0, 'Y', 'Y', 0, 0, 0, 0, 'SUPERVISOR');
             INSERT INTO LinkedFiles (LinkedFileID, LinkedRecordID, EntryType, FileURL, Description, LastUpdated, EmployeeID)
               VALUES ('15311111-2222-3333-4444-555555555555', 'PG5', 3, '/tmp/g5plan.txt', 'File: g5plan.txt', now(), 'SUPERVISOR'),
                      ('15411111-2222-3333-4444-555555555555', 'PG5', 3, '/tmp/g5cost.txt', 'File: g5cost.txt', now(), 'SUPERVISOR');")
        Try
            Dim b = host.SignIn()
            b.Get("Billing/InvReview.aspx")
            b.Post(Nothing, "__EVENTTARGET", "lnkRefresh")
            ' First the whole input tag holding G5001 is matched, then the row prefix, such as
            ' gridIR$ctl05, is taken from its name. With two G5001 rows, the first one listed is
            ' used.
            Dim row = Text.RegularExpressions.Regex.Match(Text.RegularExpressions.Regex.Match(b.Html, "<input[^>]*value=""G5001""[^>]*>").Value, "name=""(gridIR\$ctl\d+)\$").Groups(1).Value
            b.Post(Nothing, "__EVENTTARGET", row & "$lnkSelect")
            b.Get("FileAttach/SelectedlinkedDocuments.aspx")
            ' The count 2 means each of the two files is listed once, where one listing per
            ' transaction would show 4.
            Assert.Contains("PG5 [2 item(s)]", b.Html)
        Finally
            ' The transactions are deleted by invoice number, which covers both G5001 rows.
            host.Sql("DELETE FROM LinkedFiles WHERE LinkedRecordID = 'PG5'; DELETE FROM TransactionTable WHERE TransactionInvNum = 'G5001';")
        End Try
    End Sub
    ' Invoice Change with a new date before the closing date leaves an invoice of the open period where it is.
    <Fact>
    Public Sub InvoiceChangeMovesNoInvoiceIntoTheClosedPeriod()
        SeedInvoice()
        ' The company's closing date is set well before today, and invoice G5002 is dated today,
        ' in the open period.
        host.Sql("UPDATE Company SET ClosingDate = '2020-06-30';
             INSERT INTO TransactionTable (TransactionID, ProjectID, ClientID, TransactionInvNum, InvoiceDate, TransactionDate, TransactionInvBillAmt, ServiceAmt, ExpAmt,
                 TransactionInvSendBillFlag, InvSendStatementFlag, IsDraft, IsLateFeeInvoice, TransactionJointInv, TransactionManInv, EmployeeID)
               VALUES ('15511111-2222-3333-4444-555555555555', 'P100', 'ACME', 'G5002', now(), now(), 300, 300, 0, 'Y', 'Y', 0, 0, 0, 0, 'SUPERVISOR');")
        Try
            Dim b = host.SignIn()
            b.Get("Billing/InvReview.aspx")
            b.Post(Nothing, "__EVENTTARGET", "lnkRefresh")
            ' The review page's HTML and URL are kept, so the post that the pop-up's OK would make
            ' can be replayed from this browser.
            Dim review = b.Html, reviewUrl = b.Url
            ' This is the row prefix of G5002, found the same way as in the file-picker test.
            Dim row = Text.RegularExpressions.Regex.Match(Text.RegularExpressions.Regex.Match(review, "<input[^>]*value=""G5002""[^>]*>").Value, "name=""(gridIR\$ctl\d+)\$").Groups(1).Value
            b.Get("Billing/InvoiceChange.aspx")
            ' The change asks for a new invoice date that falls before the closing date.
            b.Post(Nothing, "__EVENTTARGET", "lnkOk", "chkChangeDateTo", "on", "txt_DateTo", "01/15/2020")
            ' The review page is put back as the current page, so the next post goes to it as it
            ' would when the pop-up returns.
            b.Html = review : b.Url = reviewUrl
            ' Posting the review page with only G5002's row ticked is what applies the change.
            b.Post(Nothing, row & "$chkSelected", "on")
            ' PostgreSQL prints a true boolean as 't'. The invoice date still being today means
            ' the invoice was not moved into the closed period.
            Assert.Equal("t", host.Sql("SELECT InvoiceDate::date = current_date FROM TransactionTable WHERE TransactionInvNum = 'G5002'"))
        Finally
            ' Clearing the closing date matters because it would otherwise affect later tests that
            ' date invoices.
            host.Sql("UPDATE Company SET ClosingDate = NULL; DELETE FROM TransactionTable WHERE TransactionInvNum = 'G5002';")
        End Try
    End Sub
    ' Two invoices ticked, the last one unticked again (no row is selected then): Reverse reverses the one left ticked.
    <Fact>
    Public Sub ReverseTakesTheTickedInvoiceWithNoRowSelected()
        SeedInvoice()
        ' The random ID means the invoice can only be found and removed by its number, G6R1.
        host.Sql("INSERT INTO TransactionTable (TransactionID, ProjectID, ClientID, TransactionInvNum, InvoiceDate, TransactionDate, TransactionInvBillAmt, ServiceAmt, ExpAmt,
                 TransactionInvSendBillFlag, InvSendStatementFlag, IsDraft, IsLateFeeInvoice, TransactionJointInv, TransactionManInv, EmployeeID)
               VALUES (gen_random_uuid(), 'P100', 'ACME', 'G6R1', now(), now(), 300, 300, 0, 'Y', 'Y', 0, 0, 0, 0, 'SUPERVISOR')")
        Try
            Dim b = OpenInvoiceReview()
            ' The grid prefixes of the two rows are taken from the values of their invoice number
            ' boxes.
            Dim row = Text.RegularExpressions.Regex.Match(b.Html, "value=""G6R1"" name=""(gridIR\$ctl\d+)\$txtInvoiceNo""").Groups(1).Value
            Dim other = Text.RegularExpressions.Regex.Match(b.Html, "value=""1001"" name=""(gridIR\$ctl\d+)\$txtInvoiceNo""").Groups(1).Value
            ' Each tick is its own auto-postback, as in the renumber test.
            b.Post(Nothing, "__EVENTTARGET", row & "$chkSelected", row & "$chkSelected", "on")
            b.Post(Nothing, "__EVENTTARGET", other & "$chkSelected", other & "$chkSelected", "on")
            ' Reverse is posted with 1001's box sent without a value, that is, ticked off again.
            ' G6R1 is left as the only tick.
            b.Post(Nothing, "__EVENTTARGET", "lnkReverse", other & "$chkSelected", Nothing)
            ' Only G6R1 is checked for removal. The assertion does not say whether 1001 remains.
            Assert.Equal("0", host.Sql("SELECT COUNT(*) FROM TransactionTable WHERE TransactionInvNum = 'G6R1'"))
        Finally
            host.Sql("DELETE FROM TransactionTable WHERE TransactionInvNum = 'G6R1'")
        End Try
    End Sub
    ' A draft of a project numbering its invoices G6-0042, G6-0043, ...: Process Inv numbers it G6-0043 and the project's counter keeps its zeros.
    <Fact>
    Public Sub ProcessedDraftKeepsTheProjectsZeroPaddedCounter()
        SeedInvoice()
        ' The project uses its own numbering, with prefix 'G6-' and counter '0042' stored as text.
        ' The flag -1 turns custom numbering on. The transaction is a draft, shown by IsDraft -1
        ' and the placeholder number '<G6D>'.
        host.Sql("INSERT INTO Project (ProjectID, ProjectName, ClientID, ProjectConType, ProjectStatus, Email_Invoice, UseCustomInvNum, InvPrefix, InvNum, InvPostFix)
                 VALUES ('G6P', 'Padded project', 'ACME', 'Hourly', 'Active', 0, -1, 'G6-', '0042', '');
               INSERT INTO TransactionTable (TransactionID, ProjectID, ClientID, TransactionInvNum, InvoiceDate, TransactionDate, TransactionInvBillAmt, ServiceAmt, ExpAmt,
                 TransactionInvSendBillFlag, InvSendStatementFlag, IsDraft, IsLateFeeInvoice, TransactionJointInv, TransactionManInv, EmployeeID)
               VALUES (gen_random_uuid(), 'G6P', 'ACME', '<G6D>', now(), now(), 300, 300, 0, 'Y', 'Y', -1, 0, 0, 0, 'SUPERVISOR')")
        Try
            Dim b = SignedInAt("Billing/InvReview.aspx")
            ' Drafts are only listed when chkDraftInv is posted ticked with the refresh.
            b.Post(Nothing, "__EVENTTARGET", "lnkRefresh", "chkDraftInv", "on")
            ' The draft's number appears in the value attribute with '<' encoded and '>' either
            ' encoded or raw, so the pattern accepts both forms.
            Dim row = Text.RegularExpressions.Regex.Match(b.Html, "value=""&lt;G6D(?:>|&gt;)"" name=""(gridIR\$ctl\d+)\$txtInvoiceNo""").Groups(1).Value
            b.Post(Nothing, "__EVENTTARGET", row & "$lnkSelect")
            ' Mark Printed on the ticked draft gives it a real number.
            b.Post(Nothing, "__EVENTTARGET", "lnkMarkPrinted", row & "$chkSelected", "on")
            ' The counter 0042 plus one gives 0043, still padded to four digits. The result
            ' appears both in the invoice number G6-0043 and in the project's saved counter.
            Assert.Equal("G6-0043|0043", host.Sql("SELECT TransactionInvNum || '|' || (SELECT InvNum FROM Project WHERE ProjectID = 'G6P') FROM TransactionTable WHERE ProjectID = 'G6P'"))
        Finally
            host.Sql("DELETE FROM TransactionTable WHERE ProjectID = 'G6P'; DELETE FROM Project WHERE ProjectID = 'G6P';")
        End Try
    End Sub
    <Fact>
    Public Sub RetainerInvoiceIsCreatedListedAndDeleted()
        ' The project is passed in the query string. The client comes separately in the hidden
        ' field below.
        Dim b = SignedInAt("Billing/RetainerHistory.aspx?pProjectID=P100")
        ' The project picker's script puts the project's client in HiddenFieldClientID.
        b.Post(Nothing, "__EVENTTARGET", "lnkProcess", "txtRetainerAmount", "500", "txtDescription", "Retainer for design", "HiddenFieldClientID", "ACME")
        Assert.Contains("Retainer for design", b.Html)
        ' The retainer is stored under the project and client that were posted, with its amount in
        ' four decimals.
        Assert.Equal("P100|ACME|500.0000", host.Sql("SELECT ProjectID || '|' || ClientID || '|' || TransactionInvBillAmt FROM RetainerHistory WHERE TransactionMemo = 'Retainer for design'"))
        ' The first row is the new retainer, assuming no other retainer of the project lists
        ' before it.
        PressFirstRowButton(b, "gridRI", "imgDeleteButton")
        Assert.Equal("0", host.Sql("SELECT COUNT(*) FROM RetainerHistory WHERE TransactionMemo = 'Retainer for design'"))
    End Sub
    <Fact>
    Public Sub MemorizedInvoiceIsScheduledListedAndDeleted()
        ' The query string carries the invoice to memorize and CalledFrom=IR, which marks the call
        ' as coming from invoice review.
        Dim b = SignedInAt("Billing/MemorizedInvoicesMain.aspx?TransactionID=11111111-2222-3333-4444-555555555555&TransactionInvNum=1001&TransactionInvBillAmt=1500&CalledFrom=IR")
        ' Each grp field is a radio group posted with the chosen option's value: never expires,
        ' processed by a named employee, and the next invoice number.
        b.Post(Nothing, "__EVENTTARGET", "lnkSave", "txtName", "Monthly design fee", "ddFrequency", "Monthly", "grpExpire", "optNeverExpires",
               "grpProcess", "optProcessedBy", "txtProcessedByEmp", "SUPERVISOR", "grpInvNo", "optNextInvoiceNo")
        ' The schedule is tied to the seeded invoice's transaction, with its frequency as chosen.
        Assert.Equal("Monthly|11111111-2222-3333-4444-555555555555", host.Sql("SELECT Frequency || '|' || TransactionID FROM RecurringSchedules WHERE RecurringName = 'Monthly design fee'"))
        b.Get("Billing/MemorizedInvoicesMain.aspx")
        Assert.Contains("Monthly design fee", b.Html)
        ' Saved from invoice review, the schedule has no ProcessAsDraft of its own: Edit reads the new data file's default.
        PressFirstRowButton(b, "gridMI", "imgEdit")
        ' The edit form shows the schedule's name in its name box.
        Assert.Contains("value=""Monthly design fee""", b.Html)
        b.Get("Billing/MemorizedInvoicesMain.aspx")
        ' The list is reloaded first so the delete button belongs to the list page, not to the
        ' edit form.
        PressFirstRowButton(b, "gridMI", "imgDeleteButton")
        Assert.Equal("0", host.Sql("SELECT COUNT(*) FROM RecurringSchedules WHERE RecurringName = 'Monthly design fee'"))
    End Sub

    ' Mark Printed, answered yes to a PDF copy: the invoice is posted and its PDF saved in the folder the message names.
    <Fact>
    Public Sub MarkPrintedSavesAPdfCopyWhenAsked()
        SeedInvoice()
        host.Sql("INSERT INTO TransactionTable (TransactionID, ProjectID, ClientID, TransactionInvNum, InvoiceDate, TransactionDate, TransactionInvBillAmt, ServiceAmt, ExpAmt,
                 TransactionInvSendBillFlag, InvSendStatementFlag, IsDraft, IsLateFeeInvoice, TransactionJointInv, TransactionManInv, EmployeeID)
               VALUES ('14111111-2222-3333-4444-555555555555', 'P100', 'ACME', '1040', now(), now(), 400, 400, 0, 'Y', 'Y', 0, 0, 0, 0, 'SUPERVISOR')")
        ' The PDF is expected in a fixed folder on the drive root of the host's root path, named
        ' after invoice number 1040.
        Dim pdf = Path.Combine(Path.GetPathRoot(WebSuiteHost.Root), "BillQuickData", "2012", "ReportExports", "1040.pdf")
        Try
            Using c = Chrome.SignIn(host)
                c.Open("Billing/InvReview.aspx")
                c.ClickAndWait("#lnkRefresh")
                ' The row prefix is the number box's name with its $txtInvoiceNo suffix removed.
                Dim row = c.Run("return document.querySelector(""input[name$='txtInvoiceNo'][value='1040']"").name.replace('$txtInvoiceNo', '')")
                ' The row's select link is found by the postback target in its href.
                c.ClickAndWait("#gridIR a[href*='" & row & "$lnkSelect']")
                c.ClickAndWait("[name='" & row & "$chkSelected']")
                ' Replacing window.confirm answers yes to the PDF-copy question without showing a
                ' dialog.
                c.Run("window.confirm = function () { return true; }")
                c.ClickAndWait("#lnkMarkPrinted")
            End Using
            ' Mark Printed changes the invoice's send flag from 'Y' to 'B'.
            Assert.Equal("B", host.Sql("SELECT TransactionInvSendBillFlag FROM TransactionTable WHERE TransactionInvNum = '1040'"))
            Assert.True(File.Exists(pdf))
        Finally
            host.Sql("DELETE FROM TransactionTable WHERE TransactionID = '14111111-2222-3333-4444-555555555555'")
            ' The PDF is removed along with the invoice, so a later run checks a freshly saved
            ' file.
            File.Delete(pdf)
        End Try
    End Sub
End Class
