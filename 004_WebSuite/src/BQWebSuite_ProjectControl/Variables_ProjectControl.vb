' Holds the filter, paging and database settings for a project query as protected fields behind
' properties, together with one OleDb connection object that lives as long as the instance.
' Derived code reads the protected fields, including the write-only assigned and unassigned flags
' and _SqlQuery, which only QueryString exposes. ConnectionString must be set before the first
' GetConnection call, because GetConnection copies that string into the connection only while the
' connection's own string is empty. CloseDBConnection closes that connection but keeps the object,
' so the same instance can open it again later.
Imports Microsoft.VisualBasic
Namespace BQWebSuite_ProjectControl
Public Class Variables_ProjectControl
    Protected _ConnectionString As String = String.Empty
    Protected _ProjectID As String = String.Empty
    Protected _EmployeeID As String = String.Empty
    Protected _Billable As Int16 = 0
    Protected _ShowOnlyAssigned As Boolean = False
    Protected _ShowOnlyUnAssigned As Boolean = False
    Protected _DatabaseType As WebSuite.BQENUMS.BQWS_DataBaseType = BQENUMS.BQWS_DataBaseType.MSAccess
    Protected _CurrentPage As Int16 = 0
    Protected _PageSize As Int16 = 10
    ''' <summary>
    ''' Default cap of 1000; MaximumRecords also restores this value when it is given 0.
    ''' </summary>
    Protected _MaxRecords As Integer = 1000
    Protected _SqlQuery As String = String.Empty
    Protected _GetAllRows As Boolean = True
    ''' <summary>
    ''' Created once per instance and reused by every GetConnection call, so all callers on one
    ''' instance share the same connection.
    ''' </summary>
    Protected oledbConn As New OleDb.OleDbConnection
    Protected _ControlStatus As String = String.Empty

    Protected _ViewAllProjects As Int16 = 1
    Protected _EClassification As String = String.Empty

    Public Property ControlStatus() As String
        Get
            Return _ControlStatus
        End Get
        Set(ByVal p_ControlStatus As String)
            _ControlStatus = p_ControlStatus
        End Set
    End Property

    Public Property ViewAllProject() As Int16
        Get
            Return _ViewAllProjects
        End Get
        Set(ByVal p_AllProject As Int16)
            _ViewAllProjects = p_AllProject
        End Set
    End Property

    Public Property GetAllRows() As Boolean
        Get
            Return _GetAllRows
        End Get
        Set(ByVal p_GetAllRows As Boolean)
            _GetAllRows = p_GetAllRows
        End Set
    End Property

    ''' <summary>
    ''' Has no setter; only code that can reach the protected _SqlQuery field assigns the text
    ''' returned here.
    ''' </summary>
    Public ReadOnly Property QueryString() As String
        Get
            Return Me._SqlQuery
        End Get
    End Property

    Public Property CurrentPage() As Int16
        Get
            Return Me._CurrentPage
        End Get
        Set(ByVal p_CurrentPage As Int16)
            Me._CurrentPage = p_CurrentPage
        End Set
    End Property

    Public Property PageSize() As Int16
        Get
            Return Me._PageSize
        End Get
        Set(ByVal p_PageSize As Int16)
            Me._PageSize = p_PageSize
        End Set
    End Property

    Public Property Billable() As Int16
        Get
            Return _Billable
        End Get
        Set(ByVal p_Billable As Int16)
            _Billable = p_Billable
        End Set
    End Property

    Public Property MaximumRecords() As Integer
        Get
            Return _MaxRecords
        End Get
        Set(ByVal p_MaxRecords As Integer)
            ' Zero is treated as unset and becomes 1000; any other value, negative ones included,
            ' is stored unchanged.
            If p_MaxRecords = 0 Then
                p_MaxRecords = 1000
            End If
            _MaxRecords = p_MaxRecords
        End Set
    End Property

    Public Property ConnectionString() As String
        Get
            Return _ConnectionString
        End Get
        Set(ByVal p_ConnnectionString As String)
            _ConnectionString = p_ConnnectionString
        End Set
    End Property

    Public Property ProjectID() As String
        Get
            Return _ProjectID
        End Get
        Set(ByVal p_ProjectID As String)
            _ProjectID = p_ProjectID
        End Set
    End Property

    Public Property EClassification() As String
        Get
            Return _EClassification
        End Get
        Set(ByVal p_EClassification As String)
            _EClassification = p_EClassification
        End Set
    End Property

    ''' <summary>
    ''' Write-only: the value is kept in _ShowOnlyUnAssigned for code that reads the protected
    ''' field.
    ''' </summary>
    Public WriteOnly Property ShowOnlyUnAssigned() As Boolean
        Set(ByVal p_ShowOnlyUnAssigned As Boolean)
            _ShowOnlyUnAssigned = p_ShowOnlyUnAssigned
        End Set
    End Property

    Public WriteOnly Property ShowOnlyAssigned() As Boolean
        Set(ByVal p_ShowOnlyAssigned As Boolean)
            _ShowOnlyAssigned = p_ShowOnlyAssigned
        End Set
    End Property

    Public Property DatabaseType() As WebSuite.BQENUMS.BQWS_DataBaseType
        Get
            Return _DatabaseType
        End Get
        Set(ByVal p_DatabaseType As WebSuite.BQENUMS.BQWS_DataBaseType)
            _DatabaseType = p_DatabaseType
        End Set
    End Property

    Public Property EmployeeID() As String
        Get
            Return _EmployeeID
        End Get
        Set(ByVal p_EmployeeID As String)
            _EmployeeID = p_EmployeeID
        End Set
    End Property

    Public Function GetConnection() As OleDb.OleDbConnection
        ' The string is copied only the first time; later changes to ConnectionString do not reach
        ' a connection that already has one.
        If oledbConn.ConnectionString = String.Empty Then
            oledbConn.ConnectionString = Me._ConnectionString
        End If

        Try
            ' Only a Closed connection is opened; a connection in any other state is returned as
            ' it is.
            If oledbConn.State = ConnectionState.Closed Then
                oledbConn.Open()
            End If

            Return oledbConn
        Catch ex As Exception
            Return Nothing
        Finally
        End Try
    End Function

    Public Sub CloseDBConnection()
        ' Closing only when Open lets this be called repeatedly; the object itself stays for the
        ' next GetConnection call.
        If (Not oledbConn Is Nothing) AndAlso (oledbConn.State = ConnectionState.Open) Then
            oledbConn.Close()
        End If
    End Sub

End Class
End Namespace
