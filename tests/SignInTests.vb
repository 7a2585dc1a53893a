Imports Xunit

''' <summary>Sign-in and the frame: login, main frame, home, change password, session timeout, licence page.</summary>
<Collection("WebSuite")>
Public Class SignInTests
    Private ReadOnly host As WebSuiteHost

    Public Sub New(host As WebSuiteHost)
        Me.host = host
    End Sub

    <Fact>
    Public Sub SupervisorSignsInToMainFrameWithEvaluationBannerAndHome()
        Dim b = host.SignIn()
        Assert.EndsWith("/wbFrmMain.aspx", b.Url)
        Assert.Contains("Days remaining = ", b.Text("lblEvalMsg"))
        Assert.Contains("pageLoad('Home.aspx')", b.Html)
        b.Get("Home.aspx")
        Assert.Contains("Time Summary", b.Text("QuickSummaryContent") & b.Html)
        Assert.Contains("$0.00", b.Html)
    End Sub

    <Fact>
    Public Sub WrongPasswordIsDeniedAndStaysOnLoginPage()
        Dim b = host.SignIn("supervisor", "wrong")
        Assert.Contains("Access Denied", b.Text("lblStatus"))
        Assert.EndsWith("/Default.aspx", b.Url)
    End Sub

    <Fact>
    Public Sub ChangedPasswordIsTheOneThatSignsIn()
        Dim b = host.SignIn()
        b.Get("ApplicationSettings/changePwd.aspx")
        b.Post("lnkSave", "txtPW", "supervisor", "txtNewPwd", "s3cret", "txtConfirmPwd", "s3cret")
        b.Get("wbFrmMain.aspx")
        b.Post(Nothing, "__EVENTTARGET", "lnkLogOut")
        Assert.EndsWith("/Default.aspx", b.Url)
        Assert.Contains("Access Denied", host.SignIn().Text("lblStatus"))
        b = host.SignIn("supervisor", "s3cret")
        Assert.EndsWith("/wbFrmMain.aspx", b.Url)
        b.Get("ApplicationSettings/changePwd.aspx")
        b.Post("lnkSave", "txtPW", "s3cret", "txtNewPwd", "supervisor", "txtConfirmPwd", "supervisor")
        Assert.EndsWith("/wbFrmMain.aspx", host.SignIn().Url)
    End Sub

    <Fact>
    Public Sub ScreenWithoutSessionShowsTimeoutMessage()
        host.EnsureDataFile()
        Dim b As New Browser()
        b.Get("ApplicationSettings/changePwd.aspx")
        Assert.Contains("Your session has expired", b.Html)
        Assert.DoesNotContain("txtNewPwd", b.Html)
    End Sub

    <Fact>
    Public Sub LicencePageRefusesMadeUpKeyAndEvaluationGoesOn()
        Dim b = host.SignIn()
        b.Get("Default.aspx")
        b.Post(Nothing, "__EVENTTARGET", "lnkLicense")
        Assert.Contains("frmlicense.aspx", b.Url, StringComparison.OrdinalIgnoreCase)
        b.Post("lnkSave", "txtCompName", "Acme Test", "txtLicKey", "ABCD-1234-EFGH", "txtRegKey", "9999-8888")
        Assert.Contains("Invalid", b.Text("lblMessage"))
        Assert.Contains("Days remaining = ", host.SignIn().Text("lblEvalMsg"))
    End Sub

    ' Home's memorized-invoice check counts a schedule whose next date (its start plus the days processed) has come and is
    ' not past its end date (a day number); the answer opens the list of due memorized invoices, which lists it and not a
    ' schedule whose days processed have reached its repeat.
    <Fact>
    Public Sub ADueMemorizedInvoiceIsListedByThePopUpHomeOpens()
        host.Sql("INSERT INTO Project (ProjectID, ProjectName, ProjectStatus) VALUES ('T36M', 'Recurring', 'Active') ON CONFLICT DO NOTHING;
                  INSERT INTO RecurringSchedules (RecurringID, RecurringName, EmployeeID, ProjectID, IsInActive, ProcessCounter, StartDate, RecurOption, RecurValue)
                  VALUES ('36000000-0000-0000-0000-000000000001', 'T36 due', 'SUPERVISOR', 'T36M', 0, 1, current_date - 2, 2, current_date - 1 - date '1899-12-30'),
                         ('36000000-0000-0000-0000-000000000002', 'T36 run out', 'SUPERVISOR', 'T36M', 0, 30, current_date - 40, 3, 30)")
        Try
            Dim b = host.SignIn()
            b.Get("Home.aspx")
            b.Post(Nothing, "__EVENTTARGET", "CheckMemorizedInvoices")
            Assert.Contains("window.open('Billing/MemorizedInvoicesList.aspx'", b.Html)
            b.Get("Billing/MemorizedInvoicesList.aspx")
            Assert.Contains("T36 due", b.Html)
            Assert.DoesNotContain("T36 run out", b.Html)
        Finally
            host.Sql("DELETE FROM RecurringSchedules WHERE RecurringID IN ('36000000-0000-0000-0000-000000000001', '36000000-0000-0000-0000-000000000002')")
        End Try
    End Sub

    ''' <summary>The connections PostgreSQL has open on the data file (this query's own included).</summary>
    Private Function Connections() As Integer
        Return CInt(host.Sql("SELECT count(*) FROM pg_stat_activity WHERE datname = current_database()"))
    End Function

    ''' <summary>Home as a browser shows it: the page, and the messages and reminders its script fetches.</summary>
    Private Shared Sub ViewHome(b As Browser)
        b.Get("Home.aspx")
        b.Get("MultiPurposeAJAXFunctions.aspx?operation=GETMESSAGEDATA")
        b.Get("MultiPurposeAJAXFunctions.aspx?operation=GETREMINDERDATA")
    End Sub

    ' The reminders leave a dozen readers open on the session's connection; none of them keeps a connection.
    <Fact>
    Public Sub HomeViewedTwentyTimesLeavesTheConnectionCountWhereItWas()
        Dim b = host.SignIn()
        ViewHome(b)
        Dim before = Connections()
        For i = 1 To 20 : ViewHome(b) : Next
        Assert.InRange(Connections(), 0, before + 3)
    End Sub

    ' Logout closes the session's connection, and the next sign-in takes it up again. After 30 cycles two large posts
    ' fill the server's memory, so that it collects any connection left unclosed; the next 20 cycles then open no more.
    <Fact>
    Public Sub TwentySignInLogoutCyclesLeaveTheConnectionCountWhereItWas()
        Dim b = host.SignIn()
        Dim cycle = Sub()
                        b.Get("wbFrmMain.aspx")
                        b.Post(Nothing, "__EVENTTARGET", "lnkLogOut")
                        b.Post("cmdOK", "txtID", "supervisor", "txtPW", "supervisor")
                        ViewHome(b)
                    End Sub
        For i = 1 To 30 : cycle() : Next
        b.Get("Home.aspx")
        b.Post(Nothing, "pad", New String("x"c, 16 << 20))
        b.Post(Nothing, "pad", New String("x"c, 16 << 20))
        Dim before = Connections()
        For i = 1 To 20 : cycle() : Next
        Assert.InRange(Connections(), 0, before + 3)
    End Sub
End Class
