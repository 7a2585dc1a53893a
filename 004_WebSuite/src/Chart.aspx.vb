' Builds a one-month chart of an employee's daily hours, split into two series, for the employee
' whose ID arrives in the query string. Page_Load counts the current user's reports and derives
' the first and last day of the current month. It stops without binding the chart if the user may
' not view the requested employee. It then picks a SQL dialect from the session data provider and
' one of two splits (billable flag or billed status), sets up and renames both chart series, and
' binds the query result to Chart2.
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Public Class Chart
    Inherits System.Web.UI.Page

    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents Chart2 As Global.System.Web.UI.DataVisualization.Charting.Chart

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        'Put user code to initialize the page here
        Dim cboYear As Integer
        Dim cboMonth As Integer
        Dim cboStartDay As Integer
        Dim strEndDate, iMangID As String
        Dim strStartDate As DateTime
        Dim dEndDate As DateTime
        Dim iCount As Double

        Dim strdate1, strEDate As DateTime
        Dim strDate As String
        Dim strSQL As String
        Dim strUserID As String

        'See if there are any rcords in Employee DB

        strUserID = Replace(CStr(Session("gs_UserID")), "'", "''")
        ' Counts other employees whose manager is the current user; a count of zero later selects
        ' the billable/non-billable split instead of billed/unbilled.
        iCount = gf_ExecuteQueryScalar("SELECT COUNT(*) FROM Employee " & _
            "WHERE EmpManager='" & strUserID & "' AND EmployeeID <> '" & strUserID & "'", _
            Session("cnGlobal"), "")

        strDate = Now.ToShortDateString

        strdate1 = strDate

        strDate = Now.ToShortDateString

        strEDate = strDate

        ' DatePart with "D" gives the day of the month, so this steps back that many days less one
        ' to reach the 1st: for the 17th it subtracts 16 days.
        strStartDate = DateAdd("D", -1 * (DatePart("D", strEDate, Microsoft.VisualBasic.FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) - 1), strEDate)

        ' One month after the 1st, minus one day, is the month's last day: 1 March gives 1 April,
        ' then 31 March.
        dEndDate = strStartDate.AddMonths(1)
        dEndDate = dEndDate.AddDays(-1)

        iMangID = Request.QueryString("ID") & ""
        iMangID = Replace(iMangID, "'", "''")

        ' Unless the user is SUPERVISOR or is viewing their own ID (compared case-insensitively),
        ' the requested employee must report to the user; otherwise the handler returns before the
        ' chart gets any data source.
        If Session("gs_UserID").ToString.ToUpper <> "SUPERVISOR" And String.Compare(iMangID, strUserID, True) <> 0 Then
            If CDbl(gf_ExecuteQueryScalar("SELECT COUNT(*) FROM Employee " & _
                "WHERE EmployeeID='" & iMangID & "' AND EmpManager='" & strUserID & "'", _
                Session("cnGlobal"), "")) = 0 Then
                Exit Sub
            End If
        End If

        strSQL = ""

        ' Non-supervisors with no reports see the TEBill flag split (-1 counted as the first
        ' series, 0 as the second); everyone else sees the TEBillStatus/ELBilled split on 'P' and
        ' 'N'.
        If iCount = 0 And Session("gs_UserID").ToString.ToUpper <> "SUPERVISOR" Then
            If Session("gs_DataProvider").ToUpper = "JET" Then
                ' The inner query totals hours per employee per date, and the left join repeats
                ' that day's row once per matching expense. The outer MAX therefore keeps each
                ' daily total instead of multiplying it, while expense costs are summed.
                strSQL = "SELECT MAX(PTETOTAL) AS PTETOTAL, MAX(NTETOTAL) AS NTETOTAL, MAX(TEDate) AS TEDate, SUM(IIF(ExpenseLog.ELBillable=-1,(ELUnits * ELCost),0)) as PELCost, SUM(IIF(ExpenseLog.ELBillable=0,(ELUnits * ELCost),0)) as NELCost, MAX(ELDate) AS ELDate   FROM (SELECT EmployeeID, TEDate, SUM(IIF(TEBill=-1,aHours,0)) AS PTETOTAL, SUM(IIF(TEBill=0,aHours,0)) AS NTETOTAL FROM TimeEntry GROUP BY EmployeeID, TEDate) AS TimeEntry "
            Else
                strSQL = "SELECT MAX(PTETOTAL) AS PTETOTAL, MAX(NTETOTAL) AS NTETOTAL, MAX(TEDate) AS TEDate, SUM(CASE WHEN ExpenseLog.ELBillable=-1 THEN (ELUnits * ELCost) ELSE 0 END) as PELCost, SUM(CASE WHEN ExpenseLog.ELBillable=0 THEN (ELUnits * ELCost) ELSE 0 END) as NELCost, MAX(ELDate) AS ELDate   FROM (SELECT EmployeeID, TEDate, SUM(CASE WHEN TEBill=-1 THEN aHours ELSE 0 END) AS PTETOTAL, SUM(CASE WHEN TEBill=0 THEN aHours ELSE 0 END) AS NTETOTAL FROM TimeEntry GROUP BY EmployeeID, TEDate) AS TimeEntry "
            End If
            strSQL = strSQL & " LEFT JOIN ExpenseLog ON (ExpenseLog.EmployeeID = TimeEntry.EmployeeID AND ExpenseLog.ELDate = TimeEntry.TEDate) where TimeEntry.EmployeeID='" & iMangID & "' "
            If Session("gs_DataProvider").ToString.ToUpper = "JET" Then

                ' Jet needs dates wrapped in # while other providers take quoted strings; a row
                ' qualifies if either its time-entry date or its expense date falls in the month.
                strSQL = strSQL & "AND (TEDate BETWEEN #" & MakeUSDATE(strStartDate, False) & "# AND #" & MakeUSDATE(dEndDate, False) & "#  OR "

                strSQL = strSQL & " ELDate BETWEEN #" & MakeUSDATE(strStartDate, False) & "# AND #" & MakeUSDATE(dEndDate, False) & "#)   "

            Else

                strSQL = strSQL & "AND (TEDate BETWEEN '" & MakeUSDATE(strStartDate, False) & "' AND '" & MakeUSDATE(dEndDate, False) & "' OR "

                strSQL = strSQL & " ELDate BETWEEN '" & MakeUSDATE(strStartDate, False) & "' AND '" & MakeUSDATE(dEndDate, False) & "') "
            End If

            strSQL = strSQL & " GROUP BY TEDate, ELDate ;"
            ' The series are looked up by their designer names before Name is reassigned below;
            ' once renamed they can no longer be found as PTETOTAL or NTETOTAL.
            Chart2.Series("PTETOTAL").XValueMember = "TEDate"
            Chart2.Series("PTETOTAL").YValueMembers = "PTETOTAL"
            Chart2.Series("PTETOTAL").ToolTip = "Billable Time Entry Hours"
            Chart2.Series("PTETOTAL").Name = "Billable Hours"

            Chart2.Series("NTETOTAL").XValueMember = "TEDate"
            Chart2.Series("NTETOTAL").YValueMembers = "NTETOTAL"
            Chart2.Series("NTETOTAL").ToolTip = "Non-Billable Time Entry Hours"
            Chart2.Series("NTETOTAL").Name = "Non-Billable Hours"


        Else
            If Session("gs_DataProvider").ToUpper = "JET" Then
                strSQL = "SELECT MAX(PTETOTAL) AS PTETOTAL, MAX(NTETOTAL) AS NTETOTAL, MAX(TEDate) AS TEDate, SUM(IIF(ExpenseLog.ELBilled='P',(ELUnits * ELCost),0)) as PELCost, SUM(IIF(ExpenseLog.ELBilled='N',(ELUnits * ELCost),0)) as NELCost, MAX(ELDate) AS ELDate   FROM (SELECT EmployeeID, TEDate, SUM(IIF(TEBillStatus='P',aHours,0)) AS PTETOTAL, SUM(IIF(TEBillStatus='N',aHours,0)) AS NTETOTAL FROM TimeEntry GROUP BY EmployeeID, TEDate) AS TimeEntry "
            Else
                strSQL = "SELECT MAX(PTETOTAL) AS PTETOTAL, MAX(NTETOTAL) AS NTETOTAL, MAX(TEDate) AS TEDate, SUM(CASE WHEN ExpenseLog.ELBilled='P' THEN (ELUnits * ELCost) ELSE 0 END) as PELCost, SUM(CASE WHEN ExpenseLog.ELBilled='N' THEN (ELUnits * ELCost) ELSE 0 END) as NELCost, MAX(ELDate) AS ELDate   FROM (SELECT EmployeeID, TEDate, SUM(CASE WHEN TEBillStatus='P' THEN aHours ELSE 0 END) AS PTETOTAL, SUM(CASE WHEN TEBillStatus='N' THEN aHours ELSE 0 END) AS NTETOTAL FROM TimeEntry GROUP BY EmployeeID, TEDate) AS TimeEntry "
            End If
            strSQL = strSQL & " LEFT JOIN ExpenseLog ON (ExpenseLog.EmployeeID = TimeEntry.EmployeeID AND ExpenseLog.ELDate = TimeEntry.TEDate) where TimeEntry.EmployeeID='" & iMangID & "' "
            If Session("gs_DataProvider").ToString.ToUpper = "JET" Then

                strSQL = strSQL & "AND (TEDate BETWEEN #" & MakeUSDATE(strStartDate, False) & "# AND #" & MakeUSDATE(dEndDate, False) & "#  OR "

                strSQL = strSQL & " ELDate BETWEEN #" & MakeUSDATE(strStartDate, False) & "# AND #" & MakeUSDATE(dEndDate, False) & "#)  "

            Else

                strSQL = strSQL & "AND (TEDate BETWEEN '" & MakeUSDATE(strStartDate, False) & "' AND '" & MakeUSDATE(dEndDate, False) & "' OR "

                strSQL = strSQL & " ELDate BETWEEN '" & MakeUSDATE(strStartDate, False) & "' AND '" & MakeUSDATE(dEndDate, False) & "') "
            End If

            strSQL = strSQL & " GROUP BY TEDate, ELDate ;"
            ' Same series wiring as the other branch, labelled billed and unbilled because the
            ' sums here follow status codes instead of the billable flag.
            Chart2.Series("PTETOTAL").XValueMember = "TEDate"
            Chart2.Series("PTETOTAL").YValueMembers = "PTETOTAL"
            Chart2.Series("PTETOTAL").ToolTip = "Billed Time Entry Hours"
            Chart2.Series("PTETOTAL").Name = "Billed Hours"

            Chart2.Series("NTETOTAL").XValueMember = "TEDate"
            Chart2.Series("NTETOTAL").YValueMembers = "NTETOTAL"
            Chart2.Series("NTETOTAL").ToolTip = "Unbilled Time Entry Hours"
            Chart2.Series("NTETOTAL").Name = "Unbilled Hours"

        End If
        ' Both series read columns of this one table; PELCost and NELCost are also returned, but
        ' no series set up here reads them.
        Chart2.DataSource = gf_GetDataTable2(Session("cnGlobal"), strSQL)
        Chart2.DataBind()

    End Sub

End Class
