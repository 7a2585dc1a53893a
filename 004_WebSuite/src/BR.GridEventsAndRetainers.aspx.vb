' Drives a billing grid page. When the grid initialises, it formats its amount columns. As each
' row is created, it attaches client script, sets a default tick and disables inputs according to
' session permission flags. After each row is bound, it hides the detail icons for rows with zero
' hours or expenses. Retainer figures come from two places: the edited grid textboxes and summed
' queries on the transaction table. The period dropdown is turned into from/to date text, and the
' popup handler copies those dates into the session together with the chosen row's project ID
' before it opens the popup window.
Imports System.data
Imports System.data.OleDb
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports WebSuite.XPControls
Imports Jayrock.Json

Partial Public Class br
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Walks every grid row for the client and adds up how far the typed retainer exceeds that
    ''' row's RetAvail. After each addition the running total is capped at that row's
    ''' ClientRetAvail. Example: two rows with RetAvail 100, typed 150 and 180, ClientRetAvail 100:
    ''' the first adds 50 (total 50), the second adds 80 (total 130), which is capped to 100. The
    ''' result is returned as text.
    ''' </summary>
    Protected Function fp_GetClientRetainerUsed(pClientID As String) As String
        Dim vClientID As String
        Dim vRetAvail As String
        Dim vClientRetAvail As String
        Dim vRetUsed As String
        Dim vLoopCnt As Integer
        Dim varRetUsed As String

        ' Starting at "0" keeps the first CDec addition valid and is what comes back when no row
        ' matches or nothing is exceeded.
        varRetUsed = "0"

        For vLoopCnt = 0 To gridBR.Rows.Count - 1
            vClientID = gp_GetCellText(gridBR.Rows(vLoopCnt), "ClientID")
            If vClientID = pClientID Then
                vRetAvail = gp_GetCellText(gridBR.Rows(vLoopCnt), "RetAvail")
                vClientRetAvail = gp_GetCellText(gridBR.Rows(vLoopCnt), "ClientRetAvail")
                ' The amount is read from the textbox, not a bound cell, so it reflects what the
                ' user typed before this postback.
                vRetUsed = DirectCast(gridBR.Rows(vLoopCnt).FindControl("txtRetainer"), TextBox).Text
                ' Every value goes through CDec, so an empty or non-numeric cell or textbox raises
                ' a conversion error here.
                If CDec(vRetUsed) > CDec(vRetAvail) Then
                    varRetUsed = CStr(CDec(varRetUsed) + (CDec(vRetUsed) - CDec(vRetAvail)))
                    If CDec(varRetUsed) > CDec(vClientRetAvail) Then
                        varRetUsed = CStr(CDec(vClientRetAvail))
                    End If
                End If
            End If
        Next

        Return varRetUsed
    End Function
    ''' <summary>
    ''' Once the view choice changes, both ID range boxes are emptied after the helper text is
    ''' refilled.
    ''' </summary>
    Protected Sub cmbViewBy_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbViewBy.SelectedIndexChanged
        Call fp_FillFromToAjaxText()
        txtIDFrom.Text = ""
        txtIDTo.Text = ""
    End Sub
    ''' <summary>
    ''' Both print controls call the same routine with an empty argument.
    ''' </summary>
    Protected Sub lnkPrint_Click(sender As Object, e As EventArgs) Handles lnkPrint.Click
        Call fp_PrintReport("")
    End Sub
    Protected Sub cmdPrint_Click(sender As Object, e As ImageClickEventArgs) Handles cmdPrint.Click
        Call fp_PrintReport("")
    End Sub
    Private Sub gridBR_Init(sender As Object, e As EventArgs) Handles gridBR.Init
        ' The two arrays pair up by position: 25 column indexes and 25 "Amount" format names. The
        ' indexes are positional, so adding or reordering columns in the markup shifts which
        ' columns get the formatter. It runs at Init so formatting is in place before data
        ' binding.
        gf_ApplyDecimalFormatterToGridColumn(New Object() {gridBR.Columns(4), gridBR.Columns(16), gridBR.Columns(18), gridBR.Columns(19), gridBR.Columns(20), gridBR.Columns(21), gridBR.Columns(22), gridBR.Columns(23), gridBR.Columns(24), gridBR.Columns(25),
        gridBR.Columns(26), gridBR.Columns(28), gridBR.Columns(37), gridBR.Columns(38), gridBR.Columns(39), gridBR.Columns(40), gridBR.Columns(43), gridBR.Columns(44), gridBR.Columns(47), gridBR.Columns(48),
        gridBR.Columns(55), gridBR.Columns(56), gridBR.Columns(58), gridBR.Columns(59), gridBR.Columns(60)},
        New Object() {"Amount", "Amount", "Amount", "Amount", "Amount", "Amount", "Amount", "Amount", "Amount", "Amount",
        "Amount", "Amount", "Amount", "Amount", "Amount", "Amount", "Amount", "Amount", "Amount", "Amount",
        "Amount", "Amount", "Amount", "Amount", "Amount"}, True)
    End Sub
    ''' <summary>
    ''' RowCreated fires both when data is bound and when rows are rebuilt from view state on
    ''' postback, so these attributes and locks are reapplied on every request.
    ''' </summary>
    Protected Sub gridBR_RowCreated(sender As Object, e As GridViewRowEventArgs) Handles gridBR.RowCreated
        If e.Row.RowType = DataControlRowType.DataRow Then

            CType(e.Row.FindControl("txtPercentComplete"), TextBox).Attributes.Add("onblur", "javascript:textPercentComplete(this)")

            ' Only the presence of the query key matters: any value, even an empty one, ticks the
            ' bill box.
            If Request.QueryString("pCalledFromMI") IsNot Nothing Then
                CType(e.Row.FindControl("chkBill"), CheckBox).Checked = True
            End If

            ' The three session flags only ever disable controls and never re-enable them. The
            ' retainer box is locked if either the update flag or the retainer flag is False, and
            ' the discount box likewise with the discount flag.
            If Session("AllowUpdate_BR") = False Then

                If e.Row.FindControl("txtDiscount") IsNot Nothing Then
                    CType(e.Row.FindControl("txtDiscount"), TextBox).Enabled = False
                End If

                If e.Row.FindControl("txtRetainer") IsNot Nothing Then
                    CType(e.Row.FindControl("txtRetainer"), TextBox).Enabled = False
                End If

                If e.Row.FindControl("txtAmtNextDue") IsNot Nothing Then
                    CType(e.Row.FindControl("txtAmtNextDue"), TextBox).Enabled = False
                End If

                If e.Row.FindControl("txtPercentComplete") IsNot Nothing Then
                    CType(e.Row.FindControl("txtPercentComplete"), TextBox).Enabled = False
                End If

                If e.Row.FindControl("txtInvDate") IsNot Nothing Then
                    CType(e.Row.FindControl("txtInvDate"), TextBox).Enabled = False
                End If

            End If

            If Session("ApplyRetainer_BR") = False Then

                If e.Row.FindControl("txtRetainer") IsNot Nothing Then
                    CType(e.Row.FindControl("txtRetainer"), TextBox).Enabled = False
                End If

            End If

            If Session("ApplyDiscount_BR") = False Then

                If e.Row.FindControl("txtDiscount") IsNot Nothing Then
                    CType(e.Row.FindControl("txtDiscount"), TextBox).Enabled = False
                End If

            End If

        End If

        If e.Row.RowType = DataControlRowType.Header Then
            ' The header text of column 8 comes from the session, so the label can be customised
            ' while the tooltip stays fixed.
            e.Row.Cells(8).Text = Session("NetBill_CustomLabel")
            e.Row.Cells(8).ToolTip = "This is the amount due for this invoice"

        End If

    End Sub
    ''' <summary>
    ''' Both close controls share fp_CloseTED.
    ''' </summary>
    Private Sub lnkClose_ted_Click(sender As Object, e As EventArgs) Handles lnkClose_ted.Click

        Call fp_CloseTED()

    End Sub
    Private Sub ImgClose_ted_Click(sender As Object, e As ImageClickEventArgs) Handles ImgClose_ted.Click

        Call fp_CloseTED()

    End Sub
    ''' <summary>
    ''' Recovers the clicked row from the generated client ID. Example: "gridBR_ctl05_lnkWUD" leaves
    ''' "05", which becomes 5, then 3 after subtracting 2. This relies on the generated ID pattern,
    ''' so renaming the grid or the link, or nesting it in another container, breaks the parsing.
    ''' </summary>
    Protected Sub lnkWUD_Click(sender As Object, e As EventArgs)

        Dim vClientID As String

        Dim vInt As Integer
        Dim vProjectNumberGlobal As String
        Dim vVarNum As String
        Dim vActNumber As String
        Dim vProjectGUID As String

        vClientID = sender.clientid
        vClientID = vClientID.Replace("gridBR_ctl", "")
        vClientID = vClientID.Replace("_lnkWUD", "")
        ' The implicit string-to-Integer conversion throws if anything other than digits remains
        ' after the two replacements.
        vInt = vClientID
        vInt = vInt - 2

        vProjectNumberGlobal = ""
        vVarNum = ""
        vActNumber = ""
        vProjectGUID = ""

        'Save in session variable to be accessed by EditWUD popup (var gridindex cannot be passed in url)
        Session("BR_TEDProjectID") = gp_GetCellText(gridBR.Rows(vInt), "ProjectID")

        'Save global tables to avoid conflict with other users
        vProjectGUID = Session("BR_SessionGUID")

        ' The popup cannot receive these values in its URL, so the date range is put in the
        ' session before the script that opens it is registered.
        Session("BR_WUDDateFrom") = txtDateFrom.Text
        Session("BR_WUDDateTo") = txtDateTo.Text

        ' The script is only written into the response, so the window opens when the page renders
        ' after this postback. The fixed key "MyWin" means a second registration in the same
        ' request is ignored.
        Me.ClientScript.RegisterClientScriptBlock(GetType(br), "MyWin", "<script language=Javascript>window.open('../Billing/EditWUD.aspx','EditWUD','status=0,top=20,left=70,toolbar=0,height=700,scrollbars=1,resizable=1, width=935');</script>")

    End Sub
    Private Sub gridBR_RowDataBound(sender As Object, e As GridViewRowEventArgs) Handles gridBR.RowDataBound

        ' Only data rows are checked, so header and footer rows keep their icons.
        If e.Row.RowType = DataControlRowType.DataRow Then

            Dim vHrs As String
            Dim vExpenses As String

            vHrs = e.Row.Cells(gp_GetCellIndex(gridBR, "Hrs")).Text
            ' GridView renders an empty bound cell as "&#160;".
            vHrs = vHrs.Replace("&#160;", "")
            ' An empty Hrs cell is treated as "0" so CDec does not fail, and zero hours hides the
            ' time-detail icon.
            If vHrs = "" Then
                vHrs = "0"
            End If

            If CDec(vHrs) = 0 Then
                If e.Row.FindControl("gridTimeDetails") IsNot Nothing Then
                    CType(e.Row.FindControl("gridTimeDetails"), Image).Visible = False
                End If
            End If

            ' With update rights, the journal button opens a popup using the project ID from cell
            ' 2 and the link ID from cell 32; both indexes are positional. Without update rights,
            ' the onclick returns false, which cancels the button's postback and does nothing.
            If Session("AllowUpdate_BR") = True Then

                'lnkProjJournal
                CType(e.Row.FindControl("lnkProjJournal"), ImageButton).Attributes.Add("onclick",
                          "javascript:var Nwnd= window.open('../Project/ProjectJournal.aspx?jProjectID=" + Server.UrlEncode(e.Row.Cells(2).Text) + "&jLinkID=" + e.Row.Cells(32).Text + "&JType=1','ProjectJournal','status=0,top=200,left=50,toolbar=0,width=930,height=260,scrollbars=0,resizable=0');Nwnd.focus();return false;")
            Else
                CType(e.Row.FindControl("lnkProjJournal"), ImageButton).Attributes.Add("onclick",
                          "javascript:return false;")
            End If

            vExpenses = CType(e.Row.FindControl("txtExpenses"), TextBox).Text.Replace("&#160;", " ")
            ' Zero expenses hides the expense-detail icon, mirroring the hours check above.
            If vExpenses = "" Then
                vExpenses = "0"
            End If

            If CDec(vExpenses) = 0 Then
                If e.Row.FindControl("gridExpenseDetails") IsNot Nothing Then
                    CType(e.Row.FindControl("gridExpenseDetails"), Image).Visible = False
                End If
            End If

        End If

    End Sub
    Protected Sub lnkFilter_Click(sender As Object, e As EventArgs) Handles lnkFilter.Click

        'Open windows and pass back ID

        Session("ReturnURL") = ""

        ' Only indexes 0, 1, 2 and 6 open a filter window, each targeting txtIDFrom. Any other
        ' view index does nothing after ReturnURL is cleared.
        Select Case cmbViewBy.SelectedIndex
            Case 0
                gp_OpenFilterWindow("CLIENT", Page, "txtIDFrom")
            Case 1
                gp_OpenFilterWindow("PROJECT", Page, "txtIDFrom")
            Case 2, 6
                gp_OpenFilterWindow("EMPLOYEE", Page, "txtIDFrom")
        End Select

    End Sub
    ''' <summary>
    ''' Sums applied payment amounts on transactions whose invoice number is '0'. Grouping by
    ''' project and then filtering with HAVING leaves at most one row. Single quotes in the ID are
    ''' doubled before it goes into the SQL text.
    ''' </summary>
    Function gf_GetProjectRetainerPaid(pProjectID As String) As Decimal

        Dim vResult As String

        Dim vSQLCmd As String
        vSQLCmd = "SELECT  Sum(TransactionPayAmtApplied) AS RetPaid "
        vSQLCmd = (vSQLCmd) & " From TransactionTable "
        vSQLCmd = (vSQLCmd) & " WHERE TransactionTable.TransactionInvNum = '0' GROUP BY TransactionTable.ProjectID"
        vSQLCmd = (vSQLCmd) & " HAVING (((TransactionTable.ProjectID)= '" & Replace(pProjectID, "'", "''") & "'));"

        vResult = gf_ExecuteQueryScalar(vSQLCmd, Session("CnGlobal"))
        ' No matching transactions gives an empty result, which is returned as 0.
        If vResult = "" Then
            vResult = "0"
        End If

        Return CDec(vResult)

    End Function
    ''' <summary>
    ''' Sums the PRA column over every transaction of the project, with no invoice filter; an empty
    ''' result becomes 0.
    ''' </summary>
    Function gf_GetProjectRetainerApplied(pProjectID As String) As Decimal

        Dim vResult As String

        Dim vSQLCmd As String
        vSQLCmd = "SELECT Sum(TransactionTable.PRA) "
        vSQLCmd = (vSQLCmd) & "AS RetAmtApplied From TransactionTable "
        vSQLCmd = (vSQLCmd) & "WHERE "
        vSQLCmd = (vSQLCmd) & " (((TransactionTable.ProjectID)= '" & Replace(pProjectID, "'", "''") & "'));"

        vResult = gf_ExecuteQueryScalar(vSQLCmd, Session("CnGlobal"))
        If vResult = "" Then
            vResult = "0"
        End If

        Return CDec(vResult)

    End Function
    ''' <summary>
    ''' Converts the selected period into a from/to pair. Every period except ALL is then written
    ''' back through gf_ConvertDateToString as day, month and year, so the boxes share one format.
    ''' </summary>
    Private Sub fp_FillDateTextBox()

        Dim vDateFrom As Date
        Dim vDateTo As Date
        Dim vTodayDate As String
        Dim vInt As Integer

        Dim varPeriod As String = cmbPeriod.SelectedValue.ToString.ToUpper
        ' ALL writes the session start date and the first day of next year directly and skips
        ' the reformatting at the end.
        If varPeriod = "ALL" Then
            txtDateFrom.Text = CStr(Session("gd_FromDate"))
            txtDateTo.Text = gf_ConvertDateToString("1", "1", CStr(Today.Year + 1))
        ElseIf varPeriod = "AS OF" Then
            vDateFrom = CDate(Session("gd_FromDate"))
            If txtDateTo.Text = "" Then
                vDateTo = CDate(Now.ToShortDateString)
            Else
                ' AS OF runs from the session start date to the typed end date, or to today if
                ' that box is empty.
                vDateTo = CDate(txtDateTo.Text)
            End If
        ElseIf varPeriod = "THIS MONTH" Then
            vDateFrom = CDate(Now.ToString)
            vDateTo = CDate(Now.ToString)
            ' THIS MONTH: on the 17th, vInt is 16, so from moves back to the 1st. To is then the
            ' 1st plus one month minus one day, i.e. the last day of the month.
            vInt = Val(CStr(DatePart(DateInterval.Day, vDateFrom))) - 1
            vDateFrom = DateAdd(DateInterval.Day, -1 * vInt, vDateFrom)
            vDateTo = DateAdd(DateInterval.Month, 1, vDateFrom)
            vDateTo = DateAdd(DateInterval.Day, -1, vDateTo)
        ElseIf varPeriod = "LAST MONTH" Then
            ' DateAdd by -1 month clamps the day (the 31st becomes the last day of a shorter
            ' month) before the date is snapped back to the 1st.
            vDateFrom = DateAdd(DateInterval.Month, -1, Now).ToString
            vDateTo = DateAdd(DateInterval.Month, -1, Now).ToString
            vInt = Val(CStr(DatePart(DateInterval.Day, vDateFrom))) - 1
            vDateFrom = DateAdd(DateInterval.Day, -1 * vInt, vDateFrom)
            vDateTo = DateAdd(DateInterval.Month, 1, vDateFrom)
            vDateTo = DateAdd(DateInterval.Day, -1, vDateTo)
        ElseIf varPeriod = "AS OF LAST MONTH" Then
            vDateFrom = CDate(Session("gd_FromDate"))
            ' AS OF LAST MONTH keeps the session start date and ends on the last day of the
            ' previous month.
            vDateTo = DateAdd(DateInterval.Month, -1, Now).ToString
            vInt = Val(CStr(DatePart(DateInterval.Day, vDateTo))) - 1
            vDateTo = DateAdd(DateInterval.Day, -1 * vInt, vDateTo)
            vDateTo = DateAdd(DateInterval.Month, 1, vDateTo)
            vDateTo = DateAdd(DateInterval.Day, -1, vDateTo)
        ElseIf varPeriod = "THIS YEAR TO DATE" Then
            ' Subtracting DayOfYear-1 days gives 1 January. For example, on day 40 it steps back
            ' 39 days.
            vDateFrom = DateAdd(DateInterval.Day, -Today.DayOfYear + 1, Today)
            vDateTo = CDate(Now.ToShortDateString)
        ElseIf varPeriod = "THIS YEAR" Then
            vDateFrom = DateAdd(DateInterval.Day, -Today.DayOfYear + 1, Today)
            vDateTo = DateAdd(DateInterval.Month, 12, vDateFrom)
            vDateTo = DateAdd(DateInterval.Day, -1, vDateTo)
        ElseIf varPeriod = "THIS FISCAL YEAR TO DATE" Then
            vDateFrom = CDate(Session("gs_CoFYBeginDate"))
            vDateTo = CDate(Now.ToShortDateString)
        ElseIf varPeriod = "THIS FISCAL YEAR" Then
            vDateFrom = CDate(Session("gs_CoFYBeginDate"))
            ' The fiscal year ends twelve months after the session's fiscal start date, minus one
            ' day.
            vDateTo = DateAdd(DateInterval.Month, 12, vDateFrom)
            vDateTo = DateAdd(DateInterval.Day, -1, vDateTo)
        ElseIf varPeriod = "LAST 2 MONTHS" Then
            vDateFrom = DateAdd(DateInterval.Month, -1, Now).ToString
            vDateTo = DateAdd(DateInterval.Month, -1, Now).ToString
            vInt = Val(CStr(DatePart(DateInterval.Day, vDateFrom))) - 1
            vDateFrom = DateAdd(DateInterval.Day, -1 * vInt, vDateFrom)
            vDateTo = DateAdd(DateInterval.Month, 1, vDateFrom)
            vDateTo = DateAdd(DateInterval.Day, -1, vDateTo)

            ' LAST 2 MONTHS first builds the previous month's range, then moves only the start
            ' back one more month. The current month is excluded.
            vDateFrom = DateAdd(DateInterval.Month, -1, vDateFrom).ToString

        ElseIf varPeriod = "LAST 3 MONTHS" Then
            vDateFrom = DateAdd(DateInterval.Month, -1, Now).ToString
            vDateTo = DateAdd(DateInterval.Month, -1, Now).ToString
            vInt = Val(CStr(DatePart(DateInterval.Day, vDateFrom))) - 1
            vDateFrom = DateAdd(DateInterval.Day, -1 * vInt, vDateFrom)
            vDateTo = DateAdd(DateInterval.Month, 1, vDateFrom)
            vDateTo = DateAdd(DateInterval.Day, -1, vDateTo)

            ' LAST 3 MONTHS ends on the last day of the previous month and starts on the first day
            ' two months before that.
            vDateFrom = DateAdd(DateInterval.Month, -2, vDateFrom).ToString

        ElseIf varPeriod = "CUSTOM" Then
            ' CUSTOM parses the typed text with CDate under the current culture, so text that does
            ' not parse throws.
            vDateFrom = CDate(txtDateFrom.Text)
            vDateTo = CDate(txtDateTo.Text)
        End If

        If cmbPeriod.SelectedValue.ToString.ToUpper <> "ALL" Then
            txtDateFrom.Text = gf_ConvertDateToString(vDateFrom.Day, vDateFrom.Month, vDateFrom.Year)
            txtDateTo.Text = gf_ConvertDateToString(vDateTo.Day, vDateTo.Month, vDateTo.Year)
        End If

    End Sub
End Class
