' Drives the estimate screen, where an estimate is a Budget row. Choosing an estimate loads its
' header fields, fills the service and expense grids, and sums both with the misc amount into the
' grand total. fp_EstimateSecurity must run before the other security steps, because it is the
' only place that writes the "_Estimate" Session flags they read. fp_FillCombos fills the estimate
' list and caches three lookup tables in Session. The grids share the fields cmd, dreader, sSql
' and dt, and they pass page tables through Session so fp_FillAmtGridColumn can price each shown
' row with fp_ServiceLineAmount or fp_ExpenseLineAmount.
Imports WebSuite.mdlGProc
Imports System.Data
Imports System.Data.OleDb
Imports Microsoft.VisualBasic
' Members the Estimate pieces call and no piece holds. An estimate is a Budget row with
' IsEstimate = -1, so these follow the Budget screen's own members of the same role.
Partial Public Class Estimate
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Report document whose formula fields ChkFieldinReport walks; it must be loaded before that
    ''' check runs.
    ''' </summary>
    Private crReportDocument As New CrystalDecisions.CrystalReports.Engine.ReportDocument
    ''' <summary>
    ''' The misc amount parsed from txtMiscAmt, added to the service and expense totals for
    ''' txtTotal.
    ''' </summary>
    Private totalMisc As Double

    ''' <summary>
    ''' Details are reloaded first so ViewState and the grids hold the new estimate before the other
    ''' two calls run; the panel images then mark the first tab as selected.
    ''' </summary>
    Private Sub ddEstimateId_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddEstimateId.SelectedIndexChanged
        fp_SelectEstimateDetails()
        fp_CancelEst()
        fp_AddActivity()
        Panel3.BackImageUrl = "../Images/skins/tabSelected.gif"
        Panel4.BackImageUrl = "../Images/skins/normalhoover.gif"
    End Sub

    ' Security module 33 is the estimate module (as ConvertBudgettoEstimate reads it); bits follow the budget module's order.
    Private Sub fp_EstimateSecurity(ByVal UID As String)
        ' The array index is the bit passed to the settings call, so "AllowDelete_Estimate" comes
        ' from bit 2; reordering the names shifts every permission.
        Dim names() As String = {"AllowToUse", "AllowUpdate", "AllowDelete", "AllowAddNew", "DeleteRow", "AllowReadUpdateDelete", "AllowPrint", "AllowUpdateApproved"}
        For i As Short = 0 To names.Length - 1
            Session(names(i) & "_Estimate") = gf_GetSingleSecuritySetting(33, i, 9)
        Next
        ' OrElse skips the setting when fewer than 5 users are paid, so the flag is then True
        ' without reading bit 8.
        Session("giEstimate_SkipEmployeeControl") = TimeLockRegLic.gvi_NumOfPaidUsers < 5 OrElse gf_GetSingleSecuritySetting(33, 8, 9)
        ' Response.End stops the request after the message, so nothing later in the page runs for
        ' a user without access.
        If Session("AllowToUse_Estimate") = False Then
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If
    End Sub

    ''' <summary>
    ''' The update flag also governs save and the add-activity and add-expense controls; row delete
    ''' has its own flag.
    ''' </summary>
    Private Sub fp_SetEstimateSecurity()
        cmdUpdate.Enabled = Session("AllowUpdate_Estimate")
        lnkUpdate.Enabled = Session("AllowUpdate_Estimate")
        cmdDeletEstimate.Enabled = Session("AllowDelete_Estimate")
        lnkDeleteEstimate.Enabled = Session("AllowDelete_Estimate")
        cmdNew.Enabled = Session("AllowAddNew_Estimate")
        lnkNew.Enabled = Session("AllowAddNew_Estimate")
        cmdSave.Enabled = Session("AllowUpdate_Estimate")
        lnkSave.Enabled = Session("AllowUpdate_Estimate")
        imgaddAct.Enabled = Session("AllowUpdate_Estimate")
        lnkAddNewAct.Enabled = Session("AllowUpdate_Estimate")
        imgaddExp.Enabled = Session("AllowUpdate_Estimate")
        lnkAddNewExp.Enabled = Session("AllowUpdate_Estimate")
        cmdDelete.Enabled = Session("DeleteRow_Estimate")
        lnkDelete.Enabled = Session("DeleteRow_Estimate")
    End Sub

    ' The last column of each grid holds the row's delete button.
    Private Sub fp_SetLineItemDeleteSecuirty(ByVal grid As DataGrid)
        ' CBool turns the session value into the column's visibility, hiding the delete buttons
        ' when row delete is not allowed.
        grid.Columns(grid.Columns.Count - 1).Visible = CBool(Session("DeleteRow_Estimate"))
    End Sub

    Private Sub fp_EstimateCustomLabel()
        ' Appending "" turns a missing session entry into an empty string, so the default labels
        ' stay.
        If Session("Estimate_CustomLabel") & "" <> "" Then
            lblEstimateID.Text = Session("Estimate_CustomLabel") & " ID:"
            ' Left keeps link text to 10 characters, so a label "Proposal" gives "New Propos".
            lnkNew.Text = Left("New " & Session("Estimate_CustomLabel"), 10)
            lnkDeleteEstimate.Text = Left("Del " & Session("Estimate_CustomLabel"), 10)
            cmdUpdate.ToolTip = "Update " & Session("Estimate_CustomLabel")
            lnkUpdate.ToolTip = cmdUpdate.ToolTip
        End If
    End Sub

    Private Sub fp_JavascriptValadation()
        ' Hours and rate recompute via amount() on blur, while units, cost and markup use
        ' totalcost().
        txtHrs.Attributes.Add("onblur", "javascript:amount()")
        txtRate.Attributes.Add("onblur", "javascript:amount()")
        txtRate.Attributes.Add("onkeypress", "javascript:return NumericOnly(event);")
        txtUnit.Attributes.Add("onblur", "javascript:totalcost()")
        txtUnit.Attributes.Add("onkeypress", "javascript:return NumericOnly(event);")
        txtCost.Attributes.Add("onblur", "javascript:totalcost()")
        txtCost.Attributes.Add("onkeypress", "javascript:return NumericOnly(event);")
        txtMU.Attributes.Add("onblur", "javascript:totalcost()")
        txtDone.Attributes.Add("onkeypress", "javascript:return NumericOnly(event);")
        txtDesc.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txEstimateDesc.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txtMiscAmt.Attributes.Add("onkeypress", "javascript:return NumericOnly(event);")
        txtEstimateItemMemo.Attributes.Add("onblur", "javascript:CleanStringMemoNotes(this)")
    End Sub

    Private Sub fp_FillCombos()
        ' An exception at any step ends the method with no message, so the loads after it do not
        ' happen.
        Try
            ' Both dialects build "ID |. description"; for example "E100" and "Kitchen" give "E100
            ' |. Kitchen". Only the SQL branch wraps the description in coalesce.
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                sSql = "Select BudgetID,  BudgetID + ' |. ' + coalesce(BudgetGroupDesc,'') as myText  "
            Else
                sSql = "SELECT BudgetID, BudgetID & "" |. "" & BudgetGroupDesc  as myText  "
            End If
            ' The filter and order are shared by both dialects, so only rows with IsEstimate = -1
            ' are listed.
            sSql &= " from Budget WHERE IsEstimate=-1 ORDER BY BudgetID;"
            ddEstimateId.DataValueField = "BudgetID"
            ddEstimateId.DataTextField = "myText"
            ddEstimateId.DataSource = gf_GetDataTable(Session("cnGlobal"), sSql, 1, 10, Session("MaximumRecords"), True)
            ddEstimateId.DataBind()

            ' The type-ahead boxes (GetItemsEstimate) read these tables, as Budget's read its own: the code and its description in a column ID.
            Dim lsSql() As String
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                lsSql = {"SELECT ActivityID + ' |. ' + coalesce(ActivityDescription,'') as ID FROM Activity WHERE IsInActive = 0",
                         "SELECT ExpID + ' |. ' + coalesce(ExpDescription,'') as ID FROM Expense WHERE IsInActive = 0",
                         "SELECT EmployeeID + ' |. ' + coalesce(EmpLName,'') + ' |. ' + coalesce(EmpFName,'') as ID FROM Employee WHERE Status = 'Active' AND IsSub = 0"}
            Else
                lsSql = {"SELECT ActivityID & "" |. "" & ActivityDescription as ID FROM Activity WHERE IsInActive = 0",
                         "SELECT ExpID & "" |. "" & ExpDescription as ID FROM Expense WHERE IsInActive = 0",
                         "SELECT EmployeeID & "" |. "" & EmpLName & "" |. "" & EmpFName as ID FROM Employee WHERE Status = 'Active' AND IsSub = 0"}
            End If
            ' The array order fixes the mapping: index 0 is activities, 1 expenses, 2 employees.
            Session("EstimateActTableAJAX") = gf_GetDataTable(Session("cnGlobal"), lsSql(0), 1, 10, Session("MaximumRecords"), True)
            Session("EstimateExpTableAJAX") = gf_GetDataTable(Session("cnGlobal"), lsSql(1), 1, 10, Session("MaximumRecords"), True)
            Session("EstimateEmployeeTableAJAX") = gf_GetDataTable(Session("cnGlobal"), lsSql(2), 1, 10, Session("MaximumRecords"), True)
        Catch ex As Exception
        End Try
    End Sub

    Private Sub fp_ShowHideControls()
        ' The visible grid decides the mode: expense lines take units, cost and markup, activity lines hours and rate.
        Dim lbExpense As Boolean = (gridService.Visible = False)
        For Each c As WebControl In New WebControl() {lblEC, txtExp, lstexp, lblUnit, txtUnit, lblCost, txtCost, lblMU, txtMU}
            c.Visible = lbExpense
        Next
        For Each c As WebControl In New WebControl() {lblAC, txtact, lstact, lblHrs, txtHrs, lblRate, txtRate}
            c.Visible = Not lbExpense
        Next
    End Sub

    Private Sub fp_SelectEstimateDetails()
        ' Kept in ViewState so later postbacks know which estimate is loaded.
        ViewState("selctd_estimateId") = ddEstimateId.SelectedValue
        ' OleDb binds "?" by position, so the parameter name is not used for matching.
        cmd = New OleDbCommand("Select * from Budget where BudgetID = ?", Session("cnGlobal"))
        cmd.Parameters.AddWithValue("@BudgetID", ddEstimateId.SelectedValue.ToString())
        Try
            dreader = cmd.ExecuteReader()
            ' If several rows match, the last row's values are the ones left in the fields.
            While dreader.Read()
                txEstimateDesc.Text = dreader("BudgetGroupDesc") & ""
                txtcreatedby.Text = dreader("EmployeeID") & ""
                ddStatus.SelectedValue = dreader("Status") & ""
                ' Val of an empty string is 0, so a null IsLocked reads as not approved; any
                ' non-zero value checks the box.
                chkApprove.Checked = (Val(dreader("IsLocked") & "") <> 0)
                txtMiscAmt.Text = dreader("BudgetMiscAmt") & ""
            End While
            dreader.Close()
            dreader = Nothing

            ' An approved estimate is locked for users who may not update approved ones.
            Dim lbLocked As Boolean = chkApprove.Checked And Session("AllowUpdateApproved_Estimate") = False
            ' Stored so later postbacks can see the approval state without rereading the row.
            Session("chkApproveEstimateChkd") = chkApprove.Checked
            ' The else branch re-enables the misc box and grids, since a previously loaded locked
            ' estimate leaves them disabled across postbacks.
            If lbLocked Then
                For Each c As WebControl In New WebControl() {cmdUpdate, lnkUpdate, cmdDeletEstimate, lnkDeleteEstimate, cmdDelete, lnkDelete, lnkAddNewAct, lnkAddNewExp, imgaddAct, imgaddExp, txtMiscAmt, chkApprove, gridService, GridExpense}
                    c.Enabled = False
                Next
            Else
                fp_SetEstimateSecurity()
                txtMiscAmt.Enabled = True
                chkApprove.Enabled = True
                gridService.Enabled = True
                GridExpense.Enabled = True
            End If

            ' Each load opens on the service view; fp_ShowHideControls reads this choice.
            GridExpense.Visible = False
            gridService.Visible = True
            ' Both fills must finish before the total, which adds the totals they set.
            fp_FillServiceGrid()
            fp_FillExpenseGrid()

            ' An empty box becomes 0 so CDbl does not throw; for example, services 200, expenses
            ' 50 and an empty box give 250.
            If txtMiscAmt.Text = "" Then txtMiscAmt.Text = 0
            totalMisc = CDbl(txtMiscAmt.Text)
            txtTotal.Text = FormatCurrency(totalLab + totalMisc + totalExp, Session("No_Decimals"))
            txtMiscAmt.Text = FormatCurrency(txtMiscAmt.Text, Session("No_Decimals"))
        Catch ex As Exception
        Finally
            ' Closes the reader when an exception came before the normal close.
            If Not dreader Is Nothing Then
                dreader.Close()
                dreader = Nothing
            End If
        End Try
    End Sub

    ' Service lines of the selected estimate; totalExp takes their total (fp_FillExpenseGrid puts the expense total in totalLab).
    Private Sub fp_FillServiceGrid()
        Dim TotCharged As Double = 0
        Try
            cmd = New OleDbCommand("Select COUNT(*) FROM BudgetActivity where BudgetID = ?;", Session("cnGlobal"))
            cmd.Parameters.AddWithValue("@BudgetID", ddEstimateId.SelectedValue.ToString())
            ' The full line count goes to the grid so its pager covers every line, not just the
            ' page that is loaded.
            gridService.VirtualItemCount = CInt(cmd.ExecuteScalar)

            ' Quotes in the ID are doubled, so O'Neil becomes O''Neil. The base query is saved
            ' without ORDER BY so the total query can reuse it.
            sSql = "Select BAID, ActivityID, BADescription,BAHours,BARate,PercentComplete,BATax1_Rate,BATax2_Rate,BATax3_Rate from BudgetActivity where BudgetID ='" & Replace(ddEstimateId.SelectedValue.ToString(), "'", "''") & "'"
            Session("ls_EstServSql") = sSql
            ' The stored value is appended whole, so it must include the ORDER BY keywords; the
            ' default is newest first.
            If Session("fs_EstServOrderBy") <> "" Then
                sSql = sSql & " " & Session("fs_EstServOrderBy")
            Else
                sSql = sSql & " ORDER BY LastUpdated DESC"
            End If
            ' Only the current page index is loaded for binding.
            dt = mdlGProc.gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), sSql, gridService.CurrentPageIndex, 10, Session("MaximumRecords"), False)
            ' fp_FillAmtGridColumn looks up the bound rows in this table to fill each amount box.
            Session("EstimateServTb") = dt
            mdlGProc.BindGrid(gridService, dt)

            ' The grid holds one page, so the total is taken over every line of the estimate.
            Dim dtAll As DataTable = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), Session("ls_EstServSql"), 1, 10, Session("MaximumRecords"), True)
            For Each r As DataRow In dtAll.Rows
                TotCharged += fp_ServiceLineAmount(r)
            Next
            totalExp = TotCharged
            txtLabTotal.Text = FormatCurrency(TotCharged, mdlGProc.gs_DecimalPlacesForAmounts)
            ' Must run after binding, since it walks grid.Items.
            fp_FillAmtGridColumn("Services")
            fp_SetLineItemDeleteSecuirty(gridService)
        Catch ex As Exception
        Finally
            ' Disposes the shared command whether or not the fill succeeded.
            If Not cmd Is Nothing Then
                cmd.Dispose()
                cmd = Nothing
            End If
        End Try
    End Sub

    ' Hours x rate, plus the three taxes as simple percentages of that.
    Private Function fp_ServiceLineAmount(ByVal r As DataRow) As Double
        ' Missing or null values become 0 through Val. Example: 10 hours at 50 is 500; taxes of 5
        ' and 2 give 500 x 1.07 = 535.
        Dim amt As Double = Val(r("BAHours") & "") * Val(r("BARate") & "")
        Return amt * (1 + (Val(r("BATax1_Rate") & "") + Val(r("BATax2_Rate") & "") + Val(r("BATax3_Rate") & "")) / 100)
    End Function

    ' Units x cost, with markup, then the three taxes (as fp_FillExpenseGrid totals them).
    Private Function fp_ExpenseLineAmount(ByVal r As DataRow) As Double
        ' Markup applies before tax. Example: 4 units at 25 is 100, a markup of 10 gives 110, and
        ' a tax of 8 gives 118.80.
        Dim amt As Double = Val(r("BEUnits") & "") * Val(r("BEAmt") & "") * (1 + Val(r("BEMarkup") & "") / 100)
        Return amt * (1 + (Val(r("BETax1_Rate") & "") + Val(r("BETax2_Rate") & "") + Val(r("BETax3_Rate") & "")) / 100)
    End Function

    ' Writes each shown line's amount into its amount box; rows are matched by the ID in cell 0.
    Private Sub fp_FillAmtGridColumn(ByVal gridtype As String)
        ' Any gridtype other than "Services" selects the expense grid, its session table and its
        ' key.
        Dim grid As DataGrid = IIf(gridtype = "Services", gridService, GridExpense)
        Dim tb As DataTable = Session(IIf(gridtype = "Services", "EstimateServTb", "EstimateExpTb"))
        Dim key As String = IIf(gridtype = "Services", "BAID", "BEID")
        Try
            For Each item As DataGridItem In grid.Items
                ' Only rows on the current page are in grid.Items. Cell 0 must hold the same ID
                ' text as the key column, or the box is left unchanged.
                Dim rows() As DataRow = tb.Select(key & "='" & item.Cells(0).Text & "'")
                Dim box As TextBox = item.FindControl(IIf(gridtype = "Services", "txtAmt", "txtAmountExp"))
                If rows.Length > 0 AndAlso box IsNot Nothing Then
                    ' If() evaluates only the chosen branch, so each row is priced once with the
                    ' matching formula.
                    box.Text = FormatNumber(If(gridtype = "Services", fp_ServiceLineAmount(rows(0)), fp_ExpenseLineAmount(rows(0))), mdlGProc.gs_DecimalPlacesForAmounts)
                End If
            Next
        Catch ex As Exception
        End Try
    End Sub

End Class
