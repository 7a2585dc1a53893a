' Holds one employee's ID, names, bill rate and cost rate, and reads active employees from the
' Employee table into a DataTable. GetEmployee builds SQL text, adds optional change-since and
' caller filters, and passes the text to gf_GetDataTableSQL, which runs it on the given
' connection. The row cap comes from the shared GlobalProc.maxNumberOfRecords, so that field must
' be set before the call.
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic
Imports BQClassLibrary.GlobalProc

Public Class Employee
#Region "Employee Class Variable"
    Private _empid As String = String.Empty
    Private _empFName As String = String.Empty
    Private _empLName As String = String.Empty
    Private _empBillRate As Decimal = 0.0
    Private _empCostRate As Decimal = 0.0
#End Region

#Region "New"
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Only the ID is set; the names stay empty and both rates stay zero until they are assigned.
    ''' </summary>
    Public Sub New(ByVal empid As String)
        MyBase.New()
        _empid = empid
    End Sub
#End Region

#Region "Employee Class Properties"

    Public Property EMPID() As String
        Get
            EMPID = _empid
        End Get
        Set(ByVal value As String)
            _empid = value
        End Set
    End Property

    Public Property EmpFName() As String
        Get
            EmpFName = _empFName
        End Get
        Set(ByVal value As String)
            _empFName = value
        End Set
    End Property

    Public Property EmpLName() As String
        Get
            EmpLName = _empLName
        End Get
        Set(ByVal value As String)
            _empLName = value
        End Set
    End Property

    Public Property EmpBillRate() As Decimal
        Get
            EmpBillRate = _empBillRate
        End Get
        Set(ByVal value As Decimal)
            _empBillRate = value
        End Set
    End Property

    Public Property EmpCostRate() As Decimal
        Get
            EmpCostRate = _empCostRate
        End Get
        Set(ByVal value As Decimal)
            _empCostRate = value
        End Set
    End Property
#End Region

#Region "Methods"
    ''' <summary>
    ''' The inner query takes at most maxNumberOfRecords active rows, preferring the most recently
    ''' updated. The outer query then re-sorts that set by EmployeeID. The cap sits inside because
    ''' SQL Server allows ORDER BY in a derived table only together with TOP.
    ''' </summary>
    Public Shared Function GetEmployee(ByVal cnGlobal As SqlConnection _
                                       , ByVal pEmployeeID As String _
                                       , ByVal pLastUpdated As String _
                                       , ByVal pWhereClause As String) As DataTable
        Try
            Dim isSecurityOn As Boolean = True
            Dim pSQL As String = "SELECT * FROM ("
            pSQL += "SELECT  TOP " & maxNumberOfRecords & " EmployeeID, EmpLName, EmpFName,EmpBillRate,EmpCostRate "
            pSQL += "FROM Employee "
            pSQL += "WHERE Status = 'Active'"
            If pLastUpdated <> "" Then
                ' Single quotes in the timestamp are doubled so the value stays inside the
                ' literal, e.g. a'b becomes a''b. Rows whose LastUpdated is NULL are always kept.
                pSQL += " AND ( (LastUpdated > '" & Replace(pLastUpdated, "'", "''") & "') OR (LastUpdated IS NULL) ) "
            End If
            If pWhereClause <> "" Then
                ' The caller's clause is inserted as raw SQL inside its own parentheses, so any OR
                ' terms it contains cannot loosen the Active filter.
                pSQL += " AND (" & pWhereClause & ")"
            End If

            pSQL += " ORDER BY LastUpdated DESC)"
            pSQL += " EmpTemp ORDER BY EmployeeID ASC;"

            Return gf_GetDataTableSQL(pSQL, cnGlobal)
        Catch ex As Exception

            Throw
        End Try
    End Function
#End Region

End Class
