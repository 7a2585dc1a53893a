Imports System.Data.OleDb
Imports WebSuite.BQENUMS

Namespace BQWS_EmployeeProjectData
    ''' <summary>
    ''' One EmployeeProjectData (control hours/units) row, over the program's OleDb connection:
    ''' the members the time entry class sets, as the class library's SqlClient copy has them.
    ''' </summary>
    Public Class EmployeeProjectData
        Dim _EmployeeID As String = String.Empty
        Dim _ProjectID As String = String.Empty
        Dim _ActivityID As String = String.Empty
        Private _Connection As OleDbConnection = Nothing
        Private _DatabaseType As BQWS_DataBaseType = BQWS_DataBaseType.MSAccess
        Private _TEELDate As String

        Public Sub New(ByVal connection As OleDbConnection, ByVal databaseType As BQWS_DataBaseType)
            _Connection = connection
            _DatabaseType = databaseType
        End Sub

        Public Property EmployeeID() As String
            Get
                Return _EmployeeID
            End Get
            Set(ByVal Value As String)
                _EmployeeID = Value
            End Set
        End Property

        Public Property ProjectID() As String
            Get
                Return _ProjectID
            End Get
            Set(ByVal Value As String)
                _ProjectID = Value
            End Set
        End Property

        Public Property ActivityID() As String
            Get
                Return _ActivityID
            End Get
            Set(ByVal Value As String)
                _ActivityID = Value
            End Set
        End Property

        Public WriteOnly Property TEELDate() As String
            Set(ByVal Value As String)
                _TEELDate = Value
            End Set
        End Property
    End Class
End Namespace
