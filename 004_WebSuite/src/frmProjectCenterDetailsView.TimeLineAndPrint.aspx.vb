' Builds a twelve-month revenue and cost timeline chart for the project detail view, prints the
' project account report, and supplies the project filter that the timeline queries share. The
' timeline runs one UNION ALL query whose rows (billings, payments, time-entry revenue, expense
' cost) are pivoted into month columns and then copied point by point into the chart's series. The
' project filter depends on the hidden project ID and the cumulate checkbox. When the checkbox is
' visible and checked, fp_GetAllSubProjects walks the parent-child hierarchy recursively, and the
' clause ORs every project in that subtree. The SQL dialect switches on the session data provider:
' IIF for JET, CASE WHEN otherwise.
Imports System.Data.OleDb
Imports System.Drawing
Imports System.IO
Imports System.Web.UI
Imports System.Web.UI.DataVisualization.Charting
Imports System.Web.UI.WebControls
Imports CrystalDecisions.Web

Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared


Partial Public Class ProjectCenter_frmProjectCenterDetailsView
    Inherits System.Web.UI.Page

#Region "Project Detail TimeLine"
    ''' <summary>
    ''' Fills cht_TimeLine with monthly series for the twelve months before the current month. A
    ''' null result table or any exception hides the chart instead of raising.
    ''' </summary>
    Private Sub fp_ProjectTimeLine(ByVal bIsBudgetComparison As Boolean)
        Try
            Dim m_dtTime As New Data.DataTable

            Dim dsRevenueData As New ArrayList
            Dim dsMonthList As New ArrayList
            Dim dsYearList As New ArrayList
            Dim dblLast_Mnth_Exp As Double

            Dim m_Mnths As Integer = 12
            ' The bound works out to 12 - 1, so m_Mn_Ctr runs 0..11, stepping forward from the
            ' date twelve months back. If today falls in March, the months run from March of last
            ' year through February, and the current month is excluded. The three lists stay
            ' index-aligned: month number, MMM label and year for the same month.
            For m_Mn_Ctr As Integer = 0 To Math.Abs(DateDiff(DateInterval.Month, DateAdd(DateInterval.Month, m_Mnths, Today), Today)) - 1
                dsRevenueData.Add(DateAdd(DateInterval.Month, m_Mn_Ctr, DateAdd(DateInterval.Month, -m_Mnths, Today)).Month)
                dsMonthList.Add(DateAdd(DateInterval.Month, m_Mn_Ctr, DateAdd(DateInterval.Month, -m_Mnths, Today)).ToString("MMM"))
                dsYearList.Add(DateAdd(DateInterval.Month, m_Mn_Ctr, DateAdd(DateInterval.Month, -m_Mnths, Today)).Year)
            Next

            'BILLincluded Mode
            Dim QueryStr_LastMonth As String
            Dim TEAMT As String
            If Session("gs_DataProvider").ToUpper = "JET" Then
                QueryStr_LastMonth = "SELECT SUM(IIF(TimeExpense.DataTbl='TE',TEHours*TEBillRate,Amount)) FROM TimeExpense "
            Else
                QueryStr_LastMonth = "SELECT SUM(CASE WHEN TimeExpense.DataTbl='TE'THEN (TEHours*TEBillRate) ELSE Amount END) FROM TimeExpense "
            End If
            ' Stepping back Today.Day days from the date twelve months ago lands on the last day
            ' of the month before the window. The sum therefore covers 'TE' rows as hours times
            ' bill rate, and other rows by Amount, dated before the charted months.
            QueryStr_LastMonth += "WHERE TEDate <= " & MakeUSDATE(DateAdd(DateInterval.Day, -Today.Day, DateAdd(DateInterval.Month, -m_Mnths, Today)), False) & " AND " & fp_ProjectIDStringInWhereClause("ProjectID")

            TEAMT = gf_ExecuteQueryScalar(QueryStr_LastMonth, CType(Session("cnGlobal"), OleDbConnection))

            ' If the scalar comes back as an empty string, dblLast_Mnth_Exp keeps its default of
            ' zero.
            If TEAMT <> "" Then
                dblLast_Mnth_Exp = CDbl(TEAMT)
            End If


            Dim strSQLDT As String
            ''3.Billings
            strSQLDT = "SELECT 'Billing',"
            For m As Integer = 0 To dsRevenueData.Count - 1
                If Session("gs_DataProvider").ToUpper = "JET" Then
                    strSQLDT += "SUM(IIF(MONTH((InvoiceDate))=" & dsRevenueData(m) & " AND YEAR((InvoiceDate))=" & dsYearList(m) & ",(TransactionInvBillAmt),0)) AS [" & dsMonthList(m) & "], "
                Else
                    strSQLDT += "SUM(CASE WHEN MONTH(InvoiceDate)=" & dsRevenueData(m) & " AND YEAR(InvoiceDate)=" & dsYearList(m) & " THEN (TransactionInvBillAmt) ELSE 0 END) AS [" & dsMonthList(m) & "], "
                End If
            Next
            ' Removing from the last comma strips it and the trailing space, so FROM can follow
            ' the final alias. The same trim closes each of the other three SELECTs.
            strSQLDT = strSQLDT.Remove(strSQLDT.LastIndexOf(","))
            ' Billings are transactions with no payment attached and an invoice number other than
            ' '0', dated by InvoiceDate.
            strSQLDT += "FROM Transactiontable WHERE " & fp_ProjectIDStringInWhereClause("ProjectID") & " AND PayID IS NULL AND TransactionInvNum <> '0'  "


            ''4.Collections
            strSQLDT += "UNION ALL "
            strSQLDT += "SELECT 'Payments',"
            For m As Integer = 0 To dsRevenueData.Count - 1
                If Session("gs_DataProvider").ToUpper = "JET" Then
                    strSQLDT += "SUM(IIF(MONTH((PayDate))=" & dsRevenueData(m) & " AND YEAR((PayDate))=" & dsYearList(m) & ",(PayAmt),0)) AS [" & dsMonthList(m) & "], "
                Else
                    strSQLDT += "SUM(CASE WHEN MONTH(PayDate)=" & dsRevenueData(m) & " AND YEAR(PayDate)=" & dsYearList(m) & " THEN (PayAmt) ELSE 0 END) AS [" & dsMonthList(m) & "], "
                End If
            Next
            strSQLDT = strSQLDT.Remove(strSQLDT.LastIndexOf(","))
            ' Payments come from transactions joined to their Payment record and are dated by
            ' PayDate.
            strSQLDT += "FROM TransactionTable INNER JOIN Payment ON TransactionTable.PayID=Payment.PayID WHERE " & fp_ProjectIDStringInWhereClause("ProjectID") & " "

            ''Revenue from Time (BillRate)
            strSQLDT += "UNION ALL "
            strSQLDT += "SELECT 'Time Entries',"
            For m As Integer = 0 To dsRevenueData.Count - 1
                If Session("gs_DataProvider").ToUpper = "JET" Then
                    strSQLDT += "SUM(IIF(MONTH((TEDate))=" & dsRevenueData(m) & " AND YEAR((TEDate))=" & dsYearList(m) & ",(TEHours*TEBillRate),0)) AS [" & dsMonthList(m) & "], "
                Else
                    strSQLDT += "SUM(CASE WHEN MONTH(TEDate)=" & dsRevenueData(m) & " AND YEAR(TEDate)=" & dsYearList(m) & " THEN (TEHours*TEBillRate) ELSE 0 END) AS [" & dsMonthList(m) & "], "
                End If
            Next
            strSQLDT = strSQLDT.Remove(strSQLDT.LastIndexOf(","))
            ' Time-entry revenue is hours times bill rate for rows flagged 'TE'.
            strSQLDT += "FROM TimeExpense WHERE " & fp_ProjectIDStringInWhereClause("ProjectID") & " AND DataTbl='TE'  "

            ''Expenses - Cost
            strSQLDT += "UNION ALL "
            strSQLDT += "SELECT 'Expenses',"
            For m As Integer = 0 To dsRevenueData.Count - 1
                If Session("gs_DataProvider").ToUpper = "JET" Then
                    strSQLDT += "SUM(IIF(MONTH((TEDate))=" & dsRevenueData(m) & " AND YEAR((TEDate))=" & dsYearList(m) & ",(TEHours*TECostRate),0)) AS [" & dsMonthList(m) & "], "
                Else
                    strSQLDT += "SUM(CASE WHEN MONTH(TEDate)=" & dsRevenueData(m) & " AND YEAR(TEDate)=" & dsYearList(m) & " THEN (TEHours*TECostRate) ELSE 0 END) AS [" & dsMonthList(m) & "], "
                End If
            Next
            strSQLDT = strSQLDT.Remove(strSQLDT.LastIndexOf(","))
            ' Expense cost is hours times cost rate for rows flagged 'EL'.
            strSQLDT += "FROM TimeExpense WHERE " & fp_ProjectIDStringInWhereClause("ProjectID") & " AND DataTbl='EL'  "

            m_dtTime = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), strSQLDT, 1, 10, fs_MaxRecords, True)

            If Not m_dtTime Is Nothing Then
                ' After the label column is removed, column y is month y of the window and matches
                ' point y of each series. Rows are read in the order returned, and row m fills
                ' series m.
                m_dtTime.Columns.Remove(m_dtTime.Columns(0))
                cht_TimeLine.DataSource = m_dtTime
                Dim m_Val As Double = 0.0
                If m_dtTime.Rows.Count > 0 Then
                    For m As Integer = 0 To m_dtTime.Rows.Count - 1
                        For y As Integer = 0 To 11
                            ' Appending an empty string turns a DBNull sum (a month with no
                            ' matching rows) into "", so such months plot as zero through the else
                            ' branch. The bound 11 matches the twelve month columns.
                            If m_dtTime.Rows(m).Item(y) & "" <> "" Then
                                cht_TimeLine.Series(m).Points(y).YValues = New Double() {CDbl(m_dtTime.Rows(m).Item(y))}
                                ' SetValueXY labels the point with the column's MMM name, and the
                                ' tooltip shows the amount in the current culture's currency
                                ' format.
                                cht_TimeLine.Series(m).Points(y).SetValueXY(m_dtTime.Columns(y).ToString, CDbl(m_dtTime.Rows(m).Item(y)))
                                cht_TimeLine.Series(m).Points(y).ToolTip = Format(CDbl(m_dtTime.Rows(m).Item(y)), "Currency")
                            Else
                                cht_TimeLine.Series(m).Points(y).YValues = New Double() {m_Val}
                                cht_TimeLine.Series(m).Points(y).SetValueXY(m_dtTime.Columns(y).ToString, m_Val)
                                cht_TimeLine.Series(m).Points(y).ToolTip = Format(m_Val, "Currency")
                            End If
                        Next
                    Next
                End If

                cht_TimeLine.ChartAreas("MainChartArea").AxisX.MajorGrid.Enabled = False
                cht_TimeLine.ChartAreas("MainChartArea").AxisY.MajorGrid.LineColor = Drawing.Color.AntiqueWhite

                cht_TimeLine.DataBind()
            Else
                cht_TimeLine.Visible = False
            End If
        Catch ex As Exception
            cht_TimeLine.Visible = False
        End Try
    End Sub

#End Region

#Region "Project Account Report Print"
    Protected Sub Linkbutton1_Click(sender As Object, e As EventArgs) Handles Linkbutton1.Click
        ' btnPrint_Click never reads its sender or event arguments, so passing Nothing runs the
        ' same print path as the image button.
        btnPrint_Click(Nothing, Nothing)
    End Sub

    Protected Sub btnPrint_Click(sender As Object, e As System.Web.UI.ImageClickEventArgs) Handles btnPrint.Click
        ''DEFINE FORMULAS
        Dim strFormula(0) As String
        Dim strFValues(0) As String
        Dim g_RptID As Short = 0

        Dim rptFileName As String = ""
        Dim msg As String = ""
        Dim RptTitle As String


        Try
            Dim strCriteria As String
            Dim sSql As String

            ' If any project names this one as its parent, the report is filtered on
            ' ParentProjectID; otherwise it is filtered on ProjectID. Both selection formulas use
            ' Crystal's brace field syntax with equal lower and upper bounds, which amounts to an
            ' exact match. Single quotes in the ID are doubled.
            sSql = "SELECT COUNT(*) FROM PROJECT WHERE Project.ParentProjectID='" & Replace(hdnprojid.Value, "'", "''") & "'"

            If Integer.Parse(gf_ExecuteQueryScalar(sSql, CType(Session("cnGlobal"), OleDbConnection))) > 0 Then

                strCriteria = "({Project.ParentProjectID} >= '" & Replace(hdnprojid.Value, "'", "''") & "' AND {Project.ParentProjectID} <= '" & Replace(hdnprojid.Value, "'", "''") & "')"

            Else

                strCriteria = "({Project.ProjectID} >= '" & Replace(hdnprojid.Value, "'", "''") & "' AND {Project.ProjectID} <= '" & Replace(hdnprojid.Value, "'", "''") & "')"

            End If

            Dim sWindowName As String

            ''2.Get Rpt Name
            rptFileName = Session("ReportsPath") & "\Project\Project Account Tab.rpt"

            ' The title is the file name without folder or extension, 'Project Account Tab' here.
            ' The window name strips spaces, parentheses, hyphens, commas, ampersands and plus
            ' signs from that title, giving 'ProjectAccountTab'.
            RptTitle = Path.GetFileNameWithoutExtension(rptFileName)

            sWindowName = RptTitle

            sWindowName = Replace(sWindowName, " ", "")
            sWindowName = Replace(sWindowName, "(", "")
            sWindowName = Replace(sWindowName, ")", "")
            sWindowName = Replace(sWindowName, "-", "")
            sWindowName = Replace(sWindowName, ",", "")
            sWindowName = Replace(sWindowName, "-", "")
            sWindowName = Replace(sWindowName, "&", "")
            sWindowName = Replace(sWindowName, "+", "")

            Dim lstrAppName As String = "PV"
            Dim lstrFHandle As String = ""
            Dim larrNoteDocuments As Boolean = False

            Dim lstrCMTitle As String = ""
            Dim larrCMDocuments As Boolean = False

            Dim lstrESTitle As String = ""
            Dim larrESDocuments As Boolean = False

            Dim lbnlHasDrillDown As Boolean = False
            Dim lstrQryStr As String = ""

            Dim lstrSubTitle As String = ""
            Dim lstrSubTitle1 As String = ""

            'PRINT REPORT
            msg = mdlReports.gp_PrintReportNET(lstrAppName, rptFileName, strCriteria, g_RptID, strFormula, _
                        strFValues, lstrFHandle, larrNoteDocuments, lstrCMTitle, larrCMDocuments, _
                        , lstrESTitle, larrESDocuments, lbnlHasDrillDown, lstrQryStr, , lstrSubTitle, lstrSubTitle1)

            ' The arguments are reset to their starting values before the second call, which
            ' passes RptTitle where the first call passed the full file path. Only the first
            ' call's message decides what the page does next.
            lstrAppName = "PV"
            lstrFHandle = ""
            larrNoteDocuments = False

            lstrCMTitle = ""
            larrCMDocuments = False

            lstrESTitle = ""
            larrESDocuments = False

            lbnlHasDrillDown = False
            lstrQryStr = ""

            lstrSubTitle = ""
            lstrSubTitle1 = ""

            'PRINT REPORT
            mdlReports.gp_PrintReportNET(lstrAppName, RptTitle, strCriteria, g_RptID, strFormula, _
                        strFValues, lstrFHandle, larrNoteDocuments, lstrCMTitle, larrCMDocuments, _
                        , lstrESTitle, larrESDocuments, lbnlHasDrillDown, lstrQryStr, , lstrSubTitle, lstrSubTitle1)

            ' An empty message opens Report_View.aspx in a popup named sWindowName. The literal
            ' "False" registers no script at all. Any other text is shown as a JavaScript-encoded
            ' alert.
            If msg <> "" Then
                If msg <> "False" Then
                    Page.ClientScript.RegisterClientScriptBlock(GetType(Employee_EmployeeView), "Alert Message", "<script language=Javascript> alert('" + System.Web.HttpUtility.JavaScriptStringEncode(msg) + "' ); </script>")
                End If
            Else
                Page.ClientScript.RegisterClientScriptBlock(GetType(Employee_EmployeeView), "MyWin", "<script language=Javascript> var RptWnd=window.open('../ReportCenter/Report_View.aspx','" + sWindowName + "','status=0,top=20,left=70,toolbar=0,height=800,scrollbars=1,resizable=1, width=900');RptWnd.focus();</script>")
            End If

        Catch ex As Exception
            ' Any exception, including a non-numeric count reaching Integer.Parse, is shown to the
            ' user as an alert rather than propagated.
            Page.ClientScript.RegisterClientScriptBlock(GetType(Employee_EmployeeView), "Alert Message", "<script language=Javascript> alert('" + System.Web.HttpUtility.JavaScriptStringEncode(ex.Message) + "' ); </script>")
        Finally
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' This link and ImageButton1 both route to cmdClose_Click, so closing behaves the same from
    ''' either control.
    ''' </summary>
    Protected Sub lnk_return_Click(sender As Object, e As EventArgs) Handles lnk_return.Click
        cmdClose_Click(Nothing, Nothing)
    End Sub

    Protected Sub ImageButton1_Click(sender As Object, e As ImageClickEventArgs) Handles ImageButton1.Click
        cmdClose_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Builds the project filter used by each query in fp_ProjectTimeLine. For root P1 with
    ''' sub-projects P2 and P3 and cumulation on, it yields (ProjectID='P1' OR ProjectID='P2' OR
    ''' ProjectID='P3'); with cumulation off, it yields ProjectID='P1'. Single quotes in IDs are
    ''' doubled for the SQL literal.
    ''' </summary>
    Private Function fp_ProjectIDStringInWhereClause(pProjectIDField As String)
        Dim fs_Where As String = String.Empty
        Dim aSubProjects() As String
        Dim i As Integer

        Try
            ' Cumulation applies only while the checkbox is both shown and checked. The
            ' single-project branch trims the hidden ID; the subtree branch passes it untrimmed.
            If chkCumulateOverView.Visible AndAlso chkCumulateOverView.Checked Then
                aSubProjects = fp_GetAllSubProjects(hdnprojid.Value).ToString.Split(Chr(254))

                For i = 0 To aSubProjects.Length - 1
                    fs_Where &= pProjectIDField & "='" & Replace(aSubProjects(i), "'", "''") & "' OR "
                Next
                ' Cutting at the last " OR " drops the trailing connector. Wrapping the list in
                ' parentheses keeps the OR group from binding with the AND conditions that callers
                ' append. Any exception is swallowed, and whatever text was built so far, possibly
                ' empty, is returned.
                fs_Where = "(" & fs_Where.Remove(fs_Where.LastIndexOf(" OR ")) & ")"
            Else
                fs_Where &= pProjectIDField & "='" & Replace(hdnprojid.Value.Trim, "'", "''") & "'"
            End If
        Catch ex As Exception

        End Try

        Return fs_Where
    End Function


    ''' <summary>
    ''' Walks the hierarchy depth first, returning the given ID followed by each child's subtree,
    ''' all joined with Chr(254). If P1 has children P2 and P3, and P2 has child P4, the result
    ''' holds P1, P2, P4, P3, with children in the order the query returns them. A project with no
    ''' children returns just its own ID.
    ''' </summary>
    Private Function fp_GetAllSubProjects(strRootProject As String)
        Dim iCount As Integer
        Dim i As Integer
        Dim sReturnvalue As String
        Dim sSql As String
        Dim tblProjects As New DataTable

        sReturnvalue = strRootProject

        sSql = "Select ProjectID from Project where ParentProjectID = '" & Replace(strRootProject, "'", "''") & "'"
        tblProjects = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), sSql, 1, 10, fs_MaxRecords, True)

        iCount = tblProjects.Rows.Count

        If iCount > 0 Then
            For i = 0 To iCount - 1 Step 1
                sReturnvalue = sReturnvalue & Chr(254) & fp_GetAllSubProjects(tblProjects.Rows(i).Item("ProjectID"))
            Next
        End If
        Return sReturnvalue
    End Function

    ''' <summary>
    ''' Reports whether any project names the trimmed hidden ID as its parent, checking the same
    ''' column as the count query in btnPrint_Click.
    ''' </summary>
    Private Function fp_GetchildProjects() As Boolean
        Dim iCount As Integer
        Dim sSql As String
        Dim tblProjects As New DataTable

        sSql = "Select ProjectID from Project where ParentProjectID = '" & Replace(hdnprojid.Value.Trim, "'", "''") & "'"
        tblProjects = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), sSql, 1, 10, fs_MaxRecords, True)

        iCount = tblProjects.Rows.Count

        If iCount > 0 Then
            Return True
        Else
            Return False
        End If


    End Function

    ''' <summary>
    ''' Redraws the overview comparison chart whenever the cumulate checkbox changes. The same
    ''' checkbox decides whether fp_ProjectIDStringInWhereClause includes sub-projects.
    ''' </summary>
    Protected Sub chkCumulateOverView_CheckedChanged(sender As Object, e As EventArgs) Handles chkCumulateOverView.CheckedChanged
        fp_OverviewComparionChart(False)
    End Sub

    Private Sub ddl_type_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ddl_type.SelectedIndexChanged
        ' The label is set before the refresh, and refresh errors are swallowed, so the label
        ' shows the new type even if the totals fail to refresh.
        lblComparisonType.Text = ddl_type.SelectedItem.Text
        Try
            fp_RefreshComparisonTotals()
        Catch ex As Exception

        End Try
    End Sub

End Class
