' Lists expense codes in a paged grid and switches the page to an edit panel for one chosen code.
' fp_fillExpenseGrid builds a count query and a select query, then binds one page through
' BindGrid. When security applies, both queries keep only codes the user is assigned in
' EmployeeControl, and when ExpenseStatus is 0 they keep only active codes. Selecting a row loads
' that record into session, copies the session values into the form with fp_SwapSessionVariables
' and fills the account dropdowns. Session holds the connection, the built SQL and the field
' values, while ViewState holds the edit mode and the usage count found before a delete.
Imports System
Imports System.Data
Imports System.Data.OleDb
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Data.SqlClient


Partial Public Class ExpenseCodes
    Inherits System.Web.UI.Page

#Region "Declarations"

#End Region

#Region "fp_ControlAttributes"

    ''' <summary>
    ''' Wires the browser-side handlers for the edit form and list toolbar, resets the search box to
    ''' its grey hint text and hides the edit panels so the page starts on the list.
    ''' </summary>
    Private Sub fp_ControlAttributes()

        txtExpCost.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtExpCost.Attributes.Add("onkeypress", "javascript:return NumericOnly(event);")
        ' Only the cost field's blur handler is given the rate decimal-place setting; the tax
        ' fields pass just their control name.
        txtExpCost.Attributes.Add("onblur", "javascript:RatesEdited('txtExpCost','" & gs_DecimalPlacesForRates & "');")
        txtExpMark.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtExpMark.Attributes.Add("onblur", "javascript:markupValid(this)")
        txtExpTax1.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtExpTax1.Attributes.Add("onblur", "javascript:RatesEdited('txtExpTax1')")
        txtExpTax1.Attributes.Add("onkeypress", "javascript:return NumericOnly(event);")
        txtExpTax2.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtExpTax2.Attributes.Add("onblur", "javascript:RatesEdited('txtExpTax2')")
        txtExpTax2.Attributes.Add("onkeypress", "javascript:return NumericOnly(event);")
        txtExpTax3.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtExpTax3.Attributes.Add("onblur", "javascript:RatesEdited('txtExpTax3')")
        txtExpTax3.Attributes.Add("onkeypress", "javascript:return NumericOnly(event);")
        txtExpPurchaseTax.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtExpPurchaseTax.Attributes.Add("onblur", "javascript:RatesEdited('txtExpPurchaseTax')")
        txtExpPurchaseTax.Attributes.Add("onkeypress", "javascript:return NumericOnly(event);")
        lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/expense_lists.htm',false)")
        lnkHelpEditPanel.Attributes.Add("href", "javascript:DisplayHelp('/Expense_Details.htm',false)")
        ' The batch screen gets the selected IDs from the hidSelectedRow hidden field, escaped for
        ' the query string; the trailing return false keeps the button from posting back.
        cmdChange.Attributes.Add("onclick", "javascript:OpenBatchScreen('../ExpenseCode/ExpenseCodesBatchChange.aspx?EIDs=' + escape(document.getElementById('hidSelectedRow').value),'ExpenseCodesBatchChange',550,300,0); return false;")
        lnkChange.Attributes.Add("onclick", "javascript:OpenBatchScreen('../ExpenseCode/ExpenseCodesBatchChange.aspx?EIDs=' + escape(document.getElementById('hidSelectedRow').value),'ExpenseCodesBatchChange',550,300,0); return false;")
        txtExpCode.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtExpSub.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtExpDesc.Attributes.Add("onblur", "javascript:CleanString(this)")
        ' Typing in the default group box sets skipWarning and asks GetItems for matches from
        ' ExpenseGroupDataTable; the browser's own autocomplete is turned off so it does not cover
        ' the match list.
        txtExpenseDefaultGroup.Attributes.Add("onkeyup", "javascript:skipWarning='true';GetItems(this,event,'ExpenseGroupDataTable','false');")
        txtExpenseDefaultGroup.Attributes.Add("autocomplete", "off")
        txtExpenseDefaultGroup.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtExpenseDefaultGroup')")
        imgLstDefaultGroup.Attributes.Add("OnClick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=8&ReqObj=0&reqtextbxName=txtExpenseDefaultGroup&flts=True','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();")
        txtExpMemo.Attributes.Add("onblur", "javascript:CleanStringMemoNotes(this)")


        txtExpCode.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txtExpSub.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txtExpDesc.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txtExpMemo.Attributes.Add("onkeypress", "javascript:return AlphaNumericMemoOnly(event)")

        txtFind.Attributes.Add("onclick", "javascript:changeColor(this);")
        txtFind.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtFind.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        ' The hint text and grey colour are reapplied each time this runs, so any typed search
        ' text is replaced by "Search ID".
        txtFind.Text = "Search ID"
        txtFind.ForeColor = System.Drawing.Color.LightGray
        cmdGroup.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../Groups/GroupingMain.aspx?VWBY=Expense','Expense','status=0,top=230,left=212,toolbar=0,height=640,scrollbars=0,resizable=0, width=805');Nwnd.focus();return false;")
        lnkGroup.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../Groups/GroupingMain.aspx?VWBY=Expense','Expense','status=0,top=230,left=212,toolbar=0,height=640,scrollbars=0,resizable=0, width=805');Nwnd.focus();return false;")
        ' The timestamp is inserted using the session's short date-time pattern, so its format
        ' follows the user's settings.
        memoTimeStamp.Attributes.Add("OnClick", "javascript:insertTimeStamp('txtExpMemo','" & Session("ShortDateTimePattern") & "');")

        ' Make Sure the Exp Codes Nav Panel is Disabled
        pnlTBNew.Style.Add("display", "none")
        ' Both panels stay hidden until gridExp_SelectedIndexChanged sets them to display block.
        pnlDataEntry.Style.Add("display", "none")

    End Sub
#End Region

#Region "fp_fillExpenseGrid"
    ''' <summary>
    ''' Counts the visible expense rows, sets the grid's paging values, builds and stores the select
    ''' SQL in session, then fetches and binds the page given by PageNumber, which is zero-based.
    ''' </summary>
    Private Sub fp_fillExpenseGrid(Optional ByVal PageNumber As Integer = 0, _
                                   Optional ByVal IsUpdate As Boolean = False)

        Try
            Dim o_SQLCmd_Count As OleDbCommand
            Dim r_CountSQL As String
            Dim RecordCount As Integer
            Dim s_FinalSQL As String
            Dim o_OrderBy As String


            r_CountSQL = "SELECT COUNT(*) FROM Expense "

            ' The EmployeeControl join applies only when employee control is not skipped, security
            ' is on and the user is not SUPERVISOR; it keeps expenses whose ExpID is one of the
            ' user's ControlType 3 entries.
            If Session("giEC_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                ' Single quotes in the user ID are doubled, so an ID of a'b is sent as 'a''b'.
                r_CountSQL += " INNER JOIN (SELECT ControlID FROM EmployeeControl " & _
                                                "WHERE  ControlType = 3 " & _
                                                "AND EmployeeControl.EmployeeID = '" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') EC "
                r_CountSQL += " ON Expense.ExpID = EC.ControlID "
            End If

            ' An ExpenseStatus of 0 limits the list to active codes; any other value counts
            ' inactive codes as well.
            If Session("ExpenseStatus") = 0 Then
                r_CountSQL += " WHERE IsInActive=0 "
            End If

            o_SQLCmd_Count = New OleDbCommand(r_CountSQL, CType(Session("cnGlobal"), OleDbConnection))
            ' ExecuteScalar runs twice, once for the DBNull test and once for the value; a DBNull
            ' result makes the count 1 rather than 0.
            If Not IsDBNull(o_SQLCmd_Count.ExecuteScalar) Then
                RecordCount = o_SQLCmd_Count.ExecuteScalar
            Else
                RecordCount = 1
            End If
            o_SQLCmd_Count.Dispose()
            o_SQLCmd_Count = Nothing

            ' The grid gets the full row count, page size and page index. For example, 45 rows at
            ' 20 per page gives page indexes 0 to 2.
            gridExp.VirtualItemCount = RecordCount
            gridExp.PageSize = CType(Me.ddRows.SelectedValue(), Integer)
            gridExp.CurrentPageIndex = PageNumber

            ' A count of 0 does not hide the grid; visibility is only ever switched on here.
            If RecordCount > 0 Then
                gridExp.Visible = True
            End If


            ' Both branches build the same join rules as the count query, so the list matches the
            ' count; only the status-0 branch adds the IsInActive filter.
            If Session("ExpenseStatus") = 0 Then
                r_CountSQL = "SELECT * FROM Expense "
                If Session("giEC_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                    r_CountSQL += " INNER JOIN (SELECT ControlID FROM EmployeeControl " &
                                    "WHERE  ControlType = 3 " &
                                    "AND EmployeeControl.EmployeeID = '" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') EC "
                    r_CountSQL += " ON Expense.ExpID = EC.ControlID "
                End If

                r_CountSQL += " WHERE IsInActive=0 "
            Else
                r_CountSQL = "SELECT * FROM Expense "
                If Session("giEC_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                    r_CountSQL += " INNER JOIN (SELECT ControlID FROM EmployeeControl " &
                                    "WHERE  ControlType = 3 " &
                                    "AND EmployeeControl.EmployeeID = '" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') EC "
                    r_CountSQL += " ON Expense.ExpID = EC.ControlID "
                End If
            End If

            ' The select is stored without ORDER BY, so a different sort can be appended to it
            ' later.
            Session("fs_ExpSelect") = r_CountSQL

            ' A sort saved in fs_ExpOrderBy wins; otherwise the most recently updated codes come
            ' first.
            If Session("fs_ExpOrderBy") <> "" Then
                o_OrderBy = CType(Session("fs_ExpOrderBy"), String)
            Else
                o_OrderBy = " ORDER BY LastUpdated DESC"
            End If

            s_FinalSQL = r_CountSQL & o_OrderBy & ";"


            Session("fs_ExpsSQL") = s_FinalSQL

            ' The stored SQL is passed with the page number, the page size from ddRows and
            ' fs_MaxRecords; the results are kept in the dt field.
            dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), CType(Session("fs_ExpsSQL"), String), CShort(PageNumber), CType(ddRows.SelectedValue, Short), fs_MaxRecords, False)

            ' IsUpdate is only passed on; BindGrid does not read it.
            If (IsUpdate) Then
                BindGrid(gridExp, dt, True)
            Else
                BindGrid(gridExp, dt)
            End If

        Catch
            'Kill Error and Continue
        End Try

    End Sub

#End Region

#Region "fp_BindtheGrid"
    ''' <summary>
    ''' Binds any DataGrid to a table. The data source is cleared first, so the grid takes the new
    ''' table even if the same object was bound before.
    ''' </summary>
    Public Sub BindGrid(ByRef grid As DataGrid, ByRef pTable As DataTable, Optional ByVal IsUpdate As Boolean = False)
        Try
            grid.DataSource = Nothing
            grid.DataSource = pTable
            grid.DataBind()
        Catch
            'Kill the erros and Continue
        End Try
    End Sub
#End Region

#Region "fp_SwapSessionVariables"

    ''' <summary>
    ''' Copies the edit form into session when pSwapFromControls is True, and copies session back
    ''' into the form when it is False.
    ''' </summary>
    Private Sub fp_SwapSessionVariables(ByVal pSwapFromControls As Boolean)

        Try
            If pSwapFromControls Then


                Session("txtExpID") = txtExpID.Text
                Session("txtExpCode") = txtExpCode.Text
                Session("txtExpSub") = txtExpSub.Text
                Session("txtExpDesc") = txtExpDesc.Text
                Session("txtincomeaccountid") = DDIncAccntID.SelectedValue
                Session("txtexpenseaccountid") = DDExpnseAccntID.SelectedValue
                Session("ddexpensetype") = ddExpenseType.SelectedValue
                ' Blank cost and markup are stored as "0", so later reads see a number rather than
                ' an empty string.
                If txtExpCost.Text <> "" Then
                    Session("txtExpCost") = txtExpCost.Text
                Else
                    Session("txtExpCost") = "0"
                End If
                If txtExpMark.Text <> "" Then
                    Session("txtExpMark") = txtExpMark.Text
                Else
                    Session("txtExpMark") = "0"
                End If
                Session("txtExpTax1") = txtExpTax1.Text
                Session("txtExpTax2") = txtExpTax2.Text
                Session("txtExpTax3") = txtExpTax3.Text
                Session("txtExpMemo") = txtExpMemo.Text
                ' CInt of a Boolean in VB gives -1 for True and 0 for False; on the way back any
                ' nonzero value converts to Checked = True.
                Session("chkExpBillable") = CInt(chkExpBillable.Checked)
                Session("chkExpRem") = CInt(chkExpRem.Checked)
                Session("chkExpProd") = CInt(chkExpProd.Checked)
                Session("chkExpInActive") = CInt(chkExpInActive.Checked)

            Else

                ' The account dropdowns are saved above but not restored in this branch;
                ' fp_checkForMissingComboItems sets them from the same session keys.
                txtExpID.Text = Session("txtExpID")
                txtExpCode.Text = Session("txtExpCode")
                txtExpSub.Text = Session("txtExpSub")
                txtExpDesc.Text = Session("txtExpDesc")
                ' Appending "" turns a missing session value into an empty string instead of
                ' Nothing.
                txtExpCost.Text = Session("txtExpCost") & ""
                txtExpMark.Text = Session("txtExpMark")
                txtExpTax1.Text = Session("txtExpTax1")
                txtExpTax2.Text = Session("txtExpTax2")
                txtExpTax3.Text = Session("txtExpTax3")
                chkExpBillable.Checked = Session("chkExpBillable")
                chkExpRem.Checked = Session("chkExpRem")
                chkExpProd.Checked = Session("chkExpProd")
                chkExpInActive.Checked = Session("chkExpInActive")
                txtExpMemo.Text = Session("txtExpMemo")
                ' An empty saved expense type selects value 0.
                ddExpenseType.SelectedValue = IIf(Session("ddexpensetype").ToString() = "", 0, Session("ddexpensetype"))

            End If


        Catch
        End Try

    End Sub

#End Region

#Region "gridExp_DeleteCommand"
    ''' <summary>
    ''' Checks whether the expense in cell 1 of the clicked row appears in ExpenseLog before showing
    ''' a delete prompt. The grid and toolbar are disabled so the user must answer the alert panel
    ''' first.
    ''' </summary>
    Protected Sub gridExp_DeleteCommand(ByVal source As Object, ByVal e As DataGridCommandEventArgs) Handles gridExp.DeleteCommand

        Dim iCount As Integer
        PanelAlert.Visible = True
        pnlTB.Enabled = False
        gridExp.Enabled = False


        Dim oCmd As OleDbCommand
        ' OleDb binds ? parameters by position, so the @ExpID name has no effect on matching.
        oCmd = New OleDbCommand("SELECT COUNT(ExpID) FROM ExpenseLog WHERE ExpID=?;", CType(Session("cnGlobal"), OleDbConnection))
        oCmd.Parameters.AddWithValue("@ExpID", e.Item.Cells(1).Text.Trim)
        Try
            If Not IsDBNull(oCmd.ExecuteScalar) Then
                iCount = oCmd.ExecuteScalar
                ' The usage count is kept in ViewState so it is still available on the next
                ' postback.
                ViewState("TEExpensesCount") = iCount
            End If
        Catch
            'Kill Error and Continue
        Finally
            oCmd.Dispose()
        End Try
        ' If the count query fails, iCount stays 0 and the plain delete prompt is shown.
        If iCount > 0 Then
            lblTextDesc.Text = "You have used one or more " & Session("EC_CustomLabel") & " Type in " & Session("ELCustomLabel") & ".You cannot delete the selected row(s)?"
        Else
            lblTextDesc.Text = "Are you sure you want to delete the selected record?"
        End If
        ' The ID is kept in session so it is still available on later postbacks.
        Session("txtExpID") = e.Item.Cells(1).Text.Trim()

    End Sub

#End Region

#Region "gridExp_PageIndexChanged"
    Protected Sub gridExp_PageIndexChanged(ByVal source As Object, ByVal e As DataGridPageChangedEventArgs) Handles gridExp.PageIndexChanged

        Try
            ' The grid is refilled for the new page, and the selection is cleared so no row from
            ' the previous page stays highlighted.
            gridExp.CurrentPageIndex = e.NewPageIndex
            fp_fillExpenseGrid(e.NewPageIndex)
            gridExp.SelectedIndex = -1
        Catch
            'Kill the error and continue
        End Try

    End Sub

#End Region

#Region "gridExp_SelectedIndexChanged"
    ''' <summary>
    ''' Switches from the list to the edit panel for the selected row and shows Update in place of
    ''' Save, since an existing record is being edited.
    ''' </summary>
    Private Sub gridExp_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridExp.SelectedIndexChanged

        ViewState("Ec_mode") = "Edit"

        ' The record is loaded first because the combo check then reads account IDs from the
        ' session values it sets.
        Call fp_DisplaySelectedRecord()
        Call fp_checkForMissingComboItems()

        ' Make Sure the Exp Codes Nav Panel is Enabled
        pnlDataEntry.Style.Add("display", "block")
        pnlDataEntry.Style.Add("top", "55px")
        pnlTBNew.Style.Add("display", "block")
        pnlTBNew.Style.Add("top", "0px")
        ' Ec_mode is set to Edit at the top of this handler, so this path shows the attachment and
        ' next/previous controls.
        If ViewState("Ec_mode") = "Edit" Then
            cmdLinkFile.Visible = True
            lnkAttachFiles.Visible = True
            cmdNext.Visible = True
            lnkNext.Visible = True
            cmdPrevious.Visible = True
            lnkPrevious.Visible = True
        Else
            cmdLinkFile.Visible = False
            lnkAttachFiles.Visible = False
            cmdNext.Visible = False
            lnkNext.Visible = False
            cmdPrevious.Visible = False
            lnkPrevious.Visible = False
        End If
        ' The list toolbar and grid are hidden so only the edit panel shows.
        pnlTB.Style.Add("display", "none")
        gridExp.Style.Add("display", "none")

        cmdSave.Visible = False
        lnkSave.Visible = False
        cmdUpdate.Visible = True
        lnkUpdate.Visible = True
        ' Refreshes the attachment count for the record now in session.
        fp_GetCount_Attachments()


    End Sub

#End Region

#Region "fp_DisplaySelectedRecord"
    ''' <summary>
    ''' Sets button permissions for editing an existing record, finds its ID and fills the form from
    ''' session.
    ''' </summary>
    Private Sub fp_DisplaySelectedRecord()
        Dim c_Exp As String

        imgCover.Visible = False

        Try
            ' Update, Print and Add New follow the user's rights stored in session; Save stays off
            ' because the record already exists.
            cmdUpdate.Enabled = CType(Session("AllowUpdate_Exp"), Boolean)
            lnkUpdate.Enabled = CType(Session("AllowUpdate_Exp"), Boolean)
            cmdPrint.Enabled = CType(Session("AllowPrint_Exp"), Boolean)
            lnkPrint.Enabled = CType(Session("AllowPrint_Exp"), Boolean)
            cmdAddNew.Enabled = CType(Session("AllowAddNew_Exp"), Boolean)
            lnkAddNew.Enabled = CType(Session("AllowAddNew_Exp"), Boolean)
            cmdSave.Enabled = False
            lnkSave.Enabled = False
            cmdCancel.Enabled = True
            lnkCancel.Enabled = True
            ' Code and sub-code cannot be changed while editing an existing record.
            txtExpSub.Enabled = False
            txtExpCode.Enabled = False
            txtExpDesc.Focus()

            ' An ExpenseID in the query string takes priority over the grid selection, so the page
            ' can open a record directly.
            If Request.QueryString("ExpenseID") Is Nothing Then
                c_Exp = gridExp.SelectedItem.Cells(1).Text
            Else
                c_Exp = Request.QueryString("ExpenseID").ToString
            End If

            ' Make sure Session Vars are set for Linked Files Maint page
            Call fp_ProcessSessionVariables(True, True, c_Exp)
            ' fp_ProcessSessionVariables runs first so the session holds this record's values
            ' before they are copied into the controls.
            Call fp_SwapSessionVariables(False)

        Catch ex As Exception
            'Kill Error and continue

        End Try

    End Sub
#End Region

#Region "fp_checkForMissingComboItems"
    ''' <summary>
    ''' Refills both account dropdowns and then selects the record's saved accounts.
    ''' </summary>
    Private Sub fp_checkForMissingComboItems()

        Dim IncomeAccountID As String
        Dim ExpenseAccountID As String

        Try
            ' The lists are refilled before selection so SelectedValue is applied to the current
            ' items.
            Call fp_FillAccountCombos()

            ' Handle missing combobox items...
            IncomeAccountID = Session("txtincomeaccountid")
            ' A non-empty ID goes to gf_HandleMissingComboItem, which receives the list and the
            ' ID; an empty ID is assigned directly as the selected value.
            If IncomeAccountID <> "" Then
                gf_HandleMissingComboItem(DDIncAccntID, IncomeAccountID)
            Else
                DDIncAccntID.SelectedValue = Session("txtincomeaccountid")
            End If

            ExpenseAccountID = Session("txtexpenseaccountid")
            If ExpenseAccountID <> "" Then
                gf_HandleMissingComboItem(DDExpnseAccntID, ExpenseAccountID)
            Else
                DDExpnseAccntID.SelectedValue = Session("txtexpenseaccountid")

            End If

        Catch ex As Exception
            'Kill error and continue
        End Try

    End Sub
#End Region

End Class
