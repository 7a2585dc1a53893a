' Stand-in for SQL Server's SQL dialect (T-SQL): part of the SQL Server stand-in over PostgreSQL
' (see SqlServerStandIn.vb). Turns the T-SQL that the code sends into SQL that PostgreSQL takes,
' changing only what PostgreSQL can't take; what PostgreSQL can be given once (functions,
' operators) is in sqlserver-compat.sql. Names are kept in lower case in PostgreSQL; the spelling
' of each name in the SQL is collected so the reader can hand columns back under it.
Imports System.Text

Namespace Global.SqlServerStandIn

    Friend Class Tok
        Public Text As String
        Public Kind As Char  ' w word, n number, s string, q [quoted] name, p punctuation, " " space, ? parameter
        Public Depth As Integer
        Public Name As String  ' a word or [quoted] name as written, without brackets
        Public ReadOnly Property Low As String
            Get
                Return Text.ToLowerInvariant()
            End Get
        End Property
    End Class

    Friend Class TSqlRewriter
        Public Sql As String
        Public ParamCount As Integer
        Public ReadOnly Names As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Public ReadOnly DdlNames As New List(Of String)
        Private ReadOnly _aliases As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

        ' Words after AS that name no column: a view's SELECT, CAST's types.
        Private Shared ReadOnly NotAliases As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
            "select", "char", "varchar", "nchar", "nvarchar", "text", "ntext", "datetime", "smalldatetime", "date", "bit", "int",
            "integer", "smallint", "tinyint", "bigint", "decimal", "numeric", "float", "real", "money", "uniqueidentifier"}

        ' Date styles of CONVERT(type, date, style) that the code uses, as to_char formats.
        Private Shared ReadOnly Styles As New Dictionary(Of String, String) From {{"126", "YYYY-MM-DD""T""HH24:MI:SS.MS"}}

        Public Sub New(tsql As String)
            Dim parts As New List(Of String)
            ' The provider's escape for a GUID literal, {guid {…}}: a plain text literal.
            tsql = System.Text.RegularExpressions.Regex.Replace(tsql, "\{guid\s*\{([0-9A-Fa-f-]{36})\}\s*\}", "'$1'", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            For Each st In SplitStatements(Tokenize(tsql))
                Dim s = Statement(st)
                If s.Trim() <> "" Then parts.Add(s)
            Next
            For Each kv In _aliases
                Names(kv.Key) = kv.Value
            Next
            Sql = If(parts.Count = 0, "SELECT 1 WHERE false", String.Join(";" & vbLf, parts))
        End Sub

        Private Shared Function Tokenize(sql As String) As List(Of Tok)
            Dim r As New List(Of Tok), i = 0, depth = 0
            While i < sql.Length
                Dim c = sql(i), j = i + 1, k = "p"c
                Dim nx As Char = If(j < sql.Length, sql(j), ChrW(0))
                If Char.IsWhiteSpace(c) Then
                    While j < sql.Length AndAlso Char.IsWhiteSpace(sql(j)) : j += 1 : End While
                    k = " "c
                ElseIf c = "'"c OrElse ((c = "N"c OrElse c = "n"c) AndAlso nx = "'"c) Then
                    If c <> "'"c Then j += 1
                    Do While j < sql.Length
                        If sql(j) = "'"c AndAlso j + 1 < sql.Length AndAlso sql(j + 1) = "'"c Then
                            j += 2
                        ElseIf sql(j) = "'"c Then
                            j += 1 : Exit Do
                        Else
                            j += 1
                        End If
                    Loop
                    k = "s"c
                ElseIf c = "["c OrElse c = """"c Then
                    j = sql.IndexOf(If(c = "["c, "]"c, """"c), j) + 1
                    If j = 0 Then j = sql.Length
                    k = "q"c
                ElseIf Char.IsLetter(c) OrElse c = "_"c OrElse c = "@"c OrElse c = "#"c Then
                    While j < sql.Length AndAlso (Char.IsLetterOrDigit(sql(j)) OrElse "_@#$".IndexOf(sql(j)) >= 0) : j += 1 : End While
                    k = "w"c
                ElseIf Char.IsDigit(c) Then
                    While j < sql.Length AndAlso (Char.IsDigit(sql(j)) OrElse sql(j) = "."c) : j += 1 : End While
                    k = "n"c
                ElseIf c = "-"c AndAlso nx = "-"c Then
                    j = sql.IndexOf(vbLf, j) : If j < 0 Then j = sql.Length
                    k = " "c
                ElseIf c = "/"c AndAlso nx = "*"c Then
                    j = sql.IndexOf("*/", j) + 2 : If j = 1 Then j = sql.Length
                    k = " "c
                ElseIf c = "?"c Then
                    k = "?"c
                ElseIf "<>!".IndexOf(c) >= 0 AndAlso "=>".IndexOf(nx) >= 0 Then
                    j += 1
                End If
                Dim t As New Tok With {.Text = sql.Substring(i, j - i), .Kind = k}
                If t.Text = ")" Then depth -= 1
                t.Depth = depth
                If t.Text = "(" Then depth += 1
                r.Add(t)
                i = j
            End While
            Return r
        End Function

        ' Statements end at a top-level ";" or a GO line.
        Private Shared Function SplitStatements(toks As List(Of Tok)) As List(Of List(Of Tok))
            Dim r As New List(Of List(Of Tok)) From {New List(Of Tok)}
            For i = 0 To toks.Count - 1
                Dim t = toks(i)
                Dim isGo = t.Kind = "w"c AndAlso t.Low = "go" AndAlso (i = 0 OrElse toks(i - 1).Text.Contains(vbLf)) AndAlso
                           (i = toks.Count - 1 OrElse toks(i + 1).Text.Contains(vbLf))
                If isGo OrElse (t.Text = ";" AndAlso t.Depth = 0) Then
                    r.Add(New List(Of Tok))
                Else
                    r(r.Count - 1).Add(t)
                End If
            Next
            Return r
        End Function

        Private Shared Function NextSig(t As List(Of Tok), i As Integer) As Integer
            For j = i + 1 To t.Count - 1
                If t(j).Kind <> " "c Then Return j
            Next
            Return -1
        End Function

        Private Shared Function PrevSig(t As List(Of Tok), i As Integer) As Integer
            For j = i - 1 To 0 Step -1
                If t(j).Kind <> " "c Then Return j
            Next
            Return -1
        End Function

        Private Shared Function IsWord(t As List(Of Tok), i As Integer, ParamArray words() As String) As Boolean
            Return i >= 0 AndAlso i < t.Count AndAlso t(i).Kind = "w"c AndAlso Array.IndexOf(words, t(i).Low) >= 0
        End Function

        Private Shared Sub Blank(t As List(Of Tok), a As Integer, b As Integer)
            For j = a To b
                t(j).Text = "" : t(j).Kind = " "c
            Next
        End Sub

        ' The ")" closing the "(" at index o.
        Private Shared Function Closing(t As List(Of Tok), o As Integer) As Integer
            For j = o + 1 To t.Count - 1
                If t(j).Text = ")" AndAlso t(j).Depth = t(o).Depth Then Return j
            Next
            Return t.Count - 1
        End Function

        Private Shared Function Bare(t As Tok) As String
            Return If(t.Kind = "q"c, t.Text.Substring(1, Math.Max(0, t.Text.Length - 2)), t.Text)
        End Function

        ' The object named at index i, past a "dbo." in front (blanked by then).
        Private Shared Function ObjName(t As List(Of Tok), i As Integer) As String
            Return If(String.Equals(t(i).Name, "dbo", StringComparison.OrdinalIgnoreCase), t(NextSig(t, i)).Name, t(i).Name)
        End Function

        Private Shared Function Quoted(name As String) As String
            Return """" & name.Replace("""", """""") & """"
        End Function

        Private Shared Function Str(s As String) As String
            Return "'" & s.Replace("'", "''") & "'"
        End Function

        Private Shared Function Text(t As List(Of Tok)) As String
            Dim sb As New StringBuilder
            For Each x In t : sb.Append(x.Text) : Next
            Return sb.ToString()
        End Function

        Private Function Statement(t As List(Of Tok)) As String
            Dim s0 = NextSig(t, -1)
            If s0 < 0 Then Return ""
            Dim s1 = NextSig(t, s0), s2 = NextSig(t, s1)
            Dim first = t(s0).Low, second = If(s1 >= 0, t(s1).Low, "")
            ' Server-level statements name logins and databases exactly as written.
            If first = "create" AndAlso second = "database" Then Return "CREATE DATABASE " & Quoted(Bare(t(s2)))
            If first = "create" AndAlso second = "login" Then
                Dim pw = ""
                For j = s2 To t.Count - 1
                    If t(j).Kind = "s"c Then pw = Bare(t(j)).TrimStart("N"c, "n"c).Trim("'"c) : Exit For
                Next
                ' Unlike SQL Server, where CREATE LOGIN fails when the login already exists, an
                ' existing role is left untouched here, including its password; the password is
                ' the first string literal after the login name.
                Return "DO $ss$BEGIN IF NOT EXISTS (SELECT 1 FROM pg_roles WHERE rolname = " & Str(Bare(t(s2))) &
                       ") THEN CREATE ROLE " & Quoted(Bare(t(s2))) & " LOGIN PASSWORD " & Str(pw) & "; END IF; END$ss$"
            End If
            If (first = "exec" OrElse first = "execute") AndAlso second = "sp_addrolemember" Then
                ' The role argument (at s2) is ignored: the member gets ALL on every current and
                ' future table in schema public, whatever role SQL Server would have added it to.
                Dim who = t(NextSig(t, NextSig(t, s2))).Text.TrimStart("N"c, "n"c).Trim("'"c)
                Return "GRANT ALL ON ALL TABLES IN SCHEMA public TO " & Quoted(who) & "; ALTER DEFAULT PRIVILEGES IN SCHEMA public GRANT ALL ON TABLES TO " & Quoted(who)
            End If
            ' Users come with their login; USE and SET options have no counterpart: dropped.
            If (first = "create" AndAlso second = "user") OrElse first = "use" OrElse (first = "set" AndAlso IsWord(t, s2, "on", "off")) Then Return ""

            Dim ddl = (first = "create" OrElse first = "alter") AndAlso second = "table"
            For i = 0 To t.Count - 1
                Dim x = t(i)
                Select Case x.Kind
                    Case "q"c, "w"c
                        Dim name = Bare(x)
                        x.Name = name
                        If Not Names.ContainsKey(name) Then Names(name) = name
                        If IsWord(t, PrevSig(t, i), "as") AndAlso Not NotAliases.Contains(name) Then _aliases(name) = name
                        If x.Kind = "q"c Then x.Text = Quoted(name.ToLowerInvariant()) : x.Kind = "w"c
                    Case "s"c
                        If x.Text(0) <> "'"c Then x.Text = x.Text.Substring(1)
                        ' expr AS 'name': T-SQL takes a string as a column alias.
                        If IsWord(t, PrevSig(t, i), "as") Then
                            Dim colName = x.Text.Substring(1, x.Text.Length - 2).Replace("''", "'")
                            _aliases(colName) = colName : x.Text = Quoted(colName.ToLowerInvariant()) : x.Kind = "w"c
                        End If
                    Case "?"c
                        ParamCount += 1 : x.Text = "@p" & ParamCount
                End Select
            Next
            For i = 0 To t.Count - 1
                Dim n = NextSig(t, i)
                If t(i).Kind <> "w"c Then Continue For
                Select Case t(i).Low
                    Case "dbo", """dbo"""
                        If n >= 0 AndAlso t(n).Text = "." Then Blank(t, i, n)
                    Case "isnull"
                        If n >= 0 AndAlso t(n).Text = "(" Then t(i).Text = "COALESCE"
                    Case "select" : SelectList(t, i)
                    Case "convert" : If n >= 0 AndAlso t(n).Text = "(" Then Convert(t, i, n)
                    Case "cast" : If n >= 0 AndAlso t(n).Text = "(" Then Cast(t, n)
                    Case "collate"
                        ' x COLLATE <SQL Server collation> in a query: _CS_ (and binary) compares case-sensitively,
                        ' as bpchar does (trailing blanks still left out); others without regard to case.
                        If Not ddl AndAlso n >= 0 Then
                            t(i).Text = If(t(n).Low.Contains("_cs") OrElse t(n).Low.Contains("_bin"), "::bpchar", "::citext")
                            Blank(t, i + 1, n)
                        End If
                    Case "union"
                        ' ... UNION ... ORDER BY T.col: PostgreSQL sorts a union by result column names only.
                        For j = n To t.Count - 1
                            If j < 0 OrElse t(j).Depth < t(i).Depth Then Exit For
                            If t(j).Depth = t(i).Depth AndAlso IsWord(t, j, "order") Then
                                For k = j To t.Count - 1
                                    If t(k).Depth < t(i).Depth Then Exit For
                                    Dim dt = NextSig(t, k)
                                    If t(k).Kind = "w"c AndAlso dt > 0 AndAlso t(dt).Text = "." Then Blank(t, k, dt)
                                Next
                                Exit For
                            End If
                        Next
                    Case "delete"
                        ' DELETE T FROM Query T WHERE ...: PostgreSQL names the table once.
                        If n >= 0 AndAlso t(n).Kind = "w"c AndAlso t(n).Low <> "from" AndAlso IsWord(t, NextSig(t, n), "from") Then Blank(t, n, n)
                End Select
            Next
            ' UPDATE T SET T.col = ...: PostgreSQL takes the SET columns unqualified.
            If first = "update" AndAlso s1 >= 0 Then
                For i = s2 To t.Count - 1
                    If IsWord(t, i, "where", "from") Then Exit For
                    Dim p = PrevSig(t, i), d = NextSig(t, i), c = NextSig(t, d)
                    If t(i).Kind = "w"c AndAlso t(i).Low = t(s1).Low AndAlso (IsWord(t, p, "set") OrElse (p >= 0 AndAlso t(p).Text = ",")) AndAlso
                       d >= 0 AndAlso t(d).Text = "." AndAlso c >= 0 AndAlso NextSig(t, c) >= 0 AndAlso t(NextSig(t, c)).Text = "=" Then Blank(t, i, d)
                Next
            End If
            UnionText(t)
            If ddl Then TableDdl(t, s2)
            If first = "create" AndAlso second = "view" Then
                DdlNames.Add(ObjName(t, s2))
                DdlNames.AddRange(_aliases.Values)
            End If
            Return Text(t)
        End Function

        ' SELECT ... CONVERT(varchar, x) ... UNION SELECT ... y ...: SQL Server turns y into text, PostgreSQL
        ' needs a bare column in the same place cast to text too.
        Private Sub UnionText(t As List(Of Tok))
            If Not t.Exists(Function(x) x.Kind = "w"c AndAlso x.Low = "union") Then Return
            Dim lists As New List(Of List(Of List(Of Integer)))
            For i = 0 To t.Count - 1
                If Not IsWord(t, i, "select") Then Continue For
                Dim d = t(i).Depth, items As New List(Of List(Of Integer)), cur As New List(Of Integer), k = i
                Do
                    k = NextSig(t, k)
                    If k < 0 OrElse t(k).Depth < d OrElse (t(k).Depth = d AndAlso IsWord(t, k, "from", "where", "group", "order", "having", "union")) Then items.Add(cur) : Exit Do
                    If t(k).Depth = d AndAlso t(k).Text = "," Then items.Add(cur) : cur = New List(Of Integer) Else cur.Add(k)
                Loop
                lists.Add(items)
            Next
            For p = 0 To lists.Max(Function(l) l.Count) - 1
                Dim col = p
                If Not lists.Exists(Function(l) col < l.Count AndAlso l(col).Exists(Function(k) t(k).Text.Contains(" AS citext"))) Then Continue For
                For Each l In lists
                    If col >= l.Count OrElse l(col).Count = 0 Then Continue For
                    Dim it = l(col), n = it.FindIndex(Function(k) IsWord(t, k, "as"))
                    If n < 0 Then n = it.Count
                    If (n = 1 OrElse (n = 3 AndAlso t(it(1)).Text = ".")) AndAlso t(it(n - 1)).Kind = "w"c Then t(it(n - 1)).Text &= "::citext"
                Next
            Next
        End Sub

        ' SELECT [DISTINCT] TOP n ... and SELECT alias = expr, ...
        Private Sub SelectList(t As List(Of Tok), s As Integer)
            Dim d = t(s).Depth, j = NextSig(t, s)
            If IsWord(t, j, "distinct", "all") Then j = NextSig(t, j)
            If IsWord(t, j, "top") Then
                Dim n = NextSig(t, j), last = n
                If t(n).Text = "(" Then n = NextSig(t, n) : last = NextSig(t, n)
                Dim limit = t(n).Text
                ' With TOP n PERCENT no LIMIT is added and TOP is blanked, so every row comes
                ' back, where SQL Server returns only that share of the rows.
                If IsWord(t, NextSig(t, last), "percent") Then last = NextSig(t, last) : limit = Nothing
                Blank(t, j, last)
                If limit IsNot Nothing Then
                    Dim e = s + 1
                    While e < t.Count AndAlso t(e).Depth >= d : e += 1 : End While
                    t(PrevSig(t, e)).Text &= " LIMIT " & limit
                End If
            End If
            Dim itemStart = True, pending As String = Nothing, k = s
            Do
                k = NextSig(t, k)
                Dim stopHere = k < 0 OrElse t(k).Depth < d OrElse (t(k).Depth = d AndAlso IsWord(t, k, "from", "where", "group", "order", "having", "union", "into"))
                If stopHere OrElse (t(k).Depth = d AndAlso t(k).Text = ",") Then
                    If pending IsNot Nothing Then t(PrevSig(t, If(k < 0, t.Count, k))).Text &= " AS " & pending
                    pending = Nothing : itemStart = True
                    If stopHere Then Exit Do
                ElseIf itemStart AndAlso t(k).Depth = d AndAlso t(k).Kind = "w"c AndAlso NextSig(t, k) > 0 AndAlso t(NextSig(t, k)).Text = "=" Then
                    pending = t(k).Text
                    _aliases(pending.Trim(""""c)) = pending.Trim(""""c)
                    Blank(t, k, NextSig(t, k)) : itemStart = False
                Else
                    itemStart = False
                End If
            Loop
        End Sub

        ' CONVERT(type, x[, style]) -> CAST(x AS type), with a date style through to_char.
        Private Sub Convert(t As List(Of Tok), i As Integer, o As Integer)
            Dim c = Closing(t, o)
            Dim commas As New List(Of Integer)
            For j = o + 1 To c - 1
                If t(j).Text = "," AndAlso t(j).Depth = t(o).Depth + 1 Then commas.Add(j)
            Next
            If commas.Count = 0 Then Return
            Dim len As String = Nothing
            Dim pgType = MapType(t, NextSig(t, o), len)
            If pgType Is Nothing Then pgType = Text(t.GetRange(o + 1, commas(0) - o - 1)).Trim()
            Blank(t, o + 1, commas(0))
            Dim fmt As String = Nothing
            ' The closing ")" may carry an alias already: new text goes in front of it.
            If commas.Count > 1 AndAlso Styles.TryGetValue(t(NextSig(t, commas(1))).Text, fmt) AndAlso pgType = "citext" Then
                t(i).Text = "CAST(" & If(len IsNot Nothing, "left(", "") & "to_char"
                t(commas(1)).Text = ", " & Str(fmt) : Blank(t, commas(1) + 1, c - 1)
                t(c).Text = ")" & If(len IsNot Nothing, ", " & len & ")", "") & " AS citext" & t(c).Text
            Else
                ' Only style 126 into a character type goes through to_char; any other style is
                ' blanked. The value then takes PostgreSQL's default text form, not the form SQL
                ' Server's style would give.
                If commas.Count > 1 Then Blank(t, commas(1), c - 1)
                t(i).Text = "CAST"
                t(c).Text = " AS " & pgType & t(c).Text
            End If
        End Sub

        ' CAST(x AS type): the type in PostgreSQL's words.
        Private Sub Cast(t As List(Of Tok), o As Integer)
            Dim c = Closing(t, o)
            For j = c - 1 To o + 1 Step -1
                If t(j).Depth = t(o).Depth + 1 AndAlso IsWord(t, j, "as") Then MapType(t, NextSig(t, j), Nothing) : Exit For
            Next
        End Sub

        ' Maps the SQL Server type at index i (with its "(n[,m])") in place; returns the new type or Nothing.
        Private Shared Function MapType(t As List(Of Tok), i As Integer, ByRef len As String) As String
            If i < 0 OrElse t(i).Kind <> "w"c Then Return Nothing
            Dim n = NextSig(t, i), last = i
            len = Nothing
            If n > 0 AndAlso t(n).Text = "(" Then
                last = Closing(t, n)
                If t(NextSig(t, n)).Kind = "n"c AndAlso NextSig(t, NextSig(t, n)) = last Then len = t(NextSig(t, n)).Text
            End If
            Dim pg As String
            Select Case t(i).Name.ToLowerInvariant()
                Case "char", "varchar", "nchar", "nvarchar", "text", "ntext", "sysname" : pg = "citext"
                Case "datetime", "smalldatetime", "datetime2" : pg = "timestamp"
                ' smallint keeps any value in its range, whereas SQL Server's bit stores any
                ' nonzero value as 1 and tinyint rejects values outside 0 to 255.
                Case "bit", "tinyint" : pg = "smallint"
                Case "money", "smallmoney" : pg = "numeric(19,4)"
                Case "uniqueidentifier" : pg = "uuid"
                Case "image", "varbinary", "binary" : pg = "bytea"
                Case "float" : pg = "float8"
                Case Else : Return Nothing
            End Select
            Blank(t, i + 1, last)
            t(i).Text = pg
            Return pg
        End Function

        ' CREATE TABLE / ALTER TABLE: types, IDENTITY, SQL Server-only options; records the names.
        Private Sub TableDdl(t As List(Of Tok), nameAt As Integer)
            DdlNames.Add(ObjName(t, nameAt))
            For i = 0 To t.Count - 1
                If t(i).Kind <> "w"c Then Continue For
                Dim p = PrevSig(t, i), n = NextSig(t, i)
                Dim startsDef = p >= 0 AndAlso ((t(p).Text = "(" AndAlso t(p).Depth = 0) OrElse (t(p).Text = "," AndAlso t(p).Depth = 1) OrElse IsWord(t, p, "add", "column"))
                If startsDef AndAlso Not IsWord(t, i, "constraint", "primary", "unique", "foreign", "check", "column") Then
                    DdlNames.Add(t(i).Name)
                    MapType(t, n, Nothing)
                    Continue For
                End If
                Select Case t(i).Low
                    Case "identity"
                        ' The seed and increment in IDENTITY(seed, increment) are dropped, so
                        ' numbering follows PostgreSQL's default start and step rather than the
                        ' ones given to SQL Server.
                        If n > 0 AndAlso t(n).Text = "(" Then Blank(t, n, Closing(t, n))
                        t(i).Text = "GENERATED BY DEFAULT AS IDENTITY"
                    Case "clustered", "nonclustered", "rowguidcol" : Blank(t, i, i)
                    ' Inside parentheses ASC/DESC is blanked, so a descending key column loses the
                    ' order SQL Server would give its index.
                    Case "asc", "desc" : If t(i).Depth > 0 Then Blank(t, i, i)
                    Case "on", "textimage_on", "collate"
                        ' A column's COLLATE clause is dropped along with filegroup placement.
                        ' Text columns then compare through citext without regard to case, where
                        ' SQL Server would follow the stated collation.
                        If t(i).Low <> "on" OrElse (n > 0 AndAlso t(n).Low.Contains("primary")) Then Blank(t, i, n)
                    Case "with"
                        If n > 0 AndAlso t(n).Text = "(" Then Blank(t, i, Closing(t, n))
                End Select
            Next
        End Sub
    End Class

End Namespace
