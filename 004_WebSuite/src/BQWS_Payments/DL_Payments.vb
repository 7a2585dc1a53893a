Imports System.Data.OleDb
Imports System.Web

Namespace BQWS_Payments
    ''' <summary>
    ''' Data layer of the payment and credit memo screens: writes a payment as one Payment row plus
    ''' one TransactionTable row per invoice paid (PayID links them), retainers as TransactionTable
    ''' rows with invoice number '0', voids into PaymentArchive/TransactionArchive, and the
    ''' time/expense lines a payment pays (TransactionDisbursement).
    ''' </summary>
    Public Class DL_Payments
        Inherits DL_Payment_Variables

        Private m_Connection As OleDbConnection
        Private m_ViewBy As BQENUMS.BQWS_ViewBY
        Private m_ReturnMessage As String = String.Empty

        Public Sub New(ByVal Connection As OleDbConnection, Optional ByVal pGetSchema As Boolean = False)
            m_Connection = Connection
        End Sub

        Public Property ViewBy() As BQENUMS.BQWS_ViewBY
            Get
                Return m_ViewBy
            End Get
            Set(ByVal value As BQENUMS.BQWS_ViewBY)
                m_ViewBy = value
            End Set
        End Property

        ''' <summary>Message for the user after a delete (e.g. a retainer left below zero).</summary>
        Public ReadOnly Property ReturnMessage() As String
            Get
                Return m_ReturnMessage
            End Get
        End Property

#Region "SQL helpers"
        Private Function NewCommand(ByVal sql As String, ByVal values() As Object) As OleDbCommand
            Dim cmd As New OleDbCommand(sql, m_Connection)
            For i As Integer = 0 To values.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, If(values(i), DBNull.Value))
            Next
            Return cmd
        End Function

        Private Function Exec(ByVal sql As String, ByVal ParamArray values() As Object) As Integer
            Return NewCommand(sql, values).ExecuteNonQuery()
        End Function

        Private Function Scalar(ByVal sql As String, ByVal ParamArray values() As Object) As Double
            Dim o As Object = NewCommand(sql, values).ExecuteScalar()
            If o Is Nothing OrElse IsDBNull(o) Then Return 0
            Return CDbl(o)
        End Function

        Private Function Table(ByVal sql As String, ByVal ParamArray values() As Object) As DataTable
            Dim dt As New DataTable
            Using adp As New OleDbDataAdapter(NewCommand(sql, values))
                adp.Fill(dt)
            End Using
            Return dt
        End Function

        ''' <summary>The selected payment's ID; PreviousPayId holds it quoted for SQL text.</summary>
        Private ReadOnly Property PrevPayGuid() As Guid
            Get
                Return New Guid(m_PrevPayID.Trim("'"c, "{"c, "}"c, " "c))
            End Get
        End Property

        ''' <summary>Runs a write; False (with ReturnMessage) when it fails.</summary>
        Private Function Attempt(ByVal work As Action) As Boolean
            Try
                work()
                Return True
            Catch ex As Exception
                m_ReturnMessage = ex.Message
                Return False
            End Try
        End Function

        Private Function ProjectClient(ByVal projectID As String) As String
            Dim o As Object = NewCommand("SELECT ClientID FROM Project WHERE ProjectID = ?", New Object() {projectID}).ExecuteScalar()
            Return If(o Is Nothing OrElse IsDBNull(o), String.Empty, CStr(o))
        End Function

        Private Function ProjectRetainerAvailable(ByVal projectID As String) As Double
            Return Scalar("SELECT SUM(TransactionPayAmtApplied) FROM TransactionTable WHERE TransactionInvNum = '0' AND ProjectID = ?", projectID) -
                   Scalar("SELECT SUM(PRA) FROM TransactionTable WHERE ProjectID = ?", projectID)
        End Function

        Private Function ClientRetainerAvailable(ByVal clientID As String) As Double
            Return Scalar("SELECT SUM(TransactionPayAmtApplied) FROM TransactionTable WHERE TransactionInvNum = '0' AND ProjectID = '{CLIENT RETAINER}' AND ClientID = ?", clientID) -
                   Scalar("SELECT SUM(CRA) FROM TransactionTable WHERE ClientID = ?", clientID)
        End Function
#End Region

#Region "Payments"
        ''' <summary>
        ''' Records the amount applied to one invoice (InvoiceNo of ProjectID) under PayID. Paid with
        ''' the retainer, the amount is taken from the project's retainer first, then the client's.
        ''' </summary>
        Public Function Save() As Boolean
            Return Attempt(Sub()
                    If m_ClientID = String.Empty Then m_ClientID = ProjectClient(m_ProjectID)
                    m_CurrentPRA = 0
                    m_CurrentCRA = 0
                    If m_payMethod = BQENUMS.BQWS_PayMethods.USE_RETAINER Then
                        m_CurrentPRA = Math.Max(0, Math.Min(m_PayAmtApplied, ProjectRetainerAvailable(m_ProjectID)))
                        m_CurrentCRA = m_PayAmtApplied - m_CurrentPRA
                    End If
                    Exec("INSERT INTO TransactionTable (TransactionID, PayID, ProjectID, ClientID, TransactionInvNum, TransactionPayAmtApplied, RetainagePayAmt, PRA, CRA, TransactionDate, InvoiceDate, IsLateFeeInvoice, ReferenceNum, IsDraft, EmployeeID, LastUpdated) VALUES (?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, 0, ?, ?)",
                         Guid.NewGuid(), m_PayID, m_ProjectID, m_ClientID, m_InvoiceNo, m_PayAmtApplied, m_RetainagePayAmt, m_CurrentPRA, m_CurrentCRA, m_PayDate, m_payInvDate, m_IsLateFeeInvoice, m_ReferenceNum, m_PayModifiedBy, Now)
                    End Sub)
        End Function

        Private Sub InsertPayment(ByVal pAmount As Double, ByVal pRetainer As Double)
            Exec("INSERT INTO Payment (PayID, ClientID, ProjectID, PayAmt, PayRetainer, PayDate, PayMethod, PayRef, PayMemo, PayEnteredBy, PayModifiedBy, PayLastModifiedOn, LastUpdated) VALUES (?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?)",
                 m_PayID, m_ClientID, m_ProjectID, pAmount, pRetainer, m_PayDate, CStr(m_payMethod), m_PayRef, m_PayMemo, m_PayModifiedBy, m_PayModifiedBy, Now, Now)
        End Sub

        ''' <summary>Writes the Payment row of PayID for the total applied (TotalPaid).</summary>
        Public Function UpdatePaymentTable() As Boolean
            Return Attempt(Sub() InsertPayment(m_TotalPaid, 0))
        End Function

        ''' <summary>
        ''' Records PayAmtApplied as a retainer of ProjectID (of the client when no project is given).
        ''' pNewPayment True: a payment of its own; False: the unused part of the payment just saved.
        ''' </summary>
        Public Function SaveRetainerTransactionTable(ByVal pNewPayment As Boolean) As Boolean
            Return Attempt(Sub()
                    If m_ClientID = String.Empty Then m_ClientID = ProjectClient(m_ProjectID)
                    If pNewPayment Then
                        m_PayID = Guid.NewGuid()
                        InsertPayment(m_PayAmtApplied, m_PayAmtApplied)
                    Else
                        Exec("UPDATE Payment SET PayAmt = PayAmt + ?, PayRetainer = ? WHERE PayID = ?", m_PayAmtApplied, m_PayAmtApplied, m_PayID)
                    End If
                    Exec("INSERT INTO TransactionTable (TransactionID, PayID, ProjectID, ClientID, TransactionInvNum, TransactionPayAmtApplied, TransactionDate, InvoiceDate, ReferenceNum, TransactionMemo, IsDraft, EmployeeID, LastUpdated) VALUES (?, ?, ?, ?, '0', ?, ?, ?, ?, ?, 0, ?, ?)",
                         Guid.NewGuid(), m_PayID, If(m_ProjectID = String.Empty, "{CLIENT RETAINER}", m_ProjectID), m_ClientID, m_PayAmtApplied, m_PayDate, m_PayDate, m_PayRef, m_PayMemo, m_PayModifiedBy, Now)
                    End Sub)
        End Function

        ''' <summary>
        ''' True when the retainer of ProjectID and its client covers PayAmtApplied; otherwise
        ''' PayAmtApplied is cut to what is available and False is returned.
        ''' </summary>
        Public Function CheckRetainer() As Boolean
            If m_ClientID = String.Empty Then m_ClientID = ProjectClient(m_ProjectID)
            Dim available As Double = ClientRetainerAvailable(m_ClientID)
            If m_ProjectID <> String.Empty Then available += ProjectRetainerAvailable(m_ProjectID)
            If Math.Round(m_PayAmtApplied, 4) <= Math.Round(available, 4) Then Return True
            m_PayAmtApplied = Math.Max(0, available)
            Return False
        End Function

        ''' <summary>The retainer taken in with the selected payment (PreviousPayId).</summary>
        Public Function GetRetainerPaymentApplied() As Double
            Return Scalar("SELECT SUM(TransactionPayAmtApplied) FROM TransactionTable WHERE TransactionInvNum = '0' AND PayID = ?", PrevPayGuid)
        End Function

        ''' <summary>Keeps the selected payment and its transactions in PaymentArchive/TransactionArchive (a void).</summary>
        Public Sub CopyPayment()
            Exec("INSERT INTO PaymentArchive SELECT * FROM Payment WHERE PayID = ?", PrevPayGuid)
            Exec("INSERT INTO TransactionArchive SELECT * FROM TransactionTable WHERE PayID = ?", PrevPayGuid)
        End Sub

        ''' <summary>
        ''' Takes the selected payment off the books (pStatus "Void" or "Deleted"). pIsVoid "1" names a
        ''' payment already voided: it is removed from the archive instead.
        ''' </summary>
        Public Sub DeleteP(ByVal pStatus As String, ByVal pIsVoid As String)
            m_ReturnMessage = String.Empty
            If pIsVoid = "1" Then
                Exec("DELETE FROM TransactionArchive WHERE PayID = ?", PrevPayGuid)
                Exec("DELETE FROM PaymentArchive WHERE PayID = ?", PrevPayGuid)
                Return
            End If
            Dim projects As DataTable = Table("SELECT DISTINCT ProjectID, ClientID FROM TransactionTable WHERE PayID = ? AND TransactionInvNum = '0'", PrevPayGuid)
            Exec("DELETE FROM TransactionTable WHERE PayID = ?", PrevPayGuid)
            Exec("DELETE FROM Payment WHERE PayID = ?", PrevPayGuid)
            For Each r As DataRow In projects.Rows
                Dim left As Double = If(CStr(r("ProjectID")) = "{CLIENT RETAINER}", ClientRetainerAvailable(r("ClientID") & ""), ProjectRetainerAvailable(CStr(r("ProjectID"))))
                If left < 0 Then
                    m_ReturnMessage = "The retainer of " & CStr(r("ProjectID")) & " is now " & Format(left, "0.00") & ": more retainer has been applied than received."
                End If
            Next
        End Sub
#End Region

#Region "Time and expense lines (disbursements)"
        Private Const LinesSql As String =
            "SELECT TimeEntry.TEID AS ID, TimeEntry.TEDate AS LineDate, TimeEntry.ProjectID, TimeEntry.EmployeeID, TimeEntry.ActivityID AS ActExpID, TimeEntry.TEDescription AS Description, TimeEntry.TEHours * TimeEntry.TEBillRate AS Amount, '1' AS LineType, TransactionTable.TransactionInvNum " &
            "FROM TimeEntry INNER JOIN TransactionTable ON TimeEntry.TransactionID = TransactionTable.TransactionID WHERE TransactionTable.TransactionInvNum = ? AND TransactionTable.ProjectID = ? " &
            "UNION ALL SELECT ExpenseLog.ELID, ExpenseLog.ELDate, ExpenseLog.ProjectID, ExpenseLog.EmployeeID, ExpenseLog.ExpID, ExpenseLog.ELDescription, ExpenseLog.ELChgAmt, '0', TransactionTable.TransactionInvNum " &
            "FROM ExpenseLog INNER JOIN TransactionTable ON ExpenseLog.TransactionID = TransactionTable.TransactionID WHERE TransactionTable.TransactionInvNum = ? AND TransactionTable.ProjectID = ?"

        ''' <summary>Replaces pDetails' lines of invoice pInvNum (project pProjectID) with the invoice's time and expense lines and what was paid on each.</summary>
        Public Function GetTEandELDetails(ByVal pDetails As DataTable, ByVal pInvNum As String, ByVal pProjectID As String) As DataTable
            RevertPaymentDisbursements(pDetails, pInvNum)
            For Each r As DataRow In Table(LinesSql, pInvNum, pProjectID, pInvNum, pProjectID).Rows
                Dim paid As Double = Scalar("SELECT SUM(AmountApplied) FROM TransactionDisbursement WHERE LineID = ?", r("ID"))
                Dim amount As Double = If(IsDBNull(r("Amount")), 0, CDbl(r("Amount")))
                pDetails.Rows.Add(r("LineDate"), r("ProjectID"), r("EmployeeID"), r("ActExpID"), r("Description"), amount, paid, amount - paid, 0, 0, r("LineType"), pInvNum, r("ID"), paid)
            Next
            Return pDetails
        End Function

        ''' <summary>Puts the unpaid service and expense totals of invoice pInvNum where the disbursement screen reads them.</summary>
        Public Function UpdatePaidColumn(ByVal pDetails As DataTable, ByVal pPaid As Double, ByVal pAmount As Double, ByVal pPrevious As DataTable, ByVal pIsPrevious As Boolean,
                                         ByVal pBalance As Double, ByVal pAmountApplied As Double, ByVal pInvNum As String, ByVal pProjectID As String) As DataTable
            Dim service As Double = 0, expense As Double = 0
            For Each r As DataRow In pDetails.Select("[Inv #] = '" & pInvNum.Replace("'", "''") & "' AND ProjectID = '" & pProjectID.Replace("'", "''") & "'")
                If CStr(r("Type")) = "1" Then service += CDbl(r("Balance")) Else expense += CDbl(r("Balance"))
            Next
            HttpContext.Current.Session("ServiceBalance") = service
            HttpContext.Current.Session("ExpenseBalance") = expense
            Return pDetails
        End Function

        ''' <summary>Drops pDetails' lines of invoice pInvNum (its amount or selection changed).</summary>
        Public Sub RevertPaymentDisbursements(ByVal pDetails As DataTable, ByVal pInvNum As String)
            For Each r As DataRow In pDetails.Select("[Inv #] = '" & (pInvNum & "").Replace("'", "''") & "'")
                pDetails.Rows.Remove(r)
            Next
        End Sub

        ''' <summary>Records the amounts applied to lines (AmountApplied) under payment pPayID, then empties pDetails.</summary>
        Public Sub SaveTEAndELDisbursements(ByVal pDetails As DataTable, ByVal pPayID As String)
            For Each r As DataRow In pDetails.Rows
                If Not IsDBNull(r("AmountApplied")) AndAlso CDbl(r("AmountApplied")) <> 0 Then
                    Exec("INSERT INTO TransactionDisbursement (DisbursementID, PayID, LineID, LineType, ProjectID, TransactionInvNum, AmountApplied, LastUpdated) VALUES (?, ?, ?, ?, ?, ?, ?, ?)",
                         Guid.NewGuid(), New Guid(pPayID), r("ID"), r("Type"), r("ProjectID"), r("Inv #"), CDbl(r("AmountApplied")), Now)
                End If
            Next
            pDetails.Rows.Clear()
        End Sub

        Public Sub DeletePaymentDisbursement(ByVal pPayID As String)
            Exec("DELETE FROM TransactionDisbursement WHERE PayID = ?", New Guid(pPayID.Trim("'"c, "{"c, "}"c, " "c)))
        End Sub

        ''' <summary>The lines of invoice pInvNum (in the payment screen's details layout) with what the selected payment (PreviousPayId) applied to each.</summary>
        Public Function GetTEandELDetailsOFPaidInvoice(ByVal pInvNum As String, ByVal pProjectID As String, ByVal pPaid As Double, ByVal pAmount As Double) As DataTable
            Dim dt As DataTable = GetTEandELDetails(Payment.fdt_PayDetails.Clone(), pInvNum, pProjectID)
            For Each r As DataRow In dt.Rows
                r("AmountApplied") = Scalar("SELECT SUM(AmountApplied) FROM TransactionDisbursement WHERE LineID = ? AND PayID = ?", r("ID"), PrevPayGuid)
            Next
            Return dt
        End Function
#End Region
    End Class
End Namespace
