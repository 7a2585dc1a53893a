' Helpers for a web page that run against one OleDb connection kept in Session("cnGlobal"), which
' must already be open because commands execute on it directly. One helper counts earlier uses of
' an invoice number. Another recomputes a transaction's billed, paid, credited, written-off and
' owed totals from the project's other transaction rows and writes them into a supplied DataTable
' through f_daTransaction. A third takes the highest number found in a set of invoice strings and
' folds it into the braced counter of Session("LastInvNum"). The last writes each entry of the
' fs_PercentComplete array to its project.
#Region "Imports statements"

Imports System.Data.OleDb
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System

#End Region

Partial Public Class br
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "


#End Region


    ''' <summary>
    ''' Returns True when at least one TransactionTable row carries the trimmed invoice number and
    ''' has TransactionJointInv other than -1. Any exception is swallowed, and the method then
    ''' reports False.
    ''' </summary>
    Private Function ff_IsDuplicateInvoice(ByVal strInvNum As String) As Boolean
        Dim myCmd As New OleDbCommand
        Dim strSQL As String
        Dim strCount As String

        Try
            myCmd.Connection = Session("cnGlobal")
            myCmd.CommandType = CommandType.Text

            strSQL = "SELECT count(*) FROM TransactionTable "
            strSQL = strSQL & "WHERE TransactionInvNum = ? AND TransactionJointInv <> -1;"
            myCmd.CommandText = strSQL
            myCmd.Parameters.AddWithValue("TransactionInvNum", Trim(strInvNum))

            ' The scalar count arrives as a String, and the comparison with 0 below converts it
            ' back to a number.
            strCount = myCmd.ExecuteScalar
            If strCount > 0 Then
                ff_IsDuplicateInvoice = True
                Exit Function
            End If
        Catch exc As Exception
        Finally
            myCmd.Dispose()
        End Try

        ff_IsDuplicateInvoice = False

    End Function

    ''' <summary>
    ''' The project's rows sort into billing rows, which have no PayID, and payment-application
    ''' rows. Each payment row's amount goes to paid, credited or written off according to its
    ''' Payment.PayMethod. The figures are written to the rsTrans2 row whose TransactionID matches.
    ''' Any error is rethrown after the data objects are disposed.
    ''' </summary>
    Private Sub fp_CalcInvTotals(ByRef transaction As Guid, ByRef project As String,
                                 ByRef rsTrans2 As DataTable)
        Const kVoucher As String = "2"
        Const kExpListChk As String = "5"
        Const kTimeListChk As String = "6"
        Const kCashAdv As String = "7"
        Const kVISA As String = "8"
        Const kMasterCard As String = "9"
        Const kAMEX As String = "A"
        Const kCredit As String = "3"
        Const kWriteOff As String = "4"

        Dim myDA3 As OleDbDataAdapter
        Dim ds3 As New DataSet
        Dim rs As DataRow()
        Dim rs3 As DataRow()

        Dim dtTrans As DataTable
        Dim I As Integer
        Dim intCount As Integer
        Dim amtBilled As Double
        Dim amtCredited As Double
        Dim amtWriteOff As Double
        Dim totPaid As Double
        Dim AmtOwed As Double
        Dim TotalHours As Double
        Dim thisPayID As Guid
        Dim rowPayID As Guid
        Dim strTransaction As String
        Dim strMethod As String
        Dim strLastInvNum As String
        Dim LBtemp As String
        Dim totInvRetainersApplied As Double
        Dim strInvBillAmt As String
        Dim strInvDate As String
        Dim strSQL As String
        Dim myCmd As New OleDbCommand
        Dim dblAmtBillable As Double
        Dim strNumFormat As String
        Dim strPayDate As String
        Dim strLastPayDate As String
        Dim amtLastBill As Double
        Dim amtLastBillPay As Double

        ' Commas in the session number format become periods before it is used in the non-SQL
        ' FORMAT expression below.
        strNumFormat = CStr(Session("NumberFormat")).Replace(",", ".")

        Try
            ' Initialize all amounts to 0.00.
            amtBilled = 0.0
            totPaid = 0.0
            amtCredited = 0.0
            amtWriteOff = 0.0
            AmtOwed = 0.0
            TotalHours = 0.0
            amtLastBill = 0.0
            amtLastBillPay = 0.0
            LBtemp = CStr(0)

            totInvRetainersApplied = 0.0
            dblAmtBillable = 0.0
            strLastInvNum = CStr(0)

            With myCmd
                .CommandType = CommandType.Text
                .Connection = Session("cnGlobal")
            End With

            ' The 1/1/1800 starting dates make the first billing row and the first found payment
            ' count as the latest.
            intCount = -1
            strMethod = "5"
            strLastInvNum = CStr(0)
            strLastPayDate = "1/1/1800"
            strInvDate = "1/1/1800"
            LBtemp = ""

            strSQL = "SELECT PayID, PayMethod, PayDate FROM Payment;"
            myDA3 = New OleDbDataAdapter(strSQL, CType(Session("cnGlobal"), OleDbConnection))
            myDA3.Fill(ds3, "Payment")

            strSQL = "SELECT * FROM TransactionTable"
            strSQL = strSQL & " WHERE ProjectID = ? And "
            ' Only rows of this project whose ID differs from the given transaction and whose
            ' invoice number is not '0' are loaded.
            strSQL = strSQL & "(TransactionID <> '{" & transaction.ToString & "}') And TransactionInvNum <> '0';"
            myCmd.CommandText = strSQL
            myCmd.Parameters.AddWithValue("ProjectID", If(project, ""))
            myDA3.SelectCommand = myCmd
            myDA3.Fill(ds3, "Trans")
            myCmd.Parameters.Clear()
            dtTrans = ds3.Tables("Trans")
            For I = 0 To ds3.Tables("Trans").Rows.Count - 1
                If IsDBNull(dtTrans.Rows(I)("PayID")) Then
                    strTransaction = ""
                Else
                    rowPayID = dtTrans.Rows(I)("PayID")
                    strTransaction = rowPayID.ToString
                End If
                Select Case strTransaction
                    ' A row without a PayID gives an empty string here and counts as a billing
                    ' record.
                    Case "", "0" ' Billing record.
                        strInvBillAmt = dtTrans.Rows(I)("TransactionInvBillAmt") & ""
                        If strInvBillAmt = "" Then strInvBillAmt = "0"
                        amtBilled = amtBilled + CDbl(strInvBillAmt)
                        ' A billing row becomes the "last bill" if its InvoiceDate is later, or on
                        ' the same date if its invoice number sorts at or above the current one
                        ' ignoring case. For example, "INV9" replaces "INV10" on the same date,
                        ' because the comparison is on text.
                        If CDate(strInvDate) < ds3.Tables("Trans").Rows(I)("InvoiceDate") _
                           Or (strInvDate = CStr(ds3.Tables("Trans").Rows(I)("InvoiceDate")) _
                               And UCase(strLastInvNum) <= UCase(ds3.Tables("Trans").Rows(I).Item("TransactionInvNum"))) _
                        Then
                            strLastInvNum = dtTrans.Rows(I).Item("TransactionInvNum")
                            strInvDate = dtTrans.Rows(I).Item("InvoiceDate")
                            strInvBillAmt = dtTrans.Rows(I).Item("TransactionInvBillAmt") & ""
                            If strInvBillAmt = "" Then strInvBillAmt = "0"
                            amtLastBill = CDbl(strInvBillAmt)
                            LBtemp = strInvDate
                        End If
                    Case Else
                        strInvBillAmt = dtTrans.Rows(I).Item("InvRetainerAmtApplied") & ""
                        If strInvBillAmt = "" Then strInvBillAmt = "0"
                        totInvRetainersApplied = totInvRetainersApplied + CDbl(strInvBillAmt)

                        ' The payment lookup runs only when PayID changes from the previous row,
                        ' so consecutive rows of one payment reuse the method and date already
                        ' found.
                        If Not thisPayID.Equals(dtTrans.Rows(I).Item("PayID")) Then ' New PayID
                            thisPayID = dtTrans.Rows(I).Item("PayID")
                            rs3 = ds3.Tables("Payment").Select("PayID = '" & thisPayID.ToString & "'")
                            If rs3.Length > 0 Then
                                strMethod = rs3(0).Item("PayMethod") & ""
                                If strMethod = "" Then strMethod = "5"
                                strPayDate = rs3(0).Item("PayDate")
                            Else
                                ' A PayID with no Payment row falls back to method "5", which is
                                ' counted as paid below.
                                strMethod = "5"
                            End If
                        End If
                        ' Tracks the applied amount of the latest-dated payment, with ties going
                        ' to the later row, to give calcLastBillPayAmt.
                        If rs3 IsNot Nothing AndAlso rs3.Length > 0 AndAlso CDate(strLastPayDate) <= CDate(strPayDate) Then
                            strLastPayDate = strPayDate
                            thisPayID = dtTrans.Rows(I).Item("PayID")
                            If IsDBNull(dtTrans.Rows(I).Item("TransactionPayAmtApplied")) Then amtLastBillPay = 0.0 Else amtLastBillPay = dtTrans.Rows(I).Item("TransactionPayAmtApplied")
                        End If


                        strInvBillAmt = dtTrans.Rows(I).Item("TransactionPayAmtApplied") & ""
                        If strInvBillAmt = "" Then strInvBillAmt = "0"

                        ' Methods 1, 2, 5, 6, 7, 8 and A, that is voucher, checks, cash advance
                        ' and cards, add to paid; 3 adds to credited and 4 to written off. Any
                        ' other method leaves every total unchanged.
                        Select Case strMethod
                            Case "1", kVoucher, kExpListChk, kCashAdv,
                                 kVISA, kMasterCard, kAMEX
                                totPaid = totPaid + CDbl(strInvBillAmt)
                            Case kCredit
                                amtCredited = amtCredited + CDbl(strInvBillAmt)
                            Case kWriteOff
                                amtWriteOff += CDbl(strInvBillAmt)
                            Case kTimeListChk
                                totPaid = totPaid + CDbl(strInvBillAmt)
                            Case Else
                        End Select
                End Select
            Next
            dtTrans = Nothing
            ' For example, billed 1000 with 600 paid, 50 credited and 25 written off leaves 325
            ' owed.
            AmtOwed = amtBilled - (totPaid + amtCredited + amtWriteOff)

            strSQL = "SELECT Sum(TimeEntry.TEHours) AS SumOfTEHours "
            strSQL = strSQL & "From Timeentry "
            strSQL = strSQL & "WHERE (((TimeEntry.TransactionID)= '" & transaction.ToString & "') AND "
            strSQL = strSQL & "((TimeEntry.TEBillStatus)='P'));"
            myCmd.CommandText = strSQL

            ' Hours are the sum of TEHours for this transaction's entries with TEBillStatus 'P'.
            ' When there are none, the sum is NULL and hours stay 0.
            If Not IsDBNull(myCmd.ExecuteScalar) Then dblAmtBillable = CDbl(myCmd.ExecuteScalar)

            TotalHours = dblAmtBillable

            ' For the "SQL" provider, each entry's WUD × hours × rate is rounded to 2 places
            ' before summing. Otherwise Access-style FORMAT with the session number format does
            ' the per-entry rounding.
            Select Case UCase(Session("gs_DataProvider"))

                Case "SQL"
                    strSQL = "SELECT SUM(ROUND(CAST((TimeEntry.WUD)*TEHours*TEBillRate AS Decimal(14,4)),2)) AS AmtBillabletoDate "

                Case Else
                    strSQL = "SELECT SUM(FORMAT((TimeEntry.WUD)*TEHours*TEBillRate,'" & strNumFormat & "')) AS AmtBillabletoDate "
            End Select

            strSQL = strSQL & "FROM TimeEntry "
            strSQL = strSQL & "WHERE (((TimeEntry.TransactionID)= '" & transaction.ToString & "') AND "
            strSQL = strSQL & "((TimeEntry.TEBillStatus)='P'));"
            myCmd.CommandText = strSQL

            If Not IsDBNull(myCmd.ExecuteScalar) Then
                ' The summed amount is formatted to gs_DecimalPlacesForAmounts places without
                ' digit grouping, so CDbl can parse it back.
                dblAmtBillable = CDbl(FormatNumber(myCmd.ExecuteScalar, gs_DecimalPlacesForAmounts, , , TriState.False))
            Else
                dblAmtBillable = 0.0
            End If

            ' Determine "Billable" amounts outstanding.

            strSQL = "SELECT SUM(ELChgAmt) AS AmtBillabletoDate "
            strSQL = strSQL & "From ExpenseLog "
            strSQL = strSQL & "WHERE (((ExpenseLog.TransactionID)= '" & transaction.ToString & "') AND "
            strSQL = strSQL & "((ExpenseLog.ElBilled)='P'));"
            myCmd.CommandText = strSQL

            If Not IsDBNull(myCmd.ExecuteScalar) Then
                dblAmtBillable += CDbl(myCmd.ExecuteScalar)
            End If

            rs = rsTrans2.Select("TransactionID = '" & transaction.ToString & "'")

            ' When no row in rsTrans2 matches the transaction, nothing is written.
            If rs.Length > 0 Then
                rs(0)("calcAmtBilledtoDate") = amtBilled
                rs(0)("calcAmtPaidtoDate") = totPaid
                rs(0)("calcAmtCreditedtoDate") = amtCredited
                rs(0)("calcAmtWriteOfftoDate") = amtWriteOff
                f_daTransaction.Update(rsTrans2)
                rs(0)("calcAmtOwedToDate") = AmtOwed
                rs(0)("calcHoursWorked") = TotalHours
                rs(0)("calcLastBillAmt") = amtLastBill
                rs(0)("calcLastBillPayAmt") = amtLastBillPay
                ' When the project has no billing row, LBtemp stays empty and the existing
                ' calcLastBillDate is kept.
                If LBtemp <> "" Then
                    rs(0)("calcLastBillDate") = CDate(LBtemp)
                End If
                rs(0)("calcTotRetAmtApplied") = totInvRetainersApplied
                rs(0)("calcLastBillInvNum") = strLastInvNum

                f_daTransaction.Update(rsTrans2)
            End If

        Catch Exc As Exception
            Throw
        Finally
            rs3 = Nothing
            rs = Nothing
            ds3.Dispose()
            myDA3.Dispose()

        End Try
    End Sub

    ''' <summary>
    ''' Every error, including an empty array or a LastInvNum without braces, is swallowed, and the
    ''' stored invoice number is then left as it was.
    ''' </summary>
    Private Sub subUpdateLastInvNum(ByVal strInv() As String)
        Dim intTest As Integer
        Dim x As Integer
        Dim y As Integer
        Dim blnProtected As Boolean
        Dim lngLastNum As Long
        Dim longTemp(strInv.GetUpperBound(0)) As Long
        Dim intChar As Integer
        Dim intPos1, intPos2 As Integer
        Dim intMid, intStart, intEnd, intBack, intFwd As Integer
        Dim strLeft, strMiddle, strRight, strNewInv As String
        Dim strZeros As String
        Dim short1 As Short
        Dim short2 As Short

        Try
            For x = 0 To strInv.GetUpperBound(0)
                blnProtected = False ' Assume the worst.
                ' A string made only of digits 0–9 is parsed whole. An empty string also passes
                ' this test but then fails conversion, which ends the method.
                For intTest = 0 To strInv(x).Length - 1
                    ' Get ASCII value of current character
                    intChar = Asc(strInv(x).Substring(intTest, 1))
                    If intChar < 48 Or intChar > 57 Then ' Not zero - number nine.
                        blnProtected = True
                        Exit For
                    End If
                Next intTest
                If Not blnProtected Then
                    longTemp(x) = Convert.ToInt64(strInv(x).Trim)
                    Continue For
                End If

                ' Look for a break between prefix and core.
                intMid = (strInv(x).Length - 1) / 2

                ' Look from the mid-point to either edge for a change.
                intStart = -1
                ' The number is taken as the digit run that contains the midpoint. For example, in
                ' "INV1234" the midpoint is 3, the backward scan stops at 'V' (2) and the forward
                ' scan finds no letter. That gives start 3 and end 7, so the number is "1234".
                For intBack = intMid To 0 Step -1
                    intChar = Asc(strInv(x).Substring(intBack, 1))
                    If intChar < 48 Or intChar > 57 Then
                        intStart = intBack
                        Exit For
                    End If
                Next
                intEnd = 0
                For intFwd = intMid To strInv(x).Length - 1
                    intChar = Asc(strInv(x).Substring(intFwd, 1))
                    If intChar < 48 Or intChar > 57 Then
                        intEnd = intFwd
                        Exit For
                    End If
                Next
                intStart += 1
                ' When no non-digit lies after the midpoint, the run extends to the end of the
                ' string. When the midpoint itself is a non-digit, the slice starts after it.
                If intEnd < intStart Then intEnd = strInv(x).Length
                If intEnd < intStart Then
                    longTemp(x) = 0 ' Invalid number.
                    Continue For
                End If

                Try
                    longTemp(x) = Convert.ToInt64(strInv(x).Substring(intStart, intEnd - intStart))
                Catch ex As Exception
                    ' A slice that is not numeric, such as "AB" from "12-AB", counts as 0, so it
                    ' never raises the maximum.
                    longTemp(x) = 0 ' Invalid number.
                End Try
            Next x

            ' Determine the number portion and collect it, and calculate the increment amount.

            lngLastNum = longTemp(0)
            For y = 0 To longTemp.GetUpperBound(0)
                If lngLastNum < longTemp(y) Then lngLastNum = longTemp(y)
            Next y

            ' LastInvNum is expected as prefix{digits}suffix, and only the braced part is compared
            ' and replaced.
            intPos1 = CStr(Session("LastInvNum")).IndexOf("{")
            If intPos1 >= 0 Then
                intPos2 = CStr(Session("LastInvNum")).IndexOf("}", intPos1)
                If intPos2 > 0 And intPos2 > intPos1 Then
                    strLeft = CStr(Session("LastInvNum")).Substring(0, intPos1)
                    strMiddle = CStr(Session("LastInvNum")).Substring(intPos1 + 1, intPos2 - intPos1 - 1)
                    strRight = CStr(Session("LastInvNum")).Substring(intPos2 + 1)
                End If
            End If

            ' The new number is left-padded with zeros to the old field width. For example,
            ' "INV-{00042}" with maximum 1234 becomes "INV-{01234}". A number longer than the
            ' field gets no padding, and a maximum not above the stored counter keeps it
            ' unchanged.
            If lngLastNum > CLng(strMiddle) Then
                strZeros = ""
                short1 = CShort(strMiddle.Length - Convert.ToString(lngLastNum).Length)
                For short2 = 0 To short1 - 1
                    strZeros = strZeros & "0"
                Next short2
                strNewInv = strLeft & "{" & strZeros & lngLastNum & "}" & strRight
            Else
                strNewInv = strLeft & "{" & strMiddle & "}" & strRight
            End If
            ' The rebuilt pattern is stored through gp_UpdateInvoiceNum under the key "INV".
            gp_UpdateInvoiceNum(Session, "INV", strNewInv)

        Catch Exc As Exception

        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Writes PercentComplete for each project in fs_ProjID, stopping at the first blank ID or
    ''' after index 2000. Errors are rethrown.
    ''' </summary>
    Private Sub UpdateProjectPercentages()
        Dim i As Short
        Dim myCmd As OleDbCommand
        Dim strSQL As String

        Try
            myCmd = New OleDbCommand
            With myCmd
                .Connection = Session("cnGlobal")
                .CommandType = CommandType.Text
            End With
            For i = 0 To 2000
                If Trim(fs_ProjID(i)) = "" Then Exit For
                ' The percentage is formatted with the invariant culture so the SQL always gets a
                ' period as decimal separator, whatever the server locale. Only the project ID is
                ' passed as a parameter.
                strSQL = "UPDATE PROJECT SET PercentComplete = " & Convert.ToDouble(fs_PercentComplete(i)).ToString(System.Globalization.CultureInfo.InvariantCulture) & " WHERE "
                strSQL = strSQL & "ProjectID = ?;"

                With myCmd
                    .CommandText = strSQL
                    ' The command is reused across iterations, so the previous ProjectID parameter
                    ' must be cleared before a new one is added.
                    .Parameters.Clear()
                    .Parameters.AddWithValue("ProjectID", fs_ProjID(i))
                    .ExecuteNonQuery()
                End With
            Next i
        Catch exc As Exception
            Throw
        End Try

    End Sub


End Class
