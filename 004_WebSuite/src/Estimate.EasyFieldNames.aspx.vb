' Turns raw column names, report formula texts and stored codes into readable labels and values,
' and helps locate Crystal report parts. fp_MakeEasyFieldName maps a filter or formula name to a
' caption. Some names are read differently depending on the table they come from.
' fp_MakeEasyFieldValue maps a field's stored code to display text. Both return their input
' unchanged when nothing matches or an error occurs. ChkFieldinReport searches the page's
' crReportDocument for a named formula field, and GetCorrectPath finds the first immediate
' subdirectory of a root that holds a given file.
Imports System.Data.SqlClient
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared

Partial Public Class Estimate
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' No return type is declared, so the result comes back as Object, and the ByRef arguments are
    ''' only read. FilterName is trimmed and upper-cased before matching, and every Case label is
    ''' upper-cased too, so the match ignores case and surrounding spaces: " empdatehired " becomes
    ''' "EMPDATEHIRED" and yields "Date Hired". TableName is compared as given, so callers must pass
    ''' it upper-case for the table-specific captions.
    ''' </summary>
    Function fp_MakeEasyFieldName(ByRef FilterName As String, ByRef TableName As String)
        ' A Nothing FilterName makes Trim throw, and the Catch then returns that same Nothing.
        Try
            Select Case FilterName.Trim.ToUpper
                Case "ClientSince".ToUpper : fp_MakeEasyFieldName = "Client Since"
                Case "EmpDateHired".ToUpper : fp_MakeEasyFieldName = "Date Hired"
                Case "Status".ToUpper : fp_MakeEasyFieldName = "Client Status"
                Case "EmpManager".ToUpper : fp_MakeEasyFieldName = "Employee Manager"
                Case "ELDate".ToUpper : fp_MakeEasyFieldName = "Expense Date"
                Case "PayDate".ToUpper : fp_MakeEasyFieldName = "Payment Date"
                Case "ProjectStartDate".ToUpper : fp_MakeEasyFieldName = "Project Start Date"
                ' The same column reads as a Time & Expense log date only for table "TIMEEXPENSE";
                ' any other table, including a lower-case "timeexpense", gets "Time Entry Date".
                Case "TEDate".ToUpper
                    If TableName = "TIMEEXPENSE" Then
                        fp_MakeEasyFieldName = "Time & ExpenseLog Date"
                    Else
                        fp_MakeEasyFieldName = "Time Entry Date"
                    End If
                Case "TransactionDate".ToUpper : fp_MakeEasyFieldName = "Transaction Date"
                Case "InvoiceDate".ToUpper : fp_MakeEasyFieldName = "Invoice Date"
                Case "ActivityID".ToUpper : fp_MakeEasyFieldName = "Activity ID"
                Case "ActivityBillable".ToUpper : fp_MakeEasyFieldName = "Activity Billable"
                Case "AGID".ToUpper : fp_MakeEasyFieldName = "Activity Group"
                Case "BudgetID".ToUpper : fp_MakeEasyFieldName = "Budget ID"
                Case "ClientID".ToUpper : fp_MakeEasyFieldName = "Client ID"
                Case "ClientZip".ToUpper : fp_MakeEasyFieldName = "Client Zip Code"
                Case "CGID".ToUpper : fp_MakeEasyFieldName = "Client Group"
                Case "EmpDepartment".ToUpper : fp_MakeEasyFieldName = "Employee Department"
                Case "EmpTitle".ToUpper : fp_MakeEasyFieldName = "Employee Title"
                Case "EGID".ToUpper : fp_MakeEasyFieldName = "Employee Group"
                Case "ExpID".ToUpper : fp_MakeEasyFieldName = "Expense ID"
                Case "XGID".ToUpper : fp_MakeEasyFieldName = "Expense Group"
                Case "ELBillable".ToUpper : fp_MakeEasyFieldName = "Expense Billable"
                Case "ELBilled".ToUpper : fp_MakeEasyFieldName = "Expense Billed Status"
                Case "ExpID".ToUpper : fp_MakeEasyFieldName = "Expense ID"
                Case "ELFlag1".ToUpper : fp_MakeEasyFieldName = "Expense Log Flag 1"
                Case "ELFlag2".ToUpper : fp_MakeEasyFieldName = "Expense Log Flag 2"
                Case "ELFlag3".ToUpper : fp_MakeEasyFieldName = "Expense Log Flag 3"
                Case "ELPosted".ToUpper : fp_MakeEasyFieldName = "Expense Approved"
                Case "ProjectID".ToUpper : fp_MakeEasyFieldName = "Project ID"
                Case "FSID".ToUpper : fp_MakeEasyFieldName = "Fee Schedule ID"
                Case "PayID".ToUpper : fp_MakeEasyFieldName = "Payment ID"
                Case "PayRetainer".ToUpper : fp_MakeEasyFieldName = "Payment Retainer"
                Case "BudgetID".ToUpper : fp_MakeEasyFieldName = "Budget ID"
                Case "ProjectConType".ToUpper : fp_MakeEasyFieldName = "Contract Type"
                Case "ProjectStatus".ToUpper : fp_MakeEasyFieldName = "Project Status"
                Case "PGID".ToUpper : fp_MakeEasyFieldName = "Project Group"
                Case "ActivityID".ToUpper : fp_MakeEasyFieldName = "Activity ID"
                ' Each TE* case here gives the Time Entry caption only for exactly "TIMEENTRY" and
                ' the broader Time/Expense caption for every other table name.
                Case "TEBill".ToUpper
                    If TableName = "TIMEENTRY" Then
                        fp_MakeEasyFieldName = "Time Entry Billable"
                    Else
                        fp_MakeEasyFieldName = "Time/Expense Billable"
                    End If
                Case "TEBillStatus".ToUpper
                    If TableName = "TIMEENTRY" Then
                        fp_MakeEasyFieldName = "Time Entry Bill Status"
                    Else
                        fp_MakeEasyFieldName = "Time/Expense Bill Status"
                    End If
                ' EmployeeID on the PROJECT table holds the project's manager, so it gets a
                ' different caption there.
                Case "EmployeeID".ToUpper
                    If TableName = "PROJECT" Then
                        fp_MakeEasyFieldName = "Project Manager"
                    Else
                        fp_MakeEasyFieldName = "Employee ID"
                    End If
                Case "TEXtraWork".ToUpper : fp_MakeEasyFieldName = "Extra Work"
                Case "TEPosted".ToUpper
                    If TableName = "TIMEENTRY" Then
                        fp_MakeEasyFieldName = "Time Entry Approved"
                    Else
                        fp_MakeEasyFieldName = "Time/Expense Approved"
                    End If
                Case "TEFlag1".ToUpper
                    If TableName = "TIMEENTRY" Then
                        fp_MakeEasyFieldName = "Time Entry Flag 1"
                    Else
                        fp_MakeEasyFieldName = "Time/Expense Flag 1"
                    End If
                Case "TEFlag2".ToUpper
                    If TableName = "TIMEENTRY" Then
                        fp_MakeEasyFieldName = "Time Entry Flag 2"
                    Else
                        fp_MakeEasyFieldName = "Time/Expense Flag 2"
                    End If
                Case "TEFlag3".ToUpper
                    If TableName = "TIMEENTRY" Then
                        fp_MakeEasyFieldName = "Time Entry Flag 3"
                    Else
                        fp_MakeEasyFieldName = "Time/Expense Flag 3"
                    End If
                Case "TEOT".ToUpper : fp_MakeEasyFieldName = "Overtime"
                Case "TransactionInvNum".ToUpper : fp_MakeEasyFieldName = "Invoice Number"
                Case "PayID".ToUpper : fp_MakeEasyFieldName = "Transaction Pay ID"
                Case "ParentProjectID".ToUpper : fp_MakeEasyFieldName = "Parent Project ID"
                ' The digit comes from the last non-space character of FilterName. For example, "EmpOther3"
                ' gives "Employee Other 3".
                Case "EmpOther1".ToUpper, "EmpOther2".ToUpper, "EmpOther3".ToUpper, "EmpOther4".ToUpper, "EmpOther5".ToUpper : fp_MakeEasyFieldName = "Employee Other " + FilterName.Trim.Substring(FilterName.Trim.Length - 1, 1)
                Case "ClientOther1".ToUpper, "ClientOther2".ToUpper, "ClientOther3".ToUpper, "ClientOther4".ToUpper, "ClientOther5".ToUpper : fp_MakeEasyFieldName = "Client Other " + FilterName.Trim.Substring(FilterName.Trim.Length - 1, 1)
                ' Only suffixes 1 through 7 reach this branch for projects, against 1 through 5
                ' for employees and clients.
                Case "ProjectOther1".ToUpper, "ProjectOther2".ToUpper, "ProjectOther3".ToUpper, "ProjectOther4".ToUpper, "ProjectOther5".ToUpper, "ProjectOther6".ToUpper, "ProjectOther7".ToUpper : fp_MakeEasyFieldName = "Project Other " + FilterName.Trim.Substring(FilterName.Trim.Length - 1, 1)
                Case "PayMethod".ToUpper : fp_MakeEasyFieldName = "Payment Method"
                Case "IsInActive".ToUpper
                    ' Unlike the other table checks, this one upper-cases TableName, so "Activity"
                    ' and "ACTIVITY" both match. Every non-activity table is labelled as an
                    ' expense.
                    If TableName.ToUpper = "ACTIVITY" Then
                        fp_MakeEasyFieldName = "Activity Is Inactive"
                    Else
                        fp_MakeEasyFieldName = "Expense Is Inactive"
                    End If
                ' These labels are whole Crystal summary formula texts, matched character for
                ' character after the outer trim. A formula written with different inner spacing,
                ' such as "Sum({…})", falls through to Case Else.
                Case "Sum ({TransactionTable.TransactionInvBillAmt}, {TransactionTable.ClientID})".ToUpper, "Sum ({TransactionTable.TransactionInvBillAmt}, {TransactionTable.ProjectID})".ToUpper : fp_MakeEasyFieldName = "Amount Billed"
                Case "Sum ({@Amount}, {TimeEntry.EmployeeID})".ToUpper : fp_MakeEasyFieldName = "Billable Amount"
                Case "DataTbl".ToUpper : fp_MakeEasyFieldName = "Entry Type"
                Case "LineNumber".ToUpper : fp_MakeEasyFieldName = "Entry Line Number"
                Case "Maximum ({VendorBill.BillNumber}, {TimeExpense.VendorBillID})".ToUpper : fp_MakeEasyFieldName = "Vendor Bill Number"
                ' The doubled quotes are literal quote characters, so the text matched is MAXIMUM
                ' ({TRANSACTIONTABLE.INVOICEDATE}, {TRANSACTIONTABLE.INVOICEDATE}, "MONTHLY") in
                ' any letter case.
                Case "MAXIMUM ({TRANSACTIONTABLE.INVOICEDATE}, {TRANSACTIONTABLE.INVOICEDATE}, ""MONTHLY"")".ToUpper : fp_MakeEasyFieldName = "Invoice Date Month"
                Case "Maximum ({TransactionTable.ProjectID}, {TransactionTable.TransactionInvNum})".ToUpper : fp_MakeEasyFieldName = "Project ID On Invoice"
                Case "Maximum ({@Emp_Name}, {@Emp_Name})".ToUpper : fp_MakeEasyFieldName = "Employee Name"
                ' Returns the original, untrimmed FilterName, so unknown columns show their raw
                ' name.
                Case Else : fp_MakeEasyFieldName = FilterName
            End Select
        Catch ex As Exception
            fp_MakeEasyFieldName = FilterName
        End Try
    End Function

    ''' <summary>
    ''' Only FieldName is normalised by trimming and upper-casing. Value is compared exactly, with
    ''' no trimming and case-sensitive matching, so " -1" or "a" do not match any case. The result
    ''' is Object, as in fp_MakeEasyFieldName, and any unmatched field or code returns Value
    ''' unchanged.
    ''' </summary>
    Function fp_MakeEasyFieldValue(ByRef FieldName As String, ByRef Value As String)
        Try
            Select Case FieldName.Trim.ToUpper
                Case "PAYMETHOD"
                    ' Payment method codes are strings. A code with no case, such as "10", is
                    ' returned as is, and "A" is matched only in upper case.
                    Select Case Value
                        ' The label for code 1 is read from the "CMainCheck" session entry through
                        ' HttpContext.Current, so it depends on what the session holds for the
                        ' current request.
                        Case "1" : fp_MakeEasyFieldValue = CStr(System.Web.HttpContext.Current.Session("CMainCheck"))
                        Case "2" : fp_MakeEasyFieldValue = "Cash"
                        Case "3" : fp_MakeEasyFieldValue = "Credit"
                        Case "4" : fp_MakeEasyFieldValue = "Writeoff"
                        Case "5" : fp_MakeEasyFieldValue = "Other"
                        Case "6" : fp_MakeEasyFieldValue = "Debit"
                        Case "7" : fp_MakeEasyFieldValue = "Credit Card"
                        Case "8" : fp_MakeEasyFieldValue = "EFT"
                        Case "9" : fp_MakeEasyFieldValue = "Money Order"
                        Case "A" : fp_MakeEasyFieldValue = "Use Retainer"
                        Case "12" : fp_MakeEasyFieldValue = "PayPal"
                        ' Code 13 shows the same session entry prefixed with "E-", read here
                        ' through the page's own Session property.
                        Case "13" : fp_MakeEasyFieldValue = CStr("E-" & Session("CMainCheck"))
                        Case "14" : fp_MakeEasyFieldValue = "Wire Transfer"
                        Case Else : fp_MakeEasyFieldValue = Value
                    End Select
                Case "TEBILL"
                    ' Flags are stored as "-1" for true. Any other text, including "0", "" or
                    ' "True", gives the negative caption.
                    If Value = "-1" Then
                        fp_MakeEasyFieldValue = "Billable"
                    Else
                        fp_MakeEasyFieldValue = "Non-Billable"
                    End If
                Case "ActivityBillable".ToUpper
                    If Value = "-1" Then
                        fp_MakeEasyFieldValue = "Billable"
                    Else
                        fp_MakeEasyFieldValue = "Non-Billable"
                    End If
                Case "ELBillable".ToUpper
                    If Value = "-1" Then
                        fp_MakeEasyFieldValue = "Billable"
                    Else
                        fp_MakeEasyFieldValue = "Non-Billable"
                    End If
                Case "ELBilled".ToUpper
                    ' Bill status uses "P" for billed. Every other value, including lower-case
                    ' "p", reads as "Un-Billed".
                    If Value = "P" Then
                        fp_MakeEasyFieldValue = "Billed"
                    Else
                        fp_MakeEasyFieldValue = "Un-Billed"
                    End If
                Case "ELPosted".ToUpper
                    If Value = "-1" Then
                        fp_MakeEasyFieldValue = "Yes"
                    Else
                        fp_MakeEasyFieldValue = "No"
                    End If
                Case "PayRetainer".ToUpper
                    If Value = "-1" Then
                        fp_MakeEasyFieldValue = "Yes"
                    Else
                        fp_MakeEasyFieldValue = "No"
                    End If
                Case "TEBillStatus".ToUpper
                    If Value = "P" Then
                        fp_MakeEasyFieldValue = "Billed"
                    Else
                        fp_MakeEasyFieldValue = "Un-Billed"
                    End If
                Case "TEXtraWork".ToUpper
                    If Value = "-1" Then
                        fp_MakeEasyFieldValue = "Yes"
                    Else
                        fp_MakeEasyFieldValue = "No"
                    End If
                Case "TEPosted".ToUpper
                    If Value = "-1" Then
                        fp_MakeEasyFieldValue = "Yes"
                    Else
                        fp_MakeEasyFieldValue = "No"
                    End If
                Case "TEOT".ToUpper
                    If Value = "-1" Then
                        fp_MakeEasyFieldValue = "Yes"
                    Else
                        fp_MakeEasyFieldValue = "No"
                    End If

                Case "TEOT".ToUpper
                    If Value = "-1" Then
                        fp_MakeEasyFieldValue = "Yes"
                    Else
                        fp_MakeEasyFieldValue = "No"
                    End If

                ' Fields with no mapping, such as dates and IDs, pass their value through
                ' untouched.
                Case Else : fp_MakeEasyFieldValue = Value
            End Select
        Catch ex As Exception
            ' A Nothing FieldName makes Trim throw, and the raw Value is returned instead.
            fp_MakeEasyFieldValue = Value
        End Try
    End Function
    ''' <summary>
    ''' Scans the formula fields of the page's crReportDocument one by one and stops at the first
    ''' whose Name equals FormulaName exactly, with case counting. A report with no formula fields,
    ''' or no match, yields False.
    ''' </summary>
    Private Function ChkFieldinReport(ByVal FormulaName As String) As Boolean
        Dim FFDef As FormulaFieldDefinition
        Dim frmName As String = String.Empty
        Dim frmflg As Boolean
        ' The loop needs crReportDocument to be loaded first; if it is Nothing, this line throws
        ' and the exception is not caught here.
        For Each FFDef In crReportDocument.DataDefinition.FormulaFields
            frmName = FFDef.Name
            If frmName = FormulaName Then
                frmflg = True
                Exit For
            End If
        Next
        ' frmflg starts as False and only the match sets it, so the result equals the flag.
        If frmflg Then
            ChkFieldinReport = True
        Else
            ChkFieldinReport = False
        End If
    End Function
    ''' <summary>
    ''' Looks for FileName only in the immediate subdirectories of RootDir, neither in RootDir
    ''' itself nor deeper. It returns the first full path that exists, or an empty string when none
    ''' does or RootDir is missing. Errors from listing directories, such as denied access, are not
    ''' caught.
    ''' </summary>
    Private Function GetCorrectPath(ByVal RootDir As String, ByVal FileName As String) As String
        Dim FullPath As String = ""
        If System.IO.Directory.Exists(RootDir) Then
            Dim Dir, DicPath As String
            Dim flg As Boolean = False
            ' The order of the entries decides which subdirectory wins when the file exists in
            ' several.
            Dim strByName() As String = System.IO.Directory.GetDirectories(RootDir)
            For Each Dir In strByName
                ' Directory names come back without a trailing separator, so FileName must start
                ' with one. For example, "C:\Reports\Sales" + "\Est.rpt" gives
                ' "C:\Reports\Sales\Est.rpt"; without the leading backslash the path becomes
                ' "C:\Reports\SalesEst.rpt".
                FullPath = Dir + FileName
                flg = System.IO.File.Exists(FullPath)
                If flg Then
                    Exit For
                End If
            Next
            ' flg holds only the last check, which is true exactly when the loop exited on a
            ' match. A RootDir with no subdirectories leaves it False.
            If flg Then
                GetCorrectPath = FullPath
            Else
                GetCorrectPath = String.Empty
            End If
        Else
            GetCorrectPath = String.Empty
        End If
    End Function

End Class
