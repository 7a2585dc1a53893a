' Builds SQL SELECT text for payment and invoice screens from filter values held in protected
' fields and set through the public properties; a subclass sets those values, calls one of the
' protected GenerateQuery methods and runs the returned string itself. Every literal value passes
' through SqlText, and the configurable reference column name passes through SqlName. The invoice
' generators share one pattern: a filter clause is built into m_filter, the draft exclusion is
' appended, and a grouped query over TransactionTable joined to Payment and Project is assembled.
' GenerateQuery_InvoicesByRefereneceNum also runs a scalar lookup on the session connection before
' building its text. m_Query and m_filter are rewritten on every call.
Option Explicit On
Option Strict On
Imports BQWS_Common
Imports WebSuite.BQENUMS
Imports WebSuite.BQFoundation
Imports WebSuite.BQUtilities
Imports System.Text
Imports System.Web

Namespace BQENUMS

    ''' <summary>
    ''' Holds filter state between property assignments and a later GenerateQuery call, so each
    ''' property a generator reads must be set before that generator is called.
    ''' </summary>
    Public MustInherit Class BL_Payments_Queries
        ''' <summary>
        ''' Replaced with a new builder at the start of each generator that uses it, so its content
        ''' is only the text of the last query built.
        ''' </summary>
        Protected m_Query As StringBuilder
        ''' <summary>
        ''' The string fields start as empty text, and the previous-payment generators treat empty
        ''' text as "add no WHERE clause", which returns rows for every client, invoice or project.
        ''' </summary>
        Protected m_ClientID As String = String.Empty
        Protected m_EmployeeID As String = String.Empty
        Protected m_ProjectID As String = String.Empty
        Protected m_InvoiceNo As String = String.Empty
        Protected m_ReferenceNum As String = String.Empty
        Protected m_ReferenceField As String = String.Empty
        ''' <summary>
        ''' Working clause rebuilt by the invoice generators before it is used, so no value carries
        ''' over from one call into the next.
        ''' </summary>
        Protected m_filter As String = String.Empty
        Protected m_DataProvider As BQWS_DataBaseType
        ''' <summary>
        ''' When True, GenerateQuery_ProjectIds limits projects to ClientID, and this takes priority
        ''' over RetrieveEmployeeProjectsOnly.
        ''' </summary>
        Protected m_RetrieveClientProjects As Boolean = False
        ''' <summary>
        ''' Defaults to True, so client and project lists are limited to Active or NULL status
        ''' unless a caller turns this off.
        ''' </summary>
        Protected m_ShowActiveOnly As Boolean = True
        ''' <summary>
        ''' When True, the previous-payment generators add a UNION over the archive tables and mark
        ''' those rows with IsVoid '1'.
        ''' </summary>
        Protected m_ShowVoidPayments As Boolean = False
        Protected m_ViewBy As BQWS_ViewBY
        Protected m_ProjectClientID As String = String.Empty
        Protected m_RetrieveEmployeeProjectsOnly As Boolean = False
        ''' <summary>
        ''' Defaults to True and has no public property, so the EmployeeControl restriction is only
        ''' added when a subclass sets it to False.
        ''' </summary>
        Protected m_SkipEmployeeControl As Boolean = True
        ''' <summary>
        ''' Protected together with MustInherit, so only subclasses create instances and reach the
        ''' protected generators.
        ''' </summary>
        Protected Sub New()

        End Sub
#Region "    Properties     "

        Property ClientID() As String
            Get
                Return m_ClientID

            End Get
            Set(ByVal Value As String)
                m_ClientID = Value
            End Set
        End Property
        Property ProjectID() As String
            Get
                Return m_ProjectID

            End Get
            Set(ByVal Value As String)
                m_ProjectID = Value
            End Set
        End Property
        Property EmployeeID() As String
            Get
                Return m_EmployeeID

            End Get
            Set(ByVal Value As String)
                m_EmployeeID = Value
            End Set
        End Property
        Property InvoiceNo() As String
            Get
                Return m_InvoiceNo

            End Get
            Set(ByVal Value As String)
                m_InvoiceNo = Value
            End Set
        End Property
        Property ReferenceNum() As String
            Get
                Return m_ReferenceNum

            End Get
            Set(ByVal Value As String)
                m_ReferenceNum = Value
            End Set
        End Property
        ''' <summary>
        ''' Stores a column name in m_ReferenceField; when it is non-empty, the reference-number
        ''' generators match and read that column of TransactionTable instead of ReferenceNum.
        ''' </summary>
        Property ReferenceMethod() As String
            Get
                Return m_ReferenceField

            End Get
            Set(ByVal Value As String)
                m_ReferenceField = Value
            End Set
        End Property
        Property DatabaseType() As BQWS_DataBaseType
            Get
                Return m_DataProvider

            End Get
            Set(ByVal Value As BQWS_DataBaseType)
                m_DataProvider = Value
            End Set
        End Property
        Property RetrieveClientProjects() As Boolean
            Get
                Return m_RetrieveClientProjects
            End Get
            Set(ByVal Value As Boolean)
                m_RetrieveClientProjects = Value
            End Set
        End Property
        Property RetrieveEmployeeProjectsOnly() As Boolean
            Get
                Return m_RetrieveEmployeeProjectsOnly
            End Get
            Set(ByVal Value As Boolean)
                m_RetrieveEmployeeProjectsOnly = Value
            End Set
        End Property
        Property ShowActiveOnly() As Boolean
            Get
                Return m_ShowActiveOnly
            End Get
            Set(ByVal Value As Boolean)
                m_ShowActiveOnly = Value
            End Set
        End Property
        Property ShowVoidPayments() As Boolean
            Get
                Return m_ShowVoidPayments
            End Get
            Set(ByVal Value As Boolean)
                m_ShowVoidPayments = Value
            End Set
        End Property
#End Region

#Region "  GENERATE QUERY "
        ''for Invoice Payment View 

        ''' <summary>
        ''' doubles single quotes so that a value can stand inside a SQL string literal
        ''' </summary>
        Private Shared Function SqlText(ByVal value As String) As String
            ' Nothing is returned unchanged; Visual Basic concatenation treats Nothing as empty
            ' text, so a missing value yields an empty literal ''.
            If value Is Nothing Then
                Return value
            End If
            ' Each single quote becomes two, so the value cannot close the surrounding literal;
            ' for example a'b is written as 'a''b'.
            Return value.Replace("'", "''")
        End Function

        ''' <summary>
        ''' wraps a column name in brackets so that it can only stand for a single column
        ''' </summary>
        Private Shared Function SqlName(ByVal name As String) As String
            ' Doubling the closing bracket keeps the whole text inside one bracketed name; for
            ' example Ref]X becomes [Ref]]X]. The name must not be Nothing, because Replace is
            ' called on it.
            Return "[" & name.Replace("]", "]]") & "]"
        End Function

        ''' <summary>
        ''' generates the query to get the project clientid 
        ''' </summary>
        Protected Function GenerateQuery_GetProjectClient() As String

            m_Query = New StringBuilder()

            ' Returns at most the ClientId of the project whose ID equals ProjectID; no row comes
            ' back when the project does not exist.
            m_Query.Append("SELECT Project.ClientId FROM Project ")

            m_Query.Append("WHERE Project.ProjectID='")
            m_Query.Append(SqlText(m_ProjectID))
            m_Query.Append("'")
            Return m_Query.ToString()
        End Function

        ''' <summary>
        ''' generates the query to get the invoices by client
        ''' </summary>
        Protected Function GenerateQuery_InvoicesByClient() As String

            'Set up Profile Filters 
            If m_ProjectID.Trim <> "" Then
                ' ProjectID wins over ClientID when both are set. ProjectID and ClientID must not
                ' be Nothing, because Trim is called on them.
                m_filter = " (Project.ProjectID = '" & SqlText(m_ProjectID.Trim) & "')"
            ElseIf String.Concat(m_ClientID.Trim(), "") <> "" Then
                m_filter = " (Project.ClientID = '" & SqlText(m_ClientID.Trim) & "')"
            Else
                ' With neither a project nor a client, the always-false condition makes the query
                ' return no invoices instead of all of them.
                m_filter = "1=2"
            End If

            If m_filter <> "" Then
                ' Drafts are excluded by keeping rows whose isDraft is NULL or 0, so a NULL flag
                ' counts as not a draft.
                m_filter = m_filter & " And (TransactionTable.isDraft IS NULL Or TransactionTable.isDraft=0)"
            Else
                m_filter = " (TransactionTable.isDraft IS NULL Or TransactionTable.isDraft=0)"
            End If

            m_Query = New StringBuilder()

            ' One output row per invoice number and project, because of the GROUP BY below; for
            ' example two rows of invoice 100 on one project, billed 50 and 30, give NetBill 80,
            ' and MIN(InvoiceDate) gives the earliest date in the group.
            m_Query.Append("SELECT MAX(TransactionTable.ProjectID) AS ProjectID, TransactionTable.TransactionInvNum AS ")
            m_Query.Append("InvNum, MAX(TransactionTable.CurrentMultiplier) AS Multiplier,  MIN(TransactionTable.InvoiceDate) AS InvDate, ")
            m_Query.Append("SUM(TransactionTable.TransactionInvBillAmt) AS NetBill, ")
            m_Query.Append("SUM(TransactionTable.TransactionPayAmtApplied) AS Paid, ")
            m_Query.Append("SUM(TransactionTable.RetainageAmount) AS RetainageAmount, ")
            m_Query.Append("MIN(TransactionTable.IsLateFeeInvoice) AS IsLateFeeInvoice, ")
            m_Query.Append("SUM(TransactionTable.InvRetainerAmtApplied) AS cInvRetainerAmtApplied,")
            m_Query.Append("SUM(TransactionTable.TransactionInvDiscount) AS cTransactionInvDiscount ")
            ' The LEFT JOIN keeps transaction rows that have no payment, while the INNER JOIN
            ' drops rows whose ProjectID has no Project row.
            m_Query.Append("FROM (TransactionTable LEFT JOIN Payment ON TransactionTable.PayID = Payment.PayID) ")
            m_Query.Append("INNER JOIN Project ON TransactionTable.ProjectID = Project.ProjectID ")
            ' Rows with invoice number '0' are left out here; the retainer queries below select
            ' exactly those rows.
            m_Query.Append("WHERE ((TransactionTable.TransactionInvNum<>'0' AND " + m_filter + ")) ")
            If m_SkipEmployeeControl = False Then
                ' Keeps only projects listed for the employee in EmployeeControl with ControlType
                ' 1, so an empty EmployeeID matches only rows stored with an empty employee.
                m_Query.Append("AND Project.ProjectID IN (SELECT ControlID FROM EmployeeControl WHERE ControlType = 1 and EmployeeID = '" + SqlText(m_EmployeeID) + "') ")
            End If
            ' Grouping by invoice and project splits an invoice that spans several projects into
            ' one row per project.
            m_Query.Append("GROUP BY TransactionTable.TransactionInvNum,TransactionTable.ProjectID ")
            m_Query.Append("ORDER BY TransactionTable.TransactionInvNum")

            Return m_Query.ToString()

        End Function

        ''' <summary>
        ''' generates the query to get the invoices by Reference Number
        ''' </summary>
        Protected Function GenerateQuery_InvoicesByRefereneceNum() As String

            'Get Invoice by Reference Number
            If Not IsNothing(m_ReferenceField) AndAlso m_ReferenceField <> "" Then
                ' Runs a query at build time on the OleDb connection stored in the session under
                ' "cnGlobal", so this generator needs a current HTTP context with that session
                ' value. The highest invoice number whose chosen reference column equals
                ' ReferenceNum is taken.
                m_filter = gf_ExecuteQueryScalar("SELECT  MAX(TransactionTable.TransactionInvNum) FROM TransactionTable WHERE (TransactionTable." + SqlName(m_ReferenceField) + " = '" & SqlText(m_ReferenceNum) & "')", CType(HttpContext.Current.Session("cnGlobal"), OleDb.OleDbConnection))
            Else
                ' An empty or Nothing ReferenceMethod falls back to the ReferenceNum column.
                m_filter = gf_ExecuteQueryScalar("SELECT  MAX(TransactionTable.TransactionInvNum) FROM TransactionTable WHERE (TransactionTable.ReferenceNum = '" & SqlText(m_ReferenceNum) & "')", CType(HttpContext.Current.Session("cnGlobal"), OleDb.OleDbConnection))
            End If
            ' The looked-up invoice number becomes the filter, so the query below returns only
            ' rows of that one invoice, passed through SqlText like any other literal.
            m_filter = " (TransactionTable.TransactionInvNum = '" & SqlText(m_filter) & "')"

            'Set up Profile Filters 
            If m_filter <> "" Then
                m_filter = m_filter & " And (TransactionTable.isDraft IS NULL Or TransactionTable.isDraft=0)"
            Else
                m_filter = " (TransactionTable.isDraft IS NULL Or TransactionTable.isDraft=0)"
            End If

            m_Query = New StringBuilder()

            m_Query.Append("SELECT MAX(TransactionTable.ProjectID) AS ProjectID, TransactionTable.TransactionInvNum AS ")
            m_Query.Append("InvNum, MAX(TransactionTable.CurrentMultiplier) AS Multiplier,  MIN(TransactionTable.InvoiceDate) AS InvDate, ")
            m_Query.Append("SUM(TransactionTable.TransactionInvBillAmt) AS NetBill, ")
            m_Query.Append("SUM(TransactionTable.TransactionPayAmtApplied) AS Paid, ")
            m_Query.Append("SUM(TransactionTable.RetainageAmount) AS RetainageAmount, ")
            m_Query.Append("MIN(TransactionTable.IsLateFeeInvoice) AS IsLateFeeInvoice, ")
            m_Query.Append("SUM(TransactionTable.InvRetainerAmtApplied) AS cInvRetainerAmtApplied,")
            m_Query.Append("SUM(TransactionTable.TransactionInvDiscount) AS cTransactionInvDiscount ")
            m_Query.Append("FROM (TransactionTable LEFT JOIN Payment ON TransactionTable.PayID = Payment.PayID) ")
            m_Query.Append("INNER JOIN Project ON TransactionTable.ProjectID = Project.ProjectID ")
            ' Unlike the client and project versions, this WHERE has no TransactionInvNum<>'0'
            ' test; the invoice number from the lookup alone decides the rows.
            m_Query.Append("WHERE ((" + m_filter + ")) ")
            If m_SkipEmployeeControl = False Then
                m_Query.Append("AND Project.ProjectID IN (SELECT ControlID FROM EmployeeControl WHERE ControlType = 1 and EmployeeID = '" + SqlText(m_EmployeeID) + "') ")
            End If
            m_Query.Append("GROUP BY TransactionTable.TransactionInvNum,TransactionTable.ProjectID ")
            m_Query.Append("ORDER BY TransactionTable.TransactionInvNum")

            Return m_Query.ToString()

        End Function

        ''' <summary>
        ''' generates the query to get the invoices by project id 
        ''' </summary>
        Protected Function GenerateQuery_InvoicesByProject() As String

            'Set up Profile Filters
            m_filter = " (Project.ProjectID = '" & SqlText(m_ProjectID.Trim) & "')"

            ' The project clause built just above is non-empty text at this point, so the draft
            ' exclusion is joined to it with And.
            If m_filter <> "" Then
                m_filter = m_filter & " And (TransactionTable.isDraft IS NULL Or TransactionTable.isDraft=0)"
            Else
                m_filter = " (TransactionTable.isDraft IS NULL Or TransactionTable.isDraft=0)"
            End If

            m_Query = New StringBuilder()

            m_Query.Append("SELECT MAX(TransactionTable.ProjectID) AS ProjectID, TransactionTable.TransactionInvNum AS ")
            m_Query.Append("InvNum, MAX(TransactionTable.CurrentMultiplier) AS Multiplier,  MIN(TransactionTable.InvoiceDate) AS InvDate, ")
            m_Query.Append("SUM(TransactionTable.TransactionInvBillAmt) AS NetBill, ")
            m_Query.Append("SUM(TransactionTable.TransactionPayAmtApplied) AS Paid, ")
            m_Query.Append("SUM(TransactionTable.RetainageAmount) AS RetainageAmount, ")
            m_Query.Append("MIN(TransactionTable.IsLateFeeInvoice) AS IsLateFeeInvoice, ")
            m_Query.Append("SUM(TransactionTable.InvRetainerAmtApplied) AS cInvRetainerAmtApplied,")
            m_Query.Append("SUM(TransactionTable.TransactionInvDiscount) AS cTransactionInvDiscount ")
            m_Query.Append("FROM (TransactionTable LEFT JOIN Payment ON TransactionTable.PayID = Payment.PayID) ")
            m_Query.Append("INNER JOIN Project ON TransactionTable.ProjectID = Project.ProjectID ")
            ' ProjectID is trimmed above before comparison, so leading or trailing spaces in the
            ' property do not stop a match.
            m_Query.Append("WHERE ((TransactionTable.TransactionInvNum<>'0' AND " + m_filter + ")) ")
            If m_SkipEmployeeControl = False Then
                m_Query.Append("AND Project.ProjectID IN (SELECT ControlID FROM EmployeeControl WHERE ControlType = 1 and EmployeeID = '" + SqlText(m_EmployeeID) + "') ")
            End If
            m_Query.Append("GROUP BY TransactionTable.TransactionInvNum,TransactionTable.ProjectID ")
            m_Query.Append("ORDER BY TransactionTable.TransactionInvNum")

            Return m_Query.ToString()

        End Function

        ''' <summary>
        ''' generates the query to get the invoices by invoice no
        ''' </summary>
        Protected Function GenerateQuery_InvoicesByInvoiceNo() As String


            'Set up Profile Filters
            m_filter = " (TransactionTable.TransactionInvNum = '" & SqlText(m_InvoiceNo) & "')"

            ' The invoice clause built above is non-empty text, so the draft exclusion is appended
            ' to it; an empty InvoiceNo still filters, matching only an empty invoice number.
            If m_filter <> "" Then
                m_filter = m_filter & " And (TransactionTable.isDraft IS NULL Or TransactionTable.isDraft=0)"
            Else
                m_filter = " (TransactionTable.isDraft IS NULL Or TransactionTable.isDraft=0)"
            End If

            m_Query = New StringBuilder()

            m_Query.Append("SELECT MAX(TransactionTable.ProjectID) AS ProjectID, TransactionTable.TransactionInvNum AS ")
            m_Query.Append("InvNum, MAX(TransactionTable.CurrentMultiplier) AS Multiplier,  MIN(TransactionTable.InvoiceDate) AS InvDate, ")
            m_Query.Append("SUM(TransactionTable.TransactionInvBillAmt) AS NetBill, ")
            m_Query.Append("SUM(TransactionTable.TransactionPayAmtApplied) AS Paid, ")
            m_Query.Append("SUM(TransactionTable.RetainageAmount) AS RetainageAmount, ")
            m_Query.Append("MIN(TransactionTable.IsLateFeeInvoice) AS IsLateFeeInvoice, ")
            m_Query.Append("SUM(TransactionTable.InvRetainerAmtApplied) AS cInvRetainerAmtApplied,")
            m_Query.Append("SUM(TransactionTable.TransactionInvDiscount) AS cTransactionInvDiscount ")
            m_Query.Append("FROM (TransactionTable LEFT JOIN Payment ON TransactionTable.PayID = Payment.PayID) ")
            m_Query.Append("INNER JOIN Project ON TransactionTable.ProjectID = Project.ProjectID ")
            ' No TransactionInvNum<>'0' test here; with InvoiceNo '0', the retainer rows would be
            ' returned.
            m_Query.Append("WHERE ((" + m_filter + ")) ")
            If m_SkipEmployeeControl = False Then
                m_Query.Append("AND Project.ProjectID IN (SELECT ControlID FROM EmployeeControl WHERE ControlType = 1 and EmployeeID = '" + SqlText(m_EmployeeID) + "') ")
            End If
            m_Query.Append("GROUP BY TransactionTable.TransactionInvNum,TransactionTable.ProjectID ")
            m_Query.Append("ORDER BY TransactionTable.TransactionInvNum")

            Return m_Query.ToString()

        End Function

        ''' <summary>
        ''' generates the query to get the previous payment based on client id.
        ''' </summary>
        Protected Function GenerateQuery_PreviousPaymentByClientID() As String

            m_Query = New StringBuilder()

            m_Query.Append("SELECT TransactionTable.TransactionInvNum, Payment.ClientID, Payment.PayDate,")
            m_Query.Append(" Payment.PayAmt, Payment.PayMethod, Payment.PayRef, Payment.PayMemo, Payment.PayRetainer,")
            ' The constant IsVoid column marks live payments '0' and archived ones '1', so a
            ' caller can tell the two halves of the UNION apart.
            m_Query.Append(" TransactionTable.ProjectID, Payment.PayID, TransactionTable.TransactionPayAmtApplied,'0' AS IsVoid")
            m_Query.Append(" FROM Payment INNER JOIN TransactionTable ON Payment.PayID = TransactionTable.PayID")

            ' With an empty ClientID no WHERE is added and every payment is returned.
            If m_ClientID <> "" Then
                m_Query.Append(" WHERE Payment.ClientID = '" & SqlText(m_ClientID) & "'")
            End If

            ' The archive half repeats the same filter against PaymentArchive and
            ' TransactionArchive; UNION also removes rows that are exact duplicates.
            If m_ShowVoidPayments = True Then
                m_Query.Append(" UNION SELECT TransactionArchive.TransactionInvNum, PaymentArchive.ClientID, PaymentArchive.PayDate,")
                m_Query.Append(" PaymentArchive.PayAmt, PaymentArchive.PayMethod, PaymentArchive.PayRef, PaymentArchive.PayMemo, PaymentArchive.PayRetainer,")
                m_Query.Append(" TransactionArchive.ProjectID, PaymentArchive.PayID, TransactionArchive.TransactionPayAmtApplied,'1' AS IsVoid")
                m_Query.Append(" FROM PaymentArchive INNER JOIN TransactionArchive ON PaymentArchive.PayID = TransactionArchive.PayID")
                If m_ClientID <> "" Then
                    m_Query.Append(" WHERE PaymentArchive.ClientID = '" & SqlText(m_ClientID) & "'")
                End If
            End If

            ' The ORDER BY follows the UNION, so it sorts the combined result by the PayDate
            ' output column, newest first.
            m_Query.Append(" ORDER BY PayDate DESC")

            Return m_Query.ToString()
        End Function

        ''' <summary>
        ''' generates the query to get the previous payment based on invoice number
        ''' </summary>
        Protected Function GenerateQuery_PreviousPaymentByInvoiceNo() As String

            m_Query = New StringBuilder()

            m_Query.Append("SELECT TransactionTable.TransactionInvNum, Payment.ClientID, Payment.PayDate,")
            m_Query.Append(" Payment.PayAmt, Payment.PayMethod, Payment.PayRef, Payment.PayMemo,")
            m_Query.Append(" Payment.PayRetainer, TransactionTable.ProjectID, Payment.PayID,")
            m_Query.Append(" TransactionTable.TransactionPayAmtApplied,'0' AS IsVoid FROM Payment ")
            m_Query.Append(" INNER JOIN TransactionTable ON Payment.PayID = TransactionTable.PayID")

            If m_InvoiceNo <> "" Then
                ' For example InvoiceNo 1001 adds WHERE
                ' (((TransactionTable.TransactionInvNum)='1001')) and returns every payment line
                ' applied to that invoice.
                m_Query.Append(" WHERE (((TransactionTable.TransactionInvNum)='" & SqlText(m_InvoiceNo) & "'))")
            End If

            If m_ShowVoidPayments = True Then
                m_Query.Append(" UNION SELECT TransactionArchive.TransactionInvNum, PaymentArchive.ClientID, PaymentArchive.PayDate,")
                m_Query.Append(" PaymentArchive.PayAmt, PaymentArchive.PayMethod, PaymentArchive.PayRef, PaymentArchive.PayMemo, PaymentArchive.PayRetainer,")
                m_Query.Append(" TransactionArchive.ProjectID, PaymentArchive.PayID, TransactionArchive.TransactionPayAmtApplied,'1' AS IsVoid")
                m_Query.Append(" FROM PaymentArchive INNER JOIN TransactionArchive ON PaymentArchive.PayID = TransactionArchive.PayID")
                If m_InvoiceNo <> "" Then
                    m_Query.Append(" WHERE TransactionArchive.TransactionInvNum = '" & SqlText(m_InvoiceNo) & "'")
                End If
            End If

            m_Query.Append(" ORDER BY PayDate DESC")

            Return m_Query.ToString()

        End Function

        ''' <summary>
        ''' generates the query to get the previous payment based on Reference Num
        ''' </summary>
        Protected Function GenerateQuery_PreviousPaymentByReferenceNum() As String

            m_Query = New StringBuilder()

            m_Query.Append("SELECT TransactionTable.TransactionInvNum, Payment.ClientID, Payment.PayDate,")
            m_Query.Append(" Payment.PayAmt, Payment.PayMethod, Payment.PayRef, Payment.PayMemo,")
            m_Query.Append(" Payment.PayRetainer, TransactionTable.ProjectID, Payment.PayID,")
            m_Query.Append(" TransactionTable.TransactionPayAmtApplied,'0' AS IsVoid FROM Payment ")
            m_Query.Append(" INNER JOIN TransactionTable ON Payment.PayID = TransactionTable.PayID")

            ' No filter is added when ReferenceNum is empty, even if ReferenceMethod names a
            ' column.
            If m_ReferenceNum <> "" Then
                If m_ReferenceField <> "" Then
                    ' The configured column is bracketed by SqlName, so it can only name one
                    ' column of TransactionTable.
                    m_Query.Append(" WHERE (((TransactionTable." + SqlName(m_ReferenceField) + ")='" & SqlText(m_ReferenceNum) & "'))")
                Else
                    m_Query.Append(" WHERE (((TransactionTable.ReferenceNum)='" & SqlText(m_ReferenceNum) & "'))")
                End If
            End If

            If m_ShowVoidPayments = True Then
                m_Query.Append(" UNION SELECT TransactionArchive.TransactionInvNum, PaymentArchive.ClientID, PaymentArchive.PayDate,")
                m_Query.Append(" PaymentArchive.PayAmt, PaymentArchive.PayMethod, PaymentArchive.PayRef, PaymentArchive.PayMemo, PaymentArchive.PayRetainer,")
                m_Query.Append(" TransactionArchive.ProjectID, PaymentArchive.PayID, TransactionArchive.TransactionPayAmtApplied,'1' AS IsVoid")
                m_Query.Append(" FROM PaymentArchive INNER JOIN TransactionArchive ON PaymentArchive.PayID = TransactionArchive.PayID")
                If m_ReferenceNum <> "" Then
                    If m_ReferenceField <> "" Then
                        ' The archive filter uses the same column choice as the live half, so both
                        ' halves of the UNION match the same reference column.
                        m_Query.Append(" WHERE TransactionArchive." + SqlName(m_ReferenceField) + " = '" & SqlText(m_ReferenceNum) & "'")
                    Else
                        m_Query.Append(" WHERE TransactionArchive.ReferenceNum = '" & SqlText(m_ReferenceNum) & "'")
                    End If
                End If
            End If

            m_Query.Append(" ORDER BY PayDate DESC")

            Return m_Query.ToString()

        End Function

        ''' <summary>
        ''' generates the query to get the previous payment based on project id
        ''' </summary>
        Protected Function GenerateQuery_PreviousPaymentByProjectID() As String

            m_Query = New StringBuilder()

            m_Query.Append("SELECT TransactionTable.TransactionInvNum, Payment.ClientID, Payment.PayDate,")
            m_Query.Append(" Payment.PayAmt, Payment.PayMethod, Payment.PayRef, Payment.PayMemo,")
            m_Query.Append(" Payment.PayRetainer, TransactionTable.ProjectID, Payment.PayID,")
            m_Query.Append(" TransactionTable.TransactionPayAmtApplied,'0' AS IsVoid FROM Payment ")
            m_Query.Append(" INNER JOIN TransactionTable ON Payment.PayID = TransactionTable.PayID")

            ' An empty ProjectID adds no WHERE and lists payments for every project.
            If m_ProjectID <> "" Then
                m_Query.Append(" WHERE (((TransactionTable.ProjectID)='" & SqlText(m_ProjectID) & "'))")
            End If

            If m_ShowVoidPayments = True Then
                m_Query.Append(" UNION SELECT TransactionArchive.TransactionInvNum, PaymentArchive.ClientID, PaymentArchive.PayDate,")
                m_Query.Append(" PaymentArchive.PayAmt, PaymentArchive.PayMethod, PaymentArchive.PayRef, PaymentArchive.PayMemo, PaymentArchive.PayRetainer,")
                m_Query.Append(" TransactionArchive.ProjectID, PaymentArchive.PayID, TransactionArchive.TransactionPayAmtApplied,'1' AS IsVoid")
                m_Query.Append(" FROM PaymentArchive INNER JOIN TransactionArchive ON PaymentArchive.PayID = TransactionArchive.PayID")
                If m_ProjectID <> "" Then
                    m_Query.Append(" WHERE TransactionArchive.ProjectID = '" & SqlText(m_ProjectID) & "'")
                End If
            End If

            m_Query.Append(" ORDER BY PayDate DESC")

            Return m_Query.ToString()

        End Function

        ''' <summary>
        ''' Generates the query to get the clients, for profiles
        ''' </summary>
        Protected Function GenerateQuery_ClientIDs() As String
            m_Query = New StringBuilder()


            ' Returns client IDs under the alias ID, so callers read the same column name as from
            ' the project and invoice lists.
            m_Query.Append("SELECT Client.ClientID  as ID FROM Client ")
            If m_SkipEmployeeControl = False Then
                ' The derived table keeps each client that owns at least one project listed for
                ' the employee; DISTINCT stops a client with several such projects from appearing
                ' more than once.
                m_Query.Append(" INNER JOIN (SELECT DISTINCT Project.CLIENTID FROM Project INNER JOIN ")
                m_Query.Append("(SELECT ControlID FROM EmployeeControl WHERE ControlType =1 AND ")
                m_Query.Append("EmployeeControl.EmployeeID = '" + SqlText(m_EmployeeID) + "') EC2 ")
                m_Query.Append("ON Project.ProjectID = EC2.ControlID) EC ")
                m_Query.Append("ON Client.ClientID = EC.ClientID ")
            End If
            If m_ShowActiveOnly = False Then
                m_Query.Append(" ORDER BY Client.ClientID")
            Else
                ' A NULL Status counts as active. The WHERE comes after the optional join, so both
                ' restrictions apply together.
                m_Query.Append(" WHERE Status='Active' or Status IS NULL ORDER BY Client.ClientID ")
            End If

            Return m_Query.ToString()

        End Function

        ''' <summary>
        ''' Generates the query to get the project ids, for profiles
        ''' </summary>
        Protected Function GenerateQuery_ProjectIds() As String

            m_Query = New StringBuilder()

            ' The ID column joins the project ID and name with the literal " |. ", for example P1
            ' and Main Office give "P1 |. Main Office"; a NULL ProjectName makes the whole ID NULL
            ' under standard SQL.
            m_Query.Append("SELECT ProjectID, ProjectID + ' |. '+ ProjectName as ID FROM PROJECT ")
            If m_SkipEmployeeControl = False Then
                m_Query.Append(" INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = '" + SqlText(m_EmployeeID) + "') EC ")
                m_Query.Append(" ON Project.ProjectID = EC.ControlID ")
            End If

            ' Only one of the three filters is applied: client first, then employee, then status
            ' alone.
            If m_RetrieveClientProjects = True Then
                m_Query.Append(" WHERE ClientID = '" & SqlText(m_ClientID) & "'")
                If m_ShowActiveOnly = True Then
                    m_Query.Append(" AND (ProjectStatus='Active' or ProjectStatus IS NULL) ")
                End If
            ElseIf m_RetrieveEmployeeProjectsOnly = True Then
                ' Matches the EmployeeID column of Project directly; this is separate from the
                ' EmployeeControl join above, and both can apply at once.
                m_Query.Append(" WHERE EmployeeID = '" & SqlText(m_EmployeeID) & "'")
                If m_ShowActiveOnly = True Then
                    m_Query.Append(" AND (ProjectStatus='Active' or ProjectStatus IS NULL) ")
                End If
            ElseIf m_ShowActiveOnly = True Then
                ' Without a client or employee filter, this status test is the only WHERE
                ' condition.
                m_Query.Append(" WHERE ProjectStatus='Active' or ProjectStatus IS NULL ")
            End If

            m_Query.Append(" ORDER BY ProjectID ")

            Return m_Query.ToString()

        End Function

        ''' <summary>
        ''' Generates the query to get the References, for profiles
        ''' </summary>
        Protected Function GenerateQuery_References() As String

            ' Returns each non-empty payment reference once, across all clients and with no
            ' employee restriction.
            Dim ret As String = "SELECT DISTINCT PayRef FROM Payment Where (PayRef Is Not Null And  PayRef <> '')"

            Return ret

        End Function

        ''' <summary>
        ''' Generates the query to get the memos, for profiles
        ''' </summary>
        Protected Function GenerateQuery_Memos() As String

            ' Same shape as the reference list, over PayMemo; NULL and empty memos are left out.
            Dim ret As String = "SELECT DISTINCT PayMemo FROM Payment Where (PayMemo Is Not Null And  PayMemo <> '')"

            Return ret

        End Function

        ''' <summary>
        ''' generates the query to get the retainer paid by the client
        ''' </summary>
        Protected Function GenerateQuery_GetClientRetainerPaid() As String

            m_Query = New StringBuilder()

            'Get Retainer Paid 
            m_Query.Append("SELECT  Sum(TransactionPayAmtApplied) AS RetPaid ")
            ' Sums the applied amounts of the client's rows with invoice number '0' and project ID
            ' '{CLIENT RETAINER}'. SUM over no rows gives NULL, not 0.
            m_Query.Append("FROM TransactionTable ")
            m_Query.Append("WHERE (TransactionTable.TransactionInvNum = '0') ")
            m_Query.Append("AND (TransactionTable.ClientID = '" & SqlText(m_ClientID) & "') ")
            m_Query.Append("AND (ProjectID = '{CLIENT RETAINER}')")

            Return m_Query.ToString()

        End Function

        ''' <summary>
        ''' generates the query to get the client retainer applied
        ''' </summary>
        Protected Function GenerateQuery_GetClientRetainerApplied() As String

            m_Query = New StringBuilder()

            'Get Retainer Applied
            m_Query.Append("SELECT Sum(TransactionTable.CRA) ")
            m_Query.Append("AS RetAmtApplied From TransactionTable ")
            m_Query.Append("WHERE ")
            ' Sums the CRA column over every TransactionTable row of the client, with no
            ' invoice-number or draft filter.
            m_Query.Append("(((TransactionTable.ClientID)= '" & SqlText(m_ClientID) & "'))")

            Return m_Query.ToString()

        End Function

        ''' <summary>
        ''' generates the query to get the retainer paid for the project
        ''' </summary>
        Protected Function GenerateQuery_GetProjectRetainerPaid() As String

            m_Query = New StringBuilder()

            'Get Retainer Paid 
            m_Query.Append("SELECT  Sum(TransactionPayAmtApplied) AS RetPaid ")
            m_Query.Append(" From TransactionTable ")
            ' Rows with invoice number '0' are grouped by project, and HAVING keeps only
            ' ProjectID's group, so the result is one row or none.
            m_Query.Append(" WHERE TransactionTable.TransactionInvNum = '0' GROUP BY TransactionTable.ProjectID")
            m_Query.Append(" HAVING (((TransactionTable.ProjectID)= '" & SqlText(m_ProjectID) & "'))")

            Return m_Query.ToString()

        End Function

        ''' <summary>
        ''' generates the query to get the project retainer applied
        ''' </summary>
        Protected Function GenerateQuery_GetProjectRetainerApplied() As String

            m_Query = New StringBuilder()

            'Get Retainer Applied   
            m_Query.Append("SELECT Sum(TransactionTable.PRA) ")
            m_Query.Append("AS RetAmtApplied From TransactionTable ")
            m_Query.Append("WHERE ")
            ' Sums the PRA column over every TransactionTable row of the project; SUM gives NULL
            ' when the project has no rows.
            m_Query.Append(" (((TransactionTable.ProjectID)= '" & SqlText(m_ProjectID) & "'))")
            Return m_Query.ToString()

        End Function

        ''' <summary>
        ''' Builds the list of invoice numbers that have at least one non-draft row, aliased ID,
        ''' limited by EmployeeControl when employee control is on; the GROUP BY repeats the
        ''' DISTINCT and yields one row per invoice number.
        ''' </summary>
        Protected Function GenerateQuery_GetInvoiceNumbers() As String
            m_Query = New StringBuilder()


            m_Query.Append("SELECT Distinct TransactionInvNum as ID FROM TransactionTable ")
            If m_SkipEmployeeControl = False Then
                m_Query.Append(" INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = '" + SqlText(m_EmployeeID) + "') EC ")
                m_Query.Append(" ON TransactionTable.ProjectID = EC.ControlID ")
            End If
            ' The draft test runs before grouping, so an invoice with both draft and non-draft
            ' rows is still listed.
            m_Query.Append(" WHERE (isDraft IS NULL OR isDraft = 0) GROUP BY TransactionInvNum")

            Return m_Query.ToString()

        End Function

        ''' <summary>
        ''' Builds one row per invoice still owing money, holding the highest non-NULL value of the
        ''' reference column for that invoice, aliased ID.
        ''' </summary>
        Protected Function GenerateQuery_GetReferenceNumbers() As String
            m_Query = New StringBuilder()

            ' Visual Basic compares Nothing with "" as equal, so a Nothing ReferenceMethod also
            ' takes the ReferenceNum branch.
            If m_ReferenceField <> "" Then
                m_Query.Append("SELECT MAX(" + SqlName(m_ReferenceField) + ") as ID FROM TransactionTable")
            Else
                m_Query.Append("SELECT MAX(ReferenceNum) as ID FROM TransactionTable")
            End If
            If m_SkipEmployeeControl = False Then
                m_Query.Append(" INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = '" + SqlText(m_EmployeeID) + "') EC ")
                m_Query.Append(" ON TransactionTable.ProjectID = EC.ControlID ")

            End If
            If m_ReferenceField <> "" Then
                m_Query.Append(" WHERE (isDraft IS NULL OR isDraft = 0) and (" + SqlName(m_ReferenceField) + " IS NOT NULL)")
            Else
                m_Query.Append(" WHERE (isDraft IS NULL OR isDraft = 0) and (ReferenceNum IS NOT NULL)")
            End If
            ' An invoice is kept when nothing has been applied to it, or billed minus applied is
            ' positive; for example billed 100 and paid 40 leaves 60 and is kept, paid 100 leaves
            ' 0 and is dropped. The IS NULL test is needed because subtracting a NULL sum gives
            ' NULL, which fails the > 0 test.
            m_Query.Append(" GROUP BY TransactionInvNum HAVING (SUM(TransactionPayAmtApplied) IS NULL")
            m_Query.Append(" OR (SUM(TransactionInvBillAmt) - SUM(TransactionPayAmtApplied)) > 0)")

            Return m_Query.ToString()

        End Function
#End Region

    End Class


End Namespace
