' Stand-in for SQL Server and its drivers (OLE DB provider SQLOLEDB, SqlClient), over PostgreSQL
' through Npgsql. The classes here do the work; OleDb.vb and SqlClient.vb give them the names the
' code calls. SQL goes through TSqlRewriter; each database gets sqlserver-compat.sql (embedded in
' the assembly) the first time a connection opens on it. Settings: WEBSUITE_PGPORT (default 5432),
' WEBSUITE_PGUSER (role for Integrated Security, default sa).
Imports System.Data.Common
Imports Npgsql
Imports NpgsqlTypes

Namespace Global.SqlServerStandIn

    Public MustInherit Class StandInConnection
        Inherits DbConnection

        Private _cs As String = "", _db As String = "", _src As String = "", _jet As Boolean
        Friend Pg As NpgsqlConnection
        Friend PgConnectionString As String
        Friend DbNames As Dictionary(Of String, String)

        ' Databases set up in this process, with the spelling of their names (lower case -> as created).
        Private Shared ReadOnly NameMaps As New Dictionary(Of String, Dictionary(Of String, String))

        ' numeric is read by StandInNumericHandler.
        Shared Sub New()
            NpgsqlConnection.GlobalTypeMapper.AddMapping(New TypeMapping.NpgsqlTypeMappingBuilder With {
                .PgTypeName = "numeric", .NpgsqlDbType = NpgsqlDbType.Numeric, .DbTypes = {DbType.Decimal, DbType.VarNumeric},
                .ClrTypes = {GetType(Decimal)}, .InferredDbType = DbType.Decimal, .TypeHandlerFactory = New StandInNumericFactory}.Build())
        End Sub

        Public Overrides Property ConnectionString As String
            Get
                Return _cs
            End Get
            Set(value As String)
                _cs = If(value, "")
                Dim b As New DbConnectionStringBuilder With {.ConnectionString = _cs}
                Dim provider = Key(b, "Provider").ToLowerInvariant()
                _jet = provider.Contains("jet") OrElse provider.Contains("ace.oledb")
                _src = Key(b, "Data Source", "Server", "Address")
                _db = Key(b, "Initial Catalog", "Database")
                ' Only the host is kept: a named instance after a backslash or a port after a
                ' comma is dropped, where the drivers connect to that instance or port; the port
                ' always comes from the setting.
                Dim host = _src.Split("\"c, ","c)(0)
                If host = "" OrElse host = "." OrElse host.ToLowerInvariant() = "(local)" Then host = "localhost"
                Dim user = Key(b, "User ID", "UID", "User")
                Dim integrated = Array.IndexOf({"sspi", "true", "yes"}, Key(b, "Integrated Security", "Trusted_Connection").ToLowerInvariant()) >= 0
                If user = "" OrElse integrated Then user = If(Environment.GetEnvironmentVariable("WEBSUITE_PGUSER"), "sa")
                ' An empty Initial Catalog or master opens PostgreSQL's postgres database, while
                ' Database still reports the name as given (empty or master).
                Dim pg As New NpgsqlConnectionStringBuilder With {
                    .Host = host, .Port = CInt(If(Environment.GetEnvironmentVariable("WEBSUITE_PGPORT"), "5432")),
                    .Database = If(_db = "" OrElse _db.ToLowerInvariant() = "master", "postgres", _db),
                    .Username = user, .Password = Key(b, "Password", "PWD"), .Enlist = False,  ' the code runs in no TransactionScope
                    .MaxPoolSize = If(TypeOf Me Is OleDb.OleDbConnection, 1000, 100)}
                ' SQLOLEDB's pooling sets no limit on open connections (each signed-in session holds one, cnGlobal);
                ' SqlClient's is 100, as is Npgsql's, past which Open waits 15 s and fails. PostgreSQL takes 1000 (start.sh).
                PgConnectionString = pg.ConnectionString
            End Set
        End Property

        Private Shared Function Key(b As DbConnectionStringBuilder, ParamArray keys() As String) As String
            For Each k In keys
                If b.ContainsKey(k) Then Return CStr(b(k)).Trim()
            Next
            Return ""
        End Function

        Public Overrides ReadOnly Property Database As String
            Get
                Return _db
            End Get
        End Property

        Public Overrides ReadOnly Property DataSource As String
            Get
                Return _src
            End Get
        End Property

        Public Overrides ReadOnly Property ServerVersion As String
            Get
                ' This is PostgreSQL's version string, not SQL Server's; before the first Open, Pg
                ' is Nothing and this throws NullReferenceException, where the drivers throw
                ' InvalidOperationException on a closed connection.
                Return Pg.ServerVersion
            End Get
        End Property

        Public Overrides ReadOnly Property State As ConnectionState
            Get
                Return If(Pg Is Nothing, ConnectionState.Closed, Pg.State)
            End Get
        End Property

        ' The driver's own exception type for a failure.
        Protected Friend Overridable Function Failure(ex As Exception) As Exception
            Return ex
        End Function

        Public Overrides Sub Open()
            If _jet Then Throw Failure(New NotSupportedException("Access data files are not supported"))
            If State = ConnectionState.Open Then Throw New InvalidOperationException("The connection is already open.")
            Pg = New NpgsqlConnection(PgConnectionString)
            Try
                Pg.Open()
                SetUp()
            Catch ex As NpgsqlException
                Throw Failure(ex)
            End Try
        End Sub

        ' Runs sqlserver-compat.sql once per database (it ends by creating ss_names) and loads the
        ' spelling of the names that the schema script created.
        Private Sub SetUp()
            Dim key = PgConnectionString.Split(";"c).Where(Function(p) Not p.StartsWith("Password", StringComparison.OrdinalIgnoreCase)).Aggregate(Function(a, b) a & ";" & b)
            SyncLock NameMaps
                If Not NameMaps.TryGetValue(key, DbNames) Then
                    Using c As New NpgsqlCommand("SELECT to_regclass('ss_names') IS NULL", Pg)
                        If CBool(c.ExecuteScalar()) Then
                            Using s = GetType(StandInConnection).Assembly.GetManifestResourceStream("sqlserver-compat.sql"), r As New IO.StreamReader(s)
                                c.CommandText = r.ReadToEnd()
                            End Using
                            c.ExecuteNonQuery()
                            Pg.ReloadTypes()  ' citext is new; pooled connections opened before it are dropped
                            NpgsqlConnection.ClearPool(Pg)
                        End If
                    End Using
                    DbNames = New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
                    Using c As New NpgsqlCommand("SELECT lname, name FROM ss_names", Pg), r = c.ExecuteReader()
                        While r.Read() : DbNames(r.GetString(0)) = r.GetString(1) : End While
                    End Using
                    NameMaps(key) = DbNames
                End If
            End SyncLock
        End Sub

        ' Keeps the spelling of names that a CREATE TABLE/VIEW made.
        Friend Sub RecordNames(pc As NpgsqlConnection, names As List(Of String))
            Using c As New NpgsqlCommand("INSERT INTO ss_names SELECT lower(n), n FROM unnest(@n) n ON CONFLICT (lname) DO NOTHING", pc)
                c.Parameters.AddWithValue("n", names.ToArray())
                c.ExecuteNonQuery()
            End Using
            SyncLock NameMaps
                For Each n In names
                    If Not DbNames.ContainsKey(n) Then DbNames(n) = n
                Next
            End SyncLock
        End Sub

        Friend Function MapName(n As String, sqlNames As Dictionary(Of String, String)) As String
            Dim s As String = Nothing
            If n = "?column?" Then Return ""
            If sqlNames IsNot Nothing AndAlso sqlNames.TryGetValue(n, s) Then Return s
            SyncLock NameMaps
                If DbNames IsNot Nothing AndAlso DbNames.TryGetValue(n, s) Then Return s
            End SyncLock
            Return n
        End Function

        Public Overrides Sub Close()
            If Pg IsNot Nothing Then Pg.Close()
        End Sub

        Public Overrides Sub ChangeDatabase(databaseName As String)
            Pg.ChangeDatabase(databaseName)
        End Sub

        Protected Overrides Function BeginDbTransaction(isolationLevel As IsolationLevel) As DbTransaction
            ' Hands back Npgsql's transaction, not an OleDbTransaction or SqlTransaction, so code
            ' that casts it to either type gets an InvalidCastException.
            Return Pg.BeginTransaction(isolationLevel)
        End Function

        ' GetSchema("Tables"): column 2 is TABLE_NAME, as OLE DB gives it.
        Public Overrides Function GetSchema(collectionName As String) As DataTable
            Dim t = Pg.GetSchema(collectionName)
            If t.Columns.Contains("table_name") Then
                For Each r As DataRow In t.Rows
                    r("table_name") = MapName(CStr(r("table_name")), Nothing)
                Next
            End If
            Return t
        End Function

        ' Dispose(False) is the finalizer's: a connection the program drops without closing goes back to the pool
        ' when it is collected, as OleDb's does. Its Npgsql connection is still held by Npgsql's pool, so it is
        ' whole then; an exception there would end the process.
        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing AndAlso Pg IsNot Nothing Then
                Pg.Dispose()
            ElseIf Pg IsNot Nothing Then
                Try
                    Pg.Close()
                Catch ex As Exception
                End Try
            End If
            MyBase.Dispose(disposing)
        End Sub
    End Class

    ' numeric as SQL Server hands it back: PostgreSQL keeps every digit of a product or quotient
    ' (TEBillRate*(1+TETax1/100)*TEHours has a scale of 28), where SQL Server's decimal(38, s) cuts the
    ' scale to 6; a value past System.Decimal's 28-29 digits is read rounded to 6 places, not refused.
    Friend Class StandInNumericHandler
        Inherits TypeHandlers.NumericHandlers.NumericHandler

        Public Sub New(t As PostgresTypes.PostgresType)
            MyBase.New(t)
        End Sub

        ' Binary numeric: digit count, weight of the first digit, sign, scale, then base-10000 digits.
        Public Overrides Function Read(buf As NpgsqlReadBuffer, len As Integer, Optional fd As BackendMessages.FieldDescription = Nothing) As Decimal
            Dim n = buf.ReadInt16(), weight = buf.ReadInt16(), sign = buf.ReadUInt16(), scale = buf.ReadInt16()
            ' Errors as NpgsqlSafeReadException: the value was read whole, the connection stays usable.
            If sign = &HC000US Then Throw New TypeHandling.NpgsqlSafeReadException(New InvalidCastException("Numeric NaN not supported by System.Decimal"))
            Dim digits As New System.Text.StringBuilder
            For i = 1 To n : digits.Append(buf.ReadInt16().ToString("0000")) : Next
            Dim point = 4 * (weight + 1)
            If point <= 0 Then digits.Insert(0, "0", 1 - point) : point = 1
            If digits.Length < point + scale Then digits.Append("0"c, point + scale - digits.Length)
            Dim d As Decimal
            Try
                d = Decimal.Parse(If(sign = &H4000US, "-", "") & digits.ToString(0, point) & If(scale > 0, "." & digits.ToString(point, scale), ""),
                                  Globalization.NumberStyles.Number, Globalization.CultureInfo.InvariantCulture)
            Catch ex As OverflowException
                Throw New TypeHandling.NpgsqlSafeReadException(ex)
            End Try
            ' A value that fits a Decimal keeps PostgreSQL's whole scale (up to 28 places), more
            ' than SQL Server's 6; it is cut to 6 only when Parse had to drop digits, so that the
            ' Decimal's scale is below the wire scale. For example, 0 followed by a point and
            ' thirty 3s (scale 30) parses to 28 places, below 30, and is read as 0.333333.
            If (Decimal.GetBits(d)(3) >> 16 And 255) < scale Then d = Math.Round(d, 6, MidpointRounding.AwayFromZero)
            Return d
        End Function
    End Class

    Friend Class StandInNumericFactory
        Inherits TypeHandling.NpgsqlTypeHandlerFactory(Of Decimal)

        Public Overrides Function Create(t As PostgresTypes.PostgresType, c As NpgsqlConnection) As TypeHandling.NpgsqlTypeHandler(Of Decimal)
            Return New StandInNumericHandler(t)
        End Function
    End Class

    Public Class StandInParameter
        Inherits DbParameter
        ''' <summary>
        ''' Returns only what was set (AnsiString, the enum's first member, until then), where the
        ''' drivers infer it from Value; ToPg reads neither this nor Size.
        ''' </summary>
        Public Overrides Property DbType As DbType
        Public Overrides Property Direction As ParameterDirection = ParameterDirection.Input
        Public Overrides Property IsNullable As Boolean
        Public Overrides Property ParameterName As String = ""
        Public Overrides Property Size As Integer
        Public Overrides Property SourceColumn As String = ""
        Public Overrides Property SourceColumnNullMapping As Boolean
        Public Overrides Property SourceVersion As DataRowVersion = DataRowVersion.Current
        Public Overrides Property Value As Object
        ''' <summary>
        ''' Kept for Add(name, type) but never read: ToPg types the value by its .NET type alone,
        ''' with text and nulls left untyped, so unlike the drivers a declared type does not convert
        ''' the value.
        ''' </summary>
        Public Property OleDbType As OleDb.OleDbType

        ''' <summary>
        ''' Does nothing here, where the drivers set DbType back to the type that Value implies.
        ''' </summary>
        Public Overrides Sub ResetDbType()
        End Sub

        ' As PostgreSQL takes it: yes/no as -1/0; text untyped, so PostgreSQL reads it as a literal
        ' of the column's type (uuid, date, citext), as SQL Server converts it.
        Friend Function ToPg(name As String) As NpgsqlParameter
            Dim v = If(Value, DBNull.Value)
            If TypeOf v Is Boolean Then v = CShort(If(CBool(v), -1, 0))
            If TypeOf v Is Char Then v = v.ToString()
            Dim p As New NpgsqlParameter(name, v)
            If TypeOf v Is String OrElse TypeOf v Is DBNull Then p.NpgsqlDbType = NpgsqlDbType.Unknown
            Return p
        End Function
    End Class

    Public Class StandInParameterCollection
        Inherits DbParameterCollection
        Private ReadOnly _list As New List(Of DbParameter)

        Public Overloads Function Add(name As String, type As OleDb.OleDbType) As StandInParameter
            Return Add(New StandInParameter With {.ParameterName = name, .OleDbType = type})
        End Function

        Public Overloads Function Add(p As StandInParameter) As StandInParameter
            _list.Add(p)
            Return p
        End Function

        Public Function AddWithValue(name As String, value As Object) As StandInParameter
            Return Add(New StandInParameter With {.ParameterName = name, .Value = value})
        End Function

        Public Overrides ReadOnly Property Count As Integer
            Get
                Return _list.Count
            End Get
        End Property
        Public Overrides ReadOnly Property SyncRoot As Object
            Get
                Return _list
            End Get
        End Property
        Public Overrides ReadOnly Property IsFixedSize As Boolean
            Get
                Return False
            End Get
        End Property
        Public Overrides ReadOnly Property IsReadOnly As Boolean
            Get
                Return False
            End Get
        End Property
        Public Overrides ReadOnly Property IsSynchronized As Boolean
            Get
                Return False
            End Get
        End Property
        Public Overloads Overrides Function Add(value As Object) As Integer
            _list.Add(CType(value, DbParameter))
            Return _list.Count - 1
        End Function
        Public Overrides Sub AddRange(values As Array)
            For Each v In values : Add(v) : Next
        End Sub
        Public Overrides Sub Clear()
            _list.Clear()
        End Sub
        Public Overloads Overrides Function Contains(value As Object) As Boolean
            Return _list.Contains(CType(value, DbParameter))
        End Function
        Public Overloads Overrides Function Contains(value As String) As Boolean
            Return IndexOf(value) >= 0
        End Function
        Public Overrides Sub CopyTo(array As Array, index As Integer)
            CType(_list, ICollection).CopyTo(array, index)
        End Sub
        Public Overrides Function GetEnumerator() As IEnumerator
            Return _list.GetEnumerator()
        End Function
        Protected Overloads Overrides Function GetParameter(index As Integer) As DbParameter
            Return _list(index)
        End Function
        Protected Overloads Overrides Function GetParameter(parameterName As String) As DbParameter
            ' For a name that is not in the list, IndexOf gives -1 and List throws
            ' ArgumentOutOfRangeException, as it does in RemoveAt and SetParameter by name; the
            ' drivers' collections throw IndexOutOfRangeException there.
            Return _list(IndexOf(parameterName))
        End Function
        Public Overloads Overrides Function IndexOf(value As Object) As Integer
            Return _list.IndexOf(CType(value, DbParameter))
        End Function
        Public Overloads Overrides Function IndexOf(parameterName As String) As Integer
            Return _list.FindIndex(Function(p) String.Equals(p.ParameterName, parameterName, StringComparison.OrdinalIgnoreCase))
        End Function
        Public Overrides Sub Insert(index As Integer, value As Object)
            _list.Insert(index, CType(value, DbParameter))
        End Sub
        Public Overrides Sub Remove(value As Object)
            _list.Remove(CType(value, DbParameter))
        End Sub
        Public Overloads Overrides Sub RemoveAt(index As Integer)
            _list.RemoveAt(index)
        End Sub
        Public Overloads Overrides Sub RemoveAt(parameterName As String)
            _list.RemoveAt(IndexOf(parameterName))
        End Sub
        Protected Overloads Overrides Sub SetParameter(index As Integer, value As DbParameter)
            _list(index) = value
        End Sub
        Protected Overloads Overrides Sub SetParameter(parameterName As String, value As DbParameter)
            _list(IndexOf(parameterName)) = value
        End Sub
    End Class

    Public MustInherit Class StandInCommand
        Inherits DbCommand

        Private ReadOnly _params As New StandInParameterCollection
        Public Overrides Property CommandText As String = ""
        Public Overrides Property CommandTimeout As Integer = 30
        Public Overrides Property CommandType As CommandType = CommandType.Text
        Public Overrides Property DesignTimeVisible As Boolean
        Public Overrides Property UpdatedRowSource As UpdateRowSource
        Public Shadows Property Connection As StandInConnection
        ''' <summary>
        ''' When set, this is only passed on to Npgsql: the drivers throw when the connection has an
        ''' open transaction and this is not set, but no such check is made here.
        ''' </summary>
        Protected Overrides Property DbTransaction As DbTransaction

        Protected Overrides Property DbConnection As DbConnection
            Get
                Return Connection
            End Get
            Set(value As DbConnection)
                Connection = CType(value, StandInConnection)
            End Set
        End Property

        Public Shadows ReadOnly Property Parameters As StandInParameterCollection
            Get
                Return _params
            End Get
        End Property

        Protected Overrides ReadOnly Property DbParameterCollection As DbParameterCollection
            Get
                Return _params
            End Get
        End Property

        Protected Friend MustOverride Function NewReader(c As NpgsqlCommand, cn As StandInConnection, names As Dictionary(Of String, String), behavior As CommandBehavior) As StandInReader

        ''' <summary>
        ''' Does nothing here, where the drivers ask the server to stop the running command.
        ''' </summary>
        Public Overrides Sub Cancel()
        End Sub

        ''' <summary>
        ''' Does nothing here, so each run sends the rewritten SQL afresh, where SqlClient prepares
        ''' the statement on the server.
        ''' </summary>
        Public Overrides Sub Prepare()
        End Sub

        Protected Overrides Function CreateDbParameter() As DbParameter
            Return New StandInParameter
        End Function

        ' The PostgreSQL command: rewritten SQL, "?" parameters in order as @p1.., named ones by name.
        Private Function Build(ByRef rw As TSqlRewriter) As NpgsqlCommand
            rw = New TSqlRewriter(CommandText)
            Dim c As New NpgsqlCommand(rw.Sql, Connection.Pg) With {.CommandTimeout = CommandTimeout}
            If DbTransaction IsNot Nothing Then c.Transaction = CType(DbTransaction, NpgsqlTransaction)
            If CommandType = CommandType.StoredProcedure Then c.CommandType = CommandType.StoredProcedure
            For i = 0 To _params.Count - 1
                Dim p = CType(_params(i), StandInParameter)
                If rw.ParamCount > 0 AndAlso i >= rw.ParamCount Then Exit For
                c.Parameters.Add(p.ToPg(If(rw.ParamCount > 0, "p" & (i + 1), p.ParameterName.TrimStart("@"c))))
            Next
            Return c
        End Function

        Private Function Run(Of T)(f As Func(Of NpgsqlCommand, T)) As T
            Dim rw As TSqlRewriter = Nothing
            Try
                Using c = Build(rw)
                    Dim r = f(c)
                    If rw.DdlNames.Count > 0 Then Connection.RecordNames(c.Connection, rw.DdlNames)
                    Return r
                End Using
            Catch ex As NpgsqlException
                Throw Connection.Failure(ex)
            End Try
        End Function

        Public Overrides Function ExecuteNonQuery() As Integer
            Return Run(Function(c) c.ExecuteNonQuery())
        End Function

        Public Overrides Function ExecuteScalar() As Object
            Return Run(Function(c) c.ExecuteScalar())
        End Function

        Public Shadows Function ExecuteReader() As StandInReader
            Return ExecuteReader(CommandBehavior.Default)
        End Function

        Public Shadows Function ExecuteReader(behavior As CommandBehavior) As StandInReader
            Return CType(ExecuteDbDataReader(behavior), StandInReader)
        End Function

        Protected Overrides Function ExecuteDbDataReader(behavior As CommandBehavior) As DbDataReader
            Dim rw As TSqlRewriter = Nothing
            Try
                Dim c = Build(rw)
                Return NewReader(c, Connection, rw.Names, behavior)
            Catch ex As NpgsqlException
                Throw Connection.Failure(ex)
            End Try
        End Function
    End Class

    ' Hands columns back under the names the SQL (or the schema script) spells. The rows are read in full when the
    ' command runs (the data files are small), so that the connection is free for the next command at once, read
    ' or not, closed or not: SQLOLEDB runs a command given while a result is still being read on an extra connection
    ' that goes with that result, and code written for it leaves readers open.
    Public MustInherit Class StandInReader
        Inherits DbDataReader

        Private ReadOnly _c As NpgsqlCommand, _cn As StandInConnection, _names As Dictionary(Of String, String), _behavior As CommandBehavior
        Private ReadOnly _results As New List(Of Result)
        Private _at As Integer, _row As Integer = -1, _closed As Boolean, _affected As Integer

        ' A result: its columns' names (as spelled), types and type names, and its rows.
        Private Class Result
            Public ReadOnly Names As New List(Of String), Types As New List(Of Type), TypeNames As New List(Of String), Rows As New List(Of Object())
        End Class

        Protected Sub New(c As NpgsqlCommand, cn As StandInConnection, names As Dictionary(Of String, String), behavior As CommandBehavior)
            _c = c : _cn = cn : _names = names : _behavior = behavior
            Using r = Execute(CommandBehavior.Default)
                Do
                    Dim res As New Result
                    For i = 0 To r.FieldCount - 1
                        res.Names.Add(cn.MapName(r.GetName(i), names)) : res.Types.Add(r.GetFieldType(i)) : res.TypeNames.Add(r.GetDataTypeName(i))
                    Next
                    While r.Read()
                        Dim row(r.FieldCount - 1) As Object
                        r.GetValues(row)
                        res.Rows.Add(row)
                    End While
                    _results.Add(res)
                Loop While r.NextResult()
                _affected = r.RecordsAffected
            End Using
        End Sub

        ' The command on PostgreSQL; the connection is closed with this reader (CloseConnection), not with Npgsql's.
        Private Function Execute(extra As CommandBehavior) As NpgsqlDataReader
            Return _c.ExecuteReader((_behavior And Not CommandBehavior.CloseConnection) Or extra)
        End Function

        Private ReadOnly Property Current As Result
            Get
                Return _results(_at)
            End Get
        End Property

        Public Overrides Sub Close()
            _closed = True
            If (_behavior And CommandBehavior.CloseConnection) <> 0 Then _cn.Close()
        End Sub

        Public Overrides Function GetName(ordinal As Integer) As String
            Return Current.Names(ordinal)
        End Function

        ' Read again, without rows, when asked for (DataTable.Load, FillSchema, a command builder).
        Public Overrides Function GetSchemaTable() As DataTable
            Dim t As DataTable, cols As IList(Of Schema.NpgsqlDbColumn)
            Using r = Execute(CommandBehavior.SchemaOnly)
                For i = 1 To _at : r.NextResult() : Next
                t = r.GetSchemaTable()
                cols = r.GetColumnSchema()
            End Using
            If t Is Nothing Then Return Nothing
            For i = 0 To t.Rows.Count - 1
                Dim row = t.Rows(i)
                row("ColumnName") = GetName(i)
                ' Npgsql gives an aliased column ("Q3Field AS qField") its alias as base name; a command builder
                ' (KeyInfo) writes to the table's own column, as SQL Server's does; it is read where the SQL has an "AS". Npgsql 4.1
                ' counts that column's number from 0.
                If (_behavior And CommandBehavior.KeyInfo) <> 0 AndAlso _c.CommandText.IndexOf(" as ", StringComparison.OrdinalIgnoreCase) >= 0 AndAlso
                   cols(i).TableOID <> 0 AndAlso cols(i).ColumnAttributeNumber.HasValue Then
                    Using q As New NpgsqlCommand("SELECT attname FROM pg_attribute WHERE attrelid = @t AND attnum = @n", _c.Connection)
                        q.Parameters.AddWithValue("t", NpgsqlDbType.Oid, cols(i).TableOID)
                        q.Parameters.AddWithValue("n", cols(i).ColumnAttributeNumber.Value + 1)
                        row("BaseColumnName") = q.ExecuteScalar()
                    End Using
                End If
                For Each col In {"BaseColumnName", "BaseTableName"}
                    If TypeOf row(col) Is String Then row(col) = _cn.MapName(CStr(row(col)), _names)
                Next
                ' Left empty, where SQL Server fills in the database and schema (such as dbo); a
                ' command builder that finds them empty writes the table name without them.
                row("BaseCatalogName") = DBNull.Value
                row("BaseSchemaName") = DBNull.Value
            Next
            Return t
        End Function

        Public Overrides Function GetValue(ordinal As Integer) As Object
            Return Current.Rows(_row)(ordinal)
        End Function

        Public Overrides Function GetValues(values() As Object) As Integer
            Dim n = Math.Min(values.Length, FieldCount)
            For i = 0 To n - 1 : values(i) = GetValue(i) : Next
            Return n
        End Function

        Default Public Overrides ReadOnly Property Item(ordinal As Integer) As Object
            Get
                Return GetValue(ordinal)
            End Get
        End Property

        Default Public Overrides ReadOnly Property Item(name As String) As Object
            Get
                Return GetValue(GetOrdinal(name))
            End Get
        End Property

        Public Overrides Function GetOrdinal(name As String) As Integer
            Dim i = Current.Names.FindIndex(Function(n) String.Equals(n, name, StringComparison.OrdinalIgnoreCase))
            If i < 0 Then Throw New IndexOutOfRangeException(name)
            Return i
        End Function

        ''' <summary>
        ''' The Get methods convert whatever the column holds (an integer column read as Decimal,
        ''' the text 12 read as Int32), where SqlClient throws InvalidCastException unless the value
        ''' already has the type asked for.
        ''' </summary>
        Public Overrides Function GetDecimal(ordinal As Integer) As Decimal
            Return Convert.ToDecimal(GetValue(ordinal))
        End Function

        Public Overrides Function GetString(ordinal As Integer) As String
            Return CStr(GetValue(ordinal))
        End Function

        Public Overrides ReadOnly Property Depth As Integer
            Get
                Return 0
            End Get
        End Property
        Public Overrides ReadOnly Property FieldCount As Integer
            Get
                Return Current.Names.Count
            End Get
        End Property
        Public Overrides ReadOnly Property HasRows As Boolean
            Get
                Return Current.Rows.Count > 0
            End Get
        End Property
        Public Overrides ReadOnly Property IsClosed As Boolean
            Get
                Return _closed
            End Get
        End Property
        Public Overrides ReadOnly Property RecordsAffected As Integer
            Get
                Return _affected
            End Get
        End Property
        Public Overrides Function Read() As Boolean
            _row = Math.Min(_row + 1, Current.Rows.Count)
            Return _row < Current.Rows.Count
        End Function
        Public Overrides Function NextResult() As Boolean
            If _at + 1 >= _results.Count Then Return False
            _at += 1 : _row = -1
            Return True
        End Function
        Public Overrides Function IsDBNull(ordinal As Integer) As Boolean
            Return TypeOf GetValue(ordinal) Is DBNull
        End Function
        Public Overrides Function GetFieldType(ordinal As Integer) As Type
            Return Current.Types(ordinal)
        End Function
        Public Overrides Function GetDataTypeName(ordinal As Integer) As String
            Return Current.TypeNames(ordinal)
        End Function
        Public Overrides Function GetEnumerator() As IEnumerator
            Return New DbEnumerator(Me)
        End Function
        Public Overrides Function GetBoolean(ordinal As Integer) As Boolean
            Return Convert.ToBoolean(GetValue(ordinal))
        End Function
        Public Overrides Function GetByte(ordinal As Integer) As Byte
            Return Convert.ToByte(GetValue(ordinal))
        End Function
        Public Overrides Function GetBytes(ordinal As Integer, dataOffset As Long, buffer() As Byte, bufferOffset As Integer, length As Integer) As Long
            Return CopyOut(CType(GetValue(ordinal), Byte()), dataOffset, buffer, bufferOffset, length)
        End Function
        Public Overrides Function GetChar(ordinal As Integer) As Char
            Return GetString(ordinal)(0)
        End Function
        Public Overrides Function GetChars(ordinal As Integer, dataOffset As Long, buffer() As Char, bufferOffset As Integer, length As Integer) As Long
            Return CopyOut(GetString(ordinal).ToCharArray(), dataOffset, buffer, bufferOffset, length)
        End Function
        Public Overrides Function GetDateTime(ordinal As Integer) As Date
            Return Convert.ToDateTime(GetValue(ordinal))
        End Function
        Public Overrides Function GetDouble(ordinal As Integer) As Double
            Return Convert.ToDouble(GetValue(ordinal))
        End Function
        Public Overrides Function GetFloat(ordinal As Integer) As Single
            Return Convert.ToSingle(GetValue(ordinal))
        End Function
        Public Overrides Function GetGuid(ordinal As Integer) As Guid
            Return CType(GetValue(ordinal), Guid)
        End Function
        Public Overrides Function GetInt16(ordinal As Integer) As Short
            Return Convert.ToInt16(GetValue(ordinal))
        End Function
        Public Overrides Function GetInt32(ordinal As Integer) As Integer
            Return Convert.ToInt32(GetValue(ordinal))
        End Function
        Public Overrides Function GetInt64(ordinal As Integer) As Long
            Return Convert.ToInt64(GetValue(ordinal))
        End Function
        ' GetBytes, GetChars: the whole length when no buffer is given, else what was copied from dataOffset on.
        Private Shared Function CopyOut(value As Array, dataOffset As Long, buffer As Array, bufferOffset As Integer, length As Integer) As Long
            If buffer Is Nothing Then Return value.Length
            Dim n = CInt(Math.Max(0, Math.Min(length, value.Length - dataOffset)))
            Array.Copy(value, dataOffset, buffer, bufferOffset, n)
            Return n
        End Function
    End Class

    Public MustInherit Class StandInDataAdapter
        Inherits DbDataAdapter

        Public Event RowUpdating As EventHandler(Of RowUpdatingEventArgs)

        Protected Sub New(cmd As StandInCommand)
            SelectCommand = cmd
        End Sub

        Protected Overrides Sub OnRowUpdating(value As RowUpdatingEventArgs)
            RaiseEvent RowUpdating(Me, value)
        End Sub

        ' Typed, for SelectCommand.Parameters.AddWithValue.
        Public Shadows Property SelectCommand As StandInCommand
            Get
                Return CType(MyBase.SelectCommand, StandInCommand)
            End Get
            Set(value As StandInCommand)
                MyBase.SelectCommand = value
            End Set
        End Property
    End Class

    ' Builds INSERT/UPDATE/DELETE from "SELECT * FROM T WHERE 1 = 2" and the table's key, with "?"
    ' parameters (the command turns them into PostgreSQL's).
    Public MustInherit Class StandInCommandBuilder
        Inherits DbCommandBuilder

        Protected Sub New(adapter As StandInDataAdapter)
            QuotePrefix = "["
            QuoteSuffix = "]"
            DataAdapter = adapter
        End Sub

        ''' <summary>
        ''' Does nothing here, where the drivers give each parameter the column's provider type,
        ''' size and precision from the schema row; the values are then sent as ToPg decides, by
        ''' their .NET type or untyped.
        ''' </summary>
        Protected Overrides Sub ApplyParameterInfo(p As DbParameter, row As Global.System.Data.DataRow, kind As Global.System.Data.StatementType, whereClause As Boolean)
        End Sub

        Protected Overloads Overrides Function GetParameterName(parameterOrdinal As Integer) As String
            Return "@p" & parameterOrdinal
        End Function

        Protected Overloads Overrides Function GetParameterName(parameterName As String) As String
            Return "@" & parameterName
        End Function

        Protected Overrides Function GetParameterPlaceholder(parameterOrdinal As Integer) As String
            ' The SqlClient classes also get ? placeholders, where SqlCommandBuilder writes @p1,
            ' @p2 and so on; Build then sends the values in order as p1, p2 and onward.
            Return "?"
        End Function

        Protected Overrides Sub SetRowUpdatingHandler(adapter As DbDataAdapter)
            If adapter Is DataAdapter Then
                RemoveHandler CType(adapter, StandInDataAdapter).RowUpdating, AddressOf Updating
            Else
                AddHandler CType(adapter, StandInDataAdapter).RowUpdating, AddressOf Updating
            End If
        End Sub

        Private Sub Updating(sender As Object, e As RowUpdatingEventArgs)
            RowUpdatingHandler(e)
        End Sub
    End Class

End Namespace
