' Stand-in for System.Data.OleDb (the OLE DB provider SQLOLEDB against SQL Server), over PostgreSQL:
' the classes the code calls, with their OLE DB names; the work is done in SqlServerStandIn.vb.
' A Microsoft.Jet/ACE (Access) connection fails on Open with an OleDbException.
Imports System.Data.Common
Imports Npgsql
Imports SqlServerStandIn

Namespace Global.System.Data.OleDb

    Public Enum OleDbType
        [Date] = 7
        Guid = 72
        VarWChar = 202
    End Enum

    ''' <summary>
    ''' This exception has no Errors collection, unlike the library's OleDbException, whose Errors
    ''' list the provider's error records; only the message and the inner exception are kept.
    ''' </summary>
    Public Class OleDbException
        Inherits DbException
        Friend Sub New(message As String, inner As Exception)
            MyBase.New(message, inner)
        End Sub
    End Class

    Public Class OleDbConnectionStringBuilder
        Inherits DbConnectionStringBuilder
        Public Sub New(connectionString As String)
            Me.ConnectionString = connectionString
        End Sub
    End Class

    Public Class OleDbConnection
        Inherits StandInConnection
        Public Sub New()
        End Sub
        Public Sub New(connectionString As String)
            Me.ConnectionString = connectionString
        End Sub
        Protected Friend Overrides Function Failure(ex As Exception) As Exception
            Return New OleDbException(ex.Message, ex)
        End Function
        Protected Overrides Function CreateDbCommand() As DbCommand
            Return New OleDbCommand("", Me)
        End Function
    End Class

    Public Class OleDbCommand
        Inherits StandInCommand
        Public Sub New()
        End Sub
        Public Sub New(cmdText As String)
            CommandText = cmdText
        End Sub
        Public Sub New(cmdText As String, connection As StandInConnection)
            CommandText = cmdText
            Me.Connection = connection
        End Sub
        Protected Friend Overrides Function NewReader(c As NpgsqlCommand, cn As StandInConnection, names As Dictionary(Of String, String), behavior As CommandBehavior) As StandInReader
            Return New OleDbDataReader(c, cn, names, behavior)
        End Function
    End Class

    Public Class OleDbDataReader
        Inherits StandInReader
        Friend Sub New(c As NpgsqlCommand, cn As StandInConnection, names As Dictionary(Of String, String), behavior As CommandBehavior)
            MyBase.New(c, cn, names, behavior)
        End Sub
    End Class

    Public Class OleDbDataAdapter
        Inherits StandInDataAdapter
        Public Sub New()
            MyBase.New(Nothing)
        End Sub
        Public Sub New(selectCommand As OleDbCommand)
            MyBase.New(selectCommand)
        End Sub
        Public Sub New(selectCommandText As String, selectConnection As StandInConnection)
            MyBase.New(New OleDbCommand(selectCommandText, selectConnection))
        End Sub
        Public Sub New(selectCommandText As String, selectConnectionString As String)
            MyBase.New(New OleDbCommand(selectCommandText, New OleDbConnection(selectConnectionString)))
        End Sub
    End Class

    Public Class OleDbCommandBuilder
        Inherits StandInCommandBuilder
        Public Sub New()
            MyBase.New(Nothing)
        End Sub
        Public Sub New(adapter As OleDbDataAdapter)
            MyBase.New(adapter)
        End Sub
    End Class

End Namespace
