' Rebuilds the simple weekly timesheet grid for the employee in txtEmpProj. It loads that week's
' TimeEntry rows and pivots them into one row per project, activity and description, each with
' seven day slots, filling f_dtNew as the grid's data source. Day headers, footers and summary
' labels are recomputed on every call. Outside copy mode, the sheet is topped up with recently
' used groups or blank rows up to the AUTOFILL_SIMPLE_ROWCOUNT session setting. Copy mode loads
' the source week from the copy-paste dropdowns, then calls the method again for the current week
' with ViewState RefreshCallCounter set to 1, so the copied rows are kept rather than cleared.
Imports System.Data.OleDb
Imports System.Drawing.Color
Imports System.Web
Imports System.Web.UI.WebControls
Imports System.Web.Configuration
Imports CKGen

Partial Public Class TimeExpense_SimpleTE
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' The flag chooses between loading the week picked in ddDay/ddMonth/ddYear (False) and copying
    ''' the week picked in the copy-paste dropdowns (True); the copy path ends by calling this
    ''' method again with the default False.
    ''' </summary>
    Private Sub fp_Refresh(Optional ByVal pOptionCopyOn As Boolean = False)
        Dim li_Cnt As Integer
        Dim li_cnt2 As Short
        Dim SQLstmt As String = ""
        Dim sSQLstmtX As String

        Dim l_StartWeek As String = ""
        Dim lds_WeekDays As Date
        Dim ld_WeekDay As Date
        Dim lds_WeekEndDate As String
        Dim lds_total As String

        Dim dtchildrow As DataRow
        Dim dt_TimeSimple As DataTable
        Dim dt_TimeSimpleTemplate As DataTable
        Dim l_lastRec As String
        Dim li_RowCount As Integer
        Dim l_rowDate As String
        Dim l_day As String
        Dim ldblHrs As Double
        Dim l_DefaultColor As System.Drawing.Color

        ' Seven per-day sums, indexes 0 to 6, accumulated while pivoting and written to the day
        ' column footers.
        Dim ldd_dayTotals() As Double
        Dim ls_grpFIELD As String
        Dim ls_CurrRow As String
        Dim gridrow As GridViewRow

        Dim lr_tempDR As DataRow
        Dim lr_FoundRows As DataRow()
        Dim tempSaturday, tempSunday As String
        Dim ls_EmployeeID As String = ""

        ' Template row count, read from the same session setting that decides how many rows the
        ' sheet is padded to.
        Dim li_templateRowCount As Short = Session("AUTOFILL_SIMPLE_ROWCOUNT")

        txtBufferState.Value = "0"

        ls_EmployeeID = txtEmpProj.Text

        ' Copy mode takes its start date from the copy-paste dropdowns and zeroes the call
        ' counter, so this first pass clears f_dtNew before loading the source week.
        If pOptionCopyOn = True Then
            l_StartWeek = gf_ConvertDateToString(ddCopyPasteDay.SelectedValue, ddCopyPasteMonth.SelectedValue, ddCopyPasteYear.SelectedValue)
            'set to 0 if copy is selected
            ViewState("RefreshCallCounter") = 0
        Else
            l_StartWeek = gf_ConvertDateToString(ddDay.SelectedValue, ddMonth.SelectedValue, ddYear.SelectedValue)
        End If

        ' Starts empty; the header block below runs only if GetDateFilter leaves a week date in
        ' it, and the SQL fragment GetDateFilter returns becomes the WHERE condition of the week
        ' query.
        lds_WeekEndDate = ""

        '--------------------------------------------------------
        ' Get the date filter string
        '--------------------------------------------------------
        SQLstmt = GetDateFilter(ls_EmployeeID, l_StartWeek, False, lds_WeekEndDate, "")

        '--------------------------------------------------------
        ' Use the batch start date to define the day labels and 
        ' totals column headers to be used when the
        ' DataGrid_ItemDataBound is processed 
        '--------------------------------------------------------

        Try
            ' Grid columns 4 to 10 are the seven day columns, counted from the returned week date,
            ' with headers like "Mon<BR>15" (abbreviated day name, then day of month). Any
            ' exception while building headers is caught and ignored, so the data load still
            ' proceeds.
            If lds_WeekEndDate <> "" Then

                lds_WeekDays = CDate(lds_WeekEndDate) 'get the week dates
                For li_cnt2 = 0 To 6
                    ' The following sets the date headers
                    ld_WeekDay = DateAdd(DateInterval.Day, li_cnt2, lds_WeekDays)
                    gridTESimple.Columns(li_cnt2 + 4).HeaderText = Format$(ld_WeekDay, "ddd") & "<BR>" & DateAdd(DateInterval.Day, li_cnt2, lds_WeekDays).Day
                    ' Weekend headers turn firebrick and their column indexes are kept in
                    ' ViewState as tempSaturday and tempSunday for later row binding; other
                    ' headers get l_DefaultColor, which is never assigned and so holds
                    ' Color.Empty, clearing a weekend color left from a previous week.
                    If ld_WeekDay.DayOfWeek = DayOfWeek.Saturday Or ld_WeekDay.DayOfWeek = DayOfWeek.Sunday Then
                        gridTESimple.Columns(li_cnt2 + 4).HeaderStyle.ForeColor = System.Drawing.Color.Firebrick
                        If ld_WeekDay.DayOfWeek = DayOfWeek.Saturday Then
                            Me.ViewState("tempSaturday") = li_cnt2 + 4
                        Else
                            Me.ViewState("tempSunday") = li_cnt2 + 4
                        End If
                    Else
                        gridTESimple.Columns(li_cnt2 + 4).HeaderStyle.ForeColor = l_DefaultColor
                    End If
                Next
            End If
        Catch ex As Exception
        End Try

        ' Load the results dataset with the database information using the dataset load code above
        sSQLstmtX = ""
        ' GrpFld concatenates project, activity and description; ordering by it and then by TEDate
        ' keeps each group's entries together in date order, which the pivot loop below depends
        ' on.
        sSQLstmtX = "SELECT ProjectID + ActivityID + TEDescription AS GrpFld, TimeEntry.TEDate, "
        sSQLstmtX += "TimeEntry.ProjectID, TimeEntry.ProjectName, TimeEntry.ActivityID, TimeEntry.TEDescription, "
        sSQLstmtX += "TimeEntry.TEID, TimeEntry.aHours,TimeEntry.TEHours, TimeEntry.TEBill, TimeEntry.TEBillStatus, TimeEntry.TEPosted,TimeEntry.ApprovalStatus, "
        sSQLstmtX += "TimeEntry.TEMemo, TimeEntry.TEOT,TimeEntry.TEXtraWork "
        sSQLstmtX += "FROM TimeEntry "
        sSQLstmtX += "WHERE " & SQLstmt & " "
        ' The employee ID has its single quotes doubled before going into the literal, and the
        ' approval filter chosen in ddApplyFilters is appended as further conditions.
        sSQLstmtX += "AND (EmployeeID = '" & txtEmpProj.Text.Replace("'", "''") & "') " & gf_ApplyApprovalFilters(ddApplyFilters)
        sSQLstmtX += "ORDER BY ProjectID + ActivityID + TEDescription,TimeEntry.TEDate;"

        ' The same week-and-employee condition, without the approval filter, is kept in session;
        ' the totals queries at the end of this method reuse it.
        Session("TCST_Where") = "WHERE " & SQLstmt & " AND (EmployeeID = '" & txtEmpProj.Text.Replace("'", "''") & "') "
        Session("ItemID") = txtEmpProj.Text

        dt_TimeSimple = New DataTable
        dt_TimeSimple.BeginLoadData()
        ' EndLoadData is called only when a table comes back; a Nothing result skips the pivot,
        ' footers, padding and grid binding, which all sit inside the check below.
        dt_TimeSimple = gf_GetDataTable(CType(Session("cnGlobal"), System.Data.OleDb.OleDbConnection), sSQLstmtX, 0, 1000, Session("MaximumRecords"), True)
        If Not dt_TimeSimple Is Nothing Then
            dt_TimeSimple.EndLoadData()
        End If

        ' A sentinel date older than real entries and an empty group key, so the first record with
        ' a non-empty group key starts a new pivot row.
        l_lastRec = "01/01/1920"
        ls_grpFIELD = ""
        l_rowDate = ""
        ls_CurrRow = ""
        dtchildrow = Nothing
        l_day = ""
        ReDim ldd_dayTotals(6)
        'ADDED TO PREVENT MULTIPLE fp_Refresh CALLS
        dt_TimeSimpleTemplate = New DataTable
        ' Clears rows left in f_dtNew except during the nested call made at the end of copy mode,
        ' where the counter is 1 and the copied week's rows must be kept.
        If (ViewState("RefreshCallCounter") & "") <> 1 Then
            If Not f_dtNew Is Nothing Then
                If f_dtNew.Rows.Count > 0 Then
                    f_dtNew.Clear() 'clear table
                End If
            End If
        End If

        If Not dt_TimeSimple Is Nothing Then
            For li_Cnt = 0 To dt_TimeSimple.Rows.Count - 1
                l_rowDate = dt_TimeSimple.Rows(li_Cnt)("TEDate") & ""
                ls_CurrRow = dt_TimeSimple.Rows(li_Cnt)("GrpFld") & ""

                'ADDED THIS LINE SO THAT IT DOESNOT CREATE A NEW DATA ROW
                If ls_CurrRow = ls_grpFIELD And CDate(l_rowDate) > CDate(l_lastRec) Then
                    ' Merge branch: same group as the pending row and a later date, so the entry
                    ' fills another day slot of dtchildrow. The slot is DayOfWeek minus the
                    ' FirstDayOfWeek session value plus 1, with 7 added when negative. With
                    ' FirstDayOfWeek 2, a Wednesday (3) gives 2 and a Sunday (0) gives -1 + 7 = 6,
                    ' selecting H2 or H6. A second entry on the same date fails the date test and
                    ' gets its own grid row.
                    l_day = CType(dt_TimeSimple.Rows(li_Cnt)("TEDate"), Date).DayOfWeek - CInt(Session("FirstDayOfWeek")) + 1 ' what day of the week was it
                    If l_day < 0 Then l_day = l_day + 7
                    ' The H column holds aHours, which also feeds RowTotal and the footers;
                    ' TEHours is stored beside it in its own column.
                    dtchildrow("H" + l_day) = dt_TimeSimple.Rows(li_Cnt)("aHours")
                    dtchildrow("TEHours" + l_day) = dt_TimeSimple.Rows(li_Cnt)("TEHours")
                    'Reset Select fields for Copy
                    If pOptionCopyOn = True Then
                        ' In copy mode the entry ID and status fields are blanked, so the row
                        ' carries the hours and billing flag but not the identity or state of the
                        ' source entry.
                        dtchildrow("TEID" + l_day) = ""
                        dtchildrow("TEBillStatus" + l_day) = ""
                        dtchildrow("TEPosted" + l_day) = ""
                        dtchildrow("TEOT" + l_day) = ""
                        dtchildrow("TEXtraWork" + l_day) = ""
                    Else
                        dtchildrow("TEID" + l_day) = dt_TimeSimple.Rows(li_Cnt)("TEID")
                        dtchildrow("TEBillStatus" + l_day) = dt_TimeSimple.Rows(li_Cnt)("TEBillStatus")
                        dtchildrow("TEPosted" + l_day) = dt_TimeSimple.Rows(li_Cnt)("TEPosted")
                        dtchildrow("TEOT" + l_day) = dt_TimeSimple.Rows(li_Cnt)("TEOT")
                        dtchildrow("TEXtraWork" + l_day) = dt_TimeSimple.Rows(li_Cnt)("TEXtraWork")
                    End If
                    dtchildrow("TEBill" + l_day) = dt_TimeSimple.Rows(li_Cnt)("TEBill")
                    ' A memo goes through CRTF2Text only when present; a DB null memo becomes an
                    ' empty string.
                    If Not IsDBNull(dt_TimeSimple.Rows(li_Cnt)("TEMemo")) Then
                        dtchildrow("TEMemo" + l_day) = CRTF2Text(dt_TimeSimple.Rows(li_Cnt)("TEMemo"))
                    Else
                        dtchildrow("TEMemo" + l_day) = ""
                    End If
                    ' Recording the last date and group lets the next record decide whether to
                    ' merge into this row.
                    l_lastRec = dt_TimeSimple.Rows(li_Cnt)("TEDate") & ""
                    ls_grpFIELD = dt_TimeSimple.Rows(li_Cnt)("GrpFld") & ""
                    ' RowTotal was seeded as text when the row was created, so CDec converts it
                    ' before the hours are added; 8 followed by 7.5 gives 15.5.
                    dtchildrow("RowTotal") = CDec(dtchildrow("RowTotal")) + dt_TimeSimple.Rows(li_Cnt)("aHours")
                    ldd_dayTotals(CInt(l_day)) += dt_TimeSimple.Rows(li_Cnt)("aHours")
                    ' The pending row is otherwise added only when the next group starts, so on
                    ' the final record it must be added here or it would be lost.
                    If li_Cnt = dt_TimeSimple.Rows.Count - 1 Then 'FOR LAST ROW
                        f_dtNew.Rows.Add(dtchildrow)
                    End If
                Else
                    ' New-row branch: a different group, or a repeated or earlier date in the same
                    ' group. The previous pending row, if any, is committed before a fresh row is
                    ' created from f_dtNew's schema.
                    If Not dtchildrow Is Nothing Then
                        f_dtNew.Rows.Add(dtchildrow)
                    End If
                    dtchildrow = f_dtNew.NewRow

                    l_lastRec = dt_TimeSimple.Rows(li_Cnt)("TEDate") & ""
                    ls_grpFIELD = dt_TimeSimple.Rows(li_Cnt)("GrpFld") & ""
                   
                    ' Identity columns are set only when a row is created; entries merged later
                    ' share them.
                    dtchildrow("ProjectID") = dt_TimeSimple.Rows(li_Cnt)("ProjectID") & ""
                    dtchildrow("ProjectName") = dt_TimeSimple.Rows(li_Cnt)("ProjectName") & ""
                    dtchildrow("ActivityID") = dt_TimeSimple.Rows(li_Cnt)("ActivityID") & ""
                    dtchildrow("TEDescription") = dt_TimeSimple.Rows(li_Cnt)("TEDescription") & ""
                    l_day = CType(dt_TimeSimple.Rows(li_Cnt)("TEDate"), Date).DayOfWeek - CInt(Session("FirstDayOfWeek")) + 1 ' what day of the week was it
                    If l_day < 0 Then l_day = l_day + 7
                    dtchildrow("H" + l_day) = dt_TimeSimple.Rows(li_Cnt)("aHours")
                    dtchildrow("TEHours" + l_day) = dt_TimeSimple.Rows(li_Cnt)("TEHours")
                    'Reset Select fields for Copy
                    If pOptionCopyOn = True Then
                        dtchildrow("TEID" + l_day) = ""
                        dtchildrow("TEBillStatus" + l_day) = ""
                        dtchildrow("TEPosted" + l_day) = ""
                        dtchildrow("TEOT" + l_day) = ""
                        dtchildrow("TEXtraWork" + l_day) = ""
                    Else
                        dtchildrow("TEID" + l_day) = dt_TimeSimple.Rows(li_Cnt)("TEID")
                        dtchildrow("TEBillStatus" + l_day) = dt_TimeSimple.Rows(li_Cnt)("TEBillStatus")
                        dtchildrow("TEPosted" + l_day) = dt_TimeSimple.Rows(li_Cnt)("TEPosted")
                        dtchildrow("TEOT" + l_day) = dt_TimeSimple.Rows(li_Cnt)("TEOT")
                        dtchildrow("TEXtraWork" + l_day) = dt_TimeSimple.Rows(li_Cnt)("TEXtraWork")
                    End If


                    dtchildrow("TEBill" + l_day) = dt_TimeSimple.Rows(li_Cnt)("TEBill")
                    If Not IsDBNull(dt_TimeSimple.Rows(li_Cnt)("TEMemo")) Then
                        dtchildrow("TEMemo" + l_day) = CRTF2Text(dt_TimeSimple.Rows(li_Cnt)("TEMemo"))
                    Else
                        dtchildrow("TEMemo" + l_day) = ""
                    End If
                    ' Starts the row total from this first entry's hours; the merge branch adds
                    ' later entries to it.
                    dtchildrow("RowTotal") = dt_TimeSimple.Rows(li_Cnt)("aHours") & ""

                    ldd_dayTotals(CInt(l_day)) += dt_TimeSimple.Rows(li_Cnt)("aHours")
                    ' A group whose first entry is also the last record is committed here, since
                    ' no later record will flush it.
                    If li_Cnt = dt_TimeSimple.Rows.Count - 1 Then 'FOR LAST ROW
                        f_dtNew.Rows.Add(dtchildrow)
                    End If
                End If
            Next
            'Totals
            For li_Cnt = 0 To 6
                ' Day footers use "###0.##", so 7.5 shows as "7.5" and 8 as "8"; column 11 then
                ' gets the week total with two fixed decimals, e.g. 37.5 shows as "37.50".
                gridTESimple.Columns(li_Cnt + 4).FooterText = Format$(ldd_dayTotals(li_Cnt), "###0.##")
                ldblHrs = ldblHrs + ldd_dayTotals(li_Cnt)
            Next
            gridTESimple.Columns(11).FooterText = Format$(ldblHrs, "###0.00")

            'ADD NEW ROWS.
            If pOptionCopyOn = False Then
                If dt_TimeSimple Is Nothing Then
                    li_RowCount = 0
                Else
                    li_RowCount = f_dtNew.Rows.Count
                End If

                ' Only sheets with fewer rows than AUTOFILL_SIMPLE_ROWCOUNT are topped up. The
                ' look-back window runs from 12 months before the week start to the day before it,
                ' so entries inside the displayed week are not offered as suggestions.
                If li_RowCount < CInt(Session("AUTOFILL_SIMPLE_ROWCOUNT")) Then
                    Dim ld_CurrentDate As DateTime
                    Dim lds_RollBack As DateTime
                    ld_CurrentDate = DateAdd(DateInterval.Month, -12, CDate(l_StartWeek))
                    lds_RollBack = DateAdd(DateInterval.Day, -1, CDate(l_StartWeek))

                    ' With rows already present, recent groups are suggested only when
                    ' AUTOFILL_SIMPLE_TC is set; otherwise blank rows are added.
                    If li_RowCount > 0 Then
                        If Session("AUTOFILL_SIMPLE_TC") = True Then  'IF CHECKED
                            'FIXED THE ORDER BY CLAUSE PROBALEM
                            SQLstmt = ""
                            ' When SortRecentProjectInSTC is "True" the TOP query is wrapped in an
                            ' outer SELECT: the inner ORDER BY on latest date picks the most
                            ' recently used groups, and the outer ORDER BY re-sorts that chosen
                            ' set by GrpFld.
                            If Session("SortRecentProjectInSTC") = "True" Then
                                SQLstmt = "SELECT * FROM ("
                            End If
                            ' Groups by the project, activity and description key and keeps at
                            ' most AUTOFILL_SIMPLE_ROWCOUNT groups; the Max columns yield one
                            ' ProjectID, name, ActivityID and description per group.
                            SQLstmt += " SELECT TOP " & Session("AUTOFILL_SIMPLE_ROWCOUNT") & " (TimeEntry.ProjectID + TimeEntry.ActivityID + TimeEntry.TEDescription) AS GrpFld, Max(TimeEntry.ProjectID) as MaxofProjectID, "
                            SQLstmt += " Max(TimeEntry.ProjectName)  as MaxofProjectName, Max(TimeEntry.ActivityID)  as MaxofActivityID , Max(TimeEntry.TEDescription) as MaxofTEDescription , MAX(TimeEntry.TEDate) AS MaxOfTEDate "
                            SQLstmt += " FROM (TimeEntry "
                            SQLstmt += " INNER JOIN Activity ON TimeEntry.ActivityID = Activity.ActivityID) "
                            SQLstmt += " INNER JOIN Project ON TimeEntry.ProjectID = Project.ProjectID "
                            SQLstmt += " WHERE TimeEntry.EmployeeID = '" & txtEmpProj.Text.Trim.Replace("'", "''") & "' "
                            ' The joins to Activity and Project drop groups whose activity is
                            ' flagged inactive or whose project status is not Active.
                            SQLstmt += " AND (Activity.IsInActive IS NULL OR Activity.IsInActive = 0) AND (Project.ProjectStatus = 'Active') "
                            ' Date literals are wrapped in single quotes when gs_DataProvider is
                            ' SQL and in # delimiters otherwise, the form Access-style SQL
                            ' expects.
                            If UCase(Session("gs_DataProvider")) = "SQL" Then
                                SQLstmt = SQLstmt & " AND (TimeEntry.TEDate BETWEEN '" & MakeUSDATE(ld_CurrentDate, False) & "' AND '" & MakeUSDATE(lds_RollBack, False) & "')"
                            Else
                                SQLstmt = SQLstmt & " AND (TimeEntry.TEDate BETWEEN #" & MakeUSDATE(ld_CurrentDate, False) & "# AND #" & MakeUSDATE(lds_RollBack, False) & "#)"
                            End If
                            SQLstmt = SQLstmt & " GROUP BY TimeEntry.ProjectID + TimeEntry.ActivityID + TimeEntry.TEDescription "
                            SQLstmt += " ORDER BY MAX(TimeEntry.TEDate) DESC,TimeEntry.ProjectID + TimeEntry.ActivityID + TimeEntry.TEDescription "
                            If Session("SortRecentProjectInSTC") = "True" Then
                                SQLstmt += ") p ORDER BY p.GrpFld"
                            End If
                            SQLstmt = SQLstmt & ";"

                            Session("ItemID") = txtEmpProj.Text

                            ' dt_TimeSimple is reused for the suggestion results; the week's
                            ' entries are no longer needed because they have already been pivoted
                            ' into f_dtNew.
                            dt_TimeSimple.BeginLoadData()
                            dt_TimeSimple = gf_GetDataTable(CType(Session("cnGlobal"), System.Data.OleDb.OleDbConnection), SQLstmt, 0, 1000, Session("MaximumRecords"), True)
                            If Not dt_TimeSimple Is Nothing Then
                                dt_TimeSimple.EndLoadData()
                            End If

                            If Not dt_TimeSimple Is Nothing Then
                                If dt_TimeSimple.Rows.Count > 0 Then
                                    ' Now load the DataGrid with the changed dataset (dt_TimeSimple)
                                    For li_Cnt = 0 To dt_TimeSimple.Rows.Count - 1
                                        dtchildrow = f_dtNew.NewRow
                                        dtchildrow("ProjectID") = dt_TimeSimple.Rows(li_Cnt)("MaxofProjectID") & ""
                                        dtchildrow("ProjectName") = dt_TimeSimple.Rows(li_Cnt)("MaxofProjectName") & ""
                                        dtchildrow("ActivityID") = dt_TimeSimple.Rows(li_Cnt)("MaxofActivityID") & ""
                                        dtchildrow("TEDescription") = dt_TimeSimple.Rows(li_Cnt)("MaxofTEDescription") & ""

                                        ' A suggestion is kept only when both the activity and the
                                        ' project pass their validity checks.
                                        If IsActivityIDValid(dtchildrow("ActivityID")) And IsProjectIDValid(dtchildrow("ProjectID")) Then

                                            ' Recent groups already on the sheet are skipped.
                                            lr_FoundRows = f_dtNew.Select("ProjectID = '" & gf_CleanString(dtchildrow("ProjectID")) & "' AND ActivityID = '" & gf_CleanString(dtchildrow("ActivityID")) & "' AND TEDescription = '" & gf_CleanString(dtchildrow("TEDescription")) & "'")
                                            If lr_FoundRows.Length = 0 Then
                                                f_dtNew.Rows.Add(dtchildrow)
                                                li_templateRowCount = li_templateRowCount - dt_TimeSimple.Rows.Count - 1
                                            End If
                                        End If
                                    Next
                                Else
                                    ' No recent history: blank rows are added from just past the
                                    ' current count up to the template count.
                                    For li_Cnt = li_RowCount + 1 To li_templateRowCount
                                        'ADD EMPTY ROWS
                                        lr_tempDR = f_dtNew.NewRow
                                        f_dtNew.Rows.Add(lr_tempDR)
                                        li_templateRowCount = li_templateRowCount - 1
                                    Next
                                End If
                            End If
                        Else
                            ' Autofill off: blank rows bring the sheet up to the configured count,
                            ' so 3 existing rows and a setting of 10 adds rows 4 to 10.
                            For li_Cnt = li_RowCount + 1 To CInt(Session("AUTOFILL_SIMPLE_ROWCOUNT"))
                                lr_tempDR = Nothing
                                lr_tempDR = f_dtNew.NewRow
                                f_dtNew.Rows.Add(lr_tempDR)
                            Next
                        End If
                    Else
                        ' Empty sheet with autofill on: suggestions are read into the separate
                        ' dt_TimeSimpleTemplate table and each valid group becomes a row with no
                        ' hours.
                        If Session("AUTOFILL_SIMPLE_TC") = True Then  'IF CHECKED
                            SQLstmt = ""
                            'FIXED THE ORDER BY CLAUSE PROBALEM
                            If Session("SortRecentProjectInSTC") = "True" Then
                                SQLstmt = "SELECT * FROM ("
                            End If
                            SQLstmt += " SELECT TOP " & Session("AUTOFILL_SIMPLE_ROWCOUNT") & " (TimeEntry.ProjectID + TimeEntry.ActivityID + TimeEntry.TEDescription) AS GrpFld, Max(TimeEntry.ProjectID) as MaxofProjectID, "
                            SQLstmt += " Max(TimeEntry.ProjectName) as MaxofProjectName, Max(TimeEntry.ActivityID)  as MaxofActivityID , Max(TimeEntry.TEDescription) as MaxofTEDescription , MAX(TimeEntry.TEDate) AS MaxOfTEDate"
                            SQLstmt += " FROM (TimeEntry "
                            SQLstmt += " INNER JOIN Activity ON TimeEntry.ActivityID = Activity.ActivityID) "
                            SQLstmt += " INNER JOIN Project ON TimeEntry.ProjectID = Project.ProjectID "
                            SQLstmt += " WHERE TimeEntry.EmployeeID = '" & txtEmpProj.Text.Trim.Replace("'", "''") & "' "
                            SQLstmt += " AND (Activity.IsInActive IS NULL OR Activity.IsInActive = 0) AND (Project.ProjectStatus = 'Active') "

                            If UCase(Session("gs_DataProvider")) = "SQL" Then
                                SQLstmt = SQLstmt & " AND (TimeEntry.TEDate BETWEEN '" & MakeUSDATE(ld_CurrentDate, False) & "' AND '" & MakeUSDATE(lds_RollBack, False) & "')"
                            Else
                                SQLstmt = SQLstmt & " AND (TimeEntry.TEDate BETWEEN #" & MakeUSDATE(ld_CurrentDate, False) & "# AND #" & MakeUSDATE(lds_RollBack, False) & "#)"
                            End If
                            SQLstmt = SQLstmt & " GROUP BY TimeEntry.ProjectID + TimeEntry.ActivityID + TimeEntry.TEDescription "
                            SQLstmt += " ORDER BY MAX(TimeEntry.TEDate) DESC,TimeEntry.ProjectID + TimeEntry.ActivityID + TimeEntry.TEDescription "
                            If Session("SortRecentProjectInSTC") = "True" Then
                                SQLstmt += ") p ORDER BY p.GrpFld"
                            End If
                            SQLstmt = SQLstmt & ";"

                            Session("ItemID") = txtEmpProj.Text


                            dt_TimeSimpleTemplate.BeginLoadData()
                            dt_TimeSimpleTemplate = gf_GetDataTable(CType(Session("cnGlobal"), System.Data.OleDb.OleDbConnection), SQLstmt, 0, 1000, Session("MaximumRecords"), True)
                            If Not dt_TimeSimpleTemplate Is Nothing Then
                                dt_TimeSimpleTemplate.EndLoadData()
                                For li_Cnt = 0 To dt_TimeSimpleTemplate.Rows.Count - 1
                                    If IsActivityIDValid(dt_TimeSimpleTemplate.Rows(li_Cnt)("MaxofActivityID")) And IsProjectIDValid(dt_TimeSimpleTemplate.Rows(li_Cnt)("MaxofProjectID")) Then
                                        dtchildrow = f_dtNew.NewRow
                                        dtchildrow("ProjectID") = dt_TimeSimpleTemplate.Rows(li_Cnt)("MaxofProjectID") & ""
                                        dtchildrow("ProjectName") = dt_TimeSimpleTemplate.Rows(li_Cnt)("MaxofProjectName") & ""
                                        dtchildrow("ActivityID") = dt_TimeSimpleTemplate.Rows(li_Cnt)("MaxofActivityID") & ""
                                        dtchildrow("TEDescription") = dt_TimeSimpleTemplate.Rows(li_Cnt)("MaxofTEDescription") & ""

                                        f_dtNew.Rows.Add(dtchildrow)
                                        'TO BE ABLE TO UPDATE THE DATASET
                                    End If
                                Next
                            End If
                        End If
                    End If
                End If

                ' Final padding on every non-copy refresh: blank rows are added until f_dtNew
                ' holds AUTOFILL_SIMPLE_ROWCOUNT rows, and the loop does not run once that count
                ' is reached. A setting of 10 with 7 rows adds rows 8, 9 and 10.
                If Not f_dtNew Is Nothing Then
                    For li_Cnt = f_dtNew.Rows.Count + 1 To CInt(Session("AUTOFILL_SIMPLE_ROWCOUNT"))
                        lr_tempDR = Nothing
                        lr_tempDR = f_dtNew.NewRow
                        f_dtNew.Rows.Add(lr_tempDR)
                    Next
                End If
            End If

            Dim l_currentDate As String
            Dim l_currentWeek As DateTime
            'Refresh the Copy and Paste dropdown to date -1 week'

            l_currentDate = gf_ConvertDateToString(ddDay.SelectedValue, ddMonth.SelectedValue, ddYear.SelectedValue)
            ' Presets the copy-paste dropdowns to one week before the selected week, so the
            ' default copy source is the previous week.
            l_currentWeek = DateAdd(DateInterval.Day, -7, DateValue(l_currentDate))
            ' The year is added first when missing, because assigning a SelectedValue that is not
            ' in a dropdown's list makes ASP.NET throw.
            If ddCopyPasteYear.Items.FindByValue(Year(l_currentWeek).ToString) Is Nothing Then
                ddCopyPasteYear.Items.Add(l_currentWeek.Year)
            End If
            ddCopyPasteDay.SelectedValue = Day(l_currentWeek)
            ddCopyPasteMonth.SelectedValue = Month(l_currentWeek)
            ddCopyPasteYear.SelectedValue = Year(l_currentWeek)
            ' Copy mode does not bind here. With the counter at 1, the nested call keeps f_dtNew,
            ' adds the current week's rows, pads, binds and resets the counter. Exit Sub then
            ' stops this outer call from repeating the totals and edit-key steps the nested call
            ' has already done.
            If pOptionCopyOn Then
                ViewState("RefreshCallCounter") = 1 ' CALL ONLY ONCE.
                fp_Refresh()
                Exit Sub
            End If
            ' The normal path binds the assembled table and resets the counter to 0, so the next
            ' refresh clears f_dtNew again.
            gridTESimple.DataSource = f_dtNew
            gridTESimple.DataBind()
            ViewState("RefreshCallCounter") = 0
        End If


        dt_TimeSimple = Nothing
        fp_SaveDisplaySettings()

        ' The GUID tracking strings are emptied after each reload, so lists recorded before the
        ' rebind do not carry over into the new grid state.
        fs_InsertedGUIDArray = ""
        fs_deletedGUIDArray = ""
        fs_notdeletedGUIDArray = ""
        fs_updatedGUIDArray = ""
        fs_notupdatedGUIDArray = ""

        '******************************************************************************************
        'Add the Total to the datagrid
        Dim l_sqlstmt_totals As String
        Dim l_sqlstmt_totals_billed As String
        Dim lds_billedOrNot As String

        ' Summary labels are computed unless DoNotShowTotalsSys is set; each query reuses the
        ' saved TCST_Where condition plus the gs_EmpFilter session value, and an empty scalar
        ' result is read as 0.
        If Session("DoNotShowTotalsSys") = False Then
            l_sqlstmt_totals = "SELECT SUM(aHours) FROM TimeEntry " & Session("TCST_Where") & Session("gs_EmpFilter") & ";"
            lds_total = gf_ExecuteQueryScalar(l_sqlstmt_totals, Session("cnGlobal"))
            If lds_total = "" Then lds_total = "0"
            lblTotHrs.Visible = True
            lblTotHrs.Text = "Total Hours = " & FormatNumber(lds_total, Session("No_Decimals"))

            l_sqlstmt_totals = "SELECT SUM(aHours) FROM TimeEntry " & Session("TCST_Where") & Session("gs_EmpFilter") & " "
            ' TEBill = -1 selects billable entries here, and TEBill = 0 selects non-billable ones
            ' further down.
            l_sqlstmt_totals = l_sqlstmt_totals & "AND (TEBill = -1);"
            lds_billedOrNot = gf_ExecuteQueryScalar(l_sqlstmt_totals, Session("cnGlobal"))
            If lds_billedOrNot = "" Then lds_billedOrNot = "0"

            'Billable Totals
            lblTotHrs.Visible = True
            lblBillablePercentage.Visible = True
            lblBillableHours.Visible = True
            lblNonBillableHours.Visible = True
            ' A zero total skips the division; otherwise 30 billable of 40 hours gives 100 * 30 /
            ' 40 = 75, shown with the number of decimals in the No_Decimals session value.
            If lds_total = "0" Then
                lblBillablePercentage.Text = "Billable Percentage = 0%"
                lblBillableHours.Text = "Billable Hours = 0"
            Else
                lblBillablePercentage.Text = "Billable Percentage= " & (FormatNumber(100 * CDbl(lds_billedOrNot) / CDbl(lds_total), Session("No_Decimals"))) & "%"
                lblBillableHours.Text = "Billable Hours = " & (lds_billedOrNot)
            End If

            'Non Billable Totals
            l_sqlstmt_totals_billed = "SELECT SUM(aHours) FROM TimeEntry " & Session("TCST_Where") & Session("gs_EmpFilter") & " "
            l_sqlstmt_totals_billed = l_sqlstmt_totals_billed & "AND (TEBill = 0);"
            lds_billedOrNot = gf_ExecuteQueryScalar(l_sqlstmt_totals_billed, Session("cnGlobal"))
            If lds_billedOrNot = "0" Or lds_billedOrNot = "" Then
                lblNonBillableHours.Text = "Non Billable Hours = 0"
            Else
                lblNonBillableHours.Text = "Non Billable Hours = " & (lds_billedOrNot)
            End If
        Else
            ' With totals disabled, all four summary labels are hidden.
            lblTotHrs.Visible = False
            lblBillablePercentage.Visible = False
            lblBillableHours.Visible = False
            lblNonBillableHours.Visible = False
        End If
        ' Client-side handlers open the attachment and workflow windows with argument 2 and return
        ' false, which stops the links and buttons from posting the page back.
        lnkAttachFiles.Attributes.Add("onclick", "javascript:openFileAttachment(2);return false;")
        cmdAttachFiles.Attributes.Add("onclick", "javascript:openFileAttachment(2);return false;")
        lnkWorkFlow.Attributes.Add("onclick", "javascript:openWorkflow(2);return false;")
        cmdWorkFlow.Attributes.Add("onclick", "javascript:openWorkflow(2);return false;")
        LnkCopy.Text = "Copy"
        cmdCopy.ImageUrl = "~/imagescss/icons_Small/page_copy.png"
        'instatiate editKey
        Session("SessionEditKey") = System.Guid.NewGuid().ToString()
        ViewState.Add("SessionEditKey", Session("SessionEditKey"))
    End Sub

End Class
