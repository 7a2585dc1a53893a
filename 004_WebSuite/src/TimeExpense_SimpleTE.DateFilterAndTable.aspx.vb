' Works out the date window a time-and-expense page shows and builds the columns of the grid table
' behind it. GetDateFilter snaps a chosen date back to the session's first day of the week and
' stretches it to one or two weeks. It records the start in Session("DateFrom"), hands the bounds
' back through its ByRef arguments and, unless printing, turns them into a TEDate range filter.
' DefineDataTable adds the columns of f_dtNew, including seven numbered groups of per-entry
' fields. The previous-arrow click moves the day, month and year dropdowns back seven days, then
' calls fp_Refresh(False).
Partial Public Class TimeExpense_SimpleTE
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' fromDate and toDate are filled on both the filter and print paths, so callers get the window
    ''' bounds either way; only the returned string depends on RptPrint.
    ''' </summary>
    Private Function GetDateFilter(ByVal pPeriod As String, ByVal pDate As Date, Optional ByVal RptPrint As Boolean = False, Optional ByRef fromDate As String = "", Optional ByRef toDate As String = "") As String
        Dim sDateFilter As String
        Dim vDateFrom As String = "01/01/1900"
        Dim vDateTo As String = "01/01/2099"
        Dim iWeekday As Short
        Dim iWeekday2 As Short
        Dim iWeekday3 As Short

        Select Case pPeriod
            Case "WEEK"
                vDateFrom = pDate
                ' Weekday with vbSunday numbers Sunday 1 to Saturday 7, and
                ' Session("FirstDayOfWeek") is compared on that same scale.
                If Weekday(vDateFrom, vbSunday) <> CInt(Session("FirstDayOfWeek")) Then
                    ' The offset is FirstDayOfWeek minus the date's number; with Monday (2) as
                    ' first day, a Wednesday (4) gives -2 and lands on Monday of the same week.
                    iWeekday = -1 * (Weekday(vDateFrom, vbSunday) - CInt(Session("FirstDayOfWeek")))
                    vDateFrom = DateAdd(DateInterval.Day, iWeekday, CDate(vDateFrom))
                    ' A positive offset would move past pDate, so seven more days back keep the
                    ' start on or before it: a Sunday (1) with Monday first gives +1, then -6
                    ' overall, the previous Monday.
                    If iWeekday > 0 Then
                        vDateFrom = DateAdd(DateInterval.Day, -7, CDate(vDateFrom))
                    End If
                End If
                ' Both ends of the window are inclusive, so adding 6 days covers seven dates.
                vDateTo = DateAdd("d", 7 - 1, CDate(vDateFrom))
                Session("DateFrom") = vDateFrom

            Case "BI-WEEKLY"
                vDateFrom = pDate
                If Weekday(vDateFrom, vbSunday) <> CInt(Session("FirstDayOfWeek")) Then
                    iWeekday2 = -1 * (Weekday(vDateFrom, vbSunday) - CInt(Session("FirstDayOfWeek")))
                    vDateFrom = DateAdd(DateInterval.Day, iWeekday2, CDate(vDateFrom))
                    If iWeekday2 > 0 Then
                        vDateFrom = DateAdd(DateInterval.Day, -7, CDate(vDateFrom))
                    End If
                End If
                ' The snapping is the same as for WEEK, but adding 13 days covers fourteen
                ' inclusive dates.
                vDateTo = DateAdd("d", 14 - 1, CDate(vDateFrom))
                Session("DateFrom") = vDateFrom

            ' Any other period value, including an empty one, is treated as a single week.
            Case Else
                vDateFrom = pDate
                If Weekday(vDateFrom, vbSunday) <> CInt(Session("FirstDayOfWeek")) Then
                    iWeekday3 = -1 * (Weekday(vDateFrom, vbSunday) - CInt(Session("FirstDayOfWeek")))
                    vDateFrom = DateAdd(DateInterval.Day, iWeekday3, CDate(vDateFrom))
                    If iWeekday3 > 0 Then
                        vDateFrom = DateAdd(DateInterval.Day, -7, CDate(vDateFrom))
                    End If
                End If
                vDateTo = DateAdd("d", 7 - 1, CDate(vDateFrom))
                Session("DateFrom") = vDateFrom
        End Select

        vDateFrom = CDate(vDateFrom)
        vDateTo = CDate(vDateTo)
        fromDate = vDateFrom
        toDate = vDateTo

        vDateFrom = CDate(vDateFrom)
        vDateTo = CDate(vDateTo)

        If RptPrint = False Then
            ' The SQL provider gets dates in single quotes; any other provider gets them wrapped
            ' in # signs.
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                sDateFilter = "TEDate BETWEEN '" & mdlGProc.MakeUSDATE(CDate(vDateFrom), False) &
                    "' AND '" & mdlGProc.MakeUSDATE(CDate(vDateTo), False) & "'"
            Else
                sDateFilter = "TEDate BETWEEN #" & mdlGProc.MakeUSDATE(CDate(vDateFrom), False) &
                    "# AND #" & mdlGProc.MakeUSDATE(CDate(vDateTo), False) & "#"
            End If

        ElseIf RptPrint = True Then
            ' No filter text is built for printing; the caller uses the returned bounds instead.
            fromDate = vDateFrom
            toDate = vDateTo
            sDateFilter = String.Empty
        Else
            sDateFilter = String.Empty
        End If
        Return sDateFilter
    End Function

    ''' <summary>
    ''' Columns are added by name only, so each one is a string column, and a second call on the
    ''' same table throws because DataColumnCollection rejects duplicate names.
    ''' </summary>
    Private Sub DefineDataTable()
        f_dtNew.Columns.Add("ProjectID")
        f_dtNew.Columns.Add("ProjectName")
        f_dtNew.Columns.Add("ActivityID")
        f_dtNew.Columns.Add("TEDescription")
        f_dtNew.Columns.Add("RowTotal")
        ' Groups 0 to 6 repeat the same nine fields, with the index as a suffix. Group 0 puts
        ' TEPosted after TEXtraWork, while groups 1 to 6 put it before TEMemo, so column positions
        ' differ between groups.
        f_dtNew.Columns.Add("H0")
        f_dtNew.Columns.Add("TEID0")
        f_dtNew.Columns.Add("TEBill0")
        f_dtNew.Columns.Add("TEBillStatus0")
        f_dtNew.Columns.Add("TEMemo0")
        f_dtNew.Columns.Add("TEOT0")
        f_dtNew.Columns.Add("TEXtraWork0")
        f_dtNew.Columns.Add("TEPosted0")
        f_dtNew.Columns.Add("TEHours0")
        f_dtNew.Columns.Add("H1")
        f_dtNew.Columns.Add("TEID1")
        f_dtNew.Columns.Add("TEBill1")
        f_dtNew.Columns.Add("TEBillStatus1")
        f_dtNew.Columns.Add("TEPosted1")
        f_dtNew.Columns.Add("TEMemo1")
        f_dtNew.Columns.Add("TEOT1")
        f_dtNew.Columns.Add("TEXtraWork1")
        f_dtNew.Columns.Add("TEHours1")
        f_dtNew.Columns.Add("H2")
        f_dtNew.Columns.Add("TEID2")
        f_dtNew.Columns.Add("TEBill2")
        f_dtNew.Columns.Add("TEBillStatus2")
        f_dtNew.Columns.Add("TEPosted2")
        f_dtNew.Columns.Add("TEMemo2")
        f_dtNew.Columns.Add("TEOT2")
        f_dtNew.Columns.Add("TEXtraWork2")
        f_dtNew.Columns.Add("TEHours2")
        f_dtNew.Columns.Add("H3")
        f_dtNew.Columns.Add("TEID3")
        f_dtNew.Columns.Add("TEBill3")
        f_dtNew.Columns.Add("TEBillStatus3")
        f_dtNew.Columns.Add("TEPosted3")
        f_dtNew.Columns.Add("TEMemo3")
        f_dtNew.Columns.Add("TEOT3")
        f_dtNew.Columns.Add("TEXtraWork3")
        f_dtNew.Columns.Add("TEHours3")
        f_dtNew.Columns.Add("H4")
        f_dtNew.Columns.Add("TEID4")
        f_dtNew.Columns.Add("TEBill4")
        f_dtNew.Columns.Add("TEBillStatus4")
        f_dtNew.Columns.Add("TEPosted4")
        f_dtNew.Columns.Add("TEMemo4")
        f_dtNew.Columns.Add("TEOT4")
        f_dtNew.Columns.Add("TEXtraWork4")
        f_dtNew.Columns.Add("TEHours4")
        f_dtNew.Columns.Add("H5")
        f_dtNew.Columns.Add("TEID5")
        f_dtNew.Columns.Add("TEBill5")
        f_dtNew.Columns.Add("TEBillStatus5")
        f_dtNew.Columns.Add("TEPosted5")
        f_dtNew.Columns.Add("TEMemo5")
        f_dtNew.Columns.Add("TEOT5")
        f_dtNew.Columns.Add("TEXtraWork5")
        f_dtNew.Columns.Add("TEHours5")
        f_dtNew.Columns.Add("H6")
        f_dtNew.Columns.Add("TEID6")
        f_dtNew.Columns.Add("TEBill6")
        f_dtNew.Columns.Add("TEBillStatus6")
        f_dtNew.Columns.Add("TEPosted6")
        f_dtNew.Columns.Add("TEMemo6")
        f_dtNew.Columns.Add("TEOT6")
        f_dtNew.Columns.Add("TEXtraWork6")
        f_dtNew.Columns.Add("TEHours6")
    End Sub

    Protected Sub cmdPrevious_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdPrevious.Click
        fp_PreviousWeek()
    End Sub

    Private Sub fp_PreviousWeek()
        ' The dropdowns' day, month and year are joined into one string, which DateValue then
        ' parses.
        Dim pDate As String = mdlGProc.gf_ConvertDateToString(ddDay.SelectedValue, ddMonth.SelectedValue, ddYear.SelectedValue)
        Dim vDate As Date = DateAdd(DateInterval.Day, -7, DateValue(pDate))

        ' Stepping back can cross into a year that ddYear lacks, such as from 3 January to 27
        ' December. The year is added first because assigning a SelectedValue that is not in the
        ' list throws.
        If Me.ddYear.Items.FindByValue(Year(vDate).ToString) Is Nothing Then
            Me.ddYear.Items.Add(CStr(vDate.Year))
        End If

        Me.ddDay.SelectedValue = Day(vDate)
        Me.ddMonth.SelectedValue = Month(vDate)
        Me.ddYear.SelectedValue = Year(vDate)

        ' This runs only after all three dropdowns show the new date.
        fp_Refresh(False)
    End Sub

End Class
