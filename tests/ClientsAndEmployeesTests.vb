' Drives the client and employee screens through a signed-in browser session that posts form
' fields, then checks the outcome in the returned HTML or by querying the database through
' host.Sql. NewClient and NewEmployee create records through the editor screens and hand back the
' same browser, so a caller keeps working in that session; Value and FindAndDelete read the
' rendered HTML with regular expressions. Script-driven behaviour (tabs, overlays, main-contact
' ticks) runs in headless Chrome instead. Tests that insert rows directly or turn settings on undo
' them in Finally blocks.
Imports System.Text.RegularExpressions
Imports Xunit

''' <summary>Clients (list, editor, contacts) and employees (list, editor, security copy, web users).</summary>
<Collection("WebSuite")>
Public Class ClientsAndEmployeesTests
    ''' <summary>
    ''' Injected by xUnit from the WebSuite collection, so every test class in that collection
    ''' shares one host and one database.
    ''' </summary>
    Private ReadOnly host As WebSuiteHost

    Public Sub New(host As WebSuiteHost)
        Me.host = host
    End Sub

    ''' <summary>
    ''' Finds the input tag whose name attribute matches exactly, then reads its value attribute in
    ''' a second match so attribute order does not matter. Regex.Escape keeps grid names such as
    ''' gridX$ctl02$box literal. If the tag or its value is absent, the failed match yields an empty
    ''' string. The value comes back as rendered, still HTML-encoded.
    ''' </summary>
    Private Shared Function Value(b As Browser, name As String) As String
        Dim tag = Regex.Match(b.Html, "<input[^>]*name=""" & Regex.Escape(name) & """[^>]*>").Value
        Return Regex.Match(tag, "value=""([^""]*)""").Groups(1).Value
    End Function

    ''' <summary>A new client saved through the editor (list's New).</summary>
    Friend Shared Function NewClient(b As Browser, id As String, company As String) As Browser
        ' Going through the list and its New button opens the editor empty, as a user would reach
        ' it.
        b.Get("Client/Client.aspx")
        b.Post("cmdNew")
        ' Austin is the city the clone test later expects to find copied onto the clone.
        b.Post("cmdSave", "txtCliID", id, "txtCliCo", company, "txtLastName", "Lee", "txtCliCity", "Austin")
        Return b
    End Function

    ''' <summary>
    ''' Opens the editor through the list's New button and saves the fixed names and rates; the
    ''' clone test relies on the last name Smith, and the rate test overwrites the 85.
    ''' </summary>
    Friend Shared Function NewEmployee(b As Browser, id As String) As Browser
        b.Get("Employee/Employee.aspx")
        b.Post("cmdNew")
        b.Post("cmdSave", "txtEmpID", id, "txtEmpFName", "Ann", "txtEmpLName", "Smith", "txtEmpBR", "85", "txtEmpCR", "40")
        Return b
    End Function

    ''' <summary>Finds the ID on a list screen and presses its row's delete button.</summary>
    Private Shared Sub FindAndDelete(b As Browser, list As String, grid As String, id As String)
        ' The find narrows the grid to the ID, so the first delete button in the grid belongs to
        ' that row.
        b.Get(list)
        b.Post("cmdFind", "txtFind", id)
        ' The grid name goes into the pattern unescaped; the pattern works only because grid names
        ' contain no regex metacharacters.
        b.Post(Regex.Match(b.Html, "name=""(" & grid & "\$ctl\d+\$imgDeleteButton)""").Groups(1).Value)
    End Sub

    <Fact>
    Public Sub ClientListFindsBatchChangesAndDeletesAClient()
        ' Both clients are created in one session, because NewClient returns the browser it was
        ' given.
        Dim b = NewClient(host.SignIn(), "T10A", "Alpha Co")
        NewClient(b, "T10B", "Beta Co")
        b.Get("Client/Client.aspx")
        b.Post("cmdFind", "txtFind", "T10A")
        Assert.Contains("ClientID=T10A", b.Html)
        Assert.DoesNotContain("ClientID=T10B", b.Html)
        ' The term is read before the batch change so the test can show the change left it alone.
        Dim term = host.Sql("SELECT TermID FROM Client WHERE ClientID = 'T10B'")
        ' The batch screen takes its client IDs in the address, each prefixed with an underscore:
        ' _T10A_T10B.
        b.Get("Client/ClientBatchChange.aspx?CIDs=_T10A_T10B")
        ' The payment term ticked with its blank first line left chosen keeps each client's term.
        b.Post("cmdSave", "chkCity", "on", "txtClientCity", "Tucson", "chkPaymentTerm", "on")
        b.Get("Client/Client_Edit.aspx?ClientID=T10B")
        Assert.Equal("Tucson", Value(b, "txtCliCity"))
        Assert.Equal(term, host.Sql("SELECT TermID FROM Client WHERE ClientID = 'T10B'"))
        ' After the delete, the broader search for T10 shows that only T10B went and T10A remains.
        FindAndDelete(b, "Client/Client.aspx", "gridClient", "T10B")
        b.Post("cmdFind", "txtFind", "T10")
        Assert.DoesNotContain("ClientID=T10B", b.Html)
        Assert.Contains("ClientID=T10A", b.Html)
    End Sub

    <Fact>
    Public Sub ClientEditorUpdatesAndClonesAClient()
        Dim b = NewClient(host.SignIn(), "T11A", "Gamma Co")
        ' The update renames the client that was just saved, because the editor page stays open in
        ' this session.
        b.Post("cmdUpdate", "txtCliCo", "Gamma Corp")
        ' No source ID is passed, so the clone must copy the client this session last worked on,
        ' with its updated name.
        b.Get("Client/ClientClone.aspx")
        b.Post("cmbSave", "txtCloneID", "T11B")
        b.Get("Client/Client_Edit.aspx?ClientID=T11B")
        Assert.Equal("Gamma Corp", Value(b, "txtCliCo"))
        Assert.Equal("Austin", Value(b, "txtCliCity"))
        ' History opened without an ID shows T11B, so the clone has become the session's current
        ' client.
        b.Get("Client/ClientHistory.aspx")
        Assert.Contains("T11B", b.Text("lblClientID"))
    End Sub

    <Fact>
    Public Sub NewClientSavedWithAutoAddGetsItsProject()
        Dim b = host.SignIn()
        b.Get("Client/Client.aspx")
        b.Post("cmdNew")
        ' The auto-add tick posts back with the ID already typed, before the save that should also
        ' create the project.
        b.Post(Nothing, "__EVENTTARGET", "chkAutoAdd", "chkAutoAdd", "on", "txtCliID", "T39N")
        b.Post("cmdSave", "txtCliCo", "Nu Co", "txtCliCity", "Austin")
        ' The new project is found by ProjectCode equal to the client ID; its name and city must
        ' come from the client's company and city.
        Assert.Equal("T39N|Nu Co|Austin", host.Sql("SELECT ClientID || '|' || ProjectName || '|' || ProjectCity FROM Project WHERE ProjectCode = 'T39N'"))
    End Sub

    <Fact>
    Public Sub AutoAddUnderATakenProjectIdJoinsTheNewProjectToItsGroups()
        ' The taken project's ID is the code plus a colon, so the project that auto-add creates
        ' collides with it.
        host.Sql("INSERT INTO Client (ClientID) VALUES ('G7AX');
                  INSERT INTO Project (ProjectID, ProjectCode, ClientID, ProjectName, ProjectStatus) VALUES ('G7AA:', 'G7AA', 'G7AX', 'Taken', 'Active');")
        Dim b = host.SignIn()
        b.Get("Client/Client.aspx")
        b.Post("cmdNew")
        b.Post(Nothing, "__EVENTTARGET", "chkAutoAdd", "chkAutoAdd", "on", "txtCliID", "G7AA")
        ' Expected outcome: the save warns about duplicate IDs, and the new project becomes G7AA:1
        ' and joins group ALL.
        b.Post("cmdSave", "txtCliCo", "Taken Co", "txtCliCity", "Austin", "txtProjCode", "G7AA")
        Assert.Contains("to avoid duplicate IDs", b.Html)
        Assert.Equal("ALL", host.Sql("SELECT PGID FROM ProjectGroupDetail WHERE ProjectID = 'G7AA:1'"))
    End Sub

    <Fact>
    Public Sub ClientOpensFromItsListRowAndSaves()
        ' The row's link hands the ID on with a blank after it ("ClientID=T13 &CurrentPageNo=0").
        Dim b = NewClient(host.SignIn(), "T13", "Epsilon Co")
        b.Get("Client/Client.aspx")
        b.Post("cmdFind", "txtFind", "T13")
        ' HtmlDecode turns &amp; back into &; the match keeps the blank after T13 and stops at the
        ' closing quote, so the request carries the ID exactly as the row link does.
        b.Get("Client/" & Regex.Match(System.Net.WebUtility.HtmlDecode(b.Html), "Client_Edit\.aspx\?ClientID=T13 [^']*").Value)
        Assert.Equal("Epsilon Co", Value(b, "txtCliCo"))
        b.Post("cmdUpdate", "txtCliCo", "Epsilon Corp")
        Assert.Equal("Epsilon Corp", host.Sql("SELECT ClientCompany FROM Client WHERE ClientID = 'T13'"))
    End Sub

    <Fact>
    Public Sub ClientOpensFromAFindResultInAFreshSession()
        ' The client is created in one session and opened from a second SignIn, so nothing from
        ' creating it is left in the session that opens it.
        NewClient(host.SignIn(), "T39C", "Zeta Co")
        Dim b = host.SignIn()
        b.Get("Wbfrm_Find.aspx")
        ' Choosing the Client table posts back first, so the page offers that table's fields as
        ' search criteria.
        b.Post(Nothing, "__EVENTTARGET", "lb_DataTables", "lb_DataTables", "Client")
        b.Post("cmdFind", "ckb_1", "on", "txt_keyword1", "T39C", "cmbMatch1", "Start of Field", "ckb_2", "on", "txt_keyword2", "Zeta")
        ' The result row opens the client through a parent.pageLoad call; group 1 is the address
        ' inside the quotes.
        b.Get(Regex.Match(System.Net.WebUtility.HtmlDecode(b.Html), "parent\.pageLoad\('([^']*ClientID=T39C)'").Groups(1).Value)
        Assert.Equal("Zeta Co", Value(b, "txtCliCo"))
    End Sub

    <Fact>
    Public Sub ClientContactsAreAddedUpdatedClonedAndDeleted()
        Dim b = NewClient(host.SignIn(), "T12", "Delta Co")
        b.Get("Client/ClientContact.aspx?cliID=T12")
        b.Post("cmdAddNew")
        b.Post("cmdSave", "txtCliConID", "T12C1", "txtFName", "Bob", "txtLastName", "Stone")
        Assert.Contains(">T12C1</a>", b.Html)
        ' The grid's first data row is ctl02 (ctl01 holds the header); posting its ctl00 link
        ' opens that contact for editing.
        b.Post(Nothing, "__EVENTTARGET", Regex.Match(b.Html, "(gridClientContact\$ctl0[2-9]\$ctl00)").Groups(1).Value)
        b.Post("cmdUpdate", "txtFName", "Robert")
        b.Get("Client/ClientContactClone.aspx")
        b.Post("cmbSave", "txtCloneID", "T12C2")
        b.Get("Client/ClientContact.aspx?cliID=T12")
        ' A post with no button stands in for the clone popup reloading its opener, so the list is
        ' built again with the clone in it.
        b.Post(Nothing) ' the clone popup refreshes its opener
        Assert.Contains(">T12C2</a>", b.Html)
        Assert.Contains(">Robert<", b.Html)
        ' The first delete button in the grid removes T12C1, leaving the clone T12C2.
        b.Post(Regex.Match(b.Html, "name=""(gridClientContact\$ctl\d+\$imgDeleteButton)""").Groups(1).Value)
        Assert.DoesNotContain(">T12C1</a>", b.Html)
        Assert.Contains(">T12C2</a>", b.Html)
    End Sub

    <Fact>
    Public Sub ContactClonedAfterAddNewKeepsItsClient()
        Dim b = NewClient(host.SignIn(), "T29", "Echo Co")
        b.Get("Client/ClientContact.aspx?cliID=T29")
        b.Post("cmdAddNew")
        b.Post("cmdSave", "txtCliConID", "T29C1", "txtFName", "Eve", "txtLastName", "Hill")
        ' AddNew clears the editor just before the clone, so the clone page has to find the client
        ' from somewhere other than the cleared form.
        b.Post("cmdAddNew")
        b.Get("Client/ClientContactClone.aspx")
        ' The source contact is named explicitly, and the clone must still end up under T29.
        b.Post("cmbSave", "txtcClientConID", "T29C1", "txtCloneID", "T29C2")
        Assert.Equal("T29", host.Sql("SELECT ClientID FROM ClientContact WHERE CliConID = 'T29C2'"))
    End Sub

    ' A new contact saved with the client box left blank is refused, and what was typed stays on screen.
    <Fact>
    Public Sub ContactRefusedForABlankClientKeepsWhatWasTyped()
        Dim b = NewClient(host.SignIn(), "H5C", "Hotel Co")
        b.Get("Client/ClientContact.aspx?cliID=H5C")
        b.Post("cmdAddNew")
        ' The client box is sent empty on purpose, while the other boxes are filled.
        b.Post("cmdSave", "txtcClientID", "", "txtCliConID", "H5C1", "txtFName", "Bob", "txtLastName", "Stone")
        Assert.Contains("Client ID is a required field", b.Html)
        ' The three boxes are joined into one string so a single assertion shows every kept value.
        Assert.Equal("H5C1|Bob|Stone", Value(b, "txtCliConID") & "|" & Value(b, "txtFName") & "|" & Value(b, "txtLastName"))
    End Sub

    <Fact>
    Public Sub EmployeeListFindsBatchChangesAndDeletesAnEmployee()
        Dim b = NewEmployee(host.SignIn(), "T25A")
        NewEmployee(b, "T25B")
        b.Get("Employee/Employee.aspx")
        ' Searching for T25 must list T25A and leave out the signed-in SUPERVISOR.
        b.Post("cmdFind", "txtFind", "T25")
        Assert.Contains("EmployeeID=T25A", b.Html)
        Assert.DoesNotContain("EmployeeID=SUPERVISOR", b.Html)
        ' As with clients, the batch screen takes underscore-prefixed IDs from the address; only
        ' T25A is changed here.
        b.Get("Employee/EmployeeBatchChange.aspx?EIDs=_T25A")
        b.Post("cmdSave", "chkEmpTitle", "on", "txtEmpTitle", "Surveyor")
        Assert.Contains("Changes applied successfully", b.Html)
        b.Get("Employee/EmployeeView.aspx?EmployeeID=T25A")
        Assert.Equal("Surveyor", Value(b, "txtEmpTitle"))
        FindAndDelete(b, "Employee/Employee.aspx", "gridEmp", "T25B")
        b.Post("cmdFind", "txtFind", "T25")
        Assert.DoesNotContain("EmployeeID=T25B", b.Html)
    End Sub

    ' A search that finds nothing, then a click on a column heading: the list comes back whole, not filtered by the failed search.
    <Fact>
    Public Sub EmployeeListSortedAfterAnEmptySearchShowsTheList()
        Dim b = NewEmployee(host.SignIn(), "G3S")
        b.Get("Employee/Employee.aspx")
        b.Post("cmdFind", "txtFind", "NOSUCHG3")
        ' Column headings post back through __doPostBack, with the quotes rendered as &#39;; group
        ' 1 is the event target of the Last Name heading.
        b.Post(Nothing, "__EVENTTARGET", Regex.Match(b.Html, "javascript:__doPostBack\(&#39;(gridEmp\$ctl\d+\$ctl\d+)&#39;,&#39;&#39;\)"">Last Name<").Groups(1).Value)
        Assert.Contains("EmployeeID=", b.Html)
    End Sub

    ' Extra withholding cleared and an overhead multiplier of 0 on an existing employee: the update is saved, with the multiplier 1.
    <Fact>
    Public Sub EmployeeUpdatedWithBlankWithholdingAndZeroOverheadIsSaved()
        Dim b = NewEmployee(host.SignIn(), "G3W")
        b.Post("cmdSave", "txtEmpFedExtra", "", "txtOverHeadMult", "0", "txtEmpTitle", "Clerk")
        ' The cast to float prints the multiplier without trailing decimals, so a saved 1 reads as
        ' 1.
        Assert.Equal("Clerk|1", host.Sql("SELECT EmpTitle || '|' || OverheadFactor::float FROM Employee WHERE EmployeeID = 'G3W'"))
    End Sub

    ' An employee with no security type cloned: the clone gets the default security rows.
    <Fact>
    Public Sub CloneOfAnEmployeeWithoutSecurityTypeGetsDefaultSecurity()
        Dim b = NewEmployee(host.SignIn(), "G3C")
        ' The security type is cleared in the database, since the editor would always save one.
        host.Sql("UPDATE Employee SET EmpNSS = NULL WHERE EmployeeID = 'G3C'")
        b.Get("Employee/EmployeeClone.aspx")
        ' The clone is given both its source and its new ID; it must still get security rows even
        ' though the source has no type.
        b.Post("cmbSave", "txtEmpClone", "G3C", "txtCloneID", "G3D")
        Assert.NotEqual("0", host.Sql("SELECT COUNT(*) FROM SecurityTable WHERE EmployeeID = 'G3D'"))
    End Sub

    <Fact>
    Public Sub EmployeeEditorSavesRatesAndClonesAnEmployee()
        Dim b = NewEmployee(host.SignIn(), "T26A")
        Assert.Contains("Data saved successfully", b.Html)
        b.Post("cmdSave", "txtEmpBR", "90")
        b.Get("Employee/EmployeeClone.aspx")
        b.Post("cmbSave", "txtCloneID", "T26B")
        b.Get("Employee/EmployeeView.aspx?EmployeeID=T26B")
        ' The rate is shown formatted as currency, so the 90 saved earlier reads as $90.00.
        Assert.Equal("$90.00", Value(b, "txtEmpBR"))
        Assert.Equal("Smith", Value(b, "txtEmpLName"))
    End Sub

    ' The editor opened for a new employee (no employee asked for) shows its reminders' recipients as not set.
    <Fact>
    Public Sub NewEmployeeShowsRemindersForNotSet()
        Dim b = host.SignIn()
        b.Get("Employee/EmployeeView.aspx")
        Assert.Equal("Not Set", Value(b, "txtRemindersFor"))
    End Sub

    ' The editor's General tab shows the manager, address, phone, e-mail, memo and Web User boxes (they stood under Performance); a street typed there is saved.
    <Fact>
    Public Sub EmployeeAddressTypedOnTheGeneralTabIsSaved()
        NewEmployee(host.SignIn(), "T44E")
        Using c = Chrome.SignIn(host)
            c.Open("Employee/EmployeeView.aspx?EmployeeID=T44E")
            ' offsetParent is null for an element that is not rendered (display none on it or an
            ' ancestor), so every box must be visible on the opening tab.
            Assert.Equal(True, c.Run("return ['txtMangr', 'txtEmpStreet', 'txtEmpPhone', 'txtEmpEmail', 'txtEmpMemo', 'chkWebUser'].every(function (id) { return document.getElementById(id).offsetParent != null; })"))
            c.Type("#txtEmpStreet", "12 Oak St")
            c.ClickAndWait("#cmdSave")
            Assert.Empty(c.Errors())
        End Using
        ' The database is checked after the browser is closed, once the save has finished.
        Assert.Equal("12 Oak St", host.Sql("SELECT EmpStreet FROM Employee WHERE EmployeeID = 'T44E'"))
    End Sub

    <Fact>
    Public Sub EmployeeSavedTwiceKeepsItsPasswordAndRights()
        Dim b = NewEmployee(host.SignIn(), "T39E")
        b.Get("UserManagement.aspx")
        ' A hundred rows a page puts the new employee on the page the regex searches.
        b.Post(Nothing, "__EVENTTARGET", "ddRows", "ddRows", "100")
        ' The regex finds the row prefix from the web-user tick next to the ID cell; the row's
        ' ctl00 control posts back and opens the password form.
        b.Post(Nothing, "__EVENTTARGET", Regex.Match(b.Html, "name=""(igridWebUsers\$ctl\d+)\$ichkWebUsers""[^<]*</td><td>T39E<").Groups(1).Value & "$ctl00")
        b.Post("btnSavePassword", "txtNewPwd", "pw39", "txtConfirmPwd", "pw39")
        ' Every module's rights; module 0's begin with the password.
        Const security As String = "SELECT Settings FROM SecurityTable WHERE EmployeeID = 'T39E' ORDER BY ModuleID"
        ' The rights are snapshotted after the password is set, so any later change to them, the
        ' password included, makes the comparison fail.
        Dim before = host.Sql(security)
        b.Get("Employee/EmployeeView.aspx?EmployeeID=T39E")
        ' The employee is saved twice in a row; the second save must not disturb the security rows
        ' either.
        b.Post("cmdSave", "txtEmpEmail", "t39@acme.test")
        b.Post("cmdSave", "txtEmpTitle", "Clerk")
        Assert.Equal("Clerk", host.Sql("SELECT EmpTitle FROM Employee WHERE EmployeeID = 'T39E'"))
        Assert.Equal(before, host.Sql(security))
    End Sub

    ' A new employee's state W2 ID and state withholding: each is stored in its own column.
    <Fact>
    Public Sub NewEmployeesStateW2IdAndWithholdingAreKeptApart()
        Dim b = host.SignIn()
        b.Get("Employee/Employee.aspx")
        b.Post("cmdNew")
        b.Post("cmdSave", "txtEmpID", "H5W", "txtEmpFName", "Ann", "txtEmpLName", "Smith", "txtEmpBR", "85", "txtEmpCR", "40", "txtEmpStateW2", "W2-77", "txtStateWith", "WH-88")
        Assert.Equal("W2-77|WH-88", host.Sql("SELECT EPStateW2ID || '|' || EPStatesWH FROM Employee WHERE EmployeeID = 'H5W'"))
    End Sub

    ' An employee saved again with a deferred payment percent and amount: each is stored in its own column;
    ' opened and saved once more, its other deduction 2 amount (shown in its own box, not the dental percent) is kept.
    <Fact>
    Public Sub EmployeeDeductionsSavedAgainKeepTheirOwnValues()
        Dim b = NewEmployee(host.SignIn(), "H5D")
        ' All four boxes are saved together, so a value written to a neighbour's column shows up
        ' in either check.
        b.Post("cmdSave", "txtEmpDeferPerc", "5", "txtEmpDeferAmt", "120", "txtEmpDedAmt2Amt", "30", "txtEmpDentalPerc", "4")
        Assert.Equal("5|120", host.Sql("SELECT EmpDefPymtPerc::float || '|' || EmpDefPymt::float FROM Employee WHERE EmployeeID = 'H5D'"))
        b.Get("Employee/EmployeeView.aspx?EmployeeID=H5D")
        ' A save with no changes must write back the values the editor loaded, each into its own
        ' column.
        b.Post("cmdSave")
        Assert.Equal("30|4", host.Sql("SELECT EmpOtherDeduct2Amt::float || '|' || EmpDentPerc::float FROM Employee WHERE EmployeeID = 'H5D'"))
    End Sub

    <Fact>
    Public Sub EmployeeRoleBillingIsSavedAsItsIndex()
        Dim b = host.SignIn()
        b.Get("Employee/Employee.aspx")
        b.Post("cmdNew")
        ' (?s) lets the lazy match cross lines to the first option labelled Billing after the role
        ' list, and group 1 takes that option's value.
        Dim billing = Regex.Match(b.Html, "(?s)name=""ddEmpRole"".*?value=""([^""]*)"">Billing<").Groups(1).Value
        b.Post("cmdSave", "txtEmpID", "T30R", "txtEmpFName", "Ann", "txtEmpLName", "Smith", "txtEmpBR", "85", "txtEmpCR", "40", "ddEmpRole", billing)
        ' The role is stored as its index, so Billing saves as 2 whatever value the option
        ' carries.
        Assert.Equal("2", host.Sql("SELECT EmpRole FROM Employee WHERE EmployeeID = 'T30R'"))
    End Sub

    <Fact>
    Public Sub WebUserGetsAPasswordAndSignsIn()
        Dim b = NewEmployee(host.SignIn(), "T28")
        b.Get("UserManagement.aspx")
        b.Post(Nothing, "__EVENTTARGET", "ddRows", "ddRows", "100")
        Dim row = Regex.Match(b.Html, "name=""(igridWebUsers\$ctl\d+)\$ichkWebUsers""[^<]*</td><td>T28<").Groups(1).Value
        ' Ticking the row's web-user box and saving must leave the box rendered as checked.
        b.Post("ibtnSave", row & "$ichkWebUsers", "on")
        Assert.Matches("name=""" & Regex.Escape(row) & "\$ichkWebUsers""[^>]*checked", b.Html)
        b.Post(Nothing, "__EVENTTARGET", row & "$ctl00")
        b.Post("btnSavePassword", "txtNewPwd", "pw28", "txtConfirmPwd", "pw28")
        Assert.Contains("Password changed successfully", b.Html)
        ' Signing in with the new password must land on the main page.
        Assert.EndsWith("/wbFrmMain.aspx", host.SignIn("T28", "pw28").Url)
    End Sub

    <Fact>
    Public Sub WebUsersScreenRefusesAWebUserPastTheLicensedSeats()
        ' Six employees are inserted, more than the licensed seats; ON CONFLICT lets a rerun reuse
        ' them.
        host.Sql(String.Concat(Enumerable.Range(1, 6).Select(Function(n) "INSERT INTO Employee (EmployeeID, EmpLName, Status, IsSub) VALUES ('T30W" & n & "', 'Web', 'Active', 0) ON CONFLICT DO NOTHING;")))
        Dim b = host.SignIn()
        b.Get("UserManagement.aspx")
        b.Post(Nothing, "__EVENTTARGET", "ddRows", "ddRows", "100")
        ' Builds alternating name and value pairs for every T30W row: two rows give {box1, on,
        ' box2, on}. \d matches one digit, which covers T30W1 to T30W6.
        Dim ticks = Regex.Matches(b.Html, "name=""(igridWebUsers\$ctl\d+\$ichkWebUsers)""[^<]*</td><td>T30W\d<").Cast(Of Match)().SelectMany(Function(m) {m.Groups(1).Value, "on"}).ToArray()
        Try
            b.Post("ibtnSave", ticks)
            Assert.Contains("already assigned All Paid Users", b.Html)
            ' The saved web users must number exactly the licensed seats shown, so none was added
            ' past them.
            Assert.Equal(Value(b, "itxtnoOfLicense"), host.Sql("SELECT COUNT(*) FROM WebUsers"))
        Finally
            host.Sql("DELETE FROM WebUsers WHERE EmployeeID LIKE 'T30W%'")
        End Try
    End Sub

    ' An employee who is a web user only of another product stays in the list, unticked, when it is refreshed.
    <Fact>
    Public Sub WebUsersListKeepsAnEmployeeOfAnotherProductOnly()
        ' The employee is a web user only under another product ID, so this product's list must
        ' still show it, unticked.
        host.Sql("INSERT INTO Employee (EmployeeID, EmpLName, Status, IsSub) VALUES ('AAG3U', 'Other', 'Active', 0) ON CONFLICT DO NOTHING;
                  INSERT INTO WebUsers (EmployeeID, ProductID) VALUES ('AAG3U', 'G3OTHER') ON CONFLICT DO NOTHING")
        Try
            Dim b = host.SignIn()
            b.Get("UserManagement.aspx")
            b.Post("ibtnRefresh", "ddRows", "100")
            Assert.Matches("name=""igridWebUsers\$ctl\d+\$ichkWebUsers""[^<]*</td><td>AAG3U<", b.Html)
        Finally
            host.Sql("DELETE FROM WebUsers WHERE EmployeeID = 'AAG3U'; DELETE FROM Employee WHERE EmployeeID = 'AAG3U'")
        End Try
    End Sub

    ' Ticking "main contact" on another contact makes it the client's only main contact, and the client takes its name.
    <Fact>
    Public Sub ContactTickedAsMainBecomesTheClientsMainContact()
        NewClient(host.SignIn(), "T40", "Main Co")
        ' T40A starts as the main contact (-1) and T40B as not main (0).
        host.Sql("INSERT INTO ClientContact (CliConID, ClientID, CliConFName, CliConLName, CliConMain) VALUES ('T40A', 'T40', 'Ann', 'First', -1), ('T40B', 'T40', 'Ben', 'Second', 0)")
        Using c = Chrome.SignIn(host)
            c.Open("Client/ClientContact.aspx?cliID=T40")
            ' The link is found by its exact text, and its href then picks the same link for the
            ' click that waits for the page.
            Dim link = c.Run("return [].filter.call(document.querySelectorAll('#gridClientContact a'), function (a) { return a.textContent == 'T40B' })[0].getAttribute('href')")
            c.ClickAndWait("#gridClientContact a[href=""" & link & """]")
            c.Click("#chkCliMainContact")
            c.ClickAndWait("#cmdUpdate")
            Assert.Empty(c.Errors())
        End Using
        ' string_agg lists every main contact, so anything other than T40B alone, such as
        ' T40A,T40B, fails.
        Assert.Equal("T40B", host.Sql("SELECT string_agg(CliConID, ',') FROM ClientContact WHERE ClientID = 'T40' AND CliConMain = -1"))
        Assert.Equal("Ben Second", host.Sql("SELECT ClientFName || ' ' || ClientLName FROM Client WHERE ClientID = 'T40'"))
    End Sub

    ' Clone clicked at once after Update, the saved message lying over it (as in a wider window): the click reaches Clone.
    <Fact>
    Public Sub CloneAnswersWhileTheSavedMessageShows()
        NewClient(host.SignIn(), "T43", "Message Co")
        Using c = Chrome.SignIn(host)
            c.Open("Client/Client_Edit.aspx?ClientID=T43")
            c.ClickAndWait("#lnkUpdate")
            ' Moves the saved message over the Clone link to reproduce the overlap, and returns
            ' its text only while it is showing.
            Assert.Equal("Data updated successfully", c.Run("var d = document.getElementById('divUpdateAddMessage'), r = document.getElementById('lnkClone').getBoundingClientRect();
                d.style.left = r.left + 'px'; d.style.top = r.top + 'px'; return d.style.display == 'none' ? '' : d.innerText"))
            c.Click("#lnkClone")
            c.SwitchWindow()
            Assert.Contains("ClientClone.aspx", c.Url)
        End Using
    End Sub

    ' With security on, a user under employee control is listed the contacts of their projects' clients, and not those of another client named in the address or typed in the client box.
    <Fact>
    Public Sub ContactsOfAClientOutsideTheUsersEmployeeControlAreNotListed()
        ' The EmployeeControl row ties H3EC to project H3PA only, so H3CA is the only client
        ' reachable through its projects.
        host.Sql("INSERT INTO Client (ClientID, ClientCompany, Status) VALUES ('H3CA', 'Own Co', 'Active'), ('H3CB', 'Other Co', 'Active');
                  INSERT INTO Project (ProjectID, ProjectName, ClientID, ProjectStatus) VALUES ('H3PA', 'Own', 'H3CA', 'Active');
                  INSERT INTO ClientContact (CliConID, ClientID, CliConFName, CliConLName, CliConMain) VALUES ('H3CAC', 'H3CA', 'Ann', 'Own', 0), ('H3CBC', 'H3CB', 'Ben', 'Other', 0);
                  INSERT INTO EmployeeControl (EmployeeControlID, EmployeeID, ControlType, ControlID) VALUES ('69c00000-0000-0000-0000-000000000001', 'H3EC', 1, 'H3PA')")
        Dim b = NewEmployee(host.SignIn(), "H3EC")
        b.Get("UserManagement.aspx")
        b.Post(Nothing, "__EVENTTARGET", "ddRows", "ddRows", "100")
        ' H3EC is made a web user so that it can sign in.
        b.Post("ibtnSave", Regex.Match(b.Html, "name=""(igridWebUsers\$ctl\d+)\$ichkWebUsers""[^<]*</td><td>H3EC<").Groups(1).Value & "$ichkWebUsers", "on")
        b.Get("Employee/Security.aspx")
        ' Security is switched on for the whole site; the Try opens only after this, so the
        ' Finally always switches it off again.
        b.Post("btnSave", "chkSecurity", "on")
        Try
            Dim clerk = host.SignIn("H3EC", "H3EC")
            clerk.Get("Client/ClientContact.aspx?cliID=H3CA")
            Assert.Contains(">H3CAC<", clerk.Html)
            ' Typing H3CB in the client box posts back, which must not list that client's
            ' contacts.
            clerk.Post(Nothing, "__EVENTTARGET", "txtcClientID", "txtcClientID", "H3CB")
            Assert.DoesNotContain(">H3CBC<", clerk.Html)
            clerk.Get("Client/ClientContact.aspx?cliID=H3CB")
            Assert.DoesNotContain(">H3CBC<", clerk.Html)
        Finally
            ' Posting with no value for the box unticks it, turning security off for the tests
            ' that follow.
            b.Post("btnSave", "chkSecurity", Nothing)
        End Try
    End Sub
End Class
