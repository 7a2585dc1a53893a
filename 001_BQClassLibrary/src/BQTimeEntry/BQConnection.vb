Namespace BQTimeEntry

    Public Class BQConnection

        ''' <summary>
        ''' Sets only the database type, so the connection string keeps its field default of
        ''' String.Empty.
        ''' </summary>
        Sub New(ByVal DatabaseType As DataBaseType)
            _DatabaseType = DatabaseType
        End Sub


        ''' <summary>
        ''' Sets both fields; the field initializers run first, so these assignments replace their
        ''' defaults.
        ''' </summary>
        Sub New(ByVal DatabaseType As DataBaseType, ByVal ConnectionString As String)
            _DatabaseType = DatabaseType
            _ConnectionString = ConnectionString
        End Sub
#Region "Field Definitions"
        'Primary Properties
        Protected _DatabaseType As DataBaseType = DataBaseType.MSAccess
        Protected _ConnectionString As String = String.Empty


#End Region


    End Class

End Namespace
