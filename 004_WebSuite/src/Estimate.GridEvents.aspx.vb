' Runs the expense and service grids of the estimate page: loading and totalling expense lines,
' paging both grids, loading a chosen line into the shared edit panel, and closing or updating the
' estimate. A grid's ItemCommand records in ViewState whether the row was picked to select or to
' delete, and the SelectedIndexChanged handler that follows reads that flag. The handlers share
' Session state: the connection, the chosen BEID or BAID, the edit mode, permission flags and
' cached tables. The sort clause and report query are also kept there, and the close path removes
' them all.
#Region "  NameSpace  "

Imports System
Imports System.Data
Imports System.Web.UI
Imports System.Data.OleDb
Imports System.Web.UI.WebControls

#End Region

Partial Public Class Estimate
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Page-level command and reader objects are reused by several handlers; each handler closes
    ''' the reader in its Finally block and sets it to Nothing so the next handler starts from a
    ''' clean check.
    ''' </summary>
    Private sSql As String
    Private dt As DataTable
    Private cmd As OleDbCommand
    Private dreader As OleDbDataReader
    ''' <summary>
    ''' Holds the grand total of all expense lines, taken over every row of the estimate and not
    ''' just the visible page.
    ''' </summary>
    Private totalLab As Double

    Protected WithEvents imgaddExp As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkAddNewExp As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents imgaddAct As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkAddNewAct As Global.System.Web.UI.WebControls.LinkButton

#Region " Fill Expense Grid"

    ''' <summary>
    ''' Binds one page of expenses using custom paging, then reads every expense row of the estimate
    ''' to total them. Any exception is swallowed, leaving the grid and total as they were.
    ''' </summary>
    Private Sub fp_FillExpenseGrid()

        Dim ln_TotalRecords As Integer
        Dim ln_TotUnits As Double
        Dim ln_BEUnits As Double
        Dim ln_BEAmt As Double
        Dim ln_BEMarkup As Double
        Dim lintTax1Rate As Double
        Dim lintTax2Rate As Double
        Dim lintTax3Rate As Double
        Dim ll_TotalTax1Rate As Double = 0
        Dim ll_TotalTax2Rate As Double = 0
        Dim ll_TotalTax3Rate As Double = 0
        Dim ll_MarkupRate As Double = 0

        ''''''''''''''''''''''''''''''''''''''''''''''
        'Get total number of records in the table
        Try
            ' The row count drives the grid's pager through VirtualItemCount, because only one
            ' page of rows is bound at a time.
            Dim cmdExpCount As New Data.OleDb.OleDbCommand("Select COUNT(*) FROM BudgetExpense where BudgetID = ?;", Session("cnGlobal"))
            cmdExpCount.Parameters.AddWithValue("BudgetID", ddEstimateId.SelectedValue.ToString)
            If Not IsDBNull(cmdExpCount.ExecuteScalar) Then
                ln_TotalRecords = CInt(cmdExpCount.ExecuteScalar)
            End If
            cmdExpCount.Dispose()

            ''''''''''''''''''''''''''''''''''''''''
            'Grab the page of records.
            GridExpense.VirtualItemCount = ln_TotalRecords
            ' This query is built by concatenation, so single quotes in the estimate id are
            ' doubled to keep the literal intact.
            sSql = "Select BEID, ExpID,BEDescription,BEUnits,BEAmt,BEMarkup,BETax1_Rate,BETax2_Rate,BETax3_Rate,PercentComplete from BudgetExpense where BudgetID ='" & ddEstimateId.SelectedValue.ToString.Replace("'", "''") & "'"

            'Store SQL query in session for pulling total query on reporting 
            Session("ls_EstExpSql") = sSql

            ' The stored sort clause is appended verbatim, so it must carry its own leading space
            ' and ORDER BY keyword; with none set, the newest lines come first.
            If Session("fs_EstExpOrderBy") <> "" Then
                sSql = sSql & Session("fs_EstExpOrderBy")
            Else
                sSql = sSql & " ORDER BY LastUpdated DESC"
            End If

            ' Passes the grid's current page index and 10, with the session's maximum record
            ' setting, so the table holds only the requested page.
            dt = mdlGProc.gf_GetDataTable(Session("cnGlobal"), sSql, CShort(GridExpense.CurrentPageIndex), 10, CInt(Session("MaximumRecords")), False)

            ' The page table is cached in Session under EstimateExpTb, which the close path
            ' removes.
            Session("EstimateExpTb") = dt
            Call mdlGProc.BindGrid(GridExpense, dt)

            ''''''''''''''''''''''''''''''''''''''''''
            'This collects the total amount for all the expenses and sets the value in the txtExpTotal textbox
            sSql = "Select BEUnits,BEAmt,BEMarkup,BETax1_Rate,BETax2_Rate,BETax3_Rate from BudgetExpense where BudgetID = ?"
            cmd = New Data.OleDb.OleDbCommand(sSql, Session("cnGlobal"))
            cmd.Parameters.AddWithValue("BudgetID", ddEstimateId.SelectedValue.ToString)

            dreader = cmd.ExecuteReader
            Do While dreader.Read
                ' Appending an empty string turns DBNull into text before CDbl converts it.
                ln_BEUnits = CDbl(dreader.Item("BEUnits") & "")
                ln_BEAmt = CDbl(dreader.Item("BEAmt") & "")
                ln_BEMarkup = CDbl(dreader.Item("BEMarkup") & "")
                lintTax1Rate = CDbl(dreader.Item("BETax1_Rate") & "")
                lintTax2Rate = CDbl(dreader.Item("BETax2_Rate") & "")
                lintTax3Rate = CDbl(dreader.Item("BETax3_Rate") & "")

                If Not IsDBNull(ln_BEMarkup) Then
                    ll_MarkupRate = ln_BEMarkup / 100
                End If

                If Not IsDBNull(lintTax1Rate) Then
                    ll_TotalTax1Rate = (lintTax1Rate / 100)
                End If

                If Not IsDBNull(lintTax2Rate) Then
                    ll_TotalTax2Rate = (lintTax2Rate / 100)
                End If

                If Not IsDBNull(lintTax3Rate) Then
                    ll_TotalTax3Rate = (lintTax3Rate / 100)
                End If

                ' Markup is applied to the base cost first, then the three tax rates are added
                ' together and applied once. For example, 2 units at 50 with 10 markup and taxes
                ' of 5, 0 and 0 give 2 * 50 * 1.1 * 1.05 = 115.5.
                ln_BEAmt = ln_BEUnits * ln_BEAmt * (1 + ll_MarkupRate) * (1 + ll_TotalTax1Rate + ll_TotalTax2Rate + ll_TotalTax3Rate)
                ln_TotUnits += ln_BEAmt
            Loop

            totalLab = ln_TotUnits

            ' The total is shown as currency with the decimal places set in mdlGProc.
            txtExpTotal.Text = FormatCurrency(ln_TotUnits, mdlGProc.gs_DecimalPlacesForAmounts)

            Call fp_FillAmtGridColumn("Expenses")
            fp_SetLineItemDeleteSecuirty(GridExpense)
        Catch
        Finally
            If Not (dreader Is Nothing) Then
                dreader.Close()
                dreader = Nothing
            End If
        End Try

    End Sub

    ''' <summary>
    ''' For a select click, the DataGrid raises ItemCommand before SelectedIndexChanged, so the flag
    ''' set here is already in ViewState when the selection handler decides between editing and
    ''' deleting.
    ''' </summary>
    Protected Sub GridExpense_ItemCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles GridExpense.ItemCommand

        Select Case e.CommandArgument.ToString

            Case "SelectRow"
                Me.ViewState("ActionExpense") = "Select"

            Case "DeleteRow"
                Me.ViewState("ActionExpense") = "Delete"

        End Select
    End Sub

    Protected Sub GridExpense_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles GridExpense.ItemDataBound
    End Sub

    ''' <summary>
    ''' With custom paging the bound table holds only one page, so changing page must refetch from
    ''' the database rather than rebind cached data.
    ''' </summary>
    Protected Sub GridExpense_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles GridExpense.PageIndexChanged
        Try
            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            'Set Current page index to new page selected by user.
            GridExpense.CurrentPageIndex = e.NewPageIndex

            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            'Databind again based on user's selection.
            Call fp_FillExpenseGrid()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Loads the selected expense into the shared edit controls and sets the session mode to Edit
    ''' Expense. The same text boxes are also used for services, so the mode tells later code which
    ''' table is being edited.
    ''' </summary>
    Private Sub GridExpense_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles GridExpense.SelectedIndexChanged
        Dim ls_Memo As String = ""

        cmdSave.Enabled = False
        lnkSave.Enabled = False

        cmdCancel.Enabled = True
        lnkCancel.Enabled = True

        ' ''''''''''''''''''''''''''''''''''''''''''''
        'Show/Hide Panels
        fp_ShowHideControls()

        Session("EstimateMode") = "Edit Expense"
        ' The first cell of the selected row must hold the BEID, because that key is used both for
        ' the query below and for later edits or deletes.
        Session("BEID") = GridExpense.SelectedItem.Cells(0).Text

        ''''''''''''''''''''''''''''''''''''''''''''
        'Read values to respective fields
        sSql = "Select * from BudgetExpense where BEID = ?"
        cmd = New Data.OleDb.OleDbCommand(sSql, Session("cnGlobal"))
        cmd.Parameters.AddWithValue("BEID", Session("BEID"))

        Try
            dreader = cmd.ExecuteReader
            Do While dreader.Read

                ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                'Fill Controls with values.
                ' ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                'Fill Expense Id
                txtExp.Text = dreader.Item("ExpID") & ""

                'Description
                txtDesc.Text = dreader.Item("BEDescription") & ""

                'Unit
                txtUnit.Text = dreader.Item("BEUnits") & ""

                'Cost
                txtCost.Text = dreader.Item("BEAmt") & ""

                'Markup
                txtMU.Text = dreader.Item("BEMarkup") & ""

                'Tax1
                txtTax1.Text = dreader.Item("BETax1_Rate") & ""

                'Tax2
                txtTax2.Text = dreader.Item("BETax2_Rate") & ""

                'Tax3
                txtTax3.Text = dreader.Item("BETax3_Rate") & ""

                'Percent Completed
                txtDone.Text = dreader.Item("PercentComplete") & ""

                'Memo
                ls_Memo = dreader.Item("BEMemo") & ""


                If ls_Memo <> "" Then
                    ' The memo is converted by CRTF2Text only when there is stored text.
                    ls_Memo = CRTF2Text(ls_Memo)
                End If

                txtEstimateItemMemo.Text = ls_Memo

                TxtOther1.Text = dreader.Item("Other1") & ""
                TxtOther2.Text = dreader.Item("Other2") & ""
                TxtOther3.Text = dreader.Item("Other3") & ""

                'Validate Custom Fields
                Try
                    ' The result is ignored, so only the call's own effects on the custom field
                    ' boxes and page matter here; any exception from it is dropped so the rest of
                    ' the row still loads.
                    If Not gf_ValidateCustomFields(TxtOther1, TxtOther2, TxtOther3, Me.ViewState("Other1TypeEstimateExpense"), Me.ViewState("Other2TypeEstimateExpense"), Me.ViewState("Other3TypeEstimateExpense"), Me.Page, True) Then
                    End If
                Catch ex As Exception

                End Try
            Loop

            Dim lnTax1Rate As Double
            Dim lnTax2Rate As Double
            Dim lnTax3Rate As Double
            Dim ln_BEMarkup As Double

            ' An empty markup or tax box counts as zero; otherwise the percentage is divided by
            ' 100, so 8 becomes 0.08.
            If txtMU.Text <> "" Then
                ln_BEMarkup = CDbl(txtMU.Text) / 100
            Else
                ln_BEMarkup = 0
            End If

            If txtTax1.Text <> "" Then
                lnTax1Rate = CDbl(txtTax1.Text) / 100
            Else
                lnTax1Rate = 0
            End If

            If txtTax2.Text <> "" Then
                lnTax2Rate = CDbl(txtTax2.Text) / 100
            Else
                lnTax2Rate = 0
            End If

            If txtTax3.Text <> "" Then
                lnTax3Rate = CDbl(txtTax3.Text) / 100
            Else
                lnTax3Rate = 0
            End If

            ' The add controls follow the session's update permission, converted implicitly to
            ' Boolean.
            imgaddExp.Enabled = Session("AllowUpdate_Estimate")
            lnkAddNewExp.Enabled = Session("AllowUpdate_Estimate")
            lnkExpenses.Enabled = True

            ' A delete click reuses the selection path to load the row and then calls
            ' lnkDelete_Click with no sender or event args, so that handler must not depend on
            ' them.
            If Me.ViewState("ActionExpense") = "Delete" Then
                lnkDelete_Click(Nothing, Nothing)
            Else
                'Hide/Show Controls
                Call HideControls("Hide Grid")
            End If
        Catch ex As Exception
        Finally
            If Not (dreader Is Nothing) Then
                dreader.Close()
                dreader = Nothing
            End If
        End Try

    End Sub

    Private Sub gridExpense_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles GridExpense.Init
        ' Columns 4 and 5 are paired with the Unit and Cost formats by position, so the indexes
        ' must stay in step with the grid's column layout.
        gf_ApplyDecimalFormatterToGridColumn(New Object() {GridExpense.Columns(4), GridExpense.Columns(5)}, New Object() {"Unit", "Cost"}, False)
    End Sub

#End Region

#Region "Fill Service Grid"

    Private Sub gridService_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridService.Init
        ' Column 5 is formatted as a Rate; the index must match the service grid's column order.
        gf_ApplyDecimalFormatterToGridColumn(New Object() {gridService.Columns(5)}, New Object() {"Rate"}, False)
    End Sub

    Protected Sub gridService_ItemCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridService.ItemCommand

        Select Case e.CommandArgument.ToString

            Case "SelectRow"
                Me.ViewState("ActionSrvc") = "Select"

            Case "DeleteRow"
                Me.ViewState("ActionSrvc") = "Delete"
        End Select

    End Sub

    Protected Sub gridService_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridService.ItemDataBound
    End Sub

    ''' <summary>
    ''' Like the expense grid, changing page refetches the service rows because only the current
    ''' page is bound.
    ''' </summary>
    Protected Sub gridService_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles gridService.PageIndexChanged
        Try

            gridService.CurrentPageIndex = e.NewPageIndex

            Call fp_FillServiceGrid()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Mirrors the expense selection for activity rows: it stores the first cell as BAID, sets the
    ''' mode to Edit Activity and fills the shared edit controls. A recorded delete action is then
    ''' routed to lnkDelete_Click.
    ''' </summary>
    Private Sub gridService_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridService.SelectedIndexChanged
        Dim ls_Memo As String = ""

        cmdSave.Enabled = False
        lnkSave.Enabled = False

        cmdCancel.Enabled = True
        lnkCancel.Enabled = True

        ' ''''''''''''''''''''''''''''''''''''''''''''
        'Show/Hide Panels
        fp_ShowHideControls()

        Session("EstimateMode") = "Edit Activity"
        Session("BAID") = gridService.SelectedItem.Cells(0).Text
        ''''''''''''''''''''''''''''''''''''''''''''
        'Read values to respective fields
        sSql = "Select * from BudgetActivity where BAID = ? "
        cmd = New Data.OleDb.OleDbCommand(sSql, Session("cnGlobal"))
        cmd.Parameters.AddWithValue("BAID", Session("BAID"))

        Try
            dreader = cmd.ExecuteReader
            Do While dreader.Read
                ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                'Activity ID (Project/Est/Actual Model)
                txtact.Text = dreader.Item("ActivityID") & ""

                txtDesc.Text = dreader.Item("BADescription") & ""
                txtHrs.Text = dreader.Item("BAHours") & ""
                txtRate.Text = dreader.Item("BARate") & ""
                txtDone.Text = dreader.Item("PercentComplete") & ""

                'Memo
                ls_Memo = dreader.Item("BAMemo") & ""
                If ls_Memo <> "" Then
                    ls_Memo = CRTF2Text(ls_Memo)
                End If
                txtEstimateItemMemo.Text = ls_Memo

                TxtOther1.Text = dreader.Item("Other1") & ""
                TxtOther2.Text = dreader.Item("Other2") & ""
                TxtOther3.Text = dreader.Item("Other3") & ""

                'Validate Custom Fields
                Try
                    If Not gf_ValidateCustomFields(TxtOther1, TxtOther2, TxtOther3, Me.ViewState("Other1TypeEstimateActivity"), Me.ViewState("Other2TypeEstimateActivity"), Me.ViewState("Other3TypeEstimateActivity"), Me.Page, True) Then
                    End If
                Catch ex As Exception

                End Try
            Loop

            imgaddAct.Enabled = Session("AllowUpdate_Estimate")
            lnkAddNewAct.Enabled = Session("AllowUpdate_Estimate")
            lnkservices.Enabled = True

            If Me.ViewState("ActionSrvc") = "Delete" Then
                lnkDelete_Click(Nothing, Nothing)
            Else
                'Hide/Show Controls
                Call HideControls("Hide Grid")
            End If
        Catch ex As Exception
        Finally
            If Not (dreader Is Nothing) Then
                dreader.Close()
                dreader = Nothing
            End If
        End Try

    End Sub

#End Region

#Region " Close Page"

    ''' <summary>
    ''' When the edit panel is shown as a block, closing only hides the panel and keeps the user on
    ''' the estimate; otherwise it leaves the page.
    ''' </summary>
    Private Sub cmdClose_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClose.Click
        If pnlEditPanel.Style.Item("display").ToLower = "block" Then
            HideControls("Hide Edit Panel")
        Else
            fp_NavigateToHome()
        End If
    End Sub

    Private Sub lnkClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkClose.Click
        If pnlEditPanel.Style.Item("display").ToLower = "block" Then
            HideControls("Hide Edit Panel")
        Else
            fp_NavigateToHome()
        End If
    End Sub

#End Region

#Region " Navigate To Home "

    ''' <summary>
    ''' Clears the page's cached state before leaving. EstimateMode is set to an empty string after
    ''' the removal, so the key remains present but blank.
    ''' </summary>
    Private Sub fp_NavigateToHome()
        dt = Nothing
        fp_KillSessionVariables()
        Session("EstimateMode") = ""
        MaintainScrollPositionOnPostBack = False

        ' When the page was opened from the budget screen, LogoutNavigator gets true; every other
        ' caller gets the call with no argument. Both branches register under the same type and
        ' key, so only one script block is emitted.
        If Request.Params("EstCalledFrm") <> Nothing AndAlso Request.Params("EstCalledFrm") = "Budget" Then
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Estimate), "Alert Message", "<script language=Javascript> LogoutNavigator(true); </script>")
        Else
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Estimate), "Alert Message", "<script language=Javascript> LogoutNavigator(); </script>")
        End If
    End Sub

#End Region

#Region " Kill Session variables"

    ''' <summary>
    ''' Removes the sort clauses, stored report queries, edit mode, selected row ids, permission
    ''' flags and cached grid tables, so the next visit to the estimate starts without any of them.
    ''' </summary>
    Private Sub fp_KillSessionVariables()

        Session.Remove("fs_EstExpOrderBy")
        Session.Remove("fs_EstServOrderBy")
        Session.Remove("ls_EstServSql")
        Session.Remove("ls_EstExpSql")
        Session.Remove("EstimateMode")
        Session.Remove("BEID")
        Session.Remove("BAID")
        Session.Remove("EstGridExp_LastSortField")
        Session.Remove("EstGridExp_LastSortOrder")
        Session.Remove("EstGridServ_LastSortOrder")
        Session.Remove("EstGridServ_LastSortOrder")
        Session.Remove("AllowToUse_Estimate")
        Session.Remove("AllowUpdate_Estimate")
        Session.Remove("AllowDelete_Estimate")
        Session.Remove("DeleteRow_Estimate")
        Session.Remove("AllowReadUpdateDelete_Estimate")
        Session.Remove("AllowPrint_Estimate")
        Session.Remove("AllowUpdateApproved_Estimate")
        Session.Remove("EstimateServTb")
        Session.Remove("EstimateExpTb")


    End Sub

#End Region

#Region " Update Estimate "

    ''' <summary>
    ''' The image button and the text link both run the same update routine.
    ''' </summary>
    Private Sub cmdUpdate_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdUpdate.Click
        Call fp_UpdateEstimate()
    End Sub

    Private Sub lnkUpdate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkUpdate.Click
        Call fp_UpdateEstimate()
    End Sub

#End Region

End Class
