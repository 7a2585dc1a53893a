' Keeps the last invoice number in a braced form, with its leading run of digits wrapped in curly
' brackets, and stores it in the Miscellaneous table, the session and the shared field
' gs_LastInvNum. gp_GetLastInvNum reads the stored value and passes it through
' gp_AddCurlyBrackets, which also writes the braced form back to the table; gp_UpdateInvoiceNum
' saves a new value. gf_CheckLockContractAmount decides whether a project's budget or Prevent EL
' flag blocks an entry, and leaves related flags in the session. gp_OptimizeViews first calls
' gp_GetUpdates, which parses a remote update text fetched through gf_GetWebDoc and sets
' gs_LatestViewFile. It then uses that name to download or locally load view definitions and
' recreate them in the database.
Partial Public Module mdlGProc
    ''' <summary>
    ''' Module-level field, so one value is shared by every session in the application;
    ''' gp_UpdateInvoiceNum and gp_GetLastInvNum set it alongside the session's "LastInvNum".
    ''' </summary>
    Public gs_LastInvNum As String

    ''' <summary>
    ''' Location of the plain-text update description that gp_GetUpdates downloads and splits into
    ''' lines.
    ''' </summary>
    Public Const gc_PatchUpdateURL As String = "https://updates.example/UserService/WS2012Updates.txt"
    Public gs_LatestViewFile As String

    ''' <summary>
    ''' Rewrites an invoice number so its first run of digits sits inside curly brackets, with
    ''' leading zeros dropped by Val, stores the result in Miscellaneous.LastInvNum and returns it;
    ''' returns Nothing if anything throws, including the update. Traced examples: "" gives
    ''' "{1000}", "1234" gives "{1234}", "INV007" gives "INV{7}", "1234A" gives "{1234}A", "A12B3"
    ''' gives "A{12}B3", "INV" gives "INV{0}".
    ''' </summary>
    Friend Function gp_AddCurlyBrackets(ByVal Session As System.Web.SessionState.HttpSessionState,
                ByVal pLastInvNum As String) As String

        Dim lc_Settings As DataRow = Nothing
        Try

            Dim ls_Alphanumeric As String
            Dim ls_NewLastInvNum As String
            Dim lv_i As Short
            Dim lv_RetValue As Short
            Dim lv_MinRetValue As Short
            Dim lv_CurBracketValue As Short

            Dim lv_MinRetValueChar As Short

            Dim lv_CheckData As Short

            Try
                ' Blank or all-space input skips parsing and yields the default "{1000}", which is
                ' still written to the table below.
                If Trim(pLastInvNum) = "" Then
                    gp_AddCurlyBrackets = "{1000}"
                Else
                    ls_Alphanumeric = Trim(pLastInvNum)


                    ' 9999 is a sentinel for no digit found; the loop keeps the smallest 1-based
                    ' InStr position of any digit, so for "INV1234" lv_MinRetValue ends as 4.
                    lv_MinRetValue = 9999
                    For lv_i = 0 To 9
                        lv_RetValue = InStr(1, ls_Alphanumeric, CStr(lv_i))
                        If (lv_RetValue < lv_MinRetValue) And (lv_RetValue <> 0) Then
                            lv_MinRetValue = lv_RetValue
                        End If
                    Next lv_i

                    ' Same sentinel approach for the first non-digit character; the three ranges
                    ' below skip 58 to 64 and 91 to 96, and the last range includes the bracket
                    ' characters, so an already braced value counts as containing characters.
                    lv_MinRetValueChar = 9999

                    'now find an ascii value below 48
                    For lv_i = 33 To 47 'punctuation
                        lv_RetValue = InStr(1, ls_Alphanumeric, Chr(lv_i))
                        If (lv_RetValue < lv_MinRetValueChar) And (lv_RetValue <> 0) Then
                            lv_MinRetValueChar = lv_RetValue
                        End If
                    Next lv_i

                    For lv_i = 65 To 90 'uppercase letters
                        lv_RetValue = InStr(1, ls_Alphanumeric, Chr(lv_i))
                        If (lv_RetValue < lv_MinRetValueChar) And (lv_RetValue <> 0) Then
                            lv_MinRetValueChar = lv_RetValue
                        End If
                    Next lv_i

                    For lv_i = 97 To 126 'lowercase letters
                        lv_RetValue = InStr(1, ls_Alphanumeric, Chr(lv_i))
                        If (lv_RetValue < lv_MinRetValueChar) And (lv_RetValue <> 0) Then
                            lv_MinRetValueChar = lv_RetValue
                        End If
                    Next lv_i

                    ' No listed non-digit character at all: the value is treated as a plain
                    ' number, so "1234" becomes "{1234}".
                    If lv_MinRetValueChar = 9999 Then
                        pLastInvNum = "{" & Val(pLastInvNum) & "}"
                    Else
                        ' Position 1 means the value starts with a digit; any other value,
                        ' including the 9999 sentinel, means a text prefix comes first.
                        Select Case lv_MinRetValue
                            Case 1
                                Dim ls_LastBracket As String
                                Dim ls_FirstBracket As String
                                ' Splits at the first non-digit: for "1234A" that character is at
                                ' 5, so the tail is Right(s, 5 - 5 + 1) = "A" and the head Left(s,
                                ' 4) = "1234"; digits after that character stay in the tail
                                ' unbraced.
                                ls_LastBracket = Right(ls_Alphanumeric, Len(Trim(pLastInvNum)) - lv_MinRetValueChar + 1)
                                ls_FirstBracket = Left(ls_Alphanumeric, lv_MinRetValueChar - 1)
                                ' Val turns the digit head into a number, dropping leading zeros,
                                ' and assigning it back to a String turns it into text again.
                                ls_FirstBracket = Val(ls_FirstBracket)
                                pLastInvNum = "{" & ls_FirstBracket & "}" & ls_LastBracket
                            Case Else
                                Dim ls_Alpha As String
                                Dim ls_AlphaNum As String

                                ' No digits at all: a "0" is appended so a numeric part exists,
                                ' and the split point becomes that last character; "INV" becomes
                                ' "INV0", split into "INV" and "0", giving "INV{0}".
                                If lv_MinRetValue = 9999 Then
                                    ls_Alphanumeric = ls_Alphanumeric & "0"
                                    pLastInvNum = ls_Alphanumeric
                                    lv_MinRetValue = Len(ls_Alphanumeric)
                                End If
                                ' The prefix is everything before the first digit and ls_AlphaNum
                                ' the rest; for "A12B3" the first digit is at 2, so the prefix is
                                ' "A" and the rest Right(s, 5 - 2 + 1) = "12B3".
                                ls_Alpha = Left(ls_Alphanumeric, lv_MinRetValue - 1)
                                ls_AlphaNum = Right(ls_Alphanumeric, Len(Trim(pLastInvNum)) - lv_MinRetValue + 1)
                                ' Walks to the first non-digit of the remainder so only the
                                ' leading digit run is braced; for "12B3" it stops at 3, so
                                ' Val("12") = 12 goes in brackets and Mid(..., 3) = "B3" follows,
                                ' giving "A{12}B3".
                                Dim lv_DigitEnd As Short = 1
                                Do While lv_DigitEnd <= Len(ls_AlphaNum) AndAlso Mid(ls_AlphaNum, lv_DigitEnd, 1) Like "[0-9]"
                                    lv_DigitEnd += 1
                                Loop
                                pLastInvNum = ls_Alpha & "{" & Val(Left(ls_AlphaNum, lv_DigitEnd - 1)) & "}" & Mid(ls_AlphaNum, lv_DigitEnd)
                        End Select
                    End If

                    pLastInvNum = Trim(pLastInvNum)
                    gp_AddCurlyBrackets = pLastInvNum
                End If
                ls_NewLastInvNum = String.Empty
                ' Persists the result for every branch, including the "{1000}" default; single
                ' quotes are doubled because the value is built into the SQL text, and with no
                ' WHERE clause every Miscellaneous row receives it.
                gf_ExecuteQuery(Session("cnGlobal"), "UPDATE Miscellaneous SET LastInvNum = '" & Replace(gp_AddCurlyBrackets, "'", "''") & "';")
            Catch ex As Exception
                'This is invoked in the event that the prefix  entered 
                'in settings has numbers/underscores in them
                gp_AddCurlyBrackets = Nothing
            End Try
        Finally
            lc_Settings = Nothing
        End Try
    End Function

    ''' <summary>
    ''' For UpdateType "PROJ" stores InvNum as the last project ID in the session and settings and
    ''' returns; for any other type writes InvNum to Miscellaneous.LastInvNum, then to gs_LastInvNum
    ''' and the session.
    ''' </summary>
    Public Sub gp_UpdateInvoiceNum(ByVal session As System.Web.SessionState.HttpSessionState,
                Optional ByVal UpdateType As String = "INV", Optional ByVal InvNum As String = "")

        If UpdateType = "PROJ" Then
            session("LastProjectID") = InvNum
            gf_WriteSettings(session("cnGlobal"), "LAST_PROJECTID", session("LastProjectID"), False, "")
            Exit Sub
        End If

        Dim ls_sql As String
        Dim lc_Cmd As OleDb.OleDbCommand

        ' Counts rows with a non-null VersionNum to choose between updating existing rows and
        ' inserting the first one; if every row has a null VersionNum another row is inserted.
        ls_sql = "SELECT Count(VersionNum) FROM Miscellaneous;"
        lc_Cmd = New OleDb.OleDbCommand(ls_sql, session("cnGlobal"))
        If lc_Cmd.ExecuteScalar() <> 0 Then
            ' No WHERE clause, so every row in Miscellaneous is set to the same value.
            ls_sql = "UPDATE Miscellaneous SET LastInvNum = ?"
        Else
            ls_sql = "INSERT INTO Miscellaneous (LastInvNum) VALUES (?)"
        End If

        lc_Cmd.CommandText = ls_sql
        ' The same command, and so the same connection, is reused for the write; a Nothing InvNum
        ' is stored as an empty string, while gs_LastInvNum and the session below still receive
        ' Nothing.
        lc_Cmd.Parameters.AddWithValue("@LastInvNum", If(InvNum, ""))
        lc_Cmd.ExecuteNonQuery()

        gs_LastInvNum = InvNum
        lc_Cmd = Nothing
        session("LastInvNum") = InvNum
    End Sub


    ''' <summary>
    ''' Loads the last invoice number into gs_LastInvNum and the session in braced form, then loads
    ''' the last draft invoice number. ReadMiscTable must be -1, the numeric value of True, for the
    ''' stored value to be used; any other value, an empty table or a blank stored value all lead to
    ''' "1000", which is then braced to "{1000}".
    ''' </summary>
    Public Sub gp_GetLastInvNum(ByVal session As System.Web.SessionState.HttpSessionState,
            ByVal ReadMiscTable As Integer)

        Dim ls_UseMisc As String = ""
        Dim lc_Cmd As OleDb.OleDbCommand
        Dim lc_Reader As OleDb.OleDbDataReader

        lc_Cmd = New OleDb.OleDbCommand("SELECT Miscellaneous.LastInvNum from Miscellaneous", session("cnGlobal"))
        lc_Reader = lc_Cmd.ExecuteReader
        If lc_Reader.Read Then
            If ReadMiscTable = -1 Then
                ls_UseMisc = lc_Reader("LastInvNum") & ""
            End If
        Else
            ' Overwritten at the end of the method, so the value that ends up in gs_LastInvNum
            ' always comes from ls_UseMisc.
            gs_LastInvNum = "1000"
        End If

        If Trim(ls_UseMisc) = "" Then
            ls_UseMisc = "1000"
        End If

        lc_Reader.Close()
        lc_Cmd = Nothing
        lc_Reader = Nothing

        ' A value with "}" after its first character counts as already braced; anything else goes
        ' through gp_AddCurlyBrackets, which also writes the braced form back, so "1000" becomes
        ' "{1000}" in the table too. If that call fails, Nothing reaches gs_LastInvNum and the
        ' session.
        If ls_UseMisc.IndexOf("}") > 0 Then

        Else
            ls_UseMisc = gp_AddCurlyBrackets(session, ls_UseMisc)
        End If
        gs_LastInvNum = ls_UseMisc
        session("LastInvNum") = ls_UseMisc

        Dim ls_Temp As String = "1000"
        ' Reads the draft number with "1000" passed as the default, writes back what was read
        ' under the same key, then caches it in the session.
        ls_Temp = gf_GetSettings(session("cnGlobal"), "GENERAL_LASTDRAFTINVNUM", "1000", False, "")
        gf_WriteSettings(session("cnGlobal"), "GENERAL_LASTDRAFTINVNUM", ls_Temp, False, "")
        session("LastDraftInvNum") = ls_Temp

    End Sub


#Region "Function to check contract amount"

    ''' <summary>
    ''' Returns True when an entry for pProjectID must be blocked, either because the project's
    ''' PreventEL is -1 or because projected spend exceeds ProjectConAmt while StopatLimit is set;
    ''' rtnMessage then holds the reason. It also sets ELStopAtLimit, IsContractAmtOver, SkipELEVal
    ''' and PreventEL in the session and returns FSExpID through opCurrProjFS. An unknown project or
    ''' any exception yields False unless a block was already reached.
    ''' </summary>
    Public Function gf_CheckLockContractAmount(ByVal Session As System.Web.SessionState.HttpSessionState,
                                               ByVal pProjectID As String,
                                               ByRef Conn As OleDb.OleDbConnection,
                                               pContractAmountSpentByCurrentEntry As Double,
                                               pOriginalTotalAmount As Double,
                                               Optional ByRef IsBillable As Short = -1,
                                               Optional ByRef rtnMessage As String = "",
                                               Optional ByRef opCurrProjFS As String = "") As Boolean

        Dim lcCmd As System.Data.OleDb.OleDbCommand
        Dim lcReader As System.Data.OleDb.OleDbDataReader
        Dim lsSQL As String

        Dim ldProjectBudget As Double
        Dim ldTotalSpent As Double
        Dim ldCntSpent As Double

        Dim lBlockedEntryBecauseOfBudget As Boolean = False

        lsSQL = "SELECT * FROM PROJECT WHERE ProjectID=?"

        lcCmd = New OleDb.OleDbCommand(lsSQL, Conn)
        lcCmd.Parameters.AddWithValue("@ProjectID", If(pProjectID, ""))

        lcReader = lcCmd.ExecuteReader
        Dim RowAffected As Boolean = False
        Try
            ' Columns are read only while positioned on the first matching row; with no row the
            ' session flags keep their earlier values and the budget stays 0.
            If lcReader.Read Then
                Dim dLabPart As Double
                Dim dExpPart As Double
                If Not IsDBNull(lcReader("calc_TotalLaborBillAmtWOExtra")) Then 'Labor budget filled in 
                    dLabPart = lcReader("calc_TotalLaborBillAmtWOExtra")
                Else
                    dLabPart = 0
                End If

                If Not IsDBNull(lcReader("calc_TotNonReimbExpCost")) Then
                    dExpPart = lcReader("calc_TotNonReimbExpCost")
                Else
                    dExpPart = 0
                End If

                If Not IsDBNull(lcReader("ProjectConAmt")) Then
                    ldProjectBudget = lcReader("ProjectConAmt")
                Else
                    ldProjectBudget = 0
                End If

                If Not IsDBNull(lcReader("FSExpID")) Then
                    opCurrProjFS = lcReader("FSExpID")
                Else
                    opCurrProjFS = ""
                End If

                If Not IsDBNull(lcReader("StopatLimit")) AndAlso lcReader("StopatLimit") <> 0 Then
                    Session("ELStopAtLimit") = True
                Else
                    Session("ELStopAtLimit") = False
                End If
                ' Reset on each call so an earlier overrun does not carry over; set True again
                ' below only when spend exceeds budget.
                Session("IsContractAmtOver") = False

            End If
            ' The remaining checks read the same reader row, so they run only when a project was
            ' found.
            If lcReader.HasRows Then


                ''''''''TOTAL SPENT

                If ldProjectBudget <> 0 Then
                    ' Reached only for a nonzero budget, so a project without a contract amount
                    ' never counts as over budget; ldTotalSpent is used as it stands after this
                    ' call.
                    gp_ContractAmountSpent(pProjectID.Trim, System.Web.HttpContext.Current.Session("EVALTEBILLABLEHRSONLY"),
                                           Session("ExpPartofContract"), ldTotalSpent, ldCntSpent)
                    ' adding the pContractAmountSpentByCurrentEntry 
                    'which would be the current entry changes
                    'removing the originalentry amount in case the 
                    'entry is updated

                    ldTotalSpent = ldTotalSpent + pContractAmountSpentByCurrentEntry - pOriginalTotalAmount

                    ' Worked example: budget 10000, already spent 9800, a current entry of 500
                    ' replacing an original 200 gives 9800 + 500 - 200 = 10100, above 10000, so
                    ' the project is marked over; a total equal to the budget is not over.
                    If ldProjectBudget < ldTotalSpent Then
                        Session("IsContractAmtOver") = True
                        ' Only StopatLimit turns an overrun into a block; without it the entry is
                        ' allowed and only the SkipELEVal flag is copied to the session.
                        If Not IsDBNull(lcReader("StopatLimit")) AndAlso lcReader("StopatLimit") <> 0 Then
                            'If EL rule is set to no entires- used by entry screens only i.e no check for recurringentry screen
                            Session("ELStopAtLimit") = True
                            lBlockedEntryBecauseOfBudget = True
                            ' The wording follows the session's ExpPartofContract flag, not the
                            ' kind of entry being checked.
                            If Session("ExpPartofContract") = True Then
                                rtnMessage = "Settings for this project prevent expense entries when over-budget."
                            Else
                                rtnMessage = "Settings for this project prevent non-billable entries when over-budget."
                            End If
                        Else
                            If Not IsDBNull(lcReader("SkipELEVal")) AndAlso lcReader("SkipELEVal") <> 0 Then
                                Session("SkipELEVal") = True
                            Else
                                Session("SkipELEVal") = False
                            End If
                        End If
                    End If

                End If

                ' now check for prevent EL 
                If Not IsDBNull(lcReader("PreventEL")) AndAlso lcReader("PreventEL") = -1 Then
                    ' PreventEL of -1 blocks regardless of budget, and this message replaces any
                    ' over-budget message set above.
                    rtnMessage = "You cannot record entries, because Prevent EL rule is set ON for the selected project."
                    lBlockedEntryBecauseOfBudget = True
                    Session("PreventEL") = True
                Else
                    Session("PreventEL") = False
                End If
            End If

        Catch ex As Exception
        Finally
            ' The reader is closed even when a column read throws; such exceptions are swallowed,
            ' so the result reflects whatever blocking state was reached before the failure.
            lcReader.Close()
        End Try

        gf_CheckLockContractAmount = lBlockedEntryBecauseOfBudget
        Return gf_CheckLockContractAmount

    End Function

#End Region


    ''' <summary>
    ''' Probes a fixed public site with a 500 ms timeout and returns True only for an HTTP 200
    ''' reply; timeouts, name lookup failures, other errors and non-OK statuses all give False.
    ''' </summary>
    Public Function fp_IsInternetConnectionAvailable() As Boolean
        Dim objRequest As System.Net.HttpWebRequest
        Dim objResponse As System.Net.HttpWebResponse
        Try
            objRequest = System.Net.HttpWebRequest.Create("http://www.google.com")
            objRequest.Timeout = 500

            objResponse = objRequest.GetResponse()
            objRequest.Abort()

            If objResponse.StatusCode = System.Net.HttpStatusCode.OK Then
                Return True
            Else
                Return False
            End If

        Catch ex As System.Net.WebException
            Return False
        Catch ex As Exception
            Return False
        Finally
            objRequest = Nothing
            objResponse = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Compares the downloaded update version with the installed one. With MessageOnly True it
    ''' returns an HTML download notice when a newer version's monthly flag is not "1", else an
    ''' empty string; with False it returns an empty string for a newer version and a "latest
    ''' version" message otherwise. Any failure returns String.Empty. It also sets gs_LatestViewFile
    ''' for gp_OptimizeViews.
    ''' </summary>
    Public Function gp_GetUpdates(Optional ByVal MessageOnly As Boolean = False) As String
        'Check for updates
        Dim ls_WebDoc As String
        Dim lb_Progress As Boolean
        Dim r1 As String
        Try
            Dim ls_WebDocArray() As String
            Dim ls_VerMajor As String
            Dim ls_VerMinor As String
            Dim ls_VerBuild As String
            Dim ls_UpdateNotes As String
            Dim ls_LogFileURL As String
            Dim ls_MajorPart As String
            Dim ls_MinorPart As String
            Dim ls_BuildPart As String
            Dim ls_URL As String
            Dim ls_UpdateLog As String
            Dim ls_MonthlyUpdate As String
            Dim ls_UpdateFrame As String
            Dim ls_Separator As String
            Dim ls_Message As String
            Dim ls_AppPath As String
            Dim ls_URLToLatestView As String
            Dim ls_NewVersion As String
            Dim ls_CurVersion As String

            ls_WebDoc = ""
            ls_Message = ""

            lb_Progress = False
            ' gf_GetWebDoc returns Nothing on failure; the Replace call below then throws and the
            ' outer Catch returns String.Empty.
            ls_WebDoc = gf_GetWebDoc(gc_PatchUpdateURL, False, "", 0, "", "", "", False)

            ' lb_Progress is False on the first pass and is never set True, so the body runs once
            ' and leaves through Exit While.
            While (1)

                ls_WebDoc = ls_WebDoc.Replace(vbLf, "")
                ls_VerMajor = String.Empty
                ls_VerMinor = String.Empty
                ls_VerBuild = String.Empty
                ls_URL = String.Empty
                ls_MonthlyUpdate = String.Empty
                ls_UpdateLog = String.Empty
                ls_UpdateFrame = String.Empty
                ls_UpdateNotes = String.Empty
                ls_LogFileURL = String.Empty
                ls_URLToLatestView = String.Empty
                ls_AppPath = String.Empty
                ls_Separator = String.Empty
                ls_MajorPart = String.Empty
                ls_MinorPart = String.Empty
                ls_BuildPart = String.Empty

                ' LF is removed first, so splitting on CR handles both CRLF and CR endings; values
                ' are read from odd positions 1 to 23 and the view file name from 24. A document
                ' of more than one but fewer than 25 lines throws on the index; with one line the
                ' fields stay empty and the CInt comparison below throws; both end in the outer
                ' Catch.
                ls_WebDocArray = ls_WebDoc.Split(vbCr)

                If UBound(ls_WebDocArray) > 0 Then
                    ls_VerMajor = ls_WebDocArray(1)

                    ls_VerMinor = ls_WebDocArray(3)

                    ls_VerBuild = ls_WebDocArray(5)

                    ls_URL = ls_WebDocArray(7)

                    ls_MonthlyUpdate = ls_WebDocArray(9)

                    ls_UpdateLog = ls_WebDocArray(11)

                    ls_UpdateFrame = ls_WebDocArray(13)

                    ls_UpdateNotes = ls_WebDocArray(15)
                    ls_LogFileURL = ls_WebDocArray(17)

                    ls_URLToLatestView = ls_WebDocArray(19)

                    ls_AppPath = ls_WebDocArray(21)
                    ls_Separator = ls_WebDocArray(23)

                    gs_LatestViewFile = ls_WebDocArray(24)
                End If

                Try
                    Dim ls_sender As String() = Nothing

                    r1 = System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).FileVersion

                    If r1 Is Nothing Or r1 = "" Or r1 = "0.0.0.0" Then
                        r1 = TimeLockRegLic.ff_GetSettings("APPSETTINGS", "AppVer", System.Web.HttpContext.Current.Session("gs_SettingPath"))

                        ls_sender = r1.Split(".")

                        If ls_sender.Length > 0 Then
                            ls_MajorPart = ls_sender(0)
                            ls_MinorPart = ls_sender(1)
                            ls_BuildPart = ls_sender(2)
                        Else
                            Return ""
                        End If
                    Else
                        ls_MajorPart = System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).FileMajorPart
                        ls_MinorPart = System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).FileMinorPart
                        ls_BuildPart = System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).FileBuildPart
                    End If

                Catch ex As Exception
                    Return String.Empty
                End Try


                ' Compares major, then minor, then build as integers, so remote 5.2.10 against
                ' installed 5.2.9 counts as newer because 10 > 9, which a text comparison would
                ' not give; a non-numeric part throws and ends in the outer Catch.
                If CInt(ls_VerMajor) > CInt(ls_MajorPart) OrElse (CInt(ls_VerMajor) = CInt(ls_MajorPart) AndAlso (CInt(ls_VerMinor) > CInt(ls_MinorPart) OrElse (CInt(ls_VerMinor) = CInt(ls_MinorPart) AndAlso CInt(ls_VerBuild) > CInt(ls_BuildPart)))) Then

                    'verify if the $key=FREEUPDATE  is to be shown in messages page, else display nothing
                    If ls_MonthlyUpdate <> "1" Then
                        ' A monthly flag of "1" suppresses the notice; any other value lets it
                        ' through when MessageOnly is set.
                        ls_WebDoc = ""
                        If MessageOnly Then
                            ls_NewVersion = ls_VerMajor & "." & ls_VerMinor & "." & ls_VerBuild
                            ls_CurVersion = ls_MajorPart & "." & ls_MinorPart & "." & ls_BuildPart
                            ' The notice is HTML linking to the download and log file URLs taken
                            ' from the update text, for display in a page.
                            ls_Message = "Free update is available for " + System.Web.HttpContext.Current.Session("gs_MyProductName") + ". You can <b>"
                            ls_Message = ls_Message & "<a href=""" & ls_URL & """ target=""new"">click here to download</a> </b>this update"
                            ls_Message = ls_Message & "<b>(<a href=""" & ls_LogFileURL & """  target=""new"">View log file</a>)</b>.<BR>"
                            ls_Message = ls_Message & "<b>Important:</b> Downloaded patch must only be installed on the <b>web server</b>." & "<BR>"
                            Return ls_Message
                        Else
                            Return String.Empty
                        End If
                    Else
                        ''Not FREEUPDATE so we ignore it
                        Return ""
                    End If
                Else
                    ''Even the major and minor version in the website is older than installed version so ignore and continue with end alert
                End If

                If lb_Progress Then
                    ls_WebDoc = gf_GetWebDoc(gc_PatchUpdateURL, False, "", 0, "", "", "", False)
                    lb_Progress = False
                Else
                    Exit While
                End If
            End While

            ' Reached only when the remote version is not newer; with MessageOnly the message is
            ' still empty, so callers asking only for a notice get an empty string.
            If MessageOnly = False Then
                ls_Message = "You are using the latest version of " + System.Web.HttpContext.Current.Session("gs_MyProductName") + "."
            Else
                Return ls_Message
            End If
            Return ls_Message
        Catch ex As Exception
            Return String.Empty
        End Try

    End Function


    ''' <summary>
    ''' Fetches URL with GET and a 5 second timeout, optionally through a proxy with credentials,
    ''' and returns the whole body decoded as UTF-8. With ShowProgress True the body is not read and
    ''' an empty string comes back; any exception returns Nothing, which VB string comparison with
    ''' "" still treats as equal.
    ''' </summary>
    Public Function gf_GetWebDoc(ByVal URL As String, Optional ByVal UseProxy As Boolean = False,
            Optional ByVal ProxyAddress As String = "", Optional ByVal ProxyPort As Integer = 0,
            Optional ByVal UserName As String = "", Optional ByVal PassWord As String = "",
            Optional ByVal Domain As String = "", Optional ByVal ShowProgress As Boolean = False) As String

        Try

            Dim lo_WebResponse As System.Net.WebResponse
            Dim lo_WebRequest As System.Net.WebRequest
            Dim li_MyArray(999) As Byte

            Dim ls_RetString As String = String.Empty

            lo_WebRequest = System.Net.WebRequest.Create(URL)

            If UseProxy = True Then
                Dim lo_WebProxy As System.Net.WebProxy
                lo_WebProxy = New System.Net.WebProxy(ProxyAddress, ProxyPort)

                ' A non-empty Domain selects the domain form of the credential; otherwise only
                ' user name and password are sent to the proxy.
                If Domain <> "" Then
                    lo_WebProxy.Credentials = New System.Net.NetworkCredential(UserName, PassWord, Domain)
                Else
                    lo_WebProxy.Credentials = New System.Net.NetworkCredential(UserName, PassWord)
                End If

                lo_WebRequest.Proxy = lo_WebProxy
            End If
            lo_WebRequest.Method = "GET"
            'we wait 5 secs to connect to the download folder
            lo_WebRequest.Timeout = 5000

            lo_WebResponse = lo_WebRequest.GetResponse


            If ShowProgress Then
            Else
                Dim sr As New System.IO.StreamReader(lo_WebResponse.GetResponseStream, System.Text.Encoding.UTF8)
                ls_RetString = sr.ReadToEnd()
                sr.Close()
            End If

            Return ls_RetString

        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Recreates database views from a definition file when the file name announced by the update
    ''' text differs from the one recorded in settings, and does nothing unless the
    ''' CheckAutomaticUpdates app setting is absent or "-1". gp_GetUpdates is called first only to
    ''' set gs_LatestViewFile; its return value is discarded.
    ''' </summary>
    Public Sub gp_OptimizeViews()
        Dim ls_Settings As String
        Dim lv_ViewCnt As Integer

        If System.Configuration.ConfigurationManager.AppSettings("CheckAutomaticUpdates") Is Nothing OrElse
            System.Configuration.ConfigurationManager.AppSettings("CheckAutomaticUpdates") = "-1" Then
            gp_GetUpdates(False)
        Else
            Exit Sub
        End If
        Dim lv_ViewsAreCreated As Boolean
        Dim larResults() As String

        Dim ls_vrCurrentView As String
        Dim ls_ViewsFileText As String

        Dim ls_FileName As String
        Dim ls_LocalFileName As String

        Dim lc_ViewsFile As System.IO.StreamReader
        'Get the view file name off the server, so we can compare it to the one we have recorded. If it is not equal to the one on the server then get it, otherwise end.
        ls_Settings = gf_GetSettings(System.Web.HttpContext.Current.Session("cnGlobal"), "GENERAL_LastViewFile", "BQ2012Views_1", False, "")
        Dim NeedExec As Boolean
        ' Equal names mean the recorded views are current, and nothing further runs.
        If ls_Settings = gs_LatestViewFile Then
            NeedExec = True
        Else
            Dim ls_ReRead As Boolean
            ls_ViewsFileText = ""
            ls_FileName = ""
            ls_vrCurrentView = ""
            lv_ViewsAreCreated = False

            ' The provider stored in the session selects the "SQL.txt" suffix; other providers get
            ' ".txt".
            If System.Web.HttpContext.Current.Session("gs_DataProvider") & "".ToUpper = "SQL" Then
                ls_FileName = gs_LatestViewFile & "SQL.txt"
            Else
                ls_FileName = gs_LatestViewFile & ".txt"
            End If

            If Not NeedExec Then
                ' NeedExec is always False in this branch, so the download is always attempted
                ' here.
                ls_ViewsFileText = gf_GetWebDoc("https://updates.example/UserService/" & ls_FileName, False, "", 0, "", "", "", False)
            End If

            ' A Nothing from a failed download also equals "" here, so an empty reply and a
            ' network failure both fall back to the local copy; without a local file the method
            ' stops without touching settings.
            If ls_ViewsFileText = "" Then
                'there is no web connection. check if the view file is found in the setting directory. If found, read that data and execute the sql queries.
                If System.Web.HttpContext.Current.Session("gs_DataProvider") & "".ToUpper = "SQL" Then
                    ls_LocalFileName = System.Web.HttpContext.Current.Server.MapPath(".") & "\Setting\BQ2012Views_3SQL.txt"
                Else
                    ls_LocalFileName = System.Web.HttpContext.Current.Server.MapPath(".") & "\Setting\BQ2012Views_3.txt"
                End If
                If System.IO.File.Exists(ls_LocalFileName) Then
                    lc_ViewsFile = New System.IO.StreamReader(ls_LocalFileName, System.Text.Encoding.Default)
                    ls_ViewsFileText = lc_ViewsFile.ReadToEnd()
                    lc_ViewsFile.Close()
                    ls_ReRead = True
                Else
                    Exit Sub
                End If

            End If
            'remove the line seperators incase it stays there
            ls_ViewsFileText = ls_ViewsFileText.Replace(vbLf, " ")
            ls_ViewsFileText = ls_ViewsFileText.Replace(vbCr, " ")
            ' Newlines became spaces so each definition is a single line of SQL; the text is then
            ' cut at every "<END OF QUERY>" marker, and UBound > 0 requires at least one marker.
            larResults = Split(ls_ViewsFileText, "<END OF QUERY>")

            If UBound(larResults) > 0 Then
                'got the array of sql splitted around the delimiter. 
                'Now use a for each or for loop to execute each sql query 

                If System.Web.HttpContext.Current.Session("gs_DataProvider") & "".ToUpper = "SQL" Then

                    For Each ls_vrCurrentView In larResults
                        ls_vrCurrentView = ls_vrCurrentView.Trim
                        ' Strips any "END OF QUERY>" fragment left in a chunk; blank chunks, such
                        ' as the text after the last marker, are skipped.
                        ls_vrCurrentView = ls_vrCurrentView.Replace("END OF QUERY>", "")
                        If ls_vrCurrentView <> "" Then
                            Try
                                ' Each statement runs on its own and a failing one is ignored so
                                ' the rest still run; lv_ViewCnt counts only successes.
                                gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), ls_vrCurrentView)
                                lv_ViewCnt = lv_ViewCnt + 1
                                lv_ViewsAreCreated = True
                            Catch ex As Exception

                            End Try
                        End If
                    Next
                Else
                    ' Other providers are handled through DAO, opening the database named in the
                    ' session with the session's password.
                    Dim lc_Engine As DAO.DBEngine = New DAO.DBEngine
                    Dim lo_database As DAO.Database = Nothing
                    Dim lo_query As DAO.QueryDef = Nothing
                    Dim ls_ViewName As String = ""
                    Dim larQueryArray As String()

                    lo_database = lc_Engine.OpenDatabase(System.Web.HttpContext.Current.Session("DBName") & "", False, False, ";pwd=" & System.Web.HttpContext.Current.Session("Password") & "")

                    For Each ls_vrCurrentView In larResults
                        ls_vrCurrentView = ls_vrCurrentView.Trim
                        ls_vrCurrentView = ls_vrCurrentView.Replace("END OF QUERY>", "")
                        ' Each chunk is read as query text, then ";", then the view name; a chunk
                        ' with no ";" has no name and is skipped.
                        larQueryArray = ls_vrCurrentView.Split(";")
                        ls_vrCurrentView = larQueryArray(0)
                        ls_vrCurrentView = ls_vrCurrentView.Trim
                        If ls_vrCurrentView <> "" Then
                            If larQueryArray.Length > 1 Then
                                ls_ViewName = larQueryArray(1)
                                ls_ViewName = ls_ViewName.Trim
                                ls_ViewName = ls_ViewName.Replace("END OF QUERY>", "")

                                Try
                                    ' Deleting first lets CreateQueryDef replace an existing view;
                                    ' the error when the view does not exist is ignored.
                                    lo_database.QueryDefs.Delete(ls_ViewName)
                                Catch ex As Exception

                                End Try
                                Try
                                    lo_database.CreateQueryDef(ls_ViewName, ls_vrCurrentView)
                                    lv_ViewCnt = lv_ViewCnt + 1

                                Catch ex As Exception
                                End Try

                            End If
                        End If
                    Next

                    lo_database.Close()
                    lc_Engine = Nothing

                    ' Set after the loop whether or not any view was created; the count check
                    ' below is what guards the settings write.
                    lv_ViewsAreCreated = True

                End If

                ' The new file name is recorded only when at least one view was created, so a run
                ' where every statement failed is retried on the next call because the names still
                ' differ.
                If lv_ViewsAreCreated = True Then
                    If lv_ViewCnt > 0 Then
                        gf_WriteSettings(System.Web.HttpContext.Current.Session("cnGlobal"), "GENERAL_LastViewFile", gs_LatestViewFile, False, "")
                    End If
                End If
            End If
        End If
    End Sub

End Module
