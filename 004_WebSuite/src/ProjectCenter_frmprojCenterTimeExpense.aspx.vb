' Code-behind for a page that filters and prints time and expense entries and edits their memos.
' fp_GetLastUserInfo restores a user's saved filter string into the page controls and into session
' keys. fp_PrintReport reads those controls and several session permission flags, builds a Crystal
' Reports record-selection formula, passes it to gp_PrintReportNET, and then either shows an alert
' or opens the report viewer window. View-by indexes 3, 4 and 6 take the From/To values from the
' combo boxes; every other view takes them from the text boxes. lnkSaveMemo_Click writes one
' entry's memo and then reloads the reviewer grid.
Imports System
Imports System.IO
Imports System.Data
Imports System.Data.OleDb
Imports Microsoft.VisualBasic
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls


Partial Public Class ProjectCenter_frmprojCenterTimeExpense
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Restores the filter controls from one comma-separated settings string saved under the
    ''' upper-cased user ID. Fields 0–4 hold the view index, the From and To texts and two dates,
    ''' and each is mirrored into a session key. Fields 6–15 hold the checkbox states and fields
    ''' 16–21 the combo indexes. Field 5 is not read.
    ''' </summary>
    Private Sub fp_GetLastUserInfo()
        ' If any assignment fails, such as a missing field, text that is not a date, or a value
        ' that is not in a dropdown's list, that line is skipped and the rest still run. A short
        ' or partly bad string restores whatever it can.
        On Error Resume Next
        Dim sltmpSettings() As String
        Dim strSettings As String
        Dim ldtTmp As Date
        Dim lsUserName As String

        lsUserName = UCase(Session("gs_UserID"))
        strSettings = gf_GetSettings(Session("cnGlobal"), "TEREV_Setting", "0", True, lsUserName)
        sltmpSettings = Split(strSettings, ",")
        ' Needs at least three fields. A string such as "0" splits into one element, so no control
        ' is changed.
        If UBound(sltmpSettings) > 1 Then

            Session("TERevViewByPC") = sltmpSettings(0)
            ' The view index has to be set first, because the checks on 3, 4 and 6 below read it
            ' back from the control.
            cmbViewBy.SelectedIndex = Session("TERevViewByPC")
            Session("TERevEmpFromPC") = sltmpSettings(1)
            txtFrom.Text = Session("TERevEmpFromPC")
            Session("TERevEmpToPC") = sltmpSettings(2)
            txtTo.Text = Session("TERevEmpToPC")
            Session("TERevDateFromPC") = sltmpSettings(3)
            ' The saved text is converted to a Date so its parts can select the day, month and
            ' year dropdowns. The parts are whole numbers, so they only match list values written
            ' without leading zeros, such as "5" and not "05".
            ldtTmp = Session("TERevDateFromPC")
            ddFromDay.SelectedValue = ldtTmp.Day
            ddFromMonth.SelectedValue = ldtTmp.Month
            ddFromYear.SelectedValue = ldtTmp.Year
            Session("TERevDateToPC") = sltmpSettings(4)
            ldtTmp = Session("TERevDateToPC")
            ddToDay.SelectedValue = ldtTmp.Day
            ddToMonth.SelectedValue = ldtTmp.Month
            ddToYear.SelectedValue = ldtTmp.Year

            ' Each field converts from text to Boolean, for example "True" or "-1" gives checked
            ' and "False" or "0" gives unchecked.
            chkApprovedOnly.Checked = sltmpSettings(6)
            chkUnApprovedOnly.Checked = sltmpSettings(7)
            chkSubmittedOnly.Checked = sltmpSettings(8)
            chkUnSubmittedOnly.Checked = sltmpSettings(9)
            chkBilledOnly.Checked = sltmpSettings(10)
            chkUnBilledOnly.Checked = sltmpSettings(11)
            Chck_ShowBillableOnly.Checked = sltmpSettings(12)
            Chck_ShowNonBillableOnly.Checked = sltmpSettings(13)
            Chck_ShowTEntryOnly.Checked = sltmpSettings(14)
            Chck_ShowExpenseEntryOnly.Checked = sltmpSettings(15)

            ' Each combo-driven view keeps its own pair of saved indexes: 16/17 for view 3, 18/19
            ' for view 4 and 20/21 for view 6. These are the same views in which fp_PrintReport
            ' reads cmbFrom and cmbTo.
            If cmbViewBy.SelectedIndex = 3 Then
                cmbFrom.SelectedIndex = sltmpSettings(16)
                cmbTo.SelectedIndex = sltmpSettings(17)
            End If
            If cmbViewBy.SelectedIndex = 4 Then
                cmbFrom.SelectedIndex = sltmpSettings(18)
                cmbTo.SelectedIndex = sltmpSettings(19)
            End If
            If cmbViewBy.SelectedIndex = 6 Then
                cmbFrom.SelectedIndex = sltmpSettings(20)
                cmbTo.SelectedIndex = sltmpSettings(21)
            End If

        End If

    End Sub

    Protected Sub cmdClose_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClose.Click
        ' The settings are saved before the client script is registered, so they are stored even
        ' if the browser leaves the page straight away. The same steps are repeated in
        ' lnkClose_Click.
        fp_SaveDisplaySettings()
        Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Reviewer), "Alert Message", "<script language=Javascript> LogoutNavigator(); </script>")
    End Sub

    Protected Sub lnkClose_Click(sender As Object, e As EventArgs) Handles lnkClose.Click
        fp_SaveDisplaySettings()
        Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Reviewer), "Alert Message", "<script language=Javascript> LogoutNavigator(); </script>")
    End Sub

    Protected Sub cmdPrint_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdPrint.Click
        ' Either box counts as empty after trimming. This handler shows the alert only in that
        ' case.
        If txtFrom.Text.Trim() <> "" And txtTo.Text.Trim() <> "" Then
        Else
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Reviewer), "Alert Message", "<script language=Javascript> alert('Please fill From and To fields. '); </script>")
        End If
    End Sub

    ''' <summary>
    ''' ls_report is a file name that is appended to Session("ReportsPath"). The selection formula
    ''' is built up one clause at a time. Every branch of the first block starts it with a
    ''' date-range clause, so each later filter can simply append " AND (...)".
    ''' </summary>
    Public Sub fp_PrintReport(Optional ByVal ls_report As String = "")
        Dim ls_ReportPath As String = ""
        Dim ls_From As String = ""
        Dim ls_To As String = ""
        Dim ls_ProcessInfo As String = ""

        If cmbViewBy.SelectedIndex = 3 Or cmbViewBy.SelectedIndex = 4 Or cmbViewBy.SelectedIndex = 6 Then
            ' Combo items carry a code before the " |. " separator. For example, "E100 |. Some
            ' Name" gives "E100".
            ls_From = Split(cmbFrom.Text, " |. ")(0)
            ls_To = Split(cmbTo.Text, " |. ")(0)
        Else
            ls_From = txtFrom.Text.Trim()
            ls_To = txtTo.Text.Trim()
        End If

        Try
            ' Stops with nothing printed when both bounds are empty, or when neither the time nor
            ' the expense print flag is True. If only one bound is filled, the method goes on and
            ' later filters by date alone.
            If ((ls_From = "" And ls_To = "") Or (Session("giTEAllowPrintPC") = False And Session("giELAllowPrintPC") = False)) Then
                Exit Sub
            End If

            Dim ls_SelectFormula As String = ""
            Dim a_Sections(0) As String
            Dim a_Values(0) As String
            Dim ls_SelectionString As String
            Dim ld_DateFrom As String, ld_DateTo As String
            Dim li_dateFromDay As String, li_dateFromMonth As String, li_dateFromYear As String
            Dim li_dateToDay As String, li_dateToMonth As String, li_dateToYear As String
            Dim ls_TEStatus As String
            Dim li_SectionNumber As Short
            Dim ls_Sup2UDNNo As String
            Dim ls_DateFilter As String
            Dim ls_Symbol As String
            Dim lds_MultiCont As DataSet
            Dim lb_IsNullMultiGrp As Boolean
            Dim ldt_tmp As DataTable
            Dim ls_GetEmp As String
            Dim li_Cnt As Integer
            Dim dataSourcename As String
            Dim Props As String
            Dim Values As String
            Dim MakeVisible As Boolean
            Dim ShowGroupTree As String
            Dim IsPaperless As String
            Dim ddBoxes As String
            Dim ReportPageCount As String
            Dim ls_ReportName As String
            Dim ls_ReportNameUnderscore As String

            ls_SelectionString = ""

            ' The names are crossed: li_dateFromDay holds the year and li_dateFromYear holds the
            ' day. Each Date(...) below therefore receives year, month, day in that order, which
            ' is the order the Crystal Date function expects.
            li_dateFromDay = ddFromYear.Text.Trim()
            li_dateFromMonth = ddFromMonth.Text.Trim()
            li_dateFromYear = ddFromDay.Text.Trim()

            li_dateToDay = ddToYear.Text.Trim()
            li_dateToMonth = ddToMonth.Text.Trim()
            li_dateToYear = ddToDay.Text.Trim()

            ls_TEStatus = ""
            li_SectionNumber = 0
            ' Completed below as "{?PARAM1}", the report parameter that the IN clauses test
            ' against.
            ls_SelectFormula = "{?PARAM"
            lds_MultiCont = Nothing

            If cmbViewBy.SelectedIndex <> 3 And cmbViewBy.SelectedIndex <> 4 And cmbViewBy.SelectedIndex <> 6 Then
                lb_IsNullMultiGrp = False
                If ((ls_From = "") Or (ls_To = "")) Then
                    lb_IsNullMultiGrp = True
                End If

                ' The view text is compared with the custom project label. For example, with the
                ' label "Project", the texts "Projects" and "Project Groups" filter on ProjectID,
                ' and any other text filters on EmployeeID.
                If cmbViewBy.Text = Session("gs_Project_CusLabels_0") & "s" Or cmbViewBy.Text = Session("gs_Project_CusLabels_0") & " Groups" Then  'projects
                    If (lb_IsNullMultiGrp = False) Then
                        ' For From "P100" and To "P200" this gives ({TimeExpense.ProjectID} >=
                        ' 'P100' AND {TimeExpense.ProjectID} <= 'P200') AND (date range). Both
                        ' bounds are inclusive and compared as strings.
                        ls_SelectionString = "({TimeExpense.ProjectID} >= '" & fp_FormulaText(ls_From) & "' AND {TimeExpense.ProjectID} <= '" & fp_FormulaText(ls_To) & "') "
                        ls_SelectionString = ls_SelectionString & "AND ({TimeExpense.TEDate} >= Date(" & li_dateFromDay & ", " & li_dateFromMonth & ", " & li_dateFromYear & ") AND {TimeExpense.TEDate} <= Date(" & li_dateToDay & ", " & li_dateToMonth & ", " & li_dateToYear & ")) "
                    Else    'Date range for everyone (projects)
                        ' ls_SelectionString is still empty here, so the formula is only the date
                        ' range, for every project.
                        ls_SelectionString = ls_SelectionString & " ({TimeExpense.TEDate} >= Date(" & li_dateFromDay & ", " & li_dateFromMonth & ", " & li_dateFromYear & ") AND {TimeExpense.TEDate} <= Date(" & li_dateToDay & ", " & li_dateToMonth & ", " & li_dateToYear & ")) "
                    End If
                Else    'Employee
                    If (lb_IsNullMultiGrp = False) Then

                        ls_SelectionString = "({TimeExpense.EmployeeID} >= '" & fp_FormulaText(ls_From) & "' AND {TimeExpense.EmployeeID} <= '" & fp_FormulaText(ls_To) & "') "
                        ls_SelectionString = ls_SelectionString & "AND ({TimeExpense.TEDate} >= Date(" & li_dateFromDay & ", " & li_dateFromMonth & ", " & li_dateFromYear & ") AND {TimeExpense.TEDate} <= Date(" & li_dateToDay & ", " & li_dateToMonth & ", " & li_dateToYear & ")) "
                    Else    'Employee
                        ls_SelectionString = ls_SelectionString & " ({TimeExpense.TEDate} >= Date(" & li_dateFromDay & ", " & li_dateFromMonth & ", " & li_dateFromYear & ") AND {TimeExpense.TEDate} <= Date(" & li_dateToDay & ", " & li_dateToMonth & ", " & li_dateToYear & ")) "
                    End If
                End If
            Else
                Select Case cmbViewBy.SelectedIndex
                    Case 3, 4 'Employees and employee groups
                        ' Views 3 and 4 filter on EmployeeID and view 6 on ProjectID. The IDs are
                        ' not written into the formula; they are tested against the {?PARAM1}
                        ' parameter.
                        ls_SelectionString = "({TimeExpense.EmployeeID} IN " & ls_SelectFormula & "1}) "
                        ls_SelectionString = ls_SelectionString & "AND ({TimeExpense.TEDate} >= Date(" & li_dateFromDay & ", " & li_dateFromMonth & ", " & li_dateFromYear & ") AND {TimeExpense.TEDate} <= Date(" & li_dateToDay & ", " & li_dateToMonth & ", " & li_dateToYear & ")) "
                    Case 6 'Projects
                        ls_SelectionString = "({TimeExpense.ProjectID} IN " & ls_SelectFormula & "1}) "
                        ls_SelectionString = ls_SelectionString & "AND ({TimeExpense.TEDate} >= Date(" & li_dateFromDay & ", " & li_dateFromMonth & ", " & li_dateFromYear & ") AND {TimeExpense.TEDate} <= Date(" & li_dateToDay & ", " & li_dateToMonth & ", " & li_dateToYear & ")) "
                End Select

                lds_MultiCont = New DataSet
                ' This DataSet is built from the view text and the From/To codes. It is passed to
                ' gp_PrintReportNET below instead of Nothing. The number 1 here matches the 1 in
                ' {?PARAM1}.
                gp_MakeGroupDiscreteDataTable(cmbViewBy.Text, "Range", 1, lds_MultiCont, ls_From, ls_To, "")

            End If

            ' The TE and EL filters are added only when the matching print flag is set. Each one
            ' pins DataTbl to a single value by using equal lower and upper bounds.
            If Session("giTEAllowPrintPC") = True Then
                If Chck_ShowTEntryOnly.Checked = True Then
                    ls_SelectionString = ls_SelectionString & "AND ({TimeExpense.DataTbl} >= 'TE' AND {TimeExpense.DataTbl} <= 'TE') "
                End If
            End If
            If Session("giELAllowPrintPC") = True Then
                If Chck_ShowExpenseEntryOnly.Checked = True Then
                    ls_SelectionString = ls_SelectionString & "AND ({TimeExpense.DataTbl} >= 'EL' AND {TimeExpense.DataTbl} <= 'EL') "
                End If
            End If
            ' Each checkbox adds its clause on its own. If both boxes of a pair are ticked, both
            ' clauses are ANDed together.
            If chkBilledOnly.Checked = True Then
                ls_SelectionString = ls_SelectionString & " AND ({TimeExpense.TEBillStatus} = 'P') "
            End If
            If chkUnBilledOnly.Checked = True Then
                ls_SelectionString = ls_SelectionString & " AND ((ISNULL({TimeExpense.TEBillStatus})) OR ({TimeExpense.TEBillStatus}='') OR ({TimeExpense.TEBillStatus} <> 'P' ))"
            End If
            ' -1 is the true value stored in these flag columns, and 0 is false.
            If chkApprovedOnly.Checked = True Then
                ls_SelectionString = ls_SelectionString & " AND ({TimeExpense.TEPosted} = -1) "
            End If
            If chkUnApprovedOnly.Checked = True Then
                ls_SelectionString = ls_SelectionString & " AND ({TimeExpense.TEPosted} <> -1) "
            End If
            If chkSubmittedOnly.Checked = True Then
                ls_SelectionString = ls_SelectionString & " AND ({TimeExpense.ApprovalStatus} = 1) "
            End If
            If chkUnSubmittedOnly.Checked = True Then
                ls_SelectionString = ls_SelectionString & " AND (IsNull({TimeExpense.ApprovalStatus}) OR ({TimeExpense.ApprovalStatus} = 0)) "
            End If
            If chkRejectedOnly.Checked = True Then
                ls_SelectionString = ls_SelectionString & " AND ({TimeExpense.ApprovalStatus} = 4) "
            End If
            If Chck_ShowBillableOnly.Checked = True Then
                ls_SelectionString = ls_SelectionString & " AND ({TimeExpense.TEBill} >= -1 AND {TimeExpense.TEBill} <= -1)"
            End If
            If Chck_ShowNonBillableOnly.Checked = True Then
                ls_SelectionString = ls_SelectionString & " AND ({TimeExpense.TEBill} >= 0 AND {TimeExpense.TEBill} <= 0)"
            End If

            ' Limits the report to projects whose Project.EmployeeID is the current user.
            If ViewState("giViewTEndExpForProjsImanage") = True Then
                ls_SelectionString = ls_SelectionString & " AND ({Project.EmployeeID} >= '" & fp_FormulaText(Session("gs_UserID").ToString) & "' AND {Project.EmployeeID} <= '" & fp_FormulaText(Session("gs_UserID").ToString) & "')"
            End If

            ' When giTERUDNUrTEs is False, rows are limited to the current user, plus the user's
            ' direct reports if manager access is on. When it is True, no employee clause is
            ' added.
            If Session("giTERUDNUrTEs") = False Then
                If Session("gi_TEAllow_RUD_EmpMNGR") = True Then
                    ls_GetEmp = ""
                    ' This query is plain SQL, so quotes in the user ID are doubled there. The IDs
                    ' it returns are escaped again with fp_FormulaText before they go into the
                    ' formula.
                    ldt_tmp = gf_GetDataTable2(Session("cnGlobal"), "SELECT EmployeeID FROM Employee WHERE EmpManager = '" & Replace(Session("gs_UserID"), "'", "''") & "';")
                    If Not (ldt_tmp Is Nothing) Then

                        ' Builds a quoted, comma-separated list. For managed employees A1 and B2
                        ' this gives 'A1','B2'.
                        For li_Cnt = 0 To ldt_tmp.Rows.Count - 1
                            If ls_GetEmp = "" Then
                                ls_GetEmp = "'" & fp_FormulaText(ldt_tmp.Rows(li_Cnt).Item("EmployeeID").ToString()) & "'"
                            Else
                                ls_GetEmp = ls_GetEmp & ",'" & fp_FormulaText(ldt_tmp.Rows(li_Cnt).Item("EmployeeID").ToString()) & "'"
                            End If
                        Next li_Cnt
                    End If
                    ldt_tmp = Nothing
                    If ls_GetEmp <> "" Then
                        ' For user U1 this gives AND ({TimeExpense.EmployeeID} IN
                        ' ['U1','A1','B2']). If the user manages nobody, the next branch keeps U1
                        ' only.
                        ls_SelectionString = ls_SelectionString & "AND ({TimeExpense.EmployeeID} IN ['" & fp_FormulaText(Session("gs_UserID").ToString) & "'," & ls_GetEmp & "]) "
                    Else
                        ls_SelectionString = ls_SelectionString & " AND ({TimeExpense.EmployeeID} = '" & fp_FormulaText(Session("gs_UserID").ToString) & "') "
                    End If
                Else
                    ls_SelectionString = ls_SelectionString & " AND ({TimeExpense.EmployeeID} = '" & fp_FormulaText(Session("gs_UserID").ToString) & "') "
                End If
                'show all data
            Else
                'supervised EMP's TE
                If cmbViewBy.Text = Session("gs_Project_CusLabels_0") & "s" Or cmbViewBy.Text = Session("gs_Project_CusLabels_0") & " Groups" Then  'projects
                End If
            End If

            ' The string always holds at least the date clause at this point, so the formula is
            ' stored in the session each time.
            If ls_SelectionString = "" Then

            Else
                Session("ls_SelFormulaPC") = ls_SelectionString

            End If
            Try
                ' If ls_report is left empty, the path ends in a backslash and the derived report
                ' name is empty.
                ls_ReportPath = Session("ReportsPath") & "\" & ls_report

                ls_ReportName = System.IO.Path.GetFileNameWithoutExtension(ls_ReportPath)
                ls_ReportNameUnderscore = ""
                ls_ReportNameUnderscore = ls_ReportName

                ' Strips characters so the report name can be used as the window name in
                ' window.open. For example, "Time (Detail) - All" becomes "TimeDetailAll".
                ls_ReportNameUnderscore = Replace(ls_ReportNameUnderscore, " ", "")
                ls_ReportNameUnderscore = Replace(ls_ReportNameUnderscore, "(", "")
                ls_ReportNameUnderscore = Replace(ls_ReportNameUnderscore, ")", "")
                ls_ReportNameUnderscore = Replace(ls_ReportNameUnderscore, "-", "")
                ls_ReportNameUnderscore = Replace(ls_ReportNameUnderscore, ",", "")
                ls_ReportNameUnderscore = Replace(ls_ReportNameUnderscore, "-", "")
                ls_ReportNameUnderscore = Replace(ls_ReportNameUnderscore, "&", "")
                ls_ReportNameUnderscore = Replace(ls_ReportNameUnderscore, "+", "")

                ' The two calls differ only in the eleventh argument, the parameter DataSet.
                If lds_MultiCont Is Nothing Then
                    ls_ProcessInfo = gp_PrintReportNET("PV", ls_ReportPath, ls_SelectionString, li_SectionNumber, a_Sections, a_Values, "", True, "", False, Nothing, "", False, False, "", Nothing, "", "")
                Else
                    ls_ProcessInfo = gp_PrintReportNET("PV", ls_ReportPath, ls_SelectionString, li_SectionNumber, a_Sections, a_Values, "", True, "", False, lds_MultiCont, "", False, False, "", Nothing, "", "")
                End If
                ' An empty result opens the viewer. "False" shows nothing. Any other text is shown
                ' as an alert, and JavaScriptStringEncode keeps quotes in it from breaking the
                ' script.
                If ls_ProcessInfo <> "" Then
                    If ls_ProcessInfo <> "False" Then
                        Me.Page.ClientScript.RegisterClientScriptBlock(GetType(TC1_AJAX), "Alert Message", "<script language=Javascript> alert('" & System.Web.HttpUtility.JavaScriptStringEncode(ls_ProcessInfo) & "' ); </script>")
                    End If
                Else
                    ' A fixed window name means that printing the same report again reuses the
                    ' same browser window.
                    Me.Page.ClientScript.RegisterClientScriptBlock(GetType(TC1_AJAX), "MyWin", "<script language=Javascript> var RptWnd=window.open('../ReportCenter/Report_View.aspx','" & ls_ReportNameUnderscore & "','status=0,top=20,left=70,toolbar=0,height=800,scrollbars=1,resizable=1, width=900');RptWnd.focus();</script>")
                End If

            Catch Excep As Exception
                ' Failures while building or opening the report go to the shared handler. Anything
                ' thrown earlier in the method is caught by the outer Try and passed to the same handler.
                gp_ExceptionHandler(Excep)
            Finally
            End Try

        Catch ex As Exception
            gp_ExceptionHandler(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Same check as cmdPrint_Click. ASP.NET emits only the first script block registered with a
    ''' given type and key in one request.
    ''' </summary>
    Protected Sub lnkPrint_Click(sender As Object, e As EventArgs) Handles lnkPrint.Click
        If txtFrom.Text.Trim() <> "" And txtTo.Text.Trim() <> "" Then
        Else
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Reviewer), "Alert Message", "<script language=Javascript> alert('Please fill From and To fields. '); </script>")
        End If
    End Sub

    ''' <summary>
    ''' Saves the memo for the entry whose GUID is in TxtBxID_Hidden. LblHidden_Type chooses the
    ''' table: "Time" for TimeEntry and "Expense" for ExpenseLog. The UPDATE text ends with "WHERE
    ''' ... =" and the ID literal is added after the GUID has been checked.
    ''' </summary>
    Protected Sub lnkSaveMemo_Click(sender As Object, e As EventArgs) Handles lnkSaveMemo.Click
        Dim ls_SQL As String = String.Empty
        Dim lType As String

        Dim lrstemp As Integer
        Dim lsEntryId As String
        Dim i As Integer
        Dim sSelect As String
        Dim sCaption As String
        Dim v_Value As String
        Dim li_Cnt As Integer
        Dim li_MemoExists As Integer
        Dim ls_rowId As Integer

        i = 0
        lsEntryId = ""
        sSelect = ""
        lType = ""
        ls_SQL = ""
        Dim ls_x As String = ""
        lType = LblHidden_Type.Text
        If lType = "Time" Then
            If txtMemo.Text.Trim() = "" Then
                ' A blank memo clears the text to NULL and sets the flag to 0. Any other memo sets
                ' the flag to -1 and stores the text after gf_CleanString.
                ls_SQL = "UPDATE TimeEntry SET TEMemoExists = 0,TEMemo = NULL WHERE TEID ="
                li_MemoExists = 0
            Else
                ls_SQL = "UPDATE TimeEntry  SET TEMemoExists = -1, TEMemo = '" & gf_CleanString(txtMemo.Text) & "' WHERE TEID ="
                li_MemoExists = -1
            End If

            'check TEMemoRequired
            If gf_ExecuteQueryScalar("Select TEMemoRequired from Project where ProjectId='" & Replace(HiddenFieldProjectID.Value.Trim(), "'", "''") & "'", Session("cnGlobal")) Then
                ' The enclosing test reads the project's TEMemoRequired value from
                ' HiddenFieldProjectID. When it is set, a blank memo is refused with an alert and
                ' nothing is written.
                If txtMemo.Text.Trim() = "" Then
                    Alert.Show("Memo cannot be left blank for this Entry.", "alert")
                    Return
                End If
            End If
        ElseIf lType = "Expense" Then
            If txtMemo.Text.Trim() = "" Then
                ls_SQL = "UPDATE ExpenseLog  SET ELMemoFlag = 0, ELMemo = NULL WHERE ELID ="
                li_MemoExists = 0
            Else
                ls_SQL = "UPDATE ExpenseLog  SET ELMemoFlag = -1, ELMemo = '" & gf_CleanString(txtMemo.Text) & "' WHERE ELID ="
                li_MemoExists = -1
            End If
            'check ELMemoRequired
            If gf_ExecuteQueryScalar("Select ELMemoRequired from Project where ProjectId='" & Replace(HiddenFieldProjectID.Value.Trim(), "'", "''") & "'", Session("cnGlobal")) Then
                ' This is the same rule as for time entries, using ELMemoRequired.
                If txtMemo.Text.Trim() = "" Then
                    Alert.Show("Memo cannot be left blank for this Entry.", "alert")
                    Return
                End If
            End If
        End If

        Dim lg_EntryId As Guid
        ' An ID that is not a valid GUID ends the handler silently, after the memo checks and
        ' before any database write.
        If Not Guid.TryParse(TxtBxID_Hidden.Text.Trim(), lg_EntryId) Then
            Return
        End If

        ' The GUID is written differently for each provider. SQL gets a quoted string such as
        ' '{xxxxxxxx-...}'; any other provider gets the {guid {...}} form.
        If Session("gs_DataProvider").ToString().ToUpper() = "SQL" Then
            ls_SQL = ls_SQL & "'{" & lg_EntryId.ToString() & "}';"
        Else
            ls_SQL = ls_SQL & " {guid {" & lg_EntryId.ToString() & "}};"
        End If

        ' The grid is reloaded on its current page after the update, so the saved memo appears
        ' without changing pages.
        gf_ExecuteQuery(Session("cnGlobal"), ls_SQL)
        fp_PopulateTEReviewerGrid(grdReviewer.CurrentPageIndex, True)
    End Sub

    ''' <summary>
    ''' For example, O'Neil becomes O''Neil, so the name cannot end the quoted literal early in the
    ''' selection formula.
    ''' </summary>
    Private Function fp_FormulaText(ByVal as_Value As String) As String
        ' A quote inside a single-quoted Crystal formula string is written twice.
        Return Replace(as_Value, "'", "''")
    End Function

    Protected Sub lnkShowFilters_Click(sender As Object, e As EventArgs) Handles lnkShowFilters.Click

        ' The link caption itself records whether the panel is open. Any caption other than the
        ' exact "Show More Filters" text hides the panel.
        If lnkShowFilters.Text = "Show More Filters" Then
            PanelMoreFilters.Visible = True
            lnkShowFilters.Text = "Hide More Filters"
        Else
            PanelMoreFilters.Visible = False
            lnkShowFilters.Text = "Show More Filters"
        End If
    End Sub

End Class
