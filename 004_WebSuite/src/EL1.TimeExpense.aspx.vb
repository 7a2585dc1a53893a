' Helpers for the expense log page, which switches between a list grid and a single-entry panel.
' Both selecting a grid row and the next/previous buttons end in GetExpenseEntryDetails, which
' loads the chosen row into the panel. fp_HideEditPanel decides which controls show in each mode,
' and fp_LockForEdit freezes amounts on locked entries. All database reads go through the shared
' Session("cnGlobal") connection. The currency combo must be filled before
' GetEmployeeVendorCurrency can select an item from it.
Imports System.Data.OleDb
Imports System.Web.UI.WebControls

Partial Public Class EL1

    ''' <summary>Shows the list (True) or the entry panel (False) with the buttons of each mode.</summary>
    Private Sub fp_HideEditPanel(ByVal bln_HideEditPanel As Boolean)
        Dim bEdit As Boolean = Not bln_HideEditPanel
        ' Only the list mode writes ViewMode here, so opening the entry panel leaves the value
        ' that was set before.
        If bln_HideEditPanel Then Session("ViewMode") = "View"
        pnlEdit.Style.Add("display", IIf(bEdit, "block", "none"))
        pnlSelection.Style.Add("display", IIf(bEdit, "none", "block"))
        gridEL.Style.Add("display", IIf(bEdit, "none", "block"))
        lblRows.Style.Add("display", IIf(bEdit, "none", "block"))
        ddRows.Style.Add("display", IIf(bEdit, "none", "block"))
        ' Save, delete, attach, workflow and row-navigation buttons exist only in the entry panel.
        For Each ctl As WebControl In New WebControl() {cmdSave, lnkSave, cmdDelete, lnkDelete, cmdAttachFiles, lnkAttachFiles, cmdWorkFlow, lnkWorkFlow, cmdNext, lnkNext, cmdPrevious, lnkPrevious}
            ctl.Visible = bEdit
        Next
        ' Close, find, submit and the totals checkbox belong only to the list view.
        For Each ctl As WebControl In New WebControl() {cmdClose, lnkClose, cmdFind, lnkFind, cmdSubmit, lnkSubmit, chkShowTotals}
            ctl.Visible = bln_HideEditPanel
        Next
        chkShowControlUnits.Visible = bEdit
        ' Each mode shows at most one side panel: totals in the list when chkShowTotals is
        ' checked, the control-unit summary in the panel when chkShowControlUnits is checked.
        If bln_HideEditPanel Then
            pnlTotal.Style("display") = IIf(chkShowTotals.Checked, "block", "none")
            pnlSummary.Style("display") = "none"
        Else
            pnlTotal.Style("display") = "none"
            pnlSummary.Style("display") = IIf(chkShowControlUnits.Checked, "block", "none")
        End If
    End Sub

    ''' <summary>An entry linked to an invoice (status L) keeps its amounts and project; delete is off.</summary>
    Private Sub fp_LockForEdit(ByVal pIsLocked As Boolean)
        ' The Boolean is written as its text, "True" or "False", for the page to read.
        hdnIsLocked.Value = pIsLocked
        cmdDelete.Enabled = Not pIsLocked
        lnkDelete.Enabled = Not pIsLocked
        ' The view-by choice decides which employee/project box is live, so only that one is
        ' frozen.
        If cmbViewBy.SelectedIndex = 1 Then
            txtEmpProj.ReadOnly = pIsLocked
        Else
            txtEmpProj2.ReadOnly = pIsLocked
        End If
        For Each txt As TextBox In New TextBox() {txtUnits, txtCost, txtMU, txtchgAmt, txtELTax1, txtELTax2, txtELTax3, txtIncomeAccount, txtExpenseAccount}
            txt.ReadOnly = pIsLocked
        Next
        chkBillable.Enabled = Not pIsLocked
        chkApproved.Enabled = Not pIsLocked
        chkELXtra.Enabled = Not pIsLocked
        ' CSS visibility hides the picker icons but keeps their space in the layout.
        For Each img As Image In New Image() {lstcmbEmp1, lstcmbEmp2, lstIncomeAccount, lstExpenseAccount}
            img.Style.Add("visibility", IIf(pIsLocked, "hidden", "visible"))
        Next
    End Sub

    ''' <summary>Expense classifications for the pick list.</summary>
    Sub fp_PopulateClassification()
        ' The table is also stored in Session under Classification.
        fdt_classification = gf_GetClassificationTE_EL("EL")
        Session("Classification") = fdt_classification
        ' Clicking the icon opens the full classification list, which fills txtClassification.
        lstClassification.Attributes.Add("onclick", "javascript:GetFullList('txtBx=" & 31 & "&ReqObj=" & 1 & "&reqtextbxName=txtClassification&flts=True&ShowSupervisor=False&Entrytype=EL','divFullList','txtClassification');")
    End Sub

    ''' <summary>Captions and types (Session Other1..3TypeExpens) of the expense log's custom fields.</summary>
    Private Sub fp_GetCustomLabelAndTypes_CustomFields()
        Dim lblOthers() As Label = {LblExpnsOthr1, LblExpnsOthr2, LblExpnsOthr3}
        Dim i As Integer
        ' Defaults come first, so a field with no CustomLabel row keeps "Custom n:" and an empty
        ' type.
        For i = 1 To 3
            Session("Other" & i & "TypeExpens") = ""
            lblOthers(i - 1).Text = "Custom " & i & ":"
        Next
        Using cmd As New OleDbCommand("SELECT cFieldName, cFieldCaption, cFieldType FROM CustomLabel WHERE cTableName = ?", CType(Session("cnGlobal"), OleDbConnection))
            cmd.Parameters.AddWithValue("@cTableName", "Expense Log")
            Using dr As OleDbDataReader = cmd.ExecuteReader
                While dr.Read()
                    ' IndexOf gives -1 for any other field name, so i becomes 0 and the row is
                    ' skipped. OTHER2 gives 1 + 1 = 2, and the test ignores case.
                    i = Array.IndexOf(New String() {"OTHER1", "OTHER2", "OTHER3"}, (dr("cFieldName") & "").ToUpper) + 1
                    If i > 0 Then
                        ' An empty caption keeps the default label, but the type is still
                        ' recorded.
                        If dr("cFieldCaption") & "" <> "" Then lblOthers(i - 1).Text = dr("cFieldCaption") & ":"
                        Session("Other" & i & "TypeExpens") = dr("cFieldType") & ""
                    End If
                End While
            End Using
        End Using
    End Sub

    ''' <summary>Custom field values checked against their types (numeric, date, currency).</summary>
    Private Function fp_ValidateExpense_CustomFields(ByVal txtOther() As TextBox, ByVal othertype() As String) As Boolean
        ' Boxes and types are passed by position, so both arrays need at least three elements.
        Return gf_ValidateCustomFields(txtOther(0), txtOther(1), txtOther(2), othertype(0), othertype(1), othertype(2), Page)
    End Function

    ''' <summary>Currencies as "CurrencyID|Multiplier|Symbol" items.</summary>
    Private Sub fp_FillCurrencyCombo()
        ddELCurrency.Items.Clear()
        For Each row As DataRow In gf_GetDataTable2(CType(Session("cnGlobal"), OleDbConnection), "SELECT CurrencyID, CurrentMultiplier, CurrencySymbol, Country FROM CurrencyMultiplier ORDER BY Country").Rows
            ddELCurrency.Items.Add(New ListItem(row("Country") & " (" & row("CurrencySymbol") & ")", row("CurrencyID").ToString & "|" & row("CurrentMultiplier") & "|" & row("CurrencySymbol")))
        Next
    End Sub

    ''' <summary>Selects the employee's or vendor's currency and its multiplier.</summary>
    Private Sub GetEmployeeVendorCurrency(ByVal pEmpVenID As String)
        ' Doubling quotes keeps an apostrophe in the ID inside the SQL literal.
        Dim sCurrencyID As String = gf_ExecuteQueryScalar("SELECT CurrencyID FROM Employee WHERE EmployeeID='" & Replace(pEmpVenID, "'", "''") & "';", Session("cnGlobal"))
        ' With no currency on file the current selection and multiplier stay unchanged.
        If sCurrencyID = "" Then Exit Sub
        For Each item As ListItem In ddELCurrency.Items
            ' IDs are compared without braces or case, so "{ab}" matches "AB".
            If item.Value.Split("|"c)(0).Trim("{"c, "}"c).ToUpper = sCurrencyID.Trim("{"c, "}"c).ToUpper Then
                ddELCurrency.SelectedIndex = ddELCurrency.Items.IndexOf(item)
                txtCurrencyMultiplier.Text = item.Value.Split("|"c)(1)
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Contract amount an entry spends; pValues holds cost, units, markup, tax1-3, extra, billable
    ''' (the formula of the expense entry class, for the stored (pOriginal) and the new values alike).
    ''' </summary>
    Private Function ff_ContractAmountSpentByCurrentEntry(ByVal pExpPartOfContract As Boolean, ByVal pValues() As Object, ByVal pOriginal As Boolean) As Double
        ' Val turns empty or non-numeric text into 0. Cost 10 × 3 units gives 30.
        Dim dCost As Double = Val(pValues(0) & "") * Val(pValues(1) & "")
        Dim bBillable As Boolean = Val(pValues(7) & "") <> 0, bXtra As Boolean = Val(pValues(6) & "") <> 0
        Dim bBillableOnly As Boolean = Val(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_EVALTEBILLABLEHRSONLY", "0", False)) <> 0
        ' Outside a contract, an extra entry counts nothing, and a non-billable entry counts
        ' nothing when the billable-only setting is on. Otherwise the plain cost counts.
        If Not pExpPartOfContract Then
            If bXtra Then Return 0
            Return IIf(bBillableOnly And Not bBillable, 0, dCost)
        End If
        ' Inside a contract, a non-billable entry still counts its plain cost when the setting is
        ' off.
        If Not bBillableOnly And Not bBillable Then Return dCost
        If bBillable And Not bXtra Then
            ' With a cost of 30, markup 10 and taxes 5, 0 and 0, the result is 30 × 1.1 × 1.05 =
            ' 34.65.
            Return dCost * (1 + Val(pValues(2) & "") / 100) * (1 + (Val(pValues(3) & "") + Val(pValues(4) & "") + Val(pValues(5) & "")) / 100)
        End If
        ' A billable extra entry, or a non-billable one under the billable-only setting, spends
        ' nothing.
        Return 0
    End Function

    ''' <summary>A row chosen in the list opens in the entry panel.</summary>
    Private Sub gridEL_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridEL.SelectedIndexChanged
        GetExpenseEntryDetails()
    End Sub

    ''' <summary>Next/previous row of the list in the entry panel.</summary>
    Private Sub fp_MoveRow(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdNext.Click, lnkNext.Click, cmdPrevious.Click, lnkPrevious.Click
        ' The direction comes from which button raised the event.
        Dim iStep As Integer = IIf(sender Is cmdNext OrElse sender Is lnkNext, 1, -1)
        Dim iIndex As Integer = gridEL.SelectedIndex + iStep
        ' Moving past the first or last row does nothing.
        If iIndex < 0 OrElse iIndex >= gridEL.Items.Count Then Exit Sub
        ' The tick on the row being left is cleared before the selection moves.
        If gridEL.SelectedItem IsNot Nothing Then CType(gridEL.SelectedItem.FindControl("chkSelected"), CheckBox).Checked = False
        gridEL.SelectedIndex = iIndex
        GetExpenseEntryDetails()
    End Sub
End Class
