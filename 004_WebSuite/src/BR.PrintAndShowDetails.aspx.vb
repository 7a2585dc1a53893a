' Builds the bill review details report and the per-project time and expense drill-down for the br
' page. fp_PrintReport turns the from/to text boxes into Crystal Date(...) parameters. It then
' builds a record selection formula from the grid's chosen project IDs and the current
' BR_SessionGUID, passes both to gp_PrintReportNET, and either shows its message or opens
' Report_View.aspx. fp_SetDateForAutoBilling fills the same two text boxes from the database and
' the query string. ShowTimeDetails and ShowExpenseDetails load one project's units with status
' 'L' into the shared gridTEDetails and swap the visible panels. They record the row and mode in
' hidden fields, which fp_CloseTED reads to restore the grid view.
Imports Microsoft.VisualBasic
Imports System.IO
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Data.OleDb
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System

Partial Public Class br
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Whatever is passed in, ls_report is overwritten with the fixed bill review details path a
    ''' few lines down, so the non-empty branch further on is the one that always runs.
    ''' </summary>
    Private Sub fp_PrintReport(Optional ByVal ls_report As String = "")
        Dim lf_test As Boolean
        Dim ls_report_file As String
        Dim ls_Selection As String = ""
        Dim ls_StartDate As String
        Dim ls_EndDate As String
        Dim ll_UserID As Integer
        Dim lr_table As DataTable
        Dim ls_Group(2) As String
        Dim ls_GroupType(2) As String
        Dim ls_LogicalProvider As Short = 2
        Dim lsa_ParameterField(2) As String
        Dim lsa_ParameterValue(2) As String
        Dim ls_message, ls_info As String
        Dim lsa_Nominator_Info As String
        Dim lsa_Denominator_Info As String
        Dim lsa_CompanyName As String
        Dim lsa_SQLCrystalParms As String

        ls_StartDate = txtDateFrom.Text
        ls_EndDate = txtDateTo.Text
        lsa_Nominator_Info = ""
        lsa_Denominator_Info = ""
        lsa_CompanyName = ""
        lsa_SQLCrystalParms = "{?PARAM"
        ls_info = ""
        ' The path is relative; it is joined to Session("ReportsPath") inside the Try block before
        ' printing.
        ls_report = "Billing\bill review details.rpl"

        ' Parameter(2)
        lsa_Nominator_Info = "Date(" & Format(CType(ls_StartDate, DateTime) & Chr(0), "yyyy,MM,dd") & ")" & Chr(0)
        ' The text box value is parsed as a DateTime under the server culture and rewritten as a
        ' Crystal date literal of the form Date(yyyy,MM,dd), with month and day zero-padded. An
        ' unparsable entry throws here, before the Try block.
        lsa_Nominator_Info = "Date(" & Format(CType(ls_StartDate, DateTime), "yyyy,MM,dd") & ")"
        ' Field names and values travel as parallel arrays, so index 0 of lsa_ParameterField pairs
        ' with index 0 of lsa_ParameterValue; index 2 of each array is left unassigned.
        lsa_ParameterField(0) = "periodfrom"
        lsa_ParameterValue(0) = lsa_Nominator_Info

        ' Parameter(3)
        lsa_Denominator_Info = "Date(" & Format(CType(ls_EndDate, DateTime) & Chr(0), "yyyy,MM,dd") & ")" & Chr(0)
        lsa_Denominator_Info = "Date(" & Format(CType(ls_EndDate, DateTime), "yyyy,MM,dd") & ")"
        lsa_ParameterField(1) = "periodto"
        lsa_ParameterValue(1) = lsa_Denominator_Info


        If ls_report <> "" Then

            ' With exactly one grid row, that row's project is selected whether or not its chkBill
            ' box is ticked. The third cell (index 2) supplies the project ID text.
            If gridBR.Rows.Count = 1 Then
                If ls_Selection = "" Then
                    ls_Selection = "({Project.ProjectID}='" & gridBR.Rows(0).Cells(2).Text & "')"
                Else
                    ls_Selection = ls_Selection & " OR ({Project.ProjectID}='" & gridBR.Rows(0).Cells(2).Text & "')"
                End If
            Else
                ' With several rows, only rows whose chkBill box is checked are added, each as an
                ' OR term; for example, rows 0 and 2 checked give ({Project.ProjectID}='A') OR
                ' ({Project.ProjectID}='C').
                Dim IsOneProjectImportant As Boolean = False

                For k = 0 To gridBR.Rows.Count - 1
                    Dim cb As CheckBox = gridBR.Rows(k).FindControl("chkBill")
                    If Not cb Is Nothing Then
                        If cb.Checked = True Then
                            IsOneProjectImportant = True
                            If ls_Selection = "" Then
                                ls_Selection = "({Project.ProjectID}='" & gridBR.Rows(k).Cells(2).Text & "')"
                            Else
                                ls_Selection = ls_Selection & " OR ({Project.ProjectID}='" & gridBR.Rows(k).Cells(2).Text & "')"
                            End If
                        End If
                    End If
                Next
                ' If no box is checked, every row is included instead. With zero rows neither loop
                ' adds anything, and the formula starts straight at the conditional part.
                If IsOneProjectImportant = False And gridBR.Rows.Count > 1 Then
                    For k = 0 To gridBR.Rows.Count - 1
                        If ls_Selection = "" Then
                            ls_Selection = "({Project.ProjectID}='" & gridBR.Rows(k).Cells(2).Text & "')"
                        Else
                            ls_Selection = ls_Selection & " OR ({Project.ProjectID}='" & gridBR.Rows(k).Cells(2).Text & "')"
                        End If
                    Next
                End If
            End If
            ' Parentheses keep the OR list of projects together so that the AND appended next
            ' applies to the whole list.
            If ls_Selection <> "" Then
                ls_Selection = "(" & ls_Selection & ")"
                ' The appended Crystal if-then-else keeps a record with time/expense data only
                ' when it has status 'L', belongs to this BR session and falls inside the period,
                ' or when the project's contract type is one of the three Recurring types. Records
                ' with no TimeExpense project fall to the else branch and always pass.
                ls_Selection = ls_Selection & " AND (if not isnull({TimeExpense.ProjectID}) then ({TimeExpense.TEBillStatus} = 'L' "
            Else
                ls_Selection = ls_Selection & "(if not isnull({TimeExpense.ProjectID}) then ({TimeExpense.TEBillStatus} = 'L' "
            End If
            ' The session GUID is wrapped in braces to match the braced text form compared against
            ' {TimeExpense.BRID}.
            ls_Selection = ls_Selection & "  AND {TimeExpense.BRID} = '{" & Session.Item("BR_SessionGUID").ToString & "}'"
            ls_Selection = ls_Selection & " AND {TimeExpense.TEDate}>={@periodfrom} "
            ls_Selection = ls_Selection & " AND {TimeExpense.TEDate}<={@periodto}) "
            ls_Selection = ls_Selection & " OR {Project.ProjectConType} = 'Recurring' OR {Project.ProjectConType} = 'Recurring With Cap' OR {Project.ProjectConType} = 'Recurring + Expense' else true )"

            ' Text has just been appended, so this test always passes and the final formula is
            ' always kept in the session.
            If ls_Selection <> "" Then
                Session.Item("ls_SelFormula") = ls_Selection
            End If

            Try

                ls_report_file = Session("ReportsPath") & "\" & ls_report
                ' The report file name without extension becomes the popup window name after
                ' spaces and punctuation are removed, e.g. "bill review details" becomes
                ' "billreviewdetails"; reopening the same report therefore reuses the same named
                ' window.
                Dim ls_FileName As [String] = Path.GetFileNameWithoutExtension(ls_report_file)
                Dim ls_PrintFile As String
                ls_PrintFile = ""
                ls_PrintFile = ls_FileName
                ls_PrintFile = Replace(ls_PrintFile, " ", "")
                ls_PrintFile = Replace(ls_PrintFile, "(", "")
                ls_PrintFile = Replace(ls_PrintFile, ")", "")
                ls_PrintFile = Replace(ls_PrintFile, "-", "")
                ls_PrintFile = Replace(ls_PrintFile, ",", "")
                ls_PrintFile = Replace(ls_PrintFile, "-", "")
                ls_PrintFile = Replace(ls_PrintFile, "&", "")
                ls_PrintFile = Replace(ls_PrintFile, "+", "")
                ' The result of gp_PrintReportNET decides what the user sees: an empty string
                ' opens the viewer popup, the literal "False" shows nothing, and any other text is
                ' shown as an alert.
                ls_info = gp_PrintReportNET("PV", ls_report_file, ls_Selection, 2, lsa_ParameterField, lsa_ParameterValue, _
                    "", True, "", False, Nothing, "", False, False, "", Nothing, "", "")

                If ls_info <> "" Then
                    If ls_info <> "False" Then
                        ' JavaScriptStringEncode escapes quotes and line breaks so the message
                        ' cannot break out of the alert string literal.
                        Page.ClientScript.RegisterClientScriptBlock(GetType(TC1_AJAX), "Alert Message", _
                           "<script language=Javascript> alert('" + System.Web.HttpUtility.JavaScriptStringEncode(ls_info) + "' ); </script>")
                    End If
                Else
                    ' Opens Report_View.aspx in a 900 by 800 window named after the cleaned report
                    ' file name and brings it to the front.
                    Page.ClientScript.RegisterClientScriptBlock(GetType(TC1_AJAX), "MyWin", "<script language=Javascript> var RptWnd=window.open('../ReportCenter/Report_View.aspx','" + ls_PrintFile + "','status=0,top=20,left=70,toolbar=0,height=800,scrollbars=1,resizable=1, width=900');RptWnd.focus();</script>")
                End If
            Catch ex As Exception
                ' Any failure while building the path or printing goes to gp_ExceptionHandler, and
                ' no popup or alert is registered.
                gp_ExceptionHandler(ex)
            Finally

            End Try
        Else

        End If
    End Sub

    ''' <summary>
    ''' Sets the billing period for auto billing: From becomes the earlier of the latest unpaid
    ''' invoice date and the oldest unbilled time/expense date for the project, and To comes from
    ''' the ScheduledDate query value.
    ''' </summary>
    Private Sub fp_SetDateForAutoBilling()
        Dim ls_SQL As String
        Dim ls_MinInvoiceDate As String
        Dim ls_MinTEDate As String
        Dim ls_MininalDate As String

        ' MAX is taken, so ls_MinInvoiceDate holds the most recent unpaid invoice date before now,
        ' not the earliest.
        ls_SQL = "SELECT MAX(InvoiceDate) From TransactionTable WHERE "
        ls_SQL = ls_SQL & "(PayID IS NULL) and (ProjectID = '" & gf_CleanString(Request.QueryString("ID")) & "') "
        ' SQL providers take quoted date literals, while the other provider path uses #-delimited
        ' ones.
        If Session("gs_DataProvider").ToUpper = "SQL" Then
            ls_SQL = ls_SQL & "AND (InvoiceDate < '" & MakeUSDATE(Now, False) & "');"
        Else
            ls_SQL = ls_SQL & "AND (InvoiceDate < #" & MakeUSDATE(Now, False) & "#);"
        End If
        ' An empty scalar result is treated as "no earlier unpaid invoice".
        ls_MinInvoiceDate = gf_ExecuteQueryScalar(ls_SQL, Session("CnGlobal"))
        ' With no prior invoice, From falls back to the fixed early date built by
        ' gf_ConvertDateToString, so no older entry is left out.
        If ls_MinInvoiceDate = "" Then
            ' Payment done but no invoice
            txtDateFrom.Text = gf_ConvertDateToString("1", "1", "1970")
            txtDateTo.Text = Request.QueryString("ScheduledDate")
        Else
            ' Finds the oldest time/expense entry for the project with TEPosted -1 or 0 and a bill
            ' status that is null or 'N'.
            ls_SQL = "SELECT MIN(TEDate) FROM TimeExpense WHERE "
            ls_SQL = ls_SQL & "(TEPosted = -1 OR TEPosted = 0) "
            ls_SQL = ls_SQL & "AND (TEBillStatus IS NULL OR TEBillStatus = 'N') "
            ls_SQL = ls_SQL & "AND (ProjectID = '" & gf_CleanString(Request.QueryString("ID")) & "') "
            ls_MinTEDate = gf_ExecuteQueryScalar(ls_SQL, Session("CnGlobal"))
            ' The earlier of the two dates wins; if the last invoice falls on the 10th of a month
            ' and the oldest open entry on the 3rd, From becomes the 3rd. With no open entry, the
            ' invoice date is used.
            If ls_MinTEDate = "" Then
                ls_MininalDate = ls_MinInvoiceDate
            ElseIf CType(ls_MinTEDate, DateTime) > CType(ls_MinInvoiceDate, DateTime) Then
                ls_MininalDate = ls_MinInvoiceDate
            Else
                ls_MininalDate = ls_MinTEDate
            End If
            ' Assigning a DateTime to Text converts it with the server culture's format; VB leaves
            ' the time part out only when it is midnight.
            txtDateFrom.Text = CType(ls_MininalDate, DateTime)
            ' afin de ne pas prendre le risuqe de rater une ditribution, on commence depuis le minimun des dates de TE ou de dernier invoice
            txtDateTo.Text = Request.QueryString("ScheduledDate")
        End If
    End Sub

    ''' <summary>
    ''' Handler for a row's time-details control. A client ID such as gridBR_ctl05_gridTimeDetails
    ''' is stripped down to 05, and 2 is subtracted because a GridView with a header numbers its
    ''' first data row ctl02, giving row index 3.
    ''' </summary>
    Protected Sub ShowTimeDetails(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim ldt_Data As DataTable
        Dim ls_SQL As String
        Dim li_RowIndex As Integer
        Dim ls_ProjectID As String
        Dim ls_ID As String = sender.clientid
        ls_ID = ls_ID.Replace("gridBR_ctl", "")
        ls_ID = ls_ID.Replace("_gridTimeDetails", "")
        ' Any client ID in another shape leaves non-numeric text here, and the Integer conversion
        ' throws.
        li_RowIndex = CType(ls_ID, Integer)
        li_RowIndex = li_RowIndex - 2
        ' The hidden fields survive the postback, so fp_CloseTED knows which mode to close.
        CurrentRowIndex.Value = li_RowIndex
        currentMode.Value = "Time"

        ' Grid cell text is HTML-encoded, so it is decoded (for example &amp; back to &) before
        ' being used in the SQL.
        ls_ProjectID = Server.HtmlDecode(gp_GetCellText(gridBR.Rows(li_RowIndex), "ProjectID"))
        ls_SQL = ff_BuildTEDetailsSQL(ls_ProjectID)
        ldt_Data = gf_GetDataTable(Session("cnGlobal"), ls_SQL, 0, 1000, 1000, True)
        ' When the query returns no rows, the panels are not switched and the page stays on the
        ' bill review grid.
        If Not ldt_Data Is Nothing AndAlso ldt_Data.Rows.Count > 0 Then
            ' gridTEDetails serves both time and expense views, so headers and column visibility
            ' are reset on every open.
            gridTEDetails.Columns(gp_GetCellIndex(gridTEDetails, "ActivityID")).HeaderText = "Activity ID"
            gridTEDetails.Columns(gp_GetCellIndex(gridTEDetails, "TEHours")).HeaderText = "B-Hours"
            gridTEDetails.Columns(gp_GetCellIndex(gridTEDetails, "TEBillRate")).Visible = True
            ' This reads as (Not first setting) Or second setting: the cost rate column is hidden
            ' when either condition holds and is otherwise left as it was.
            If Not gf_GetSingleSecuritySetting(8, 15, 34) Or gf_GetSingleSecuritySetting(8, 26, 34) Then
                gridTEDetails.Columns(gp_GetCellIndex(gridTEDetails, "TECostRate")).Visible = False
            End If
            ' The OT column has no field name to look up, so it is found by its exact header
            ' markup.
            For i = 0 To gridTEDetails.Columns.Count - 1
                If gridTEDetails.Columns(i).HeaderText = "<span Title='Overtime'>OT</span>" Then gridTEDetails.Columns(i).Visible = True
            Next
            gridTEDetails.DataSource = ldt_Data
            gridTEDetails.DataBind()
            ' Hides the action strip, selection panel and grid, and shows the details toolbar and
            ' list.
            pnlactionstrip.Style("display") = "none"
            selectionPanel.Style("display") = "none"
            pnlBRGrid.Style("display") = "none"
            pnlTEDToolbar.Style("display") = "block"
            divTEDetails.Style("display") = "block"
        End If
    End Sub

    ''' <summary>
    ''' Same flow as ShowTimeDetails, but the client ID ends in _gridExpenseDetails and the expense
    ''' SQL is used.
    ''' </summary>
    Protected Sub ShowExpenseDetails(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim ldt_Data As DataTable
        Dim ls_SQL As String
        Dim li_RowIndex As Integer
        Dim ls_ProjectID As String
        Dim ls_ID As String = sender.clientid
        ls_ID = ls_ID.Replace("gridBR_ctl", "")
        ls_ID = ls_ID.Replace("_gridExpenseDetails", "")
        li_RowIndex = CType(ls_ID, Integer)
        li_RowIndex = li_RowIndex - 2
        CurrentRowIndex.Value = li_RowIndex
        currentMode.Value = "Expense"

        ls_ProjectID = Server.HtmlDecode(gp_GetCellText(gridBR.Rows(li_RowIndex), "ProjectID"))
        ls_SQL = ff_BuildELDetailsSQL(ls_ProjectID)
        ldt_Data = gf_GetDataTable(Session("cnGlobal"), ls_SQL, 0, 1000, 1000, True)
        If Not ldt_Data Is Nothing AndAlso ldt_Data.Rows.Count > 0 Then
            ' Expense rows are aliased to the time column names, so only the header captions
            ' change here.
            gridTEDetails.Columns(gp_GetCellIndex(gridTEDetails, "ActivityID")).HeaderText = "Expense ID"
            gridTEDetails.Columns(gp_GetCellIndex(gridTEDetails, "TEHours")).HeaderText = "Units"
            ' The expense query returns 0 as TEBillRate, so that column is hidden.
            gridTEDetails.Columns(gp_GetCellIndex(gridTEDetails, "TEBillRate")).Visible = False
            ' Cost is hidden only when this security setting is false; when it is true, the column
            ' keeps its current visibility.
            If Not gf_GetSingleSecuritySetting(10, 26, 33) Then gridTEDetails.Columns(gp_GetCellIndex(gridTEDetails, "TECostRate")).Visible = False
            For i = 0 To gridTEDetails.Columns.Count - 1
                If gridTEDetails.Columns(i).HeaderText = "<span Title='Overtime'>OT</span>" Then gridTEDetails.Columns(i).Visible = False
            Next
            gridTEDetails.DataSource = ldt_Data
            gridTEDetails.DataBind()
            pnlactionstrip.Style("display") = "none"
            selectionPanel.Style("display") = "none"
            pnlBRGrid.Style("display") = "none"
            pnlTEDToolbar.Style("display") = "block"
            divTEDetails.Style("display") = "block"
        End If
    End Sub

    ''' <summary>
    ''' Returns SQL for one project's posted time entries that carry status 'L' and belong to the
    ''' current BR session. Its column names match those of ff_BuildELDetailsSQL so that both can
    ''' bind to gridTEDetails.
    ''' </summary>
    Private Function ff_BuildTEDetailsSQL(ByVal pProjectID As String) As String
        Dim ls_SQL As String = "SELECT TEID, TEDate, ProjectID, EmployeeID, ActivityID, TEHours, "
        ls_SQL = ls_SQL & "TECostRate, TEBillRate, TEOT, TEBill as Billable "
        Dim ls_formatNmbr As String
        If Session("gs_DataProvider").ToString.ToUpper = "SQL" Then
            ' Amount is rate × hours × WUD plus that same product times the summed tax
            ' percentages; rate 100, 2 hours, WUD 1 and taxes 5+0+0 give 200 + 10 = 210. It is
            ' cast to DECIMAL(14,4) and then rounded to gs_DecimalPlaces.
            ls_SQL = ls_SQL & ",ROUND(CAST(((TEBillRate*TEHours*WUD )+"
            ls_SQL = ls_SQL & "(TimeEntry.WUD*TimeEntry.TEHours*TimeEntry.TEBillRate*((((TimeEntry.tetax1)+ "
            ls_SQL = ls_SQL & "(TimeEntry.tetax2)+(TimeEntry.tetax3))/100)))) AS DECIMAL(14,4))," & gs_DecimalPlaces & ") AS Amount "
        Else
            ' On the non-SQL path, FORMAT applies Session("NumberFormat") with commas turned into
            ' periods, so Amount comes back as formatted text.
            ls_formatNmbr = Session("NumberFormat").ToString.Replace(",", ".")
            ls_SQL = ls_SQL & ",FORMAT(((TEBillRate*TEHours*WUD )+"
            ls_SQL = ls_SQL & "(TimeEntry.WUD*TimeEntry.TEHours*TimeEntry.TEBillRate*((((TimeEntry.tetax1)+ "
            ls_SQL = ls_SQL & "(TimeEntry.tetax2)+(TimeEntry.tetax3))/100)))),'" & ls_formatNmbr & "') AS Amount "
        End If
        ls_SQL = ls_SQL & "FROM TimeEntry "
        ' The opening parenthesis here is closed by the provider-specific BRID clause below.
        ls_SQL = ls_SQL & "WHERE (TEBillStatus='L' "
        Select Case UCase(Session("gs_DataProvider"))
            Case "JET"
                ' The JET provider needs the {guid {...}} literal form; other providers compare
                ' BRID with the braced GUID as a quoted string.
                ls_SQL = ls_SQL & " AND BRID = {guid {" & Session.Item("BR_SessionGUID").ToString & "}} ) AND "
            Case Else
                ls_SQL = ls_SQL & " AND BRID = '{" & Session.Item("BR_SessionGUID").ToString & "}' ) AND "
        End Select
        ' Single quotes in the project ID are doubled so the value stays inside its SQL string
        ' literal.
        ls_SQL = ls_SQL & "ProjectID='" & Replace(pProjectID, "'", "''") & "'"
        ls_SQL = ls_SQL & " AND TEPosted=-1;"
        Return ls_SQL
    End Function

    ''' <summary>
    ''' Expense columns are aliased to the time entry names (ELUnits as TEHours, ExpID as
    ''' ActivityID, ELXtra as TEOT, with a constant 0 for TEBillRate) so the same grid columns can
    ''' display them.
    ''' </summary>
    Private Function ff_BuildELDetailsSQL(ByVal pProjectID As String) As String
        Dim ls_SQL As String = ""
        ls_SQL = "SELECT ELID as TEID, ELDate as TEDate, ProjectID, EmployeeID, ExpID as ACtivityID, ELUnits as TEHours, "
        ls_SQL = ls_SQL & "ELCost as TECostRate, ELChgAmt as Amount, ELBillable as Billable, 0 as TEBillRate, ElXtra as TEOT "
        ls_SQL = ls_SQL & "FROM ExpenseLog "
        ' Selects expenses with ELBilled 'L' for this BR session and project that have ELPosted
        ' -1, ordered by date.
        ls_SQL = ls_SQL & "WHERE (ELBilled='L'"
        Select Case UCase(Session("gs_DataProvider").ToString)
            Case "JET"
                ls_SQL = ls_SQL & " AND BRID = {guid {" & Session.Item("BR_SessionGUID").ToString & "}}) AND "
            Case Else
                ls_SQL = ls_SQL & " AND BRID = '{" & Session.Item("BR_SessionGUID").ToString & "}') AND "
        End Select
        ls_SQL = ls_SQL & "(ProjectID = '" & Replace(pProjectID, "'", "''") & "') "
        ls_SQL = ls_SQL & "AND (ELPosted = -1) "
        ls_SQL = ls_SQL & " ORDER BY ELDate;"
        Return ls_SQL
    End Function

    ''' <summary>
    ''' Reverses the panel switch made by ShowTimeDetails/ShowExpenseDetails.
    ''' </summary>
    Private Sub fp_CloseTED()
        pnlTEDToolbar.Style("display") = "none"
        divTEDetails.Style("display") = "none"
        pnlactionstrip.Style("display") = "block"
        selectionPanel.Style("display") = "block"
        pnlBRGrid.Style("display") = "block"
        ' Any currentMode other than "Time", including an empty value, runs the expense close
        ' routine.
        If currentMode.Value = "Time" Then
            fp_AfterTimeDetailsClose()
        Else
            fp_AfterExpenseDetailsClose()
        End If
    End Sub
End Class
