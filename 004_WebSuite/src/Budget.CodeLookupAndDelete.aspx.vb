Imports System.Data
Imports System.Data.OleDb
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Partial Public Class Budget
    Inherits System.Web.UI.Page

    Private Sub fp_ActivityCode()
        'Retrieves activity code from database when entered by user

        Dim dActBillRate As Double '//Billrate of an Activity.
        Dim dActCostRate As Double '//Costrate of an Activity.
        Dim isBudgetServiceAdded As Boolean = False
        Dim empgrpin As Boolean = False
        Dim empin As Boolean = False
        Dim zeroRateForSFS As String
        Dim stSFSBillRate As String = Nothing
        Dim stSFSCostRate As String = Nothing

        Try
            'Session variable used to decide whether to add 0 rate in sfs or not
            zeroRateForSFS = gf_GetSettings(Session("cnGlobal"), "GENERAL_ALLOW_ZERO_RATES_IN_SFS", "0", False, "")

            ' With no activity code entered, nothing is looked up or changed.
            If txtact.Text.Trim() <> "" Then

                ' A single activity is entered, so any activity group selection is cleared.
                ddAGID.SelectedValue = ""

                If txtEmp.Text <> "" Then

                    ' Clearing the employee group means the group-only branch of the fee schedule
                    ' match can apply only when no employee was entered.
                    ddEmpGroupId.SelectedValue = ""                     '//make employee group id to select null //

                    Try
                        sSql = "Select * from Employee where EmployeeID = ?"
                        cmd = New OleDbCommand(sSql, Session("cnGlobal"))
                        cmd.Parameters.AddWithValue("@EmployeeID", txtEmp.Text.Trim())
                        dreader = cmd.ExecuteReader()

                        While dreader.Read()
                            ' Employee rates are the base. Nonzero activity rates may replace them
                            ' next, and a matching fee schedule row replaces both.
                            txtRate.Text = dreader("EmpBillRate") & ""
                            TxtCostRate.Text = dreader("EmpCostRate") & ""
                        End While

                        txtHrs.Text = 0

                        cmd.Dispose()
                        cmd = Nothing
                        ' The activity query below runs on the same connection, which can hold
                        ' only one open reader.
                        dreader.Close()
                        dreader = Nothing

                    Catch ex As Exception
                    Finally
                        If Not (cmd Is Nothing) Then
                            cmd.Dispose()
                            cmd = Nothing
                        End If

                        If Not (dreader Is Nothing) Then
                            dreader.Close()
                            dreader = Nothing
                        End If
                    End Try


                End If

                sSql = "Select * from Activity where ActivityID = ?"
                cmd = New OleDbCommand(sSql, Session("cnGlobal"))
                cmd.Parameters.AddWithValue("@ActivityID", txtact.Text.Trim())
                dreader = cmd.ExecuteReader

                While dreader.Read
                    txtDesc.Text = dreader("ActivityDescription") & ""
                    If chkGetRatesFromActivity.Checked Then
                        ' Activity minimum hours replace the 0 set after the employee lookup only
                        ' when rates come from the activity.
                        txtHrs.Text = dreader("AC_MinHours") & ""
                        dActBillRate = dreader("AC_BillRate") & ""
                        dActCostRate = dreader("AC_CostRate") & ""
                    End If
                    txtTax1.Text = dreader("Tax1_Rate") & ""
                    txtTax2.Text = dreader("Tax2_Rate") & ""
                    txtTax3.Text = dreader("Tax3_Rate") & ""

                    txtBudget_ItemMemo.Text = CRTF2Text(dreader("AC_Memo") & "")
                End While

                cmd.Dispose()
                cmd = Nothing

                ' Closed before the fee schedule lookup, which uses the same connection.
                dreader.Close()
                dreader = Nothing

                ' A zero activity rate leaves the employee rate in place.
                If Not IsDBNull(dActBillRate) AndAlso dActBillRate <> 0 Then
                    txtRate.Text = dActBillRate
                End If

                If Not IsDBNull(dActCostRate) AndAlso dActCostRate <> 0 Then
                    TxtCostRate.Text = dActCostRate
                End If

                If ddSFS.SelectedValue <> "" Then

                    ' Runs only when a service fee schedule is selected. Without one, the employee
                    ' and activity rates above stand.
                    sSql = "Select ActivityID,FSBillRate,EmployeeID,EGID,AGID,FSMinHours,FSCostRate from FeeScheduleDetail where FSID = '" & Replace(ddSFS.SelectedValue, "'", "''") & "'"
                    dt = gf_GetDataTable(Session("cnGlobal"), sSql, 1, 10, Session("MaximumRecords"), True)

                    Dim TblCount As Integer = dt.Rows.Count

                    Dim stActivityId As String = ""
                    Dim stSFSEmployeeId As String = ""
                    Dim stSFSAGID As String = ""
                    Dim stSFSEGID As String = ""
                    Dim stSFSMinClass As String = ""
                    Dim stRowBillRate As String = ""
                    Dim stRowCostRate As String = ""

                    If TblCount > 0 Then

                        Dim Index As Int16
                        For Index = 0 To TblCount - 1

                            ' Column positions follow the select list above: 0 ActivityID, 1
                            ' FSBillRate, 2 EmployeeID, 3 EGID, 4 AGID, 5 FSMinHours, 6
                            ' FSCostRate. Reordering that list shifts these reads.
                            stActivityId = dt.Rows(Index)(0).ToString().Trim()
                            stRowBillRate = dt.Rows(Index)(1).ToString()
                            stRowCostRate = dt.Rows(Index)(6).ToString()

                            stSFSEmployeeId = dt.Rows(Index)(2).ToString().Trim()
                            stSFSEGID = dt.Rows(Index)(3).ToString().Trim()
                            stSFSAGID = dt.Rows(Index)(4).ToString().Trim()
                            stSFSMinClass = dt.Rows(Index)(5).ToString()

                            If stSFSEmployeeId = "" Then
                                '//If employee is null
                                If gf_ExecuteQueryScalar("Select count(*) from EmployeeGroupDetail where EGID= '" & Replace(stSFSEGID, "'", "''") & "' and EmployeeID='" & Replace(txtEmp.Text.Trim(), "'", "''") & "'", Session("cnGlobal")) > 0 Then
                                    '//if employee id null and employee group is not null
                                    '//then if employee is in employyee group set true otherwise false
                                    empgrpin = True
                                Else
                                    empgrpin = False
                                End If
                            ElseIf (stSFSEmployeeId = txtEmp.Text.Trim()) Then
                                '//if employee id not null  and employee id is equal to apsEmployee
                                '//then set true
                                empin = True
                            Else
                                '//if employee not found, or employee group is not found, empgrpin and empin both false.
                                empin = False
                            End If

                            ' A row matches in two cases. The first is when the employee or their
                            ' group matches and the activity matches directly or through the row's
                            ' activity group. The second is when the row's employee group equals
                            ' the selected group and the activity matches directly. The loop has
                            ' no exit, so the last matching row sets the hours and rates.
                            If (IIf(stSFSEmployeeId = "", empgrpin, empin) And (stActivityId = txtact.Text.Trim() Or gf_ExecuteQueryScalar("Select count(*) from ActivityGroupDetail where AGID= '" & Replace(stSFSAGID, "'", "''") & "' and ActivityID='" & Replace(txtact.Text.Trim(), "'", "''") & "'", Session("cnGlobal")) > 0) Or ((stSFSEGID = ddEmpGroupId.SelectedValue And stSFSEGID <> "" And stActivityId = txtact.Text.Trim()))) Then

                                ' Stays true once any row matches, even if later rows do not.
                                isBudgetServiceAdded = True
                                '//in sfs budget emp rate is not added.
                                If stSFSMinClass = "" Then
                                    ' An empty minimum-hours value on the matching row is shown as
                                    ' 0 hours.
                                    txtHrs.Text = 0
                                Else
                                    txtHrs.Text = stSFSMinClass
                                End If

                                stSFSBillRate = stRowBillRate
                                stSFSCostRate = stRowCostRate

                            End If

                        Next
                    End If

                    '//if budget service is added in sfs then rates are determined according to sfs 
                    '//if sfs rate is greater than zero then it is added and if equal to zero then rates are not added.
                    If isBudgetServiceAdded Then
                        '//if budget base rate is empty then rate not added
                        '//if budget base rate is not equal to empty then:
                        '/////if budget base rate equal to zero and add zero rate value from dbsetting is true and sfs billrate is equal to zero
                        '/////if budget base rate is not equal to zero and sfs budget rate is not equal to zero
                        If stSFSBillRate <> "" Then
                            ' And binds tighter than Or, so this reads (rate is "0" And setting is
                            ' "-1") Or rate is not "0". A nonzero fee schedule rate always
                            ' replaces the current rate. A zero rate replaces it only when zero
                            ' rates are allowed. The test is on text, so only the exact text "0"
                            ' counts as zero.
                            If stSFSBillRate = "0" And zeroRateForSFS = "-1" Or Not stSFSBillRate = "0" Then
                                txtRate.Text = stSFSBillRate
                            End If
                        End If

                        If stSFSCostRate <> "" Then
                            If stSFSCostRate = "0" And zeroRateForSFS = "-1" Or Not stSFSCostRate = "0" Then
                                TxtCostRate.Text = stSFSCostRate
                            End If
                        End If

                    End If

                    '//If budget service is not added then employee rates are added if no check is set to get rates from activity.
                    If Not isBudgetServiceAdded Then
                        ' Without a matching fee schedule row, employee rates are restored. This
                        ' is skipped when rates come from the activity, so the activity values
                        ' stay.
                        If Not chkGetRatesFromActivity.Checked Then
                            sSql = "Select * from Employee where EmployeeID = ?"
                            cmd = New OleDbCommand(sSql, Session("cnGlobal"))
                            cmd.Parameters.AddWithValue("@EmployeeID", txtEmp.Text.Trim())
                            dreader = cmd.ExecuteReader()

                            While dreader.Read()
                                txtRate.Text = dreader("EmpBillRate") & ""
                                TxtCostRate.Text = dreader("EmpCostRate") & ""
                            End While

                            txtHrs.Text = 0
                        End If
                    End If

                End If

            End If

        Catch ex As Exception

        Finally

            If Not (dreader Is Nothing) Then
                dreader.Close()
                dreader = Nothing
            End If

            If Not (cmd Is Nothing) Then
                cmd.Dispose()
                cmd = Nothing
            End If

        End Try
    End Sub

    ''' <summary>
    ''' The rate is returned through pRate, which is left unchanged when no row is found.
    ''' pIsBillRate picks the bill rate over the cost rate.
    ''' </summary>
    Private Sub fp_GetCostRateBillRateFromActEmp(ByVal sProjectID As String, ByVal sEmployeeID As String, ByVal ActivityId As String, ByRef pRate As Double, ByVal pIsBillRate As Boolean)
        'To get default cost rate and bill rate from activity or employee rates
        Dim cmd As OleDbCommand
        Dim dreader As OleDbDataReader
        Dim sSql As String
        Dim bACSwitch As Object

        sSql = "select ACRateSwitch from project where ProjectID='" & Replace(sProjectID.Trim, "'", "''") & "'"
        bACSwitch = gf_ExecuteQueryScalar(sSql, Session("cnGlobal"))
        ' Only a non-empty switch value that converts to True selects activity rates. Anything
        ' else falls to employee rates.
        If bACSwitch <> "" And CType(bACSwitch, Boolean) Then
            'If rate switch on then activity rates
            sSql = "Select AC_CostRate, AC_BillRate from Activity where ActivityID=?"
            cmd = New OleDbCommand(sSql, Session("cnGlobal"))
            cmd.Parameters.AddWithValue("@ActivityID", ActivityId & "")
            dreader = cmd.ExecuteReader
            While dreader.Read
                If pIsBillRate Then
                    pRate = dreader("AC_BillRate")
                Else
                    pRate = dreader("AC_CostRate")
                End If
            End While
        Else
            'If rate switch off then employee rates
            sSql = "Select EmpCostRate, EmpBillRate from Employee where IsSub=-1 and EmployeeID=?"
            cmd = New OleDbCommand(sSql, Session("cnGlobal"))
            cmd.Parameters.AddWithValue("@EmployeeID", sEmployeeID.Trim)
            dreader = cmd.ExecuteReader
            While dreader.Read
                If pIsBillRate Then
                    pRate = dreader("EmpBillRate")
                Else
                    pRate = dreader("EmpCostRate")
                End If
            End While
        End If

    End Sub

    Private Sub fp_DeleteBudget()
        'Delete selected budget
        Dim budgId As String = ddBudgetId.SelectedValue

        ' The item text is saved before the budget list is refilled below, because refilling
        ' changes the selection. The linked-files count further down uses this saved text.
        ViewState("budgIdSelItem") = ddBudgetId.SelectedItem.Text.Trim

        Dim prjlinkedFilesCount As Integer

        Try

            sSql = "Delete from budget where BudgetID=?"
            cmd = New OleDbCommand(sSql, Session("cnGlobal"))
            cmd.Parameters.AddWithValue("@BudgetID", budgId)
            cmd.ExecuteNonQuery()
            'Refilling budget ID's and select updated budget
            fp_FillCombos()

            Try
                ' Logging sits in its own Try so a logging failure does not stop the deletes that
                ' follow.
                Call WriteToEventLogFile(Session("gs_UserID").ToString, _
                "Budget", "Delete", budgId & " ")


            Catch ex As Exception
            End Try

            '//Delete budget service
            sSql = "Delete from BudgetActivity where BudgetID=?"
            cmd = New OleDbCommand(sSql, Session("cnGlobal"))
            cmd.Parameters.AddWithValue("@BudgetID", budgId)
            cmd.ExecuteNonQuery()

            ' The page index and selection are reset before refilling, because a page index past
            ' the last page makes the DataGrid raise an error on binding.
            gridService.CurrentPageIndex = 0

            gridService.SelectedIndex = -1

            'filling service grid
            fp_FillServiceGrid()

            '//Delete budget expense
            sSql = "Delete from BudgetExpense where BudgetID=?"
            cmd = New OleDbCommand(sSql, Session("cnGlobal"))
            cmd.Parameters.AddWithValue("@BudgetID", budgId)
            cmd.ExecuteNonQuery()

            GridExpense.CurrentPageIndex = 0

            GridExpense.SelectedIndex = -1

            'filling expense grid
            fp_FillExpenseGrid()
            '***To avoid getting same budget while adding project,
            '***selecting the combo to be the first item in the list.
            fp_SelectBudgetDetails()

            ' Projects still pointing at the deleted budget are unlinked.
            gf_ExecuteQuery(Session("cnGlobal"), "Update Project set BudgetID=NULL WHERE BudgetID='" & Replace(budgId, "'", "''") & "'")
            gf_GetLinkFilesCount(13, ViewState("budgIdSelItem"), prjlinkedFilesCount)

            If prjlinkedFilesCount > 0 Then
                JS.Confirm("There are one or more files linked.\n" & _
                                        "The links to the file(s) will be removed. ", "hid_f")
            End If

        Catch ex As Exception

        Finally

            If Not (cmd Is Nothing) Then
                cmd.Dispose()
                cmd = Nothing
            End If

        End Try
    End Sub


    Private Sub fp_DeleteActivityExpense()
        'deleting selected item in service and expense grid
        Dim id As String

        Try

            ' Session("BudgetMode") tells which grid the selected row belongs to. Any other value
            ' means no row is selected for deletion.
            If Session("BudgetMode") = "Edit Expense" Then

                ''delete of budget Expense if there is any selected row
                If GridExpense.SelectedItem.Cells(0).Text <> "" Then

                    'storing selected id to be deleted
                    id = GridExpense.SelectedItem.Cells(0).Text

                    'forming the query

                    sSql = "Delete from BudgetExpense where BEID ='{" & Replace(id.ToString(), "'", "''") & "}'"

                    cmd = New OleDbCommand(sSql, Session("cnGlobal"))

                    '//deleting the row
                    cmd.ExecuteNonQuery()

                    Try
                        Call WriteToEventLogFile(Session("gs_UserID").ToString, _
                       "Budget", "Delete", ddBudgetId.SelectedValue.Trim & " " & txtExp.Text.Trim & " " & ddXGID.SelectedValue.Trim)

                    Catch ex As Exception
                    End Try

                    '//refill expense Grid
                    GridExpense.CurrentPageIndex = 0

                    GridExpense.SelectedIndex = -1

                    fp_FillExpenseGrid()
                    '//hide/show the combo boxes in case fee schedule permits edit 
                    HideShowCombos()
                End If

            ElseIf Session("BudgetMode") = "Edit Activity" Then
                ''//delete of budget activity if there is any selected row
                If gridService.SelectedItem.Cells(0).Text <> "" Then

                    'storing selected id to be deleted
                    id = gridService.SelectedItem.Cells(0).Text

                    'forming the query

                    sSql = "Delete from BudgetActivity where BAID  ='{" & Replace(id.ToString(), "'", "''") & "}'"

                    cmd = New OleDbCommand(sSql, Session("cnGlobal"))
                    '//deleting the row
                    cmd.ExecuteNonQuery()

                    Try
                        Call WriteToEventLogFile(Session("gs_UserID").ToString, _
                        "Budget", "Delete", ddBudgetId.SelectedValue.Trim & " " & txtact.Text.Trim & " " & ddAGID.SelectedValue.Trim)

                    Catch ex As Exception
                    End Try

                    gridService.CurrentPageIndex = 0

                    gridService.SelectedIndex = -1
                    '//refill service Grid
                    fp_FillServiceGrid()

                    '//hide/show the combo boxes in case fee schedule permits edit
                    HideShowCombos()
                End If
            Else
                ' Reached when the mode is neither expense edit nor activity edit.
                Page.ClientScript.RegisterClientScriptBlock(GetType(Budget), "Alert Message", "<script language=Javascript> alert('Please select a row to delete.'); </script>")
            End If
            ' The grand total without the deleted line: both grids' totals, as the budget shows on opening.
            fp_FillServiceGrid()
            fp_FillExpenseGrid()
            txtTotal.Text = FormatCurrency(totalLab + CDbl(txtMiscAmt.Text) + totalExp, Session("No_Decimals"))

        Catch ex As Exception

        Finally

            If Not (cmd Is Nothing) Then
                cmd.Dispose()
                cmd = Nothing
            End If
            id = Nothing
        End Try

    End Sub

    Private Sub fp_ExpenseCode()
        'retrieves expense specific data on entering a code by user

        Dim empgrpin As Boolean = False
        Dim empin As Boolean = False

        ''variables to calculate total amount for the expense item
        Dim dCostMarkupPercnt As Double
        Dim dTax1Percnt As Double
        Dim dTax2Percnt As Double
        Dim dTax3Percnt As Double
        Dim dExpenseTotalAmt As Double

        If txtExp.Text.Trim() <> "" Then

            ' A single expense is entered, so any expense group selection is cleared.
            ddXGID.SelectedValue = ""

            Try

                sSql = "Select * from Expense where ExpID = ?"
                cmd = New OleDbCommand(sSql, Session("cnGlobal"))
                cmd.Parameters.AddWithValue("@ExpID", txtExp.Text.Trim())
                dreader = cmd.ExecuteReader()

                While dreader.Read()

                    txtDesc.Text = dreader("ExpDescription") & ""
                    txtCost.Text = dreader("ExpCost") & ""
                    txtMU.Text = dreader("ExpMarkup") & ""
                    txtTax1.Text = dreader("Tax1_Rate") & ""
                    txtTax2.Text = dreader("Tax2_Rate") & ""
                    txtTax3.Text = dreader("Tax3_Rate") & ""
                    txtBudget_ItemMemo.Text = CRTF2Text(dreader("Exp_Memo") & "")

                End While

                dreader.Close()
                dreader = Nothing

                ''ExpenseMarkUp, Tax1, Tax2 and Tax3 as taken from table as percent for the expense item 
                ''and divided by 100 to hold it as a ratio to carry out further calculations.
                ''these are multiplied by total cost of the expense item to get total amount for that expense item 
                ''the total amount is displayed in grid when expense is added to the budget and all budget items together 
                ''form the total value for the budget which is converted into an estimate or another budget or a project


                If ddEFS.SelectedValue <> "" Then
                    ' Runs only when an expense fee schedule is selected. Without one, the Expense
                    ' table values stand.
                    sSql = "Select ExpID,ExpCost,Amount,EmployeeID,FSExpMarkup,EGID,XGID,Tax1_Rate,Tax2_Rate,Tax3_Rate from FeeScheduleDetailExp where FSExpID = '" & Replace(ddEFS.SelectedValue, "'", "''") & "' order by ExpID desc"

                    dt = gf_GetDataTable(Session("cnGlobal"), sSql, 1, 10, Session("MaximumRecords"), True)
                    Dim TblCount As Integer = dt.Rows.Count

                    Dim RecordID As String = ""
                    Dim EmpID As String = ""
                    Dim EGID As String = ""
                    Dim XGID As String = ""
                    Dim FsExpMarkUp As String = ""
                    Dim FsExpRat As String = ""
                    Dim FsExpAmount As String = ""
                    Dim FSExpTax1Rate As String = ""
                    Dim FSExpTax2Rate As String = ""
                    Dim FSExpTax3Rate As String = ""


                    If TblCount > 0 Then

                        Dim Index As Int16
                        For Index = 0 To TblCount - 1

                            ' Column positions follow the select list above: 0 ExpID, 1 ExpCost, 2
                            ' Amount, 3 EmployeeID, 4 FSExpMarkup, 5 EGID, 6 XGID, 7 to 9 the
                            ' three tax rates.
                            RecordID = dt.Rows(Index)(0).ToString.Trim()
                            FsExpRat = dt.Rows(Index)(1).ToString()
                            FsExpAmount = dt.Rows(Index)(2).ToString()
                            EmpID = dt.Rows(Index)(3).ToString().Trim()
                            FsExpMarkUp = dt.Rows(Index)(4).ToString
                            EGID = dt.Rows(Index)(5).ToString().Trim()
                            XGID = dt.Rows(Index)(6).ToString().Trim()
                            FSExpTax1Rate = dt.Rows(Index)(7).ToString
                            FSExpTax2Rate = dt.Rows(Index)(8).ToString
                            FSExpTax3Rate = dt.Rows(Index)(9).ToString

                            If EmpID = "" Then
                                '//If employee is null
                                If gf_ExecuteQueryScalar("Select count(*) from EmployeeGroupDetail where EGID= '" & Replace(EGID, "'", "''") & "' and EmployeeID='" & Replace(txtEmp.Text.Trim(), "'", "''") & "'", Session("cnGlobal")) > 0 Then
                                    '//if employee id null and employee group is not null
                                    '//then if employee is in employyee group set true otherwise false
                                    empgrpin = True
                                Else
                                    empgrpin = False
                                End If
                            ElseIf (EmpID = txtEmp.Text.Trim()) Then
                                '//if employee id not null  and employee id is equal to apsEmployee
                                '//then set true
                                empin = True
                            Else
                                '//if employee not found, or employee group is not found, empgrpin and empin both false.
                                empin = False
                            End If

                            ' Same matching rule as for services, but against expense groups. Rows
                            ' come in descending ExpID order and the loop has no exit, so the last
                            ' match in that order sets the values.
                            If (IIf(EmpID = "", empgrpin, empin) And (RecordID = txtExp.Text.Trim() Or gf_ExecuteQueryScalar("Select count(*) from ExpenseGroupDetail where XGID= '" & Replace(XGID, "'", "''") & "' and ExpID='" & Replace(txtExp.Text.Trim(), "'", "''") & "'", Session("cnGlobal")) > 0) Or ((EGID = ddEmpGroupId.SelectedValue And EGID <> "" And RecordID = txtExp.Text.Trim()))) Then

                                ' Fee schedule values replace the ones read from the Expense
                                ' table. An empty cost becomes 0 further down.
                                txtCost.Text = FsExpRat
                                txtMU.Text = FsExpMarkUp
                                txtTax1.Text = FSExpTax1Rate
                                txtTax2.Text = FSExpTax2Rate
                                txtTax3.Text = FSExpTax3Rate

                            End If

                        Next
                    End If

                End If

                ' A newly entered expense starts at one unit with nothing marked as done.
                txtUnit.Text = 1
                txtDone.Text = ""

                If txtCost.Text = "" Then
                    txtCost.Text = 0
                End If

                If txtMU.Text <> "" Then
                    ' Stored percentages are turned into ratios, e.g. 10 becomes 0.10. Text that
                    ' is not a number throws, and the Catch ends the method without a total.
                    dCostMarkupPercnt = CDbl(txtMU.Text) / 100
                Else

                    dCostMarkupPercnt = 0
                End If

                If txtTax1.Text <> "" Then
                    dTax1Percnt = CDbl(txtTax1.Text) / 100
                Else
                    dTax1Percnt = 0
                End If

                If txtTax2.Text <> "" Then
                    dTax2Percnt = CDbl(txtTax2.Text) / 100
                Else
                    dTax2Percnt = 0
                End If

                If txtTax3.Text <> "" Then
                    dTax3Percnt = CDbl(txtTax3.Text) / 100
                Else
                    dTax3Percnt = 0
                End If

                ' Markup is applied to the cost, then the three taxes are added together and
                ' applied once, not compounded. Example: 1 unit at cost 100 with markup 10, tax1 5
                ' and tax2 7 gives 100 × 1.10 × 1.12 = 123.2.
                dExpenseTotalAmt = Convert.ToDouble(txtUnit.Text) * Convert.ToDouble(txtCost.Text) * (1 + dCostMarkupPercnt) * (1 + dTax1Percnt + dTax2Percnt + dTax3Percnt)

            Catch ex As Exception

            Finally

                If Not (cmd Is Nothing) Then
                    cmd.Dispose()
                    cmd = Nothing
                End If

                If Not (dreader Is Nothing) Then
                    dreader.Close()
                    dreader = Nothing
                End If

            End Try

        End If
    End Sub

    Private Sub cmdDelete_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdDelete.Click
        '//function call to delete selected rows from expense and service grid
        fp_DeleteActivityExpense()

        '***For not allowing to delete
        '***the same row after clicking on it few times.

        ''//setting session to add as required when adding activity and expense is called
        Session("BudgetMode") = ""
        ' The mode was just cleared, so the add form matching the visible grid is opened again.
        If GridExpense.Visible = True Then
            fp_AddExpense()
        Else
            fp_AddActivity()
        End If

    End Sub

    '*****code for deleting service or activity 
    Private Sub lnkDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkDelete.Click

        '//function call to delete selected rows from expense and service grid
        fp_DeleteActivityExpense()

        ''//setting session to add as required when adding activity and expense is called
        Session("BudgetMode") = ""
        ' The mode was just cleared, so the add form matching the visible grid is opened again.
        If GridExpense.Visible = True Then
            fp_AddExpense()
        Else
            fp_AddActivity()
        End If

    End Sub


    Private Sub cmdDeleteBudget_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdDeleteBudget.Click
        ' SelectedIndex is -1 when the budget list is empty.
        If Me.ddBudgetId.SelectedIndex <> -1 Then
            'Calling budget delete and refill functions
            fp_DeleteBudget()
        End If

    End Sub

    Private Sub lnkDeleteBudget_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkDeleteBudget.Click
        ' SelectedIndex is -1 when the budget list is empty.
        If Me.ddBudgetId.SelectedIndex <> -1 Then
            'Calling budget delete and refill functions
            fp_DeleteBudget()
        End If
    End Sub


    Private Sub cmdEstimate_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdEstimate.Click

        If ddBudgetId.SelectedValue <> "" Then

            ' The id is URL-encoded for the query string. Opening under a fixed window name reuses
            ' one popup on repeated clicks.
            Page.ClientScript.RegisterClientScriptBlock(GetType(Budget), "Alert Message", "<script language=Javascript>var Nwnd= window.open('../Budget/ConvertBudgettoEstimate.aspx?Budgetid=" + Server.UrlEncode(ddBudgetId.SelectedValue) + "','CreateNewEstimateFromBudget','status=0,top=300,left=250,toolbar=0,height=230,scrollbars=0,resizable=0, width=400');Nwnd.focus(); </script>")
        Else

            Page.ClientScript.RegisterClientScriptBlock(GetType(Budget), "Alert Message", "<script language=Javascript>alert('No budget to convert'); </script>")
        End If
    End Sub

End Class
