''' <summary>
''' Builds the transaction history of one invoice as a DataTable. GetDataTable sets up a four-column
''' table and passes it with the invoice number to fp_FillHistoryGrid. That method joins
''' TransactionTable to Payment in six unioned SELECTs, one per transaction label, and replaces the
''' table with the query result. The query runs on the OleDb connection kept in the current web
''' session under "cnGlobal", so it only works during a request whose session holds that connection.
''' A second class holds the same four values as plain strings.
''' </summary>
Public Class clsCollection_DataStore

    Public Sub New()
    End Sub
    ''' <summary>
    ''' Shared, so callers need no instance; the empty constructor adds nothing. The caller gets
    ''' whatever table fp_FillHistoryGrid leaves in dtNames.
    ''' </summary>
    Public Shared Function GetDataTable(ByVal pInvNum As String) As DataTable
        Dim dtNames As New DataTable("Names")

        ' Table schema.

        Dim colTransType As New DataColumn("TranType")

        Dim colTransDate As New DataColumn("TranDate")

        Dim colInvNum As New DataColumn("Invoice")

        Dim colAmount As New DataColumn("Amount")

        ' Add columns to table.

        dtNames.Columns.AddRange(New DataColumn() {colTransType, colTransDate, colInvNum, colAmount})

        ' Add row data from database to table.

        fp_FillHistoryGrid(pInvNum, dtNames)

        Return dtNames
    End Function

    ''' <summary>
    ''' dt is ByRef because it is reassigned to a new table; passed ByVal, GetDataTable would keep
    ''' its own empty table.
    ''' </summary>
    Private Shared Sub fp_FillHistoryGrid(ByVal ls_InvNum As String, ByRef dt As DataTable)
        Try
            Dim ls_SQL As String
            ' With an empty invoice number no query runs, and the caller's table is left as built.
            If ls_InvNum = "" Then Exit Sub

            ' Doubling each single quote, so that O'Neil becomes O''Neil, keeps the value as one
            ' literal inside the quotes of each WHERE clause below.
            ls_InvNum = Replace(ls_InvNum, "'", "''")

            ' Payments get their stored amount. PayMethod '3', '6' and '4' are left out here
            ' because the Credit, Debit and Writeoff branches pick them up. PayMethod 'A' is not
            ' left out, so such a row appears twice: once here as Payment with 200 and once as
            ' Retainer Used with -200.
            ls_SQL = "SELECT 'Payment' AS TranType, Payment.PayDate AS TranDate, TransactionTable.TransactionInvNum AS Invoice, "
            ls_SQL = ls_SQL & "TransactionTable.TransactionPayAmtApplied AS Amount, TransactionTable.ProjectID AS ProjectID, "
            ls_SQL = ls_SQL & "TransactionTable.PayID AS TranID "
            ls_SQL = ls_SQL & "FROM TransactionTable LEFT JOIN Payment ON TransactionTable.PayID = Payment.PayID "
            ls_SQL = ls_SQL & "WHERE (TransactionTable.PayID IS NOT NULL) AND (TransactionTable.TransactionInvNum = '" & ls_InvNum & "') AND (Payment.PayMethod<>'3') AND (Payment.PayMethod<>'6') AND (Payment.PayMethod<>'4')"


            ' UNION drops rows that match in all six columns. Two transaction rows with the same
            ' payment, invoice, project and amount therefore show as one.
            ls_SQL = ls_SQL & "UNION "
            ' Covers only invoice-side rows with no payment and a positive retainer amount. The
            ' amount is negated, so 150 becomes -150. The date comes from the invoice, and TranID
            ' comes from TransactionID rather than PayID.
            ls_SQL = ls_SQL & "SELECT 'Retainer Applied' AS TranType, TransactionTable.InvoiceDate AS TranDate, TransactionTable.TransactionInvNum AS Invoice, "
            ls_SQL = ls_SQL & "-1*TransactionTable.InvRetainerAmtApplied AS Amount, TransactionTable.ProjectID AS ProjectID, TransactionTable.TransactionID AS TranID "
            ls_SQL = ls_SQL & "FROM TransactionTable LEFT JOIN Payment ON TransactionTable.PayID = Payment.PayID "
            ls_SQL = ls_SQL & "WHERE (TransactionTable.InvRetainerAmtApplied>0) AND (TransactionTable.PayID IS NULL) "
            ls_SQL = ls_SQL & "AND (TransactionTable.TransactionInvNum = '" & ls_InvNum & "') "

            ls_SQL = ls_SQL & "UNION "
            ls_SQL = ls_SQL & "SELECT 'Retainer Used' AS TranType, Payment.PayDate AS TranDate, TransactionTable.TransactionInvNum AS Invoice, "
            ls_SQL = ls_SQL & "-1*TransactionTable.TransactionPayAmtApplied AS Amount, TransactionTable.ProjectID AS ProjectID, "
            ls_SQL = ls_SQL & "TransactionTable.PayID AS TranID "
            ls_SQL = ls_SQL & "FROM TransactionTable LEFT JOIN Payment ON TransactionTable.PayID = Payment.PayID "
            ls_SQL = ls_SQL & "WHERE (Payment.PayMethod = 'A') AND (TransactionTable.PayID IS NOT NULL) "
            ls_SQL = ls_SQL & "AND (TransactionTable.TransactionInvNum = '" & ls_InvNum & "') "

            ls_SQL = ls_SQL & "UNION "
            ' Credit, Debit and Writeoff keep the stored sign of the amount. The three branches
            ' differ only in their PayMethod value and their label.
            ls_SQL = ls_SQL & "SELECT 'Credit' AS TranType, Payment.PayDate AS TranDate, TransactionTable.TransactionInvNum AS Invoice, "
            ls_SQL = ls_SQL & "TransactionTable.TransactionPayAmtApplied AS Amount, TransactionTable.ProjectID AS ProjectID, "
            ls_SQL = ls_SQL & "TransactionTable.PayID AS TranID "
            ls_SQL = ls_SQL & "FROM TransactionTable LEFT JOIN Payment ON TransactionTable.PayID = Payment.PayID "
            ls_SQL = ls_SQL & "WHERE (TransactionTable.PayID IS NOT NULL) "
            ls_SQL = ls_SQL & "AND (TransactionTable.TransactionInvNum = '" & ls_InvNum & "') AND (Payment.PayMethod='3') "

            ls_SQL = ls_SQL & "UNION "
            ls_SQL = ls_SQL & "SELECT 'Debit' AS TranType, Payment.PayDate AS TranDate, TransactionTable.TransactionInvNum AS Invoice, "
            ls_SQL = ls_SQL & "TransactionTable.TransactionPayAmtApplied AS Amount, TransactionTable.ProjectID AS ProjectID, "
            ls_SQL = ls_SQL & "TransactionTable.PayID AS TranID "
            ls_SQL = ls_SQL & "FROM TransactionTable LEFT JOIN Payment ON TransactionTable.PayID = Payment.PayID "
            ls_SQL = ls_SQL & "WHERE (TransactionTable.PayID IS NOT NULL) "
            ls_SQL = ls_SQL & "AND (TransactionTable.TransactionInvNum = '" & ls_InvNum & "') AND (Payment.PayMethod='6') "

            ls_SQL = ls_SQL & "UNION "
            ls_SQL = ls_SQL & "SELECT 'Writeoff' AS TranType, Payment.PayDate AS TranDate, TransactionTable.TransactionInvNum AS Invoice, "
            ls_SQL = ls_SQL & "TransactionTable.TransactionPayAmtApplied AS Amount, TransactionTable.ProjectID AS ProjectID, "
            ls_SQL = ls_SQL & "TransactionTable.PayID AS TranID "
            ls_SQL = ls_SQL & "FROM TransactionTable LEFT JOIN Payment ON TransactionTable.PayID = Payment.PayID "
            ls_SQL = ls_SQL & "WHERE (TransactionTable.PayID IS NOT NULL) "
            ls_SQL = ls_SQL & "AND (TransactionTable.TransactionInvNum = '" & ls_InvNum & "') AND (Payment.PayMethod='4');"


            ' The returned table takes its columns from the query, so it also carries ProjectID
            ' and TranID. The four-column table built by GetDataTable survives only when the
            ' invoice number is empty, and then it has no rows.
            dt = gf_GetDataTable2(CType(System.Web.HttpContext.Current.Session("cnGlobal"), System.Data.OleDb.OleDbConnection), ls_SQL)


        Catch ex As Exception
            ' Rethrows the original exception, so query and connection errors reach the caller of
            ' GetDataTable as they were raised.
            Throw
        End Try
    End Sub


End Class


''' <summary>
''' Holds one history entry's type, date, invoice number and amount, all as strings. Nothing here
''' parses or checks a date or an amount.
''' </summary>
Public Class clsCollection_Names
    Private _TransType As String
    Public Property TransType() As String
        Get
            Return _TransType
        End Get
        Set(ByVal value As String)
            _TransType = value
        End Set
    End Property
    Private _TransDate As String
    Public Property TransDate() As String
        Get
            Return _TransDate
        End Get
        Set(ByVal value As String)
            _TransDate = value
        End Set
    End Property
    Private _TransInvNum As String
    Public Property TransInvNum() As String
        Get
            Return _TransInvNum
        End Get
        Set(ByVal value As String)
            _TransInvNum = value
        End Set
    End Property
    Private _TransAmount As String
    Public Property TransAmount() As String
        Get
            Return _TransAmount
        End Get
        Set(ByVal value As String)
            _TransAmount = value
        End Set
    End Property

End Class
