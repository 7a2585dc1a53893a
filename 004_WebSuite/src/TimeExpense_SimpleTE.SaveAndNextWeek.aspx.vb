' Saves a week of time entries from the simple time-entry grid, checks entry dates against
' per-session limits, and steps the date selection forward one week. fp_Save compares each grid
' row with the same-index row of f_dtNew, the previously loaded data, to find cells whose hours,
' project, activity, description, memo or option data changed. It then deletes, updates and
' inserts those cells through helpers defined elsewhere in the class. Session and ViewState share
' an edit key that blocks replayed posts. Both fp_Save and fp_NextWeek end by calling fp_Refresh,
' which reloads the grid from the day, month and year dropdowns.
Imports System.Web.UI.WebControls
Imports System.Data.OleDb
Imports System.Drawing.Printing
Imports System.Web
Partial Public Class TimeExpense_SimpleTE
    Inherits System.Web.UI.Page


    ''' <summary>
    ''' Validates and persists the grid for the week that contains the chosen date. The order is:
    ''' reject a repeat click, reject a stale edit key, require an employee or vendor, normalize the
    ''' date, run custom validation, check memos, and then make three save passes. Any validation
    ''' failure exits before anything is written and before fp_Refresh runs, so the user's unsaved
    ''' input stays on screen.
    ''' </summary>
    Private Sub fp_Save()
        'Declare procedure variables
        Dim row As Integer
        Dim lco_row As Integer
        Dim lco_prevrow As String
        Dim lco_proj As String
        Dim lco_act As String
        Dim lco_actdesc As String
        Dim lco_PrvActDesc As String
        Dim lco_columns As Integer
        Dim lco_algosave As Integer
        Dim lco_insert As Integer = 0
        Dim lco_update As Integer = 0
        Dim lco_pk, lco_Hours, lco_Memo, lco_PrvHours, lco_PkMemo As String
        Dim ldt_curdate As Date
        Dim li_NoMemoRequired As Boolean
        Dim lb_MemoError As Boolean
        Dim lco_color As System.Drawing.Color
        Dim SplitMoreOptionsData() As String
        Dim AllowSaveMemo As Boolean
        Dim lco_PrvMemo As String
        Dim ls_UpdateCriteria As String
        Dim lco_ExpWarning As String
        Dim lco_SaveEntryDate As String
        Dim ls_OtherTimeData As String
        Dim lco_OldOtherTimeData As String
        Dim ldt_cdate As Date
        Dim FALoggedIn As String

        ' Rejects a second save that arrives less than 3 seconds after the previous one. The
        ' stored time is cleared rather than reset, so the click after a rejected one always goes
        ' through. If the stored value cannot be parsed, the empty Catch lets the save continue.
        Try
            If Session("STCLastSaveDateTime") Is Nothing Then
                Session("STCLastSaveDateTime") = DateTime.Now.ToString()
            Else
                Dim CurrentTimeSpan As TimeSpan = DateTime.Now.Subtract(DateTime.Parse(Session("STCLastSaveDateTime").ToString()))
                If CurrentTimeSpan.TotalSeconds < 3 Then
                    Session("STCLastSaveDateTime") = Nothing
                    Return
                Else
                    Session("STCLastSaveDateTime") = DateTime.Now.ToString()

                End If

            End If
        Catch ex As Exception

        End Try


        ' After a completed save, the session key no longer matches the key held in an older
        ' page's ViewState. A post carrying that stale key skips all saving but still reaches
        ' fp_Refresh below. An empty session key never blocks a save.
        If (Session("SessionEditKey") <> ViewState("SessionEditKey")) And (Session("SessionEditKey") <> "") Then
            ' Stop implied saves from being processed.
        Else
            Dim ls_Employee As String
            ls_Employee = "Employee"
            ' A custom label from the session replaces the default word "Employee" in the alert
            ' below.
            If Not Session("gs_Employee_CusLabels_0") Is Nothing Then
                ls_Employee = Session("gs_Employee_CusLabels_0")
            End If

            If txtEmpProj.Text.Trim = "" Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(TimeExpense_SimpleTE), "Alert Message", "<script language=Javascript>alert('Please select " & ls_Employee & " or Vendor ID from the list.');</script>")
                Exit Sub
            End If
            '----------------------------------------------------------------------
            'Following is code inserted to save previous week dates.
            'Date "6/6/2006" was entered in the custom date to save and is aaving the time data in "5/8/2006"(Monday) giving an impression that the 
            'Date has been saved in different week form which it actually has been saved.
            lco_PrvMemo = ""
            lco_proj = ""
            lco_prevrow = ""
            lco_act = ""
            lco_PrvActDesc = ""
            lco_actdesc = ""
            lco_SaveEntryDate = "0"
            lb_MemoError = False
            ls_UpdateCriteria = "success"
            'normalize the custom Date chosen to the firstdayofweek
            ldt_curdate = CDate(mdlGProc.gf_ConvertDateToString(ddDay.SelectedValue, ddMonth.SelectedValue, ddYear.SelectedValue))
            FALoggedIn = ""

            ' Weekday with Sunday as day one gives 1 to 7. Session FirstDayOfWeek is compared on
            ' that same scale. Example: with FirstDayOfWeek 2 and a Wednesday (4), vi_days is -2,
            ' so the date moves back to Monday. For a Sunday (1), vi_days is +1, which would give
            ' the next Monday, so 7 more days are subtracted to land on the Monday before.
            If Weekday(ldt_curdate, FirstDayOfWeek.Sunday) <> CType(Session("FirstDayOfWeek"), Integer) Then
                Dim vi_days As Short
                vi_days = -1 * (Weekday(ldt_curdate, FirstDayOfWeek.Sunday) - CType(Session("FirstDayOfWeek"), Integer))
                Dim ldt_calcdate As Date
                ldt_calcdate = DateAdd(DateInterval.Day, vi_days, ldt_curdate)
                If vi_days > 0 Then
                    ldt_calcdate = DateAdd(DateInterval.Day, -7, ldt_calcdate)
                End If
                ldt_curdate = ldt_calcdate
            End If

            ' These class-level trackers are cleared at the start of every save, so earlier
            ' results do not carry into this run.
            fs_InsertedGUIDArray = ""
            fs_deletedGUIDArray = ""
            fs_notdeletedGUIDArray = ""
            fs_updatedGUIDArray = ""
            fs_notupdatedGUIDArray = ""

            Dim lb_CustomValidColor As Boolean = False
            'Custom validation
            lb_CustomValidColor = fp_Customvalidation()
            If lb_CustomValidColor = True Then
                Alert.Show("Your time cannot be saved." + Chr(92) + "nHighlighted cells require either 'non zero time' or 'positive time'.", "alert")
                lb_CustomValidColor = False
                Exit Sub
            End If

            'Checking if data not saved because it requires a memo.
            'If different HoursAllocation caters to different approval processes.
            'Required Memo Fields are determined.
            lb_MemoError = False
            ' This first pass writes nothing. It only decides whether any changed cell that has
            ' hours but no memo needs a memo. Every cell is checked before the method exits, so
            ' all offending cells are handled in a single post.
            For row = 0 To gridTESimple.Rows.Count - 1
                lco_proj = CType(gridTESimple.Rows(row).FindControl("txtProjectID"), TextBox).Text
                lco_act = CType(gridTESimple.Rows(row).FindControl("txtActivityID"), TextBox).Text
                lco_actdesc = CType(gridTESimple.Rows(row).FindControl("txtTEDescription"), TextBox).Text
                ' Grid rows past the end of f_dtNew are new rows. Their previous values count as
                ' blank, so any hours entered in them register as a change.
                If row > f_dtNew.Rows.Count - 1 Then
                    lco_PrvMemo = ""
                    lco_prevrow = ""
                    lco_PrvActDesc = ""
                Else
                    ' lco_PrvMemo holds the previous ProjectID, and lco_prevrow holds the previous
                    ' ActivityID. They are compared with lco_proj and lco_act below.
                    lco_PrvMemo = "" & f_dtNew.Rows(row).Item("ProjectID")

                    lco_prevrow = "" & f_dtNew.Rows(row).Item("ActivityID")
                    lco_PrvActDesc = "" & f_dtNew.Rows(row).Item("TEDescription")
                End If

                ' Rows missing a project, activity or description are skipped in this check. The
                ' save pass can still fill in a blank description from the Activity table.
                If lco_proj <> "" And lco_act <> "" And lco_actdesc <> "" Then

                    For lco_columns = 0 To 6
                        li_NoMemoRequired = False
                        lco_pk = ""
                        lco_PkMemo = ""
                        lco_Hours = ""
                        lco_Memo = ""
                        lco_PrvHours = ""
                        lco_Hours = CType(gridTESimple.Rows(row).FindControl("H" + CType(lco_columns, String)), TextBox).Text
                        lco_Memo = CType(gridTESimple.Rows(row).FindControl("TEMemo" + CType(lco_columns, String)), TextBox).Text
                        ' lco_color is never assigned in this method, so it keeps its default
                        ' empty colour. Setting it removes any back colour left on the hours cell
                        ' from an earlier post.
                        CType(gridTESimple.Rows(row).FindControl("H" + CType(lco_columns, String)), TextBox).BackColor = lco_color
                        'Selecting PreviousHours in the GridView 1

                        If row > f_dtNew.Rows.Count - 1 Then
                            lco_PrvHours = ""
                            lco_pk = ""
                            lco_PkMemo = ""
                        Else
                            lco_PrvHours = "" & f_dtNew.Rows(row).Item("H" + CType(lco_columns, String))
                            lco_pk = "" & f_dtNew.Rows(row).Item("TEID" + CType(lco_columns, String))
                            lco_PkMemo = "" & f_dtNew.Rows(row).Item("TEMemo" + CType(lco_columns, String))
                        End If
                        ' A memo can only be required for a cell that has hours and an empty memo
                        ' box.
                        If lco_Memo = "" And (lco_Hours <> "") Then

                            If row > f_dtNew.Rows.Count - 1 Then
                            Else
                                ' Within an existing row, a cell with hours but no stored TEID is
                                ' a new entry. This flag is passed on to fp_IsMemoRequired.
                                If lco_Hours <> "" And lco_pk = "" Then
                                    li_NoMemoRequired = True
                                End If
                            End If
                            'Check whether memo is required
                            If (lco_Hours <> lco_PrvHours) Or (li_NoMemoRequired = True) Or (lco_proj <> lco_PrvMemo) Or (lco_act <> lco_prevrow) Or (lco_actdesc <> lco_PrvActDesc) Or (lco_Memo <> lco_PkMemo) Then

                                ' Any one True result blocks the whole save.
                                If fp_IsMemoRequired(row, lco_columns, li_NoMemoRequired) Then
                                    lb_MemoError = True
                                End If
                            End If
                        End If
                    Next
                End If

            Next

            If lb_MemoError = True Then
                Alert.Show("The highlighted time record(s) were not saved because they require memo.", "AlertMemo")
                lb_MemoError = False
                Exit Sub
            End If
            'If during save procedure, time entry for filled-in time entry row(s) has been deleted, 
            'Then, during save procedure, flag will be on that TE ID is deleted. 
            'When User wants to save that row again, it is having dual identity. 
            'It cannot be updated (as it has been deleted and it cannot be inserted as well as it contains TE ID in its row object. 
            'So it is checked if the TE ID is there. If it is deleted, no action is carried out for that row.
            'If it is not deleted, then depending on TE ID and whether the data is different, insert or update is carried out.

            For lco_algosave = 1 To 3
                ' There are three passes over the grid. Pass 1 deletes cleared cells and counts
                ' pending updates and inserts. Pass 2 runs updates. Pass 3 runs inserts. The
                ' counters are only tested against zero, so pass 2 is skipped when pass 1 found no
                ' updates. Pass 3 is skipped when no inserts were counted in pass 1 or 2.
                If lco_algosave = 2 And lco_update = 0 Then
                    Continue For
                End If
                If lco_algosave = 3 And lco_insert = 0 Then
                    Exit For
                End If

                For lco_row = 0 To gridTESimple.Rows.Count - 1
                    lco_proj = CType(gridTESimple.Rows(lco_row).FindControl("txtProjectID"), TextBox).Text
                    lco_act = CType(gridTESimple.Rows(lco_row).FindControl("txtActivityID"), TextBox).Text
                    lco_actdesc = CType(gridTESimple.Rows(lco_row).FindControl("txtTEDescription"), TextBox).Text


                    ' A row with a project and activity but no description takes the
                    ' ActivityDescription from the Activity table. Single quotes are doubled
                    ' before the ID is placed in the SQL text. If no description is found, the row
                    ' fails the non-empty check below and is not saved.
                    If lco_proj <> "" And lco_act <> "" And lco_actdesc = "" Then
                        lco_actdesc = mdlGProc.gf_ExecuteQueryScalar("SELECT ActivityDescription FROM Activity WHERE ActivityID = '" & lco_act.Replace("'", "''") & "';", Session("cnGlobal"))
                    End If
                    'still record with the blank row is returned   
                    If lco_row > f_dtNew.Rows.Count - 1 Then
                        lco_PrvMemo = ""
                        lco_prevrow = ""
                        lco_PrvActDesc = ""
                    Else
                        lco_PrvMemo = "" & f_dtNew.Rows(lco_row).Item("ProjectID")
                        lco_prevrow = "" & f_dtNew.Rows(lco_row).Item("ActivityID")
                        lco_PrvActDesc = "" & f_dtNew.Rows(lco_row).Item("TEDescription")
                    End If

                    For lco_columns = 0 To 6
                        lco_Hours = ""
                        lco_PrvHours = ""
                        lco_PkMemo = ""
                        lco_Memo = ""
                        AllowSaveMemo = False
                        lco_pk = ""
                        lco_ExpWarning = ""
                        lco_OldOtherTimeData = String.Empty
                        ls_OtherTimeData = String.Empty
                        Dim ls_MoreOptionsData As String = ""
                        Erase SplitMoreOptionsData
                        ' The hidden field holds pipe-separated option data for the cell. Fields 0
                        ' to 2 and 4 are passed to the save helpers. A value with fewer than 5
                        ' fields, including an empty one, skips the cell entirely.
                        ls_MoreOptionsData = CType(gridTESimple.Rows(lco_row).FindControl("hdnSTCMoreOptions" + CType(lco_columns, String)), HiddenField).Value
                        SplitMoreOptionsData = ls_MoreOptionsData.Split("|")
                        If SplitMoreOptionsData Is Nothing Then
                        ElseIf SplitMoreOptionsData.Length < 5 Then
                            Continue For

                        Else

                            lco_Hours = CType(gridTESimple.Rows(lco_row).FindControl("H" + CType(lco_columns, String)), TextBox).Text

                            lco_Memo = CType(gridTESimple.Rows(lco_row).FindControl("TEMemo" + CType(lco_columns, String)), TextBox).Text
                            ' The raw hidden value is kept here, before blanks are replaced with 0
                            ' below. The change check therefore compares exactly what the browser
                            ' posted with the stored values.
                            ls_OtherTimeData = CType(gridTESimple.Rows(lco_row).FindControl("hdnSTCMoreOptions" + CType(lco_columns, String)), HiddenField).Value
                            lco_SaveEntryDate = ""
                            ' Each column's entry date is the week start plus the column index.
                            ' For example, column 3 falls three days after the normalized start
                            ' date.
                            ldt_cdate = ldt_curdate.AddDays(lco_columns)
                            If lco_row > f_dtNew.Rows.Count - 1 Then
                                lco_PrvHours = ""
                                lco_pk = CType(gridTESimple.Rows(lco_row).FindControl("TEID" + CType(lco_columns, String)), TextBox).Text
                                lco_PkMemo = CType(gridTESimple.Rows(lco_row).FindControl("TEMemo" + CType(lco_columns, String)), TextBox).Text
                                lco_OldOtherTimeData = ""
                                lco_SaveEntryDate = ""

                            Else
                                lco_PrvHours = "" & f_dtNew.Rows(lco_row).Item("H" + CType(lco_columns, String))
                                ' Unlike the memo check, this pass takes the TEID from the grid's
                                ' own textbox rather than from f_dtNew. This applies to both new
                                ' and existing rows.
                                lco_pk = CType(gridTESimple.Rows(lco_row).FindControl("TEID" + CType(lco_columns, String)), TextBox).Text
                                lco_PkMemo = "" & f_dtNew.Rows(lco_row).Item("TEMemo" + CType(lco_columns, String))
                                lco_Memo = CType(gridTESimple.Rows(lco_row).FindControl("TEMemo" + CType(lco_columns, String)), TextBox).Text
                                ' An existing row with hours in a cell that has no TEID is forced
                                ' through the change check below, even if nothing else differs.
                                If lco_Hours <> "" And lco_pk = "" Then
                                    AllowSaveMemo = True
                                End If
                                ' Rebuilds the stored option data in the same pipe-separated order
                                ' as the hidden field: bill, OT, extra work, bill status, hours.
                                ' Any difference from the posted value counts as a change.
                                lco_OldOtherTimeData = f_dtNew.Rows(lco_row).Item("TEBill" + CType(lco_columns, String)) & "|" & f_dtNew.Rows(lco_row).Item("TEOT" + CType(lco_columns, String)) & "|" & f_dtNew.Rows(lco_row).Item("TEXtraWork" + CType(lco_columns, String)) & "|" & f_dtNew.Rows(lco_row).Item("TEBillStatus" + CType(lco_columns, String)) & "|" & f_dtNew.Rows(lco_row).Item("TEHours" + CType(lco_columns, String)) & ""

                            End If

                            Try
                                ' Blank option fields become "0" so the CInt conversions in the
                                ' insert call do not fail. The Catch only guards against index
                                ' errors, and the length check above already rules those out.
                                If SplitMoreOptionsData(0) = "" Then
                                    SplitMoreOptionsData(0) = 0
                                End If

                                If SplitMoreOptionsData(1) = "" Then
                                    SplitMoreOptionsData(1) = 0
                                End If

                                If SplitMoreOptionsData(2) = "" Then
                                    SplitMoreOptionsData(2) = 0
                                End If

                                If SplitMoreOptionsData(3) = "" Then
                                    SplitMoreOptionsData(3) = 0
                                End If
                            Catch ex As Exception

                            End Try

                            Dim lb_AllowSaveMemo As Boolean
                            ' The memo is passed to updateTimeEntry as changed only when it
                            ' differs from the stored memo and the session allows memo edits.
                            If lco_Memo <> lco_PkMemo Then
                                If Session("giTEAllowMemo") Then
                                    lb_AllowSaveMemo = True
                                Else
                                    lb_AllowSaveMemo = False
                                End If
                            Else
                                lb_AllowSaveMemo = False
                            End If

                            ' A cell whose date falls outside the allowed range is skipped in
                            ' every pass. A message goes to the browser's status bar. A second
                            ' script registered with the same type and key is ignored by
                            ' ClientScript, so only one such script is emitted per request.
                            If ff_AdjustDateBeyondSystemSettings(ldt_cdate) = False Then
                                lco_ExpWarning = "Some of your time entry(s) cannot be saved because " + Chr(92) + "n"
                                lco_ExpWarning = lco_ExpWarning + "your security settings restrict you from saving an time entry(s) " + Chr(92) + "n"
                                lco_ExpWarning = lco_ExpWarning & "whose entry date falls before and after the specified date range as set in Global Settings."
                                Page.ClientScript.RegisterClientScriptBlock(GetType(TimeExpense_SimpleTE), "Alert Message", "<script language=Javascript> window.status='" & lco_ExpWarning & "' </script>")
                            Else
                                If lco_proj <> "" And lco_act <> "" And lco_actdesc <> "" Then

                                    ' A cell is written only if something differs from f_dtNew.
                                    ' Unchanged cells are left alone in all three passes.
                                    If AllowSaveMemo = True Or lco_Hours <> lco_PrvHours Or lco_proj <> lco_PrvMemo Or lco_act <> lco_prevrow Or lco_actdesc <> lco_PrvActDesc Or lco_Memo <> lco_PkMemo Or lco_OldOtherTimeData <> ls_OtherTimeData Then
                                        If lco_algosave = 1 Then
                                            'for those records that were modified to blank previously
                                            Try
                                                ' Cleared hours on a cell with a TE ID are deleted
                                                ' in pass 1, and the cell is not considered further
                                                ' in this pass. A delete error shows a message and
                                                ' marks the save as failed.
                                                If lco_Hours = "" And lco_pk <> "" Then
                                                    ' In pass 1, a cell with a TEID whose hours were
                                                    ' cleared is deleted and not considered further. In
                                                    ' passes 2 and 3, such a cell matches neither the
                                                    ' insert nor the update branch, so it is deleted
                                                    ' only once.
                                                    fp_Delete(lco_pk)
                                                    Continue For
                                                End If

                                            Catch ex As Exception
                                                ls_UpdateCriteria = "failed"
                                                Alert.Show("Some of your cleared time entries could not be deleted.", "DeleteAlert")
                                            End Try
                                        End If

                                        ' Inserts run only in pass 3. In earlier passes they are
                                        ' just counted. Permission is checked for each cell, so a
                                        ' denied user sees the alert once for every new cell. The
                                        ' denial does not set ls_UpdateCriteria to failed.
                                        If lco_Hours <> "" And lco_pk = "" Then 'Insert
                                            If lco_algosave = 3 Then
                                                lco_insert = lco_insert - 1
                                                If Session("giTEAllowAddNew") = True Then
                                                    Try
                                                        If saveTimeEntry(ldt_cdate, lco_Hours, lco_act, txtEmpProj.Text, lco_proj, lco_actdesc, lco_ExpWarning, lco_Memo, CInt(SplitMoreOptionsData(0)), CInt(SplitMoreOptionsData(1)), CInt(SplitMoreOptionsData(2)), SplitMoreOptionsData(4), False) Then

                                                        Else
                                                            ' A False return counts as a failure only if
                                                            ' lco_ExpWarning is non-empty after the call. A
                                                            ' False return with an empty warning is silent.
                                                            If lco_ExpWarning <> "" Then
                                                                ls_UpdateCriteria = "failed"
                                                                Alert.Show(lco_ExpWarning, "InsertAlert")
                                                            End If
                                                        End If
                                                    Catch ex As Exception
                                                        ls_UpdateCriteria = "failed"
                                                        Alert.Show("Some of your time entries could not be saved.", "InsertAlert")
                                                    End Try

                                                Else
                                                    Alert.Show("Your security settings do not allow to add new time entries.", "InsertAlert")
                                                End If
                                                Continue For

                                            Else
                                                ' This count only needs to be above zero for pass 3
                                                ' to run. It is incremented in both pass 1 and pass
                                                ' 2.
                                                lco_insert = lco_insert + 1

                                            End If

                                        End If
                                        ' Updates run only in pass 2, for cells with hours and a
                                        ' TEID. In passes 1 and 3 they only increment lco_update.
                                        If lco_Hours <> "" And lco_pk <> "" Then 'Update
                                            If lco_algosave = 2 Then 'update
                                                lco_update = lco_update - 1

                                                If Session("giTEAllowUpdate") = True Then
                                                    Try
                                                        If (updateTimeEntry(ldt_cdate, lco_Hours, lco_act, txtEmpProj.Text, lco_proj, lco_actdesc, lco_pk, lco_ExpWarning, lb_AllowSaveMemo, lco_Memo, SplitMoreOptionsData(0), SplitMoreOptionsData(1), SplitMoreOptionsData(2), SplitMoreOptionsData(4))) Then
                                                        Else
                                                            If lco_ExpWarning <> "" Then
                                                                ls_UpdateCriteria = "failed"
                                                                Alert.Show(lco_ExpWarning, "UpdateAlert")
                                                            End If
                                                        End If
                                                    Catch ex As Exception
                                                        ls_UpdateCriteria = "failed"
                                                        Alert.Show("Some of your time entries could not be updated.", "UpdateAlert")
                                                    End Try

                                                Else
                                                    Alert.Show("Your security settings do not allow to update existing time entries.", "UpdateAlert")
                                                End If ' cond for update allowed
                                            Else
                                                lco_update = lco_update + 1 'Increment the update count
                                            End If

                                        End If
                                    End If 'comp stmt to check if anything is modified.
                                End If
                            End If
                        End If
                    Next
                Next ' For row

            Next 'algo 

            ' A new key is stored in both Session and ViewState after every save that gets this
            ' far. Only a post from this newly rendered page can save next time.
            Session("SessionEditKey") = Guid.NewGuid().ToString()
            ViewState.Add("SessionEditKey", Session("SessionEditKey"))
            ' The event log entry is written unless a delete, insert or update set
            ' ls_UpdateCriteria to failed. Permission denials and out-of-range dates do not set
            ' it.
            If ls_UpdateCriteria = "success" Then mdlGProc.WriteToEventLogFile(Session("gs_UserID").ToString(), "Time Entry", "New", txtEmpProj.Text.Trim)
        End If
        ' Reloads the grid from the dropdown date. This runs both after a save and after a post
        ' that the edit-key check blocked.
        fp_Refresh(False)

        txtBufferState.Value = "0"

    End Sub
    ''' <summary>
    ''' Returns False when the entry date is further in the past or future than the session limits
    ''' allow. The check applies only when the session flag giTEAdjustDateBeyondSystemSettings is
    ''' False. Otherwise every date passes. fp_Save passes a Date here, which is converted to a
    ''' String and back again by CDate.
    ''' </summary>
    Private Function ff_AdjustDateBeyondSystemSettings(ByVal pELEntrydate As String) As Boolean
        Dim ls_OutOfRangeDate As String = ""

        Dim lco_expdateDiff As Integer
        Dim lco_Warning As String
        Dim li_GreaterDays As Integer
        Dim li_OlderDays As Integer
        ' Positive values are days in the past, and negative values are days in the future. Today
        ' is 0.
        lco_expdateDiff = DateDiff(DateInterval.Day, CDate(pELEntrydate), CDate(Now.ToShortDateString()))

        If Session("giTEAdjustDateBeyondSystemSettings") = False Then
            li_OlderDays = Session("DATE_ENT_OLDER")
            li_GreaterDays = Session("DATE_ENT_GREATER")

            ' Example: with DATE_ENT_OLDER 30, an entry 31 days old gives 31 > 30, so the result
            ' is False. With DATE_ENT_GREATER 3, an entry 5 days ahead gives -5, and 5 > 3, so the
            ' result is False. Values equal to a limit are allowed.
            Select Case lco_expdateDiff
                Case 0
                    Return True
                Case Is > 0
                    If (lco_expdateDiff <= li_OlderDays) Then
                    Else
                        lco_Warning = "Your security settings restrict you from recording a expense entry " + Chr(92) + "n"
                        lco_Warning = lco_Warning & "that is more than " & li_OlderDays & " days old."
                        ls_OutOfRangeDate = lco_Warning
                        Return False

                    End If
                Case Is < 0
                    If (0 - lco_expdateDiff <= li_GreaterDays) Then

                    Else
                        lco_Warning = "Your security settings restrict you from recording a expense entry " + Chr(92) + "n"
                        lco_Warning = lco_Warning & "that is more than " & li_GreaterDays & " days in advance."
                        ls_OutOfRangeDate = lco_Warning
                        Return False

                    End If
            End Select
        End If
        Return True
    End Function

    ''' <summary>
    ''' The next-week button only moves the date. It does not call fp_Save, so unsaved grid edits
    ''' are replaced by the refreshed data.
    ''' </summary>
    Protected Sub cmdNext_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdNext.Click
        fp_NextWeek()
    End Sub
    Private Sub fp_NextWeek()


        Dim lc_Date As String
        Dim lcdt_NewDate As DateTime

        lc_Date = mdlGProc.gf_ConvertDateToString(ddDay.SelectedValue, ddMonth.SelectedValue, ddYear.SelectedValue)
        ' Adds 7 days to the selected date, so the day keeps its place in the week. Month and year
        ' rollovers come from the date arithmetic.
        lcdt_NewDate = DateAdd(DateInterval.Day, 7, DateValue(lc_Date))
        ' A move past the last listed year adds that year to the dropdown, so selecting it below
        ' does not fail for a missing value.
        If ddYear.Items.FindByValue(CStr(Year(lcdt_NewDate))) Is Nothing Then
            ddYear.Items.Add((lcdt_NewDate.Year))
        End If
        ddDay.SelectedValue = CStr(Day(lcdt_NewDate))
        ddMonth.SelectedValue = CStr(Month(lcdt_NewDate))
        ddYear.SelectedValue = CStr(Year(lcdt_NewDate))
        ' Loads the grid for the new date. The refresh is not a save.
        fp_Refresh(False)
    End Sub

#Region "Designer variables"

#End Region

End Class
