' Holds one time entry's fields and fetches one employee's time entries from the TimeEntry table.
' GetTimeEntry returns up to maxNumberOfRecords rows, most recently updated first, optionally
' limited by a last-updated value and a raw SQL condition.
Imports System.Data
Imports System.Data.SqlClient

Public Class TimeEntry

    Public Sub New()
    End Sub

    Public Sub New(ByVal teid As Guid)
        _teid = teid
    End Sub

    Private _teid As Guid = Guid.Empty
    Property TEID() As Guid
        Get
            Return _teid
        End Get
        Set(ByVal value As Guid)
            _teid = value
        End Set
    End Property

    Private _employeeid As String = String.Empty
    Property EmployeeID() As String
        Get
            Return _employeeid
        End Get
        Set(ByVal value As String)
            _employeeid = value
        End Set
    End Property

    Private _projectid As String = String.Empty
    Property ProjectID() As String
        Get
            Return _projectid
        End Get
        Set(ByVal value As String)
            _projectid = value
        End Set
    End Property

    Private _activityid As String = String.Empty
    Property ActivityID() As String
        Get
            Return _activityid
        End Get
        Set(ByVal value As String)
            _activityid = value
        End Set
    End Property

    Private _tehours As Decimal = 0
    Property TEHours() As Decimal
        Get
            Return _tehours
        End Get
        Set(ByVal value As Decimal)
            _tehours = value
        End Set
    End Property

    ''' <summary>
    ''' Nothing here is the default DateTime, which is DateTime.MinValue.
    ''' </summary>
    Private _tedate As DateTime = Nothing
    Property TEDate() As DateTime
        Get
            Return _tedate
        End Get
        Set(ByVal value As DateTime)
            _tedate = value
        End Set
    End Property

    Private _tedescription As String = String.Empty
    Property TEDescription() As String
        Get
            Return _tedescription
        End Get
        Set(ByVal value As String)
            _tedescription = value
        End Set
    End Property

    Private _tobedeleted As Boolean = False
    Property ToBeDeleted() As Boolean
        Get
            Return _tobedeleted
        End Get
        Set(ByVal value As Boolean)
            _tobedeleted = value
        End Set
    End Property

    ''' <summary>
    ''' Either filter may be empty to skip it. pWhereClause is appended unchanged as an SQL
    ''' condition over TimeEntry's columns.
    ''' </summary>
    Public Shared Function GetTimeEntry(ByVal cnGlobal As System.Data.SqlClient.SqlConnection, ByVal pEmployeeID As String, ByVal pLastUpdated As String, ByVal pWhereClause As String) As DataTable
        Try

            Dim bIsELOverridden As Boolean = True

            ' Doubling single quotes keeps these values inside their SQL literals, so O'Neil
            ' becomes O''Neil.
            pEmployeeID = Replace(pEmployeeID, "'", "''")
            pLastUpdated = Replace(pLastUpdated, "'", "''")

            ' TOP combined with ORDER BY LastUpdated DESC keeps the newest maxNumberOfRecords
            ' entries.
            Dim sSQLMain3 As String = "SELECT TOP " & maxNumberOfRecords & " TEID, EmployeeID, ProjectID,ActivityID,TEHours,TEDescription,TEDate, TEBill, TEOT, TEPosted,"
            ' Only status 'P' shows as "Billed". Any other value, including NULL, shows as "Not
            ' Billed".
            sSQLMain3 = sSQLMain3 & " TEBillStatus = CASE  WHEN TEBillStatus = 'P' THEN 'Billed'  ELSE 'Not Billed' END, "
            sSQLMain3 = sSQLMain3 & " ApprovalStatus, TEMemo, HasLinkedFiles, ApprovedBy,aHours  "
            sSQLMain3 = sSQLMain3 & " FROM TimeEntry "
            sSQLMain3 = sSQLMain3 & "WHERE (EmployeeID = '" & pEmployeeID & "') "

            ' Rows never stamped (LastUpdated NULL) always pass this filter, so they come back on
            ' every incremental fetch.
            If pLastUpdated <> "" Then sSQLMain3 = sSQLMain3 & "AND  ((LastUpdated > '" & pLastUpdated & "') OR (LastUpdated IS NULL) )"
            If pWhereClause <> "" Then
                sSQLMain3 = sSQLMain3 & "AND "
                sSQLMain3 = sSQLMain3 & "(" & pWhereClause & ")"
            End If

            sSQLMain3 = sSQLMain3 & " ORDER BY LastUpdated DESC;"

            Return gf_GetDataTableSQL(sSQLMain3, cnGlobal)

        Catch ex As Exception
            ' Rethrow preserves the original exception for the caller.
            Throw
        End Try
    End Function
End Class
