' Works out a late fee for one invoice and records it as a new late-fee invoice with one detail
' line. The original transaction row supplies the invoice date, number, project and late-fee flag.
' Days overdue past the grace period are billed at pIRate percent of pBalance per 30 days. Those
' days are counted from the latest earlier late-fee invoice linked to the transaction, or else
' from the invoice date. The project row supplies client, contact and currency, a free LF-prefixed
' invoice number is found, and the header and detail rows are inserted on the session connection.
' The result is the fee as text, "0" when nothing is due, or a message starting with "Error:".
Imports Microsoft.VisualBasic
Imports System.Web
Imports System.Web.Services
Imports System.Security.Cryptography
Imports System.Math
Imports System.Web.UI
Imports System.Web.UI.Webcontrols
Imports System.Web.HttpServerUtility
Imports System.Data
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Security.Cryptography.X509Certificates
Imports System.Net.Mail
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Reflection

Partial Public Module mdlGProc

    ''' <summary>
    ''' pIRate is a percent charged per 30 days, and pDateAsOf is the date fees are counted up to;
    ''' it also becomes the new invoice's InvoiceDate, which later runs start counting from.
    ''' </summary>
    Public Function gf_CalculateLateFee(ByVal pTransactionID As String, ByVal pDateAsOf As Date, ByVal pGraceDays As Integer, ByVal pIRate As Decimal, ByVal pBalance As Decimal) As String
        'this function will calculate late fee, create a new invoice, insert invoice detail line, and return the amount of late fee.

        dim lProjectID as string = ""

        ' 1900-01-01 marks "no date found"; the check before the day count treats it as a missing
        ' invoice date.
        Dim lInvoiceDate As Date = CDate("01/01/1900")
        Dim lInvoiceNumX As String = ""
        Dim lLastLateFeeDate As Date
        Dim lNoDays As Integer
        Dim lAmount As Decimal
        Dim lLastLateFeeDateString As String = ""
        ' Kept as text so the later test can treat any non-zero stored flag as a late-fee invoice;
        ' stored booleans read as -1.
        Dim lIsLateFeeInvoice As String = "0"
        Dim lCurConverRate As Single
        Dim gs_Message As String = ""

        'return 0 if interest rate is 0
        If pIRate = 0 Then
            gf_CalculateLateFee = "0"

            Exit Function
        End If

        'get the invoice record for the transaction

        gs_Message = "SELECT InvoiceDate, TransactionDate,TransactionInvNum, ProjectID, IsLateFeeInvoice FROM TransactionTable "
        ' SQL Server takes the GUID as a quoted brace string; other providers get the {guid {...}}
        ' literal form.
        If UCase(HttpContext.Current.Session("gs_DataProvider")) = "SQL" Then
            gs_Message = gs_Message & "WHERE (TransactionID = '{" & gf_CleanString(pTransactionID) & "}');"
        Else
            gs_Message = gs_Message & "WHERE (TransactionID = {guid {" & gf_CleanString(pTransactionID) & "}});"
        End If
        Dim lDataSet As DataTable = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), gs_Message)
        If Not (lDataSet Is Nothing) Then
            If lDataSet.Rows.Count > 0 Then
                ' InvoiceDate wins and TransactionDate is the fallback; if both are null the 1900
                ' marker stays and the function returns an error.
                If Not IsDBNull(lDataSet.Rows(0).Item("InvoiceDate")) Then
                    lInvoiceDate = lDataSet.Rows(0).Item("InvoiceDate")
                ElseIf Not IsDBNull(lDataSet.Rows(0).Item("TransactionDate")) Then
                    lInvoiceDate = lDataSet.Rows(0).Item("TransactionDate")
                End If
                ' Appending "" turns a DBNull into an empty string instead of throwing, so missing
                ' values reach the empty checks below.
                lInvoiceNumX = lDataSet.Rows(0).Item("TransactionInvNum") & ""
                lProjectID = lDataSet.Rows(0).Item("ProjectID") & ""
                If Not IsDBNull(lDataSet.Rows(0).Item("IsLateFeeInvoice")) Then
                    ' CInt of a stored True gives -1, so the flag becomes "-1" and the non-zero
                    ' test below stops the calculation.
                    lIsLateFeeInvoice = CStr(CInt(lDataSet.Rows(0).Item("IsLateFeeInvoice")))
                Else
                    lIsLateFeeInvoice = "0"
                End If
            End If
        End If

        lDataSet = Nothing

        ' If lIsLateFeeInvoice  is True ==> exit
        ' If lIsLateFeeInvoice  is False (Only AR Invoice) ==> Continue
        ' if Invoice Date, Invoice Number, and ProjectID are unavailable, exit function.
        If lIsLateFeeInvoice <> "0" Then
            ' Returning "0" here keeps late fees from being charged on an invoice that is itself a
            ' late fee.
            Return "0"
        ElseIf lInvoiceDate = CDate("01/01/1900") Or lInvoiceNumX = "" Or lProjectID = "" Then
            ' The transaction ID is echoed so the caller can tell which row lacked data.
            Return "Error: Missing Invoice Date or Invoice Number or ProjectID for transactionid = " & pTransactionID

        End If

        'get number of days passed the invoice due date
        lNoDays = DateDiff(DateInterval.Day, lInvoiceDate, pDateAsOf, Microsoft.VisualBasic.FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)
        ' Grace is measured from the invoice date even when earlier late fees exist: with invoice
        ' Jan 1, as-of Mar 2 (60 days) and 30 grace days the fee goes ahead, while as-of Jan 25
        ' returns "0".
        If lNoDays <= pGraceDays Then ' if within the grace days, no need to calculate Late Fee
            Return "0"
        End If

        'get last calculated Late fee Date
        gs_Message = "SELECT Max(InvoiceDate) FROM TransactionTable WHERE (IsLateFeeInvoice = -1) "
        If UCase(HttpContext.Current.Session("gs_DataProvider")) = "SQL" Then
            gs_Message = gs_Message & "AND linkedTransactionID = '{" & gf_CleanString(pTransactionID) & "}';"
        Else
            gs_Message = gs_Message & "AND linkedTransactionID = {guid {" & gf_CleanString(pTransactionID) & "}};"
        End If
        ' Late-fee invoices inserted below carry IsLateFeeInvoice -1, LinkedTransactionID set to
        ' this transaction and InvoiceDate set to pDateAsOf, so this maximum is the as-of date of
        ' the last fee run and each run bills only days after it. An empty result means there was
        ' no earlier late fee.
        lLastLateFeeDateString = gf_ExecuteQueryScalar(gs_Message, HttpContext.Current.Session("cnGlobal"))
        If lLastLateFeeDateString = "" Then
            lNoDays = DateDiff(DateInterval.Day, lInvoiceDate, pDateAsOf, Microsoft.VisualBasic.FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)
            lLastLateFeeDate = lInvoiceDate
        Else ' calculate no days since last Late Fee Invoice
            ' Example: invoice Jan 1, earlier late fee dated Feb 15 and as-of Mar 2 give 16 days
            ' to bill.
            lNoDays = DateDiff(DateInterval.Day, CDate(lLastLateFeeDateString), pDateAsOf, Microsoft.VisualBasic.FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)
            lLastLateFeeDate = CDate(lLastLateFeeDateString)
        End If

        ' Zero or fewer days means a late-fee invoice is already dated on or after pDateAsOf, so
        ' that period is billed. Otherwise the fee below is pBalance × pIRate/100 × days/30, where
        ' "/" divides fractionally: 1000 at 1.5 over 45 days gives 1000 × 0.015 × 1.5 = 22.5.
        If lNoDays <= 0 Then ' no more days late
            Return "0"
        End If

        'calculate the amount for the months late
        lAmount = pBalance * (pIRate / 100) * (lNoDays / 30)

        'Insert to transaction tabel
        'get Project info
        Dim lCurrencyID As String = ""
        Dim clientID As String = ""
        Dim cliConID As String = ""
        Dim currencyCode As String = ""

        ' ProjectID comes from the transaction row; a missing project leaves clientID empty and
        ' ends with an error before anything is inserted.
        gs_Message = "SELECT ClientID, CliConID, CurrencyID FROM Project WHERE ProjectID = '" & gf_CleanString(lProjectID) & "';"
        lDataSet = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), gs_Message)
        If Not (lDataSet Is Nothing) Then
            If lDataSet.Rows.Count > 0 Then
                clientID = lDataSet.Rows(0).Item("ClientID") & ""
                cliConID = lDataSet.Rows(0).Item("CliConID") & ""
                lcurrencyID = lDataSet.Rows(0).Item("CurrencyID").ToString & ""
            End If
        End If
        lDataSet = Nothing

        If clientID = "" Then
            Return "Error: Project not in Project table"
        End If

        'Get project currency multiplier and format
        gp_subGetCurMF(lCurrencyID, lCurConverRate, currencyCode)

        'find duplicated latefeeinvoicenumber
        Dim i As Integer = 0
        ' Candidate numbers run LF-X, then LF1-X, LF2-X and so on for original number X, until
        ' none exists in TransactionTable.
        Dim lLateFeeInvoiceNum As String = "LF-" & lInvoiceNumX
        Dim lFound As String

        Do While (True)
            ' The cut to 95 characters is applied to each candidate before it is looked up, so the
            ' number inserted is exactly the one checked.
            If lLateFeeInvoiceNum.Length > 95 Then
                lLateFeeInvoiceNum = lLateFeeInvoiceNum.Substring(0, 95)
            End If
            gs_Message = _
                                "SELECT TransactionInvNum FROM TransactionTable " & _
                                "WHERE TransactionInvNum = '" & gf_CleanString(lLateFeeInvoiceNum) & "';"
            lFound = gf_ExecuteQueryScalar(gs_Message, HttpContext.Current.Session("cnGlobal"))

            If lFound = "" Then ' if not duplicated
                Exit Do
            Else
                i = i + 1
                ' Rebuilt from the original number on each pass, so suffixes do not pile up.
                lLateFeeInvoiceNum = "LF" & i & "-" & lInvoiceNumX
            End If

        Loop

        'create invoice
        Dim lTransID As String = System.Guid.NewGuid.ToString()
        Dim lReturn As String

        ' Column order must match the VALUES list below. The five dates fill TransactionDate
        ' (current time), TransactionInvDateFrom (last fee date or invoice date),
        ' TransactionInvDateTo and InvoiceDate (both pDateAsOf), and LastUpdated.
        gs_Message = "INSERT INTO TransactionTable(TransactionID,LinkedTransactionID,TransactionDate, TransactionInvDateFrom, TransactionInvDateTo,"
        gs_Message = gs_Message & "InvoiceDate, LastUpdated, ProjectID, TransactionInvBillAmt, TransactionInvNum, TransactionInvSendBillFlag,TransactionJointInv,"
        gs_Message = gs_Message & "TransactionManInv,ClientID,CliConID,EmployeeID,IsDraft,CurrentMultiplier,CurrencyDataFormat,IsLateFeeInvoice) "
        gs_Message = gs_Message & "VALUES("
        ' Both IDs go through gf_AppendSQLInsertString as GUIDs with the session provider; the
        ' second links the new invoice to the one it charges for.
        gs_Message = gs_Message & gf_AppendSQLInsertString(lTransID, "GUID", UCase(HttpContext.Current.Session("gs_DataProvider"))) & ","
        gs_Message = gs_Message & gf_AppendSQLInsertString(pTransactionID, "GUID", UCase(HttpContext.Current.Session("gs_DataProvider"))) & ","
        If UCase(HttpContext.Current.Session("gs_DataProvider")) = "SQL" Then
            ' Under SQL Server dates go in as quoted strings from Makeusdate, with True for the
            ' two timestamps and False for the three billing dates.
            gs_Message = gs_Message & "'" & Makeusdate(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "',"
            gs_Message = gs_Message & "'" & Makeusdate(lLastLateFeeDate, False) & "',"
            gs_Message = gs_Message & "'" & Makeusdate(pDateAsOf, False) & "',"
            gs_Message = gs_Message & "'" & Makeusdate(pDateAsOf, False) & "',"
            gs_Message = gs_Message & "'" & Makeusdate(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "',"
        Else
            gs_Message = gs_Message & gf_AppendSQLInsertString(MakeUSDATE(Now(), False), "Date", UCase(HttpContext.Current.Session("gs_DataProvider"))) & ","
            gs_Message = gs_Message & gf_AppendSQLInsertString(MakeUSDATE(lLastLateFeeDate, False), "Date", UCase(HttpContext.Current.Session("gs_DataProvider"))) & ","
            gs_Message = gs_Message & gf_AppendSQLInsertString(MakeUSDATE(pDateAsOf, False), "Date", UCase(HttpContext.Current.Session("gs_DataProvider"))) & ","
            gs_Message = gs_Message & gf_AppendSQLInsertString(MakeUSDATE(pDateAsOf, False), "Date", UCase(HttpContext.Current.Session("gs_DataProvider"))) & ","
            gs_Message = gs_Message & gf_AppendSQLInsertString(MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True), "Date", UCase(HttpContext.Current.Session("gs_DataProvider"))) & ","
        End If

        ' In this function every text value is passed with "JET" as provider, while numbers, GUIDs
        ' and dates follow the session provider.
        gs_Message = gs_Message & gf_AppendSQLInsertString(lProjectID, "String", "JET") & ","

        ' The fee goes in unquoted through gf_ConvertNumToUSDecimal as TransactionInvBillAmt.
        gs_Message = gs_Message & gf_ConvertNumToUSDecimal(lAmount) & ","

        gs_Message = gs_Message & gf_AppendSQLInsertString(lLateFeeInvoiceNum, "String", "JET") & ","
        ' Fixed values in order: send-bill flag "P", joint invoice 0, manual invoice -1, then
        ' client, contact and the session user as EmployeeID. After those come draft 0, the
        ' currency rate and format, and the late-fee flag -1 that the Max(InvoiceDate) query looks
        ' for.
        gs_Message = gs_Message & gf_AppendSQLInsertString("P", "String", "JET") & ","
        gs_Message = gs_Message & gf_AppendSQLInsertString("0", "Number", UCase(HttpContext.Current.Session("gs_DataProvider"))) & ","
        gs_Message = gs_Message & gf_AppendSQLInsertString("-1", "Number", UCase(HttpContext.Current.Session("gs_DataProvider"))) & ","
        gs_Message = gs_Message & gf_AppendSQLInsertString(clientID, "String", "JET") & ","
        gs_Message = gs_Message & gf_AppendSQLInsertString(cliConID, "String", "JET") & ","
        gs_Message = gs_Message & gf_AppendSQLInsertString(HttpContext.Current.Session("gs_UserID").ToString, "String", "JET") & ","
        gs_Message = gs_Message & gf_AppendSQLInsertString("0", "Number", UCase(HttpContext.Current.Session("gs_DataProvider"))) & ","
        gs_Message = gs_Message & gf_AppendSQLInsertString(lCurConverRate, "Number", UCase(HttpContext.Current.Session("gs_DataProvider"))) & ","
        gs_Message = gs_Message & gf_AppendSQLInsertString(currencyCode, "String", "JET") & ","
        gs_Message = gs_Message & gf_AppendSQLInsertString("-1", "Number", UCase(HttpContext.Current.Session("gs_DataProvider")))

        gs_Message = gs_Message & ");"
        lReturn = gf_ExecuteQueryScalar(gs_Message, HttpContext.Current.Session("cnGlobal"))
        ' A "-1" from gf_ExecuteQueryScalar is taken as a failed insert, and the detail line is
        ' then not written.
        If lReturn = "-1" Then
            Return "Error: Problem creating Late Fee Invoice"
        End If

        'add one detail line to the invoice

        Dim lDetailID As String
        Dim lReturnStr As String

        lDetailID = System.Guid.NewGuid.ToString()

        ' The single detail line hangs off the new invoice's lTransID. Its amount, total and rate
        ' all equal the fee with one unit, so units × rate matches the total.
        gs_Message = "INSERT INTO ManInvDetail(ManInvDetailID,TransactionID,ManInvDetailDesc,ManInvDetailAmt,ManInvDetailTot,ExpFlag,LastUpdated,"
        gs_Message = gs_Message & "ManInvLineNum,ManInvItemType,IsVoid,ItemUnits,ItemRate) "
        gs_Message = gs_Message & "VALUES("
        gs_Message = gs_Message & gf_AppendSQLInsertString(lDetailID, "GUID", UCase(HttpContext.Current.Session("gs_DataProvider"))) & ","
        gs_Message = gs_Message & gf_AppendSQLInsertString(lTransID, "GUID", UCase(HttpContext.Current.Session("gs_DataProvider"))) & ","
        gs_Message = gs_Message & gf_AppendSQLInsertString("Late Fee for Invoice Number " & lInvoiceNumX, "String", "JET") & ","
        gs_Message = gs_Message & gf_ConvertNumToUSDecimal(lAmount) & ","
        gs_Message = gs_Message & gf_ConvertNumToUSDecimal(lAmount) & ","
        gs_Message = gs_Message & gf_AppendSQLInsertString("0", "Number", UCase(HttpContext.Current.Session("gs_DataProvider"))) & ","
        If UCase(HttpContext.Current.Session("gs_DataProvider")) = "SQL" Then
            gs_Message = gs_Message & "'" & Makeusdate(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "',"
        Else
            gs_Message = gs_Message & gf_AppendSQLInsertString(MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True), "Date", UCase(HttpContext.Current.Session("gs_DataProvider"))) & ","
        End If
        ' In order: line number 1, item type 1, not void, one unit.
        gs_Message = gs_Message & gf_AppendSQLInsertString("1", "Number", UCase(HttpContext.Current.Session("gs_DataProvider"))) & ","
        gs_Message = gs_Message & gf_AppendSQLInsertString("1", "Number", UCase(HttpContext.Current.Session("gs_DataProvider"))) & ","
        gs_Message = gs_Message & gf_AppendSQLInsertString("0", "Number", UCase(HttpContext.Current.Session("gs_DataProvider"))) & ","
        gs_Message = gs_Message & gf_AppendSQLInsertString("1", "Number", UCase(HttpContext.Current.Session("gs_DataProvider"))) & ","
        gs_Message = gs_Message & gf_ConvertNumToUSDecimal(lAmount) & ""
        gs_Message = gs_Message & ");"

        ' After the detail insert the Decimal fee becomes the String result, so callers tell a fee
        ' from an error by the "Error:" prefix.
        lReturnStr = gf_ExecuteQueryScalar(gs_Message, HttpContext.Current.Session("cnGlobal"))
        'return total amount
        gf_CalculateLateFee = lAmount


    End Function

End Module
