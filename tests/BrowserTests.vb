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

    <Fact>
    Public Sub ProjectCenterMemoIsStored()
        host.Sql("INSERT INTO Project (ProjectID, ProjectName, ProjectStatus) VALUES ('T27M', 'Memo project', 'Active') ON CONFLICT DO NOTHING")
        Using c = Chrome.SignIn(host)
            c.Open("ProjectCenter/frmProjectCenterDetailsView.aspx?ProjectID=T27M")
            c.Type("#txtMemo", "Call the client on Monday")
            c.Click("#lnkSaveMemo")
            For i = 1 To 50
                If host.Sql("SELECT ProjectMemo FROM Project WHERE ProjectID = 'T27M'") <> "" Then Exit For
                Threading.Thread.Sleep(100)
            Next
            Assert.Equal("Call the client on Monday", host.Sql("SELECT ProjectMemo FROM Project WHERE ProjectID = 'T27M'"))
        End Using
    End Sub
End Class
