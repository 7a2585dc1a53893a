' Saves the vendor bill entry on the edit panel as an ExpenseLog row: it updates the row already
' linked to the bill, or inserts a new one. fp_AddNew2EL turns the GUIDs held in session into
' provider-specific literals, cleans the project and expense text boxes, and looks for an
' ExpenseLog row with this VendorBillID. For an existing row it works out tax, markup and charge
' amounts and runs a hand-built UPDATE. Otherwise it fills a new DataRow and inserts it through an
' OleDbDataAdapter with a command builder. Any error ends in one save-failed alert in the browser.
Imports System.Data.OleDb

Partial Public Class frmVendorBills
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' If lb_IsEntryBilled is set and a grid row is selected, the work is handed to btnAdd_Click
    ''' instead of saving. Session("ls_GridVBGuid") and Session("ls_GridGuid") are rewritten in
    ''' place below, so they must hold bare GUID text when this runs.
    ''' </summary>
    Private Sub fp_AddNew2EL(Optional ByVal lb_IsEntryBilled As Boolean = False)
        '10-11-2005
        Dim ldblCurrMult, ldblPurchTaxRate, ldblPayItemRate As Double
        Dim lblnEFSActive As Boolean
        Dim ldblTax1, ldblTax2, ldblTax3, ldblMarkup, ldblCost, ldblEFSCost, ldblUnits As Double
        Dim lstrExpId As String = ""
        Dim lstrEFSGUID As String = String.Empty  '10-11-2005
        Dim ldblTotalTax As Double
        Dim lstrCheckupateFlag As String

        Dim lbleftISExemptedTax As Boolean = False

        Dim lstrEFSReimb As String
        Dim lstrAutoApproval As String = String.Empty
        Dim lstrClassification As String = String.Empty
        Dim ldblELCost As Double = 0
        Dim lstrCurrencyMult As String
        Dim lstr_expIncomeActID As String = ""
        Dim lstr_expCOGSActID As String = ""
        Dim ldblPayItemRate2 As Double
        Dim lstr_UseOT As Integer
        Dim ldblTax1_Rate As Double
        Dim ldblTax2_Rate As Double
        Dim ldblTax3_Rate As Double

        Dim ldblELChgAmnt, ldblTax_SUM As Double

        '=========================================================
        ' 09.09.2008
        ldblTotalTax = 0.0
        lblnEFSActive = False

        ' An entry that is already billed is not edited: the selection is cleared and the add
        ' handler runs instead.
        If gridVendorBills.SelectedIndex <> -1 Then
            If lb_IsEntryBilled <> False Then
                gridVendorBills.SelectedIndex = -1
                Call btnAdd_Click(Nothing, Nothing)
                Exit Sub
            End If
        End If
        Try
            ' The Jet provider takes GUIDs in braces, so ls_GridVBGuid becomes {id}. Other
            ' providers get quoted text, so it becomes 'id' and ls_GridGuid becomes '{id}'. These
            ' strings are pasted directly into the SQL built later.
            If UCase(Session("gs_DataProvider")) = "JET" Then
                ' SQL SERVER maybe '.' now either SQL Server or  Access 2000
                If Session("ls_GridVBGuid") IsNot Nothing Then
                    Session("ls_GridVBGuid") = "{" & Session("ls_GridVBGuid").ToString & "}"
                    If Session("ls_GridGuid") IsNot Nothing Then
                        Session("ls_GridGuid") = "{" & Session("ls_GridGuid").ToString & "}"
                    End If
                End If
            Else
                If Session("ls_GridVBGuid") IsNot Nothing Then
                    Session("ls_GridVBGuid") = "'" & Session("ls_GridVBGuid").ToString & "' "
                    If Session("ls_GridGuid") IsNot Nothing Then
                        Session("ls_GridGuid") = "'{" & Session("ls_GridGuid").ToString & "}' "
                    End If
                End If
            End If
            '* Check to see if hidden navigation fields contain something

            If txtProj.Text.Length > 0 And txtProj.Text.IndexOf(" |. ") > 0 Then
                ' The text boxes may hold "ID |. name" display text; only the part before the
                ' separator is kept as the ID. A separator at position 0 is left as it is.
                txtProj.Text = txtProj.Text.Substring(0, txtProj.Text.IndexOf(" |. "))
            End If

            If txtActivity.Text.Length > 0 And txtActivity.Text.IndexOf("|.") > 0 Then
                txtActivity.Text = txtActivity.Text.Substring(0, txtActivity.Text.IndexOf("|."))
            End If

            ' 03/03/2006
            If ddMonth.SelectedValue = "MM" Or ddday.SelectedValue = "DD" Or ddYear.SelectedValue = "YYYY" Then
                ' If any date drop-down is left on its placeholder (MM, DD or YYYY), the entry is
                ' dated today.
                Me.ls_VBdate = mdlGProc.gf_ConvertDateToString(Date.Today.Day, Date.Today.Month, Date.Today.Year)
            Else
                Me.ls_VBdate = mdlGProc.gf_ConvertDateToString(ddday.SelectedItem.Text, ddMonth.SelectedItem.Text, ddYear.SelectedItem.Text)
            End If

            ' The project's AutoApproveEL value. "-1" leaves an existing entry's approval
            ' untouched, and any value other than "0" auto-approves a new entry.
            lstrEFSReimb = mdlGProc.gf_ExecuteQueryScalar("SELECT AutoApproveEL FROM Project WHERE ProjectID='" & fp_SqlText(txtProj.Text) & "';", Session("cnGlobal"))
            ' ---------------
            'BaseLine: If Expense is NOT EntryBilled, and if Grid GUID is blank, Insert a new record
            '      "Else" Update an existing Record
            '---------------

            Dim strSQL, strELID, InsertScript As String
            ' A non-empty ELID means the bill already has an expense entry, which is then updated.
            ' Otherwise the 1 = 2 query returns no rows but still gives the adapter the table
            ' schema for a new row.
            strSQL = "SELECT ELID from ExpenseLog WHERE VendorBillID=" & Session("ls_GridVBGuid") & ";"
            strELID = mdlGProc.gf_ExecuteQueryScalar(strSQL, Session("cnGlobal"))
            If strELID.Trim <> "" Then
                InsertScript = "SELECT * FROM ExpenseLog WHERE  VendorBillID=" & Session("ls_GridVBGuid") & ";"
            Else
                InsertScript = "SELECT * FROM ExpenseLog WHERE 1 = 2 ;"
            End If

            '-------------
            'Set up the Data Adapter, and the other objects needed to instantiate it
            Dim objDtAdpt As New OleDbDataAdapter(InsertScript, CType(Session("cnGlobal"), OleDbConnection))
            'Create a Data Table to store the data to be added to the database
            Dim objDT As New DataTable()
            'Create a Helper table to perform actions such as finding the original Expense ID from a grid Item
            Dim objHelperDT As New DataTable()
            ' The command builder derives from the adapter's SELECT the INSERT command that
            ' objDtAdpt.Update uses later.
            Dim objCmd As New OleDbCommandBuilder(objDtAdpt)

            'Fill the empty Expense Table with Schema for the Expense Entry Table
            objDtAdpt.Fill(objDT)
            Dim objDR As DataRow
            ' objDR is built from the fetched schema in both paths, but only the insert path adds
            ' it to the table.
            objDR = objDT.NewRow

            ' The expense's PurchaseTaxRate is divided out of the cost in both the update and the
            ' insert calculation.
            ldblPurchTaxRate = fp_getELMarkup("PurchaseTaxRate", "Expense", "ExpID", ((txtActivity.Text)))


            If strELID.Trim <> "" Then
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    ' Jet expects date literals between # signs and other providers a quoted
                    ' string. ls_VBdate is placed into the UPDATE text exactly as formatted here.
                    ls_VBdate = " #" & MakeUSDATE(CDate(ls_VBdate), False) & "# "
                Else
                    ls_VBdate = "'" & MakeUSDATE(CDate(ls_VBdate), False) & "'"
                End If
                '**********************
                lblnEFSActive = fp_getRatesfromEFS((txtProj.Text), (txtVendorID.Text), (txtActivity.Text), ldblPayItemRate, ldblEFSCost, ldblCurrMult, ldblTax1, ldblTax2, ldblTax3, lstr_UseOT, lstrClassification)
                If (lblnEFSActive) Then
                    lstr_UseOT = lstr_UseOT
                    ldblTax1_Rate = ldblTax1
                    ldblTax2_Rate = ldblTax2
                    ldblTax3_Rate = ldblTax3
                Else
                    lstr_UseOT = CInt(fp_getReimbStatus("Reimbursable", "Expense", "ExpID", ((txtActivity.Text))))
                    ldblTax1_Rate = fp_getELMarkup("Tax1_Rate", "Expense", "ExpID", ((txtActivity.Text)))
                    ldblTax2_Rate = fp_getELMarkup("Tax2_Rate", "Expense", "ExpID", ((txtActivity.Text)))
                    ldblTax3_Rate = fp_getELMarkup("Tax3_Rate", "Expense", "ExpID", ((txtActivity.Text)))
                End If
                '**********************

                'code change for markup for VB..
                ldblMarkup = mdlGProc.gf_ConvertNumToUSDecimal(txtMarkUp.Text)
                ldblMarkup = ldblMarkup
                ' Turns the markup percent into a multiplier; for example, 10 gives 1.10.
                ldblMarkup = 1 + (ldblMarkup / 100)

                ' CDec fails on non-numeric rate text, which sends control to the outer
                ' save-failed alert.
                ldblCost = mdlGProc.gf_ConvertNumToUSDecimal(CDec(txtrate.Text))

                ldblUnits = mdlGProc.gf_ConvertNumToUSDecimal(txtUnits.Text)

                ldblTotalTax = ldblTax1_Rate + ldblTax2_Rate + ldblTax3_Rate
                ldblTotalTax = 1 + (ldblTotalTax / 100)

                ' Purchase tax multiplier: a rate of 10 gives 1.10, and the cost is divided by it.
                ldblPayItemRate2 = 1 + (ldblPurchTaxRate / 100)

                ' 11-15-2005
                If ff_IsProjectTaxExempted(txtProj.Text) = True Then
                    ' For a tax-exempt project the taxes are set to zero and no tax factor
                    ' applies. Example: cost 100, 2 units, purchase tax 10 and markup 10 give 200
                    ' / 1.10 * 1.10 = 200.
                    ldblTax1_Rate = 0
                    ldblTax2_Rate = 0
                    ldblTax3_Rate = 0
                    ldblELChgAmnt = ((ldblCost * ldblUnits) / ldblPayItemRate2) * ldblMarkup
                    lbleftISExemptedTax = True
                Else
                    If (lblnEFSActive) Then
                        ldblTax1_Rate = ldblTax1
                        ldblTax2_Rate = ldblTax2
                        ldblTax3_Rate = ldblTax3
                    End If
                    ' With taxes 5, 0 and 0 on the same figures, the charge is 200 / 1.10 * 1.10 *
                    ' 1.05 = 210. In this path the amount is written without rounding.
                    ldblTotalTax = ldblTax1_Rate + ldblTax2_Rate + ldblTax3_Rate
                    ldblTotalTax = 1 + (ldblTotalTax / 100)
                    ldblELChgAmnt = ((ldblCost * ldblUnits) / ldblPayItemRate2) * ldblMarkup * ldblTotalTax
                    lbleftISExemptedTax = False

                End If

                'Update the existing Record
                'IF INTERNATIONAL VERSION DOES NOT NEED CAPTION - USES DATE WITHOUT # SIGNS - ANYWAY
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    ' SQL SERVER maybe '.' now either SQL Server or  Access 2000
                    strSQL = "UPDATE ExpenseLog SET "
                    ' The Jet and non-Jet UPDATE statements differ in two ways. A blank memo is
                    ' stored as NULL here and as '' below. The ELID in the WHERE clause is quoted
                    ' only here, because ls_GridGuid was formatted differently for each provider.
                    strSQL = strSQL & "EmployeeID = '" & fp_SqlText(txtVendorID.Text) & "', "
                    strSQL = strSQL & "ELDescription = '" & mdlGProc.gf_CleanString(TxtDescription.Text) & "', "
                    strSQL = strSQL & "ExpID = '" & mdlGProc.gf_CleanString(txtActivity.Text) & "', "
                    ' A zero rate writes ELCost = 0. A non-zero rate is stored after conversion to
                    ' a US decimal string.
                    If CDbl(txtrate.Text) <> 0 And txtrate.Text <> "Infinity" Then
                        If IsNumeric(CDec(txtrate.Text)) Then
                            ldblELCost = mdlGProc.gf_ConvertNumToUSDecimal(CStr(CDec(txtrate.Text.Trim)))
                            strSQL = strSQL & "ELCost = " & ldblELCost & ", "
                        End If
                    ElseIf CDbl(txtrate.Text) = 0 Or txtrate.Text = "" Then
                        ldblELCost = 0.0
                        strSQL = strSQL & "ELCost = 0 , "

                    End If
                    ' Grid column 4 holds "expense |. name", so lstrExpId is the expense ID
                    ' currently stored on the entry. It is compared with the text box to detect a
                    ' change of expense.
                    lstrExpId = gridVendorBills.SelectedItem.Cells(4).Text.Trim.Substring(0, gridVendorBills.SelectedItem.Cells(4).Text.Trim.IndexOf("|.")).Trim

                    ' ELBillable uses -1 when the box is checked and 0 when it is not.
                    strSQL += "ELBillable = " & IIf(chkBillable.Checked, -1, 0) & ", "
                    strSQL = strSQL & "ELDate = " & ls_VBdate & ", "
                    strSQL = strSQL & "ELUnits = '" & mdlGProc.gf_ConvertNumToUSDecimal(mdlGProc.gf_CleanString(txtUnits.Text)) & "', "
                    strSQL += "isSub ='-1',"
                    strSQL += "VendorBillID = " & ViewState("VendorBillGuidID") & ", "
                    strSQL += "ExpType ='0',"
                    strSQL = strSQL & "ProjectID = '" & fp_SqlText(txtProj.Text) & "', "
                    ' fp_CheckAllowUpdateTheseFileds decides which rate fields may be rewritten.
                    ' The ReimbChrgAmnt flags rewrite reimbursable status, taxes and purchase tax.
                    ' ExemptTax rewrites the taxes only when the project changed; grid column 3
                    ' holds the old project. An empty flag leaves all of them unchanged.
                    lstrCheckupateFlag = fp_CheckAllowUpdateTheseFileds(lblnEFSActive, txtProj.Text.Trim, txtActivity.Text.Trim, gridVendorBills.SelectedItem.Cells(3).Text.Trim, lstrExpId, lbleftISExemptedTax)
                    If lstrCheckupateFlag = "ExemptTaxReimbChrgAmnt" OrElse lstrCheckupateFlag = "ReimbChrgAmnt" Then
                        strSQL = strSQL & "Reimbursable = " & lstr_UseOT & ", "
                        strSQL = strSQL & "ELTax1 = " & ldblTax1_Rate & ", "
                        strSQL = strSQL & "ELTax2 = " & ldblTax2_Rate & ", "
                        strSQL = strSQL & "ELTax3 = " & ldblTax3_Rate & ", "
                        strSQL = strSQL & "PurchaseTaxRate = " & ldblPurchTaxRate & ", "
                    ElseIf lstrCheckupateFlag = "ExemptTax" Then
                        If txtProj.Text.Trim <> gridVendorBills.SelectedItem.Cells(3).Text.Trim Then
                            strSQL = strSQL & "ELTax1 = " & ldblTax1_Rate & ", "
                            strSQL = strSQL & "ELTax2 = " & ldblTax2_Rate & ", "
                            strSQL = strSQL & "ELTax3 = " & ldblTax3_Rate & ", "
                            strSQL = strSQL & "PurchaseTaxRate = " & ldblPurchTaxRate & ", "
                        End If
                    ElseIf lstrCheckupateFlag = "" Then
                    End If
                    strSQL = strSQL & "ELChgAmt = " & ldblELChgAmnt & ", "
                    If txtMarkUp.Text.Trim <> "" Then
                        strSQL = strSQL & "ELMarkup = " & mdlGProc.gf_ConvertNumToUSDecimal(txtMarkUp.Text) & ", "
                    End If

                    ' Approval is reset only when the project does not auto-approve and grid
                    ' column 17 is blank or 0. The entry then waits for the project's EmployeeID
                    ' as approver and is marked unposted.
                    If lstrEFSReimb.Trim = "-1" Then
                        ' Do nothing. If VB Auto Approve is No and if it is NOT ENTRY BILLED 'WAITING FOR APPROVAL', or Entry Billed 'APPROVED')
                    ElseIf gridVendorBills.SelectedItem.Cells(17).Text.Trim.Replace("&nbsp;", "") = "" OrElse gridVendorBills.SelectedItem.Cells(17).Text.Trim = "0" Then

                        strSQL += "ApprovalStatus ='0',"
                        strSQL = strSQL & "ApprovedBy = '" & mdlGProc.gf_ExecuteQueryScalar("SELECT EmployeeID FROM Project WHERE ProjectID='" & fp_SqlText(txtProj.Text) & "';", Session("cnGlobal")) & "', "
                        strSQL += "ELPosted ='0',"
                    End If

                    If txtNewMemo.Text.Trim <> "" Then

                        ' Quotes in the memo are doubled to fit in the SQL literal. A blank memo
                        ' clears the text and sets the flag to 0.
                        strSQL = strSQL & "ELMemo = '" & txtNewMemo.Text.Replace("'", "''") & "', "
                        strSQL = strSQL & "ELMemoFlag ='-1',"

                    Else
                        strSQL = strSQL & "ELMemo = NULL, "
                        strSQL = strSQL & "ELMemoFlag ='0',"
                    End If


                    ' CInt(True) is -1 in VB, which matches the -1/0 flags used elsewhere.
                    strSQL = strSQL & "ELXtra = '" & CInt(chkXtra.Checked) & "', "
                    ' Other1 to Other3 are copied from the Expense row only when the expense
                    ' changed.
                    If lstrExpId <> txtActivity.Text.Trim Then
                        strSQL = strSQL & "Other1 = '" & fp_getELMarkup("Other1", "Expense", "ExpID", txtActivity.Text) & "', "
                        strSQL = strSQL & "Other2 = '" & fp_getELMarkup("Other2", "Expense", "ExpID", txtActivity.Text) & "', "
                        strSQL = strSQL & "Other3 = '" & fp_getELMarkup("Other3", "Expense", "ExpID", txtActivity.Text) & "', "

                    End If
                    ' Classification is rewritten only when the project or the expense changed.
                    ' The text box comes first, then the EFS classification, then
                    ' gf_GetClassification for the project and vendor.
                    If gridVendorBills.SelectedItem.Cells(3).Text.Trim = txtProj.Text.Trim And lstrExpId = txtActivity.Text.Trim Then
                    Else
                        If (txtClassification.Text.Trim = "") Then
                            If lstrClassification = "" Then
                                strSQL = strSQL & "Classification = '" & mdlGProc.gf_GetClassification("", txtProj.Text, txtVendorID.Text) & "', "
                            Else
                                strSQL = strSQL & "Classification = '" & lstrClassification & "', "
                            End If
                        Else

                            strSQL = strSQL & "Classification = '" & txtClassification.Text.Replace("'", "''") & "', "

                        End If
                    End If
                    ' The database works out ELCostForeign from the row's stored
                    ' CurrencyMultiplier times the new cost.
                    strSQL = strSQL & "ELCostForeign = CurrencyMultiplier*" & ldblELCost & ","
                    ' 10-25-2005
                    ' Adding Income and Expense Account IDs to update
                    If lstrExpId <> txtActivity.Text.Trim Then
                        ' When the expense changes, the entry takes that expense's income and
                        ' expense accounts, or NULL when the expense has none.
                        lstr_expIncomeActID = mdlGProc.gf_ExecuteQueryScalar("SELECT IncomeAccountID FROM Expense WHERE ExpID = '" & fp_SqlText(txtActivity.Text.Trim) & "';", Session("cnGlobal"))
                        lstr_expCOGSActID = mdlGProc.gf_ExecuteQueryScalar("SELECT ExpenseAccountID FROM Expense WHERE ExpID = '" & fp_SqlText(txtActivity.Text.Trim) & "';", Session("cnGlobal"))
                        'If Expense is changed, then update the Income Account ID and Expense Accound ID

                        If lstr_expIncomeActID <> "" Then
                            strSQL = strSQL & " IncomeAccountID = '" & lstr_expIncomeActID & "',"
                        Else
                            strSQL = strSQL & " IncomeAccountID=NULL,"
                        End If
                        If lstr_expCOGSActID <> "" Then
                            strSQL = strSQL & " ExpenseAccountID = '" & lstr_expCOGSActID & "',"
                        Else
                            strSQL = strSQL & " ExpenseAccountID=NULL,"
                        End If
                    End If


                    ' 12-13-2005
                    strSQL = strSQL & "LastUpdated = '" & MakeUSDATE((System.TimeZone.CurrentTimeZone.ToUniversalTime(Now)), True) & "'"
                    ' 12-13-2005
                    'insert a criteria for editindopendvb from expense entry form
                    strSQL = strSQL & " WHERE ELID ='" & Session("ls_GridGuid").ToString & "';"

                Else
                    ' Non-Jet form of the same UPDATE. ls_GridGuid already carries its own quotes,
                    ' so the WHERE clause adds none.
                    strSQL = "UPDATE ExpenseLog SET "
                    strSQL = strSQL & "EmployeeID = '" & fp_SqlText(txtVendorID.Text) & "', "
                    strSQL = strSQL & "ELDescription = '" & mdlGProc.gf_CleanString(TxtDescription.Text) & "', "
                    strSQL = strSQL & "ExpID = '" & mdlGProc.gf_CleanString(txtActivity.Text) & "', "
                    If CDbl(txtrate.Text) <> 0 And txtrate.Text <> "Infinity" Then
                        If IsNumeric(CDec(txtrate.Text)) Then
                            ldblELCost = mdlGProc.gf_ConvertNumToUSDecimal(CStr(CDec(txtrate.Text.Trim)))
                            strSQL = strSQL & "ELCost = " & ldblELCost & ", "
                        End If
                    ElseIf CDbl(txtrate.Text) = 0 Or txtrate.Text = "" Then
                        ldblELCost = 0.0
                        strSQL = strSQL & "ELCost = 0 , "
                    End If
                    lstrExpId = gridVendorBills.SelectedItem.Cells(4).Text.Trim.Substring(0, gridVendorBills.SelectedItem.Cells(4).Text.Trim.IndexOf("|.")).Trim
                    strSQL += "ELBillable = " & IIf(chkBillable.Checked, -1, 0) & ", "
                    strSQL = strSQL & "ELDate = " & ls_VBdate & ", "
                    strSQL = strSQL & "ELUnits = '" & mdlGProc.gf_ConvertNumToUSDecimal(mdlGProc.gf_CleanString(txtUnits.Text)) & "', "
                    strSQL += "isSub ='-1',"
                    strSQL += "VendorBillID = " & ViewState("VendorBillGuidID") & ", "
                    strSQL += "ExpType ='0',"
                    strSQL = strSQL & "ProjectID = '" & fp_SqlText(txtProj.Text) & "', "
                    lstrCheckupateFlag = fp_CheckAllowUpdateTheseFileds(lblnEFSActive, txtProj.Text.Trim, txtActivity.Text.Trim, gridVendorBills.SelectedItem.Cells(3).Text.Trim, lstrExpId, lbleftISExemptedTax)
                    If lstrCheckupateFlag = "ExemptTaxReimbChrgAmnt" OrElse lstrCheckupateFlag = "ReimbChrgAmnt" Then
                        strSQL = strSQL & "Reimbursable = " & lstr_UseOT & ", "
                        strSQL = strSQL & "ELTax1 = " & ldblTax1_Rate & ", "
                        strSQL = strSQL & "ELTax2 = " & ldblTax2_Rate & ", "
                        strSQL = strSQL & "ELTax3 = " & ldblTax3_Rate & ", "
                        strSQL = strSQL & "PurchaseTaxRate = " & ldblPurchTaxRate & ", "
                    ElseIf lstrCheckupateFlag = "ExemptTax" Then
                        If txtProj.Text.Trim <> gridVendorBills.SelectedItem.Cells(3).Text.Trim Then
                            strSQL = strSQL & "ELTax1 = " & ldblTax1_Rate & ", "
                            strSQL = strSQL & "ELTax2 = " & ldblTax2_Rate & ", "
                            strSQL = strSQL & "ELTax3 = " & ldblTax3_Rate & ", "
                            strSQL = strSQL & "PurchaseTaxRate = " & ldblPurchTaxRate & ", "
                        End If
                    ElseIf lstrCheckupateFlag = "" Then
                    End If
                    strSQL = strSQL & "ELChgAmt = " & ldblELChgAmnt & ", "
                    If txtMarkUp.Text.Trim <> "" Then
                        strSQL = strSQL & "ELMarkup = " & mdlGProc.gf_ConvertNumToUSDecimal(txtMarkUp.Text) & ", "
                    End If

                    If lstrEFSReimb.Trim = "-1" Then
                        ' Do nothing. If VB Auto Approve is No and if it is NOT ENTRY BILLED 'WAITING FOR APPROVAL', or Entry Billed 'APPROVED')
                    ElseIf gridVendorBills.SelectedItem.Cells(17).Text.Trim.Replace("&nbsp;", "") = "" OrElse gridVendorBills.SelectedItem.Cells(17).Text.Trim = "0" Then

                        strSQL += "ApprovalStatus ='0',"
                        strSQL = strSQL & "ApprovedBy = '" & mdlGProc.gf_ExecuteQueryScalar("SELECT EmployeeID FROM Project WHERE ProjectID='" & fp_SqlText(txtProj.Text) & "';", Session("cnGlobal")) & "', "
                        strSQL += "ELPosted ='0',"
                    End If

                    If txtNewMemo.Text.Trim <> "" Then

                        strSQL = strSQL & "ELMemo = '" & txtNewMemo.Text.Replace("'", "''") & "', "
                        strSQL = strSQL & "ELMemoFlag ='-1',"

                    Else
                        ' A blank memo is stored as '' here, not as NULL.
                        strSQL = strSQL & "ELMemo = '', "
                        strSQL = strSQL & "ELMemoFlag ='0',"
                    End If


                    strSQL = strSQL & "ELXtra = '" & CInt(chkXtra.Checked) & "', "
                    If lstrExpId <> txtActivity.Text.Trim Then
                        strSQL = strSQL & "Other1 = '" & fp_getELMarkup("Other1", "Expense", "ExpID", txtActivity.Text) & "', "
                        strSQL = strSQL & "Other2 = '" & fp_getELMarkup("Other2", "Expense", "ExpID", txtActivity.Text) & "', "
                        strSQL = strSQL & "Other3 = '" & fp_getELMarkup("Other3", "Expense", "ExpID", txtActivity.Text) & "', "

                    End If
                    If gridVendorBills.SelectedItem.Cells(3).Text.Trim = txtProj.Text.Trim And lstrExpId = txtActivity.Text.Trim Then
                    Else
                        If (txtClassification.Text.Trim = "") Then
                            If lstrClassification = "" Then
                                strSQL = strSQL & "Classification = '" & mdlGProc.gf_GetClassification("", txtProj.Text, txtVendorID.Text) & "', "
                            Else
                                strSQL = strSQL & "Classification = '" & lstrClassification & "', "
                            End If
                        Else

                            strSQL = strSQL & "Classification = '" & txtClassification.Text.Replace("'", "''") & "', "

                        End If
                    End If
                    strSQL = strSQL & "ELCostForeign = CurrencyMultiplier*" & ldblELCost & ","
                    ' 10-25-2005
                    ' Adding Income and Expense Account IDs to update
                    If lstrExpId <> txtActivity.Text.Trim Then
                        lstr_expIncomeActID = mdlGProc.gf_ExecuteQueryScalar("SELECT IncomeAccountID FROM Expense WHERE ExpID = '" & fp_SqlText(txtActivity.Text.Trim) & "';", Session("cnGlobal"))
                        lstr_expCOGSActID = mdlGProc.gf_ExecuteQueryScalar("SELECT ExpenseAccountID FROM Expense WHERE ExpID = '" & fp_SqlText(txtActivity.Text.Trim) & "';", Session("cnGlobal"))
                        'If Expense is changed, then update the Income Account ID and Expense Accound ID

                        If lstr_expIncomeActID <> "" Then
                            strSQL = strSQL & " IncomeAccountID = '" & lstr_expIncomeActID & "',"
                        Else
                            strSQL = strSQL & " IncomeAccountID=NULL,"
                        End If
                        If lstr_expCOGSActID <> "" Then
                            strSQL = strSQL & " ExpenseAccountID = '" & lstr_expCOGSActID & "',"
                        Else
                            strSQL = strSQL & " ExpenseAccountID=NULL,"
                        End If
                    End If


                    ' 12-13-2005
                    strSQL = strSQL & "LastUpdated = '" & MakeUSDATE((System.TimeZone.CurrentTimeZone.ToUniversalTime(Now)), True) & "'"
                    ' 12-13-2005
                    'insert a criteria for editindopendvb from expense entry form
                    strSQL = strSQL & " WHERE ELID =" & Session("ls_GridGuid").ToString & ";"

                End If
                Try
                    '10-22-2005 updatequery
                    'perform an update query
                    If Session("giVB_AllowUpdate") = False Then
                        ' Without update permission the user sees an alert and nothing is written.
                        Page.ClientScript.RegisterClientScriptBlock(GetType(frmVendorBills), "Alert Message", "<script language=Javascript> alert('You do not have  permission to Update Record, Please contact your System Administrator.'); </script>")
                        Exit Sub
                    Else
                        ' A return of -1 from gf_ExecuteQuery is treated as failure. The exception
                        ' is rethrown and ends in the outer save-failed alert. Either way the
                        ' method leaves here, so the row-filling code below runs only for new
                        ' entries.
                        If mdlGProc.gf_ExecuteQuery(Session("cnGlobal"), strSQL) = -1 Then Throw New Exception("The entry was not updated.")
                        Exit Sub
                    End If
                Catch ex As Exception
                    Throw
                End Try
            Else
                '---------------------
                ' Setup the new Row for addition to the database
                objDR!ELID = System.Guid.NewGuid  'gets a new Guid
                '---------------------
                ' 04-15-2006
                ' 02-10-07
                Dim lstrELCurrID As String = mdlGProc.gf_ExecuteQueryScalar("SELECT CurrencyID From Employee Where EmployeeID='" & fp_SqlText(txtVendorID.Text.Trim) & "'", Session("cnGlobal")) & ""
                ' The vendor's CurrencyID selects the multiplier. With no currency, or no
                ' multiplier row for it, the multiplier is 1.
                If lstrELCurrID = "" Then
                    objDR("CurrencyMultiplier") = 1
                Else
                    objDR("CurrencyID") = lstrELCurrID
                    Dim lstrCurrMultSQL As String = "SELECT CurrentMultiplier FROM CurrencyMultiplier WHERE "
                    If Session("gs_DataProvider").ToUpper = "JET" Then
                        ' Jet compares a GUID column against the {guid {...}} literal form. Other
                        ' providers take the braced GUID as a quoted string.
                        lstrCurrMultSQL = lstrCurrMultSQL & "CurrencyID={guid {" & lstrELCurrID & "}}"
                    Else
                        lstrCurrMultSQL = lstrCurrMultSQL & "CurrencyID='{" & lstrELCurrID & "}'"
                    End If
                    lstrCurrencyMult = mdlGProc.gf_ExecuteQueryScalar(lstrCurrMultSQL, Session("cnGlobal")) & ""
                    If lstrCurrencyMult.Trim = "" Then
                        lstrCurrencyMult = 1
                    End If
                    ' The multiplier text is parsed with CDbl; an empty lookup result was replaced
                    ' by 1 above.
                    objDR("CurrencyMultiplier") = CDbl(lstrCurrencyMult)

                End If
            End If
            '---------------------
            objDR!EmployeeID = txtVendorID.Text.Trim
            objDR!ExpID = txtActivity.Text.Trim
            objDR!ELDescription = TxtDescription.Text.Trim
            ' 03-06-2008
            objDR!ELCost = CDec(txtrate.Text)
            objDR!ELBillable = IIf(chkBillable.Checked, -1, 0)
            objDR!ELDate = CDate(ls_VBdate)
            ' 03-06-2008
            objDR!ELUnits = CDec(txtUnits.Text)
            objDR!isSub = -1
            objDR!VendorBillID = Me.ViewState.Item("VendorBillGuidID_AsString")

            objDR!ExpType = 0
            objDR!ProjectID = txtProj.Text

            ' LastUpdated is stored in UTC, while CreatedOn below uses local time.
            objDR!LastUpdated = Date.UtcNow
            If strELID.Trim <> "" Then
                If lstrEFSReimb.Trim = "-1" Then
                    ' Do nothing as ApprovalStatus does not need to be changed. 'WAITING FOR APPROVAL', or Entry Billed 'APPROVED')
                ElseIf gridVendorBills.SelectedItem.Cells(17).Text.Trim.Replace("&nbsp;", "") = "" OrElse gridVendorBills.SelectedItem.Cells(17).Text.Trim = "0" Then

                    objDR!ApprovalStatus = 0
                    objDR!ApprovedBy = mdlGProc.gf_ExecuteQueryScalar("SELECT EmployeeID FROM Project WHERE ProjectID='" & fp_SqlText(txtProj.Text) & "';", Session("cnGlobal"))
                    objDR!ELPosted = 0
                End If
            Else
                ' A new entry is marked unbilled. The vendor's AutoApproveExpense lookup is
                ' checked first, then the project's AutoApproveEL. A value other than "0" from
                ' either gives status 2, the current user as approver and posted -1. Otherwise the
                ' status is 0, the project's EmployeeID is the approver, and the entry is
                ' unposted.
                objDR!ELBilled = "N"

                'If EMployee is AutoApproverBilling then ELApproval status should be 2 and approved by is Employee ID/WSID
                lstrAutoApproval = mdlGProc.gf_ExecuteQueryScalar("select AutoApproveExpense from employee WHERE employeeID='" & fp_SqlText(txtVendorID.Text) & "' and Employee.IsSub=-1 AND Employee.Status='Active';", Session("cnGlobal"))
                If lstrAutoApproval <> "0" Then
                    objDR!ApprovalStatus = 2
                    objDR!ApprovedBy = Session("gs_UserID")
                    objDR!ELPosted = -1
                ElseIf lstrEFSReimb <> "0" Then
                    objDR!ApprovalStatus = 2
                    objDR!ApprovedBy = Session("gs_UserID")
                    objDR!ELPosted = -1
                Else
                    objDR!ApprovalStatus = 0
                    objDR!ApprovedBy = mdlGProc.gf_ExecuteQueryScalar("SELECT EmployeeID FROM Project WHERE ProjectID='" & fp_SqlText(txtProj.Text) & "';", Session("cnGlobal"))
                    objDR!ELPosted = 0
                End If
            End If

            If txtNewMemo.Text.Trim <> "" Then
                objDR!ELMemo = txtNewMemo.Text
                objDR!ELMemoFlag = -1
            Else
                objDR!ELMemoFlag = 0

            End If

            ' Replaces the 0 set above with the type looked up for this expense.
            objDR!ExpType = fp_getExpenseType(txtActivity.Text)

            Try
                objDR!ELXtra = IIf(chkXtra.Checked, -1, 0)
            Catch ex As Exception

            End Try
            objDR!Other1 = fp_getELMarkup("Other1", "Expense", "ExpID", objDR!ExpID)
            objDR!Other2 = fp_getELMarkup("Other2", "Expense", "ExpID", objDR!ExpID)
            objDR!Other3 = fp_getELMarkup("Other3", "Expense", "ExpID", objDR!ExpID)

            '---------------------
            ' 10-11-2005
            '03-08-2006
            lblnEFSActive = fp_getRatesfromEFS(txtProj.Text, objDR!EmployeeID, objDR!ExpID, ldblPayItemRate, ldblEFSCost, ldblCurrMult, ldblTax1, ldblTax2, ldblTax3, lstr_UseOT, lstrClassification)
            ' Uses the same source choice as the update path: EFS values when fp_getRatesfromEFS
            ' returns True, otherwise the Expense row.
            If (lblnEFSActive) Then
                objDR!Reimbursable = lstr_UseOT
                objDR!ELTax1 = ldblTax1
                objDR!ELTax2 = ldblTax2
                objDR!ELTax3 = ldblTax3
            Else
                objDR!Reimbursable = fp_getReimbStatus("Reimbursable", "Expense", "ExpID", objDR!ExpID)
                objDR!ELTax1 = fp_getELMarkup("Tax1_Rate", "Expense", "ExpID", objDR!ExpID)
                objDR!ELTax2 = fp_getELMarkup("Tax2_Rate", "Expense", "ExpID", objDR!ExpID)
                objDR!ELTax3 = fp_getELMarkup("Tax3_Rate", "Expense", "ExpID", objDR!ExpID)
            End If
            '10-14-2005
            'End change


            ' Dollar Image Changes
            If txtMarkUp.Text.Trim <> "" Then
                objDR!ELMarkup = CDec(mdlGProc.gf_ConvertUSNumToGlobalDecimal(txtMarkUp.Text))
            Else
                ' A blank markup is stored as 0, which gives a multiplier of 1 below.
                objDR!ELMarkup = 0
            End If

            '11-07-2005
            'code change for markup for VB..
            ldblMarkup = objDR!ELMarkup
            ldblMarkup = 1 + (ldblMarkup / 100)

            ldblCost = objDR!ELCost
            ldblUnits = objDR!ELUnits
            ldblTax_SUM = objDR!ELTax1 + objDR!ELTax2 + objDR!ELTax3
            ldblTax_SUM = 1 + (ldblTax_SUM / 100)
            ldblPayItemRate2 = 1 + (ldblPurchTaxRate / 100)

            ' 11-15-2005
            If ff_IsProjectTaxExempted(txtProj.Text) = True Then
                ' A tax-exempt project stores zero taxes and leaves out the tax factor. The charge
                ' is rounded to Session("No_Decimals") places; for example, 2 places turns 181.818
                ' into 181.82.
                objDR!ELTax1 = 0
                objDR!ELTax2 = 0
                objDR!ELTax3 = 0
                ldblELChgAmnt = ((ldblCost * ldblUnits) / ldblPayItemRate2) * ldblMarkup
                objDR!ELChgAmt = Math.Round(ldblELChgAmnt, Session("No_Decimals"))
            Else
                ' Recomputes the tax sum with DBNull rates counted as 0. For example, 5, DBNull
                ' and 2 give 7, so the factor is 1.07.
                ldblTax_SUM = (IIf(objDR!ELTax1 Is DBNull.Value, 0, objDR!ELTax1)) + (IIf(objDR!ELTax2 Is DBNull.Value, 0, objDR!ELTax2)) + (IIf(objDR!ELTax3 Is DBNull.Value, 0, objDR!ELTax3))
                ldblTax_SUM = 1 + (ldblTax_SUM / 100)
                ldblELChgAmnt = ((ldblCost * ldblUnits) / ldblPayItemRate2) * ldblMarkup * ldblTax_SUM
                objDR!ELChgAmt = Math.Round(ldblELChgAmnt, Session("No_Decimals"))
            End If
            'Change ENDS here
            '
            objDR!PurchaseTaxRate = ldblPurchTaxRate
            ' 10-21-2005
            ' Adding Defaults to the Expense field
            objDR!ELFlag1 = 0
            objDR!ELFlag2 = 0
            objDR!ELFlag3 = 0
            '----------------------------------
            ' Set ShowMemooninvoices and propogate
            ' 03-07-2008
            If gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARDMEMO_MEMOONINVOICES", "-1", False, "") Then
                objDR!ShowMemoOnInvoice = -1
            Else
                objDR!ShowMemoOnInvoice = 0
            End If
            '----------------------------------
            ' 03-07-2008
            If gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARDMEMO_MEMOONJOURNAL", "0", False, "") Then
                objDR!ShowMemoOnJournal = -1
            Else
                objDR!ShowMemoOnJournal = 0
            End If

            'textbox for Classification
            '28-11-2006
            If txtClassification.Text = "" Then
                ' Classification for a new entry follows the same order as the update path: text
                ' box, then EFS classification, then gf_GetClassification.
                If lstrClassification = "" Then
                    objDR!Classification = mdlGProc.gf_GetClassification("", objDR!ProjectID & "", txtVendorID.Text)
                Else
                    objDR!Classification = lstrClassification
                End If

            Else
                objDR!Classification = txtClassification.Text
            End If
            '----------------------------------
            ' 02-05-2008

            lstr_expIncomeActID = mdlGProc.gf_ExecuteQueryScalar("SELECT IncomeAccountID FROM Expense WHERE ExpID = '" & fp_SqlText(objDR!ExpID) & "';", Session("cnGlobal"))
            lstr_expCOGSActID = mdlGProc.gf_ExecuteQueryScalar("SELECT ExpenseAccountID FROM Expense WHERE ExpID = '" & fp_SqlText(objDR!ExpID) & "';", Session("cnGlobal"))

            ' An expense with no account IDs leaves these columns DBNull rather than empty
            ' strings.
            If lstr_expIncomeActID = "" Then
                objDR!IncomeAccountID = System.DBNull.Value
            Else
                objDR!IncomeAccountID = lstr_expIncomeActID
            End If

            If lstr_expCOGSActID = "" Then
                objDR!ExpenseAccountID = System.DBNull.Value
            Else
                objDR!ExpenseAccountID = lstr_expCOGSActID
            End If
            '---------------------
            ' Add New Expense Entry record to database

            ' 01-10-2006
            objDR!ELCostForeign = objDR!CurrencyMultiplier * objDR!ELCost
            ' ELCostForeign above is the multiplier times the cost; for example, a multiplier of
            ' 1.25 and a cost of 80 give 100.
            objDR!CreatedOn = Now()
            '===========================================
            '02.09.2008
            objDT.Rows.Add(objDR)
            'Set security property
            If Session("giVB_AllowUpdate") = False Then

                ' The row is added to the table before this check. Without update permission the
                ' adapter never runs, so nothing is inserted and the edit panel is only hidden.
                Call HideControls("Hide Edit Panel")
                Exit Sub
            End If
            ' Sends the added row to the database through the command builder's INSERT.
            objDtAdpt.Update(objDT)

            objDtAdpt.Dispose()
            objDT.Dispose()
            ' Reloads the bill grid from its first page so the new entry appears, and resets the
            ' first-click flag.
            fp_fillPreviouTabVendorBillgrid(0)
            Me.ViewState.Item("CheckPreviousTab_IsClickedFirstTime") = 0
            'now we need to hide the form.
            Call HideControls("Hide Edit Panel")
        Catch ex As Exception
            ' Any failure in either path, including a rethrown update error, ends here as a
            ' generic alert. The edit panel stays open because HideControls is not reached.
            Page.ClientScript.RegisterClientScriptBlock(GetType(frmVendorBills), "Alert Message", "<script language=Javascript> alert('The record could not be saved.'); </script>")
        End Try

    End Sub

    ''' <summary>
    ''' Convert.ToString turns Nothing into an empty string, and single quotes are doubled for use
    ''' inside a SQL literal; for example, A'B becomes A''B.
    ''' </summary>
    Private Shared Function fp_SqlText(ByVal lobjValue As Object) As String
        Return Convert.ToString(lobjValue).Replace("'", "''")
    End Function


End Class
