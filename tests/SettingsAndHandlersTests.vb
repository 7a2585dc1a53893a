Imports System.Text
Imports System.Text.RegularExpressions
Imports Xunit

''' <summary>Settings and utility screens (global settings, labels, company, groups, accounts, currencies, terms,
''' messages, tasks, linked files, find, auto-complete, folders, filters) and the AJAX/JSON handlers.</summary>
<Collection("WebSuite")>
Public Class SettingsAndHandlersTests
    Private ReadOnly host As WebSuiteHost

    Public Sub New(host As WebSuiteHost)
        Me.host = host
    End Sub

    Private Shared Function Find(b As Browser, pattern As String) As String
        Return Regex.Match(b.Html, pattern).Groups(1).Value
    End Function

    <Fact>
    Public Sub GlobalSettingsKeepTheEntryRules()
        Dim b = host.SignIn()
        b.Get("ApplicationSettings/GlobalSettings.aspx")
        b.Post(Nothing, "__EVENTTARGET", "lnkSave", "ichkAllowNegTE", "on", "itxtDateEntOlder", "30")
        b.Get("ApplicationSettings/GlobalSettings.aspx")
        Assert.Matches("name=""ichkAllowNegTE""[^>]*checked", b.Html)
        Assert.Contains("value=""30""", Regex.Match(b.Html, "<input[^>]*name=""itxtDateEntOlder""[^>]*>").Value)
    End Sub

    <Fact>
    Public Sub CustomLabelCaptionAndCustomListAreKept()
        Dim b = host.SignIn()
        b.Get("ApplicationSettings/CustomList.aspx")
        b.Post(Nothing, "__EVENTTARGET", "lnkNew")
        b.Post(Nothing, "__EVENTTARGET", "lnkSave", "txtItemName", "Regions")
        Dim box = Find(b, "name=""(gridList\$ctl\d+\$txtNewDescription)""")
        b.Post(Nothing, "__EVENTTARGET", box.Replace("txtNewDescription", "lnkInsert"), box, "North")
        Assert.Contains(">North<", b.Html)
        b.Get("ApplicationSettings/CustomLabel.aspx")
        Assert.Contains(">Regions</option>", b.Html)
        b.Post("cmdUpdate", "lblTableName", "Project", "lblFieldName", "Custom1", "txtcaption", "Region", "hidoprstatus", "0", "cmbUIType", "TextBox")
        b.Get("ApplicationSettings/CustomLabel.aspx")
        Assert.Contains("Region", b.Html)
    End Sub

    <Fact>
    Public Sub CompanyDetailsAndLogoAreSaved()
        Dim b = host.SignIn()
        b.Get("Company/frmComp.aspx")
        b.Post(Nothing, "__EVENTTARGET", "lnkSave", "txtCity", "Springfield", "txtMsgOnInvoice", "Thanks")
        b.Get("Company/frmComp.aspx")
        Assert.Contains("value=""Springfield""", b.Html)
        Dim bmp(54 + 200 * 100 * 3 - 1) As Byte
        Encoding.ASCII.GetBytes("BM").CopyTo(bmp, 0)
        Dim header = {2, bmp.Length, 10, 54, 14, 40, 18, 200, 22, 100, 26, 1 + 24 * 65536, 38, 3780, 42, 3780} ' offset, value: a 200x100 24-bit bitmap
        For i = 0 To header.Length - 1 Step 2
            BitConverter.GetBytes(header(i + 1)).CopyTo(bmp, header(i))
        Next
        b.PostFile("cmdAddLogo", "myFile", "logo.bmp", bmp)
        b.Get("Company/frmCompanyLogo.aspx")
        Assert.StartsWith("BM", b.Html)
        Assert.Equal("200x100", host.Sql("SELECT get_byte(CompanyLogo, 18) + 256 * get_byte(CompanyLogo, 19) || 'x' || get_byte(CompanyLogo, 22) FROM Company"))
    End Sub

    ' With security on, an employee who may open but not update the company screen does not apply its invoice message to every client.
    <Fact>
    Public Sub CompanyMessageIsNotAppliedToAllClientsWithoutTheUpdateRight()
        host.Sql("INSERT INTO Client (ClientID, MessageOnInvoice) VALUES ('G6MSG', 'Kept');")
        Dim b = ClientsAndEmployeesTests.NewEmployee(host.SignIn(), "G6CO")
        b.Get("Employee/Security.aspx?EmpID=G6CO")
        b.Post("btnSave")
        ' Module 0: the company screen (slot 7 after the password) on; module 7: read, no update.
        host.Sql("UPDATE SecurityTable SET Settings = regexp_replace(Settings, '^((?:[^|]*\|){8})[^|]*', '\11') WHERE ModuleID = 0 AND EmployeeID = 'G6CO';
                  DELETE FROM SecurityTable WHERE ModuleID = 7 AND EmployeeID = 'G6CO';
                  INSERT INTO SecurityTable (EmployeeID, ModuleID, Settings) VALUES ('G6CO', 7, '1|0|');")
        b.Get("UserManagement.aspx")
        b.Post(Nothing, "__EVENTTARGET", "ddRows", "ddRows", "100")
        Dim row = Regex.Match(b.Html, "name=""(igridWebUsers\$ctl\d+)\$ichkWebUsers""[^<]*</td><td>G6CO<").Groups(1).Value
        b.Post("ibtnSave", row & "$ichkWebUsers", "on")
        b.Get("Employee/Security.aspx")
        b.Post("btnSave", "chkSecurity", "on")
        Try
            Dim clerk = host.SignIn("G6CO", "G6CO")
            clerk.Get("Company/frmComp.aspx")
            Assert.Contains("btnYesToAll", clerk.Html)
            clerk.Post("btnYesToAll", "txtMsgOnInvoice", "G6 for all")
        Finally
            b.Post("btnSave", "chkSecurity", Nothing)
        End Try
        Assert.Equal("Kept", host.Sql("SELECT MessageOnInvoice FROM Client WHERE ClientID = 'G6MSG'"))
    End Sub

    <Fact>
    Public Sub GroupIsCreatedFromTheClientScreen()
        Dim b = host.SignIn()
        b.Get("Client/Client.aspx")
        b.Get("Client/Client_Edit.aspx?ClientID=NONE") ' the client editor keeps the group list the new group joins
        b.Get("Groups/GroupingMain.aspx?VWBY=Client")
        b.Post("cmdOk", "txtGrpID", "CG1", "txtGrpName", "Key clients")
        b.Get("Groups/GroupingMain.aspx?VWBY=Client")
        Assert.Contains(">CG1 |. Key clients</option>", b.Html)
    End Sub

    ' With security on, an employee whose vendor rights leave out Group Read is refused the vendor group screen.
    <Fact>
    Public Sub VendorGroupScreenIsRefusedWithoutTheVendorGroupReadRight()
        Dim b = ClientsAndEmployeesTests.NewEmployee(host.SignIn(), "G69V")
        b.Get("Employee/Security.aspx?EmpID=G69V")
        b.Post("btnSave")
        ' Module 29 (vendors): slot 5, Allow Vendor Group Read, off.
        host.Sql("DELETE FROM SecurityTable WHERE ModuleID = 29 AND EmployeeID = 'G69V';
                  INSERT INTO SecurityTable (EmployeeID, ModuleID, Settings) VALUES ('G69V', 29, '1|1|1|1|1|0|1|1|1|');")
        b.Get("UserManagement.aspx")
        b.Post(Nothing, "__EVENTTARGET", "ddRows", "ddRows", "100")
        Dim row = Regex.Match(b.Html, "name=""(igridWebUsers\$ctl\d+)\$ichkWebUsers""[^<]*</td><td>G69V<").Groups(1).Value
        b.Post("ibtnSave", row & "$ichkWebUsers", "on")
        b.Get("Employee/Security.aspx")
        b.Post("btnSave", "chkSecurity", "on")
        Try
            Dim clerk = host.SignIn("G69V", "G69V")
            clerk.Get("Groups/GroupingMain.aspx?VWBY=Vendor")
            Assert.Contains("You do not have permission to use this screen", clerk.Html)
            Assert.DoesNotContain("name=""txtGrpID""", clerk.Html)
        Finally
            b.Post("btnSave", "chkSecurity", Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub EditorsGroupButtonOpensTheGroupScreen()
        Dim b = host.SignIn()
        b.Get("Project/ProjectEdit.aspx")
        Dim url = Regex.Match(System.Net.WebUtility.HtmlDecode(b.Html), "window.open\('\.\./(Groups/[^']+)'").Groups(1).Value
        Assert.Equal("Groups/GroupingMain.aspx?VWBY=Project", url)
        b.Get(url)
        Assert.Contains("name=""txtGrpID""", b.Html)
    End Sub

    <Fact>
    Public Sub FolderBrowserListsASubfolderAndReturnsItsPath()
        Dim b = host.SignIn()
        b.Get("ApplicationSettings/GlobalSettings.aspx")
        b.Get(Regex.Match(System.Net.WebUtility.HtmlDecode(b.Html), "window.open\('\.\./(folderlist\.aspx\?frm=GlobalSettings&txtBox=txtLogPath[^']*)'").Groups(1).Value)
        Dim root = IO.Path.Combine(WebSuiteHost.Root, "run", WebSuiteHost.Port.ToString())
        Assert.Contains(">" & root & "<", b.Html)
        Dim pick = Regex.Match(System.Net.WebUtility.HtmlDecode(b.Html), "__doPostBack\('tv','([^']+)'\)""[^>]*>files<").Groups(1).Value
        b.Post(Nothing, "__EVENTTARGET", "tv", "__EVENTARGUMENT", pick)
        Assert.Contains("updateWin('" & root & "/files',", System.Net.WebUtility.HtmlDecode(b.Html))
    End Sub

    ' The settings screen's server-folder picker lists no server folder to a browser that has not signed in.
    <Fact>
    Public Sub FolderBrowserListsNoServerFolderBeforeSignIn()
        host.EnsureDataFile()
        Dim b As New Browser()
        b.Get("folderlist.aspx?frm=GlobalSettings&txtBox=txtLogPath&RootFolder=" & IO.Path.Combine(WebSuiteHost.Root, "run", WebSuiteHost.Port.ToString()) & "&FileType=mdb&SelMode=Folder&IsAbsolutePath=True")
        Assert.DoesNotContain(">files<", b.Html)
    End Sub

    ' The report template picker (root given relative to the site) lists what a folder two levels down holds.
    <Fact>
    Public Sub TemplatePickerListsANestedFoldersFiles()
        Dim nested = IO.Path.Combine(WebSuiteHost.Root, "004_WebSuite", "src", "Reports", "Billing", "G1 nested")
        IO.Directory.CreateDirectory(nested)
        IO.File.WriteAllText(IO.Path.Combine(nested, "G1 layout.rpt"), "")
        Try
            Dim b = host.SignIn()
            b.Get("folderlist.aspx?frm=GlobalSettings&txtBox=txtDSFixed&RootFolder=Reports&FileType=rpt&SelMode=File&IsAbsolutePath=False")
            b.Post(Nothing, "__EVENTTARGET", "tv", "__EVENTARGUMENT", "ec|" & Find(b, "sel\|([\d_]+)&#39;\)""[^>]*>Billing<"))
            b.Post(Nothing, "__EVENTTARGET", "tv", "__EVENTARGUMENT", "ec|" & Find(b, "sel\|([\d_]+)&#39;\)""[^>]*>G1 nested<"))
            Assert.Contains(">G1 layout.rpt<", b.Html)
        Finally
            IO.Directory.Delete(nested, True)
        End Try
    End Sub

    ' Deleting one log entry rewrites its month's log file; a line dated day first, and every line after it, stay.
    <Fact>
    Public Sub LogViewerDeleteKeepsTheOtherLinesOfTheFile()
        Dim log = IO.Path.Combine(WebSuiteHost.Root, "run", WebSuiteHost.Port.ToString(), host.DataFile & "_Log_WS2012_" & Today.Month & Today.Year & ".txt")
        Dim d = Today.ToString("MM/dd/yyyy", Globalization.CultureInfo.InvariantCulture)
        IO.File.AppendAllText(log, d & " 01:02:03~ö~SUPERVISOR~ö~Client~ö~New~ö~G5DEL~ö~" & vbLf & "25/12/2020 01:02:04~ö~SUPERVISOR~ö~Client~ö~New~ö~G5DAYFIRST~ö~" & vbLf &
                                   d & " 01:02:05~ö~SUPERVISOR~ö~Client~ö~New~ö~G5KEEP~ö~" & vbLf)
        Dim b = host.SignIn()
        b.Get("ApplicationSettings/Logviewer.aspx")
        b.Post(Nothing, "__EVENTTARGET", Regex.Match(System.Net.WebUtility.HtmlDecode(b.Html), "G5DEL</td>.*?__doPostBack\('([^']+)'").Groups(1).Value)
        Dim kept = IO.File.ReadAllText(log)
        Assert.DoesNotContain("G5DEL", kept)
        Assert.Contains("G5DAYFIRST", kept)
        Assert.Contains("G5KEEP", kept)
    End Sub

    <Fact>
    Public Sub ChangeIdGroupPickerListsGroups()
        host.Sql("INSERT INTO ClientGroup (CGID, CGName, isInactive) VALUES ('CHG1', 'Change group', 0) ON CONFLICT DO NOTHING;")
        Dim b = host.SignIn()
        b.Get("ApplicationSettings/ChangeID.aspx")
        b.Post(Nothing, "__EVENTTARGET", "SelectIDtoChange$1", "SelectIDtoChange", "Activity")
        b.Post(Nothing, "__EVENTTARGET", "SelectIDtoChange$0", "SelectIDtoChange", "Client")
        Assert.Contains("CHG1 |. Change group", b.Get("TimeExpense/ListHandler.ashx?txtBx=29&ReqObj=1&flts=False"))
    End Sub

    <Fact>
    Public Sub ChangeIdProjectListKeepsToTheProjectFilter()
        ' IDs that sort first, so that the filter screen's first page shows them (taken out again, as for the pick list).
        host.Sql("INSERT INTO Project (ProjectID, ProjectName, ProjectStatus) VALUES ('A39P1', 'Kept', 'Active'), ('A39P2', 'Left out', 'Active') ON CONFLICT DO NOTHING;")
        Dim b = host.SignIn()
        b.Get("Filters/FilterPageProjectBI.aspx")
        Dim kept = Find(b, "name=""(gridProject\$ctl\d+\$chkProj)""[^<]*</td><td>A39P1<")
        b.Post("cmdSaveProjFilters", kept, "on")
        Try
            b.Get("ApplicationSettings/ChangeID.aspx")
            b.Post(Nothing, "__EVENTTARGET", "SelectIDtoChange$5", "SelectIDtoChange", "Project")
            Dim list = b.Get("TimeExpense/ListHandler.ashx?txtBx=29&ReqObj=3&flts=True")
            Assert.Contains("A39P1 |. Kept", list)
            Assert.DoesNotContain("A39P2", list)
        Finally
            b.Get("Filters/FilterPageProjectBI.aspx")
            b.Post("cmdSaveProjFilters", kept, Nothing)
            host.Sql("DELETE FROM Project WHERE ProjectID LIKE 'A39P%'")
        End Try
    End Sub

    ' A saved project that the ID of another holds (0G4P12 holds 0G4P1) ticks only its own box, so saving again keeps 0G4P1 out.
    <Fact>
    Public Sub ProjectFilterTicksOnlyTheSavedProjects()
        host.Sql("INSERT INTO Project (ProjectID, ProjectName, ProjectStatus) VALUES ('0G4P1', 'One', 'Active'), ('0G4P12', 'Twelve', 'Active') ON CONFLICT DO NOTHING;
                  INSERT INTO BQSTable (ParamName, ParamValue) VALUES ('BQWS2009_SUPERVISOR_PROJ_FILTERS', '''0G4P12''') ON CONFLICT (ParamName) DO UPDATE SET ParamValue = EXCLUDED.ParamValue")
        Try
            Dim b = host.SignIn()
            b.Get("Filters/FilterPageProjectBI.aspx")
            b.Post("cmdSaveProjFilters")
            Assert.Equal("'0G4P12'", host.Sql("SELECT ParamValue FROM BQSTable WHERE ParamName = 'BQWS2009_SUPERVISOR_PROJ_FILTERS'"))
        Finally
            host.Sql("DELETE FROM BQSTable WHERE ParamName = 'BQWS2009_SUPERVISOR_PROJ_FILTERS'; DELETE FROM Project WHERE ProjectID LIKE '0G4P%'")
        End Try
    End Sub

    ' Saving on the first page of 100, none ticked there, keeps as it was the project ticked on the second, which was not opened.
    <Fact>
    Public Sub ProjectFilterSavedOnOnePageKeepsTheOthers()
        host.Sql("INSERT INTO Project (ProjectID, ProjectName, ProjectStatus) SELECT '0G4Q' || lpad(i::text, 3, '0'), 'Paged', 'Active' FROM generate_series(1, 101) i ON CONFLICT DO NOTHING;
                  INSERT INTO BQSTable (ParamName, ParamValue) VALUES ('BQWS2009_SUPERVISOR_PROJ_FILTERS', '''0G4Q101''') ON CONFLICT (ParamName) DO UPDATE SET ParamValue = EXCLUDED.ParamValue")
        Try
            Dim b = host.SignIn()
            b.Get("Filters/FilterPageProjectBI.aspx")
            b.Post("cmdSaveProjFilters")
            Assert.Equal("'0G4Q101'", host.Sql("SELECT ParamValue FROM BQSTable WHERE ParamName = 'BQWS2009_SUPERVISOR_PROJ_FILTERS'"))
        Finally
            host.Sql("DELETE FROM BQSTable WHERE ParamName = 'BQWS2009_SUPERVISOR_PROJ_FILTERS'; DELETE FROM Project WHERE ProjectID LIKE '0G4Q%'")
        End Try
    End Sub

    ' The project editor's employee filter pop-up: the employee ticked and saved there, once Return has closed it, is
    ' the only one of the two that the editor's manager box offers with Filters on.
    <Fact>
    Public Sub EmployeeFilterTickedInThePopUpNarrowsTheCallersList()
        host.Sql("INSERT INTO Employee (EmployeeID, EmpLName, EmpFName, Status, IsSub) VALUES ('T41A', 'Adams', 'Ann', 'Active', 0), ('T41B', 'Brown', 'Bob', 'Active', 0) ON CONFLICT DO NOTHING;
                  INSERT INTO Project (ProjectID, ProjectName, ProjectStatus) VALUES ('T41P', 'Filtered', 'Active') ON CONFLICT DO NOTHING")
        Try
            Using c = Chrome.SignIn(host)
                c.Open("Project/ProjectEdit.aspx?ProjectID=T41P")
                c.Run("window.leftPage = true")
                c.Click("#lnkEmpProjFilters")
                Dim editor = c.SwitchWindow()
                c.Click("#chkFilterList input[value='T41A']")
                c.ClickAndWait("#lnkSaveFilters")
                c.Run("document.getElementById('LinkReturn').click()")
                c.SwitchWindow(editor)
                c.WaitFor("return !window.leftPage && document.readyState == 'complete'")
                c.ClickAndWait("#chkFilters")
                c.Run("document.getElementById('txtMangr').value = ''")
                c.Type("#txtMangr", "T41")
                c.WaitFor("var l = document.getElementById('lstMatch'); return l != null && l.style.display != 'none' && l.options.length == 1 && l.options[0].text.indexOf('T41A |. ') == 0")
            End Using
        Finally
            host.Sql("DELETE FROM BQSTable WHERE ParamName = 'BQWS2009_SUPERVISOR_EMP_FILTERS'; DELETE FROM Employee WHERE EmployeeID IN ('T41A', 'T41B'); DELETE FROM Project WHERE ProjectID = 'T41P'")
        End Try
    End Sub

    ' The time sheet's employee filter link opens ../Filters/filterpageemployee.aspx; the file is FilterPageEmployee.aspx.
    ' IIS serves a URL whatever its case; here it answered 404 until the folder's pages had been compiled.
    <Fact>
    Public Sub PageOpenedUnderAnotherCaseAnswersWithItsScreen()
        Dim b = host.SignIn()
        b.Get("Filters/filterpageemployee.aspx")
        Assert.Contains("<title>Employee Filter</title>", b.Html)
    End Sub

    <Fact>
    Public Sub ChartOfAccountsKeepsSubAccountsInTheTree()
        Dim b = host.SignIn()
        b.Get("ChartofAccounts/ChartofAccounts.aspx")
        b.Post(Nothing, "__EVENTTARGET", "lnkSave", "txtaccno", "1000", "txtaccname", "Operating Cash", "DDAcctype", "0")
        b.Post(Nothing, "__EVENTTARGET", "lnkSave", "txtaccno", "1010", "txtaccname", "Petty Cash", "DDAcctype", "0", "DDSubAcctOf", "1000")
        b.Get("ChartofAccounts/ChartofAccounts.aspx")
        Assert.Contains(">1000 ( Operating Cash ) <", b.Html)
        Assert.Contains(">1010 |. Petty Cash</option>", b.Html)
    End Sub

    ' New, after an account was picked in the tree (its details shown), clears the form with no alert.
    <Fact>
    Public Sub ChartOfAccountsNewAfterPickingAnAccountClearsTheForm()
        Dim b = host.SignIn()
        b.Get("ChartofAccounts/ChartofAccounts.aspx")
        b.Post(Nothing, "__EVENTTARGET", "lnkSave", "txtaccno", "1100", "txtaccname", "Savings", "DDAcctype", "0")
        b.Get("ChartofAccounts/ChartofAccounts.aspx")
        b.Post(Nothing, "__EVENTTARGET", "TreeView1", "__EVENTARGUMENT", Find(b, "(sel\|[\d_]+)&#39;\)""[^>]*>1100 \( Savings \) <"))
        Assert.Contains("value=""Savings""", b.Html)
        b.Post("cmdNew")
        Assert.DoesNotContain("alert(", b.Html)
        Assert.DoesNotContain("value=""Savings""", b.Html)
    End Sub

    <Fact>
    Public Sub CurrenciesAndTermsAreAddedAndEdited()
        Dim b = host.SignIn()
        b.Get("ApplicationSettings/CurrencyMultiplier.aspx")
        Dim row = Find(b, "name=""(gridCM\$ctl\d+)\$txtNewCountry""")
        b.Post(Nothing, "__EVENTTARGET", row & "$lnkInsert", row & "$txtNewCountry", "Canada", row & "$txtNewCurrentMultiplier", "1.35")
        Assert.Contains(">Canada<", b.Html)
        b.Get("ApplicationSettings/Terms.aspx")
        row = Find(b, "name=""(gridTerm\$ctl\d+)\$txtNewName""")
        b.Post(Nothing, "__EVENTTARGET", row & "$lnkInsert", row & "$txtNewName", "Net 45", row & "$txtNewDays", "45")
        b.Post(Nothing, "__EVENTTARGET", Find(b, ">Net 45<[\s\S]*?__doPostBack\(&#39;(gridTerm\$ctl\d+\$ctl\d+)&#39;"))
        Assert.Contains("Net 45", b.Html)
        Dim edit = Find(b, "name=""(gridTerm\$ctl\d+)\$txtEditName""")
        b.Post(Nothing, "__EVENTTARGET", Find(b, "(gridTerm\$ctl\d+\$ctl\d+)&#39;,&#39;&#39;\)"">Update"), edit & "$txtEditName", "Net 60")
        Assert.Contains(">Net 60<", b.Html)
    End Sub

    <Fact>
    Public Sub ChangeIDRenamesAClientEverywhere()
        Dim b = ClientsAndEmployeesTests.NewClient(host.SignIn(), "T34", "Epsilon Co")
        host.Sql("INSERT INTO ToDoTable (ToDoID, EntryType, LinkedRecordID, Subject) VALUES ('5f57a1e0-0000-4000-8000-000000000034', 2, 'T34', 'Call the client')")
        host.Sql("DELETE FROM BQUsers WHERE EmployeeID <> 'SUPERVISOR'") ' an ID changes only with every other user logged off
        b.Get("ApplicationSettings/ChangeID.aspx")
        b.Post(Nothing, "__EVENTTARGET", "lnkSave", "txtOldID", "T34", "txtNewID", "T34R")
        Assert.Contains("ID has been changed successfully", b.Html)
        Assert.Equal("T34R", host.Sql("SELECT LinkedRecordID FROM ToDoTable WHERE Subject = 'Call the client'"))
        b.Get("Client/Client_Edit.aspx?ClientID=T34R")
        Assert.Contains("value=""Epsilon Co""", b.Html)
    End Sub

    ' A saved report filter that names the client moves to the new ID with it.
    <Fact>
    Public Sub ChangeIDMovesASavedFilterToTheNewID()
        Dim b = ClientsAndEmployeesTests.NewClient(host.SignIn(), "TQ1", "Query Co")
        host.Sql("INSERT INTO Query (QueryID, IsLegacy, Q3Field, Q3From, Q3To) VALUES ('5f57a1e0-0000-4000-8000-0000000000a1', 0, '{Client.ClientID}', 'TQ1', 'TQ1');
                  DELETE FROM BQUsers WHERE EmployeeID <> 'SUPERVISOR'")
        b.Get("ApplicationSettings/ChangeID.aspx")
        b.Post(Nothing, "__EVENTTARGET", "lnkSave", "txtOldID", "TQ1", "txtNewID", "TQ2")
        Assert.Contains("ID has been changed successfully", b.Html)
        Assert.Equal("TQ2", host.Sql("SELECT Q3To FROM Query WHERE QueryID = '5f57a1e0-0000-4000-8000-0000000000a1'"))
    End Sub

    <Fact>
    Public Sub ChangeIDMovesAVendorsTasksToTheNewID()
        host.Sql("INSERT INTO Employee (EmployeeID, EmpLName, EmpFName, Status, IsSub) VALUES ('T57V', 'Vance', 'Val', 'Active', -1) ON CONFLICT DO NOTHING;
                  INSERT INTO ToDoTable (ToDoID, EntryType, LinkedRecordID, Subject) VALUES ('5f57a1e0-0000-4000-8000-000000000057', 1, 'T57V', 'Call the vendor') ON CONFLICT DO NOTHING;
                  DELETE FROM BQUsers WHERE EmployeeID <> 'SUPERVISOR'")
        Dim b = host.SignIn()
        b.Get("ApplicationSettings/ChangeID.aspx")
        b.Post(Nothing, "__EVENTTARGET", "SelectIDtoChange$7", "SelectIDtoChange", "Vendor")
        b.Post(Nothing, "__EVENTTARGET", "lnkSave", "txtOldID", "T57V", "txtNewID", "T57W")
        Assert.Contains("ID has been changed successfully", b.Html)
        Assert.Equal("T57W", host.Sql("SELECT LinkedRecordID FROM ToDoTable WHERE Subject = 'Call the vendor'"))
    End Sub

    ' A rename that one table refuses (a shortcut that a deleted employee left under the new ID) changes nothing at all.
    <Fact>
    Public Sub ChangeIDThatOneTableRefusesLeavesTheEmployeeAsItWas()
        host.Sql("INSERT INTO Employee (EmployeeID, EmpLName, EmpFName, Status, IsSub) VALUES ('J39E', 'Lane', 'Lou', 'Active', 0) ON CONFLICT DO NOTHING;
                  INSERT INTO AutoComplete (EmployeeID, ACompID, ACompText) VALUES ('J39E', 'mtg', 'Meeting J39'), ('J39N', 'mtg', 'Left over') ON CONFLICT DO NOTHING;
                  DELETE FROM BQUsers WHERE EmployeeID <> 'SUPERVISOR'")
        Dim b = host.SignIn()
        b.Get("ApplicationSettings/ChangeID.aspx")
        b.Post(Nothing, "__EVENTTARGET", "SelectIDtoChange$2", "SelectIDtoChange", "Employee")
        b.Post(Nothing, "__EVENTTARGET", "lnkSave", "txtOldID", "J39E", "txtNewID", "J39N")
        Assert.DoesNotContain("ID has been changed successfully", b.Html)
        Assert.Equal("J39E|J39E", host.Sql("SELECT (SELECT EmployeeID FROM Employee WHERE EmpLName = 'Lane') || '|' || (SELECT EmployeeID FROM AutoComplete WHERE ACompText = 'Meeting J39')"))
    End Sub

    <Fact>
    Public Sub MessageIsSentListedReadAndRepliedTo()
        Dim b = host.SignIn()
        b.Get("Message/MessageCompose.aspx")
        b.Post("cmdSend", Find(b, "name=""(gridEmployee\$ctl\d+\$chkSelect)"""), "on", "txtMessage", "Budget meeting at 3")
        b.Get("MultiPurposeAJAXFunctions.aspx?operation=GETMESSAGEDATA")
        Dim id = Find(b, "MessageID=([0-9a-f-]{36})")
        Assert.Contains("Budget meeting at 3", b.Html)
        b.Get("Message/MessageList.aspx")
        Assert.Contains("MessageView.aspx?MessageID=" & id, b.Html)
        b.Get("Message/MessageView.aspx?MessageID=" & id)
        Assert.Contains("Budget meeting at 3", b.Html)
        b.Html = Regex.Replace(b.Html, "(<form[^>]*action="")[^""]*", "$1MessageCompose.aspx?ComposeType=Reply")
        b.Post("cmdReply")
        Assert.Contains("Re:", b.Html)
        Assert.Contains("1 Selected", b.Html)
    End Sub

    ' Deleting from the inbox only hides the message there; the sender still has it and its linked file.
    <Fact>
    Public Sub MessageDeletedFromTheInboxKeepsItsLinkedFile()
        Const id = "61000000-0000-4000-8000-000000000002"
        host.Sql("INSERT INTO MessageTable (MessageID, MessageDate, MessageFrom, MessageTo, MessageAction, MessageReaded, DeleteStatus, HasLinkedFiles, Message)
                  VALUES ('" & id & "', now(), 'G1S', 'SUPERVISOR', 1, 0, 0, 1, 'G1 drawings');
                  INSERT INTO LinkedFiles (LinkedFileID, LinkedRecordID, EntryType, FileURL, Description, LastUpdated, EmployeeID)
                  VALUES ('61000000-0000-4000-8000-000000000003', '" & id & "', 16, '/tmp/g1drawing.txt', 'File: g1drawing.txt', now(), 'G1S')")
        Try
            Dim b = host.SignIn()
            b.Get("Message/MessageView.aspx?MessageID=" & id)
            b.Post("cmdDelete")
            Assert.Equal("2", host.Sql("SELECT DeleteStatus FROM MessageTable WHERE MessageID = '" & id & "'"))
            Assert.Equal("1", host.Sql("SELECT COUNT(*) FROM LinkedFiles WHERE LinkedRecordID = '" & id & "'"))
        Finally
            host.Sql("DELETE FROM MessageTable WHERE MessageID = '" & id & "'; DELETE FROM LinkedFiles WHERE LinkedFileID = '61000000-0000-4000-8000-000000000003'")
        End Try
    End Sub

    ' A message between two other users is neither shown to nor deleted by a third.
    <Fact>
    Public Sub MessageBetweenOtherUsersIsNeitherShownNorDeleted()
        Const id = "61000000-0000-4000-8000-000000000004"
        host.Sql("INSERT INTO MessageTable (MessageID, MessageDate, MessageFrom, MessageTo, MessageAction, MessageReaded, DeleteStatus, Message)
                  VALUES ('" & id & "', now(), 'G1S', 'G1R', 1, 0, 0, 'G1 salary review')")
        Try
            Dim b = host.SignIn()
            b.Get("Message/MessageView.aspx?MessageID=" & id)
            Assert.DoesNotContain("G1 salary review", b.Html)
            b.Post("cmdDelete")
            Assert.Equal("0", host.Sql("SELECT DeleteStatus FROM MessageTable WHERE MessageID = '" & id & "'"))
        Finally
            host.Sql("DELETE FROM MessageTable WHERE MessageID = '" & id & "'")
        End Try
    End Sub

    <Fact>
    Public Sub TaskIsAddedAndListedForItsRecord()
        Dim b = ClientsAndEmployeesTests.NewEmployee(host.SignIn(), "T30E")
        b.Get("ToDo/TasksNew.aspx?EntryType=0&pLinkedrecordID=T30E")
        b.Post(Nothing, "__EVENTTARGET", "lnkSave", "txtSubject", "Review timesheet", "txtAssignedTo", "T30E")
        b.Get("ToDo/Tasks.aspx?EmployeeID=T30E&pParticularLinkedRecordID=T30E&EntryType=0")
        Assert.Contains("Review timesheet", b.Html)
    End Sub

    ' A general task keeps the entry type picked on the form.
    <Fact>
    Public Sub GeneralTaskIsSavedWithTheChosenEntryType()
        Dim b = host.SignIn()
        b.Get("ToDo/TasksNew.aspx?EntryType=17")
        b.Post(Nothing, "__EVENTTARGET", "lnkSave", "cmbEntryType", "3", "txtSubject", "G5 general task", "txtAssignedTo", "SUPERVISOR")
        Assert.Equal("3", host.Sql("SELECT EntryType FROM ToDoTable WHERE Subject = 'G5 general task'"))
    End Sub

    <Fact>
    Public Sub LinkedFileIsUploadedListedDownloadedAndDeleted()
        Dim b = host.SignIn()
        Dim name = "t31note" & host.DataFile & ".txt" ' the attachment folder outlives a run
        b.Get("FileAttach/UploadFile.aspx?ID=T31&Type=4")
        b.PostFile("cmdAttach", "myFile", name, Encoding.ASCII.GetBytes("contract text"))
        b.Get("FileAttach/FileAttach.aspx?ID=T31&Type=4")
        Dim fid = Find(b, "FileAttach.aspx\?FID=([0-9a-f-]{36})")
        Assert.Equal("contract text", b.Get("FileAttach/FileAttach.aspx?FID=" & fid))
        b.Get("FileAttach/LinkedDocuments.aspx")
        Assert.Contains(">" & name & "<", b.Html)
        b.Get("FileAttach/FileAttach.aspx?ID=T31&Type=4")
        b.Post(Nothing, "__EVENTTARGET", "gridFileAttach", "__EVENTARGUMENT", "Delete$0")
        b.Get("FileAttach/LinkedDocuments.aspx")
        Assert.DoesNotContain(">" & name & "<", b.Html)
    End Sub

    ' A client's only file deleted on Linked Documents, with another client's file on the page, clears the client's attached-files flag.
    <Fact>
    Public Sub DeletingAClientsOnlyLinkedFileClearsItsFlag()
        Dim b = ClientsAndEmployeesTests.NewClient(host.SignIn(), "T69A", "T69 A Inc")
        ClientsAndEmployeesTests.NewClient(b, "T69B", "T69 B Inc")
        Dim name = "t69a" & host.DataFile & ".txt"
        b.Get("FileAttach/UploadFile.aspx?ID=T69A&Type=4")
        b.PostFile("cmdAttach", "myFile", name, Encoding.ASCII.GetBytes("a"))
        b.Get("FileAttach/UploadFile.aspx?ID=T69B&Type=4")
        b.PostFile("cmdAttach", "myFile", "t69b" & host.DataFile & ".txt", Encoding.ASCII.GetBytes("b"))
        Assert.Equal("-1", host.Sql("SELECT HasLinkedFiles FROM Client WHERE ClientID = 'T69A'"))
        b.Get("FileAttach/LinkedDocuments.aspx")
        b.Post(Nothing, "__EVENTTARGET", Find(b, ">" & name & "<[\s\S]*?__doPostBack\((?:'|&#39;)([^'&]+)(?:'|&#39;)[^>]*>Delete<"))
        Assert.Equal("0", host.Sql("SELECT HasLinkedFiles FROM Client WHERE ClientID = 'T69A'"))
    End Sub

    ' Sorted by Item ID, the next page of Linked Documents goes on in Item ID order (the files were added the other way round),
    ' after the first page's 15.
    <Fact>
    Public Sub LinkedDocumentsNextPageKeepsTheSortChosen()
        host.Sql("INSERT INTO LinkedFiles (LinkedFileID, LinkedRecordID, EntryType, FileURL, EmployeeID, LastUpdated)
                  SELECT ('75000000-0000-0000-0000-0000000000' || lpad(i::text, 2, '0'))::uuid, 'A75R' || lpad((21 - i)::text, 2, '0'), 4, 'f' || i || '.txt', 'SUPERVISOR', now()
                  FROM generate_series(1, 20) i ON CONFLICT DO NOTHING")
        Try
            Dim b = host.SignIn()
            b.Get("FileAttach/LinkedDocuments.aspx")
            b.Post(Nothing, "__EVENTTARGET", Find(b, "(gridLinkedDocuments\$ctl\d+\$ctl\d+)[^>]*>Item ID<"))
            Assert.Contains("<td>A75R15</td>", b.Html) ' a page shows the 15 rows it fetches
            b.Post(Nothing, "__EVENTTARGET", Find(b, "(gridLinkedDocuments\$ctl\d+\$ctl\d+)[^>]*>&gt;<"))
            Dim ids = Regex.Matches(b.Html, "<td>(A75R\d\d)</td>").Cast(Of Match)().Select(Function(m) m.Groups(1).Value).ToArray()
            Assert.Contains("A75R20", ids)
            Assert.Equal(ids.OrderBy(Function(i) i).ToArray(), ids)
        Finally
            host.Sql("DELETE FROM LinkedFiles WHERE LinkedRecordID LIKE 'A75R%'") ' the other cases look for their files on the first page
        End Try
    End Sub

    <Fact>
    Public Sub FindListsMatchingEmployees()
        Dim b = ClientsAndEmployeesTests.NewEmployee(host.SignIn(), "T32E")
        b.Get("Wbfrm_Find.aspx")
        b.Post(Nothing, "__EVENTTARGET", "lb_DataTables", "lb_DataTables", "Employee")
        b.Post("cmdFind", "ckb_1", "on", "txt_keyword1", "T32", "cmbMatch1", "Start of Field")
        Assert.EndsWith("Wbfrm_result.aspx", b.Url)
        Assert.Contains(">T32E<", b.Html)
    End Sub

    ' "All fields" (the default) puts every column under LIKE, the entry's date and amounts too.
    <Fact>
    Public Sub FindListsAnExpenseByAWordOfItsDescriptionInAllFields()
        host.Sql("INSERT INTO ExpenseLog (ELID, EmployeeID, ELDate, ELUnits, ELDescription) VALUES ('36a00000-0000-0000-0000-000000000001', 'SUPERVISOR', current_date, 2, 'Ferry crossing')")
        Try
            Dim b = host.SignIn()
            b.Get("Wbfrm_Find.aspx")
            b.Post(Nothing, "__EVENTTARGET", "lb_DataTables", "lb_DataTables", "Expense Log")
            b.Post("cmdFind", "ckb_1", "on", "txt_keyword1", "ferry")
            Assert.Contains(">Ferry crossing<", b.Html)
            Assert.Contains("TimeExpense/EL1.aspx?ShowSubmittedEmpID=SUPERVISOR", b.Html)
        Finally
            host.Sql("DELETE FROM ExpenseLog WHERE ELID = '36a00000-0000-0000-0000-000000000001'")
        End Try
    End Sub

    ' With security on, an employee who may read only their own time finds only their own entries, with the
    ' show-all option (no keyword) and with two criteria joined by Or.
    <Fact>
    Public Sub FindListsOnlyTheEmployeesOwnTimeEntriesWhenSecurityIsOn()
        Dim b = ClientsAndEmployeesTests.NewEmployee(host.SignIn(), "T65R")
        b.Get("UserManagement.aspx")
        b.Post(Nothing, "__EVENTTARGET", "ddRows", "ddRows", "100")
        Dim row = Regex.Match(b.Html, "name=""(igridWebUsers\$ctl\d+)\$ichkWebUsers""[^<]*</td><td>T65R<").Groups(1).Value
        b.Post("ibtnSave", row & "$ichkWebUsers", "on")
        host.Sql("INSERT INTO TimeEntry (TEID, EmployeeID, TEDate, TEHours, TEDescription) VALUES ('65a00000-0000-0000-0000-000000000001', 'T65R', current_date, 1, 'Own survey'), ('65a00000-0000-0000-0000-000000000002', 'SUPERVISOR', current_date, 1, 'Other survey')")
        b.Get("Employee/Security.aspx")
        b.Post("btnSave", "chkSecurity", "on")
        Try
            Dim clerk = host.SignIn("T65R", "T65R")
            For Each criteria In {New String() {"chk_optall", "Selected field", "ddl_values", "TEDescription"}, New String() {"ckb_1", "on", "txt_keyword1", "survey", "ckb_2", "on", "txt_keyword2", "none", "chk1", "Or"}}
                clerk.Get("Wbfrm_Find.aspx")
                clerk.Post(Nothing, "__EVENTTARGET", "lb_DataTables", "lb_DataTables", "Time Entry")
                clerk.Post("cmdFind", criteria)
                Assert.Contains(">Own survey<", clerk.Html)
                Assert.DoesNotContain(">Other survey<", clerk.Html)
            Next
        Finally
            b.Post("btnSave", "chkSecurity", Nothing)
            host.Sql("DELETE FROM TimeEntry WHERE TEID IN ('65a00000-0000-0000-0000-000000000001', '65a00000-0000-0000-0000-000000000002')")
        End Try
    End Sub

    <Fact>
    Public Sub AutoCompleteEntryIsSaved()
        Dim b = host.SignIn()
        b.Get("ApplicationSettings/AutoComplete.aspx")
        b.Post("cmdNew")
        b.Post("cmdSave", "txtAutoCompID", "ty", "txtAutoCompText", "Thank you for your business")
        b.Get("ApplicationSettings/AutoComplete.aspx")
        Assert.Contains(">Thank you for your business<", b.Html)
    End Sub

    <Fact>
    Public Sub AutoCompleteEditIsStoredUnderItsIDAsSpelt()
        ' The update finds the ID through COLLATE SQL_Latin1_General_CP1_CS_AS: another user's "TW" is left alone.
        host.Sql("INSERT INTO AutoComplete (EmployeeID, ACompID, ACompText, isShared) VALUES ('T31E', 'TW', 'Other user', 0)")
        Dim b = host.SignIn()
        b.Get("ApplicationSettings/AutoComplete.aspx")
        b.Post("cmdNew")
        b.Post("cmdSave", "txtAutoCompID", "tw", "txtAutoCompText", "Thanks")
        b.Post(Nothing, "__EVENTTARGET", Find(b, "<td>tw</td><td><a href=""javascript:__doPostBack\(&#39;([^&]+)&#39;"))
        b.Post("cmdSave", "txtAutoCompText", "Thanks a lot")
        Assert.Equal("Thanks a lot", host.Sql("SELECT ACompText FROM AutoComplete WHERE EmployeeID = 'SUPERVISOR' AND ACompID = 'tw'"))
        Assert.Equal("Other user", host.Sql("SELECT ACompText FROM AutoComplete WHERE EmployeeID = 'T31E'"))
    End Sub

    <Fact>
    Public Sub AutoCompleteEditOfAnotherUsersSharedEntryKeepsItsOwner()
        host.Sql("INSERT INTO AutoComplete (EmployeeID, ACompID, ACompText, isShared) VALUES ('T41E', 'tq', 'Shared text', -1)")
        Dim b = host.SignIn()
        b.Get("ApplicationSettings/AutoComplete.aspx")
        b.Post(Nothing, "__EVENTTARGET", Find(b, "<td>tq</td><td><a href=""javascript:__doPostBack\(&#39;([^&]+)&#39;"))
        b.Post("cmdSave", "txtAutoCompText", "Shared text, edited")
        Assert.Equal("T41E|Shared text, edited", host.Sql("SELECT EmployeeID || '|' || ACompText FROM AutoComplete WHERE ACompID = 'tq'"))
    End Sub

    <Fact>
    Public Sub PickListsAndTypeAheadServeEmployees()
        Dim b = ClientsAndEmployeesTests.NewEmployee(host.SignIn(), "T33E")
        Dim json = b.Get("TimeExpense/ListHandler.ashx?txtBx=1&ReqObj=0&flts=False")
        Assert.Contains("""ID"":""T33E |. Smith |. Ann""", json)
        Assert.Contains("T33E", b.Get("TimeExpense/ListHandler.ashx?PageNumber=1"))
        b.Get("TimeExpense/BRINOMEXAjax.ashx?operation=REFRESHACTIVITYCODELIST&senderid=SHEETVIEW&employeeid=SUPERVISOR&projectid=&activityid=&expenseid=&filteron=False")
        Assert.StartsWith("TCSV |. ", b.Html)
        Assert.Equal("[{""ID"":""T33E |. Ann Smith |. EMP""}]", b.Get("ServerEngines/ActEngine.aspx?ids=T33&SnName=TcSVEmpVenTableAJAX"))
    End Sub

    <Fact>
    Public Sub EmployeePickListPagesListEachEmployeeOnce()
        ' IDs that sort first, added last-first: the table's own order is not the list's. Taken out again, as they
        ' would push other tests' rows off the first page of lists.
        host.Sql(String.Concat(Enumerable.Range(1, 31).Reverse().Select(Function(n) "INSERT INTO Employee (EmployeeID, EmpLName, Status, IsSub) VALUES ('A39L" & n.ToString("00") & "', 'Pick', 'Active', 0) ON CONFLICT DO NOTHING;")))
        Try
            Dim b = host.SignIn()
            Dim ids = Function(json As String) Regex.Matches(json, """ID"":""([^""]+)""").Cast(Of Match)().Select(Function(m) m.Groups(1).Value)
            Dim listed = ids(b.Get("TimeExpense/ListHandler.ashx?txtBx=1&ReqObj=0&flts=False")).ToList()
            For page = 2 To CInt(Find(b, """PageData"":""(\d+),"))
                listed.AddRange(ids(b.Get("TimeExpense/ListHandler.ashx?PageNumber=" & page)))
            Next
            Assert.Equal(listed.Count, listed.Distinct().Count())
            Assert.Equal(Enumerable.Range(1, 31).Select(Function(n) "A39L" & n.ToString("00")), listed.Where(Function(id) id.StartsWith("A39L")).Select(Function(id) id.Substring(0, 6)))
        Finally
            host.Sql("DELETE FROM Employee WHERE EmployeeID LIKE 'A39L%'")
        End Try
    End Sub

    ' The simple time card lists every activity: a new data file's GEN activities among them.
    <Fact>
    Public Sub TimeCardTypeAheadListsTheGeneralActivities()
        Dim b = host.SignIn()
        b.Get("TimeExpense/SimpleTE.aspx")
        b.Get("TimeExpense/BRINOMEXAjax.ashx?operation=REFRESHACTIVITYCODELIST&senderid=SHEETVIEW&employeeid=SUPERVISOR&projectid=&activityid=&expenseid=&filteron=False")
        Assert.Contains("""ID"":""GEN:VAC |. Vacation |. NB |. 0.0000""", b.Get("ServerEngines/ActEngine.aspx?ids=GEN:&SnName=TcSVActivityTableAJAX"))
    End Sub

    ' The report chooser keeps its project list in the session; the report filters' type-ahead reads it.
    <Fact>
    Public Sub ReportFilterTypeAheadListsTheProjectsStartingWithTheTypedText()
        host.Sql("INSERT INTO Project (ProjectID, ProjectName, ProjectStatus) VALUES ('RF1', 'Filter one', 'Active'), ('RF2', 'Filter two', 'Active') ON CONFLICT DO NOTHING")
        Dim b = host.SignIn()
        b.Get("ReportCenter/Reports.aspx")
        b.Post(Nothing, "__EVENTTARGET", "LinkButtonEmp")
        Assert.Equal("[{""ProjectID"":""RF2 |. Filter two""}]", b.Get("ServerEnginesRpt/getProjects.aspx?ids=RF2&SnName=Rpt_ProjectTable"))
    End Sub

    ' Billing review's locks (BRID) on time entries are released; a processed ('P') entry keeps its status.
    <Fact>
    Public Sub ProgressPageReleasesTheBillingReviewLocks()
        host.Sql("INSERT INTO TimeEntry (TEID, EmployeeID, TEDate, TEBillStatus, BRID) VALUES
                  ('42000000-0000-0000-0000-000000000001', 'SUPERVISOR', current_date, 'B', '42000000-0000-0000-0000-0000000000ff'),
                  ('42000000-0000-0000-0000-000000000002', 'SUPERVISOR', current_date, 'P', '42000000-0000-0000-0000-0000000000ff')")
        Try
            host.SignIn().Get("Billing/Progress.aspx?ResetBrID=1")
            Assert.Equal("N||P|", host.Sql("SELECT string_agg(TEBillStatus || '|' || coalesce(BRID::text, ''), '|' ORDER BY TEID) FROM TimeEntry WHERE TEID::text LIKE '42000000%'"))
        Finally
            host.Sql("DELETE FROM TimeEntry WHERE TEID::text LIKE '42000000%'")
        End Try
    End Sub

    <Fact>
    Public Sub HomeSummaryShowsTimeAndExpense()
        Dim html = host.SignIn().Get("GetSummary.aspx?path=SUPERVISOR")
        Assert.Contains("<u>Time Summary</u>", html)
        Assert.Contains("<td>Month</td>", html)
    End Sub

    <Fact>
    Public Sub TermEditedToMoreThanAYearOfGraceDaysIsNotSaved()
        Dim b = host.SignIn()
        b.Get("ApplicationSettings/Terms.aspx")
        Dim row = Find(b, "name=""(gridTerm\$ctl\d+)\$txtNewName""")
        b.Post(Nothing, "__EVENTTARGET", row & "$lnkInsert", row & "$txtNewName", "G7 Net 30", row & "$txtNewDays", "30")
        b.Post(Nothing, "__EVENTTARGET", Find(b, ">G7 Net 30<[\s\S]*?__doPostBack\(&#39;(gridTerm\$ctl\d+\$ctl\d+)&#39;"))
        Dim edit = Find(b, "name=""(gridTerm\$ctl\d+)\$txtEditDays""")
        b.Post(Nothing, "__EVENTTARGET", Find(b, "(gridTerm\$ctl\d+\$ctl\d+)&#39;,&#39;&#39;\)"">Update"), edit & "$txtEditDays", "400")
        Assert.Equal("30", host.Sql("SELECT GraceDays FROM TermsTable WHERE Name = 'G7 Net 30'"))
    End Sub
End Class
