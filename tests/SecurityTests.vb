Imports System.Text.RegularExpressions
Imports Xunit

''' <summary>Security: per-module permissions of an employee, security profiles, and their effect once security is on.</summary>
<Collection("WebSuite")>
Public Class SecurityTests
    Private ReadOnly host As WebSuiteHost

    Public Sub New(host As WebSuiteHost)
        Me.host = host
    End Sub

    <Fact>
    Public Sub ModuleRightSavedAsProfileIsLoadedOntoAnotherEmployeeAndFollowedWhenSecurityIsOn()
        Dim b = ClientsAndEmployeesTests.NewEmployee(host.SignIn(), "T27A")
        ClientsAndEmployeesTests.NewEmployee(b, "T27B")
        b.Get("Employee/Security.aspx?EmpID=T27A")
        b.Post("btnSave", "GrdModule$ctl06$CheckBox1", Nothing)
        b.Get("Security/NSS.aspx")
        b.Post("btnSave", "txtTemplate", "T27 Clerk")
        b.Get("Employee/Security.aspx?EmpID=T27B")
        Assert.Matches("GrdModule\$ctl06\$CheckBox1""[^>]*checked", b.Html)
        b.Get("Security/NSS.aspx")
        b.Post("cmbLoad", "cmdTemplate", "T27 Clerk")
        b.Get("Employee/Security.aspx?EmpID=T27B")
        Assert.DoesNotMatch("GrdModule\$ctl06\$CheckBox1""[^>]*checked", b.Html)
        b.Get("UserManagement.aspx")
        b.Post(Nothing, "__EVENTTARGET", "ddRows", "ddRows", "100")
        Dim row = Regex.Match(b.Html, "name=""(igridWebUsers\$ctl\d+)\$ichkWebUsers""[^<]*</td><td>T27B<").Groups(1).Value
        b.Post("ibtnSave", row & "$ichkWebUsers", "on")
        b.Get("Employee/Security.aspx")
        b.Post("btnSave", "chkSecurity", "on")
        Try
            Dim clerk = host.SignIn("T27B", "T27B")
            clerk.Get("Employee/Employee.aspx")
            Assert.Contains("txtFind", clerk.Html)
            clerk.Get("Client/Client.aspx")
            Assert.DoesNotContain("txtFind", clerk.Html)
        Finally
            b.Post("btnSave", "chkSecurity", Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub SecondSaveKeepsTheNewRights()
        Dim b = ClientsAndEmployeesTests.NewEmployee(host.SignIn(), "T30S")
        b.Get("Employee/Security.aspx?EmpID=T30S")
        b.Post("btnSave", "GrdModule$ctl05$CheckBox1", Nothing)
        b.Post("btnSave")
        ' Module 0's settings: password|security bit|module 1|...: module 5 is off.
        Assert.Equal("0", host.Sql("SELECT Settings FROM SecurityTable WHERE ModuleID = 0 AND EmployeeID = 'T30S'").Split("|"c)(6))
    End Sub

    <Fact>
    Public Sub SupervisorIsShownEveryRightOfTheSecurityModule()
        Dim b = host.SignIn()
        b.Get("Employee/Security.aspx?EmpID=SUPERVISOR")
        b.Post(Nothing, "__EVENTTARGET", "GrdModule$ctl28$ctl00")
        ' The fourth right of the Security module: Allow Turn Security on/off.
        Assert.Matches("grdAccessName\$ctl05\$CheckBox2""[^>]*checked", b.Html)
    End Sub

    ' A new employee's modules from the Dashboard on hold no flag yet ("|"): picking one shows its own rights, on.
    <Fact>
    Public Sub NewEmployeesDashboardShowsItsOwnRights()
        Dim b = ClientsAndEmployeesTests.NewEmployee(host.SignIn(), "J37E")
        b.Get("Employee/Security.aspx?EmpID=J37E")
        b.Post(Nothing, "__EVENTTARGET", "GrdModule$ctl47$ctl00")
        Assert.Contains("01. Monthly Cash Flow", b.Html)
        Assert.Matches("grdAccessName\$ctl02\$CheckBox2""[^>]*checked", b.Html)
    End Sub

    <Fact>
    Public Sub DeletingAProfileKeepsItsEmployeesOwnPassword()
        Dim b = ClientsAndEmployeesTests.NewEmployee(host.SignIn(), "G6P")
        ClientsAndEmployeesTests.NewEmployee(b, "G6Q")
        b.Get("Employee/Security.aspx?EmpID=G6P")
        b.Get("Security/NSS.aspx")
        b.Post("btnSave", "txtTemplate", "G6 Gone")
        host.Sql("UPDATE Employee SET EmpNSS = 'G6 Gone' WHERE EmployeeID = 'G6Q'; UPDATE SecurityTable SET Settings = '' WHERE ModuleID = 0 AND EmployeeID = 'G6Q'")
        b.Get("Security/NSS.aspx")
        b.Post("btnDel", "cmdTemplate", "G6 Gone")
        Assert.EndsWith("/wbFrmMain.aspx", host.SignIn("G6Q", "G6Q").Url)
    End Sub
End Class
