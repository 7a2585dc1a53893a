' Loads outstanding invoices and past payments for a client, project, invoice number or reference
' number, and reports retainer totals alongside them. Query text comes from the GenerateQuery_
' methods. Single values and reader lists run through the shared m_OledbCommand on the
' constructor's connection, while table loads go through gf_GetDataTable on the session's
' "cnGlobal" connection. ViewBy must be set before RetrievePaymentDetails or
' RetrievePreviousPayment, because it picks both the query and which retainer totals are
' refreshed. The two DataTables are built once in the constructor, then cleared and refilled on
' each load, and the same instances are handed back to callers.
Imports System.Web
Imports WebSuite.BQWebSuite_ProjectControl

Namespace BQENUMS
Public Class BL_Payments
    Inherits BL_Payments_Queries
    ''' <summary>
    ''' Each retainer field holds the result of the last lookup. The matching property reruns its
    ''' query on every read, and a failed query leaves the previous value in place.
    ''' </summary>
    Private m_ClientRetainerAvailable As Double
    Private m_ProjectRetainerAvailable As Double
    Private m_ProjectRetainerPaid As Double
    Private m_ClientRetainerPaid As Double
    Private m_ProjectRetainerApplied As Double
    Private m_ClientRetainerApplied As Double
    ''' <summary>
    ''' Both tables are created once and reused: each load clears and refills the same instance, so
    ''' a table returned earlier changes when the next load runs.
    ''' </summary>
    Private Dt_PrevPaymentTable As DataTable
    Private DT_PaymentTable As DataTable
    ''' <summary>
    ''' True by default, so invoices whose balance is within 0.01 of zero are left out of
    ''' RetrievePaymentDetails unless a caller sets this False.
    ''' </summary>
    Private m_HidePaidInvoices As Boolean = True
    ''' <summary>
    ''' Running sum of the balances of the rows kept by RetrievePaymentDetails; it is reset at the
    ''' start of each call.
    ''' </summary>
    Private fdbl_NetBal As Double
    ''' <summary>
    ''' These are parallel per-invoice arrays, all resized to the same bound in
    ''' RetrievePaymentDetails and indexed by fi_TotRows. Values are held as strings and converted
    ''' when used in arithmetic or copied into typed columns.
    ''' </summary>
    Private fs_ProjectID() As String
    Private fs_InvNum() As String
    Private fs_Date() As String
    Private fs_BillAmt() As String
    Private fs_NetBillAmt() As String
    Private fs_Paid() As String
    Private fs_Bal() As String
    Private fs_AmtApplied() As String
    Private fs_RetainageAmount() As String
    Private fs_IsLateFeeInvoice() As String
    Private fs_InvRetainerAmountApplied() As String
    Private fs_Discount() As String
    Private fs_Foreign() As String
    Private fs_CurMult() As String
    Private fs_Row() As String
    ''' <summary>
    ''' Count of rows accepted into DT_PaymentTable, which is also the next free slot in the fs_
    ''' arrays.
    ''' </summary>
    Private fi_TotRows As Int16
    Private fi_AddNew As Int16
    Private m_OledbConnection As OleDb.OleDbConnection = Nothing
    Private m_OledbCommand As OleDb.OleDbCommand
    Private m_NetBalance As Double = 0.0
    Private m_CurrentPage As Int16 = 0
    Private m_MaxRecord As Integer = 100
    Private m_PageSize As Int32 = 100
    Private _obj_DL_ProjCtrl As DL_ProjectControl


    ''' <summary>
    ''' Runs the client lookup on every read and returns m_ProjectClientID. The result is empty when
    ''' the query yields no value or DBNull, and an error leaves the last value.
    ''' </summary>
    ReadOnly Property GetProjectClient() As String
        Get
            RetrieveProjectClient()
            Return m_ProjectClientID
        End Get
    End Property
    ''' <summary>
    ''' This overload sets m_ProjectID, which stays changed after the call. It returns the lookup as
    ''' a table, or Nothing on error.
    ''' </summary>
    ReadOnly Property GetProjectClient(ByVal ProjID As String) As DataTable
        Get
            Return RetrieveProjectClient(ProjID)
        End Get
    End Property
    ''' <summary>
    ''' Each read runs two scalar queries and returns paid minus applied; for example, 500 paid and
    ''' 320 applied gives 180.
    ''' </summary>
    ReadOnly Property ClientRetainerAvailable() As Double
        Get
            GetClientRetainerAvailable()
            Return m_ClientRetainerAvailable
        End Get
    End Property
    ReadOnly Property ProjectRetainerAvailable() As Double
        Get
            GetProjectRetainerAvailable()
            Return m_ProjectRetainerAvailable
        End Get
    End Property
    ''' <summary>
    ''' Reading runs the query again each time; nothing is cached.
    ''' </summary>
    ReadOnly Property ProjectRetainerPaid() As Double
        Get
            GetProjectRetainerPaid()
            Return m_ProjectRetainerPaid
        End Get
    End Property
    ReadOnly Property ClientRetainerPaid() As Double
        Get
            GetClientRetainerPaid()
            Return m_ClientRetainerPaid
        End Get
    End Property
    ReadOnly Property ProjectRetainerApplied() As Double
        Get
            GetProjectRetainerApplied()
            Return m_ProjectRetainerApplied
        End Get
    End Property
    ReadOnly Property ClientRetainerApplied() As Double
        Get
            GetClientRetainerApplied()
            Return m_ClientRetainerApplied
        End Get
    End Property
    Public Property NetBalance() As Double
        Get
            Return m_NetBalance
        End Get
        Set(ByVal value As Double)
            m_NetBalance = value
        End Set
    End Property
    ''' <summary>
    ''' Picks which query RetrievePaymentDetails and RetrievePreviousPayment run, and which retainer
    ''' totals the former refreshes.
    ''' </summary>
    Public Property ViewBy() As BQENUMS.BQWS_ViewBY
        Get
            Return m_ViewBy
        End Get
        Set(ByVal value As BQENUMS.BQWS_ViewBY)
            m_ViewBy = value
        End Set
    End Property
    ''' <summary>
    ''' Setting 0 stores 1000; any other value, negatives included, is stored as given. The loads in
    ''' this class pass Session("MaximumRecords") to gf_GetDataTable, not this value.
    ''' </summary>
    Public Property MaximumRecords() As Integer
        Get
            Return m_MaxRecord
        End Get
        Set(ByVal value As Integer)
            If value = 0 Then value = 1000
            m_MaxRecord = value
        End Set
    End Property
    Public Property CurrentPage() As Integer
        Set(ByVal value As Integer)
            m_CurrentPage = value
        End Set
        Get
            Return m_CurrentPage
        End Get
    End Property
    ''' <summary>
    ''' PageSize and CurrentPage are only stored; none of the loads in this class read them.
    ''' </summary>
    Public Property PageSize() As Integer
        Set(ByVal value As Integer)
            m_PageSize = value
        End Set
        Get
            Return m_PageSize
        End Get
    End Property
    '------------------------------------------------------------------------------------
    ' Sub Name         : HidePaidInvoices
    '
    ' Objective        : Propert to hide or show invoices which are paid in full.
    '
    ' Params           : 
    '
    ' Conditions       : 
    '
    '------------------------------------------------------------------------------------
    Public Property HidePaidInvoices() As Boolean
        Get
            Return m_HidePaidInvoices
        End Get
        Set(ByVal value As Boolean)
            m_HidePaidInvoices = value
        End Set
    End Property
    Public Property SkipEmployeeControl() As Boolean
        Get
            Return m_SkipEmployeeControl
        End Get
        Set(ByVal value As Boolean)
            m_SkipEmployeeControl = value
        End Set
    End Property

    ''' <summary>
    ''' Binds the shared command to the given connection for scalar and reader queries.
    ''' DL_ProjectControl is created only when pGetSchema is True.
    ''' </summary>
    Public Sub New(ByVal Connection As OleDb.OleDbConnection, Optional pGetSchema As Boolean = False)
        m_OledbConnection = Connection
        If m_OledbCommand Is Nothing Then
            m_OledbCommand = New OleDb.OleDbCommand()
        End If
        m_OledbCommand.CommandType = CommandType.Text
        m_OledbCommand.Connection = Connection

        ' The schemas must exist before any load, since RetrievePreviousPayment calls Clear and
        ' NewRow on Dt_PrevPaymentTable without a null check.
        If DT_PaymentTable Is Nothing Then GeneratePaymentTableStructure()
        If Dt_PrevPaymentTable Is Nothing Then GeneratePreviousPaymentTableStructure()
        If pGetSchema Then
            _obj_DL_ProjCtrl = New DL_ProjectControl()
        End If


    End Sub

    Private Sub RetrieveProjectClient()
        Try
            m_OledbCommand.CommandText = GenerateQuery_GetProjectClient()
            Dim clientID As Object = m_OledbCommand.ExecuteScalar()
            ' Both Nothing (no row) and DBNull map to an empty client ID.
            If clientID Is Nothing Or IsDBNull(clientID) Then
                m_ProjectClientID = String.Empty
            Else
                m_ProjectClientID = clientID
            End If
        Catch ex As Exception

        Finally
            ' CommandText is cleared in Finally, on success or failure, so the shared command
            ' carries no stale text into the next lookup.
            If m_OledbCommand IsNot Nothing Then
                m_OledbCommand.CommandText = Nothing
            End If
        End Try
    End Sub
    Private Function RetrieveProjectClient(ByVal ProjId As String) As DataTable
        Dim dt_clientid As DataTable = New DataTable()
        Dim oledbadapater As OleDb.OleDbDataAdapter = Nothing
        Try
            m_ProjectID = ProjId
            ' Uses its own adapter on the constructor's connection, so the shared command's text
            ' is left untouched. m_ProjectID is assigned before GenerateQuery_GetProjectClient is
            ' called.
            oledbadapater = New OleDb.OleDbDataAdapter(GenerateQuery_GetProjectClient, m_OledbConnection)
            oledbadapater.Fill(dt_clientid)
        Catch ex As Exception
            Return Nothing
        End Try
        Return dt_clientid
    End Function
    Private Sub GetClientRetainerAvailable()
        ' Both fields must be refreshed before subtracting; each call sets only its own field.
        GetClientRetainerPaid()
        GetClientRetainerApplied()
        m_ClientRetainerAvailable = m_ClientRetainerPaid - m_ClientRetainerApplied
    End Sub
    Private Sub GetProjectRetainerAvailable()
        GetProjectRetainerPaid()
        GetProjectRetainerApplied()
        m_ProjectRetainerAvailable = m_ProjectRetainerPaid - m_ProjectRetainerApplied
    End Sub
    Private Sub GetClientRetainerPaid()
        Try
            m_OledbCommand.CommandText = GenerateQuery_GetClientRetainerPaid()
            Dim ClientRetainerFound As Object = m_OledbCommand.ExecuteScalar()
            If ClientRetainerFound Is Nothing Or IsDBNull(ClientRetainerFound) Then
                m_ClientRetainerPaid = 0
            Else
                ' The scalar becomes a Double by implicit conversion on assignment. A non-numeric
                ' result throws, and the empty Catch leaves the old value.
                m_ClientRetainerPaid = ClientRetainerFound
            End If

        Catch ex As Exception

        Finally
            m_OledbCommand.CommandText = Nothing
        End Try
    End Sub
    Private Sub GetClientRetainerApplied()
        Try
            m_OledbCommand.CommandText = GenerateQuery_GetClientRetainerApplied()
            Dim ClientRetainerApplied As Object = m_OledbCommand.ExecuteScalar()
            If ClientRetainerApplied Is Nothing Or IsDBNull(ClientRetainerApplied) Then
                m_ClientRetainerApplied = 0
            Else
                m_ClientRetainerApplied = ClientRetainerApplied
            End If
        Catch ex As Exception

        Finally
            m_OledbCommand.CommandText = Nothing
        End Try
    End Sub
    Private Sub GetProjectRetainerPaid()
        Try
            m_OledbCommand.CommandText = GenerateQuery_GetProjectRetainerPaid()
            Dim ProjectRetainerFound As Object = m_OledbCommand.ExecuteScalar()
            If ProjectRetainerFound Is Nothing Or IsDBNull(ProjectRetainerFound) Then
                m_ProjectRetainerPaid = 0
            Else
                m_ProjectRetainerPaid = ProjectRetainerFound
            End If
        Catch ex As Exception

        Finally
            m_OledbCommand.CommandText = Nothing
        End Try
    End Sub
    Private Sub GetProjectRetainerApplied()
        Try
            m_OledbCommand.CommandText = GenerateQuery_GetProjectRetainerApplied()
            Dim ProjectRetainerFound As Object = m_OledbCommand.ExecuteScalar()
            If ProjectRetainerFound Is Nothing Or IsDBNull(ProjectRetainerFound) Then
                m_ProjectRetainerApplied = 0
            Else
                m_ProjectRetainerApplied = ProjectRetainerFound
            End If
        Catch ex As Exception

        Finally
            m_OledbCommand.CommandText = Nothing
        End Try
    End Sub
    Private Sub GeneratePreviousPaymentTableStructure()
        Try
            Dt_PrevPaymentTable = New DataTable
            With Dt_PrevPaymentTable.Columns
                ' An empty name makes the collection assign a default name (Column1), so a spare
                ' column sits at index 0 ahead of TransactionInvNum.
                .Add("")
                .Add("TransactionInvNum", Type.GetType("System.String"))
                .Add("PayID", Type.GetType("System.Guid"))
                .Add("ClientID", Type.GetType("System.String"))
                .Add("PayDate", Type.GetType("System.DateTime"))
                .Add("PayAmt", Type.GetType("System.Double"))
                .Add("TransactionPayAmtApplied", Type.GetType("System.Double"))
                .Add("PaymentID", Type.GetType("System.Double"))
                .Add("PayRef", Type.GetType("System.String"))
                .Add("PayMethod", Type.GetType("System.String"))
                .Add("PayMemo", Type.GetType("System.String"))
                .Add("PayRetainer", Type.GetType("System.Double"))
                .Add("IsVoid", Type.GetType("System.String"))
            End With
            ' IsVoid is a string column, so the default 0 is stored as "0".
            Dt_PrevPaymentTable.Columns("IsVoid").DefaultValue = 0
        Catch ex As Exception

        End Try
    End Sub
    Private Sub GeneratePaymentTableStructure()
        DT_PaymentTable = New DataTable
        Try
            With DT_PaymentTable.Columns
                ' The three unnamed columns get default names Column1 to Column3, so ProjectID
                ' starts at index 3.
                .Add("")
                .Add("")
                .Add("")
                .Add("ProjectID", Type.GetType("System.String"))
                .Add("InvNum", Type.GetType("System.String"))
                ' InvDate is kept as text, exactly as read from the query, rather than as a
                ' DateTime.
                .Add("InvDate", Type.GetType("System.String"))
                .Add("NetBill", Type.GetType("System.Double"))
                .Add("Paid", Type.GetType("System.Double"))
                .Add("Bal", Type.GetType("System.Double"))
                .Add("Foreign", Type.GetType("System.Double"))
                .Add("RetainageAmount", Type.GetType("System.Double"))
                .Add("IsLateFeeInvoice", Type.GetType("System.Int32"))
                .Add("cInvRetainerAmtApplied", Type.GetType("System.Double"))
                .Add("cTransactionInvDiscount", Type.GetType("System.Double"))

            End With
            With DT_PaymentTable
                .Columns("ProjectID").DefaultValue = ""
                .Columns("InvNum").DefaultValue = ""
                .Columns("NetBill").DefaultValue = 0
                .Columns("Paid").DefaultValue = 0
                .Columns("Bal").DefaultValue = 0
                .Columns("Foreign").DefaultValue = 0
                .Columns("RetainageAmount").DefaultValue = 0
                .Columns("IsLateFeeInvoice").DefaultValue = 0
                .Columns("cInvRetainerAmtApplied").DefaultValue = 0
                .Columns("cTransactionInvDiscount").DefaultValue = 0
            End With
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Builds the invoice grid for the current ViewBy. It copies each query row into the fs_
    ''' arrays, skips rows with invoice number "0" and, when HidePaidInvoices is set, rows that are
    ''' paid off. Kept rows go into DT_PaymentTable and their balances add up to NetBalance.
    ''' </summary>
    Public Function RetrievePaymentDetails() As DataTable
        Dim tmpSQL As String = String.Empty
        Dim tmpVarStr As String = String.Empty
        Dim ds_GetAllInvoiceTables As DataSet = New DataSet()
        Dim Dt_VarTable As DataTable = New DataTable()
        Dim dr As DataRow, Dr_PaymentTable As DataRow, adp As OleDb.OleDbDataAdapter
        adp = Nothing
        Try
            fdbl_NetBal = 0
            Dim tot_rows As Int16 = 0
            tmpVarStr = ""
            ' A ViewBy outside these four cases leaves tmpSQL empty.
            If ViewBy = BQENUMS.BQWS_ViewBY.Client Then
                tmpSQL = GenerateQuery_InvoicesByClient()

            ElseIf ViewBy = BQENUMS.BQWS_ViewBY.Project Then
                tmpSQL = GenerateQuery_InvoicesByProject()

            ElseIf ViewBy = BQENUMS.BQWS_ViewBY.Invoice Then
                tmpSQL = GenerateQuery_InvoicesByInvoiceNo()

            ElseIf ViewBy = BQENUMS.BQWS_ViewBY.ReferenceNum Then
                tmpSQL = GenerateQuery_InvoicesByRefereneceNum()

            End If
            ' Loads through the session's "cnGlobal" connection rather than the constructor's
            ' connection.
            Dt_VarTable = gf_GetDataTable(CType(HttpContext.Current.Session("cnGlobal"), OleDb.OleDbConnection), tmpSQL, 0, 1000, HttpContext.Current.Session("MaximumRecords"), True)
            With Dt_VarTable
                ' tot_rows is Int16, so more than 32767 rows overflows and the outer Catch returns
                ' Nothing.
                If .Rows.Count > 0 Then tot_rows += Dt_VarTable.Rows.Count
            End With

            ' ReDim takes an upper bound, so each array gets tot_rows + 1 slots; with 3 rows,
            ' indexes 0 to 3 exist.
            ReDim fs_ProjectID(tot_rows)
            ReDim fs_InvNum(tot_rows)
            ReDim fs_Date(tot_rows)
            ReDim fs_BillAmt(tot_rows)
            ReDim fs_NetBillAmt(tot_rows)
            ReDim fs_Paid(tot_rows)
            ReDim fs_Bal(tot_rows)
            ReDim fs_AmtApplied(tot_rows)
            ReDim fs_Row(tot_rows)
            ReDim fs_Foreign(tot_rows)
            ReDim fs_CurMult(tot_rows)
            ReDim fs_RetainageAmount(tot_rows)
            ReDim fs_IsLateFeeInvoice(tot_rows)
            ReDim fs_InvRetainerAmountApplied(tot_rows)
            ReDim fs_Discount(tot_rows)

            fi_TotRows = 0

            If DT_PaymentTable IsNot Nothing Then
                If DT_PaymentTable.Rows.Count > 0 Then DT_PaymentTable.Rows.Clear()
            End If

            Dim i_Counter As Integer
            Dim RowCount As Integer = Dt_VarTable.Rows.Count
            ' fi_TotRows advances only for rows added to the table. A skipped row's values sit in
            ' the current slot until the next row overwrites them, so kept rows end up in slots 0
            ' to fi_TotRows - 1.
            For i_Counter = 0 To RowCount - 1
                dr = Dt_VarTable.Rows(i_Counter)
                ' Concatenating "" turns DBNull into an empty string, which is then replaced by
                ' "0" so the subtraction below has a number.
                fs_BillAmt(fi_TotRows) = dr("NetBill") & ""
                If fs_BillAmt(fi_TotRows) = "" Then
                    fs_BillAmt(fi_TotRows) = "0"
                End If
                fs_Paid(fi_TotRows) = dr("Paid") & ""
                If fs_Paid(fi_TotRows) = "" Then fs_Paid(fi_TotRows) = "0"
                ' Both strings convert to Double for the subtraction, and the result is stored
                ' back as text; for example, NetBill "150.5" and Paid "50" give Bal "100.5".
                fs_Bal(fi_TotRows) = fs_BillAmt(fi_TotRows) - fs_Paid(fi_TotRows)
                fs_InvNum(fi_TotRows) = dr("InvNum") & ""
                fs_CurMult(fi_TotRows) = dr("Multiplier") & ""
                If fs_CurMult(fi_TotRows) = "" Then fs_CurMult(fi_TotRows) = "0"
                ' Foreign is the balance times the currency multiplier, e.g. 150 * 1.25 = 187.5. A
                ' null Multiplier is taken as "0", so Foreign is 0, the
                ' column's default.
                fs_Foreign(fi_TotRows) = fs_Bal(fi_TotRows) * fs_CurMult(fi_TotRows)

                'RETAINER
                If IsDBNull(dr("IsLateFeeInvoice")) = True Then
                    fs_IsLateFeeInvoice(fi_TotRows) = 0
                Else
                    ' Stored as text and converted to Int32 when copied into the IsLateFeeInvoice
                    ' column.
                    fs_IsLateFeeInvoice(fi_TotRows) = dr("IsLateFeeInvoice") & ""
                End If
                'RETAINER
                If IsDBNull(dr("cInvRetainerAmtApplied")) = True Then
                    fs_InvRetainerAmountApplied(fi_TotRows) = 0
                Else
                    fs_InvRetainerAmountApplied(fi_TotRows) = dr("cInvRetainerAmtApplied") & ""
                End If

                If IsDBNull(dr("cTransactionInvDiscount")) = True Then
                    fs_Discount(fi_TotRows) = 0
                Else
                    fs_Discount(fi_TotRows) = dr("cTransactionInvDiscount") & ""
                End If

                'TRANSACTION INVOICE NUMBER CHANGE
                If fs_InvNum(fi_TotRows) = "0" Then Continue For

                ' A balance within 0.01 of zero counts as paid: Bal "0.004" or "-0.01" is skipped,
                ' while "0.02" is kept. When the flag is False, every row with an invoice number
                ' other than "0" is kept.
                If m_HidePaidInvoices = True Then
                    If Math.Abs(CDbl(fs_Bal(fi_TotRows))) >= 0 And Math.Abs(CDbl(fs_Bal(fi_TotRows))) <= 0.01 Then Continue For
                    If fs_InvNum(fi_TotRows) = "0" Then Continue For
                End If

                fs_ProjectID(fi_TotRows) = dr("ProjectID") & ""
                fs_Date(fi_TotRows) = dr("InvDate") & ""
                fs_NetBillAmt(fi_TotRows) = dr("NetBill") & ""
                If fs_NetBillAmt(fi_TotRows) = "" Then fs_NetBillAmt(fi_TotRows) = "0"
                fs_RetainageAmount(fi_TotRows) = dr("RetainageAmount") & ""
                If fs_RetainageAmount(fi_TotRows) = "" Then fs_RetainageAmount(fi_TotRows) = "0"
                If fs_Paid(fi_TotRows) = "" Then fs_Paid(fi_TotRows) = "0"
                fs_AmtApplied(fi_TotRows) = "0"
                fs_Row(fi_TotRows) = fi_TotRows
                ' Only kept rows add to the net balance, so hidden paid invoices never affect
                ' NetBalance.
                fdbl_NetBal += CDbl(fs_Bal(fi_TotRows))

                ' NewRow supplies the defaults set in GeneratePaymentTableStructure. The string
                ' values assigned below are converted to each column's type on assignment.
                Dr_PaymentTable = DT_PaymentTable.NewRow()
                Dr_PaymentTable("ProjectID") = fs_ProjectID(fi_TotRows)
                Dr_PaymentTable("InvNum") = fs_InvNum(fi_TotRows)
                Dr_PaymentTable("InvDate") = fs_Date(fi_TotRows)
                Dr_PaymentTable("NetBill") = fs_NetBillAmt(fi_TotRows)
                Dr_PaymentTable("Paid") = fs_Paid(fi_TotRows)
                Dr_PaymentTable("Bal") = fs_Bal(fi_TotRows)
                Dr_PaymentTable("Foreign") = fs_Foreign(fi_TotRows)
                Dr_PaymentTable("RetainageAmount") = fs_RetainageAmount(fi_TotRows)
                Dr_PaymentTable("IsLateFeeInvoice") = fs_IsLateFeeInvoice(fi_TotRows)
                Dr_PaymentTable("cInvRetainerAmtApplied") = fs_InvRetainerAmountApplied(fi_TotRows)
                Dr_PaymentTable("cTransactionInvDiscount") = fs_Discount(fi_TotRows)
                DT_PaymentTable.Rows.Add(Dr_PaymentTable)
                fi_TotRows = fi_TotRows + 1

            Next

            ' Handle zeros
            If Math.Abs(fdbl_NetBal) >= 0 And Math.Abs(fdbl_NetBal) <= 0.01 Then fdbl_NetBal = 0
            ' NetBalance is overwritten on every successful load.
            m_NetBalance = fdbl_NetBal
            Try
                ' Retainer totals are refreshed only in Project and Client views, and Client view
                ' forces the project figure to 0. Invoice and ReferenceNum views keep whatever
                ' values the fields held before.
                If m_ViewBy = BQENUMS.BQWS_ViewBY.Project Then
                    ' Reading the property runs the paid and applied queries and already stores
                    ' the difference; this assignment stores the same result again.
                    m_ClientRetainerAvailable = ClientRetainerAvailable
                    m_ProjectRetainerAvailable = ProjectRetainerAvailable
                ElseIf m_ViewBy = BQENUMS.BQWS_ViewBY.Client Then
                    m_ClientRetainerAvailable = ClientRetainerAvailable
                    m_ProjectRetainerAvailable = 0
                End If
            Catch ex1 As Exception

            End Try
            Return DT_PaymentTable
        Catch ex As Exception
            ' Any other failure during the load yields Nothing instead of the table.
            Return Nothing
        Finally
            If ds_GetAllInvoiceTables IsNot Nothing Then
                ds_GetAllInvoiceTables.Dispose()
            End If
            If adp IsNot Nothing Then
                adp.Dispose()

            End If
            dr = Nothing
            Dr_PaymentTable = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Loads payment history for the current ViewBy into Dt_PrevPaymentTable and returns that
    ''' shared instance. Invoice, and any view not listed, falls through to the invoice-number
    ''' query.
    ''' </summary>
    Public Function RetrievePreviousPayment() As DataTable
        Dim Ds_PrevPayment As DataSet, DR As DataRow
        Ds_PrevPayment = New DataSet
        Dim tmpDatatable As New DataTable
        If m_ViewBy = BQENUMS.BQWS_ViewBY.Client Then
            tmpDatatable = gf_GetDataTable(CType(HttpContext.Current.Session("cnGlobal"), OleDb.OleDbConnection), GenerateQuery_PreviousPaymentByClientID(), 0, 1000, HttpContext.Current.Session("MaximumRecords"), True)
        ElseIf m_ViewBy = BQENUMS.BQWS_ViewBY.Project Then
            tmpDatatable = gf_GetDataTable(CType(HttpContext.Current.Session("cnGlobal"), OleDb.OleDbConnection), GenerateQuery_PreviousPaymentByProjectID(), 0, 1000, HttpContext.Current.Session("MaximumRecords"), True)

        ElseIf m_ViewBy = BQENUMS.BQWS_ViewBY.ReferenceNum Then
            tmpDatatable = gf_GetDataTable(CType(HttpContext.Current.Session("cnGlobal"), OleDb.OleDbConnection), GenerateQuery_PreviousPaymentByReferenceNum(), 0, 1000, HttpContext.Current.Session("MaximumRecords"), True)
        Else
            tmpDatatable = gf_GetDataTable(CType(HttpContext.Current.Session("cnGlobal"), OleDb.OleDbConnection), GenerateQuery_PreviousPaymentByInvoiceNo(), 0, 1000, HttpContext.Current.Session("MaximumRecords"), True)
        End If
        ' Cleared before refilling. If the copy loop fails partway, the rows added so far are
        ' still returned, because the Catch is empty.
        Dt_PrevPaymentTable.Clear()


        Try
            With tmpDatatable
                Dim intRow As Integer
                For intRow = 0 To .Rows.Count - 1
                    DR = Dt_PrevPaymentTable.NewRow()
                    ' PaymentID is a 1-based sequence over the rows of this result, not a value
                    ' read from the query.
                    DR("PaymentID") = intRow + 1
                    DR("ClientID") = .Rows(intRow)("ClientID") & ""
                    ' PayID is copied as is into a Guid column, so the query value must convert to
                    ' a Guid.
                    DR("PayID") = .Rows(intRow)("PayID")
                    ' A null PayDate is left as DBNull, because "" cannot be stored in the
                    ' DateTime column.
                    If IsDBNull(.Rows(intRow)("PayDate")) = False Then DR("PayDate") = .Rows(intRow)("PayDate") & ""
                    ' Client, Invoice and ReferenceNum views show the row's PayAmt, while Project
                    ' view puts TransactionPayAmtApplied in the PayAmt column. A null amount
                    ' leaves DBNull.
                    If m_ViewBy = BQENUMS.BQWS_ViewBY.Client Or m_ViewBy = BQENUMS.BQWS_ViewBY.Invoice Or m_ViewBy = BQENUMS.BQWS_ViewBY.ReferenceNum Then
                        If IsDBNull(.Rows(intRow)("PayAmt")) = False Then DR("PayAmt") = .Rows(intRow)("PayAmt") & ""
                    Else
                        If IsDBNull(.Rows(intRow)("TransactionPayAmtApplied")) = False Then DR("PayAmt") = .Rows(intRow)("TransactionPayAmtApplied") & ""
                    End If

                    DR("PayRef") = .Rows(intRow)("PayRef") & ""
                    DR("PayMethod") = .Rows(intRow)("PayMethod") & ""
                    DR("PayMemo") = .Rows(intRow)("PayMemo") & ""
                    DR("TransactionInvNum") = .Rows(intRow)("TransactionInvNum") & ""
                    If IsDBNull(.Rows(intRow)("TransactionPayAmtApplied")) = False Then DR("TransactionPayAmtApplied") = .Rows(intRow)("TransactionPayAmtApplied") & ""
                    If IsDBNull(.Rows(intRow)("PayRetainer")) = False Then
                        DR("PayRetainer") = .Rows(intRow)("PayRetainer") & ""
                    End If
                    ' IsVoid is copied as text, with DBNull becoming "", which overrides the "0"
                    ' default.
                    DR("IsVoid") = .Rows(intRow)("IsVoid") & ""
                    Dt_PrevPaymentTable.Rows.Add(DR)
                    ' Calling AcceptChanges after each add leaves every row Unchanged, so the
                    ' table reports no pending changes.
                    Dt_PrevPaymentTable.AcceptChanges()
                Next
            End With
        Catch ex As Exception

        End Try

        Return Dt_PrevPaymentTable
    End Function
    ''' <summary>
    ''' Runs a count query to size the array, then reads the list query and keeps only the non-empty
    ''' PayRef values.
    ''' </summary>
    Public Function GetReferences() As String()
        Dim oleDbReader As System.Data.OleDb.OleDbDataReader = Nothing
        Dim Ouery As String = GenerateQuery_References()
        ' The count query reuses the list query after its first 23 characters, so this depends on
        ' GenerateQuery_References returning a select clause of exactly that length.
        Ouery = "SELECT DISTINCT COUNT(PayRef) " & Ouery.Substring(23)
        Dim TotalReferences As Object
        Dim Refrence() As String = Nothing
        Try
            m_OledbCommand.CommandText = Ouery
            TotalReferences = m_OledbCommand.ExecuteScalar()
            If TotalReferences Is Nothing Or IsDBNull(TotalReferences) Then
                TotalReferences = 0
            Else
                ' The array is sized from the count, and TotalReferences is then reused as the
                ' write index.
                ReDim Refrence(TotalReferences - 1)
            End If
            TotalReferences = 0
            m_OledbCommand.CommandText = GenerateQuery_References()
            oleDbReader = m_OledbCommand.ExecuteReader
            Dim tmpObject As Object
            Do While oleDbReader.Read
                tmpObject = oleDbReader("PayRef")
                If tmpObject <> String.Empty Then
                    Refrence(TotalReferences) = oleDbReader("PayRef")
                    TotalReferences += 1
                End If
            Loop
            ' Trims the array to the entries actually stored; for example, a count of 5 with two
            ' empty PayRef values gives 3 elements. If nothing was stored, the result is a
            ' zero-length array.
            ReDim Preserve Refrence(TotalReferences - 1)
            Return Refrence
        Catch ex As Exception
            ' Any error, including reading more entries than the count allowed for, returns
            ' Nothing.
            Return Nothing
        Finally
            If oleDbReader IsNot Nothing Then oleDbReader.Close()
            If m_OledbCommand IsNot Nothing Then m_OledbCommand.CommandText = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Follows the same pattern as GetReferences for PayMemo, except that the count query takes the
    ''' memo query after its first 24 characters.
    ''' </summary>
    Public Function GetMemo() As String()
        Dim oleDbReader As System.Data.OleDb.OleDbDataReader = Nothing
        Dim Ouery As String = GenerateQuery_Memos()
        Ouery = "SELECT DISTINCT COUNT(PayMemo) " + Ouery.Substring(24)
        Dim TotalMemo As Object
        Dim _Memo() As String = Nothing
        Try
            m_OledbCommand.CommandText = Ouery
            TotalMemo = m_OledbCommand.ExecuteScalar()
            If TotalMemo Is Nothing Or IsDBNull(TotalMemo) Then
                TotalMemo = 0
            Else
                ReDim _Memo(TotalMemo - 1)
            End If
            TotalMemo = 0
            m_OledbCommand.CommandText = GenerateQuery_Memos()
            oleDbReader = m_OledbCommand.ExecuteReader
            Dim tmpObject As Object
            Do While oleDbReader.Read
                tmpObject = oleDbReader("PayMemo")
                If tmpObject <> String.Empty Then
                    _Memo(TotalMemo) = oleDbReader("PayMemo")
                    TotalMemo += 1
                End If
            Loop
            ReDim Preserve _Memo(TotalMemo - 1)
            Return _Memo
        Catch ex As Exception
            Return Nothing
        Finally
            If oleDbReader IsNot Nothing Then oleDbReader.Close()
            If m_OledbCommand IsNot Nothing Then m_OledbCommand.CommandText = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Load errors are swallowed, and Finally assigns the function result, so the caller gets the
    ''' table or Nothing.
    ''' </summary>
    Public Function GetClients() As DataTable
        Dim dt_ClientIds As DataTable = Nothing
        Try
            dt_ClientIds = gf_GetDataTable(CType(HttpContext.Current.Session("cnGlobal"), OleDb.OleDbConnection), GenerateQuery_ClientIDs(), 0, 1000, HttpContext.Current.Session("MaximumRecords"), True)
        Catch ex As Exception

        Finally
            If dt_ClientIds IsNot Nothing Then
                GetClients = dt_ClientIds
            Else
                GetClients = Nothing
            End If
        End Try
    End Function
    ''' <summary>
    ''' gf_GetDataTable runs before the Try, so its exceptions are not caught here and reach the
    ''' caller.
    ''' </summary>
    Public Function GetProjects() As DataTable
        Dim dt_Project As DataTable = gf_GetDataTable(CType(HttpContext.Current.Session("cnGlobal"), OleDb.OleDbConnection), GenerateQuery_ProjectIds(), 0, 1000, HttpContext.Current.Session("MaximumRecords"), True)
        Try
            Return dt_Project
        Catch ex As Exception
            Return Nothing
        End Try

    End Function
    ''' <summary>
    ''' As in GetProjects, the Try wraps only the Return, so errors from the load reach the caller.
    ''' </summary>
    Public Function GetInvoiceNumbers() As DataTable
        Dim dt_InvoiceNumbers As DataTable = gf_GetDataTable(CType(HttpContext.Current.Session("cnGlobal"), OleDb.OleDbConnection), GenerateQuery_GetInvoiceNumbers(), 0, 1000, HttpContext.Current.Session("MaximumRecords"), True)
        Try
            Return dt_InvoiceNumbers
        Catch ex As Exception

        End Try
    End Function
    ''' <summary>
    ''' Same pattern: the load runs outside the Try, which guards only the Return.
    ''' </summary>
    Public Function GetReferenceNumbers() As DataTable
        Dim dt_ReferenceNumbers As DataTable = gf_GetDataTable(CType(HttpContext.Current.Session("cnGlobal"), OleDb.OleDbConnection), GenerateQuery_GetReferenceNumbers(), 0, 1000, HttpContext.Current.Session("MaximumRecords"), True)
        Try
            Return dt_ReferenceNumbers
        Catch ex As Exception

        End Try
    End Function

End Class
End Namespace
