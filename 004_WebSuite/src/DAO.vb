Imports System.Data.OleDb
Imports System.Runtime.InteropServices

' The DAO engine objects the program makes (DBEngine, Database, QueryDef), as a class of the program
' with the engine's ProgId. A Database is an OLE DB connection to the Access file; saved queries are
' made and dropped with Jet SQL (CREATE VIEW for a select query, CREATE PROCEDURE for the others).
Namespace DAO

    <ProgId("DAO.DBEngine.36")>
    Public Class DBEngine

        ' pConnect is DAO's ";pwd=secret" form.
        Public Function OpenDatabase(ByVal pName As String, ByVal pExclusive As Boolean, ByVal pReadOnly As Boolean, ByVal pConnect As String) As Database
            Dim ls_Password As String = ""
            For Each ls_Part As String In pConnect.Split(";"c)
                If ls_Part.Trim.ToLower.StartsWith("pwd=") Then ls_Password = ls_Part.Trim.Substring(4)
            Next
            Dim ls_Mode As String = If(pReadOnly, "Read", "ReadWrite") & If(pExclusive, "|Share Exclusive", "")
            Dim lo_Conn As New OleDbConnection("Provider=Microsoft.JET.OLEDB.4.0;Data Source=" & pName & ";Jet OLEDB:Database Password=" & ls_Password & ";Mode=" & ls_Mode)
            lo_Conn.Open()
            Return New Database(lo_Conn)
        End Function
    End Class

    Public Class Database
        Private ReadOnly m_Conn As OleDbConnection
        Public ReadOnly Property QueryDefs As QueryDefs

        Friend Sub New(ByVal pConn As OleDbConnection)
            m_Conn = pConn
            QueryDefs = New QueryDefs(Me)
        End Sub

        Public Function CreateQueryDef(ByVal pName As String, ByVal pSQL As String) As QueryDef
            Dim ls_Kind As String = If(pSQL.TrimStart.StartsWith("SELECT", StringComparison.OrdinalIgnoreCase), "VIEW", "PROCEDURE")
            Execute("CREATE " & ls_Kind & " [" & pName & "] AS " & pSQL)
            Return New QueryDef With {.Name = pName, .SQL = pSQL}
        End Function

        Friend Sub Execute(ByVal pSQL As String)
            Using lo_Cmd As New OleDbCommand(pSQL, m_Conn)
                lo_Cmd.ExecuteNonQuery()
            End Using
        End Sub

        Public Sub Close()
            m_Conn.Close()
        End Sub
    End Class

    Public Class QueryDefs
        Private ReadOnly m_Database As Database

        Friend Sub New(ByVal pDatabase As Database)
            m_Database = pDatabase
        End Sub

        ' A saved query is a view (select query) or a procedure (any other query).
        Public Sub Delete(ByVal pName As String)
            Try
                m_Database.Execute("DROP VIEW [" & pName & "]")
            Catch ex As OleDbException
                m_Database.Execute("DROP PROCEDURE [" & pName & "]")
            End Try
        End Sub
    End Class

    Public Class QueryDef
        Public Property Name As String
        Public Property SQL As String
    End Class

End Namespace
