' Code-behind helpers for the manual invoice page. All database work goes through the OleDb
' connection kept in Session("cnGlobal"). fp_AssocBillSched can link the invoice's transaction to
' the project's first unassigned billing schedule entry, and only does so when the shared
' fi_CurrBSProcessed flag is set; it then clears the flag. fp_CalcInvTotals totals the project's
' other invoiced transactions, payments and logs, writes the results into the transaction's row of
' the table passed to it, saves that table through l_daTransaction, sets fb_flag and disposes
' l_daTransaction. fp_subGetCurMF returns a currency multiplier and a "symbol|separator|decimal"
' format string for a currency ID.
Option Strict Off
Imports System
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Web
Imports CrystalDecisions.Shared

Imports System.Web.UI.Page
Imports System.Web.HttpServerUtility
Imports System.Web.HttpContext
Imports Microsoft.VisualBasic
Imports System.Data.OleDb

Partial Public Class ManualInvoice
    Inherits System.Web.UI.Page

#Region "Window Form Designer generated code."
    'NOTE: The following procedure is required by the Web Form Designer
    'Do not modify it using the code editor.

#End Region

#Region " Storage Procedures - To Be Cleaned up later! "

    ''' <summary>
    ''' Finds the project's lowest-numbered billing schedule line that has no TransactionID and
    ''' marks it as billed ('P') by the given transaction. No dialog is shown: the answer is fixed
    ''' by fi_CurrBSProcessed. Any exception is caught and dropped, so the caller gets no signal
    ''' either way.
    ''' </summary>
    Private Sub fp_AssocBillSched(ByRef transaction As Guid)
        Dim cbCmdBldr As OleDb.OleDbCommandBuilder
        Dim daBillSched As OleDb.OleDbDataAdapter
        Dim sSQL As String
        Dim sQuery As String = Nothing
        Dim sUM As String
        Dim iAns As Short

        cbCmdBldr = New OleDb.OleDbCommandBuilder(daBillSched)

        Try

            ' Because of TOP 1 ordered by BSDBillNum, only the earliest open entry is returned.
            ' Its BSDCounter is the key the UPDATE below targets.
            sSQL = "SELECT TOP 1 BSDCounter " & _
                   "FROM BillingScheduleDetail " & _
                   "WHERE ProjectID = '" & Replace(Trim(txtProjectID.Text.Trim), "'", "''") & "' " & _
                   "AND (TransactionID IS NULL ) " & _
                   "ORDER BY BSDBillNum;"

            ' sUM holds that BSDCounter as text, and is empty when the project has no open
            ' schedule entries.
            sUM = mdlGProc.gf_ExecuteQueryScalar(sSQL, Session("cnGlobal"))

            ' The block is entered when an open entry exists or the flag is already set. sQuery is
            ' built here but nothing below reads it.
            If sUM <> "" Or fi_CurrBSProcessed = True Then
                sQuery = "There are unprocessed billing schedule entries associated with this " & vbLf
                sQuery = sQuery & "project. Would you like to associate this manual invoice with your " & vbLf
                sQuery = sQuery & "billing schedule?  WARNING: The amount specified in the manual invoice " & vbLf
                sQuery = sQuery & "takes precedent over the amount entered in the Billing Schedule. " & vbLf
                sQuery = sQuery & "This could effect fixed contract projects which are associated with " & vbLf
                sQuery = sQuery & "a billing schedule." & vbLf & vbLf

                'put in this if statement to bypass the prompt message [prompt doesn't work in shared space]
                If fi_CurrBSProcessed = False Then
                Else
                    ' 6 is the value of MsgBoxResult.Yes, so a set flag acts as an automatic
                    ' "yes". When the flag is False, iAns keeps its default of 0 and the UPDATE is
                    ' skipped.
                    iAns = 6
                    ' Clearing the flag makes the automatic "yes" apply to one association only.
                    ' The next call needs the flag set again.
                    fi_CurrBSProcessed = False
                End If

                If iAns = MsgBoxResult.Yes Then

                    ' The GUIDs are wrapped in braces and quotes to form the text form the query
                    ' compares against.
                    sSQL = "UPDATE BillingScheduleDetail SET TransactionID = '{" & _
                           transaction.ToString & "}', " & _
                           "BSDStatus = 'P' " & _
                           "WHERE BSDCounter = '{" & sUM & "}';"

                    gf_ExecuteQuery(Session("cnGlobal"), sSQL)

                End If

            End If

        Catch ex As Exception

        Finally
        End Try

    End Sub


    ''' <summary>
    ''' Recomputes the "to date" figures for one transaction from every other invoiced transaction
    ''' of the same project. It then stores them in the matching row of rsTrans2 and pushes rsTrans2
    ''' back through l_daTransaction. pPaidToday is taken off the paid total, so a payment already
    ''' counted elsewhere is not counted twice.
    ''' </summary>
    Private Sub fp_CalcInvTotals(ByRef transaction As Guid, ByRef project As String, ByRef rsTrans2 As DataTable, ByVal pPaidToday As Decimal)
        Dim sSQL As String
        Dim rsTrans As DataSet = New DataSet
        Dim daTrans As OleDb.OleDbDataAdapter = Nothing
        Dim dbCmd As New OleDb.OleDbCommand
        Dim lvDataRow(), dr() As DataRow
        Dim lv_HoursWorked As Double

        Dim lk_PayID As Guid
        Dim lv_Guid As Guid
        Dim lv_sPayID As String
        Dim v_Money As String

        Dim v_FeeAmtBilledToDate As Double
        Dim v_ExpAmtBilledtoDate As Double
        Dim v_ConsAmtBilledtoDate As Double
        Dim v_ServiceTaxAmtBilledToDate As Double
        Dim v_MainServiceTaxAmtBilledToDate As Double
        Dim v_MainExpenseTaxAmtBilledToDate As Double
        Dim v_ExpTaxAmtBilledToDate As Double

        Dim v_AmtBillToDate As Double
        Dim v_AmtPaidToDate As Double
        Dim v_AmtCreditedToDate As Double
        Dim v_AmtWriteOffToDate As Double
        Dim v_AmtOwedToDate As Double
        Dim v_LastBillAmt As Double
        Dim v_HoursWorked As Double
        Dim v_LastBillPayAmt As Double
        Dim v_LastBillDate As String
        Dim v_LastBillNum As String
        Dim v_InvPayDate As String
        Dim v_InvPayMethod As String
        Dim l_date2 As String
        Dim v_RetAmtApplied As Double
        Dim lstrInvNum As String


        Dim v_dtmLastBillDate As String

        Dim v_RetainageAmt As Double
        Dim v_RetainagePayAmt As Double

        Try


            'Initialize variables
            v_FeeAmtBilledToDate = 0
            v_AmtPaidToDate = 0
            v_ConsAmtBilledtoDate = 0
            v_ExpAmtBilledtoDate = 0
            v_ServiceTaxAmtBilledToDate = 0
            v_MainServiceTaxAmtBilledToDate = 0
            v_MainExpenseTaxAmtBilledToDate = 0
            v_ExpTaxAmtBilledToDate = 0
            v_AmtCreditedToDate = 0
            v_AmtWriteOffToDate = 0
            v_AmtOwedToDate = 0
            v_HoursWorked = 0
            v_LastBillAmt = 0
            v_LastBillPayAmt = 0
            v_LastBillDate = CStr(0)
            v_RetAmtApplied = 0
            v_AmtBillToDate = 0
            lstrInvNum = CStr(0)
            v_LastBillNum = ""
            v_RetainageAmt = 0
            v_RetainagePayAmt = 0

            With dbCmd
                .CommandType = CommandType.Text
                .Connection = Session("cnGlobal")
            End With
            Dim iRecordsAffected As Integer
            iRecordsAffected = -1
            ' "5" is the pay method used when a payment row gives none. It falls in the paid
            ' bucket below.
            v_InvPayMethod = "5"
            lstrInvNum = CStr(0)
            ' 1/1/1800 is a floor date, so the first real invoice or payment date found always
            ' counts as later.
            v_dtmLastBillDate = "1/1/1800"
            l_date2 = "1/1/1800"
            v_LastBillDate = ""

            'build SQL
            sSQL = "SELECT PayID, PayMethod, PayDate " & _
                   "FROM Payment;"
            ' The whole Payment table is loaded once, so each transaction's PayID can be looked up
            ' in memory with DataTable.Select instead of a query per row.
            daTrans = New OleDb.OleDbDataAdapter(sSQL, CType(Session("cnGlobal"), OleDb.OleDbConnection))
            daTrans.Fill(rsTrans, "Payment")


            ' The current transaction is left out, and so is any row whose invoice number is '0'.
            ' The totals therefore cover only other, numbered entries.
            sSQL = "SELECT * FROM TransactionTable"
            sSQL = sSQL & " WHERE ProjectID = '" & Replace(project, "'", "''") & "' And "
            sSQL = sSQL & "(TransactionID <> '{" & transaction.ToString & "}') And TransactionInvNum <> '0';"

            dbCmd.CommandText = sSQL
            ' The adapter is reused with dbCmd as its select command, so this fill goes into a
            ' second table, "Trans", of the same DataSet.
            daTrans.SelectCommand = dbCmd

            daTrans.Fill(rsTrans, "Trans")

            With rsTrans.Tables("Trans")

                For lv_index As Integer = 0 To rsTrans.Tables("Trans").Rows.Count - 1

                    ' A null PayID marks a charge (invoice) row. Any non-null PayID is handled as
                    ' a payment, write-off or credit in Case Else.
                    If IsDBNull(.Rows(lv_index)("PayID")) = True Then
                        lv_sPayID = ""
                    Else
                        lv_Guid = .Rows(lv_index)("PayID")
                        lv_sPayID = lv_Guid.ToString()
                    End If


                    Select Case lv_sPayID

                        Case "", "0"
                            'Type 3- Charges
                            v_Money = CStr(.Rows(lv_index)("TransactionInvBillAmt") & "")
                            If v_Money = "" Then v_Money = "0"
                            v_FeeAmtBilledToDate = v_FeeAmtBilledToDate + CDbl(v_Money)

                            v_Money = CStr(.Rows(lv_index)("ServiceAmt") & "")
                            If v_Money = "" Then v_Money = "0"
                            v_ConsAmtBilledtoDate = v_ConsAmtBilledtoDate + CDbl(v_Money)

                            v_Money = CStr(.Rows(lv_index)("ExpAmt") & "")
                            If v_Money = "" Then v_Money = "0"
                            v_ExpAmtBilledtoDate = v_ExpAmtBilledtoDate + CDbl(v_Money)

                            v_Money = CStr(.Rows(lv_index)("ServiceTaxAmt") & "")
                            If v_Money = "" Then v_Money = "0"
                            v_ServiceTaxAmtBilledToDate = v_ServiceTaxAmtBilledToDate + CDbl(v_Money)

                            v_Money = CStr(.Rows(lv_index)("MainServiceTaxAmt") & "")
                            If v_Money = "" Then v_Money = "0"
                            v_MainServiceTaxAmtBilledToDate = v_MainServiceTaxAmtBilledToDate + CDbl(v_Money)

                            v_Money = CStr(.Rows(lv_index)("MainExpenseTaxAmt") & "")
                            If v_Money = "" Then v_Money = "0"
                            v_MainExpenseTaxAmtBilledToDate = v_MainExpenseTaxAmtBilledToDate + CDbl(v_Money)

                            v_Money = CStr(.Rows(lv_index)("ExpTaxAmt") & "")
                            If v_Money = "" Then v_Money = "0"
                            v_ExpTaxAmtBilledToDate = v_ExpTaxAmtBilledToDate + CDbl(v_Money)

                            ' A row becomes the "last bill" when its invoice date is later than
                            ' the best so far, or when the dates are equal and its invoice number
                            ' is greater than or equal to the best one, compared
                            ' case-insensitively as text. For example, on the same date "INV-2"
                            ' stays ahead of "INV-10", because "2" sorts after "1".
                            If CDate(l_date2) < (rsTrans.Tables("Trans").Rows(lv_index)("InvoiceDate")) Or (l_date2 = CStr(rsTrans.Tables("Trans").Rows(lv_index)("InvoiceDate")) And UCase(lstrInvNum) <= UCase(rsTrans.Tables("Trans").Rows(lv_index)("TransactionInvNum"))) Then
                                lstrInvNum = .Rows(lv_index)("TransactionInvNum")
                                l_date2 = .Rows(lv_index)("InvoiceDate")
                                v_Money = CStr(.Rows(lv_index)("TransactionInvBillAmt") & "")
                                If v_Money = "" Then v_Money = "0"
                                v_LastBillAmt = CDbl(v_Money)
                                v_LastBillDate = l_date2
                            End If

                            ' Retainage is summed over charge rows only.
                            v_Money = .Rows(lv_index)("RetainageAmount") & ""
                            If v_Money = "" Then v_Money = "0"
                            v_RetainageAmt = v_RetainageAmt + CDbl(v_Money)

                        Case Else
                            'Type 1- Payments, Type 2- Write-offs and Type 4- Credits (Adjustments)
                            v_Money = .Rows(lv_index)("InvRetainerAmtApplied") & ""
                            If v_Money = "" Then v_Money = "0"
                            v_RetAmtApplied = v_RetAmtApplied + CDbl(v_Money)

                            ' The Payment lookup runs only when PayID differs from the one last
                            ' seen; otherwise the previous pay method and date carry over. A PayID
                            ' with no Payment row counts as method "5" and sets no last payment.
                            If lk_PayID.Equals(.Rows(lv_index)("PayID")) = False Then
                                lk_PayID = .Rows(lv_index)("PayID")
                                lvDataRow = rsTrans.Tables("Payment").Select("PayID = '" & lk_PayID.ToString & "'")
                                If lvDataRow.Length > 0 Then
                                    v_InvPayMethod = lvDataRow(0)("PayMethod") & ""
                                    If v_InvPayMethod = "" Then v_InvPayMethod = "5"
                                    v_InvPayDate = lvDataRow(0)("PayDate")
                                Else
                                    v_InvPayMethod = "5"
                                End If
                            End If

                            ' When the current PayID has a Payment row dated on or after the
                            ' latest one seen, this row's applied amount becomes the last payment
                            ' amount. On equal dates, later rows win. lvDataRow may still be the
                            ' previous row's lookup when the PayID did not change.
                            If lvDataRow IsNot Nothing AndAlso lvDataRow.Length > 0 AndAlso CDate(v_dtmLastBillDate) <= CDate(v_InvPayDate) Then
                                v_dtmLastBillDate = v_InvPayDate
                                lk_PayID = .Rows(lv_index)("PayID")
                                If IsDBNull(.Rows(lv_index)("TransactionPayAmtApplied")) Then v_LastBillPayAmt = 0 Else v_LastBillPayAmt = .Rows(lv_index)("TransactionPayAmtApplied")
                            End If
                            v_Money = .Rows(lv_index)("TransactionPayAmtApplied") & ""
                            If v_Money = "" Then v_Money = "0"


                            'Payments additional codes
                            ' 7- Fixed Client Retainer (add to total payments)
                            ' 8- Fixed Client Retainer Billed (don't add into total payments)
                            'Unbilled Retainer Additional codes
                            ' 9- Unbilled Client Retainer (add to total payments or other similar code?)
                            ' A- Applied to Unbilled Retainer (remove from total payments)
                            Select Case v_InvPayMethod
                                ' Methods 7, 8, 9 and A all add to the paid total here, along with
                                ' 1, 2 and 5. Method 6 also adds to paid. Only 3 (credit) and 4
                                ' (write-off) go elsewhere, and any other code is ignored.
                                Case "1", "2", "5", "7", "8", "9", "A"
                                    v_AmtPaidToDate = v_AmtPaidToDate + CDbl(v_Money)
                                Case "3"
                                    v_AmtCreditedToDate = v_AmtCreditedToDate + CDbl(v_Money)
                                Case "4"
                                    v_AmtWriteOffToDate = v_AmtWriteOffToDate + CDbl(v_Money)
                                Case "6"
                                    v_AmtPaidToDate = v_AmtPaidToDate + CDbl(v_Money)
                            End Select

                    End Select

                Next lv_index

            End With

            'remove trust payments 
            v_AmtPaidToDate = v_AmtPaidToDate - CType(pPaidToday, Double)

            ' Owed is fee billed minus everything received or removed. For example, with 1000
            ' billed, 600 paid, pPaidToday of 100, 50 credited and no write-off, paid becomes 500
            ' and owed is 1000 - (500 + 50 + 0) = 450.
            v_AmtOwedToDate = v_FeeAmtBilledToDate - (v_AmtPaidToDate + v_AmtCreditedToDate + v_AmtWriteOffToDate)

            'update hours worked
            sSQL = "SELECT Sum(TimeEntry.TEHours) AS SumOfTEHours "
            sSQL = sSQL & "From Timeentry "
            sSQL = sSQL & "WHERE (((TimeEntry.TransactionID)= '" & transaction.ToString & "') AND "
            sSQL = sSQL & "((TimeEntry.TEBillStatus)='P'));"

            dbCmd.CommandText = sSQL
            ' Sum over no matching rows returns NULL, hence the check. The result goes into a
            ' Double, so fractional hours are kept.
            If Not IsDBNull(dbCmd.ExecuteScalar()) Then
                ' The scalar is run a second time to read the value, so the hours reflect the
                ' second execution.
                lv_HoursWorked = dbCmd.ExecuteScalar()
            End If

            v_HoursWorked = 0
            If Not IsDBNull(lv_HoursWorked) Then
                v_HoursWorked = lv_HoursWorked
            Else
                v_HoursWorked = CDbl(0)
            End If

            'update amount billable to date
            '4288 - adjust to use rate from TimeEntry As opposed To Employee table

            sSQL = "SELECT Sum(TEHours*TEBillRate) AS AmtBillabletoDate "
            sSQL = sSQL & "From TimeEntry "
            sSQL = sSQL & "WHERE (((TimeEntry.TransactionID)= '" & transaction.ToString & "') AND "
            sSQL = sSQL & "((TimeEntry.TEBillStatus)='P'));"

            ' Billable amount is hours times the rate stored on each time entry, for this
            ' transaction's entries with status 'P'.
            dbCmd.CommandText = sSQL
            If Not IsDBNull(dbCmd.ExecuteScalar()) Then
                ' The result is held in a Double before it is stored, so the billable amount
                ' keeps its cents.
                lv_HoursWorked = dbCmd.ExecuteScalar()
                v_AmtBillToDate = lv_HoursWorked
            Else
                v_AmtBillToDate = 0
            End If


            'add to amt billable to date: billable expenses
            sSQL = "SELECT Sum(ELChgAmt) AS AmtBillabletoDate "
            sSQL = sSQL & "From ExpenseLog "
            sSQL = sSQL & "WHERE (((ExpenseLog.TransactionID)= '" & transaction.ToString & "') AND "
            sSQL = sSQL & "((ExpenseLog.ElBilled)='P'));"

            dbCmd.CommandText = sSQL
            ' Billed expense charges for the same transaction are added to that billable amount
            ' when any exist.
            If Not IsDBNull(dbCmd.ExecuteScalar()) Then
                lv_HoursWorked = dbCmd.ExecuteScalar()
                v_AmtBillToDate = v_AmtBillToDate + lv_HoursWorked
            End If

            'Update the ammounts billed to date
            '4542 - changed find (rsTrans2) to select (the datarow array dr())
            dr = rsTrans2.Select("TransactionID = '" & transaction.ToString & "'")
            ' Only the first matching row is updated. If the transaction is not in rsTrans2,
            ' nothing is written, fb_flag stays as it was and no Update is sent.
            If dr.Length > 0 Then
                dr(0).BeginEdit()
                dr(0)("calcAmtBilledtoDate") = CType(v_FeeAmtBilledToDate, Double)
                dr(0)("calcAmtPaidtoDate") = CType(v_AmtPaidToDate, Double)
                dr(0)("calcAmtCreditedtoDate") = CType(v_AmtCreditedToDate, Double)
                dr(0)("calcAmtWriteOfftoDate") = CType(v_AmtWriteOffToDate, Double)
                dr(0)("calcAmtOwedToDate") = CType(v_AmtOwedToDate, Double)
                dr(0)("calcHoursWorked") = v_HoursWorked
                dr(0)("calcLastBillAmt") = CType(v_LastBillAmt, Double)
                dr(0)("calcLastBillPayAmt") = CType(v_LastBillPayAmt, Double)
                ' The last bill date stays untouched when no charge row was found, because
                ' v_LastBillDate is then still empty.
                If v_LastBillDate <> "" Then
                    dr(0)("calcLastBillDate") = CType(v_LastBillDate, Date)
                End If
                dr(0)("calcTotRetAmtApplied") = CType(v_RetAmtApplied, Double)
                dr(0)("calcLastBillInvNum") = lstrInvNum

                dr(0)("calcServiceAmtBilledtoDate") = CType(v_ConsAmtBilledtoDate, Double)
                dr(0)("calcExpAmtBilledtoDate") = CType(v_ExpAmtBilledtoDate, Double)

                dr(0)("calcServiceTaxAmtBilledtoDate") = CType(v_ServiceTaxAmtBilledToDate, Double)
                dr(0)("calcMSTBilledToDate") = CType(v_MainServiceTaxAmtBilledToDate, Double)
                dr(0)("calcMETBilledToDate") = CType(v_MainExpenseTaxAmtBilledToDate, Double)
                dr(0)("calcExpTaxAmtBilledToDate") = CType(v_ExpTaxAmtBilledToDate, Double)

                dr(0)("CalcRetainageAmtToDate") = CType(v_RetainageAmt, Double)
                dr(0)("CalcRetainagePayAmtToDate") = CType(v_RetainagePayAmt, Double)

                dr(0).EndEdit()

                fb_flag = True

                ' Update sends every pending change in rsTrans2, not only this row, through the
                ' page's transaction adapter.
                l_daTransaction.Update(rsTrans2)
            End If

        Catch exErr As Exception
            ' Any failure while loading, totaling or saving lands here. The user sees one alert
            ' and nothing is rethrown.
            Alert.Show("The invoice was saved, but its amounts to date could not be updated.", "alert")
        Finally
            ' Both adapters and the DataSet are disposed on every path, including l_daTransaction,
            ' which belongs to the page rather than to this method.
            lvDataRow = Nothing
            dr = Nothing
            rsTrans.Dispose()
            daTrans.Dispose()
            l_daTransaction.Dispose()
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Returns through its ByRef parameters the exchange multiplier and a format string
    ''' "symbol|group separator|decimal separator" for the given currency. When the ID is blank or
    ''' has no row, it falls back to a multiplier of 1 and the session's currency settings.
    ''' </summary>
    Private Sub fp_subGetCurMF(ByVal guidCurID As String, ByRef sngCurMultiplier As Single,
            ByRef strCurFormat As String)
        Dim cmdTemp As OleDb.OleDbCommand
        Dim dtrTemp As OleDb.OleDbDataReader
        Dim strTemp As String
        ' A blank or whitespace ID skips the database and goes straight to the session defaults.
        If guidCurID.ToString.Trim <> "" Then
            ' On the SQL provider the GUID is compared as a quoted, braced string. Other providers
            ' get the braced GUID without quotes.
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                cmdTemp = New OleDb.OleDbCommand("SELECT CurrentMultiplier, CurrencySymbol, " & _
                    "SeparatorChar, DecimalChar FROM CurrencyMultiplier WHERE CurrencyID = '{" & _
                    guidCurID.ToString & "}'", Session("cnGlobal"))
            Else
                cmdTemp = New OleDb.OleDbCommand("SELECT CurrentMultiplier, CurrencySymbol, " & _
                    "SeparatorChar, DecimalChar FROM CurrencyMultiplier WHERE CurrencyID = {" & _
                    guidCurID.ToString & "}", Session("cnGlobal"))
            End If

            dtrTemp = cmdTemp.ExecuteReader()
            If dtrTemp.HasRows = True Then
                strTemp = ""
                While dtrTemp.Read()
                    ' A null multiplier becomes 1, and empty symbol, separator or decimal fields
                    ' become "$", "," and ".". For example, a row with symbol "£" and both
                    ' separators empty yields "£|,|.".
                    sngCurMultiplier = IIf(IsDBNull(dtrTemp("CurrentMultiplier")), 1, dtrTemp("CurrentMultiplier"))
                    strTemp = IIf(((dtrTemp("CurrencySymbol") & "") = ""), "$", dtrTemp("CurrencySymbol")) & "|"
                    strTemp = strTemp & (IIf(((dtrTemp("SeparatorChar") & "") = ""), ",", dtrTemp("SeparatorChar")) & "|")
                    strTemp = strTemp & IIf(((dtrTemp("DecimalChar") & "") = ""), ".", dtrTemp("DecimalChar"))
                    ' Each row read overwrites both outputs, so when several rows match, the last
                    ' one read wins.
                    strCurFormat = strTemp
                End While
            Else
                ' With no matching row the format is built from the session's symbol, group
                ' separator and decimal separator, in the same pipe-separated order.
                sngCurMultiplier = 1
                strCurFormat = Session("CurrencySymbol").ToString & "|" &
                    Session("CurrencyGroupSeparator").ToString & "|" & Session("currencyDecimalSeparator")
            End If
            dtrTemp.Close()
        Else
            ' Same fallback as the no-row case, so callers always get both outputs assigned.
            sngCurMultiplier = 1
            strCurFormat = Session("CurrencySymbol").ToString & "|" &
                Session("CurrencyGroupSeparator").ToString & "|" & Session("currencyDecimalSeparator")
        End If
    End Sub

End Class
