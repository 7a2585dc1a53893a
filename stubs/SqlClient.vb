' Stand-in for System.Data.SqlClient (SQL Server's own driver), over PostgreSQL: the classes the
' code calls, with their SqlClient names; the work is done in SqlServerStandIn.vb.
Imports System.Data.Common
Imports Npgsql
Imports SqlServerStandIn

Namespace Global.System.Data.SqlClient

    ''' <summary>
    ''' Failure is not overridden here, so a failed Open or command throws Npgsql's own exception,
    ''' where the library throws SqlException.
    ''' </summary>
    Public Class SqlConnection
        Inherits StandInConnection
        Public Sub New()
        End Sub
        Public Sub New(connectionString As String)
            Me.ConnectionString = connectionString
        End Sub
        Protected Overrides Function CreateDbCommand() As DbCommand
            Return New SqlCommand("", Me)
        End Function
    End Class

    Public Class SqlCommand
        Inherits StandInCommand
        Public Sub New()
        End Sub
        Public Sub New(cmdText As String, connection As StandInConnection)
            CommandText = cmdText
            Me.Connection = connection
        End Sub
        Protected Friend Overrides Function NewReader(c As NpgsqlCommand, cn As StandInConnection, names As Dictionary(Of String, String), behavior As CommandBehavior) As StandInReader
            Return New SqlDataReader(c, cn, names, behavior)
        End Function
    End Class

    Public Class SqlDataReader
        Inherits StandInReader
        Friend Sub New(c As NpgsqlCommand, cn As StandInConnection, names As Dictionary(Of String, String), behavior As CommandBehavior)
            MyBase.New(c, cn, names, behavior)
        End Sub
    End Class

    Public Class SqlDataAdapter
        Inherits StandInDataAdapter
        Public Sub New()
            MyBase.New(Nothing)
        End Sub
        Public Sub New(selectCommand As SqlCommand)
            MyBase.New(selectCommand)
        End Sub
        Public Sub New(selectCommandText As String, selectConnection As StandInConnection)
            MyBase.New(New SqlCommand(selectCommandText, selectConnection))
        End Sub
    End Class

    Public Class SqlCommandBuilder
        Inherits StandInCommandBuilder
        Public Sub New(adapter As SqlDataAdapter)
            MyBase.New(adapter)
        End Sub
    End Class

End Namespace
