' Checks the signed-in frame, the permission gate, record tasks, user preferences and report
' e-mail by driving the site through Browser and Chrome sessions and reading the database with
' host.Sql. The mail tests follow one order: UseMailSink first points the program's SMTP rows at
' the local sink, the test then sets off a mail, and MailWithSubject polls the sink's log for that
' message by subject. The "WebSuite" collection hands every test the same host and keeps these
' tests from running in parallel with the others in that collection.
Imports System.IO
Imports System.Text.RegularExpressions
Imports Xunit

''' <summary>The frame's message count and menu by permission, refused screens, the version, tasks of a record,
''' user preferences and the e-mail they switch on, and e-mail from the report viewer.</summary>
<Collection("WebSuite")>
Public Class FrameTasksMailTests
    Private ReadOnly host As WebSuiteHost

    Public Sub New(host As WebSuiteHost)
        Me.host = host
    End Sub

    ''' <summary>Points the program's SMTP settings at the test copy's mail sink.</summary>
    Private Sub UseMailSink()
        ' The ON CONFLICT upsert lets every mail test call this again: rows already present are
        ' overwritten rather than failing on the ParamName key, and the port is read from
        ' WebSuiteHost.SmtpPort at call time.
        host.Sql("INSERT INTO BQSTable (ParamName, ParamValue) VALUES ('BQWS2009_SMTPOUTGOINGMAILSERVER', '127.0.0.1'), ('BQWS2009_SMTPPORTNO', '" & WebSuiteHost.SmtpPort & "'), " &
                 "('BQWS2009_SMTPDELIVERYMETHOD', '1'), ('BQWS2009_SMTPAUTHTYPE', '1'), ('BQWS2009_SMTPUSESSL', '0'), ('BQWS2009_SMTPOUTGOINGEMAILADD', 'office@acme.test') " &
                 "ON CONFLICT (ParamName) DO UPDATE SET ParamValue = EXCLUDED.ParamValue")
    End Sub

    ''' <summary>The mail the sink received with the given subject (waits a little for it), or "".</summary>
    Private Shared Function MailWithSubject(subject As String) As String
        ' The log path includes the host's port, so each running host reads its own sink log.
        Dim log = Path.Combine(WebSuiteHost.Root, "run", WebSuiteHost.Port.ToString(), "smtp.log")
        ' Up to 20 reads 500 ms apart give the mail about 10 seconds to arrive before "" is
        ' returned.
        For i = 1 To 20
            ' Singleline lets .*? cross lines, while the tempered group cannot pass an END
            ' MESSAGE, so a Subject line is only paired with the MESSAGE FOLLOWS of its own block.
            ' The escaped subject matches literally, and the first matching message in the log
            ' wins.
            Dim m = Regex.Match(File.ReadAllText(log), "MESSAGE FOLLOWS -+\r?\n((?:(?!END MESSAGE).)*?Subject: " & Regex.Escape(subject) & "\r?\n.*?)-+ END MESSAGE", RegexOptions.Singleline)
            If m.Success Then Return m.Groups(1).Value
            Threading.Thread.Sleep(500)
        Next
        Return ""
    End Function

    <Fact>
    Public Sub LoginPageAndFrameShowTheVersionAndTheFrameTheUnreadCount()
        host.EnsureDataFile()
        Dim login As New Browser()
        login.Get("Default.aspx")
        Assert.Equal("Version: 13.0.0.0", login.Text("lblVersion"))
        Dim b = host.SignIn()
        b.Get("Message/MessageCompose.aspx")
        ' The row prefix is that of the grid row whose next cell is SUPERVISOR, so the message
        ' goes to the signed-in user.
        Dim row = Regex.Match(b.Html, "name=""(gridEmployee\$ctl\d+)\$chkSelect""[^<]*</td><td>SUPERVISOR<").Groups(1).Value
        b.Post("lnkSend", row & "$chkSelect", "on", "txtMessage", "T28 hello")
        b.Get("wbFrmMain.aspx")
        Assert.Equal("Version: 13.0.0.0", b.Text("lblVersion"))
        ' The expected count is read at check time, so unread messages left by other tests count
        ' as well.
        Dim unread = host.Sql("SELECT COUNT(*) FROM MessageTable WHERE MessageTo = 'SUPERVISOR' AND MessageReaded = 0 AND DeleteStatus <> 2")
        Assert.Equal("Messages (" & unread & ")", b.Text("lnkMessages"))
        ' The attribute is HTML-encoded, so the quotes around the page path appear as &#39;.
        Assert.Contains("pageLoad(&#39;Message/MessageList.aspx&#39;)", Regex.Match(b.Html, "<a id=""lnkMessages""[^>]*>").Value)
    End Sub

    <Fact>
    Public Sub ARefusedScreenShowsThePermissionMessageAndItsTabAlerts()
        Dim b = ClientsAndEmployeesTests.NewEmployee(host.SignIn(), "T28S")
        b.Get("Employee/Security.aspx?EmpID=T28S")
        ' A Nothing value leaves that module's box unposted, so it is saved unticked.
        b.Post("btnSave", "GrdModule$ctl06$CheckBox1", Nothing)
        b.Get("UserManagement.aspx")
        b.Post(Nothing, "__EVENTTARGET", "ddRows", "ddRows", "100")
        Dim row = Regex.Match(b.Html, "name=""(igridWebUsers\$ctl\d+)\$ichkWebUsers""[^<]*</td><td>T28S<").Groups(1).Value
        b.Post("ibtnSave", row & "$ichkWebUsers", "on")
        b.Get("Employee/Security.aspx")
        b.Post("btnSave", "chkSecurity", "on")
        ' The security switch set just above is site-wide, so the Finally posts it off again from
        ' b's Security page even when an assertion fails.
        Try
            Dim clerk = host.SignIn("T28S", "T28S")
            Assert.Contains("showSecurityAlert", Regex.Match(clerk.Html, "<a id=""tab_client""[^>]*>").Value)
            clerk.Get("Client/Client.aspx")
            Assert.Contains("alert('You do not have permission to use this screen.')", clerk.Html)
        Finally
            b.Post("btnSave", "chkSecurity", Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub ATaskAddedFromARecordsListIsListedThere()
        Dim b = host.SignIn()
        b.Get("ToDo/Tasks.aspx?ClientID=T28C&pParticularLinkedRecordID=T28C&EntryType=2")
        b.Post("lnkNew")
        b.Post("lnkUpdate", "txtSubject", "T28 call back", "txtAssignedTo", "SUPERVISOR")
        ' The list is fetched again with the same query string to see the saved task under record
        ' T28C.
        b.Get("ToDo/Tasks.aspx?ClientID=T28C&pParticularLinkedRecordID=T28C&EntryType=2")
        Assert.Contains("T28 call back", b.Html)
        Assert.Equal("T28C", host.Sql("SELECT LinkedRecordID FROM ToDoTable WHERE Subject = 'T28 call back'"))
    End Sub

    <Fact>
    Public Sub ANotificationSavedOnThePreferencesPageMakesANewTaskEmailItsAssignee()
        ' Called before anything can send mail, so the sink settings are in place.
        UseMailSink()
        Dim b = ClientsAndEmployeesTests.NewEmployee(host.SignIn(), "T28M")
        host.Sql("UPDATE Employee SET EmpEmail = 't28m@acme.test' WHERE EmployeeID = 'T28M'")
        b.Get("ApplicationSettings/UserPreference.aspx")
        b.Post("lnkSave", "chkNotifyToDo", "on")
        b.Get("ApplicationSettings/UserPreference.aspx")
        Assert.Matches("id=""chkNotifyToDo""[^>]*checked", b.Html)
        b.Get("ToDo/Tasks.aspx")
        b.Post("lnkNew")
        b.Post("lnkUpdate", "txtSubject", "T28 mail task", "txtAssignedTo", "T28M")
        Dim mail = MailWithSubject("SUPERVISOR has assigned a new ToDo task to you")
        Assert.Contains("To: t28m@acme.test", mail)
        Assert.Contains("SUPERVISOR has assigned T28 mail task task to you", mail)
    End Sub

    <Fact>
    Public Sub AnEmailFromTheViewerOfAListScreenPrintCarriesThatReport()
        UseMailSink()
        Dim b = ClientsAndEmployeesTests.NewClient(host.SignIn(), "T28R", "T28 Reports Inc")
        b.Get("Client/ClientContact.aspx?cliID=T28R")
        b.Post("cmdPrint")
        b.Get("ReportCenter/Report_View.aspx")
        ' FileName names the report to export as the attachment, and the print and viewer visits
        ' just before are what give the page a report to export.
        b.Get("GlobalEmail.aspx?EmailType=0&FileName=ClientContactList&EasyName=T28%20contacts")
        b.Post("btnSend", "txtTo", "t28r@acme.test", "txtMessage", "")
        Dim mail = MailWithSubject("T28 contacts")
        Assert.Contains("filename=ClientContactList.pdf", mail)
        ' The attachment is the base64 block after the blank line that follows its filename
        ' header. It is decoded as UTF-8, so the exported file can be searched as text.
        Dim report = Text.Encoding.UTF8.GetString(Convert.FromBase64String(Regex.Match(mail, "filename=ClientContactList.pdf\r?\n\r?\n([A-Za-z0-9+/=\r\n]+)").Groups(1).Value))
        Assert.Contains("<h2>Client Contact List.rpt</h2>", report)
        Assert.Contains("T28R", report)
        ' With only a copy address, as the page lets it, it goes too.
        b.Get("GlobalEmail.aspx?EmailType=0&FileName=ClientContactList&EasyName=T28%20copy")
        ' Only the copy box is posted, with no To address.
        b.Post("btnSend", "txtCC", "t28c@acme.test", "txtMessage", "")
        Assert.Contains("filename=ClientContactList.pdf", MailWithSubject("T28 copy"))
        ' With no report to export there is no file to attach: the page says so.
        Dim other = host.SignIn()
        other.Get("GlobalEmail.aspx?EmailType=0&FileName=Nothing&EasyName=T28%20none")
        other.Post("btnSend", "txtTo", "t28r@acme.test")
        Assert.Contains("alert('Unable to send email", other.Html)
    End Sub

    ' A file attached through the upload pop-up is listed, ticked, on the e-mail; unticked, it is left out of the e-mail, and the report goes.
    <Fact>
    Public Sub AFileAttachedToAnEmailIsListedAndLeftOutWhenUnticked()
        UseMailSink()
        ClientsAndEmployeesTests.NewClient(host.SignIn(), "T37M", "T37 Mail Inc")
        ' A fixed name in the temp folder, overwritten on each run.
        Dim note = Path.Combine(Path.GetTempPath(), "t37note.txt")
        File.WriteAllText(note, "note")
        Using c = Chrome.SignIn(host)
            c.Open("Client/ClientContact.aspx?cliID=T37M")
            c.ClickAndWait("#cmdPrint")
            ' The report window Print opens is closed, so that the upload pop-up is the one switched to below.
            Dim contacts = c.SwitchWindow()
            c.Run("window.close()")
            c.SwitchWindow(contacts)
            c.Open("ReportCenter/Report_View.aspx")
            c.Open("GlobalEmail.aspx?EmailType=0&FileName=ClientContactList&EasyName=T37%20attach")
            c.Click("#lnkAttach")
            ' The no-argument SwitchWindow moves to the pop-up and returns the window it left,
            ' which SwitchWindow(main) later returns to.
            Dim main = c.SwitchWindow()
            c.Type("#myFile", note)
            c.Click("#cmdAttach")
            c.SwitchWindow(main)
            ' The wait lasts until the upload is listed and ticked on the e-mail page, so the
            ' click that follows unticks it.
            c.WaitFor("var x = document.querySelector('#pnlUserAttachments input'); return x != null && x.checked && x.parentNode.textContent.indexOf('t37note') >= 0")
            c.Click("#pnlUserAttachments input")
            c.Type("#txtTo", "t37m@acme.test")
            c.ClickAndWait("#btnSend")
            Assert.Empty(c.Errors())
        End Using
        Dim mail = MailWithSubject("T37 attach")
        Assert.Contains("filename=ClientContactList.pdf", mail)
        ' The report is still attached while the note's name appears nowhere in the message.
        Assert.DoesNotContain("t37note", mail)
    End Sub
End Class
