' Clone and EClone only choose the table, key column, owner column and optional group query, then
' pass them to CopyItems. CopyItems opens one connection and resolves the list of targets. It
' loads the source's rows once, then walks each target in turn: an optional delete, a load of that
' target's rows, appending the source rows it lacks, and a single write-back. Each target is
' written with its own Update call, so a failure partway through leaves earlier targets already
' changed.
Imports System.Data.OleDb

''' <summary>
''' Copies a project's control items (ProjectControl) or an employee's (EmployeeControl) to another
''' project/employee or to every member of a project/employee group. With pBasedOn the targets'
''' own items are replaced; without it only the items they lack are added.
''' </summary>
Public Class ProjectControl_Clone
    Private ReadOnly _ConnectString As String

    Public Property ProjectID As String = ""
    Public Property EmployeeID As String = ""
    ''' <summary>Target: a project group ID, or a project ID when not cloning to a group.</summary>
    Public Property ProjectGroupID As String = ""
    ''' <summary>Target: an employee group ID, or an employee ID when not cloning to a group.</summary>
    Public Property EmployeeGroupID As String = ""
    Public Property DatabaseType As BQENUMS.BQWS_DataBaseType = BQENUMS.BQWS_DataBaseType.SQL

    Public Sub New(ByVal ConnectString As String)
        _ConnectString = ConnectString
    End Sub

    ''' <summary>
    ''' With pToGroup, the targets are the ProjectGroupDetail members whose PGID equals
    ''' ProjectGroupID.
    ''' </summary>
    Public Sub Clone(ByVal pToGroup As Boolean, ByVal pBasedOn As Boolean)
        CopyItems("ProjectControl", "ProjectControlID", "ProjectID", ProjectID, ProjectGroupID,
                  If(pToGroup, "SELECT ProjectID FROM ProjectGroupDetail WHERE PGID = ?", Nothing), pBasedOn)
    End Sub

    Public Sub EClone(ByVal pToGroup As Boolean, ByVal pBasedOn As Boolean)
        CopyItems("EmployeeControl", "EmployeeControlID", "EmployeeID", EmployeeID, EmployeeGroupID,
                  If(pToGroup, "SELECT EmployeeID FROM EmployeeGroupDetail WHERE EGID = ?", Nothing), pBasedOn)
    End Sub

    ''' <summary>
    ''' Table and column names are spliced into the SQL text. Values go as ? parameters, which OleDb
    ''' binds by position.
    ''' </summary>
    Private Sub CopyItems(ByVal pTable As String, ByVal pKey As String, ByVal pOwner As String, ByVal pSource As String,
                          ByVal pTarget As String, ByVal pMembersSQL As String, ByVal pBasedOn As Boolean)
        Using cn As New OleDbConnection(_ConnectString)
            cn.Open()
            Dim targets As New List(Of String)
            If pMembersSQL Is Nothing Then
                targets.Add(pTarget.Trim)
            Else
                Using cmd As New OleDbCommand(pMembersSQL, cn)
                    cmd.Parameters.AddWithValue("@Group", pTarget.Trim)
                    Using dr As OleDbDataReader = cmd.ExecuteReader()
                        While dr.Read()
                            ' A null member ID becomes an empty string rather than failing.
                            targets.Add(dr(0) & "")
                        End While
                    End Using
                End Using
            End If

            ' The source table is not trimmed, unlike the target, and is reused unchanged for
            ' every target.
            Dim source As New DataTable
            Using da As New OleDbDataAdapter("SELECT * FROM " & pTable & " WHERE " & pOwner & " = ?", cn)
                da.SelectCommand.Parameters.AddWithValue("@Owner", pSource)
                da.Fill(source)
            End Using

            For Each target As String In targets
                ' Without this skip, pBasedOn would delete the source's own rows and re-add them
                ' under new keys.
                If String.Equals(target, pSource, StringComparison.OrdinalIgnoreCase) Then Continue For
                If pBasedOn Then
                    Using del As New OleDbCommand("DELETE FROM " & pTable & " WHERE " & pOwner & " = ?", cn)
                        del.Parameters.AddWithValue("@Owner", target)
                        del.ExecuteNonQuery()
                    End Using
                End If
                Using da As New OleDbDataAdapter("SELECT * FROM " & pTable & " WHERE " & pOwner & " = ?", cn)
                    da.SelectCommand.Parameters.AddWithValue("@Owner", target)
                    Dim cb As New OleDbCommandBuilder(da)
                    Dim dt As New DataTable
                    da.Fill(dt)
                    For Each row As DataRow In source.Rows
                        ' Rows are matched on ControlType plus ControlID, and quotes are doubled
                        ' for the filter, so O'Neil becomes 'O''Neil'. Rows added earlier in this
                        ' loop are also seen, so a source duplicate is copied only once.
                        If dt.Select("ControlType = " & CInt(row("ControlType")) & " AND ControlID = '" & (row("ControlID") & "").Replace("'", "''") & "'").Length > 0 Then Continue For
                        Dim copy As DataRow = dt.NewRow()
                        copy.ItemArray = row.ItemArray
                        ' A Guid column gets a Guid value; any other type gets the braced text
                        ' form.
                        copy(pKey) = If(dt.Columns(pKey).DataType Is GetType(Guid), CObj(Guid.NewGuid()), CObj("{" & Guid.NewGuid().ToString & "}"))
                        copy(pOwner) = target
                        copy("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)
                        dt.Rows.Add(copy)
                    Next
                    ' Only the newly added rows are inserted. The target's existing rows are left
                    ' unchanged.
                    da.Update(dt)
                End Using
            Next
        End Using
    End Sub
End Class
