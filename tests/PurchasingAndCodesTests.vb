' Drives the web suite's purchasing, vendor bill, activity code, expense code and fee schedule
' pages through a form-posting Browser, and through a Chrome driver where client script matters,
' then checks page text and database rows read back with host.Sql. The constructor seeds a client,
' project, activity PA:SRV and expense PX:MAT for the tests to name. NewVendor, NewPO and
' EnterBill each take a signed-in Browser, post a fixed sequence of forms and return the same
' Browser, so calls nest and run innermost first. RowControl and Click find and fire grid controls
' by scraping generated control names from the page the previous call left loaded, so the order of
' calls matters. The two tests that change a shared setting or switch security on put it back in a
' Finally block.
Imports System.Text.RegularExpressions
Imports Xunit

''' <summary>Vendors, purchase orders, receipts, vendor bills; activity and expense codes; fee schedules.</summary>
<Collection("WebSuite")>
Public Class PurchasingAndCodesTests
    ''' <summary>
    ''' Comes in through the constructor; xUnit runs the classes of the "WebSuite" collection one at
    ''' a time, so seeded rows and setting changes made here do not overlap another test's.
    ''' </summary>
    Private ReadOnly host As WebSuiteHost

    Public Sub New(host As WebSuiteHost)
        Me.host = host
        ' xUnit builds a new instance for each test, so this seeding runs before every test; the
        ' ON CONFLICT clauses make the repeats harmless.
        AddProjectAndCodes(host)
    End Sub

    ''' <summary>The client, project, activity and expense code that purchase orders and bills name.</summary>
    Friend Shared Sub AddProjectAndCodes(host As WebSuiteHost)
        ' The four inserts go as one batch. ON CONFLICT DO NOTHING leaves an existing row as it is
        ' rather than resetting it. PA:SRV's cost rate of 40 is the rate the PO service line test
        ' expects.
        host.Sql("INSERT INTO Client (ClientID, ClientCompany, Status) VALUES ('PC1', 'Purchase Client', 'Active') ON CONFLICT DO NOTHING;" &
                 "INSERT INTO Project (ProjectID, ClientID, ProjectName, AutoApproveTE, AutoApproveEL) VALUES ('PP1', 'PC1', 'Purchase Project', 0, 0) ON CONFLICT DO NOTHING;" &
                 "INSERT INTO Activity (ActivityID, ActivityCode, ActivitySub, ActivityDescription, AC_CostRate, IsInActive) VALUES ('PA:SRV', 'PA', 'SRV', 'Service', 40, 0) ON CONFLICT DO NOTHING;" &
                 "INSERT INTO Expense (ExpID, ExpCode, ExpSub, ExpDescription, IsInActive) VALUES ('PX:MAT', 'PX', 'MAT', 'Material', 0) ON CONFLICT DO NOTHING;")
    End Sub

    ''' <summary>The name of the first grid row control with the given id.</summary>
    Friend Shared Function RowControl(b As Browser, grid As String, id As String) As String
        ' ASP.NET names grid row controls like gridEmp$ctl02$imgDeleteButton, so grid "gridEmp"
        ' and id "imgDeleteButton" return that whole name. Only the first match in the HTML is
        ' taken, which is the top row when there are several. grid and id enter the pattern as
        ' regex text, so they must hold no regex metacharacters.
        Return Regex.Match(b.Html, "(" & grid & "\$ctl\d+\$" & id & ")").Groups(1).Value
    End Function

    ''' <summary>
    ''' Imitates an auto-postback control by posting __EVENTTARGET set to target, followed by the
    ''' extra pairs. For example, Click(b, "txtProj", "txtProj", "PP1") posts __EVENTTARGET=txtProj
    ''' and txtProj=PP1, as the page does when that box changes.
    ''' </summary>
    Friend Shared Function Click(b As Browser, target As String, ParamArray nameValues() As String) As String
        Return b.Post(Nothing, {"__EVENTTARGET", target}.Concat(nameValues).ToArray())
    End Function

    Friend Shared Function NewVendor(b As Browser, id As String) As Browser
        b.Get("Vendor/Vendor.aspx")
        b.Post("cmdNew")
        ' The company becomes id followed by " Supply", which the clone test reads back as "T40V
        ' Supply". The page left loaded is the save response, which the duplicate-ID test
        ' inspects.
        b.Post("cmdSave", "txtEmpID", id, "txtEmpFName", "Val", "txtEmpLName", "Vend", "txtCompany", id & " Supply")
        Return b
    End Function

    Friend Shared Function NewPO(b As Browser, number As String, vendor As String, Optional item As String = "PX:MAT") As Browser
        b.Get("PurchaseOrder/PurchaseOrder.aspx")
        Click(b, "LnkNewRecord")
        ' One line of 10 units at rate 5 on project PP1. The PO number is typed in and replaces
        ' whatever number the page proposed. Passing the activity PA:SRV as item makes the line a
        ' service line instead of an expense line.
        b.Post("cmdSave", "TxtPONOAjx", number, "TxtAjxVendor", vendor, "cmbShipTo", "3", "txtShipAddress", "1 Main St",
               "txtProjectIDajxForPoDet", "PP1", "txtItemIDajxForPoDet", item, "txtUnits", "10", "txtrate", "5", "TxtDescription", "Bolts")
        Return b
    End Function

    ' A last PO number with text after its digits gives a new number that keeps that text.
    <Fact>
    Public Sub NewPONumberKeepsTheTextAfterItsDigits()
        ' Keeps the current last PO number so the Finally block can put it back.
        Dim old = host.Sql("SELECT ParamValue FROM BQSTable WHERE ParamName = 'BQWS2009_PO_LASTPONUM'")
        ' Delete-then-insert sets the value whether or not the row already existed.
        host.Sql("DELETE FROM BQSTable WHERE ParamName = 'BQWS2009_PO_LASTPONUM'; INSERT INTO BQSTable (ParamName, ParamValue) VALUES ('BQWS2009_PO_LASTPONUM', 'PO45-A')")
        Try
            Dim b = host.SignIn()
            b.Get("PurchaseOrder/PurchaseOrder.aspx")
            Click(b, "LnkNewRecord")
            ' The page proposes the next number as the value of TxtPONOAjx. From PO45-A, the
            ' digits 45 become 46 while the PO before them and the -A after them are kept, which
            ' gives PO46-A. The pattern expects the value attribute to come before the name
            ' attribute.
            Assert.Equal("PO46-A", Regex.Match(b.Html, "value=""([^""]*)"" name=""TxtPONOAjx""").Groups(1).Value)
        Finally
            ' NULLIF turns an empty reading of the old value back into NULL when it is stored.
            host.Sql("UPDATE BQSTable SET ParamValue = NULLIF('" & old & "', '') WHERE ParamName = 'BQWS2009_PO_LASTPONUM'")
        End Try
    End Sub

    <Fact>
    Public Sub VendorListAddsFindsAndDeletesAVendor()
        Dim b = NewVendor(host.SignIn(), "TV1")
        b.Get("Vendor/Vendor.aspx")
        b.Post("cmdFind", "txtFind", "TV1")
        Assert.Contains("EmployeeID=TV1", b.Html)
        b.Post(RowControl(b, "gridEmp", "imgDeleteButton"))
        ' An empty Find lists every vendor, so the missing TV1 link shows the row was deleted and
        ' not merely filtered out.
        b.Post("cmdFind", "txtFind", "")
        Assert.DoesNotContain("EmployeeID=TV1", b.Html)
    End Sub

    <Fact>
    Public Sub VendorEditorSavesChangesAndShowsHistory()
        ' The purchase order TPO2 gives the vendor history a row to show.
        Dim b = NewPO(NewVendor(host.SignIn(), "TV2"), "TPO2", "TV2")
        b.Get("Vendor/VendorEdit.aspx?EmployeeID=TV2")
        b.Post("cmdSave", "txtEmpTitle", "Supplier")
        b.Get("Vendor/VendorEdit.aspx?EmployeeID=TV2")
        Assert.Contains("value=""Supplier""", b.Html)
        b.Get("Vendor/frmVendorHistory.aspx")
        Assert.Contains("TPO2", b.Html)
    End Sub

    ' The summary's Refresh with a start date that is not a date says so; opening the vendor shows no error.
    <Fact>
    Public Sub VendorTotalsRefreshedWithAStartDateThatIsNotADateSaySo()
        Dim b = NewVendor(host.SignIn(), "T38V")
        b.Get("Vendor/VendorEdit.aspx?EmployeeID=T38V")
        ' A script alert is the page's error marker. Checking that the plain open emits none shows
        ' that the alert after Refresh comes from the bad start date.
        Assert.DoesNotContain("alert( '", b.Html)
        Click(b, "lnkRefresh", "txtStartDate", "next week")
        Assert.Contains("alert( '", b.Html)
    End Sub

    ' The editor's Clone opens Vendor/VendorClone.aspx on the vendor it shows; the copy is a vendor with its fields.
    <Fact>
    Public Sub VendorClonedFromTheEditorIsANewVendorWithItsFields()
        Dim b = NewVendor(host.SignIn(), "T40V")
        b.Get("Vendor/VendorEdit.aspx?EmployeeID=T40V")
        ' No vendor is named in the query, so the clone relies on the editor visit just above for
        ' its source.
        b.Get("Vendor/VendorClone.aspx")
        b.Post("cmbSave", "txtCloneID", "T40W")
        b.Get("Vendor/Vendor.aspx")
        b.Post("cmdFind", "txtFind", "T40W")
        Assert.Contains("EmployeeID=T40W", b.Html)
        b.Get("Vendor/VendorEdit.aspx?EmployeeID=T40W")
        ' The copy carries the source's company, set by NewVendor.
        Assert.Contains("value=""T40V Supply""", b.Html)
    End Sub

    <Fact>
    Public Sub PurchaseOrderIsSavedClonedAndShowsItsHistory()
        Dim b = NewPO(NewVendor(host.SignIn(), "TV3"), "TPO3", "TV3")
        b.Get("PurchaseOrder/POClone.aspx?PONumberToBeCloned=TPO3")
        b.Post("cmbSave", "TxtPONO", "TPO3C", "cmbShipTo", "3")
        ' Reading the clone's history, not the source's, shows that the line came across with the
        ' clone.
        b.Get("PurchaseOrder/POTransHistory.aspx?ParamPONumber=TPO3C&ParamchkShowAll=True")
        Assert.Contains("Item Ordered", b.Html)
        Assert.Contains("PX:MAT", b.Html)
    End Sub

    <Fact>
    Public Sub ReceivingItemsRecordsTheReceiptAndCreatesTheBillAndExpense()
        Dim b = NewPO(NewVendor(host.SignIn(), "TV4"), "TPO4", "TV4")
        b.Get("PurchaseOrder/RecieveItemsCreateVendorBill.aspx?ParamPONumber=TPO4&ParamchkShowAll=True")
        ' CheckBox1 is turned on through its own postback before the grid row is read, and it is
        ' sent on again in the Save post.
        Click(b, "CheckBox1", "CheckBox1", "on")
        ' Strips the control id to leave the row prefix, such as GridPODetail$ctl02, so the apply
        ' box and the units-received box below are those of the same row.
        Dim row = RowControl(b, "GridPODetail", "ChckApply").Replace("$ChckApply", "")
        ' Receives 4 of the 10 units ordered, with the option to create a vendor bill turned on.
        b.Post("cmdSave", "CheckBox1", "on", "ChkBxCreateVndrBill", "on", row & "$ChckApply", "on", row & "$TxtBxunitsRcvd", "4")
        b.Get("PurchaseOrder/POTransHistory.aspx?ParamPONumber=TPO4&ParamchkShowAll=True")
        Assert.Contains("Item Received", b.Html)
        b.Get("VendorBills/frmVendorBills.aspx")
        Assert.Contains("<td>TV4</td>", b.Html)
    End Sub

    ' Convert to Employee reads the name boxes: with the first name cleared it is refused and the vendor stays as it was.
    <Fact>
    Public Sub VendorWithAClearedNameIsNotConvertedToAnEmployee()
        Dim b = NewVendor(host.SignIn(), "TVG3C")
        b.Get("Vendor/VendorEdit.aspx?EmployeeID=TVG3C")
        ' The first name is cleared in the same post that fires the conversion, so the server
        ' reads the cleared box.
        Click(b, "lnkCovertToEmp", "txtEmpFName", "")
        Assert.Contains("First Name and Last Name are required", b.Html)
        ' IsSub and the first name are read together; both still as NewVendor saved them shows
        ' nothing was written.
        Assert.Equal("-1|Val", host.Sql("SELECT IsSub || '|' || EmpFName FROM Employee WHERE EmployeeID = 'TVG3C'"))
    End Sub

    <Fact>
    Public Sub VendorEditorRefusesADuplicateVendorID()
        ' The second NewVendor reuses the ID, and its save response is the page checked.
        Dim b = NewVendor(NewVendor(host.SignIn(), "TV30"), "TV30")
        Assert.Contains("duplicate Vendor ID", b.Html)
    End Sub

    Private Shared Function EnterBill(b As Browser, vendor As String, number As String, Optional item As String = "PX:MAT") As Browser
        b.Get("VendorBills/frmVendorBills.aspx")
        ' Vendor, project and item each go through their own postback, in that order, before Save
        ' sends the bill number and a line of 3 units at 2.
        Click(b, "txtVendorID", "txtVendorID", vendor)
        Click(b, "txtProj", "txtProj", "PP1")
        Click(b, "txtActivity", "txtActivity", item)
        b.Post("cmdSave", "txtBillNo", number, "txtUnits", "3", "txtrate", "2", "TxtDescription", "Nails")
        Return b
    End Function

    <Fact>
    Public Sub VendorBillIsEnteredWithAnExpenseLine()
        Dim b = EnterBill(NewVendor(host.SignIn(), "TV5"), "TV5", "TVB5")
        b.Get("VendorBills/frmVendorBills.aspx")
        Assert.Contains("TVB5", b.Html)
    End Sub

    <Fact>
    Public Sub VendorBillNumberAlreadyUsedIsRefused()
        ' Two bills with the same number for the same vendor; a count of 1 shows the second was
        ' not written.
        Dim b = EnterBill(EnterBill(NewVendor(host.SignIn(), "TV31"), "TV31", "TVB31"), "TV31", "TVB31")
        Assert.Contains("duplicate Bill ID", b.Html)
        Assert.Equal("1", host.Sql("SELECT COUNT(*) FROM VendorBill WHERE BillNumber = 'TVB31'"))
    End Sub

    ' With security on, a user without the vendor bill Add New right is refused a new bill, and its line is not written either.
    <Fact>
    Public Sub VendorBillRefusedForWantOfTheAddRightWritesNoLine()
        ' The vendor TVJ28 is created first, and the employee J28E who will try to enter its bill
        ' is created after it.
        Dim b = ClientsAndEmployeesTests.NewEmployee(NewVendor(host.SignIn(), "TVJ28"), "J28E")
        b.Get("Employee/Security.aspx?EmpID=J28E")
        b.Post("btnSave")
        ' Module 46 (vendor bills): slot 2, Allow Add New, off.
        host.Sql("DELETE FROM SecurityTable WHERE ModuleID = 46 AND EmployeeID = 'J28E';
                  INSERT INTO SecurityTable (EmployeeID, ModuleID, Settings) VALUES ('J28E', 46, '1|1|0|1|1|1|1|1|1|1|1|1|');")
        b.Get("UserManagement.aspx")
        ' Showing 100 rows per page puts J28E's row on the page so the pattern below can find it.
        b.Post(Nothing, "__EVENTTARGET", "ddRows", "ddRows", "100")
        ' Ticks the box on the row whose next cell is J28E, so that J28E can sign in below.
        b.Post("ibtnSave", Regex.Match(b.Html, "name=""(igridWebUsers\$ctl\d+)\$ichkWebUsers""[^<]*</td><td>J28E<").Groups(1).Value & "$ichkWebUsers", "on")
        b.Get("Employee/Security.aspx")
        ' Turns security on; the Finally block posts the box empty again even when the assertion
        ' fails, so later tests run with security off.
        b.Post("btnSave", "chkSecurity", "on")
        Try
            Dim clerk = EnterBill(host.SignIn("J28E", "J28E"), "TVJ28", "TVBJ28")
            Assert.Contains("permission to Add New record", clerk.Html)
        Finally
            b.Post("btnSave", "chkSecurity", Nothing)
        End Try
        ' Both counts are 0: neither the bill nor its expense line was written.
        Assert.Equal("0|0", host.Sql("SELECT (SELECT COUNT(*) FROM VendorBill WHERE VendorID = 'TVJ28') || '|' || (SELECT COUNT(*) FROM ExpenseLog WHERE EmployeeID = 'TVJ28')"))
    End Sub

    ' Received items imported into a new bill whose number is already used are refused with the bill: no line is written and the receipt stays unbilled.
    <Fact>
    Public Sub POReceiptImportedIntoABillWithAUsedNumberIsRefused()
        ' Bill TVBJ53 already exists for the vendor before the purchase order is made and
        ' received.
        Dim b = NewPO(EnterBill(NewVendor(host.SignIn(), "TVJ53"), "TVJ53", "TVBJ53"), "TPOJ53", "TVJ53")
        b.Get("PurchaseOrder/RecieveItemsCreateVendorBill.aspx?ParamPONumber=TPOJ53&ParamchkShowAll=True")
        Click(b, "CheckBox1", "CheckBox1", "on")
        Dim row = RowControl(b, "GridPODetail", "ChckApply").Replace("$ChckApply", "")
        ' This receipt is made without the create-bill box, so it stays unbilled until it is
        ' imported below.
        b.Post("cmdSave", "CheckBox1", "on", row & "$ChckApply", "on", row & "$TxtBxunitsRcvd", "4")
        b.Get("VendorBills/frmVendorBills.aspx")
        ' Starts a new bill for the same vendor with the number already used.
        Click(b, "txtVendorID", "txtVendorID", "TVJ53", "txtBillNo", "TVBJ53")
        b.Post("cmdPnlOk")
        ' Selects the received row in the import grid and confirms the import.
        Click(b, "lnkOk", RowControl(b, "gridPORecv", "chkSel"), "on", "HiddenFieldUnReceivedPOs", "True")
        Assert.Contains("duplicate Bill ID", b.Html)
        ' The expected 1|1|0 is the first bill, its single expense line, and no receipt linked to
        ' a bill; COUNT of r.VendorBillID counts only receipts where that column is not null.
        Assert.Equal("1|1|0", host.Sql("SELECT (SELECT COUNT(*) FROM VendorBill WHERE VendorID = 'TVJ53') || '|' || (SELECT COUNT(*) FROM ExpenseLog WHERE EmployeeID = 'TVJ53') || '|' ||
                                          (SELECT COUNT(r.VendorBillID) FROM PurchaseOrderReceived r JOIN PurchaseOrderDetail d ON d.PODetailID = r.PODetailID JOIN PurchaseOrder p ON p.POID = d.POID WHERE p.PONumber = 'TPOJ53')"))
    End Sub

    ' An activity as a purchase order's item makes a service line at the activity's cost rate (its box can't be ticked in a browser).
    <Fact>
    Public Sub PurchaseOrderLineWithAnActivityIsAService()
        NewPO(NewVendor(host.SignIn(), "TV45"), "TPO45", "TV45", "PA:SRV")
        ' The rate is the activity's cost rate of 40, not the 5 that NewPO typed in.
        Assert.Equal("1|40.0000", host.Sql("SELECT d.ItemType || '|' || d.Rate FROM PurchaseOrderDetail d JOIN PurchaseOrder p ON p.POID = d.POID WHERE p.PONumber = 'TPO45'"))
    End Sub

    ' The item box's pick list (purchase order, vendor bill) offers activities as well as expense codes.
    <Fact>
    Public Sub ItemPickListOffersActivitiesAndExpenseCodes()
        Dim list = host.SignIn().Get("TimeExpense/ListHandler.ashx?txtBx=19&ReqObj=0&flts=False")
        ' Both kinds of item must appear in the same list response.
        Assert.Contains("PA:SRV |. Service", list)
        Assert.Contains("PX:MAT |. PX", list)
    End Sub

    ' An activity on a vendor bill's line makes it time, not an expense.
    <Fact>
    Public Sub VendorBillLineWithAnActivityIsTime()
        EnterBill(NewVendor(host.SignIn(), "TV46"), "TV46", "TVB46", "PA:SRV")
        ' The 3 units become 3 hours of time on PA:SRV, and the trailing 0 counts expense lines
        ' for the vendor.
        Assert.Equal("PA:SRV|3.0000|0", host.Sql("SELECT string_agg(ActivityID || '|' || TEHours, ',') || '|' || (SELECT COUNT(*) FROM ExpenseLog WHERE EmployeeID = 'TV46') FROM TimeEntry WHERE EmployeeID = 'TV46'"))
    End Sub

    ' A vendor that is no longer an active subcontractor has no auto-approval of its own: its bill's time waits for the project's approval.
    <Fact>
    Public Sub VendorBillTimeOfAnInactiveVendorWaitsForApproval()
        NewVendor(host.SignIn(), "TVG3A")
        ' Set straight in the table because the vendor is created active. The project PP1 was
        ' seeded with AutoApproveTE 0.
        host.Sql("UPDATE Employee SET Status = 'Inactive' WHERE EmployeeID = 'TVG3A'")
        EnterBill(host.SignIn(), "TVG3A", "TVBG3A", "PA:SRV")
        ' Both 0: the time entry is neither approved nor posted.
        Assert.Equal("0|0", host.Sql("SELECT ApprovalStatus || '|' || TEPosted FROM TimeEntry WHERE EmployeeID = 'TVG3A'"))
    End Sub

    ' A new bill typed in the browser takes its first line once its vendor is chosen; after a line's Save no line box is
    ' shown until the grid's Add brings them back for another line: the bill keeps both lines, its total their sum.
    <Fact>
    Public Sub VendorBillTakesASecondLine()
        NewVendor(host.SignIn(), "TV44")
        Using c = Chrome.SignIn(host)
            ' Each line types the project and then the item, clicking the description box after
            ' each so the box just left posts back. The final check returns the id of the first
            ' visible line box; offsetParent is null for a hidden element, so a null result means
            ' all six are hidden.
            Dim saveLine = Sub(description As String, units As String, rate As String)
                               c.Type("#txtProj", "PP1")
                               c.ClickAndWait("#TxtDescription")
                               c.Type("#txtActivity", "PX:MAT")
                               c.ClickAndWait("#TxtDescription")
                               c.Type("#TxtDescription", description)
                               c.Run("document.getElementById('txtUnits').value = arguments[0]; document.getElementById('txtrate').value = arguments[1]", units, rate)
                               c.ClickAndWait("#cmdSave")
                               Assert.Null(c.Run("return ['txtProj', 'txtActivity', 'TxtDescription', 'txtUnits', 'txtrate', 'txtMarkUp'].find(function (id) { return document.getElementById(id).offsetParent != null; })"))
                           End Sub
            c.Open("VendorBills/frmVendorBills.aspx")
            c.Type("#txtVendorID", "TV44")
            c.ClickAndWait("#txtBillNo") ' leaving the vendor box posts it back
            ' The bill number is set by script after the vendor postback has finished.
            c.Run("document.getElementById('txtBillNo').value = 'TVB44'")
            saveLine("Nails", "3", "2")
            c.ClickAndWait("#gridVendorBills [id$=btnAdd]")
            saveLine("Screws", "4", "5")
            ' The total is 3 × 2 + 4 × 5 = 6 + 20 = 26.
            Assert.Contains("Total Amount: $26.00", c.Run("return document.body.textContent"))
            Assert.Empty(c.Errors())
        End Using
        ' Both descriptions, sorted and joined, must belong to the one bill TVB44.
        Assert.Equal("Nails|Screws", host.Sql("SELECT string_agg(ELDescription, '|' ORDER BY ELDescription) FROM ExpenseLog WHERE VendorBillID = (SELECT VendorBillID FROM VendorBill WHERE BillNumber = 'TVB44')"))
    End Sub

    ' The grid loads ten lines a page; the bill's total counts every line.
    <Fact>
    Public Sub VendorBillTotalCountsLinesPastTheFirstPage()
        ' Eleven lines of one unit at cost 10. lpad gives the suffixes 01 to 11, so each id is a
        ' valid uuid. The grid's first page shows ten of them (100), while the expected total is
        ' 11 × 10 = 110.
        host.Sql("INSERT INTO Employee (EmployeeID, EmpFName, EmpLName, IsSub, Status) VALUES ('TVG4T', 'Val', 'Vend', -1, 'Active');" &
                 "INSERT INTO VendorBill (VendorBillID, BillNumber, VendorID, BillDate, ApprovalStatus) VALUES ('4a000000-0000-0000-0000-0000000000a1', 'TVBG4T', 'TVG4T', current_date, 0);" &
                 "INSERT INTO ExpenseLog (ELID, EmployeeID, ProjectID, ExpID, ELDate, ELUnits, ELCost, ELMarkUp, ELDescription, VendorBillID) " &
                 "SELECT ('4b000000-0000-0000-0000-0000000000' || lpad(n::text, 2, '0'))::uuid, 'TVG4T', 'PP1', 'PX:MAT', current_date, 1, 10, 0, 'Line ' || n, '4a000000-0000-0000-0000-0000000000a1' FROM generate_series(1, 11) n")
        Dim b = host.SignIn()
        ' The bill is opened by its id in the query rather than picked from a list.
        b.Get("VendorBills/frmVendorBills.aspx?VendorBillIDFrmOtherScreen=4a000000-0000-0000-0000-0000000000a1")
        Assert.Contains("Total Amount: $110.00", b.Html)
    End Sub

    ' Saving an edited expense line stores the date the drop-downs hold.
    <Fact>
    Public Sub VendorBillLineEditStoresTheDate()
        host.Sql("INSERT INTO Employee (EmployeeID, EmpFName, EmpLName, IsSub, Status) VALUES ('TVG4D', 'Val', 'Vend', -1, 'Active');" &
                 "INSERT INTO VendorBill (VendorBillID, BillNumber, VendorID, BillDate, ApprovalStatus) VALUES ('4a000000-0000-0000-0000-0000000000d1', 'TVBG4D', 'TVG4D', '2024-03-05', 0);" &
                 "INSERT INTO ExpenseLog (ELID, EmployeeID, ProjectID, ExpID, ELDate, ELUnits, ELCost, ELMarkUp, ELDescription, VendorBillID) " &
                 "VALUES ('4b000000-0000-0000-0000-0000000000d2', 'TVG4D', 'PP1', 'PX:MAT', '2024-03-05', 1, 10, 0, 'Bolt', '4a000000-0000-0000-0000-0000000000d1')")
        Dim b = host.SignIn()
        b.Get("VendorBills/frmVendorBills.aspx?VendorBillIDFrmOtherScreen=4a000000-0000-0000-0000-0000000000d1")
        Click(b, RowControl(b, "gridVendorBills", "lnkSelect"))
        ' Month 4, day 6 and year 2024 differ from the stored 2024-03-05 in the month and the day,
        ' so the assertion only passes if the posted drop-down values were stored.
        b.Post("cmdSave", "ddMonth", "4", "ddday", "6", "ddYear", "2024")
        Assert.Equal("2024-04-06", host.Sql("SELECT to_char(ELDate, 'YYYY-MM-DD') FROM ExpenseLog WHERE ELID = '4b000000-0000-0000-0000-0000000000d2'"))
    End Sub

    ' An edited expense line the data file can't hold (an amount past its 14 digits) is said not to be saved, as a new line with it is.
    <Fact>
    Public Sub VendorBillLineEditThatCannotBeStoredSaysSo()
        host.Sql("INSERT INTO Employee (EmployeeID, EmpFName, EmpLName, IsSub, Status) VALUES ('TVJ65', 'Val', 'Vend', -1, 'Active');" &
                 "INSERT INTO VendorBill (VendorBillID, BillNumber, VendorID, BillDate, ApprovalStatus) VALUES ('4a000000-0000-0000-0000-000000000651', 'TVBJ65', 'TVJ65', '2024-03-05', 0);" &
                 "INSERT INTO ExpenseLog (ELID, EmployeeID, ProjectID, ExpID, ELDate, ELUnits, ELCost, ELMarkUp, ELDescription, VendorBillID) " &
                 "VALUES ('4b000000-0000-0000-0000-000000000652', 'TVJ65', 'PP1', 'PX:MAT', '2024-03-05', 1, 10, 0, 'Bolt', '4a000000-0000-0000-0000-000000000651')")
        Dim b = host.SignIn()
        b.Get("VendorBills/frmVendorBills.aspx?VendorBillIDFrmOtherScreen=4a000000-0000-0000-0000-000000000651")
        Click(b, RowControl(b, "gridVendorBills", "lnkSelect"))
        ' A rate of 10,000,000,000 times 10,000 units is 100,000,000,000,000, a 15-digit amount
        ' and so one digit past the 14 digits.
        b.Post("cmdSave", "txtrate", "10000000000", "txtUnits", "10000")
        Assert.Contains("The record could not be saved.", b.Html)
    End Sub

    <Fact>
    Public Sub ActivityCodesAreAddedEditedBatchChangedAndDeleted()
        Dim b = host.SignIn()
        b.Get("Activity/ActivityCodes.aspx")
        b.Post("cmdAddNew")
        ' Code TA and sub ONE make the activity id TA:ONE, which Find and the batch page use
        ' below.
        b.Post("cmdSave", "txtactcode", "TA", "txtactsub", "ONE", "txtactdesc", "Design", "txtactbillrate", "120")
        b.Post("cmdFind", "txtFind", "TA:ONE")
        Click(b, RowControl(b, "gridActivity", "lnkSelect"))
        b.Post("cmdUpdate", "txtactdesc", "TA Drafting")
        b.Get("Activity/ActivityCodesBatchChange.aspx?AIDs=_TA:ONE")
        ' Only the ticked bill-rate field is changed, to 150; the description set by the update
        ' above must survive.
        b.Post("cmbSave", "chkBillrate", "on", "txtBillRate", "150")
        b.Get("Activity/ActivityCodes.aspx")
        b.Post("cmdFind", "txtFind", "TA:ONE")
        Assert.Contains("TA Drafting", b.Html)
        Assert.Matches("150\.00", b.Html)
        b.Post(RowControl(b, "gridActivity", "imgDeleteButton"))
        ' Delete asks for confirmation first, and cmdPnlOk gives it.
        b.Post("cmdPnlOk")
        b.Post("cmdFind", "txtFind", "TA:ONE")
        Assert.DoesNotContain("TA Drafting", b.Html)
    End Sub

    ' An activity saved from the screen as it opens keeps the income account picked by its name in the list.
    <Fact>
    Public Sub ActivityCodeSavedAsTheScreenOpensKeepsItsIncomeAccount()
        host.Sql("INSERT INTO AccountList (AccountID, AccountTypeID, AccountName, IsInActive) VALUES ('4G16', 3, 'Design fees G16', 0)")
        Dim b = host.SignIn()
        b.Get("Activity/ActivityCodes.aspx")
        ' The option's value is read from the page because only its text, account id and name, is
        ' known here.
        Dim account = Regex.Match(b.Html, "<option value=""([^""]*)"">4G16  -  Design fees G16").Groups(1).Value
        b.Post("cmdSave", "txtactcode", "TG16", "txtactsub", "ONE", "txtactdesc", "Design G16", "DDIncAccntID", account)
        Assert.Equal("4G16", host.Sql("SELECT IncomeAccountID FROM Activity WHERE ActivityID = 'TG16:ONE'"))
    End Sub

    <Fact>
    Public Sub ActivityCodeOpenedFromFindDeletesTheRowWhoseDeleteIsClicked()
        host.Sql("INSERT INTO Activity (ActivityID, ActivityCode, ActivitySub, ActivityDescription, IsInActive) VALUES ('TD8:ONE', 'TD8', 'ONE', 'Kept TD8', 0), ('TD8:TWO', 'TD8', 'TWO', 'Dropped TD8', 0)")
        Dim b = host.SignIn()
        b.Get("Activity/ActivityCodes.aspx?ActivityID=TD8:ONE")
        b.Post("cmdFind", "txtFind", "TD8:")
        ' The second delete button in the Find list belongs to TD8:TWO. The page was opened on
        ' TD8:ONE, so the assertion that only TD8:ONE remains shows the clicked row was the one
        ' deleted.
        b.Post(Regex.Matches(b.Html, "(gridActivity\$ctl\d+\$imgDeleteButton)")(1).Groups(1).Value)
        b.Post("cmdPnlOk")
        Assert.Equal("TD8:ONE", host.Sql("SELECT string_agg(ActivityID, '|') FROM Activity WHERE ActivityCode = 'TD8'"))
    End Sub

    ' An activity code opened from Find, then another row picked and updated: the picked row takes the change, not the one opened.
    <Fact>
    Public Sub ActivityCodeOpenedFromFindUpdatesTheRowPicked()
        host.Sql("INSERT INTO Activity (ActivityID, ActivityCode, ActivitySub, ActivityDescription, IsInActive, AC_BillRate, AC_CostRate, OTBR, AC_MinHours, Tax1_Rate, Tax2_Rate, Tax3_Rate) VALUES ('TU8:ONE', 'TU8', 'ONE', 'Kept TU8', 0, 90, 40, 0, 0, 0, 0, 0), ('TU8:TWO', 'TU8', 'TWO', 'Old TU8', 0, 90, 40, 0, 0, 0, 0, 0)")
        Dim b = host.SignIn()
        b.Get("Activity/ActivityCodes.aspx?ActivityID=TU8:ONE")
        b.Post("cmdFind", "txtFind", "TU8:")
        ' Picks the second row, TU8:TWO, while the page was opened on TU8:ONE.
        Click(b, Regex.Matches(b.Html, "(gridActivity\$ctl\d+\$lnkSelect)")(1).Groups(1).Value)
        b.Post("cmdUpdate", "txtactdesc", "New TU8")
        Assert.Equal("TU8:ONE Kept TU8|TU8:TWO New TU8", host.Sql("SELECT string_agg(ActivityID || ' ' || ActivityDescription, '|' ORDER BY ActivityID) FROM Activity WHERE ActivityCode = 'TU8'"))
    End Sub

    <Fact>
    Public Sub ExpenseCodesAreAddedBatchChangedAndDeleted()
        Dim b = host.SignIn()
        b.Get("ExpenseCode/Expensecode.aspx")
        b.Post("cmdNew")
        b.Post("cmdSave", "txtExpCode", "TX", "txtExpSub", "ONE", "txtExpDesc", "Toll fees TX", "txtExpCost", "0.5")
        b.Get("ExpenseCode/ExpenseCodesBatchChange.aspx?EIDs=_TX:ONE")
        b.Post("cmbSave", "chkCost", "on", "txtCost", "0.75")
        b.Get("ExpenseCode/Expensecode.aspx")
        b.Post("cmdFind", "txtFind", "TX:ONE")
        Assert.Contains("0.75", b.Html)
        b.Post(RowControl(b, "gridExp", "imgDeleteButton"))
        b.Post("cmdPnlOk")
        b.Post("cmdFind", "txtFind", "TX:ONE")
        Assert.DoesNotContain("Toll fees TX", b.Html)
    End Sub

    ' A markup typed in the browser does not post the page by itself, so one Save click stores the new code.
    <Fact>
    Public Sub NewExpenseCodeIsSavedWithOneClickAfterItsMarkup()
        Using c = Chrome.SignIn(host)
            c.Open("ExpenseCode/Expensecode.aspx")
            c.ClickAndWait("#cmdNew")
            c.Type("#txtExpCode", "TM")
            c.Type("#txtExpSub", "ONE")
            c.Type("#txtExpDesc", "Printing TM")
            ' Both boxes are emptied first so they hold only the values typed next.
            c.Run("document.getElementById('txtExpCost').value = document.getElementById('txtExpMark').value = ''")
            c.Type("#txtExpCost", "1")
            c.Type("#txtExpMark", "15")
            c.ClickAndWait("#cmdSave")
            Assert.Empty(c.Errors())
        End Using
        ' Cost 1 and markup 15 are stored with four decimal places.
        Assert.Equal("1.0000|15.0000", host.Sql("SELECT ExpCost || '|' || ExpMarkup FROM Expense WHERE ExpID = 'TM:ONE'"))
    End Sub

    <Fact>
    Public Sub ServiceFeeScheduleKeepsARatePerEmployeeAndActivity()
        Dim b = NewVendor(host.SignIn(), "TV8")
        b.Get("FeeSchedule/AddNewSFS.aspx")
        b.Post("ImgAddFeeSch", "txtSFSID", "TSFS", "txtSFSDesc", "Test service rates")
        b.Get("FeeSchedule/ServiceFeeSchedule.aspx")
        ' Choosing the schedule posts back, and New then adds a row to it.
        Click(b, "FSID", "FSID", "TSFS")
        b.Post("cmdNew")
        Click(b, "txtEmp", "txtEmp", "TV8")
        Click(b, "txtActivity", "txtActivity", "PA:SRV")
        b.Post("cmdSave", "txtNewBillRate", "99", "txtNewCostRate", "45")
        b.Get("FeeSchedule/ServiceFeeSchedule.aspx")
        Click(b, "FSID", "FSID", "TSFS")
        ' (?s) lets .*? cross line breaks; the employee, activity and bill rate must appear in
        ' that order.
        Assert.Matches("(?s)<td>TV8</td>.*?<td>PA:SRV</td>.*?99\.00", b.Html)
    End Sub

    <Fact>
    Public Sub ExpenseFeeScheduleKeepsACostPerEmployeeAndExpense()
        Dim b = NewVendor(host.SignIn(), "TV9")
        b.Get("FeeSchedule/AddNewEFS.aspx")
        b.Post("img_Nsave", "txtNewScheduleID", "TEFS", "txtNewScheduleDesc", "Test expense rates")
        b.Get("FeeSchedule/ExpenseFeeSchedule.aspx")
        Click(b, "ddScheduleID", "ddScheduleID", "TEFS")
        b.Post("cmdNew")
        Click(b, "txtEmp", "txtEmp", "TV9")
        b.Post("cmdSave", "txtExp", "PX:MAT", "txtcost", "0.65", "txtMarkup", "0", "txttax1", "0", "txttax2", "0", "txttax3", "0")
        ' The schedule is opened by its id in the query instead of through the drop-down.
        b.Get("FeeSchedule/ExpenseFeeSchedule.aspx?FSExpID=TEFS")
        Assert.Matches("(?s)<td>TV9</td>.*?<td>PX:MAT</td>.*?0\.65", b.Html)
    End Sub

    ' Sorted by cost, the grid no longer follows the schedule's stored order: Delete takes the row it is clicked on.
    <Fact>
    Public Sub ExpenseFeeScheduleDeletesTheRowClickedInASortedGrid()
        ' G2A has cost 2 and priority 1, and G2B has cost 1 and priority 2, so sorting by cost
        ' puts the rows in the opposite order to their priorities.
        host.Sql("INSERT INTO FeeScheduleExp (FSExpID, FSName, Status) VALUES ('TEFSG2', 'Sorted G2', 'Active');" &
                 "INSERT INTO FeeScheduleDetailExp (FSCounter, FSExpID, EmployeeID, ExpID, ExpCost, PriorityNumber) VALUES " &
                 "(gen_random_uuid(), 'TEFSG2', 'G2A', 'PX:MAT', 2, 1), (gen_random_uuid(), 'TEFSG2', 'G2B', 'PX:MAT', 1, 2);")
        Dim b = host.SignIn()
        b.Get("FeeSchedule/ExpenseFeeSchedule.aspx?FSExpID=TEFSG2")
        ' Finds the ExpCost header's postback target, whose quotes are HTML-encoded as &#39;, and
        ' sorts by it.
        Click(b, Regex.Match(b.Html, "__doPostBack\(&#39;([^&]+)&#39;,&#39;&#39;\)"">ExpCost<").Groups(1).Value)
        ' Deletes the first grid row, which is G2B after an ascending cost sort; only G2A
        ' remaining shows the clicked row went.
        b.Post(RowControl(b, "grdExpenseFeeSchedule", "imgDeleteButton"))
        Assert.Equal("G2A", host.Sql("SELECT string_agg(EmployeeID, '|') FROM FeeScheduleDetailExp WHERE FSExpID = 'TEFSG2'"))
    End Sub

    ' Delete in the edit panel removes the row chosen with Edit.
    <Fact>
    Public Sub ServiceFeeScheduleRowIsDeletedFromItsEditPanel()
        Dim b = NewVendor(host.SignIn(), "G7V")
        b.Get("FeeSchedule/AddNewSFS.aspx")
        b.Post("ImgAddFeeSch", "txtSFSID", "G7SFS", "txtSFSDesc", "G7 rates")
        b.Get("FeeSchedule/ServiceFeeSchedule.aspx")
        Click(b, "FSID", "FSID", "G7SFS")
        b.Post("cmdNew")
        Click(b, "txtEmp", "txtEmp", "G7V")
        Click(b, "txtActivity", "txtActivity", "PA:SRV")
        b.Post("cmdSave", "txtNewBillRate", "77", "txtNewCostRate", "33")
        b.Get("FeeSchedule/ServiceFeeSchedule.aspx")
        Click(b, "FSID", "FSID", "G7SFS")
        ' The tempered .*? stops at </tr>, so the lnkSelect taken is the one in the same row as
        ' the G7V cell.
        Click(b, Regex.Match(b.Html, "(?s)(SFSGrid\$ctl\d+\$lnkSelect)(?:(?!</tr>).)*<td>G7V</td>").Groups(1).Value)
        b.Post("cmdDelete")
        ' A count of 0 shows the only row of G7SFS was deleted.
        Assert.Equal("0", host.Sql("SELECT COUNT(*) FROM FeeScheduleDetail WHERE FSID = 'G7SFS'"))
    End Sub
End Class
