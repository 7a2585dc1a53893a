' Writes a raw HTML table of billed and unbilled hours and expense totals for the employee passed
' as "path", covering today, the current week, two weeks and the current month.
' fp_GetQuickSummaryData works out each date range and calls ff_GetQuickSummaryData once per cell,
' sixteen times in all. That function builds a SUM query for the session's data provider, runs it
' on the session connection and formats the result. Both depend on the session values cnGlobal and
' gs_DataProvider.
Imports System.Web

Public Class GetSummary
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        fp_GetQuickSummary()
    End Sub

    Private Sub fp_GetQuickSummary()

        Dim lsHTML As String = ""
        Dim ldDateFrom, ldDateTo As Date
        ' Converting the short date string back to a Date gives today at midnight.
        ldDateFrom = Now.ToShortDateString

        lsHTML = "<table width='450' align='center' class='quickSummaryTable'><tr >"
        lsHTML = lsHTML & "<td colspan='3' width='225' align='left' style='color:#006699; font-family:'Trebuchet MS',Arial,Helvetica,sans-serif !important; font-size:small;'><u>Time Summary</u></td>"
        lsHTML = lsHTML & "<td colspan='3' width='225' align='left' style='color:#006699; font-family:'Trebuchet MS',Arial,Helvetica,sans-serif !important; font-size:small;'><u>Expense Summary</u></td></tr>"
        lsHTML = lsHTML & "<tr style='font-size:small; text-align:center; '><td></td>"
        lsHTML = lsHTML & "<td title='Billed Hours'><u>Billed</u></td><td title='Unbilled Hours'><u>Unbilled</u></td>"
        lsHTML = lsHTML & "<td></td><td title='Billed Expense'><u>Billed</u></td><td title='Unbilled Expense'><u>Unbilled</u></td></tr>"

        ' Today's range runs from 00:00:01 to 23:59:59 of the current date.
        lsHTML = lsHTML & "<tr><td>Today</td><td align='center'>" & ff_GetQuickSummaryData(ldDateFrom.AddSeconds(1), ldDateFrom.AddHours(23).AddMinutes(59).AddSeconds(59), Request("path"), " TEBillStatus='P'", "TimeSummary") & "</td><td align='center'>" & ff_GetQuickSummaryData(ldDateFrom.AddSeconds(1), ldDateFrom.AddHours(23).AddMinutes(59).AddSeconds(59), Request("path"), " TEBillStatus='N'", "TimeSummary") & "</td>"
        lsHTML = lsHTML & "<td>Today</td><td align='center'>" & ff_GetQuickSummaryData(ldDateFrom.AddSeconds(1), ldDateFrom.AddHours(23).AddMinutes(59).AddSeconds(59), Request("path"), " ELBilled='P'", "ExpenseSummary") & "</td><td align='center'>" & ff_GetQuickSummaryData(ldDateFrom.AddSeconds(1), ldDateFrom.AddHours(23).AddMinutes(59).AddSeconds(59), Request("path"), " ELBilled='N'", "ExpenseSummary") & "</td></tr>"

        '--------------------- Weekly
        ldDateFrom = DateAdd("d", -1 * Weekday(ldDateFrom) + gf_ConvertWeekDayToNumber(gf_GetSettings(HttpContext.Current.Session("cnGlobal"), "WEEK_WEEKBEGINDAY", System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.DayNames(0), False, "")), ldDateFrom)
        ' When the configured start day falls later in the week than today, the shift lands in the
        ' future, so it steps back a week. For example, on Monday (2) a value of 5 gives Thursday,
        ' which becomes the previous Thursday.
        If ldDateFrom > Now.Date Then ldDateFrom = ldDateFrom.AddDays(-7)
        ldDateTo = ldDateFrom.AddDays(6)

        lsHTML = lsHTML & "<tr><td >Weekly</td><td align='center'>" & ff_GetQuickSummaryData(ldDateFrom, ldDateTo, Request("path"), " TEBillStatus='P'", "TimeSummary") & "</td><td align='center'>" & ff_GetQuickSummaryData(ldDateFrom, ldDateTo, Request("path"), " TEBillStatus='N'", "TimeSummary") & "</td>"
        lsHTML = lsHTML & "<td >Weekly</td><td align='center'>" & ff_GetQuickSummaryData(ldDateFrom, ldDateTo, Request("path"), " ELBilled='P'", "ExpenseSummary") & "</td><td align='center'>" & ff_GetQuickSummaryData(ldDateFrom, ldDateTo, Request("path"), " ELBilled='N'", "ExpenseSummary") & "</td></tr>"
        '--------------------- Bi-Weekly

        lsHTML = lsHTML & "<tr><td>Bi-Weekly</td><td align='center'>" & ff_GetQuickSummaryData(ldDateFrom.AddDays(-7), ldDateTo, Request("path"), " TEBillStatus='P'", "TimeSummary") & "</td><td align='center'>" & ff_GetQuickSummaryData(ldDateFrom.AddDays(-7), ldDateTo, Request("path"), " TEBillStatus='N'", "TimeSummary") & "</td>"
        ' Both bi-weekly rows start seven days before the weekly start and end on the same day,
        ' covering fourteen days.
        lsHTML = lsHTML & "<td>Bi-Weekly</td><td align='center'>" & ff_GetQuickSummaryData(ldDateFrom.AddDays(-7), ldDateTo, Request("path"), " ELBilled='P'", "ExpenseSummary") & "</td><td align='center'>" & ff_GetQuickSummaryData(ldDateFrom.AddDays(-7), ldDateTo, Request("path"), " ELBilled='N'", "ExpenseSummary") & "</td></tr>"
        '--------------------- Month

        ldDateFrom = Now.ToShortDateString
        ldDateFrom = DateAdd("D", -1 * DatePart("D", ldDateFrom) + 1, ldDateFrom)  'set date to first of this month
        ' The next month's first day minus one day is the month's last day, for example 1 February
        ' gives 1 March, then the last day of February.
        ldDateTo = ldDateFrom.AddMonths(1)
        ldDateTo = ldDateTo.AddDays(-1) 'set date to end of this month

        lsHTML = lsHTML & "<tr><td>Month</td><td align='center'>" & ff_GetQuickSummaryData(ldDateFrom, ldDateTo, Request("path"), " TEBillStatus='P'", "TimeSummary") & "</td><td align='center'>" & ff_GetQuickSummaryData(ldDateFrom, ldDateTo, Request("path"), " TEBillStatus='N'", "TimeSummary") & "</td>"
        lsHTML = lsHTML & "<td>Month</td><td align='center'>" & ff_GetQuickSummaryData(ldDateFrom, ldDateTo, Request("path"), " ELBilled='P'", "ExpenseSummary") & "</td><td align='center'>" & ff_GetQuickSummaryData(ldDateFrom, ldDateTo, Request("path"), " ELBilled='N'", "ExpenseSummary") & "</td></tr></table>"

        Response.Write(lsHTML)
    End Sub

    ''' <summary>
    ''' Returns the formatted total for one cell. An exception, or an unknown summary type, yields
    ''' Nothing, which concatenates as an empty cell.
    ''' </summary>
    Private Function ff_GetQuickSummaryData(ByVal pDateFrom As Date, ByVal pDateTo As Date, ByVal pEmpID As String, ByVal pWhereClause As String, ByVal pSummaryType As String) As String

        Try
            Dim lsSQL As String
            Dim lsValue As String

            Select Case pSummaryType.ToUpper
                Case "TIMESUMMARY"
                    ' Single quotes in the employee ID are doubled, so the value stays inside its
                    ' SQL string literal.
                    lsSQL = "SELECT SUM(aHours) FROM TimeEntry where EmployeeID='" & Replace(pEmpID, "'", "''") & "' "
                    If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                        ' Jet takes dates between # delimiters; other providers get quoted
                        ' strings. BETWEEN includes both ends of the range.
                        lsSQL = lsSQL & "AND TEDate BETWEEN #" & MakeUSDATE(pDateFrom, False) & "# AND #" & MakeUSDATE(pDateTo, False) & "#"
                    Else
                        lsSQL = lsSQL & "AND TEDate BETWEEN '" & MakeUSDATE(pDateFrom, False) & "' AND '" & MakeUSDATE(pDateTo, False) & "'"
                    End If
                Case "EXPENSESUMMARY"
                    lsSQL = "SELECT SUM (ELUnits * ELCost) as ELCost FROM ExpenseLog where EmployeeID='" & Replace(pEmpID, "'", "''") & "' "
                    If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                        lsSQL = lsSQL & "AND ELDate BETWEEN #" & MakeUSDATE(pDateFrom, False) & "# AND #" & MakeUSDATE(pDateTo, False) & "#"
                    Else
                        lsSQL = lsSQL & "AND ELDate BETWEEN '" & MakeUSDATE(pDateFrom, False) & "' AND '" & MakeUSDATE(pDateTo, False) & "'"
                    End If
            End Select

            ' The caller's status filter is appended as it stands.
            lsSQL = lsSQL & " AND " & pWhereClause & ";"
            lsValue = gf_ExecuteQueryScalar(lsSQL, Session("cnGlobal"))
            ' An empty scalar, as SUM gives when no rows match, is replaced by zero built with the
            ' gs_decChar decimal character, so the formatters still receive a number.
            If lsValue = "" Then lsValue = "0" & gs_decChar & "0"

            Select Case pSummaryType.ToUpper
                Case "TIMESUMMARY"
                    ' Hours are shown with two decimals, and expenses as currency in the current
                    ' culture.
                    Return FormatNumber(lsValue, 2)
                Case "EXPENSESUMMARY"
                    Return FormatCurrency(lsValue, 2)
            End Select
        Catch ex As Exception

        End Try
    End Function

End Class
