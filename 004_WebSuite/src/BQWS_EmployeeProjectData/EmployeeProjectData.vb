' Reads and writes employee–project allocation rows in the EmployeeProjectData table through an
' OleDb connection that the caller supplies. The caller sets the key, item, unit, group and date
' properties, then calls InsertRecord, UpdateRecord or DeleteRecord. Each of these returns a
' Boolean and leaves a message for the user in ConfirmationMessage. Inserts and updates both go
' through SaveRow, which first looks for another row with the same project, employee and item and
' writes nothing if it finds one. The commands here do not open the connection, so it must already
' be open; only the adapter in GetEmployeeProjectData opens a closed connection by itself.
Imports System.Data
Imports System.Data.OleDb
Imports WebSuite.BQENUMS

Namespace BQWS_EmployeeProjectData

    ''' <summary>
    ''' Hours (activities) and units (expenses) allocated to an employee on a project: the rows of
    ''' EmployeeProjectData. ID holds the activity or expense code, or an activity/expense group when
    ''' IsItemGroup is set; EmployeeID holds an employee group when IsEmployeeGroup is set. A row may
    ''' be limited to StartDate..EndDate.
    ''' </summary>
    Public Class EmployeeProjectData
        ''' <summary>
        ''' The caller owns this connection; it is never closed or disposed here.
        ''' </summary>
        Private ReadOnly _Connection As OleDbConnection
        Private ReadOnly _DatabaseType As BQWS_DataBaseType
        Private _RtnMessage As String = ""
        ''' <summary>
        ''' These two fields hold the units written by SaveRow: _AUnits for activity rows and
        ''' _EUnits for expense rows. They are kept non-negative by the ControlHours and
        ''' ControlUnits setters.
        ''' </summary>
        Private _AUnits As Double
        Private _EUnits As Double

        ''' <summary>
        ''' UpdateRecord and DeleteRecord parse LineID.ToString as a Guid. If LineID is Nothing,
        ''' UpdateRecord hands Nothing to SaveRow and so inserts a new row instead of updating one.
        ''' </summary>
        Public Property LineID As Object
        Public Property EmployeeID As String = ""
        Public Property ProjectID As String = ""
        Public Property ActivityID As String = ""
        Public Property ExpenseID As String = ""
        ''' <summary>
        ''' IsGroup sets IsItemGroup on the activity row, IsExpGroup sets it on the expense row, and
        ''' IsEmpGroup is written to both rows.
        ''' </summary>
        Public Property IsGroup As Boolean
        Public Property IsEmpGroup As Boolean
        Public Property IsExpGroup As Boolean
        Public Property SortString As String = "ID"
        ''' <summary>Dates as the screens format them; an empty string leaves the row open-ended.</summary>
        Public Property StartDate As String = ""
        Public Property EndDate As String = ""
        Public WriteOnly Property TEELDate As String
            Set(ByVal value As String)
            End Set
        End Property

        Public Sub New(ByVal connection As OleDbConnection, ByVal databaseType As BQWS_DataBaseType)
            _Connection = connection
            _DatabaseType = databaseType
        End Sub

        ''' <summary>Negative amounts are kept as positive ones.</summary>
        Public Property ControlHours As Double
            Get
                Return _AUnits
            End Get
            Set(ByVal value As Double)
                ' A negative entry such as -2.5 is stored as 2.5.
                _AUnits = Math.Abs(value)
            End Set
        End Property

        Public Property ControlUnits As Double
            Get
                Return _EUnits
            End Get
            Set(ByVal value As Double)
                _EUnits = Math.Abs(value)
            End Set
        End Property

        Public ReadOnly Property ConfirmationMessage As String
            Get
                Return _RtnMessage
            End Get
        End Property

        ''' <summary>The rows of the project, or of the employee when no project is set.</summary>
        Public ReadOnly Property GetEmployeeProjectData As DataTable
            Get
                Dim dt As New DataTable
                Dim da As OleDbDataAdapter
                ' ProjectID wins when both keys are set. When neither is set, the query asks for
                ' rows whose EmployeeID is an empty string.
                If ProjectID <> "" Then
                    da = New OleDbDataAdapter("SELECT * FROM EmployeeProjectData WHERE ProjectID = ?", _Connection)
                    da.SelectCommand.Parameters.AddWithValue("@ProjectID", ProjectID)
                Else
                    da = New OleDbDataAdapter("SELECT * FROM EmployeeProjectData WHERE EmployeeID = ?", _Connection)
                    da.SelectCommand.Parameters.AddWithValue("@EmployeeID", EmployeeID)
                End If
                da.Fill(dt)
                Return dt
            End Get
        End Property

        ''' <summary>Adds a row for the activity and one for the expense, whichever are set.</summary>
        Public Function InsertRecord() As Boolean
            If Not HasKeys() Then Return False
            If ActivityID = "" And ExpenseID = "" Then
                _RtnMessage = "Incomplete entry."
                Return False
            End If
            Dim duplicates As Boolean
            Try
                ' The activity row is written before the expense row. The right-hand SaveRow is
                ' always called, so the expense row is still attempted after a duplicate activity.
                ' The two writes are separate: a saved activity row stays even when the expense
                ' row is refused, though the method then returns False.
                If ActivityID <> "" Then duplicates = Not SaveRow(Nothing, ActivityID, False)
                If ExpenseID <> "" Then duplicates = Not SaveRow(Nothing, ExpenseID, True) Or duplicates
            Catch ex As Exception
                _RtnMessage = "An error occurred while saving an entry."
                Return False
            End Try
            If duplicates Then
                _RtnMessage = "Some of the entries were not successfully saved as they would create duplicate entries."
                Return False
            End If
            _RtnMessage = "Data saved successfully."
            Return True
        End Function

        ''' <summary>Rewrites the row LineID with the expense when one is set, else with the activity.</summary>
        Public Function UpdateRecord() As Boolean
            If Not HasKeys() Then Return False
            Try
                ' When both IDs are set, only the expense is written, and the row's IsExpense
                ' becomes true.
                If ExpenseID <> "" Then
                    SaveRow(LineID, ExpenseID, True)
                ElseIf ActivityID <> "" Then
                    SaveRow(LineID, ActivityID, False)
                End If
            Catch ex As Exception
                _RtnMessage = "An error occurred while saving an entry."
                Return False
            End Try
            _RtnMessage = " Data Updated successfully."
            Return True
        End Function

        Public Function DeleteRecord() As Boolean
            Try
                Using cmd As New OleDbCommand("DELETE FROM EmployeeProjectData WHERE LineID = ?", _Connection)
                    ' Text that is not a GUID makes New Guid throw. The catch below turns that
                    ' into False.
                    cmd.Parameters.AddWithValue("@LineID", New Guid(LineID.ToString))
                    cmd.ExecuteNonQuery()
                End Using
                _RtnMessage = "Data deleted successfully."
                Return True
            Catch ex As Exception
                _RtnMessage = "An error occurred while deleting an entry."
                Return False
            End Try
        End Function

        Private Function HasKeys() As Boolean
            If ProjectID <> "" And EmployeeID <> "" Then Return True
            _RtnMessage = "Please enter all the required fields."
            Return False
        End Function

        ''' <summary>Inserts (pLineID Nothing) or updates one row; False when another row already holds
        ''' this employee, project and item.</summary>
        Private Function SaveRow(ByVal pLineID As Object, ByVal pItemID As String, ByVal pIsExpense As Boolean) As Boolean
            ' An insert gets a fresh key, which matches no existing row, so the duplicate check
            ' below counts every row. An update keeps its own key, so the check skips the row
            ' being edited.
            Dim key As Guid = If(pLineID Is Nothing, Guid.NewGuid, New Guid(pLineID.ToString))
            ' The check ignores IsExpense and the dates. For example, if another row already has
            ' project P, employee E and ID X, saving X again counts 1, and the method returns
            ' False without writing.
            Using cmd As New OleDbCommand("SELECT COUNT(*) FROM EmployeeProjectData WHERE ProjectID = ? AND EmployeeID = ? AND ID = ? AND LineID <> ?", _Connection)
                cmd.Parameters.AddWithValue("@ProjectID", ProjectID)
                cmd.Parameters.AddWithValue("@EmployeeID", EmployeeID)
                cmd.Parameters.AddWithValue("@ID", pItemID)
                cmd.Parameters.AddWithValue("@LineID", key)
                If CInt(cmd.ExecuteScalar()) > 0 Then Return False
            End Using
            Dim sql As String
            ' OleDb binds "?" placeholders by position, not by name. The parameters below must
            ' therefore follow the column order, with LineID last in both statements.
            If pLineID Is Nothing Then
                sql = "INSERT INTO EmployeeProjectData (ProjectID, EmployeeID, ID, IsExpense, Units, IsItemGroup, IsEmployeeGroup, StartDate, EndDate, LastUpdated, LineID) VALUES (?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?)"
            Else
                sql = "UPDATE EmployeeProjectData SET ProjectID = ?, EmployeeID = ?, ID = ?, IsExpense = ?, Units = ?, IsItemGroup = ?, IsEmployeeGroup = ?, StartDate = ?, EndDate = ?, LastUpdated = ? WHERE LineID = ?"
            End If
            Using cmd As New OleDbCommand(sql, _Connection)
                cmd.Parameters.AddWithValue("@ProjectID", ProjectID)
                cmd.Parameters.AddWithValue("@EmployeeID", EmployeeID)
                cmd.Parameters.AddWithValue("@ID", pItemID)
                ' Flags are stored as Short values: -1 for true and 0 for false.
                cmd.Parameters.AddWithValue("@IsExpense", CShort(If(pIsExpense, -1, 0)))
                cmd.Parameters.AddWithValue("@Units", If(pIsExpense, _EUnits, _AUnits))
                cmd.Parameters.AddWithValue("@IsItemGroup", CShort(If(If(pIsExpense, IsExpGroup, IsGroup), -1, 0)))
                cmd.Parameters.AddWithValue("@IsEmployeeGroup", CShort(If(IsEmpGroup, -1, 0)))
                ' CDate parses the screen text under the current culture. Unparsable text throws,
                ' and the calling method reports it as a save error.
                cmd.Parameters.AddWithValue("@StartDate", If(StartDate = "", CObj(DBNull.Value), CDate(StartDate)))
                cmd.Parameters.AddWithValue("@EndDate", If(EndDate = "", CObj(DBNull.Value), CDate(EndDate)))
                ' LastUpdated is stored in UTC.
                cmd.Parameters.AddWithValue("@LastUpdated", TimeZone.CurrentTimeZone.ToUniversalTime(Now()))
                cmd.Parameters.AddWithValue("@LineID", key)
                cmd.ExecuteNonQuery()
            End Using
            Return True
        End Function
    End Class

End Namespace
