Imports Xunit

''' <summary>Jobs that the pages' own script does, clicked in headless Chromium after signing in from the login page.</summary>
<Collection("WebSuite")>
Public Class BrowserTests
    Private ReadOnly host As WebSuiteHost

    Public Sub New(host As WebSuiteHost)
        Me.host = host
    End Sub

    ' Home fills its messages area from the handler, and choosing an employee shows that employee's summary.
    <Fact>
    Public Sub HomeListsAMessageAndTheChosenEmployeesSummary()
        ClientsAndEmployeesTests.NewEmployee(host.SignIn(), "T27H")
        host.Sql("INSERT INTO MessageTable (MessageID, MessageDate, MessageFrom, MessageTo, MessageAction, MessageReaded, DeleteStatus, Message)
                  VALUES ('27000000-0000-0000-0000-000000000001', now(), 'T27H', 'SUPERVISOR', 1, 0, 0, 'Site visit moved to Friday');
                  INSERT INTO TimeEntry (TEID, EmployeeID, TEDate, aHours, TEBillStatus) VALUES ('27000000-0000-0000-0000-000000000002', 'T27H', current_date, 3.5, 'N')")
        Try
            Using c = Chrome.SignIn(host)
                c.Open("Home.aspx")
                c.WaitFor("return document.getElementById('lblMessagesContent').innerHTML.indexOf('Site visit moved') >= 0")
                c.Click("#ddEmployeeID option[value='T27H']")
                c.WaitFor("return document.getElementById('QuickSummaryContent').innerHTML.indexOf('3.50') >= 0")
                Assert.Empty(c.Errors())
            End Using
        Finally
            host.Sql("DELETE FROM MessageTable WHERE MessageID = '27000000-0000-0000-0000-000000000001'; DELETE FROM TimeEntry WHERE TEID = '27000000-0000-0000-0000-000000000002'")
        End Try
    End Sub

    ' A field picked in the custom label tree opens its edit controls, and Update stores its caption.
    <Fact>
    Public Sub CustomLabelPickedFromTheTreeIsSaved()
        Using c = Chrome.SignIn(host)
            c.Open("ApplicationSettings/CustomLabel.aspx")
            c.Click("#trvCustomLabel a[href*=""Client||Other1""]")
            c.Type("#txtcaption", "Region")
            c.Run("window.confirm = function () { return true; }")
            c.ClickAndWait("#cmdUpdate")
            Assert.Equal("Region", host.Sql("SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Client' AND cFieldName = 'Other1'"))
            Assert.Empty(c.Errors())
        End Using
    End Sub

    ' The timer page keeps the session alive: its ping reaches Reconnect.aspx from TimeExpense/.
    <Fact>
    Public Sub TimerKeepAliveReachesReconnect()
        Using c = Chrome.SignIn(host)
            c.Open("TimeExpense/WbfrmTimer.aspx")
            c.Run("Reconnect()")
            c.WaitFor("return performance.getEntriesByType('resource').some(function (e) { return /\/Reconnect\.aspx$/.test(e.name) && e.responseStatus == 200; })")
        End Using
    End Sub

    ' Screens opened while other requests of the same browser run (the keep-alive, pop-ups, AJAX) keep the session:
    ' Mono's session store handed an overlapping request a new session now and then, and each screen after it said
    ' that the session had expired.
    <Fact>
    Public Sub ScreensOpenedWhileOtherRequestsRunKeepTheSession()
        Const cookie = "return document.cookie.match(/ASP.NET_SessionId=(\w+)/)[1]"
        Dim screens = {"PurchaseOrder/PurchaseOrder.aspx", "TimeExpense/SimpleTE.aspx", "Project/Project.aspx"}
        Using c = Chrome.SignIn(host)
            Dim id = c.Run(cookie)
            Dim until = Now.AddSeconds(30), i = 0
            Do While Now < until
                ' The screen opens in the frame while six keep-alive requests run for two seconds (each at its own address, as
                ' the browser sends requests for one address one after another).
                c.Run("window.busy = 7; document.getElementById('f1').onload = function () { window.busy--; }; pageLoad(arguments[0]);
                       var end = Date.now() + 2000, n = 0;
                       function ping() { if (Date.now() > end) window.busy--; else fetch('Reconnect.aspx?n=' + n++).then(function (r) { return r.text(); }).then(ping, ping); }
                       for (var k = 0; k < 6; k++) ping();", screens(i Mod screens.Length))
                c.WaitFor("return window.busy == 0")
                Assert.Equal(id, c.Run(cookie))
                Assert.DoesNotContain("session has expired", CStr(c.Run("return document.getElementById('f1').contentDocument.documentElement.innerHTML")))
                i += 1
            Loop
        End Using
    End Sub

    ' Rows clicked on the client list and Change open the batch screen with those IDs; its save changes both clients.
    <Fact>
    Public Sub ClickedRowsAndChangeOpenTheBatchScreenAndItsSaveLands()
        host.Sql("INSERT INTO Client (ClientID, ClientCompany, Status) VALUES ('T27A', 'Batch A', 'Active'), ('T27B', 'Batch B', 'Active') ON CONFLICT DO NOTHING")
        Using c = Chrome.SignIn(host)
            c.Open("Client/Client.aspx")
            c.Run("document.getElementById('txtFind').value = ''")
            c.Type("#txtFind", "T27")
            c.ClickAndWait("#cmdFind")
            c.Click("#gridClient tr[onclick*=""'T27A'""] td:nth-child(4)")
            c.Click("#gridClient tr[onclick*=""'T27B'""] td:nth-child(4)")
            c.Click("#cmdChange")
            c.SwitchWindow()
            Assert.Contains("ClientBatchChange.aspx?CIDs=_T27A_T27B", c.Url)
            c.Click("#chkCity")
            c.Type("#txtClientCity", "Springfield")
            c.ClickAndWait("#lnkSave")
            Assert.Contains("Changes applied successfully", c.Run("return document.body.textContent"))
            Assert.Equal("Springfield|Springfield", host.Sql("SELECT string_agg(ClientCity, '|') FROM Client WHERE ClientID IN ('T27A', 'T27B')"))
            Assert.Empty(c.Errors())
        End Using
    End Sub

    ' The list button opens the pick list; the picked row fills the box.
    <Fact>
    Public Sub PickListFillsItsBox()
        ClientsAndEmployeesTests.NewEmployee(host.SignIn(), "T27P")
        Using c = Chrome.SignIn(host)
            c.Open("TimeExpense/SimpleTE.aspx")
            c.Click("#lstcmbEmp1")
            Dim main = c.SwitchWindow()
            Const row = "Array.prototype.filter.call(document.querySelectorAll('#tblList tr'), function (r) { return r.cells[0].textContent.indexOf('T27P |. ') == 0; })[0]"
            ' The list pages in no set order: each page is looked through, and the next is asked for, until the row shows.
            c.WaitFor("if (" & row & " != null) return true; var t = document.getElementById('tblList');" &
                      "if (t.rows.length && !t.rows[0].seen) { t.rows[0].seen = 1; window.pg = (window.pg || 1) + 1; var a = document.querySelectorAll('#divPager a')[window.pg - 1]; if (a) a.click(); }" &
                      "return false;")
            c.Run(row & ".click()")
            c.SwitchWindow(main)
            c.WaitFor("return document.getElementById('txtEmpProj').value == 'T27P'")
            Assert.Empty(c.Errors())
        End Using
    End Sub

    <Fact>
    Public Sub TypeAheadListsMatches()
        host.Sql("INSERT INTO Client (ClientID, ClientCompany, Status) VALUES ('T27TA', 'Type One', 'Active'), ('T27TB', 'Type Two', 'Active') ON CONFLICT DO NOTHING")
        Using c = Chrome.SignIn(host)
            c.Open("Client/ChangeClientAddress.aspx?ClientID=T27TA")
            c.Run("document.getElementById('txtClientID').value = ''")
            c.Type("#txtClientID", "T27T")
            c.WaitFor("var l = document.getElementById('lstMatch'); return l != null && l.style.display != 'none' && l.options.length == 2")
            Assert.Equal("T27TA,T27TB", c.Run("return Array.prototype.map.call(document.getElementById('lstMatch').options, function (o) { return o.text.split(' ')[0]; }).join()"))
            Assert.Empty(c.Errors())
        End Using
    End Sub

    ' Project Center's account tab shows its panel and hides the overview; the memo typed there is stored.
    <Fact>
    Public Sub ProjectCenterTabSwitchesAndItsMemoIsStored()
        host.Sql("INSERT INTO Project (ProjectID, ProjectName, ProjectStatus) VALUES ('T27M', 'Memo project', 'Active') ON CONFLICT DO NOTHING")
        Using c = Chrome.SignIn(host)
            c.Open("ProjectCenter/frmProjectCenterListView.aspx")
            c.Open("ProjectCenter/frmProjectCenterDetailsView.aspx?ProjectID=T27M")
            c.Click("#btnAccount")
            Assert.Equal("none|block", c.Run("return ['pnlGeneralTab', 'pnlAccountTab'].map(function (id) { return getComputedStyle(document.getElementById(id)).display; }).join('|')"))
            c.Type("#txtMemo", "Call the client on Monday")
            c.Click("#lnkSaveMemo")
            For i = 1 To 50
                If host.Sql("SELECT ProjectMemo FROM Project WHERE ProjectID = 'T27M'") <> "" Then Exit For
                Threading.Thread.Sleep(100)
            Next
            Assert.Equal("Call the client on Monday", host.Sql("SELECT ProjectMemo FROM Project WHERE ProjectID = 'T27M'"))
            Assert.Empty(c.Errors())
        End Using
    End Sub

    ' Items received on a purchase order without a bill are offered when a bill for the vendor is begun; Ok imports them.
    <Fact>
    Public Sub VendorBillImportsAPOReceipt()
        PurchasingAndCodesTests.AddProjectAndCodes(host)
        Dim b = PurchasingAndCodesTests.NewPO(PurchasingAndCodesTests.NewVendor(host.SignIn(), "T27V"), "T27PO", "T27V")
        b.Get("PurchaseOrder/RecieveItemsCreateVendorBill.aspx?ParamPONumber=T27PO&ParamchkShowAll=True")
        PurchasingAndCodesTests.Click(b, "CheckBox1", "CheckBox1", "on")
        Dim row = PurchasingAndCodesTests.RowControl(b, "GridPODetail", "ChckApply").Replace("$ChckApply", "")
        b.Post("cmdSave", "CheckBox1", "on", row & "$ChckApply", "on", row & "$TxtBxunitsRcvd", "4")
        Using c = Chrome.SignIn(host)
            c.Open("VendorBills/frmVendorBills.aspx")
            c.Type("#txtVendorID", "T27V")
            c.ClickAndWait("#txtBillNo") ' leaving the vendor box posts it back
            c.ClickAndWait("#cmdPnlOk")
            Assert.Contains(">T27PO<", c.Run("return document.getElementById('gridPORecv').innerHTML"))
            c.ClickAndWait("#lnkOk")
            Assert.Empty(c.Errors())
        End Using
        Assert.Equal("4.0000|T27V", host.Sql("SELECT r.UnitsReceived || '|' || v.VendorID FROM PurchaseOrderReceived r JOIN PurchaseOrderDetail d ON d.PODetailID = r.PODetailID
                                             JOIN PurchaseOrder p ON p.POID = d.POID JOIN VendorBill v ON v.VendorBillID = r.VendorBillID WHERE p.PONumber = 'T27PO'"))
    End Sub

    ' Choosing a billing review period fills its date boxes.
    <Fact>
    Public Sub BillingReviewPeriodChangesTheDates()
        Dim first = New Date(Today.Year, Today.Month, 1).AddMonths(-1)
        Using c = Chrome.SignIn(host)
            c.Open("Billing/BR.aspx")
            c.Click("#cmbPeriod option[value='Last Month']")
            c.WaitFor("return document.getElementById('txtDateFrom').value == arguments[0]", first.ToString("M/d/yyyy"))
            Assert.Equal(first.AddMonths(1).AddDays(-1).ToString("M/d/yyyy"), c.Run("return document.getElementById('txtDateTo').value"))
            Assert.Empty(c.Errors())
        End Using
    End Sub
End Class
