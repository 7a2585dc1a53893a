Imports System.Net
Imports System.Text.RegularExpressions
Imports Xunit

''' <summary>Time and expense entry (sheet view, expense log, simple time card and expense log, timer) and budgets.</summary>
<Collection("WebSuite")>
Public Class TimeExpenseTests
    Private ReadOnly host As WebSuiteHost
    Private Shared seeded As Boolean

    Public Sub New(host As WebSuiteHost)
        Me.host = host
        If seeded Then Return
        seeded = True
        ' A project, an activity and an expense code (numbers as the editors store them: 0, not empty).
        host.Sql("INSERT INTO Client (ClientID) VALUES ('TEC1');" &
                 "INSERT INTO Project (ProjectID, ClientID, ProjectName, ProjectStatus, ProjectConType) VALUES ('TEP1', 'TEC1', 'Site', 'Active', 'Hourly'), ('TEP2', 'TEC1', 'Fee', 'Active', 'Fixed Fee');" &
                 "INSERT INTO Activity (ActivityID, ActivityCode, ActivitySub, ActivityDescription, ActivityBillable, DefaultGroupID) VALUES ('TE:DES', 'TE', 'DES', 'Design', -1, 'ALL');" &
                 "INSERT INTO Expense (ExpID, ExpCode, ExpSub, ExpDescription, ExpBillable, ExpCost, DefaultGroupID) VALUES ('TE:MIL', 'TE', 'MIL', 'Mileage', -1, 0.5, 'ALL');" &
                 "INSERT INTO Expense (ExpID, ExpCode, ExpSub, ExpDescription, ExpBillable, ExpCost, ExpMarkup, Tax1_Rate, PurchaseTaxRate, Reimbursable, DefaultGroupID) VALUES ('TE:HOT', 'TE', 'HOT', 'Hotel', -1, 20, 20, 10, 25, -1, 'ALL');" &
                 "INSERT INTO Project (ProjectID, ClientID, ProjectName, ProjectStatus, ProjectConType, BudgetID, Use_EmpfromBudgetOnly) VALUES ('TEPG2', 'TEC1', 'Budget staff', 'Active', 'Hourly', 'BG2', -1);" &
                 "INSERT INTO BudgetExpense (BEID, BudgetID, EGID) VALUES (gen_random_uuid(), 'BG2', 'EGG2'); INSERT INTO EmployeeGroupDetail (EGDetailID, EGID, EmployeeID) VALUES (gen_random_uuid(), 'EGG2', 'G2OTHER');" &
                 "DO $$ DECLARE t text; c text; BEGIN FOR t, c IN SELECT table_name, column_name FROM information_schema.columns " &
                 "WHERE table_name IN ('client', 'project', 'activity', 'expense') AND data_type IN ('smallint', 'integer', 'numeric', 'double precision') LOOP " &
                 "EXECUTE format('UPDATE %I SET %I = 0 WHERE %I IS NULL', t, c, c); END LOOP; END $$;")
    End Sub

    Private Shared Function Value(b As Browser, name As String) As String
        Dim tag = Regex.Match(b.Html, "<input[^>]*name=""" & Regex.Escape(name) & """[^>]*>").Value
        Return WebUtility.HtmlDecode(Regex.Match(tag, "value=""([^""]*)""").Groups(1).Value)
    End Function

    ''' <summary>The grid row (postback name prefix) whose text holds the given description.</summary>
    Private Shared Function Row(b As Browser, grid As String, text As String) As String
        For Each m As Match In Regex.Matches(b.Html, "(?s)<tr[^>]*>.*?</tr>")
            If m.Value.Contains(text) Then Return Regex.Match(m.Value, grid & "\$ctl\d+").Value
        Next
        Return ""
    End Function

    ''' <summary>The grid row (name prefix) of the input box holding the given value, or of the first empty box when value is "".</summary>
    Private Shared Function InputRow(b As Browser, grid As String, box As String, value As String) As String
        For Each m As Match In Regex.Matches(b.Html, "<input[^>]*name=""(" & grid & "\$ctl\d+)\$" & box & """[^>]*>")
            If If(value = "", Not m.Value.Contains("value="), m.Value.Contains("value=""" & value & """")) Then Return m.Groups(1).Value
        Next
        Return ""
    End Function

    Private Shared Function RowCount(b As Browser, text As String) As Integer
        Return Regex.Matches(b.Html, "(?s)<tr[^>]*>(?:(?!</tr>).)*" & Regex.Escape(text)).Count
    End Function

    <Fact>
    Public Sub SheetViewSavesUpdatesCopiesAndDeletesTimeEntries()
        Dim b = host.SignIn()
        b.Get("TimeExpense/TC1_AJAX.aspx")
        b.Post("cmdNew")
        b.Post("cmdSave", "txtEmpProj", "SUPERVISOR", "txtEmpProj2", "TEP1", "txtActivity", "TE:DES", "txtaHours", "3", "txtTEDescription", "Sheet layout")
        b.Post("cmdRefresh")
        Dim r = Row(b, "gridTE", "Sheet layout")
        Assert.NotEqual("", r)
        b.Post(Nothing, "__EVENTTARGET", r & "$ctl00")
        Assert.Equal("3", Value(b, "txtaHours"))
        b.Post("cmdUpdate", "txtaHours", "5", "txtTEDescription", "Sheet rework")
        b.Post("cmdRefresh")
        Assert.Contains("5.0000", b.Html)
        r = Row(b, "gridTE", "Sheet rework")
        b.Post(Nothing, "__EVENTTARGET", "LnkPaste", r & "$chkSelected", "on")
        b.Post(Nothing, "__EVENTTARGET", "LnkPaste", r & "$chkSelected", "on")
        Assert.Equal(2, RowCount(b, "Sheet rework"))
        b.Post(Nothing, "__EVENTTARGET", Row(b, "gridTE", "Sheet rework") & "$ctl00")
        b.Post("cmdDelete")
        b.Post("cmdRefresh")
        Assert.Equal(1, RowCount(b, "Sheet rework"))
    End Sub

    ' A paste special to an employee group and into a project that requires a memo copies the entry that has a memo and
    ' leaves out the one without (the rule of the project the copies go to, not of the one they come from).
    <Fact>
    Public Sub GroupPasteIntoAMemoProjectCopiesOnlyTheEntryWithAMemo()
        host.Sql("CREATE TEMP TABLE memo_project AS SELECT * FROM Project WHERE ProjectID = 'TEP1'; UPDATE memo_project SET ProjectID = 'G2MEMO', TEMemoRequired = -1; INSERT INTO Project SELECT * FROM memo_project; DROP TABLE memo_project;" &
                 "INSERT INTO EmployeeGroup (EGID, EGName) VALUES ('G2GROUP', 'Paste group'); INSERT INTO EmployeeGroupDetail (EGDetailID, EGID, EmployeeID) VALUES (gen_random_uuid(), 'G2GROUP', 'SUPERVISOR')")
        Dim b = host.SignIn()
        b.Get("TimeExpense/TC1_AJAX.aspx")
        For Each description In {"G2 with memo", "G2 without memo"}
            b.Post("cmdNew")
            b.Post("cmdSave", "txtEmpProj", "SUPERVISOR", "txtEmpProj2", "TEP1", "txtActivity", "TE:DES", "txtaHours", "2", "txtTEDescription", description)
        Next
        host.Sql("UPDATE TimeEntry SET TEMemo = 'Site visit' WHERE TEDescription = 'G2 with memo'")
        b.Post("cmdRefresh")
        Dim sheet = b.Html, sheetUrl = b.Url
        b.Get("TimeExpense/Pastespecial.aspx")
        ' (The boxes whose click script names "checked" are posted only as set here.)
        b.Post("cmdOk", "chkPasteEG", "on", "txt_PasteEG", "G2GROUP", "chkPasteProjID", "on", "txt_PasteProjID", "G2MEMO", "chkPasteEmpID", Nothing, "chkDecr", Nothing, "chkIncrTE", Nothing)
        b.Html = sheet : b.Url = sheetUrl
        b.Post(Nothing, Row(b, "gridTE", "G2 with memo") & "$chkSelected", "on", Row(b, "gridTE", "G2 without memo") & "$chkSelected", "on")
        Assert.Equal("G2 with memo", host.Sql("SELECT string_agg(TEDescription, ',') FROM TimeEntry WHERE ProjectID = 'G2MEMO'"))
    End Sub

    ' A time entry for a project whose ID holds an apostrophe is saved like any other.
    <Fact>
    Public Sub TimeEntryForAProjectIdWithAnApostropheIsSaved()
        host.Sql("CREATE TEMP TABLE apostrophe_project AS SELECT * FROM Project WHERE ProjectID = 'TEP1'; UPDATE apostrophe_project SET ProjectID = 'O''NEILG8'; INSERT INTO Project SELECT * FROM apostrophe_project; DROP TABLE apostrophe_project;")
        Dim b = host.SignIn()
        b.Get("TimeExpense/TC1_AJAX.aspx")
        b.Post("cmdNew")
        b.Post("cmdSave", "txtEmpProj", "SUPERVISOR", "txtEmpProj2", "O'NEILG8", "txtActivity", "TE:DES", "txtaHours", "3", "txtTEDescription", "Quay survey")
        Assert.Equal("1", host.Sql("SELECT COUNT(*) FROM TimeEntry WHERE ProjectID = 'O''NEILG8'"))
    End Sub

    ' An update on the sheet that changes the activity to a code no activity has is refused with a message; the entry is kept as it was.
    <Fact>
    Public Sub SheetViewRefusesAnUpdateToAnActivityCodeThatDoesNotExist()
        Dim b = host.SignIn()
        b.Get("TimeExpense/TC1_AJAX.aspx")
        b.Post("cmdNew")
        b.Post("cmdSave", "txtEmpProj", "SUPERVISOR", "txtEmpProj2", "TEP1", "txtActivity", "TE:DES", "txtaHours", "3", "txtTEDescription", "H69 survey")
        b.Post("cmdRefresh")
        b.Post(Nothing, "__EVENTTARGET", Row(b, "gridTE", "H69 survey") & "$ctl00")
        b.Post("cmdUpdate", "txtActivity", "TE:NONE", "txtaHours", "4")
        Assert.Contains("alert( 'Invalid Activity ID.')", b.Html)
        Assert.Equal("TE:DES|3", host.Sql("SELECT ActivityID || '|' || aHours::float FROM TimeEntry WHERE TEDescription = 'H69 survey'"))
    End Sub

    ' An extra-work entry (2 h at cost 40) is booked into the project's extra labor cost, and its delete takes it out again.
    <Fact>
    Public Sub ExtraWorkEntryIsBookedAndBackedOutOfTheProjectTotals()
        Dim b = host.SignIn()
        b.Get("TimeExpense/TC1_AJAX.aspx")
        b.Post("cmdNew")
        b.Post("cmdSave", "txtEmpProj", "SUPERVISOR", "txtEmpProj2", "TEP2", "txtActivity", "TE:DES", "txtaHours", "2", "txtTEHours", "2",
               "txtTEBillRate", "100", "txtTECostRate", "40", "chkXtra", "on", "txtTEDescription", "Extra survey")
        Assert.Equal("80", host.Sql("SELECT calc_TotLaborCostExtra::float FROM Project WHERE ProjectID = 'TEP2'"))
        b.Post("cmdRefresh")
        b.Post(Nothing, "__EVENTTARGET", Row(b, "gridTE", "Extra survey") & "$ctl00")
        b.Post("cmdDelete")
        Assert.Equal("0", host.Sql("SELECT calc_TotLaborCostExtra::float FROM Project WHERE ProjectID = 'TEP2'"))
    End Sub

    ' With security on, a user who may not edit approved entries cannot delete, from the sheet, an approved entry that has no bill status.
    <Fact>
    Public Sub SheetViewKeepsAnApprovedEntryWithoutBillStatusFromAUserWhoMayNotEditApprovedEntries()
        ' Module 8 (time entry), all 38 slots: slot 16, edit approved entries, off (and 26 and 34-37, which restrict when on, off).
        AsSheetUser("H71D", "UPDATE SecurityTable SET Settings = '1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|0|1|1|1|1|1|1|1|1|1|0|1|1|1|1|1|1|1|0|0|0|0|' WHERE ModuleID = 8 AND EmployeeID = 'H71D';
                  INSERT INTO TimeEntry (TEID, EmployeeID, ProjectID, ActivityID, TEDescription, TEDate, TEHours, aHours, TEBillRate, TECostRate, WUD, TETax1, TETax2, TETax3, TEBill, ApprovalStatus, TEPosted)
                    VALUES (gen_random_uuid(), 'H71D', 'TEP1', 'TE:DES', 'H71 approved', current_date, 2, 2, 0, 0, 1, 0, 0, 0, 0, 1, -1)",
                    Sub(clerk)
                        clerk.Get("TimeExpense/TC1_AJAX.aspx")
                        clerk.Post("cmdRefresh", "txtEmpProj", "H71D")
                        Dim r = Row(clerk, "gridTE", "H71 approved")
                        Assert.NotEqual("", r)
                        clerk.Post(r & "$imgDeleteButton", r & "$chkSelected", "on")
                    End Sub)
        Assert.Equal("1", host.Sql("SELECT COUNT(*) FROM TimeEntry WHERE TEDescription = 'H71 approved'"))
    End Sub

    ' A plain employee, with the rights the Security screen gives a new one (editing limited to their own time among them),
    ' signed in while security is on, saves an entry on the sheet view and sees it listed after Refresh.
    <Fact>
    Public Sub SheetViewListsTheOwnEntryOfAnEmployeeSignedInWithSecurityOn()
        AsSheetUser("S71E", Nothing,
                    Sub(clerk)
                        clerk.Get("TimeExpense/TC1_AJAX.aspx")
                        clerk.Post("cmdNew")
                        clerk.Post("cmdSave", "txtEmpProj", "S71E", "txtEmpProj2", "TEP1", "txtActivity", "TE:DES", "txtaHours", "3", "txtTEDescription", "S71 own survey")
                        clerk.Post("cmdRefresh")
                        Assert.NotEqual("", Row(clerk, "gridTE", "S71 own survey"))
                    End Sub)
    End Sub

    ''' <summary>A new employee with the rights the Security screen saves for one (then changed by the given SQL, if any),
    ''' made a web user and signed in while security is on.</summary>
    Private Sub AsSheetUser(id As String, setupSql As String, act As Action(Of Browser))
        Dim b = ClientsAndEmployeesTests.NewEmployee(host.SignIn(), id)
        b.Get("Employee/Security.aspx?EmpID=" & id)
        b.Post("btnSave")
        If setupSql IsNot Nothing Then host.Sql(setupSql)
        b.Get("UserManagement.aspx")
        b.Post(Nothing, "__EVENTTARGET", "ddRows", "ddRows", "100")
        b.Post("ibtnSave", Regex.Match(b.Html, "name=""(igridWebUsers\$ctl\d+)\$ichkWebUsers""[^<]*</td><td>" & id & "<").Groups(1).Value & "$ichkWebUsers", "on")
        b.Get("Employee/Security.aspx")
        b.Post("btnSave", "chkSecurity", "on")
        Try
            act(host.SignIn(id, id))
        Finally
            b.Post("btnSave", "chkSecurity", Nothing)
        End Try
    End Sub

    ' In the browser the answer for the activity typed ticks the billable box that the save reads: a billable activity is stored billable.
    <Fact>
    Public Sub ActivityTypedOnTheTimeSheetIsStoredBillable()
        Using c = NewEntry("#tab_sheetview")
            c.Type("#txtActivity", "TE:DES")
            c.WaitFor("return document.getElementById('chkBillable').checked")
            c.Type("#txtaHours", "3")
            c.Type("#txtTEDescription", "Billable design")
            c.ClickAndWait("#cmdSave")
        End Using
        Assert.Equal("-1", host.Sql("SELECT TEBill FROM TimeEntry WHERE TEDescription = 'Billable design'"))
    End Sub

    <Fact>
    Public Sub ExpenseLogSavesEditsAndDeletesExpenses()
        Dim b = host.SignIn()
        b.Get("TimeExpense/EL1.aspx")
        b.Post("cmdNew")
        b.Post("cmdSave", "txtEmpProj", "SUPERVISOR", "txtEmpProj2", "TEP1", "txtExpense", "TE:MIL", "txtUnits", "10", "txtCost", "0.5", "txtForeignCost", "0.5", "txtELDescription", "Site trip")
        b.Post("cmdReturn")
        b.Post("cmdRefresh", "txtEmpProj", "SUPERVISOR")
        Dim r = Row(b, "gridEL", "Site trip")
        Assert.Contains("$5.00", Regex.Match(b.Html, "(?s)<tr[^>]*>(?:(?!</tr>).)*Site trip.*?</tr>").Value)
        b.Post(Nothing, "__EVENTTARGET", r & "$ctl00")
        b.Post("cmdSave", "txtUnits", "12")
        b.Post("cmdReturn")
        b.Post("cmdRefresh")
        Assert.Contains("$6.00", b.Html)
        b.Post(Nothing, "__EVENTTARGET", Row(b, "gridEL", "Site trip") & "$ctl00")
        b.Post("cmdDelete")
        Assert.Equal(0, RowCount(b, "Site trip"))
    End Sub

    ' A project open only to its budget's staff takes no entry from an employee in none of the budget's groups.
    <Fact>
    Public Sub ExpenseLogRefusesAnEmployeeOutsideTheBudgetGroups()
        Dim b = host.SignIn()
        b.Get("TimeExpense/EL1.aspx")
        b.Post("cmdNew")
        b.Post("cmdSave", "txtEmpProj", "SUPERVISOR", "txtEmpProj2", "TEPG2", "txtExpense", "TE:MIL", "txtUnits", "10", "txtCost", "0.5", "txtForeignCost", "0.5", "txtELDescription", "Unbudgeted trip")
        Assert.Equal("0", host.Sql("SELECT COUNT(*) FROM ExpenseLog WHERE ELDescription = 'Unbudgeted trip'"))
    End Sub

    ''' <summary>A new entry in the browser of the expense log (or the screen of the frame's tab given), for SUPERVISOR and project TEP1.</summary>
    Private Function NewEntry(Optional tab As String = "#tab_expenselog") As Chrome
        Dim c = Chrome.SignIn(host)
        c.Click(tab)
        c.SwitchFrame("#f1")
        c.WaitFor("return document.readyState == 'complete' && document.getElementById('cmdNew') != null")
        c.ClickAndWait("#cmdNew")
        c.Run("document.getElementById('txtEmpProj').value = (document.getElementById('txtUnits') || {}).value = ''")
        c.Type("#txtEmpProj", "SUPERVISOR")
        c.Type("#txtEmpProj2", "TEP1")
        Return c
    End Function

    ''' <summary>Keys that select all of a box's text, so that what is typed next replaces it (the code's values, put in by the page).</summary>
    Private Shared ReadOnly SelectAll As String = ChrW(&HE009) & "a" & ChrW(&HE000)
    Private Shared ReadOnly Tab As String = ChrW(&HE004)

    ''' <summary>Gives the entry its description and saves it, with no script error on the way.</summary>
    Private Shared Sub SaveExpense(c As Chrome, description As String)
        c.Type("#txtELDescription", description)
        c.ClickAndWait("#cmdSave")
        Assert.Empty(c.Errors())
    End Sub

    ' In the browser the cost is typed into the cost box the form shows (the code's own cost is 0.5), and the markup is a
    ' percentage, as the save computes the charge (units x cost / (1 + purchase tax / 100) x (1 + markup / 100) x (1 + taxes
    ' / 100)) from the values as typed (the cost 0.125 shows as 0.13): the charge shown before Save is the one saved, and a
    ' charge typed in gives its markup. The tax 1 box is shown by a user setting that no screen writes.
    <Fact>
    Public Sub ExpenseTypedInTheBrowserKeepsItsCostMarkupTaxesAndCharge()
        host.Sql("INSERT INTO BQSTable (ParamName, ParamValue) VALUES ('BQWS2009_SUPERVISOR_SHOW_TAX1_FLD_EE', 'True') ON CONFLICT (ParamName) DO UPDATE SET ParamValue = 'True'")
        Using c = NewEntry()
            c.Type("#txtExpense", "TE:MIL")
            c.Type("#txtUnits", "10")
            c.Type("#txtForeignCost", SelectAll & "0.125" & Tab)
            Assert.Equal("1.25", c.Run("return document.getElementById('txtchgAmt').value"))
            c.Type("#txtELPurchaseTaxRate", SelectAll & "25" & Tab)
            Assert.Equal("1.00", c.Run("return document.getElementById('txtchgAmt').value"))
            c.Type("#txtELTax1", SelectAll & "20" & Tab)
            Assert.Equal("1.20", c.Run("return document.getElementById('txtchgAmt').value"))
            c.Type("#txtMU", SelectAll & "10" & Tab)
            Assert.Equal("1.32", c.Run("return document.getElementById('txtchgAmt').value"))
            c.Type("#txtchgAmt", SelectAll & "1.5" & Tab)
            Assert.Equal("25.0000", c.Run("return document.getElementById('txtMU').value"))
            SaveExpense(c, "Typed parking")
        End Using
        Assert.Equal("10|0.1250|25|25|20.0000|1.5000", host.Sql("SELECT ELUnits || '|' || ELCost || '|' || ELMarkup || '|' || PurchaseTaxRate || '|' || ELTax1 || '|' || ELChgAmt FROM ExpenseLog WHERE ELDescription = 'Typed parking'"))
    End Sub

    ' A code picked from the type-ahead list puts its cost, markup, taxes and reimbursable tick into the boxes the save reads: left
    ' as they are, the charge shown (3 x 20 / 1.25 purchase tax x 1.2 markup x 1.1 tax) is the one saved.
    <Fact>
    Public Sub ExpenseCodePickedInTheBrowserFillsItsCostMarkupAndTaxes()
        Using c = NewEntry()
            ' The project's list shown, the code box is clicked and one key (no Shift) typed in it, so that no later answer redraws
            ' the list: the list it shows is still there once the project box's timer (200 ms after it was left) has run.
            Dim listed = "var l = document.getElementById('lstMatch'); return l != null && l.style.display != 'none' && l.options.length == 1 && l.options[0].value == arguments[0]"
            c.WaitFor(listed, "TEP1")
            c.Click("#txtExpense")
            c.Run("document.getElementById('txtExpense').value = 'TE:'")
            c.Type("#txtExpense", "h")
            c.WaitFor(listed, "TE:HOT")
            Threading.Thread.Sleep(300)
            Assert.True(CBool(c.Run(listed, "TE:HOT")), "the code box's list is hidden")
            c.Type("#txtExpense", ChrW(&HE015)) ' Down
            c.Type("#lstMatch", ChrW(&HE007)) ' Enter
            c.WaitFor("return document.getElementById('txtForeignCost').value == '20.00'")
            c.Type("#txtUnits", "3" & Tab)
            Assert.Equal("63.36", c.Run("return document.getElementById('txtchgAmt').value"))
            SaveExpense(c, "Picked hotel")
        End Using
        Assert.Equal("TE:HOT|20.0000|20|10.0000|25|-1|63.3600", host.Sql("SELECT ExpID || '|' || ELCost || '|' || ELMarkup || '|' || ELTax1 || '|' || PurchaseTaxRate || '|' || Reimbursable || '|' || ELChgAmt FROM ExpenseLog WHERE ELDescription = 'Picked hotel'"))
    End Sub

    ' An entry opened from the list after another was typed in and saved is saved with its own units and cost: the values
    ' typed for the other one, kept for the save (hdnActual…), are dropped.
    <Fact>
    Public Sub ExpenseOpenedAfterAnotherWasTypedKeepsItsOwnValues()
        Dim b = host.SignIn()
        b.Get("TimeExpense/EL1.aspx")
        b.Post("cmdNew")
        b.Post("cmdSave", "txtEmpProj", "SUPERVISOR", "txtEmpProj2", "TEP1", "txtExpense", "TE:MIL", "txtUnits", "4", "txtForeignCost", "0.5", "txtELDescription", "Earlier trip")
        Using c = NewEntry()
            c.Type("#txtExpense", "TE:MIL")
            c.Type("#txtUnits", "10")
            c.Type("#txtForeignCost", SelectAll & "0.25" & Tab)
            SaveExpense(c, "Later trip")
            c.ClickAndWait("#cmdReturn")
            c.ClickAndWait("#cmdRefresh")
            c.Run("[].filter.call(document.querySelectorAll('tr'), function (r) { return r.innerText.indexOf('Earlier trip') >= 0; }).pop().querySelector('a[href*=ctl00]').id = 'earlierTrip'")
            c.ClickAndWait("#earlierTrip")
            SaveExpense(c, SelectAll & "Earlier trip, edited")
        End Using
        Assert.Equal("4|0.5000", host.Sql("SELECT ELUnits || '|' || ELCost FROM ExpenseLog WHERE ELDescription = 'Earlier trip, edited'"))
    End Sub

    <Fact>
    Public Sub SimpleTimeCardSavesAWeekRow()
        Dim b = host.SignIn()
        b.Get("TimeExpense/SimpleTE.aspx")
        b.Post("cmdRefresh", "txtEmpProj", "SUPERVISOR")
        Dim r = InputRow(b, "gridTESimple", "txtProjectID", "")
        b.Post("cmdSave", r & "$txtProjectID", "TEP1", r & "$txtActivityID", "TE:DES", r & "$H1", "4", r & "$H2", "2.5", r & "$txtTEDescription", "Week design")
        b.Get("TimeExpense/SimpleTE.aspx")
        b.Post("cmdRefresh", "txtEmpProj", "SUPERVISOR")
        r = InputRow(b, "gridTESimple", "txtTEDescription", "Week design")
        Assert.Equal("4.0000", Value(b, r & "$H1"))
        Assert.Equal("2.5000", Value(b, r & "$H2"))
    End Sub

    <Fact>
    Public Sub SimpleTimeCardChangesASavedCellAndPastesLastWeek()
        Dim b = host.SignIn()
        b.Get("TimeExpense/SimpleTE.aspx")
        b.Post("cmdRefresh", "txtEmpProj", "SUPERVISOR")
        b.Post("cmdPrevious")
        Dim r = InputRow(b, "gridTESimple", "txtProjectID", "")
        b.Post("cmdSave", r & "$txtProjectID", "TEP1", r & "$txtActivityID", "TE:DES", r & "$H1", "4", r & "$txtTEDescription", "Week rework")
        ' The card skips a second save within 3 seconds of the last (double-click guard).
        Threading.Thread.Sleep(3100)
        b.Post("cmdRefresh")
        r = InputRow(b, "gridTESimple", "txtTEDescription", "Week rework")
        b.Post("cmdSave", r & "$H1", "6")
        b.Post("cmdRefresh")
        Assert.Equal("6.0000", Value(b, InputRow(b, "gridTESimple", "txtTEDescription", "Week rework") & "$H1"))
        b.Post("cmdNext")
        b.Post(Nothing, "__EVENTTARGET", "lnkPasteWeekTimeEntries")
        Threading.Thread.Sleep(3100)
        b.Post("cmdSave")
        b.Post("cmdRefresh")
        Assert.Equal("6.0000", Value(b, InputRow(b, "gridTESimple", "txtTEDescription", "Week rework") & "$H1"))
    End Sub

    ' Clear Blank Rows on a week whose zero-hour row sorts above a row with hours keeps the row with hours.
    <Fact>
    Public Sub SimpleTimeCardClearBlankRowsKeepsARowWithHoursBelowAZeroRow()
        host.Sql("INSERT INTO TimeEntry (TEID, EmployeeID, ProjectID, ActivityID, TEDescription, TEDate, TEHours, aHours, TEBillRate, TECostRate, WUD, TETax1, TETax2, TETax3, TEBill, ApprovalStatus, TEPosted) VALUES " &
                 "(gen_random_uuid(), 'SUPERVISOR', 'TEP1', 'TE:DES', 'G2A zero', current_date, 0, 0, 0, 0, 1, 0, 0, 0, 0, 0, 0), (gen_random_uuid(), 'SUPERVISOR', 'TEP1', 'TE:DES', 'G2B hours', current_date, 4, 4, 0, 0, 1, 0, 0, 0, 0, 0, 0)")
        Dim b = host.SignIn()
        b.Get("TimeExpense/SimpleTE.aspx")
        b.Post("cmdRefresh", "txtEmpProj", "SUPERVISOR", "ddMonth", CStr(Today.Month), "ddDay", CStr(Today.Day), "ddYear", CStr(Today.Year))
        Assert.NotEqual("", InputRow(b, "gridTESimple", "txtTEDescription", "G2B hours"))
        b.Post(Nothing, "__EVENTTARGET", "lnkClearBlankRows")
        Assert.NotEqual("", InputRow(b, "gridTESimple", "txtTEDescription", "G2B hours"))
    End Sub

    <Fact>
    Public Sub SimpleExpenseLogSavesAWeekRow()
        Dim b = host.SignIn()
        b.Get("TimeExpense/SimpleEL.aspx")
        b.Post("cmdRefresh", "txtEmpProj", "SUPERVISOR")
        Dim r = InputRow(b, "gridELSimple", "txtProjectID", "")
        b.Post("cmdSave", r & "$txtProjectID", "TEP1", r & "$txtExpID", "TE:MIL", r & "$H3", "7", r & "$txtELDescription", "Weekly miles")
        b.Get("TimeExpense/EL1.aspx")
        b.Post("cmdRefresh", "txtEmpProj", "SUPERVISOR", "cmbPeriod", "Month")
        Assert.Contains("$3.50", Regex.Match(b.Html, "(?s)<tr[^>]*>(?:(?!</tr>).)*Weekly miles.*?</tr>").Value)
    End Sub

    ' An entry of the expense log with a tax (3 x 20 + 10 %) is saved again by the card only when its cell is changed.
    <Fact>
    Public Sub SimpleExpenseLogSavesOnlyAChangedCell()
        host.Sql("INSERT INTO ExpenseLog (ELID, EmployeeID, ProjectID, ExpID, ELDescription, ELDate, ELUnits, ELCost, ELTax1, ELChgAmt, ELBillable) " &
                 "VALUES ('46a00000-0000-0000-0000-000000000001', 'SUPERVISOR', 'TEP1', 'TE:MIL', 'Taxed miles', current_date, 3, 20, 10, 66, -1)")
        Dim b = host.SignIn()
        b.Get("TimeExpense/SimpleEL.aspx")
        b.Post("cmdRefresh", "txtEmpProj", "SUPERVISOR")
        b.Post("cmdSave")
        Assert.Equal("66.0000", host.Sql("SELECT ELChgAmt FROM ExpenseLog WHERE ELDescription = 'Taxed miles'"))
        Threading.Thread.Sleep(3100)
        Dim cell = Regex.Match(b.Html, "<input(?=[^>]*value=""3[.""])[^>]*name=""(gridELSimple\$ctl\d+\$H\d)""").Groups(1).Value
        b.Post("cmdSave", cell, "4")
        Assert.Equal("t", host.Sql("SELECT ELUnits = 4 FROM ExpenseLog WHERE ELDescription = 'Taxed miles'"))
    End Sub

    ' A billed hotel night (marked up and taxed) raises the project's billed total by its charge; deleting it takes that off.
    <Fact>
    Public Sub SimpleExpenseLogDeletionTakesTheChargeOffTheProject()
        Dim billed = Function() CDec(host.Sql("SELECT calc_TotalExpBillAmt FROM Project WHERE ProjectID = 'TEP1'"))
        Dim before = billed()
        Dim b = host.SignIn()
        b.Get("TimeExpense/SimpleEL.aspx")
        b.Post("cmdRefresh", "txtEmpProj", "SUPERVISOR")
        Dim r = InputRow(b, "gridELSimple", "txtProjectID", "")
        b.Post("cmdSave", r & "$txtProjectID", "TEP1", r & "$txtExpID", "TE:HOT", r & "$H3", "2", r & "$txtELDescription", "Billed hotel")
        Assert.Equal(before + CDec(host.Sql("SELECT ELChgAmt FROM ExpenseLog WHERE ELDescription = 'Billed hotel'")), billed())
        Threading.Thread.Sleep(3100)
        b.Post("cmdSave", InputRow(b, "gridELSimple", "txtELDescription", "Billed hotel") & "$H3", "")
        Assert.Equal("0", host.Sql("SELECT count(*) FROM ExpenseLog WHERE ELDescription = 'Billed hotel'"))
        Assert.Equal(before, billed())
    End Sub

    ' A row's cost total is its entries' cost times units, as its day cells show (2 x 15 = 30).
    <Fact>
    Public Sub SimpleExpenseLogRowCostTotalIsCostTimesUnits()
        host.Sql("INSERT INTO ExpenseLog (ELID, EmployeeID, ProjectID, ExpID, ELDescription, ELDate, ELUnits, ELCost, ELChgAmt, ELBillable) " &
                 "VALUES ('46a00000-0000-0000-0000-000000000061', 'SUPERVISOR', 'TEP2', 'TE:MIL', 'Row cost G1', current_date, 2, 15, 30, -1)")
        Dim b = host.SignIn()
        b.Get("TimeExpense/SimpleEL.aspx")
        b.Post("cmdRefresh", "txtEmpProj", "SUPERVISOR")
        Dim total = Regex.Match(b.Html, "(?s)<tr[^>]*>(?:(?!</tr>).)*Row cost G1(?:(?!</tr>).)*RowTotalCost[^>]*>([^<]*)<").Groups(1).Value
        Assert.Equal(30D, CDec(total))
    End Sub

    ' An entry for a project ID that is not in the project table is not saved, and the card says so.
    <Fact>
    Public Sub SimpleExpenseLogSaysWhenAnEntryIsNotSaved()
        Dim b = host.SignIn()
        b.Get("TimeExpense/SimpleEL.aspx")
        b.Post("cmdRefresh", "txtEmpProj", "SUPERVISOR")
        Dim r = InputRow(b, "gridELSimple", "txtProjectID", "")
        b.Post("cmdSave", r & "$txtProjectID", "NOPROJG1", r & "$txtExpID", "TE:MIL", r & "$H3", "2", r & "$txtELDescription", "No project G1")
        Assert.Contains("Some expense entries could not be saved.", b.Html)
        Assert.Equal("0", host.Sql("SELECT count(*) FROM ExpenseLog WHERE ELDescription = 'No project G1'"))
    End Sub

    <Fact>
    Public Sub TimerLogsTheElapsedTimeAsATimeEntry()
        Dim b = host.SignIn()
        b.Get("TimeExpense/WbfrmTimer.aspx")
        b.Post("btnLog", "txtTime", "1.5", "time", "01:30", "txtStartTime", "9:00 AM", "txtempProj", "TEP1", "txtempproj2", "SUPERVISOR", "txtActivity", "TE:DES", "txtTEDescription", "Timed call")
        b.Get("TimeExpense/TC1_AJAX.aspx")
        b.Post("cmdRefresh", "txtEmpProj", "SUPERVISOR")
        Assert.Contains("1.5000", Regex.Match(b.Html, "(?s)<tr[^>]*>(?:(?!</tr>).)*Timed call.*?</tr>").Value)
    End Sub

    <Fact>
    Public Sub BudgetGetsAServiceLineAndLosesIt()
        Dim b = host.SignIn()
        b.Get("Budget/NewBudget.aspx?CreatedBy=SUPERVISOR&SfsID=&EfsID=")
        b.Post("cmdNewOk", "txtNewID", "TB-1", "txtNewDesc", "Site budget")
        b.Get("Budget/Budget.aspx")
        b.Post(Nothing, "__EVENTTARGET", "ddBudgetId", "ddBudgetId", "TB-1")
        b.Post(Nothing, "__EVENTTARGET", "lnkAddNewAct")
        b.Post(Nothing, "__EVENTTARGET", "txtact", "txtEmp", "SUPERVISOR", "txtact", "TE:DES")
        b.Post("cmdSave", "txtHrs", "40", "txtRate", "100", "txtDesc", "Design hours")
        Assert.Equal(1, RowCount(b, "Design hours"))
        b.Get("Budget/Budget.aspx")
        b.Post(Nothing, "__EVENTTARGET", "ddBudgetId", "ddBudgetId", "TB-1")
        Dim r = Row(b, "gridService", "Design hours")
        b.Post(r & "$imgDeleteButtonSrvc")
        Assert.Equal(0, RowCount(b, "Design hours"))
        Assert.Contains("value=""$0.00"" name=""txtTotal""", b.Html)
    End Sub

    ' Lines stored without hours, markup or tax rates count them as 0, and the total still holds every line.
    <Fact>
    Public Sub BudgetTotalCountsLinesStoredWithoutHoursOrMarkup()
        host.Sql("INSERT INTO Budget (BudgetID, BudgetGroupDesc, Status, IsEstimate, IsLocked) VALUES ('TB-NL', 'Budget with blanks', 'Active', 0, NULL);" &
                 "INSERT INTO BudgetActivity (BAID, BudgetID, ActivityID, EmployeeID, BAHours, BARate, BADescription) VALUES (gen_random_uuid(), 'TB-NL', 'TE:DES', 'SUPERVISOR', 10, 100, 'Hours set'), (gen_random_uuid(), 'TB-NL', 'TE:DES', 'SUPERVISOR', NULL, 100, 'Hours blank');" &
                 "INSERT INTO BudgetExpense (BEID, BudgetID, ExpID, EmployeeID, BEUnits, BEAmt, BEDescription) VALUES (gen_random_uuid(), 'TB-NL', 'TE:MIL', 'SUPERVISOR', 5, 2, 'Mileage')")
        Dim b = host.SignIn()
        b.Get("Budget/Budget.aspx")
        b.Post(Nothing, "__EVENTTARGET", "ddBudgetId", "ddBudgetId", "TB-NL")
        Assert.Contains("value=""$1,010.00"" name=""txtTotal""", b.Html)
    End Sub

    ' In the browser each line's code brings its defaults when its box is left; the employee, hours, units and prices typed
    ' after that are saved, and the total counts two service lines and an expense line.
    <Fact>
    Public Sub BudgetLinesTypedInTheBrowserAreSavedAndTotalled()
        Dim b = host.SignIn()
        b.Get("Budget/NewBudget.aspx?CreatedBy=SUPERVISOR&SfsID=&EfsID=")
        b.Post("cmdNewOk", "txtNewID", "TB-37", "txtNewDesc", "Browser budget")
        Using c = Chrome.SignIn(host)
            c.Open("Budget/Budget.aspx")
            If c.Run("return document.getElementById('ddBudgetId').value") <> "TB-37" Then c.ClickAndWait("#ddBudgetId option[value='TB-37']")
            Dim addLine = Sub(code As String, codeBox As String, countBox As String, count As String, priceBox As String, price As String)
                              c.Type("#txtEmp", "SUPERVISOR")
                              c.ClickAndWait(codeBox) ' leaving a box posts it back
                              c.Type(codeBox, code)
                              c.ClickAndWait(countBox)
                              c.Run("document.getElementById(arguments[0]).value = document.getElementById(arguments[1]).value = ''", countBox.Substring(1), priceBox.Substring(1))
                              c.Type(countBox, count)
                              c.Type(priceBox, price)
                              c.ClickAndWait("#cmdSave")
                          End Sub
            c.ClickAndWait("#lnkAddNewAct")
            addLine("TE:DES", "#txtact", "#txtHrs", "12", "#txtRate", "100")
            c.ClickAndWait("#lnkAddNewAct")
            addLine("GEN:VAC", "#txtact", "#txtHrs", "4", "#txtRate", "150")
            c.ClickAndWait("#btnExpense")
            c.ClickAndWait("#lnkAddNewExp")
            addLine("TE:MIL", "#txtExp", "#txtUnit", "10", "#txtCost", "2")
            Assert.Equal("$1,820.00", c.Run("return document.getElementById('txtTotal').value"))
            Assert.Empty(c.Errors())
        End Using
    End Sub

    ' New → OK: the pop-up closes and the budget screen shows the new budget, not the first one.
    <Fact>
    Public Sub NewBudgetIsShownWhenItsPopUpCloses()
        host.Sql("INSERT INTO Budget (BudgetID, BudgetGroupDesc, Status, IsEstimate) VALUES ('AA-37', 'First budget', 'Active', 0) ON CONFLICT DO NOTHING")
        Using c = Chrome.SignIn(host)
            c.Open("Budget/Budget.aspx")
            c.Click("#lnkNew")
            Dim main = c.SwitchWindow()
            c.Type("#txtNewID", "TB-NEW")
            c.Type("#txtNewDesc", "Pop-up budget")
            c.Click("#cmdNewOk")
            c.SwitchWindow(main)
            c.WaitFor("var d = document.getElementById('ddBudgetId'); return d != null && d.value == 'TB-NEW'")
            Assert.Empty(c.Errors())
        End Using
    End Sub

    ' Create Estimate → OK, answered yes to opening it: the pop-up closes and the budget screen opens the new estimate with the budget's lines.
    <Fact>
    Public Sub BudgetConvertedToAnEstimateOpensTheEstimate()
        host.Sql("INSERT INTO Budget (BudgetID, BudgetGroupDesc, Status, IsEstimate) VALUES ('TB-CE', 'Budget to convert', 'Active', 0);" &
                 "INSERT INTO BudgetActivity (BAID, BudgetID, ActivityID, EGID, EmployeeID, BAHours, BARate, BACostRate, BADescription) VALUES (gen_random_uuid(), 'TB-CE', 'TE:DES', 'ALL', 'SUPERVISOR', 10, 100, 50, 'Converted design')")
        Using c = Chrome.SignIn(host)
            c.Open("Budget/Budget.aspx")
            If c.Run("return document.getElementById('ddBudgetId').value") <> "TB-CE" Then c.ClickAndWait("#ddBudgetId option[value='TB-CE']")
            c.ClickAndWait("#lnkCreateEst")
            Dim main = c.SwitchWindow()
            c.Run("window.confirm = function () { return true; }")
            c.Type("#txtEstimateID", "ES-CB")
            c.Click("#cmdEstimateOk")
            c.SwitchWindow(main)
            ' The budget screen posts back and opens the estimate screen in its window Nwnd.
            c.WaitFor("try { var d = Nwnd.document; return d.readyState == 'complete' && d.getElementById('ddEstimateId').value == 'ES-CB' && d.body.innerText.indexOf('Converted design') >= 0 } catch (e) { return false }")
            Assert.Empty(c.Errors())
        End Using
    End Sub

    ' With zero-hour entries allowed and the saved entry kept on screen, the save counts as done like any other:
    ' the entry is open for Update (not left for a second Save).
    <Fact>
    Public Sub SheetViewEntrySavedWithZeroHourEntriesAllowedIsOpenForUpdate()
        host.Sql("DELETE FROM BQSTable WHERE ParamName IN ('BQWS2009_FRMTIMECARD_ALLOW_ZEROHOUR_ENTRY', 'BQWS2009_SUPERVISOR_RETURN_NEW_MODE_TE');" &
                 "INSERT INTO BQSTable (ParamName, ParamValue) VALUES ('BQWS2009_FRMTIMECARD_ALLOW_ZEROHOUR_ENTRY', '-1'), ('BQWS2009_SUPERVISOR_RETURN_NEW_MODE_TE', 'False')")
        Try
            Dim b = host.SignIn()
            b.Get("TimeExpense/TC1_AJAX.aspx")
            b.Post("cmdNew")
            b.Post("cmdSave", "txtEmpProj", "SUPERVISOR", "txtEmpProj2", "TEP1", "txtActivity", "TE:DES", "txtaHours", "2", "txtTEDescription", "G7 zero hours allowed")
            Assert.Matches("<input[^>]*name=""cmdUpdate""(?![^>]*disabled)[^>]*>", b.Html)
        Finally
            host.Sql("DELETE FROM BQSTable WHERE ParamName IN ('BQWS2009_FRMTIMECARD_ALLOW_ZEROHOUR_ENTRY', 'BQWS2009_SUPERVISOR_RETURN_NEW_MODE_TE')")
        End Try
    End Sub
End Class
