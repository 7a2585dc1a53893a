' Handles the weekly time-card page's grid display, filtering and print actions. The day, month
' and year lists are turned into a date range by GetDateFilter. That range labels the seven day
' columns of gridTESimple and bounds the report selection formula. Grid rows are kept in f_dtNew
' and rebound after blank rows are moved down, while ID checks run prefix LIKE queries against
' activity and project tables cached in Session. Several handlers share Session keys such as
' gs_STFocusID, and several finish by calling fp_Refresh, which gets True only when week entries
' are pasted.
Imports System.Data
Imports System.Data.OleDb
Imports System.Web.UI.WebControls
Imports WebSuite.ReportAPI
Imports WebSuite.mdlCrystal
Imports WebSuite.SharedFunctions
Imports System.IO

Partial Class TimeExpense_SimpleTE
    Inherits System.Web.UI.Page

#Region " Form Subs and Functions "

    ''' <summary>
    ''' Labels day columns 4 through 10 of gridTESimple with the abbreviated weekday name and day of
    ''' month for the seven days from the range's begin date. Weekend columns turn firebrick and
    ''' their indexes are kept in ViewState: for a Monday start, Saturday is li_Loop 5, stored as
    ''' column 9, and Sunday is column 10. Any failure, such as an unparsable begin date, is
    ''' swallowed and labelling simply stops.
    ''' </summary>
    Private Sub fp_FloodDateInGrid()
        Dim li_Loop As Int16

        Dim ls_TransDate, ls_DateFilter As String
        Dim ls_BeginDate As String = ""
        Dim ls_EndDate As String = ""
        ls_TransDate = gf_ConvertDateToString(ddDay.SelectedValue, ddMonth.SelectedValue, ddYear.SelectedValue)
        ' If this call leaves ls_BeginDate empty, no header is changed.
        ls_DateFilter = GetDateFilter("", ls_TransDate, False, ls_BeginDate, ls_EndDate)

        Try
            If ls_BeginDate <> "" Then
                For li_Loop = 0 To 6
                    gridTESimple.Columns(li_Loop + 4).HeaderText = _
                        Format(DateAdd(DateInterval.Day, li_Loop, CDate(ls_BeginDate)), "ddd") & "<BR>" & _
                        DateAdd(DateInterval.Day, li_Loop, CDate(ls_BeginDate)).Day

                    If DateAdd(DateInterval.Day, li_Loop, CDate(ls_BeginDate)).DayOfWeek = DayOfWeek.Saturday _
                        Or DateAdd(DateInterval.Day, li_Loop, CDate(ls_BeginDate)).DayOfWeek = DayOfWeek.Sunday Then
                        gridTESimple.Columns(li_Loop + 4).HeaderStyle.ForeColor = System.Drawing.Color.Firebrick
                        If DateAdd(DateInterval.Day, li_Loop, CDate(ls_BeginDate)).DayOfWeek = DayOfWeek.Saturday Then
                            ViewState("tempSaturday") = li_Loop + 4
                        Else
                            ViewState("tempSunday") = li_Loop + 4
                        End If
                    Else
                        ' Resetting to Empty clears a firebrick colour left from an earlier range
                        ' in which this column held a weekend day.
                        gridTESimple.Columns(li_Loop + 4).HeaderStyle.ForeColor = System.Drawing.Color.Empty
                    End If
                Next
            End If

        Catch ex As Exception

        End Try

    End Sub

#End Region

    Protected Sub chkFilters_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkFilters.CheckedChanged

        fp_Refresh(False)

    End Sub

    ''' <summary>
    ''' Records which grid row's text box changed so focus can be placed later. The first 19
    ''' characters of ClientID are the 16-character gridTESimple_ctl prefix plus the row part, so
    ''' gridTESimple_ctl03_txtActivityID becomes gridTESimple_ctl03_ and then gridTESimple_ctl03_H0.
    ''' Boxes outside the grid store an empty string, and fp_PrintReport overwrites the same key
    ''' with DoNotFocus.
    ''' </summary>
    Protected Sub txtActivityID_TextChanged(ByVal sender As Object, ByVal e As EventArgs)

        Dim lo_ActivityTextBox As TextBox
        lo_ActivityTextBox = CType(sender, TextBox)
        Dim ClientID As String = lo_ActivityTextBox.ClientID
        Dim DomID As String = ""

        If ClientID.StartsWith("gridTESimple_ctl") Then
            DomID = ClientID.Substring(0, 19)
            DomID = DomID.Insert(19, "H0")
        End If

        Session("gs_STFocusID") = DomID.ToString()
    End Sub

    Private Sub fp_SetTimeCardUserSecurity()

        ' When security is on, the billable and overtime checkboxes follow the user's Session
        ' flags. The hidden field carries the memo, billable, overtime and billed-edit flags
        ' joined by pipes, in that order, for the page to read in the browser.
        If Session("gb_SecurityOn") = True Then

            If Session("giAllowBN_NB") = True Then
                chkBillable.Enabled = True
            Else
                chkBillable.Enabled = False
            End If

            If Session("gi_TEAllow_OT") = True Then
                chkOT.Enabled = True
            Else
                chkOT.Enabled = False
            End If

            Me.hdnSTCOPtionalPanelSecurity.Value = Session("giTEAllowMemo") & "|" & Session("giAllowBN_NB") & "|" & Session("gi_TEAllow_OT") & "|" & Session("gi_TEAllowBilledEdit")

        End If

        ' The FRMTIMECARD_SHOW_XTRA setting, defaulting to 0, decides whether chkXtra is shown.
        ' When it is shown, the billed-hours label and box shift right so they sit beside it.
        If gf_GetSettings(Session("cnGlobal"), "FRMTIMECARD_SHOW_XTRA", "0", False, "") = True Then
            chkXtra.Style.Add("display", "block")
            lblBHrs.Style.Add("left", "175px")
            txtBHrs.Style.Add("left", "215px")
        Else
            chkXtra.Style.Add("display", "none")
            lblBHrs.Style.Add("left", "135px")
            txtBHrs.Style.Add("left", "180px")
        End If

    End Sub

    Protected Sub lnkClearBlankRows_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkClearBlankRows.Click
        fp_ClearBlankRows()
    End Sub

    ''' <summary>
    ''' Moves blank rows of f_dtNew to the bottom of the grid while filled rows keep their relative
    ''' order.
    ''' </summary>
    Private Sub fp_ClearBlankRows()
        Dim llLoop As Integer
        Dim newRow As DataRow
        Dim ls_RowCriteria As String

        newRow = Nothing
        ls_RowCriteria = "'0" & gs_DecimalSeperator & "00'" 'TEDateDay 0 DateValue in the GridView

        ' Each pass removes one blank row, wherever it sits, and appends a fresh empty row, so the
        ' row count stays the same. For example, with 5 rows and 2 full, the three blank rows are
        ' removed and three new rows are added.
        Dim lr_Blank() As DataRow = f_dtNew.Select("RowTotal IS NULL OR NOT (RowTotal > " & ls_RowCriteria & ")")
        ' A row counts as blank when RowTotal is null or not above zero in the session's decimal
        ' format. lr_Blank is captured before the loop, so the rows appended here are never
        ' revisited even though their RowTotal is null.
        For llLoop = 0 To lr_Blank.Length - 1
            f_dtNew.Rows.Remove(lr_Blank(llLoop))
            newRow = f_dtNew.NewRow()
            f_dtNew.Rows.Add(newRow)
        Next llLoop

        gridTESimple.DataSource = f_dtNew
        gridTESimple.DataBind()
    End Sub

    ''' <summary>
    ''' Each print link passes a report path relative to the Session ReportsPath folder.
    ''' </summary>
    Protected Sub lnkPrintSV1_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkPrintSV1.Click
        fp_PrintReport("TimeExpense\Weekview Timecard.rpt")
    End Sub
    Protected Sub lnkPrintSV3_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkPrintSV3.Click
        fp_PrintReport("Employee\Employee Time Card(bi-weekly).rpt")
    End Sub
    Protected Sub lnkPrintSV4_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkPrintSV4.Click
        fp_PrintReport("Employee\Employee Time Card(daily).rpt")
    End Sub
    Protected Sub lnkPrintSV5_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkPrintSV5.Click
        fp_PrintReport("Employee\Employee Time Records with Start and Stop Time.rpt")
    End Sub
    Protected Sub lnkPrintSV6_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkPrintSV6.Click
        fp_PrintReport("TimeExpense\Time Verification.rpt")
    End Sub
    Protected Sub lnkPrintSV7_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkPrintSV7.Click
        fp_PrintReport("TimeExpense\Time Verification(with memo).rpt")
    End Sub
    Protected Sub lnkPrintSV8_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkPrintSV8.Click
        fp_PrintReport("Project\project time records.rpt")
    End Sub
    Protected Sub lnkPrintSV9_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkPrintSV9.Click
        fp_PrintReport("Project\Project Time Records(by emp-activity).rpt")
    End Sub
    Protected Sub lnkPrintSV10_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkPrintSV10.Click
        fp_PrintReport("Project\Project Control Hours Comparison.rpt")
    End Sub

    ''' <summary>
    ''' Builds a Crystal selection formula for the shown employee and period, renders the report
    ''' through gp_PrintReportNET and opens the viewer in a popup. An empty report name does
    ''' nothing.
    ''' </summary>
    Private Sub fp_PrintReport(Optional ByVal ls_report As String = "")

        Dim li_Loop As Int16
        Dim ls_BeginDate As String
        Dim ls_EndDate As String
        Dim list As String()
        Dim ls_paramList As String()

        Dim ls_SelFormula As String = ""
        Dim ls_reportname As String = ""
        Dim ls_TransDate As String
        Dim ls_temp As String
        Dim ls_message As String
        ls_TransDate = gf_ConvertDateToString(ddDay.SelectedValue, ddMonth.SelectedValue, ddYear.SelectedValue)
        ls_BeginDate = ""
        ls_EndDate = ""

        li_Loop = 0
        list = Nothing
        ls_paramList = Nothing
        ls_reportname = ""

        ls_temp = "{?PARAM"

        ls_message = ""

        If ls_report <> "" Then

            ' Only the bi-weekly time card, matched by file name regardless of case, uses a
            ' two-week range; every other report uses the week.
            If Path.GetFileName(Session("ReportsPath") & "\" & ls_report).ToUpper = "EMPLOYEE TIME CARD(BI-WEEKLY).RPT" Then
                GetDateFilter("BI-WEEKLY", ls_TransDate, True, ls_BeginDate, ls_EndDate)
            Else
                GetDateFilter("WEEK", ls_TransDate, True, ls_BeginDate, ls_EndDate)
            End If

            'Date Filter
            ls_SelFormula = "(({TimeEntry.TEDate} >= Date(" & CDate(ls_BeginDate).Year & ", " & CDate(ls_BeginDate).Month & ", " & CDate(ls_BeginDate).Day & ")"
            ls_SelFormula = ls_SelFormula & " AND {TimeEntry.TEDate} <= Date(" & CDate(ls_EndDate).Year & ", " & CDate(ls_EndDate).Month & ", " & CDate(ls_EndDate).Day & "))"

            ' The employee bound uses the same text in txtEmpProj as both lower and upper limit.
            ' Single quotes are doubled so a name like O'Neil stays inside the string literal.
            ls_SelFormula = ls_SelFormula & " AND ({TimeEntry.EmployeeID} >= '" & Replace(txtEmpProj.Text.Trim, "'", "''") & "' AND {TimeEntry.EmployeeID} <= '" & Replace(txtEmpProj.Text.Trim, "'", "''") & "'))"

            If ls_SelFormula <> "" Then
                Session("ls_SelFormula") = ls_SelFormula
            End If

            Try
                ls_reportname = Session("ReportsPath") & "\" & ls_report
                Dim filename As String = Path.GetFileNameWithoutExtension(ls_reportname)
                Dim windowname As String = ""
                windowname = filename
                ' Strips these characters from the file name so it can serve as the popup's window
                ' name; Employee Time Card(bi-weekly) becomes EmployeeTimeCardbiweekly. Two
                ' reports share a window only when their names match after stripping.
                windowname = Replace(windowname, " ", "")
                windowname = Replace(windowname, "(", "")
                windowname = Replace(windowname, ")", "")
                windowname = Replace(windowname, "-", "")
                windowname = Replace(windowname, ",", "")
                windowname = Replace(windowname, "-", "")
                windowname = Replace(windowname, "&", "")
                windowname = Replace(windowname, "+", "")
                ' An empty return opens the viewer popup. The text False shows nothing, and any
                ' other text is shown as an alert, encoded for JavaScript.
                ls_message = gp_PrintReportNET("PV", ls_reportname, ls_SelFormula, li_Loop, list, ls_paramList, "", True, "", False, Nothing, "", False, False, "", Nothing, "", "")

                If ls_message <> "" Then
                    If ls_message <> "False" Then
                        Me.Page.ClientScript.RegisterClientScriptBlock(GetType(TimeExpense_SimpleTE), "Alert Message", "<script language=Javascript> alert('" & System.Web.HttpUtility.JavaScriptStringEncode(ls_message) & "' ); </script>")

                    End If
                Else
                    Me.Page.ClientScript.RegisterClientScriptBlock(GetType(TimeExpense_SimpleTE), "MyWin", "<script language=Javascript> var RptWnd=window.open('../ReportCenter/Report_View.aspx','" & windowname & "','status=0,top=20,left=70,toolbar=0,height=800,scrollbars=1,resizable=1, width=900');RptWnd.focus();</script>")
                End If

            Catch ex As Exception
                gp_ExceptionHandler(ex)
            Finally

            End Try

            ' Marks focus as not wanted after printing, replacing any row ID stored by
            ' txtActivityID_TextChanged.
            Session("gs_STFocusID") = "DoNotFocus"
        End If

    End Sub

    ''' <summary>
    ''' Returns True when any ID in the cached activity table begins with pActID, so AB is accepted
    ''' when AB100 exists, and an empty value matches any non-null ID. If the table is missing from
    ''' Session, calling Select on Nothing throws and the catch returns True.
    ''' </summary>
    Protected Overloads Function IsActivityIDValid(ByVal pActID As String) As Boolean

        Dim lr_Row() As DataRow = Nothing

        Try
            lr_Row = CType(Session("TcSTActivityTableAJAX"), DataTable).Select("ID LIKE '" & fp_EscapeLikeValue(pActID) & "%'")

            If Not lr_Row Is Nothing AndAlso lr_Row.Length > 0 Then

                Return True
            Else

                Return False

            End If

        Catch ex As Exception
            'just in case we skipped the range validation
            Return True
        Finally

            lr_Row = Nothing

        End Try

    End Function

    ''' <summary>
    ''' Same prefix test as IsActivityIDValid, run against the cached project table.
    ''' </summary>
    Protected Overloads Function IsProjectIDValid(ByVal pProjID As String) As Boolean

        Dim lr_Row() As DataRow = Nothing

        Try
            lr_Row = CType(Session("TcSTProjectTableAJAX"), DataTable).Select("ID LIKE '" & fp_EscapeLikeValue(pProjID) & "%'")

            If Not lr_Row Is Nothing AndAlso lr_Row.Length > 0 Then

                Return True
            Else

                Return False

            End If

        Catch ex As Exception
            'just in case we skipped the range validation
            Return True
        Finally

            lr_Row = Nothing

        End Try

    End Function

    ''' <summary>
    ''' Makes text literal inside a DataTable LIKE pattern. The characters [, ], * and % are wrapped
    ''' in brackets and single quotes are doubled, so 50% becomes 50[%] and O'Neil becomes O''Neil.
    ''' Nothing yields an empty string, which then matches every ID.
    ''' </summary>
    Private Shared Function fp_EscapeLikeValue(ByVal pValue As String) As String
        If pValue Is Nothing Then Return ""
        Dim lsb As New System.Text.StringBuilder()
        For Each lc As Char In pValue
            Select Case lc
                Case "["c, "]"c, "*"c, "%"c
                    lsb.Append("[").Append(lc).Append("]")
                Case "'"c
                    lsb.Append("''")
                Case Else
                    lsb.Append(lc)
            End Select
        Next
        Return lsb.ToString()
    End Function

    ''' <summary>
    ''' Persists the weekend choice as a per-user setting keyed by the upper-cased user ID, mirrors
    ''' it in Session and redraws the grid.
    ''' </summary>
    Private Sub chkShowWeekends_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkShowWeekends.CheckedChanged
        If chkShowWeekends.Checked = True Then
            Call gf_WriteSettings(Session("cnGlobal"), "SHOW_WEEKENDS", "1", True, UCase(Session("gs_UserID")))
            Session("ShowWeekends") = True
        Else
            Call gf_WriteSettings(Session("cnGlobal"), "SHOW_WEEKENDS", "0", True, UCase(Session("gs_UserID")))
            Session("ShowWeekends") = False
        End If

        fp_Refresh(False)

    End Sub

    ''' <summary>
    ''' Pastes copied week entries through fp_Refresh(True), but only after the permission checks
    ''' below pass.
    ''' </summary>
    Private Sub lnkPasteWeekTimeEntries_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkPasteWeekTimeEntries.Click
        If ViewState("giTE_AllowCopyPaste") = False Then
            Alert.Show("You do not have permission to copy time.", "alert")
            fp_Refresh(False)
            Exit Sub
        End If

        ' Under DCAA or self-editing-only rules, pasting for another employee, compared
        ' case-insensitively, is refused; an empty employee box counts as the user's own card.
        ' Only the DCAA case shows a message, while self-editing-only exits silently and without a
        ' refresh.
        If ViewState("DCAA_Compliant") = True OrElse Session("giTE_SelfEditingOnly") = True Then
            If Not Session("gs_UserID").ToString.ToUpper = txtEmpProj.Text.Trim.ToUpper And Not txtEmpProj.Text.Trim.ToUpper = "" Then
                If ViewState("DCAA_Compliant") = True Then
                    Alert.Show("You cannot copy other's time due to DCAA settings.", "alert")
                End If

                Exit Sub
            End If
        End If

        fp_Refresh(True)

        Me.txtBufferState.Value = -1

    End Sub

End Class
