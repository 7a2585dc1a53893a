Imports System.Net
Imports System.Text.RegularExpressions
Imports Xunit

''' <summary>Estimates: budgets with IsEstimate = -1, on their own screen.</summary>
<Collection("WebSuite")>
Public Class EstimateTests
    Private ReadOnly host As WebSuiteHost

    Public Sub New(host As WebSuiteHost)
        Me.host = host
    End Sub

    <Fact>
    Public Sub EstimateGetsAServiceLineIsEditedBecomesABudgetAndIsDeleted()
        host.Sql("INSERT INTO Activity (ActivityID, ActivityCode, ActivitySub, ActivityDescription, ActivityBillable, DefaultGroupID, IsInActive) VALUES ('ES:DES', 'ES', 'DES', 'Design', -1, 'ALL', 0);")
        Dim b = host.SignIn()
        b.Get("Estimate/NewEstimate.aspx?CreatedBy=SUPERVISOR")
        b.Post("cmdNewOk", "txtID", "ES-1", "txtDesc", "Site estimate")
        b.Get("Estimate/Estimate.aspx")
        b.Post(Nothing, "__EVENTTARGET", "ddEstimateId", "ddEstimateId", "ES-1")
        b.Post(Nothing, "__EVENTTARGET", "lnkAddNewAct")
        b.Post(Nothing, "__EVENTTARGET", "txtact", "txtact", "ES:DES")
        b.Post("cmdSave", "txtHrs", "40", "txtRate", "100", "txtDesc", "Estimated design")
        Dim row = Regex.Match(b.Html, "(gridService\$ctl\d+)\$lnkSelectSrvc").Groups(1).Value
        b.Post(Nothing, "__EVENTTARGET", row & "$lnkSelectSrvc")
        b.Post("cmdUpdate", "txtHrs", "50")
        Assert.Contains("value=""$5,000.00"" name=""txtTotal""", b.Html)
        ' Print opens "Estimate Details" with the chosen estimate as its selection.
        b.Post(Nothing, "__EVENTTARGET", "lnkPrintEditTB")
        Dim report = b.Get("ReportCenter/Report_View.aspx")
        Assert.Contains("Estimate Details.rpt", report)
        Assert.Contains("{Budget.BudgetID}='ES-1'", WebUtility.HtmlDecode(report))

        b.Get("Estimate/ConvertEstimateToBudget.aspx?Estimateid=ES-1")
        b.Post("cmdNewOk", "txtBudgetID", "EB-1", "txtBudgetDesc", "From estimate")
        b.Get("Budget/Budget.aspx")
        b.Post(Nothing, "__EVENTTARGET", "ddBudgetId", "ddBudgetId", "EB-1")
        Assert.Contains("Estimated design", b.Html)

        ' Deleting the line takes its amount out of the grand total at once.
        b.Get("Estimate/Estimate.aspx")
        b.Post(Nothing, "__EVENTTARGET", "ddEstimateId", "ddEstimateId", "ES-1")
        b.Post(Nothing, "__EVENTTARGET", Regex.Match(b.Html, "(gridService\$ctl\d+)\$lnkSelectSrvc").Groups(1).Value & "$lnkSelectSrvc")
        b.Post(Nothing, "__EVENTTARGET", "lnkDelete")
        Assert.Contains("value=""$0.00"" name=""txtTotal""", b.Html)
        b.Post(Nothing, "__EVENTTARGET", "lnkDeleteEstimate")
        Assert.DoesNotContain("value=""ES-1""", b.Html)
    End Sub

    ' A line the data file refuses (its hours left blank) is not taken as saved: the error is shown and Save stays on.
    <Fact>
    Public Sub EstimateLineThatFailsToSaveSaysSo()
        host.Sql("INSERT INTO Budget (BudgetID, BudgetGroupDesc, Status, IsEstimate) VALUES ('ES-G4', 'Failed line', 'Active', -1)")
        Dim b = host.SignIn()
        b.Get("Estimate/Estimate.aspx")
        b.Post(Nothing, "__EVENTTARGET", "ddEstimateId", "ddEstimateId", "ES-G4")
        b.Post(Nothing, "__EVENTTARGET", "lnkAddNewAct")
        b.Post(Nothing, "__EVENTTARGET", "txtact", "txtact", "GEN:VAC")
        b.Post("cmdSave", "txtHrs", "", "txtRate", "100")
        Assert.Contains("alert('", b.Html)
        Assert.DoesNotContain("disabled", Regex.Match(b.Html, "<input[^>]*name=""cmdSave""[^>]*>").Value)
    End Sub

    ' An activity typed in the browser brings its defaults when its box is left; the hours and rate typed over them are kept.
    <Fact>
    Public Sub EstimateLineTypedInTheBrowserKeepsItsHoursAndRate()
        host.Sql("INSERT INTO Activity (ActivityID, ActivityCode, ActivitySub, ActivityDescription, AC_BillRate, IsInActive) VALUES ('ES:REV', 'ES', 'REV', 'Review', 120, 0)")
        Dim b = host.SignIn()
        b.Get("Estimate/NewEstimate.aspx?CreatedBy=SUPERVISOR")
        b.Post("cmdNewOk", "txtID", "ES-37", "txtDesc", "Browser estimate")
        Using c = Chrome.SignIn(host)
            c.Open("Estimate/Estimate.aspx")
            If c.Run("return document.getElementById('ddEstimateId').value") <> "ES-37" Then c.ClickAndWait("#ddEstimateId option[value='ES-37']")
            c.ClickAndWait("#lnkAddNewAct")
            c.Type("#txtact", "ES:REV")
            c.ClickAndWait("#txtHrs") ' leaving the box posts it back
            c.Run("document.getElementById('txtHrs').value = document.getElementById('txtRate').value = ''")
            c.Type("#txtHrs", "12")
            c.Type("#txtRate", "100")
            c.ClickAndWait("#cmdSave")
            Assert.Empty(c.Errors())
        End Using
        Assert.Equal("12.0000|100.0000", host.Sql("SELECT BAHours || '|' || BARate FROM BudgetActivity WHERE BudgetID = 'ES-37'"))
    End Sub

    ' The activity box's type-ahead lists the codes that start with what was typed.
    <Fact>
    Public Sub EstimateActivityBoxListsTheCodesTyped()
        Dim b = host.SignIn()
        b.Get("Estimate/NewEstimate.aspx?CreatedBy=SUPERVISOR")
        b.Post("cmdNewOk", "txtID", "ES-TA", "txtDesc", "Type-ahead estimate")
        Using c = Chrome.SignIn(host)
            c.Open("Estimate/Estimate.aspx")
            c.ClickAndWait("#lnkAddNewAct")
            c.Type("#txtact", "GEN:V")
            c.WaitFor("var l = document.getElementById('lstMatch'); return l != null && l.style.display != 'none' && l.options.length == 1")
            Assert.Equal("GEN:VAC |. Vacation", c.Run("return document.getElementById('lstMatch').options[0].text"))
            Assert.Empty(c.Errors())
        End Using
    End Sub

    ' Create budget → OK, answered yes to opening it: the pop-up closes and the estimate screen opens the new budget with the estimate's lines.
    <Fact>
    Public Sub EstimateConvertedToABudgetOpensTheBudget()
        host.Sql("INSERT INTO Budget (BudgetID, BudgetGroupDesc, Status, IsEstimate) VALUES ('ES-CE', 'Estimate to convert', 'Active', -1);" &
                 "INSERT INTO BudgetActivity (BAID, BudgetID, ActivityID, EGID, EmployeeID, BAHours, BARate, BACostRate, BADescription) VALUES (gen_random_uuid(), 'ES-CE', 'GEN:VAC', 'ALL', '', 10, 100, 50, 'Estimated survey')")
        Using c = Chrome.SignIn(host)
            c.Open("Estimate/Estimate.aspx")
            If c.Run("return document.getElementById('ddEstimateId').value") <> "ES-CE" Then c.ClickAndWait("#ddEstimateId option[value='ES-CE']")
            c.ClickAndWait("#LinkButton1")
            Dim main = c.SwitchWindow()
            c.Run("window.confirm = function () { return true; }")
            c.Type("#txtBudgetID", "EB-CE")
            c.Click("#cmdNewOk")
            c.SwitchWindow(main)
            ' The estimate screen posts back and opens the budget screen in its window Nwnd.
            c.WaitFor("try { var d = Nwnd.document; return d.readyState == 'complete' && d.getElementById('ddBudgetId').value == 'EB-CE' && d.body.innerText.indexOf('Estimated survey') >= 0 } catch (e) { return false }")
            Assert.Empty(c.Errors())
        End Using
    End Sub
End Class
