Imports System.Text.RegularExpressions
Imports Xunit

''' <summary>Projects and Project Center: list, editor, clone, phases, batch change, journal, control.</summary>
<Collection("WebSuite")>
Public Class ProjectsTests
    Private ReadOnly host As WebSuiteHost

    Public Sub New(host As WebSuiteHost)
        Me.host = host
    End Sub

    ''' <summary>Signs in, adds a client from the project screen's pop-up and saves a new project for it (with more's fields).</summary>
    Private Function WithProject(code As String, Optional name As String = "Project", Optional more As String() = Nothing) As Browser
        Dim b = host.SignIn()
        b.Get("Project/Project.aspx")
        b.Get("Project/ProjectAddNewClient.aspx")
        b.Post("cmdOk", "txtCliID", "C" & code, "txtCliCom", "Client of " & code, "txtMangr", "SUPERVISOR")
        b.Get("Project/ProjectEdit.aspx")
        b.Post("cmdSave", New String() {"txtCode", code, "txtPhase", "", "txtName", name, "txtClientAjax", "C" & code, "txtMangr", "SUPERVISOR",
               "cmbContractType", "Hourly", "cmbStatus", "Active"}.Concat(If(more, {})).ToArray())
        Return b
    End Function

    ''' <summary>Saves a project with a phase A and opens the project in the editor.</summary>
    Private Function WithPhaseInTheEditor(code As String) As Browser
        Dim b = WithProject(code, "Root")
        b.Get("Project/frmProjectPhase.aspx")
        b.Post("cmdSave", "txtProjPhase", "A", "cmbContractType", "Hourly")
        b.Get("Project/ProjectEdit.aspx?ProjectID=" & code & ":&ProjectLevel=1")
        Return b
    End Function

    Private Shared Function Value(b As Browser, name As String) As String
        Dim input = Regex.Match(b.Html, "<input[^>]*name=""" & Regex.Escape(name) & """[^>]*>").Value
        Dim sel = Regex.Match(b.Html, "<select[^>]*name=""" & Regex.Escape(name) & """.*?<option selected=""selected"" value=""([^""]*)""", RegexOptions.Singleline)
        Return If(input <> "", Regex.Match(input, "value=""([^""]*)""").Groups(1).Value, sel.Groups(1).Value)
    End Function

    ''' <summary>Signs in in the browser and finds the project in the Project Center list.</summary>
    Private Function FoundInProjectCenter(id As String) As Chrome
        Dim c = Chrome.SignIn(host)
        c.Open("ProjectCenter/frmProjectCenterListView.aspx")
        c.Run("document.getElementById('txtFind').value = ''")
        c.Type("#txtFind", id)
        c.ClickAndWait("#cmdFind")
        Return c
    End Function

    ''' <summary>Saves project code1, managed by a new employee of that code whose project rights leave out other managers' data,
    ''' and project 0code, managed by the supervisor; makes the employee a web user, runs sql and turns security on. Signed in
    ''' as the employee, the list page, after act, shows code1 and not 0code. Security is turned off again.</summary>
    Private Sub ManagerListsOnlyTheirOwnProjects(code As String, sql As String, page As String, act As Action(Of Browser))
        WithProject("0" & code)
        Dim b = ClientsAndEmployeesTests.NewEmployee(WithProject(code & "1"), code)
        b.Get("Employee/Security.aspx?EmpID=" & code)
        b.Post("btnSave")
        ' Module 16 (projects): slot 4, Allow Access to other Manager's data, off.
        host.Sql("UPDATE Project SET EmployeeID = '" & code & "' WHERE ProjectID = '" & code & "1:';
                  DELETE FROM SecurityTable WHERE ModuleID = 16 AND EmployeeID = '" & code & "';
                  INSERT INTO SecurityTable (EmployeeID, ModuleID, Settings) VALUES ('" & code & "', 16, '1|1|1|1|0|1|1|1|1|1|1|1|1|1|');")
        b.Get("UserManagement.aspx")
        b.Post(Nothing, "__EVENTTARGET", "ddRows", "ddRows", "100")
        Dim row = Regex.Match(b.Html, "name=""(igridWebUsers\$ctl\d+)\$ichkWebUsers""[^<]*</td><td>" & code & "<").Groups(1).Value
        b.Post("ibtnSave", row & "$ichkWebUsers", "on")
        If sql <> "" Then host.Sql(sql)
        b.Get("Employee/Security.aspx")
        b.Post("btnSave", "chkSecurity", "on")
        Try
            Dim clerk = host.SignIn(code, code)
            clerk.Get(page)
            act(clerk)
            Assert.Contains(">" & code & "1:</td>", clerk.Html)
            Assert.DoesNotContain(">0" & code & ":</td>", clerk.Html)
        Finally
            b.Post("btnSave", "chkSecurity", Nothing)
        End Try
    End Sub

    ''' <summary>Opens the project in the editor and reads one of its fields.</summary>
    Private Shared Function Field(b As Browser, id As String, name As String, Optional level As Integer = 1) As String
        b.Get("Project/ProjectEdit.aspx?ProjectID=" & id & "&ProjectLevel=" & level)
        Return Value(b, name)
    End Function

    <Fact>
    Public Sub ProjectListFindsAndDeletesAProject()
        Dim b = WithProject("FIND1", "Listed project")
        b.Get("Project/Project.aspx")
        b.Post("cmdFind", "txtFind", "FIND1")
        Assert.Contains(">FIND1:</td>", b.Html)
        b.Post("gridProject$ctl02$imgDeleteButton")
        b.Get("Project/Project.aspx")
        Assert.DoesNotContain(">FIND1:</td>", b.Html)
    End Sub

    <Fact>
    Public Sub ManagerWithoutOtherManagersDataSortsOnlyTheirOwnProjects()
        ManagerListsOnlyTheirOwnProjects("G69S", "", "Project/Project.aspx",
            Sub(clerk) clerk.Post(Nothing, "__EVENTTARGET", Regex.Match(clerk.Html, "__doPostBack\(&#39;(gridProject\$ctl01\$ctl\d+)&#39;").Groups(1).Value))
    End Sub

    <Fact>
    Public Sub ManagerWithoutOtherManagersDataFindsOnlyTheirOwnProjectsWithAnEmptyBox()
        ManagerListsOnlyTheirOwnProjects("G69F", "", "Project/Project.aspx", Sub(clerk) clerk.Post("cmdFind", "txtFind", ""))
    End Sub

    <Fact>
    Public Sub ManagerWithoutOtherManagersDataFindingAnInactiveProjectSeesOnlyTheirOwnProjects()
        ManagerListsOnlyTheirOwnProjects("G69I", "UPDATE Project SET ProjectStatus = 'Inactive' WHERE ProjectID = '0G69I:'", "Project/Project.aspx",
            Sub(clerk) clerk.Post("cmdFind", "txtFind", "0G69I"))
    End Sub

    <Fact>
    Public Sub ManagerWithoutOtherManagersDataFindingAnInactiveProjectInTheProjectCenterSeesOnlyTheirOwnProjects()
        ManagerListsOnlyTheirOwnProjects("G69J", "UPDATE Project SET ProjectStatus = 'Inactive' WHERE ProjectID = '0G69J:';
                  INSERT INTO SecurityTable (EmployeeID, ModuleID, Settings) VALUES ('G69J', 71, '1|1|1|') ON CONFLICT (EmployeeID, ModuleID) DO UPDATE SET Settings = EXCLUDED.Settings",
            "ProjectCenter/frmProjectCenterListView.aspx", Sub(clerk) clerk.Post("cmdFind", "txtFind", "0G69J"))
    End Sub

    <Fact>
    Public Sub ManagerWithoutOtherManagersDataFindsOnlyTheirOwnProjectsWithAnEmptyBoxInTheProjectCenter()
        ManagerListsOnlyTheirOwnProjects("G69C", "INSERT INTO SecurityTable (EmployeeID, ModuleID, Settings) VALUES ('G69C', 71, '1|1|1|') ON CONFLICT (EmployeeID, ModuleID) DO UPDATE SET Settings = EXCLUDED.Settings",
            "ProjectCenter/frmProjectCenterListView.aspx", Sub(clerk) clerk.Post("cmdFind", "txtFind", ""))
    End Sub

    <Fact>
    Public Sub BatchChangeSetsStatusOfCheckedProjectsOnly()
        WithProject("BATCH2")
        Dim b = WithProject("BATCH1")
        b.Get("Project/frmProjectChange.aspx?PIDs=_BATCH1:")
        b.Post("cmdSave", "chkProjStatus", "on", "cmbProjStatus", "Hold")
        Assert.Equal("Hold", Field(b, "BATCH1:", "cmbStatus"))
        Assert.Equal("Active", Field(b, "BATCH2:", "cmbStatus"))
    End Sub

    <Fact>
    Public Sub EditorSavesChangesClonesAndAddsAPhase()
        Dim b = WithProject("EDIT1", "Before")
        Assert.Contains("ProjectEdit.aspx?ProjectID=EDIT1:", b.Url)
        b.Post("cmdSave", "txtName", "After")
        Assert.Equal("After", Field(b, "EDIT1:", "txtName"))
        b.Get("Project/ProjectClone.aspx")
        b.Post("cmdSave", "txtCloneCode", "EDIT2", "txtCloneDescrpt", "Copy")
        Assert.Equal("Copy", Field(b, "EDIT2:", "txtName"))
        Assert.Equal("CEDIT1", Value(b, "txtClientAjax"))
        b.Get("Project/ProjectEdit.aspx?ProjectID=EDIT1:&ProjectLevel=1")
        b.Get("Project/frmProjectPhase.aspx")
        b.Post("cmdSave", "txtProjPhase", "PH1", "txtProjName", "First phase", "cmbContractType", "Hourly")
        Assert.Equal("First phase", Field(b, "EDIT1:PH1", "txtName", 2))
    End Sub

    <Fact>
    Public Sub PhaseIsAddedToAProjectWhoseIdHasAnApostrophe()
        Dim b = WithProject("G9O'Brien")
        Try
            b.Get("Project/frmProjectPhase.aspx")
            b.Post("cmdSave", "txtProjPhase", "PH1", "txtProjName", "First phase", "cmbContractType", "Hourly")
            Assert.Equal("First phase", Field(b, "G9O'Brien:PH1", "txtName", 2))
        Finally
            ' The project list counts each project's phases by a query that such an ID breaks.
            host.Sql("DELETE FROM Project WHERE ProjectID LIKE 'G9O''Brien:%'; DELETE FROM ProjectGroupDetail WHERE ProjectID LIKE 'G9O''Brien:%'; DELETE FROM Client WHERE ClientID = 'CG9O''Brien';")
        End Try
    End Sub

    <Fact>
    Public Sub DuplicateIdAndProjectWithPhasesAreRefused()
        Dim b = WithProject("DUP1", "First")
        b = WithProject("DUP1", "Second")
        Assert.Contains("duplicate", b.Html)
        Assert.Equal("First", Field(b, "DUP1:", "txtName"))
        b.Get("Project/frmProjectPhase.aspx")
        b.Post("cmdSave", "txtProjPhase", "A", "cmbContractType", "Hourly")
        b.Get("Project/Project.aspx")
        b.Post("cmdFind", "txtFind", "DUP1")
        b.Post("gridProject$ctl02$imgDeleteButton")
        Assert.Contains("first delete the phases", b.Html)
        b.Post("cmdFind", "txtFind", "DUP1")
        Assert.Contains(">DUP1:</td>", b.Html)
    End Sub

    <Fact>
    Public Sub ProjectCenterListsProjectsAndUpdatesPercentComplete()
        Dim b = WithProject("AAA1", "Centre project")
        b.Get("ProjectCenter/frmProjectCenterListView.aspx")
        Assert.Contains(">AAA1:</td>", b.Html)
        b.Post(Nothing, "__EVENTTARGET", "gridProject$ctl02$lnkUpdate", "gridProject$ctl02$txtPercentComplete", "40")
        b.Get("ProjectCenter/frmProjectCenterListView.aspx")
        Assert.StartsWith("40", Value(b, "gridProject$ctl02$txtPercentComplete"))
    End Sub

    <Fact>
    Public Sub ProjectCenterDetailsShowOneProject()
        Dim b = WithProject("CTR1", "Details project")
        b.Get("ProjectCenter/frmProjectCenterDetailsView.aspx?ProjectID=CTR1:")
        Assert.Contains("Details project", b.Html)
        Assert.Contains("Contract Comparison", b.Html)
    End Sub

    <Fact>
    Public Sub ProjectCenterDetailsTotalAProjectsTimeEntries()
        ' The billed labour, TEBillRate*(1+((TETax1+TETax2+TETax3)/100))*TEHours, comes back with a scale of 28.
        host.Sql("INSERT INTO Client (ClientID) VALUES ('CTD1');
                  INSERT INTO Project (ProjectID, ClientID, ProjectName, ProjectStatus) VALUES ('CTD1', 'CTD1', 'Totals', 'Active');
                  INSERT INTO TimeEntry (TEID, EmployeeID, ProjectID, TEDate, TEHours, aHours, TEBillRate, TECostRate, WUD, TETax1, TETax2, TETax3, TEBill, TEXtraWork, TEPosted)
                    VALUES ('35000000-0000-0000-0000-000000000001', 'SUPERVISOR', 'CTD1', current_date, 2, 2, 100, 50, 1, 0, 0, 0, -1, 0, 0);")
        Dim b = host.SignIn()
        b.Get("ProjectCenter/frmProjectCenterDetailsView.aspx?ProjectID=CTD1")
        Assert.Equal("$200.00", Value(b, "lblNetLaborBillAmt"))
        Assert.Equal("$0.00", Value(b, "lblTotalAmtOwed"))
    End Sub

    ' Opening a project's details stores its recomputed totals on the project.
    <Fact>
    Public Sub ProjectCenterDetailsStoreTheProjectsTotals()
        host.Sql("INSERT INTO Client (ClientID) VALUES ('G6TOT');
                  INSERT INTO Project (ProjectID, ClientID, ProjectName, ProjectStatus) VALUES ('G6TOT', 'G6TOT', 'Stored totals', 'Active');
                  INSERT INTO TimeEntry (TEID, EmployeeID, ProjectID, TEDate, TEHours, aHours, TEBillRate, TECostRate, WUD, TETax1, TETax2, TETax3, TEBill, TEXtraWork, TEPosted)
                    VALUES ('36000000-0000-0000-0000-000000000006', 'SUPERVISOR', 'G6TOT', current_date, 2, 2, 100, 50, 1, 0, 0, 0, -1, 0, 0);")
        Dim b = host.SignIn()
        b.Get("ProjectCenter/frmProjectCenterDetailsView.aspx?ProjectID=G6TOT")
        Assert.Equal("200.00|100.00", host.Sql("SELECT round(calc_TotalLaborBillAmt, 2) || '|' || round(ProjectCost, 2) FROM Project WHERE ProjectID = 'G6TOT'"))
    End Sub

    ' In the browser, a project's ID picked in the Project Center list opens its details with its totals.
    <Fact>
    Public Sub ProjectCenterListRowOpensItsDetailsInTheBrowser()
        host.Sql("INSERT INTO Client (ClientID) VALUES ('PCL1');
                  INSERT INTO Project (ProjectID, ClientID, ProjectName, ProjectStatus, ProjectIsPhase) VALUES ('PCL1:', 'PCL1', 'Picked', 'Active', 0);
                  INSERT INTO TimeEntry (TEID, EmployeeID, ProjectID, TEDate, TEHours, aHours, TEBillRate, TECostRate, WUD, TETax1, TETax2, TETax3, TEBill, TEXtraWork, TEPosted)
                    VALUES ('40000000-0000-0000-0000-000000000001', 'SUPERVISOR', 'PCL1:', current_date, 2, 2, 100, 50, 1, 0, 0, 0, -1, 0, 0);")
        Using c = FoundInProjectCenter("PCL1:")
            c.ClickAndWait("#gridProject > tbody > tr:nth-child(2) > td:nth-child(3)")
            Assert.Contains("frmProjectCenterDetailsView.aspx", c.Url)
            Assert.Equal("$200.00", c.Run("return document.getElementById('lblNetLaborBillAmt').value"))
            Assert.Empty(c.Errors())
        End Using
    End Sub

    <Fact>
    Public Sub JournalAddsListsAndDeletesNotes()
        Dim b = WithProject("JRN1")
        b.Get("Project/ProjectJournal.aspx")
        b.Post("cmdNew")
        b.Post("cmdNewJournalSave", "txtProjID", "JRN1:", "txtNewJournalNote", "Called the client", "ddJournalType", "4")
        b.Post(Nothing, "__EVENTTARGET", "ddViewBy", "ddViewBy", "Project")
        b.Post("cmdRefresh", "txtProjectID", "JRN1:", "ddPeriod", "All")
        Assert.Contains(">Called the client</td>", b.Html)
        b.Post(Nothing, "__EVENTTARGET", "grdProjectJournal$ctl02$ctl00")
        b.Post("cmdDelete")
        b.Post("cmdRefresh", "txtProjectID", "JRN1:", "ddPeriod", "All")
        Assert.DoesNotContain(">Called the client</td>", b.Html)
    End Sub

    ' Two users add a note each at the same time: both notes are kept (one user's save made the other's new note an update).
    <Fact>
    Public Sub JournalNotesAddedByTwoUsersAtOnceAreBothKept()
        WithProject("JRS1")
        Dim first = host.SignIn(), second = host.SignIn()
        first.Get("Project/ProjectJournal.aspx")
        first.Post("cmdNew")
        second.Get("Project/ProjectJournal.aspx")
        second.Post("cmdNew")
        second.Post("cmdNewJournalSave", "txtProjID", "JRS1:", "txtNewJournalNote", "Second note", "ddJournalType", "4")
        first.Post("cmdNewJournalSave", "txtProjID", "JRS1:", "txtNewJournalNote", "First note", "ddJournalType", "4")
        Assert.Equal("First note|Second note", host.Sql("SELECT string_agg(Notes, '|' ORDER BY Notes) FROM ProjectJournal WHERE ProjectID = 'JRS1:'"))
    End Sub

    ' Two users sort the journal by date: for each, the first sort lists the older note first (one user's sort turned the
    ' other's to newest first).
    <Fact>
    Public Sub JournalSortedByDateByTwoUsersListsOlderNoteFirstForBoth()
        host.Sql("INSERT INTO Client (ClientID) VALUES ('JRT'); INSERT INTO Project (ProjectID, ClientID, ProjectName, ProjectStatus) VALUES ('JRT1', 'JRT', 'Journal', 'Active');
                  INSERT INTO ProjectJournal (JournalID, EmployeeID, JDate, JType, LastUpdated, LinkID, Notes, ProjectID, Status) VALUES
                   (gen_random_uuid(), 'SUPERVISOR', current_date - 1, 4, now() - interval '1 day', '', 'Older note', 'JRT1', -1),
                   (gen_random_uuid(), 'SUPERVISOR', current_date, 4, now(), '', 'Newer note', 'JRT1', -1)")
        For Each b In {host.SignIn(), host.SignIn()}
            b.Get("Project/ProjectJournal.aspx")
            b.Post(Nothing, "__EVENTTARGET", "ddViewBy", "ddViewBy", "Project")
            b.Post("cmdRefresh", "txtProjectID", "JRT1", "ddPeriod", "All")
            b.Post(Nothing, "__EVENTTARGET", "grdProjectJournal$ctl01$ctl00")
            Assert.InRange(b.Html.IndexOf(">Older note</td>"), 0, b.Html.IndexOf(">Newer note</td>"))
        Next
    End Sub

    ' The same in the Project Center's journal: both notes are kept (one user's save made the other's new note an update).
    <Fact>
    Public Sub ProjectCenterJournalNotesAddedByTwoUsersAtOnceAreBothKept()
        WithProject("JRS2")
        Dim first = host.SignIn(), second = host.SignIn()
        first.Get("ProjectCenter/frmprojcenterJournal.aspx")
        first.Post("cmdNew")
        second.Get("ProjectCenter/frmprojcenterJournal.aspx")
        second.Post("cmdNew")
        second.Post("cmdNewJournalSave", "txtProjID", "JRS2:", "txtNewJournalNote", "Second note", "ddJournalType", "4")
        first.Post("cmdNewJournalSave", "txtProjID", "JRS2:", "txtNewJournalNote", "First note", "ddJournalType", "4")
        Assert.Equal("First note|Second note", host.Sql("SELECT string_agg(Notes, '|' ORDER BY Notes) FROM ProjectJournal WHERE ProjectID = 'JRS2:'"))
    End Sub

    ' One user edits a listed note while another opens New: the edit is saved to the note (the other's New made it a new, empty note).
    <Fact>
    Public Sub JournalNoteEditedWhileAnotherUserOpensNewIsSaved()
        Dim first = WithProject("JRE1")
        first.Get("Project/ProjectJournal.aspx")
        first.Post("cmdNew")
        first.Post("cmdNewJournalSave", "txtProjID", "JRE1:", "txtNewJournalNote", "Called the client", "ddJournalType", "4")
        first.Get("Project/ProjectJournal.aspx")
        first.Post(Nothing, "__EVENTTARGET", "ddViewBy", "ddViewBy", "Project")
        first.Post("cmdRefresh", "txtProjectID", "JRE1:", "ddPeriod", "All")
        first.Post(Nothing, "__EVENTTARGET", "grdProjectJournal$ctl02$ctl00")
        Dim second = host.SignIn()
        second.Get("Project/ProjectJournal.aspx")
        second.Post("cmdNew")
        first.Post("cmdSave", "txtJournalNotes", "Called the client twice")
        Assert.Equal("Called the client twice", host.Sql("SELECT string_agg(Notes, '|') FROM ProjectJournal WHERE ProjectID = 'JRE1:'"))
    End Sub

    ' A new note saved, then changed and saved again: the note is changed (the second save failed and kept the first text).
    <Fact>
    Public Sub JournalNewNoteChangedAndSavedAgainIsChanged()
        Dim b = WithProject("JRC1")
        b.Get("Project/ProjectJournal.aspx")
        b.Post("cmdNew")
        b.Post("cmdNewJournalSave", "txtProjID", "JRC1:", "txtNewJournalNote", "Called the client", "ddJournalType", "4")
        b.Post("cmdNewJournalSave", "txtNewJournalNote", "Called the client twice")
        Assert.Equal("Called the client twice", host.Sql("SELECT string_agg(Notes, '|') FROM ProjectJournal WHERE ProjectID = 'JRC1:'"))
    End Sub

    ' A new note saved, the user signed out and in again, then the note changed and saved again from the same page: the
    ' note is changed and other notes are kept (the new session had no journal ID, so the update had no WHERE).
    <Fact>
    Public Sub JournalNewNoteSavedAgainAfterSigningInAgainChangesOnlyThatNote()
        Dim b = WithProject("JRA1")
        host.Sql("INSERT INTO ProjectJournal (JournalID, EmployeeID, JDate, JType, LastUpdated, LinkID, Notes, ProjectID, Status) VALUES
                   (gen_random_uuid(), 'SUPERVISOR', current_date, 4, now(), '', 'Other note', 'JRA2', -1)")
        b.Get("Project/ProjectJournal.aspx")
        b.Post("cmdNew")
        b.Post("cmdNewJournalSave", "txtProjID", "JRA1:", "txtNewJournalNote", "Called the client", "ddJournalType", "4")
        Dim page = b.Html, url = b.Url
        b.Get("wbFrmMain.aspx")
        b.Post(Nothing, "__EVENTTARGET", "lnkLogOut")
        b.Post("cmdOK", "txtID", "supervisor", "txtPW", "supervisor")
        b.Html = page : b.Url = url
        b.Post("cmdNewJournalSave", "txtNewJournalNote", "Called the client twice")
        Assert.Equal("Called the client twice", host.Sql("SELECT string_agg(Notes, '|') FROM ProjectJournal WHERE ProjectID = 'JRA1:'"))
        Assert.Equal("Other note", host.Sql("SELECT string_agg(Notes, '|') FROM ProjectJournal WHERE ProjectID = 'JRA2'"))
    End Sub

    ' In the browser, two notes saved from New are listed when the journal is viewed by their project for all periods
    ' (the user has no saved journal settings, which would fill the boxes).
    <Fact>
    Public Sub JournalListsSavedNotesByProjectInTheBrowser()
        host.Sql("DELETE FROM BQSTable WHERE ParamName LIKE '%_SUPERVISOR_PROJECTJ_SETTINGS';
                  INSERT INTO Client (ClientID) VALUES ('JRNB'); INSERT INTO Project (ProjectID, ClientID, ProjectName, ProjectStatus) VALUES ('JRNB1', 'JRNB', 'Journal', 'Active')")
        Using c = Chrome.SignIn(host)
            c.Open("Project/ProjectJournal.aspx")
            c.ClickAndWait("#lnkNew")
            c.Type("#txtProjID", "JRNB1")
            c.ClickAndWait("#txtNewJournalNote") ' leaving the project box posts it back
            c.Type("#txtNewJournalNote", "Called the client")
            c.ClickAndWait("#lnkNewJournalSave")
            c.ClickAndWait("#lnkNew") ' the project box keeps JRNB1
            c.Type("#txtNewJournalNote", "Sent the plans")
            c.ClickAndWait("#lnkNewJournalSave")
            c.ClickAndWait("#ddViewBy option[value='Project']")
            c.Type("#txtProjectID", "JRNB1")
            c.ClickAndWait("#ddPeriod option[value='All']")
            c.ClickAndWait("#lnkRefresh")
            Dim grid = CStr(c.Run("return document.getElementById('grdProjectJournal').innerText"))
            Assert.Contains("Called the client", grid)
            Assert.Contains("Sent the plans", grid)
            Assert.Empty(c.Errors())
        End Using
    End Sub

    ' With child notes ticked, the journal by project lists an active phase's note but not an inactive phase's.
    <Fact>
    Public Sub JournalWithChildNotesLeavesOutInactivePhases()
        host.Sql("INSERT INTO Client (ClientID) VALUES ('CG4J');
                  INSERT INTO Project (ProjectID, ClientID, ProjectName, ProjectStatus, ParentProjectID) VALUES ('G4J', 'CG4J', 'Main', 'Main', NULL),
                   ('G4J:A', 'CG4J', 'Open phase', 'Active', 'G4J'), ('G4J:I', 'CG4J', 'Closed phase', 'Inactive', 'G4J');
                  INSERT INTO ProjectJournal (JournalID, EmployeeID, JDate, JType, LastUpdated, LinkID, Notes, ProjectID, Status) VALUES
                   (gen_random_uuid(), 'SUPERVISOR', current_date, 4, now(), '', 'Open phase note', 'G4J:A', -1),
                   (gen_random_uuid(), 'SUPERVISOR', current_date, 4, now(), '', 'Closed phase note', 'G4J:I', -1)")
        Dim b = host.SignIn()
        b.Get("Project/ProjectJournal.aspx")
        b.Post(Nothing, "__EVENTTARGET", "ddViewBy", "ddViewBy", "Project")
        b.Post("cmdRefresh", "txtProjectID", "G4J", "ddPeriod", "All", "chkShowChildProjectNotes", "on")
        Assert.Contains(">Open phase note</td>", b.Html)
        Assert.DoesNotContain(">Closed phase note</td>", b.Html)
    End Sub

    ' As of Last Month lists a note of last month's last day, in the journal and in the Project Center's (it ended on the first).
    <Fact>
    Public Sub JournalAsOfLastMonthListsANoteOfLastMonthsLastDay()
        host.Sql("INSERT INTO Project (ProjectID, ProjectName, ProjectStatus) VALUES ('G73J', 'Journal', 'Active');
                  INSERT INTO ProjectJournal (JournalID, EmployeeID, JDate, JType, LastUpdated, LinkID, Notes, ProjectID, Status) VALUES
                   (gen_random_uuid(), 'SUPERVISOR', date_trunc('month', current_date) - interval '1 day', 4, now(), '', 'Month end note', 'G73J', -1)")
        Dim b = host.SignIn()
        For Each page In {"Project/ProjectJournal.aspx", "ProjectCenter/frmprojcenterJournal.aspx"}
            b.Get(page)
            b.Post(Nothing, "__EVENTTARGET", "ddViewBy", "ddViewBy", "Project")
            b.Post("cmdRefresh", "txtProjectID", "G73J", "ddPeriod", "As of Last Month")
            Assert.Contains(">Month end note</td>", b.Html)
        Next
    End Sub

    <Fact>
    Public Sub JournalCategoryIsAdded()
        Dim b = host.SignIn()
        b.Get("Project/ProjectJournalCategory.aspx")
        b.Post("cmdNew")
        Dim row = Regex.Match(b.Html, "name=""(gridJournalCategory\$ctl\d+)\$txtNewDescription""").Groups(1).Value
        b.Post(Nothing, "__EVENTTARGET", row & "$lnkInsert", row & "$txtNewDescription", "Site visit")
        b.Get("Project/ProjectJournalCategory.aspx")
        Assert.Contains(">Site visit</span>", b.Html)
    End Sub

    ' More employees than a page holds, and the planner statistics a data file in use has (autovacuum gathers them).
    <Fact>
    Public Sub ProjectControlAssignsAnEmployee()
        host.Sql("INSERT INTO Employee (EmployeeID, EmpLName, Status, IsSub) SELECT 'ZPC' || n, 'Zed', 'Active', 0 FROM generate_series(10, 40) n ON CONFLICT DO NOTHING; ANALYZE Employee, ProjectControl")
        Dim b = WithProject("CTRL1")
        b.Get("Project/ProjectControl.aspx?pSViewBY=pPC&pReturnFrom=pProject")
        b.Post(Nothing, "__EVENTTARGET", "rbEmployee", "AssignType", "rbEmployee")
        Dim box = Regex.Match(b.Html, "name=""(GridProjectControl\$ctl\d+\$chkProjCtrl)""").Groups(1).Value
        Assert.DoesNotMatch("name=""" & Regex.Escape(box) & """[^>]*checked", b.Html)
        b.Post("btnSave", box, "on")
        b.Get("Project/ProjectControl.aspx?pSViewBY=pPC&pReturnFrom=pProject")
        b.Post(Nothing, "__EVENTTARGET", "rbEmployee", "AssignType", "rbEmployee")
        Assert.Matches("name=""" & Regex.Escape(box) & """[^>]*checked", b.Html)
    End Sub

    <Fact>
    Public Sub AllocationIsAddedChangedAndRemoved()
        Dim b = WithProject("ALLOC1")
        b.Get("Project/AllocateHrsUnits.aspx")
        b.Post(Nothing, "__EVENTTARGET", "txtProject", "txtProject", "ALLOC1:")
        b.Post("btnSave", "txtEmployee", "SUPERVISOR", "txtActivity", "GEN:VAC", "txtControlHours", "10")
        Assert.Contains(">10.0000</td>", b.Html)
        b.Post(Nothing, "__EVENTTARGET", "gridEmpControlData$ctl01$ctl00")
        b.Post("cmdUpdate", "txtControlHours", "12")
        Assert.Contains(">12.0000</td>", b.Html)
        b.Post(Nothing, "__EVENTTARGET", "gridEmpControlData$ctl01$ctl00")
        b.Post("cmddelete")
        Assert.DoesNotContain(">GEN:VAC</td>", b.Html)
    End Sub

    ' A project with its own activities lists the group they belong to as AGID |. Service |. IsGroup.
    <Fact>
    Public Sub AllocationActivityListNamesTheGroupOfTheProjectsActivities()
        Dim b = WithProject("ALLOC2")
        host.Sql("INSERT INTO ProjectControl (ProjectControlID, ProjectID, ControlType, ControlID) VALUES (gen_random_uuid(), 'ALLOC2:', 1, 'SUPERVISOR'), (gen_random_uuid(), 'ALLOC2:', 2, 'GEN:VAC')")
        b.Get("Project/AllocateHrsUnits.aspx")
        b.Post(Nothing, "__EVENTTARGET", "txtProject", "txtProject", "ALLOC2:")
        Assert.Contains("""ID"":""ALL |. Service |. IsGroup""", b.Get("ServerEngines/ActEngine.aspx?ids=ALL&SnName=ProjCtrl2Act"))
    End Sub

    <Fact>
    Public Sub ReAssignMovesControlRowsToAnotherEmployee()
        host.Sql("INSERT INTO Employee (EmployeeID, EmpFName, EmpLName, Status, IsSub) VALUES ('RA1', 'Ann', 'One', 'Active', 0), ('RA2', 'Bob', 'Two', 'Active', 0);" &
                 "INSERT INTO ProjectControl (ProjectControlID, ProjectID, ControlType, ControlID) VALUES ('{6f1d2c3e-0000-4000-8000-000000000001}', 'REAS1:', 1, 'RA1');")
        Dim b = WithProject("REAS1")
        b.Get("Project/Re-AssignEmployee.aspx")
        b.Post("cmbSave", "cmbEmpToReassign", "RA1", "cmbReassignWith", "RA2")
        b.Get("Project/ProjectEdit.aspx?ProjectID=REAS1:&ProjectLevel=1")
        b.Get("Project/ProjectControl.aspx?pSViewBY=pPC&pReturnFrom=pProject")
        b.Post(Nothing, "__EVENTTARGET", "rbEmployee", "AssignType", "rbEmployee")
        b.Post(Nothing, "__EVENTTARGET", "ddRows", "ddRows", "500") ' other tests' employees may sort before RA1 and RA2
        Assert.Matches(">RA2</td><td>[^<]*</td><td>\s*<input[^>]*checked", b.Html)
        Assert.DoesNotMatch(">RA1</td><td>[^<]*</td><td>\s*<input[^>]*checked", b.Html)
    End Sub

    <Fact>
    Public Sub AssignGivesCheckedProjectsTheFeeSchedule()
        host.Sql("INSERT INTO FeeSchedule (FSID, FSName) VALUES ('FS9', 'Standard rates');")
        Dim b = WithProject("ASGN1")
        b.Get("Project/Assign.aspx")
        b.Post(Nothing, "__EVENTTARGET", "ddRows", "ddRows", "500")
        b.Post(Nothing, "__EVENTTARGET", "txtAssignFS", "txtAssignFS", "FS9")
        Dim box = Regex.Match(b.Html, ">ASGN1:</td>(?:<td>[^<]*</td>){3}<td>\s*<input[^>]*name=""([^""]+)""").Groups(1).Value
        b.Post("cmdSaveFS", box, "on")
        Assert.Equal("FS9", Field(b, "ASGN1:", "cmbFS2"))
    End Sub

    <Fact>
    Public Sub FindAfterExpandListsProjectsNotPhases()
        Dim b = WithProject("EXPA", "Expanded project")
        b.Get("Project/frmProjectPhase.aspx")
        b.Post("cmdSave", "txtProjPhase", "PH1", "txtProjName", "Its phase", "cmbContractType", "Hourly")
        b.Get("Project/Project.aspx")
        b.Post("cmdFind", "txtFind", "EXPA")
        b.Post("gridProject$ctl02$ImageP")
        Assert.Contains(">EXPA:PH1</td>", b.Html)
        b.Post("cmdFind", "txtFind", "EXPA")
        Assert.Contains(">EXPA:</td>", b.Html)
        Assert.DoesNotContain(">EXPA:PH1</td>", b.Html)
    End Sub

    ' A project found alone whose phases have phases of their own expands to list its phases.
    <Fact>
    Public Sub ProjectFoundAloneExpandsWhenItsPhasesHavePhases()
        Dim b = WithProject("EXPB", "Expanded project")
        For Each phase In {"PH1", "PH2"}
            b.Get("Project/ProjectEdit.aspx?ProjectID=EXPB:&ProjectLevel=1")
            b.Get("Project/frmProjectPhase.aspx")
            b.Post("cmdSave", "txtProjPhase", phase, "cmbContractType", "Hourly")
            b.Get("Project/ProjectEdit.aspx?ProjectID=EXPB:" & phase & "&ProjectLevel=2")
            b.Get("Project/frmProjectPhase.aspx")
            b.Post("cmdSave", "txtProjPhase", "A", "cmbContractType", "Hourly")
        Next
        b.Get("Project/Project.aspx")
        b.Post("cmdFind", "txtFind", "EXPB")
        b.Post("gridProject$ctl02$ImageP")
        Assert.Contains(">EXPB:PH1</td>", b.Html)
        Assert.Contains(">EXPB:PH2</td>", b.Html)
    End Sub

    <Fact>
    Public Sub CopyToFromTheEditorsControlScreenCopiesThatProject()
        WithProject("CPYB")
        Dim b = WithProject("CPYA")
        b.Get("Project/ProjectControl.aspx?pSViewBY=pPC&pReturnFrom=pProject")
        b.Post(Nothing, "__EVENTTARGET", "rbEmployee", "AssignType", "rbEmployee")
        b.Post("btnSave", Regex.Match(b.Html, "name=""(GridProjectControl\$ctl\d+\$chkProjCtrl)""").Groups(1).Value, "on")
        b.Get("Project/frmProjEmpCopyToDialog.aspx")
        b.Post(Nothing, "__EVENTTARGET", "chkGroup", "chkGroup", Nothing)
        b.Post("cmdOk", "ddProjectGroup", "CPYB:")
        Assert.DoesNotContain("Please select ID", b.Html)
        Assert.Equal(host.Sql("SELECT count(*) FROM ProjectControl WHERE ProjectID = 'CPYA:'"), host.Sql("SELECT count(*) FROM ProjectControl WHERE ProjectID = 'CPYB:'"))
        Assert.NotEqual("0", host.Sql("SELECT count(*) FROM ProjectControl WHERE ProjectID = 'CPYB:'"))
    End Sub

    <Fact>
    Public Sub ProjectCenterNewOpensTheProjectEditor()
        Dim b = host.SignIn()
        b.Get("ProjectCenter/frmProjectCenterListView.aspx")
        b.Post("cmdNew")
        Assert.Contains("/Project/ProjectEdit.aspx", b.Url)
        Assert.Contains("name=""txtCode""", b.Html)
    End Sub

    ' Clone, answered yes to copying the project control: the new project gets the project's control rows; the editor,
    ' loaded again, saves the project (posted back it took the new-project path: "duplicate").
    <Fact>
    Public Sub CloneCopiesTheProjectControlWhenAskedAndTheEditorSavesAfter()
        WithProject("PCC1", "Controlled")
        host.Sql("INSERT INTO ProjectControl (ProjectControlID, ProjectID, ControlType, ControlID, Classification, Billable) VALUES (gen_random_uuid(), 'PCC1:', 1, 'SUPERVISOR', '', -1)")
        Using c = Chrome.SignIn(host)
            c.Open("Project/ProjectEdit.aspx?ProjectID=PCC1:&ProjectLevel=1")
            c.Click("#lnkClone")
            Dim main = c.SwitchWindow()
            c.Run("window.confirm = function () { return true; }; window.opener.leftPage = true")
            c.Type("#txtCloneCode", "PCC2")
            c.Click("#cmdSave")
            c.SwitchWindow(main)
            c.WaitFor("return !window.leftPage && document.readyState == 'complete'") ' the pop-up saved and refreshed the editor
            c.Run("document.getElementById('txtName').value = 'Renamed'")
            c.ClickAndWait("#lnkSave")
        End Using
        Assert.Equal("1|SUPERVISOR", host.Sql("SELECT ControlType || '|' || ControlID FROM ProjectControl WHERE ProjectID = 'PCC2:'"))
        Assert.Equal("Renamed", host.Sql("SELECT ProjectName FROM Project WHERE ProjectID = 'PCC1:'"))
    End Sub

    ' Saving a phase with phases of its own, its contract amount changed and the recalculation agreed to: its parent's
    ' contract amount takes the change and the phase's percentage follows, once, however often the page is saved again.
    <Fact>
    Public Sub PhaseContractAmountChangeRecalculatesTheParentOnce()
        Dim b = WithProject("CAP1", "Root")
        b.Post("cmdSave", "cmbContractType", "Fixed", "txtContractAmt", "10000")
        b.Get("Project/frmProjectPhase.aspx")
        b.Post("cmdSave", "txtProjPhase", "A", "cmbContractType", "Fixed", "txtProjTotalPercent", "40", "txtprojContractAmt", "4000")
        b.Get("Project/ProjectEdit.aspx?ProjectID=CAP1:A&ProjectLevel=2")
        b.Get("Project/frmProjectPhase.aspx")
        b.Post("cmdSave", "txtProjPhase", "X", "cmbContractType", "Fixed", "txtProjTotalPercent", "50", "txtprojContractAmt", "2000")
        Using c = Chrome.SignIn(host)
            c.Open("Project/ProjectEdit.aspx?ProjectID=CAP1:A&ProjectLevel=2")
            c.Run("window.confirm = function () { return true; }; document.getElementById('txtContractAmt').value = '5000'")
            c.ClickAndWait("#lnkSave")
            c.Run("window.confirm = function () { return true; }")
            c.ClickAndWait("#lnkSave")
        End Using
        Assert.Equal("11000.0000 45.0000", host.Sql("SELECT p.ProjectConAmt || ' ' || a.PhasePercent FROM Project p, Project a WHERE p.ProjectID = 'CAP1:' AND a.ProjectID = 'CAP1:A'"))
    End Sub

    ' A new status not passed on to the phases (no) keeps the project from the save that follows only: a later save saves it.
    <Fact>
    Public Sub SaveAfterAStatusKeptFromThePhasesSavesAgain()
        Dim b = WithProject("STK1", "Root")
        b.Get("Project/frmProjectPhase.aspx")
        b.Post("cmdSave", "txtProjPhase", "A", "cmbContractType", "Hourly")
        Using c = Chrome.SignIn(host)
            c.Open("Project/ProjectEdit.aspx?ProjectID=STK1:&ProjectLevel=1")
            c.Run("window.confirm = function () { return false; }")
            c.ClickAndWait("#cmbStatus option[value='Hold']")
            c.ClickAndWait("#lnkSave")
            c.Run("document.getElementById('txtName').value = 'Renamed'")
            c.ClickAndWait("#lnkSave")
        End Using
        Assert.Equal("Renamed Hold Active", host.Sql("SELECT p.ProjectName || ' ' || p.ProjectStatus || ' ' || a.ProjectStatus FROM Project p, Project a WHERE p.ProjectID = 'STK1:' AND a.ProjectID = 'STK1:A'"))
    End Sub

    ' A new address saved and passed on to the phases, then Clone: the clone is made from the project.
    <Fact>
    Public Sub CloneAfterAnAddressPassedOnToThePhases()
        Dim b = WithPhaseInTheEditor("CAD1")
        b.Post("cmdSave", "txtCity", "Leeds", "hdnMainProjAddress", "True")
        b.Get("Project/ProjectClone.aspx")
        b.Post("cmdSave", "txtCloneCode", "CAD2")
        Assert.Equal("Leeds", host.Sql("SELECT ProjectCity FROM Project WHERE ProjectID = 'CAD2:'"))
    End Sub

    ' An address passed on to the phases of a project with a contract amount: the project and its phase get the address
    ' and the amount.
    <Fact>
    Public Sub AddressAndContractAmountArePassedOnToThePhases()
        Dim b = WithPhaseInTheEditor("CAA1")
        b.Post("cmdSave", "txtCity", "Leeds", "hdnMainProjAddress", "True", "txtContractAmt", "1234.5")
        Assert.Equal("Leeds 1234.5000 Leeds 1234.5000", host.Sql("SELECT p.ProjectCity || ' ' || p.ProjectConAmt || ' ' || a.ProjectCity || ' ' || a.ProjectConAmt FROM Project p, Project a WHERE p.ProjectID = 'CAA1:' AND a.ProjectID = 'CAA1:A'"))
    End Sub

    ' An address passed on to the phases with the interest rate emptied: the update fails, and says so (the error was dropped
    ' and the screen went on as if the project and its phases had been updated).
    <Fact>
    Public Sub AddressPassedOnToThePhasesThatFailsSaysSo()
        Dim b = WithPhaseInTheEditor("G73A")
        b.Post("cmdSave", "txtCity", "Leeds", "hdnMainProjAddress", "True", "txtInterestMonthly", "")
        Assert.Contains("Error! Ocurred while saving data.", b.Html)
    End Sub

    ' A project whose ID has an apostrophe: a change is saved, and an address passed on to its phase reaches the phase (the ID
    ' went into the UPDATE unescaped, so nothing was saved, under "Data Updated successfully!").
    <Fact>
    Public Sub ProjectWhoseIdHasAnApostropheIsUpdated()
        Dim b = WithProject("G73O'Neil", "Before")
        Try
            b.Post("cmdSave", "txtName", "After")
            b.Get("Project/frmProjectPhase.aspx")
            b.Post("cmdSave", "txtProjPhase", "A", "cmbContractType", "Hourly")
            b.Get("Project/ProjectEdit.aspx?ProjectID=G73O'Neil:&ProjectLevel=1")
            b.Post("cmdSave", "txtCity", "Leeds", "hdnMainProjAddress", "True")
            Assert.Equal("After", host.Sql("SELECT ProjectName FROM Project WHERE ProjectID = 'G73O''Neil:'"))
            Assert.Equal("Leeds|Leeds", host.Sql("SELECT string_agg(ProjectCity, '|') FROM Project WHERE ProjectID LIKE 'G73O''Neil:%'"))
        Finally
            ' The project list counts each project's phases by a query that such an ID breaks.
            host.Sql("DELETE FROM Project WHERE ProjectID LIKE 'G73O''Neil:%'; DELETE FROM ProjectGroupDetail WHERE ProjectID LIKE 'G73O''Neil:%'; DELETE FROM Client WHERE ClientID = 'CG73O''Neil';")
        End Try
    End Sub

    ' In the browser, Update of a project's % complete in the Project Center list shows the list with it, and does not post
    ' the page again (a reload of the posted page, which posted the update again and again).
    <Fact>
    Public Sub ProjectCenterUpdateIsPostedOnce()
        host.Sql("INSERT INTO Client (ClientID) VALUES ('PCU1');
                  INSERT INTO Project (ProjectID, ClientID, ProjectName, ProjectStatus, ProjectIsPhase, PercentComplete) VALUES ('PCU1:', 'PCU1', 'Percent', 'Active', 0, 0);")
        Using c = FoundInProjectCenter("PCU1:")
            c.Run("document.getElementsByName('gridProject$ctl02$txtPercentComplete')[0].value = '40'")
            c.ClickAndWait("a[href*='gridProject$ctl02$lnkUpdate']")
            c.WaitFor("return document.getElementsByName('gridProject$ctl02$txtPercentComplete')[0].value == '40.0000' &&
                       document.getElementById('divUpdateAddMessage').innerText == 'Data Updated successfully'")
            host.Sql("UPDATE Project SET PercentComplete = 0 WHERE ProjectID = 'PCU1:'")
            Threading.Thread.Sleep(3000)
        End Using
        Assert.Equal("0.0000", host.Sql("SELECT PercentComplete FROM Project WHERE ProjectID = 'PCU1:'"))
    End Sub

    ' Next shows the following project of the list, and the Journal tab then opens that project's journal.
    <Fact>
    Public Sub ProjectCenterDetailsNextPointsTheTabsAtTheProjectShown()
        host.Sql("INSERT INTO Project (ProjectID, ProjectName, ProjectStatus, ProjectIsPhase) VALUES ('NXG2A', 'First of G2', 'Active', 0), ('NXG2B', 'Second of G2', 'Active', 0)")
        Dim b = host.SignIn()
        b.Get("ProjectCenter/frmProjectCenterListView.aspx")
        b.Post("cmdFind", "txtFind", "NXG2")
        Dim first = Regex.Match(b.Html, "ProjectID=(NXG2A&amp;CurrentPageNo=\d+&amp;pRowindex=\d+)").Groups(1).Value
        b.Get("ProjectCenter/frmProjectCenterDetailsView.aspx?ProjectID=" & first.Replace("&amp;", "&"))
        b.Post(Nothing, "__EVENTTARGET", "lnkNext")
        Dim shown = Regex.Match(b.Html, "lbl_id"">[^<]*ID:([^<]*)<").Groups(1).Value
        Assert.NotEqual("NXG2A", shown)
        Assert.Contains("frmprojcenterJournal.aspx?projID=" & Uri.EscapeDataString(shown) & "&#39;", b.Html)
    End Sub

    ' The details' five tabs show their captions, and a click on the Journal tab opens the project's journal beside them.
    <Fact>
    Public Sub ProjectCenterDetailsTabsShowAndOpen()
        host.Sql("INSERT INTO Project (ProjectID, ProjectName, ProjectStatus) VALUES ('TAB43', 'Tabbed', 'Active')")
        Using c = Chrome.SignIn(host)
            c.Open("ProjectCenter/frmProjectCenterDetailsView.aspx?ProjectID=TAB43")
            Assert.Equal("Overview|Time and Expense|Journal|Documents|Account", c.Run("return ['btnOverview', 'btnTimeexpense', 'btnJournal', 'btndocs_files', 'btnAccount'].map(function (id) {
                var t = document.getElementById(id); return t.offsetHeight > 0 ? t.innerText : '' }).join('|')"))
            c.Click("#btnJournal")
            c.WaitFor("var f = document.getElementById('ifProjectHistory'); return f.src.indexOf('frmprojcenterJournal.aspx?projID=TAB43') >= 0 && f.contentDocument.readyState == 'complete'")
        End Using
    End Sub

    ' A changed contract amount is noted in the project's journal.
    <Fact>
    Public Sub ContractAmountChangeIsNotedInTheJournal()
        Dim b = WithProject("G3JRN", "Journal")
        b.Post("cmdSave", "cmbContractType", "Fixed", "txtContractAmt", "5000", "hdnContractAmountChanged", "True")
        Assert.Equal("1", host.Sql("SELECT COUNT(*) FROM ProjectJournal WHERE ProjectID = 'G3JRN:' AND JType = 4"))
    End Sub

    ' A new Recurring + Expense project takes the recurring invoice template of the settings, as a Recurring one does.
    <Fact>
    Public Sub NewRecurringPlusExpenseProjectTakesTheRecurringInvoiceTemplate()
        Const key = "'BQWS2009_REPORTS_RECURRINGINV'"
        host.Sql("INSERT INTO BQSTable (ParamName, ParamValue) VALUES (" & key & ", 'Recurring\R61.rpc') ON CONFLICT DO NOTHING")
        Try
            WithProject("REX61", "Retainer", {"cmbContractType", "Recurring + Expense", "mskRecurring", "100", "cmbFreq", "Monthly"})
            Assert.Equal(host.Sql("SELECT ParamValue FROM BQSTable WHERE ParamName = " & key), host.Sql("SELECT ProjectInvoiceFile FROM Project WHERE ProjectID = 'REX61:'"))
        Finally
            host.Sql("DELETE FROM BQSTable WHERE ParamName = " & key & " AND ParamValue = 'Recurring\R61.rpc'")
        End Try
    End Sub

    ' A new hourly project saved with the recurring amount left blank is saved (the blank amount threw: not saved, a generic error).
    <Fact>
    Public Sub NewProjectWithTheRecurringAmountLeftBlankIsSaved()
        WithProject("G73R", "Blank recurring", {"mskRecurring", ""})
        Assert.Equal("Blank recurring", host.Sql("SELECT ProjectName FROM Project WHERE ProjectID = 'G73R:'"))
    End Sub

    ' A new project with custom invoice numbering and no last number takes the stored one's number between its braces
    ' (the length counted from the start cut digits off, and with a prefix it threw and the project was not saved).
    <Fact>
    Public Sub NewProjectWithCustomInvoiceNumberingTakesTheStoredLastNumber()
        Dim last = host.Sql("SELECT LastInvNum FROM Miscellaneous")
        host.Sql("UPDATE Miscellaneous SET LastInvNum = 'INV{2000}'")
        Try
            WithProject("G73N", "Numbered", {"chkCustInvoiceNo", "on", "txtLastInvNo", ""})
        Finally
            host.Sql("UPDATE Miscellaneous SET LastInvNum = '" & last.Replace("'", "''") & "'")
        End Try
        Assert.Equal("2000", host.Sql("SELECT InvNum FROM Project WHERE ProjectID = 'G73N:'"))
    End Sub
End Class
