' Fills the filter dropdowns of the MoreReports page with the fields that the named Crystal
' Reports file can filter on. A fixed catalogue pairs display labels, built from custom labels
' held in the session, with Crystal field formulas. The report file is loaded, each of its tables
' is checked against the table list of the session's OleDb connection, and only catalogue entries
' whose table appears in the report are kept. Date fields go to the first two dropdowns and all
' other fields to the next four. Group choices derived from the ID fields go to the last two. One
' On Error handler catches a missing file and an unknown report table.
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Data.OleDb
Imports System.Web.UI.WebControls
Imports System.Web.UI
Imports System.Web.Script.Serialization
Imports System.Data
Imports Jayrock.Json
Imports Jayrock.Json.Conversion
Partial Public Class MoreReports
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Depends on Session("ReportsPath") for the report folder, on lblReportName for the file name
    ''' relative to it, and on Session("cnGlobal") holding an open-capable OleDbConnection. Runs top
    ''' to bottom with no return value; its only outputs are the Items of cmbField1 through
    ''' cmbField8 and the text left in strMsg by the error handler.
    ''' </summary>
    Private Sub fp_GetFilterListNET()
        'get list of available report fields
        gs_ReportDir = Session("ReportsPath")

        Dim rFields As System.Web.UI.WebControls.ListItem
        Dim rFieldData As System.Data.DataTable
        Dim fieldLine, rptName As String
        Dim intA As Short
        ' Used as a flag array, not as text: entries assigned True hold the string "True",
        ' untouched entries stay Nothing, and only the IsNot Nothing test below reads them.
        Dim varRFields() As String
        ' errfl tells the error handler which stage failed: 504 while loading the file, 99 when a
        ' report table is not in the schema, and 0 once loading has succeeded.
        Dim errfl, RptQty, intC, intD, intRow, zField As Short
        Dim strMsg, strTemp As String
        Dim tFormula() As String
        Dim lrptField() As String
        Dim oReport As ReportDocument
        Dim actPath As String
        Dim itLine As String = ""
        ' Each flag lets at most one group entry of its kind into cmbField7 and cmbField8, however
        ' many matching ID fields the report offers.
        Dim ActivityGroup, ClientGroup, EmployeeGroup, ExpenseGroup, ProjectGroup, VendorGroup As Boolean
        actPath = ""
        strMsg = ""
        strTemp = ""
        fieldLine = ""
        rFieldData = New System.Data.DataTable
        rFieldData.Columns.Add("FilterName")
        rFieldData.Columns.Add("FieldName")
        ' All eight lists are emptied first so repeated calls, for example after choosing another
        ' report, do not pile up entries from the previous report.
        cmbField1.Items.Clear()
        cmbField2.Items.Clear()
        cmbField3.Items.Clear()
        cmbField4.Items.Clear()
        cmbField5.Items.Clear()
        cmbField6.Items.Clear()
        cmbField7.Items.Clear()
        cmbField8.Items.Clear()
        rptName = Me.lblReportName.Text
        cmbField1.DataSource = Nothing
        cmbField2.DataSource = Nothing
        cmbField3.DataSource = Nothing
        cmbField4.DataSource = Nothing
        cmbField5.DataSource = Nothing
        cmbField6.DataSource = Nothing
        ' Trim turns a Nothing label text into an empty string, so the test below also catches an
        ' unset report name.
        itLine = Trim(rptName) & ""
        If itLine = "" Then
            ' With no report name the dropdowns stay empty and nothing is loaded.
            Exit Sub
        End If
        ' Plain concatenation with no separator added, so ReportsPath must end with a folder
        ' separator or the report name must start with one; itLine is a path relative to that
        ' folder, such as Billing\Account Transaction.rpt.
        actPath = gs_ReportDir & itLine

        'get list of columns for report field list
        'Grab current group names from Settings
        If Session("ELCustomLabelFlag1") = "" Then
            fp_GetCustomLabel("ELCustomLabelFlag")
        End If
        If Session("gs_Employee_CusLabels_1") = "" Then
            fp_GetCustomLabel("gs_Employee_CusLabels")
        End If
        If Session("gs_Project_CusLabels_1") = "" Then
            fp_GetCustomLabel("gs_Project_CusLabels")
        End If
        If Session("Client_CustomLabel_1") = "" Then
            fp_GetCustomLabel("Client_CustomLabel")
        End If

        ' Catalogue of candidate filter fields: lrptField holds the text shown to the user and
        ' tFormula the matching Crystal field reference in {Table.Field} form. Index 0 is never
        ' filled; entries run from 1 to RptQty, and the loop below relies on every index in that
        ' range being set.
        RptQty = 102 'last report field listed below
        ReDim lrptField(RptQty), tFormula(RptQty)
        ' If a session label is missing, the entry still gets built from the fixed suffix alone,
        ' for example " ID".
        lrptField(1) = Session("Activity_CustomLabel") & " ID"
        tFormula(1) = "{Activity.ActivityID}"
        lrptField(2) = Session("Activity_CustomLabel") & " Billable"
        tFormula(2) = "{Activity.ActivityBillable} "
        lrptField(3) = Session("Activity_CustomLabel") & " Group"
        tFormula(3) = "{ActivityGroup.AGID}"
        lrptField(4) = Session("Budget_CustomLabel") & " ID"
        tFormula(4) = "{Budget.BudgetID}"
        lrptField(5) = Session("Client_CustomLabel") & " ID"
        tFormula(5) = "{Client.ClientID}"
        lrptField(6) = Session("Client_CustomLabel") & " Zip Code"
        tFormula(6) = "{Client.ClientZip}"
        lrptField(7) = Session("Client_CustomLabel") & " Group"
        tFormula(7) = "{ClientGroup.CGID}"
        lrptField(8) = Session("gs_Employee_CusLabels_0") & " ID"
        tFormula(8) = "{Employee.EmployeeID}"
        lrptField(9) = Session("gs_Employee_CusLabels_0") & " Department"
        tFormula(9) = "{Employee.EmpDepartment}"
        lrptField(10) = Session("gs_Employee_CusLabels_0") & " Title"
        tFormula(10) = "{Employee.EmpTitle}"
        lrptField(11) = Session("gs_Employee_CusLabels_0") & " Group"
        tFormula(11) = "{EmployeeGroup.EGID}"
        lrptField(12) = Session("EC_CustomLabel") & " ID"
        tFormula(12) = "{Expense.ExpID}"
        lrptField(13) = Session("EC_CustomLabel") & " Group"
        tFormula(13) = "{ExpenseGroup.XGID}"
        lrptField(14) = Session("ELCustomLabel") & " Billable"
        tFormula(14) = "{ExpenseLog.ELBillable}"
        lrptField(15) = Session("ELCustomLabel") & " Log Billed"
        tFormula(15) = "{ExpenseLog.ELBilled}"
        lrptField(16) = Session("ELCustomLabel") & " " & Session("gs_Employee_CusLabels_0") & " ID"
        tFormula(16) = "{ExpenseLog.EmployeeID}"
        lrptField(17) = Session("ELCustomLabel") & " " & Session("EC_CustomLabel") & " ID"
        tFormula(17) = "{ExpenseLog.ExpID}"
        lrptField(18) = Session("ELCustomLabel") & " " & Session("ELCustomLabelFlag1")
        tFormula(18) = "{ExpenseLog.ELFlag1}"
        lrptField(19) = Session("ELCustomLabel") & " " & Session("ELCustomLabelFlag2")
        tFormula(19) = "{ExpenseLog.ELFlag2}"
        lrptField(20) = Session("ELCustomLabel") & " " & Session("ELCustomLabelFlag3")
        tFormula(20) = "{ExpenseLog.ELFlag3}"
        lrptField(21) = Session("ELCustomLabel") & " Approved"
        tFormula(21) = "{ExpenseLog.ELPosted}"
        lrptField(22) = Session("ELCustomLabel") & " " & Session("gs_Project_CusLabels_0") & " ID"
        tFormula(22) = "{ExpenseLog.ProjectID}"
        lrptField(23) = "Fee Schedule ID"
        tFormula(23) = "{FeeSchedule.FSID}"
        lrptField(24) = "Payment ID"
        ' The table part is read from index 1 up to the dot, so this entry yields "x{Payment". It
        ' is skipped unless the report has a table with exactly that name.
        tFormula(24) = "xx{Payment.PayID}xx"
        lrptField(25) = "Payment " & Session("Client_CustomLabel") & " ID"
        tFormula(25) = "{Payment.ClientID}"
        lrptField(26) = "Payment Retainer"
        tFormula(26) = "{Payment.PayRetainer}"
        lrptField(27) = Session("gs_Project_CusLabels_0") & " ID"
        tFormula(27) = "{Project.ProjectID}"
        lrptField(28) = "Parent " & Session("gs_Project_CusLabels_0") & " ID"
        tFormula(28) = "{Project.ParentProjectID}"
        lrptField(29) = Session("gs_Project_CusLabels_0") & " " & Session("Budget_CustomLabel") & " ID"
        tFormula(29) = "{Project.BudgetID}"
        lrptField(30) = Session("gs_Project_CusLabels_0") & " " & Session("Client_CustomLabel") & " ID"
        tFormula(30) = "{Project.ClientID}"
        lrptField(31) = Session("gs_Project_CusLabels_0") & " Contract Type"
        tFormula(31) = "{Project.ProjectConType}"
        lrptField(32) = Session("gs_Project_CusLabels_0") & " Fee Schedule"
        tFormula(32) = "{Project.FSID}"
        lrptField(33) = Session("gs_Project_CusLabels_0") & " Manager"
        tFormula(33) = "{Project.EmployeeID}"
        lrptField(34) = Session("gs_Project_CusLabels_0") & " Status"
        tFormula(34) = "{Project.ProjectStatus}"
        lrptField(35) = Session("gs_Project_CusLabels_0") & " Group"
        tFormula(35) = "{ProjectGroup.PGID}"
        lrptField(36) = Session("TECustomLabel") & " " & Session("Activity_CustomLabel") & " ID"
        tFormula(36) = "{TimeEntry.ActivityID}"
        lrptField(37) = Session("TECustomLabel") & " Bill"
        tFormula(37) = "{TimeEntry.TEBill}"
        lrptField(38) = Session("TECustomLabel") & " Bill Status"
        tFormula(38) = "{TimeEntry.TEBillStatus}"
        lrptField(39) = Session("TECustomLabel") & " " & Session("gs_Employee_CusLabels_0") & " ID"
        tFormula(39) = "{TimeEntry.EmployeeID}"
        lrptField(40) = Session("TECustomLabel") & " Extra Work"
        tFormula(40) = "{TimeEntry.TEXtraWork}"
        lrptField(41) = Session("TECustomLabel") & " Approved"
        tFormula(41) = "{TimeEntry.TEPosted}"
        lrptField(42) = Session("TECustomLabel") & " " & Session("TECustomLabelFlag1")
        tFormula(42) = "{TimeEntry.TEFlag1}"
        lrptField(43) = Session("TECustomLabel") & " " & Session("TECustomLabelFlag2")
        tFormula(43) = "{TimeEntry.TEFlag2}"
        lrptField(44) = Session("TECustomLabel") & " " & Session("TECustomLabelFlag3")
        tFormula(44) = "{TimeEntry.TEFlag3}"
        lrptField(45) = Session("TECustomLabel") & " OT"
        tFormula(45) = "{TimeEntry.TEOT}"
        lrptField(46) = Session("TECustomLabel") & " " & Session("gs_Project_CusLabels_0") & " ID"
        tFormula(46) = "{TimeEntry.ProjectID}"
        lrptField(47) = Session("TECustomLabel") & " Approved"
        tFormula(47) = "{TimeEntry.TEPosted}"
        lrptField(48) = "Invoice Number"
        tFormula(48) = "{TransactionTable.TransactionInvNum}"
        lrptField(49) = "Transaction Pay ID"
        ' Same layout as the Payment ID entry: the parsed table name is "x{TransactionTable", so
        ' it only survives the table check under that exact name.
        tFormula(49) = "xx{TransactionTable.PayID}xx"
        lrptField(50) = "Transaction " & Session("gs_Project_CusLabels_0") & " ID"
        tFormula(50) = "{TransactionTable.ProjectID}"
        lrptField(51) = Session("gs_Project_CusLabels_0") & " ID (PC)"
        tFormula(51) = "{ProjectControl.ProjectID} "
        lrptField(52) = "Time Expense " & Session("gs_Project_CusLabels_0") & " ID"
        tFormula(52) = "{TimeExpense.ProjectID} "
        lrptField(53) = "Time Expense " & Session("gs_Employee_CusLabels_0") & " ID"
        tFormula(53) = "{TimeExpense.EmployeeID}"
        lrptField(54) = Session("gs_Employee_CusLabels_0") & " Date Hired"
        ' Indexes 54 through 61 are the date fields of the first block; the bucketing test further
        ' down picks them out by that index range, so inserting or moving an entry here changes
        ' which list it lands in.
        tFormula(54) = "{Employee.EmpDateHired}"
        lrptField(55) = Session("ELCustomLabel") & " Date"
        tFormula(55) = "{ExpenseLog.ELDate}"
        lrptField(56) = "Payment Date"
        tFormula(56) = "{Payment.PayDate}"
        lrptField(57) = Session("gs_Project_CusLabels_0") & " Start Date"
        tFormula(57) = "{Project.ProjectStartDate}"
        lrptField(58) = Session("TECustomLabel") & " Date"
        tFormula(58) = "{TimeEntry.TEDate}"
        lrptField(59) = "Transaction Date"
        tFormula(59) = "{TransactionTable.TransactionDate}"
        lrptField(60) = "Invoice Date"
        tFormula(60) = "{TransactionTable.InvoiceDate}"
        lrptField(61) = "Time Expense Date"
        tFormula(61) = "{TimeExpense.TEDate}"
        lrptField(62) = Session("gs_Employee_CusLabels_0") & " " & Session("gs_Employee_CusLabels_1")
        tFormula(62) = "{Employee.EmpOther1}"
        lrptField(63) = Session("gs_Employee_CusLabels_0") & " " & Session("gs_Employee_CusLabels_2")
        tFormula(63) = "{Employee.EmpOther2}"
        lrptField(64) = Session("gs_Employee_CusLabels_0") & " " & Session("gs_Employee_CusLabels_3")
        tFormula(64) = "{Employee.EmpOther3}"
        lrptField(65) = Session("gs_Employee_CusLabels_0") & " " & Session("gs_Employee_CusLabels_4")
        tFormula(65) = "{Employee.EmpOther4}"
        lrptField(66) = Session("gs_Employee_CusLabels_0") & " " & Session("gs_Employee_CusLabels_5")
        tFormula(66) = "{Employee.EmpOther5}"
        lrptField(67) = Session("Client_CustomLabel") & " " & Session("Client_CustomLabel_1")
        tFormula(67) = "{Client.ClientOther1}"
        lrptField(68) = Session("Client_CustomLabel") & " " & Session("Client_CustomLabel_2")
        tFormula(68) = "{Client.ClientOther2}"
        lrptField(69) = Session("Client_CustomLabel") & " " & Session("Client_CustomLabel_3")
        tFormula(69) = "{Client.ClientOther3}"
        lrptField(70) = Session("Client_CustomLabel") & " " & Session("Client_CustomLabel_4")
        tFormula(70) = "{Client.ClientOther4}"
        lrptField(71) = Session("Client_CustomLabel") & " " & Session("Client_CustomLabel_5")
        tFormula(71) = "{Client.ClientOther5}"
        lrptField(72) = Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_1")
        tFormula(72) = "{Project.ProjectOther1}"
        lrptField(73) = Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_2")
        tFormula(73) = "{Project.ProjectOther2}"
        lrptField(74) = Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_3")
        tFormula(74) = "{Project.ProjectOther3}"
        lrptField(75) = Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_4")
        tFormula(75) = "{Project.ProjectOther4}"
        lrptField(76) = Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_5")
        tFormula(76) = "{Project.ProjectOther5}"
        lrptField(77) = Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_6")
        tFormula(77) = "{Project.ProjectOther6}"
        lrptField(78) = Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_7")
        tFormula(78) = "{Project.ProjectOther7}"
        lrptField(79) = "Payment Method"
        tFormula(79) = "{Payment.PayMethod}"
        lrptField(80) = "Time Expense Billable"
        tFormula(80) = "{TimeExpense.TEBill}"
        lrptField(81) = "Time Expense Bill Status"
        tFormula(81) = "{TimeExpense.TEBillStatus}"
        lrptField(82) = "Time Expense Approved"
        tFormula(82) = "{TimeExpense.TEPosted}"
        lrptField(83) = "Time Expense Overtime"
        tFormula(83) = "{TimeExpense.TEOT}"
        lrptField(84) = "Time Expense is Vendor"
        tFormula(84) = "{TimeExpense.IsSub}"
        lrptField(85) = "Time Expense Extra"
        tFormula(85) = "{TimeExpense.TEXtraWork}"
        lrptField(86) = "Time Expense Flag 1"
        tFormula(86) = "{TimeExpense.TEFlag1}"
        lrptField(87) = "Time Expense Flag 2"
        tFormula(87) = "{TimeExpense.TEFlag2}"
        lrptField(88) = "Time Expense Flag 3"
        tFormula(88) = "{TimeExpense.TEFlag3}"
        lrptField(89) = "Time Expense Approval Status"
        tFormula(89) = "{TimeExpense.ApprovalStatus}"
        lrptField(90) = "Time Expense Memo Exists"
        tFormula(90) = "{TimeExpense.TEMemoExists}"
        lrptField(91) = "Time Expense Bill Rate"
        tFormula(91) = "{TimeExpense.TEBillRate}"
        lrptField(92) = "Time Expense Cost Rate"
        tFormula(92) = "{TimeExpense.TECostRate}"
        lrptField(93) = "Time Expense Reimbursable"
        tFormula(93) = "{ExpenseLog.Reimbursable}"
        lrptField(94) = Session("EC_CustomLabel") & " Paid to Employee"
        tFormula(94) = "{ExpenseLog.ELPaid}"
        lrptField(95) = Session("EC_CustomLabel") & " is Product"
        tFormula(95) = "{ExpenseLog.IsProduct}"
        lrptField(96) = Session("Activity_CustomLabel") & " Is Inactive"
        tFormula(96) = "{Activity.IsInActive}"
        lrptField(97) = Session("EC_CustomLabel") & " Billable"
        tFormula(97) = "{Expense.ExpBillable}"
        lrptField(98) = Session("EC_CustomLabel") & " Is Inactive"
        tFormula(98) = "{Expense.IsInActive}"
        lrptField(99) = "Time Expense Item"
        tFormula(99) = "{TimeExpense.ActivityID}"
        lrptField(100) = "Fee Schedule Status"
        tFormula(100) = "{FeeSchedule.Status}"
        lrptField(101) = "Expense Fee Schedule Status"
        tFormula(101) = "{FeeScheduleExp.Status}"
        lrptField(102) = "Expense Fee Schedule ID"
        tFormula(102) = "{FeeScheduleExp.FSExpID}"

        ' Preserve keeps entries 1 to 102 and grows both arrays to index 121 for the second block
        ' of fields.
        ReDim Preserve lrptField(RptQty + 19), tFormula(RptQty + 19) 'if increasing array, set the new array allocation number to last old formula + the largest new formula number being inserted

        ' Sized to match the catalogue so varRFields(intA) is valid for every intA up to RptQty.
        ' No Preserve is needed because it is created fresh here.
        ReDim varRFields(RptQty + 19)

        ' Must equal the highest catalogue index assigned below; a smaller value hides the last
        ' fields, and a larger one runs past the arrays.
        RptQty = 121
        lrptField(103) = Session("Client_CustomLabel") & " Manager"
        tFormula(103) = "{Client.EmployeeID}"
        lrptField(104) = Session("Client_CustomLabel") & " Status"
        tFormula(104) = "{Client.Status}"
        lrptField(105) = "Journal Entry Date"
        tFormula(105) = "{ProjectJournal.JDate}"
        ' Marks a date field outside the 54 to 61 range so it is routed to the date dropdowns, as
        ' are 112 and 121.
        varRFields(105) = True
        lrptField(106) = Session("gs_Project_CusLabels_0") & " Journal " & Session("gs_Project_CusLabels_0") & " ID"
        tFormula(106) = "{ProjectJournal.ProjectID}"
        lrptField(107) = Session("gs_Project_CusLabels_0") & " Journal " & Session("gs_Employee_CusLabels_0") & " ID"
        tFormula(107) = "{ProjectJournal.EmployeeID}"
        lrptField(108) = "Journal Type"
        tFormula(108) = "{ProjectJournal.JType}"
        lrptField(109) = Session("gs_Employee_CusLabels_0") & " Status"
        tFormula(109) = "{Employee.Status}"
        lrptField(110) = Session("VNDRCustonLabel") & " Records"
        tFormula(110) = "{Employee.IsSub}"
        lrptField(111) = Session("gs_Employee_CusLabels_0") & " Manager"
        tFormula(111) = "{Employee.EmpManager}"
        lrptField(112) = Session("gs_Project_CusLabels_0") & " Due Date"
        tFormula(112) = "{Project.DueDate}"
        varRFields(112) = True
        lrptField(113) = "Account ID"
        tFormula(113) = "{AccountList.AccountID}"
        lrptField(114) = "Account Type"
        tFormula(114) = "{AccountList.AccountTypeID}"
        lrptField(115) = "Account Is Inactive"
        tFormula(115) = "{AccountList.IsInActive}"
        lrptField(116) = Session("PurchaseOrder_CustomLabel") & " Number"
        tFormula(116) = "{PurchaseOrder.PONumber}"
        lrptField(117) = Session("PurchaseOrder_CustomLabel") & " " & Session("VNDRCustonLabel") & " ID"
        tFormula(117) = "{PurchaseOrder.VendorID}"
        lrptField(118) = Session("PurchaseOrder_CustomLabel") & " " & Session("gs_Project_CusLabels_0") & " ID"
        tFormula(118) = "{PurchaseOrder.ProjectID}"
        lrptField(119) = Session("VNDRCustonLabel") & " Bill Number"
        tFormula(119) = "{VendorBill.BillNumber}"
        lrptField(120) = Session("VNDRCustonLabel") & " ID"
        tFormula(120) = "{VendorBill.VendorID}"
        lrptField(121) = Session("VNDRCustonLabel") & " Bill Date"
        tFormula(121) = "{VendorBill.BillDate}"
        varRFields(121) = True

        ' Set before the load so that a failure inside Load reaches the handler with the code for
        ' a missing or unreadable file. The On Error jump stays active for the rest of the method,
        ' so any later runtime error also lands in the handler with whatever errfl holds at that
        ' moment.
        errfl = 504
        On Error GoTo ReadOldFormatError

        oReport = New ReportDocument
        oReport.Load(actPath)

        ' From here on, a runtime error reaches the handler with 0 and gets the "not a compatible
        ' report" message.
        errfl = 0

        'get list of tables to check against tables in report
        Dim SqlTable As DataTable = CType(Session("cnGlobal"), OleDb.OleDbConnection).GetSchema("Tables")

        ' Every table used by the report must exist in the connected database; the inner loop
        ' searches the schema rows and sets zField to 99 on a name match.
        For intC = 0 To oReport.Database.Tables.Count - 1 'select only the objects with table property listed
            For intRow = 0 To SqlTable.Rows.Count - 1
                If oReport.Database.Tables(intC).Name = SqlTable.Rows(intRow).Item(2) Then
                    zField = 99
                    Exit For
                End If
            Next
            If zField <> 99 Then
                ' A report table with no matching schema row is treated as an incompatible report
                ' and sent to the handler with errfl 99.
                errfl = 99
                GoTo ReadOldFormatError
            End If
        Next

        ' Keeps only the catalogue fields whose table the report actually uses. Display order
        ' follows catalogue order, not report order.
        For intA = 1 To RptQty
            fieldLine = tFormula(intA)

            intC = 0
            intD = 0
            Dim fchk As Boolean = False
            For intC = 0 To oReport.Database.Tables.Count - 1 'select only the objects with table property listed
                ' The table name is taken between the opening brace and the first dot; for
                ' "{Project.DueDate}" IndexOf(".") is 8, so Substring(1, 7) gives "Project". Every
                ' catalogue entry contains a dot, so the length is never negative.
                If oReport.Database.Tables(intC).Name = fieldLine.Substring(1, fieldLine.IndexOf(".") - 1) Then
                    fchk = True
                    Exit For
                End If
            Next

            If fchk = False Then Continue For
            'For the projected costs report, filter out the payment date and client id fields that are searched for above
            If itLine = "Billing\Account Transaction.rpt" And (lrptField(intA) = "Payment Client ID" Or lrptField(intA) = "Payment Date") Then Continue For

            ' And binds tighter than OrElse, so a field is a date field when its index is 54 to 61
            ' or when varRFields marks it; all others are treated as ID or value fields.
            If intA > 53 And intA < 62 OrElse varRFields(intA) IsNot Nothing Then
                Dim dateField As New System.Web.UI.WebControls.ListItem
                dateField.Text = lrptField(intA)
                dateField.Value = tFormula(intA)
                ' The same ListItem instance is added to both date lists, and likewise to the four
                ' lists below.
                cmbField1.Items.Add(dateField)
                cmbField2.Items.Add(dateField)
            Else
                Dim idField As New System.Web.UI.WebControls.ListItem
                idField.Text = lrptField(intA)
                idField.Value = tFormula(intA)
                cmbField3.Items.Add(idField)
                cmbField4.Items.Add(idField)
                cmbField5.Items.Add(idField)
                cmbField6.Items.Add(idField)
            End If
        Next intA
        ' A blank entry with value "None" is appended last in every list and selected, so each
        ' dropdown starts with no filter chosen.
        rFields = New System.Web.UI.WebControls.ListItem
        rFields.Text = " "
        rFields.Value = "None"
        cmbField1.Items.Add(rFields)
        cmbField2.Items.Add(rFields)
        cmbField3.Items.Add(rFields)
        cmbField4.Items.Add(rFields)
        cmbField5.Items.Add(rFields)
        cmbField6.Items.Add(rFields)
        cmbField1.SelectedValue = "None"
        cmbField2.SelectedValue = "None"
        cmbField3.SelectedValue = "None"
        cmbField4.SelectedValue = "None"
        cmbField5.SelectedValue = "None"
        cmbField6.SelectedValue = "None"

        ' The report is only needed to read its table list, so it is released before the group
        ' lists are built.
        oReport.Dispose()
        oReport.Close()
        oReport = Nothing

        'add group headers depending on fields
        If Not (cmbField3.Items Is Nothing) Then 'list is not empty
            For intA = 0 To cmbField3.Items.Count - 1
                ' ListItem.ToString returns the item's Text, so the match is on the visible label.
                ' With a project label of "Project", both "Project ID" and "Time Expense Project
                ' ID" contain "Project ID"; the first one in list order is used, and the flag
                ' blocks the rest.
                If cmbField3.Items(intA).ToString.Contains(Session("gs_Project_CusLabels_0") & " ID") = True AndAlso ProjectGroup = False Then
                    Dim groupField As New System.Web.UI.WebControls.ListItem
                    groupField.Text = Session("gs_Project_CusLabels_0") & " Group"
                    ' The value joins the group field and the ID label that enabled it with "^",
                    ' for example "{ProjectGroup.PGID}^Project ID", so the consumer can split out
                    ' the linked field.
                    groupField.Value = "{ProjectGroup.PGID}" & "^" & cmbField3.Items(intA).ToString
                    cmbField7.Items.Add(groupField)
                    cmbField8.Items.Add(groupField)
                    ProjectGroup = True
                End If
                ' Same pattern for clients: the first label containing the client ID text, such as
                ' "Client ID" or "Project Client ID", supplies the linked label.
                If cmbField3.Items(intA).ToString.Contains(Session("Client_CustomLabel") & " ID") = True AndAlso ClientGroup = False Then
                    Dim groupField As New System.Web.UI.WebControls.ListItem
                    groupField.Text = Session("Client_CustomLabel") & " Group"
                    groupField.Value = "{ClientGroup.CGID}" & "^" & cmbField3.Items(intA).ToString
                    cmbField7.Items.Add(groupField)
                    cmbField8.Items.Add(groupField)
                    ClientGroup = True
                End If
                If cmbField3.Items(intA).ToString.Contains(Session("Activity_CustomLabel") & " ID") = True AndAlso ActivityGroup = False Then
                    Dim groupField As New System.Web.UI.WebControls.ListItem
                    groupField.Text = Session("Activity_CustomLabel") & " Group"
                    groupField.Value = "{ActivityGroup.AGID}" & "^" & cmbField3.Items(intA).ToString
                    cmbField7.Items.Add(groupField)
                    cmbField8.Items.Add(groupField)
                    ActivityGroup = True
                End If
                ' Matches any label containing the expense label followed by " ID", including the
                ' expense log entry built from the log and expense labels.
                If cmbField3.Items(intA).ToString.Contains(Session("EC_CustomLabel") & " ID") = True AndAlso ExpenseGroup = False Then
                    Dim groupField As New System.Web.UI.WebControls.ListItem
                    groupField.Text = Session("EC_CustomLabel") & " Group"
                    groupField.Value = "{ExpenseGroup.XGID}" & "^" & cmbField3.Items(intA).ToString
                    cmbField7.Items.Add(groupField)
                    cmbField8.Items.Add(groupField)
                    ExpenseGroup = True
                End If
                If cmbField3.Items(intA).ToString.Contains(Session("gs_Employee_CusLabels_0") & " ID") = True AndAlso EmployeeGroup = False Then
                    Dim groupField As New System.Web.UI.WebControls.ListItem
                    groupField.Text = Session("gs_Employee_CusLabels_0") & " Group"
                    groupField.Value = "{EmployeeGroup.EGID}" & "^" & cmbField3.Items(intA).ToString
                    cmbField7.Items.Add(groupField)
                    cmbField8.Items.Add(groupField)
                    EmployeeGroup = True
                End If
                ' The vendor group is offered under the vendor label but its formula reuses the
                ' XGID field name on a VendorGroup table.
                If cmbField3.Items(intA).ToString.Contains(Session("VNDRCustonLabel") & " ID") = True AndAlso VendorGroup = False Then
                    Dim groupField As New System.Web.UI.WebControls.ListItem
                    groupField.Text = Session("VNDRCustonLabel") & " Group"
                    groupField.Value = "{VendorGroup.XGID}" & "^" & cmbField3.Items(intA).ToString
                    cmbField7.Items.Add(groupField)
                    cmbField8.Items.Add(groupField)
                    VendorGroup = True
                End If
            Next
            ' The shared "None" item is appended after the group entries, so it is the last entry
            ' in both group lists, as in the others.
            cmbField7.Items.Add(rFields)
            cmbField8.Items.Add(rFields)
            cmbField7.SelectedValue = "None"
            cmbField8.SelectedValue = "None"
        Else
            cmbField7.DataSource = Nothing
            cmbField8.DataSource = Nothing
        End If

        Exit Sub
ReadOldFormatError:
        ' A load failure builds a message naming the full path that was tried and leaves the
        ' method; the dropdowns keep whatever they held when the error struck, which after the
        ' clearing above is usually nothing.
        If errfl = 504 Then
            strMsg = "Application could not locate the following file" & vbLf & vbLf
            strMsg = strMsg & actPath & vbLf & vbLf
            strMsg = strMsg & " Please make sure the Project or Global settings are pointing" & vbLf
            strMsg = strMsg & " to the correct file." & vbLf & vbLf
            Exit Sub
        Else
            ' Any other code produces "Error #:" followed by the code, then the compatibility text
            ' and the support instruction, for example "Error #:99 - Not a system compatible
            ' Report file.Please ask..."; the dropdowns are left as they were when the error
            ' occurred.
            strMsg = "Error #:" & errfl & " - "
            strTemp = New String(CType("Not a system compatible Report file", Char()))
            strMsg = strMsg + strTemp
            strMsg = strMsg & ".Please ask your system administrator to contact technical support immediately."
        End If
    End Sub
End Class
