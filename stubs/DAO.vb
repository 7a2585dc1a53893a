' Stand-in for the DAO COM library (DBEngine / Database / QueryDefs / QueryDef) that 004's
' mdlGProc.2 uses to (re)create the saved queries of an Access data file. Only the members called:
' it opens the data file through OleDb and turns a query definition into CREATE VIEW / DROP VIEW.
Imports System.Data.OleDb

Namespace Global.DAO
    Public Class DBEngine
        ''' <summary>connect is DAO's ";pwd=..." string; the password goes to the JET provider.</summary>
        Public Function OpenDatabase(ByVal name As String, Optional ByVal exclusive As Boolean = False, Optional ByVal [readOnly] As Boolean = False, Optional ByVal connect As String = "") As Database
            Dim pwd As String = ""
            Dim i As Integer = (connect & "").ToLower.IndexOf("pwd=")
            If i >= 0 Then pwd = connect.Substring(i + 4)
            Dim cn As New OleDbConnection("Provider=Microsoft.JET.OLEDB.4.0;Data Source=" & name & ";Jet OLEDB:Database Password=" & pwd)
            cn.Open()
            Return New Database(cn)
        End Function
    End Class

    Public Class Database
        Private ReadOnly mCn As OleDbConnection
        Public ReadOnly QueryDefs As QueryDefs

        Friend Sub New(ByVal cn As OleDbConnection)
            mCn = cn
            QueryDefs = New QueryDefs(Me)
        End Sub

        Friend Sub Execute(ByVal sql As String)
            Using cmd As New OleDbCommand(sql, mCn)
                cmd.ExecuteNonQuery()
            End Using
        End Sub

        Public Function CreateQueryDef(ByVal name As String, ByVal sqlText As String) As QueryDef
            Execute("CREATE VIEW " & name & " AS " & sqlText)
            Return New QueryDef With {.Name = name, .SQL = sqlText}
        End Function

        Public Sub Close()
            mCn.Close()
        End Sub
    End Class

    Public Class QueryDefs
        Private ReadOnly mDb As Database
        Friend Sub New(ByVal db As Database)
            mDb = db
        End Sub
        Public Sub Delete(ByVal name As String)
            mDb.Execute("DROP VIEW " & name)
        End Sub
    End Class

    Public Class QueryDef
        Public Property Name As String
        Public Property SQL As String
    End Class
End Namespace
