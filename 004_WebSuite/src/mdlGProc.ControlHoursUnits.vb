' Decides whether a project booking is capped and, if so, how much has already been booked against
' that cap, by walking EmployeeProjectData cap rows from the most specific match to the broadest.
' Each tier runs two queries over the session's cnGlobal OleDb connection. The first is a grouped
' read that sums the active cap Units and takes the earliest start and latest end of those rows.
' The second is a scalar sum of TimeEntry or ExpenseLog rows dated inside that span. The
' gs_DataProvider session value picks the literal syntax for every date and GUID: quoted text for
' SQL, and #date# or {guid {...}} otherwise. Callers read ControlHoursUnitsPresent first, because
' the other two outputs are written only when it ends True.
Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Data.OleDb
Imports System.Data.SqlTypes
Imports System.Diagnostics
Imports System.Math
Imports System.Web
Imports System.Web.HttpServerUtility
Imports System.Web.UI
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports CrystalDecisions.ReportSource
Imports WebSuite.gs_Constants
Imports WebSuite.gs_Globals
Imports WebSuite.mdlGlobals

Partial Public Module mdlGProc

    ''' <summary>
    ''' Looks for a booking cap in four tiers and stops at the first that yields a positive total:
    ''' direct employee/item rows, then activity or expense groups, then employee groups, then both
    ''' groups together. IsExpense 0 reads TimeEntry.aHours and -1 reads ExpenseLog.ELUnits. pDate
    ''' picks which cap rows are active, and strTEELID is the entry left out of the logged total.
    ''' Any exception is passed on to the caller, so partly set ByRef outputs are never taken
    ''' as a result.
    ''' </summary>
    Public Sub gp_CheckControlHoursUnits(ByVal session As System.Web.SessionState.HttpSessionState, ByVal strProjectID As String, ByVal strEmpVendID As String, ByVal strID As String, ByVal IsExpense As Integer, ByRef HoursUnitsAlreadyLogged As Double, ByRef ControlHoursUnits As Double, ByRef ControlHoursUnitsPresent As Boolean, ByVal strTEELID As String, ByVal pDate As String)
        'IF the ControlHoursUnitsPresent = True THEN RETURN the ControlHoursUnits and the HoursUnitsAlreadyLogged

        'Check for Guid blank
        Try
            ' On the SQL provider the id is left as given apart from the empty case. On any other
            ' provider a non-empty id is parsed and rewritten. Later provider checks read
            ' HttpContext.Current.Session instead of the session argument, so a current HTTP
            ' request context is required.
            If session("gs_DataProvider").ToString().Trim().ToUpper = "SQL" Then
                If strTEELID = "" Then
                    ' On the SQL provider an empty id becomes a fixed GUID text. The later
                    ' non-empty tests then pass, so every logged-total query on this path carries
                    ' an exclusion clause that compares against that text.
                    strTEELID = "00000000-0000-0000-0000-000000000000"
                End If
            ElseIf strTEELID.Trim <> "" Then
                ' Guid.Parse accepts braced, hyphenated or plain-digit forms, and ToString("D")
                ' rewrites the value as hyphenated digits without braces, which is the shape the
                ' later {guid {...}} literals wrap. Malformed text raises FormatException, which
                ' the Catch rethrows. An empty id on this provider stays empty, so no exclusion
                ' clause is added later.
                strTEELID = Guid.Parse(strTEELID.Trim).ToString("D")
            End If

            Dim tblDT As DataTable
            Dim cmd As OleDbCommand = Nothing
            ' An empty pDate means today. Today.ToString gives culture-formatted text with a
            ' midnight time part, and the CDate calls below parse it back under the same culture.
            If pDate = "" Then
                pDate = Today.ToString
            End If

            Dim strEndDate As String
            Dim strAGSTID As String
            Dim strXGID As String
            Dim strEGID As String
            ' Aggregate results are copied into these strings through implicit conversion and
            ' parsed again with CDbl and CDate, so both conversions depend on the server's current
            ' culture.
            Dim strHoursUnits As String
            Dim strStartDate As String
            Dim strSQL As String
            ' Holds the text returned by each logged-total scalar query before it is converted to
            ' a number.
            Dim strELTE As String


            ' Tier one covers cap rows tied to this exact employee and item id. WHERE keeps only
            ' rows whose StartDate/EndDate window contains pDate, treating a NULL bound as open.
            ' HAVING drops the single aggregate row when nothing matches or when the Units total
            ' is zero or negative. Example: two active rows with Units 10 and 5 give Hours 15,
            ' with mStartDate the earlier start and mEndDate the later end of the two.
            strSQL = "SELECT SUM(Units) as Hours, Min(StartDate) as mStartDate, Max(EndDate) as mEndDate FROM EmployeeProjectData "
            strSQL &= "WHERE ((IsExpense=" & IsExpense & ") AND (ProjectID='" & strProjectID.Trim.Replace("'", "''") & "') "
            ' SQL receives dates as quoted text, and any other provider receives #...# literals.
            ' The same two-way split is repeated for every date and GUID below, so a change to one
            ' literal form has to be made in each copy.
            If UCase(HttpContext.Current.Session("gs_DataProvider")) = "SQL" Then
                strSQL &= "AND (StartDate <= '" & MakeUSDATE(CDate(pDate), False) & "' OR StartDate IS NULL) "
                strSQL &= "AND (EndDate >= '" & MakeUSDATE(CDate(pDate), False) & "' OR EndDate IS NULL) "
            Else
                strSQL &= "AND (StartDate <= #" & MakeUSDATE(CDate(pDate), False) & "# OR StartDate IS NULL) "
                strSQL &= "AND (EndDate >= #" & MakeUSDATE(CDate(pDate), False) & "# OR EndDate IS NULL) "
            End If
            ' Every caller-supplied id is trimmed and has its single quotes doubled before it is
            ' placed inside quotes, so an apostrophe in an id cannot end the literal.
            strSQL &= "AND (EmployeeID='" & strEmpVendID.Trim.Replace("'", "''") & "') AND (ID='" & strID.Trim.Replace("'", "''") & "')) "
            strSQL &= "HAVING (Sum(Units) > 0);"

            ' When the call returns Nothing or no rows, this tier is skipped and control falls
            ' through to the group tiers below.
            tblDT = gf_GetDataTable(CType(session("cnGlobal"), OleDb.OleDbConnection), strSQL, 0, 0, 0, True)
            If Not tblDT Is Nothing Then
                If tblDT.Rows.Count > 0 Then
                    ' A NULL total is read as zero, which fails the positive test further down and
                    ' moves the search to the next tier.
                    If Not IsDBNull(tblDT.Rows(0)("Hours")) Then
                        strHoursUnits = tblDT.Rows(0)("Hours")
                    Else
                        strHoursUnits = "0"
                    End If
                    ' MIN and MAX skip NULLs, so these defaults apply only when every matched row
                    ' has an open bound; a single dated row sets the limit for the whole span. The
                    ' fixed early and late defaults keep the logged-total window open on that
                    ' side. Both read 01/01, so CDate parses them the same way whether the culture
                    ' puts the day or the month first.
                    If Not IsDBNull(tblDT.Rows(0)("mStartDate")) Then
                        strStartDate = tblDT.Rows(0)("mStartDate")
                    Else
                        strStartDate = "01/01/1970"
                    End If
                    If Not IsDBNull(tblDT.Rows(0)("mEndDate")) Then
                        strEndDate = tblDT.Rows(0)("mEndDate")
                    Else
                        strEndDate = "01/01/2090"
                    End If
                    ' A positive total makes this the governing cap. The outputs are set here, and
                    ' only the logged total remains to be computed before returning.
                    If CDbl(strHoursUnits) > 0 Then
                        ControlHoursUnitsPresent = True
                        ControlHoursUnits = CDbl(strHoursUnits)
                        'NOW GET THE VALUE ALREADY LOGGED
                        If IsExpense = 0 Then
                            ' The logged time is read over the cap's full date span, not just
                            ' pDate. It is restricted to this project, employee and activity, so
                            ' it counts exactly the bookings the direct cap covers.
                            strSQL = "SELECT SUM(TimeEntry.aHours) FROM TimeEntry "
                            strSQL &= "WHERE ((ProjectID='" & strProjectID.Trim.Replace("'", "''") & "') AND (EmployeeID='" & strEmpVendID.Trim.Replace("'", "''") & "') "
                            If UCase(HttpContext.Current.Session("gs_DataProvider")) = "SQL" Then
                                ' The window bounds come from mStartDate and mEndDate and are both
                                ' inclusive, so an entry dated on either end of the cap span
                                ' counts.
                                strSQL &= "AND (TEDate >= '" & MakeUSDATE(CDate(strStartDate), False) & "') "
                                strSQL &= "AND (TEDate <= '" & MakeUSDATE(CDate(strEndDate), False) & "') "
                            Else
                                strSQL &= "AND (TEDate >= #" & MakeUSDATE(CDate(strStartDate), False) & "#) "
                                strSQL &= "AND (TEDate <= #" & MakeUSDATE(CDate(strEndDate), False) & "#) "
                            End If
                            strSQL &= "AND ActivityID='" & strID.Trim.Replace("'", "''") & "' "
                            ' Leaving out strTEELID means the total covers every other entry. An
                            ' empty id on a non-SQL provider adds no exclusion here.
                            If strTEELID <> "" Then
                                If UCase(HttpContext.Current.Session("gs_DataProvider")) = "SQL" Then
                                    ' SQL compares TEID with the id text wrapped in braces. The
                                    ' other provider gets a {guid {...}} literal built from the
                                    ' normalized hyphenated text.
                                    strSQL &= "AND TEID <> '{" & strTEELID.Trim.Replace("'", "''") & "}' "
                                Else
                                    strSQL &= "AND TEID <> {guid {" & strTEELID.Trim & "}} "
                                End If
                            End If
                            ' This closes the parenthesis opened right after WHERE.
                            strSQL &= ");"
                        ElseIf IsExpense = -1 Then
                            ' The expense path matches ExpenseLog.ExpID instead of an activity
                            ' column and sums ELUnits instead of hours.
                            strSQL = "SELECT SUM(ExpenseLog.ELUnits) FROM ExpenseLog "
                            strSQL &= "WHERE (ProjectID='" & strProjectID.Trim.Replace("'", "''") & "' "
                            If UCase(HttpContext.Current.Session("gs_DataProvider")) = "SQL" Then
                                strSQL &= "AND (ELDate >= '" & MakeUSDATE(CDate(strStartDate), False) & "') "
                                strSQL &= "AND (ELDate <= '" & MakeUSDATE(CDate(strEndDate), False) & "') "
                            Else
                                strSQL &= "AND (ELDate >= #" & MakeUSDATE(CDate(strStartDate), False) & "#) "
                                strSQL &= "AND (ELDate <= #" & MakeUSDATE(CDate(strEndDate), False) & "#) "
                            End If
                            ' The two branches build the same employee and expense filters and
                            ' differ only in how the ELID exclusion literal is written.
                            If UCase(HttpContext.Current.Session("gs_DataProvider")) = "SQL" Then
                                strSQL &= "AND EmployeeID='" & strEmpVendID.Trim.Replace("'", "''") & "' AND ExpID='" & strID.Trim.Replace("'", "''") & "' "
                                If strTEELID <> "" Then
                                    strSQL &= "AND ELID <> '{" & strTEELID.Trim.Replace("'", "''") & "}' "
                                End If
                                strSQL &= ");"
                            Else
                                strSQL &= "AND EmployeeID='" & strEmpVendID.Trim.Replace("'", "''") & "' AND ExpID='" & strID.Trim.Replace("'", "''") & "' "
                                If strTEELID <> "" Then
                                    strSQL &= "AND ELID <> {guid {" & strTEELID.Trim & "}}"
                                End If
                                strSQL &= ");"
                            End If
                        End If
                        ' An empty scalar result counts as nothing logged. Any other text goes
                        ' through CDbl and must be numeric, or the conversion throws.
                        strELTE = gf_ExecuteQueryScalar(strSQL, CType(session("cnGlobal"), OleDb.OleDbConnection))
                        If strELTE <> "" Then
                            HoursUnitsAlreadyLogged = CDbl(strELTE)
                        Else
                            HoursUnitsAlreadyLogged = 0
                        End If
                        ' The first tier that yields a positive cap ends the search, so a direct
                        ' cap always hides any group cap that also covers this item.
                        Exit Sub
                    End If
                End If
            End If

            '=============START HERE GROUP PROCESSING=========================
            '---------------ACTIVITY GROUP PER ITEM BASIS-------------------------
            If IsExpense = 0 Then
                ' Tier two: EmployeeProjectData.ID holds an activity group id here, and the join
                ' keeps only groups whose detail lists strID. A cap row is counted once for each
                ' detail row that joins to it. MAX(ID) reduces several matching groups to one id
                ' for the logged query, while Hours still sums all of them. For example, caps of
                ' 20 and 30 on two groups containing the activity give Hours 50, but logged hours
                ' come only from the group with the larger id.
                strSQL = "SELECT SUM(EmployeeProjectData.Units) as Hours, Min(EmployeeProjectData.StartDate) as mStartDate, "
                strSQL &= "Max(EmployeeProjectData.EndDate) as mEndDate, MAX(EmployeeProjectData.ID) AS AGXGID FROM EmployeeProjectData "
                strSQL &= "INNER JOIN ActivityGroupDetail ON EmployeeProjectData.ID = ActivityGroupDetail.AGID "
                strSQL &= "WHERE ((EmployeeProjectData.IsExpense= 0) AND (EmployeeProjectData.ProjectID='" & strProjectID.Trim.Replace("'", "''") & "') "
                strSQL &= "AND (EmployeeProjectData.EmployeeID='" & strEmpVendID.Trim.Replace("'", "''") & "') "
                If UCase(HttpContext.Current.Session("gs_DataProvider")) = "SQL" Then
                    strSQL &= "AND (EmployeeProjectData.StartDate <= '" & MakeUSDATE(CDate(pDate), False) & "' OR EmployeeProjectData.StartDate IS NULL) "
                    strSQL &= "AND (EmployeeProjectData.EndDate >= '" & MakeUSDATE(CDate(pDate), False) & "' OR EmployeeProjectData.EndDate IS NULL) "
                Else
                    strSQL &= "AND (EmployeeProjectData.StartDate <= #" & MakeUSDATE(CDate(pDate), False) & "# OR EmployeeProjectData.StartDate IS NULL) "
                    strSQL &= "AND (EmployeeProjectData.EndDate >= #" & MakeUSDATE(CDate(pDate), False) & "# OR EmployeeProjectData.EndDate IS NULL) "
                End If
                ' IsEmployeeGroup = 0 keeps caps set for a single employee. A non-zero IsItemGroup
                ' marks ID as a group id, which is why strID is matched through
                ' ActivityGroupDetail.ActivityID instead of being compared with ID.
                strSQL &= "AND (EmployeeProjectData.IsEmployeeGroup = 0) AND (EmployeeProjectData.IsItemGroup <> 0) AND (ActivityGroupDetail.ActivityID = '" & strID.Trim.Replace("'", "''") & "')) "
                strSQL &= "HAVING (Sum(Units) > 0);"
            Else
                ' The expense form mirrors the activity-group query using ExpenseGroupDetail: it
                ' joins XGID to the cap row's ID and matches ExpID against strID.
                strSQL = "SELECT Sum(EmployeeProjectData.Units) as Hours, Min(EmployeeProjectData.StartDate) as mStartDate, "
                strSQL &= "Max(EmployeeProjectData.EndDate) as mEndDate, MAX(EmployeeProjectData.ID) AS AGXGID FROM EmployeeProjectData "
                strSQL &= "INNER JOIN ExpenseGroupDetail ON EmployeeProjectData.ID = ExpenseGroupDetail.XGID "
                strSQL &= "WHERE ((EmployeeProjectData.IsExpense= -1) AND (EmployeeProjectData.ProjectID='" & strProjectID.Trim.Replace("'", "''") & "') "
                strSQL &= "AND (EmployeeID='" & strEmpVendID.Trim.Replace("'", "''") & "') "
                If UCase(HttpContext.Current.Session("gs_DataProvider")) = "SQL" Then
                    strSQL &= "AND (EmployeeProjectData.StartDate <= '" & MakeUSDATE(CDate(pDate), False) & "' OR EmployeeProjectData.StartDate IS NULL) "
                    strSQL &= "AND (EmployeeProjectData.EndDate >= '" & MakeUSDATE(CDate(pDate), False) & "' OR EmployeeProjectData.EndDate IS NULL) "
                Else
                    strSQL &= "AND (EmployeeProjectData.StartDate <= #" & MakeUSDATE(CDate(pDate), False) & "# OR EmployeeProjectData.StartDate IS NULL) "
                    strSQL &= "AND (EmployeeProjectData.EndDate >= #" & MakeUSDATE(CDate(pDate), False) & "# OR EmployeeProjectData.EndDate IS NULL) "
                End If
                strSQL &= "AND (EmployeeProjectData.IsEmployeeGroup = 0) AND (EmployeeProjectData.IsItemGroup <> 0) AND (ExpenseGroupDetail.ExpID = '" & strID.Trim.Replace("'", "''") & "')) "
                strSQL &= "HAVING (Sum(Units) > 0);"
            End If
            'DO THE COMMAND
            tblDT = Nothing
            ' This tier uses the same read and NULL handling as tier one; only the query text
            ' differs.
            tblDT = gf_GetDataTable(CType(session("cnGlobal"), OleDb.OleDbConnection), strSQL, 0, 0, 0, True)
            If Not tblDT Is Nothing Then
                If tblDT.Rows.Count > 0 Then
                    If Not IsDBNull(tblDT.Rows(0)("Hours")) Then
                        strHoursUnits = tblDT.Rows(0)("Hours")
                    Else
                        strHoursUnits = "0"
                    End If
                    If Not IsDBNull(tblDT.Rows(0)("mStartDate")) Then
                        strStartDate = tblDT.Rows(0)("mStartDate")
                    Else
                        strStartDate = "01/01/1970"
                    End If
                    If Not IsDBNull(tblDT.Rows(0)("mEndDate")) Then
                        strEndDate = tblDT.Rows(0)("mEndDate")
                    Else
                        strEndDate = "01/01/2090"
                    End If
                    ' As in tier one, only a positive total makes this group cap govern.
                    If CDbl(strHoursUnits) > 0 Then
                        ControlHoursUnitsPresent = True
                        ControlHoursUnits = CDbl(strHoursUnits)
                        'NOW GET THE VALUE ALREADY LOGGED
                        If IsExpense = 0 Then
                            ' The logged hours cover every activity in the chosen group, not just
                            ' strID, for this employee and project. All of the group's activities
                            ' therefore draw from one shared cap.
                            strAGSTID = tblDT.Rows(0)("AGXGID") & ""
                            strSQL = "SELECT Sum(TimeEntry.aHours) AS SumHours "
                            strSQL &= "FROM TimeEntry INNER JOIN ActivityGroupDetail ON TimeEntry.ActivityID = ActivityGroupDetail.ActivityID "
                            ' The join on ActivityID finds every time entry whose activity belongs
                            ' to the chosen group. An activity listed more than once in that group
                            ' counts its entries once per listing.
                            strSQL &= "WHERE (ActivityGroupDetail.AGID='" & strAGSTID & "') "
                            If UCase(HttpContext.Current.Session("gs_DataProvider")) = "SQL" Then
                                strSQL &= "AND (TimeEntry.TEDate >= '" & MakeUSDATE(CDate(strStartDate), False) & "') "
                                strSQL &= "AND (TimeEntry.TEDate <= '" & MakeUSDATE(CDate(strEndDate), False) & "') "
                            Else
                                strSQL &= "AND (TimeEntry.TEDate >= #" & MakeUSDATE(CDate(strStartDate), False) & "#) "
                                strSQL &= "AND (TimeEntry.TEDate <= #" & MakeUSDATE(CDate(strEndDate), False) & "#) "
                            End If
                            If strTEELID <> "" Then
                                If UCase(HttpContext.Current.Session("gs_DataProvider")) = "SQL" Then
                                    strSQL &= "AND (TimeEntry.TEID <> '{" & strTEELID.Trim.Replace("'", "''") & "}') "
                                Else
                                    strSQL &= "AND (TimeEntry.TEID <> {guid {" & strTEELID.Trim & "}}) "
                                End If
                            End If
                            ' Employee and project are fixed here, but the activity is not, so
                            ' hours on any activity in the group count.
                            strSQL &= "AND (TimeEntry.ProjectID='" & strProjectID.Trim.Replace("'", "''") & "') AND (TimeEntry.EmployeeID='" & strEmpVendID.Trim.Replace("'", "''") & "');"
                        ElseIf IsExpense = -1 Then
                            ' For expenses the total spans every expense item in the chosen group
                            ' XGID for this employee and project.
                            strXGID = tblDT.Rows(0)("AGXGID") & ""
                            strSQL = "SELECT Sum(ExpenseLog.ELUnits) AS SumUnits "
                            strSQL &= "FROM ExpenseLog INNER JOIN ExpenseGroupDetail ON ExpenseLog.ExpID = ExpenseGroupDetail.ExpID "
                            strSQL &= "WHERE ((ExpenseGroupDetail.XGID='" & strXGID & "') "
                            If UCase(HttpContext.Current.Session("gs_DataProvider")) = "SQL" Then
                                strSQL &= "AND (ExpenseLog.ELDate >= '" & MakeUSDATE(CDate(strStartDate), False) & "') "
                                strSQL &= "AND (ExpenseLog.ELDate <= '" & MakeUSDATE(CDate(strEndDate), False) & "') "
                            Else
                                strSQL &= "AND (ExpenseLog.ELDate >= #" & MakeUSDATE(CDate(strStartDate), False) & "#) "
                                strSQL &= "AND (ExpenseLog.ELDate <= #" & MakeUSDATE(CDate(strEndDate), False) & "#) "
                            End If
                            If strTEELID <> "" Then
                                If UCase(HttpContext.Current.Session("gs_DataProvider")) = "SQL" Then
                                    strSQL &= "AND (ExpenseLog.ELID <> '{" & strTEELID.Trim.Replace("'", "''") & "}') "
                                Else
                                    strSQL &= "AND (ExpenseLog.ELID <> {guid {" & strTEELID.Trim & "}}) "
                                End If
                            End If
                            strSQL &= "AND (ExpenseLog.ProjectID='" & strProjectID.Trim.Replace("'", "''") & "') AND (ExpenseLog.EmployeeID='" & strEmpVendID.Trim.Replace("'", "''") & "'));"
                        End If
                        strELTE = gf_ExecuteQueryScalar(strSQL, CType(session("cnGlobal"), OleDb.OleDbConnection))
                        If strELTE <> "" Then
                            HoursUnitsAlreadyLogged = CDbl(strELTE)
                        Else
                            HoursUnitsAlreadyLogged = 0
                        End If
                        ' Returning here means tiers three and four are never consulted once an
                        ' activity or expense group cap applies.
                        Exit Sub
                    End If
                End If
            End If
            '-------------EMPLOYEE GROUP PER ITEM CODE BASIS----------------------------------
            If IsExpense = 0 Then
                ' Tier three: EmployeeProjectData.EmployeeID holds an employee group id here, and
                ' ID is the single item strID (IsEmployeeGroup non-zero, IsItemGroup = 0). The
                ' join through EmployeeGroupDetail finds groups that list strEmpVendID as a
                ' member. MAX(EmployeeID) then settles on one of them for the logged query, while
                ' Hours sums the caps of all of them.
                strSQL = "SELECT SUM(EmployeeProjectData.Units) as Hours, Min(EmployeeProjectData.StartDate) as mStartDate, "
                strSQL &= "Max(EmployeeProjectData.EndDate) as mEndDate, MAX(EmployeeProjectData.EmployeeID) as EGID FROM EmployeeProjectData "
                strSQL &= "INNER JOIN EmployeeGroupDetail ON EmployeeProjectData.EmployeeID = EmployeeGroupDetail.EGID "
                strSQL &= "WHERE ((EmployeeProjectData.IsExpense= 0) AND (EmployeeProjectData.ProjectID='" & strProjectID.Trim.Replace("'", "''") & "') "
                ' Membership is tested on EmployeeGroupDetail.EmployeeID, while the cap row itself
                ' carries the group id in its own EmployeeID column.
                strSQL &= "AND (EmployeeGroupDetail.EmployeeID='" & strEmpVendID.Trim.Replace("'", "''") & "') "
                If UCase(HttpContext.Current.Session("gs_DataProvider")) = "SQL" Then
                    strSQL &= "AND (EmployeeProjectData.StartDate <= '" & MakeUSDATE(CDate(pDate), False) & "' OR EmployeeProjectData.StartDate IS NULL) "
                    strSQL &= "AND (EmployeeProjectData.EndDate >= '" & MakeUSDATE(CDate(pDate), False) & "' OR EmployeeProjectData.EndDate IS NULL) "
                Else
                    strSQL &= "AND (EmployeeProjectData.StartDate <= #" & MakeUSDATE(CDate(pDate), False) & "# OR EmployeeProjectData.StartDate IS NULL) "
                    strSQL &= "AND (EmployeeProjectData.EndDate >= #" & MakeUSDATE(CDate(pDate), False) & "# OR EmployeeProjectData.EndDate IS NULL) "
                End If
                ' Unlike tiers two and four, the item is compared directly with
                ' EmployeeProjectData.ID, because the item side is not a group in this tier.
                strSQL &= "AND (EmployeeProjectData.IsEmployeeGroup <> 0) AND (EmployeeProjectData.IsItemGroup = 0) AND (EmployeeProjectData.ID = '" & strID.Trim.Replace("'", "''") & "')) "
                strSQL &= "HAVING (Sum(Units) > 0);"
            Else
                strSQL = "SELECT Sum(EmployeeProjectData.Units) as Hours, Min(EmployeeProjectData.StartDate) as mStartDate, "
                strSQL &= "Max(EmployeeProjectData.EndDate) as mEndDate, MAX(EmployeeProjectData.EmployeeID) as EGID FROM EmployeeProjectData "
                strSQL &= "INNER JOIN EmployeeGroupDetail ON EmployeeProjectData.EmployeeID = EmployeeGroupDetail.EGID "
                strSQL &= "WHERE ((EmployeeProjectData.IsExpense= -1) AND (EmployeeProjectData.ProjectID='" & strProjectID.Trim.Replace("'", "''") & "') "
                strSQL &= "AND (EmployeeGroupDetail.EmployeeID='" & strEmpVendID.Trim.Replace("'", "''") & "') "
                If UCase(HttpContext.Current.Session("gs_DataProvider")) = "SQL" Then
                    strSQL &= "AND (EmployeeProjectData.StartDate <= '" & MakeUSDATE(CDate(pDate), False) & "' OR EmployeeProjectData.StartDate IS NULL) "
                    strSQL &= "AND (EmployeeProjectData.EndDate >= '" & MakeUSDATE(CDate(pDate), False) & "' OR EmployeeProjectData.EndDate IS NULL) "
                Else
                    strSQL &= "AND (EmployeeProjectData.StartDate <= #" & MakeUSDATE(CDate(pDate), False) & "# OR EmployeeProjectData.StartDate IS NULL) "
                    strSQL &= "AND (EmployeeProjectData.EndDate >= #" & MakeUSDATE(CDate(pDate), False) & "# OR EmployeeProjectData.EndDate IS NULL) "
                End If
                strSQL &= "AND (EmployeeProjectData.IsEmployeeGroup <> 0) AND (EmployeeProjectData.IsItemGroup = 0) AND (EmployeeProjectData.ID = '" & strID.Trim.Replace("'", "''") & "')) "
                strSQL &= "HAVING (Sum(Units) > 0);"
            End If
            'DO THE COMMAND
            tblDT = Nothing
            ' This tier uses the same read, NULL defaults and positive test as the earlier tiers.
            tblDT = gf_GetDataTable(CType(session("cnGlobal"), OleDb.OleDbConnection), strSQL, 0, 0, 0, True)
            If Not tblDT Is Nothing Then
                If tblDT.Rows.Count > 0 Then
                    If Not IsDBNull(tblDT.Rows(0)("Hours")) Then
                        strHoursUnits = tblDT.Rows(0)("Hours")
                    Else
                        strHoursUnits = "0"
                    End If
                    If Not IsDBNull(tblDT.Rows(0)("mStartDate")) Then
                        strStartDate = tblDT.Rows(0)("mStartDate")
                    Else
                        strStartDate = "01/01/1970"
                    End If
                    If Not IsDBNull(tblDT.Rows(0)("mEndDate")) Then
                        strEndDate = tblDT.Rows(0)("mEndDate")
                    Else
                        strEndDate = "01/01/2090"
                    End If
                    If CDbl(strHoursUnits) > 0 Then
                        ControlHoursUnitsPresent = True
                        ControlHoursUnits = CDbl(strHoursUnits)
                        'NOW GET THE VALUE ALREADY LOGGED
                        If IsExpense = 0 Then
                            ' The logged total covers every member of the group, so one employee's
                            ' remaining allowance shrinks as colleagues in the same group book to
                            ' this activity and project.
                            strEGID = tblDT.Rows(0)("EGID") & ""
                            strSQL = "SELECT Sum(TimeEntry.aHours) AS SumHours "
                            ' Joining on EmployeeID collects entries from every employee listed in
                            ' the chosen group. An employee listed twice in the group counts their
                            ' entries twice.
                            strSQL &= "FROM TimeEntry INNER JOIN EmployeeGroupDetail ON TimeEntry.EmployeeID = EmployeeGroupDetail.EmployeeID "
                            strSQL &= "WHERE (EmployeeGroupDetail.EGID='" & strEGID & "') "
                            If UCase(HttpContext.Current.Session("gs_DataProvider")) = "SQL" Then
                                strSQL &= "AND (TimeEntry.TEDate >= '" & MakeUSDATE(CDate(strStartDate), False) & "') "
                                strSQL &= "AND (TimeEntry.TEDate <= '" & MakeUSDATE(CDate(strEndDate), False) & "') "
                            Else
                                strSQL &= "AND (TimeEntry.TEDate >= #" & MakeUSDATE(CDate(strStartDate), False) & "#) "
                                strSQL &= "AND (TimeEntry.TEDate <= #" & MakeUSDATE(CDate(strEndDate), False) & "#) "
                            End If
                            If strTEELID <> "" Then
                                If UCase(HttpContext.Current.Session("gs_DataProvider")) = "SQL" Then
                                    strSQL &= "AND (TimeEntry.TEID <> '{" & strTEELID.Trim.Replace("'", "''") & "}') "
                                Else
                                    strSQL &= "AND (TimeEntry.TEID <> {guid {" & strTEELID.Trim & "}}) "
                                End If
                            End If
                            ' The activity filter is strID itself, since this tier's cap is for
                            ' one item.
                            strSQL &= "AND (TimeEntry.ProjectID='" & strProjectID.Trim.Replace("'", "''") & "') AND (TimeEntry.ActivityID='" & strID.Trim.Replace("'", "''") & "');"
                        ElseIf IsExpense = -1 Then 'NEED TO SUM THE EXPENSE UNITSS ALREADY PROCESSED
                            ' The expense form has the same shape: it sums ELUnits from every
                            ' member of the group for this expense item and project.
                            strEGID = tblDT.Rows(0)("EGID") & ""
                            strSQL = "SELECT Sum(ExpenseLog.ELUnits) AS SumUnits "
                            strSQL &= "FROM ExpenseLog INNER JOIN EmployeeGroupDetail ON ExpenseLog.EmployeeID = EmployeeGroupDetail.EmployeeID "
                            strSQL &= "WHERE ((EmployeeGroupDetail.EGID='" & strEGID & "') "
                            If UCase(HttpContext.Current.Session("gs_DataProvider")) = "SQL" Then
                                strSQL &= "AND (ExpenseLog.ELDate >= '" & MakeUSDATE(CDate(strStartDate), False) & "') "
                                strSQL &= "AND (ExpenseLog.ELDate <= '" & MakeUSDATE(CDate(strEndDate), False) & "') "
                            Else
                                strSQL &= "AND (ExpenseLog.ELDate >= #" & MakeUSDATE(CDate(strStartDate), False) & "#) "
                                strSQL &= "AND (ExpenseLog.ELDate <= #" & MakeUSDATE(CDate(strEndDate), False) & "#) "
                            End If
                            If strTEELID <> "" Then
                                If UCase(HttpContext.Current.Session("gs_DataProvider")) = "SQL" Then
                                    strSQL &= "AND (ExpenseLog.ELID <> '{" & strTEELID.Trim.Replace("'", "''") & "}') "
                                Else
                                    strSQL &= "AND (ExpenseLog.ELID <> {guid {" & strTEELID.Trim & "}}) "
                                End If
                            End If
                            strSQL &= "AND (ExpenseLog.ProjectID='" & strProjectID.Trim.Replace("'", "''") & "') AND (ExpenseLog.ExpID ='" & strID.Trim.Replace("'", "''") & "'));"
                        End If
                        strELTE = gf_ExecuteQueryScalar(strSQL, CType(session("cnGlobal"), OleDb.OleDbConnection))
                        If strELTE <> "" Then
                            HoursUnitsAlreadyLogged = CDbl(strELTE)
                        Else
                            HoursUnitsAlreadyLogged = 0
                        End If
                        ' An employee-group cap on a single item ends the search before the
                        ' combined tier is tried.
                        Exit Sub
                    End If
                End If
            End If

            '------------EMPLOYEE GROUP PER EMPLOYEE GROUP BASES AND ACTIVITY GROUP PER ITEM BASIS
            If IsExpense = 0 Then
                ' Tier four covers a cap row keyed by both an employee group and an item group.
                ' The query joins EmployeeGroupDetail for membership and ActivityGroupDetail or
                ' ExpenseGroupDetail for the item. The first join is nested in parentheses, the
                ' form Access-style providers need when a query has more than one join.
                strSQL = "SELECT SUM(EmployeeProjectData.Units) as Hours, Min(EmployeeProjectData.StartDate) as mStartDate, "
                strSQL &= "Max(EmployeeProjectData.EndDate) as mEndDate, MAX(EmployeeProjectData.EmployeeID) as EGID, MAX(EmployeeProjectData.ID) AS AGXGID FROM (EmployeeProjectData "
                strSQL &= "INNER JOIN EmployeeGroupDetail ON EmployeeProjectData.EmployeeID = EmployeeGroupDetail.EGID) "
                strSQL &= "INNER JOIN ActivityGroupDetail ON EmployeeProjectData.ID = ActivityGroupDetail.AGID "
                strSQL &= "WHERE ((EmployeeProjectData.IsExpense= 0) AND (EmployeeProjectData.ProjectID='" & strProjectID.Trim.Replace("'", "''") & "') "
                strSQL &= "AND (EmployeeGroupDetail.EmployeeID='" & strEmpVendID.Trim.Replace("'", "''") & "') "
                If UCase(HttpContext.Current.Session("gs_DataProvider")) = "SQL" Then
                    strSQL &= "AND (EmployeeProjectData.StartDate <= '" & MakeUSDATE(CDate(pDate), False) & "' OR EmployeeProjectData.StartDate IS NULL) "
                    strSQL &= "AND (EmployeeProjectData.EndDate >= '" & MakeUSDATE(CDate(pDate), False) & "' OR EmployeeProjectData.EndDate IS NULL) "
                Else
                    strSQL &= "AND (EmployeeProjectData.StartDate <= #" & MakeUSDATE(CDate(pDate), False) & "# OR EmployeeProjectData.StartDate IS NULL) "
                    strSQL &= "AND (EmployeeProjectData.EndDate >= #" & MakeUSDATE(CDate(pDate), False) & "# OR EmployeeProjectData.EndDate IS NULL) "
                End If
                ' Both flags non-zero means EmployeeID holds an employee group and ID holds an
                ' activity group. Membership and group content are both checked through the joins,
                ' so strID never meets ID directly.
                strSQL &= "AND (EmployeeProjectData.IsEmployeeGroup <> 0) AND (EmployeeProjectData.IsItemGroup <> 0) AND (ActivityGroupDetail.ActivityID = '" & strID.Trim.Replace("'", "''") & "')) "
                strSQL &= "HAVING (Sum(Units) > 0);"
            Else
                strSQL = "SELECT SUM(EmployeeProjectData.Units) as Hours, Min(EmployeeProjectData.StartDate) as mStartDate, "
                strSQL &= "Max(EmployeeProjectData.EndDate) as mEndDate, MAX(EmployeeProjectData.EmployeeID) as EGID, MAX(EmployeeProjectData.ID) AS AGXGID FROM (EmployeeProjectData "
                strSQL &= "INNER JOIN EmployeeGroupDetail ON EmployeeProjectData.EmployeeID = EmployeeGroupDetail.EGID) "
                strSQL &= "INNER JOIN ExpenseGroupDetail ON EmployeeProjectData.ID = ExpenseGroupDetail.XGID "
                strSQL &= "WHERE ((EmployeeProjectData.IsExpense= -1) AND (EmployeeProjectData.ProjectID='" & strProjectID.Trim.Replace("'", "''") & "') "
                strSQL &= "AND (EmployeeGroupDetail.EmployeeID='" & strEmpVendID.Trim.Replace("'", "''") & "') "
                If UCase(HttpContext.Current.Session("gs_DataProvider")) = "SQL" Then
                    strSQL &= "AND (EmployeeProjectData.StartDate <= '" & MakeUSDATE(CDate(pDate), False) & "' OR EmployeeProjectData.StartDate IS NULL) "
                    strSQL &= "AND (EmployeeProjectData.EndDate >= '" & MakeUSDATE(CDate(pDate), False) & "' OR EmployeeProjectData.EndDate IS NULL) "
                Else
                    strSQL &= "AND (EmployeeProjectData.StartDate <= #" & MakeUSDATE(CDate(pDate), False) & "# OR EmployeeProjectData.StartDate IS NULL) "
                    strSQL &= "AND (EmployeeProjectData.EndDate >= #" & MakeUSDATE(CDate(pDate), False) & "# OR EmployeeProjectData.EndDate IS NULL) "
                End If
                ' The expense form requires both flags to equal -1, whereas the time form above
                ' accepts any non-zero value. An expense cap row stored with some other non-zero
                ' flag value is therefore not found in this tier.
                strSQL &= "AND (EmployeeProjectData.IsEmployeeGroup = -1) AND (EmployeeProjectData.IsItemGroup = -1) AND (ExpenseGroupDetail.ExpID = '" & strID.Trim.Replace("'", "''") & "')) "
                strSQL &= "HAVING (Sum(Units) > 0);"
            End If
            'DO THE COMMAND
            tblDT = Nothing
            tblDT = gf_GetDataTable(CType(session("cnGlobal"), OleDb.OleDbConnection), strSQL, 0, 0, 0, True)
            If Not tblDT Is Nothing Then
                If tblDT.Rows.Count > 0 Then
                    If Not IsDBNull(tblDT.Rows(0)("Hours")) Then
                        strHoursUnits = tblDT.Rows(0)("Hours")
                    Else
                        strHoursUnits = "0"
                    End If
                    If Not IsDBNull(tblDT.Rows(0)("mStartDate")) Then
                        strStartDate = tblDT.Rows(0)("mStartDate")
                    Else
                        strStartDate = "01/01/1970"
                    End If
                    If Not IsDBNull(tblDT.Rows(0)("mEndDate")) Then
                        strEndDate = tblDT.Rows(0)("mEndDate")
                    Else
                        strEndDate = "01/01/2090"
                    End If
                    ' A positive combined cap sets the outputs as in the other tiers.
                    If CDbl(strHoursUnits) > 0 Then
                        ControlHoursUnitsPresent = True
                        ControlHoursUnits = CDbl(strHoursUnits)
                        'NOW GET THE VALUE ALREADY LOGGED
                        If IsExpense = 0 Then
                            ' Both group ids come from the same aggregate row, each the MAX of its
                            ' own column. The logged total counts entries from any group member on
                            ' any activity in the group. A time entry is counted once per matching
                            ' pair of detail rows, so a duplicated member or activity listing adds
                            ' that entry's hours more than once.
                            strEGID = tblDT.Rows(0)("EGID") & ""
                            strAGSTID = tblDT.Rows(0)("AGXGID") & ""
                            strSQL = "SELECT Sum(TimeEntry.aHours) AS SumHours "
                            strSQL &= "FROM (TimeEntry INNER JOIN EmployeeGroupDetail ON TimeEntry.EmployeeID = EmployeeGroupDetail.EmployeeID) "
                            strSQL &= "INNER JOIN ActivityGroupDetail ON TimeEntry.ActivityID = ActivityGroupDetail.ActivityID "
                            strSQL &= "WHERE (EmployeeGroupDetail.EGID='" & strEGID & "') "
                            strSQL &= "AND (ActivityGroupDetail.AGID='" & strAGSTID & "') "
                            If UCase(HttpContext.Current.Session("gs_DataProvider")) = "SQL" Then
                                strSQL &= "AND (TimeEntry.TEDate >= '" & MakeUSDATE(CDate(strStartDate), False) & "') "
                                strSQL &= "AND (TimeEntry.TEDate <= '" & MakeUSDATE(CDate(strEndDate), False) & "') "
                            Else
                                strSQL &= "AND (TimeEntry.TEDate >= #" & MakeUSDATE(CDate(strStartDate), False) & "#) "
                                strSQL &= "AND (TimeEntry.TEDate <= #" & MakeUSDATE(CDate(strEndDate), False) & "#) "
                            End If
                            If strTEELID <> "" Then
                                If UCase(HttpContext.Current.Session("gs_DataProvider")) = "SQL" Then
                                    strSQL &= "AND (TimeEntry.TEID <> '{" & strTEELID.Trim.Replace("'", "''") & "}') "
                                Else
                                    strSQL &= "AND (TimeEntry.TEID <> {guid {" & strTEELID.Trim & "}}) "
                                End If
                            End If
                            ' Only the project filter follows, because the employee and activity
                            ' limits come from the two group joins.
                            strSQL &= "AND (TimeEntry.ProjectID='" & strProjectID.Trim.Replace("'", "''") & "');"
                        ElseIf IsExpense = -1 Then
                            strEGID = tblDT.Rows(0)("EGID") & ""
                            strXGID = tblDT.Rows(0)("AGXGID") & ""
                            strSQL = "SELECT Sum(ExpenseLog.ELUnits) AS SumUnits "
                            strSQL &= "FROM (ExpenseLog INNER JOIN EmployeeGroupDetail ON ExpenseLog.EmployeeID = EmployeeGroupDetail.EmployeeID) "
                            strSQL &= "INNER JOIN ExpenseGroupDetail ON ExpenseLog.ExpID = ExpenseGroupDetail.ExpID "
                            strSQL &= "WHERE ((EmployeeGroupDetail.EGID='" & strEGID & "') "
                            ' The expense total needs both the employee group and the expense
                            ' group to match, then applies the same date window and exclusion.
                            strSQL &= "AND (ExpenseGroupDetail.XGID='" & strXGID & "') "
                            If UCase(HttpContext.Current.Session("gs_DataProvider")) = "SQL" Then
                                strSQL &= "AND (ExpenseLog.ELDate >= '" & MakeUSDATE(CDate(strStartDate), False) & "') "
                                strSQL &= "AND (ExpenseLog.ELDate <= '" & MakeUSDATE(CDate(strEndDate), False) & "') "
                            Else
                                strSQL &= "AND (ExpenseLog.ELDate >= #" & MakeUSDATE(CDate(strStartDate), False) & "#) "
                                strSQL &= "AND (ExpenseLog.ELDate <= #" & MakeUSDATE(CDate(strEndDate), False) & "#) "
                            End If
                            If strTEELID <> "" Then
                                If UCase(HttpContext.Current.Session("gs_DataProvider")) = "SQL" Then
                                    strSQL &= "AND (ExpenseLog.ELID <> '{" & strTEELID.Trim.Replace("'", "''") & "}') "
                                Else
                                    strSQL &= "AND (ExpenseLog.ELID <> {guid {" & strTEELID.Trim & "}}) "
                                End If
                            End If
                            strSQL &= "AND (ExpenseLog.ProjectID='" & strProjectID.Trim.Replace("'", "''") & "'));"
                        End If
                        strELTE = gf_ExecuteQueryScalar(strSQL, CType(session("cnGlobal"), OleDb.OleDbConnection))
                        If strELTE <> "" Then
                            HoursUnitsAlreadyLogged = CDbl(strELTE)
                        Else
                            HoursUnitsAlreadyLogged = 0
                        End If
                        Exit Sub
                    End If
                End If
            End If
            ' This is reached only when no tier produced a positive cap. ControlHoursUnits and
            ' HoursUnitsAlreadyLogged keep whatever values the caller passed in.
            ControlHoursUnitsPresent = False
        Catch ex As Exception
            ' Throw without an argument rethrows the original exception with its stack trace
            ' intact.
            Throw
        End Try
    End Sub


End Module
