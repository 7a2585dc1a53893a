Imports Xunit

''' <summary>Manual invoices, balance forward from project history, and the client change-address popup.</summary>
<Collection("WebSuite")>
Public Class ManualInvoiceTests
    Private ReadOnly host As WebSuiteHost

    Public Sub New(host As WebSuiteHost)
        Me.host = host
    End Sub

    ' A client and a project with its own tax and invoice-number settings as the project screen saves them.
    Private Sub SeedProject(projectID As String)
        host.Sql("INSERT INTO Client (ClientID, ClientCompany, Status) VALUES ('MICLI', 'Harbour Ltd', 'Active') ON CONFLICT DO NOTHING;
            INSERT INTO Project (ProjectID, ProjectName, ClientID, ProjectConType, ProjectStatus, Email_Invoice, MSTNoItemTax, ExpPartofContract, UseCustomInvNum)
              VALUES ('" & projectID & "', 'Quay survey', 'MICLI', 'Hourly', 'Active', 0, 0, 0, 0) ON CONFLICT DO NOTHING;")
    End Sub

    <Fact>
    Public Sub ManualInvoiceWithAnItemLineIsPrintedAndListedInInvoiceReview()
        SeedProject("MI1")
        Dim b = host.SignIn()
        b.Get("Billing/ManualInvoice.aspx")
        Dim invNum = Text.RegularExpressions.Regex.Match(b.Html, "value=""([^""]*)"" name=""txtInv""").Groups(1).Value
        b.Post(Nothing, "__EVENTTARGET", "txtProjectID", "txtProjectID", "MI1")
        b.Post(Nothing, "__EVENTTARGET", "lnkAddItem", "grdManualInv$ctl02$txtNewDescription", "Quay soundings",
               "grdManualInv$ctl02$txtNewUnits", "3", "grdManualInv$ctl02$txtNewRate", "40", "grdManualInv$ctl02$txtNewAmount", "120")
        Assert.Contains("value=""$120.00"" name=""lblTotal""", b.Html)
        b.Post(Nothing, "__EVENTTARGET", "lnkPrint")
        Assert.Contains("ReportCenter/Report_View.aspx", b.Html)
        b.Get("ReportCenter/Report_View.aspx")
        Assert.Contains("{TransactionTable.TransactionInvNum} = &#39;" & invNum & "&#39;", b.Html)
        Assert.Contains("<td>Quay soundings</td>", b.Html)
        Assert.Contains("<td>120.0000</td>", b.Html)
        b.Get("Billing/InvReview.aspx")
        b.Post(Nothing, "__EVENTTARGET", "lnkRefresh")
        Assert.Contains("Quay survey", b.Html)
    End Sub

    <Fact>
    Public Sub BalanceForwardEnteredFromProjectHistoryCountsInItsTotal()
        SeedProject("MI2")
        Dim b = host.SignIn()
        b.Get("Project/ProjectEdit.aspx?ProjectID=MI2")
        b.Get("Project/ProjectHistory.aspx")
        Assert.Contains("CreateManualInvoice.aspx?fBBFInvNum=", b.Html)
        b.Get("Billing/CreateManualInvoice.aspx?fBBFInvNum=")
        b.Post(Nothing, "__EVENTTARGET", "lnkProcess", "txtservicebilled", "500", "txtpaid", "200")
        Assert.Contains("A Opening Balance Invoice with the following details has been generated", b.Html)
        b.Get("Project/ProjectHistory.aspx")
        Assert.Contains("Total: $300.00", b.Html)
    End Sub

    <Fact>
    Public Sub ChangeAddressPopupSavesTheClientsNewAddress()
        SeedProject("MI3")
        Dim b = host.SignIn()
        b.Get("Client/ChangeClientAddress.aspx?ClientID=MICLI")
        b.Post(Nothing, "__EVENTTARGET", "lnkSave", "txtCliSt1", "12 Harbour Road", "txtCliCity", "Leeds")
        b.Get("Client/ChangeClientAddress.aspx?ClientID=MICLI")
        Assert.Contains("value=""12 Harbour Road"" name=""txtCliSt1""", b.Html)
        Assert.Contains("value=""Leeds"" name=""txtCliCity""", b.Html)
    End Sub
End Class
