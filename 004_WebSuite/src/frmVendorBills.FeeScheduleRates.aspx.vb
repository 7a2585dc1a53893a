' Works out rates for vendor bill detail lines, prints the current bill, and reacts to project,
' filter and popup events on the vendor bill page. When the project changes, txtProj_TextChanged
' refills the item list, sets the extra and billable boxes, and calls fp_HandleSFS_EFSRates. That
' method calls fp_getRatesfromSFS for services or fp_getRatesfromEFS for expenses, then recomputes
' the amount. Both lookups try the project's active fee schedule first and then fall back to
' Activity, Expense or Employee rows. The two security routines turn a pipe-delimited settings
' string into per-user permission flags kept in Session.
Imports System.Data.OleDb
Imports Microsoft.VisualBasic
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports CrystalDecisions.Web
Imports Jayrock.Json.Conversion
Imports Jayrock.Json



Partial Public Class frmVendorBills
    Inherits System.Web.UI.Page


#Region " Project Items Details Info "
    'To Get Rate in T&E transactions when flag “Rates from SFS...” flag set.
    'Return rates from SFS for the selected Project,Employee and Activity
    Private Function fp_getRatesfromSFS(ByVal sProjectID As String _
                                      , ByVal sEmployeeID As String _
                                      , ByVal ActivityId As String _
                                      , ByRef billRate As Double _
                                      , ByRef CostRate As Double _
                                      , Optional ByRef pClassification As String = "" _
                                      ) As Boolean
        ' Returns True only when a fee schedule detail row matches. The fallback path returns
        ' False even when it has filled billRate and CostRate. Any exception is swallowed and
        ' leaves the function's default result, False.
        Try
            Dim sSQL As String
            ' Yields the project's fee schedule ID only when that schedule is joined and not
            ' 'InActive'. An empty scalar skips straight to the fallback below.
            sSQL = " SELECT Project.FSID FROM Project INNER JOIN FeeSchedule "
            sSQL = sSQL & " ON (Project.FSID = FeeSchedule.FSID and FeeSchedule.status <> 'InActive' "
            ' Single quotes are doubled in every literal so that an ID containing an apostrophe
            ' stays inside its SQL string.
            sSQL = sSQL & " and Project.ProjectID='" & Replace(sProjectID, "'", "''") & "') "
            Dim objID As Object
            objID = gf_ExecuteQueryScalar(sSQL, Session("cnGlobal"))
            If objID <> "" Then
                ' A detail row matches when the activity is named directly or through its activity
                ' group, and the vendor is named directly or through its employee group. Ordering
                ' by PriorityNumber ascending makes the first row read the one with the lowest
                ' priority number.
                sSQL = " SELECT fsd.FSID, fsd.ActivityID, fsd.FSBillRate , fsd.FSCostRate, fsd.FSOTMulti, "
                sSQL = sSQL & "fsd.EmployeeID, fsd.FSDirectMulti, fsd.EGID, fsd.AGID, fsd.FSBRMarkup, fsd.FSMinHours, fsd.FSMemo,fsd.Classification,"
                sSQL = sSQL & "ActivityGroupDetail.ActivityID , EmployeeGroupDetail.EmployeeID, "
                sSQL = sSQL & "Employee.EmpBillRate, Employee.EmpCostRate*Employee.OverheadFactor AS EmpCostRate,  "
                sSQL = sSQL & "Employee.EmpOTBillRate, Employee_1.EmpBillRate, Employee_1.EmpOTCostRate*Employee_1.OverheadFactor AS EmpOTCostRate "
                sSQL = sSQL & " FROM Employee RIGHT JOIN (((FeeScheduleDetail AS fsd LEFT JOIN ActivityGroupDetail "
                sSQL = sSQL & "ON fsd.AGID = ActivityGroupDetail.AGID) LEFT JOIN EmployeeGroupDetail ON "
                sSQL = sSQL & "fsd.EGID = EmployeeGroupDetail.EGID) LEFT JOIN Employee AS Employee_1 ON "
                sSQL = sSQL & "fsd.EmployeeID = Employee_1.EmployeeID) ON "
                sSQL = sSQL & "Employee.EmployeeID = EmployeeGroupDetail.EmployeeID "
                sSQL = sSQL & " WHERE ((FSID = '" & Replace(objID.ToString, "'", "''") & "') "
                sSQL = sSQL & " AND ((fsd.ActivityID = '" & Replace(Trim(ActivityId), "'", "''") & "' OR "
                sSQL = sSQL & "ActivityGroupDetail.ActivityID = '" & Replace(Trim(ActivityId), "'", "''") & "') AND "
                sSQL = sSQL & "(fsd.EmployeeID = '" & Replace(Trim(sEmployeeID), "'", "''") & "' OR "
                sSQL = sSQL & "EmployeeGroupDetail.EmployeeID = '" & Replace(Trim(sEmployeeID), "'", "''") & "'))) ORDER BY PriorityNumber ASC;"
                Dim objCmdR As OleDbCommand
                Dim objRdr As OleDbDataReader
                objCmdR = New OleDbCommand(sSQL, Session("cnGlobal"))
                objRdr = objCmdR.ExecuteReader

                Dim allowzeroRates As String
                ' Defaults to "0" when unset. Only "0" makes a stored zero rate count as missing
                ' and go to the fallback. With "-1" or any other value a zero is kept, for example
                ' FSBillRate 0 with setting "1" falls through to Else and billRate becomes 0.
                allowzeroRates = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "GENERAL_ALLOW_ZERO_RATES_IN_SFS", "0", False, "")

                Try
                ' Only the first row is used: Return True leaves inside the loop, and the Finally
                ' still closes the reader.
                While objRdr.Read = True

                    ' Null is tested first so the zero comparisons below only ever see a real
                    ' value.
                    If IsDBNull(objRdr("FSBillRate")) Then
                        ' The helper writes billRate only if its own query returns a row;
                        ' otherwise billRate keeps whatever the caller passed in.
                        Call fp_GetCostRateBillRateFromActEmp(sProjectID, sEmployeeID, ActivityId, billRate, True)
                    ElseIf (objRdr("FSBillRate") = 0) And (allowzeroRates = "0") Then
                        Call fp_GetCostRateBillRateFromActEmp(sProjectID, sEmployeeID, ActivityId, billRate, True)
                    ElseIf (objRdr("FSBillRate") = 0) And (allowzeroRates = "-1") Then
                        billRate = CDbl(objRdr("FSBillRate"))
                    Else
                        billRate = CDbl(objRdr("FSBillRate"))
                    End If

                    ' Cost rate follows the same null, zero and setting rules as the bill rate,
                    ' using the cost column of the fallback source.
                    If IsDBNull(objRdr("FSCostRate")) Then
                        Call fp_GetCostRateBillRateFromActEmp(sProjectID, sEmployeeID, ActivityId, CostRate, False)
                    ElseIf (objRdr("FSCostRate") = 0) And (allowzeroRates = "0") Then
                        Call fp_GetCostRateBillRateFromActEmp(sProjectID, sEmployeeID, ActivityId, CostRate, False)
                    ElseIf (objRdr("FSCostRate") = 0) And (allowzeroRates = "-1") Then
                        CostRate = CDbl(objRdr("FSCostRate"))
                    Else
                        CostRate = CDbl(objRdr("FSCostRate"))
                    End If

                    ' Concatenating with "" turns a null Classification into an empty string.
                    pClassification = objRdr("Classification") & ""
                    Return True
                End While
                Finally
                    objRdr.Close()
                End Try
            End If
            'Replace starts
            '@ If No fsid associated with project then
            '@ Get billable info from employeeactivity screen's acrateswitch flag.
            '@ E.g:Acrateswitch flag for proj.`PE0035` is check then rates will get from activity screen.
            Dim strSql As String
            Dim objCmd As OleDbCommand
            Dim objDR As OleDbDataReader

            ' Reached when the project has no active schedule or no detail row matched. The
            ' project's ACRateSwitch chooses between Activity rates and the vendor's own rates.
            strSql = "select ACRateSwitch from project where ProjectID='" & Replace(sProjectID, "'", "''") & "'"
            objID = gf_ExecuteQueryScalar(strSql, Session("cnGlobal"))
            If (objID <> "") And (CBool(objID)) Then
                ' If several rows come back, the last one read wins because each iteration
                ' overwrites both rates.
                strSql = "Select AC_CostRate, AC_BillRate from Activity where ActivityID='" & Replace(ActivityId, "'", "''") & "'"
                objCmd = New OleDbCommand(strSql, Session("cnGlobal"))
                objDR = objCmd.ExecuteReader
                Try
                    While objDR.Read = True
                        billRate = CDbl(objDR("AC_BillRate"))
                        CostRate = CDbl(objDR("AC_CostRate"))
                    End While
                Finally
                    objDR.Close()
                End Try
            Else
                ' This branch looks up the Employee row flagged IsSub=-1 whose ID is the vendor
                ' text box, not the sEmployeeID argument.
                strSql = "Select EmpCostRate, EmpBillRate from Employee where IsSub=-1 and EmployeeID='" & Replace(txtVendorID.Text.Trim, "'", "''") & "'"

                objCmd = New OleDbCommand(strSql, Session("cnGlobal"))
                objDR = objCmd.ExecuteReader
                Try
                    While objDR.Read = True
                        billRate = CDbl(objDR("EmpBillRate"))
                        CostRate = CDbl(objDR("EmpCostRate"))
                    End While
                Finally
                    objDR.Close()
                End Try
            End If
            'Replace ends
            Return False
        Catch ex As Exception

        End Try
    End Function


    'Get CostRate/BillRate from Employee ,if Flag "Get Rates from Proj screen"
    'is true in Project Activities screen
    Private Sub fp_GetCostRateBillRateFromActEmp(ByVal sProjectID As String _
                                               , ByVal sEmployeeID As String _
                                               , ByVal ActivityId As String _
                                               , ByRef pRate As Double _
                                               , ByVal pIsBillRate As Boolean)


        ' Fills a single rate, bill or cost as pIsBillRate selects, from the same two sources as
        ' the fallback in fp_getRatesfromSFS. pRate is left unchanged when no row is found. There
        ' is no Catch here, so errors reach the caller's handler.
        Dim objCmd As OleDbCommand
        Dim objDR As OleDbDataReader
        Dim objID As Object
        Dim sSQL As String

        sSQL = "select ACRateSwitch from project where ProjectID='" & Replace(sProjectID, "'", "''") & "'"
        objID = gf_ExecuteQueryScalar(sSQL, Session("cnGlobal"))
        If (objID <> "") And (CBool(objID)) Then
            sSQL = "Select AC_CostRate, AC_BillRate from Activity where ActivityID='" & Replace(ActivityId, "'", "''") & "'"
            objCmd = New OleDbCommand(sSQL, Session("cnGlobal"))
            objDR = objCmd.ExecuteReader
            Try
                While objDR.Read = True
                    If (pIsBillRate) Then
                        pRate = CDbl(objDR("AC_BillRate"))
                    Else
                        pRate = CDbl(objDR("AC_CostRate"))
                    End If

                End While
            Finally
                objDR.Close()
            End Try
        Else
            ' As in the fallback above, the vendor text box, not sEmployeeID, selects the Employee
            ' row.
            sSQL = "Select EmpCostRate, EmpBillRate from Employee where IsSub=-1 and EmployeeID='" & Replace(txtVendorID.Text.Trim, "'", "''") & "'"
            objCmd = New OleDbCommand(sSQL, Session("cnGlobal"))
            objDR = objCmd.ExecuteReader
            Try
                While objDR.Read = True
                    If (pIsBillRate) Then
                        pRate = CDbl(objDR("EmpBillRate"))
                    Else
                        pRate = CDbl(objDR("EmpCostRate"))
                    End If

                End While
            Finally
                objDR.Close()
            End Try
        End If
    End Sub


    'To Get Rate in T&E transactions when flag “Rates from SFS...” flag set.
    'Return rates from SFS for the selected Project, Employee and Expense 
    Private Function fp_getRatesfromEFS(ByVal sProjectID As String _
                                      , ByVal sEmployeeID As String _
                                      , ByVal ExpenseId As String _
                                      , ByRef billRate As Double _
                                      , ByRef CostRate As Double _
                                      , ByRef MU As Double _
                                      , ByRef TAx1 As Double _
                                      , ByRef tax2 As Double _
                                      , ByRef tax3 As Double _
                                      , ByRef Reimbur As Integer _
                                      , Optional ByRef pClassification As String = "" _
                                      ) As Boolean
        ' Same shape as fp_getRatesfromSFS, but for expense fee schedules. The result is True only
        ' when a detail row matched. The fallback sets cost, markup and taxes from Expense but
        ' leaves billRate, Reimbur and pClassification as the caller passed them.
        Try
            Dim sSQL As String
            ' Only a schedule whose status is not 'inactive' counts. An empty result goes directly
            ' to the Expense table fallback.
            sSQL = " SELECT Project.FSExpID FROM Project INNER JOIN FeeScheduleExp "
            sSQL = sSQL & " ON (Project.FSExpID = FeeScheduleExp.FSExpID and FeeScheduleExp.status<>'inactive' "
            sSQL = sSQL & " and Project.ProjectID='" & Replace(sProjectID, "'", "''") & "') "
            Dim objID As Object
            objID = gf_ExecuteQueryScalar(sSQL, Session("cnGlobal"))
            If objID <> "" Then
                sSQL = "SELECT fsd.FSExpID, fsd.ExpID, fsd.ExpCost, fsd.Amount, fsd.FSExpMarkup, fsd.Reimbursable, "
                sSQL = sSQL & "fsd.EmployeeID, fsd.Tax1_Rate, fsd.Tax2_Rate, fsd.Tax3_Rate, fsd.EGID, fsd.XGID,fsd.Classification, "
                sSQL = sSQL & "ExpenseGroupDetail.ExpID , EmployeeGroupDetail.EmployeeID "
                sSQL = sSQL & " FROM Employee RIGHT JOIN (((FeeScheduleDetailExp AS fsd LEFT JOIN ExpenseGroupDetail "
                sSQL = sSQL & "ON fsd.XGID = ExpenseGroupDetail.XGID) LEFT JOIN EmployeeGroupDetail ON "
                sSQL = sSQL & "fsd.EGID = EmployeeGroupDetail.EGID) LEFT JOIN Employee AS Employee_1 ON "
                sSQL = sSQL & "fsd.EmployeeID = Employee_1.EmployeeID) ON "
                sSQL = sSQL & "Employee.EmployeeID = EmployeeGroupDetail.EmployeeID "
                ' Matching mirrors the service query: the expense is named directly or through its
                ' expense group, and the vendor directly or through its employee group. The lowest
                ' PriorityNumber comes first.
                sSQL = sSQL & " WHERE ((FSExpID = '" & Replace(objID.ToString, "'", "''") & "') "
                sSQL = sSQL & " AND ((fsd.ExpID = '" & Replace(Trim(ExpenseId), "'", "''") & "' OR "
                sSQL = sSQL & "ExpenseGroupDetail.ExpID = '" & Replace(Trim(ExpenseId), "'", "''") & "') AND "
                sSQL = sSQL & "(fsd.EmployeeID = '" & Replace(Trim(sEmployeeID), "'", "''") & "' OR "
                sSQL = sSQL & "EmployeeGroupDetail.EmployeeID = '" & Replace(Trim(sEmployeeID), "'", "''") & "'))) ORDER BY PriorityNumber ASC;"
                Dim objCmdR As OleDbCommand
                Dim objRdr As OleDbDataReader
                objCmdR = New OleDbCommand(sSQL, Session("cnGlobal"))
                objRdr = objCmdR.ExecuteReader

                Try
                While objRdr.Read = True
                    ' Only the first matching row is read. Tax rates default to 0 when null, while
                    ' amount, cost, markup and reimbursable are converted as stored.
                    billRate = CDbl(objRdr("Amount"))
                    CostRate = CDbl(objRdr("ExpCost"))
                    MU = CDbl(objRdr("FSExpMarkup"))
                    TAx1 = CDbl(IIf(IsDBNull(objRdr("Tax1_Rate")), 0, objRdr("Tax1_Rate")))
                    tax2 = CDbl(IIf(IsDBNull(objRdr("Tax2_Rate")), 0, objRdr("Tax2_Rate")))
                    tax3 = CDbl(IIf(IsDBNull(objRdr("Tax3_Rate")), 0, objRdr("Tax3_Rate")))
                    Reimbur = CInt(objRdr("Reimbursable"))
                    pClassification = objRdr("Classification") & ""
                    Return True
                End While
                Finally
                    objRdr.Close()
                End Try
            End If
            'If No FSID associated with project then
            'Replace starts
            sSQL = "Select ExpCost, ExpMarkup, Tax1_Rate, Tax2_Rate, Tax3_Rate from Expense where ExpID='" & Replace(ExpenseId, "'", "''") & "'"

            Dim objCmd As OleDbCommand
            Dim objDR As OleDbDataReader
            objCmd = New OleDbCommand(sSQL, Session("cnGlobal"))
            objDR = objCmd.ExecuteReader

            Try
            While objDR.Read = True

                CostRate = CDbl(objDR("ExpCost"))
                MU = CDbl(objDR("ExpMarkup"))
                TAx1 = CDbl(IIf(IsDBNull(objDR("Tax1_Rate")), 0, objDR("Tax1_Rate")))
                tax2 = CDbl(IIf(IsDBNull(objDR("Tax2_Rate")), 0, objDR("Tax2_Rate")))
                tax3 = CDbl(IIf(IsDBNull(objDR("Tax3_Rate")), 0, objDR("Tax3_Rate")))
                'Replace ends
            End While
            Finally
                objDR.Close()
            End Try
            Return False
        Catch ex As Exception

        End Try
    End Function
#End Region

#Region " Print Bill Click Event "
    'Print btn get current bill number from the Vendor bill table then pass it to report 
    ' the in case 1 Vendor having multiple bill wil get correct bill # when reprint bill.
    ' 
    Protected Sub lnkPrint_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrint.Click
        ' The current bill number is stored in Session before the report call. When the link reads
        ' "View Previous Bills", an empty string is stored instead.
        If LnkBtnViewVB.Text <> "View Previous Bills" Then
            Session("BillNumber") = ff_GetCorrectBillNumber()
        Else
            Session("BillNumber") = ""
        End If
        gp_OpenReport("VendorBills", Session, Page, True, False)
    End Sub

    Private Function ff_GetCorrectBillNumber() As String
        ' The ViewState ID is concatenated without quotes, so it must already form a valid SQL
        ' literal for VendorBillID.
        Dim SQL As String = "SELECT BillNumber FROM VendorBill where VendorBillID =" & ViewState("VendorBillGuidID") & ";"
        Dim myBilln As String = gf_ExecuteQueryScalar(SQL, Session("cnGlobal"))
        Return myBilln
    End Function
#End Region

#Region "Handle Vendor Item Detail "
    Protected Sub txtProj_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtProj.TextChanged
        Dim strSql As String
        ' Clears the activity before refilling the item list. The activity-dependent blocks below
        ' run only if fp_FillActExpItems leaves text in txtActivity.
        txtActivity.Text = ""
        Call fp_FillActExpItems()
        Dim item As String

        If (txtProj.Text.Trim() <> "") And (txtActivity.Text.Trim() <> "") Then
            ' Service mode just enables chkXtra. Expense mode enables it too, then unchecks it
            ' when the project's ExpPartofContract is "-1", and otherwise mirrors the expense's
            ' billable status.
            If chkdServiceOrExp.Checked = True Then
                chkXtra.Enabled = True
            ElseIf chkdServiceOrExp.Checked = False Then
                chkXtra.Enabled = True
                strSql = "SELECT ExpPartofContract from PROJECT WHERE PROJECTID= '" & Replace(txtProj.Text, "'", "''") & "'"
                item = gf_ExecuteQueryScalar(strSql, Session("CnGlobal"))
                If item = "-1" Then
                    chkXtra.Checked = False
                Else
                    If fp_getBillableStatus2(txtActivity.Text, "Expense", txtProj.Text) Then
                        chkXtra.Checked = True
                    Else
                        chkXtra.Checked = False
                    End If
                End If
            End If
        End If

        ' Rates are recalculated only when both project and activity are filled. With a project
        ' alone, focus just moves to the activity box.
        If (txtActivity.Text.Trim() <> "") And (txtProj.Text.Trim() <> "") Then
            Call fp_HandleSFS_EFSRates()
            txtActivity.Focus()
        ElseIf txtProj.Text.Trim() <> "" Then
            txtActivity.Focus()

        End If
        ' The billable flag comes from the activity or the expense status, matching the current
        ' service or expense mode.
        If (txtActivity.Text.Trim() <> "") And (txtProj.Text.Trim() <> "") Then
            If (chkdServiceOrExp.Checked = True) Then
                chkBillable.Checked = fp_getBillableStatus2(txtActivity.Text, "Activity", txtProj.Text)
            Else
                chkBillable.Checked = fp_getBillableStatus2(txtActivity.Text, "Expense", txtProj.Text)
            End If
        End If


    End Sub

    Private Sub fp_HandleSFS_EFSRates()
        Dim bolSFSRate, bolEFSRate, bolReturn As Boolean
        Dim billRate As Double
        bolSFSRate = False
        bolEFSRate = False
        Dim costRate, mU As Double
        Dim Classification As String
        Dim tAx1, tax2, tax3 As Double
        Dim Reimbur As Integer

        ' Project text may hold "ID |. description"; only the part before the separator is used,
        ' for example "P100 |. Main" gives "P100". A separator at position 0 is not split, so the
        ' whole text is kept.
        Dim hsProjectID As String = ""
        If txtProj.Text.IndexOf(" |. ") > 0 = True Then
            hsProjectID = txtProj.Text.Substring(0, txtProj.Text.IndexOf(" |. "))
        Else
            hsProjectID = txtProj.Text
        End If
        If hsProjectID.Length > 0 And hsProjectID <> "" Then
            ' Both lookups pass the vendor box as the employee. Whether a schedule matched or not,
            ' the rate box gets the cost rate, so the returned flag does not change what is shown.
            If chkdServiceOrExp.Checked = True Then
                ' Services always get markup 0 and a read-only markup box; expenses take the
                ' looked-up markup and leave the box editable.
                txtMarkUp.ReadOnly = True
                bolSFSRate = fp_getRatesfromSFS(hsProjectID, txtVendorID.Text, txtActivity.Text, billRate, costRate, Classification)
                If bolSFSRate Then
                    txtrate.Text = costRate
                    txtMarkUp.Text = 0
                Else
                    txtrate.Text = costRate
                    txtMarkUp.Text = 0
                End If
            Else
                txtMarkUp.ReadOnly = False
                bolEFSRate = fp_getRatesfromEFS(hsProjectID, txtVendorID.Text, txtActivity.Text, billRate, costRate, mU, tAx1, tax2, tax3, Reimbur, Classification)


                If bolEFSRate Then
                    txtrate.Text = costRate
                    txtMarkUp.Text = mU
                Else
                    txtrate.Text = costRate
                    txtMarkUp.Text = mU
                End If
            End If
        End If

        ' Amount is units times rate times one plus markup percent, for example 10 units at 50
        ' with markup 20 gives 10 × 50 × 1.2 = 600. Val turns non-numeric units or rate into 0.
        ' This also runs when no project was given, using whatever the boxes hold.
        txtAmount.Text = Val(txtUnits.Text) * Val(txtrate.Text) * (1 + txtMarkUp.Text / 100)
        ' Classification stays Nothing when no lookup ran, and Nothing compares equal to "" here,
        ' so that case also falls back to gf_GetClassification.
        If Classification = "" Then
            txtClassification.Text = gf_GetClassification("", txtProj.Text, txtVendorID.Text)
        Else
            txtClassification.Text = Classification
        End If
    End Sub


    Protected Sub chkFilters_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkFilters.CheckedChanged
        ' The list is refilled before the activity and expense items.
        Call fp_FillList()
        Call fp_FillActExpItems()
    End Sub
#End Region


#Region " Handle Modal popup of Unbill compVendor  "
    ''' <summary>
    ''' Moves and shows pnlfrmTE while disabling the main panels so only the popup is usable, then
    ''' runs cmdTD_Click directly with no sender or arguments.
    ''' </summary>
    Protected Sub BtnOkPnlMsgOnbilled_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnOkPnlMsgOnbilled.Click
        pnlfrmTE.Style.Add("top", "130px")
        pnlfrmTE.Style.Add("left", "245px")
        Panel3.Visible = False
        PnlUnbilledTes.Visible = False
        pnlfrmTE.Visible = True
        Panel1.Enabled = False
        PanelAdEditSFSdetail.Enabled = False
        pnlBottom.Enabled = False
        Call cmdTD_Click(Nothing, Nothing)

    End Sub

    ''' <summary>
    ''' Restores the main panels and records the cancel in the two hidden fields before returning
    ''' focus to the vendor box.
    ''' </summary>
    Protected Sub BtnCancelPnlMsgOnbilled_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnCancelPnlMsgOnbilled.Click
        Panel1.Enabled = True
        PanelAdEditSFSdetail.Enabled = True
        pnlBottom.Enabled = True
        Panel3.Visible = False
        PnlUnbilledTes.Visible = False
        hdnCancel2.Value = 1
        hdnCancel.Value = 0

        txtVendorID.Focus()
    End Sub
#End Region


    Private Sub fp_GetTimeCardUserSecurity(ByVal UID As String)
        ' Both approval flags start True. The SUPERVISOR user leaves here with them still True,
        ' and they are cleared below only when security is on.
        Dim i As Short
        Dim X As Byte()
        Dim SecString As String = ""
        ' Twenty-four flag slots, each preset to 1, so a position the settings string does not
        ' reach stays permitted.
        ReDim X(23)
        Session("giAllowToApproveTEs") = True
        Session("gi_TEAllowApproveOwnTime") = True

        If Session("gs_UserID").ToUpper = "SUPERVISOR" Then
            Exit Sub
        End If
        For i = 0 To X.Length - 1
            X(i) = "1"
        Next i
        SecString = gf_GetSecuritySettings(8, UID, Session("cnGlobal"), True, False)
        ' One Replace pass fills only every other gap in a run of pipes. For example "|||" becomes
        ' "|1||" after one pass and "|1|1|" after two, so the call is repeated.
        SecString = SecString.Replace("||", "|1|")
        SecString = SecString.Replace("||", "|1|")
        SecString = SecString.Replace("||", "|1|")

        ' With a leading pipe, Mid drops both the first and the last character, for example
        ' "|1|0|1|" becomes "1|0|1".
        If Left(SecString, 1) = "|" Then
            SecString = Mid(SecString, 2, SecString.Length - 2)
        End If
        ' Stepping by 2 reads one character per field, so "1|0|1" sets X(0)=1, X(1)=0 and X(2)=1.
        ' Positions past the array's end throw and are swallowed by the Try blocks.
        For i = 0 To Len(Trim(SecString)) - 1 Step 2
            Try
                X(i / 2) = "1"
            Catch
            End Try
            Try
                X(i / 2) = SecString.Substring(i, 1)
            Catch e1 As Exception
            End Try
        Next

        ' Only when security is on does a 0 at slot 6 or slot 21 clear the matching approval flag.
        If Session("gb_SecurityOn") = True Then
            If (X(6)) = 0 Then
                Session("giAllowToApproveTEs") = False
            End If
            If (X(21)) = 0 Then
                Session("gi_TEAllowApproveOwnTime") = False
            End If
        End If
    End Sub

    Private Function fp_GetExpenseLogUserSecurity(ByVal UID As String) As Boolean
        ' The function sets no return value, so its result is always False. The outcome lives in
        ' the two Session flags, and the SUPERVISOR user keeps both True.
        Dim i As Short
        Dim X As Byte()
        Dim SecString As String = ""
        ReDim X(23)
        Session("giELAllowPost") = True
        Session("gi_ELAllowApproveOwnTime") = True

        If Session("gs_UserID").ToUpper = "SUPERVISOR" Then
            Exit Function
        End If
        For i = 0 To X.Length - 1
            X(i) = "1"
        Next i
        ' Same parsing as the time-card check, for security category 10.
        SecString = gf_GetSecuritySettings(10, UID, Session("cnGlobal"), True, False)

        SecString = SecString.Replace("||", "|1|")
        SecString = SecString.Replace("||", "|1|")
        SecString = SecString.Replace("||", "|1|")
        ' As above, a leading pipe means both the first and the last character are dropped before
        ' the fields are read.
        If Left(SecString, 1) = "|" Then
            SecString = Mid(SecString, 2, SecString.Length - 2)
        End If

        For i = 0 To Len(Trim(SecString)) - 1 Step 2
            Try
                X(i / 2) = "1"
            Catch ex As Exception
            End Try
            Try
                X(i / 2) = SecString.Substring(i, 1)
            Catch ex As Exception
            End Try
        Next

        ' A 0 at slot 6 or slot 21 clears posting or own-time approval, only while security is on.
        If Session("gb_SecurityOn") = True Then
            If (X(6)) = 0 Then
                Session("giELAllowPost") = False
            End If
            If (X(21)) = 0 Then
                Session("gi_ELAllowApproveOwnTime") = False
            End If
        End If

    End Function


    Protected Sub FilterEmpVen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FilterEmpVen.Click
        Session("ReturnURL") = "" ' do not set return url. Default filter page sets it to this page.

        ' The Employee filter fills the vendor box, matching the vendor being looked up in the
        ' Employee table in the rate queries above.
        gp_OpenFilterWindow("Employee", Page, "txtVendorID")
    End Sub

    Protected Sub FilterProject_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FilterProject.Click
        Session("ReturnURL") = "" ' do not set return url. Default filter page sets it to this page.

        ' The picked project goes into txtProj, where it can carry the " |. " description that
        ' fp_HandleSFS_EFSRates strips off.
        gp_OpenFilterWindow("Project", Page, "txtProj")
    End Sub
End Class
