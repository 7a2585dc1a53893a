' Stores the page's current report filter controls as one row in the Query table, keyed by user,
' report and filter kind, and removes those rows on request. fp_SaveReportFilters looks up the
' ReportID for the report named in ViewState("FilterSettingReportName"). If the user already has a
' row for that report, it hands that row to fp_UpdateMemorizedReport; otherwise it inserts a new
' row and then trims the user's rows once they pass 100. The kind goes into IsSystemFilter: 0 when
' ViewState("IsCustomReport") is True and -1 otherwise, and every method here uses that same
' mapping. The clear handlers delete saved rows for the current report or for all reports, and
' then reset the ViewState report name.
Imports Jayrock.Json
Imports Jayrock.Json.Conversion
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Resources
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Partial Public Class MoreReports
    Inherits System.Web.UI.Page

#Region " Saved Report Filters "
    ''' <summary>
    ''' Saves the current selected filters to Query tables
    ''' </summary>
    ''' <remarks></remarks>
    Sub fp_SaveReportFilters()
        Dim Query As OleDb.OleDbCommandBuilder
        Dim Row As DataRow
        Dim intParentQueryId As Integer
        Dim da_Grid As OleDb.OleDbDataAdapter
        Dim ds_Grid As DataSet
        Dim strSQL As String
        Dim strGUID As String = ""

        'Exit if filters are not set
        If FiltersState.Value <> 1 Then Exit Sub

        ' The report file name in ViewState is the only link to ReportList, so nothing is saved
        ' until some other code has set it.
        If ViewState("FilterSettingReportName") Is Nothing Then Exit Sub

        Dim ReportId As String = ""
        ' Single quotes are doubled before the name is placed in the literal, so a name such as
        ' O'Brien.rpt is sent as 'O''Brien.rpt'.
        ReportId = gf_ExecuteQueryScalar("SELECT ReportID FROM ReportList WHERE ReportFileName='" & Replace(CStr(ViewState("FilterSettingReportName")), "'", "''") & "';", Session("cnGlobal"))
        ' An empty result or "0" means the report was not found, and nothing is saved.
        If Not (ReportId <> "0" And ReportId <> "") Then Exit Sub

        ' The same 0/-1 choice is repeated in both clear methods, so all three must keep the same
        ' mapping or saved rows will not be found or deleted.
        If ViewState("IsCustomReport") = True Then
            intParentQueryId = 0
        Else
            intParentQueryId = -1
        End If

        ' An existing row for this user, kind and report is updated in place instead of getting a
        ' second row. The QueryID lookup repeats this WHERE clause exactly.
        If gf_ExecuteQueryScalar("SELECT COUNT(*) FROM Query WHERE IsSystemFilter=" & intParentQueryId & " AND EmployeeID='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "' AND ReportID=" & gf_AppendSQLInsertString(ReportId, "guid", Session("gs_DataProvider")) & ";", Session("cnGlobal"), "") > 0 Then
            Dim QueryIDExisted As String = gf_ExecuteQueryScalar("SELECT QueryID FROM Query WHERE IsSystemFilter=" & intParentQueryId & " AND EmployeeID='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "' AND ReportID=" & gf_AppendSQLInsertString(ReportId, "guid", Session("gs_DataProvider")) & ";", Session("cnGlobal"))

            Call fp_UpdateMemorizedReport(QueryIDExisted)
        Else

            'Insert Query
            strSQL = ""

            ds_Grid = New DataSet()

            'basic query setup
            strSQL = "" : strGUID = ""
            ' WHERE 1 = 2 matches no row, so Fill brings back only the Query table's columns,
            ' which gives NewRow its schema.
            strSQL = "SELECT * FROM Query WHERE 1 = 2 ;"
            da_Grid = New OleDb.OleDbDataAdapter(strSQL, CType(Session("cnGlobal"), OleDb.OleDbConnection))
            ' The builder generates the INSERT that da_Grid.Update uses from this SELECT; without
            ' it the adapter has no insert command.
            Query = New OleDb.OleDbCommandBuilder(da_Grid)

            da_Grid.Fill(ds_Grid, "Qry")

            Row = ds_Grid.Tables("Qry").NewRow
            Row("QueryID") = Guid.NewGuid()
            Row("QueryString") = Trim(txtQuery.Text) & ""
            ' CInt of a Boolean gives -1 for True in VB, so checked boxes and options are stored
            ' as -1 and unchecked ones as 0.
            Row("QueryAppend") = CInt(chkAppend.Checked)
            Row("Q1On") = CInt(chk1.Checked)
            Row("Q1And") = CInt(opt1a.Checked)
            ' The "None" placeholder is stored as an empty string, and clearing sets the dropdowns
            ' back to "None".
            Row("Q1Field") = IIf(cmbField1.SelectedValue = "None", "", cmbField1.SelectedValue)
            ' Slots 1 and 2 are date filters whose bounds are built from separate day, month and
            ' year dropdowns; their range choices are saved further down.
            Row("Q1From") = gf_ConvertDateToString(ddFromDay1.SelectedValue, ddFromMonth1.SelectedValue, ddFromYear1.SelectedValue)
            Row("Q1To") = gf_ConvertDateToString(ddToDay1.SelectedValue, ddToMonth1.SelectedValue, ddToYear1.SelectedValue)
            Row("Q2On") = CInt(chk2.Checked)
            Row("Q2And") = CInt(opt2a.Checked)
            Row("Q2Field") = IIf(cmbField2.SelectedValue = "None", "", cmbField2.SelectedValue)
            Row("Q2From") = gf_ConvertDateToString(ddFromDay2.SelectedValue, ddFromMonth2.SelectedValue, ddFromYear2.SelectedValue)
            Row("Q2To") = gf_ConvertDateToString(ddToDay2.SelectedValue, ddToMonth2.SelectedValue, ddToYear2.SelectedValue)
            Row("Q3On") = CInt(chk3.Checked)
            Row("Q4On") = CInt(chk4.Checked)
            Row("Q5On") = CInt(chk5.Checked)
            Row("Q6On") = CInt(chk6.Checked)
            Row("Q7On") = CInt(chk7.Checked)
            Row("Q8On") = CInt(chk8.Checked)
            Row("Q3And") = CInt(Opt3a.Checked)
            Row("Q4And") = CInt(Opt4a.Checked)
            Row("Q5And") = CInt(Opt5a.Checked)
            Row("Q6And") = CInt(Opt6a.Checked)
            Row("Q7And") = CInt(Opt7a.Checked)
            Row("Q8And") = CInt(Opt8a.Checked)
            Row("Q1Not") = CInt(chkNOT1.Checked)
            Row("Q2Not") = CInt(chkNOT2.Checked)
            Row("Q3Not") = CInt(chkNOT3.Checked)
            Row("Q4Not") = CInt(chkNOT4.Checked)
            Row("Q5Not") = CInt(chkNOT5.Checked)
            Row("Q6Not") = CInt(chkNOT6.Checked)
            Row("Q7Not") = CInt(chkNOT7.Checked)
            Row("Q8Not") = CInt(chkNOT8.Checked)
            Row("Q3Field") = IIf(cmbField3.SelectedValue = "None", "", cmbField3.SelectedValue)
            Row("Q4Field") = IIf(cmbField4.SelectedValue = "None", "", cmbField4.SelectedValue)
            Row("Q5Field") = IIf(cmbField5.SelectedValue = "None", "", cmbField5.SelectedValue)
            Row("Q6Field") = IIf(cmbField6.SelectedValue = "None", "", cmbField6.SelectedValue)

            Dim FieldLabel As String = ""
            ' For slots 7 and 8, every occurrence of the second "^" piece is replaced by the
            ' result of gf_GetReportFieldName. With "A^B", only "B" is swapped, leaving "A^" plus
            ' that result. A value with no "^" is stored empty, even when it is not "None".
            If cmbField7.SelectedValue <> "None" AndAlso cmbField7.SelectedValue.Contains("^") Then
                Dim strtmp() As String = cmbField7.SelectedValue.Split("^")
                Dim strField As String = ""
                FieldLabel = cmbField7.SelectedValue.ToString.Replace(strtmp(1), gf_GetReportFieldName(strtmp(1), strField))
                Row("Q7Field") = FieldLabel
            Else
                Row("Q7Field") = ""
            End If

            If cmbField8.SelectedValue <> "None" AndAlso cmbField8.SelectedValue.Contains("^") Then
                Dim strtmp() As String = cmbField8.SelectedValue.Split("^")
                Dim strField As String = ""
                FieldLabel = cmbField8.SelectedValue.ToString.Replace(strtmp(1), gf_GetReportFieldName(strtmp(1), strField))
                Row("Q8Field") = FieldLabel
            Else
                Row("Q8Field") = ""
            End If

            ' Slots 3 to 6 take the visible dropdown's display text, not its value, or else the
            ' text box whose number is two lower (slot 3 uses TxtFrom1).
            If cmbFrom3.Visible = True Then
                Row("Q3From") = cmbFrom3.SelectedItem.Text
            Else
                Row("Q3From") = Trim(TxtFrom1.Text) & ""
            End If

            If cmbFrom4.Visible = True Then
                Row("Q4From") = cmbFrom4.SelectedItem.Text
            Else
                Row("Q4From") = Trim(TxtFrom2.Text) & ""
            End If

            If cmbFrom5.Visible = True Then
                Row("Q5From") = cmbFrom5.SelectedItem.Text
            Else
                Row("Q5From") = Trim(TxtFrom3.Text) & ""
            End If

            If cmbFrom6.Visible = True Then
                Row("Q6From") = cmbFrom6.SelectedItem.Text
            Else
                Row("Q6From") = Trim(TxtFrom4.Text) & ""
            End If

            ' Slots 7 and 8 have only text boxes, so there is no visibility check.
            Row("Q7From") = Trim(TxtFrom5.Text) & ""
            Row("Q8From") = Trim(TxtFrom6.Text) & ""

            If cmbTo3.Visible = True Then
                Row("Q3To") = cmbTo3.SelectedItem.Text
            Else
                Row("Q3To") = Trim(TxtTo1.Text) & ""
            End If

            If cmbTo4.Visible = True Then
                Row("Q4To") = cmbTo4.SelectedItem.Text
            Else
                Row("Q4To") = Trim(TxtTo2.Text) & ""
            End If

            If cmbTo5.Visible = True Then
                Row("Q5To") = cmbTo5.SelectedItem.Text
            Else
                Row("Q5To") = Trim(TxtTo3.Text) & ""
            End If

            If cmbTo6.Visible = True Then
                Row("Q6To") = cmbTo6.SelectedItem.Text
            Else
                Row("Q6To") = Trim(TxtTo4.Text) & ""
            End If

            Row("Q7To") = Trim(TxtTo5.Text) & ""
            Row("Q8To") = Trim(TxtTo6.Text) & ""

            'Custom Select Query can be selected
            If (Row("Q3From") <> "" Or Not txtDiscrete1.Text.ToUpper = "SELECT ITEMS") Then
                If OptRange1.Checked Then
                    Row("Q3From") = "BRINOMEX_RANGE^" & Row("Q3From")
                Else
                    Row("Q3From") = "BRINOMEX_DISCRETE^" & fp_MakeDiscreteFilterString(1)
                End If
            End If

            If (Row("Q4From") <> "" Or Not txtDiscrete2.Text.ToUpper = "SELECT ITEMS") Then
                If OptRange2.Checked Then
                    Row("Q4From") = "BRINOMEX_RANGE^" & Row("Q4From")
                Else
                    Row("Q4From") = "BRINOMEX_DISCRETE^" & fp_MakeDiscreteFilterString(2)
                End If
            End If

            If (Row("Q5From") <> "" Or Not txtDiscrete3.Text.ToUpper = "SELECT ITEMS") Then
                If OptRange3.Checked Then
                    Row("Q5From") = "BRINOMEX_RANGE^" & Row("Q5From")
                Else
                    Row("Q5From") = "BRINOMEX_DISCRETE^" & fp_MakeDiscreteFilterString(3)
                End If
            End If

            If (Row("Q6From") <> "" Or Not txtDiscrete4.Text.ToUpper = "SELECT ITEMS") Then
                If OptRange4.Checked Then
                    Row("Q6From") = "BRINOMEX_RANGE^" & Row("Q6From")
                Else
                    Row("Q6From") = "BRINOMEX_DISCRETE^" & fp_MakeDiscreteFilterString(4)
                End If
            End If

            If (Row("Q7From") <> "" Or Not txtDiscrete5.Text.ToUpper = "SELECT ITEMS") Then
                If OptRange5.Checked Then
                    Row("Q7From") = "BRINOMEX_RANGE^" & Row("Q7From")
                Else
                    Row("Q7From") = "BRINOMEX_DISCRETE^" & fp_MakeDiscreteFilterString(5)
                End If
            End If

            If (Row("Q8From") <> "" Or Not txtDiscrete6.Text.ToUpper = "SELECT ITEMS") Then
                If OptRange6.Checked Then
                    Row("Q8From") = "BRINOMEX_RANGE^" & Row("Q8From")
                Else
                    Row("Q8From") = "BRINOMEX_DISCRETE^" & fp_MakeDiscreteFilterString(6)
                End If
            End If

            Row("QSand") = CInt(OptQSa.Checked)
            Row("QSOn") = CInt(OptQSo.Checked)
            ' LastUpdated and CreatedOn are stored in UTC, converted from the server's local time
            ' zone.
            Row("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)
            Row("Q1DateRange") = cmbDate1.SelectedValue
            Row("Q2DateRange") = cmbDate2.SelectedValue

            Row("IsLegacy") = 0
            Row("CreatedOn") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)
            ' These are the columns that the count lookup at the top matches on, so a later save
            ' for this report takes the update path. QueryName is also set to the ReportID.
            Row("IsSystemFilter") = intParentQueryId
            Row("EmployeeID") = Session("gs_UserID")
            Row("ReportID") = ReportId
            Row("QueryName") = ReportId
            Row("QueryReport") = ViewState("FilterSettingReportName")
            ds_Grid.Tables("Qry").Rows.Add(Row)
            ' HasChanges(Added) is true after Rows.Add, so Update sends one INSERT. An exception
            ' from it is caught with no action, and the method goes on to the cap check.
            Try
                If ds_Grid.HasChanges(DataRowState.Added) Then
                    da_Grid.Update(ds_Grid.Tables("Qry"))
                End If
            Catch ex As Exception
            End Try


            'Max 100 records
            If gf_ExecuteQueryScalar("SELECT COUNT(*) FROM Query WHERE IsSystemFilter=" & intParentQueryId & " AND EmployeeID='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "';", Session("cnGlobal"), "") > 100 Then
                ' When this user's count for this filter kind passes 100, their rows of this kind
                ' carrying the ReportID of their oldest entry by CreatedOn are deleted in one step. Only one
                ' ReportID goes per save, so the 101st save trims back to 100.
                Dim strQuery As String = "DELETE T FROM Query T WHERE T.IsSystemFilter=" & intParentQueryId & " AND T.EmployeeID='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "' AND T.ReportID IN ( SELECT TOP 1 ReportID FROM Query WHERE IsSystemFilter=" & intParentQueryId & " AND EmployeeID='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "' ORDER BY CreatedOn );"

                ' The count that triggers this covers all of the user's reports of this kind, not
                ' only the current report.
                gf_ExecuteQuery(Session("cnGlobal"), strQuery)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Loads only the user's -1 (standard) saved rows into ViewState under the key
    ''' "fdt_SavedFilers", whatever IsCustomReport holds, plus a list of .rpt reports outside the
    ''' Accounts Payable group into Session. A failure in either step is caught with nothing done,
    ''' so any value set before the failure stays.
    ''' </summary>
    Private Sub fp_SetSavedFiltersDataTable()
        Try
            ViewState("fdt_SavedFilers") = gf_GetDataTable2(Session("cnGlobal"), "SELECT * FROM Query WHERE IsSystemFilter=-1 AND EmployeeID='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "';")
            Dim strSQL As String = ""
            ' The string join operator depends on the provider: "+" for SQL and "&" otherwise.
            ' Either way the ID looks like "Sales.rpt |. Monthly Sales" for file Sales.rpt and
            ' name Monthly Sales.
            Select Case UCase(Session("gs_DataProvider"))
                Case "SQL" : strSQL = "SELECT ReportFileName + ' |. ' + ReportName AS ID , ReportID FROM ReportList WHERE RIGHT(ReportFileName,4)='.rpt' AND ReportGroup <> 'Accounts Payable';"
                Case Else : strSQL = "SELECT ReportFileName  & "" |. ""  & ReportName AS ID , ReportID FROM ReportList WHERE RIGHT(ReportFileName,4)='.rpt' AND ReportGroup <> 'Accounts Payable';"
            End Select

            Session("ReportCenterReportListDT") = gf_GetDataTable2(Session("cnGlobal"), strSQL)
        Catch ex As Exception
        End Try
    End Sub

#Region "Saved Filters [Legacy version]"

    ''' <summary>
    ''' The image button and the link both lead to the same clear routine.
    ''' </summary>
    Private Sub cmdClear_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClear.Click
        fp_ClearReportFilters()
    End Sub

    Private Sub lnkClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkClear.Click
        fp_ClearReportFilters()
    End Sub


    ''' <summary>
    ''' Acts only when lblReportName shows a report. It resets the controls through fp_ResetAll,
    ''' sets the slot 3 to 8 dropdowns back to "None", and deletes that report's saved rows.
    ''' </summary>
    Private Sub fp_ClearReportFilters()

        Dim intParentQueryId As Integer

        If ViewState("IsCustomReport") = True Then
            intParentQueryId = 0
        Else
            intParentQueryId = -1
        End If
        'clear all the filters
        If lblReportName.Text <> "" Then
            fp_ResetAll()

            cmbField3.SelectedValue = "None"
            cmbField4.SelectedValue = "None"
            cmbField5.SelectedValue = "None"
            cmbField6.SelectedValue = "None"
            cmbField7.SelectedValue = "None"
            cmbField8.SelectedValue = "None"

            'Delete filter
            If Not ViewState("FilterSettingReportName") Is Nothing Then
                ' Matches on QueryReport, the file name stored at save time, not on ReportID, and
                ' removes every row this user has for that report and kind.
                Dim strSQL As String = "DELETE FROM Query WHERE QueryReport ='" & Replace(CStr(ViewState("FilterSettingReportName")), "'", "''") & "' AND  IsSystemFilter=" & intParentQueryId & " AND EmployeeID='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "';"
                gf_ExecuteQuery(Session("cnGlobal"), strSQL)

                ' With the name cleared, fp_SaveReportFilters exits early, so the cleared filters
                ' are not written straight back until the name is set again.
                ViewState("FilterSettingReportName") = Nothing

            End If
        End If
    End Sub

    Private Sub cmdClearAll_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClearAll.Click

        fp_ClearAllReportFilters()

    End Sub

    Private Sub lnkClearAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkClearAll.Click

        fp_ClearAllReportFilters()

    End Sub

    ''' <summary>
    ''' Deletes every saved row of the current kind for this user across all reports, unlike
    ''' fp_ClearReportFilters, which deletes rows for one report.
    ''' </summary>
    Private Sub fp_ClearAllReportFilters()

        Dim intParentQueryId As Integer
        If ViewState("IsCustomReport") = True Then
            intParentQueryId = 0
        Else
            intParentQueryId = -1
        End If
        'Delete filter
        Dim strSQL As String = "DELETE FROM Query WHERE  IsSystemFilter=" & intParentQueryId & " AND EmployeeID='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "';"
        ' The confirmation appears only when gf_ExecuteQuery returns more than 0.
        If gf_ExecuteQuery(Session("cnGlobal"), strSQL) > 0 Then

            ' RegisterClientScriptBlock emits a given type and key pair once per page, so repeated
            ' calls in one request add the message only once.
            Page.ClientScript.RegisterClientScriptBlock(GetType(PTO_PTOReview), "Alert Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('" & "All Saved filters deleted successfully." & "'); </script>")

        End If

        ' The report name is cleared whether or not any rows were deleted.
        ViewState("FilterSettingReportName") = Nothing

    End Sub


#End Region

#End Region


End Class
