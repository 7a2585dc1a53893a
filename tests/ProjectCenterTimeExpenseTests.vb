' Tests the Project Center time and expense tab by seeding rows with SQL through the shared host,
' signing in, and fetching pages with a browser client. Each test opens the project's details page
' first and then the tab, passing the project as projID. Row cuts the page's HTML down to the grid
' row of the entry described "On PCT1", so the assertions look at that entry alone.
Imports System.Text.RegularExpressions
Imports Xunit

''' <summary>The Project Center's time and expense tab: the reviewer's grid held to the open project.</summary>
<Collection("WebSuite")>
Public Class ProjectCenterTimeExpenseTests
    Private ReadOnly host As WebSuiteHost

    Public Sub New(host As WebSuiteHost)
        Me.host = host
    End Sub

    Private Shared Function Row(b As Browser) As String
        ' Singleline lets the dot cross line breaks, and the tempered group stops before the first
        ' </tr> after the description, so the match holds the rest of that row only; it is empty
        ' if the text is absent.
        Return Regex.Match(b.Html, "On PCT1(?:(?!</tr>).)*", RegexOptions.Singleline).Value
    End Function

    <Fact>
    Public Sub TabListsOnlyTheOpenProjectsEntriesAndApprovesAndMarksBilledOne()
        ' The two entries share employee, date and figures and differ only in project and
        ' description, so the first assertion below shows that the list is filtered by project.
        host.Sql("INSERT INTO Client (ClientID) VALUES ('PCTC');
                  INSERT INTO Project (ProjectID, ClientID, ProjectName, ProjectStatus) VALUES ('PCT1', 'PCTC', 'Shown', 'Active'), ('PCT2', 'PCTC', 'Other', 'Active');
                  INSERT INTO Employee (EmployeeID, EmpLName, Status, IsSub) VALUES ('PCTDOE', 'Doe', 'Active', 0);
                  INSERT INTO TimeEntry (TEID, EmployeeID, ProjectID, TEDate, TEHours, aHours, TEBillRate, TECostRate, WUD, TETax1, TETax2, TETax3, TEBill, ApprovalStatus, TEPosted, TEDescription)
                    VALUES ('33000000-0000-0000-0000-000000000001', 'PCTDOE', 'PCT1', current_date, 2, 2, 100, 50, 1, 0, 0, 0, -1, 1, 0, 'On PCT1'),
                           ('33000000-0000-0000-0000-000000000002', 'PCTDOE', 'PCT2', current_date, 3, 3, 100, 50, 1, 0, 0, 0, -1, 1, 0, 'On PCT2');")
        Dim b = host.SignIn()
        b.Get("ProjectCenter/frmProjectCenterDetailsView.aspx?ProjectID=PCT1")
        b.Get("ProjectCenter/frmprojCenterTimeExpense.aspx?projID=PCT1")
        Assert.DoesNotContain("On PCT2", b.Html)
        Assert.DoesNotContain(">SUPERVISOR<", Row(b))
        ' The row's naming prefix, such as grdReviewer$ctl02, is taken from its approve box so the
        ' later posts address that same row.
        Dim ctl = Regex.Match(Row(b), "name=""(grdReviewer\$ctl\d+)\$chkApproved""").Groups(1).Value
        b.Post("cmdApprove", ctl & "$chkApproved", "on")
        ' Mark Billed is a link button, so it is posted as an __EVENTTARGET with no submit button,
        ' with the row's select box ticked.
        b.Post(Nothing, "__EVENTTARGET", "LnkBtnMarkBilled", ctl & "$chkSelected", "on")
        ' Reloading the tab shows what was stored, not the posted page's state.
        b.Get("ProjectCenter/frmprojCenterTimeExpense.aspx?projID=PCT1")
        Assert.Contains(">SUPERVISOR<", Row(b))
        Assert.Contains(">Y<", Row(b))
    End Sub

    <Fact>
    Public Sub TabListsAnEntryWithNoTax()
        ' A null tax gives a null amount, which the totals added.
        host.Sql("INSERT INTO Client (ClientID) VALUES ('PCTG7C');
                  INSERT INTO Project (ProjectID, ClientID, ProjectName, ProjectStatus) VALUES ('PCTG7', 'PCTG7C', 'No tax', 'Active');
                  INSERT INTO Employee (EmployeeID, EmpLName, Status, IsSub) VALUES ('PCTG7E', 'Roe', 'Active', 0);
                  INSERT INTO TimeEntry (TEID, EmployeeID, ProjectID, TEDate, TEHours, aHours, TEBillRate, TECostRate, WUD, TETax1, TETax2, TETax3, TEBill, ApprovalStatus, TEPosted, TEDescription)
                    VALUES ('33000000-0000-0000-0000-0000000000a7', 'PCTG7E', 'PCTG7', current_date, 2, 2, 100, 50, 1, NULL, 0, 0, -1, 1, 0, 'Untaxed G7');")
        Dim b = host.SignIn()
        b.Get("ProjectCenter/frmProjectCenterDetailsView.aspx?ProjectID=PCTG7")
        b.Get("ProjectCenter/frmprojCenterTimeExpense.aspx?projID=PCTG7")
        Assert.Contains("Untaxed G7", b.Html)
        Assert.DoesNotContain("Unable to load the entries", b.Html)
    End Sub
End Class
