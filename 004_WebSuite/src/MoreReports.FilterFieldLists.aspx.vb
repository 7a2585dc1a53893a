' Builds the filter and regroup drop-down lists for the report named in lblReportName, offering
' only choices whose table the loaded Crystal Reports document declares. It first makes sure the
' custom entity labels are in Session. It then builds two parallel lists, one of display captions
' and one of Crystal field formulas such as {Project.ProjectID}, plus a third list naming the date
' captions. After loading the report file it sends date filters to cmbField1 and cmbField2 and all
' other filters to cmbField3 through cmbField6, then derives group choices for cmbField7 and
' cmbField8 from the ID captions in cmbField3. Every list ends with a blank None item that is
' selected, and the report document is closed and disposed on every path, including early exit and
' failure.
Imports System.Web
Imports System.Web.UI.WebControls
Imports System.Data.OleDb
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Web.httpModule
Imports CrystalDecisions.Web
Imports CrystalDecisions.Shared
Imports APP_CurrencyManager

Partial Public Class MoreReports
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Rebuilds all eight cmbField lists from scratch on each call. pSender is only passed on to
    ''' fp_CheckSelectedTreeview and is not otherwise read here.
    ''' </summary>
    Private Sub fp_GetFilterListNET_v11(ByVal pSender As String)

        ' gs_ReportDir is refreshed from the ReportsPath session entry on every call, before the
        ' Try block. A missing entry converts to Nothing here rather than raising.
        gs_ReportDir = CType(Session.Item("ReportsPath"), String)

        ' liFilterList and liFieldList are parallel: entry n of one is the caption and entry n of
        ' the other is the Crystal field formula. Every Add to one must be paired with an Add to
        ' the other in the same position, or captions and fields drift apart for every later
        ' entry.
        Dim liFilterList As ArrayList
        Dim liFieldList As ArrayList
        ' liExcludeList holds the captions of date filters. Despite its name, being listed here
        ' does not drop a filter; it routes that filter to cmbField1 and cmbField2 instead of
        ' cmbField3 through cmbField6.
        Dim liExcludeList As ArrayList
        Dim dt As DataTable
        Dim lsTableName As String
        Dim liRow As Short
        Dim lsReportFile As String
        Dim lsReportName As String
        Dim lsReportFullName As String
        ' The ReportDocument is created before the Try block so the Finally block can close and
        ' dispose it on every path, including the early exit for an empty report name.
        Dim cr As New ReportDocument

        liFilterList = New ArrayList
        liFieldList = New ArrayList
        liExcludeList = New ArrayList
        dt = New DataTable
        dt.Columns.Add("FilterName")
        dt.Columns.Add("FieldName")

        ' Items are cleared before anything is added, so calling this again for another report
        ' does not leave the previous report's filters behind. cmbField7 and cmbField8 are cleared
        ' too, because the regroup step only appends to them.
        cmbField1.Items.Clear()
        cmbField2.Items.Clear()
        cmbField3.Items.Clear()
        cmbField4.Items.Clear()
        cmbField5.Items.Clear()
        cmbField6.Items.Clear()
        cmbField7.Items.Clear()
        cmbField8.Items.Clear()

        lsReportName = lblReportName.Text

        ' DataSource is reset for the first six lists, which are filled item by item below rather
        ' than by data binding. cmbField7 and cmbField8 have theirs reset only in the branch that
        ' skips the regroup step.
        cmbField1.DataSource = Nothing
        cmbField2.DataSource = Nothing
        cmbField3.DataSource = Nothing
        cmbField4.DataSource = Nothing
        cmbField5.DataSource = Nothing
        cmbField6.DataSource = Nothing
        '1512
        'indicates what regroup lists have been added, stops dups
        Dim li1512SetupsProject As Boolean = False
        ' Together these flags let only the first matching ID caption in cmbField3 produce a group
        ' entry for each entity, so each entity's group appears at most once in cmbField7 and
        ' cmbField8.
        Dim li1512SetupsClient As Boolean = False
        Dim li1512SetupsEmployee As Boolean = False
        Dim li1512SetupsActivity As Boolean = False
        Dim li1512SetupsExpense As Boolean = False
        Dim li1512SetupsVendor As Boolean = False

        Try
            ' Trim and the appended empty string both yield a String, so a blank or missing label
            ' text is caught by the test below. Exit Sub inside the Try still runs the Finally
            ' block, which closes the unused report document.
            lsReportFullName = Trim(lsReportName) & ""

            If lsReportFullName = "" Then
                Exit Sub
            End If

            ' fp_CheckSelectedTreeview is the only step before cr.Load that receives lsReportFile.
            ' Which file is loaded below therefore depends on what this call does with the full
            ' name and pSender.
            fp_CheckSelectedTreeview(lsReportFullName, lsReportFile, pSender)
            '*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-
            'Parse custom labels from Session variables to check if labels have been defined.

            If Session.Item("ELCustomLabelFlag1") = "" Then
                ' Each label group is checked through its first numbered key; an absent Session
                ' entry compares equal to an empty string here. When that key is empty,
                ' fp_GetCustomLabel is called with the key prefix. Only these four groups are
                ' checked this way; every other label used below is read from Session as it
                ' stands.
                fp_GetCustomLabel("ELCustomLabelFlag")
            End If

            If Session.Item("gs_Employee_CusLabels_1") = "" Then
                fp_GetCustomLabel("gs_Employee_CusLabels")
            End If

            If Session.Item("gs_Project_CusLabels_1") = "" Then
                fp_GetCustomLabel("gs_Project_CusLabels")
            End If

            If Session.Item("Client_CustomLabel_1") = "" Then
                fp_GetCustomLabel("Client_CustomLabel")
            End If

            'initialize the three lists
            'display list
            liFilterList.Add(Session.Item("gs_Project_CusLabels_0") & " ID")
            ' Captions are built from Session labels so they follow the user's own terms. A label
            ' missing from Session concatenates as an empty string, so with no project label this
            ' caption is just " ID". Date routing and the regroup step both match captions by
            ' text, so caption wording matters beyond display.
            liFieldList.Add("{Project.ProjectID}")
            liFilterList.Add(Session.Item("Client_CustomLabel") & " ID")
            liFieldList.Add("{Client.ClientID}")
            liFilterList.Add(Session.Item("gs_Employee_CusLabels_0") & " ID")
            liFieldList.Add("{Employee.EmployeeID}")
            liFilterList.Add(Session.Item("Activity_CustomLabel") & " ID")
            liFieldList.Add("{Activity.ActivityID}")
            liFilterList.Add(Session.Item("EC_CustomLabel") & " ID")
            liFieldList.Add("{Expense.ExpID}")

            liFilterList.Add("Parent " & Session.Item("gs_Project_CusLabels_0") & " ID")
            ' Entries are grouped by entity. Their order here is the order in which they appear in
            ' each drop-down, because the matching loop walks the lists front to back.
            liFieldList.Add("{Project.ParentProjectID}")
            liFilterList.Add(Session.Item("gs_Project_CusLabels_0") & " " & Session.Item("Budget_CustomLabel") & " ID")
            liFieldList.Add("{Project.BudgetID}")
            liFilterList.Add(Session.Item("gs_Project_CusLabels_0") & " " & Session.Item("Client_CustomLabel") & " ID")
            liFieldList.Add("{Project.ClientID}")
            liFilterList.Add(Session.Item("gs_Project_CusLabels_0") & " Contract Type")
            liFieldList.Add("{Project.ProjectConType}")
            liFilterList.Add(Session.Item("gs_Project_CusLabels_0") & " Fee Schedule")
            liFieldList.Add("{Project.FSID}")
            liFilterList.Add(Session.Item("gs_Project_CusLabels_0") & " Manager")
            liFieldList.Add("{Project.EmployeeID}")
            liFilterList.Add(Session.Item("gs_Project_CusLabels_0") & " Status")
            liFieldList.Add("{Project.ProjectStatus}")


            'seperate 
            liFilterList.Add(Session.Item("gs_Project_CusLabels_0") & " Group")
            ' Group filters point at a separate group table, so they appear only when the report
            ' declares that group table, whether or not it declares the base entity table.
            liFieldList.Add("{ProjectGroup.PGID}")

            liFilterList.Add(Session.Item("gs_Project_CusLabels_0") & " " & Session.Item("gs_Project_CusLabels_1"))
            ' The numbered custom labels caption the ProjectOther fields. If a numbered label was
            ' never set, the caption is the project label followed by a trailing space.
            liFieldList.Add("{Project.ProjectOther1}")
            liFilterList.Add(Session.Item("gs_Project_CusLabels_0") & " " & Session.Item("gs_Project_CusLabels_2"))
            liFieldList.Add("{Project.ProjectOther2}")
            liFilterList.Add(Session.Item("gs_Project_CusLabels_0") & " " & Session.Item("gs_Project_CusLabels_3"))
            liFieldList.Add("{Project.ProjectOther3}")
            liFilterList.Add(Session.Item("gs_Project_CusLabels_0") & " " & Session.Item("gs_Project_CusLabels_4"))
            liFieldList.Add("{Project.ProjectOther4}")
            liFilterList.Add(Session.Item("gs_Project_CusLabels_0") & " " & Session.Item("gs_Project_CusLabels_5"))
            liFieldList.Add("{Project.ProjectOther5}")
            liFilterList.Add(Session.Item("gs_Project_CusLabels_0") & " " & Session.Item("gs_Project_CusLabels_6"))
            liFieldList.Add("{Project.ProjectOther6}")
            liFilterList.Add(Session.Item("gs_Project_CusLabels_0") & " " & Session.Item("gs_Project_CusLabels_7"))
            liFieldList.Add("{Project.ProjectOther7}")

            liFilterList.Add(Session.Item("Client_CustomLabel") & " Manager")
            ' Client filters follow the same layout as the project ones: manager, status and zip
            ' from Client, group from ClientGroup, and ClientOther1 to ClientOther5 captioned by
            ' the numbered client labels.
            liFieldList.Add("{Client.EmployeeID}")
            liFilterList.Add(Session.Item("Client_CustomLabel") & " Status")
            liFieldList.Add("{Client.Status}")
            liFilterList.Add(Session.Item("Client_CustomLabel") & " Zip Code")
            liFieldList.Add("{Client.ClientZip}")

            'separate
            liFilterList.Add(Session.Item("Client_CustomLabel") & " Group")
            liFieldList.Add("{ClientGroup.CGID}")

            liFilterList.Add(Session.Item("Client_CustomLabel") & " " & Session.Item("Client_CustomLabel_1"))
            liFieldList.Add("{Client.ClientOther1}")
            liFilterList.Add(Session.Item("Client_CustomLabel") & " " & Session.Item("Client_CustomLabel_2"))
            liFieldList.Add("{Client.ClientOther2}")
            liFilterList.Add(Session.Item("Client_CustomLabel") & " " & Session.Item("Client_CustomLabel_3"))
            liFieldList.Add("{Client.ClientOther3}")
            liFilterList.Add(Session.Item("Client_CustomLabel") & " " & Session.Item("Client_CustomLabel_4"))
            liFieldList.Add("{Client.ClientOther4}")
            liFilterList.Add(Session.Item("Client_CustomLabel") & " " & Session.Item("Client_CustomLabel_5"))
            liFieldList.Add("{Client.ClientOther5}")

            liFilterList.Add(Session.Item("gs_Employee_CusLabels_0") & " Department")
            ' Employee filters all read from Employee except the group, which needs EmployeeGroup
            ' in the report.
            liFieldList.Add("{Employee.EmpDepartment}")
            liFilterList.Add(Session.Item("gs_Employee_CusLabels_0") & " Title")
            liFieldList.Add("{Employee.EmpTitle}")
            liFilterList.Add(Session.Item("gs_Employee_CusLabels_0") & " Group")
            liFieldList.Add("{EmployeeGroup.EGID}")
            liFilterList.Add(Session.Item("gs_Employee_CusLabels_0") & " Status")
            liFieldList.Add("{Employee.Status}")
            liFilterList.Add(Session.Item("gs_Employee_CusLabels_0") & " Manager")
            liFieldList.Add("{Employee.EmpManager}")
            liFilterList.Add(Session.Item("VNDRCustonLabel") & " Records")
            ' The vendor label captions the Employee.IsSub field, so this filter depends on the
            ' Employee table being declared, not on any vendor table.
            liFieldList.Add("{Employee.IsSub}")

            liFilterList.Add(Session.Item("gs_Employee_CusLabels_0") & " " & Session.Item("gs_Employee_CusLabels_1"))
            liFieldList.Add("{Employee.EmpOther1}")
            liFilterList.Add(Session.Item("gs_Employee_CusLabels_0") & " " & Session.Item("gs_Employee_CusLabels_2"))
            liFieldList.Add("{Employee.EmpOther2}")
            liFilterList.Add(Session.Item("gs_Employee_CusLabels_0") & " " & Session.Item("gs_Employee_CusLabels_3"))
            liFieldList.Add("{Employee.EmpOther3}")
            liFilterList.Add(Session.Item("gs_Employee_CusLabels_0") & " " & Session.Item("gs_Employee_CusLabels_4"))
            liFieldList.Add("{Employee.EmpOther4}")
            liFilterList.Add(Session.Item("gs_Employee_CusLabels_0") & " " & Session.Item("gs_Employee_CusLabels_5"))
            liFieldList.Add("{Employee.EmpOther5}")

            '1212

            liFilterList.Add(Session.Item("Activity_CustomLabel") & " Billable")
            ' Activity and expense filters pair a billable flag, a group table and an inactive
            ' flag for each entity.
            liFieldList.Add("{Activity.ActivityBillable}")
            liFilterList.Add(Session.Item("Activity_CustomLabel") & " Group")
            liFieldList.Add("{ActivityGroup.AGID}")
            liFilterList.Add(Session.Item("Activity_CustomLabel") & " Is Inactive")
            liFieldList.Add("{Activity.IsInActive}")

            liFilterList.Add(Session.Item("EC_CustomLabel") & " Group")
            liFieldList.Add("{ExpenseGroup.XGID}")

            'new for 11
            liFilterList.Add(Session.Item("EC_CustomLabel") & " Paid to Employee")
            ' This caption starts with the expense label but targets ExpenseLog.ELPaid, so it is
            ' offered only for reports that declare ExpenseLog.
            liFieldList.Add("{ExpenseLog.ELPaid}")

            liFilterList.Add(Session.Item("EC_CustomLabel") & " is Product")
            liFieldList.Add("{ExpenseLog.IsProduct}")
            liFilterList.Add(Session.Item("EC_CustomLabel") & " Billable")
            liFieldList.Add("{Expense.ExpBillable}")
            liFilterList.Add(Session.Item("EC_CustomLabel") & " Is Inactive")
            liFieldList.Add("{Expense.IsInActive}")

            liFilterList.Add("Account ID")
            ' Account captions are fixed text and do not use any Session label.
            liFieldList.Add("{AccountList.AccountID}")
            liFilterList.Add("Account Type")
            liFieldList.Add("{AccountList.AccountTypeID}")
            '1310
            liFilterList.Add("Account Is Inactive")
            liFieldList.Add("{AccountList.IsInActive}")
            'For 9.917
            'time entry display filters=========================================
            liFilterList.Add(Session.Item("TECustomLabel") & " " & Session.Item("gs_Project_CusLabels_0") & " ID")
            ' Time entry filters repeat IDs already offered for other tables, and each is kept
            ' apart by its table prefix. For example, a report declaring both Project and
            ' TimeEntry shows both the plain project ID caption and the time entry project ID
            ' caption.
            liFieldList.Add("{TimeEntry.ProjectID}")

            liFilterList.Add(Session.Item("TECustomLabel") & " " & Session.Item("Activity_CustomLabel") & " ID")
            liFieldList.Add("{TimeEntry.ActivityID}")

            liFilterList.Add(Session.Item("TECustomLabel") & " Bill")
            liFieldList.Add("{TimeEntry.TEBill}")

            liFilterList.Add(Session.Item("TECustomLabel") & " Bill Status")
            liFieldList.Add("{TimeEntry.TEBillStatus}")

            liFilterList.Add(Session.Item("TECustomLabel") & " " & Session.Item("gs_Employee_CusLabels_0") & " ID")
            liFieldList.Add("{TimeEntry.EmployeeID}")

            liFilterList.Add(Session.Item("TECustomLabel") & " Extra Work")
            liFieldList.Add("{TimeEntry.TEXtraWork}")

            liFilterList.Add(Session.Item("TECustomLabel") & " Approved")
            liFieldList.Add("{TimeEntry.TEPosted}")

            liFilterList.Add(Session.Item("TECustomLabel") & " " & Session.Item("TECustomLabelFlag1"))
            ' The time entry flag captions come from the TECustomLabelFlag keys, which are not
            ' among the label groups refreshed by the checks above.
            liFieldList.Add("{TimeEntry.TEFlag1}")

            liFilterList.Add(Session.Item("TECustomLabel") & " " & Session.Item("TECustomLabelFlag2"))
            liFieldList.Add("{TimeEntry.TEFlag2}")

            liFilterList.Add(Session.Item("TECustomLabel") & " " & Session.Item("TECustomLabelFlag3"))
            liFieldList.Add("{TimeEntry.TEFlag3}")

            liFilterList.Add(Session.Item("TECustomLabel") & " OT")
            liFieldList.Add("{TimeEntry.TEOT}")

            liFilterList.Add(Session.Item("TECustomLabel") & " Approval Status")
            liFieldList.Add("{TimeEntry.ApprovalStatus}")

            'expense log display filters=========================================
            liFilterList.Add(Session.Item("ELCustomLabel") & " " & Session.Item("gs_Employee_CusLabels_0") & " ID")
            ' Expense log filters mirror the time entry ones, each caption prefixed with the
            ' expense log label and its flag captions taken from the ELCustomLabelFlag keys.
            liFieldList.Add("{ExpenseLog.EmployeeID}")

            liFilterList.Add(Session.Item("ELCustomLabel") & " " & Session.Item("EC_CustomLabel") & " ID")
            liFieldList.Add("{ExpenseLog.ExpID}")

            liFilterList.Add(Session.Item("ELCustomLabel") & " " & Session.Item("gs_Project_CusLabels_0") & " ID")
            liFieldList.Add("{ExpenseLog.ProjectID}")

            liFilterList.Add(Session.Item("ELCustomLabel") & " Billable")
            liFieldList.Add("{ExpenseLog.ELBillable}")

            liFilterList.Add(Session.Item("ELCustomLabel") & " Billed")
            liFieldList.Add("{ExpenseLog.ELBilled}")

            liFilterList.Add(Session.Item("ELCustomLabel") & " " & Session.Item("ELCustomLabelFlag1"))
            liFieldList.Add("{ExpenseLog.ELFlag1}")

            liFilterList.Add(Session.Item("ELCustomLabel") & " " & Session.Item("ELCustomLabelFlag2"))
            liFieldList.Add("{ExpenseLog.ELFlag2}")

            liFilterList.Add(Session.Item("ELCustomLabel") & " " & Session.Item("ELCustomLabelFlag3"))
            liFieldList.Add("{ExpenseLog.ELFlag3}")

            liFilterList.Add(Session.Item("ELCustomLabel") & " Approved")
            liFieldList.Add("{ExpenseLog.ELPosted}")

            liFilterList.Add(Session.Item("ELCustomLabel") & " Approval Status")
            liFieldList.Add("{ExpenseLog.ApprovalStatus}")

            'time expense display filters========================================

            liFilterList.Add("Time Expense " & Session.Item("gs_Project_CusLabels_0") & " ID")
            ' Time expense captions are fixed text apart from the embedded project and employee
            ' labels.
            liFieldList.Add("{TimeExpense.ProjectID}")

            liFilterList.Add("Time Expense " & Session.Item("gs_Employee_CusLabels_0") & " ID")
            liFieldList.Add("{TimeExpense.EmployeeID}")

            liFilterList.Add("Time Expense Billable")
            liFieldList.Add("{TimeExpense.TEBill}")

            liFilterList.Add("Time Expense Bill Status")
            liFieldList.Add("{TimeExpense.TEBillStatus}")

            liFilterList.Add("Time Expense Approved")
            liFieldList.Add("{TimeExpense.TEPosted}")

            liFilterList.Add("Time Expense Overtime")
            liFieldList.Add("{TimeExpense.TEOT}")

            liFilterList.Add("Time Expense is Vendor")
            liFieldList.Add("{TimeExpense.IsSub}")


            liFilterList.Add("Time Expense Extra")
            liFieldList.Add("{TimeExpense.TEXtraWork}")

            liFilterList.Add("Time Expense Flag 1")
            liFieldList.Add("{TimeExpense.TEFlag1}")

            liFilterList.Add("Time Expense Flag 2")
            liFieldList.Add("{TimeExpense.TEFlag2}")

            liFilterList.Add("Time Expense Flag 3")
            liFieldList.Add("{TimeExpense.TEFlag3}")

            liFilterList.Add("Time Expense Approval Status")
            liFieldList.Add("{TimeExpense.ApprovalStatus}")
            liFilterList.Add("Time Expense Memo Exists")
            liFieldList.Add("{TimeExpense.TEMemoExists}")
            liFilterList.Add("Time Expense Bill Rate")
            liFieldList.Add("{TimeExpense.TEBillRate}")

            liFilterList.Add("Time Expense Cost Rate")
            liFieldList.Add("{TimeExpense.TECostRate}")

            liFilterList.Add("Time Expense Reimbursable")
            ' This caption is listed with the time expense filters but its field is in ExpenseLog,
            ' so whether it shows depends on the ExpenseLog table rather than TimeExpense.
            liFieldList.Add("{ExpenseLog.Reimbursable}")
            liFilterList.Add("Time Expense Item")
            liFieldList.Add("{TimeExpense.ActivityID}")
            'Transaction==============================================================================
            liFilterList.Add("Invoice Number")
            ' Transaction filters cover the invoice number, the project and client the transaction
            ' belongs to, late-fee invoices and approval status, all in TransactionTable.
            liFieldList.Add("{TransactionTable.TransactionInvNum}")

            liFilterList.Add("Transaction " & Session.Item("gs_Project_CusLabels_0") & " ID")
            liFieldList.Add("{TransactionTable.ProjectID}")
            'True or False best
            liFilterList.Add("Late Fee Invoices")
            liFieldList.Add("{TransactionTable.isLateFeeInvoice}")

            liFilterList.Add("Transaction " & Session.Item("Client_CustomLabel") & " ID")
            liFieldList.Add("{TransactionTable.ClientID}")

            liFilterList.Add("Invoice Approval Status")
            liFieldList.Add("{TransactionTable.ApprovalStatus}")

            'Payment =================================================================================

            liFilterList.Add(("Payment " & Session.Item("Client_CustomLabel") & " ID"))
            ' The payment client caption uses the client label; the other payment captions are
            ' fixed text.
            liFieldList.Add("{Payment.ClientID}")

            liFilterList.Add("Payment Retainer")
            liFieldList.Add("{Payment.PayRetainer}")

            liFilterList.Add("Payment Method")
            liFieldList.Add("{Payment.PayMethod}")

            liFilterList.Add("Payment Reference")
            liFieldList.Add("{Payment.PayRef}")


            'Budget =================================================================================

            liFilterList.Add(Session.Item("Budget_CustomLabel") & " ID")
            ' The budget ID caption uses the budget label. The fee schedule captions are fixed and
            ' split between FeeSchedule and FeeScheduleExp.
            liFieldList.Add("{Budget.BudgetID}")

            liFilterList.Add("Fee Schedule ID")
            liFieldList.Add("{FeeSchedule.FSID}")

            liFilterList.Add("Fee Schedule Status")
            liFieldList.Add("{FeeSchedule.Status}")

            liFilterList.Add("Expense Fee Schedule ID")
            liFieldList.Add("{FeeScheduleExp.FSExpID}")

            liFilterList.Add("Expense Fee Schedule Status")
            liFieldList.Add("{FeeScheduleExp.Status}")

            'Vendor Bill 2186=================================================================================

            liFilterList.Add(Session.Item("VNDRCustonLabel") & " Bill Number")
            ' Vendor bill and purchase order captions combine the vendor and purchase order labels
            ' with the project label where an ID is involved.
            liFieldList.Add("{VendorBill.BillNumber}")

            liFilterList.Add(Session.Item("VNDRCustonLabel") & " ID")
            liFieldList.Add("{VendorBill.VendorID}")

            liFilterList.Add(Session.Item("VNDRCustonLabel") & " Bill Approval Status")
            liFieldList.Add("{VendorBill.ApprovalStatus}")

            liFilterList.Add(Session.Item("PurchaseOrder_CustomLabel") & " Number")
            liFieldList.Add("{PurchaseOrder.PONumber}")

            liFilterList.Add(Session.Item("PurchaseOrder_CustomLabel") & " " & Session.Item("VNDRCustonLabel") & " ID")
            liFieldList.Add("{PurchaseOrder.VendorID}")

            liFilterList.Add(Session.Item("PurchaseOrder_CustomLabel") & " " & Session.Item("gs_Project_CusLabels_0") & " ID")
            liFieldList.Add("{PurchaseOrder.ProjectID}")

            liFilterList.Add(Session.Item("PurchaseOrder_CustomLabel") & " Detail " & Session.Item("gs_Project_CusLabels_0") & " ID")
            liFieldList.Add("{PurchaseOrderDetail.ProjectID}")

            ' The (PC) suffix separates this ProjectControl caption from the plain project ID
            ' caption in the list. Both still contain the project label followed by ID, which
            ' matters to the substring match in the regroup step.
            liFilterList.Add(Session.Item("gs_Project_CusLabels_0") & " ID (PC)")
            liFieldList.Add("{ProjectControl.ProjectID}")

            liFilterList.Add(Session.Item("gs_Project_CusLabels_0") & " Journal " & Session.Item("gs_Project_CusLabels_0") & " ID")
            ' The journal captions repeat the project label, as in the project label, Journal, the
            ' project label again and ID.
            liFieldList.Add("{ProjectJournal.ProjectID}")
            liFilterList.Add(Session.Item("gs_Project_CusLabels_0") & " Journal " & Session.Item("gs_Employee_CusLabels_0") & " ID")
            liFieldList.Add("{ProjectJournal.EmployeeID}")

            liFilterList.Add("Journal Type")
            liFieldList.Add("{ProjectJournal.JType}")

            'Retainer Invoice number
            liFilterList.Add("Retainer Invoice Number")
            ' The retainer invoice number is taken from RetainerHistory, not TransactionTable.
            liFieldList.Add("{RetainerHistory.TransactionInvNum}")


            liFilterList.Add("To Do Entry Type")
            liFieldList.Add("{ToDoTable.EntryType}")

            liFilterList.Add("To Do Status")
            liFieldList.Add("{ToDoTable.Status}")

            liFilterList.Add("Priority")
            liFieldList.Add("{ToDoTable.Priority}")
            'workflow
            liFilterList.Add("Work Flow Entry Type")
            ' Work flow filters all come from the WorkFlow table.
            liFieldList.Add("{WorkFlow.EntryType}")

            liFilterList.Add("Work Flow Action")
            liFieldList.Add("{WorkFlow.WorkFlowAction}")

            liFilterList.Add("Work Flow Action By")
            liFieldList.Add("{WorkFlow.ActionBy}")

            liFilterList.Add("Work Flow Type")
            liFieldList.Add("{WorkFlow.WorkFlowType}")

            'AP Transaction
            liFilterList.Add("Transaction Type")
            ' The AP captions are fixed text and span several tables: APTransactionTable,
            ' APTransactionDetails, CheckDetails, Deposit and DepositDetails. Each filter is shown
            ' according to its own table.
            liFieldList.Add("{APTransactionTable.TransactionType}")

            liFilterList.Add("Reference")
            liFieldList.Add("{APTransactionTable.Ref}")

            liFilterList.Add("Payee")
            liFieldList.Add("{APTransactionTable.PayeeID}")

            liFilterList.Add("Payee Type")
            liFieldList.Add("{APTransactionTable.PayeeType}")

            liFilterList.Add("Debit Account")
            liFieldList.Add("{APTransactionDetails.DebitAccountID}")

            liFilterList.Add("Credit Account")
            liFieldList.Add("{APTransactionDetails.CreditAccountID}")

            liFilterList.Add("Check Number")
            liFieldList.Add("{CheckDetails.CheckNumber}")

            liFilterList.Add("To Print")
            liFieldList.Add("{CheckDetails.PrintStatus}")

            liFilterList.Add("Deposit To Account")
            liFieldList.Add("{Deposit.DepositToAccountID}")

            liFilterList.Add("Deposit From Account")
            liFieldList.Add("{DepositDetails.DepositFromAccountID}")

            liFilterList.Add("Depositor")
            liFieldList.Add("{DepositDetails.DepositorID}")

            liFilterList.Add("Depositor Type")
            liFieldList.Add("{DepositDetails.DepositorType}")

            ' The reference filter depends on a stored setting read through the connection in the
            ' cnGlobal session entry. When GENERAL_ELECTRONIC_INVOICE_CALC_METHOD reads "137
            ' Method", the caption Reference Number maps to TransactionTable.ReferenceNum;
            ' otherwise Referral Number maps to TransactionTable.RFNumber. Only one of the two is
            ' ever offered.
            If gf_GetSettings(CType(Session.Item("cnGlobal"), OleDbConnection), "GENERAL_ELECTRONIC_INVOICE_CALC_METHOD", "137 Method", False, "") = "137 Method" Then
                liFilterList.Add("Reference Number")
                liFieldList.Add("{TransactionTable.ReferenceNum}")
            Else
                liFilterList.Add("Referral Number")
                liFieldList.Add("{TransactionTable.RFNumber}")
            End If

            liFilterList.Add("PL Cash Account ID")
            ' The profit and loss filters come in matching cash and accrual sets of account,
            ' project and employee IDs, told apart by the PL Cash and PL Accrual prefixes.
            liFieldList.Add("{ProfitAndLossCash.AccountID}")


            liFilterList.Add("PL Cash " & Session.Item("gs_Project_CusLabels_0") & " ID")
            liFieldList.Add("{ProfitAndLossCash.ProjectID}")

            liFilterList.Add("PL Cash " & Session.Item("gs_Employee_CusLabels_0") & " ID")
            liFieldList.Add("{ProfitAndLossCash.EmployeeID}")

            liFilterList.Add("PL Accrual Account ID")
            liFieldList.Add("{ProfitAndLossAccrual.AccountID}")

            liFilterList.Add("PL Accrual " & Session.Item("gs_Project_CusLabels_0") & " ID")
            liFieldList.Add("{ProfitAndLossAccrual.ProjectID}")

            liFilterList.Add("PL Accrual " & Session.Item("gs_Employee_CusLabels_0") & " ID")
            liFieldList.Add("{ProfitAndLossAccrual.EmployeeID}")


            'Budget
            liFilterList.Add("Budget " & Session.Item("gs_Project_CusLabels_0") & " ID")
            ' The Budget and Budget_1 prefixes keep these two captions apart, although both point
            ' at a ProjectID field in different tables.
            liFieldList.Add("{BudgetComparisonByActivity.ProjectID}")

            liFilterList.Add("Budget_1 " & Session.Item("gs_Project_CusLabels_0") & " ID")
            liFieldList.Add("{BudgetComparisonByEmployee.ProjectID}")

            '****************************************************************************************
            'dates
            liFilterList.Add("Allocation Start Date")
            ' From here on, each date caption is added to all three lists. Each exclude entry is
            ' built from the same expression as its caption, so the exact-text lookup below finds
            ' it even when the caption includes a Session label.
            liFieldList.Add("{EmployeeProjectData.StartDate}")
            liExcludeList.Add("Allocation Start Date")

            liFilterList.Add("Allocation End Date")
            liFieldList.Add("{EmployeeProjectData.EndDate}")
            liExcludeList.Add("Allocation End Date")

            liFilterList.Add("Journal Entry Date")
            liFieldList.Add("{ProjectJournal.JDate}")
            liExcludeList.Add("Journal Entry Date")

            liFilterList.Add(Session.Item("VNDRCustonLabel") & " Bill Date")
            liFieldList.Add("{VendorBill.BillDate}")
            liExcludeList.Add(Session.Item("VNDRCustonLabel") & " Bill Date")

            liFilterList.Add("Time Expense Date")
            liFieldList.Add("{TimeExpense.TEDate}")
            liExcludeList.Add("Time Expense Date")

            liFilterList.Add(Session.Item("TECustomLabel") & " Date")
            liFieldList.Add("{TimeEntry.TEDate}")
            liExcludeList.Add(Session.Item("TECustomLabel") & " Date")

            liFilterList.Add(Session.Item("ELCustomLabel") & " Date")
            liFieldList.Add("{ExpenseLog.ELDate}")
            liExcludeList.Add(Session.Item("ELCustomLabel") & " Date")

            liFilterList.Add("Invoice Date")
            liFieldList.Add("{TransactionTable.InvoiceDate}")
            liExcludeList.Add("Invoice Date")

            liFilterList.Add("Transaction Date")
            liFieldList.Add("{TransactionTable.TransactionDate}")
            liExcludeList.Add("Transaction Date")


            liFilterList.Add("Payment Date")
            liFieldList.Add("{Payment.PayDate}")
            liExcludeList.Add("Payment Date")


            liFilterList.Add(Session.Item("gs_Project_CusLabels_0") & " Start Date")
            liFieldList.Add("{Project.ProjectStartDate}")
            liExcludeList.Add(Session.Item("gs_Project_CusLabels_0") & " Start Date")

            liFilterList.Add(Session.Item("gs_Project_CusLabels_0") & " Due Date")
            liFieldList.Add("{Project.DueDate}")
            liExcludeList.Add(Session.Item("gs_Project_CusLabels_0") & " Due Date")

            liFilterList.Add(Session.Item("gs_Employee_CusLabels_0") & " Date Hired")
            liFieldList.Add("{Employee.EmpDateHired}")
            liExcludeList.Add(Session.Item("gs_Employee_CusLabels_0") & " Date Hired")


            'Retainer Invoice Date

            liFilterList.Add("Retainer Invoice Date")
            liFieldList.Add("{RetainerHistory.InvoiceDate}")
            liExcludeList.Add("Retainer Invoice Date")


            liFilterList.Add("To Do Start Date")
            liFieldList.Add("{ToDoTable.StartDate}")
            liExcludeList.Add("To Do Start Date")

            liFilterList.Add("To Do End Date")
            liFieldList.Add("{ToDoTable.EndDate}")
            liExcludeList.Add("To Do End Date")


            liFilterList.Add("To Do Completed Date")
            liFieldList.Add("{ToDoTable.DateCompleted}")
            liExcludeList.Add("To Do Completed Date")

            liFilterList.Add("Work Flow Event Date")
            liFieldList.Add("{WorkFlow.EventDate}")
            liExcludeList.Add("Work Flow Event Date")
            '1030

            liFilterList.Add("AP Transaction Date")
            liFieldList.Add("{APTransactionTable.TransactionDate}")
            liExcludeList.Add("AP Transaction Date")

            liFilterList.Add("Check Date")
            liFieldList.Add("{CheckDetails.CheckDate}")
            liExcludeList.Add("Check Date")

            liFilterList.Add("Deposit Date")
            liFieldList.Add("{Deposit.TransactionDate}")
            liExcludeList.Add("Deposit Date")

            liFilterList.Add("Accrual Basis Invoice Date")
            liFieldList.Add("{ProfitAndLossAccrual.InvoiceDate}")
            liExcludeList.Add("Accrual Basis Invoice Date")

            liFilterList.Add("Cash Basis Payment Date")
            liFieldList.Add("{ProfitAndLossCash.PayDate}")
            liExcludeList.Add("Cash Basis Payment Date")

            liFilterList.Add("Transaction Detail Date")
            liFieldList.Add("{TransactionDetail.Date}")
            liExcludeList.Add("Transaction Detail Date")
            ' The sort is required because the routing test uses BinarySearch, which only answers
            ' correctly on a sorted list. New date entries can be added anywhere above, as long as
            ' this sort stays after the last one.
            liExcludeList.Sort()


            Dim li1 As Integer = 0
            Dim li2 As Integer = 0

            ' The report is loaded only after all lists are built. If loading fails, the exception
            ' goes to the empty Catch, so every drop-down stays empty after the clears above and
            ' Finally still closes the document.
            cr.Load(lsReportFile)
            '*-------------------------------------------------------------------------------------*
            'This first loop structure matches the report fields to the filter options available.
            'This way only filters that pertain to the report fields are shown to the user.

            For liRow = 0 To liFilterList.Count - 1

                ' Each field formula has the form {Table.Field}; only its table part decides
                ' whether the filter is shown.
                lsTableName = CType(liFieldList(liRow), String)

                'looks like the report table has to be in the list of tables the report loaded
                'but the table does not have to exist in the report. So you can confuse your self
                'if you just compare the report file then a filter you put may never show
                Dim li As Short = 0
                Dim lbTableInRptFile As Boolean = False
                ' Substring(1, IndexOf(".") - 1) skips the opening brace and stops before the dot.
                ' For {Project.ProjectID} the dot is at index 8, giving Substring(1, 7), which is
                ' Project. The name must equal a declared table name exactly, so Project does not
                ' match ProjectGroup, and the search stops at the first hit.
                For li = 0 To cr.Database.Tables.Count - 1
                    If cr.Database.Tables(li).Name = lsTableName.Substring(1, lsTableName.IndexOf(".") - 1) Then
                        '1512
                        lbTableInRptFile = True
                        Exit For
                    End If
                Next

                ' A filter whose table the report does not declare is skipped entirely. For
                ' example, a report without TimeEntry never shows any time entry caption.
                If Not lbTableInRptFile Then
                    Continue For
                End If

                ' BinarySearch returns a non-negative index only on an exact match. Date captions
                ' therefore go to the two date lists, and every other caption goes to cmbField3
                ' through cmbField6. The caption is compared as an Object using the default
                ' comparer.
                If liExcludeList.BinarySearch(liFilterList(liRow)) >= 0 Then
                    '*-------------------------------------------------------------------------------------*
                    Dim loItem1 As ListItem = New ListItem
                    ' Separate ListItem objects are created for cmbField1 and cmbField2, so each
                    ' list holds its own item with its own Selected flag.
                    loItem1.Text = CType(liFilterList(liRow), String)
                    loItem1.Value = CType(liFieldList(liRow), String)
                    cmbField1.Items.Add(loItem1)
                    Dim loItem2 As ListItem = New ListItem
                    loItem2.Text = CType(liFilterList(liRow), String)
                    loItem2.Value = CType(liFieldList(liRow), String)
                    cmbField2.Items.Add(loItem2)

                Else
                    Dim li3 As Integer
                    ' li3 from 0 to 3 gives the control names cmbField3 to cmbField6. The new
                    ' DropDownList is only a placeholder; the variable is reassigned to the page
                    ' control found by that ID, and each list gets its own ListItem.
                    For li3 = 0 To 3
                        Dim filterCombo As System.Web.UI.WebControls.DropDownList = New System.Web.UI.WebControls.DropDownList
                        Dim lscontrolName As String = "cmbField" & (li3 + 3)
                        filterCombo = CType(Me.FindControl(lscontrolName), System.Web.UI.WebControls.DropDownList)
                        Dim loItm As ListItem = New ListItem
                        loItm.Text = CType(liFilterList(liRow), String)
                        loItm.Value = CType(liFieldList(liRow), String)
                        filterCombo.Items.Add(loItm)
                    Next
                End If
            Next


            ' The date lists are enabled here, and disabled again below when cmbField1 ends up
            ' with no items.
            If cmbField1.Items IsNot Nothing Then
                cmbField1.Enabled = True
                cmbField2.Enabled = True
                'for loop for combining 'Invoice date' and 'Payment date'
                Dim liItem As Integer = 0
                Dim lbInvoice As Boolean
                Dim lbPayment As Boolean
                ' ListItem.ToString returns the item text, so the test is on captions. Both fixed
                ' captions appear only when the report declares TransactionTable (for Invoice
                ' Date) and Payment (for Payment Date).
                For liItem = 0 To cmbField1.Items.Count - 1
                    If cmbField1.Items.Item(liItem).ToString = "Invoice Date" Then
                        lbInvoice = True
                    End If
                    If cmbField1.Items.Item(liItem).ToString = "Payment Date" Then
                        lbPayment = True
                    End If
                Next
                If lbInvoice Then
                    If lbPayment Then
                        ' Adding by string gives the combined entry the same text and value,
                        ' Invoice/Payment Date, so its value is not in the {Table.Field} form used
                        ' by the other entries. It sits after the date captions and before the
                        ' None item.
                        cmbField1.Items.Add("Invoice/Payment Date")
                        cmbField2.Items.Add("Invoice/Payment Date")
                    End If
                End If
            Else
                cmbField1.Enabled = False
                cmbField2.Enabled = False
            End If

            ' With no date captions at all, both date lists are disabled even though they still
            ' receive a None item below.
            If cmbField1.Items.Count = 0 Then
                cmbField1.Enabled = False
                cmbField2.Enabled = False
            End If
            '*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-

            'R8.03 reports combobox list
            If Me.ViewState("fsSyncSoftware") <> "" Then
                Dim fsSyncFieldObj As DatabaseFieldDefinition
                Dim isFSSyncFound As Boolean = False
                For liRow = 0 To cr.Database.Tables.Count
                    Try
                        fsSyncFieldObj = CType(cr.Database.Tables.Item(liRow).Fields.Item(Me.ViewState("fsSyncFieldName")), DatabaseFieldDefinition)
                        isFSSyncFound = True
                        Exit For
                    Catch ex As Exception
                        'do nothing
                    End Try
                Next

                ' The synced entry is offered with the other non-date filters in cmbField3 to
                ' cmbField6. For a software name S, both its text and value read S Synced.
                If isFSSyncFound = True Then
                    Dim i As Integer
                    For i = 0 To 3
                        Dim rptFilter1 As DropDownList = New DropDownList
                        Dim lscontrolName As String = "cmbField" & i + 3
                        rptFilter1 = CType(Me.FindControl(lscontrolName), DropDownList)
                        Dim loItm As ListItem = New ListItem
                        loItm.Text = Me.ViewState("fsSyncSoftware") & " " & "Synced"
                        loItm.Value = Me.ViewState("fsSyncSoftware") & " " & "Synced"
                        rptFilter1.Items.Add(loItm)
                    Next
                End If
            End If

            '*****************************************************************************************

            Dim li4 As Integer
            ' The None item is appended last to cmbField1 through cmbField6, after all filter
            ' entries. Its text is a single space, so the list shows blank when it is chosen.
            For li4 = 1 To 6
                Dim rptControl As System.Web.UI.WebControls.DropDownList = New DropDownList
                rptControl = CType(Me.FindControl("cmbField" & li4.ToString), DropDownList)
                Dim loItem As ListItem = New ListItem
                loItem.Text = " "
                loItem.Value = "None"
                rptControl.Items.Add(loItem)
            Next

            ' SelectedValue can only be set to a value the list holds. Each of these lists
            ' received a None item just above, so every one of these assignments finds its target.
            cmbField1.SelectedValue = "None"
            cmbField2.SelectedValue = "None"
            cmbField3.SelectedValue = "None"
            cmbField4.SelectedValue = "None"
            cmbField5.SelectedValue = "None"
            cmbField6.SelectedValue = "None"
            'this part fills the Group 'regroup projects", etc dropdowns =========================================================
            If cmbField3.Items IsNot Nothing Then
                For liRow = 0 To cmbField3.Items.Count - 1
                    ' Matching uses Contains on the caption, so any caption holding the project
                    ' label followed by ID qualifies, including the parent or time entry project
                    ' ID captions; the first one in list order wins. With the label Job, Job ID
                    ' precedes Parent Job ID, so Job ID is recorded. An empty label shrinks the
                    ' search text to " ID", which any ID caption matches.
                    If cmbField3.Items(liRow).ToString.Contains(Session.Item("gs_Project_CusLabels_0") & " ID") Then
                        If Not li1512SetupsProject Then
                            Dim loRegroupItem1 As ListItem = New ListItem
                            Dim loRegroupItem2 As ListItem = New ListItem

                            loRegroupItem1.Text = Session.Item("gs_Project_CusLabels_0") & " Group"
                            ' The value joins the group field formula and the matched caption with
                            ' ^, for example {ProjectGroup.PGID}^Job ID. The part after ^ is the
                            ' caption, not a field formula, because ToString returns the item
                            ' text.
                            loRegroupItem1.Value = "{ProjectGroup.PGID}" & "^" & cmbField3.Items(liRow).ToString
                            loRegroupItem2.Text = Session.Item("gs_Project_CusLabels_0") & " Group"
                            loRegroupItem2.Value = "{ProjectGroup.PGID}" & "^" & cmbField3.Items(liRow).ToString
                            cmbField7.Items.Add(loRegroupItem1)
                            cmbField8.Items.Add(loRegroupItem2)
                            ' Setting the flag after the first match stops later project ID
                            ' captions from adding a second project group entry.
                            li1512SetupsProject = True
                        End If
                    End If

                    ' The checks are independent of each other, so one caption can trigger more
                    ' than one entity. For example, the project label, then the client label, then
                    ' ID contains the client label followed by ID, and so also qualifies here.
                    If cmbField3.Items(liRow).ToString.Contains(Session.Item("Client_CustomLabel") & " ID") Then
                        If Not li1512SetupsClient Then
                            Dim loRegroupItem1 As ListItem = New ListItem
                            Dim loRegroupItem2 As ListItem = New ListItem

                            loRegroupItem1.Text = Session.Item("Client_CustomLabel") & " Group"
                            loRegroupItem1.Value = "{ClientGroup.CGID}" & "^" & cmbField3.Items(liRow).ToString
                            loRegroupItem2.Text = Session.Item("Client_CustomLabel") & " Group"
                            loRegroupItem2.Value = "{ClientGroup.CGID}" & "^" & cmbField3.Items(liRow).ToString
                            cmbField7.Items.Add(loRegroupItem1)
                            cmbField8.Items.Add(loRegroupItem2)
                            li1512SetupsClient = True
                        End If
                    End If

                    If cmbField3.Items(liRow).ToString.Contains(Session.Item("gs_Employee_CusLabels_0") & " ID") Then
                        If Not li1512SetupsEmployee Then
                            Dim loRegroupItem1 As ListItem = New ListItem
                            Dim loRegroupItem2 As ListItem = New ListItem

                            loRegroupItem1.Text = Session.Item("gs_Employee_CusLabels_0") & " Group"
                            loRegroupItem1.Value = "{EmployeeGroup.EGID}" & "^" & cmbField3.Items(liRow).ToString
                            loRegroupItem2.Text = Session.Item("gs_Employee_CusLabels_0") & " Group"
                            loRegroupItem2.Value = "{EmployeeGroup.EGID}" & "^" & cmbField3.Items(liRow).ToString
                            cmbField7.Items.Add(loRegroupItem1)
                            cmbField8.Items.Add(loRegroupItem2)
                            li1512SetupsEmployee = True
                        End If
                    End If
                    ' Vendor captions such as the vendor bill vendor ID or the purchase order
                    ' vendor ID qualify here, because each contains the vendor label followed by
                    ' ID.
                    If cmbField3.Items(liRow).ToString.Contains(Session.Item("VNDRCustonLabel") & " ID") Then
                        If Not li1512SetupsVendor Then
                            Dim loRegroupItem1 As ListItem = New ListItem
                            Dim loRegroupItem2 As ListItem = New ListItem

                            loRegroupItem1.Text = Session.Item("VNDRCustonLabel") & " Group"
                            loRegroupItem1.Value = "{VendorGroup.XGID}" & "^" & cmbField3.Items(liRow).ToString
                            loRegroupItem2.Text = Session.Item("VNDRCustonLabel") & " Group"
                            loRegroupItem2.Value = "{VendorGroup.XGID}" & "^" & cmbField3.Items(liRow).ToString
                            cmbField7.Items.Add(loRegroupItem1)
                            cmbField8.Items.Add(loRegroupItem2)
                            li1512SetupsVendor = True
                        End If
                    End If

                    ' Activity IDs come from the Activity, TimeEntry or time entry based captions,
                    ' whichever appears first in cmbField3.
                    If cmbField3.Items(liRow).ToString.Contains(Session.Item("Activity_CustomLabel") & " ID") Then
                        If Not li1512SetupsActivity Then
                            Dim loRegroupItem1 As ListItem = New ListItem
                            Dim loRegroupItem2 As ListItem = New ListItem

                            loRegroupItem1.Text = Session.Item("Activity_CustomLabel") & " Group"
                            loRegroupItem1.Value = "{ActivityGroup.AGID}" & "^" & cmbField3.Items(liRow).ToString
                            loRegroupItem2.Text = Session.Item("Activity_CustomLabel") & " Group"
                            loRegroupItem2.Value = "{ActivityGroup.AGID}" & "^" & cmbField3.Items(liRow).ToString
                            cmbField7.Items.Add(loRegroupItem1)
                            cmbField8.Items.Add(loRegroupItem2)
                            li1512SetupsActivity = True
                        End If
                    End If

                    ' The expense check follows the same first-match rule, using the expense label
                    ' and ExpenseGroup.
                    If cmbField3.Items(liRow).ToString.Contains(Session.Item("EC_CustomLabel") & " ID") Then
                        If Not li1512SetupsExpense Then
                            Dim loRegroupItem1 As ListItem = New ListItem
                            Dim loRegroupItem2 As ListItem = New ListItem

                            loRegroupItem1.Text = Session.Item("EC_CustomLabel") & " Group"
                            loRegroupItem1.Value = "{ExpenseGroup.XGID}" & "^" & cmbField3.Items(liRow).ToString
                            loRegroupItem2.Text = Session.Item("EC_CustomLabel") & " Group"
                            loRegroupItem2.Value = "{ExpenseGroup.XGID}" & "^" & cmbField3.Items(liRow).ToString
                            cmbField7.Items.Add(loRegroupItem1)
                            cmbField8.Items.Add(loRegroupItem2)
                            li1512SetupsExpense = True
                        End If

                    End If

                Next

                Dim li4x As Integer
                ' cmbField7 and cmbField8 receive their None item only after any group entries,
                ' matching the layout of the first six lists.
                For li4x = 7 To 8
                    Dim rptControl As System.Web.UI.WebControls.DropDownList = New DropDownList
                    rptControl = CType(Me.FindControl("cmbField" & li4x.ToString), DropDownList)
                    Dim loItem As ListItem = New ListItem
                    loItem.Text = " "
                    loItem.Value = "None"
                    rptControl.Items.Add(loItem)
                Next

                ' Both regroup lists hold a None item at this point, so selecting it cannot fail
                ' even when no group entry was added.
                cmbField7.SelectedValue = "None"
                cmbField8.SelectedValue = "None"
            Else
                cmbField7.DataSource = Nothing
                cmbField8.DataSource = Nothing
            End If
            '===========================================

        Catch ex As Exception
        Finally
            ' Close and Dispose run whether the method finished, stopped at the empty-name check
            ' or failed. Exceptions from any step above are swallowed by the empty Catch, so a
            ' failure leaves the lists in whatever partly filled state they had reached.
            cr.Close()
            cr.Dispose()

            ' Setting the local lists to Nothing only drops these references; the drop-downs keep
            ' the ListItems already built from them.
            liFilterList = Nothing
            liFieldList = Nothing
            liExcludeList = Nothing

        End Try


    End Sub

End Class
