Imports System.Data
Imports System.Net.Mail
Imports System.Data.OleDb


Namespace BQWS_ToDoLists
    Public Class ToDoLists
        Dim _ToDoID As String
        Public Property ToDoID() As String
            Get
                Return Me._ToDoID
            End Get
            Set(ByVal value As String)
                Me._ToDoID = value
            End Set
        End Property

        Dim _EntryType As Int16
        Public Property EntryType() As Int16
            Get
                Return Me._EntryType
            End Get
            Set(ByVal value As Int16)
                Me._EntryType = value
            End Set
        End Property
        Dim _LinkedRecordID As String
        Public Property LinkedRecordID() As String
            Get
                Return Me._LinkedRecordID
            End Get
            Set(ByVal value As String)
                Me._LinkedRecordID = value
            End Set
        End Property
        Dim _Subject As String
        Public Property Subject() As String
            Get
                Return Me._Subject
            End Get
            Set(ByVal value As String)
                Me._Subject = value
            End Set
        End Property
        Dim _StartDate As Nullable(Of DateTime)
        Public Property StartDate() As Nullable(Of DateTime)
            Get
                Return Me._StartDate
            End Get
            Set(ByVal value As Nullable(Of DateTime))
                Me._StartDate = value
            End Set
        End Property
        Dim _EndDate As Nullable(Of DateTime)
        Public Property EndDate() As Nullable(Of DateTime)
            Get
                Return Me._EndDate
            End Get
            Set(ByVal value As Nullable(Of DateTime))
                Me._EndDate = value
            End Set
        End Property
        Dim _Priority As Int16
        Public Property Priority() As Int16
            Get
                Return Me._Priority
            End Get
            Set(ByVal value As Int16)
                Me._Priority = value
            End Set
        End Property
        Dim _Status As String
        Public Property Status() As String
            Get
                Return Me._Status
            End Get
            Set(ByVal value As String)
                Me._Status = value
            End Set
        End Property
        Dim _PercentComplete As Double

        Public Property PercentComplete() As Double
            Get
                Return Me._PercentComplete
            End Get
            Set(ByVal value As Double)
                Me._PercentComplete = value
            End Set
        End Property

        Dim _RemindOn As Nullable(Of DateTime)
        Public Property RemindOn() As Nullable(Of DateTime)
            Get
                Return Me._RemindOn
            End Get
            Set(ByVal value As Nullable(Of DateTime))
                Me._RemindOn = value
            End Set
        End Property

        Dim _OwnerID As String
        Public Property OwnerID() As String
            Get
                Return Me._OwnerID
            End Get
            Set(ByVal value As String)
                Me._OwnerID = value
            End Set
        End Property
        Dim _Notes As String
        Public Property Notes() As String
            Get
                Return Me._Notes
            End Get
            Set(ByVal value As String)
                Me._Notes = value
            End Set
        End Property
        Dim _DateCompleted As Nullable(Of DateTime)
        Public Property DateCompleted() As Nullable(Of DateTime)
            Get
                Return Me._DateCompleted
            End Get
            Set(ByVal value As Nullable(Of DateTime))
                Me._DateCompleted = value
            End Set
        End Property
        Dim _AssignedTo As String
        Public Property AssignedTo() As String
            Get
                Return Me._AssignedTo
            End Get
            Set(ByVal value As String)
                Me._AssignedTo = value
            End Set
        End Property
        ''' <summary>
        ''' Nothing on a DateTime gives its default value, and both save methods write this field
        ''' unchanged, so the caller must set LastUpdated to store a meaningful timestamp.
        ''' </summary>
        Dim _LastUpdated As DateTime = Nothing
        Public Property LastUpdated() As DateTime
            Get
                Return Me._LastUpdated
            End Get
            Set(ByVal value As DateTime)
                Me._LastUpdated = value
            End Set
        End Property

        ''' <summary>
        ''' Owned by the caller. The adapters open and close it themselves when it is closed, but
        ''' DeleteEntry's ExecuteNonQuery needs it already open; otherwise the call fails and
        ''' returns False.
        ''' </summary>
        Dim _Connection As OleDb.OleDbConnection = Nothing
        Dim _databaseType As DataBaseType = DataBaseType.MSAccess

        Dim _da_TODO As OleDbDataAdapter = Nothing
        Dim _ds_TODO As DataSet = Nothing
        ''' <summary>
        ''' Shared by both save methods. It keeps the schema plus every row any Get_ToDoTable_Schema
        ''' call has loaded, since nothing here clears it.
        ''' </summary>
        Dim _dt_TODO As DataTable = Nothing
        Dim _cb_TODO As OleDbCommandBuilder = Nothing


        Public Sub New(ByVal pConnection As OleDbConnection, pDatabaseType As DataBaseType)
            _Connection = pConnection
            _databaseType = pDatabaseType
            _ds_TODO = New DataSet()
            _dt_TODO = New DataTable()
            ' WHERE 1=2 matches no row, so this Fill only gives _dt_TODO its columns and leaves it
            ' empty for InsertNewEntry.
            Get_ToDoTable_Schema("SELECT * FROM ToDoTable WHERE 1=2")
        End Sub

        ''' <summary>
        ''' Replaces the adapter and command builder on each call. Fill appends the query's rows to
        ''' _dt_TODO without clearing it, so a row loaded here ends up after all earlier ones.
        ''' </summary>
        Private Sub Get_ToDoTable_Schema(ByVal sql As String)
            _da_TODO = New OleDb.OleDbDataAdapter(sql, _Connection)
            _da_TODO.Fill(_dt_TODO)

            ' The builder derives INSERT, UPDATE and DELETE commands from the adapter's SELECT,
            ' which has to read a single table with a primary key for updates and deletes to be
            ' generated.
            _cb_TODO = New OleDbCommandBuilder(_da_TODO)
            ' OverwriteChanges makes the generated UPDATE and DELETE match on the key alone, so a
            ' save here replaces any changes made to the row since it was read.
            _cb_TODO.ConflictOption = ConflictOption.OverwriteChanges
        End Sub

        ''' <summary>
        ''' Guid.TryParse returns False for null or for text in no GUID format, so only values that
        ''' parse as a GUID reach the concatenated SQL in the callers.
        ''' </summary>
        Private Function IsValidGuid(ByVal pValue As String) As Boolean
            Dim parsed As Guid
            Return Guid.TryParse(pValue, parsed)
        End Function

        Public Function CheckExisting(ByVal pToDoID As String) As Boolean
            If Not IsValidGuid(pToDoID) Then
                Return False
            End If
            Dim da As OleDbDataAdapter = Nothing
            ' The SQL type compares against the braced GUID as a quoted string; every other type,
            ' not just MSAccess, uses the {guid {...}} literal.
            If _databaseType = DataBaseType.SQL Then
                da = New OleDb.OleDbDataAdapter("SELECT * FROM ToDoTable WHERE ToDoID='{" & pToDoID & "}'", _Connection)
            Else
                da = New OleDb.OleDbDataAdapter("SELECT * FROM ToDoTable WHERE ToDoID={guid {" & pToDoID & "}}", _Connection)
            End If
            Dim dt As New DataTable()
            da.Fill(dt)
            If dt.Rows.Count > 0 Then
                dt = Nothing
                Return True
            Else
                dt = Nothing
                Return False
            End If
        End Function

        ''' <summary>
        ''' Only updates. The empty default, or an ID with no stored row, returns False without
        ''' inserting, so new entries have to go through InsertNewEntry.
        ''' </summary>
        Public Function SaveRecord(Optional ByVal pExistingToDoID As String = "") As Boolean
            If CheckExisting(pExistingToDoID) Then
                ' For a type that is neither MSAccess nor SQL, no row is reloaded, and
                ' UpdateExistingEntry edits whatever row is already last in _dt_TODO.
                If _databaseType = DataBaseType.MSAccess Then
                    Get_ToDoTable_Schema("SELECT * FROM ToDoTable WHERE ToDoID = {guid {" & pExistingToDoID & "}};")
                ElseIf _databaseType = DataBaseType.SQL Then
                    Get_ToDoTable_Schema("SELECT * FROM ToDoTable WHERE ToDoID = '{" & pExistingToDoID & "}';")
                End If
                If UpdateExistingEntry(pExistingToDoID) Then
                    Return True
                Else
                    Return False
                End If
            End If
            Return False
        End Function


        Public Function InsertNewEntry(ByVal pGUID As String) As Boolean
            Dim dr As DataRow = _dt_TODO.NewRow
            Try
                dr("ToDoID") = pGUID.ToString
                dr("EntryType") = EntryType
                dr("LinkedRecordID") = LinkedRecordID
                dr("Subject") = Subject
                If _StartDate.HasValue Then
                    dr("StartDate") = _StartDate
                Else
                    dr("StartDate") = DBNull.Value
                End If
                If _EndDate.HasValue Then
                    dr("EndDate") = _EndDate
                Else
                    dr("EndDate") = DBNull.Value
                End If
                dr("Priority") = _Priority
                dr("Status") = _Status
                dr("PercentComplete") = _PercentComplete
                If _RemindOn.HasValue Then
                    dr("RemindOn") = _RemindOn
                Else
                    dr("RemindOn") = DBNull.Value
                End If
                dr("OwnerId") = _OwnerID
                dr("Notes") = _Notes
                If _DateCompleted.HasValue Then
                    dr("DateCompleted") = _DateCompleted
                Else
                    dr("DateCompleted") = DBNull.Value
                End If
                dr("AssignedTo") = _AssignedTo
                dr("LastUpdated") = _LastUpdated
                ' Update sends only rows whose state has changed, so unchanged rows loaded earlier
                ' into the shared table produce no statements.
                _dt_TODO.Rows.Add(dr)
                _da_TODO.Update(_dt_TODO)
                Return True
            Catch ex As Exception
                ' A row that was added but failed to save is removed, so a later Update on the
                ' shared table does not send it again. If the failure came before Rows.Add, the
                ' row is still detached and nothing is removed.
                If dr.RowState <> DataRowState.Detached Then
                    _dt_TODO.Rows.Remove(dr)
                End If
                Return False
            End Try
        End Function


#Region "Update existing todo entry"
        ''' <summary>
        ''' Always edits the last row, so SaveRecord has to load the matching row first. On an empty
        ''' table the indexer throws before the Try, and the exception reaches the caller instead of
        ''' returning False.
        ''' </summary>
        Public Function UpdateExistingEntry(ByVal pGuid As String) As Boolean
            Dim dr As DataRow = _dt_TODO.Rows(_dt_TODO.Rows.Count - 1)
            Try
                dr("Subject") = Subject
                If _StartDate.HasValue Then
                    dr("StartDate") = _StartDate
                Else
                    dr("StartDate") = DBNull.Value
                End If
                If _EndDate.HasValue Then
                    dr("EndDate") = _EndDate
                Else
                    dr("EndDate") = DBNull.Value
                End If
                dr("Priority") = _Priority
                dr("Status") = _Status
                dr("PercentComplete") = _PercentComplete
                If _RemindOn.HasValue Then
                    dr("RemindOn") = _RemindOn
                Else
                    dr("RemindOn") = DBNull.Value
                End If
                dr("OwnerId") = _OwnerID
                dr("Notes") = _Notes
                If _DateCompleted.HasValue Then
                    dr("DateCompleted") = _DateCompleted
                Else
                    dr("DateCompleted") = DBNull.Value
                End If
                dr("AssignedTo") = _AssignedTo
                dr("LastUpdated") = _LastUpdated
                _da_TODO.Update(_dt_TODO)
                Return True
            Catch ex As Exception
                ' RejectChanges restores the values the row had when it was loaded, so a later
                ' Update on the shared table does not resend the failed edit.
                dr.RejectChanges()
                Return False
            End Try
        End Function
#End Region

#Region "Delete todo entry"
        ''' <summary>
        ''' Accepts any object and converts it with CStr. A value that cannot be converted, or does
        ''' not parse as a GUID, makes the method return False.
        ''' </summary>
        Public Function DeleteEntry(ByVal pToDoID As Object) As Boolean
            Dim objDeleteCommand As OleDbCommand = Nothing
            Try
                If Not IsValidGuid(CStr(pToDoID)) Then
                    Return False
                End If
                ' For a type that is neither MSAccess nor SQL, the command stays Nothing, and the
                ' exception raised at ExecuteNonQuery is caught and returns False.
                If _databaseType = DataBaseType.MSAccess Then
                    objDeleteCommand = New OleDbCommand("DELETE FROM ToDoTable WHERE ToDoID={guid {" & pToDoID & "}};", _Connection)
                ElseIf _databaseType = DataBaseType.SQL Then
                    objDeleteCommand = New OleDbCommand("DELETE FROM ToDoTable WHERE ToDoID='{" & pToDoID & "}'", _Connection)
                End If

                ' The affected-row count is ignored, so True means only that the statement ran,
                ' even if no row had that ID.
                objDeleteCommand.ExecuteNonQuery()
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function
#End Region

    End Class

End Namespace
