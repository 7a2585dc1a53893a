' OleDb access for the rest of the module: scalar, non-query and table readers turn errors into a
' default, -1 or Nothing, while gf_DeleteRecord lets errors through. Settings live in BQSTable
' under keys built by lf_SettingKey, which both gf_GetSettings and gf_WriteSettings use. Security
' strings come from SecurityTable or EmpSecurityTemplate, with a built-in fallback, and module 0's
' password part passes through DoDecrypt. DoDecrypt and DoEncrypt both loop over gf_crypt until a
' round trip matches. The event log reads its switches from the settings file at
' Session("gs_SettingPath"), which gp_InitializeSettingsFilePath sets.
Imports System.Data.OleDb
Imports System.IO
Imports System.Web
Imports System.Web.UI.WebControls

' Data, settings, security-string, encryption and event-log helpers of the module, called by every
' screen. 002_WebSuiteAdmin keeps its own copy for the admin pages; these take the shapes 004 calls.
Partial Public Module mdlGProc

    ''' <summary>
    ''' Fields of a Module are Shared, so these two values are common to every session and request
    ''' in the application, unlike the Session entries used elsewhere.
    ''' </summary>
    Public gs_LastProjectID As String = ""
    Public AutoProjectID As Boolean = False

    ''' <summary>First column of the first row, or pDefault when the query gives nothing or fails.</summary>
    Public Function gf_ExecuteQueryScalar(ByVal pString As String, ByVal pCN As OleDbConnection, Optional ByVal pDefault As String = "") As String
        ' A blank statement returns pDefault without touching the connection. An SQL error, no row
        ' and a NULL all give the same pDefault.
        If pString Is Nothing OrElse pString.Trim() = String.Empty Then Return pDefault
        Dim cmd As New OleDbCommand(pString, pCN)
        Try
            Dim pRet As Object = cmd.ExecuteScalar
            If pRet Is Nothing OrElse IsDBNull(pRet) Then Return pDefault
            ' A Guid comes back in its hyphenated form without braces. Other values go through
            ' CStr, so a Boolean becomes "True" or "False", not "-1".
            If TypeOf pRet Is Guid Then Return pRet.ToString()
            Return CStr(pRet)
        Catch ex As Exception
            Return pDefault
        Finally
            cmd.Dispose()
        End Try
    End Function

    ''' <summary>Runs an INSERT/UPDATE/DELETE; rows affected, or -1 when nothing ran or it failed.</summary>
    Public Function gf_ExecuteQuery(ByRef pcnGlobal As OleDbConnection, ByVal pString As String) As Int32
        If pString Is Nothing OrElse pString.Trim() = "" Then Return -1
        Dim cmd As New OleDbCommand(pString, pcnGlobal)
        Try
            ' OleDb reports -1 for statements other than INSERT, UPDATE and DELETE, so -1 does not
            ' by itself mean failure.
            Return cmd.ExecuteNonQuery()
        Catch ex As Exception
            Return -1
        Finally
            cmd.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Rows of SQL as a DataTable: page pCurrentPage (zero based) of pPageSize rows, or with GetAllRows
    ''' the first maxRecords rows (0 = all). With no paging arguments every row comes back. Nothing on error.
    ''' </summary>
    Public Function gf_GetDataTable(ByRef pcnGlobal As OleDbConnection, ByVal SQL As String, Optional ByVal pCurrentPage As Int16 = 0, Optional ByVal pPageSize As Int16 = 0, Optional ByVal maxRecords As Integer = 0, Optional ByVal GetAllRows As Boolean = False) As DataTable
        Dim oda As New OleDbDataAdapter(SQL, pcnGlobal)
        Dim dst As New DataSet
        Try
            dst.EnforceConstraints = False
            ' For example, page 2 with size 20 skips 40 rows and returns the next 20.
            ' DataAdapter.Fill still reads the skipped rows and discards them. A count of 0 means
            ' all rows, which is why the default arguments return everything.
            If GetAllRows Then
                oda.Fill(dst, 0, maxRecords, "WS")
            Else
                oda.Fill(dst, CInt(pCurrentPage) * pPageSize, pPageSize, "WS")
            End If
            Return dst.Tables("WS")
        Catch ex As Exception
            Return Nothing
        Finally
            oda.Dispose()
        End Try
    End Function

    ''' <summary>Every row of SQL on the given connection; Nothing on error.</summary>
    Public Function gf_GetDataTable2(ByVal pcnGlobal As OleDbConnection, ByVal SQL As String) As DataTable
        Return gf_GetDataTable(pcnGlobal, SQL)
    End Function

    ''' <summary>The session's own table under this key; an empty one is stored the first time.</summary>
    Public Function gf_SessionTable(ByVal key As String) As DataTable
        ' The table returned is the instance held in the session, so rows the caller adds persist
        ' across requests. A non-DataTable value under the key is replaced with a new, empty
        ' table.
        Dim dt As DataTable = TryCast(HttpContext.Current.Session(key), DataTable)
        If dt Is Nothing Then
            dt = New DataTable
            HttpContext.Current.Session(key) = dt
        End If
        Return dt
    End Function

    ''' <summary>Rows of SQL on the session connection; Nothing on error.</summary>
    Public Function gf_GetDataRows(ByVal SQL As String) As DataRowCollection
        Dim dt As DataTable = gf_GetDataTable(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), SQL)
        If dt Is Nothing Then Return Nothing
        Return dt.Rows
    End Function

    ''' <summary>gf_GetDataTable for the host's SqlClient connection (HOST mode).</summary>
    Public Function gf_GetDataTableNative(ByVal pcnGlobal As SqlClient.SqlConnection, ByVal SQL As String, ByVal pCurrentPage As Int16, ByVal pPageSize As Int16, ByVal maxRecords As Integer, Optional ByVal GetAllRows As Boolean = False) As DataTable
        Dim oda As New SqlClient.SqlDataAdapter(SQL, pcnGlobal)
        Dim dst As New DataSet
        Try
            dst.EnforceConstraints = False
            If GetAllRows Then
                oda.Fill(dst, 0, maxRecords, "WS")
            Else
                oda.Fill(dst, CInt(pCurrentPage) * pPageSize, pPageSize, "WS")
            End If
            Return dst.Tables("WS")
        Catch ex As Exception
            Return Nothing
        Finally
            oda.Dispose()
        End Try
    End Function

    Public Sub BindGrid(ByRef grid As DataGrid, ByRef pTable As DataTable)
        grid.DataSource = Nothing
        grid.DataSource = pTable
        grid.DataBind()
    End Sub

    ''' <summary>Doubles single quotes for SQL text.</summary>
    Public Function gf_CleanString(ByVal sInput As String) As String
        ' A Nothing input becomes "" through the concatenation, and then the value is trimmed. For
        ' example, " O'Neil " becomes "O''Neil".
        Return Trim(sInput & "").Replace("'", "''")
    End Function

    ''' <summary>
    ''' BQSTable key of a setting: GENERAL* as is, MODULE_x as x, else BQWS2009_[USER_]KEY. Reader and
    ''' writer share it, so a value written under a key is read back under the same one. MISC_* stays
    ''' unprefixed too: Global Settings writes MISC_DECIMAL_PLACES that others read as MODULE_MISC_DECIMAL_PLACES.
    ''' </summary>
    Private Function lf_SettingKey(ByVal KeyName As String, ByVal IsUserPref As Boolean, ByVal UserID As String) As String
        ' Examples: "General_Tax" becomes "GENERAL_TAX", "MODULE_MISC_DECIMAL_PLACES" becomes
        ' "MISC_DECIMAL_PLACES", "REPORTS_HOURLYINV" becomes "BQWS2009_REPORTS_HOURLYINV", and the
        ' user preference "Grid" for user "ab" becomes "BQWS2009_AB_GRID".
        Dim key As String = (KeyName & "").ToUpper
        ' The GENERAL test comes before the user-preference test, so a GENERAL key is shared by
        ' all users even when IsUserPref is set.
        If key.StartsWith("GENERAL") Then Return key
        If IsUserPref Then Return "BQWS2009_" & (UserID & "").ToUpper & "_" & key
        If key.StartsWith("MODULE_") Then Return key.Substring(7)
        If key.StartsWith("MISC_") Then Return key
        Return "BQWS2009_" & key
    End Function

    ''' <summary>ParamValue of a BQSTable setting, or defValue when it is missing or blank.</summary>
    Public Function gf_GetSettings(ByVal pcnGlobal As OleDbConnection, ByVal KeyName As String, Optional ByVal defValue As String = "", Optional ByVal IsUserPref As Boolean = False, Optional ByVal UserID As String = "") As String
        Dim rtnVal As String = ""
        Try
            ' OleDb binds "?" markers by position, not by name, so the parameter name given here
            ' is only a label.
            Using oCmd As New OleDbCommand("SELECT ParamValue FROM BQSTable WHERE ParamName = ?", pcnGlobal)
                oCmd.Parameters.AddWithValue("@ParamName", lf_SettingKey(KeyName, IsUserPref, UserID))
                rtnVal = oCmd.ExecuteScalar & ""
            End Using
        Catch ex As Exception
            rtnVal = ""
        End Try
        ' A missing row, a NULL, a blank value or a failed query all fall back to defValue. The
        ' result is trimmed, so a stored "  5 " reads as "5".
        If rtnVal.Trim = "" Then rtnVal = defValue & ""
        Return rtnVal.Trim
    End Function

    ''' <summary>Writes (updates or inserts) a BQSTable setting; an empty value is stored as NULL.</summary>
    Public Sub gf_WriteSettings(ByVal pcnGlobal As OleDbConnection, ByVal ParamName As String, ByVal pValue As String, Optional ByVal IsUserPref As Boolean = False, Optional ByVal UserID As String = "")
        Dim strKeyName As String = lf_SettingKey(ParamName, IsUserPref, UserID)
        ' An empty string is written as DBNull, and a later read of that key then returns the
        ' reader's default.
        Dim value As Object = If(pValue & "" = "", CObj(DBNull.Value), CObj(pValue))
        Try
            Using cmd As New OleDbCommand("SELECT COUNT(ParamName) FROM BQSTable WHERE ParamName = ?", pcnGlobal)
                cmd.Parameters.AddWithValue("@ParamName", strKeyName)
                ' The command is first used to check whether the key exists, and is then reused
                ' for the write. Clearing the parameters is needed because otherwise the
                ' existence-check parameter would be bound to the first "?" of the write.
                Dim exists As Boolean = CLng(cmd.ExecuteScalar) > 0
                cmd.Parameters.Clear()
                If exists Then
                    cmd.CommandText = "UPDATE BQSTable SET ParamValue = ? WHERE ParamName = ?"
                Else
                    cmd.CommandText = "INSERT INTO BQSTable (ParamValue, ParamName) VALUES (?, ?)"
                End If
                ' Parameters are added in the order of the "?" markers: the value first, then the
                ' name. Both SQL texts are worded so that this one order fits each of them.
                cmd.Parameters.Add("@ParamValue", OleDbType.VarWChar).Value = value
                cmd.Parameters.AddWithValue("@ParamName", strKeyName)
                cmd.ExecuteNonQuery()
            End Using
        Catch ex As Exception
        End Try
    End Sub

#Region " Security strings "
    ''' <summary>
    ''' Settings string of a security module for a user (or, with IsSecurityProfile, for the profile of
    ''' that name in EmpSecurityTemplate). Module 0 starts with the encrypted password: RemovePWDField
    ''' drops it, else it comes back decrypted. A user with no row gets the default settings.
    ''' </summary>
    Public Function gf_GetSecuritySettings(ByVal moduleID As Int32, ByVal empID As String, ByVal Conn As OleDbConnection, Optional ByVal RemovePWDField As Boolean = True, Optional ByVal IsSecurityProfile As Boolean = False) As String
        Dim ls_Security As String = ""
        empID = empID & ""
        Try
            ' ModuleID is bound to the first "?" and the employee or profile name to the second,
            ' matching the order of the Add calls below.
            Dim sql As String = If(IsSecurityProfile,
                "SELECT Settings FROM EmpSecurityTemplate WHERE ModuleID = ? AND SettingName = ?",
                "SELECT Settings FROM SecurityTable WHERE ModuleID = ? AND EmployeeID = ?")
            Using cmd As New OleDbCommand(sql, Conn)
                cmd.Parameters.AddWithValue("@ModuleID", moduleID)
                cmd.Parameters.AddWithValue("@ID", empID)
                ls_Security = cmd.ExecuteScalar & ""
            End Using
            If ls_Security <> "" Then
                ' For example, a stored "<pwd>|1|0|" becomes "1|0|" with RemovePWDField set.
                ' Without it, the result is the decrypted password followed by "|1|0|", because
                ' lsRest keeps the separator.
                If moduleID = 0 AndAlso ls_Security.IndexOf("|") >= 0 Then
                    If RemovePWDField Then
                        ls_Security = ls_Security.Remove(0, ls_Security.IndexOf("|") + 1)
                    Else
                        Dim lsPWD As String = ls_Security.Substring(0, ls_Security.IndexOf("|"))
                        Dim lsRest As String = ls_Security.Remove(0, ls_Security.IndexOf("|"))
                        ls_Security = DoDecrypt(lsPWD).Trim + lsRest.Trim
                    End If
                End If
            ElseIf Not IsSecurityProfile Then
                ' A user with no row gets the built-in defaults, level "S" for SUPERVISOR and "H"
                ' for everyone else. A profile with no row returns "". Module 0's default begins
                ' with the employee ID and "|", so the same strip removes the ID.
                ls_Security = gf_getDefaultSecuritySettings(empID, If(empID.Trim.ToUpper = "SUPERVISOR", "S", "H"), moduleID)
                If RemovePWDField AndAlso moduleID = 0 Then ls_Security = ls_Security.Remove(0, ls_Security.IndexOf("|") + 1)
            End If
            Return ls_Security
        Catch
            Return ""
        End Try
    End Function

    Public Function gf_getDefaultSecuritySettings(ByVal empID As String, ByVal level As String, ByVal moduleID As Integer) As String
        Dim ls_Security As String = String.Empty
        ' Each entry is a pipe-separated flag string for one module, and module 0 also starts with
        ' the employee ID. Levels "M" and "L", any other level, and modules outside 0 to 46 all
        ' return "".
        Select Case level.Trim.ToUpper
            Case "S"
                Select Case moduleID
                    Case 0 : ls_Security = empID & "|0|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|"
                    Case 1 : ls_Security = "1|1|1|1|1|1|1|1|1|1|1|0|"
                    Case 2 : ls_Security = "1|1|1|1|1|0|"
                    Case 3 : ls_Security = "1|1|1|"
                    Case 4 : ls_Security = "1|1|1|1|1|1|1|1|1|1|1|1|0|"
                    Case 5 : ls_Security = "1|1|1|1|1|1|1|1|0|"
                    Case 6 : ls_Security = "1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|0|"
                    Case 7 : ls_Security = "1|1|"
                    Case 8 : ls_Security = "1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|0|"
                    Case 9 : ls_Security = "1|1|1|1|1|1|1|1|1|1|1|1|1|1|"
                    Case 10 : ls_Security = "1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|0|"
                    Case 11 : ls_Security = "1|1|1|1|1|1|0|"
                    Case 12 : ls_Security = "1|1|1|1|1|1|0|"
                    Case 13 : ls_Security = "1|1|1|1|1|1|1|1|1|1|1|0|"
                    Case 14 : ls_Security = "1|1|1|1|1|1|1|1|1|1|0|"
                    Case 15 : ls_Security = "1|1|"
                    Case 16 : ls_Security = "1|1|1|1|1|1|1|1|1|1|1|1|1|1|"
                    Case 17 : ls_Security = "1|1|1|1|1|1|1|1|1|1|1|1|"
                    Case 18 : ls_Security = "1|1|1|1|"
                    Case 19 : ls_Security = "1|1|1|1|"
                    Case 20 : ls_Security = "1|1|1|1|"
                    Case 21 : ls_Security = "1|1|1|1|1|1|1|1|1|1|1|0|"
                    Case 22 : ls_Security = "1|1|1|1|1|1|1|0|"
                    Case 23 : ls_Security = "1|1|1|1|1|1|1|0|"
                    Case 24 : ls_Security = "1|0|"
                    Case 25 : ls_Security = "1|0|"
                    Case 26 : ls_Security = "1|1|"
                    Case 27 : ls_Security = "1|1|1|1|1|1|1|1|1|1|1|1|1|1|0|"
                    Case 28 : ls_Security = "1|1|1|1|1|1|"
                    Case 29 : ls_Security = "1|1|1|1|1|"
                    Case 30 : ls_Security = "1|1|"
                    Case 31 : ls_Security = "1|1|1|1|1|"
                    Case 32 : ls_Security = "1|1|1|1|1|1|"
                    Case 33 : ls_Security = "1|1|1|1|1|1|1|1|0|"
                    Case 34 : ls_Security = "1|1|1|1|0|"
                    Case 35 : ls_Security = "1|1|1|"
                    Case 36 : ls_Security = "1|1|1|1|1|"
                    Case 37 : ls_Security = "1|1"
                    Case 38 : ls_Security = "1|1|1|1|1|"
                    Case 39 : ls_Security = "1|0|"
                    Case 40 : ls_Security = "1|"
                    Case 41 : ls_Security = "1|1|1|1|1|0|"
                    Case 42 : ls_Security = "1|1|1|1|1|"
                    Case 43 : ls_Security = "1|1|1|1|1|1|1|1|"
                    Case 44 : ls_Security = "1|1|1|1|1|1|0|"
                    Case 45 : ls_Security = "1|1|1|1|1|"
                    Case 46 : ls_Security = "1|1|1|1|1|0|"
                End Select
            Case "H"
                Select Case moduleID
                    Case 0 : ls_Security = empID & "|1|1|1|0|1|1|1|0|1|1|1|1|1|1|1|1|1|1|0|0|0|1|0|1|0|0|0|1|1|1|0|0|0|1|1|1|1|1|1|1|1|1|1|1|"
                    Case 1 : ls_Security = "1|1|1|1|1|1|1|1|1|1|1|0|"
                    Case 2 : ls_Security = "1|1|1|1|1|0|"
                    Case 3 : ls_Security = "1|1|1|"
                    Case 4 : ls_Security = "1|1|1|1|1|1|1|1|1|1|1|1|0|"
                    Case 5 : ls_Security = "1|1|1|1|1|1|1|1|0|"
                    Case 6 : ls_Security = "1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|0|"
                    Case 7 : ls_Security = "1|1|"
                    Case 8 : ls_Security = "1|1|1|1|1|1|1|1|1|1|1|1|1|0|1|1|1|1|1|1|1|0|"
                    Case 9 : ls_Security = "1|1|1|1|1|1|1|1|1|1|1|1|1|1|"
                    Case 10 : ls_Security = "1|1|1|1|1|1|1|1|1|1|1|1|1|1|0|1|1|1|1|1|1|0|"
                    Case 11 : ls_Security = "1|1|1|1|1|1|0|"
                    Case 12 : ls_Security = "1|1|1|1|1|1|0|"
                    Case 13 : ls_Security = "1|1|1|1|1|1|1|1|1|1|1|0|"
                    Case 14 : ls_Security = "1|1|1|1|1|1|1|1|1|1|0|"
                    Case 15 : ls_Security = "1|1|"
                    Case 16 : ls_Security = "1|1|1|1|1|1|1|1|1|1|1|1|1|1|"
                    Case 17 : ls_Security = "1|1|1|1|1|1|1|1|1|1|1|1|"
                    Case 18 : ls_Security = "1|1|1|1|"
                    Case 19 : ls_Security = "1|1|1|1|"
                    Case 20 : ls_Security = "1|1|1|1|"
                    Case 21 : ls_Security = "1|1|1|1|1|1|1|1|1|1|1|0|"
                    Case 22 : ls_Security = "1|1|1|1|1|1|1|1|"
                    Case 23 : ls_Security = "1|1|1|1|1|1|1|0|"
                    Case 24 : ls_Security = "1|0|"
                    Case 25 : ls_Security = "1|0|"
                    Case 26 : ls_Security = "1|1|"
                    Case 27 : ls_Security = "1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|"
                    Case 28 : ls_Security = "0|1|1|1|1|1|"
                    Case 29 : ls_Security = "1|1|1|1|1|"
                    Case 30 : ls_Security = "1|1|"
                    Case 31 : ls_Security = "1|1|1|1|1|"
                    Case 32 : ls_Security = "1|1|1|1|1|1|"
                    Case 33 : ls_Security = "1|1|1|1|1|1|1|1|0|"
                    Case 34 : ls_Security = "1|1|1|1|0|"
                    Case 35 : ls_Security = "1|1|1|"
                    Case 36 : ls_Security = "1|1|1|1|1|"
                    Case 37 : ls_Security = "1|1"
                    Case 38 : ls_Security = "1|1|1|1|1|"
                    Case 39 : ls_Security = "1|0|"
                    Case 40 : ls_Security = "1|"
                    Case 41 : ls_Security = "1|1|1|1|1|0|"
                    Case 42 : ls_Security = "1|1|1|1|1|"
                    Case 43 : ls_Security = "1|1|1|1|1|1|1|1|"
                    Case 44 : ls_Security = "1|1|1|1|1|1|0|"
                    Case 45 : ls_Security = "1|1|1|1|1|"
                    Case 46 : ls_Security = "1|1|1|1|1|0|"
                End Select
            Case "M"

            Case "L"

        End Select
        Return ls_Security
    End Function
#End Region

#Region " Encryption (same scheme as the admin pages, which write the settings file this reads) "
    Public Function DoDecrypt(ByVal StringPassed As String) As String
        If StringPassed Is Nothing Then StringPassed = ""
        Dim szEncrypted As String = ""
        Dim szDecrypted As String = ""
        Dim ctr As Integer = 0
        Do
            ' Decryption of a given text never varies, but each re-encryption uses a new random
            ' seed. The loop re-encrypts the result and checks that this round trip decrypts back
            ' to the same text. It tries up to 101 times, and the last decryption is returned
            ' either way.
            szDecrypted = CType(gf_crypt("D", "BRINOMEX", StringPassed), String).Replace(ControlChars.NullChar, "")
            szEncrypted = CType(gf_crypt("E", "BRINOMEX", szDecrypted), String).Replace(ControlChars.NullChar, "")
            If szDecrypted = gf_crypt("D", "BRINOMEX", szEncrypted) Then Return szDecrypted
            ctr = ctr + 1
        Loop Until ctr > 100
        Return szDecrypted
    End Function

    Public Function DoEncrypt(ByVal StringPassed As String) As String
        If StringPassed Is Nothing Then StringPassed = ""
        Dim szEncrypted As String = ""
        Dim szDecrypted As String = ""
        Dim ctr As Integer = 0
        Do
            ' Encryption uses a random seed, so the same input can encrypt differently each time.
            ' The loop repeats until the output decrypts back to the input, up to 101 tries, and
            ' otherwise returns the last attempt. Null characters are stripped from both
            ' directions.
            szEncrypted = CType(gf_crypt("E", "BRINOMEX", StringPassed), String).Replace(ControlChars.NullChar, "")
            szDecrypted = CType(gf_crypt("D", "BRINOMEX", szEncrypted), String).Replace(ControlChars.NullChar, "")
            If szDecrypted = StringPassed Then Return szEncrypted
            ctr = ctr + 1
        Loop Until ctr > 100
        Return szEncrypted
    End Function

    Function gf_crypt(ByVal Action As String, ByVal Key As String, ByVal Src As String, Optional ByVal doReverseCheck As Boolean = True) As Object
        Dim retval As String = ""
        Dim hKey, bSrc, bDest As Short
        Dim ctr, lKey As Short
        Dim strSrc As String = Src
        Dim stringLength As Short = CType(Key.Length, Short)

        If Action = "E" Then
            Randomize()
            ' The leading entropy Char is a junk Char which acts as
            ' a seed for the encryption scheme
            hKey = CType((Rnd() * 10000 Mod 255) + 1, Short)
            retval = Hex(hKey)
            For ctr = 1 To Len(Src)
                ' Each character code is shifted by the previous output byte, starting from the
                ' seed, modulo 255. It is then XORed with the next key character. Key must be
                ' non-empty, because Asc of an empty Mid result throws.
                bSrc = (Asc(Mid(Src, CType(ctr, Integer), 1)) + hKey) Mod 255
                ' lKey cycles over the key characters 1 to Len(Key) and then wraps back to 1.
                ' Decryption steps it the same way, so both sides pair each byte with the same key
                ' character.
                If lKey < stringLength Then
                    lKey = CType(lKey + 1, Short)
                Else
                    lKey = 1
                End If
                bSrc = bSrc Xor Asc(Mid(Key, CType(lKey, Integer), 1))
                ' get 2 Hexadecimal characters from bSrc
                retval = retval & Hex(bSrc)
                ' Each output byte becomes the shift for the next character. This chains the
                ' bytes, so decryption must go through them strictly left to right.
                hKey = bSrc
            Next ctr
        Else
            '  The leading entropy Char is used here to initiate the
            '   decryption scheme
            hKey = CType(Val("&H" & Left(Src, 2)), Short)
            ' The first two hex digits give the seed, and each following pair is one encrypted
            ' byte.
            For ctr = 3 To Len(Src) Step 2
                bSrc = CType(Val("&H" & Trim(Mid(Src, CType(ctr, Integer), 2))), Short)
                If lKey < stringLength Then
                    lKey = CType(lKey + 1, Short)
                Else
                    lKey = 1
                End If
                bDest = bSrc Xor Asc(Mid(Key, CType(lKey, Integer), 1))
                ' This undoes the modulo-255 addition: a value at or below the shift wrapped
                ' around during encryption, so 255 is added back before subtracting.
                If bDest <= hKey Then
                    bDest = CType(255 + bDest - hKey, Short)
                Else
                    bDest = CType(bDest - hKey, Short)
                End If
                retval = retval & Chr(bDest)
                hKey = bSrc
            Next ctr
        End If
        Return retval
    End Function
#End Region

    ''' <summary>
    ''' Appends "time~ö~user~ö~module~ö~action~ö~entry~ö~" to the month's event log of the data file
    ''' (folder = settings LogPath, else the application folder) when the settings file has LogEvents on.
    ''' </summary>
    Public Sub WriteToEventLogFile(ByVal strUserID As String, ByVal strModuleID As String, ByVal strActionType As String, ByVal strEntryID As String)
        Try
            Dim strPath As String = HttpContext.Current.Session("gs_SettingPath") & ""
            Dim lsLog As String = TimeLockRegLic.ff_GetSettings("APPSETTINGS", "LogEvents", strPath) & ""
            ' LogEvents must be text that CBool accepts, such as "True" or "1". Unparsable text
            ' throws, the Catch swallows it, and nothing is logged.
            If lsLog = "" OrElse Not CBool(lsLog) Then Exit Sub
            Dim lsPath As String = TimeLockRegLic.ff_GetSettings("APPSETTINGS", "LogPath", strPath) & ""
            If lsPath = "" OrElse Not Directory.Exists(lsPath) Then lsPath = HttpContext.Current.Request.PhysicalApplicationPath
            Dim lsDBName As String
            If UCase(TimeLockRegLic.ff_GetSettings("APPSETTINGS", "DataProvider", strPath)) = "JET" Then
                lsDBName = Path.GetFileName(TimeLockRegLic.ff_GetSettings("APPSETTINGS", "DBName", strPath) & "")
            Else
                lsDBName = TimeLockRegLic.ff_GetSettings("APPSETTINGS", "InitialCatalog", strPath) & ""
            End If
            ' The file is named after the Jet database file, or after the catalog for other
            ' providers, followed by the month number without padding and the four-digit year. So
            ' a new log file starts each month.
            lsDBName = lsDBName & "_Log_WS2012_" & Month(Today) & Year(Today) & ".txt"
            Using objStreamWriter As New StreamWriter(Path.Combine(lsPath, lsDBName), True, System.Text.Encoding.Default)
                ' The line is appended with the system default encoding. DateTime.Now is formatted
                ' with the current culture.
                objStreamWriter.WriteLine(DateTime.Now & "~ö~" & strUserID & "~ö~" & strModuleID & "~ö~" & strActionType & "~ö~" & strEntryID & "~ö~")
            End Using
        Catch ex As Exception
            ' the event log never stops the caller
        End Try
    End Sub

    ''' <summary>Deletes the row whose key equals ls_KeyValue; 1 when no key was given, else 0.</summary>
    Public Function gf_DeleteRecord(ByVal ls_KeyValue As String, ByVal ls_KeyName As String, ByVal ls_TableName As String, ByVal ls_DataProvider As String, ByRef pCN As OleDbConnection) As Int16
        ' Passing an empty key type makes the other overload bind the key as text.
        Return gf_DeleteRecord(ls_KeyValue, "", ls_KeyName, ls_TableName, ls_DataProvider, pCN)
    End Function

    ''' <summary>As above, with the key's type: "GUID", "Integer", else text.</summary>
    Public Function gf_DeleteRecord(ByVal ls_KeyValue As String, ByVal ls_KeyType As String, ByVal ls_KeyName As String, ByVal ls_TableName As String, ByVal ls_DataProvider As String, ByRef pCN As OleDbConnection) As Int16
        ' A blank key returns 1 and runs nothing. Otherwise the result is 0 however many rows were
        ' deleted. Errors from the delete, from New Guid or from CLng are not caught and reach the
        ' caller.
        If ls_KeyValue & "" = "" Then Return 1
        ' The table and key names go into the SQL text as they are, and only the key value is
        ' bound as a parameter.
        Using command As New OleDbCommand("DELETE FROM " & ls_TableName & " WHERE " & ls_KeyName & " = ?", pCN)
            Select Case UCase(ls_KeyType)
                Case "GUID" : command.Parameters.Add("@Key", OleDbType.Guid).Value = New Guid(ls_KeyValue)
                Case "INTEGER" : command.Parameters.AddWithValue("@Key", CLng(ls_KeyValue))
                Case Else : command.Parameters.AddWithValue("@Key", ls_KeyValue)
            End Select
            command.ExecuteNonQuery()
        End Using
        Return 0
    End Function
End Module
