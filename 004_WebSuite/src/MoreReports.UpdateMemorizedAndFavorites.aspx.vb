' Saves the filter settings of a memorized report, marks reports as favorites, opens a report
' chosen from the favorites tree, deletes memorized reports or groups, and switches the report
' tree into legacy view. It has three report trees: tv, tvMemorized and tvFavorites. A node value
' is read as a backslash-separated path whose first segment is an ID and whose later segments end
' in a ".rpt" file name. Database work runs on the OleDb connection held in Session("cnGlobal"),
' with GUID values formatted for Session("gs_DataProvider"). Selecting a favorite sets the report
' labels, then runs the favorite check, the filter list load, the reset and the similar-reports
' build, in that order.
Imports System.Data.OleDb
Imports System.Math
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.Configuration
Imports System.Drawing
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared
Imports System.IO
Imports System.Security.AccessControl
Imports System.Web.UI.WebControls.WebControl
Imports System.Web.UI.Page
Imports System.Web.HttpServerUtility
Imports CrystalDecisions.Web
Imports CrystalDecisions.CrystalReports.Engine.FormatType

Partial Public Class MoreReports
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

#End Region

#Region " All Subs/Functions "

    ''' <summary>
    ''' Loads the single Query row for the report, copies every filter control on the page into that
    ''' row, and writes it back through the adapter. When pQueryID is empty, the ID comes from the
    ''' selected memorized node instead.
    ''' </summary>
    Public Sub fp_UpdateMemorizedReport(Optional ByVal pQueryID As String = "")
        '----------------------------------------------------------
        ' Save the contents of the current query string for the 
        ' chosen memorized query name
        '----------------------------------------------------------
        Dim lds_Query As New DataSet()
        Dim lsql_Selection As String = ""
        Dim lobjDataAdapter As OleDbDataAdapter
        Dim lobjCBuilder As OleDbCommandBuilder
        Dim lrow_Query() As DataRow
        Dim lstrQueryID As String = ""
        '----------------------------------------------------------
        ' Just a quick check to make sure something is selected
        '----------------------------------------------------------
        If pQueryID = "" Then
            ' With no ID passed and no memorized node selected, nothing is read or saved and the
            ' report label is cleared.
            If tvMemorized.SelectedNode Is Nothing Then
                Alert.Show("Please select a report before saving it.", "alert")
                lblReportName.Text = ""
                Exit Sub
            Else
                ' Only the first segment of the node value is the QueryID. For example, a node
                ' value of "id\Folder\X.rpt" gives "id".
                lsql_Selection = "SELECT * FROM Query WHERE QueryID = " + gf_AppendSQLInsertString(tvMemorized.SelectedNode.Value.Split("\")(0), "GUID", Session("gs_DataProvider")) + " ;"
                lstrQueryID = tvMemorized.SelectedNode.Value.Split("\")(0)
            End If
        Else
            lsql_Selection = "SELECT * FROM Query WHERE QueryID = " + gf_AppendSQLInsertString(pQueryID, "GUID", Session("gs_DataProvider")) + " ;"
            lstrQueryID = pQueryID
        End If
        '----------------------------------------------------------
        ' If not, continue with updating the query
        '----------------------------------------------------------
        lobjDataAdapter = New OleDbDataAdapter(lsql_Selection, CType(Session("cnGlobal"), OleDbConnection))
        ' The command builder creates the UPDATE command from the SELECT text, so that
        ' lobjDataAdapter.Update can write the edited row back. This only works because the SELECT
        ' reads from the single Query table.
        lobjCBuilder = New OleDbCommandBuilder(lobjDataAdapter)
        lobjDataAdapter.Fill(lds_Query, "Qry")
        ' The filled table is filtered again by QueryID. If no row matches, the method ends
        ' without saving and without showing a message.
        lrow_Query = lds_Query.Tables("Qry").Select("QueryID='" & lstrQueryID & "'")
        If lrow_Query.Length > 0 Then
            ' Every column below is set on the same row between BeginEdit and EndEdit, so the row
            ' is marked Modified only once.
            lrow_Query(0).BeginEdit()
            '---------------------------------------------------------
            'here lets not handle whether it is a drilldown.  Save as is.
            lrow_Query(0).Item("QueryString") = Trim(txtQuery.Text) & ""
            '---------------------------------------------------------
            lrow_Query(0).Item("QueryAppend") = CInt(chkAppend.Checked)
            ' In VB, CInt of a Boolean gives -1 for True and 0 for False, so every On, And and Not
            ' column stores -1 or 0.
            lrow_Query(0).Item("Q1On") = CInt(chk1.Checked)
            lrow_Query(0).Item("Q1And") = CInt(opt1a.Checked)
            ' The "None" choice in a field dropdown is stored as an empty string.
            lrow_Query(0).Item("Q1Field") = IIf(cmbField1.SelectedValue = "None", "", cmbField1.SelectedValue)
            ' The first two filters are date filters; their From and To values are built from
            ' separate day, month and year dropdowns.
            lrow_Query(0).Item("Q1From") = gf_ConvertDateToString(ddFromDay1.SelectedValue, ddFromMonth1.SelectedValue, ddFromYear1.SelectedValue)
            lrow_Query(0).Item("Q1To") = gf_ConvertDateToString(ddToDay1.SelectedValue, ddToMonth1.SelectedValue, ddToYear1.SelectedValue)
            lrow_Query(0).Item("Q2On") = CInt(chk2.Checked)
            lrow_Query(0).Item("Q2And") = CInt(opt2a.Checked)
            lrow_Query(0).Item("Q2Field") = IIf(cmbField2.SelectedValue = "None", "", cmbField2.SelectedValue)
            lrow_Query(0).Item("Q2From") = gf_ConvertDateToString(ddFromDay2.SelectedValue, ddFromMonth2.SelectedValue, ddFromYear2.SelectedValue)
            lrow_Query(0).Item("Q2To") = gf_ConvertDateToString(ddToDay2.SelectedValue, ddToMonth2.SelectedValue, ddToYear2.SelectedValue)
            lrow_Query(0).Item("Q3On") = CInt(chk3.Checked)
            lrow_Query(0).Item("Q4On") = CInt(chk4.Checked)
            lrow_Query(0).Item("Q5On") = CInt(chk5.Checked)
            lrow_Query(0).Item("Q6On") = CInt(chk6.Checked)
            lrow_Query(0).Item("Q7On") = CInt(chk7.Checked)
            lrow_Query(0).Item("Q8On") = CInt(chk8.Checked)

            ' The Opt?a radio buttons for filters 3 to 8 are saved in the same -1/0 form as the
            ' checkboxes.
            lrow_Query(0).Item("Q3And") = CInt(Opt3a.Checked)
            lrow_Query(0).Item("Q4And") = CInt(Opt4a.Checked)
            lrow_Query(0).Item("Q5And") = CInt(Opt5a.Checked)
            lrow_Query(0).Item("Q6And") = CInt(Opt6a.Checked)
            lrow_Query(0).Item("Q7And") = CInt(Opt7a.Checked)
            lrow_Query(0).Item("Q8And") = CInt(Opt8a.Checked)

            ' Each of the eight filters has its own NOT flag, stored in the same -1/0 form.
            lrow_Query(0).Item("Q1Not") = CInt(chkNOT1.Checked)
            lrow_Query(0).Item("Q2Not") = CInt(chkNOT2.Checked)
            lrow_Query(0).Item("Q3Not") = CInt(chkNOT3.Checked)
            lrow_Query(0).Item("Q4Not") = CInt(chkNOT4.Checked)
            lrow_Query(0).Item("Q5Not") = CInt(chkNOT5.Checked)
            lrow_Query(0).Item("Q6Not") = CInt(chkNOT6.Checked)
            lrow_Query(0).Item("Q7Not") = CInt(chkNOT7.Checked)
            lrow_Query(0).Item("Q8Not") = CInt(chkNOT8.Checked)

            ' For filters 3 to 6, the selected field value is stored as it is, unlike filters 7
            ' and 8 below.
            lrow_Query(0).Item("Q3Field") = IIf(cmbField3.SelectedValue = "None", "", cmbField3.SelectedValue)
            lrow_Query(0).Item("Q4Field") = IIf(cmbField4.SelectedValue = "None", "", cmbField4.SelectedValue)
            lrow_Query(0).Item("Q5Field") = IIf(cmbField5.SelectedValue = "None", "", cmbField5.SelectedValue)
            lrow_Query(0).Item("Q6Field") = IIf(cmbField6.SelectedValue = "None", "", cmbField6.SelectedValue)

            Dim strArr As String()
            Dim strFieldName As String = ""
            ' Filters 7 and 8 hold values joined by "^". The second segment is replaced with the
            ' result of gf_GetReportFieldName. String.Replace changes every occurrence of that
            ' segment in the whole value, not just the second slot. A value without "^" is saved
            ' as an empty field.
            If cmbField7.SelectedValue <> "None" AndAlso cmbField7.SelectedValue.Contains("^") Then

                strArr = cmbField7.SelectedValue.Split("^")
                strFieldName = cmbField7.SelectedValue.ToString.Replace(strArr(1) _
                    , gf_GetReportFieldName(strArr(1), ""))

                lrow_Query(0).Item("Q7Field") = strFieldName

            Else
                lrow_Query(0).Item("Q7Field") = ""

            End If

            If cmbField8.SelectedValue <> "None" AndAlso cmbField8.SelectedValue.Contains("^") Then

                ' Same conversion as filter 7. strArr and strFieldName are reused here, so they
                ' must be reassigned before they are read.
                strArr = cmbField8.SelectedValue.Split("^")
                strFieldName = cmbField8.SelectedValue.ToString.Replace(strArr(1) _
                    , gf_GetReportFieldName(strArr(1), ""))

                lrow_Query(0).Item("Q8Field") = strFieldName
            Else
                lrow_Query(0).Item("Q8Field") = ""
            End If

            ' When the combo box is visible, its displayed text is saved, not its value. Otherwise
            ' the matching text box is used. The text boxes are numbered two lower: filter 3 uses
            ' TxtFrom1, filter 6 uses TxtFrom4.
            If cmbFrom3.Visible = True Then
                lrow_Query(0).Item("Q3From") = cmbFrom3.SelectedItem.Text
            Else
                lrow_Query(0).Item("Q3From") = Trim(TxtFrom1.Text) & ""
            End If
            If cmbFrom4.Visible = True Then
                lrow_Query(0).Item("Q4From") = cmbFrom4.SelectedItem.Text
            Else
                lrow_Query(0).Item("Q4From") = Trim(TxtFrom2.Text) & ""
            End If
            If cmbFrom5.Visible = True Then
                lrow_Query(0).Item("Q5From") = cmbFrom5.SelectedItem.Text
            Else
                lrow_Query(0).Item("Q5From") = Trim(TxtFrom3.Text) & ""
            End If
            If cmbFrom6.Visible = True Then
                lrow_Query(0).Item("Q6From") = cmbFrom6.SelectedItem.Text
            Else
                lrow_Query(0).Item("Q6From") = Trim(TxtFrom4.Text) & ""
            End If

            ' Filters 7 and 8 have no combo boxes, so their From values always come from TxtFrom5
            ' and TxtFrom6.
            lrow_Query(0).Item("Q7From") = Trim(TxtFrom5.Text) & ""
            lrow_Query(0).Item("Q8From") = Trim(TxtFrom6.Text) & ""
            ' The To values follow the same combo-or-text-box rule and the same numbering offset
            ' as the From values.
            If cmbTo3.Visible = True Then
                lrow_Query(0).Item("Q3To") = cmbTo3.SelectedItem.Text
            Else
                lrow_Query(0).Item("Q3To") = Trim(TxtTo1.Text) & ""
            End If
            If cmbTo4.Visible = True Then
                lrow_Query(0).Item("Q4To") = cmbTo4.SelectedItem.Text
            Else
                lrow_Query(0).Item("Q4To") = Trim(TxtTo2.Text) & ""
            End If
            If cmbTo5.Visible = True Then
                lrow_Query(0).Item("Q5To") = cmbTo5.SelectedItem.Text
            Else
                lrow_Query(0).Item("Q5To") = Trim(TxtTo3.Text) & ""
            End If
            If cmbTo6.Visible = True Then
                lrow_Query(0).Item("Q6To") = cmbTo6.SelectedItem.Text
            Else
                lrow_Query(0).Item("Q6To") = Trim(TxtTo4.Text) & ""
            End If

            ' Like their From values, the To values of filters 7 and 8 always come from text
            ' boxes.
            lrow_Query(0).Item("Q7To") = Trim(TxtTo5.Text) & ""
            lrow_Query(0).Item("Q8To") = Trim(TxtTo6.Text) & ""

            '- save the range, or the multi-select filters if no range is chosen -'
            If lrow_Query(0).Item("Q3From") <> "" _
                Or txtDiscrete1.Text.ToUpper <> "SELECT ITEMS" Then
                If OptRange1.Checked = True Then
                    lrow_Query(0).Item("Q3From") = "BRINOMEX_RANGE^" & lrow_Query(0).Item("Q3From")
                Else
                    ' fp_MakeDiscreteFilterString takes the filter number minus two, so filter 3
                    ' passes 1, matching txtDiscrete1 and OptRange1.
                    lrow_Query(0).Item("Q3From") = "BRINOMEX_DISCRETE^" & fp_MakeDiscreteFilterString(1)
                End If
            End If
            If lrow_Query(0).Item("Q4From") <> "" _
                Or txtDiscrete2.Text.ToUpper <> "SELECT ITEMS" Then
                If OptRange2.Checked = True Then
                    lrow_Query(0).Item("Q4From") = "BRINOMEX_RANGE^" & lrow_Query(0).Item("Q4From")
                Else
                    lrow_Query(0).Item("Q4From") = "BRINOMEX_DISCRETE^" & fp_MakeDiscreteFilterString(2)
                End If
            End If
            If lrow_Query(0).Item("Q5From") <> "" _
                Or txtDiscrete3.Text.ToUpper <> "SELECT ITEMS" Then
                If OptRange3.Checked = True Then
                    lrow_Query(0).Item("Q5From") = "BRINOMEX_RANGE^" & lrow_Query(0).Item("Q5From")
                Else
                    lrow_Query(0).Item("Q5From") = "BRINOMEX_DISCRETE^" & fp_MakeDiscreteFilterString(3)
                End If
            End If
            If lrow_Query(0).Item("Q6From") <> "" _
                Or txtDiscrete4.Text.ToUpper <> "SELECT ITEMS" Then
                If OptRange4.Checked = True Then
                    lrow_Query(0).Item("Q6From") = "BRINOMEX_RANGE^" & lrow_Query(0).Item("Q6From")
                Else
                    lrow_Query(0).Item("Q6From") = "BRINOMEX_DISCRETE^" & fp_MakeDiscreteFilterString(4)
                End If
            End If
            If lrow_Query(0).Item("Q7From") <> "" _
                Or txtDiscrete5.Text.ToUpper <> "SELECT ITEMS" Then
                If OptRange5.Checked = True Then
                    lrow_Query(0).Item("Q7From") = "BRINOMEX_RANGE^" & lrow_Query(0).Item("Q7From")
                Else
                    lrow_Query(0).Item("Q7From") = "BRINOMEX_DISCRETE^" & fp_MakeDiscreteFilterString(5)
                End If
            End If
            If lrow_Query(0).Item("Q8From") <> "" _
                Or txtDiscrete6.Text.ToUpper <> "SELECT ITEMS" Then
                If OptRange6.Checked = True Then
                    lrow_Query(0).Item("Q8From") = "BRINOMEX_RANGE^" & lrow_Query(0).Item("Q8From")
                Else
                    lrow_Query(0).Item("Q8From") = "BRINOMEX_DISCRETE^" & fp_MakeDiscreteFilterString(6)
                End If
            End If

            ' The two options that join the filter groups are stored in the same -1/0 form as the
            ' other flags.
            lrow_Query(0).Item("QSand") = CInt(OptQSa.Checked)
            lrow_Query(0).Item("QSOn") = CInt(OptQSo.Checked)

            ' LastUpdated is stored in UTC, converted from the server's local time.
            lrow_Query(0).Item("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)

            ' The date-range combo values for the two date filters are saved next to their
            ' explicit From/To dates.
            lrow_Query(0).Item("Q1DateRange") = cmbDate1.SelectedValue
            lrow_Query(0).Item("Q2DateRange") = cmbDate2.SelectedValue

            ' Every save resets IsLegacy to 0, whatever the row held before.
            lrow_Query(0).Item("IsLegacy") = 0

            lrow_Query(0).EndEdit()
            Try
                ' Update runs only when the row is Modified. Any exception is turned into an alert
                ' and is not rethrown.
                If lds_Query.HasChanges(DataRowState.Modified) Then
                    lobjDataAdapter.Update(lds_Query.Tables("Qry"))
                End If
            Catch ex As Exception
                Alert.Show("The report could not be saved. Please try again.", "alert")
            End Try
        End If

    End Sub

    ''' <summary>
    ''' The image button and the link both run the same bookmark routine.
    ''' </summary>
    Protected Sub cmdFavorite_Click(sender As Object, e As ImageClickEventArgs) Handles cmdFavorite.Click

        fp_BookmarkReport()

    End Sub

    Protected Sub lnkFavorite_Click(sender As Object, e As EventArgs) Handles lnkFavorite.Click

        fp_BookmarkReport()

    End Sub

    ''' <summary>
    ''' Finds the report's ID and description, then sets the favorite star, tooltips and link weight
    ''' from whether MyReports holds a row for this report and the current user. With no ID passed,
    ''' txtpnl.Value picks the tree to read: 1 for tv, 2 for tvMemorized, 3 for tvFavorites. Any
    ''' exception in this method is caught and ignored, so the star keeps its previous state.
    ''' </summary>
    Protected Sub fp_CheckForFavoriteReport(Optional pReportID As String = "")
        Dim lrow_Report As DataRowCollection
        Dim lobj_ExecScalar As Object
        Dim lstr_ReportName As String
        Dim fileName As Object
        Try
            If pReportID = "" Then
                If txtpnl.Value = 1 Then

                    ' On panel 1 the method stops early only when there is no selected .rpt node
                    ' and no report name is stored in ViewState.
                    If (tv.SelectedNode Is Nothing OrElse tv.SelectedNode.Value.Contains(".rpt") = False) _
                        And ViewState("lvs_ReportName") Is Nothing Then

                        Exit Sub

                    End If
                    If tv.SelectedNode Is Nothing Then
                        ' With no node selected, the report is looked up by the file name stored
                        ' in ViewState. Single quotes are doubled for the SQL literal.
                        lrow_Report = gf_GetDataRows("SELECT ReportID, Description FROM ReportList WHERE ReportFileName='" & Replace(CStr(ViewState("lvs_ReportName")), "'", "''") & "';")

                        ' A Nothing result from gf_GetDataRows sets fb_ReportNotInDB and ends the
                        ' method. Zero rows instead leaves pReportID empty, and the count query
                        ' below still runs.
                        If lrow_Report Is Nothing Then
                            fb_ReportNotInDB = True
                            Exit Sub
                        End If
                        If lrow_Report.Count > 0 Then
                            pReportID = lrow_Report(0)(0).ToString & ""
                            txtReportDescription.Text = lrow_Report(0)(1) & ""
                        End If
                    Else

                        ' The selected node value, trimmed, is used directly as ReportFileName.
                        lrow_Report = gf_GetDataRows("SELECT ReportID, Description FROM ReportList WHERE ReportFileName='" & tv.SelectedNode.Value.Trim.Replace("'", "''") & "';")

                        If lrow_Report Is Nothing Then
                            fb_ReportNotInDB = True
                            Exit Sub
                        End If
                        If lrow_Report.Count > 0 Then
                            pReportID = lrow_Report(0)(0).ToString & ""
                            txtReportDescription.Text = lrow_Report(0)(1) & ""
                        End If
                    End If
                ElseIf txtpnl.Value = 2 Then
                    If tvMemorized.SelectedNode Is Nothing OrElse tvMemorized.SelectedNode.Value.Contains(".rpt") = False Then
                        Exit Sub
                    End If
                    lstr_ReportName = ""
                    ' Everything after the first backslash is taken as the file name, so
                    ' "id\Folder\X.rpt" gives "Folder\X.rpt".
                    lstr_ReportName = tvMemorized.SelectedNode.Value.Substring(tvMemorized.SelectedNode.Value.IndexOf("\") + 1, tvMemorized.SelectedNode.Value.Length - (tvMemorized.SelectedNode.Value.IndexOf("\") + 1))
                    lrow_Report = gf_GetDataRows("SELECT ReportID, Description FROM ReportList WHERE ReportFileName='" & lstr_ReportName.Replace("'", "''") & "';")

                    If lrow_Report IsNot Nothing AndAlso lrow_Report.Count > 0 Then
                        pReportID = lrow_Report(0)(0).ToString & ""
                        txtReportDescription.Text = lrow_Report(0)(1) & ""
                    End If
                ElseIf txtpnl.Value = 3 Then
                    If tvFavorites.SelectedNode Is Nothing OrElse tvFavorites.SelectedNode.Value.Contains(".rpt") = False Then
                        Exit Sub
                    End If
                    ' On the favorites panel, the first segment of the node value is the ReportID
                    ' itself, so the lookup is by ID, not by file name.
                    lrow_Report = gf_GetDataRows("SELECT ReportID, Description FROM ReportList WHERE ReportID=" & gf_AppendSQLInsertString(tvFavorites.SelectedNode.Value.Split("\")(0), "GUID", Session("gs_DataProvider")) & ";")

                    If lrow_Report IsNot Nothing AndAlso lrow_Report.Count > 0 Then
                        pReportID = lrow_Report(0)(0).ToString & ""
                        txtReportDescription.Text = lrow_Report(0)(1) & ""
                    End If
                End If

                lrow_Report = Nothing
            Else
                ' When a ReportID is passed in, only the description is fetched; no tree is read.
                fileName = gf_ExecuteQueryScalar("SELECT Description FROM ReportList WHERE ReportID=" + gf_AppendSQLInsertString(pReportID, "GUID", Session("gs_DataProvider")) + ";", Session("cnGlobal"))
                txtReportDescription.Text = fileName & ""
            End If

            '* 08.01.30 - Need a quick star for selected 
            ' so that I can replace with a star to delete if selected '*

            lobj_ExecScalar = gf_ExecuteQueryScalar("SELECT count(*) FROM MyReports WHERE ReportID=" _
                                                    + gf_AppendSQLInsertString(pReportID, "GUID", Session("gs_DataProvider")) _
                                                    + " AND EmployeeID='" & Session("gs_UserID") & "';", _
                                                    Session("cnGlobal"))


            ' A count above zero means the report is already a favorite. The page then shows the
            ' remove-star icon, a "Remove" tooltip and a bold link, and keeps the state in
            ' ViewState so that it survives postbacks.
            If lobj_ExecScalar IsNot Nothing AndAlso lobj_ExecScalar.ToString <> "" AndAlso CInt(lobj_ExecScalar) > 0 Then
                cmdFavorite.ImageUrl = "~/imagescss/icons_Small/award_star_add.png"
                ViewState("IsSelectedFavorite") = True
                cmdFavorite.ToolTip = "Remove report from Favorite list"
                lnkFavorite.ToolTip = cmdFavorite.ToolTip
                lnkFavorite.Style.Add("font-weight", "bold")

            Else
                ' If the count query returns Nothing, an empty string or zero, the report is shown
                ' as not yet a favorite.
                cmdFavorite.ImageUrl = "~/imagescss/icons_Small/award_star_gold_3.png"
                ViewState("IsSelectedFavorite") = False
                cmdFavorite.ToolTip = "Add report to Favorite list"
                lnkFavorite.ToolTip = cmdFavorite.ToolTip
                lnkFavorite.Style.Remove("font-weight")

            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Opens the report chosen in the favorites tree. It sets the visible and hidden path labels,
    ''' then loads that report's favorite state and filter list.
    ''' </summary>
    Protected Sub tvFavorites_SelectedNodeChanged(sender As Object, e As EventArgs) Handles tvFavorites.SelectedNodeChanged
        '----------------------------------------------------------------
        'Clear any previously saved filter settings.
        '----------------------------------------------------------------
        ViewState.Item("FilterSettingReportName") = Nothing

        ' The report directory is read again from the session on every selection.
        gs_ReportDir = Session("ReportsPath")
    
        Dim lstrReportName As String
        Dim lstr_SplitPath() As String

        Dim selNode As TreeNode = tvFavorites.SelectedNode
        lstrReportName = ""
        lstrReportName = selNode.Value
        'Exit if it is not a report
        If lstrReportName.IndexOf("\") < 0 Then
            ' A node value without a backslash is a folder, not a report, so the label is cleared
            ' and nothing is loaded.
            lblReportName.Text = ""
            Exit Sub
        Else

            lstr_SplitPath = lstrReportName.Split("\")

            '-------
            'If the path is for a report at an account or host level, save the path.
            If lstr_SplitPath.Length > 2 Then
                ' Both branches keep the last path segment. For example, "id\A\B\R.rpt" has length
                ' 4 and gives "\R.rpt", and "id\R.rpt" has length 2 and also gives "\R.rpt".
                lstrReportName = "\" & lstr_SplitPath(lstr_SplitPath.Length - 1)
            Else
                lstrReportName = "\" & lstr_SplitPath(1)
            End If

            Dim myRptFolder As String
            Dim lstrCustomReportName As String

            'Test to see whether last selected report is same as current one.
            'Don't reset a report that is already selected.
            If Session("LastSelectedReport") = selNode.Value Then
                ' Selecting the same node again returns before the labels, filters and other trees
                ' are touched, so the current filter entries are kept.
                Exit Sub
            End If

            'Check whether the new report selected is a custom report.
            If Session("Mode") = "HOST" AndAlso tvFavorites.SelectedNode.Parent.Value = "Custom Reports" Then
                ' In HOST mode, a report under the "Custom Reports" parent is resolved under the
                ' custom reports path.
                lblBQOnline_reportName.Text = GetCorrectPath(Session("gs_CustomReportsPath") & "\Custom Reports" & "\", lstrReportName)
                myRptFolder = lblBQOnline_reportName.Text
                ' Cuts the path just after the last "\" followed by DBID and appends the second
                ' node segment. For example, "C:\cr\Custom Reports\7\R.rpt" with DBID "7" gives
                ' "C:\cr\Custom Reports\" plus segment 1. If "\DBID" is not found, LastIndexOf
                ' returns -1, Remove(0) gives an empty string, and only the segment remains.
                lstrCustomReportName = lblBQOnline_reportName.Text.Remove(lblBQOnline_reportName.Text.LastIndexOf("\" & Session("DBID") & "") + 1) + lstr_SplitPath(1)
                lblReportName.Visible = False
                lblBQOnline_reportName.Visible = True
                ' Both labels show paths relative to the custom reports root; the hidden label
                ' holds the rebuilt custom path.
                lblBQOnline_reportName.Text = lstrCustomReportName.Replace(Session("gs_CustomReportsPath"), "")
                lblReportName.Text = myRptFolder.Replace(Session("gs_CustomReportsPath"), "")

            Else
                ' For other reports, the hidden label keeps the full path and the visible label
                ' shows it relative to gs_ReportDir.
                lblReportName.Text = GetCorrectPath(gs_ReportDir & "\", lstrReportName)
                lblReportName.Visible = True
                lblBQOnline_reportName.Visible = False
                lblBQOnline_reportName.Text = lblReportName.Text
                lblReportName.Text = lblReportName.Text.Replace(gs_ReportDir, "")

            End If

            'Set the last selected report to the current one.
            Session("LastSelectedReport") = selNode.Value


            ' The first node segment is passed as the ReportID, so only the description and
            ' favorite state are looked up. After the filters are loaded and reset, the other two
            ' trees are deselected, leaving only one tree with a selection.
            fp_CheckForFavoriteReport(lstr_SplitPath(0).ToString)
            fp_GetFilterListNET_v11(tvFavorites.ID)
            fp_ResetAll()
            If tvMemorized.SelectedNode IsNot Nothing Then
                tvMemorized.SelectedNode.Selected = False
            End If
            If tv.SelectedNode IsNot Nothing Then
                tv.SelectedNode.Selected = False
            End If

            fp_BuildSimilarReports("")
        End If
    End Sub

    ''' <summary>
    ''' Both the image button and the link delete through the same routine.
    ''' </summary>
    Protected Sub cmdDelete_Click(sender As Object, e As ImageClickEventArgs) Handles cmdDelete.Click

        fp_DeleteQuery()
    End Sub

    Protected Sub lnkDelete_Click(sender As Object, e As EventArgs) Handles lnkDelete.Click

        fp_DeleteQuery()

    End Sub

    ''' <summary>
    ''' Deletes from Query by the selected memorized node. A node whose value contains ".rpt"
    ''' deletes one query by its QueryID. Any other node except the root "Reports" deletes every
    ''' query whose MemorizedGroup equals the node's cleaned text.
    ''' </summary>
    Private Sub fp_DeleteQuery()
        '-----------------------------------------------------------
        ' Delete a memorized report
        '-----------------------------------------------------------
        ' Check to make sure something is selected
        '-----------------------------------------------------------
        If (tvMemorized.SelectedNode Is Nothing) OrElse tvMemorized.SelectedNode.Value = "Reports" Then
            ' The message is shown through a client-side function, not through Alert.Show as
            ' elsewhere on this page.
            Page.ClientScript.RegisterClientScriptBlock(GetType(MoreReports), "Alert Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('You must select a report before attempting to delete.'); </script>")
            Exit Sub
        End If
        Dim lsqlDeleteQuery As String
        Dim lstrWhere As String
        lstrWhere = tvMemorized.SelectedNode.Value
        lsqlDeleteQuery = ""
        If lstrWhere.Contains(".rpt") = True Then
            lsqlDeleteQuery = "QueryID=" & gf_AppendSQLInsertString(lstrWhere.Split("\")(0), "GUID", Session("gs_DataProvider")) & ";"
        Else
            lsqlDeleteQuery = "MemorizedGroup='" & gf_CleanString(tvMemorized.SelectedNode.Text) & "';"
        End If
        ' The DELETE runs directly, with no confirmation and no check of how many rows were
        ' removed.
        gf_ExecuteQuery(Session("cnGlobal"), "DELETE FROM Query WHERE " & lsqlDeleteQuery)
        ' The memorized tree is refilled so that deleted nodes disappear, and the report label is
        ' cleared because its report may no longer exist.
        fp_FillMemorizedReportTree()

        lblReportName.Text = ""
    End Sub


    ''' <summary>
    ''' Legacy view fills the report groups from the session's ReportsPath; otherwise the tree is
    ''' filled by fp_FillReportTree_FromDB. The report label is then cleared and the display
    ''' settings are saved, so the choice persists.
    ''' </summary>
    Protected Sub chkLegacyView_CheckedChanged(sender As Object, e As EventArgs) Handles chkLegacyView.CheckedChanged

        If chkLegacyView.Checked Then
            fp_subFillReportGrps(Session("ReportsPath"))
        Else
            fp_FillReportTree_FromDB()
        End If

        'Reset the report name label
        lblReportName.Text = ""

        fp_SaveDisplaySettings()

    End Sub

#End Region


End Class
