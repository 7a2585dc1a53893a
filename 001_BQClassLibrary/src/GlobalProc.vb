''' <summary>
''' Acts as an ASP.NET HTTP module and as a shared helper library for the entity classes. The module
''' part only stores the HttpApplication in Init, which wires up its empty LogRequest handler. The
''' shared part runs SQL text into DataTables, reads INI-style settings files, turns raw security
''' strings into pipe-separated flag lists and converts simple RTF to plain text. Most other calls
''' are forwarded to gf_ routines. Employee, Expense and ExpenseLog all read their row cap from
''' maxNumberOfRecords.
''' </summary>
Public Class GlobalProc
    Implements System.Web.IHttpModule

#Region "IHttpModule Implementation"

    'Use a field to track the relationship between
    'the current instances of the HttpApplication
    'class and the module class.
    Private WithEvents _context As System.Web.HttpApplication
    ''' <summary>
    ''' Kept as text because it is pasted straight after TOP in the entity queries. It is
    ''' process-wide and must hold a row count before any of those queries run.
    ''' </summary>
    Public Shared maxNumberOfRecords As String

    ' Plain INI reading in place of kernel32's GetPrivateProfileStringA (not on Mono): the value of
    ' lpKeyName in [lpApplicationName], names compared without case, else lpDefault.
    Public Shared Function GetPrivateProfileString(ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, _
         ByRef lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
        ' Each line is trimmed, and a [name] line switches the current section. The first
        ' key=value line in the wanted section ends the scan. The key is the text before the first
        ' "=" and the value is everything after it, so a=b=c yields b=c. A missing file leaves the
        ' default in place.
        Dim lsSection As String = ""
        lpReturnedString = lpDefault
        If System.IO.File.Exists(lpFileName) Then
            For Each lsLine As String In System.IO.File.ReadAllLines(lpFileName)
                lsLine = lsLine.Trim
                If lsLine.StartsWith("[") AndAlso lsLine.EndsWith("]") Then
                    lsSection = lsLine.Substring(1, lsLine.Length - 2).Trim
                ElseIf lsLine.Contains("=") AndAlso String.Equals(lsSection, lpApplicationName, StringComparison.OrdinalIgnoreCase) _
                    AndAlso String.Equals(lsLine.Substring(0, lsLine.IndexOf("=")).Trim, lpKeyName, StringComparison.OrdinalIgnoreCase) Then
                    lpReturnedString = lsLine.Substring(lsLine.IndexOf("=") + 1).Trim
                    Exit For
                End If
            Next
        End If
        ' Keeps at most nSize - 1 characters, as the API does to leave room for a terminator; with
        ' nSize 255 from ff_GetSettings, up to 254 survive. The return value is the length of the
        ' final string.
        If lpReturnedString.Length >= nSize Then lpReturnedString = lpReturnedString.Substring(0, nSize - 1)
        Return lpReturnedString.Length
    End Function

    Public Sub Dispose() Implements System.Web.IHttpModule.Dispose

        'Typically there is no code in this method, but you can put
        'clean-up code here in special circumstances.

    End Sub

    Public Sub Init(ByVal context As System.Web.HttpApplication) _
        Implements System.Web.IHttpModule.Init

        'Set the context field to the current context.
        'The current context is automatically shared across
        'all instances of the HttpApplication for the Web
        'application.
        _context = context

    End Sub

#End Region

    ''' <summary>
    ''' Runs on each LogRequest because _context is declared WithEvents and set in Init; it does
    ''' nothing.
    ''' </summary>
    Public Sub OnLogRequest(ByVal source As Object, ByVal e As EventArgs) _
         Handles _context.LogRequest
    End Sub

#Region "GlobalProc.bas"
    ''' <summary>
    ''' Fill opens the connection itself when it is closed and closes it again afterwards, so
    ''' callers may pass it either way. BeginLoadData and EndLoadData turn off notifications, index
    ''' upkeep and constraint checks during the load, then recheck the constraints at the end.
    ''' </summary>
    Public Shared Function gf_GetDataTableSQL(ByVal pSQL As String, ByRef pConn As System.Data.SqlClient.SqlConnection) As DataTable
        Dim oDA As System.Data.SqlClient.SqlDataAdapter
        Dim oTable As DataTable

        Try
            oTable = New DataTable()
            oDA = New System.Data.SqlClient.SqlDataAdapter(pSQL, pConn)
            oTable.BeginLoadData()
            oDA.Fill(oTable)
            oTable.EndLoadData()
            gf_GetDataTableSQL = oTable

        Catch ex As Exception
            Throw
        Finally
            oDA.Dispose()
        End Try
    End Function

    Public Shared Function CheckIsSecurityOn(ByVal objConn As System.Data.SqlClient.SqlConnection) As Boolean
        Return mdlGlobal.isSecurityOn(objConn)
    End Function

    Public Shared Function getTimeEntrySecurity(ByVal UserID As String, ByVal objConn As System.Data.SqlClient.SqlConnection) As String
        Dim strSecuritySettings As String = System.String.Empty
        ' The integer 8 is stored as the text "8" through implicit conversion before it is passed
        ' as the module ID.
        Dim strModuleID As String = 8 'Time Entry
        mdlGlobal.gf_getSecuritySettings(strModuleID, UserID, strSecuritySettings, "", objConn)
        ' The trailing pipe lets every empty field become 1. String.Replace does not rescan its
        ' own output, so "|||" turns into "|1||" after one pass and "|1|1|" after two, which is
        ' why the call repeats. For example, "1||0" becomes "1||0|" and then "1|1|0|".
        If Not strSecuritySettings.EndsWith("|") Then
            strSecuritySettings += "|"
        End If

        strSecuritySettings = strSecuritySettings.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
        ' When the string starts with a pipe, Mid from position 2 with length minus 2 drops both
        ' the leading and the trailing pipe, e.g. "|1|0|" gives "1|0". Otherwise the trailing pipe
        ' stays.
        If Left(strSecuritySettings, 1) = "|" Then
            strSecuritySettings = Mid(strSecuritySettings, 2, strSecuritySettings.Length - 2)
        End If

        Return strSecuritySettings
    End Function

    Public Shared Function getExpenseLogSecurity(ByVal UserID As String, ByVal objConn As System.Data.SqlClient.SqlConnection) As String
        Dim strSecuritySettings As String = System.String.Empty
        ' Uses the same normalisation as getTimeEntrySecurity, applied to module 10.
        Dim strModuleID As String = 10 'Expense Log
        mdlGlobal.gf_getSecuritySettings(strModuleID, UserID, strSecuritySettings, "", objConn)

        If Not strSecuritySettings.EndsWith("|") Then
            strSecuritySettings += "|"
        End If

        strSecuritySettings = strSecuritySettings.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")

        If Left(strSecuritySettings, 1) = "|" Then
            strSecuritySettings = Mid(strSecuritySettings, 2, strSecuritySettings.Length - 2)
        End If

        Return strSecuritySettings
    End Function

    Public Shared Function getDefaultSecuritySettings(ByVal moduleID As Integer) As String
        Select Case moduleID
            Case 8 'Time
                Return "1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|"
            Case 9
            Case 10 'Expense Log
                Return "1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|"
        End Select
    End Function

    Public Shared Function ff_GetSettings(ByVal AppName As String, ByVal KeyName As String, ByVal filename As String) As String
        ' The 255-character buffer only sets nSize. GetPrivateProfileString replaces the string
        ' outright with the found value or the empty default, so at most 254 characters come back.
        Dim lpReturnedString As String = New String(Chr(0), 255)
        Dim lValue As Integer
        Dim lpDefault As String = ""
        lValue = GetPrivateProfileString(AppName, KeyName, lpDefault, lpReturnedString, Len(lpReturnedString), filename)

        ff_GetSettings = MyTrim(lpReturnedString)
    End Function
    ''' <summary>
    ''' The members from here up to CRTF2Text forward their arguments unchanged. ByRef parameters
    ''' such as UID and RtnStatusMsg let the callee's changes reach the caller.
    ''' </summary>
    Public Shared Function BQDecrypt(ByVal StringPassed As String) As String
        Return DoDecrypt(StringPassed)
    End Function


    Public Shared Function IsWebUser(ByRef UID As String, ByVal ProdCode As String, ByRef RtnStatusMsg As String, ByVal cnGlobal As SqlClient.SqlConnection) As Boolean
        Return gf_IsWebUser(UID, ProdCode, RtnStatusMsg, cnGlobal)
    End Function

    Public Shared Function IsValidBQPassword(ByVal UID As String, ByVal PWD As String, ByRef RtnStatusMsg As String, ByVal cnGlobal As SqlClient.SqlConnection) As Boolean
        Return gf_IsValidBQPassword(UID, PWD, RtnStatusMsg, cnGlobal)
    End Function

    Public Shared Function GetAttachementFilePath(ByVal pLinkedFileID As String, ByVal cnGlobal As SqlClient.SqlConnection) As String
        Return gf_GetAttachementFilePath(pLinkedFileID, cnGlobal)
    End Function
    Public Shared Function ExecuteQuery(ByVal pString As String, Optional ByRef pCN As SqlClient.SqlConnection = Nothing) As Integer
        Return gf_ExecuteQuery(pString, pCN)
    End Function
    Public Shared Function ExecuteQueryScalar(ByVal pString As String, Optional ByRef pCN As SqlClient.SqlConnection = Nothing) As String
        Return gf_ExecuteQueryScalar(pString, pCN)
    End Function
    Public Shared Function GetDataTable(ByVal pString As String, Optional ByRef pCN As SqlClient.SqlConnection = Nothing) As DataTable
        Return gf_GetDataTable(pString, pCN)
    End Function
    Public Shared Function UpdateTEELFromLinkedFiles(ByVal psLinkedID As String, ByVal psEntryType As String, ByVal cnGlobal As SqlClient.SqlConnection) As Boolean
        Return gf_UpdateTEELFromLinkedFiles(psLinkedID, psEntryType, cnGlobal)
    End Function

    Public Shared Function GetSettings(ByVal sParamName As String, ByVal sDefaultValue As String, ByVal cnGlobal As SqlClient.SqlConnection) As String
        Return gf_GetSettings(sParamName, sDefaultValue, cnGlobal)
    End Function

    Public Shared Function CRTF2Text(ByVal sRTF As String) As String
        If sRTF = "" Then
            CRTF2Text = ""
            Exit Function
        End If

        Dim sChar As String = String.Empty
        Dim sText As String
        Dim i As Integer
        Dim nBraces As Short
        Dim nLimit As Integer
        Dim nChar As Integer
        Dim sNewText As String = String.Empty
        Dim bPush As Boolean

        nLimit = sRTF.Length
        ' Walks the text one character at a time with 1-based Mid$ while counting brace depth.
        ' Only characters at depth 1 are collected: those inside the outer group but outside
        ' nested groups. The body moves i itself to skip escape sequences, which VB allows for a
        ' For counter.
        For i = 1 To nLimit
            sChar = Mid$(sRTF, i, 1)
            If sChar = "}" Then
                nBraces = nBraces - 1
            ElseIf sChar = "{" Then
                nBraces = nBraces + 1
            ElseIf nBraces = 1 Then
                ' Raw CR and LF characters in the RTF source are line wrapping, not text, so they
                ' are never pushed.
                bPush = (Not sChar Like "[" & vbCr & vbLf & "]")
                If sChar = "\" Then
                    ' A \par followed by a space or CR becomes a CR. i ends on that delimiter, so
                    ' Next steps past it.
                    If Mid$(sRTF, i, 5) Like "\par[\ " & vbCr & "]" Then
                        sChar = vbCr
                        i = i + 3
                        If Mid$(sRTF, i, 1) <> "\" Then
                            i = i + 1
                        End If
                    ElseIf Mid$(sRTF, i, 2) Like "\'" Then
                        sChar = Mid$(sRTF, i + 2, 2)
                        nChar = Convert.ToInt32(sChar, 16)
                        sChar = Convert.ToChar(nChar)
                        i = i + 3
                    Else
                        ' For any other backslash, a following \, { or } is an escaped literal and
                        ' is pushed. Otherwise the control word is skipped up to the next \, {, },
                        ' space, CR or the end of the text.
                        i = i + 1
                        sChar = Mid$(sRTF, i, 1)
                        bPush = sChar Like "[\{}]"
                        If Not bPush Then
                            Do While Not (i = nLimit Or (sChar Like "[\{} " & vbCr & "]"))
                                i = i + 1
                                sChar = Mid$(sRTF, i, 1)
                            Loop
                        End If
                    End If
                End If
                If bPush Then
                    sNewText = sNewText & sChar
                ElseIf sChar Like "[\{}]" Then
                    ' Stepping back one lets the delimiter that ended a control word be read as a
                    ' new token, so a brace still changes the depth. A space or CR that ends the
                    ' word is dropped.
                    i = i - 1
                End If
            End If
        Next
        ' If nothing was collected, the input is returned unchanged. Plain text with no braces,
        ' such as Hello, never reaches depth 1 and so comes back as is.
        If sNewText = "" Then
            sText = sRTF
        Else
            sText = sNewText.Trim
        End If
        Return sText
    End Function

#End Region
End Class
