' Saves the weekly expense grid and moves the page forward by one week. fp_Save first turns away a
' repeated click within three seconds and a stale page whose edit key no longer matches the
' session. It then checks every changed day cell for a required memo before writing anything.
' Writes run in three passes over the same grid (deletes, then updates, then inserts), each cell
' being compared with the loaded table dtNew to decide whether it changed. A fully successful save
' ends in fp_Refresh, and fp_NextWeek shifts the date dropdowns by seven days and refreshes.
Option Strict Off
Imports System.Data.SqlClient
Imports System.Web.UI
Imports System
Imports System.Data.OleDb
Imports System.Web.UI.WebControls

Partial Public Class TimeExpense_SimpleEL
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Saves every changed cell of the grid for the week containing the selected date. Grid rows
    ''' are matched to dtNew by index, and rows past dtNew's end count as new lines with no stored
    ''' values. It ends by resetting txtBufferState to "0" unless it returns early on a double
    ''' click, a missing employee or a missing memo.
    ''' </summary>
    Private Sub fp_Save()
        Dim li_DeleteCount As Integer
        Dim li_UpdateCount As Integer
        Dim li_InsertCount As Integer
        ' Never assigned, so it holds the default Color value (Color.Empty); assigning it to a box
        ' clears any background set on an earlier post, such as the yellow cost highlight.
        Dim lclr_Reset As System.Drawing.Color
        Dim ls_Amount, ls_Hours As String
        Dim blnMemoRequired, ls_CheckCost As Boolean
        Dim ls_ELDate As Date
        Dim li_weekStart As Short
        Dim ls_ELDescription, ls_ModHours, ls_EmpLabel, ls_ExpID, ls_ModeTemp, ls_SaveStatus As String
        Dim ls_ELDescriptionTemp, ls_ExpIDTemp, ls_ProjectIDTemp, ls_ProjectID As String
        Dim ls_ELDate2 As DateTime
        Dim fAll As TimeSpan
        Dim li_Ctr, li_DayCtr, li_BufferCtr, li_Row, li_Day As Integer
        Dim ls_HoursValue, ls_OldHours, ls_AmountValue, ls_OldAmount, ls_OldMemoValue, ls_MemoValue As String
        Dim ls_ELID, ls_Message, ls_MoreOptions, ls_UnitValue, ls_OldUnitValue, ls_RoundedOld As String
        Dim lb_Updated, lb_MoreOptionsChanged, lb_MemoChanged As Boolean
        Dim ldt_EntryDate As DateTime
        Dim ls_ExpCost, ls_NewAmountOut, ls_NewELID, ls_CostMessage As String

        'to detect double click from user
        Try
            ' Keeps the time of each accepted save as a string in session. A second call within 3
            ' seconds returns without saving and clears the stamp, so a third quick call is
            ' accepted again. Any parse error is swallowed and the save goes on.
            If Session("SELLastSaveDateTime") Is Nothing Then
                Session("SELLastSaveDateTime") = DateTime.Now.ToString
            Else
                fAll = DateTime.Now().Subtract(DateTime.Parse(Session("SELLastSaveDateTime").ToString))
                If fAll.TotalSeconds < 3 Then
                    Session("SELLastSaveDateTime") = Nothing
                    Exit Sub
                Else
                    Session("SELLastSaveDateTime") = DateTime.Now.ToString
                End If
            End If
        Catch ex As Exception
        End Try

        ls_SaveStatus = "success"

        ' The save body is skipped when the view-state key differs from a non-empty session key,
        ' as happens when an older copy of the page posts back after a newer save issued a fresh
        ' key. ls_SaveStatus is still "success" then, so the refresh below still runs.
        If Session("SessionEditKey") <> Me.ViewState.Item("SessionEditKey") And Session("SessionEditKey") <> "" Then
        Else
            ls_CheckCost = False

            ls_EmpLabel = "Employee"
            If Not Session("gs_Employee_CusLabels_0") Is Nothing Then
                ls_EmpLabel = CStr(Session("gs_Employee_CusLabels_0"))
            End If

            ' With no employee or vendor chosen the method alerts and stops before any check or
            ' write, leaving txtBufferState as it was.
            If txtEmpProj.Text.Trim = "" Then
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(TimeExpense_SimpleEL), "Alert Message", "<script language=Javascript>alert('Please select " & ls_EmpLabel & " or Vendor ID from the list.');</script>")
                Exit Sub
            End If

            ls_ProjectID = ""
            ls_ProjectIDTemp = ""
            ls_ExpID = ""
            ls_ExpIDTemp = ""
            ls_ELDescription = ""
            ls_ELDescriptionTemp = ""
            ' Built from the three date dropdowns and then moved back to the first day of its
            ' week.
            ls_ELDate = CDate(gf_ConvertDateToString(ddDay.SelectedValue, ddMonth.SelectedValue, ddYear.SelectedValue))
            ls_ModHours = "0"

            blnMemoRequired = False

            'get selected mode option of user
            ls_ModeTemp = ""
            If optUnits.Checked Then
                ls_ModeTemp = "H"
            ElseIf optAmount.Checked Then
                ls_ModeTemp = "A"
            End If

            ' Weekday with Sunday first gives 1 to 7, compared with the session's first day on the
            ' same scale. The offset moves to that day, and if that lands after the chosen date, 7
            ' more days are taken off. Example: first day 2 (Monday), chosen Wednesday (4): offset
            ' -2 gives Monday. Chosen Sunday (1): offset +1 gives the next Monday, minus 7 gives
            ' the Monday before.
            If Weekday(ls_ELDate, FirstDayOfWeek.Sunday) <> CInt(Session("FirstDayOfWeek")) Then
                li_weekStart = -1 * (Weekday(ls_ELDate, FirstDayOfWeek.Sunday) - CInt(Session("FirstDayOfWeek")))
                ls_ELDate2 = DateAdd(DateInterval.Day, li_weekStart, ls_ELDate)
                If li_weekStart > 0 Then ls_ELDate2 = DateAdd(DateInterval.Day, -7, ls_ELDate2)
                ls_ELDate = ls_ELDate2
            End If

            ' Clears the page-level GUID lists before this save starts.
            fs_InsertedGUIDArray = ""
            fs_deletedGUIDArray = ""
            fs_notdeletedGUIDArray = ""
            fs_updatedGUIDArray = ""
            fs_notupdatedGUIDArray = ""

            ls_Hours = ""
            ls_Amount = ""

            blnMemoRequired = False

            ' Check the entire grid if the memo is required
            ' and if the memo is missing. If yes, do not save.
            For li_Ctr = 0 To gridELSimple.Rows.Count - 1

                ls_ProjectIDTemp = CType(gridELSimple.Rows(li_Ctr).FindControl("txtProjectID"), TextBox).Text
                ls_ExpIDTemp = CType(gridELSimple.Rows(li_Ctr).FindControl("txtExpID"), TextBox).Text
                ls_ELDescriptionTemp = CType(gridELSimple.Rows(li_Ctr).FindControl("txtELDescription"), TextBox).Text

                ' Grid rows beyond dtNew are new lines, so their stored project, expense and
                ' description are blank and any filled value counts as a change.
                If li_Ctr > dtNew.Rows.Count - 1 Then
                    ls_ProjectID = ""
                    ls_ExpID = ""
                    ls_ELDescription = ""
                Else
                    ls_ProjectID = dtNew.Rows(li_Ctr).Item("ProjectID") & ""
                    ls_ExpID = dtNew.Rows(li_Ctr).Item("ExpID") & ""
                    ls_ELDescription = dtNew.Rows(li_Ctr).Item("ELDescription") & ""
                End If

                ' Only rows with project, expense and description all filled are checked for
                ' memos; other rows are ignored by this check.
                If ls_ProjectIDTemp <> "" And ls_ExpIDTemp <> "" And ls_ELDescriptionTemp <> "" Then

                    'Loop through to check required memo in week
                    For li_DayCtr = 0 To 6

                        Dim imoreoption As Boolean = False
                        Dim strcurrentValueInDb As String = ""
                        Dim ls_oldMemo As String = ""
                        Dim ls_Memo As String = ""
                        Dim ls_Unit As String = ""
                        Dim ls_oldUnit As String = ""
                        Dim lb_RowMemoRequired As Boolean
                        Dim ls_CustLabel As String

                        ' Check the memos
                        ls_Memo = CType(gridELSimple.Rows(li_Ctr).FindControl("ELMemo" & CStr(li_DayCtr)), TextBox).Text.Trim
                        ' Hours and amount are both read whatever the mode, since a memo is needed
                        ' if either holds a value.
                        ls_Hours = CType(gridELSimple.Rows(li_Ctr).FindControl("H" & CStr(li_DayCtr)), TextBox).Text
                        ls_Amount = CType(gridELSimple.Rows(li_Ctr).FindControl("A" & CStr(li_DayCtr)), TextBox).Text

                        ' get the current unit/amount from the Unit/Amount textbox based on the selection of Unit/Amount radio button
                        ls_Unit = CType(gridELSimple.Rows(li_Ctr).FindControl(ls_ModeTemp & CStr(li_DayCtr)), TextBox).Text

                        'reset amount and hour row background for each row (memo)
                        CType(gridELSimple.Rows(li_Ctr).FindControl("A" & CStr(li_DayCtr)), TextBox).BackColor = lclr_Reset
                        CType(gridELSimple.Rows(li_Ctr).FindControl("H" & CStr(li_DayCtr)), TextBox).BackColor = lclr_Reset

                        lb_RowMemoRequired = False
                        ls_CustLabel = ""

                        If li_Ctr > dtNew.Rows.Count - 1 Then
                            ls_oldUnit = ""
                            strcurrentValueInDb = ""
                            ls_oldMemo = ""
                        Else
                            ' Stored value from the selected mode's column (H or A plus the day
                            ' index); it is compared unrounded here, while the write passes
                            ' compare it after rounding.
                            ls_oldUnit = dtNew.Rows(li_Ctr).Item(ls_ModeTemp & CStr(li_DayCtr)) & ""
                            strcurrentValueInDb = dtNew.Rows(li_Ctr).Item(("ELID") & CStr(li_DayCtr)) & ""
                            ls_oldMemo = dtNew.Rows(li_Ctr).Item(("ELMemo") & CStr(li_DayCtr)) & ""
                        End If

                        ' A memo is only demanded for a cell that has hours or an amount, has no
                        ' memo and differs from what was loaded, so unchanged stored cells without
                        ' a memo pass. fp_IsMemoRequired decides from the row, the day and the
                        ' more-options flag.
                        If ls_Memo = "" And (ls_Hours <> "" Or ls_Amount <> "") Then
                            'compare old text value in unit/amount with new text value
                            If ls_Unit <> ls_oldUnit Or ls_ProjectID <> ls_ProjectIDTemp Or ls_ExpID <> ls_ExpIDTemp Or ls_ELDescription <> ls_ELDescriptionTemp Or ls_Memo <> ls_oldMemo Then
                                ' if the memo is required for this line, 
                                ' notify user to enter memo.
                                If fp_IsMemoRequired(li_Ctr, li_DayCtr, imoreoption) = True Then
                                    blnMemoRequired = True
                                End If
                            End If
                        End If
                    Next li_DayCtr

                End If

            Next li_Ctr

            ' One missing memo anywhere cancels the whole save: the alert is shown and no delete,
            ' update or insert pass runs.
            If blnMemoRequired = True Then
                Alert.Show("The highlighted expense record(s) were not saved because they require memo.", "AlertMemo")
                blnMemoRequired = False
                Exit Sub
            End If

            ' Pass 1 deletes, pass 2 updates, pass 3 inserts.
            For li_BufferCtr = 1 To 3

                ' Do not run a pass if there is nothing for it.
                If li_BufferCtr = 2 And li_UpdateCount = 0 Then Continue For
                ' Both counters start at zero and are filled only while earlier passes walk the
                ' grid. Pass 1 counts pending updates and inserts, pass 2 counts inserts again,
                ' and pass 3 counts updates, while each pass decrements its own. They only tell
                ' whether anything is pending, so pass 2 or 3 is skipped while its count is zero.
                If li_BufferCtr = 3 And li_InsertCount = 0 Then Exit For

                For li_Row = 0 To gridELSimple.Rows.Count - 1

                    ls_ProjectIDTemp = CType(gridELSimple.Rows(li_Row).FindControl("txtProjectID"), TextBox).Text
                    ls_ExpIDTemp = CType(gridELSimple.Rows(li_Row).FindControl("txtExpID"), TextBox).Text
                    ls_ELDescriptionTemp = CType(gridELSimple.Rows(li_Row).FindControl("txtELDescription"), TextBox).Text

                    'If user do not key in expense description, get expense description
                    'from expense table and assigned to variable ls_ELDescriptionTemp
                    If ls_ProjectIDTemp <> "" And ls_ExpIDTemp <> "" And ls_ELDescriptionTemp = "" Then
                        ' An empty description box takes the expense code's own description, with
                        ' quotes doubled for the SQL literal. If that lookup gives nothing, the
                        ' row is skipped further down.
                        ls_ELDescriptionTemp = gf_ExecuteQueryScalar("SELECT ExpDescription FROM Expense WHERE ExpID = '" & Replace(ls_ExpIDTemp, "'", "''") & "';", CType(Session("cnGlobal"), OleDbConnection))
                    End If

                    If li_Row > dtNew.Rows.Count - 1 Then
                        ls_ProjectID = ""
                        ls_ExpID = ""
                        ls_ELDescription = ""
                    Else
                        ls_ProjectID = dtNew.Rows(li_Row).Item("ProjectID") & ""
                        ls_ExpID = dtNew.Rows(li_Row).Item("ExpID") & ""
                        ls_ELDescription = dtNew.Rows(li_Row).Item("ELDescription") & ""
                    End If

                    ' Day 0 is the week's first day, and each cell's entry date is that date plus
                    ' the day index.
                    For li_Day = 0 To 6
                        ls_HoursValue = ""
                        ls_OldHours = ""
                        ls_AmountValue = ""
                        ls_OldAmount = ""
                        ls_OldMemoValue = ""
                        ls_MemoValue = ""
                        lb_Updated = False
                        ls_ELID = ""
                        ls_Message = ""
                        ls_MoreOptions = ""
                        lb_MoreOptionsChanged = False
                        ls_UnitValue = ""
                        ls_OldUnitValue = ""
                        ls_Message = ""

                        ls_HoursValue = CType(gridELSimple.Rows(li_Row).FindControl("H" & CStr(li_Day)), TextBox).Text
                        ls_AmountValue = CType(gridELSimple.Rows(li_Row).FindControl("A" & CStr(li_Day)), TextBox).Text
                        ls_UnitValue = CType(gridELSimple.Rows(li_Row).FindControl(ls_ModeTemp & CStr(li_Day)), TextBox).Text
                        ldt_EntryDate = ls_ELDate.AddDays(li_Day)
                        ls_MemoValue = CType(gridELSimple.Rows(li_Row).FindControl("ELMemo" & CStr(li_Day)), TextBox).Text & ""
                        ls_MoreOptions = CType(gridELSimple.Rows(li_Row).FindControl("hdnELMoreOptions" & CStr(li_Day)), HiddenField).Value

                        If li_Row > dtNew.Rows.Count - 1 Then
                            ls_OldHours = ""
                            ls_OldAmount = ""
                            ' For rows beyond dtNew the old memo is read from the same textbox as
                            ' the new one, so a memo on a new row never counts as changed and
                            ' more-options changes are not tracked there.
                            ls_ELID = CType(gridELSimple.Rows(li_Row).FindControl("ELID" & CStr(li_Day)), TextBox).Text & ""
                            ls_OldMemoValue = CType(gridELSimple.Rows(li_Row).FindControl("ELMemo" & CStr(li_Day)), TextBox).Text
                            ls_OldUnitValue = ""
                        Else
                            ls_OldHours = dtNew.Rows(li_Row).Item("H" & CStr(li_Day)) & ""
                            ls_OldAmount = dtNew.Rows(li_Row).Item("A" & CStr(li_Day)) & ""
                            ' ELID comes from the grid cell, not dtNew, so a cell that already
                            ' received an ELID on this page is treated as stored.
                            ls_ELID = CType(gridELSimple.Rows(li_Row).FindControl("ELID" & CStr(li_Day)), TextBox).Text & ""
                            ls_OldUnitValue = dtNew.Rows(li_Row).Item(ls_ModeTemp & CStr(li_Day)) & ""
                            ls_OldMemoValue = dtNew.Rows(li_Row).Item("ELMemo" & CStr(li_Day)) & ""
                            If dtNew.Rows(li_Row).Item("ELMoreOptions" & CStr(li_Day)).ToString <> ls_MoreOptions Then
                                lb_MoreOptionsChanged = True
                            End If
                        End If

                        ' A memo change is passed to updateExpenseLog only when the session allows
                        ' memos, yet a differing memo still marks the cell as changed below.
                        If ls_MemoValue <> ls_OldMemoValue Then
                            If CBool(Session("giELAllowMemo")) Then
                                lb_MemoChanged = True
                            Else
                                lb_MemoChanged = False
                            End If
                        Else
                            lb_MemoChanged = False
                        End If

                        ' Cells whose entry date is outside the allowed range are skipped without
                        ' an alert. The message only goes to window.status, and since the script
                        ' key is shared, only the first block registered under it is kept.
                        If Not ff_AdjustDateBeyondSystemSettings(CStr(ldt_EntryDate)) Then
                            ls_Message = "Some of your expense record(s) cannot be saved because \n"
                            ls_Message &= "your security settings restrict you from saving an expense record(s) \n"
                            ls_Message &= "whose entry date falls before and after the specified date range as set in Global Settings."
                            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(TimeExpense_SimpleEL), "Alert Message", "<script language=Javascript> window.status='" & ls_Message & "' </script>")
                        ElseIf ls_ProjectIDTemp <> "" And ls_ExpIDTemp <> "" And ls_ELDescriptionTemp <> "" Then
                            ' The stored value is rounded to the session's decimals and held as
                            ' text, which Option Strict Off allows. With 2 decimals, a stored
                            ' 2.4567 becomes "2.46", so typing 2.46 counts as unchanged while
                            ' 2.460 counts as changed.
                            ls_RoundedOld = ls_OldUnitValue
                            If ls_RoundedOld <> "" Then
                                ls_RoundedOld = Math.Round(CDbl(ls_RoundedOld), Session("No_Decimals"))
                            End If

                            ' A cell goes on only if its value, row keys, memo or more options
                            ' differ from what was loaded.
                            If ls_UnitValue <> ls_RoundedOld Or ls_ProjectID <> ls_ProjectIDTemp Or ls_ExpID <> ls_ExpIDTemp Or ls_ELDescription <> ls_ELDescriptionTemp Or (ls_MemoValue <> ls_OldMemoValue Or lb_MoreOptionsChanged) Then

                                If li_BufferCtr = 1 Then
                                    Try
                                        ' Pass 1 deletes a stored entry whose value was cleared,
                                        ' then goes to the next day. If fp_Delete throws, the
                                        ' failure is reported, and the cell, having no value,
                                        ' matches no later branch.
                                        If ls_UnitValue = "" And ls_ELID <> "" Then
                                            fp_Delete(ls_ELID)
                                            Continue For
                                        End If
                                    Catch ex As Exception
                                        ls_SaveStatus = "failed"
                                        Alert.Show("Some expense entries could not be deleted.", "DeleteAlert")
                                    End Try
                                End If

                                ' A value with no ELID is an insert; only pass 3 performs it, and
                                ' earlier passes just count it.
                                If ls_UnitValue <> "" And ls_ELID = "" Then
                                    If li_BufferCtr = 3 Then
                                        li_InsertCount = li_InsertCount - 1
                                        ' A blank amount falls back to the expense code's cost, or
                                        ' 0 when it has none. In units mode a missing, zero or
                                        ' negative cost is checked with fp_CheckEfsCost, and a
                                        ' negative result turns the cell yellow and skips it.
                                        ' Because And does not short-circuit, fp_CheckEfsCost is
                                        ' called every time this units-mode check is reached.
                                        If ls_AmountValue = "" Then
                                            ls_ExpCost = gf_ExecuteQueryScalar("SELECT ExpCost FROM Expense WHERE ExpID='" & Replace(ls_ExpIDTemp, "'", "''") & "'", CType(Session("cnGlobal"), OleDbConnection))
                                            ls_AmountValue = IIf(ls_ExpCost.Trim = "", 0, ls_ExpCost)
                                            If optUnits.Checked And ls_ExpIDTemp <> "" Then
                                                If (ls_ExpCost = "" OrElse CDbl(ls_ExpCost) <= 0) And fp_CheckEfsCost(txtEmpProj.Text.Trim, ls_ProjectIDTemp, ls_ExpIDTemp) < 0 Then
                                                    ls_CheckCost = True
                                                    CType(gridELSimple.Rows(li_Row).FindControl("H" & CStr(li_Day)), TextBox).BackColor = System.Drawing.Color.Yellow
                                                    CType(gridELSimple.Rows(li_Row).FindControl("A" & CStr(li_Day)), TextBox).BackColor = System.Drawing.Color.Yellow
                                                    Continue For
                                                End If
                                            End If
                                        End If

                                        ' Inserts only when the session allows adding. On success
                                        ' the new ELID is written into the grid cell and the
                                        ' returned amount, rounded, into the amount box. If the
                                        ' save fails elsewhere and the grid is not refreshed, a
                                        ' later post sends these cells down the update path rather
                                        ' than inserting them twice.
                                        If Session("giELAllowAddNew") = True Then
                                            Try
                                                ls_NewELID = ""
                                                ls_NewAmountOut = ""
                                                ' saveExpenseLog reports success by its return
                                                ' value; on False, only a non-empty ls_Message marks
                                                ' the save failed.
                                                If saveExpenseLog(CStr(ldt_EntryDate), ls_HoursValue, ls_AmountValue, ls_ExpIDTemp, txtEmpProj.Text, ls_ProjectIDTemp, ls_ELDescriptionTemp, ls_Message, ls_MemoValue, ls_MoreOptions, ls_NewELID, ls_NewAmountOut) Then
                                                    If ls_NewELID <> "" Then
                                                        CType(gridELSimple.Rows(li_Row).FindControl("ELID" & CStr(li_Day)), TextBox).Text = ls_NewELID
                                                        If ls_NewAmountOut <> "" Then
                                                            CType(gridELSimple.Rows(li_Row).FindControl("A" & CStr(li_Day)), TextBox).Text = Math.Round(CDbl(ls_NewAmountOut), Session("No_Decimals"))
                                                        End If
                                                    End If
                                                ElseIf ls_Message <> "" Then
                                                    ls_SaveStatus = "failed"
                                                    Alert.Show(ls_Message, "InsertAlert")
                                                End If
                                            Catch ex As Exception
                                                ls_SaveStatus = "failed"
                                                Alert.Show("Some expense entries could not be saved.", "InsertAlert")
                                            End Try
                                        Else
                                            Alert.Show("Your security settings do not allow to add new expense entries.", "InsertAlert")
                                        End If
                                        ' Every insert candidate stops here in pass 3, whatever
                                        ' the outcome, so it never reaches the update check.
                                        Continue For
                                    End If
                                    li_InsertCount = li_InsertCount + 1
                                End If

                                ' A value with an ELID is an update, done only in pass 2.
                                If ls_UnitValue <> "" And ls_ELID <> "" Then
                                    If li_BufferCtr = 2 Then
                                        li_UpdateCount = li_UpdateCount - 1
                                        If Session("giELAllowUpdate") = True Then
                                            Try
                                                ' The amount passed on is a per-unit rate. In amount
                                                ' mode it is the typed amount over the hours, with
                                                ' hours defaulting to 1: 50 with blank hours gives
                                                ' 50, and 50 with 4 hours gives 12.5. In units mode
                                                ' it is the stored amount over the stored hours, for
                                                ' example 100 over 4 giving 25, sent with the new
                                                ' hours; with no stored amount the typed amount is
                                                ' sent as it is. A blank or zero divisor throws,
                                                ' which is reported and skips the cell.
                                                If optAmount.Checked Then
                                                    If ls_HoursValue = "" Then
                                                        ls_HoursValue = "1"
                                                    End If
                                                    If ls_OldAmount = "" Then
                                                        ls_OldAmount = ls_AmountValue
                                                    End If
                                                    If ls_OldHours = "" Then
                                                        ls_OldHours = ls_HoursValue
                                                    End If
                                                    ls_AmountValue = CDec(ls_AmountValue) / CDec(ls_HoursValue)
                                                ElseIf ls_OldAmount <> "" Then
                                                    ls_AmountValue = CDec(ls_OldAmount) / CDec(ls_OldHours)
                                                End If
                                            Catch ex As Exception
                                                ls_SaveStatus = "failed"
                                                Alert.Show("Some expense entries could not be updated because of invalid units or amounts.", "UpdateAlert")
                                                Continue For
                                            End Try

                                            Try
                                                ' A False return marks the save failed only when
                                                ' ls_Message explains why.
                                                If updateExpenseLog(CStr(ldt_EntryDate), ls_HoursValue, ls_AmountValue, ls_ExpIDTemp, txtEmpProj.Text, ls_ProjectIDTemp, ls_ELDescriptionTemp, ls_ELID, ls_Message, lb_MemoChanged, ls_MemoValue, ls_MoreOptions) Then
                                                ElseIf ls_Message <> "" Then
                                                    ls_SaveStatus = "failed"
                                                    Alert.Show(ls_Message, "UpdateAlert")
                                                End If
                                            Catch ex As Exception
                                                ls_SaveStatus = "failed"
                                                Alert.Show("Some expense entries could not be updated.", "UpdateAlert")
                                            End Try
                                        Else
                                            Alert.Show("Your security settings do not allow to update existing expense entries.", "UpdateAlert")
                                        End If
                                    Else
                                        li_UpdateCount = li_UpdateCount + 1
                                    End If
                                End If
                            End If
                        End If
                    Next li_Day
                Next li_Row
            Next li_BufferCtr

            ' Each completed save issues a fresh edit key into both session and view state. A page
            ' still holding the previous key is then turned away by the check at the top.
            Session("SessionEditKey") = Guid.NewGuid().ToString
            Me.ViewState.Add("SessionEditKey", Session("SessionEditKey"))

            ' Cost problems do not stop other cells from saving, but they mark the save failed, so
            ' no refresh runs and the yellow cells stay visible.
            If ls_CheckCost Then
                ls_SaveStatus = "failed"
                ls_CostMessage = ""
                ls_CostMessage = "The highlighted item(s) in yellow color have associated costs equal to zero in Expense Code. \n"
                ls_CostMessage &= "Please enter the appropriate costs by switching to amount mode."
                Alert.Show(ls_CostMessage, "alert")
                ls_CheckCost = False
            End If

            ' The event log entry is written only when no step failed.
            If ls_SaveStatus = "success" Then
                WriteToEventLogFile(Session("gs_UserID").ToString, "Expense Log", "New", txtEmpProj.Text.Trim)
            End If
        End If

        ' Also reached when the save body was skipped for a stale edit key, so fp_Refresh runs
        ' then too.
        If ls_SaveStatus = "success" Then
            fp_Refresh()
        End If

        txtBufferState.Value = "0"
    End Sub

    ''' <summary>
    ''' The next-week image button moves the date on without saving.
    ''' </summary>
    Protected Sub cmdNext_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdNext.Click
        fp_NextWeek()
    End Sub

    ''' <summary>
    ''' Adds 7 days to the date in the dropdowns and refreshes. The new year is added to its
    ''' dropdown first when missing, because setting SelectedValue to a value not in the list
    ''' throws. Example: 28 December moves to 4 January of the next year.
    ''' </summary>
    Private Sub fp_NextWeek()

        Dim ls_SelectedDate As String
        Dim ldt_CurrDate As DateTime

        ls_SelectedDate = gf_ConvertDateToString(ddDay.SelectedValue, ddMonth.SelectedValue, ddYear.SelectedValue)

        ldt_CurrDate = DateAdd(DateInterval.Day, 7, DateValue(ls_SelectedDate))

        If ddYear.Items.FindByValue(Year(ldt_CurrDate).ToString) Is Nothing Then
            ddYear.Items.Add(CStr(ldt_CurrDate.Year))
        End If

        ddDay.SelectedValue = Day(ldt_CurrDate)
        ddMonth.SelectedValue = Month(ldt_CurrDate)
        ddYear.SelectedValue = Year(ldt_CurrDate)

        fp_Refresh()

    End Sub
End Class
