Imports Xunit

''' <summary>Manual invoices, balance forward from project history, and the client change-address popup.</summary>
<Collection("WebSuite")>
Public Class ManualInvoiceTests
    Private ReadOnly host As WebSuiteHost

    Public Sub New(host As WebSuiteHost)
        Me.host = host
    End Sub

    ' A client and a project with its own tax and invoice-number settings (numbers "<projectID>-n",
    ' listed after the other tests' invoices) as the project screen saves them.
    Private Sub SeedProject(projectID As String)
        host.Sql("INSERT INTO Client (ClientID, ClientCompany, Status) VALUES ('ZMICLI', 'Harbour Ltd', 'Active') ON CONFLICT DO NOTHING;
            INSERT INTO Project (ProjectID, ProjectName, ClientID, ProjectConType, ProjectStatus, Email_Invoice, NoTax, MSTNoItemTax, METNoItemTax, ExpPartofContract, UseCustomInvNum, InvPrefix, InvNum, InvPostFix)
              VALUES ('" & projectID & "', 'Quay survey', 'ZMICLI', 'Hourly', 'Active', 0, 0, 0, 0, 0, -1, '" & projectID & "-', 0, '') ON CONFLICT DO NOTHING;")
    End Sub

    ' Takes the project's invoices out again (invoice review tests elsewhere work on the first listed invoice), with the
    ' entries and schedule lines SeedEntries and the tests give it.
    Private Sub RemoveInvoices(projectID As String)
        host.Sql("DELETE FROM TimeEntry WHERE ProjectID = '" & projectID & "'; DELETE FROM ExpenseLog WHERE ProjectID = '" & projectID & "';
            DELETE FROM BillingScheduleDetail WHERE ProjectID = '" & projectID & "';
            DELETE FROM ManInvDetail WHERE TransactionID IN (SELECT TransactionID FROM TransactionTable WHERE ProjectID = '" & projectID & "');
            DELETE FROM Payment WHERE PayID IN (SELECT PayID FROM TransactionTable WHERE ProjectID = '" & projectID & "');
            DELETE FROM TransactionTable WHERE ProjectID = '" & projectID & "';")
    End Sub

    ' Approved billable entries of the project: time of 2 h and 3 h at 100, ticked as extra work (which a billing schedule
    ' invoice takes up), and expenses of 5 and 10.
    Private Sub SeedEntries(projectID As String)
        host.Sql("UPDATE Project SET METNoItemTax = 0 WHERE ProjectID = '" & projectID & "';
            INSERT INTO Expense (ExpID, ExpCode, ExpSub, ExpDescription, ExpBillable, ExpCost, DefaultGroupID, ExpMarkup, PurchaseTaxRate, Tax1_Rate, Tax2_Rate, Tax3_Rate)
              VALUES ('ZMI:TRIP', 'ZMI', 'TRIP', 'Trip', -1, 0.5, 'ALL', 0, 0, 0, 0, 0) ON CONFLICT DO NOTHING;
            INSERT INTO ExpenseLog (ELID, EmployeeID, ProjectID, ExpID, ELDate, ELUnits, ELCost, ELCostForeign, ELMarkup, ELChgAmt, ELTax1, ELTax2, ELTax3, WUD, ELBillable, ELPosted, ApprovalStatus, CurrencyMultiplier, PurchaseTaxRate, ELDescription)
              VALUES (gen_random_uuid(), 'SUPERVISOR', '" & projectID & "', 'ZMI:TRIP', current_date, 10, 0.5, 0.5, 0, 5, 0, 0, 0, 1, -1, -1, 1, 1, 0, 'Quay trip'),
                     (gen_random_uuid(), 'SUPERVISOR', '" & projectID & "', 'ZMI:TRIP', current_date, 20, 0.5, 0.5, 0, 10, 0, 0, 0, 1, -1, -1, 1, 1, 0, 'Dock trip');
            INSERT INTO TimeEntry (TEID, EmployeeID, ProjectID, ActivityID, TEDate, TEHours, aHours, TEBillRate, TECostRate, WUD, TETax1, TETax2, TETax3, TEBill, ApprovalStatus, TEPosted, TEXtraWork, TEDescription)
              VALUES (gen_random_uuid(), 'SUPERVISOR', '" & projectID & "', 'GEN:ADMIN', current_date, 2, 2, 100, 50, 1, 0, 0, 0, -1, 1, -1, -1, 'Quay soundings'),
                     (gen_random_uuid(), 'SUPERVISOR', '" & projectID & "', 'GEN:ADMIN', current_date, 3, 3, 100, 50, 1, 0, 0, 0, -1, 1, -1, -1, 'Quay drawings');")
    End Sub

    ' In the browser: the manual invoice with the project typed in, filled by the element clicked, shows the total.
    Private Sub OpenManualInvoice(c As Chrome, projectID As String, fill As String, total As String)
        c.Open("Billing/ManualInvoice.aspx")
        c.Type("#txtProjectID", projectID)
        c.Run("window.leftPage = true; __doPostBack('txtProjectID', '')")
        c.WaitFor("return !window.leftPage && document.readyState == 'complete'")
        c.ClickAndWait(fill)
        Assert.Equal(total, c.Run("return document.getElementById('lblTotal').value"))
    End Sub

    ' Unticks the entry in the details pop-up the link opens and saves; the invoice, back, shows the total.
    Private Sub UntickInTheDetails(c As Chrome, link As String, entry As String, total As String)
        c.Click(link)
        Dim invoice = c.SwitchWindow()
        c.Run("var t = arguments[0]; [].forEach.call(document.querySelectorAll('#gridDetails tr'), function (r) { if (r.textContent.indexOf(t) >= 0) r.querySelector('input').click(); })", entry)
        c.Click("#lnkSave")
        c.SwitchWindow(invoice)
        c.WaitFor("return document.readyState == 'complete' && document.getElementById('lblTotal').value == arguments[0]", total)
    End Sub

    ' The project's time entries with their bill status.
    Private Function TimeBilled(projectID As String) As String
        Return host.Sql("SELECT string_agg(TEDescription || ' ' || TEBillStatus, '|' ORDER BY TEDescription) FROM TimeEntry WHERE ProjectID = '" & projectID & "'")
    End Function

    ' Process, its question, Yes.
    Private Sub Process(c As Chrome)
        c.ClickAndWait("#lnkProcess")
        Assert.Contains("time and expense entries of this Project as billed", CStr(c.Run("return document.getElementById('conformationPanel').innerText")))
        c.ClickAndWait("#btnYes")
    End Sub

    <Fact>
    Public Sub ManualInvoiceWithAnItemLineIsPrintedAndListedInInvoiceReview()
        SeedProject("ZMI1")
        Dim b = host.SignIn()
        b.Get("Billing/ManualInvoice.aspx")
        b.Post(Nothing, "__EVENTTARGET", "txtProjectID", "txtProjectID", "ZMI1")
        Assert.Contains("value=""ZMI1-1"" name=""txtInv""", b.Html)
        b.Post(Nothing, "__EVENTTARGET", "lnkAddItem", "grdManualInv$ctl02$txtNewDescription", "Quay soundings",
               "grdManualInv$ctl02$txtNewUnits", "3", "grdManualInv$ctl02$txtNewRate", "40", "grdManualInv$ctl02$txtNewAmount", "120")
        Assert.Contains("value=""$120.00"" name=""lblTotal""", b.Html)
        b.Post(Nothing, "__EVENTTARGET", "lnkPrint")
        Assert.Contains("ReportCenter/Report_View.aspx", b.Html)
        b.Get("ReportCenter/Report_View.aspx")
        Assert.Contains("{TransactionTable.TransactionInvNum} = &#39;ZMI1-1&#39;", b.Html)
        Assert.Contains("<td>Quay soundings</td>", b.Html)
        Assert.Contains("<td>120.0000</td>", b.Html)
        b.Get("Billing/InvReview.aspx")
        b.Post(Nothing, "__EVENTTARGET", "lnkRefresh")
        RemoveInvoices("ZMI1")
        Assert.Contains("Quay survey", b.Html)
    End Sub

    ' An invoice number whose letters make it longer than a Double holds gets the RF reference's check digits exactly.
    <Fact>
    Public Sub LongInvoiceNumberGetsExactRFCheckDigits()
        SeedProject("G8RF")
        host.Sql("UPDATE Project SET InvPrefix = 'G8RFINVOICE' WHERE ProjectID = 'G8RF'")
        Try
            Dim b = host.SignIn()
            b.Get("Billing/ManualInvoice.aspx")
            b.Post(Nothing, "__EVENTTARGET", "txtProjectID", "txtProjectID", "G8RF")
            b.Post(Nothing, "__EVENTTARGET", "lnkAddItem", "grdManualInv$ctl02$txtNewDescription", "Pier survey",
                   "grdManualInv$ctl02$txtNewUnits", "1", "grdManualInv$ctl02$txtNewRate", "50", "grdManualInv$ctl02$txtNewAmount", "50")
            b.Post(Nothing, "__EVENTTARGET", "lnkPrint")
            Assert.Equal("G8RFINVOICE1 RF93G8RFINVOICE1", host.Sql("SELECT TransactionInvNum || ' ' || RFNumber FROM TransactionTable WHERE ProjectID = 'G8RF'"))
        Finally
            RemoveInvoices("G8RF")
        End Try
    End Sub

    ' A project that holds no retainage percent takes none: typed in after one of 10 %, the invoice's retainage and
    ' balance due are its own.
    <Fact>
    Public Sub ProjectWithoutRetainagePercentTypedInAfterOneWithItTakesNoRetainage()
        SeedProject("ZMIR1")
        SeedProject("ZMIR2")
        host.Sql("UPDATE Project SET RetainagePercent = 10, MaxRetainageAmt = 0 WHERE ProjectID = 'ZMIR1'")
        Dim b = host.SignIn()
        b.Get("Billing/ManualInvoice.aspx")
        b.Post(Nothing, "__EVENTTARGET", "txtProjectID", "txtProjectID", "ZMIR1")
        b.Post(Nothing, "__EVENTTARGET", "lnkAddItem", "grdManualInv$ctl02$txtNewDescription", "Quay soundings",
               "grdManualInv$ctl02$txtNewUnits", "1", "grdManualInv$ctl02$txtNewRate", "100", "grdManualInv$ctl02$txtNewAmount", "100")
        Assert.Contains("value=""$10.00"" name=""txtRetainage""", b.Html)
        b.Post(Nothing, "__EVENTTARGET", "txtProjectID", "txtProjectID", "ZMIR2")
        Assert.Contains("value=""$0.00"" name=""txtRetainage""", b.Html)
        Assert.Contains("value=""$100.00"" name=""lblBalDue""", b.Html)
    End Sub

    ' Two users at the manual invoice at once: the invoice one of them prints is stored with its own project's client.
    <Fact>
    Public Sub ManualInvoiceOfOneOfTwoUsersAtOnceKeepsItsClient()
        SeedProject("ZMIG7A")
        SeedProject("ZMIG7B")
        host.Sql("INSERT INTO Client (ClientID, ClientCompany, Status) VALUES ('ZG7CLI', 'Dock Ltd', 'Active') ON CONFLICT DO NOTHING;
            UPDATE Project SET ClientID = 'ZG7CLI' WHERE ProjectID = 'ZMIG7B';")
        Dim a = host.SignIn()
        Dim b = host.SignIn()
        a.Get("Billing/ManualInvoice.aspx")
        a.Post(Nothing, "__EVENTTARGET", "txtProjectID", "txtProjectID", "ZMIG7A")
        b.Get("Billing/ManualInvoice.aspx")
        b.Post(Nothing, "__EVENTTARGET", "txtProjectID", "txtProjectID", "ZMIG7B")
        a.Post(Nothing, "__EVENTTARGET", "lnkAddItem", "grdManualInv$ctl02$txtNewDescription", "Quay soundings",
               "grdManualInv$ctl02$txtNewUnits", "3", "grdManualInv$ctl02$txtNewRate", "40", "grdManualInv$ctl02$txtNewAmount", "120")
        a.Post(Nothing, "__EVENTTARGET", "lnkPrint")
        Try
            Assert.Equal("ZMICLI", host.Sql("SELECT ClientID FROM TransactionTable WHERE ProjectID = 'ZMIG7A'"))
        Finally
            RemoveInvoices("ZMIG7A")
        End Try
    End Sub

    ' Two users at the manual invoice: a line one of them has added is on the invoice that user prints after the other opens it.
    <Fact>
    Public Sub ManualInvoiceLineStaysWhenAnotherUserOpensTheManualInvoice()
        SeedProject("ZMIG24A")
        SeedProject("ZMIG24B")
        Dim a = host.SignIn()
        Dim b = host.SignIn()
        a.Get("Billing/ManualInvoice.aspx")
        a.Post(Nothing, "__EVENTTARGET", "txtProjectID", "txtProjectID", "ZMIG24A")
        a.Post(Nothing, "__EVENTTARGET", "lnkAddItem", "grdManualInv$ctl02$txtNewDescription", "Quay soundings",
               "grdManualInv$ctl02$txtNewUnits", "3", "grdManualInv$ctl02$txtNewRate", "40", "grdManualInv$ctl02$txtNewAmount", "120")
        b.Get("Billing/ManualInvoice.aspx")
        b.Post(Nothing, "__EVENTTARGET", "txtProjectID", "txtProjectID", "ZMIG24B")
        a.Post(Nothing, "__EVENTTARGET", "lnkPrint")
        Try
            Assert.Equal("Quay soundings", host.Sql("SELECT string_agg(d.ManInvDetailDesc, '|') FROM ManInvDetail d JOIN TransactionTable t ON t.TransactionID = d.TransactionID WHERE t.ProjectID = 'ZMIG24A'"))
        Finally
            RemoveInvoices("ZMIG24A")
        End Try
    End Sub

    ' Filled with more entries than a grid page holds, the line on page two shows its own income account.
    <Fact>
    Public Sub ManualInvoiceLineOnPageTwoShowsItsOwnIncomeAccount()
        SeedProject("ZMIG23")
        host.Sql("INSERT INTO AccountList (AccountID, AccountTypeID, AccountName, IsInActive) SELECT 'ZG23-INC', AccountTypeID, 'Pier income', 0 FROM AccountTypeList WHERE AccountTypeName = 'Income' ON CONFLICT DO NOTHING;
            INSERT INTO TimeEntry (TEID, EmployeeID, ProjectID, ActivityID, TEDate, TEHours, aHours, TEBillRate, TECostRate, WUD, TETax1, TETax2, TETax3, TEBill, ApprovalStatus, TEPosted, TEXtraWork, TEDescription, IncomeAccountID)
              SELECT gen_random_uuid(), 'SUPERVISOR', 'ZMIG23', 'GEN:ADMIN', current_date - 1, 1, 1, 100, 50, 1, 0, 0, 0, -1, 1, -1, 0, 'Quay soundings ' || n, NULL FROM generate_series(1, 15) n
              UNION ALL SELECT gen_random_uuid(), 'SUPERVISOR', 'ZMIG23', 'GEN:ADMIN', current_date, 1, 1, 100, 50, 1, 0, 0, 0, -1, 1, -1, 0, 'Last soundings', 'ZG23-INC';")
        Try
            Dim b = host.SignIn()
            Dim from = Date.Today.AddDays(-1)
            b.Get("Billing/ManualInvoice.aspx")
            b.Post(Nothing, "__EVENTTARGET", "txtProjectID", "txtProjectID", "ZMIG23")
            b.Post(Nothing, "__EVENTTARGET", "lnkRefreshTE", "ddTEDayFrom", from.Day.ToString, "ddTEMonthFrom", from.Month.ToString, "ddTEYearFrom", from.Year.ToString)
            b.Post(Nothing, "__EVENTTARGET", "grdManualInv$ctl18$ctl01")
            Assert.Contains("value=""Last soundings""", b.Html)
            Assert.Contains("selected=""selected"" value=""ZG23-INC""", b.Html)
        Finally
            RemoveInvoices("ZMIG23")
        End Try
    End Sub

    ' Grouped by item, an activity billed at rate 0 (a holiday) is a line of 0: the other entries still fill the invoice.
    <Fact>
    Public Sub ManualInvoiceGroupedByItemFillsWithAnActivityAtRateZero()
        SeedProject("ZMIG7C")
        SeedEntries("ZMIG7C")
        host.Sql("INSERT INTO TimeEntry (TEID, EmployeeID, ProjectID, ActivityID, TEDate, TEHours, aHours, TEBillRate, TECostRate, WUD, TETax1, TETax2, TETax3, TEBill, ApprovalStatus, TEPosted, TEXtraWork, TEDescription)
              VALUES (gen_random_uuid(), 'SUPERVISOR', 'ZMIG7C', 'GEN:HOL', current_date, 8, 8, 0, 50, 1, 0, 0, 0, -1, 1, -1, 0, 'Quay holiday');")
        Try
            Dim b = host.SignIn()
            b.Get("Billing/ManualInvoice.aspx")
            b.Post(Nothing, "__EVENTTARGET", "txtProjectID", "txtProjectID", "ZMIG7C")
            b.Post(Nothing, "__EVENTTARGET", "lnkRefreshTE", "chkGroupbyItem", "on")
            Assert.Contains("value=""$515.00"" name=""lblTotal""", b.Html)
        Finally
            RemoveInvoices("ZMIG7C")
        End Try
    End Sub

    ' A project whose service line taxes are left out of its main service tax but whose expense line taxes are not: the main
    ' expense tax (10 %) is taken on the expenses with their line tax (15 + 1.50).
    <Fact>
    Public Sub MainExpenseTaxFollowsTheProjectsExpenseLineTaxSetting()
        SeedProject("ZMI57")
        SeedEntries("ZMI57")
        host.Sql("UPDATE Project SET MSTNoItemTax = -1, MainExpenseTax = 10 WHERE ProjectID = 'ZMI57';
            UPDATE ExpenseLog SET ELTax1 = 10 WHERE ProjectID = 'ZMI57';")
        Try
            Dim b = host.SignIn()
            b.Get("Billing/ManualInvoice.aspx")
            b.Post(Nothing, "__EVENTTARGET", "txtProjectID", "txtProjectID", "ZMI57")
            b.Post(Nothing, "__EVENTTARGET", "lnkRefreshTE")
            Assert.Contains("value=""$1.65"" name=""txtMET""", b.Html)
        Finally
            RemoveInvoices("ZMI57")
        End Try
    End Sub

    ' The expense log writes no write-up/down: the invoice takes the new data file's default of 1.
    <Fact>
    Public Sub ManualInvoiceLoadsAnApprovedExpenseWithItsAmount()
        SeedProject("ZMI3")
        ' Numbers as the editors store them (0, not empty); the project approves its expenses itself.
        host.Sql("INSERT INTO Expense (ExpID, ExpCode, ExpSub, ExpDescription, ExpBillable, ExpCost, DefaultGroupID) VALUES ('ZMI:MIL', 'ZMI', 'MIL', 'Mileage', -1, 0.5, 'ALL') ON CONFLICT DO NOTHING;
            DO $$ DECLARE t text; c text; BEGIN FOR t, c IN SELECT table_name, column_name FROM information_schema.columns
              WHERE table_name IN ('project', 'expense') AND data_type IN ('smallint', 'integer', 'numeric', 'double precision') LOOP
              EXECUTE format('UPDATE %I SET %I = 0 WHERE %I IS NULL', t, c, c); END LOOP; END $$;
            UPDATE Project SET AutoApproveEL = -1 WHERE ProjectID = 'ZMI3';")
        Dim b = host.SignIn()
        b.Get("TimeExpense/EL1.aspx")
        b.Post("cmdNew")
        b.Post("cmdSave", "txtEmpProj", "SUPERVISOR", "txtEmpProj2", "ZMI3", "txtExpense", "ZMI:MIL", "txtUnits", "10", "txtCost", "0.5", "txtForeignCost", "0.5", "txtELDescription", "Quay trip")
        Assert.Equal("-1", host.Sql("SELECT ELPosted FROM ExpenseLog WHERE ELDescription = 'Quay trip'"))
        b.Get("Billing/ManualInvoice.aspx")
        b.Post(Nothing, "__EVENTTARGET", "txtProjectID", "txtProjectID", "ZMI3")
        b.Post(Nothing, "__EVENTTARGET", "lnkRefreshTE")
        Assert.Contains("value=""$5.00"" name=""lblTotal""", b.Html)
    End Sub

    ' Time and expense details in the browser: an entry unticked in either pop-up and saved is off the invoice the manual
    ' invoice shows on its return, and stays unbilled when the invoice is processed (Process, its question, Yes); the
    ' invoice is stored with the project's client.
    <Fact>
    Public Sub EntriesUntickedInTheDetailsStayUnbilledWhenTheManualInvoiceIsProcessed()
        SeedProject("ZMI4")
        SeedEntries("ZMI4")
        Try
            Using c = Chrome.SignIn(host)
                OpenManualInvoice(c, "ZMI4", "#lnkRefreshTE", "$515.00")
                UntickInTheDetails(c, "#lnkTD", "Quay drawings", "$215.00")
                UntickInTheDetails(c, "#lnkExpDetails", "Dock trip", "$205.00")
                Process(c)
            End Using
            Assert.Equal("205.0000 ZMICLI", host.Sql("SELECT TransactionInvBillAmt || ' ' || ClientID FROM TransactionTable WHERE ProjectID = 'ZMI4'"))
            Assert.Equal("Quay drawings N|Quay soundings P", TimeBilled("ZMI4"))
            Assert.Equal("Dock trip N|Quay trip P", host.Sql("SELECT string_agg(ELDescription || ' ' || ELBilled, '|' ORDER BY ELDescription) FROM ExpenseLog WHERE ProjectID = 'ZMI4'"))
        Finally
            RemoveInvoices("ZMI4")
        End Try
    End Sub

    ' A billing schedule line (1,000, as its screen saves it) picked in the browser shows at once with the entries it takes
    ' up; a time entry unticked in the details then is off the invoice built again on the return, the line kept; Process,
    ' Yes bills the line with the invoice and leaves the unticked entry unbilled.
    <Fact>
    Public Sub ScheduleLineInvoiceKeepsTheLineAndLeavesAnEntryUntickedInTheDetailsUnbilled()
        SeedProject("ZMI7")
        SeedEntries("ZMI7")
        host.Sql("INSERT INTO BillingScheduleDetail (BSDCounter, ProjectID, BSDBillNum, BSDAmount, BSDPercent, BSDInclExp, BSDInclExtra, BSDRetainerAppliedAmt, BSDRetainerAppliedPerc, BSShowNotesonInv, calc_BSDNetBill)
              VALUES (gen_random_uuid(), 'ZMI7', '1', 1000, 0, 0, 0, 0, 0, 0, 1000);")
        Try
            Using c = Chrome.SignIn(host)
                OpenManualInvoice(c, "ZMI7", "#ddBillingSchedule option[value='1']", "$1,515.00")
                UntickInTheDetails(c, "#lnkTD", "Quay drawings", "$1,215.00")
                Process(c)
            End Using
            Assert.Equal("1215.0000 P", host.Sql("SELECT TransactionInvBillAmt || ' ' || BSDStatus FROM TransactionTable t JOIN BillingScheduleDetail b ON b.TransactionID = t.TransactionID WHERE t.ProjectID = 'ZMI7'"))
            Assert.Equal("Quay drawings N|Quay soundings P", TimeBilled("ZMI7"))
        Finally
            RemoveInvoices("ZMI7")
        End Try
    End Sub

    ' A payment taken with the invoice whose date is left blank in the Paid Today pop-up: the invoice is saved, and the
    ' amounts to date that it can't work out are said to be left out.
    <Fact>
    Public Sub InvoiceWithAnUndatedPaymentSaysItsAmountsToDateWereNotUpdated()
        SeedProject("ZMI78")
        Try
            Dim b = host.SignIn()
            b.Get("Billing/frmPaymentDetail.aspx?pPaidToday=40&pTotal=100")
            b.Post(Nothing, "__EVENTTARGET", "lnkSave", "cmbDDMonth", "MM", "cmbDDDay", "DD", "cmbDDYear", "YYYY")
            b.Get("Billing/ManualInvoice.aspx")
            b.Post(Nothing, "__EVENTTARGET", "txtProjectID", "txtProjectID", "ZMI78")
            b.Post(Nothing, "__EVENTTARGET", "lnkAddItem", "grdManualInv$ctl02$txtNewDescription", "Quay soundings",
                   "grdManualInv$ctl02$txtNewUnits", "1", "grdManualInv$ctl02$txtNewRate", "100", "grdManualInv$ctl02$txtNewAmount", "100")
            b.Post(Nothing, "__EVENTTARGET", "lnkPrint", "mskPaidToday", "$40.00")
            Assert.Equal("100.0000", host.Sql("SELECT TransactionInvBillAmt FROM TransactionTable WHERE ProjectID = 'ZMI78' AND PayID IS NULL"))
            Assert.Contains("alert( 'The invoice was saved, but its amounts to date could not be updated.')", b.Html)
        Finally
            RemoveInvoices("ZMI78")
        End Try
    End Sub

    ' The manual invoice of a project of client "Smith & Sons", filled from a budget or (isEstimate -1) an estimate with
    ' the activities given, sorted after the other tests' budgets and taken out again.
    Private Function InvoiceFromBudget(projectID As String, budgetID As String, isEstimate As String, activities As String) As Browser
        host.Sql("INSERT INTO Client (ClientID, ClientCompany, Status) VALUES ('ZMIG8CLI', 'Smith & Sons', 'Active') ON CONFLICT DO NOTHING;
            INSERT INTO Project (ProjectID, ProjectName, ClientID, ProjectConType, ProjectStatus, Email_Invoice, NoTax, MSTNoItemTax, METNoItemTax, ExpPartofContract, UseCustomInvNum, InvPrefix, InvNum, InvPostFix)
              VALUES ('" & projectID & "', 'Pier survey', 'ZMIG8CLI', 'Hourly', 'Active', 0, 0, 0, 0, 0, -1, '" & projectID & "-', 0, '') ON CONFLICT DO NOTHING;
            INSERT INTO Budget (BudgetID, BudgetGroupDesc, Status, IsEstimate) VALUES ('" & budgetID & "', 'Pier', 'Active', " & isEstimate & ");
            INSERT INTO BudgetActivity (BAID, BudgetID, ActivityID, EGID, EmployeeID, BAHours, BARate, BACostRate, BADescription, BATax1_Rate, BATax2_Rate, BATax3_Rate) VALUES " & activities)
        Try
            Dim b = host.SignIn()
            b.Get("Billing/ManualInvoice.aspx")
            b.Post(Nothing, "__EVENTTARGET", "txtProjectID", "txtProjectID", projectID)
            Dim list = If(isEstimate = "-1", "ddEstimate", "ddBudget")
            b.Post(Nothing, "__EVENTTARGET", list, list, budgetID)
            Return b
        Finally
            host.Sql("DELETE FROM BudgetActivity WHERE BudgetID = '" & budgetID & "'; DELETE FROM Budget WHERE BudgetID = '" & budgetID & "';")
        End Try
    End Function

    ' A budget line with no tax rates is not taxed at the rate of the line before it; the total counts the tax.
    <Fact>
    Public Sub BudgetLineWithoutTaxRatesIsNotTaxedOnTheManualInvoice()
        Dim b = InvoiceFromBudget("ZMIG8B", "ZZG8-BUD", "0", "(gen_random_uuid(), 'ZZG8-BUD', 'GEN:ADMIN', 'ALL', '', 1, 100, 50, 'Taxed line', 10, 0, 0),
            (gen_random_uuid(), 'ZZG8-BUD', 'GEN:ADMIN', 'ALL', '', 2, 100, 50, 'Untaxed line', NULL, NULL, NULL);")
        Assert.Contains("value=""$10.00"" name=""txtServiceTaxAmt""", b.Html)
        Assert.Contains("value=""$310.00"" name=""lblTotal""", b.Html)
    End Sub

    ' A budget invoice of a project not yet billed takes nothing off: its Less Amount Billed line is 0, not the project's
    ' expense tax on the budget's expense line (10 % of 100).
    <Fact>
    Public Sub BudgetInvoiceOfAProjectNotYetBilledTakesNothingOff()
        SeedProject("ZMI62")
        host.Sql("UPDATE Project SET MainExpenseTax = 10 WHERE ProjectID = 'ZMI62';
            INSERT INTO Budget (BudgetID, BudgetGroupDesc, Status, IsEstimate) VALUES ('ZZ62-BUD', 'Quay', 'Active', 0);
            INSERT INTO BudgetExpense (BEID, BudgetID, ExpID, EGID, EmployeeID, BEUnits, BEAmt, BEMarkUp, BEDescription, BETax1_Rate, BETax2_Rate, BETax3_Rate)
              VALUES (gen_random_uuid(), 'ZZ62-BUD', 'ZMI:TRIP', 'ALL', '', 4, 25, 0, 'Quay trips', 0, 0, 0);")
        Try
            Dim b = host.SignIn()
            b.Get("Billing/ManualInvoice.aspx")
            b.Post(Nothing, "__EVENTTARGET", "txtProjectID", "txtProjectID", "ZMI62")
            b.Post(Nothing, "__EVENTTARGET", "ddBudget", "ddBudget", "ZZ62-BUD")
            Assert.Contains("value=""Less Amount Billed"" name=""grdManualInv$ctl03$txtNewDescription""", b.Html)
            Assert.Contains("value=""0"" name=""grdManualInv$ctl03$txtNewAmount""", b.Html)
        Finally
            host.Sql("DELETE FROM BudgetExpense WHERE BudgetID = 'ZZ62-BUD'; DELETE FROM Budget WHERE BudgetID = 'ZZ62-BUD';")
        End Try
    End Sub

    ' An estimate fills the invoice with its lines, and the bill-to box shows the client's name as stored.
    <Fact>
    Public Sub EstimateInvoiceShowsTheEstimateTotalAndTheClientAsStored()
        Dim b = InvoiceFromBudget("ZMIG8E", "ZZG8-EST", "-1", "(gen_random_uuid(), 'ZZG8-EST', 'GEN:ADMIN', 'ALL', '', 10, 100, 50, 'Estimated survey', NULL, NULL, NULL);")
        Assert.Contains("value=""$1,000.00"" name=""lblTotal""", b.Html)
        Assert.Contains("value=""Smith &amp; Sons", b.Html)
    End Sub

    <Fact>
    Public Sub BalanceForwardEnteredFromProjectHistoryCountsInItsTotal()
        SeedProject("ZMI2")
        Dim b = host.SignIn()
        b.Get("Project/ProjectEdit.aspx?ProjectID=ZMI2")
        b.Get("Project/ProjectHistory.aspx")
        Assert.Contains("CreateManualInvoice.aspx?fBBFInvNum=", b.Html)
        b.Get("Billing/CreateManualInvoice.aspx?fBBFInvNum=")
        b.Post(Nothing, "__EVENTTARGET", "lnkProcess", "txtservicebilled", "500", "txtpaid", "200")
        Assert.Contains("Invoice Number: ZMI2-1", b.Html)
        b.Get("Project/ProjectHistory.aspx")
        ' Once entered, the opening balance is edited, not entered again: the popup shows its amounts.
        Assert.Contains("value=""Edit Opening Balance""", b.Html)
        Assert.Contains("CreateManualInvoice.aspx?fBBFInvNum=ZMI2-1", b.Html)
        Dim history = b.Html
        b.Get("Billing/CreateManualInvoice.aspx?fBBFInvNum=ZMI2-1")
        RemoveInvoices("ZMI2")
        Assert.Contains("Total: $300.00", history)
        Assert.Contains("value=""$500.00"" name=""txtservicebilled""", b.Html)
    End Sub

    ' Saved again with the service amount cleared and an expense amount added, the opening balance keeps just the expense line.
    <Fact>
    Public Sub BalanceForwardSavedAgainKeepsOnlyTheLinesNowEntered()
        SeedProject("ZMIG1")
        Try
            Dim b = host.SignIn()
            b.Get("Project/ProjectEdit.aspx?ProjectID=ZMIG1")
            b.Get("Billing/CreateManualInvoice.aspx?fBBFInvNum=")
            b.Post(Nothing, "__EVENTTARGET", "lnkProcess", "txtservicebilled", "500")
            b.Get("Billing/CreateManualInvoice.aspx?fBBFInvNum=ZMIG1-1")
            b.Post(Nothing, "__EVENTTARGET", "lnkProcess", "txtservicebilled", "0", "txtexpensebilled", "300")
            Assert.Equal("300.0000", host.Sql("SELECT string_agg(ManInvDetailAmt::text, '|') FROM ManInvDetail d JOIN TransactionTable t ON t.TransactionID = d.TransactionID WHERE t.ProjectID = 'ZMIG1'"))
        Finally
            RemoveInvoices("ZMIG1")
        End Try
    End Sub

    ' In the browser: the history, refreshed as the opening balance pop-up refreshes its opener once saved, lists the new invoice.
    <Fact>
    Public Sub BalanceForwardIsListedInTheHistoryItsPopUpRefreshes()
        SeedProject("ZMI6")
        Try
            Using c = Chrome.SignIn(host)
                c.Open("Project/ProjectEdit.aspx?ProjectID=ZMI6")
                c.Open("Project/ProjectHistory.aspx")
                Dim b = host.SignIn()
                b.Get("Project/ProjectEdit.aspx?ProjectID=ZMI6")
                b.Get("Billing/CreateManualInvoice.aspx?fBBFInvNum=")
                b.Post(Nothing, "__EVENTTARGET", "lnkProcess", "txtservicebilled", "800", "txtpaid", "250")
                Assert.Contains("window.opener.RefreshOpener()", b.Html)
                c.Run("RefreshOpener()")
                c.WaitFor("return document.readyState == 'complete' && document.getElementById('grdProjectHistory').textContent.indexOf('ZMI6-1') >= 0")
            End Using
        Finally
            RemoveInvoices("ZMI6")
        End Try
    End Sub

    <Fact>
    Public Sub ChangeAddressPopupSavesTheClientsNewAddress()
        SeedProject("ZMI3")
        Dim b = host.SignIn()
        b.Get("Client/ChangeClientAddress.aspx?ClientID=ZMICLI")
        b.Post(Nothing, "__EVENTTARGET", "lnkSave", "txtCliSt1", "12 Harbour Road", "txtCliCity", "Leeds")
        b.Get("Client/ChangeClientAddress.aspx?ClientID=ZMICLI")
        Assert.Contains("value=""12 Harbour Road"" name=""txtCliSt1""", b.Html)
        Assert.Contains("value=""Leeds"" name=""txtCliCity""", b.Html)
    End Sub
End Class
