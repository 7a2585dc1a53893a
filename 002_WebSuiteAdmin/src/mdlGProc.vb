' Shared helpers for an ASP.NET administration site. They open the per-session OleDb connection
' from application settings, read and write key/value rows in BQSTable, and return per-module
' security flag strings with built-in defaults. They also encrypt and decrypt stored passwords,
' bracket and store invoice numbers, load captions into Session, compare versions against a
' downloaded descriptor, render HTML error panels and add file-system access rules. Session-level
' routines read the connection from Session("cnGlobal"), so gp_cnGlobal must run first;
' gp_GetLastInvNum calls it itself, and gp_GetWebiSettings calls gp_GetLastInvNum first. Module
' fields are shared by every request, while per-user values live in Session.
Imports System.Data.OleDb
Imports System.Web
Imports System.Data.SqlClient
Imports System.Web.UI.WebControls
Imports System.IO

Public Module mdlGProc
    Public gs_lastDraftInvNum As String
    ''' <summary>
    ''' Module-level, so one value is shared by every session in the application.
    ''' gp_UpdateInvoiceNum and gp_GetLastInvNum both overwrite it and the last writer wins; each
    ''' user's own copy is kept in Session("LastInvNum").
    ''' </summary>
    Public gs_LastInvNum As String
    ''' <summary>
    ''' Address of the plain-text version descriptor that gp_GetUpdates downloads through
    ''' gf_GetWebDoc and splits into lines.
    ''' </summary>
    Public Const gc_PatchUpdateURL As String = "http://updates.example/UserService/WS2012Updates.txt"

    Public gb_CheckEmpty As Boolean = False
    Public gi_AutoProjectID As Int16 = 0
    Public gs_LastProjectID As String = ""

    Public AutoProjectID As Boolean = False

#Region " Security Related Functions "
    ''' <summary>
    ''' Returns the pipe-delimited flag string for one module and employee. A stored row is used
    ''' when present; for module 0 its first field is an encrypted password, which is either cut off
    ''' (RemovePWDField) or decrypted in place. With no row, SUPERVISOR gets level S defaults and
    ''' anyone else level H. Any exception yields an empty string, as does a module 0 row without a
    ''' pipe when the password must be decrypted, because Substring then gets a length of -1.
    ''' </summary>
    Public Function gf_GetSecuritySettings(ByVal moduleID As Int32, ByVal empID As String, ByVal Conn As OleDbConnection, Optional ByVal RemovePWDField As Boolean = True) As String
        Dim strQuery As String = ""
        Dim ls_Security As String = ""
        ' The employee ID is quoted with its single quotes doubled, so an apostrophe stays inside
        ' the literal; the module ID is an integer and is concatenated unquoted.
        strQuery = "SELECT Settings FROM SecurityTable WHERE ModuleID=" & moduleID & " AND EmployeeID='" & Replace(empID, "'", "''") & "';"
        Try
            ls_Security = gf_ExecuteQueryScalar(strQuery, Conn)
            ' An empty result here, whether from no row, a null column or a query error swallowed
            ' by gf_ExecuteQueryScalar, sends control to the default-settings branch.
            If ls_Security Is Nothing Then ls_Security = ""
            If ls_Security <> "" Then
                If moduleID = 0 Then
                    If RemovePWDField = True Then
                        ' Drops everything through the first pipe: a stored 'xxxx|1|0|' becomes
                        ' '1|0|'. With no pipe, IndexOf gives -1 and Remove(0, 0) leaves the
                        ' string unchanged.
                        ls_Security = ls_Security.Remove(0, ls_Security.IndexOf("|") + 1)
                    Else
                        Dim lsPWD As String = ls_Security.Substring(0, ls_Security.IndexOf("|"))
                        ' Remove stops just before the pipe, so lsRest keeps its leading '|'. The
                        ' rebuilt value reads '<plain password>|1|0|', keeping the same field
                        ' layout as the stored one.
                        Dim lsRest As String = ls_Security.Remove(0, ls_Security.IndexOf("|"))
                        lsPWD = DoDecrypt(lsPWD)
                        ls_Security = lsPWD.Trim + lsRest.Trim
                    End If
                End If
            Else
                ' The level is chosen from the trimmed, upper-cased ID, so ' supervisor ' also
                ' gets the S defaults.
                If empID.Trim.ToUpper = "SUPERVISOR" Then
                    ls_Security = gf_getDefaultSecuritySettings(empID, "S", moduleID)
                Else
                    ls_Security = gf_getDefaultSecuritySettings(empID, "H", moduleID)
                End If
                ' The leading field is removed for every module here, not only module 0. The
                ' module 0 default is '<empID>|flags', so this removes the ID; for other modules
                ' it removes the first flag, e.g. module 3's '1|1|1|' comes back as '1|1|'. A
                ' 'SUPERVISOR' request on module 0 returns a string starting '0|1|1|'.
                If RemovePWDField = True Then ls_Security = ls_Security.Remove(0, ls_Security.IndexOf("|") + 1)
            End If
            Return ls_Security
        Catch
            'do nothing
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Decrypts a stored value with gf_crypt and the fixed key, removing NUL characters. Because
    ''' encryption picks a random seed, each pass re-encrypts the plain text and checks that
    ''' decrypting it again gives the same text; the first pass that round-trips is returned. The
    ''' input itself decrypts the same way on every pass, so retries only vary the seed used for the
    ''' check. After the last pass the decrypted text is returned anyway. Nothing is treated as an
    ''' empty string.
    ''' </summary>
    Public Function DoDecrypt(ByVal StringPassed As String) As String
        If StringPassed Is Nothing Then StringPassed = ""
        Dim szEncrypted As String = ""
        Dim szDecrypted As String = ""
        Dim ctr As Integer = 0

        Do
            szDecrypted = CType(gf_crypt("D", "BRINOMEX", StringPassed), String)
            szDecrypted = szDecrypted.Replace(ControlChars.NullChar, "")
            szEncrypted = CType(gf_crypt("E", "BRINOMEX", szDecrypted), String)
            szEncrypted = szEncrypted.Replace(ControlChars.NullChar, "")
            If szDecrypted = gf_crypt("D", "BRINOMEX", szEncrypted) Then
                Return szDecrypted
            End If
            ctr = ctr + 1
        Loop Until ctr > 100
        Return szDecrypted
    End Function

    ''' <summary>
    ''' Encrypts with a fresh random seed and accepts the result only when decrypting it reproduces
    ''' the input exactly. A pass can fail because gf_crypt writes each byte with Hex, which prints
    ''' values below 16 as one digit, while decryption reads fixed two-digit pairs. A new seed gives
    ''' different bytes, so the loop retries up to 101 times and otherwise returns the last cipher
    ''' text.
    ''' </summary>
    Public Function DoEncrypt(ByVal StringPassed As String) As String
        If StringPassed Is Nothing Then StringPassed = ""
        Dim szEncrypted As String = ""
        Dim szDecrypted As String = ""
        Dim ctr As Integer = 0

        Do
            szEncrypted = CType(gf_crypt("E", "BRINOMEX", StringPassed), String)
            szEncrypted = szEncrypted.Replace(ControlChars.NullChar, "")
            szDecrypted = CType(gf_crypt("D", "BRINOMEX", szEncrypted), String)
            szDecrypted = szDecrypted.Replace(ControlChars.NullChar, "")
            ' The comparison is against the untrimmed input, so leading and trailing spaces must
            ' survive the round trip too.
            If szDecrypted = StringPassed Then Return szEncrypted
            ctr = ctr + 1
        Loop Until ctr > 100
        Return szEncrypted
    End Function

    ''' <summary>
    ''' Returns built-in flag strings by level and module ID. Levels S and H fill modules 0 to 46.
    ''' For module 0 the employee ID is prepended as the first field, giving the same field count as
    ''' a stored module 0 row, whose first field is the password. Levels M and L, and any unlisted
    ''' module or level, return an empty string. The level is trimmed and upper-cased, so 'h'
    ''' matches H.
    ''' </summary>
    Public Function gf_getDefaultSecuritySettings(ByVal empID As String, ByVal level As String, ByVal moduleID As Integer) As String
        Dim ls_Security As String = String.Empty
        Select Case level.Trim.ToUpper
            Case "S"
                Select Case moduleID
                    ' After gf_GetSecuritySettings cuts off the ID, this row's first flag is 0,
                    ' while the H row below starts with 1. gp_IsBQSecurityOn reads exactly that
                    ' flag.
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
                    ' This entry has no trailing pipe, so splitting it on '|' gives two elements,
                    ' while '1|1|' gives three with an empty last one.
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
            ' Levels M and L have no entries, so they leave ls_Security as an empty string.
            Case "M"

            Case "L"

        End Select
        Return ls_Security
    End Function
#End Region

    '========================================================================
    ' This function is copy of crypt() in MdlGlobal.BAS from FORMS
    '========================================================================
    Function gf_crypt(ByVal Action As String, ByVal Key As String, ByVal Src As String, Optional ByVal doReverseCheck As Boolean = True) As Object
        ' Reversible hex cipher. Encryption picks a random seed and writes it in hex. Each
        ' character then has the running seed added modulo 255 and is XORed with the next key
        ' character (cycling 1..Key.Length); its hex is appended and it becomes the next seed.
        ' Decryption reads the first two hex digits as the seed and undoes each pair. Example with
        ' seed 100, source 'A' (65), key character code 7: (65+100) Mod 255 = 165, 165 Xor 7 =
        ' 162, output '64A2'. Decrypting, 165 - 100 = 65 gives 'A'.
        Dim retval As String = ""
        Dim hKey, bSrc, bDest As Short
        ' lKey starts at 0, so the first character uses key position 1. Key must not be empty: Mid
        ' of an empty key gives '' and Asc('') throws.
        Dim ctr, lKey As Short
        Dim strSrc As String = Src
        Dim stringLength As Short = CType(Key.Length, Short)

        ' Action is compared case-sensitively: only 'E' encrypts, and every other value, including
        ' 'e', decrypts.
        If Action = "E" Then
            Randomize()
            ' The leading entropy Char is a junk Char which acts as
            ' a seed for the encryption scheme
            hKey = CType((Rnd() * 10000 Mod 255) + 1, Short)
            ' The seed expression is a Single in [1, 256) rounded to Short, so the seed lands
            ' between 1 and 256. Only seeds from 16 to 255 print as exactly the two hex digits the
            ' decrypt branch reads. Other seeds are caught by the round-trip checks in DoEncrypt
            ' and DoDecrypt.
            retval = Hex(hKey)
            For ctr = 1 To Len(Src)
                ' Adding the seed and taking Mod 255 keeps the value in 0..254 before the XOR; XOR
                ' with an ASCII key character can raise it to at most 255.
                bSrc = (Asc(Mid(Src, CType(ctr, Integer), 1)) + hKey) Mod 255
                If lKey < stringLength Then
                    lKey = CType(lKey + 1, Short)
                Else
                    lKey = 1
                End If
                bSrc = bSrc Xor Asc(Mid(Key, CType(lKey, Integer), 1))
                ' get 2 Hexadecimal characters from bSrc
                retval = retval & Hex(bSrc)
                ' The cipher byte just written becomes the offset for the next character, so
                ' changing one source character changes every later output pair.
                hKey = bSrc
            Next ctr
        Else
            '  The leading entropy Char is used here to initiate the
            '   decryption scheme
            hKey = CType(Val("&H" & Left(Src, 2)), Short)
            ' Pairs are read from the third character on, skipping the two seed digits; a trailing
            ' odd digit is read as a one-digit pair.
            For ctr = 3 To Len(Src) Step 2
                bSrc = CType(Val("&H" & Trim(Mid(Src, CType(ctr, Integer), 2))), Short)
                If lKey < stringLength Then
                    lKey = CType(lKey + 1, Short)
                Else
                    lKey = 1
                End If
                bDest = bSrc Xor Asc(Mid(Key, CType(lKey, Integer), 1))
                ' Undoes the Mod 255 addition. If the de-XORed byte is not above the seed, the sum
                ' had wrapped, so 255 is added back: with seed 200 and byte 10, 255 + 10 - 200 =
                ' 65. A byte equal to the seed maps to 255, so a source character of code 0
                ' decrypts as Chr(255).
                If bDest <= hKey Then
                    bDest = CType(255 + bDest - hKey, Short)
                Else
                    bDest = CType(bDest - hKey, Short)
                End If
                retval = retval & Chr(bDest)
                ' As in encryption, the raw cipher byte, not the decrypted character, seeds the
                ' next step, which is why both directions stay in step.
                hKey = bSrc
            Next ctr
        End If
        Return retval
    End Function

    '***********************************************************************************************
    ' the function cleans a string for records insertions/updates
    '***********************************************************************************************
    Public Function gf_CleanString(ByVal sInput As String) As String
        ' Trims the input and doubles every single quote so the result can sit inside a quoted SQL
        ' literal: " O'Neil " becomes "O''Neil". A Nothing input returns an empty string, because
        ' the VB Trim and Len functions treat Nothing as empty.
        Dim sReturned As String = String.Empty
        Dim sReserved As String = String.Empty
        Dim ls_char As String = String.Empty
        Dim li_i As Integer
        sReturned = ""
        sInput = Trim(sInput)
        For li_i = 1 To Len(Trim(sInput))
            ls_char = Mid(sInput, li_i, 1)
            If ls_char = "'" Then
                sReturned = sReturned & "''"
            Else
                sReturned = sReturned & Mid(sInput, li_i, 1)
            End If
        Next
        Return sReturned
    End Function

    '********************************************************************************************************************************************************************
    ' function returns the first column of the first row of the recordset
    '********************************************************************************************************************************************************************
    Public Function gf_ExecuteQueryScalar(ByVal pString As String, ByVal pCN As OleDbConnection) As String
        ' Returns the first column of the first row as a string. A blank command text returns ""
        ' without touching the connection. A null column, no rows and any execution error also
        ' return "", so callers cannot tell an error from an empty value. pString must not be
        ' Nothing, since Trim runs before the Try, and pCN must already be open.
        If pString.Trim() = String.Empty Then
            Return String.Empty
        Else
            Dim cmd As New OleDbCommand(pString, pCN)
            Try
                Dim pRet As Object = cmd.ExecuteScalar
                If IsDBNull(pRet) = True Or pRet Is Nothing Then
                    pRet = ""
                End If
                Return CStr(pRet)
            Catch ex As Exception
                Return String.Empty
            Finally
                cmd = Nothing
            End Try
        End If
    End Function

    '********************************************************************************************************************************************************************
    ' bind data to grid using a dataview
    '********************************************************************************************************************************************************************
    Public Sub BindGrid(ByRef grid As DataGrid, ByRef pTable As DataTable)
        ' The grid shows the new rows only after DataBind, which must follow the DataSource
        ' assignment.
        grid.DataSource = Nothing
        grid.DataSource = pTable
        grid.DataBind()
    End Sub

    '********************************************************************************************************************************************************************
    ' function return datatable based on page current page and page size.
    ' caution be taken to enforce page size and index.
    ' pCurrentPage is ZERO based to minimise number of records returned.
    ' http://msdn2.microsoft.com/en-us/library/system.data.oledb.oledbdataadapter_methods.aspx
    '********************************************************************************************************************************************************************
    Public Function gf_GetDataTable(ByRef pcnGlobal As OleDbConnection, ByVal SQL As String, ByVal pCurrentPage As Int16, ByVal pPageSize As Int16, ByVal maxRecords As Integer, Optional ByVal GetAllRows As Boolean = False) As DataTable
        '--Record starts must be at least zero

        Dim oda As New OleDbDataAdapter(SQL, pcnGlobal)
        ' Fills one page of a query into a table named WS. Paging uses
        ' OleDbDataAdapter.Fill(dataset, start, count, table), which reads and discards rows
        ' before start and keeps at most count rows after it. With GetAllRows the page arguments
        ' are ignored, and maxRecords caps the rows (0 or less means no cap). Any failure returns
        ' Nothing.
        Dim dst As New DataSet
        Dim dt As New DataTable
        ' The zero-based start row is computed in Int32: page 400 with page size 100 gives 40000,
        ' which would overflow Int16. Page 2 of size 25 starts at row 50 and returns rows 50 to
        ' 74.
        Dim i As Int32 = CType(pCurrentPage, Int32) * pPageSize
        Try
            ' Constraint checking is turned off on the dataset, so rows that break constraints in
            ' the filled schema do not abort the fill.
            dst.EnforceConstraints = False

            If GetAllRows = True Then
                If maxRecords > 0 Then
                    oda.Fill(dst, 0, maxRecords, "WS") 'get only maxRecords
                Else
                    '--Get all records
                    oda.Fill(dst, "WS")
                End If
                dt = dst.Tables("WS")
                Return dt
            Else
                oda.Fill(dst, i, CType(pPageSize, Int32), "WS")
                dt = dst.Tables("WS")
                Return dt
            End If
        Catch ex As Exception
            Return Nothing
        Finally
            dt.Dispose()
            dst.Dispose()
            oda.Dispose()
        End Try
    End Function

    '********************************************************************************************************************************************************************
    ' Function Name: f_WriteSettings
    ' Parameters   : ParamNAme =  BQWS2009
    ' Output       : None
    ' Purpose     : This function is used to write/udpate system parameters in the BQSTable.
    '- IsUserPref    - if true, add UserID by default.
    '              If false, do not add UserID
    ' - UserID        - provide a value if IsUserPref is true.
    '********************************************************************************************************************************************************************
    Public Sub gf_WriteSettings(ByRef pcnGlobal As OleDbConnection, ByVal ParamName As String, ByVal pValue As String, Optional ByVal IsUserPref As Boolean = False, Optional ByVal UserID As String = "")

        ' Upserts one BQSTable row: it counts rows with the computed key, then updates them or
        ' inserts a new row. Keys starting with GENERAL are used as given, upper-cased. Other keys
        ' get the fixed prefix, plus the upper-cased user ID when IsUserPref is set; UserID 'jd'
        ' and ParamName 'MaxRows' give the prefix followed by '_JD_MAXROWS'. The value is trimmed
        ' and quote-doubled by gf_CleanString, and an empty result is stored as NULL. Errors are
        ' not trapped, so a failing count or write throws to the caller.
        Dim strSQL As String = String.Empty
        Dim objCmd As OleDbCommand = Nothing
        Dim RecCount As Long = 0
        Dim strKeyName As String = String.Empty

        If IsUserPref = True Then
            If ParamName.ToUpper.StartsWith("GENERAL") = True Then 'special treatment for this
                strKeyName = ParamName.ToUpper
            Else
                strKeyName = "BQWS2009_" & UserID.ToUpper & "_" & ParamName.ToUpper
            End If
        ElseIf ParamName.ToUpper.StartsWith("GENERAL") = True Then
            strKeyName = ParamName.ToUpper
        Else
            strKeyName = "BQWS2009_" & ParamName.ToUpper
        End If
        ' Quotes are doubled after the key is assembled, so an apostrophe in a user ID or
        ' parameter name stays inside the literal in all three statements below.
        strKeyName = Replace(strKeyName, "'", "''")

        strSQL = "SELECT Count(ParamName) FROM BQSTable WHERE ParamName = '" & strKeyName & "';"
        objCmd = New OleDbCommand(strSQL, pcnGlobal)
        On Error GoTo 0
        ' Count returns a numeric scalar, so the conversion to Int64 holds. If the command throws,
        ' the exception leaves the Sub, because On Error GoTo 0 leaves no handler active.
        RecCount = CType(objCmd.ExecuteScalar(), Int64)
        objCmd.Cancel()
        Err.Clear()
        pValue = gf_CleanString(pValue)
        ' A count above 0 updates every row with this key, so duplicate rows end up with the same
        ' value.
        If RecCount > 0 Then
            If pValue <> "" Then
                strSQL = "UPDATE BQSTable SET ParamValue ='" & pValue & "' WHERE ParamName = '" & strKeyName & "'"
            Else
                strSQL = "UPDATE BQSTable SET ParamValue = NULL" & " WHERE ParamName = '" & strKeyName & "'"
            End If
        Else
            If pValue <> "" Then
                strSQL = "INSERT INTO BQSTable (ParamValue ,ParamName) " & "VALUES ('" & pValue & "','" & strKeyName & "')"
            Else
                strSQL = "INSERT INTO BQSTable (ParamValue ,ParamName) " & "VALUES ( NULL ,'" & strKeyName & "')"
            End If
        End If

        objCmd.CommandText = strSQL
        objCmd.ExecuteNonQuery()
        objCmd = Nothing
    End Sub

    '********************************************************************************************************************************************************************
    ' Function Name: f_WriteSettings
    ' Parameters   : ParamNAme = GENERAL , MODULE , BQWS2012 or NULL
    ' Output       : None
    '********************************************************************************************************************************************************************
    Public Sub gf_WriteSettingsMain(ByRef pcnGlobal As OleDbConnection, ByVal ParamName As String, ByVal pValue As String, Optional ByVal IsUserPref As Boolean = False, Optional ByVal UserID As String = "")
        ' Same upsert as gf_WriteSettings with a different key rule. User preferences get the
        ' other fixed prefix plus the user ID exactly as passed, not upper-cased. Every other key,
        ' GENERAL or not, is just upper-cased without a prefix.
        Dim strSQL As String = String.Empty
        Dim objCmd As OleDbCommand = Nothing
        Dim RecCount As Long = 0
        Dim strKeyName As String = String.Empty

        If IsUserPref = True Then
            If ParamName.ToUpper.StartsWith("GENERAL") = True Then
                strKeyName = ParamName.ToUpper
            Else
                strKeyName = "BQWS2012_" & UserID & "_" & ParamName.ToUpper
            End If
        ElseIf ParamName.ToUpper.StartsWith("GENERAL") = True Then
            strKeyName = ParamName.ToUpper
        Else
            strKeyName = ParamName.ToUpper
        End If
        strKeyName = Replace(strKeyName, "'", "''")

        strSQL = "SELECT Count(ParamName) FROM BQSTable WHERE ParamName = '" & strKeyName & "';"
        objCmd = New OleDbCommand(strSQL, pcnGlobal)
        ' From here on errors are suppressed. If the count fails, RecCount keeps its initial 0 and
        ' an INSERT is built instead of an UPDATE.
        On Error Resume Next
        RecCount = CType(objCmd.ExecuteScalar(), Int64)
        objCmd.Cancel()
        Err.Clear()
        pValue = gf_CleanString(pValue)

        If RecCount > 0 Then
            If pValue <> "" Then
                strSQL = "UPDATE BQSTable SET ParamValue ='" & pValue & "' WHERE ParamName = '" & strKeyName & "'"
            Else
                strSQL = "UPDATE BQSTable SET ParamValue = NULL" & _
                        " WHERE ParamName = '" & strKeyName & "'"
            End If
        Else
            If pValue <> "" Then
                strSQL = "INSERT INTO BQSTable (ParamValue ,ParamName) " & _
                                   "VALUES ('" & pValue & "','" & strKeyName & "')"
            Else
                strSQL = "INSERT INTO BQSTable (ParamValue ,ParamName) " & _
                                   "VALUES ( NULL ,'" & strKeyName & "')"
            End If
        End If
        objCmd.CommandText = strSQL
        ' A failure of this write is also suppressed, so the caller gets no sign that nothing was
        ' stored.
        objCmd.ExecuteNonQuery()
        objCmd = Nothing
    End Sub

    '********************************************************************************************************************************************************************
    ' function to increment invoice number and return next draft invoice number
    ' port from VelroVio Invoice Module - gp_AddCurlyBracket!!
    '********************************************************************************************************************************************************************
    Friend Function gp_AddCurlyBrackets(ByVal Session As System.Web.SessionState.HttpSessionState, ByVal pLastInvNum As String) As String
        ' Rewrites an invoice number so its numeric part is wrapped in braces, then stores it as
        ' LastInvNum in Miscellaneous; the number itself is not incremented. It finds the first
        ' digit and the first character from ASCII 33–47, A–Z or 97–126, then picks a layout.
        ' All-digit input becomes '{n}', input starting with a digit becomes '{n}rest', and
        ' anything else becomes 'prefix{n}'. Val drops leading zeros, and an empty input gives
        ' '{1000}'. Any exception returns Nothing. Session must hold an open 'cnGlobal'
        ' connection.
        Dim rs_Misc As DataRow = Nothing
        Dim ls_NewInvNum As String = Nothing
        Try

            Dim pNextDraftInvNum As Int16, li_i As Int16, li_firstnum As Int16, li_firstchar As Int16
            Dim pFirstPart As String, pNextPart As String, sTestNum As String, pTrailingText As String
            Try
                If Trim(pLastInvNum) = "" Then
                    ls_NewInvNum = "{1000}"
                Else
                    sTestNum = Trim(pLastInvNum)

                    ' The sentinel 9999 means no digit was found. InStr positions are 1-based, and
                    ' 0 (not found) is ignored.
                    li_firstnum = 9999
                    '-Test for integers first 0..9
                    For li_i = 0 To 9
                        pNextDraftInvNum = CType(InStr(1, sTestNum, CStr(li_i)), Int16)
                        If pNextDraftInvNum < li_firstnum And pNextDraftInvNum <> 0 Then
                            li_firstnum = pNextDraftInvNum
                        End If
                    Next li_i

                    li_firstchar = 9999
                    ' Codes 33 to 47 are the punctuation from '!' to '/'. Together with the two
                    ' loops below, codes 58–64, 91–96 and the space are not searched, so '12:30'
                    ' counts as having no such character and becomes '{12}'.
                    For li_i = 33 To 47
                        pNextDraftInvNum = CType(InStr(1, sTestNum, Chr(li_i)), Int16)
                        If pNextDraftInvNum < li_firstchar And pNextDraftInvNum <> 0 Then
                            li_firstchar = pNextDraftInvNum
                        End If
                    Next li_i

                    '-Test for integers First 65..90 Upper case
                    For li_i = 65 To 90
                        pNextDraftInvNum = CType(InStr(1, sTestNum, Chr(li_i)), Int16)
                        If pNextDraftInvNum < li_firstchar And pNextDraftInvNum <> 0 Then
                            li_firstchar = pNextDraftInvNum
                        End If
                    Next li_i

                    '-Test for integers 97..126 Lower case
                    For li_i = 97 To 126
                        pNextDraftInvNum = CType(InStr(1, sTestNum, Chr(li_i)), Int16)
                        If pNextDraftInvNum < li_firstchar And pNextDraftInvNum <> 0 Then
                            li_firstchar = pNextDraftInvNum
                        End If
                    Next li_i

                    ' No letter or listed punctuation: the whole value is read by Val, so '001050'
                    ' becomes '{1050}'.
                    If li_firstchar = 9999 Then
                        pLastInvNum = "{" & Val(pLastInvNum) & "}"
                    Else
                        Select Case li_firstnum
                            ' Starts with a digit: the digits before the first listed character
                            ' become the braced number and the rest is kept. '0042-A' has its
                            ' first listed character at 5, so '0042' becomes '{42}' and the result
                            ' is '{42}-A'.
                            Case 1
                                '------This is the Same as the Else clause except to add the Leading 0 to String
                                pNextPart = Right$(sTestNum, Len(Trim(pLastInvNum)) - li_firstchar + 1)
                                pFirstPart = Left$(sTestNum, li_firstchar - 1)
                                '------To remove the Leading 0
                                pFirstPart = CStr(Val(pFirstPart))
                                pLastInvNum = "{" & pFirstPart & "}" & pNextPart
                            Case Else
                                ' No digit at all: a '0' is appended and treated as the first
                                ' digit, so 'ABC' becomes 'ABC{0}'. pLastInvNum is reassigned so
                                ' that the length used below includes the appended digit.
                                If li_firstnum = 9999 Then
                                    sTestNum = sTestNum & "0"
                                    pLastInvNum = sTestNum
                                    li_firstnum = Len(sTestNum)
                                End If

                                ' Keeps the prefix up to the first digit, then reads the tail with
                                ' Val, which keeps only the leading numeric run. 'INV-0057' gives
                                ' 'INV-' and 57, so 'INV-{57}'; a tail such as '57B' also reads as
                                ' 57.
                                pFirstPart = Left$(sTestNum, li_firstnum - 1)
                                pNextPart = Right$(sTestNum, Len(Trim(pLastInvNum)) - li_firstnum + 1)
                                pNextPart = CStr(Val(pNextPart))
                                pLastInvNum = pFirstPart & "{" & pNextPart & "}" 'BQ Upgrade 2012
                        End Select
                    End If
                    pLastInvNum = Trim(pLastInvNum)
                    ls_NewInvNum = pLastInvNum
                End If

                pTrailingText = String.Empty
                ' The UPDATE has no WHERE clause, so Miscellaneous is treated as holding one row.
                ' gf_ExecuteQuery suppresses errors, so a failed write still returns the bracketed
                ' number.
                gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), "UPDATE Miscellaneous SET LastInvNum = '" & Replace(ls_NewInvNum, "'", "''") & "';")
            Catch ex As Exception
                ls_NewInvNum = Nothing
            End Try
        Finally
            rs_Misc = Nothing
        End Try
        Return ls_NewInvNum
    End Function

    '********************************************************************************************************************************************************************
    ' Function Name:   SBWriteToEventLogFile
    ' Parameters   :   Module Name and Exception Message
    ' Output       :   writes to event log file.
    '********************************************************************************************************************************************************************
    Public Sub WriteToEventLogFile(ByVal strUserID As String, ByVal strModuleID As String, ByVal strActionType As String, ByVal strEntryID As String)
        ' Don't throw errors from here
        Dim lsEventText As String
        ' Appends one line describing a user action to a monthly text log. Logging happens only
        ' when the LogEvents setting is present and converts to True. The folder is LogPath, or
        ' the application's physical path when that setting is empty or names a missing folder.
        ' The file name is the database name (the Jet file name, or the SQL catalog), a fixed log
        ' tag, the unpadded month, the year and '.txt'. For catalog 'Sales' in November, the tag
        ' is followed by '11' and the year.
        Dim lsDBName As String
        Dim objStreamWriter As StreamWriter = CType(Nothing, StreamWriter)
        Dim strEx As Exception

        Dim strPath As String = HttpContext.Current.Session("gs_SettingPath")
        If String.IsNullOrEmpty(TimeLockRegLic.ff_GetSettings("APPSETTINGS", "LogEvents", strPath)) Then Exit Sub
        ' Converting text to Boolean accepts 'True' or 'False' and numeric text such as '0' or
        ' '1'.
        If Not CType(TimeLockRegLic.ff_GetSettings("APPSETTINGS", "LogEvents", strPath), Boolean) Then Exit Sub
        Dim lsPath As String
        If String.IsNullOrEmpty(TimeLockRegLic.ff_GetSettings("APPSETTINGS", "LogPath", strPath)) Then
            lsPath = My.Request.PhysicalApplicationPath
        Else
            lsPath = CType(TimeLockRegLic.ff_GetSettings("APPSETTINGS", "LogPath", strPath), String)
        End If

        If Not (System.IO.Directory.Exists(lsPath)) Then
            lsPath = My.Request.PhysicalApplicationPath
        End If
        ' Ensures a trailing separator so the file name can be appended directly.
        If Not lsPath.EndsWith("\") Then lsPath = lsPath & "\"

        If UCase(TimeLockRegLic.ff_GetSettings("APPSETTINGS", "DataProvider", strPath)) = "JET" Then
            lsDBName = TimeLockRegLic.ff_GetSettings("APPSETTINGS", "DBName", strPath)
            ' Dir returns only the file-name part of the Jet database path when the file exists.
            ' When it does not, Dir returns an empty string and the log name starts with the tag.
            lsDBName = Dir(lsDBName)
        Else
            lsDBName = TimeLockRegLic.ff_GetSettings("APPSETTINGS", "InitialCatalog", strPath)
        End If
        lsDBName = lsDBName & "_Log_WS2012_" & CType(Month(Today), String) & CType(Year(Today), String) & ".txt"
        Try
            ' Fields are separated by the token '~ö~', with the timestamp written first and a
            ' trailing separator closing the line. Each line therefore splits into five values
            ' plus an empty last element.
            lsEventText = strUserID & "~ö~" & strModuleID & "~ö~" & strActionType & "~ö~" & strEntryID & ""
            ' True opens the file in append mode, so each call adds one line and the file is
            ' created on first use. Encoding.Default writes in the system ANSI code page, which is
            ' how 'ö' is stored.
            objStreamWriter = New StreamWriter(lsPath & lsDBName, True, System.Text.Encoding.Default)
            objStreamWriter.WriteLine(DateTime.Now & "~ö~" & lsEventText & "~ö~")

        Catch strEx
        Finally
            ' If the writer could not be created it is still Nothing and Close throws. This inner
            ' Try absorbs that, so a failed write or close is not reported.
            Try
                objStreamWriter.Close()
            Catch strEx
                'Don't re-throw errors within this proc
            End Try

        End Try
    End Sub

    '********************************************************************************************************************************************************************
    ' Function Name: f_Get_DB_Settings
    ' Parameters   : ParamNAme = GENERAL , MODULE , BQRPT or NULL
    ' Output       : None
    '********************************************************************************************************************************************************************
    Public Function gf_GetSettings(ByRef pcnGlobal As OleDbConnection, ByRef KeyName As String, ByVal defValue As String, Optional ByVal IsUserPref As Boolean = False, Optional ByVal UserID As String = "") As String
        ' Reads one BQSTable value by a computed key and returns it trimmed, or defValue when it
        ' is blank or missing. GENERAL keys are used as given, upper-cased. User preferences get
        ' the fixed prefix and the upper-cased user ID. MODULE keys have 'MODULE_' removed and no
        ' prefix, so 'MODULE_ACTIVITY_COMP' looks up 'ACTIVITY_COMP'. All others get the prefix
        ' alone. Because KeyName is ByRef, the MODULE branch also changes the caller's variable.
        On Error Resume Next

        Dim strSQL As String = String.Empty
        Dim oCmd As OleDbCommand, rtnVal As String, strKeyName As String

        If IsUserPref = True Then
            If KeyName.ToUpper.StartsWith("GENERAL") = True Then
                strKeyName = KeyName.ToUpper
            Else
                strKeyName = "BQWS2009_" & UserID.ToUpper & "_" & KeyName.ToUpper
            End If
        Else
            If KeyName.ToUpper.StartsWith("GENERAL") = True Then
                strKeyName = KeyName.ToUpper
            ElseIf KeyName.ToUpper.StartsWith("MODULE") Then
                ' StartsWith is tested on the upper-cased name but Replace is case-sensitive, so
                ' 'module_x' passes the test yet is looked up whole as 'MODULE_X'.
                KeyName = KeyName.Replace("MODULE_", "")
                strKeyName = KeyName.ToUpper
            Else
                strKeyName = "BQWS2009_" & KeyName.ToUpper
            End If
        End If

        strSQL = "SELECT ParamValue FROM BQSTable WHERE ParamName = '" & Replace(strKeyName, "'", "''") & "';"
        oCmd = New OleDbCommand(strSQL, pcnGlobal)
        ' Appending "" turns a missing row (Nothing) or a null column into an empty string before
        ' the blank check.
        rtnVal = CType(oCmd.ExecuteScalar & "", String)

        If rtnVal.Trim = "" Then rtnVal = defValue

        oCmd.Dispose()

        Return rtnVal.Trim
    End Function

    ''' <summary>
    ''' Trim runs before On Error Resume Next, so a Nothing pString throws to the caller instead of
    ''' returning -1. The connection must already be open. gp_AddCurlyBrackets and
    ''' gf_CreateSQLAccountsQueries rely on the suppression to keep going after a failed statement.
    ''' </summary>
    Public Function gf_ExecuteQuery(ByRef pcnGlobal As OleDbConnection, ByVal pString As String) As Int32
        '--Initialize a returnvalue
        Dim ReturnValue As Int32 = -1
        ' This function executes a query statement.  Can delete
        ' or insert records.  Returns the number of rows affected.
        ' If no rows were affected or an error occurred, -1 is returned.
        If (pString.Trim()) = "" Then
            Return ReturnValue
        End If
        On Error Resume Next
        Dim cmd As New OleDbCommand(pString, pcnGlobal)
        ReturnValue = cmd.ExecuteNonQuery()
        cmd = Nothing
        Return ReturnValue
    End Function

    '********************************************************************************************************************************************************************
    ' Function MakeUSDATE - converts dates to a US date for sql server
    '********************************************************************************************************************************************************************
    Public Function MakeUSDATE(ByVal inDate As DateTime) As String
        ' Builds month/day/year text with no zero padding, whatever the server's culture: month 7
        ' and day 4 give '7/4/' followed by the year. The fallback string is returned only if
        ' building the text raises an error.
        On Error Resume Next
        Dim OutDate As String
        OutDate = inDate.Month & "/" & inDate.Day & "/" & inDate.Year
        If Err.Number Then OutDate = "01/01/100"
        Return OutDate
    End Function

    '********************************************************************************************************************************************************************
    ' Function Name: f_GetDecimalDate
    ' PArameter    : pDate - date to convert
    ' Output       : Decimal Date
    ' Purpose     : This function is used to convert the date into decimal.
    '********************************************************************************************************************************************************************
    Public Function gf_GetDecimalDate(ByVal pDate As Date) As String
        ' ToOADate gives the day count as a Double, with the time of day as the fraction. The
        ' implicit Double-to-String conversion follows the current culture, so a comma separator
        ' is swapped for a dot: a value shown as '123,25' becomes '123.25'.
        Dim strTestDate As String = ""

        On Error Resume Next

        strTestDate = pDate.ToOADate
        strTestDate = strTestDate.Replace(",", ".")
        Return strTestDate
    End Function

    ''' <summary>
    ''' Deletes rows whose key column equals a string value. It returns 1 without touching the
    ''' database when the value is empty, and 0 after the statement runs. The value is quoted with
    ''' apostrophes doubled, while the table and column names are inserted as given. Execution
    ''' errors are not trapped and reach the caller.
    ''' </summary>
    Public Function gf_DeleteRecord(ByVal ls_KeyValue As String, ByVal ls_KeyName As String, ByVal ls_TableName As String, ByVal ls_DataProvider As String, ByRef pCN As OleDbConnection) As Int16
        Dim command As OleDbCommand
        Dim sSQL As String

        If ls_KeyValue = "" Then
            gf_DeleteRecord = 1
            Exit Function
        End If

        sSQL = "DELETE FROM " & ls_TableName & " "
        sSQL = sSQL & "WHERE " & ls_KeyName & " = '" & Replace(ls_KeyValue, "'", "''") & "';"
        command = New OleDbCommand(sSQL, pCN)

        command.ExecuteNonQuery()
        gf_DeleteRecord = 0
    End Function

#Region " User Settings Functions "
    '********************************************************************************************************************************************************************
    ' Function Name: gf_GetGroupSettings
    ' PArameters   : User 
    ' Output       : None
    ' Purpose     : This function is used to get the groups settings information based on the users.
    '********************************************************************************************************************************************************************
    Public Function gf_GetGroupSettings(ByRef pcnGlobal As OleDbConnection, ByVal UserID As String, ByRef KeyName As String, ByVal defValue As String) As String
        ' Works like gf_GetSettings with IsUserPref set, except that GENERAL keys get no special
        ' case. The key is always the fixed prefix, the upper-cased user ID and the upper-cased
        ' name; user 'jd' and 'ColOrder' give the prefix followed by '_JD_COLORDER'. A blank or
        ' missing value yields defValue, and the result is trimmed.
        On Error Resume Next

        Dim strSQL As String = String.Empty
        Dim oCmd As OleDbCommand, rtnVal As String, strKeyName As String
        strKeyName = "BQWS2009_" & UserID.ToUpper & "_" & KeyName.ToUpper
        strSQL = "SELECT ParamValue FROM BQSTable WHERE ParamName = '" & Replace(strKeyName, "'", "''") & "';"
        oCmd = New OleDbCommand(strSQL, pcnGlobal)
        rtnVal = CType(oCmd.ExecuteScalar & "", String)

        If rtnVal.Trim = "" Then rtnVal = defValue

        oCmd.Dispose()

        Return rtnVal.Trim
    End Function
#End Region

    ''' <summary>
    ''' Overload that formats the key by type. For 'GUID', Jet gets a {guid {...}} literal and other
    ''' providers a quoted '{...}' string. For 'Integer' the value passes through CLng, so
    ''' non-numeric text throws before anything runs. ls_KeyType is matched case-sensitively. An
    ''' empty value returns 1; a completed delete returns 0.
    ''' </summary>
    Public Function gf_DeleteRecord(ByVal ls_KeyValue As String, ByVal ls_KeyType As String, ByVal ls_KeyName As String, ByVal ls_TableName As String, ByVal ls_DataProvider As String, ByRef pCN As OleDbConnection) As Int16
        Dim command As OleDbCommand
        Dim sSQL As String

        If ls_KeyValue = "" Then
            gf_DeleteRecord = 1
            Exit Function
        End If

        sSQL = "DELETE FROM " & ls_TableName & " "
        Select Case ls_KeyType
            Case "GUID"
                If UCase(ls_DataProvider) = "JET" Then
                    sSQL = sSQL & "WHERE " & ls_KeyName & " = {guid {" & Replace(ls_KeyValue, "'", "''") & "}};"
                Else
                    sSQL = sSQL & "WHERE " & ls_KeyName & " = '{" & Replace(ls_KeyValue, "'", "''") & "}';"
                End If
            Case "Integer"
                sSQL = sSQL & "WHERE " & ls_KeyName & " = " & CLng(ls_KeyValue) & ";"
        End Select

        command = New OleDbCommand(sSQL, pCN)

        command.ExecuteNonQuery()
        gf_DeleteRecord = 0
    End Function

    ''' <summary>
    ''' Stores either the last project ID or the last invoice number. 'PROJ' saves InvNum to Session
    ''' and to the LAST_PROJECTID setting, which is non-user and so uses the prefixed key. Any other
    ''' UpdateType writes InvNum to Miscellaneous, updating every row if one exists or inserting one
    ''' otherwise. It then sets both the module field and Session. Session("cnGlobal") must be open.
    ''' </summary>
    Public Sub gp_UpdateInvoiceNum(ByVal session As System.Web.SessionState.HttpSessionState, Optional ByVal UpdateType As String = "INV", Optional ByVal InvNum As String = "")
        If UpdateType = "PROJ" Then
            session("LastProjectID") = InvNum
            gf_WriteSettings(CType(session("cnGlobal"), OleDbConnection), "LAST_PROJECTID", CType(session("LastProjectID"), String), False, "")
        Else
            Dim sSql As String = "SELECT Count(VersionNum) FROM Miscellaneous;"
            Dim command As OleDbCommand = New OleDbCommand(sSql, CType(session("cnGlobal"), OleDbConnection))
            ' ExecuteScalar returns an Object, so the comparison with 0 is resolved at run time
            ' against the numeric count.
            If command.ExecuteScalar <> 0 Then
                sSql = "UPDATE Miscellaneous SET LastInvNum ='" & Replace(InvNum, "'", "''") & "'"
            Else
                sSql = "INSERT INTO Miscellaneous (LastInvNum) VALUES ('" & Replace(InvNum, "'", "''") & "')"
            End If
            command.CommandText = sSql
            command.ExecuteNonQuery()
            gs_LastInvNum = InvNum
            command = Nothing

            session("LastInvNum") = InvNum

        End If


    End Sub

    '********************************************************************************************************************************************************************
    ' Function Name: gp_GetLastInvNum
    ' Parameters   : None
    ' Output       : None
    '********************************************************************************************************************************************************************
    Public Sub gp_GetLastInvNum(ByVal session As System.Web.SessionState.HttpSessionState, ByVal ReadMiscTable As Int32)

        ' Loads the last invoice number into Session and gs_LastInvNum, wrapping it in braces when
        ' needed, and makes sure the draft-number setting exists. It opens the session connection
        ' first through gp_cnGlobal. A blank stored value starts at '1000', which
        ' gp_AddCurlyBrackets turns into '{1000}' and also writes back.
        Dim strLastInvNum As String = ""
        gs_LastInvNum = "1000"

        gp_cnGlobal()
        '------If LastDraftInvNum has been read, but LastInvNum has never been written to.
        strLastInvNum = gf_ExecuteQueryScalar("SELECT Miscellaneous.LastInvNum from Miscellaneous", CType(session("cnGlobal"), OleDbConnection))
        If Trim(strLastInvNum) = "" Then
            strLastInvNum = "1000"
        End If

        ' A '}' after the first character marks a value already in bracket form, which is used
        ' unchanged; otherwise the value is bracketed and saved. If bracketing fails, Nothing is
        ' stored in Session and in gs_LastInvNum.
        If strLastInvNum.IndexOf("}") > 0 Then
            '-- Do not add curly bracket - Version introduced problem
        Else
            strLastInvNum = gp_AddCurlyBrackets(session, strLastInvNum)
        End If
        session("LastInvNum") = strLastInvNum
        gs_LastInvNum = strLastInvNum

        Dim ls_LastDraftInvNum As String = "1000"
        ls_LastDraftInvNum = gf_GetSettings(CType(session("cnGlobal"), OleDbConnection), "GENERAL_LASTDRAFTINVNUM", "1000")
        ' Writing back the value just read inserts the row with '1000' when it did not exist.
        ' Otherwise the stored value is kept, apart from the trimming done by gf_GetSettings.
        gf_WriteSettings(CType(session("cnGlobal"), OleDbConnection), "GENERAL_LASTDRAFTINVNUM", ls_LastDraftInvNum)
        session("LastDraftInvNum") = ls_LastDraftInvNum
    End Sub

    ''' <summary>
    ''' Compares the version in the downloaded descriptor with this application's version and
    ''' returns a message. If the remote version is newer and the descriptor's download flag is not
    ''' '1', the update notice is returned only when MessageOnly is True; otherwise ''. If the local
    ''' version is the same or newer, the up-to-date notice is returned unless MessageOnly is True.
    ''' Any error, including a failed download or non-numeric version parts, returns ''.
    ''' </summary>
    Public Function gp_GetUpdates(Optional ByVal MessageOnly As Boolean = False) As String
        Try
            Dim lsMessage As String = ""
            Dim lsDetail As String = ""
            Dim arrDetail() As String
            Dim lsMajor As String = String.Empty
            Dim lsMinor As String = String.Empty
            Dim lsBuildNo As String = String.Empty
            Dim lsDate As String = String.Empty
            Dim lsMSG As String = String.Empty
            Dim lsLink As String = String.Empty
            Dim lsMajor1 As String = String.Empty
            Dim lsMinor1 As String = String.Empty
            Dim lsBuildNo1 As String = String.Empty
            Dim lsAppVer As String = String.Empty
            Dim strAppVer() As String
            Dim AttemptAgain As Boolean
            Dim lsDownloadDir As String = String.Empty
            Dim lsDestTemp As String = String.Empty
            Dim lsDestinationClientPath As String = String.Empty

            lsDetail = ""
            lsMessage = ""
            AttemptAgain = False
            lsDetail = gf_GetWebDoc(gc_PatchUpdateURL)

datastartall:
            ' Line feeds are removed and the text is split on carriage returns, so CRLF and CR
            ' endings both give one element per line. LF-only text becomes a single line: the
            ' field reads are skipped and the version conversion below fails, returning ''.
            lsDetail = lsDetail.Replace(vbLf, "")
            lsMajor = String.Empty
            lsMinor = String.Empty
            lsBuildNo = String.Empty
            lsDate = String.Empty
            lsMSG = String.Empty
            lsDownloadDir = String.Empty
            lsLink = String.Empty
            lsMajor1 = String.Empty
            lsMinor1 = String.Empty
            lsBuildNo1 = String.Empty
            lsDestTemp = String.Empty
            lsDestinationClientPath = String.Empty
            arrDetail = lsDetail.Split(vbCr)
            If UBound(arrDetail) > 0 Then
                lsMajor = arrDetail(1)
                lsMinor = arrDetail(3)
                lsBuildNo = arrDetail(5)
                lsDate = arrDetail(7)
                lsDownloadDir = arrDetail(9)
                lsMSG = arrDetail(11)
                lsLink = arrDetail(13)
                lsMajor1 = arrDetail(15)
                lsMinor1 = arrDetail(17)
                lsBuildNo1 = arrDetail(19)
                lsDestTemp = arrDetail(21)
                lsDestinationClientPath = arrDetail(23)
            End If

            Try
                ' The local version comes from the executing assembly's file version. The
                ' descriptor's local-version lines read above are overwritten on every path that
                ' gets past this Try.
                lsAppVer = CType(System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly().Location).FileVersion, String)

                If lsAppVer Is Nothing Or lsAppVer = "" Or lsAppVer = "0.0.0.0" Then
                    lsAppVer = TimeLockRegLic.ff_GetSettings("APPSETTINGS", "AppVer", HttpContext.Current.Session("gs_SettingPath"))
                    strAppVer = lsAppVer.Split(".")
                    If strAppVer.Length > 0 Then
                        lsMajor1 = strAppVer(0)
                        lsMinor1 = strAppVer(1)
                        lsBuildNo1 = strAppVer(2)
                    Else
                        Return String.Empty
                    End If
                Else
                    lsMajor1 = CType(System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly().Location).FileMajorPart, String)
                    lsMinor1 = CType(System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly().Location).FileMinorPart, String)
                    lsBuildNo1 = CType(System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly().Location).FileBuildPart, String)
                End If
            Catch ex As Exception
                Return String.Empty
            End Try

            ' System.Version compares numerically part by part, so remote 5.2.10 counts as newer
            ' than local 5.2.9, which a string comparison would get wrong.
            If New System.Version(CType(lsMajor, Integer), CType(lsMinor, Integer), CType(lsBuildNo, Integer)) > _
                New System.Version(CType(lsMajor1, Integer), CType(lsMinor1, Integer), CType(lsBuildNo1, Integer)) Then
                If lsDownloadDir <> "1" Then


                    lsDetail = ""
                    If MessageOnly = False Then

                    Else
                        Dim strConstructVer As String = lsMajor & "." & lsMinor & "." & lsBuildNo
                        Dim strReturnVer As String = lsMajor1 & "." & lsMinor1 & "." & lsBuildNo1
                        lsMessage = "Free update is available for " + HttpContext.Current.Session("gs_MyProductName") + ". Please download this update on your web server via the Web Suite 2007 Server Manager. Downloaded patch must be installed on the web server."

                        Return lsMessage
                    End If
                Else
                    Return ""
                End If
            ElseIf AttemptAgain = True Then
                lsDetail = gf_GetWebDoc(gc_PatchUpdateURL)
                AttemptAgain = False
                GoTo datastartall
            Else
                If MessageOnly = False Then
                    lsMessage = "You are using the latest version of " + HttpContext.Current.Session("gs_MyProductName") + "."
                End If
                Return lsMessage
            End If
            Return String.Empty
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Downloads a URL with GET and returns the body decoded as UTF-7. With UseProxy the request
    ''' goes through the given proxy, using domain credentials when Domain is set. With ShowProgress
    ''' True nothing is read and '' is returned. Any failure, including timeouts and HTTP errors
    ''' raised by GetResponse, returns Nothing, so callers must test for Nothing before using the
    ''' text.
    ''' </summary>
    Public Function gf_GetWebDoc(ByVal URL As String, Optional ByVal UseProxy As Boolean = False, Optional ByVal ProxyAddress As String = "", Optional ByVal ProxyPort As Int32 = 0, Optional ByVal UserName As String = "", Optional ByVal PassWord As String = "", Optional ByVal Domain As String = "", Optional ByVal ShowProgress As Boolean = False) As String
        Try
            Dim sDoc As String = String.Empty
            Dim Result As Byte()
            Result = New Byte(999) {}
            Dim Connection As System.Net.WebRequest = System.Net.WebRequest.Create(URL)
            If UseProxy = True Then
                Dim webProxy As New System.Net.WebProxy(ProxyAddress, ProxyPort)
                If Domain <> "" Then
                    webProxy.Credentials = New System.Net.NetworkCredential(UserName, PassWord, Domain)
                Else
                    webProxy.Credentials = New System.Net.NetworkCredential(UserName, PassWord)
                End If
                Connection.Proxy = webProxy
            End If
            Connection.Method = "GET"
            ' The timeout is in milliseconds (5 seconds) and bounds the GetResponse call.
            Connection.Timeout = 5000
            Dim response As System.Net.WebResponse = Connection.GetResponse()
            If ShowProgress = True Then

            Else
                Dim oRead As New System.IO.StreamReader(response.GetResponseStream(), System.Text.Encoding.UTF7)
                sDoc = oRead.ReadToEnd()
                oRead.Close()
            End If
            Return sDoc
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Swaps the CSS left and top of the day and month drop-downs when the current culture's short
    ''' date pattern is exactly 'd/MM/yyyy' or 'dd/MM/yyyy', putting the day where the month was.
    ''' Any other pattern, such as 'dd.MM.yyyy', leaves the layout alone. Each call swaps the
    ''' positions, so two calls on the same controls restore the original layout.
    ''' </summary>
    Public Sub gp_SetDDmonthDDdayLocation(ByRef ddMonth As DropDownList, ByRef ddDay As DropDownList)
        '-- Month and Day drop down location
        If (System.Globalization.DateTimeFormatInfo.CurrentInfo.ShortDatePattern = "d/MM/yyyy") Or _
                (System.Globalization.DateTimeFormatInfo.CurrentInfo.ShortDatePattern = "dd/MM/yyyy") Then
            Dim left1 As String = ddDay.Style("left")
            Dim top1 As String = ddDay.Style("top")
            Dim left2 As String = ddMonth.Style("left")
            Dim top2 As String = ddMonth.Style("top")
            ddDay.Style("left") = left2
            ddDay.Style("top") = top2

            ddMonth.Style("left") = left1
            ddMonth.Style("top") = top1
        End If

    End Sub

#Region " Error reporting to the page level "
    ''' <summary>
    ''' Returns a self-contained HTML fragment, an inline style plus a table, describing a page
    ''' error for the current request. Request values are HTML-encoded, except the port and server
    ''' software. pErrMessage, pErrSuggestion and pReturnPage are inserted as raw HTML, which lets
    ''' callers such as gp_cnGlobal pass '&lt;BR&gt;' tags. An empty suggestion is replaced by a
    ''' default text, and the Return Page row appears only when pReturnPage is set.
    ''' HttpContext.Current must be available.
    ''' </summary>
    Public Function gf_BuildHTMLErrMsg(ByVal pErrMessage As String, Optional ByVal pErrSuggestion As String = "", Optional ByVal pReturnPage As String = "") As String
        Dim StrHTML As New System.Text.StringBuilder
        If pErrSuggestion = "" Then
            pErrSuggestion = "Please refer to installation documentation or help file<BR>"
            pErrSuggestion = pErrSuggestion & "You can also visit Knowledge Base for more details."
        End If

        StrHTML.Append("<style type=""text/css"">")
        StrHTML.Append("<!--")
        StrHTML.Append(".basix {")
        StrHTML.Append("font-family: Verdana, Arial, Helvetica, sans-serif;")
        StrHTML.Append("font-size: 12px;")
        StrHTML.Append("}")
        StrHTML.Append(".header1 {")
        StrHTML.Append("font-family: Verdana, Arial, Helvetica, sans-serif;")
        StrHTML.Append("font-size: 12px;")
        StrHTML.Append("font-weight: bold;")
        StrHTML.Append("color: #000099;")
        StrHTML.Append("}")
        StrHTML.Append(".tlbbkground1 {")
        StrHTML.Append("background-color: #000099;")
        StrHTML.Append("}")
        StrHTML.Append("-->")
        StrHTML.Append("</style>")

        StrHTML.Append("<table width=""85%"" border=""0"" align=""center"" cellpadding=""5"" cellspacing=""1"" class=""tlbbkground1"">")
        StrHTML.Append("<tr bgcolor=""#eeeeee"">")
        StrHTML.Append("<td colspan=""2"" class=""header1"">Page Error</td>")
        StrHTML.Append("</tr>")
        '9/12/06
        StrHTML.Append("<tr>")
        StrHTML.Append("<td width=""100"" align=""right"" bgcolor=""#eeeeee"" class=""header1"" nowrap>IP Address</td>")
        StrHTML.Append("<td bgcolor=""#FFFFFF"" class=""basix"">" & HttpUtility.HtmlEncode(HttpContext.Current.Request.ServerVariables("REMOTE_ADDR")) & "</td>")
        StrHTML.Append("</tr>")
        '9/12/06
        StrHTML.Append("<tr>")
        StrHTML.Append("<td width=""100"" align=""right"" bgcolor=""#eeeeee"" class=""header1"" nowrap>User Agent</td>")
        StrHTML.Append("<td bgcolor=""#FFFFFF"" class=""basix"">" & HttpUtility.HtmlEncode(HttpContext.Current.Request.ServerVariables("HTTP_USER_AGENT")) & "</td>")
        StrHTML.Append("</tr>")
        StrHTML.Append("<tr>")
        StrHTML.Append("<td width=""100"" align=""right"" bgcolor=""#eeeeee"" class=""header1"" nowrap>Page</td>")
        StrHTML.Append("<td bgcolor=""#FFFFFF"" class=""basix"">" & HttpUtility.HtmlEncode(HttpContext.Current.Request.Url.AbsoluteUri) & "</td>")
        StrHTML.Append("</tr>")
        '9/12/06
        StrHTML.Append("<tr>")
        StrHTML.Append("<td width=""100"" align=""right"" bgcolor=""#eeeeee"" class=""header1"" nowrap>Port</td>")
        StrHTML.Append("<td bgcolor=""#FFFFFF"" class=""basix"">" & HttpContext.Current.Request.ServerVariables("SERVER_PORT") & "</td>")
        StrHTML.Append("</tr>")
        '9/12/06
        StrHTML.Append("<tr>")
        StrHTML.Append("<td width=""100"" align=""right"" bgcolor=""#eeeeee"" class=""header1"" nowrap>Query String</td>")
        StrHTML.Append("<td bgcolor=""#FFFFFF"" class=""basix"">" & HttpUtility.HtmlEncode(HttpContext.Current.Request.ServerVariables("QUERY_STRING")) & "</td>")
        StrHTML.Append("</tr>")
        '9/12/06
        StrHTML.Append("<tr>")
        StrHTML.Append("<td width=""100"" align=""right"" bgcolor=""#eeeeee"" class=""header1"" nowrap>Time</td>")
        StrHTML.Append("<td bgcolor=""#FFFFFF"" class=""basix"">" & Date.Now & " </td>")
        StrHTML.Append("</tr>")
        '9/12/06
        StrHTML.Append("<tr>")
        StrHTML.Append("<td width=""100"" align=""right"" bgcolor=""#eeeeee"" class=""header1"" nowrap>Server OS</td>")
        StrHTML.Append("<td bgcolor=""#FFFFFF"" class=""basix"">" & HttpContext.Current.Request.ServerVariables("SERVER_SOFTWARE") & " </td>")
        StrHTML.Append("</tr>")
        StrHTML.Append("<tr>")
        StrHTML.Append("<td width=""100"" align=""right"" bgcolor=""#eeeeee"" class=""header1"" nowrap>Details</td>")
        StrHTML.Append("<td bgcolor=""#FFFFFF"" class=""basix"">" & pErrMessage & "</td>")
        StrHTML.Append("</tr>")
        StrHTML.Append("<tr>")
        StrHTML.Append("<td width=""100"" align=""right"" bgcolor=""#eeeeee"" class=""header1"" nowrap>Suggestions</td>")
        StrHTML.Append("<td bgcolor=""#FFFFFF"" class=""basix"">" & pErrSuggestion & "</td>")
        StrHTML.Append("</tr>")

        If pReturnPage <> "" Then
            StrHTML.Append("<tr>")
            StrHTML.Append("<td width=""100"" align=""right"" bgcolor=""#eeeeee"" class=""header1"" nowrap>Return Page</td>")
            StrHTML.Append("<td bgcolor=""#FFFFFF"" class=""basix""><a href=""" & pReturnPage & """>Go to Company File Options</a></td>")
            StrHTML.Append("</tr>")
        End If

        StrHTML.Append("</table>")

        Return StrHTML.ToString

    End Function
#End Region

#Region " Get Global Settings "
    ''' <summary>
    ''' Loads session-wide settings. It first runs gp_GetLastInvNum, which opens the connection,
    ''' then reads MaximumRecords from the MAX_RECORDS setting. That is a non-user key, so it is
    ''' read under the prefixed name, with the current Session value as the default. Project control
    ''' is read from the database only when the ProjectControl application setting is empty or '-1';
    ''' any other value turns it off.
    ''' </summary>
    Public Sub gp_GetWebiSettings()
        Dim ls_UserID As String

        ls_UserID = UCase(HttpContext.Current.Session("gs_UserID"))
        gp_GetLastInvNum(HttpContext.Current.Session, -1)
        HttpContext.Current.Session("MaximumRecords") = gf_GetSettings(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), "MAX_RECORDS", CType(HttpContext.Current.Session("MaximumRecords"), String))

        Dim strProjCtrl As String = ""
        strProjCtrl = TimeLockRegLic.ff_GetSettings("APPSETTINGS", "ProjectControl", HttpContext.Current.Session("gs_SettingPath"))
        If strProjCtrl = "" Or strProjCtrl = "-1" Then
            ' Setting True first makes the default passed to gf_GetSettings the text 'True', so a
            ' missing row enables project control. CBool then accepts 'True', 'False' or numeric
            ' text.
            HttpContext.Current.Session("UseProjectCtrl") = True
            HttpContext.Current.Session("UseProjectCtrl") = CBool(gf_GetSettings(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), "USE_PROJECT_CONTROL", CType(HttpContext.Current.Session("UseProjectCtrl"), String)))
        Else
            HttpContext.Current.Session("UseProjectCtrl") = False
        End If
    End Sub

    ''' <summary>
    ''' Sets each caption Session key to a built-in default, then replaces it with cFieldCaption
    ''' from CustomLabel when that value is non-blank. Each lookup has its own Try, so a failing
    ''' query keeps its default and the rest still run. One command object is reused by changing
    ''' CommandText, and the session connection must already be open.
    ''' </summary>
    Public Sub gp_GetCustomLabels()
        Dim ls_Captions As String = ""
        Dim command As OleDbCommand = New OleDbCommand
        command.Connection = CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection)

        HttpContext.Current.Session("CompanyCustomLabel") = "Company"
        Try
            command.CommandText = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Company' AND cFieldName='CAPTION';"
            ' Appending "" maps a missing row or a null caption to an empty string, which keeps
            ' the default.
            ls_Captions = CStr(command.ExecuteScalar & "")
            If ls_Captions.Trim <> "" Then
                HttpContext.Current.Session("CompanyCustomLabel") = ls_Captions
            End If
        Catch
        End Try

        'Company
        HttpContext.Current.Session("CMainExpenseTax") = "Main Expense Tax"
        Try
            command.CommandText = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Company' AND cFieldName='Main Expense Tax (MET)';"

            ls_Captions = CStr(command.ExecuteScalar & "")
            If ls_Captions.Trim <> "" Then HttpContext.Current.Session("CMainExpenseTax") = ls_Captions
        Catch
        End Try

        '-- Company
        HttpContext.Current.Session("CMainServiceTax") = "Main Service Tax"
        Try
            command.CommandText = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Company' AND cFieldName='Main Service Tax (MST)';"
            ls_Captions = CStr(command.ExecuteScalar & "")
            If ls_Captions.Trim <> "" Then
                HttpContext.Current.Session("CMainServiceTax") = ls_Captions
            End If
        Catch
        End Try

        '--- Time Entry Custom Missing fields
        HttpContext.Current.Session("TECustomLabel") = "Time Entry"
        Try
            command.CommandText = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Time Entry' AND cFieldName='CAPTION';"
            ls_Captions = CStr(command.ExecuteScalar & "")
            If ls_Captions.Trim <> "" Then
                HttpContext.Current.Session("TECustomLabel") = ls_Captions
            End If
        Catch
        End Try

        HttpContext.Current.Session("TECustomLabelFlag1") = "Flag 1"
        Try
            command.CommandText = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Time Entry' AND cFieldName='Flag1';"
            ls_Captions = CStr(command.ExecuteScalar & "")
            If ls_Captions.Trim <> "" Then
                HttpContext.Current.Session("TECustomLabelFlag1") = ls_Captions
            End If
        Catch
        End Try

        HttpContext.Current.Session("TECustomLabelFlag2") = "Flag 2"
        Try
            command.CommandText = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Time Entry' AND cFieldName='Flag2';"
            ls_Captions = CStr(command.ExecuteScalar & "")
            If ls_Captions.Trim <> "" Then
                HttpContext.Current.Session("TECustomLabelFlag2") = ls_Captions
            End If
        Catch
        End Try

        HttpContext.Current.Session("TECustomLabelFlag3") = "Flag 3"
        Try
            command.CommandText = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Time Entry' AND cFieldName='Flag3';"
            ls_Captions = CStr(command.ExecuteScalar & "")
            If ls_Captions.Trim <> "" Then
                HttpContext.Current.Session("TECustomLabelFlag3") = ls_Captions
            End If
        Catch
        End Try

        '---- Vendor 

        HttpContext.Current.Session("VNDRCustonLabel") = "Vendor"
        Try
            command.CommandText = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Vendor' AND cFieldName='CAPTION';"
            ls_Captions = CStr(command.ExecuteScalar & "")
            If ls_Captions.Trim <> "" Then
                HttpContext.Current.Session("VNDRCustonLabel") = ls_Captions
            End If
        Catch
        End Try

        HttpContext.Current.Session("ELCustomLabel") = "Expense Log"
        Try
            command.CommandText = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Expense Log' AND cFieldName='CAPTION'"
            ls_Captions = CStr(command.ExecuteScalar & "")
            If ls_Captions.Trim <> "" Then
                HttpContext.Current.Session("ELCustomLabel") = ls_Captions
            End If
        Catch
        End Try

        HttpContext.Current.Session("gs_Project_CusLabels_0") = "Project"
        Try
            command.CommandText = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Project' AND cFieldName='CAPTION'"
            ls_Captions = CStr(command.ExecuteScalar & "")
            If ls_Captions.Trim <> "" Then
                HttpContext.Current.Session("gs_Project_CusLabels_0") = ls_Captions
            End If
        Catch
        End Try

        HttpContext.Current.Session("gs_Employee_CusLabels_0") = "Employee"
        Try
            command.CommandText = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Employee' AND cFieldName='CAPTION'"
            ls_Captions = CStr(command.ExecuteScalar & "")
            If ls_Captions.Trim <> "" Then
                HttpContext.Current.Session("gs_Employee_CusLabels_0") = ls_Captions
            End If
        Catch
        End Try

        HttpContext.Current.Session("EC_CustomLabel") = "Expense"
        Try
            command.CommandText = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Expense Code' AND cFieldName='CAPTION'"
            ls_Captions = CStr(command.ExecuteScalar & "")
            If ls_Captions.Trim <> "" Then
                HttpContext.Current.Session("EC_CustomLabel") = ls_Captions
            End If
        Catch
        End Try

        HttpContext.Current.Session("Client_CustomLabel") = "Client"
        Try
            command.CommandText = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Client' AND cFieldName='CAPTION'"
            ls_Captions = CStr(command.ExecuteScalar & "")
            If ls_Captions.Trim <> "" Then
                HttpContext.Current.Session("Client_CustomLabel") = ls_Captions
            End If
        Catch
        End Try

        HttpContext.Current.Session("ClientCon_CustomLabel") = "Client Contact"
        Try
            command.CommandText = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Client Contact' AND cFieldName='CAPTION'"
            ls_Captions = CStr(command.ExecuteScalar & "")
            If ls_Captions.Trim <> "" Then
                HttpContext.Current.Session("ClientCon_CustomLabel") = ls_Captions
            End If
        Catch
        End Try

        HttpContext.Current.Session("Activity_CustomLabel") = "Activity"
        Try
            command.CommandText = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Activity Code' AND cFieldName='CAPTION'"
            ls_Captions = CStr(command.ExecuteScalar & "")
            If ls_Captions.Trim <> "" Then
                HttpContext.Current.Session("Activity_CustomLabel") = ls_Captions
            End If
        Catch
        End Try

        HttpContext.Current.Session("Budget_CustomLabel") = "Budget"
        Try
            command.CommandText = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Budget' AND cFieldName='CAPTION'"
            ls_Captions = CStr(command.ExecuteScalar & "")
            If ls_Captions.Trim <> "" Then
                HttpContext.Current.Session("Budget_CustomLabel") = ls_Captions
            End If
        Catch
        End Try

        HttpContext.Current.Session("Estimate_CustomLabel") = "Estimate"
        Try
            command.CommandText = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Estimate' AND cFieldName='CAPTION'"
            ls_Captions = CStr(command.ExecuteScalar & "")
            If ls_Captions.Trim <> "" Then
                HttpContext.Current.Session("Estimate_CustomLabel") = ls_Captions
            End If
        Catch
        End Try
        command.Dispose()
    End Sub

    ''' <summary>
    ''' Uses the same default-then-override pattern as gp_GetCustomLabels, reading raw BQSTable
    ''' names without the settings prefix. These are the names gf_GetSettings reaches through its
    ''' MODULE_ branch. Each lookup is isolated in its own Try.
    ''' </summary>
    Public Sub gp_GetCustomActivities()
        Dim ls_Captions As String = ""

        Dim command As OleDbCommand = New OleDbCommand
        ' The Session value is assigned without a cast, relying on late binding. It throws if
        ' Session holds a non-connection object.
        command.Connection = HttpContext.Current.Session("cnGlobal")

        HttpContext.Current.Session("Activity_COMP") = "GEN:COMP"
        Try
            command.CommandText = "SELECT ParamValue FROM BQSTable WHERE ParamName = 'ACTIVITY_COMP' ;"
            ls_Captions = CStr(command.ExecuteScalar & "")
            If ls_Captions.Trim <> "" Then
                HttpContext.Current.Session("Activity_COMP") = ls_Captions
            End If
        Catch
        End Try

        HttpContext.Current.Session("Activity_HOL") = "GEN:HOL"
        Try
            command.CommandText = "SELECT ParamValue FROM BQSTable WHERE ParamName ='ACTIVITY_HOL';"
            ls_Captions = CStr(command.ExecuteScalar & "")
            If ls_Captions.Trim <> "" Then
                HttpContext.Current.Session("Activity_HOL") = ls_Captions
            End If
        Catch
        End Try

        HttpContext.Current.Session("Activity_SICK") = "GEN:SICK"
        Try
            command.CommandText = "SELECT ParamValue FROM BQSTable WHERE ParamName ='ACTIVITY_SICK';"
            ls_Captions = CStr(command.ExecuteScalar & "")
            If ls_Captions.Trim <> "" Then
                HttpContext.Current.Session("Activity_SICK") = ls_Captions
            End If
        Catch
        End Try

        HttpContext.Current.Session("Activity_VAC") = "GEN:VAC"
        Try
            command.CommandText = "SELECT ParamValue FROM BQSTable WHERE ParamName ='ACTIVITY_VAC';"
            ls_Captions = CStr(command.ExecuteScalar & "")
            If ls_Captions.Trim <> "" Then
                HttpContext.Current.Session("Activity_VAC") = ls_Captions
            End If
        Catch
        End Try

        ' The default is the integer 2, but an override is stored as the text read from the table,
        ' so readers of No_Decimals may get either type.
        HttpContext.Current.Session("No_Decimals") = 2
        Try
            command.CommandText = "SELECT ParamValue FROM BQSTable WHERE ParamName ='MISC_DECIMAL_PLACES';"
            ls_Captions = CStr(command.ExecuteScalar & "")
            If ls_Captions.Trim <> "" Then
                HttpContext.Current.Session("No_Decimals") = ls_Captions
            End If
        Catch
        End Try

        command.Dispose()
    End Sub

#End Region

    ''' <summary>
    ''' Records whether security is on, then sets every listed permission key to True, whatever
    ''' gp_IsBQSecurityOn returned. Nothing here narrows them, so any restriction has to be applied
    ''' to these keys afterwards.
    ''' </summary>
    Public Sub gp_SetSecuritySessionVariables()
        HttpContext.Current.Session("gb_SecurityOn") = gp_IsBQSecurityOn()

        HttpContext.Current.Session("MainSecurity_BR") = True
        HttpContext.Current.Session("MainSecurity_IR") = True
        HttpContext.Current.Session("MainSecurity_CLIENT") = True
        HttpContext.Current.Session("MainSecurity_PROJECT") = True
        HttpContext.Current.Session("MainSecurity_EMPLOYEE") = True
        HttpContext.Current.Session("MainSecurity_TC") = True
        HttpContext.Current.Session("MainSecurity_TIMER") = True
        HttpContext.Current.Session("MainSecurity_EL") = True
        HttpContext.Current.Session("MainSecurity_SEARCH") = True
        HttpContext.Current.Session("MainSecurity_AC") = True
        HttpContext.Current.Session("MainSecurity_EC") = True
        HttpContext.Current.Session("MainSecurity_REPORTS") = True
        HttpContext.Current.Session("MainSecurity_SYS_SETTINGS") = True
        HttpContext.Current.Session("MainSecurity_USER_SETTINGS") = True
        HttpContext.Current.Session("MainSecurity_CL") = True
        HttpContext.Current.Session("MainSecurity_BUDGET") = True
        HttpContext.Current.Session("MainSecurity_ESTIMATE") = True
        HttpContext.Current.Session("MainSecurity_PAYMENT") = True
        HttpContext.Current.Session("MainSecurity_PROJECTCONTROL") = True
        HttpContext.Current.Session("MainSecurity_SFS") = True
        HttpContext.Current.Session("MainSecurity_EFS") = True
        HttpContext.Current.Session("MainSecurity_PROJECTJOURNAL") = True
        HttpContext.Current.Session("MainSecurity_CHARTOFACCOUNTS") = True
        HttpContext.Current.Session("MainSecurity_SECURITY") = True
        HttpContext.Current.Session("MainSecurity_COMPANY") = True
        HttpContext.Current.Session("MainSecurity_LOGVIEWER") = True
        HttpContext.Current.Session("giAllowMutipleTimer") = True
        HttpContext.Current.Session("giTimerAllowRun") = True
        HttpContext.Current.Session("SYS_AllowRead") = True
        HttpContext.Current.Session("SYS_AllowUpdate") = True
        HttpContext.Current.Session("giAllowToUseTC") = True
        HttpContext.Current.Session("AllowRead_IR") = True
        HttpContext.Current.Session("giAllowToUseEL") = True
        HttpContext.Current.Session("giAllowRead") = True
        HttpContext.Current.Session("giAgingReports") = True
        HttpContext.Current.Session("giActivityReports") = True
        HttpContext.Current.Session("giExpenseReports") = True
        HttpContext.Current.Session("giBillingReports") = True
        HttpContext.Current.Session("giClientReports") = True
        HttpContext.Current.Session("giCompanyReports") = True
        HttpContext.Current.Session("giEmployeeReports") = True
        HttpContext.Current.Session("giProjectReports") = True
        HttpContext.Current.Session("giPaymentReports") = True
        HttpContext.Current.Session("giAnalysisReports") = True
        HttpContext.Current.Session("giRecentReports") = True
    End Sub

    ''' <summary>
    ''' Security counts as on when the supervisor's module 0 flags, with the password field removed,
    ''' start with '1': a stored 'xxxx|1|...' gives True. With no stored row the S default yields
    ''' '0|1|...', so False. A non-numeric first character counts as 0. When the lookup returns an
    ''' empty string no Return runs, and the function yields False, the Boolean default.
    ''' Session("cnGlobal") must already be open.
    ''' </summary>
    Public Function gp_IsBQSecurityOn() As Boolean
        Dim strReqSet() As String
        Dim ls_Security As String
        Dim ll_Check As Short

        ls_Security = gf_GetSecuritySettings(0, "SUPERVISOR", CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))
        If ls_Security <> "" Then
            Try
                ll_Check = CType(Left(ls_Security, 1), Int16)
            Catch ex As Exception
                ll_Check = 0
            End Try
            If ll_Check = 1 Then
                Return True
            Else
                Return False
            End If
        End If
    End Function


    ''' <summary>
    ''' Rebuilds the connection string from application settings into Session on every call. When
    ''' Flag is True it makes Session("cnGlobal") an open connection for that string; when Flag is
    ''' False it closes that connection if it is open. Any failure to build or open writes an HTML
    ''' error panel and ends the response.
    ''' </summary>
    Public Sub gp_cnGlobal(Optional ByVal Flag As Boolean = True)
        Dim lsErrMsg As String = ""
        Dim lsSuggestion As String = ""
        Dim ls_DBConnProblem As String = ""
        HttpContext.Current.Session("gs_DataProvider") = TimeLockRegLic.ff_GetSettings("APPSETTINGS", "DataProvider", HttpContext.Current.Session("gs_SettingPath"))
        HttpContext.Current.Session("DBName") = TimeLockRegLic.ff_GetSettings("APPSETTINGS", "DBName", HttpContext.Current.Session("gs_SettingPath"))
        ' Password, ProdCode and PWD are stored encrypted and go through DoDecrypt. The decrypted
        ' values are kept in Session for the masking below.
        HttpContext.Current.Session("Password") = DoDecrypt(TimeLockRegLic.ff_GetSettings("APPSETTINGS", "Password", HttpContext.Current.Session("gs_SettingPath")))
        HttpContext.Current.Session("ProdCode") = DoDecrypt(TimeLockRegLic.ff_GetSettings("APPSETTINGS", "ProdCode", HttpContext.Current.Session("gs_SettingPath")))
        HttpContext.Current.Session("gs_ServerName") = TimeLockRegLic.ff_GetSettings("APPSETTINGS", "ServerName", HttpContext.Current.Session("gs_SettingPath"))
        HttpContext.Current.Session("gs_InitialCatalog") = TimeLockRegLic.ff_GetSettings("APPSETTINGS", "InitialCatalog", HttpContext.Current.Session("gs_SettingPath"))
        HttpContext.Current.Session("gs_saUID") = TimeLockRegLic.ff_GetSettings("APPSETTINGS", "UID", HttpContext.Current.Session("gs_SettingPath"))
        HttpContext.Current.Session("gs_saPWD") = DoDecrypt(TimeLockRegLic.ff_GetSettings("APPSETTINGS", "PWD", HttpContext.Current.Session("gs_SettingPath")))
        HttpContext.Current.Session("UseWinAuth") = TimeLockRegLic.ff_GetSettings("APPSETTINGS", "UseWinAuth", HttpContext.Current.Session("gs_SettingPath"))

        Dim lsPWD As String

        If UCase(HttpContext.Current.Session("gs_DataProvider")) = "JET" Then
            lsPWD = CType(HttpContext.Current.Session("Password"), String)
            HttpContext.Current.Session("gs_ConnectString") = "Provider=Microsoft.JET.OLEDB.4.0;Data Source=" & HttpContext.Current.Session("DBName") & ";Jet OLEDB:Database Password=" & lsPWD
        Else
            lsPWD = TimeLockRegLic.ff_GetSettings("APPSETTINGS", "UseWinAuth", HttpContext.Current.Session("gs_SettingPath"))
            ' A blank UseWinAuth counts as '0', meaning SQL login with UID and PWD; any other
            ' value uses integrated security. The JET branch ignores this setting.
            If lsPWD.Trim = "" Then lsPWD = "0"

            If lsPWD.Trim = "0" Then
                HttpContext.Current.Session("gs_ConnectString") = "Provider=SQLOLEDB;Data Source=" & HttpContext.Current.Session("gs_ServerName") & _
                    ";Initial Catalog=" & HttpContext.Current.Session("gs_InitialCatalog") & ";User ID=" & HttpContext.Current.Session("gs_saUID") & _
                    ";Password=" & HttpContext.Current.Session("gs_saPWD")
            Else
                HttpContext.Current.Session("gs_ConnectString") = "Provider=SQLOLEDB;Data Source=" & HttpContext.Current.Session("gs_ServerName") & _
                    ";Initial Catalog=" & HttpContext.Current.Session("gs_InitialCatalog") & _
                    ";Integrated Security = SSPI;"
            End If
        End If

        ' Both branches above always produce a non-empty connection string, so in practice this
        ' check stops the request when ProdCode decrypts to an empty string.
        If HttpContext.Current.Session("gs_ConnectString") = "" Or HttpContext.Current.Session("ProdCode") = "" Then

            lsErrMsg = HttpContext.Current.Session("gs_MyProductName") + " encountered problem when trying to open your database.<BR><BR>"
            '-- Database Connection string
            If HttpContext.Current.Session("gs_ConnectString") <> "" Then
                ' The connection string is shown only when there is a password to mask: the
                ' password text is replaced by '*****'. With an empty password the string is left
                ' out altogether.
                If HttpContext.Current.Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                    If HttpContext.Current.Session("Password") <> "" Then
                        ls_DBConnProblem = HttpContext.Current.Session("gs_ConnectString").ToString.Replace(HttpContext.Current.Session("Password").ToString, "*****")
                    End If
                Else
                    If HttpContext.Current.Session("gs_saPWD") <> "" Then
                        ls_DBConnProblem = HttpContext.Current.Session("gs_ConnectString").ToString.Replace(HttpContext.Current.Session("gs_saPWD").ToString, "*****")
                    End If
                End If
            Else
                ls_DBConnProblem = ""
            End If

            lsErrMsg += "Database Connection String : " & ls_DBConnProblem & "<BR>"
            lsErrMsg += "Product Code :  " & HttpContext.Current.Session("ProdCode") & "<BR>"
            lsSuggestion = "Please contact " + HttpContext.Current.Session("gs_MyProductName") + " administrator and refer to installation guide section - Security Permission.<BR>"
            HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(lsErrMsg, lsSuggestion))
            ' Response.End stops the page by raising ThreadAbortException, so nothing after this
            ' call runs for the request.
            HttpContext.Current.Response.End()
        End If

        If Flag = True Then
            If Not HttpContext.Current.Session("cnGlobal") Is Nothing Then
                '------Only go ahead and try to open the connection if it isn't open.
                If CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection).ConnectionString = HttpContext.Current.Session("gs_ConnectString") Then
                    If CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection).State = ConnectionState.Closed Then
                        CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection).Open()
                    End If
                Else
                    ' A changed string opens the new connection first and only then closes and
                    ' replaces the old one, so a failed open keeps the previous connection in
                    ' Session.
                    Dim cn1 As New OleDbConnection(CType(HttpContext.Current.Session("gs_ConnectString"), String))
                    Try
                        cn1.Open()
                        CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection).Close()
                        HttpContext.Current.Session("cnGlobal") = cn1
                    Catch ex As Exception

                        lsErrMsg = HttpContext.Current.Session("gs_MyProductName") + " encountered problem when trying to open your database.<BR><BR>"
                        ls_DBConnProblem = ""
                        '-- Database Connection string
                        If HttpContext.Current.Session("gs_ConnectString") <> "" Then
                            If HttpContext.Current.Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                                If HttpContext.Current.Session("Password") <> "" Then
                                    ls_DBConnProblem = HttpContext.Current.Session("gs_ConnectString").ToString.Replace(HttpContext.Current.Session("Password").ToString, "*****")
                                End If
                            Else
                                If HttpContext.Current.Session("gs_saPWD") <> "" Then
                                    ls_DBConnProblem = HttpContext.Current.Session("gs_ConnectString").ToString.Replace(HttpContext.Current.Session("gs_saPWD").ToString, "*****")
                                End If
                            End If
                        Else
                            ls_DBConnProblem = ""
                        End If

                        lsErrMsg += "Database Connection String : " & ls_DBConnProblem & "<BR>"
                        lsErrMsg += "Error Message:-  " & ex.Message & "<BR>"
                        lsErrMsg += "Error Stack Trace :-  " & ex.StackTrace & "<BR>"
                        lsErrMsg += "Error Source :-  " & ex.Source & "<BR><BR><BR>"


                        lsSuggestion = "Please contact " + HttpContext.Current.Session("gs_MyProductName") + " administrator and refer to installation guide section - Security Permission.<BR>"
                        HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(lsErrMsg, lsSuggestion))
                        HttpContext.Current.Response.End()
                    End Try
                End If
            Else
                ' No connection exists yet, so the new one is stored in Session only after it
                ' opens successfully.
                Dim cn1 As New OleDbConnection(CType(HttpContext.Current.Session("gs_ConnectString"), String))
                Try
                    cn1.Open()
                    HttpContext.Current.Session("cnGlobal") = cn1
                Catch ex As Exception

                    lsErrMsg = HttpContext.Current.Session("gs_MyProductName") + " encountered problem when trying to open your database.<BR><BR>"
                    ls_DBConnProblem = ""
                    '-- Database Connection string
                    If HttpContext.Current.Session("gs_ConnectString") <> "" Then
                        If HttpContext.Current.Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                            If HttpContext.Current.Session("Password") <> "" Then
                                ls_DBConnProblem = HttpContext.Current.Session("gs_ConnectString").ToString.Replace(HttpContext.Current.Session("Password").ToString, "*****")
                            End If
                        Else
                            If HttpContext.Current.Session("gs_saPWD") <> "" Then
                                ls_DBConnProblem = HttpContext.Current.Session("gs_ConnectString").ToString.Replace(HttpContext.Current.Session("gs_saPWD").ToString, "*****")
                            End If
                        End If
                    Else
                        ls_DBConnProblem = ""
                    End If

                    lsErrMsg += "Database Connection String : " & ls_DBConnProblem & "<BR>"
                    lsErrMsg += "Error Message:-  " & ex.Message & "<BR>"
                    lsErrMsg += "Error Stack Trace :-  " & ex.StackTrace & "<BR>"
                    lsErrMsg += "Error Source :-  " & ex.Source & "<BR><BR><BR>"

                    lsSuggestion = "Please contact " + HttpContext.Current.Session("gs_MyProductName") + " administrator and refer to installation guide section - Security Permission.<BR>"
                    HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(lsErrMsg, lsSuggestion))
                    HttpContext.Current.Response.End()
                End Try
            End If
        Else
            '------Only go ahead and try to close the connection if it is open.
            If Not HttpContext.Current.Session("cnGlobal") Is Nothing Then
                ' Flag False only closes the connection and leaves the object in Session. A later
                ' call with Flag True finds the same string and reopens it.
                If CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection).State = ConnectionState.Open Then
                    CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection).Close()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs the account statements on the given connection, then on a second database named after
    ''' the current one with 'ARK' appended. The password is appended to the copied connection
    ''' string when neither a password nor integrated security appears in it, because
    ''' OleDbConnection.ConnectionString normally omits the password once the connection has been
    ''' opened. When pPassword is empty it comes from the decrypted PWD setting, which is also
    ''' stored in Session. All errors are swallowed.
    ''' </summary>
    Public Sub gf_CreateSQLAccounts(ByRef cn As OleDbConnection, Optional ByVal pPassword As String = "")
        'this function adds two user accounts to the {dbname}ARK database.

        gf_CreateSQLAccountsQueries(cn)

        '-- add other user accounts to {DBNAME}ARK
        Try
            '----add SQL accounts to database
            If cn.Database <> "" Then
                If pPassword = "" Then
                    HttpContext.Current.Session("gs_saPWD") = DoDecrypt(TimeLockRegLic.ff_GetSettings("APPSETTINGS", "PWD", HttpContext.Current.Session("gs_SettingPath")))
                    pPassword = HttpContext.Current.Session("gs_saPWD")
                End If

                Dim ConnString As String
                '-- Change for Integrated Security Connection string
                ConnString = cn.ConnectionString.Replace(cn.Database, cn.Database & "ARK")
                ' The checks match the exact spellings ';Password' and ';Integrated Security =
                ' SSPI' (with spaces), which is how gp_cnGlobal writes them.
                If Not ConnString.Contains(";Password") AndAlso Not ConnString.Contains(";Integrated Security = SSPI") AndAlso Not ConnString.Contains(";Integrated Security = true") Then
                    ConnString = ConnString & "Password = " & pPassword & ";"
                End If


                Dim cn1 As New OleDbConnection(ConnString)
                Try
                    cn1.Open()
                    gf_CreateSQLAccountsQueries(cn1)
                    cn1.Close()
                Catch ex As Exception
                End Try
            End If
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Creates two SQL Server logins, a database user for each in the connection's current
    ''' database, and adds both users to db_owner. Logins are server-level and users database-level,
    ''' so a second run against another database on the same server fails on CREATE LOGIN but still
    ''' creates the users. gf_ExecuteQuery suppresses each failure, so every statement is attempted
    ''' in turn.
    ''' </summary>
    Private Sub gf_CreateSQLAccountsQueries(ByRef cn As OleDbConnection)
        'this function adds two user accounts to the {dbname}ARK database.
        On Error Resume Next
        Dim strSQL As String = ""

        strSQL = "CREATE LOGIN [VelroVioSQL] WITH PASSWORD=N'<SQL_LOGIN_PASSWORD>', "
        strSQL = strSQL & "DEFAULT_DATABASE=[master], CHECK_EXPIRATION=OFF, CHECK_POLICY=OFF "
        gf_ExecuteQuery(cn, strSQL)

        strSQL = "CREATE USER [VelroVioSQL] FOR LOGIN [VelroVioSQL] "
        gf_ExecuteQuery(cn, strSQL)

        strSQL = "EXEC sp_addrolemember N'db_owner', N'VelroVioSQL'"
        gf_ExecuteQuery(cn, strSQL)

        strSQL = "CREATE LOGIN [VelroVioGuest] WITH PASSWORD=N'<GUEST_LOGIN_PASSWORD>', "
        strSQL = strSQL & "DEFAULT_DATABASE=[master], CHECK_EXPIRATION=OFF, CHECK_POLICY=OFF "
        gf_ExecuteQuery(cn, strSQL)

        strSQL = "CREATE USER [VelroVioGuest] FOR LOGIN [VelroVioGuest] "
        gf_ExecuteQuery(cn, strSQL)

        strSQL = "EXEC sp_addrolemember N'db_owner', N'VelroVioGuest'"
        gf_ExecuteQuery(cn, strSQL)
    End Sub

#Region " File permission "

    ''' <summary>
    ''' Adds allow rules to one file's ACL for four accounts: NETWORK SERVICE, and the local ASPNET
    ''' and IIS_IUSRS with full control, plus the local IUSR with read and execute. Each block
    ''' re-reads the ACL, adds one rule and writes it back inside its own Try. An account that
    ''' cannot be resolved on this machine therefore skips only its own rule.
    ''' </summary>
    Public Sub gp_ApplyFolderFilePermission(ByVal pstrFilePathAndName As String)
        Try
            ' Get a FileSecurity object that represents the
            ' current security settings.
            Dim fSecurity As System.Security.AccessControl.FileSecurity = System.IO.File.GetAccessControl(pstrFilePathAndName)

            ' Add the FileSystemAccessRule to the security settings. 
            Dim myFSAR As New System.Security.AccessControl.FileSystemAccessRule( _
                "NETWORK SERVICE", _
                System.Security.AccessControl.FileSystemRights.FullControl, System.Security.AccessControl.AccessControlType.Allow)
            fSecurity.AddAccessRule(myFSAR)

            ' Set the new access settings.
            System.IO.File.SetAccessControl(pstrFilePathAndName, fSecurity)
        Catch ex As Exception
            '-- There is a problem setting file permission.
        End Try
        '-------------------------------

        Try
            ' Get a FileSecurity object that represents the
            ' current security settings.
            Dim fSecurity As System.Security.AccessControl.FileSecurity = System.IO.File.GetAccessControl(pstrFilePathAndName)

            ' Local accounts are qualified with the machine name, as in MACHINE\ASPNET, while
            ' NETWORK SERVICE above is used unqualified.
            Dim lsMachineName As String = System.Environment.MachineName.ToString()

            ' Add the FileSystemAccessRule to the security settings. 
            Dim myFSAR As New System.Security.AccessControl.FileSystemAccessRule( _
                lsMachineName & "\ASPNET", _
                System.Security.AccessControl.FileSystemRights.FullControl, System.Security.AccessControl.AccessControlType.Allow)
            fSecurity.AddAccessRule(myFSAR)

            ' Set the new access settings.
            System.IO.File.SetAccessControl(pstrFilePathAndName, fSecurity)
        Catch ex As Exception
            '-- There is a problem setting file permission.
        End Try
        '----------------------------------------------------

        Try
            ' Get a FileSecurity object that represents the
            ' current security settings.
            Dim fSecurity As System.Security.AccessControl.FileSecurity = System.IO.File.GetAccessControl(pstrFilePathAndName)

            Dim lsMachineName As String = System.Environment.MachineName.ToString()
            ' Add the FileSystemAccessRule to the security settings.
            Dim myFSAR As New System.Security.AccessControl.FileSystemAccessRule( _
                lsMachineName & "\IUSR", _
                System.Security.AccessControl.FileSystemRights.ReadAndExecute, System.Security.AccessControl.AccessControlType.Allow)
            fSecurity.AddAccessRule(myFSAR)

            ' Set the new access settings.
            System.IO.File.SetAccessControl(pstrFilePathAndName, fSecurity)
        Catch ex As Exception
            '-- There is a problem setting file permission.
        End Try
        '-------------------------------------

        Try
            ' Get a FileSecurity object that represents the
            ' current security settings.
            Dim fSecurity As System.Security.AccessControl.FileSecurity = System.IO.File.GetAccessControl(pstrFilePathAndName)

            Dim lsMachineName As String = System.Environment.MachineName.ToString()

            ' Add the FileSystemAccessRule to the security settings. 
            Dim myFSAR As New System.Security.AccessControl.FileSystemAccessRule( _
                lsMachineName & "\IIS_IUSRS", _
                System.Security.AccessControl.FileSystemRights.FullControl, System.Security.AccessControl.AccessControlType.Allow)
            fSecurity.AddAccessRule(myFSAR)

            ' Set the new access settings.
            System.IO.File.SetAccessControl(pstrFilePathAndName, fSecurity)
        Catch ex As Exception
            '-- There is a problem setting file permission.
        End Try
        '------------------------------
    End Sub

#Region " Apply ACL to Web folder "

    ''' <summary>
    ''' Grants full control on a folder to ASPNET (machine-qualified), NETWORK SERVICE, IUSR and
    ''' IIS_IUSRS. For each account two rules are added: one for the folder itself, and one
    ''' inherit-only rule with container and object inheritance. Subfolders and files receive the
    ''' second rule, but it does not apply to the folder. The ACL is read once, before any Try, so a
    ''' missing or inaccessible folder throws to the caller.
    ''' </summary>
    Public Sub gp_ApplyFolderPermission(ByVal pdInfo As System.IO.DirectoryInfo)
        Dim fFolder As System.Security.AccessControl.DirectorySecurity = pdInfo.GetAccessControl
        Dim lsMachineName As String

        Try
            lsMachineName = System.Environment.MachineName.ToString()
            '----Add New Permission.
            fFolder.AddAccessRule(New System.Security.AccessControl.FileSystemAccessRule( _
                lsMachineName & "\ASPNET", System.Security.AccessControl.FileSystemRights.FullControl, System.Security.AccessControl.AccessControlType.Allow))
            fFolder.AddAccessRule(New System.Security.AccessControl.FileSystemAccessRule( _
                lsMachineName & "\ASPNET", System.Security.AccessControl.FileSystemRights.FullControl, _
                System.Security.AccessControl.InheritanceFlags.ContainerInherit Or System.Security.AccessControl.InheritanceFlags.ObjectInherit, _
                System.Security.AccessControl.PropagationFlags.InheritOnly, System.Security.AccessControl.AccessControlType.Allow))
            '------------------------------------
            pdInfo.SetAccessControl(fFolder)
        Catch ex As Exception
            '-- Cannot set permission.
        End Try
        '----------------------------------


        Try
            '----Add New Permission.
            fFolder.AddAccessRule(New System.Security.AccessControl.FileSystemAccessRule( _
                "NETWORK SERVICE", System.Security.AccessControl.FileSystemRights.FullControl, System.Security.AccessControl.AccessControlType.Allow))
            ' fFolder is shared by all four blocks, so rules added before a failed
            ' SetAccessControl stay in it and are written again by the next block's
            ' SetAccessControl.
            fFolder.AddAccessRule(New System.Security.AccessControl.FileSystemAccessRule( _
                "NETWORK SERVICE", System.Security.AccessControl.FileSystemRights.FullControl, _
                System.Security.AccessControl.InheritanceFlags.ContainerInherit Or System.Security.AccessControl.InheritanceFlags.ObjectInherit, _
                System.Security.AccessControl.PropagationFlags.InheritOnly, System.Security.AccessControl.AccessControlType.Allow))
            '------------------------------------
            pdInfo.SetAccessControl(fFolder)
        Catch ex As Exception
            '-- Cannot set permission.
        End Try
        '----------------------------------

        Try
            '----Add New Permission.
            fFolder.AddAccessRule(New System.Security.AccessControl.FileSystemAccessRule( _
                "IUSR", System.Security.AccessControl.FileSystemRights.FullControl, System.Security.AccessControl.AccessControlType.Allow))
            ' IUSR gets full control here, whereas gp_ApplyFolderFilePermission gives it read and
            ' execute; the names in this and the next block are not machine-qualified.
            fFolder.AddAccessRule(New System.Security.AccessControl.FileSystemAccessRule( _
                "IUSR", System.Security.AccessControl.FileSystemRights.FullControl, _
                System.Security.AccessControl.InheritanceFlags.ContainerInherit Or System.Security.AccessControl.InheritanceFlags.ObjectInherit, _
                System.Security.AccessControl.PropagationFlags.InheritOnly, System.Security.AccessControl.AccessControlType.Allow))
            '------------------------------------
            pdInfo.SetAccessControl(fFolder)
        Catch ex As Exception
            '-- Cannot set permission.
        End Try
        '----------------------------------

        Try
            '----Add New Permission.
            fFolder.AddAccessRule(New System.Security.AccessControl.FileSystemAccessRule( _
                "IIS_IUSRS", System.Security.AccessControl.FileSystemRights.FullControl, System.Security.AccessControl.AccessControlType.Allow))
            fFolder.AddAccessRule(New System.Security.AccessControl.FileSystemAccessRule( _
                "IIS_IUSRS", System.Security.AccessControl.FileSystemRights.FullControl, _
                System.Security.AccessControl.InheritanceFlags.ContainerInherit Or System.Security.AccessControl.InheritanceFlags.ObjectInherit, _
                System.Security.AccessControl.PropagationFlags.InheritOnly, System.Security.AccessControl.AccessControlType.Allow))
            '------------------------------------
            pdInfo.SetAccessControl(fFolder)
        Catch ex As Exception
            '-- Cannot set permission.
        End Try
    End Sub

#End Region

#End Region

End Module
