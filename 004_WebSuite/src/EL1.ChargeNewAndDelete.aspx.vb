' Handles the expense-entry panel of the page. It computes a charge amount from units, cost,
' purchase tax, markup and up to three sales taxes, resets the form for a new entry, and sends
' save clicks to fp_updateEL with an insert-or-update flag. It also saves display settings before
' redirecting to filter pages, and deletes the checked grid rows. State is shared through Session
' (connection, permissions, closing date, view mode) and through the form's text boxes, which the
' calculation both reads and writes back. Deletion collects the checked ELIDs from the grid,
' checks each against an in-memory copy of ExpenseLog, and deletes only rows that pass every rule;
' it then reports the result and refreshes the grid.
Imports System.Data
Imports System.Data.OleDb
Imports System.Configuration
Imports System.Web.UI
Imports System.Web.UI.WebControls

Partial Public Class EL1
    Inherits System.Web.UI.Page
    Implements System.Web.UI.ICallbackEventHandler

    ''' <summary>
    ''' Looks up the expense code's ExpCost, doubling single quotes so the ID stays inside the SQL
    ''' literal. The rate is written into txtCost as well as returned, so a later fp_CalcELChgAmt
    ''' call picks it up from the form.
    ''' </summary>
    Private Function ff_GetRatesFromExpenseTable(ByVal pExpenseID As String) As Double
        'If charge rates are not available(EE is not mapped to any rate code or is not assigned any rate code), then the default cost rate that is set at the expense code level should be used
        Dim wsExpCostSQLStmt As String = "SELECT ExpCost FROM Expense WHERE ExpID = '" & pExpenseID.Trim.Replace("'", "''") & "';"
        Dim lsExpRate As String = gf_ExecuteQueryScalar(wsExpCostSQLStmt, Session("cnGlobal"))
        ' An empty scalar result is treated as a rate of zero rather than passed to CDec, which
        ' would throw on an empty string.
        If lsExpRate = "" Then
            lsExpRate = "0"
        End If
        Dim liForeignCostAmount As Double = Convert.ToDouble(CDec(lsExpRate))
        txtCost.Text = liForeignCostAmount
        ff_GetRatesFromExpenseTable = liForeignCostAmount
    End Function


    ''' <summary>
    ''' Builds the charge in stages, rounding each stage to gs_DecimalPlaces (away from zero) and
    ''' passing it through txtchgAmt.Text before reading it back. Example with 2 decimal places:
    ''' units 2, cost 55, purchase tax 10, markup 20, taxes 5/0/0. Then 110 / 1.10 = 100.00, 100.00
    ''' * 1.20 = 120.00, and 120.00 * 0.05 = 6.00, giving a charge of 126.00.
    ''' </summary>
    Private Function fp_CalcELChgAmt() As Double
        Try
            Dim ls_UnitComputedMU, ls_CompleteAmtComputedMU As Decimal
            Dim liUnitComputedPurchaseTax, liCompleteAmtComputedPurchaseTax As Decimal
            Dim liELTaxRate1, liELTaxRate2, liELTaxRate3 As Double
            Dim liUnits, liCost, liMUInPercentage As Double
            Dim lsMarkUp As String
            Dim lsUnits As String
            Dim lsCost As String
            Dim liELPurchaseTaxrate As Double
            Dim liELIsBillable As Boolean
            Dim liChargeAmt As Decimal
            Dim liActualELTaxType As Short
            Dim liELTotalTaxPercentage As Double
            Dim liCalculatedPurchaseTax As Decimal

            ' Each empty input is written back into its text box as a default (units 1, everything
            ' else 0), so the user sees the value that was used.
            lsUnits = txtUnits.Text
            If lsUnits = "" Then
                txtUnits.Text = "1"
                liUnits = 1
            Else
                ' CDbl throws on non-numeric text; the Catch below turns that into an alert.
                liUnits = CDbl(lsUnits)
            End If
            lsCost = txtCost.Text.Trim
            If lsCost = "" Then
                txtCost.Text = 0
                liCost = 0
            Else
                liCost = CDbl(lsCost)
            End If
            lsMarkUp = txtMU.Text
            If lsMarkUp = "" Then
                txtMU.Text = 0
                liMUInPercentage = 0
            Else
                ' Val only accepts a period as the decimal point, so the locale separator is
                ' swapped first. Val also reads only the leading numeric part, so "12x" gives 12
                ' and non-numeric text gives 0 instead of throwing.
                lsMarkUp = lsMarkUp.Replace(gs_DecimalSeperator, ".")
                liMUInPercentage = (Val(lsMarkUp)) * 0.01
            End If

            ' lsMarkUp is reused as a scratch string for the charge amount and the three tax
            ' fields.
            lsMarkUp = txtchgAmt.Text.Trim
            If lsMarkUp = "" Then
                txtchgAmt.Text = 0
                liChargeAmt = 0
            Else
                liChargeAmt = CDec(lsMarkUp)
            End If
            liELIsBillable = chkBillable.Checked
            lsMarkUp = txtELTax1.Text
            If lsMarkUp = "" Then
                txtELTax1.Text = "0"
                liELTaxRate1 = 0
            Else
                ' Sales tax rates are entered as percentages and scaled to fractions here, like
                ' markup; the purchase tax rate stays a percentage and is divided by 100 later.
                liELTaxRate1 = CDbl(lsMarkUp) * 0.01
            End If
            lsMarkUp = txtELTax2.Text
            If lsMarkUp = "" Then
                txtELTax2.Text = "0"
                liELTaxRate2 = 0
            Else
                liELTaxRate2 = CDbl(lsMarkUp) * 0.01
            End If
            lsMarkUp = txtELTax3.Text
            If lsMarkUp = "" Then
                txtELTax3.Text = "0"
                liELTaxRate3 = 0
            Else
                liELTaxRate3 = CDbl(lsMarkUp) * 0.01
            End If


            ' Tax type 0 means all three sales tax rates are zero, and -1 means at least one is
            ' set; only -1 applies sales tax below.
            If liELTaxRate1 = 0 And liELTaxRate2 = 0 And liELTaxRate3 = 0 Then
                liActualELTaxType = 0
            Else
                liActualELTaxType = -1
            End If
            liELTotalTaxPercentage = 0

            '---  Purchase Tax Rate ---S
            If txtELPurchaseTaxRate.Text.Trim = "" Then
                ' Writes 0 into an empty field so the implicit text-to-Double conversion on the
                ' next line does not fail on an empty string.
                txtELPurchaseTaxRate.Text = 0
                liELPurchaseTaxrate = 0
            End If
            liELPurchaseTaxrate = txtELPurchaseTaxRate.Text.Trim
            'Purchase Tax Rate Amount
            liUnitComputedPurchaseTax = (liCost * liUnits) / (1 + liELPurchaseTaxrate / 100)
            txtchgAmt.Text = Decimal.Round(liUnitComputedPurchaseTax, gs_DecimalPlaces, MidpointRounding.AwayFromZero)
            'MU Amount
            liCompleteAmtComputedPurchaseTax = txtchgAmt.Text
            ' Markup is a multiplier on the net amount: a 20% markup gives a factor of 1.20.
            ls_UnitComputedMU = (liCompleteAmtComputedPurchaseTax) * (1 + liMUInPercentage)
            txtchgAmt.Text = Decimal.Round(ls_UnitComputedMU, gs_DecimalPlaces, MidpointRounding.AwayFromZero)
            'Amount with 3 sales tax excluded
            ls_CompleteAmtComputedMU = txtchgAmt.Text
            ' Tax 1 2 and 3 Amount 
            '1677-S
            If liActualELTaxType = 0 Then
                liCalculatedPurchaseTax = 0
            Else
                ' The three sales tax rates are added together, not compounded: 120 * (0.05 +
                ' 0.02) = 8.40, not 120 * 1.05 * 1.02 - 120.
                liCalculatedPurchaseTax = (ls_CompleteAmtComputedMU) * (liELTaxRate1 + liELTaxRate2 + liELTaxRate3)
                liChargeAmt = (ls_CompleteAmtComputedMU) + liCalculatedPurchaseTax
                liChargeAmt = Decimal.Round(liChargeAmt, gs_DecimalPlaces, MidpointRounding.AwayFromZero)
                txtchgAmt.Text = Decimal.Round(liChargeAmt, gs_DecimalPlaces, MidpointRounding.AwayFromZero)
            End If
            '---  Purchase Tax Rate ---E
            txtchgAmt.Text = liChargeAmt
            fp_CalcELChgAmt = liChargeAmt

        Catch ex As Exception
            ' On any conversion error the user gets an alert, and the function returns its default
            ' 0 because the return value was never assigned.
            Alert.Show(ex.Message, "alert")
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Returns the page to a blank new-entry state. It clears session values left by earlier AJAX
    ''' lookups and the previous entry, sets ViewMode to "New", unlocks and shows the edit panel,
    ''' and resets every field. Units default to 1, billable is checked, and the tax boxes are shown
    ''' or hidden according to session flags.
    ''' </summary>
    Private Sub fp_NewEL()
        '<Summary>
        'This procedure clears the fields to input new records
        '</Summary>
        Dim lbEnableSave As Boolean = False

        ' The original total is reset to "0" because a new entry has no previous amount.
        Session("ELOriginalTotalAmount") = "0"

        'cleanup all temp variables needed in EL2.
        Session("LastAjaxSenderID") = Nothing : Session("LastAjaxEmployeeID") = Nothing : Session("LastAjaxProjectID") = Nothing : Session("LastAjaxFilterOn") = Nothing : Session("LastAjaxExpenseID") = Nothing
        ' Designated Viewing Mode as New. It will be used in EL_2.
        Session("ViewMode") = "New"

        txtMsg.Style.Add("display", "none")
        ' Unlocks the fields and shows the edit panel for input.
        fp_LockForEdit(False)
        fp_HideEditPanel(False)
        txtEmpProj2.Text = String.Empty
        txtProjectName.Text = String.Empty
        txtExpense.Text = String.Empty

        txtELDescription.Text = ""
        txtELPurchaseTaxRate.Text = ""
        txtUnits.Text = "1"
        txtCost.Text = ""
        txtMU.Text = ""
        txtchgAmt.Text = ""
        ' Hidden tax boxes keep this "0", so the charge calculation treats them as a zero rate.
        txtELTax1.Text = "0"
        txtELTax2.Text = "0"
        txtELTax3.Text = "0"
        chkSubmit.Checked = False
        chkApproved.Checked = False
        chkELXtra.Checked = False
        chkPaid.Checked = False

        txtELMemo.Text = ""
        txtELID.Text = ""

        hdnActualChargeAmt.Value = ""
        hdnActualForeignAmount.Value = ""
        hdnActualForeignCost.Value = ""
        hdnActualMU.Value = ""
        hdnActualUnits.Value = ""

        TxtCstm1.Text = ""
        TxtCstm2.Text = ""
        TxtCstm3.Text = ""
        txtClassification.Text = ""

        ' Save is enabled before fp_SetSecurity runs, while New is enabled after it, so New ends
        ' up enabled no matter what fp_SetSecurity sets.
        cmdSave.Enabled = True
        lnkSave.Enabled = True
        chkBillable.Checked = True

        ' populate Security  Info on this form.
        fp_SetSecurity()

        cmdNew.Enabled = True
        lnkNew.Enabled = True

        ' In view modes other than 0 and 2, txtEmpProj holds a project ID, so the project name is
        ' looked up. txtProjectName was cleared above, so only a non-empty txtEmpProj decides
        ' whether the lookup runs.
        If cmbViewBy.SelectedIndex = 0 Or cmbViewBy.SelectedIndex = 2 Then
            txtProjectName.Text = ""
        Else
            If txtEmpProj.Text.Trim() <> "" And txtProjectName.Text.Trim() = "" Then
                Dim lsProjectName As String : lsProjectName = "SELECT ProjectName FROM Project WHERE ProjectID = '" & txtEmpProj.Text.Trim().Replace("'", "''") & "';"
                txtProjectName.Text = gf_ExecuteQueryScalar(lsProjectName, Session("cnGlobal"))
            End If
        End If


        ' Each tax field is shown (and reset to 0) or hidden with both display and visibility
        ' styles, following its own session flag; the label follows the same flag.
        If Session("ShowTax1FieldforEE") = True Then
            txtELTax1.Text = "0"
            txtELTax1.Style.Add("display", "block")
            txtELTax1.Style.Add("visibility", "visible")
            lblELTax1.Visible = True
        Else
            txtELTax1.Style.Add("display", "none")
            txtELTax1.Style.Add("visibility", "hidden")
            lblELTax1.Visible = False
        End If

        If Session("ShowTax2FieldforEE") = True Then
            txtELTax2.Text = "0"
            txtELTax2.Style.Add("display", "block")
            txtELTax2.Style.Add("visibility", "visible")
            lblELTax2.Visible = True
        Else
            txtELTax2.Style.Add("display", "none")
            txtELTax2.Style.Add("visibility", "hidden")
            lblELTax2.Visible = False
        End If

        If Session("ShowTax3FieldforEE") = True Then
            txtELTax3.Text = "0"
            txtELTax3.Style.Add("display", "block")
            txtELTax3.Style.Add("visibility", "visible")
            lblELTax3.Visible = True
        Else
            txtELTax3.Style.Add("display", "none")
            txtELTax3.Style.Add("visibility", "hidden")
            lblELTax3.Visible = False
        End If

        ' Drops the values kept in session from the previously loaded entry.
        Session.Remove("PreviousEmpID")
        Session.Remove("PreviousExpID")
        Session.Remove("PreviousELUnits")
        Session.Remove("PreviousELCost")
        Session.Remove("PreviousMarkUP")

        ' The memo-on-invoice and memo-on-journal checkboxes come from stored settings, with "-1"
        ' and "0" passed as the defaults.
        chkShowELMemoOnInvoice.Checked = gf_GetSettings(Session("cnGlobal"), "FRMTIMECARDMEMO_MEMOONINVOICES", "-1", False, "")
        chkShowELMemoOnJournal.Checked = gf_GetSettings(Session("cnGlobal"), "FRMTIMECARDMEMO_MEMOONJOURNAL", "0", False, "")

        imgVB.Visible = False
        lblVB.Visible = False
        imgVB.Attributes.Remove("onclick")
        chkFlag1.Checked = False
        chkFlag2.Checked = False
        chkFlag3.Checked = False

        ' Attachments and workflow are hidden because the cleared entry has no ELID yet.
        lnkAttachFiles.Visible = False
        cmdAttachFiles.Visible = False
        lnkWorkFlow.Visible = False
        cmdWorkFlow.Visible = False

        fp_PopulateClassification()
        hdnIsLocked.Value = False

        txtForeignCost.Text = ""
        txtForeignAmount.Text = ""
        ' Selects the first currency in the list and a multiplier of 1, and the paid-date
        ' dropdowns go back to their DD/MM/YYYY placeholder values.
        ddELCurrency.SelectedIndex = 0
        txtCurrencyMultiplier.Text = 1

        'EL-Paid check box not displaying the Check box
        ddDayPaid.SelectedValue = "DD"
        ddMonthPaid.SelectedValue = "MM"
        ddYearPaid.SelectedValue = "YYYY"
    End Sub

    Private Sub lnkNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkNew.Click
        fp_NewEL()
    End Sub

    Private Sub cmdNew_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdNew.Click
        fp_NewEL()
    End Sub

    ''' <summary>
    ''' An empty txtELID means no saved entry is loaded, so False is passed; otherwise True is
    ''' passed for the loaded entry.
    ''' </summary>
    Private Sub lnkSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        If txtELID.Text = "" Then
            fp_updateEL(False)
        Else
            fp_updateEL(True)
        End If
    End Sub

    ''' <summary>
    ''' Same routing as lnkSave_Click for the image button.
    ''' </summary>
    Protected Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSave.Click
        If txtELID.Text = "" Then
            fp_updateEL(False)  ' Save the content of the entry
        Else
            fp_updateEL(True)
        End If
    End Sub

    ''' <summary>
    ''' Display settings are saved before the redirect, because Response.Redirect ends the current
    ''' request. View modes 0 and 2 go to the project filter and other modes go to the employee
    ''' filter.
    ''' </summary>
    Private Sub lnkEmpProj2Filters_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkEmpProj2Filters.Click
        Session("ReturnURL") = "TimeExpense/EL1.aspx"
        If cmbViewBy.SelectedIndex = 0 Or cmbViewBy.SelectedIndex = 2 Then
            fp_SaveDisplaySettings()
            Response.Redirect("../Filters/FilterPageProjectBI.aspx")
        Else
            fp_SaveDisplaySettings()
            Response.Redirect("../Filters/FilterPageEmployee.aspx")
        End If
    End Sub

    ''' <summary>
    ''' Mirror of lnkEmpProj2Filters_Click with the two filter pages swapped for each view mode.
    ''' </summary>
    Private Sub LnkEmpProjFilters_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LnkEmpProjFilters.Click
        Session("ReturnURL") = "TimeExpense/EL1.aspx"
        If cmbViewBy.SelectedIndex = 0 Or cmbViewBy.SelectedIndex = 2 Then
            fp_SaveDisplaySettings()
            Response.Redirect("../Filters/FilterPageEmployee.aspx")
        Else
            fp_SaveDisplaySettings()
            Response.Redirect("../Filters/FilterPageProjectBI.aspx")
        End If
    End Sub

    Private Sub lnkExpenseFilters_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkExpenseFilters.Click
        Session("ReturnURL") = "TimeExpense/EL1.aspx"
        fp_SaveDisplaySettings()
        Response.Redirect("../Filters/FilterPageExpense.aspx")
    End Sub

    Private Sub chkFilters_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkFilters.CheckedChanged
        Dim lbValue As Boolean
        On Error Resume Next
        lbValue = chkFilters.Checked

        fp_GetCurrentIDs()
    End Sub
    '1021a
    Private Sub fp_GetCurrentIDs()
        ' Copies the current project, employee and expense IDs into their "Last" session keys.
        Session("EL_LastProjectID") = Session("EL_CurrentProjectID")
        Session("EL_LastEmployeeID") = Session("EL_CurrentEmployeeID")
        Session("EL_LastExpenseID") = Session("EL_CurrentExpenseID")
    End Sub
    '1021e

    Private Sub lnkDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkDelete.Click
        ' The edit panel is hidden after deleting, whether or not any row was actually removed.
        fp_DeleteEL()
        fp_HideEditPanel(True)
    End Sub

    ' allow delete only for  Entered or Posted
    Private Sub fp_DeleteEL()
        'Deletes selected records of EL. 
        '<Input>
        '</Input>
        '<Return>
        '</Return>
        '<Error>
        '	0: Successful
        '	1: Failure (Unhandled Error)
        '	*: 
        '</Error>
        '<Note>
        '   The concept is marking record as deleted. This change is done in orer to have the audit trail with the system
        '	Conditions:
        '	1.	Exp log records with the date prior to the closing date can not be deleted.
        '	2. 	Exp log records with commission dated prior to the day passed from system date cannot be deleted.
        '	   This will work with Delete entry setting in GS.
        '	3. 	Only the owner can delete his/her allowed entry.
        '	4.	Take care of security.
        'Flow Understanding:
        '   1. datatable has all the records of the expenseoglog table.
        '	2. Make an array that contains names of the selected ELID
        '	3 .The datatable has all the records of the expenseolog. if we want to kep only selected items then we have to perform the intersection on the datatable with the array .Thereby i will hold the IDs that are selected OR in the datatable only the selected IDs will be left(logically but not physically)
        '</Note>
        Dim lErrorNo As Short = 0
        Dim ldCreatedDate As Date
        ' Set whenever any selected row is skipped, for any reason; it decides whether the final
        ' alert lists the reasons or reports success.
        Dim lbGotBill As Boolean = False
        Dim lsCurrentEL As String = String.Empty
        Dim rowVariant As String = ""
        Dim ldaWd As DataTable = New DataTable
        Dim lsSQLStmt As String = ""

        ' Loads every ExpenseLog row once, so each selected ELID can be checked in memory with
        ' DataTable.Select instead of a query per row.
        lsSQLStmt = "SELECT ELID, ELDate, ProjectID, EmployeeID, ExpID, ELUnits, ELCost, ELDescription, ELChgAmt, ELBillable, ELPosted, ELBilled, ELMemoFlag, VendorBillID, CreatedOn FROM ExpenseLog;"

        Try
            ldaWd = gf_GetDataTable2(Session("cnGlobal"), lsSQLStmt)

            ' set the default selected row index
            If Me.gridEL.Items.Count > 0 AndAlso Me.gridEL.SelectedItem Is Nothing Then
                Me.gridEL.SelectedIndex = 0
            End If

            '<param>
            Dim lscheckedbox As CheckBox
            Dim lngrid As DataGridItem
            Dim lncount As Integer = 0
            Dim lsarray() As String
            ' Sized to the full grid, then shrunk to the number of checked rows. With none
            ' checked, ReDim Preserve to -1 leaves an empty array, which triggers the "none
            ' selected" alert below.
            ReDim lsarray(Me.gridEL.Items.Count - 1)
            '</param>-
            For Each lngrid In Me.gridEL.Items
                ' The grid layout is assumed here: the checkbox is the second control in cell 1,
                ' and cell 2 holds the ELID text.
                lscheckedbox = lngrid.Cells(1).Controls(1)
                If lscheckedbox.Checked = True Then
                    lsarray(lncount) = lngrid.Cells(2).Text
                    lncount = lncount + 1
                End If

            Next
            ReDim Preserve lsarray(lncount - 1)

            If lsarray.Length < 1 Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(EL1), "Alert Message", "<script language=Javascript> alert('None of the expense records have been selected for deletion.'); </script>")
                Exit Sub
            End If

            For Each rowVariant In lsarray
                ' A row whose ELID is not found in the table is silently passed over, without
                ' setting lbGotBill.
                Dim drWd() As DataRow = ldaWd.Select("ELID='" & rowVariant.ToString & "'")
                If drWd.Length > 0 Then
                    '.. Not allow to delete batch Billed/Approved = B entries. If record has already been changed by other user to P then allow
                    If Not IsDBNull(drWd(0).Item("ELBilled")) Then
                        ' Rows billed as P or B are kept unless session permission allows editing
                        ' billed entries.
                        If CBool(Session("gi_ELAllowBilledEdit") = False) AndAlso CBool(drWd(0).Item("ELBilled") = "P" Or drWd(0).Item("ELBilled") = "B") Then
                            lbGotBill = True
                            Continue For
                        End If
                    End If
                    '--- Purchase tax Rate 
                    If CBool(drWd(0).Item("ELPosted")) Then

                        ' Posted rows whose ELBilled is set to anything other than P or B are kept
                        ' unless posted editing is allowed.
                        If Not IsDBNull(drWd(0).Item("ELBilled")) AndAlso CBool(drWd(0).Item("ELBilled") <> "P" And drWd(0).Item("ELBilled") <> "B") Then
                            If Session("gi_ELAllowPostedEdit") = False Then
                                lbGotBill = True
                                Continue For
                            End If
                        End If
                    End If

                    ' Any non-empty VendorBillID means the entry is linked to a vendor bill, and
                    ' it is kept.
                    If Not IsDBNull(drWd(0).Item("VendorBillID")) Then
                        If drWd(0).Item("VendorBillID") <> String.Empty Then
                            lbGotBill = True
                            Continue For
                        End If
                    End If
                    If Not IsDBNull(drWd(0).Item("ELDate")) Then ldCreatedDate = drWd(0).Item("ELDate")
                    If (Not Session("gs_ClosingDate") Is Nothing) Then
                        If (Session("gs_ClosingDate").ToString.Trim <> "") Then
                            ' Entries dated on or before the closing date are kept.
                            If ldCreatedDate <= CDate(Session("gs_ClosingDate")) Then
                                lbGotBill = True
                                Continue For
                            End If
                        End If
                    End If
                    ' Positive values mean the entry date is in the past. For example, an entry 10
                    ' days old with DATE_ENT_OLDER_EXP = 7 is kept. An entry 3 days ahead gives -3
                    ' and is deletable only if DATE_ENT_GREATER_EXP is 3 or more.
                    Dim LnDateDiff As Integer = DateDiff(DateInterval.Day, ldCreatedDate, CDate(Now.ToShortDateString))
                    '---- This block will skip the delete operation if the delete limit follows the Global Settings
                    If (Session("giTEAdjustDateBeyondSystemSettings") = False) Then
                        Dim lnOldDateDeny As Integer
                        Dim lnFutureDateDeny As Integer
                        lnOldDateDeny = CInt(Session("DATE_ENT_OLDER_EXP"))
                        lnFutureDateDeny = CInt(Session("DATE_ENT_GREATER_EXP"))

                        Select Case LnDateDiff
                            Case 0
                                '----- ( ' Date ' The same as in DB'
                            Case Is > 0
                                If (LnDateDiff <= lnOldDateDeny) Then
                                    '----- 'No problem
                                Else
                                    '----- ' Out of lbGotBill limits
                                    lbGotBill = True
                                    Continue For
                                End If
                            Case Is < 0
                                If (-LnDateDiff <= lnFutureDateDeny) Then
                                    '----- ' No problem
                                Else
                                    '------ 'Out of lbGotBill limits
                                    lbGotBill = True
                                    Continue For
                                End If
                        End Select
                    End If

                    'If DCAA_Compliance is true, allow  delete if current user = owner Or self-editing only not activated or checked                     
                    If CBool(ViewState("DCAA_Compliant") = True Or Session("giEL_SelfEditingOnly") = True) AndAlso CBool(Session("gs_UserID") <> drWd(0).Item("EmployeeID") & "") Then
                        lbGotBill = True
                        Continue For
                    End If
                    '---If delete not allowed then records should be untouched
                    If Session("giELAllowDelete") = False Then
                        lbGotBill = True
                        Continue For
                    End If
                    ' Delete Check Marked items implemented at ELID level.
                    lErrorNo = gf_DeleteRecord(rowVariant, "GUID", "ELID", "ExpenseLog", Session("gs_DataProvider"), Session("cnGlobal"))
                    gf_DeleteFromWorkFlow(rowVariant, True, Nothing, "7")
                End If
                drWd = Nothing
            Next
            ' The event log records the ID from whichever text box matches the current view mode.
            If cmbViewBy.SelectedIndex = 0 Or cmbViewBy.SelectedIndex = 2 Then
                WriteToEventLogFile(Session("gs_UserID").ToString(), "Expense Log", "Delete", txtEmpProj.Text.Trim)
            Else
                WriteToEventLogFile(Session("gs_UserID").ToString(), "Expense Log", "Delete", txtEmpProj2.Text.Trim)
            End If
            ' The reason list is always built but shown only when at least one row was skipped;
            ' each "\n" becomes a line break inside the JavaScript alert string.
            lsCurrentEL = "Some of the expense entries were not deleted due to the following reason(s):\n\n"
            lsCurrentEL = lsCurrentEL + ("1. They were linked to " & Session("VNDRCustonLabel") & " bill(s) or\n")
            lsCurrentEL = lsCurrentEL + "2. They were Billed/Approved or\n"
            lsCurrentEL = lsCurrentEL + "3. May have date prior to the closing date or\n"
            lsCurrentEL = lsCurrentEL + "4. May have DCAA restriction or\n"
            lsCurrentEL = lsCurrentEL + "5. Do not have proper delete permissions or\n"
            lsCurrentEL = lsCurrentEL + "6. Your security settings restrict you from deleting an expense record(s) \n"
            lsCurrentEL = lsCurrentEL + "whose entry date falls before and after the specified date range as set in Global Settings."
            If (lbGotBill) Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(EL1), "Alert Message", "<script language=Javascript>alert('" & lsCurrentEL & "') </script>")
            Else
                Page.ClientScript.RegisterClientScriptBlock(GetType(EL1), "Confirmation Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Selected row(s) deleted succesfully','MID'); </script>")
            End If
        Catch ex As Exception
            ' An exception sets lErrorNo to 1, which skips the history update and the grid refresh
            ' below.
            gp_ExceptionHandler(ex)
            lErrorNo = 1
        Finally
            ldaWd = Nothing
        End Try

        ' After the loop, rowVariant holds the last ELID iterated, which is the one passed to the
        ' ID history. The grid is then refreshed on the same page with no selection.
        If lErrorNo = 0 Then
            'Update ID History
            gp_ChangeIDHistoryAddRecord(1, "ExpenseLog", rowVariant, rowVariant, Session("gs_UserID").ToString())
            fp_Refresh(Me.gridEL.CurrentPageIndex)
            Me.gridEL.SelectedIndex = -1
        End If

    End Sub

    ''' <summary>
    ''' Same behavior as lnkDelete_Click for the image button.
    ''' </summary>
    Private Sub cmdDelete_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdDelete.Click
        fp_DeleteEL()
        fp_HideEditPanel(True)
    End Sub

End Class
