' Handles the Budget page's expense and activity (service) grids, together with its close and
' update buttons. Binding each data row wires up its delete image button. Selecting a row reads
' that record through the session's connection into the shared edit form and stores the record's
' key and an edit mode in session. A view-state action flag then decides whether the loaded record
' goes to lnkDelete_Click or is shown in the edit panel. The page fields sSql, cmd and dreader are
' shared by both select handlers and are reset to Nothing in each handler's Finally block. Closing
' either hides the edit panel or clears the page's session keys and runs a client-side navigation
' script.
Imports System.Data
Imports System.Data.OleDb
Imports Microsoft.VisualBasic
Imports System.Security
Imports System.Web.HttpContext
Imports System.Math
Imports System.String
Imports System.Drawing
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Web.UI
Imports System.Web.security.FormsAuthentication
Imports System.Web.Mail
Imports CrystalDecisions.CrystalReports.Engine ''------CRYSTAL REPORT
Imports CrystalDecisions.Shared
Imports System.Web
Imports System.Web.UI.ScriptControl

Partial Public Class Budget
    Inherits System.Web.UI.Page
#Region "EXPENSE"
    Protected Sub GridExpense_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles GridExpense.ItemDataBound
        ' Only data rows (normal, alternating and edit) are touched, so header, footer and pager
        ' rows, which have no delete button, are skipped.
        If e.Item.ItemType = ListItemType.Item Or _
              e.Item.ItemType = ListItemType.EditItem Or _
              e.Item.ItemType = ListItemType.AlternatingItem Then
            ' Empty cells render as "&nbsp;". A row with no key in its first cell gets no delete
            ' prompt and a disabled button.
            If Not e.Item.Cells(0).Text.Replace("&nbsp;", "").Trim = "" Then
                ' Returning confirm's result from onclick stops the postback when the user picks
                ' Cancel, so the delete only reaches the server after a yes.
                CType(e.Item.FindControl("imgDeleteButtonExpense"), ImageButton).Attributes.Add("onclick", "javascript: return " + "confirm('Are you sure you want to delete?');")
            Else
                CType(e.Item.FindControl("imgDeleteButtonExpense"), ImageButton).Enabled = False
            End If
            ' The permission check runs after the key check, so without the delete right the
            ' button stays disabled even on a row that has a key, and the tooltip explains why.
            If Not Session("DeleteRow_Budget") Then
                CType(e.Item.FindControl("imgDeleteButtonExpense"), ImageButton).Enabled = False
                CType(e.Item.FindControl("imgDeleteButtonExpense"), ImageButton).ToolTip = "Delete disabled due to security reason, please contact system administrator!!."
            End If
        End If
    End Sub
    Protected Sub GridExpense_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles GridExpense.PageIndexChanged
        Try
            ' The page index must be set before the refill so the grid binds the new page. Errors
            ' are reported to the user and leave the grid as it was.
            GridExpense.CurrentPageIndex = e.NewPageIndex
            fp_FillExpenseGrid()
        Catch ex As Exception
            Page.ClientScript.RegisterClientScriptBlock(GetType(Budget), "Error Message", "<script language=Javascript> alert('Unable to load the requested page of expense lines.'); </script>")
        Finally
        End Try
    End Sub
    ''' <summary>
    ''' Runs when an expense row is selected and loads that BudgetExpense record into the edit form
    ''' used for both grids.
    ''' </summary>
    Private Sub GridExpense_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GridExpense.SelectedIndexChanged
        Dim sDescription As String = ""
        Dim dMarkup As Double
        Dim tax1 As Double
        Dim tax2 As Double
        Dim tax3 As Double
        ' Save is turned off because the form now holds an existing line; Update is turned on
        ' further down, and only when the user has the update right.
        cmdSave.Enabled = False
        lnkSave.Enabled = False
        cmdCancel.Enabled = True
        lnkCancel.Enabled = True
        HideShowCombos()
        fp_ShowHideControls()
        ' BudgetMode and BEID tell the later update or delete step which record the form holds;
        ' fp_KillSessionVariables removes both when the page is left.
        Session("BudgetMode") = "Edit Expense"
        ' Cell 0 holds the row key, the same cell ItemDataBound checks before enabling delete.
        Session("BEID") = GridExpense.SelectedItem.Cells(0).Text
        ' Doubling single quotes keeps a key that contains ' inside the SQL string literal.
        sSql = "Select * from BudgetExpense where BEID ='" & CStr(Session("BEID")).Replace("'", "''") & "'"
        cmd = New OleDbCommand(sSql, Session("cnGlobal"))
        Try
            dreader = cmd.ExecuteReader()
            ' Appending "" turns a DBNull column into an empty string. If several rows match, the
            ' last one wins, and if none match the form keeps its earlier values.
            While dreader.Read
                txtEmp.Text = dreader.Item("EmployeeID") & ""
                ddEmpGroupId.SelectedValue = dreader.Item("EGID") & ""
                txtExp.Text = dreader.Item("ExpID") & ""
                ddXGID.SelectedValue = dreader.Item("XGID") & ""
                txtDesc.Text = dreader.Item("BEDescription") & ""
                txtUnit.Text = dreader.Item("BEUnits") & ""
                txtCost.Text = dreader.Item("BEAmt") & ""
                txtMU.Text = dreader.Item("BEMarkup") & ""
                txtTax1.Text = dreader.Item("BETax1_Rate") & ""
                txtTax2.Text = dreader.Item("BETax2_Rate") & ""
                txtTax3.Text = dreader.Item("BETax3_Rate") & ""
                txtDone.Text = dreader.Item("PercentComplete") & ""
                TxtOther1.Text = dreader.Item("Other1") & ""
                TxtOther2.Text = dreader.Item("Other2") & ""
                TxtOther3.Text = dreader.Item("Other3") & ""
                ' Any exception from checking the custom fields is caught here, so the rest of the
                ' record still loads.
                Try
                    If gf_ValidateCustomFields(TxtOther1, TxtOther2, TxtOther3, ViewState("Other1TypeBudgetExpense"), ViewState("Other2TypeBudgetExpense"), ViewState("Other3TypeBudgetExpense"), Page, True) = False Then

                    End If
                Catch ex As Exception
                End Try

                ' Markup and taxes are stored as percentages and turned into fractions, so 15
                ' gives 0.15 and blank gives 0. Text that CDbl cannot read throws into the outer
                ' Catch.
                If txtMU.Text <> "" Then
                    dMarkup = CDbl(txtMU.Text) / 100
                Else
                    dMarkup = 0
                End If

                If txtTax1.Text <> "" Then
                    tax1 = CDbl(txtTax1.Text) / 100
                Else
                    tax1 = 0
                End If

                If txtTax2.Text <> "" Then
                    tax2 = CDbl(txtTax2.Text) / 100
                Else
                    tax2 = 0
                End If


                If txtTax3.Text <> "" Then
                    tax3 = CDbl(txtTax3.Text) / 100
                Else
                    tax3 = 0
                End If

                ' The memo is stored as RTF and turned into plain text for the text box; an empty
                ' memo skips the conversion.
                sDescription = dreader.Item("BEMemo") & ""
                If sDescription <> "" Then
                    sDescription = CRTF2Text(sDescription)
                End If
                txtBudget_ItemMemo.Text = sDescription
            End While
            ' The add-new controls follow the update right.
            imgaddExp.Enabled = Session("AllowUpdate_Budget")
            lnkAddNewExp.Enabled = Session("AllowUpdate_Budget")
            btnExpense.Enabled = True
            ' A "Delete" action passes the just-loaded record to lnkDelete_Click after BEID and
            ' BudgetMode have been set; any other value opens the edit panel.
            If ViewState("ActionExpense") = "Delete" Then
                lnkDelete_Click(Nothing, Nothing)
            Else
                HideControls("Hide Grid", "Edit")
                cmdUpdate.Enabled = Session("AllowUpdate_Budget")
                lnkUpdate.Enabled = Session("AllowUpdate_Budget")

            End If

        Catch ex As Exception
            Page.ClientScript.RegisterClientScriptBlock(GetType(Budget), "Error Message", "<script language=Javascript> alert('Unable to load the selected expense line.'); </script>")
        Finally
            ' The reader is closed before its command is disposed. Both fields go back to Nothing
            ' so the Is Nothing checks in the next handler see a clean state.
            If Not dreader Is Nothing Then
                dreader.Close()
                dreader = Nothing
            End If
            If Not cmd Is Nothing Then
                cmd.Dispose()
                cmd = Nothing
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Sends the activity grid's delete command straight to lnkDelete_Click, without first loading
    ''' the row through SelectedIndexChanged.
    ''' </summary>
    Protected Sub gridService_DeleteCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridService.DeleteCommand
        lnkDelete_Click(Nothing, Nothing)
    End Sub
    Private Sub gridExpense_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles GridExpense.Init
        ' The column positions 7 and 8 follow the grid's column order, so moving columns in the
        ' markup means changing these indexes too.
        gf_ApplyDecimalFormatterToGridColumn(New Object() {GridExpense.Columns(7), GridExpense.Columns(8)}, New Object() {"Unit", "Rate"}, False)
    End Sub
#End Region
#Region "SERVICE"
    Private Sub gridService_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridService.Init
        ' Columns 8 and 9 of the activity grid both get the rate format; the same positional rule
        ' applies as in the expense grid.
        gf_ApplyDecimalFormatterToGridColumn(New Object() {gridService.Columns(8), gridService.Columns(9)}, New Object() {"Rate", "Rate"}, False)
    End Sub
    ''' <summary>
    ''' DataGrid raises ItemCommand before SelectedIndexChanged, so ActionSrvc is set before
    ''' gridService_SelectedIndexChanged reads it. Any other argument leaves the previous value in
    ''' place.
    ''' </summary>
    Protected Sub gridService_ItemCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridService.ItemCommand
        Dim sCommandArgument As String
        sCommandArgument = e.CommandArgument.ToString
        If sCommandArgument = "SelectRow" Then
            ViewState("ActionSrvc") = "Select"
        ElseIf sCommandArgument = "DeleteRow" Then
            ViewState("ActionSrvc") = "Delete"
        End If
    End Sub

    Protected Sub gridService_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridService.ItemDataBound

        If e.Item.ItemType = ListItemType.Item Or _
      e.Item.ItemType = ListItemType.EditItem Or _
      e.Item.ItemType = ListItemType.AlternatingItem Then
            If Not e.Item.Cells(0).Text.Replace("&nbsp;", "").Trim = "" Then
                CType(e.Item.FindControl("imgDeleteButtonSrvc"), ImageButton).Attributes.Add("onclick", "javascript: return " + "confirm('Are you sure you want to delete?');")
            Else
                CType(e.Item.FindControl("imgDeleteButtonSrvc"), ImageButton).Enabled = False
            End If
            ' Same permission rule as the expense grid: without the delete right the button is
            ' disabled and gets an explanatory tooltip.
            If Not Session("DeleteRow_Budget") Then
                CType(e.Item.FindControl("imgDeleteButtonSrvc"), ImageButton).Enabled = False
                CType(e.Item.FindControl("imgDeleteButtonSrvc"), ImageButton).ToolTip = "Delete disabled due to security reason,please contact system administrator!!."
            End If
        End If
    End Sub
    ''' <summary>
    ''' The page index is set before the refill. Unlike the expense grid, errors here are caught
    ''' without telling the user.
    ''' </summary>
    Protected Sub gridService_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles gridService.PageIndexChanged
        Try
            gridService.CurrentPageIndex = e.NewPageIndex
            fp_FillServiceGrid()
        Catch ex As Exception
        Finally
        End Try
    End Sub
    ''' <summary>
    ''' Works like the expense select handler but for BudgetActivity. It does no markup or tax
    ''' conversion; the rates are copied as text.
    ''' </summary>
    Private Sub gridService_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles gridService.SelectedIndexChanged
        Dim sDescription As String = ""
        cmdSave.Enabled = False
        lnkSave.Enabled = False
        cmdCancel.Enabled = True
        lnkCancel.Enabled = True
        HideShowCombos()
        fp_ShowHideControls()
        Session("BudgetMode") = "Edit Activity"
        Session("BAID") = gridService.SelectedItem.Cells(0).Text
        ' The activity key is wrapped in braces, while expense keys are compared as plain strings.
        sSql = "Select * from BudgetActivity where BAID ='{" & CStr(Session("BAID")).Replace("'", "''") & "}' "
        cmd = New OleDbCommand(sSql, Session("cnGlobal"))
        Try
            dreader = cmd.ExecuteReader()
            While dreader.Read
                txtEmp.Text = dreader.Item("EmployeeID") & ""
                ddEmpGroupId.SelectedValue = dreader.Item("EGID") & ""
                txtact.Text = dreader.Item("ActivityID") & ""
                ddAGID.SelectedValue = dreader.Item("AGID") & ""
                txtDesc.Text = dreader.Item("BADescription") & ""
                txtHrs.Text = dreader.Item("BAHours") & ""
                txtRate.Text = dreader.Item("BARate") & ""
                TxtCostRate.Text = dreader.Item("BACostRate") & ""
                txtDone.Text = dreader.Item("PercentComplete") & ""


                ' As with expenses, an RTF memo is turned into plain text, and an empty one is
                ' left empty.
                sDescription = dreader.Item("BAMemo") & ""
                If sDescription <> "" Then
                    sDescription = CRTF2Text(sDescription)
                End If
                txtBudget_ItemMemo.Text = sDescription
                txtTax1.Text = dreader.Item("BATax1_Rate") & ""
                txtTax2.Text = dreader.Item("BATax2_Rate") & ""
                txtTax3.Text = dreader.Item("BATax3_Rate") & ""
                TxtOther1.Text = dreader.Item("Other1") & ""
                TxtOther2.Text = dreader.Item("Other2") & ""
                TxtOther3.Text = dreader.Item("Other3") & ""
                Try
                    If gf_ValidateCustomFields(TxtOther1, TxtOther2, TxtOther3, ViewState("Other1TypeBudgetActivity"), ViewState("Other2TypeBudgetActivity"), ViewState("Other3TypeBudgetActivity"), Page, True) = False Then
                    End If
                Catch ex As Exception
                End Try
            End While
            imgaddAct.Enabled = Session("AllowUpdate_Budget")
            lnkAddNewAct.Enabled = Session("AllowUpdate_Budget")
            btnService.Enabled = True
            ' ActionSrvc comes from gridService_ItemCommand, so a click on the row's delete button
            ' sends the loaded record on to lnkDelete_Click.
            If ViewState("ActionSrvc") = "Delete" Then
                lnkDelete_Click(Nothing, Nothing)
            Else
                HideControls("Hide Grid", "Edit")
                cmdUpdate.Enabled = Session("AllowUpdate_Budget")
                lnkUpdate.Enabled = Session("AllowUpdate_Budget")

            End If

        Catch ex As Exception
            Page.ClientScript.RegisterClientScriptBlock(GetType(Budget), "Error Message", "<script language=Javascript> alert('Unable to load the selected activity line.'); </script>")
        Finally
            If Not dreader Is Nothing Then
                dreader.Close()
                dreader = Nothing
            End If
            If Not cmd Is Nothing Then
                cmd.Dispose()
                cmd = Nothing
            End If
        End Try
    End Sub
#End Region
    ''' <summary>
    ''' A display of "block" means the edit panel is open, so the first close only hides it and a
    ''' second close leaves the page.
    ''' </summary>
    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClose.Click
        If pnlEditPanel.Style.Item("display").ToLower = "block" Then
            HideControls("Hide Edit Panel", "Edit")
        Else
            fp_NavigateToHome()
        End If
    End Sub
    Private Sub lnkClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkClose.Click
        If pnlEditPanel.Style.Item("display").ToLower = "block" Then
            HideControls("Hide Edit Panel", "Edit")
        Else
            fp_NavigateToHome()
        End If
    End Sub
    ''' <summary>
    ''' Clears the cached table and the page's session keys, and stops scroll-position restore
    ''' before handing navigation to the client script.
    ''' </summary>
    Private Sub fp_NavigateToHome()
        dt = Nothing
        fp_KillSessionVariables()
        MaintainScrollPositionOnPostBack = False
        ' A page opened with BgtCalledFrm=Estimate calls LogoutNavigator(true) and returns early,
        ' so the second script block is not registered.
        If Request.Params("BgtCalledFrm") <> Nothing Then
            If Request.Params("BgtCalledFrm") = "Estimate" Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(Budget), "Alert Message", "<script language=Javascript> LogoutNavigator(true); </script>")
                Exit Sub
            End If
        End If
        Page.ClientScript.RegisterClientScriptBlock(GetType(Budget), "Alert Message", "<script language=Javascript> LogoutNavigator(); </script>")
    End Sub
    ''' <summary>
    ''' Removes the budget's sort state, cached SQL, record keys, edit mode, permission flags and
    ''' cached tables, so reopening the page starts without the previous budget's state.
    ''' </summary>
    Private Sub fp_KillSessionVariables()
        Session.Remove("fs_BudgExpOrderBy")
        Session.Remove("fs_BudgServOrderBy")
        Session.Remove("ls_BudgExpSql")
        Session.Remove("BudgetMode")
        Session.Remove("BEID")
        Session.Remove("BAID")
        Session.Remove("BudgetID")
        Session.Remove("BudgGridExp_LastSortField")
        Session.Remove("BudgGridExp_LastSortOrder")
        Session.Remove("BudgGridServ_LastSortOrder")
        Session.Remove("BudgGridServ_LastSortField")
        Session.Remove("ls_BudgServSql")
        Session.Remove("AllowToUse_Budget")
        Session.Remove("AllowToUse_Budget")
        Session.Remove("AllowUpdate_Budget")
        Session.Remove("AllowDelete_Budget")
        Session.Remove("AllowAddNew_Budget")
        Session.Remove("DeleteRow_Budget")
        Session.Remove("AllowReadUpdateDelete_Budget")
        Session.Remove("AllowPrint_Budget")
        Session.Remove("AllowUpdateApproved_Budget")
        Session.Remove("ServiceTb")
        Session.Remove("ExpenseTb")
    End Sub
    ''' <summary>
    ''' The image button and the link both run fp_UpdateBudget, so an update behaves the same
    ''' whichever one is clicked.
    ''' </summary>
    Private Sub cmdUpdate_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdUpdate.Click
        fp_UpdateBudget()
    End Sub
    Private Sub lnkUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkUpdate.Click
        fp_UpdateBudget()
    End Sub

End Class
