' Holds one expense log entry and reads a single employee's entries from the ExpenseLog table into
' a DataTable. GetExpenseLog always filters on the given employee and adds optional change-since
' and caller filters. It caps the rows with GlobalProc.maxNumberOfRecords and runs the text
' through gf_GetDataTableSQL. Computed columns such as the cost amount and the billing label are
' produced by SQL Server, not by this class.
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic
Imports BQClassLibrary.GlobalProc

Public Class ExpenseLog

#Region "ExpenseLog Class Variable"
    Private _elid As Guid = Guid.Empty
    Private _employeeid As String = String.Empty
    Private _projectid As String = String.Empty
    Private _expid As String = String.Empty
    ''' <summary>
    ''' Units start at 1, so a new entry counts as a single unit until the value is set.
    ''' </summary>
    Private _elunits As Decimal = 1.0
    Private _eldescription As String = String.Empty
    ''' <summary>
    ''' Assigning Nothing to a Date gives the type's default value, not a null.
    ''' </summary>
    Private _eldate As Date = Nothing
    Private _elchgamt As Decimal
#End Region


#Region "New"
    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal elid As Guid)
        MyBase.New()
        _elid = elid
    End Sub
#End Region

#Region "ExpenseLog Class Properties"

    Public Property ELID() As Guid
        Get
            ELID = _elid
        End Get
        Set(ByVal value As Guid)
            _elid = value
        End Set
    End Property

    Public Property EmployeeID() As String
        Get
            Return _employeeid
        End Get
        Set(ByVal value As String)
            _employeeid = value
        End Set
    End Property


    Public Property ProjectID() As String
        Get
            Return _projectid
        End Get
        Set(ByVal value As String)
            _projectid = value
        End Set
    End Property


    Public Property ExpID() As String
        Get
            Return _expid
        End Get
        Set(ByVal value As String)
            _expid = value
        End Set
    End Property


    Public Property ELUnits() As Decimal
        Get
            Return _elunits
        End Get
        Set(ByVal value As Decimal)
            _elunits = value
        End Set
    End Property

    Public Property ELDate() As Date
        Get
            Return _eldate
        End Get
        Set(ByVal value As Date)
            _eldate = value
        End Set
    End Property

    Public Property ELDescription() As String
        Get
            Return _eldescription
        End Get
        Set(ByVal value As String)
            _eldescription = value
        End Set
    End Property

    Public Property ELChgAmt() As Decimal
        Get
            Return _elchgamt
        End Get
        Set(ByVal value As Decimal)
            _elchgamt = value
        End Set
    End Property

#End Region

    Public Shared Function GetExpenseLog(ByVal cnGlobal As SqlConnection _
                                         , ByVal pEmployeeID As String _
                                         , ByVal pLastUpdated As String _
                                         , ByVal pWhereClause As String) As DataTable

        Try
            Dim isSecurityOn As Boolean = True
            Dim pSQL As String

            'Selected ExpenseLog
            pSQL = "SELECT  TOP " & maxNumberOfRecords & "  ELID,EmployeeID,ProjectID,ExpID,ELUnits,ELCost, ELUnits*ELCost AS ELCostAmt,ELMarkup,ELDescription,ELBillable,ELDate,ELChgAmt, ELPosted,"
            ' ELCostAmt is computed per row as ELUnits times ELCost, e.g. 3 units at 12.50 give
            ' 37.50. ELBilled is relabelled: a stored 'P' shows as Billed, and any other value,
            ' NULL included, shows as Not Billed.
            pSQL += " ELBilled = CASE  WHEN ELBilled = 'P' THEN 'Billed'  ELSE 'Not Billed' END, "
            pSQL += " ApprovalStatus, ELMemo, HasLinkedFiles,ApprovedBy,Reimbursable "
            pSQL += "FROM ExpenseLog "
            ' The employee filter is always applied, with quotes doubled, so an ID of o'x becomes
            ' o''x inside the literal.
            pSQL += "WHERE (EmployeeID = '" & Replace(pEmployeeID, "'", "''") & "') "

            If pLastUpdated <> "" Then
                pSQL += "AND ( (LastUpdated > '" & Replace(pLastUpdated, "'", "''") & "') OR (LastUpdated IS NULL) )"
            End If

            If pWhereClause <> "" Then
                pSQL += "AND "
                pSQL += "(" & pWhereClause & ")"
            End If

            ' Unlike the Employee and Expense queries, this one has no outer re-sort, so rows come
            ' back newest first. TOP combined with this ORDER BY keeps the most recently updated
            ' entries.
            pSQL += " ORDER BY LastUpdated DESC;"

            Return gf_GetDataTableSQL(pSQL, cnGlobal)
        Catch ex As Exception
            Throw
        End Try
    End Function
End Class
