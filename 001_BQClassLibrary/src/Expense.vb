' Holds an expense type's ID, description and billable flag, and reads active expense types from
' the Expense table. The results can be limited to the types assigned to an employee or to a
' project. GetExpense picks that limit from the shared isSecurityOn and ELSecurity values, which
' every caller in the process sees, so they must be set before the call. The finished SQL goes to
' gf_GetDataTableSQL, and the row cap comes from GlobalProc.maxNumberOfRecords.
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic
Imports BQClassLibrary.GlobalProc

Public Class Expense

#Region "Expense Class Variable"
    Private _expid As String = String.Empty
    Private _expDesc As String = String.Empty
    Private _expBillable As Short = 0
    ''' <summary>
    ''' Both shared fields are process-wide and are read only by GetExpense, so one caller's
    ''' settings apply to the next call from anywhere.
    ''' </summary>
    Private Shared _isSecurityOn As Boolean
    Private Shared _ELSecurity As String = String.Empty
#End Region

#Region "New"
    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal expid As String)
        MyBase.New()
        _expid = expid
    End Sub
#End Region

#Region "Expense Class Properties"

    Public Property ExpID() As String
        Get
            ExpID = _expid
        End Get
        Set(ByVal value As String)
            _expid = value
        End Set
    End Property

    Public Property ExpDesc() As String
        Get
            ExpDesc = _expDesc
        End Get
        Set(ByVal value As String)
            _expDesc = value
        End Set
    End Property

    Public Property ExpBillable() As Short
        Get
            ExpBillable = _expBillable
        End Get
        Set(ByVal value As Short)
            _expBillable = value
        End Set
    End Property

    Public Shared Property isSecurityOn() As Boolean
        Get
            Return _isSecurityOn
        End Get
        Set(ByVal value As Boolean)
            _isSecurityOn = value
        End Set
    End Property

    Public Shared Property ELSecurity() As String
        Get
            Return _ELSecurity
        End Get

        Set(ByVal value As String)
            _ELSecurity = value

        End Set
    End Property
#End Region

    Public Shared Function GetExpense(ByVal cnGlobal As SqlConnection _
                                      , ByVal pEmployeeID As String _
                                      , ByVal pLastUpdated As String _
                                      , ByVal pProjectID As String _
                                      , ByVal pWhereClause As String) As DataTable
        Try
            Dim isSecurityOn As Boolean
            Dim pSQL As String

            ' The local flag is True when no employee join is wanted. It is True outright when
            ' security is off; otherwise it takes whatever gf_SkipEmployeeControl returns for
            ' ELSecurity and module "10", the same module number that getExpenseLogSecurity
            ' passes.
            If _isSecurityOn Then
                isSecurityOn = gf_SkipEmployeeControl(_ELSecurity, "10")
            Else
                isSecurityOn = True
            End If

            pSQL = "SELECT * FROM ( "
            pSQL += "SELECT TOP " & maxNumberOfRecords & " ExpID, ExpDescription, ExpBillable,Reimbursable FROM Expense "
            ' At most one join is added. The employee list (ControlType 3) comes first; the
            ' project list is used only when the employee join is skipped, a project ID is given
            ' and gf_IsProjectControlOn reports control for it.
            If Not isSecurityOn Then
                pSQL += "INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 3 AND EmployeeControl.EmployeeID = '" & Replace(pEmployeeID, "'", "''") & "') EC "
                pSQL += "ON Expense.ExpID = EC.ControlID "
            ElseIf Not String.IsNullOrEmpty(pProjectID) Then
                If gf_IsProjectControlOn(pProjectID, pEmployeeID, 3, cnGlobal) Then
                    pSQL += "INNER JOIN (SELECT ControlID FROM ProjectControl WHERE  ControlType = 3 AND ProjectControl.ProjectID = '" & Replace(pProjectID, "'", "''") & "') dProjectControl "
                    pSQL += "ON Expense.ExpID  = dProjectControl.ControlID "
                End If
            End If
            ' The inner query keeps the newest maxNumberOfRecords active rows by LastUpdated, and
            ' the outer query returns them ordered by ExpID.
            pSQL += "WHERE IsInActive=0 "
            If pLastUpdated <> "" Then
                pSQL += "AND ((LastUpdated > '" & Replace(pLastUpdated, "'", "''") & "') OR (LastUpdated IS NULL) )"
            End If
            If pWhereClause <> "" Then _
            pSQL += " AND (" & pWhereClause & ")"
            pSQL += " ORDER BY LastUpdated DESC) "
            pSQL += " ExpTemp ORDER BY ExpID ASC; "

            Return gf_GetDataTableSQL(pSQL, cnGlobal)
        Catch ex As Exception
            Throw
        End Try
    End Function
End Class
