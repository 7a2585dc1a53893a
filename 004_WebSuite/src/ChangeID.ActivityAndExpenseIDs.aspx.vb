' Renames or merges activity IDs, expense IDs and their group IDs across the database by running
' one SQL UPDATE per table that references them. Each UPDATE matches the trimmed old value from
' txtOldID and writes the trimmed value from txtNewID. Shared page state selects the mode:
' fb_IsGroup switches between item keys and group keys, and chkMerge switches between renaming the
' master row and merging, which leaves the master row alone, repoints references, then deletes the
' old master row. Every statement goes through gf_ExecuteQuery on the connection held in
' Session("cnGlobal"), and each method ends by calling fs_UpdateQueryTable with the key name and
' both IDs, then showing an alert built from a session label. A separate helper reloads the
' BUDGETESTIMATE table of f_dsCommon from Budget.
Imports System.Data
Imports System.Data.OleDb
Imports System.Web
Imports System.Web.UI.WebControls
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared

Partial Public Class ChangeID
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Applies a change of activity ID, or activity group ID when fb_IsGroup is set, to each table
    ''' this method updates. The statements run one at a time in a fixed order, and an exception
    ''' stops the rest, so tables already updated keep the new ID and nothing here reverts them.
    ''' </summary>
    Private Sub fp_UpdateActivityID()
        Dim iDotPos As Integer
        Dim sActivityCode As String
        Dim sActivitySub As String
        Dim sSQL As String = ""
        Dim iLen As Integer

        Try

            ' Item mode updates the Activity row and the rows that point at a single activity; the
            ' Else branch handles group keys instead.
            If fb_IsGroup = False Then

                ' Only a plain rename touches the Activity row itself; when merging, the row under
                ' the new ID is not modified and the old row is deleted further down.
                If chkMerge.Checked = False Then

                    Dim sUserInput As String = txtNewID.Text.Trim
                    iLen = sUserInput.Length
                    ' InStr is 1-based and returns 0 when there is no colon. With no colon,
                    ' neither block below runs and only ActivityID is changed; ActivityCode and
                    ' ActivitySub keep their old values.
                    iDotPos = InStr(1, sUserInput, ":")

                    ' Colon before the last character splits the input into code and sub. For
                    ' "ABC:01", iLen is 6 and iDotPos is 4, so Left takes 3 characters ("ABC") and
                    ' Right takes 2 ("01"). A leading colon, as in ":01", gives an empty code and
                    ' "01" as sub.
                    If iDotPos <> 0 And iDotPos <> iLen Then ' If the user has input is a string with colon!
                        sActivityCode = Left(sUserInput, iDotPos - 1) & ""
                        sActivitySub = Right(sUserInput, iLen - iDotPos) & ""
                        ' Each half is limited to 15 characters, and the check exits before any
                        ' statement has run, so rejected input leaves the database unchanged.
                        If sActivityCode.Length > 15 Then
                            Alert.Show("Text to the left of the colon cannot be more than 15 characters", "alert")
                            txtNewID.Focus()
                            Exit Sub

                        End If

                        If sActivitySub.Length > 15 Then
                            Alert.Show("Text to the right of the colon cannot be more than 15 characters", "alert")
                            txtNewID.Focus()
                            Exit Sub

                        End If
                        '   Dont touch the above codes!

                        sSQL = "UPDATE Activity "
                        ' Code and sub are written while the row still carries its old ActivityID,
                        ' which is why this runs before the ID rename below; done afterwards, the
                        ' WHERE clause would match no row.
                        sSQL = sSQL & "SET ActivityCode = '" & gf_CleanString(sActivityCode) & "', "
                        sSQL = sSQL & "ActivitySub = '" & gf_CleanString(sActivitySub) & "' "
                        sSQL = sSQL & "WHERE ActivityID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                        gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sSQL)
                    End If

                    ' Trailing colon, e.g. "ABC:" with iLen 4 and iDotPos 4: Right takes 0
                    ' characters, so only the code is kept and ActivitySub is set to Null rather
                    ' than an empty string. Only the left side needs a length check here.
                    If iDotPos <> 0 And iDotPos = iLen Then
                        sActivityCode = Left(sUserInput, iDotPos - 1)
                        sActivitySub = Right(sUserInput, iLen - iDotPos)
                        If Len(sActivityCode) > 15 Then
                            Alert.Show("Text to the left of the colon cannot be more than 15 letters", "alert")
                            txtNewID.Focus()
                            Exit Sub
                        End If

                        sSQL = "UPDATE Activity "
                        sSQL = sSQL & "SET ActivityCode = '" & gf_CleanString(sActivityCode) & "', "
                        sSQL = sSQL & "ActivitySub = Null "
                        sSQL = sSQL & "WHERE ActivityID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                        gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sSQL)
                    End If


                    ' Renames the master row itself whether or not the input had a colon, and only
                    ' after the code and sub columns were written under the old ID.
                    sSQL = "UPDATE Activity "
                    sSQL = sSQL & "SET ActivityID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
                    sSQL = sSQL & "WHERE ActivityID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                    gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sSQL)
                    ' sBQTableName is shared page state; it is set here and again on the merge
                    ' path, but not on the group path.
                    sBQTableName = "Activity"

                End If
                ' From here to the end of the item branch, every statement runs in both rename and
                ' merge mode, moving each reference from the old activity ID to the new one.
                sSQL = "UPDATE ActivityGroupDetail "
                sSQL = sSQL & "SET ActivityID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
                sSQL = sSQL & "WHERE ActivityID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sSQL)

                sSQL = "UPDATE BudgetActivity "
                sSQL = sSQL & "SET ActivityID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
                sSQL = sSQL & "WHERE ActivityID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sSQL)

                sSQL = "UPDATE FeeScheduleDetail "
                sSQL = sSQL & "SET ActivityID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
                sSQL = sSQL & "WHERE ActivityID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sSQL)

                sSQL = "UPDATE TimeEntry "
                sSQL = sSQL & "SET ActivityID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
                sSQL = sSQL & "WHERE ActivityID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sSQL)

                ' ControlID in ProjectControl and EmployeeControl holds IDs of more than one kind;
                ' ControlType 2 limits this to activity entries, while the expense method uses 3.
                sSQL = "UPDATE ProjectControl "
                sSQL = sSQL & "SET ControlID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
                sSQL = sSQL & "WHERE (ControlID = '" & gf_CleanString(Trim(txtOldID.Text)) & "') AND (ControlType = 2);"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sSQL)

                ' After repointing, a project can hold two ControlType 2 rows with the same
                ' ControlID, e.g. when it already listed the merge target. For each (ProjectID,
                ' ControlID) group with more than one row, this deletes the single row with the
                ' highest ProjectControlID. It is not limited to the changed ID, and a group of
                ' three rows would still keep two.
                sSQL = "DELETE FROM ProjectControl WHERE ProjectControlID IN (SELECT "
                ' Under the SQL provider the key is cast to VARCHAR(100) before MAX, so the
                ' highest key is picked by text comparison; other providers take MAX of the column
                ' as stored.
                If Session("gs_DataProvider").Trim.ToUpper = "SQL" Then
                    sSQL = sSQL & " MAX(CAST(ProjectControlID AS VARCHAR(100))) "

                Else
                    sSQL = sSQL & " MAX(ProjectControlID) "

                End If
                sSQL = sSQL & " FROM ProjectControl WHERE ControlType = 2 AND ControlID IS NOT NULL GROUP BY ProjectID, ControlID HAVING COUNT(ControlID) > 1);"

                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sSQL)

                ' Activity rows are those with IsExpense 0 or Null, while the expense method
                ' matches IsExpense -1, so an activity and an expense that share an ID are kept
                ' apart.
                sSQL = "UPDATE EmployeeProjectData "
                sSQL = sSQL & "SET ID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
                sSQL = sSQL & "WHERE (ID = '" & gf_CleanString(Trim(txtOldID.Text)) & "') AND (IsExpense = 0 or IsExpense IS NULL);"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sSQL)

                sSQL = "UPDATE EmployeeControl "
                sSQL = sSQL & "SET ControlID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
                sSQL = sSQL & "WHERE ControlID = '" & gf_CleanString(Trim(txtOldID.Text)) & "' "
                sSQL = sSQL & "AND (ControlType = 2);"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sSQL)

                ' Same duplicate cleanup as for ProjectControl, grouped by EmployeeID instead of
                ' ProjectID, again removing one highest-keyed row per duplicated pair.
                sSQL = "DELETE FROM EmployeeControl WHERE EmployeeControlID IN (SELECT "
                If Session("gs_DataProvider").Trim.ToUpper = "SQL" Then
                    sSQL = sSQL & " MAX(CAST(EmployeeControlID AS VARCHAR(100))) "

                Else
                    sSQL = sSQL & " MAX(EmployeeControlID) "

                End If
                sSQL = sSQL & " FROM EmployeeControl WHERE ControlType = 2 AND ControlID IS NOT NULL GROUP BY EmployeeID, ControlID HAVING COUNT(ControlID) > 1);"

                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sSQL)


                ' Purchase order and manual invoice lines can hold either kind of item; ItemType 1
                ' and ManInvItemType 1 select activities here, and the expense method uses 0.
                sSQL = "UPDATE PurchaseOrderDetail "
                sSQL = sSQL & "SET ItemID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
                sSQL = sSQL & "WHERE ItemID = '" & gf_CleanString(Trim(txtOldID.Text)) & "' "
                sSQL = sSQL & "AND (ItemType = 1);"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sSQL)


                sSQL = "UPDATE ManInvDetail "
                sSQL = sSQL & "SET ManInvItemID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
                sSQL = sSQL & "WHERE ManInvItemID = '" & gf_CleanString(Trim(txtOldID.Text)) & "' "
                sSQL = sSQL & "AND (ManInvItemType = 1);"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sSQL)


            Else

                ' Group mode renames the ActivityGroup key and then the budget, fee schedule,
                ' employee and default-group references to it.
                sSQL = "UPDATE ActivityGroup "
                sSQL = sSQL & "SET AGID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
                sSQL = sSQL & "WHERE AGID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sSQL)

                sSQL = "UPDATE BudgetActivity "
                sSQL = sSQL & "SET AGID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
                sSQL = sSQL & "WHERE AGID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sSQL)

                sSQL = "UPDATE FeeScheduleDetail "
                sSQL = sSQL & "SET AGID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
                sSQL = sSQL & "WHERE AGID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sSQL)

                sSQL = "UPDATE EmployeeProjectData "
                sSQL = sSQL & "SET ID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
                ' Only group rows are matched: IsItemGroup -1 together with IsExpense 0 marks
                ' activity groups.
                sSQL = sSQL & "WHERE IsExpense = 0 AND IsItemGroup = -1 AND ID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sSQL)

                ' Activities whose default group is the old group are repointed so they keep
                ' referring to the renamed group.
                sSQL = "UPDATE Activity "
                sSQL = sSQL & "SET DefaultGroupID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
                sSQL = sSQL & "WHERE DefaultGroupID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sSQL)

            End If


            ' Merge finishes by deleting the old Activity row after its references have moved to
            ' the new ID. This check does not look at fb_IsGroup, so a checked box in group mode
            ' also runs this delete against Activity by ActivityID.
            If chkMerge.Checked = True Then
                sSQL = "DELETE FROM Activity "
                sSQL = sSQL & "WHERE ActivityID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                sBQTableName = "Activity"

                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sSQL)
            End If


            If fb_IsGroup = False Then
                ' Runs after all table updates in both rename and merge mode; the key name passed
                ' is ActivityID for items and ActivityGroup for groups.
                fs_UpdateQueryTable("ActivityID", gf_CleanString(Trim(txtOldID.Text)), Trim(txtNewID.Text))
            Else
                fs_UpdateQueryTable("ActivityGroup", gf_CleanString(Trim(txtOldID.Text)), Trim(txtNewID.Text))
            End If

            If fb_IsGroup = False Then
                ' f_MsgTable takes the displayed entity name from the session's custom label, so
                ' the alert uses the site's own wording; group mode appends " Group".
                f_MsgTable = Session("Activity_CustomLabel")
            Else
                f_MsgTable = Session("Activity_CustomLabel") & " Group"

            End If
            Alert.Show(f_MsgTable & " ID has been changed successfully.", "alert")
        Catch ex As Exception
            ' Any failure, including a database error, goes to gp_ExceptionHandler and the success
            ' alert is not shown; statements that already ran stay in effect.
            gp_ExceptionHandler(ex)
        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Expense counterpart of fp_UpdateActivityID, with the same steps, order and input rules
    ''' applied to Expense, ExpenseGroup and the tables that reference them.
    ''' </summary>
    Private Sub fp_UpdateExpenseID()
        Dim iDotPos As Integer
        Dim sExpCode As String
        Dim sExpSub As String
        Dim sSQL As String = ""
        Dim iLen As Integer

        Try
            If fb_IsGroup = False Then

                If chkMerge.Checked = False Then

                    Dim sUserInput As String = txtNewID.Text.Trim
                    iLen = sUserInput.Length
                    iDotPos = InStr(1, sUserInput, ":")

                    ' Same split as for activities: "TRV:02" gives ExpCode "TRV" and ExpSub "02",
                    ' and either side longer than 15 characters aborts before any write.
                    If iDotPos <> 0 And iDotPos <> iLen Then ' If the user has input is a string with colon!
                        sExpCode = Left(sUserInput, iDotPos - 1) & ""
                        sExpSub = Right(sUserInput, iLen - iDotPos) & ""
                        If sExpCode.Length > 15 Then
                            Alert.Show("Text to the left of the colon cannot be more than 15 characters", "alert")
                            txtNewID.Focus()
                            Exit Sub

                        End If

                        If sExpSub.Length > 15 Then
                            Alert.Show("Text to the right of the colon cannot be more than 15 characters", "alert")
                            txtNewID.Focus()
                            Exit Sub

                        End If
                        '   Dont touch the above codes!

                        sSQL = "UPDATE Expense "
                        sSQL = sSQL & "SET ExpCode = '" & gf_CleanString(sExpCode) & "', "
                        sSQL = sSQL & "ExpSub = '" & gf_CleanString(sExpSub) & "' "
                        sSQL = sSQL & "WHERE ExpID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                        gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sSQL)
                    End If

                    ' A trailing colon leaves ExpSub Null, and only the code length is checked.
                    If iDotPos <> 0 And iDotPos = iLen Then
                        sExpCode = Left(sUserInput, iDotPos - 1)
                        sExpSub = Right(sUserInput, iLen - iDotPos)
                        If Len(sExpCode) > 15 Then
                            Alert.Show("Text to the left of the colon cannot be more than 15 letter", "alert")
                            txtNewID.Focus()
                            Exit Sub
                        End If

                        sSQL = "UPDATE Expense "
                        sSQL = sSQL & "SET ExpCode = '" & gf_CleanString(sExpCode) & "', "
                        sSQL = sSQL & "ExpSub = Null "
                        sSQL = sSQL & "WHERE ExpID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                        gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sSQL)
                    End If

                    ' ExpID is renamed only after ExpCode and ExpSub were written under the old
                    ' ID, because those updates match on the old key.
                    sSQL = "UPDATE Expense "
                    sSQL = sSQL & "SET ExpID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
                    sSQL = sSQL & "WHERE ExpID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                    gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sSQL)
                    sBQTableName = "Expense"

                End If
                ' The reference updates below run in both rename and merge mode.
                sSQL = "UPDATE ExpenseGroupDetail "
                sSQL = sSQL & "SET ExpID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
                sSQL = sSQL & "WHERE ExpID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sSQL)

                sSQL = "UPDATE BudgetExpense "
                sSQL = sSQL & "SET ExpID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
                sSQL = sSQL & "WHERE ExpID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sSQL)

                sSQL = "UPDATE FeeScheduleDetailExp "
                sSQL = sSQL & "SET ExpID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
                sSQL = sSQL & "WHERE ExpID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sSQL)

                sSQL = "UPDATE ExpenseLog "
                sSQL = sSQL & "SET ExpID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
                sSQL = sSQL & "WHERE ExpID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sSQL)

                ' ControlType 3 marks expense entries in ProjectControl and EmployeeControl.
                sSQL = "UPDATE ProjectControl "
                sSQL = sSQL & "SET ControlID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
                sSQL = sSQL & "WHERE (ControlID = '" & gf_CleanString(Trim(txtOldID.Text)) & "') AND (ControlType = 3);"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sSQL)

                ' Deletes the highest-keyed row of each duplicated (ProjectID, ControlID) pair
                ' among expense controls, one row per pair per run, across all expense IDs and not
                ' just the changed one.
                sSQL = "DELETE FROM ProjectControl WHERE ProjectControlID IN (SELECT "
                If Session("gs_DataProvider").Trim.ToUpper = "SQL" Then
                    sSQL = sSQL & " MAX(CAST(ProjectControlID AS VARCHAR(100))) "

                Else
                    sSQL = sSQL & " MAX(ProjectControlID) "

                End If
                sSQL = sSQL & " FROM ProjectControl WHERE ControlType = 3 AND ControlID IS NOT NULL GROUP BY ProjectID, ControlID HAVING COUNT(ControlID) > 1);"

                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sSQL)

                sSQL = "UPDATE EmployeeProjectData "
                sSQL = sSQL & "SET ID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
                ' Expense rows are those with IsExpense -1; unlike the activity filter, Null does
                ' not count here.
                sSQL = sSQL & "WHERE (ID = '" & gf_CleanString(Trim(txtOldID.Text)) & "') AND (IsExpense = -1);"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sSQL)

                sSQL = "UPDATE EmployeeControl "
                sSQL = sSQL & "SET ControlID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
                sSQL = sSQL & "WHERE ControlID = '" & gf_CleanString(Trim(txtOldID.Text)) & "' "
                sSQL = sSQL & "AND (ControlType = 3);"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sSQL)

                sSQL = "DELETE FROM EmployeeControl WHERE EmployeeControlID IN (SELECT "
                If Session("gs_DataProvider").Trim.ToUpper = "SQL" Then
                    sSQL = sSQL & " MAX(CAST(EmployeeControlID AS VARCHAR(100))) "

                Else
                    sSQL = sSQL & " MAX(EmployeeControlID) "

                End If
                sSQL = sSQL & " FROM EmployeeControl WHERE ControlType = 3 AND ControlID IS NOT NULL GROUP BY EmployeeID, ControlID HAVING COUNT(ControlID) > 1);"

                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sSQL)


                ' ItemType 0 and ManInvItemType 0 select expense lines.
                sSQL = "UPDATE PurchaseOrderDetail "
                sSQL = sSQL & "SET ItemID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
                sSQL = sSQL & "WHERE ItemID = '" & gf_CleanString(Trim(txtOldID.Text)) & "' "
                sSQL = sSQL & "AND (ItemType = 0);"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sSQL)


                sSQL = "UPDATE ManInvDetail "
                sSQL = sSQL & "SET ManInvItemID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
                sSQL = sSQL & "WHERE ManInvItemID = '" & gf_CleanString(Trim(txtOldID.Text)) & "' "
                sSQL = sSQL & "AND (ManInvItemType = 0);"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sSQL)

            Else

                ' Group mode renames the ExpenseGroup key and its references, including the
                ' membership rows in ExpenseGroupDetail.
                sSQL = "UPDATE ExpenseGroup "
                sSQL = sSQL & "SET XGID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
                sSQL = sSQL & "WHERE XGID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sSQL)

                sSQL = "UPDATE ExpenseGroupDetail "
                sSQL = sSQL & "SET XGID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
                sSQL = sSQL & "WHERE XGID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sSQL)

                sSQL = "UPDATE FeeScheduleDetailExp "
                sSQL = sSQL & "SET XGID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
                sSQL = sSQL & "WHERE XGID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sSQL)

                sSQL = "UPDATE BudgetExpense "
                sSQL = sSQL & "SET XGID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
                sSQL = sSQL & "WHERE XGID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sSQL)

                sSQL = "UPDATE EmployeeProjectData "
                sSQL = sSQL & "SET ID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
                ' IsExpense -1 together with IsItemGroup -1 marks expense group rows.
                sSQL = sSQL & "WHERE IsExpense = -1 AND IsItemGroup = -1 AND ID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sSQL)

                sSQL = "UPDATE Expense "
                sSQL = sSQL & "SET DefaultGroupID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
                sSQL = sSQL & "WHERE DefaultGroupID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sSQL)


            End If

            ' Deletes the old Expense row once references point at the new ID; as in the activity
            ' method, fb_IsGroup is not checked here.
            If chkMerge.Checked = True Then
                sSQL = "DELETE FROM Expense "
                sSQL = sSQL & "WHERE ExpID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                sBQTableName = "Expense"

                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), sSQL)
            End If


            If fb_IsGroup = False Then
                ' ExpID is the key name reported for single expenses and XGID for expense groups.
                fs_UpdateQueryTable("ExpID", Trim(txtOldID.Text), Trim(txtNewID.Text))
            Else
                fs_UpdateQueryTable("XGID", Trim(txtOldID.Text), Trim(txtNewID.Text))
            End If


            If fb_IsGroup = False Then
                ' EC_CustomLabel supplies the displayed name for expenses.
                f_MsgTable = Session("EC_CustomLabel")
            Else
                f_MsgTable = Session("EC_CustomLabel") & " Group"

            End If
            Alert.Show(f_MsgTable & " ID has been changed successfully.", "alert")
        Catch ex As Exception
            gp_ExceptionHandler(ex)
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Loads BudgetID and BudgetGroupDesc for every Budget row, sorted by BudgetID, into the
    ''' BUDGETESTIMATE table of the shared f_dsCommon dataset.
    ''' </summary>
    Private Sub lp_BudgetEstimateCommonData()
        Dim da As OleDbDataAdapter
        Try
            'Create the SQL String
            fs_SQL = "SELECT BudgetID, BudgetGroupDesc FROM Budget ORDER BY BudgetID;"

            'Create a Data Adapter object
            da = New OleDbDataAdapter(fs_SQL, CType(Session("cnGlobal"), OleDbConnection))

            'Clear dataset before using it
            If Not f_dsCommon.Tables("BUDGETESTIMATE") Is Nothing Then
                ' Clearing first stops a repeated call from appending the same rows again, since
                ' Fill adds to a table that already exists.
                f_dsCommon.Tables("BUDGETESTIMATE").Clear()
            End If

            ' Fill creates BUDGETESTIMATE if it is missing; FillSchema afterwards adds the
            ' source's column metadata, such as keys, to that table.
            da.Fill(f_dsCommon, "BUDGETESTIMATE")

            'Load Schema
            da.FillSchema(f_dsCommon, SchemaType.Mapped, "BUDGETESTIMATE")

            'Dispose data adapter object
            da.Dispose()
        Catch ex As Exception
            ' Errors go to gp_ExceptionHandler, and the Finally block releases the adapter in
            ' either case.
            gp_ExceptionHandler(ex)
        Finally
            If Not da Is Nothing Then
                da.Dispose()
            End If
        End Try

    End Sub
End Class
