' Keeps a cached copy of the EmployeeProjectData rows for one project, which hold per-employee
' control hours or units for an activity or expense. Callers insert, update, delete and look up
' these rows, and can work out how much of a control limit is already used. Callers set EmployeeID
' and ProjectID, then ActivityID or ExpenseID, and then ControlHours or ControlUnits. Setting
' ProjectID reloads the cache for that project. InsertRecord, UpdateRecord and GetUnits then work
' against that cache, and each of them leaves its outcome in ConfirmationMessage. Inserts and
' edits are saved through a SqlDataAdapter whose commands come from a SqlCommandBuilder, while
' DeleteRecord sends its own parameterised DELETE. GetControlHoursUnits works from its arguments
' rather than the cache: it tries four levels of control rows in order, and for the first level
' with a positive total it sums what is already logged in TimeEntry or ExpenseLog.
Imports System.Data.SqlClient


Namespace BQTimeEntry
''' <summary>
''' Holds one pending entry in its fields plus the cached rows for the current project. The same
''' instance is reused across insert, update and lookup calls, so values set for one call stay in
''' place for the next.
''' </summary>
Public Class EmployeeProjectData

#Region "Private Methods"

    ''' <summary>
    ''' Key of the row to update or delete. UpdateRecord matches it against the LineID column as
    ''' text, and DeleteRecord parses it into a Guid, so it must hold a Guid or bare GUID text.
    ''' </summary>
    Dim _LineID As Object = Nothing
    Dim _EmployeeID As String = String.Empty
    Dim _ProjectID As String = String.Empty
    ''' <summary>
    ''' ActivityID and ExpenseID are independent: when both are set, InsertRecord writes two rows
    ''' and UpdateRecord applies the expense values last.
    ''' </summary>
    Dim _ActivityID As String = String.Empty
    Dim _ExpenseID As String = String.Empty
    Dim _DelQuery As String = "DELETE FROM EmployeeProjectData WHERE LineID="
    ''' <summary>
    ''' Name given to the table inside the DataSet, so every refill clears and reloads the same
    ''' DataTable.
    ''' </summary>
    Const _TableName As String = "EmployeeProjectData"
    Dim _GetEmployeeProjectDataQuery As String = "SELECT * FROM EmployeeProjectData"

    ''' <summary>
    ''' Text of the last outcome. Each public operation overwrites it, and CheckForDuplicateRecord
    ''' may set it before its caller replaces it.
    ''' </summary>
    Dim _RtnMessage As String = "Data Saved Successfully"
    ''' <summary>
    ''' Activity hours, written by ControlHours and stored on activity rows; _EUnits plays the same
    ''' part for expense rows. Both setters keep these values non-negative.
    ''' </summary>
    Dim _AUnits As Double = 0.0
    Dim _EUnits As Double = 0.0
    ''' <summary>
    ''' Flag written to the IsExpense column: 0 for an activity row and -1 for an expense row, set
    ''' just before each row is built.
    ''' </summary>
    Dim _IsExpense As Short = 0
    ''' <summary>
    ''' Current local time converted to UTC when the instance is created.
    ''' </summary>
    Dim _lastUpdated As DateTime = TimeZone.CurrentTimeZone.ToUniversalTime(Now())


    ''' <summary>
    ''' Used by the adapters and by DeleteRecord. GetControlHoursUnits also passes it to
    ''' gf_ExecuteQueryScalar for the logged-amount queries, while its control queries go to
    ''' cnGlobal.
    ''' </summary>
    Private _Connection As SqlConnection = Nothing
    Private _DatabaseType As DataBaseType = BQTimeEntry.DataBaseType.MSAccess

    ''' <summary>
    ''' The DataSet owns the named table; _dt_EmployeeProjectData points at that same table once
    ''' _getEmployeeProjectData has run.
    ''' </summary>
    Private _ds_EmployeeProjectData As DataSet = Nothing
    Private _dt_EmployeeProjectData As DataTable = Nothing
    ''' <summary>
    ''' Replaced on every reload and by the schema step. Whichever adapter was made last is the one
    ''' that InsertRecord and UpdateRecord call Update on.
    ''' </summary>
    Private _da_EmployeeProjectData As SqlDataAdapter = Nothing
    ''' <summary>
    ''' Builds INSERT, UPDATE and DELETE commands for the adapter from its SELECT. Generating UPDATE
    ''' and DELETE needs the table's primary key or a unique column among the returned columns.
    ''' </summary>
    Private _cb_Transaction As SqlCommandBuilder

    Private _TEELDate As String


    ''' <summary>
    ''' Needs a usable connection, because both loading steps run queries at once; any failure there
    ''' comes out of the constructor as an exception.
    ''' </summary>
    Public Sub New(ByVal connection As SqlConnection, ByVal databaseType As DataBaseType)

        _Connection = connection
        _DatabaseType = databaseType

        _ds_EmployeeProjectData = New DataSet
        ' The DataSet's table replaces this one in _getEmployeeProjectData below, so the schema
        ' step fills the DataSet table.
        _dt_EmployeeProjectData = New DataTable

        ' ProjectID is still empty here, so this loads only rows whose PROJECTID is the empty
        ' string; its main effect is to create the named table.
        _getEmployeeProjectData()

        ' Runs last, so the adapter and command builder left in the fields are the schema ones
        ' until ProjectID is set.
        GetEmployeeProjectDataTableSchema()

    End Sub

#End Region


#Region "Properties"

    ''' <summary>
    ''' Typed Object so it can take a Guid read from a row as well as its string form.
    ''' </summary>
    Public Property LineID() As Object
        Get
            Return _LineID
        End Get

        Set(ByVal Value As Object)
            _LineID = Value
        End Set
    End Property


    Public Property EmployeeID() As String
        Get
            Return _EmployeeID
        End Get

        Set(ByVal Value As String)
            _EmployeeID = Value
        End Set
    End Property


    ''' <summary>
    ''' Setting a project reloads the cached rows for it. Set ProjectID before any duplicate check,
    ''' insert or update that relies on the cache.
    ''' </summary>
    Public Property ProjectID() As String

        Get
            Return _ProjectID
        End Get

        Set(ByVal Value As String)
            _ProjectID = Value
            _GetEmployeeProjectDataQuery = "SELECT * FROM EmployeeProjectData WHERE EmployeeProjectData.PROJECTID=@ProjectID;"
            ' The refill also replaces the adapter and command builder, so later Update calls use
            ' the project-filtered SELECT.
            _getEmployeeProjectData()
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

    Public Property ExpenseID() As String

        Get
            Return _ExpenseID
        End Get

        Set(ByVal Value As String)
            _ExpenseID = Value

        End Set
    End Property


    ''' <summary>
    ''' Activity hours are stored as an absolute value, so -7.5 becomes 7.5; ControlUnits below does
    ''' the same for expense units.
    ''' </summary>
    Public Property ControlHours() As Double

        Get
            Return _AUnits
        End Get

        Set(ByVal Value As Double)
            If Value < 0 Then
                _AUnits = -Value
            Else
                _AUnits = Value
            End If
        End Set
    End Property

    Public Property ControlUnits() As Double
        Get
            Return _EUnits
        End Get

        Set(ByVal Value As Double)
            If Value < 0 Then
                _EUnits = -Value
            Else
                _EUnits = Value
            End If
        End Set
    End Property


    ''' <summary>
    ''' Converts the Short flag to Boolean, so 0 gives False and -1 gives True. It reflects the last
    ''' row built by InsertRecord or UpdateRecord, not a row read from the database.
    ''' </summary>
    Public ReadOnly Property IsExpense() As Boolean
        Get
            Return _IsExpense
        End Get
    End Property


    ''' <summary>
    ''' Overwrites the type given to the constructor.
    ''' </summary>
    Public WriteOnly Property DatabaseType() As DataBaseType
        Set(ByVal Value As DataBaseType)
            _DatabaseType = Value
        End Set
    End Property

    Public WriteOnly Property TEELDate() As String
        Set(ByVal Value As String)
            _TEELDate = Value
        End Set
    End Property

    Public ReadOnly Property ConfirmationMessage() As String
        Get
            Return _RtnMessage
        End Get
    End Property

    ''' <summary>
    ''' Each read reruns the query for the current ProjectID, so it returns freshly loaded rows at
    ''' the cost of one database round trip per read.
    ''' </summary>
    Public ReadOnly Property GetEmployeeProjectData() As DataTable
        Get
            _getEmployeeProjectData()
            Return _dt_EmployeeProjectData
        End Get
    End Property

#End Region


#Region "Private Functions"

    ''' <summary>
    ''' Loads every row for _ProjectID into the DataSet table. It also rebuilds the adapter and its
    ''' command builder around the parameterised SELECT, so later Update calls save through commands
    ''' tied to that query.
    ''' </summary>
    Private Function _getEmployeeProjectData() As DataTable

        _GetEmployeeProjectDataQuery = "SELECT * FROM EmployeeProjectData WHERE EmployeeProjectData.PROJECTID=@ProjectID;"

        _da_EmployeeProjectData = New SqlDataAdapter(_GetEmployeeProjectDataQuery, _Connection)
        ' The parameter keeps the project value out of the SQL text; an empty ProjectID matches
        ' only rows with an empty PROJECTID.
        _da_EmployeeProjectData.SelectCommand.Parameters.AddWithValue("@ProjectID", _ProjectID)
        _cb_Transaction = New SqlCommandBuilder(_da_EmployeeProjectData)

        ' Fill appends to an existing table and merges only where a primary key matches. Without
        ' this clear, loading another project would leave the old project's rows in the cache.
        If Not _ds_EmployeeProjectData.Tables(_TableName) Is Nothing Then
            _ds_EmployeeProjectData.Tables(_TableName).Clear()
        End If
        _da_EmployeeProjectData.Fill(_ds_EmployeeProjectData, _TableName)
        ' Once the DataSet has the table, this returns the same DataTable object on every call.
        _dt_EmployeeProjectData = _ds_EmployeeProjectData.Tables(_TableName)
        Return _dt_EmployeeProjectData
    End Function


    Private Sub GetEmployeeProjectDataTableSchema()
        ' The condition 1=2 never holds, so Fill returns no rows but still adds the table's
        ' columns to _dt_EmployeeProjectData if they are missing.
        _da_EmployeeProjectData = New SqlDataAdapter("Select * from EmployeeProjectData where 1=2;", _Connection)
        _da_EmployeeProjectData.Fill(_dt_EmployeeProjectData)
        ' Leaves this schema adapter in _da_EmployeeProjectData. Its SELECT names the whole table,
        ' so the commands built from it still fit inserts and updates.
        _cb_Transaction = New SqlCommandBuilder(_da_EmployeeProjectData)
    End Sub

    ''' <summary>
    ''' Doubles single quotes so a value can sit inside a quoted literal in a DataTable.Select
    ''' filter or in SQL text; for example, O'Neil becomes O''Neil. Nothing passes through
    ''' unchanged.
    ''' </summary>
    Private Shared Function EscapeLiteral(ByVal value As String) As String
        If value Is Nothing Then Return value
        Return value.Replace("'", "''")
    End Function

    ''' <summary>
    ''' Returns True when no cached row has the current project, employee and this ID, which lets
    ''' the caller go ahead. It returns False and sets a message when ProjectID or EmployeeID is
    ''' empty or when such a row exists. Only the cached rows of the current project are searched,
    ''' not the database.
    ''' </summary>
    Private Function CheckForDuplicateRecord(ByVal ID As String) As Boolean

        If _ProjectID.Equals(String.Empty) Or _EmployeeID.Equals(String.Empty) Then
            _RtnMessage = "Please enter all the required fields."
            Return False

        End If

        Dim dr() As DataRow = Nothing

        ' If the cache is missing, reading the GetEmployeeProjectData property reloads it for the
        ' current project.
        If _dt_EmployeeProjectData Is Nothing Then
            _dt_EmployeeProjectData = GetEmployeeProjectData
        End If

        ' For example, ProjectID P1, EmployeeID E7 and ID A2 give the filter ProjectID='P1' AND
        ' EmployeeID='E7' AND ID='A2'; any hit counts as a duplicate.
        dr = _dt_EmployeeProjectData.Select("ProjectID='" & EscapeLiteral(_ProjectID) & "'" & " AND " & "EmployeeID='" & EscapeLiteral(_EmployeeID) & "'" & " AND " & "ID='" & EscapeLiteral(ID) & "'")

        If dr.Length = 0 Then
            Return True

        End If

        _RtnMessage = "Duplicate records not allowed."
        Return False

    End Function


#End Region


#Region "Public Methods"


    ''' <summary>
    ''' Writes up to two rows, one for ActivityID and one for ExpenseID, each saved by its own
    ''' Update call, and returns True only when every ID given was saved. str_rtn records the
    ''' outcome per ID: 3 for saved, 1 for a duplicate activity and 2 for a duplicate expense.
    ''' </summary>
    Public Function InsertRecord() As Boolean

        Dim rows_affected As Integer
        Dim str_rtn As String = String.Empty


        If _ProjectID.Length = 0 Or _EmployeeID.Length = 0 Then

            _RtnMessage = "Please enter all the required fields."

            Return False

        End If

        ' Reloads only if the cache is missing; normally the constructor or the ProjectID setter
        ' has already filled it.
        If _dt_EmployeeProjectData Is Nothing Then _dt_EmployeeProjectData = _getEmployeeProjectData()


        Try

            Dim dr As DataRow = Nothing


            ' Empty IDs are skipped. Only Length is tested here, so an ID of spaces still counts,
            ' whereas UpdateRecord trims before testing.
            If _ActivityID.Length > 0 Then

                _IsExpense = 0

                If CheckForDuplicateRecord(_ActivityID) = True Then

                    dr = _dt_EmployeeProjectData.NewRow
                    ' Each new row gets a fresh Guid key, independent of _LineID.
                    dr.Item("LineID") = System.Guid.NewGuid
                    dr.Item("ProjectID") = _ProjectID
                    dr.Item("EmployeeID") = _EmployeeID
                    dr.Item("IsExpense") = _IsExpense
                    dr.Item("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now())
                    dr.Item("Units") = _AUnits
                    dr.Item("ID") = _ActivityID

                    _dt_EmployeeProjectData.Rows.Add(dr)
                    ' Update sends every pending change in the cached table, not just this row,
                    ' through the commands built for the current adapter.
                    rows_affected = _da_EmployeeProjectData.Update(_dt_EmployeeProjectData)

                    str_rtn = "3"

                Else
                    str_rtn = "1"

                End If

            End If


            ' Runs even when the activity step was rejected as a duplicate, so one call can save
            ' the expense row and still return False.
            If _ExpenseID.Length > 0 Then

                _IsExpense = -1

                If CheckForDuplicateRecord(_ExpenseID) = True Then

                    dr = _dt_EmployeeProjectData.NewRow
                    dr.Item("LineID") = System.Guid.NewGuid
                    dr.Item("ProjectID") = _ProjectID
                    dr.Item("EmployeeID") = _EmployeeID
                    dr.Item("IsExpense") = _IsExpense
                    dr.Item("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now())
                    dr.Item("Units") = _EUnits
                    dr.Item("ID") = _ExpenseID

                    _dt_EmployeeProjectData.Rows.Add(dr)
                    rows_affected = _da_EmployeeProjectData.Update(_dt_EmployeeProjectData)

                    ' Appending keeps both outcomes: saving both rows gives 33, and a saved
                    ' activity with a duplicate expense gives 32.
                    str_rtn += "3"

                Else
                    str_rtn += "2"

                End If

            End If


            ' For example, 32 contains 2, so the call returns False even though the first Update
            ' already wrote the activity row. A lone 1, with no expense ID given, also returns
            ' False.
            If str_rtn.Contains("1") Or str_rtn.Contains("2") Then

                _RtnMessage = "Some of the entries were not successfully saved as they would create duplicate entries."
                Return False
            ElseIf str_rtn = "" Then
                _RtnMessage = "Incomplete entry."
                Return False

            End If

            _RtnMessage = "Data saved successfully."
            Return True

        Catch ex As Exception

            ' Every failure ends here with False, including database errors from Update and
            ' missing columns; the exception itself is dropped.
            _RtnMessage = "An error occurred while saving an entry."

            Return False

        End Try


    End Function


    ''' <summary>
    ''' Deletes directly in the database by LineID. The cached table is left alone and still shows
    ''' the row until the next reload.
    ''' </summary>
    Public Function DeleteRecord() As Boolean

        ' The braces give the Guid constructor its braced form, so _LineID must hold a Guid or
        ' bare GUID text. If _LineID is Nothing, this line throws before the Try and the exception
        ' reaches the caller.
        Dim strLineID As String = "{" & _LineID.ToString & "}"

        Dim SqlCmd As SqlCommand = Nothing

        Try
            SqlCmd = New SqlCommand(_DelQuery & "@LineID", _Connection)
            SqlCmd.Parameters.AddWithValue("@LineID", New Guid(strLineID))

            ' ExecuteNonQuery needs the connection to be open already. The adapter's Fill and
            ' Update differ: they open and close a closed connection themselves.
            SqlCmd.ExecuteNonQuery()
            _RtnMessage = "Data deleted successfully."
            Return True

        Catch ex As Exception

            _RtnMessage = "An error occurred while deleting an entry."
            Return False

        Finally
            SqlCmd = Nothing

        End Try

    End Function


    ''' <summary>
    ''' Edits the cached row whose LineID matches _LineID and then saves all pending changes with
    ''' one Update; only the first matching row is changed.
    ''' </summary>
    Public Function UpdateRecord() As Boolean

        Dim rows_affected As Integer
        Dim blnSaveOk As Boolean = False
        Dim str_rtn As String = String.Empty

        If _ProjectID.Equals(String.Empty) Or _EmployeeID.Equals(String.Empty) Then

            _RtnMessage = "Please enter all the required fields."
            Return False

        End If


        If _dt_EmployeeProjectData Is Nothing Then _dt_EmployeeProjectData = _getEmployeeProjectData


        Dim dr_list() As DataRow = Nothing
        ' A row outside the currently loaded project is not in the cache, so it takes the
        ' not-found path.
        dr_list = _dt_EmployeeProjectData.Select("LineID='" & _LineID.ToString & "'")

        If dr_list.Length > 0 Then
            ' BeginEdit holds the changes as proposed values until EndEdit, so the row changes
            ' once as a whole.
            dr_list(0).BeginEdit()

            If _ActivityID.Trim.Length > 0 Then
                ' The duplicate check also finds the row being edited, so an unchanged activity
                ' only has its Units rewritten. For example, a row for P1, E7 and A2 with 8 hours,
                ' given ControlHours 10, matches itself, takes the Else branch and stores 10.
                If Me.CheckForDuplicateRecord(_ActivityID) = True Then
                    _IsExpense = 0

                    dr_list(0).Item("ProjectID") = _ProjectID
                    dr_list(0).Item("EmployeeID") = _EmployeeID
                    dr_list(0).Item("ID") = _ActivityID
                    dr_list(0).Item("IsExpense") = _IsExpense
                    dr_list(0).Item("Units") = _AUnits

                    blnSaveOk = True

                Else
                    ' Also reached when another row already holds the new combination; then only
                    ' the units move onto this row and its ID stays as it was.
                    dr_list(0).Item("Units") = _AUnits
                    blnSaveOk = True
                End If
            End If

            ' Runs after the activity branch, so when both IDs are set the expense values
            ' overwrite the activity ones on the same row.
            If _ExpenseID.Trim.Length > 0 Then

                If Me.CheckForDuplicateRecord(_ExpenseID) = True Then
                    _IsExpense = -1

                    dr_list(0).Item("ProjectID") = _ProjectID
                    dr_list(0).Item("EmployeeID") = _EmployeeID
                    dr_list(0).Item("ID") = _ExpenseID
                    dr_list(0).Item("IsExpense") = _IsExpense
                    dr_list(0).Item("Units") = _EUnits

                    blnSaveOk = True

                Else
                    dr_list(0).Item("Units") = _EUnits
                    blnSaveOk = True
                End If

            End If

            ' Stamped even when neither ID was set, so the Update below always has at least this
            ' change to save.
            dr_list(0).Item("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now())
            dr_list(0).EndEdit()

        Else
            _RtnMessage = "The entry to update was not found."
            Return False
        End If

        Try
            ' Any failure while saving goes to the Catch; rows_affected is not inspected.
            rows_affected = _da_EmployeeProjectData.Update(_dt_EmployeeProjectData)

            ' blnSaveOk only picks the message; the function returns True whenever Update did not
            ' throw.
            If blnSaveOk Then
                _RtnMessage = " Data Updated successfully."
            Else
                _RtnMessage = "Please enter all the required fields."
            End If

            Return True
        Catch ex As Exception

            _RtnMessage = "An error occurred while updating an entry."
            Return False

        End Try


    End Function


    ''' <summary>
    ''' Returns the Units of the cached row for the current project and employee with this ID, and
    ''' copies that value into both _AUnits and _EUnits. It depends on CheckForDuplicateRecord
    ''' returning False when such a row exists.
    ''' </summary>
    Public Function GetUnits(ByVal ID As String) As Double

        Dim dr() As DataRow = Nothing

        ' With no matching row, CheckForDuplicateRecord returns True, this block is skipped, and
        ' the function ends without a Return, which yields the Double default of 0. It also
        ' returns False when ProjectID or EmployeeID is empty; the filter then normally finds
        ' nothing and the result is 0.
        If Not CheckForDuplicateRecord(ID) Then
            dr = _dt_EmployeeProjectData.Select("ProjectID='" & EscapeLiteral(_ProjectID) & "'" & " AND " & _
                    "EmployeeID='" & EscapeLiteral(_EmployeeID) & "'" & " AND " & _
                    "ID='" & EscapeLiteral(ID) & "'")

            If dr.Length = 0 Then Return 0

            ' Both unit fields get the same value, so ControlHours and ControlUnits both show it
            ' afterwards.
            _EUnits = CType(dr(0).Item("Units"), Double)
            _AUnits = CType(dr(0).Item("Units"), Double)

            Return dr(0).Item("Units")

        End If

    End Function

    ''' <summary>
    ''' Finds the control limit for one employee, project and activity or expense on a date, and how
    ''' much of it is already logged. It tries a direct row, then an item group row, then an
    ''' employee group row, then an employee group with item group row. The first level with a
    ''' positive total sets all three ByRef outputs and returns. If no level qualifies, only
    ''' ControlHoursUnitsPresent is set, to False. IsExpense is 0 for time and -1 for expenses.
    ''' </summary>
    Public Sub GetControlHoursUnits(ByVal strProjectID As String, _
                                ByVal strEmpVendID As String, _
                                ByVal strID As String, _
                                ByVal IsExpense As Integer, _
                                ByRef HoursUnitsAlreadyLogged As Double, _
                                ByRef ControlHoursUnits As Double, _
                                ByRef ControlHoursUnitsPresent As Boolean, _
                                ByVal strTEELID As String, ByVal pDate As String)

        'Project Level Control Hours

        Dim strQuery As String
        ' Holds the one-row result of each level's aggregate query; it is reused for every level.
        Dim dtGroupID As DataTable
        ' Group ID taken from MAX(ID) of the matching rows, used to find that group's logged
        ' entries.
        Dim strAGXGID As String
        Dim strHours As String
        Dim strEndDate As String
        Dim strEGID As String
        Dim strScalar As String
        Dim strGXID As String
        Dim strStartDate As String

        Try

            ' An empty pDate, or Nothing, which VB's = treats as empty, falls back to today's date
            ' as a string.
            If pDate = "" Then
                pDate = Today.ToString()
            End If

            ' Escaped once here, so every query below can embed these values inside quoted
            ' literals.
            strProjectID = EscapeLiteral(strProjectID)
            strEmpVendID = EscapeLiteral(strEmpVendID)
            strID = EscapeLiteral(strID)
            If Not String.IsNullOrEmpty(strTEELID) AndAlso strTEELID.Trim() <> "" Then
                ' Parses the entry key as a GUID. Text that is not a GUID throws FormatException,
                ' which the Catch rethrows. A valid key comes back in lowercase hyphenated form
                ' without braces, ready for the braces added below.
                strTEELID = New Guid(strTEELID.Trim()).ToString()
            End If


            ' Level one covers control rows written directly for this employee, project and ID. An
            ' aggregate without GROUP BY yields one row, and HAVING then drops that row unless the
            ' total is above zero.
            strQuery = "SELECT SUM(Units) as Hours, " & _
                        "Min(StartDate) as mStartDate, " & _
                        "Max(EndDate) as mEndDate " & _
                        "FROM EmployeeProjectData "


            ' IsExpense is embedded as a number, so at this level only rows with exactly that flag
            ' value count.
            strQuery = strQuery & "WHERE ((IsExpense=" & IsExpense & ") " & _
                                "AND (ProjectID='" & strProjectID.Trim() & "') "

            ' gs_DataProvider picks the literal style. SQL uses quoted dates and GUIDs; the other
            ' branch uses #-delimited dates and the {guid {...}} form of Access SQL.
            If gs_DataProvider = "SQL" Then
                ' A row applies when pDate falls inside its StartDate to EndDate range. A null
                ' bound leaves that side open, so a row with both bounds null applies on any date.
                strQuery = strQuery & "AND (StartDate <= '" & _
                                    MakeUSDATE(pDate) & "' OR StartDate IS NULL) "

                strQuery = strQuery & "AND (EndDate >= '" & _
                                    MakeUSDATE(pDate) & "' OR EndDate IS NULL) "

            Else

                strQuery = strQuery & "AND (StartDate <= #" & _
                                    MakeUSDATE(pDate) & "# OR StartDate IS NULL) "

                strQuery = strQuery & "AND (EndDate >= #" & _
                                    MakeUSDATE(pDate) & "# OR EndDate IS NULL) "

            End If


            strQuery = strQuery & "AND (EmployeeID='" & strEmpVendID.Trim() & "') " & _
                                "AND (ID='" & strID.Trim() & "')) "


            strQuery = strQuery & "HAVING (Sum(Units) > 0);"
            ' The control query runs on cnGlobal, not on the instance's connection.
            dtGroupID = gf_GetDataTable(strQuery, cnGlobal)

            ' Because of HAVING, any returned row already has a positive total; the DBNull checks
            ' below still guard each column.
            If (Not dtGroupID Is Nothing) AndAlso dtGroupID.Rows.Count > 0 Then

                If Not IsDBNull(dtGroupID.Rows(0).Item("Hours")) Then
                    ' The value goes to text here and back to Double further down; both
                    ' conversions follow the current culture.
                    strHours = dtGroupID.Rows(0).Item("Hours")
                Else : strHours = "0"
                End If

                ' Min and Max over the matching rows give the widest window: rows spanning days 10
                ' to 20 and 15 to 30 give a window from day 10 to day 30. If every StartDate is
                ' null, a fixed early date stands in; a null EndDate is likewise replaced by a
                ' fixed late date.
                If Not IsDBNull(dtGroupID.Rows(0).Item("mStartDate")) Then

                    strStartDate = dtGroupID.Rows(0).Item("mStartDate")
                Else
                    strStartDate = "01/01/1990"
                End If

                If Not IsDBNull(dtGroupID.Rows(0).Item("mEndDate")) Then

                    strEndDate = dtGroupID.Rows(0).Item("mEndDate")
                Else
                    strEndDate = "01/01/2090"
                End If


                ' For example, two direct rows of 10 and 5 hours give ControlHoursUnits of 15.
                If CType(strHours, Double) > 0 Then

                    ControlHoursUnitsPresent = True
                    ControlHoursUnits = CType(strHours, Double)

                    ' Logged hours come from TimeEntry for the same project, employee and
                    ' activity, within the window.
                    If IsExpense = 0 Then
                        'calculate the hours  already logged for the control hours

                        strQuery = "SELECT SUM(TimeEntry.aHours) FROM TimeEntry "
                        strQuery = strQuery & "WHERE ((ProjectID='" & strProjectID.Trim() & "') " & _
                                              "AND (EmployeeID='" & strEmpVendID.Trim() & "') "

                        If gs_DataProvider = "SQL" Then
                            strQuery = strQuery & "AND (TEDate >= '" & MakeUSDATE(strStartDate) & "') "
                            strQuery = strQuery & "AND (TEDate <= '" & MakeUSDATE(strEndDate) & "') "

                        Else
                            strQuery = strQuery & "AND (TEDate >= #" & MakeUSDATE(strStartDate) & "#) "
                            strQuery = strQuery & "AND (TEDate <= #" & MakeUSDATE(strEndDate) & "#) "

                        End If

                        strQuery = strQuery & "AND ActivityID='" & strID.Trim() & "' "

                        ' Leaves out the entry named by strTEELID, so the total covers only the
                        ' other entries.
                        If Not strTEELID = "" Then
                            If gs_DataProvider = "SQL" Then
                                strQuery = strQuery & "AND TEID <> '{" & strTEELID.Trim() & "}' "
                            Else
                                strQuery = strQuery & "AND TEID <> {guid {" & strTEELID.Trim() & "}} "

                            End If
                        End If


                        strQuery = strQuery & ");"


                    ElseIf IsExpense = -1 Then

                        ' In the expense branch, ExpenseLog units are summed for the same project,
                        ' employee and expense within the window.
                        strQuery = "SELECT SUM(ExpenseLog.ELUnits) FROM ExpenseLog "
                        strQuery = strQuery & "WHERE (ProjectID='" & strProjectID.Trim() & "' "


                        If gs_DataProvider = "SQL" Then
                            strQuery = strQuery & "AND (ELDate >= '" & MakeUSDATE(strStartDate) & "') "
                            strQuery = strQuery & "AND (ELDate <= '" & MakeUSDATE(strEndDate) & "') "
                        Else
                            strQuery = strQuery & "AND (ELDate >= #" & MakeUSDATE(strStartDate) & "#) "
                            strQuery = strQuery & "AND (ELDate <= #" & MakeUSDATE(strEndDate) & "#) "
                        End If

                        If gs_DataProvider = "SQL" Then

                            strQuery = strQuery & "AND EmployeeID='" & strEmpVendID.Trim() & "' AND ExpID='" & strID.Trim() & "' "
                            If Not strTEELID = "" Then
                                strQuery = strQuery & "AND ELID <> '{" & strTEELID.Trim() & "}' "

                            End If
                            strQuery = strQuery & ");"


                        Else

                            strQuery = strQuery & "AND EmployeeID='" & strEmpVendID.Trim() & "' AND ExpID='" & strID.Trim() & "' "
                            If Not strTEELID = "" Then
                                strQuery = strQuery & "AND ELID <> {guid {" & strTEELID.Trim() & "}} "

                            End If
                            strQuery = strQuery & ");"


                        End If

                    End If

                    ' The logged query runs on _Connection, and an empty string result counts as
                    ' nothing logged.
                    strScalar = gf_ExecuteQueryScalar(strQuery, _Connection)

                    If Not strScalar = "" Then
                        HoursUnitsAlreadyLogged = CType(strScalar, Double)
                    Else
                        HoursUnitsAlreadyLogged = 0
                    End If

                    ' A qualifying direct level ends the search, so the group levels below are not
                    ' consulted.
                    Exit Sub


                End If

            End If

            'Activity Group Level Control Hours
            If IsExpense = 0 Then

                ' Level two covers rows for this employee whose ID is an activity group containing
                ' strID, found through ActivityGroupDetail. These rows need IsItemGroup non-zero
                ' and IsEmployeeGroup zero.
                strQuery = "SELECT SUM(EmployeeProjectData.Units) as Hours, " & _
                            "Min(EmployeeProjectData.StartDate) as mStartDate, "

                strQuery = strQuery & "Max(EmployeeProjectData.EndDate) as mEndDate, " & _
                            "MAX(EmployeeProjectData.ID) AS AGXGID FROM EmployeeProjectData "

                strQuery = strQuery & "INNER JOIN ActivityGroupDetail ON EmployeeProjectData.ID = ActivityGroupDetail.AGID "

                strQuery = strQuery & "WHERE ((EmployeeProjectData.IsExpense= 0) AND (EmployeeProjectData.ProjectID='" & _
                                     strProjectID.Trim() & "') "

                strQuery = strQuery & "AND (EmployeeProjectData.EmployeeID='" & strEmpVendID.Trim() & "') "

                If gs_DataProvider = "SQL" Then
                    strQuery = strQuery & "AND (EmployeeProjectData.StartDate <= '" & _
                                          MakeUSDATE(pDate) & "' OR EmployeeProjectData.StartDate IS NULL) "

                    strQuery = strQuery & "AND (EmployeeProjectData.EndDate >= '" & _
                                         MakeUSDATE(pDate) & "' OR EmployeeProjectData.EndDate IS NULL) "

                Else
                    strQuery = strQuery & "AND (EmployeeProjectData.StartDate <= #" & _
                                          MakeUSDATE(pDate) & "# OR EmployeeProjectData.StartDate IS NULL) "

                    strQuery = strQuery & "AND (EmployeeProjectData.EndDate >= #" & _
                                         MakeUSDATE(pDate) & "# OR EmployeeProjectData.EndDate IS NULL) "
                End If

                strQuery = strQuery & "AND (EmployeeProjectData.IsEmployeeGroup = 0) AND (EmployeeProjectData.IsItemGroup <> 0) AND " & _
                                      "(ActivityGroupDetail.ActivityID = '" & strID.Trim() & "')) "

                strQuery = strQuery & "HAVING (Sum(Units) > 0);"

            Else

                ' From this level on, any non-zero IsExpense takes the expense path, matching
                ' through ExpenseGroupDetail instead.
                strQuery = "SELECT Sum(EmployeeProjectData.Units) as Hours, " & _
                            "Min(EmployeeProjectData.StartDate) as mStartDate, "

                strQuery = strQuery & "Max(EmployeeProjectData.EndDate) as mEndDate, " & _
                            "MAX(EmployeeProjectData.ID) AS AGXGID FROM EmployeeProjectData "

                strQuery = strQuery & "INNER JOIN ExpenseGroupDetail ON EmployeeProjectData.ID = ExpenseGroupDetail.XGID "

                strQuery = strQuery & "WHERE ((EmployeeProjectData.IsExpense= -1) AND (EmployeeProjectData.ProjectID='" & strProjectID.Trim() & "') "

                strQuery = strQuery & "AND (EmployeeID='" & strEmpVendID.Trim() & "') "

                If gs_DataProvider = "SQL" Then
                    strQuery = strQuery & "AND (EmployeeProjectData.StartDate <= '" & _
                                          MakeUSDATE(pDate) & "' OR EmployeeProjectData.StartDate IS NULL) "

                    strQuery = strQuery & "AND (EmployeeProjectData.EndDate >= '" & _
                                         MakeUSDATE(pDate) & "' OR EmployeeProjectData.EndDate IS NULL) "


                Else
                    strQuery = strQuery & "AND (EmployeeProjectData.StartDate <= #" & _
                                          MakeUSDATE(pDate) & "# OR EmployeeProjectData.StartDate IS NULL) "

                    strQuery = strQuery & "AND (EmployeeProjectData.EndDate >= #" & _
                                         MakeUSDATE(pDate) & "# OR EmployeeProjectData.EndDate IS NULL) "

                End If

                strQuery = strQuery & "AND (EmployeeProjectData.IsEmployeeGroup = 0) AND (EmployeeProjectData.IsItemGroup <> 0) AND " & _
                                    "(ExpenseGroupDetail.ExpID = '" & strID.Trim() & "')) "

                strQuery = strQuery & "HAVING (Sum(Units) > 0);"

            End If

            dtGroupID = Nothing
            ' The text run here is whichever of the two queries the branch above built.
            dtGroupID = gf_GetDataTable(strQuery, cnGlobal)

            If (Not dtGroupID Is Nothing) AndAlso dtGroupID.Rows.Count > 0 Then

                If Not IsDBNull(dtGroupID.Rows(0).Item("Hours")) Then
                    strHours = dtGroupID.Rows(0).Item("Hours")
                Else : strHours = "0"
                End If

                If Not IsDBNull(dtGroupID.Rows(0).Item("mStartDate")) Then

                    strStartDate = dtGroupID.Rows(0).Item("mStartDate")
                Else
                    strStartDate = "01/01/1990"

                End If

                If Not IsDBNull(dtGroupID.Rows(0).Item("mEndDate")) Then
                    strEndDate = dtGroupID.Rows(0).Item("mEndDate")

                Else
                    strEndDate = "01/01/2090"

                End If


                ' When several groups match, the control total adds the rows of all of them. The
                ' logged amount below, however, is counted only for the group with the greatest
                ' ID, which MAX(ID) picked.
                If CType(strHours, Double) > 0 Then

                    ControlHoursUnitsPresent = True
                    ControlHoursUnits = CType(strHours, Double)

                    If IsExpense = 0 Then
                        'calculate the hours already logged for the control hours

                        strAGXGID = dtGroupID.Rows(0).Item("AGXGID") & ""

                        ' Sums this employee's hours on this project for every activity in the
                        ' group within the window, so hours on any one activity count against the
                        ' whole group's limit.
                        strQuery = "SELECT Sum(TimeEntry.aHours) AS SumHours "

                        strQuery = strQuery & "FROM TimeEntry INNER JOIN ActivityGroupDetail " & _
                                             "ON TimeEntry.ActivityID = ActivityGroupDetail.ActivityID "

                        strQuery = strQuery & "WHERE (ActivityGroupDetail.AGID='" & EscapeLiteral(strAGXGID) & "') "

                        If gs_DataProvider = "SQL" Then

                            strQuery = strQuery & "AND (TimeEntry.TEDate >= '" & MakeUSDATE(strStartDate) & "') "
                            strQuery = strQuery & "AND (TimeEntry.TEDate <= '" & MakeUSDATE(strEndDate) & "') "

                        Else

                            strQuery = strQuery & "AND (TimeEntry.TEDate >= #" & MakeUSDATE(strStartDate) & "#) "
                            strQuery = strQuery & "AND (TimeEntry.TEDate <= #" & MakeUSDATE(strEndDate) & "#) "

                        End If

                        If Not strTEELID = "" Then
                            If gs_DataProvider = "SQL" Then
                                strQuery = strQuery & "AND (TimeEntry.TEID <> '{" & strTEELID.Trim() & "}') "
                            Else
                                strQuery = strQuery & "AND (TimeEntry.TEID <> {guid {" & strTEELID.Trim() & "}}) "
                            End If

                        End If

                        strQuery = strQuery & "AND (TimeEntry.ProjectID='" & strProjectID.Trim() & "') " & _
                                              "AND (TimeEntry.EmployeeID='" & strEmpVendID.Trim() & "');"


                    ElseIf IsExpense = -1 Then

                        strGXID = dtGroupID.Rows(0).Item("AGXGID") & ""

                        ' Expense counterpart: every expense in the group counts, for this
                        ' employee and project.
                        strQuery = "SELECT Sum(ExpenseLog.ELUnits) AS SumUnits "
                        strQuery = strQuery & "FROM ExpenseLog INNER JOIN ExpenseGroupDetail " & _
                                             "ON ExpenseLog.ExpID = ExpenseGroupDetail.ExpID "

                        strQuery = strQuery & "WHERE ((ExpenseGroupDetail.XGID='" & EscapeLiteral(strGXID) & "') "

                        If gs_DataProvider = "SQL" Then
                            strQuery = strQuery & "AND (ExpenseLog.ELDate >= '" & MakeUSDATE(strStartDate) & "') "
                            strQuery = strQuery & "AND (ExpenseLog.ELDate <= '" & MakeUSDATE(strEndDate) & "') "


                        Else
                            strQuery = strQuery & "AND (ExpenseLog.ELDate >= #" & MakeUSDATE(strStartDate) & "#) "
                            strQuery = strQuery & "AND (ExpenseLog.ELDate <= #" & MakeUSDATE(strEndDate) & "#) "

                        End If

                        If Not strTEELID = "" Then
                            If gs_DataProvider = "SQL" Then
                                strQuery = strQuery & "AND (ExpenseLog.ELID <> '{" & strTEELID.Trim() & "}') "
                            Else
                                strQuery = strQuery & "AND (ExpenseLog.ELID <> {guid {" & strTEELID.Trim() & "}}) "

                            End If

                        End If

                        strQuery = strQuery & "AND (ExpenseLog.ProjectID='" & strProjectID.Trim() & "') " & _
                                              "AND (ExpenseLog.EmployeeID='" & strEmpVendID.Trim() & "'));"

                    End If

                    ' As at level one, an empty result counts as zero, and the call ends once this
                    ' level qualifies.
                    strScalar = gf_ExecuteQueryScalar(strQuery, _Connection)

                    If Not strScalar = "" Then
                        HoursUnitsAlreadyLogged = CType(strScalar, Double)
                    Else
                        HoursUnitsAlreadyLogged = 0
                    End If
                    Exit Sub


                End If


            End If


            ' Employee Group Level Control Hours
            If IsExpense = 0 Then
                ' Level three covers rows whose EmployeeID is an employee group containing this
                ' employee, for exactly this ID, with IsEmployeeGroup non-zero and IsItemGroup
                ' zero. MAX(EmployeeID) picks one group when several match.
                strQuery = "SELECT SUM(EmployeeProjectData.Units) as Hours, " & _
                            "Min(EmployeeProjectData.StartDate) as mStartDate, "

                strQuery = strQuery & "Max(EmployeeProjectData.EndDate) as mEndDate, " & _
                        "MAX(EmployeeProjectData.EmployeeID) as EGID FROM EmployeeProjectData "

                strQuery = strQuery & "INNER JOIN EmployeeGroupDetail ON EmployeeProjectData.EmployeeID = EmployeeGroupDetail.EGID "

                strQuery = strQuery & "WHERE ((EmployeeProjectData.IsExpense= 0) AND (EmployeeProjectData.ProjectID='" & strProjectID.Trim() & "') " & _
                                    "AND (EmployeeGroupDetail.EmployeeID='" & strEmpVendID.Trim() & "') "

                If gs_DataProvider = "SQL" Then

                    strQuery = strQuery & "AND (EmployeeProjectData.StartDate <= '" & _
                                          MakeUSDATE(pDate) & "' OR EmployeeProjectData.StartDate IS NULL) "

                    strQuery = strQuery & "AND (EmployeeProjectData.EndDate >= '" & _
                                         MakeUSDATE(pDate) & "' OR EmployeeProjectData.EndDate IS NULL) "

                Else
                    strQuery = strQuery & "AND (EmployeeProjectData.StartDate <= #" & _
                                          MakeUSDATE(pDate) & "# OR EmployeeProjectData.StartDate IS NULL) "

                    strQuery = strQuery & "AND (EmployeeProjectData.EndDate >= #" & _
                                         MakeUSDATE(pDate) & "# OR EmployeeProjectData.EndDate IS NULL) "

                End If


                strQuery = strQuery & "AND (EmployeeProjectData.IsEmployeeGroup <> 0) AND (EmployeeProjectData.IsItemGroup = 0) AND " & _
                                      "(EmployeeProjectData.ID = '" & strID.Trim() & "')) "

                strQuery = strQuery & "HAVING (Sum(Units) > 0);"

            Else

                strQuery = "SELECT Sum(EmployeeProjectData.Units) as Hours, " & _
                            "Min(EmployeeProjectData.StartDate) as mStartDate, "

                strQuery = strQuery & "Max(EmployeeProjectData.EndDate) as mEndDate, " & _
                                    "MAX(EmployeeProjectData.EmployeeID) as EGID FROM EmployeeProjectData "

                strQuery = strQuery & "INNER JOIN EmployeeGroupDetail ON EmployeeProjectData.EmployeeID = EmployeeGroupDetail.EGID "

                strQuery = strQuery & "WHERE ((EmployeeProjectData.IsExpense= -1) AND (EmployeeProjectData.ProjectID='" & strProjectID.Trim() & "') " & _
                                     "AND (EmployeeGroupDetail.EmployeeID='" & strEmpVendID.Trim() & "') "

                If gs_DataProvider = "SQL" Then
                    strQuery = strQuery & "AND (EmployeeProjectData.StartDate <= '" & _
                                          MakeUSDATE(pDate) & "' OR EmployeeProjectData.StartDate IS NULL) "

                    strQuery = strQuery & "AND (EmployeeProjectData.EndDate >= '" & _
                                         MakeUSDATE(pDate) & "' OR EmployeeProjectData.EndDate IS NULL) "

                Else
                    strQuery = strQuery & "AND (EmployeeProjectData.StartDate <= #" & _
                                          MakeUSDATE(pDate) & "# OR EmployeeProjectData.StartDate IS NULL) "

                    strQuery = strQuery & "AND (EmployeeProjectData.EndDate >= #" & _
                                         MakeUSDATE(pDate) & "# OR EmployeeProjectData.EndDate IS NULL) "

                End If


                strQuery = strQuery & "AND (EmployeeProjectData.IsEmployeeGroup <> 0) AND (EmployeeProjectData.IsItemGroup = 0) AND " & _
                                     "(EmployeeProjectData.ID = '" & strID.Trim() & "')) "

                strQuery = strQuery & "HAVING (Sum(Units) > 0);"
            End If


            dtGroupID = Nothing
            dtGroupID = gf_GetDataTable(strQuery, cnGlobal)

            If (Not dtGroupID Is Nothing) AndAlso dtGroupID.Rows.Count > 0 Then

                If Not IsDBNull(dtGroupID.Rows(0).Item("Hours")) Then
                    strHours = dtGroupID.Rows(0).Item("Hours")
                Else
                    strHours = "0"
                End If

                If Not IsDBNull(dtGroupID.Rows(0).Item("mStartDate")) Then

                    strStartDate = dtGroupID.Rows(0).Item("mStartDate")
                Else
                    strStartDate = "01/01/1990"

                End If

                If Not IsDBNull(dtGroupID.Rows(0).Item("mEndDate")) Then
                    strEndDate = dtGroupID.Rows(0).Item("mEndDate")

                Else
                    strEndDate = "01/01/2090"

                End If


                If CType(strHours, Double) > 0 Then

                    ControlHoursUnitsPresent = True
                    ControlHoursUnits = CType(strHours, Double)

                    If IsExpense = 0 Then

                        'calculate the hours already logged for the control hours

                        strEGID = dtGroupID.Rows(0).Item("EGID") & ""

                        ' Counts the hours of every employee in the group for this project and
                        ' activity, so the group's members share one limit.
                        strQuery = "SELECT Sum(TimeEntry.aHours) AS SumHours "

                        strQuery = strQuery & "FROM TimeEntry INNER JOIN EmployeeGroupDetail " & _
                                             "ON TimeEntry.EmployeeID = EmployeeGroupDetail.EmployeeID "

                        strQuery = strQuery & "WHERE (EmployeeGroupDetail.EGID='" & EscapeLiteral(strEGID) & "') "

                        If gs_DataProvider = "SQL" Then

                            strQuery = strQuery & "AND (TimeEntry.TEDate >= '" & MakeUSDATE(strStartDate) & "') "
                            strQuery = strQuery & "AND (TimeEntry.TEDate <= '" & MakeUSDATE(strEndDate) & "') "


                        Else
                            strQuery = strQuery & "AND (TimeEntry.TEDate >= #" & MakeUSDATE(strStartDate) & "#) "
                            strQuery = strQuery & "AND (TimeEntry.TEDate <= #" & MakeUSDATE(strEndDate) & "#) "

                        End If

                        If Not strTEELID = "" Then
                            If gs_DataProvider = "SQL" Then
                                strQuery = strQuery & "AND (TimeEntry.TEID <> '{" & strTEELID.Trim() & "}') "
                            Else
                                strQuery = strQuery & "AND (TimeEntry.TEID <> {guid {" & strTEELID.Trim() & "}}) "
                            End If

                        End If

                        ' This level filters by the activity itself, not by employee, because
                        ' group membership already chose the employees.
                        strQuery = strQuery & "AND (TimeEntry.ProjectID='" & strProjectID.Trim() & "') " & _
                                                "AND (TimeEntry.ActivityID='" & strID.Trim() & "');"


                    ElseIf IsExpense = -1 Then


                        strEGID = dtGroupID.Rows(0).Item("EGID") & ""

                        ' Expense counterpart: every group member's units for this project and
                        ' expense count.
                        strQuery = "SELECT Sum(ExpenseLog.ELUnits) AS SumUnits "

                        strQuery = strQuery & "FROM ExpenseLog INNER JOIN EmployeeGroupDetail " & _
                                             "ON ExpenseLog.EmployeeID = EmployeeGroupDetail.EmployeeID "

                        strQuery = strQuery & "WHERE ((EmployeeGroupDetail.EGID='" & EscapeLiteral(strEGID) & "') "

                        If gs_DataProvider = "SQL" Then
                            strQuery = strQuery & "AND (ExpenseLog.ELDate >= '" & MakeUSDATE(strStartDate) & "') "
                            strQuery = strQuery & "AND (ExpenseLog.ELDate <= '" & MakeUSDATE(strEndDate) & "') "


                        Else
                            strQuery = strQuery & "AND (ExpenseLog.ELDate >= #" & MakeUSDATE(strStartDate) & "#) "
                            strQuery = strQuery & "AND (ExpenseLog.ELDate <= #" & MakeUSDATE(strEndDate) & "#) "

                        End If

                        If Not strTEELID = "" Then
                            If gs_DataProvider = "SQL" Then
                                strQuery = strQuery & "AND (ExpenseLog.ELID <> '{" & strTEELID.Trim() & "}') "
                            Else
                                strQuery = strQuery & "AND (ExpenseLog.ELID <> {guid {" & strTEELID.Trim() & "}}) "

                            End If

                        End If


                        strQuery = strQuery & "AND (ExpenseLog.ProjectID='" & strProjectID.Trim() & "') " & _
                                           "AND (ExpenseLog.ExpID ='" & strID.Trim() & "'));"

                    End If

                    strScalar = gf_ExecuteQueryScalar(strQuery, _Connection)

                    If Not strScalar = "" Then
                        HoursUnitsAlreadyLogged = CType(strScalar, Double)
                    Else
                        HoursUnitsAlreadyLogged = 0
                    End If
                    Exit Sub

                End If

            End If

            ' Employee Group with (Expense Group / Activity Group) Level Control Hours

            If IsExpense = 0 Then

                ' Level four covers rows that name both an employee group containing this employee
                ' and an activity group containing strID, joined through both detail tables.
                strQuery = "SELECT SUM(EmployeeProjectData.Units) as Hours, " & _
                            "Min(EmployeeProjectData.StartDate) as mStartDate, "

                strQuery = strQuery & "Max(EmployeeProjectData.EndDate) as mEndDate, " & _
                        "MAX(EmployeeProjectData.EmployeeID) as EGID, MAX(EmployeeProjectData.ID) AS AGXGID FROM (EmployeeProjectData "

                strQuery = strQuery & "INNER JOIN EmployeeGroupDetail ON EmployeeProjectData.EmployeeID = EmployeeGroupDetail.EGID) "
                strQuery = strQuery & "INNER JOIN ActivityGroupDetail ON EmployeeProjectData.ID = ActivityGroupDetail.AGID "

                strQuery = strQuery & "WHERE ((EmployeeProjectData.IsExpense= 0) AND (EmployeeProjectData.ProjectID='" & strProjectID.Trim() & "') " & _
                                      "AND (EmployeeGroupDetail.EmployeeID='" & strEmpVendID.Trim() & "') "

                If gs_DataProvider = "SQL" Then
                    strQuery = strQuery & "AND (EmployeeProjectData.StartDate <= '" & _
                                          MakeUSDATE(pDate) & "' OR EmployeeProjectData.StartDate IS NULL) "

                    strQuery = strQuery & "AND (EmployeeProjectData.EndDate >= '" & _
                                         MakeUSDATE(pDate) & "' OR EmployeeProjectData.EndDate IS NULL) "

                Else
                    strQuery = strQuery & "AND (EmployeeProjectData.StartDate <= #" & _
                                          MakeUSDATE(pDate) & "# OR EmployeeProjectData.StartDate IS NULL) "

                    strQuery = strQuery & "AND (EmployeeProjectData.EndDate >= #" & _
                                         MakeUSDATE(pDate) & "# OR EmployeeProjectData.EndDate IS NULL) "

                End If

                strQuery = strQuery & "AND (EmployeeProjectData.IsEmployeeGroup <> 0) AND (EmployeeProjectData.IsItemGroup <> 0) AND " & _
                                    "(ActivityGroupDetail.ActivityID = '" & strID.Trim() & "')) "

                strQuery = strQuery & "HAVING (Sum(Units) > 0);"

            Else

                strQuery = "SELECT SUM(EmployeeProjectData.Units) as Hours, " & _
                           "Min(EmployeeProjectData.StartDate) as mStartDate, "

                strQuery = strQuery & "Max(EmployeeProjectData.EndDate) as mEndDate, " & _
                        "MAX(EmployeeProjectData.EmployeeID) as EGID, MAX(EmployeeProjectData.ID) AS AGXGID FROM (EmployeeProjectData "

                strQuery = strQuery & "INNER JOIN EmployeeGroupDetail ON EmployeeProjectData.EmployeeID = EmployeeGroupDetail.EGID) "
                strQuery = strQuery & "INNER JOIN ExpenseGroupDetail ON EmployeeProjectData.ID = ExpenseGroupDetail.XGID "

                strQuery = strQuery & "WHERE ((EmployeeProjectData.IsExpense= -1) AND (EmployeeProjectData.ProjectID='" & strProjectID.Trim() & "') " & _
                                     "AND (EmployeeGroupDetail.EmployeeID='" & strEmpVendID.Trim() & "') "

                If gs_DataProvider = "SQL" Then
                    strQuery = strQuery & "AND (EmployeeProjectData.StartDate <= '" & _
                                          MakeUSDATE(pDate) & "' OR EmployeeProjectData.StartDate IS NULL) "

                    strQuery = strQuery & "AND (EmployeeProjectData.EndDate >= '" & _
                                         MakeUSDATE(pDate) & "' OR EmployeeProjectData.EndDate IS NULL) "

                Else
                    strQuery = strQuery & "AND (EmployeeProjectData.StartDate <= #" & _
                                          MakeUSDATE(pDate) & "# OR EmployeeProjectData.StartDate IS NULL) "

                    strQuery = strQuery & "AND (EmployeeProjectData.EndDate >= #" & _
                                         MakeUSDATE(pDate) & "# OR EmployeeProjectData.EndDate IS NULL) "

                End If


                ' The expense variant requires both flags to equal -1, whereas the time variant
                ' above accepts any non-zero value.
                strQuery = strQuery & "AND (EmployeeProjectData.IsEmployeeGroup = -1) AND (EmployeeProjectData.IsItemGroup = -1) AND " & _
                                       "(ExpenseGroupDetail.ExpID = '" & strID.Trim() & "')) "

                strQuery = strQuery & "HAVING (Sum(Units) > 0);"
            End If

            dtGroupID = Nothing
            dtGroupID = gf_GetDataTable(strQuery, cnGlobal)

            If (Not dtGroupID Is Nothing) AndAlso dtGroupID.Rows.Count > 0 Then

                If Not IsDBNull(dtGroupID.Rows(0).Item("Hours")) Then
                    strHours = dtGroupID.Rows(0).Item("Hours")
                Else
                    strHours = "0"
                End If

                If Not IsDBNull(dtGroupID.Rows(0).Item("mStartDate")) Then

                    strStartDate = dtGroupID.Rows(0).Item("mStartDate")
                Else
                    strStartDate = "01/01/1990"

                End If

                If Not IsDBNull(dtGroupID.Rows(0).Item("mEndDate")) Then
                    strEndDate = dtGroupID.Rows(0).Item("mEndDate")

                Else
                    strEndDate = "01/01/2090"

                End If

                If CType(strHours, Double) > 0 Then

                    ControlHoursUnitsPresent = True
                    ControlHoursUnits = CType(strHours, Double)

                    If IsExpense = 0 Then

                        'calculate the hours already logged for the control hours

                        strEGID = dtGroupID.Rows(0).Item("EGID") & ""
                        strAGXGID = dtGroupID.Rows(0).Item("AGXGID") & ""

                        ' Counts the hours of every group member on every activity in the group
                        ' for this project, within the window.
                        strQuery = "SELECT Sum(TimeEntry.aHours) AS SumHours "
                        strQuery = strQuery & "FROM (TimeEntry INNER JOIN EmployeeGroupDetail " & _
                                             "ON TimeEntry.EmployeeID = EmployeeGroupDetail.EmployeeID) "
                        strQuery = strQuery & "INNER JOIN ActivityGroupDetail ON TimeEntry.ActivityID = ActivityGroupDetail.ActivityID "


                        strQuery = strQuery & "WHERE (EmployeeGroupDetail.EGID='" & EscapeLiteral(strEGID) & "') "
                        strQuery = strQuery & "AND (ActivityGroupDetail.AGID='" & EscapeLiteral(strAGXGID) & "') "

                        If gs_DataProvider = "SQL" Then
                            strQuery = strQuery & "AND (TimeEntry.TEDate >= '" & MakeUSDATE(strStartDate) & "') "
                            strQuery = strQuery & "AND (TimeEntry.TEDate <= '" & MakeUSDATE(strEndDate) & "') "

                        Else
                            strQuery = strQuery & "AND (TimeEntry.TEDate >= #" & MakeUSDATE(strStartDate) & "#) "
                            strQuery = strQuery & "AND (TimeEntry.TEDate <= #" & MakeUSDATE(strEndDate) & "#) "

                        End If

                        If Not strTEELID = "" Then
                            If gs_DataProvider = "SQL" Then
                                strQuery = strQuery & "AND (TimeEntry.TEID <> '{" & strTEELID.Trim() & "}') "
                            Else
                                strQuery = strQuery & "AND (TimeEntry.TEID <> {guid {" & strTEELID.Trim() & "}}) "
                            End If
                        End If

                        strQuery = strQuery & "AND (TimeEntry.ProjectID='" & strProjectID.Trim() & "');"


                    ElseIf IsExpense = -1 Then

                        strEGID = dtGroupID.Rows(0).Item("EGID") & ""
                        strGXID = dtGroupID.Rows(0).Item("AGXGID") & ""

                        ' Expense counterpart: every group member's units on every expense in the
                        ' group, for this project.
                        strQuery = "SELECT Sum(ExpenseLog.ELUnits) AS SumUnits "

                        strQuery = strQuery & "FROM (ExpenseLog INNER JOIN EmployeeGroupDetail " & _
                                             "ON ExpenseLog.EmployeeID = EmployeeGroupDetail.EmployeeID) "

                        strQuery = strQuery & "INNER JOIN ExpenseGroupDetail ON ExpenseLog.ExpID = ExpenseGroupDetail.ExpID "

                        strQuery = strQuery & "WHERE ((EmployeeGroupDetail.EGID='" & EscapeLiteral(strEGID) & "') "
                        strQuery = strQuery & "AND (ExpenseGroupDetail.XGID='" & EscapeLiteral(strGXID) & "') "

                        If gs_DataProvider = "SQL" Then
                            strQuery = strQuery & "AND (ExpenseLog.ELDate >= '" & MakeUSDATE(strStartDate) & "') "
                            strQuery = strQuery & "AND (ExpenseLog.ELDate <= '" & MakeUSDATE(strEndDate) & "') "

                        Else
                            strQuery = strQuery & "AND (ExpenseLog.ELDate >= #" & MakeUSDATE(strStartDate) & "#) "
                            strQuery = strQuery & "AND (ExpenseLog.ELDate <= #" & MakeUSDATE(strEndDate) & "#) "

                        End If

                        If Not strTEELID = "" Then
                            If gs_DataProvider = "SQL" Then
                                strQuery = strQuery & "AND (ExpenseLog.ELID <> '{" & strTEELID.Trim() & "}') "
                            Else
                                strQuery = strQuery & "AND (ExpenseLog.ELID <> {guid {" & strTEELID.Trim() & "}}) "

                            End If
                        End If

                        strQuery = strQuery & "AND (ExpenseLog.ProjectID='" & strProjectID.Trim() & "'));"

                    End If

                    strScalar = gf_ExecuteQueryScalar(strQuery, _Connection)

                    If Not strScalar = "" Then
                        HoursUnitsAlreadyLogged = CType(strScalar, Double)
                    Else
                        HoursUnitsAlreadyLogged = 0
                    End If

                    Exit Sub

                End If

            End If

            ' Reached only when no level had a positive total. ControlHoursUnits and
            ' HoursUnitsAlreadyLogged then keep whatever values the caller passed in.
            ControlHoursUnitsPresent = False


        Catch ex As Exception
            ' A bare Throw rethrows with the original stack trace, so callers see parse,
            ' conversion and database errors where they arose.
            Throw
        End Try

    End Sub

#End Region


End Class
End Namespace
