' Handles the week grid's actions that fall outside a full reload: labelling the seven day column
' pairs, moving blank rows, printing reports, checking IDs against session lookup tables and
' reading fee schedule costs. Day columns come in pairs, a units column at index 4, 6 … 16 with
' its amount column right after it, and the header code relies on that layout. The refresh link
' and the weekends checkbox end by calling fp_Refresh, which rereads the database, while
' fp_ClearBlankRows rebinds from the dtNew table already in memory. Printing stores its selection
' formula in Session("ls_SelFormula") before opening the report viewer window.
Imports System.Drawing
Imports System.IO
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports SharedFunctions

Partial Public Class TimeExpense_SimpleEL
    Inherits System.Web.UI.Page

#Region "Flood Date in Grid"
    ''' <summary>
    ''' Labels the seven day pairs from the week start that GetDateFilter hands back through
    ''' ls_ELStartDate. The counter i counts days while s steps over column pairs, so day i lands in
    ''' columns 2i+4 and 2i+5. For a week starting on a Monday, Saturday is day 5 and Sunday day 6,
    ''' which stores 14 in tempSaturday and 16 in tempSunday. Any error, such as an unparsable start
    ''' date, is swallowed.
    ''' </summary>
    Private Sub fp_FloodDateInGrid()

        Dim ls_DateValue As String
        Dim dtEL As Date
        Dim i As Integer
        Dim s As Short
        Dim ld_dtELStart As Date
        Dim ls_SelectDatePart As String
        Dim ls_ELStartDate As String = ""
        ls_DateValue = gf_ConvertDateToString(Me.ddDay.SelectedValue, Me.ddMonth.SelectedValue, Me.ddYear.SelectedValue)
        ls_SelectDatePart = GetDateFilter("", ls_DateValue, False, ls_ELStartDate, "")
        Dim regularBackColor As Color
        Try
            ' With no start date the headers keep their previous text and colors.
            If ls_ELStartDate <> "" Then
                ld_dtELStart = ls_ELStartDate

                i = 0
                For s = 0 To 12 Step 2
                    dtEL = DateAdd(DateInterval.Day, i, ld_dtELStart)
                    Me.gridELSimple.Columns(s + 4).HeaderText = Format(dtEL, "ddd") & "<BR>" & _
                            DateAdd(DateInterval.Day, i, ld_dtELStart).Day
                    Me.gridELSimple.Columns(s + 5).HeaderText = Me.gridELSimple.Columns(s + 4).HeaderText
                    If dtEL.DayOfWeek = DayOfWeek.Saturday Or dtEL.DayOfWeek = DayOfWeek.Sunday Then
                        Me.gridELSimple.Columns(s + 4).HeaderStyle.ForeColor = Color.Firebrick
                        Me.gridELSimple.Columns(s + 5).HeaderStyle.ForeColor = Color.Firebrick
                        If dtEL.DayOfWeek = DayOfWeek.Saturday Then
                            ViewState("tempSaturday") = s + 4
                        Else
                            ViewState("tempSunday") = s + 4
                        End If
                    Else
                        ' regularBackColor holds the default empty Color, so a weekday header goes
                        ' back to the grid's default color after being red in an earlier week.
                        Me.gridELSimple.Columns(s + 4).HeaderStyle.ForeColor = regularBackColor
                        Me.gridELSimple.Columns(s + 5).HeaderStyle.ForeColor = regularBackColor
                    End If
                    i = i + 1
                Next s
            End If
        Catch ex As Exception
        End Try

    End Sub
#End Region

#Region "Bind Total"
    ''' <summary>
    ''' Names the total field the grid binds to: row units when the Units option is checked,
    ''' otherwise row cost, matching the RowTotal and RowTotalCost columns that fp_Refresh fills.
    ''' </summary>
    Public Function ff_BindTotal() As String
        If optUnits.Checked Then
            ff_BindTotal = "RowTotal"
        Else
            ff_BindTotal = "RowTotalCost"
        End If
    End Function
#End Region

#Region "Refresh"
    Protected Sub lnkRefresh_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkRefresh.Click

        fp_Refresh()

    End Sub

#End Region

#Region "Text Changed"
    ''' <summary>
    ''' Records which grid cell gets focus after the postback. The first 19 characters of the
    ''' ClientID cover gridELSimple_ctl, a two-digit row number and the underscore, and H0 or A0 is
    ''' appended for the units or amount view, so gridELSimple_ctl03_txtExpID becomes
    ''' gridELSimple_ctl03_H0 when Units is checked.
    ''' </summary>
    Protected Sub txtExpID_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
        Dim txt As TextBox = CType(sender, TextBox)
        Dim strFocus As String = txt.ClientID
        Dim ls_ID As String = ""
        If strFocus.StartsWith("gridELSimple_ctl") Then
            Dim FocusTrimmed As String = strFocus.Substring(0, 19)
            If optUnits.Checked Then
                ls_ID = FocusTrimmed.Insert(19, "H0")
            Else
                ls_ID = FocusTrimmed.Insert(19, "A0")
            End If
            Session("gs_STFocusID") = ls_ID.ToString()
        End If
    End Sub
#End Region

#Region "Format the Amount"
    ''' <summary>
    ''' DBNull or empty data gives an empty string so blank cells stay blank. Other data is
    ''' formatted as currency with Session("DecimalPlacesForAmounts") digits.
    ''' </summary>
    Protected Function formatAmount(ByVal data As Object) As String
        Dim amount As String = ""
        If data IsNot DBNull.Value AndAlso data <> "" Then
            amount = FormatCurrency(data, CInt(Session("DecimalPlacesForAmounts")))
        End If
        Return amount
    End Function
#End Region

#Region "Clear Blank Rows"
    Protected Sub lnkClearBlankRows_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkClearBlankRows.Click

        fp_ClearBlankRows()

    End Sub

    ''' <summary>
    ''' Walking backwards, each row with an empty RowTotal is removed and a new empty row is
    ''' appended, so the row count stays the same and blank rows gather at the bottom. Appended rows
    ''' sit above the current index, so the backward loop never visits them.
    ''' </summary>
    Private Sub fp_ClearBlankRows()
        Dim dr As DataRow = Nothing

        'Loop through and remove all of the blank rows
        For i As Integer = dtNew.Rows.Count - 1 To 0 Step -1
            If dtNew.Rows(i)("RowTotal").ToString() = "" Then
                dtNew.Rows.Remove(dtNew.Rows(i))
                dr = dtNew.NewRow
                dtNew.Rows.Add(dr)
                'Now add the new blank row
            End If
        Next

        ' Rebinds from the in-memory dtNew without rereading the database.
        Me.gridELSimple.DataSource = dtNew
        Me.gridELSimple.DataBind()

    End Sub

#End Region

#Region "Print Expense Log"
    Protected Sub lnkPrintEL1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrintEL1.Click
        fp_PrintReport("Employee\Employee Expenses.rpt")
    End Sub

    Protected Sub lnkPrintEL3_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrintEL3.Click
        fp_PrintReport("Project\Project Expense.rpt")
    End Sub
    Protected Sub lnkPrintEL4_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrintEL4.Click
        fp_PrintReport("Project\Project Expense(with memo).rpt")
    End Sub
    Protected Sub lnkPrintEL5_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrintEL5.Click
        fp_PrintReport("Project\Project Expense by Expense Code.rpt")
    End Sub

    ''' <summary>
    ''' Limits the report to the entered ID and the week around the chosen date, stores the formula
    ''' in the session, runs the report by path and opens Report_View.aspx in a popup when no error
    ''' text comes back. An empty report name returns at once.
    ''' </summary>
    Private Sub fp_PrintReport(Optional ByVal ls_report As String = "")

        Dim ls_SelFormula As String = ""
        Dim ls_ELStartDate As String
        Dim ls_ELEndDate As String
        Dim ls_DateValue As String
        '-- Printing
        Dim gs_RptName As String
        Dim ls_Extension As String

        Dim li_Ret As Short

        Dim ls_ErrMsg As String

        ls_DateValue = gf_ConvertDateToString(Me.ddDay.SelectedValue, Me.ddMonth.SelectedValue, Me.ddYear.SelectedValue)
        ls_ELStartDate = ""
        ls_ELEndDate = ""

        li_Ret = 0
        Dim s_Tmp() As String = Nothing
        Dim s_ReportDBs() As String = Nothing

        gs_RptName = ""
        Dim ls_FullRptName As String
        Dim strSearch As String
        Dim strTempTitle As String

        strSearch = "{?PARAM"

        ls_ErrMsg = ""

        'Get Selection formula
        If ls_report = "" Then
            Exit Sub
        End If

        ' Apostrophes are doubled because the ID sits inside single quotes in the formula, and the
        ' >= and <= pair on one value selects exactly that ID.
        Dim ls_EmpProj As String = Replace(txtEmpProj.Text.Trim, "'", "''")
        ls_SelFormula = "({ExpenseLog.EmployeeID} >= '" & ls_EmpProj & "' AND {ExpenseLog.EmployeeID} <= '" & ls_EmpProj & "')"

        'put screen selections into variables in order to
        'send to printing and selection functions

        'Expense Log Date range------------------
        GetDateFilter("Week", ls_DateValue, True, ls_ELStartDate, ls_ELEndDate)
        ls_SelFormula = ls_SelFormula & " AND ("
        ' Dates are passed as Date(year, month, day) built from the parsed parts, so the formula
        ' text does not depend on how the date string was formatted.
        ls_SelFormula = ls_SelFormula & "{ExpenseLog.ELDate} >= Date(" & CDate(ls_ELStartDate).Year & ", " & CDate(ls_ELStartDate).Month & ", " & CDate(ls_ELStartDate).Day & ") "
        ls_SelFormula = ls_SelFormula & " AND {ExpenseLog.ELDate} <= Date(" & CDate(ls_ELEndDate).Year & ", " & CDate(ls_ELEndDate).Month & ", " & CDate(ls_ELEndDate).Day & ") "
        ls_SelFormula = ls_SelFormula & ")"
        If ls_SelFormula <> "" Then
            Session("ls_SelFormula") = ls_SelFormula
        End If

        Try

            'set the report name
            gs_RptName = Session("ReportsPath") & "\" & ls_report
            ls_FullRptName = Path.GetFileNameWithoutExtension(gs_RptName)
            strTempTitle = ""

            'Rename the report title for the File
            strTempTitle = ls_FullRptName
            ' The title becomes the popup's window name, so spaces and punctuation are stripped,
            ' for example Project Expense(with memo) becomes ProjectExpensewithmemo.
            strTempTitle = Replace(strTempTitle, " ", "")
            strTempTitle = Replace(strTempTitle, "(", "")
            strTempTitle = Replace(strTempTitle, ")", "")
            strTempTitle = Replace(strTempTitle, "-", "")
            strTempTitle = Replace(strTempTitle, ",", "")
            strTempTitle = Replace(strTempTitle, "-", "")
            strTempTitle = Replace(strTempTitle, "&", "")
            strTempTitle = Replace(strTempTitle, "+", "")

            ls_ErrMsg = gp_PrintReportNET("PV", gs_RptName, ls_SelFormula, li_Ret, s_Tmp, s_ReportDBs, _
                                            "", True, "", False, Nothing, _
                                            "", False, False, _
                                            "", Nothing, "", _
                                            "")

            ' An empty return means success. The text False is a failure shown to nobody, and any
            ' other text appears in an alert, encoded for the JavaScript string.
            If ls_ErrMsg <> "" Then
                If ls_ErrMsg <> "False" Then
                    Page.ClientScript.RegisterClientScriptBlock(GetType(TC1_AJAX), "Alert Message", "<script language=Javascript> alert('" & System.Web.HttpUtility.JavaScriptStringEncode(ls_ErrMsg) & "' ); </script>")
                End If
            Else
                Page.ClientScript.RegisterClientScriptBlock(GetType(TC1_AJAX), "MyWin", "<script language=Javascript> var RptWnd=window.open('../ReportCenter/Report_View.aspx','" & strTempTitle & "','status=0,top=20,left=70,toolbar=0,height=800,scrollbars=1,resizable=1, width=900');RptWnd.focus();</script>")
            End If

        Catch ex As Exception

            gp_ExceptionHandler(ex)

        Finally

        End Try

        'put focus on cell after time expense refresh
        Session("gs_STFocusID") = "DoNotFocus"

    End Sub

#End Region

#Region "Check Expense id for validity"
    ''' <summary>
    ''' Treats pExpID as a prefix, so any row in ExpenseTableAJAX whose ID starts with it counts. An
    ''' exception, including a missing session table, returns True, so a lookup failure does not
    ''' reject the ID.
    ''' </summary>
    Protected Function IsExpenseIDValid(ByVal pExpID As String) As Boolean

        Dim rows() As DataRow

        Try
            rows = CType(Session("ExpenseTableAJAX"), DataTable).Select("ID LIKE '" & pExpID & "%'")
            If Not rows Is Nothing AndAlso rows.Length > 0 Then
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            Return True
        Finally
            rows = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Runs the same prefix check against ELSTProjectTableAJAX, with apostrophes doubled for the
    ''' filter expression. An empty ID matches every non-null ID.
    ''' </summary>
    Protected Function IsProjectIDValid(ByVal pProjID As String) As Boolean

        Dim rows() As DataRow

        Try
            rows = CType(Session("ELSTProjectTableAJAX"), DataTable).Select("ID LIKE '" & Replace(pProjID, "'", "''") & "%'")
            If Not rows Is Nothing AndAlso rows.Length > 0 Then
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            Return True
        Finally
            rows = Nothing
        End Try

    End Function
#End Region

    ''' <summary>
    ''' Finds the cost that the project's fee schedule sets for this employee and expense, matched
    ''' directly or through an expense group or employee group. Only the first matching row is used,
    ''' and CInt rounds it to even, so 12.5 gives 12 and 13.5 gives 14. The function returns -1 when
    ''' nothing matches or any step throws.
    ''' </summary>
    Private Function fp_CheckEfsCost(ByVal pEmployeeID As String, ByVal pProjectID As String, _
                                     ByVal pExpID As String) As Integer
        Dim dataReader_FE As OleDb.OleDbDataReader
        Dim sql As String = ""
        Dim FeeScheduleID As String
        Dim sqlCmd As New OleDb.OleDbCommand
        Dim intCost As Integer

        dataReader_FE = Nothing

        'get fee schedule id of project
        FeeScheduleID = gf_ExecuteQueryScalar("SELECT FSExpID FROM PROJECT " & _
                                            "WHERE ProjectID='" & Replace(pProjectID, "'", "''") & "';", _
                                            Session("cnGlobal"))

        'get cost
        Try
            sql = "SELECT fsd.FSExpID, fsd.ExpID, fsd.ExpCost, fsd.Amount, fsd.FSExpMarkup, fsd.Reimbursable, "
            sql += "fsd.EmployeeID, fsd.Tax1_Rate, fsd.Tax2_Rate, fsd.Tax3_Rate, fsd.EGID, fsd.XGID, "
            sql += "ExpenseGroupDetail.ExpID , EmployeeGroupDetail.EmployeeID "
            sql += " FROM Employee RIGHT JOIN (((FeeScheduleDetailExp AS fsd LEFT JOIN ExpenseGroupDetail "
            sql += "ON fsd.XGID = ExpenseGroupDetail.XGID) LEFT JOIN EmployeeGroupDetail ON "
            sql += "fsd.EGID = EmployeeGroupDetail.EGID) LEFT JOIN Employee AS Employee_1 ON "
            sql += "fsd.EmployeeID = Employee_1.EmployeeID) ON "
            sql += "Employee.EmployeeID = EmployeeGroupDetail.EmployeeID "
            sql += " WHERE ((FSExpID = ?) "
            sql += " AND ((fsd.ExpID = ? OR "
            sql += "ExpenseGroupDetail.ExpID = ?) AND "
            sql += "(fsd.EmployeeID = ? OR "
            sql += "EmployeeGroupDetail.EmployeeID = ?)));"

            With sqlCmd
                .CommandType = CommandType.Text
                .Connection = CType(Session("cnGlobal"), OleDb.OleDbConnection)
                .CommandText = sql
                ' OLE DB binds ? placeholders by position, so these five must keep the order of
                ' the ? marks, and their names play no part. A missing fee schedule ID is sent as
                ' an empty string.
                .Parameters.AddWithValue("FSExpID", If(FeeScheduleID, ""))
                .Parameters.AddWithValue("ExpID", Trim(pExpID))
                .Parameters.AddWithValue("GroupExpID", Trim(pExpID))
                .Parameters.AddWithValue("EmployeeID", Trim(pEmployeeID))
                .Parameters.AddWithValue("GroupEmployeeID", Trim(pEmployeeID))
                dataReader_FE = .ExecuteReader()
            End With

            Do While dataReader_FE.Read()
                intCost = CInt(CDbl(dataReader_FE("ExpCost")))
                Return intCost
            Loop

            Return -1

        Catch ex As Exception
            Return -1
        Finally
            ' The reader is closed and the command disposed whichever path the Try took.
            If dataReader_FE IsNot Nothing Then
                dataReader_FE.Close()
            End If
            sqlCmd.Dispose()
        End Try
    End Function

    Private Sub chkShowWeekends_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkShowWeekends.CheckedChanged

        If chkShowWeekends.Checked = True Then
            ' Stores the choice as 1 or 0 under SEL_SHOW_WEEKENDS for the upper-cased user ID,
            ' then reloads the grid.
            gf_WriteSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), "SEL_SHOW_WEEKENDS", "1", True, UCase(Session("gs_UserID")))
        Else
            gf_WriteSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), "SEL_SHOW_WEEKENDS", "0", True, UCase(Session("gs_UserID")))
        End If

        fp_Refresh()

    End Sub

End Class
