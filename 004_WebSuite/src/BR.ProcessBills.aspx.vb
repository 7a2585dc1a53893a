' Turns every grid row flagged for billing into an invoice Transaction record and moves that row's
' units with status 'L' to 'P'. fp_ProcessBills walks the page-level fs_ arrays row by row. For
' each row it picks an invoice number (draft sequence, the project's custom sequence or the INV
' sequence, shared across joint projects of the same group and client) and skips rows whose
' non-draft number already exists. It then inserts the Transaction through f_daTransaction, links
' and reprices ExpenseLog and TimeEntry rows, renumbers their lines, updates the billing schedule
' and totals, and may queue a completion prompt. Created invoices are recorded in the print
' arrays, and non-custom numbers go to subUpdateLastInvNum at the end; fp_GetProjectScalar reads
' single Project values.
Option Strict Off
Imports System.Data.OleDb
Imports System.Web.UI.WebControls
Imports System.Web.UI
Imports Microsoft.VisualBasic
Imports System.Math
Imports System.Web
Imports CrystalDecisions
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Data.SqlClient
Imports System
Imports WebSuite.JSHashTable
Partial Public Class br
    Inherits System.Web.UI.Page

    Private Sub fp_ProcessBills()
        'Purpose: Create new Transaction records for billed information.
        'It will also update the tables Timeentry abd ExpenseLog with the newly created Transaction_rec ID.
        'Then update the status of these units to 'P'.
        '////////////////////////////////////////////////////////////////////////////////
        Dim fold_dsdraft As DataSet
        '******************************************************************************************
        'Prevent Duplicate Invoice Numbers
        'gs_Culb--saving Old invoicenumbers to this array if update is unsuccessful
        Dim gs_Culb() As String
        'Declaration for Flag when Complete Project in BR is triggered
        Dim BitFlagComplete As Boolean                                              ' Purpose: Flag to determine whether triggred BR is 
        '******************************************************************************************
        Dim bu_CurrentMult As Single
        Dim bs_DataFormat As String

        ' Any runtime error jumps to err_ProcessBills, whose Resume Next continues with the
        ' statement after the failing one, so a failed step is passed over rather than ending the
        ' loop.
        On Error GoTo err_ProcessBills
        '////////////////////////////////////////////////////////////////////////////////
        'Create the needed Data adapter
        fp_InitializeDataAdapter()                                                  ' Purpose: Calls initialise Data Adapter Function
        ' Both calls run before the loop, which reads fi_Rows, f_dsTransaction, f_daTransaction
        ' and the fs_ per-row arrays.
        fp_ReFillArrays()


        '//////////////////////////////////////////////////////////////////////////////////////
        'Purpose: saving Old invoicenumbers to gs_Culb() if something happens in updating.
        '//////////////////////////////////////////////////////////////////////////////////////
        Dim dri_Linecounter As Integer = 0
        ' Ensures the "mark completed" confirmation is registered at most once per run, however
        ' many projects reach their contract amount.
        BitFlagComplete = False

        fold_dsDraft = New DataSet
        Dim fs_InvoiceNum As String
        Dim fi_Line As Short, fi_GroupLine As Short
        Dim justInvoice As String
        Dim bcur_PrintBill As OleDbCommand
        ' One command on the session connection is reused for every update below; its parameters
        ' are cleared before and after each parameterised use.
        bcur_PrintBill = New OleDbCommand
        bcur_PrintBill.Connection = Session("cnGlobal")
        Dim fs_SQL As String
        Dim fs_TransID As Guid
        Dim fs_BillNum As String = "0"
        Dim InvNumflag As Boolean = False
        '//////////////////////////////////////////////////////////////////////////////////////////////////
        'Initialise the arrays in order to create the multiple invoices as selected in grid gridBR
        fs_GroupID = Nothing
        fs_GroupInv = Nothing
        fi_GroupCount = 0
        fs_GroupCLient = Nothing

        ReDim fs_GroupID(gridBR.Rows.Count)
        ReDim fs_GroupInv(gridBR.Rows.Count)
        ReDim fs_GroupCLient(gridBR.Rows.Count)

        ' fi_PrintCount is the next free slot in the three parallel print arrays and ends as the
        ' number of invoices created.
        fs_PrintInvoiceNum = Nothing
        fs_PrintContractType = Nothing
        fl_PrintTransactionID = Nothing
        fi_PrintCount = 0
        ReDim fs_PrintInvoiceNum(gridBR.Rows.Count)
        ReDim fs_PrintContractType(gridBR.Rows.Count)
        ReDim fl_PrintTransactionID(gridBR.Rows.Count)

        ' Becomes True as soon as any row is flagged for billing, even if that row is later
        ' skipped as a duplicate.
        fb_validProcess = False                                                                    'fb_validProcess is used in #SUB_INC_BR_Refresh#
        Dim fs_InvoicePrefix As String  'custom invoice numbers
        Dim fs_InvoicePostfix As String
        Dim fs_Invoice As String
        Dim dr_project As DataRow
        Dim dataSTR As String
        For fi_Line = 0 To fi_Rows - 1                                                              'fi_Rows--stores the no.of rows in grid gridBR(datagrid)
            ' "-1" is the string form of VB True, marking rows selected for billing.
            If CStr(fs_Bill(fi_Line)) = "-1" Then                                           'fs_Bill() is enabled if it is VALID for bill selected.
                fb_validProcess = True

                'Create Transaction Record
                'added for custom invoice numbers
                dataSTR = "SELECT UseCustomInvNum,InvPrefix,InvPostFix, InvNum FROM Project Where ProjectID=?;"
                Dim cmd_Project As OleDbCommand = New OleDbCommand(dataSTR, CType(Session("cnGlobal"), OleDbConnection))
                cmd_Project.Parameters.AddWithValue("?", fs_ProjID(fi_Line))
                Dim dt_Project As DataTable = New DataTable
                Dim adp_Project As OleDbDataAdapter = New OleDbDataAdapter(cmd_Project)
                adp_Project.Fill(dt_Project)
                adp_Project.Dispose()
                cmd_Project.Dispose()
                dr_project = dt_Project.Rows(0)
                ' Joint rows share one invoice number per (group, client) pair; an empty joint
                ' flag goes to the plain INV branch.
                If (fs_Joint(fi_Line) <> "") Then           'fs_Joint Stores --The bill is for joint projects
                    If CBool(fs_Joint(fi_Line)) = True Then
                        ' Searches the groups stored so far. A match reuses its number and exits
                        ' early; otherwise the loop finishes with fi_GroupLine one past
                        ' fi_GroupCount, e.g. 3 when fi_GroupCount is 2.
                        For fi_GroupLine = 0 To fi_GroupCount
                            If fs_GroupID(fi_GroupLine) = fs_Grp(fi_Line) And fs_GroupCLient(fi_GroupLine) = fs_ClientID(fi_Line) Then
                                fs_InvoiceNum = fs_GroupInv(fi_GroupLine)
                                Exit For
                            End If
                        Next fi_GroupLine
                        ' No existing group matched, so a new group slot is claimed and a fresh
                        ' number is generated for it.
                        If fi_GroupLine > fi_GroupCount Then
                            fi_GroupCount = fi_GroupCount + 1
                            fs_GroupID(fi_GroupCount) = fs_Grp(fi_Line)
                            ' The number source is chosen in priority order: the DRAFT sequence
                            ' for draft runs, fp_GetNextInvNo when the project uses custom numbers
                            ' (-1), and the INV sequence otherwise.
                            If fb_DraftInvoice = True Then                                                       'custom invoice numbers
                                fs_Invoice = gf_AutoIncrement(CStr(Session("LastInvNum")), "LastInvNum", False, "DRAFT")
                            ElseIf dr_project("UseCustomInvNum") = -1 Then                                     'custom invoice numbers
                                fs_Invoice = fp_GetNextInvNo(fs_ProjID(fi_Line))                               'custom invoice numbers
                            Else                                                                                 'custom invoice numbers 
                                fs_Invoice = gf_AutoIncrement(CStr(Session("LastInvNum")), "LastInvNum", False, "INV")       'custom invoice numbers
                            End If
                            ' Braces are stripped and the result is capped at 95 characters; a
                            ' 100-character value keeps its first 95.
                            fs_Invoice = fs_Invoice.Replace("{", "")
                            fs_Invoice = fs_Invoice.Replace("}", "")
                            If fs_Invoice.Length > 95 Then
                                fs_InvoiceNum = fs_Invoice.Substring(0, 95)
                            Else
                                fs_InvoiceNum = fs_Invoice
                            End If
                            fs_GroupInv(fi_GroupCount) = fs_InvoiceNum
                            fs_GroupCLient(fi_GroupCount) = fs_ClientID(fi_Line)
                        End If
                    Else
                        ' Same number choice as for a new joint group, but every non-joint row
                        ' gets its own number.
                        If fb_DraftInvoice = True Then
                            fs_Invoice = gf_AutoIncrement(CStr(Session("LastInvNum")), "LastInvNum", False, "DRAFT")
                        ElseIf dr_project("UseCustomInvNum") = -1 Then                                     'custom invoice numbers
                            fs_Invoice = fp_GetNextInvNo(fs_ProjID(fi_Line))                               'custom invoice numbers
                        Else
                            fs_Invoice = gf_AutoIncrement(CStr(Session("LastInvNum")), "LastInvNum", False, "INV")
                        End If
                        fs_Invoice = fs_Invoice.Replace("{", "")
                        fs_Invoice = fs_Invoice.Replace("}", "")
                        If fs_Invoice.Length > 95 Then
                            fs_InvoiceNum = fs_Invoice.Substring(0, 95)
                        Else
                            fs_InvoiceNum = fs_Invoice
                        End If
                    End If
                Else
                    ' When the joint flag is empty, the number always comes from the INV sequence,
                    ' whatever the draft and custom settings are.
                    fs_Invoice = gf_AutoIncrement(CStr(Session("LastInvNum")), "LastInvNum", False, "INV")
                    fs_Invoice = fs_Invoice.Replace("{", "")
                    fs_Invoice = fs_Invoice.Replace("}", "")
                    If fs_Invoice.Length > 95 Then
                        fs_InvoiceNum = fs_Invoice.Substring(0, 95)
                    Else
                        fs_InvoiceNum = fs_Invoice
                    End If
                End If

                '//////////////////////////////////////////////////////////////////////////////////////////////
                'Purpose: validating unique invoice numbers
                '//////////////////////////////////////////////////////////////////////////////////////////////
                If fb_DraftInvoice = False And ff_IsDuplicateInvoice(fs_InvoiceNum) = True Then
                    InvNumflag = True
                Else
                    '////////////////////////////////////////////////////////////////////////////////
                    'Create the Transaction record using the BillSchedule record.
                    If fs_BillSched(fi_Line) = True Then
                        fs_SQL = "SELECT BillingScheduleDetail.* FROM BillingScheduleDetail "
                        fs_SQL = fs_SQL & " WHERE BSDCounter = '" & fs_BSDCounter(fi_Line).ToString & "';"
                        'update_transfer
                        Dim folda_daFB As OleDbDataAdapter = New OleDbDataAdapter(fs_SQL, CType(Session("cnGlobal"), OleDbConnection))
                        Dim oldcb As OleDbCommandBuilder = New OleDbCommandBuilder(folda_daFB)
                        folda_daFB.Fill(fold_dsDraft, "BillSched")
                        Dim dtContractFileFB As DataTable = fold_dsDraft.Tables("BillSched")
                        ' Takes BSDBillNum from the last row in the BillSched table, falling back
                        ' to "0" when there are no rows or the value is blank.
                        If dtContractFileFB.Rows.Count = 0 Then                          ''selects each row from transaction table one by one
                            fs_BillNum = "0"
                        Else
                            fs_BillNum = dtContractFileFB.Rows(dtContractFileFB.Rows.Count - 1).Item("BSDBillNum") & ""
                            If fs_BillNum = "" Then
                                fs_BillNum = "0"
                            End If
                        End If
                        dtContractFileFB = Nothing
                    End If

                    Dim dr_Transaction As DataRow
                    ' The row comes from f_dsTransaction so that f_daTransaction can insert it.
                    dr_Transaction = f_dsTransaction.Tables("Transaction").NewRow          ' Purpose: Add new row to Transaction table 

                    ' The GUID is generated here, so the ExpenseLog, TimeEntry and schedule
                    ' updates can reference the transaction without a database round trip.
                    fs_TransID = Guid.NewGuid()
                    dr_Transaction.Item("TransactionID") = fs_TransID                      ' Purpose: Storing the TransactionID

                    dr_Transaction.Item("TransactionDate") = FormatDateTime(Now(), DateFormat.GeneralDate)  'Purpose: Store the Transaction Date

                    dr_Transaction.Item("ProjectID") = fs_ProjID(fi_Line)                  ' Purpose: Storing the ProjectID ------ fs_ setting not updating

                    'Purpose: Modified variable name to TransactionInvBillAmt to eliminate redundant coding of decimal conversions.  
                    dr_Transaction.Item("TransactionInvBillAmt") = CDec(fs_AmtNextDue(fi_Line))
                    Session("TransactionInvBillAmtForMI") = dr_Transaction.Item("TransactionInvBillAmt") 'Report Issue: Total Billable amount in MI is always 0

                    dr_Transaction.Item("TransactionInvSendBillFlag") = "Y"                'Indicates an invoice
                    dr_Transaction.Item("InvSendStatementFlag") = "Y"                      'Purpose: Invoice statement is always sent to the client
                    dr_Transaction.Item("ProjectPO") = fs_PONum(fi_Line)

                    'Added on Feb 20th 2012 to update the default message on invoice in new BillRev
                    'Only update messageon invoice if
                    'The project has a message for invoice
                    'Starts here
                    dataSTR = "SELECT MessageOnInvoice FROM Project Where ProjectID=?;"
                    ' fp_GetProjectScalar returns "" for a missing or null message, so the column
                    ' is set only when the project has a message.
                    Dim Messageoninvoice As String = fp_GetProjectScalar(dataSTR, fs_ProjID(fi_Line))
                    If Messageoninvoice <> "" Then
                        dr_Transaction.Item("MessageOnInvoice") = Messageoninvoice
                    End If
                    ' Drafts are marked -1 and their number is shown in angle brackets, so X
                    ' becomes <X>; real invoices are marked 0.
                    dr_Transaction.Item("IsDraft") = 0
                    If fb_DraftInvoice = True Then
                        dr_Transaction.Item("IsDraft") = -1
                        fs_InvoiceNum = "<" & fs_InvoiceNum & ">"
                    Else
                        ' Non-custom real invoice numbers are collected in gs_Culb, which grows
                        ' one slot at a time, and are passed to subUpdateLastInvNum after the
                        ' loop.
                        If (dr_project("UseCustomInvNum") <> -1) Then
                            dr_Transaction.Item("IsDraft") = 0
                            justInvoice = fs_InvoiceNum
                            ReDim Preserve gs_Culb(dri_Linecounter)   '//////////////////////////////////////////////////////////////////////////////////////
                            gs_Culb(dri_Linecounter) = justInvoice    '//Purpose: saving Invoicenumbers  to this array if something happens in updating
                            dri_Linecounter = dri_Linecounter + 1
                        End If
                    End If
                    ' The final number, brackets included for drafts, is written back to fs_InvNum
                    ' and drives ReferenceNum and RFNumber.
                    fs_InvNum(fi_Line) = fs_InvoiceNum                                  'Stores the Invoice Number 
                    dr_Transaction.Item("TransactionInvNum") = fs_InvoiceNum                               ' Purpose: Storing the TransactionInvNum
                    Session("TransactionInvNumForMI") = fs_InvoiceNum 'Report Issue: Total Billable amount in MI is always 0
                    dr_Transaction.Item("ReferenceNum") = gf_GETReferenceNum(fs_InvoiceNum)     ' Purpose: Storing the ReferenceNum
                    dr_Transaction.Item("RFNumber") = gf_GetRFNumber(fs_InvoiceNum)

                    dr_Transaction.Item("calcHoursWorked") = CDbl(fs_Hrs(fi_Line))         ' Purpose: Storing calcHoursWorked
                    If fs_Memo(fi_Line).Trim <> "" Then
                        dr_Transaction.Item("TransactionMemo") = fs_Memo(fi_Line)           ' Purpose: Storing TransactionMemo
                    End If
                    If fs_Memo2(fi_Line).Trim <> "" Then
                        dr_Transaction.Item("TransactionMemo2") = fs_Memo2(fi_Line)         ' Purpose: Storing TransactionMemo2
                    End If

                    dr_Transaction.Item("InvRetainerAmtApplied") = CDec(fs_Retainer(fi_Line)) ' Purpose: Storing InvRetainerAmtApplied
                    '*** BILLREV CRA A PRA ***
                    dr_Transaction.Item("CRA") = CDec(fs_ClientRetApplied(fi_Line))
                    ' The project part of the retainer is the total retainer minus the client
                    ' part; a retainer of 500 with 200 client applied gives PRA 300.
                    dr_Transaction.Item("PRA") = (CDec(fs_Retainer(fi_Line)) - CDec(fs_ClientRetApplied(fi_Line)))
                    dr_Transaction.Item("TransactionInvDiscount") = CDec(fs_Discount(fi_Line))
                    dr_Transaction.Item("TransactionInvDateFrom") = CDate(txtDateFrom.Text)
                    dr_Transaction.Item("TransactionInvDateTo") = CDate(txtDateTo.Text)
                    ' The schedule bill number is stored only when the billing schedule flag is
                    ' set and true; CShort throws if fs_BillNum is not a small integer.
                    If fs_BillSched(fi_Line) <> "" Then
                        If CBool(fs_BillSched(fi_Line)) Then
                            dr_Transaction.Item("TransactionInvPPNum") = CShort(fs_BillNum) ' Purpose: Storing the TransactionInvPPNum
                        End If
                    End If
                    If fs_Joint(fi_Line) <> "" Then
                        If CBool(fs_Joint(fi_Line)) Then
                            dr_Transaction.Item("TransactionJointInv") = -1                 'Purpose : Storing  TransactionJointInv value
                        Else
                            dr_Transaction.Item("TransactionJointInv") = 0
                        End If
                    Else
                        dr_Transaction.Item("TransactionJointInv") = 0
                    End If
                    dr_Transaction.Item("TransactionManInv") = False
                    dr_Transaction.Item("ExtraAmount") = CDec(fs_ExtraAmount(fi_Line))

                    dr_Transaction.Item("ServiceAmt") = CDec(fs_ServiceAmt(fi_Line))        ' Purpose: Storing ServiceAmt
                    dr_Transaction.Item("ServiceTaxAmt") = CDec(fs_ServiceTaxAmt(fi_Line))
                    dr_Transaction.Item("ExpAmt") = CDec(fs_ExpAmt(fi_Line))                ' Purpose: Storing ExpAmt
                    dr_Transaction.Item("ExpTaxAmt") = CDec(fs_ExpTaxAmt(fi_Line))
                    dr_Transaction.Item("VendorServiceAmt") = Convert.ToDecimal(fs_VenServiceAmt(fi_Line))
                    dr_Transaction.Item("VendorServiceTaxAmt") = Convert.ToDecimal(fs_VenServiceTaxAmt(fi_Line))
                    dr_Transaction.Item("VendorExpenseAmt") = Convert.ToDecimal(fs_VenExpAmt(fi_Line))
                    dr_Transaction.Item("VendorExpenseTaxAmt") = Convert.ToDecimal(fs_VenExpTaxAmt(fi_Line))
                    ' An empty term leaves TermID null; otherwise the text must be a valid GUID,
                    ' or the Guid constructor throws.
                    If (fs_TermID(fi_Line) & "") = "" Then
                        dr_Transaction.Item("TermID") = DBNull.Value                            ' Purpose: Storing TermID
                    Else
                        dr_Transaction.Item("TermID") = New Guid(fs_TermID(fi_Line))
                    End If
                    ' The two values passed after the currency ID are then stored on the row as
                    ' CurrentMultiplier and CurrencyDataFormat.
                    gp_subGetCurMF(fs_CurID(fi_Line), bu_CurrentMult, bs_DataFormat)                   ' Purpose: Computing CurrentMultiplier
                    dr_Transaction.Item("CurrentMultiplier") = bu_CurrentMult
                    dr_Transaction.Item("CurrencyDataFormat") = bs_DataFormat
                    dr_Transaction.Item("MainServiceTaxAmt") = CDec(fs_MainServiceTaxAmt(fi_Line))
                    dr_Transaction.Item("MainExpenseTaxAmt") = CDec(fs_MainExpenseTaxAmt(fi_Line))
                    dr_Transaction.Item("InvoiceDate") = CDate(fs_InvDate(fi_Line))         ' Purpose: Storing InvoiceDate
                    dr_Transaction.Item("ClientID") = fs_ClientID(fi_Line)                  ' Purpose: Storing ClientID
                    If Trim(fs_CliConID(fi_Line)) <> "" Then
                        dr_Transaction.Item("CliConID") = fs_CliConID(fi_Line)              ' Purpose: Storing CliConID
                    End If


                    dr_Transaction.Item("PercentComplete") = CSng(fs_PercentComplete(fi_Line)) ' Purpose: Storing PercentComplete


                    ' Billable to date is billable amount + expenses + main service tax + main
                    ' expense tax; 1000 + 200 + 50 + 10 gives 1260.
                    Dim ldc_CalcAmtBillabletoDate As Decimal
                    ldc_CalcAmtBillabletoDate = CDec(fs_AmtBillable(fi_Line)) + CDec(fs_Exp(fi_Line))
                    ldc_CalcAmtBillabletoDate = ldc_CalcAmtBillabletoDate + CDec(fs_MainServiceTaxAmt(fi_Line)) + CDec(fs_MainExpenseTaxAmt(fi_Line))

                    dr_Transaction.Item("calcAmtBillabletoDate") = ldc_CalcAmtBillabletoDate
                    dr_Transaction.Item("EmployeeID") = Session("gs_UserID")         ' Stores the Username
                    ' LastUpdated is stored in UTC, unlike TransactionDate, which uses local time.
                    dr_Transaction.Item("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now())
                    dr_Transaction.Item("calcServiceAmtBilledtoDate") = CDec(fs_ServiceAmtBilledtoDate(fi_Line))
                    dr_Transaction.Item("calcExpAmtBilledtoDate") = CDec(fs_ExpAmtBilledtoDate(fi_Line))
                    dr_Transaction.Item("calcExtraAmountBilledtoDate") = CDec(fs_ExtraAmountBilledToDate(fi_Line))
                    dr_Transaction.Item("calcExtraTaxAmtBilledtoDate") = CDec(fs_ExtraTaxAmtBilledToDate(fi_Line))
                    dr_Transaction.Item("calcExtraExpAmountBilledtoDate") = CDec(fs_ExtraExpAmountBilledToDate(fi_Line))
                    dr_Transaction.Item("calcExtraExpTaxAmtBilledtoDate") = CDec(fs_ExtraExpTaxAmtBilledToDate(fi_Line))
                    dr_Transaction.Item("calcServiceTaxAmtBilledtoDate") = CDec(fs_ServiceTaxAmtBilledtoDate(fi_Line))
                    dr_Transaction.Item("calcMSTBilledtoDate") = CDec(fs_MSTBilledToDate(fi_Line))
                    dr_Transaction.Item("calcMETBilledtoDate") = CDec(fs_METBilledToDate(fi_Line))
                    dr_Transaction.Item("calcExpTaxAmtBilledToDate") = CDec(fs_ExpTaxAmtBilledToDate(fi_Line))

                    ' An empty WUD value is stored as 0.
                    If fs_USEDWUD(fi_Line) <> "" Then
                        dr_Transaction.Item("UsedWUD") = CInt(fs_USEDWUD(fi_Line))
                    Else
                        dr_Transaction.Item("UsedWUD") = 0
                    End If
                    dr_Transaction.Item("RetainageAmount") = CDec(fs_RetainageAmt(fi_Line))
                    dr_Transaction.Item("FixedFee") = CDec(fs_fixedFee(fi_Line))
                    dr_Transaction.Item("CalcRetainageAmtToDate") = CDec(fs_retainageTillDate(fi_Line))
                    dr_Transaction.Item("CalcRetainagePayAmtToDate") = CDec(fs_RetainagePayAmtToDate(fi_Line))
                    dr_Transaction.Item("ExtraTaxAmount") = CDec(fs_ExtraTaxAmount(fi_Line))
                    dr_Transaction.Item("ExtraExpAmount") = CDec(fs_ExtraExpAmount(fi_Line))
                    dr_Transaction.Item("ExtraExpTaxAmount") = CDec(fs_ExtraExpTaxAmount(fi_Line))

                    dr_Transaction.Item("calcExtraTaxAmtBilledToDate") = CDec(fs_ExtraTaxAmtBilledToDate(fi_Line))
                    dr_Transaction.Item("calcExtraExpAmountBilledToDate") = CDec(fs_ExtraExpAmountBilledToDate(fi_Line))
                    dr_Transaction.Item("calcExtraExpTaxAmtBilledToDate") = CDec(fs_ExtraExpTaxAmtBilledToDate(fi_Line))
                    '//For adding new row to tables

                    '----------------------------
                    'Add new row to datatable and then update then update table via dataadapter.update
                    Dim dtContractFileFB1 As DataTable = f_dsTransaction.Tables("Transaction")
                    ' The row is added and Update is called at once, so each transaction is
                    ' written before its units are linked to it.
                    dtContractFileFB1.Rows.Add(dr_Transaction)

                    ''added for bug- 18891  
                    Err.Clear()
                    ' A failed insert sends the row to Not_Inserted, so its expenses, time
                    ' entries, schedule and totals are not touched; normal error handling is
                    ' restored on both paths.
                    On Error Resume Next                                                    'Purpose: If any issues happen while adding it will continue the loop
                    f_daTransaction.Update(f_dsTransaction.Tables("Transaction"))
                    If Err.Number <> 0 Then
                        On Error GoTo err_ProcessBills
                        GoTo Not_Inserted
                    End If
                    On Error GoTo err_ProcessBills

                    '' **********************************************************
                    'Date filters not populating BillSchedule tab correctly  
                    'added on Mar 29 2012
                    'This section will Populate billSchedule
                    'Starts here
                    ' *'' **********************************************************  
                    fs_TransID = dtContractFileFB1.Rows(dtContractFileFB1.Rows.Count - 1).Item("TransactionID")
                    dtContractFileFB1 = Nothing
                    ' Records the invoice number, contract type and transaction ID of each created
                    ' invoice at the same print index.
                    fs_PrintInvoiceNum(fi_PrintCount) = fs_InvoiceNum
                    fs_PrintContractType(fi_PrintCount) = fs_ConType(fi_Line)
                    fl_PrintTransactionID(fi_PrintCount) = fs_TransID
                    fi_PrintCount = fi_PrintCount + 1

                    Dim sConvertInvDate As String
                    Dim sConvertToday As String
                    Dim sLastUpdated As String

                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        sConvertInvDate = "'" & fs_InvDate(fi_Line) & "'"
                        sConvertToday = "'" & FormatDateTime(Now(), DateFormat.GeneralDate) & "'"
                        sLastUpdated = "'" & TimeZone.CurrentTimeZone.ToUniversalTime(Now()) & "'"
                    Else
                        sConvertInvDate = "#" & fs_InvDate(fi_Line) & "#"
                        sConvertToday = "#" & FormatDateTime(Now(), DateFormat.GeneralDate) & "#"
                        sLastUpdated = "#" & TimeZone.CurrentTimeZone.ToUniversalTime(Now()) & "#"

                    End If

                    'Default the ExpenseMarkup to 1, if it is nothing 
                    If fs_ExpMarkup(fi_Line) Is Nothing Then
                        fs_ExpMarkup(fi_Line) = "1"
                    End If

                    'Default the ExpenseMarkup to 1, if it is less than 0 
                    If Convert.ToDouble(fs_ExpMarkup(fi_Line)) < 0.0 Then
                        fs_ExpMarkup(fi_Line) = "1"
                    End If

                    'Sets the revenue amounts for expenses marked "I" and corresponding markup 
                    fs_SQL = "UPDATE ExpenseLog SET ExpenseLog.ELBilled = 'P', ExpenseLog.ELMarkup=(((1+(ExpenseLog.ELMarkup/100)) * " & gf_CleanNumber(CDec(fs_ExpMarkup(fi_Line))) & ")-1) *100,"
                    'sets TransactionID for expenses marked I
                    fs_SQL = fs_SQL & "ExpenseLog.TransactionID = '" & fs_TransID.ToString & "'"
                    fs_SQL = fs_SQL & " WHERE ExpenseLog.ELBilled='L' AND "

                    Select Case UCase(Session("gs_DataProvider"))
                        Case "JET"
                            fs_SQL = fs_SQL & " ((ExpenseLog.BRID)= {guid {" & Session("BR_SessionGUID").ToString & "}}) AND "
                        Case Else
                            fs_SQL = fs_SQL & " ((ExpenseLog.BRID)= '{" & Session("BR_SessionGUID").ToString & "}') AND "
                    End Select

                    ' Only expenses still marked 'L' for this BR session and project, with
                    ' ELPosted -1 or 1, are affected.
                    fs_SQL = fs_SQL & "ExpenseLog.ProjectID= ? AND (ExpenseLog.ELPosted=-1 or ExpenseLog.ELPosted = 1)"


                    bcur_PrintBill.CommandText = fs_SQL
                    bcur_PrintBill.Parameters.Clear()
                    bcur_PrintBill.Parameters.AddWithValue("?", fs_ProjID(fi_Line))
                    bcur_PrintBill.ExecuteNonQuery()
                    bcur_PrintBill.Parameters.Clear()
                    ''************************************************************
                    'to update chgamount as per billed costanddate for change order expense

                    fs_SQL = "UPDATE ExpenseLog SET ExpenseLog.ELChgAmt=((ExpenseLog.ELCost*ExpenseLog.ELUnits/(1+ExpenseLog.PurchaseTaxRate/100)) * (1+ExpenseLog.ELMarkup/100) * (1+(ExpenseLog.ELTax1+ExpenseLog.ELTax2+ExpenseLog.ELTax3)/100))"

                    fs_SQL = fs_SQL & " WHERE "

                    Select Case UCase(Session("gs_DataProvider"))
                        Case "JET"
                            fs_SQL = fs_SQL & " ((ExpenseLog.TransactionID)= {guid {" & fs_TransID.ToString & "}}) ;"
                        Case Else
                            fs_SQL = fs_SQL & " ((ExpenseLog.TransactionID)= '{" & fs_TransID.ToString & "}') ;"
                    End Select

                    bcur_PrintBill.CommandText = fs_SQL
                    bcur_PrintBill.ExecuteNonQuery()

                    ' A negative WUD factor is clamped to 0 before it multiplies the time entries'
                    ' WUD.
                    If Convert.ToDouble(fs_WUD(fi_Line)) < 0.0 Then
                        fs_WUD(fi_Line) = "0"
                    End If

                    ' Multiplies each matching time entry's WUD by the row factor (1 × 0.9 gives
                    ' 0.9), sets status 'P' and links it to the transaction.
                    fs_SQL = "UPDATE TimeEntry SET TimeEntry.TEBillStatus = 'P', TimeEntry.WUD = (TimeEntry.WUD * " & gf_CleanNumber(CDec(fs_WUD(fi_Line))) & "), "
                    ''
                    fs_SQL = fs_SQL & "TimeEntry.TransactionID = '" & fs_TransID.ToString & "'"

                    fs_SQL = fs_SQL & " WHERE (((TimeEntry.TEBillStatus)='L') AND "

                    Select Case UCase(Session("gs_DataProvider"))
                        Case "JET"
                            fs_SQL = fs_SQL & " ((TimeEntry.BRID)= {guid {" & Session("BR_SessionGUID").ToString & "}}) AND "
                        Case Else
                            fs_SQL = fs_SQL & " ((TimeEntry.BRID)= '{" & Session("BR_SessionGUID").ToString & "}') AND "
                    End Select

                    fs_SQL = fs_SQL & "((TimeEntry.ProjectID)= ?) AND ((TimeEntry.TEPosted)= -1 or TimeEntry.TEPosted = 1));"

                    bcur_PrintBill.CommandText = fs_SQL
                    bcur_PrintBill.Parameters.Clear()
                    bcur_PrintBill.Parameters.AddWithValue("?", fs_ProjID(fi_Line))
                    bcur_PrintBill.ExecuteNonQuery()
                    bcur_PrintBill.Parameters.Clear()
                    Dim dt_LineNumber As DataTable
                    Dim LineNumber As Integer
                    Dim cmd_LineNumber As OleDbCommand
                    'Sort Time entries by date.
                    dt_LineNumber = New DataTable
                    ' The time entries of the transaction are read in TEDate, then CreatedOn order
                    ' so their LineNumber can be rewritten as 1 to n.
                    fs_SQL = "SELECT TEID,TEDate,LineNumber,CreatedOn FROM TimeEntry"

                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        fs_SQL = fs_SQL & " WHERE TransactionID = '{" & fs_TransID.ToString & "}'"
                    Else
                        fs_SQL = fs_SQL & " WHERE TransactionID = {guid {" & fs_TransID.ToString & "}}"
                    End If
                    fs_SQL = fs_SQL & " ORDER BY TEDate,CreatedOn;"
                    cmd_LineNumber = New OleDbCommand(fs_SQL, CType(Session("cnGlobal"), OleDbConnection))
                    Dim adp_LineNumber As OleDbDataAdapter
                    Dim cb_LineNumber As OleDbCommandBuilder
                    adp_LineNumber = New OleDbDataAdapter(cmd_LineNumber)
                    ' The command builder generates the UPDATE used by adp_LineNumber.Update from
                    ' the selected columns, which include the TEID key.
                    cb_LineNumber = New OleDbCommandBuilder(adp_LineNumber)
                    adp_LineNumber.Fill(dt_LineNumber)
                    If Not dt_LineNumber Is Nothing Then
                        For LineNumber = 0 To dt_LineNumber.Rows.Count - 1
                            ' Three entries for the transaction get line numbers 1, 2 and 3 in
                            ' date order.
                            dt_LineNumber.Rows(LineNumber).Item("LineNumber") = LineNumber + 1
                        Next LineNumber
                    End If
                    adp_LineNumber.Update(dt_LineNumber)
                    adp_LineNumber.Dispose()
                    cmd_LineNumber.Dispose()
                    dt_LineNumber.Dispose()
                    dt_LineNumber = New DataTable
                    ' Expense lines of the same transaction are renumbered the same way, keyed by
                    ' ELID and ordered by ELDate, then CreatedOn.
                    fs_SQL = "SELECT ELID,ELDate,LineNumber,CreatedOn FROM ExpenseLog"
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        fs_SQL = fs_SQL & " WHERE TransactionID = '{" & fs_TransID.ToString & "}'"
                    Else
                        fs_SQL = fs_SQL & " WHERE TransactionID = {guid {" & fs_TransID.ToString & "}}"
                    End If
                    fs_SQL = fs_SQL & " ORDER BY ELDate,CreatedOn;"

                    cmd_LineNumber = New OleDbCommand(fs_SQL, CType(Session("cnGlobal"), OleDbConnection))
                    adp_LineNumber = New OleDbDataAdapter(cmd_LineNumber)
                    cb_LineNumber = New OleDbCommandBuilder(adp_LineNumber)
                    adp_LineNumber.Fill(dt_LineNumber)
                    If Not dt_LineNumber Is Nothing Then
                        For LineNumber = 0 To dt_LineNumber.Rows.Count - 1
                            dt_LineNumber.Rows(LineNumber).Item("LineNumber") = LineNumber + 1
                        Next LineNumber
                    End If
                    adp_LineNumber.Update(dt_LineNumber)
                    adp_LineNumber.Dispose()
                    cmd_LineNumber.Dispose()
                    dt_LineNumber.Dispose()
                    'Update billing schedule detail record.  If there is no billing schedule detail --don't update it.
                    If fs_BillSched(fi_Line) = True Then
                        If fold_dsDraft.Tables("BillSched").Rows.Count = 0 Then                           'Checks if the table has any rows of data
                            GoTo No_BillSched_Update
                        Else
                            fs_SQL = "UPDATE BillingScheduleDetail "                            'Purpose :Updating BillingScheduleDetail table with the TransactionID
                            fs_SQL = fs_SQL & "SET TransactionID = '{" & fs_TransID.ToString & "}', "
                            fs_SQL = fs_SQL & "BSDStatus = 'P' "
                            fs_SQL = fs_SQL & "WHERE BSDCounter = '{" & fs_BSDCounter(fi_Line).ToString & "}';"
                            bcur_PrintBill.CommandText = fs_SQL
                            bcur_PrintBill.ExecuteNonQuery()
                        End If
                    End If
No_BillSched_Update:
                    ' Totals are calculated only after all of this row's units are linked to the
                    ' transaction.
                    fp_CalcInvTotals(fs_TransID, fs_ProjID(fi_Line), f_dsTransaction.Tables("Transaction")) 'Purpose : Calls function fp_CalcInvTotals() and calculates the totals for the selections made by user.

                    ' The completion check runs only when the FRMBILLREV_AUTO_COMPLETED setting is
                    ' "-1".
                    If gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMBILLREV_AUTO_COMPLETED", "0", False, "") = "-1" Then
                        ' sLastUpdated is reused here to hold the project status.
                        sLastUpdated = fp_GetProjectScalar("SELECT ProjectStatus FROM Project WHERE ProjectID =?;", fs_ProjID(fi_Line))
                        If sLastUpdated <> "Completed" Then
                            ' Only projects with a positive contract amount can be flagged as
                            ' fully billed.
                            If CBool(CDec(fs_ConAmt(fi_Line) > 0)) Then

                                Dim OTp_CalcInvTotals As Double
                                ' Billed total is what was billed before plus this invoice.
                                ' Expenses and their tax count only when fs_ExpensesPartOfContract
                                ' is "1"; otherwise only service amounts and their tax count.
                                If CStr(fs_ExpensesPartOfContract(fi_Line)) = "1" Then
                                    OTp_CalcInvTotals = CDec(fs_ServiceAmtBilledtoDate(fi_Line)) + CDec(fs_ExpAmtBilledtoDate(fi_Line)) + CDec(fs_ServiceTaxAmtBilledtoDate(fi_Line)) + CDec(fs_ExpTaxAmtBilledToDate(fi_Line) + CDec(fs_ServiceAmt(fi_Line)) + CDec(fs_ExpAmt(fi_Line)) + CDec(fs_ServiceTaxAmt(fi_Line)) + CDec(fs_ExpTaxAmt(fi_Line)))

                                Else
                                    OTp_CalcInvTotals = CDec(fs_ServiceAmtBilledtoDate(fi_Line)) + CDec(fs_ServiceTaxAmtBilledtoDate(fi_Line) + CDec(fs_ServiceAmt(fi_Line)) + CDec(fs_ServiceTaxAmt(fi_Line)))
                                End If

                                ' With a contract of 10000, 8000 already billed and 2000 on this
                                ' invoice, the total reaches 10000 and the project is flagged.
                                If OTp_CalcInvTotals >= CDec(fs_ConAmt(fi_Line)) Then
                                    ' JS.Confirm is registered once, on the first flagged project,
                                    ' with the answer going to hid_f.
                                    If BitFlagComplete = False Then 'Issue: New BillRev screen keeps asking you if you want to mark any projects complete even when you select to ignore it
                                        Dim StrMsg0 As String

                                        StrMsg0 = "One or more of your " & Session("gs_Project_CusLabels_0") & "(s) have been billed 100% of the Contract Amount."
                                        StrMsg0 = StrMsg0 & "\nWould you like to change the status of such " & Session("gs_Project_CusLabels_0") & "(s) to '" & "Completed" & "'?"
                                        JS.Confirm(StrMsg0, "hid_f")
                                        BitFlagComplete = True
                                    End If
                                    ' Flagged IDs accumulate in ViewState as quoted,
                                    ' comma-terminated text, such as 'P1','P2', across all rows of
                                    ' the run.
                                    ViewState("MarkProjectsCompleted") &= "'" & fs_ProjID(fi_Line) & "'" & "," 'viewstate for backened updation of projects as 'Complete'
                                End If

                            End If
                        End If
                    End If

                    'If Custom Invoice number is used and UnMatch is checked 
                    'Custom invoice number will not be updated on the next invoice
                    'custom invoice numbers
                    If fb_DraftInvoice = False Then
                        ' For custom-numbered projects not marked to skip the update, the prefix
                        ' and postfix are removed and the remaining number is saved as the
                        ' project's InvNum; prefix AB-, postfix -Z and invoice AB-105-Z store 105.
                        If dr_project("UseCustomInvNum") = -1 And
                            (CStr(fs_SkipCustomInvoiceUpdate(fi_Line)) & "" <> "-1") Then
                            fs_InvoicePrefix = dr_project("InvPrefix") & ""
                            fs_InvoicePostfix = dr_project("InvPostFix") & ""

                            If fs_InvoicePrefix <> "" Then
                                justInvoice = fs_InvoiceNum.Replace(fs_InvoicePrefix, "")
                            Else
                                justInvoice = fs_InvoiceNum
                            End If
                            If fs_InvoicePostfix <> "" Then
                                justInvoice = justInvoice.Replace(fs_InvoicePostfix, "")
                            End If

                            fs_SQL = "UPDATE PROJECT SET InvNum = ? where ProjectID =?"
                            bcur_PrintBill.CommandText = fs_SQL
                            bcur_PrintBill.Parameters.Clear()
                            bcur_PrintBill.Parameters.AddWithValue("?", justInvoice)
                            bcur_PrintBill.Parameters.AddWithValue("?", fs_ProjID(fi_Line))
                            bcur_PrintBill.ExecuteNonQuery()
                            bcur_PrintBill.Parameters.Clear()
                        End If
                    End If
                End If

' Rows whose insert failed land here, while duplicates and unflagged rows simply fall through to
' the next row.
Not_Inserted:
            End If
        Next fi_Line


        ' gs_Culb stays Nothing when no non-custom real invoice was created, and
        ' subUpdateLastInvNum is then not called.
        If Not gs_Culb Is Nothing Then 'custom invoicenumber
            If gs_Culb.GetUpperBound(0) >= 0 Then
                subUpdateLastInvNum(gs_Culb)
            End If
        End If

        ' Disposal errors are ignored, and Exit Sub keeps the normal path from falling into the
        ' error handler below.
        On Error Resume Next
        bcur_PrintBill.Dispose()
        Exit Sub

err_ProcessBills:
        Resume Next
        bcur_PrintBill.Dispose()

    End Sub

    ''' <summary>
    ''' Runs a single-parameter query against the session connection with the project ID as its
    ''' positional value and returns the first column of the first row as text.
    ''' </summary>
    Private Function fp_GetProjectScalar(ByVal as_SQL As String, ByVal as_ProjectID As String) As String
        Using lcmd_Project As OleDbCommand = New OleDbCommand(as_SQL, CType(Session("cnGlobal"), OleDbConnection))
            lcmd_Project.Parameters.AddWithValue("?", as_ProjectID)
            Dim lo_Value As Object = lcmd_Project.ExecuteScalar()
            ' No row and a null value both come back as "", which callers test for.
            If lo_Value Is Nothing OrElse IsDBNull(lo_Value) Then
                Return ""
            End If
            Return CStr(lo_Value)
        End Using
    End Function

End Class
