' Drives the submit dialog from the time card sheet. Each test seeds a client, project and
' activity through host.Sql, enters time on TC1_AJAX.aspx and ticks rows found in the returned
' HTML. It then posts lnkSubmit to reach SubmitForm.aspx and lnkOK with a choice, and reads
' TimeEntry and WorkFlow back with SQL. The two tests use separate ids (SB… and G7…), so their
' rows do not collide in the shared data file.
Imports System.Text.RegularExpressions
Imports Xunit

''' <summary>The submit dialog as reached from the time screens.</summary>
<Collection("WebSuite")>
Public Class SubmitTests
    Private ReadOnly host As WebSuiteHost

    Public Sub New(host As WebSuiteHost)
        Me.host = host
    End Sub

    <Fact>
    Public Sub SheetViewSubmitsATimeEntryToTheProjectManagerAndWithdrawsIt()
        ' The DO block sets every numeric column left NULL in client, project and activity to 0,
        ' across all rows of those tables. The table names are lower-case because
        ' information_schema holds unquoted PostgreSQL names that way.
        host.Sql("INSERT INTO Client (ClientID) VALUES ('SBC1');" &
                 "INSERT INTO Project (ProjectID, ClientID, ProjectName, ProjectStatus, ProjectConType, EmployeeID) VALUES ('SBP1', 'SBC1', 'Submit', 'Active', 'Hourly', 'SBMGR');" &
                 "INSERT INTO Activity (ActivityID, ActivityCode, ActivitySub, ActivityDescription, ActivityBillable, DefaultGroupID) VALUES ('SB:DES', 'SB', 'DES', 'Design', -1, 'ALL');" &
                 "DO $$ DECLARE t text; c text; BEGIN FOR t, c IN SELECT table_name, column_name FROM information_schema.columns " &
                 "WHERE table_name IN ('client', 'project', 'activity') AND data_type IN ('smallint', 'integer', 'numeric', 'double precision') LOOP " &
                 "EXECUTE format('UPDATE %I SET %I = 0 WHERE %I IS NULL', t, c, c); END LOOP; END $$;")
        ' The project manager: a web user who may not read other employees' time (time card right 4).
        Dim b = ClientsAndEmployeesTests.NewEmployee(host.SignIn(), "SBMGR")
        b.Get("UserManagement.aspx")
        ' Shows 100 rows so that SBMGR's row is in the HTML the next regex searches.
        b.Post(Nothing, "__EVENTTARGET", "ddRows", "ddRows", "100")
        ' Finds the web-user checkbox that ends the cell just before the one reading SBMGR, and
        ' ticks it. The name prefix is the grid's generated ctl index.
        b.Post("ibtnSave", Regex.Match(b.Html, "name=""(igridWebUsers\$ctl\d+)\$ichkWebUsers""[^<]*</td><td>SBMGR<").Groups(1).Value & "$ichkWebUsers", "on")
        host.Sql("INSERT INTO SecurityTable (ModuleID, EmployeeID, Settings) VALUES (8, 'SBMGR', '1|1|1|1|0|1|1|1|1|1|1|1|1|0|1|1|1|1|1|1|1|0|') " &
                 "ON CONFLICT (EmployeeID, ModuleID) DO UPDATE SET Settings = EXCLUDED.Settings")
        b.Get("TimeExpense/TC1_AJAX.aspx")
        b.Post("cmdNew")
        ' The project's manager is SBMGR (its EmployeeID above), which is whom the assertions
        ' below expect the rbProjManager choice to reach.
        b.Post("cmdSave", "txtEmpProj", "SUPERVISOR", "txtEmpProj2", "SBP1", "txtActivity", "SB:DES", "txtaHours", "2", "txtTEDescription", "Submit me")
        b.Post("cmdRefresh")
        ' The inner match runs from a row's opening tag to the description without crossing a row
        ' end, so it is the row holding the entry. The outer match takes that row's control
        ' prefix, e.g. gridTE$ctl03, to name its checkbox.
        Dim r = Regex.Match(Regex.Match(b.Html, "(?s)<tr[^>]*>(?:(?!</tr>).)*Submit me").Value, "gridTE\$ctl\d+").Value
        b.Post(Nothing, "__EVENTTARGET", "lnkSubmit", r & "$chkSelected", "on")
        Assert.Contains("TimeExpense/SubmitForm.aspx", b.Url)
        b.Post(Nothing, "__EVENTTARGET", "lnkOK", "grpSubmit", "rbProjManager")
        Dim teid = host.Sql("SELECT TEID FROM TimeEntry WHERE TEDescription = 'Submit me'")
        ' Status and approver are joined into one string, e.g. "1|SBMGR": status 1 and the chosen
        ' approver.
        Assert.Equal("1|SBMGR", host.Sql("SELECT ApprovalStatus || '|' || ApprovedBy FROM TimeEntry WHERE TEID = '" & teid & "'"))
        Assert.Equal("1", host.Sql("SELECT COUNT(*) FROM WorkFlow WHERE LinkedRecordID = '" & teid & "'"))
        b.Get("Workflow/frmWorkflow.aspx")
        b.Post(Nothing, "__EVENTTARGET", "lnkRefresh")
        Assert.Matches("(?s)gridWorkFlow\$ctl\d+\$ctl00(?:(?!</tr>).)*Time Entry", b.Html)
        ' The workflow row is sent to the chosen approver, whose inbox lists it once security is on.
        Assert.Equal("SBMGR", host.Sql("SELECT SentTo FROM WorkFlow WHERE LinkedRecordID = '" & teid & "'"))
        Dim admin = host.SignIn()
        admin.Get("Employee/Security.aspx")
        admin.Post("btnSave", "chkSecurity", "on")
        Try
            Dim manager = host.SignIn("SBMGR", "SBMGR")
            manager.Get("Workflow/frmWorkflow.aspx")
            manager.Post(Nothing, "__EVENTTARGET", "lnkRefresh")
            Assert.Matches("(?s)gridWorkFlow\$ctl\d+\$ctl00(?:(?!</tr>).)*Time Entry", manager.Html)
        Finally
            ' Posting Nothing removes chkSecurity from the form, as an unticked box sends nothing,
            ' so security is turned off even when the check above fails.
            admin.Post("btnSave", "chkSecurity", Nothing)
        End Try
        ' Withdrawn through the dialog: the workflow logs the withdrawal (action 0) with the dialog's memo.
        b.Get("TimeExpense/TC1_AJAX.aspx")
        b.Post("cmdRefresh")
        ' The row is found again after the refresh rather than reusing r, since the grid's control
        ' index comes from the page just loaded.
        r = Regex.Match(Regex.Match(b.Html, "(?s)<tr[^>]*>(?:(?!</tr>).)*Submit me").Value, "gridTE\$ctl\d+").Value
        b.Post(Nothing, "__EVENTTARGET", "lnkSubmit", r & "$chkSelected", "on")
        b.Post(Nothing, "__EVENTTARGET", "lnkOK", "grpSubmit", "rbUnSubmit", "txtMemo", "not yet")
        Assert.Equal("0", host.Sql("SELECT ApprovalStatus FROM TimeEntry WHERE TEID = '" & teid & "'"))
        Assert.Equal("not yet", host.Sql("SELECT Notes FROM WorkFlow WHERE LinkedRecordID = '" & teid & "' AND WorkFlowAction = 0"))
    End Sub

    ' A never-submitted entry (no approval status) in the selection does not stop the submitted one from being withdrawn.
    <Fact>
    Public Sub WithdrawingASubmittedEntryTogetherWithANeverSubmittedOneWithdrawsIt()
        host.Sql("INSERT INTO Client (ClientID) VALUES ('G7C');" &
                 "INSERT INTO Project (ProjectID, ClientID, ProjectName, ProjectStatus, ProjectConType, EmployeeID) VALUES ('G7P', 'G7C', 'Withdraw', 'Active', 'Hourly', 'SUPERVISOR');" &
                 "INSERT INTO Activity (ActivityID, ActivityCode, ActivitySub, ActivityDescription, ActivityBillable, DefaultGroupID) VALUES ('G7:DES', 'G7', 'DES', 'Design', -1, 'ALL');" &
                 "DO $$ DECLARE t text; c text; BEGIN FOR t, c IN SELECT table_name, column_name FROM information_schema.columns " &
                 "WHERE table_name IN ('client', 'project', 'activity') AND data_type IN ('smallint', 'integer', 'numeric', 'double precision') LOOP " &
                 "EXECUTE format('UPDATE %I SET %I = 0 WHERE %I IS NULL', t, c, c); END LOOP; END $$;")
        Dim b = host.SignIn()
        b.Get("TimeExpense/TC1_AJAX.aspx")
        For Each d In {"G7 sent", "G7 draft"}
            b.Post("cmdNew")
            b.Post("cmdSave", "txtEmpProj", "SUPERVISOR", "txtEmpProj2", "G7P", "txtActivity", "G7:DES", "txtaHours", "1", "txtTEDescription", d)
        Next
        ' Sets the two states directly: one entry submitted to SUPERVISOR, one with no approval
        ' status at all.
        host.Sql("UPDATE TimeEntry SET ApprovalStatus = 1, ApprovedBy = 'SUPERVISOR' WHERE TEDescription = 'G7 sent';" &
                 "UPDATE TimeEntry SET ApprovalStatus = NULL WHERE TEDescription = 'G7 draft'")
        b.Post("cmdRefresh")
        ' Checkbox names come out in the order draft, sent; both are ticked in one post.
        Dim rows = {"G7 draft", "G7 sent"}.Select(Function(d) Regex.Match(Regex.Match(b.Html, "(?s)<tr[^>]*>(?:(?!</tr>).)*" & d).Value, "gridTE\$ctl\d+").Value & "$chkSelected").ToArray()
        b.Post(Nothing, "__EVENTTARGET", "lnkSubmit", rows(0), "on", rows(1), "on")
        b.Post(Nothing, "__EVENTTARGET", "lnkOK", "grpSubmit", "rbUnSubmit")
        Assert.Equal("0", host.Sql("SELECT ApprovalStatus FROM TimeEntry WHERE TEDescription = 'G7 sent'"))
    End Sub
End Class
