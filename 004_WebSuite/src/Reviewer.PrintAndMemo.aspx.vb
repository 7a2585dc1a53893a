' Handles the reviewer page's saved settings, closing, printing and memo editing.
' fp_GetLastUserInfo restores the filter controls from a stored comma-separated settings string,
' and fp_PrintReport turns the same controls into a report selection formula and opens the report
' viewer. lnkSaveMemo_Click writes a memo to the time or expense row named in hidden fields and
' then reloads the grid with a full refetch so totals stay current. The filter controls, the
' cmbViewBy modes 3, 4 and 6 and the session rights are shared with the grid query code.
Imports System.IO

Partial Public Class Reviewer
    Inherits System.Web.UI.Page

#Region " GLOBAL VARIABLE DECLARATION "
#End Region

    ''' <summary>
    ''' Restores the reviewer filters saved for this user and mirrors several of them into Session.
    ''' The settings key is the first six characters of the user ID in lower case. With On Error
    ''' Resume Next, any failing step, such as a missing field, an unparsable date or a value absent
    ''' from a list, is skipped and the remaining steps still run.
    ''' </summary>
    Private Sub fp_GetLastUserInfo()

        On Error Resume Next
        Dim ls_Settings As String
        Dim lSettings() As String
        Dim ls_Init As String
        Dim ldt_TEDate As Date

        ls_Init = LCase(Strings.Left(Session("gs_UserID"), 6))
        ls_Settings = gf_GetSettings(Session("cnGlobal"), "TEREV_Setting", "0", True, ls_Init)

        ' Fields by position: 0 view mode, 1 and 2 From and To text, 3 and 4 dates, 6 to 15
        ' checkboxes, then combo indexes in pairs 16-17, 18-19 and 20-21 for view modes 3, 4 and
        ' 6. Field 5 is not read here, and at least three fields are needed before anything is
        ' restored.
        lSettings = Split(ls_Settings, ",")

        If UBound(lSettings) > 1 Then

            Session("TERevViewBy") = lSettings(0)
            cmbViewBy.SelectedIndex = CInt(Session("TERevViewBy"))

            Session("TERevEmpFrom") = lSettings(1)
            txtFrom.Text = Session("TERevEmpFrom")

            Session("TERevEmpTo") = lSettings(2)
            txtTo.Text = Session("TERevEmpTo")

            Session("TERevDateFrom") = lSettings(3)
            ' CDate parses with the current culture, so the saved dates must be in a form it
            ' accepts.
            ldt_TEDate = CDate(Session("TERevDateFrom"))
            ddFromDay.SelectedValue = ldt_TEDate.Day
            ddFromMonth.SelectedValue = ldt_TEDate.Month
            ddFromYear.SelectedValue = ldt_TEDate.Year

            Session("TERevDateTo") = lSettings(4)
            ldt_TEDate = CDate(Session("TERevDateTo"))
            ddToDay.SelectedValue = ldt_TEDate.Day
            ddToMonth.SelectedValue = ldt_TEDate.Month
            ddToYear.SelectedValue = ldt_TEDate.Year

            ' Checkbox fields are converted from their text, such as True or False.
            chkApprovedOnly.Checked = lSettings(6)
            chkUnApprovedOnly.Checked = lSettings(7)
            chkSubmittedOnly.Checked = lSettings(8)
            chkUnSubmittedOnly.Checked = lSettings(9)
            chkBilledOnly.Checked = lSettings(10)
            chkUnBilledOnly.Checked = lSettings(11)

            Chck_ShowBillableOnly.Checked = lSettings(12)
            Chck_ShowNonBillableOnly.Checked = lSettings(13)

            Chck_ShowTEntryOnly.Checked = lSettings(14)
            Chck_ShowExpenseEntryOnly.Checked = lSettings(15)

            If cmbViewBy.SelectedIndex = 3 Then
                cmbFrom.SelectedIndex = lSettings(16)
                cmbTo.SelectedIndex = lSettings(17)
            End If

            If cmbViewBy.SelectedIndex = 4 Then
                cmbFrom.SelectedIndex = lSettings(18)
                cmbTo.SelectedIndex = lSettings(19)
            End If

            If cmbViewBy.SelectedIndex = 6 Then
                cmbFrom.SelectedIndex = lSettings(20)
                cmbTo.SelectedIndex = lSettings(21)
            End If

        End If

    End Sub

    ''' <summary>
    ''' Saves the display settings first, then registers the client script that calls
    ''' LogoutNavigator.
    ''' </summary>
    Protected Sub cmdClose_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClose.Click
        fp_SaveDisplaySettings()
        CType(Me.Page, System.Web.UI.Page).ClientScript.RegisterClientScriptBlock(GetType(Reviewer), "Alert Message", "<script language=Javascript> LogoutNavigator(); </script>")
    End Sub
    ''' <summary>
    ''' Does the same as cmdClose_Click for the link.
    ''' </summary>
    Protected Sub lnkClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkClose.Click
        fp_SaveDisplaySettings()
        CType(Me.Page, System.Web.UI.Page).ClientScript.RegisterClientScriptBlock(GetType(Reviewer), "Alert Message", "<script language=Javascript> LogoutNavigator(); </script>")
    End Sub
    ''' <summary>
    ''' Registers an alert when either From or To is blank after trimming.
    ''' </summary>
    Protected Sub cmdPrint_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdPrint.Click
        If txtFrom.Text.Trim <> "" And txtTo.Text.Trim <> "" Then
        Else
            CType(Me.Page, System.Web.UI.Page).ClientScript.RegisterClientScriptBlock(GetType(Reviewer), "Alert Message", "<script language=Javascript> alert('Please fill From and To fields. '); </script>")
        End If
    End Sub
    ''' <summary>
    ''' ls_report is a file name under Session("ReportsPath"). The method builds a selection formula
    ''' from the filter controls, passes it to gp_PrintReportNET, keeps it in
    ''' Session("ls_SelFormula") and, on success, opens the report viewer window.
    ''' </summary>
    Public Sub fp_PrintReport(Optional ByVal ls_report As String = "")

        Dim ls_Path As String = ""



        Dim lsFromRange As String = ""
        Dim lsToRange As String = ""
        Dim ls_Project_GroupCode As String

        ' Group modes take the range from the combo boxes, keeping the text before the " |. "
        ' separator; for example "P01 |. Design" gives P01. Other modes use the trimmed text
        ' boxes.
        If cmbViewBy.SelectedIndex = 3 Or cmbViewBy.SelectedIndex = 4 Or cmbViewBy.SelectedIndex = 6 Then
            lsFromRange = Split(cmbFrom.Text, " |. ")(0)
            lsToRange = Split(cmbTo.Text, " |. ")(0)
        Else
            lsFromRange = txtFrom.Text.Trim
            lsToRange = txtTo.Text.Trim
        End If


        Try

            ' Nothing is printed when both ends are blank or the user has neither print right.
            If (lsFromRange = "" And lsToRange = "") Or (Session("giTEAllowPrint") = False And Session("giELAllowPrint") = False) Then

                Exit Sub

            End If

            Dim ls_SelFrom As String = ""
            Dim lasReports() As String = New String(0) {}
            Dim lasPrinters() As String = New String(0) {}
            Dim lsCriteria As String = ""
            Dim lsReportNumber As Short
            Dim ls_ErrorMessage As String

            Dim ldt_FromYear As String
            Dim ldt_FromMonth As String
            Dim ldt_FromDay As String
            Dim ldt_ToYear As String
            Dim ldt_ToDay As String
            Dim ldt_ToMonth As String

            Dim lbAllProjects As Boolean
            Dim ldsData As DataSet

            ldt_FromYear = Me.ddFromYear.Text.Trim
            ldt_FromMonth = Me.ddFromMonth.Text.Trim
            ldt_FromDay = Me.ddFromDay.Text.Trim
            ldt_ToYear = Me.ddToYear.Text.Trim
            ldt_ToMonth = Me.ddToMonth.Text.Trim
            ldt_ToDay = Me.ddToDay.Text.Trim

            ls_ErrorMessage = ""
            lsReportNumber = 0
            ' Together with the "1}" appended below, this forms the report parameter {?PARAM1},
            ' whose values group modes supply through ldsData.
            ls_Project_GroupCode = "{?PARAM"
            ldsData = Nothing

            ' Outside group modes, one blank end drops the ID range and keeps only the date range;
            ' for example From P01 with To blank prints every entry in the dates. Dates are
            ' written as Date(year, month, day) from the drop-down texts.
            If cmbViewBy.SelectedIndex <> 3 And cmbViewBy.SelectedIndex <> 4 And cmbViewBy.SelectedIndex <> 6 Then
                lbAllProjects = False
                If lsFromRange = "" Or lsToRange = "" Then
                    lbAllProjects = True
                End If
                If cmbViewBy.Text = Session("gs_Project_CusLabels_0") & "s" Or cmbViewBy.Text = Session("gs_Project_CusLabels_0") & " Groups" Then
                    If Not lbAllProjects Then
                        lsCriteria = "({TimeExpense.ProjectID} >= '" & Replace(lsFromRange, "'", "''") & "' AND {TimeExpense.ProjectID} <= '" & Replace(lsToRange, "'", "''") & "') "
                        lsCriteria = lsCriteria & "AND ({TimeExpense.TEDate} >= Date(" & ldt_FromYear & ", " & ldt_FromMonth & ", " & ldt_FromDay & ") AND {TimeExpense.TEDate} <= Date(" & ldt_ToYear & ", " & ldt_ToMonth & ", " & ldt_ToDay & ")) "
                    Else
                        lsCriteria = lsCriteria & " ({TimeExpense.TEDate} >= Date(" & ldt_FromYear & ", " & ldt_FromMonth & ", " & ldt_FromDay & ") AND {TimeExpense.TEDate} <= Date(" & ldt_ToYear & ", " & ldt_ToMonth & ", " & ldt_ToDay & ")) "
                    End If
                Else
                    If Not lbAllProjects Then
                        lsCriteria = "({TimeExpense.EmployeeID} >= '" & Replace(lsFromRange, "'", "''") & "' AND {TimeExpense.EmployeeID} <= '" & Replace(lsToRange, "'", "''") & "') "
                        lsCriteria = lsCriteria & "AND ({TimeExpense.TEDate} >= Date(" & ldt_FromYear & ", " & ldt_FromMonth & ", " & ldt_FromDay & ") AND {TimeExpense.TEDate} <= Date(" & ldt_ToYear & ", " & ldt_ToMonth & ", " & ldt_ToDay & ")) "
                    Else
                        lsCriteria = lsCriteria & " ({TimeExpense.TEDate} >= Date(" & ldt_FromYear & ", " & ldt_FromMonth & ", " & ldt_FromDay & ") AND {TimeExpense.TEDate} <= Date(" & ldt_ToYear & ", " & ldt_ToMonth & ", " & ldt_ToDay & ")) "
                    End If
                End If
            Else
                ' Modes 3 and 4 match EmployeeID and mode 6 matches ProjectID against the
                ' parameter list, which gp_MakeGroupDiscreteDataTable fills into ldsData for the
                ' chosen range.
                Select Case cmbViewBy.SelectedIndex
                    Case 3, 4
                        lsCriteria = "({TimeExpense.EmployeeID} IN " & ls_Project_GroupCode & "1}) "
                        lsCriteria = lsCriteria & "AND ({TimeExpense.TEDate} >= Date(" & ldt_FromYear & ", " & ldt_FromMonth & ", " & ldt_FromDay & ") AND {TimeExpense.TEDate} <= Date(" & ldt_ToYear & ", " & ldt_ToMonth & ", " & ldt_ToDay & ")) "
                    Case 6
                        lsCriteria = "({TimeExpense.ProjectID} IN " & ls_Project_GroupCode & "1}) "
                        lsCriteria = lsCriteria & "AND ({TimeExpense.TEDate} >= Date(" & ldt_FromYear & ", " & ldt_FromMonth & ", " & ldt_FromDay & ") AND {TimeExpense.TEDate} <= Date(" & ldt_ToYear & ", " & ldt_ToMonth & ", " & ldt_ToDay & ")) "
                End Select
                ldsData = New DataSet
                gp_MakeGroupDiscreteDataTable(cmbViewBy.Text, "Range", 1, ldsData, lsFromRange, lsToRange, "")

            End If
            'criteria for tables
            If Session("giTEAllowPrint") = True AndAlso Chck_ShowTEntryOnly.Checked Then
                lsCriteria = lsCriteria & "AND ({TimeExpense.DataTbl} >= '" & "TE" & "' AND {TimeExpense.DataTbl} <= '" & "TE" & "') "
            End If
            If Session("giELAllowPrint") = True AndAlso Chck_ShowExpenseEntryOnly.Checked Then
                lsCriteria = lsCriteria & "AND ({TimeExpense.DataTbl} >= '" & "EL" & "' AND {TimeExpense.DataTbl} <= '" & "EL" & "') "
            End If


            'criteria for billing status
            If chkBilledOnly.Checked = True Then
                lsCriteria = lsCriteria & " AND ({TimeExpense.TEBillStatus} = '" & "P" & "') "
            End If
            If chkUnBilledOnly.Checked = True Then
                lsCriteria = lsCriteria & " AND ((ISNULL({TimeExpense.TEBillStatus})) OR ({TimeExpense.TEBillStatus}='" & "" & "' )" & " OR ({TimeExpense.TEBillStatus} <> '" & "P" & "' ))"
            End If

            'criteria for posted/noposted
            If chkApprovedOnly.Checked = True Then
                lsCriteria = lsCriteria & " AND ({TimeExpense.TEPosted} = -1) "
            End If
            If chkUnApprovedOnly.Checked = True Then
                lsCriteria = lsCriteria & " AND ({TimeExpense.TEPosted} <> -1) "
            End If
            If chkSubmittedOnly.Checked = True Then
                lsCriteria = lsCriteria & " AND ({TimeExpense.ApprovalStatus} = 1) "
            End If
            If chkUnSubmittedOnly.Checked = True Then
                lsCriteria = lsCriteria & " AND (IsNull({TimeExpense.ApprovalStatus}) OR ({TimeExpense.ApprovalStatus} = 0)) "
            End If
            If chkRejectedOnly.Checked = True Then
                lsCriteria = lsCriteria & " AND ({TimeExpense.ApprovalStatus} = 4) "
            End If

            'billable/nonbillable TimeEntry/Expense
            If Chck_ShowBillableOnly.Checked Then
                lsCriteria = lsCriteria & " AND ({TimeExpense.TEBill} >= " & -1 & " AND {TimeExpense.TEBill} <= " & -1 & ")"
            End If
            If Chck_ShowNonBillableOnly.Checked Then
                lsCriteria = lsCriteria & " AND ({TimeExpense.TEBill} >= " & 0 & " AND {TimeExpense.TEBill} <= " & 0 & ")"
            End If

            If ViewState("giViewTEndExpForProjsImanage") = True Then
                lsCriteria = lsCriteria & " AND ({Project.EmployeeID} >= '" & Session("gs_UserID").ToString & "' AND {Project.EmployeeID} <= '" & Session("gs_UserID").ToString & "')"
            End If

            ' Same visibility rule as the grid query: without the right to review others, only the
            ' user's entries print, plus subordinates' when the manager right is set, written as a
            ' list such as ['me','a','b'].
            If Session("giTERUDNUrTEs") = False Then
                'criteria for the timeentries/expenses that are reviewed.
                If Session("gi_TEAllow_RUD_EmpMNGR") = True Then
                    Dim ResultIDs As String = ""
                    Dim ldt_Table As DataTable = gf_GetDataTable2(Session("cnGlobal"), "SELECT EmployeeID FROM Employee WHERE EmpManager = '" & Replace(CStr(Session("gs_UserID")), "'", "''") & "';")
                    If ldt_Table IsNot Nothing Then
                        For i As Integer = 0 To ldt_Table.Rows.Count - 1
                            If ResultIDs = "" Then
                                ResultIDs = "'" & ldt_Table.Rows(i).Item("EmployeeID") & "'"

                            Else
                                ResultIDs += ",'" & ldt_Table.Rows(i).Item("EmployeeID") & "'"
                            End If
                        Next
                    End If
                    ldt_Table = Nothing
                    ' With no subordinates found, the filter falls back to the user alone.
                    If ResultIDs <> "" Then
                        lsCriteria += "AND ({TimeExpense.EmployeeID} IN ['" & Session("gs_UserID") & "'," & ResultIDs & "]) "
                    Else
                        lsCriteria += " AND ({TimeExpense.EmployeeID} = '" & Session("gs_UserID") & "') "
                    End If
                Else
                    lsCriteria += " AND ({TimeExpense.EmployeeID} = '" & Session("gs_UserID") & "') "
                End If
            Else
                If cmbViewBy.Text = Session("gs_Project_CusLabels_0") & "s" Or cmbViewBy.Text = Session("gs_Project_CusLabels_0") & " Groups" Then
                End If
            End If

            If lsCriteria <> "" Then
                'store the sel formula in the session for later use in passing to the other
                'forms to refresh after they come back.
                Session("ls_SelFormula") = lsCriteria
            End If

            Try

                ' The report name with the listed characters removed serves as the browser window
                ' name for the viewer.
                ls_Path = Session("ReportsPath") & "\" & ls_report

                Dim ls_ReportName As String = Path.GetFileNameWithoutExtension(ls_Path)
                Dim ls_Temp As String = ""
                ls_Temp = ls_ReportName
                ls_Temp = Replace(ls_Temp, " ", "")
                ls_Temp = Replace(ls_Temp, "(", "")
                ls_Temp = Replace(ls_Temp, ")", "")
                ls_Temp = Replace(ls_Temp, "-", "")
                ls_Temp = Replace(ls_Temp, ",", "")
                ls_Temp = Replace(ls_Temp, "-", "")
                ls_Temp = Replace(ls_Temp, "&", "")
                ls_Temp = Replace(ls_Temp, "+", "")

                ' The call with the dataset is used only in group modes, where ldsData supplies
                ' the parameter values.
                If ldsData Is Nothing Then


                        ls_ErrorMessage = gp_PrintReportNET("PV", ls_Path, lsCriteria, lsReportNumber, lasReports, _
                                                             lasPrinters, "", True, "", False, Nothing, "", _
                                                             False, False, "", Nothing, "", "")


                Else


                        ls_ErrorMessage = gp_PrintReportNET("PV", ls_Path, lsCriteria, lsReportNumber, lasReports, _
                                                         lasPrinters, "", True, "", False, ldsData, "", _
                                                         False, False, "", Nothing, "", "")


                End If

                    ' An empty message means success and opens Report_View.aspx; the text False is
                    ' not shown; any other text appears, JavaScript-encoded, in an alert.
                    If ls_ErrorMessage <> "" Then
                        If ls_ErrorMessage <> "False" Then
                            CType(Me.Page, System.Web.UI.Page).ClientScript.RegisterClientScriptBlock(GetType(TC1_AJAX), "Alert Message", "<script language=Javascript> alert('" & System.Web.HttpUtility.JavaScriptStringEncode(ls_ErrorMessage) & "' ); </script>")
                        End If
                    Else
                    CType(Me.Page, System.Web.UI.Page).ClientScript.RegisterClientScriptBlock(GetType(TC1_AJAX), "MyWin", "<script language=Javascript> var RptWnd=window.open('../ReportCenter/Report_View.aspx','" & ls_Temp & "','status=0,top=20,left=70,toolbar=0,height=800,scrollbars=1,resizable=1, width=900');RptWnd.focus();</script>")
                    End If

            Catch ex As Exception
                gp_ExceptionHandler(ex)
            End Try

        Catch ex As Exception
            gp_ExceptionHandler(ex)
        End Try

    End Sub
    ''' <summary>
    ''' Runs the same check as cmdPrint_Click for the link.
    ''' </summary>
    Protected Sub lnkPrint_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrint.Click
        If txtFrom.Text.Trim <> "" And txtTo.Text.Trim <> "" Then
        Else
            CType(Me.Page, System.Web.UI.Page).ClientScript.RegisterClientScriptBlock(GetType(Reviewer), "Alert Message", "<script language=Javascript> alert('Please fill From and To fields. '); </script>")
        End If

    End Sub
    ''' <summary>
    ''' Saves the memo of one entry: LblHidden_Type selects TimeEntry or ExpenseLog,
    ''' HiddenFieldProjectID gives the project and TxtBxID_Hidden the entry GUID. A blank memo
    ''' clears the text and sets the flag to 0; otherwise the cleaned text is stored with flag -1.
    ''' </summary>
    Protected Sub lnkSaveMemo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSaveMemo.Click


        Dim ls_EditValue As String = String.Empty
        Dim ls_ID As String
        Dim ls_Project As String
        Dim ls_Employee As String
        Dim ls_Type As String
        Dim ls_SQL As String
        Dim lbMemo As Integer
        Dim lsKey As Integer = 0
        Dim lsSQL As String = ""
        Dim lscnt As Integer = 0
        Dim lg_EntryID As Guid

        ls_ID = ""
        ls_Project = ""
        ls_Employee = ""
        ls_Type = ""

        ls_Type = LblHidden_Type.Text

        If ls_Type = "Time" Then
            If txtMemo.Text.Trim = "" Then
                ls_SQL = "UPDATE TimeEntry SET TEMemoExists = 0" & ",TEMemo = NULL WHERE TEID ="
                lbMemo = 0
            Else
                ls_SQL = "UPDATE TimeEntry " & " SET TEMemoExists = -1, " & "TEMemo = '" & gf_CleanString(txtMemo.Text) & "' WHERE TEID ="
                lbMemo = -1
            End If
            ' When the project requires memos for this entry type, a blank memo is refused before
            ' anything is written.
            If CBool(gf_ExecuteQueryScalar("Select TEMemoRequired from Project where ProjectId='" & Replace(HiddenFieldProjectID.Value.Trim, "'", "''") & "'", Session("cnGlobal"))) Then
                If txtMemo.Text.Trim = "" Then
                    Alert.Show("Memo cannot be left blank for this Entry.", "alert")
                    Exit Sub
                End If
            End If
        ElseIf ls_Type = "Expense" Then
            If txtMemo.Text.Trim = "" Then
                ls_SQL = "UPDATE ExpenseLog " & " SET ELMemoFlag = 0, " & "ELMemo = NULL WHERE ELID ="
                lbMemo = 0
            Else
                ls_SQL = "UPDATE ExpenseLog " & " SET ELMemoFlag = -1, " & "ELMemo = '" & gf_CleanString(txtMemo.Text) & "' WHERE ELID ="
                lbMemo = -1
            End If
            If CBool(gf_ExecuteQueryScalar("Select ELMemoRequired from Project where ProjectId='" & Replace(HiddenFieldProjectID.Value.Trim, "'", "''") & "'", Session("cnGlobal"))) Then
                If txtMemo.Text.Trim = "" Then
                    Alert.Show("Memo cannot be left blank for this Entry.", "alert")
                    Exit Sub
                End If
            End If
        End If
        ' An ID that is not a GUID ends the handler without writing.
        If Not Guid.TryParse(TxtBxID_Hidden.Text.Trim, lg_EntryID) Then Exit Sub
        ' SQL Server takes the GUID as a quoted '{...}' literal, while other providers use the
        ' {guid {...}} escape form.
        If Session("gs_DataProvider").ToString.ToUpper = "SQL" Then
            ls_SQL = ls_SQL & "'{" + lg_EntryID.ToString() + "}';"
        Else
            ls_SQL = ls_SQL & " {guid {" + lg_EntryID.ToString() + "}};"
        End If
        gf_ExecuteQuery(Session("cnGlobal"), ls_SQL)
        ' Reloads the current page with lb_AllRows True so totals and the row count reflect the
        ' change.
        fp_PopulateTEReviewerGrid(grdReviewer.CurrentPageIndex, True)
    End Sub
    Protected Sub lnkShowFilters_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkShowFilters.Click
        ' The link's own text records the panel state, so the text and the panel visibility must
        ' change together.
        If lnkShowFilters.Text = "Show More Filters" Then
            PanelMoreFilters.Visible = True
            lnkShowFilters.Text = "Hide More Filters"
        Else
            PanelMoreFilters.Visible = False
            lnkShowFilters.Text = "Show More Filters"
        End If
    End Sub

End Class
