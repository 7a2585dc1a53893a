' Saves the project edit form back to the Project table. fp_Update checks the input first and
' looks up the term and currency IDs. It can then push status, custom invoice number or contract
' amount changes down to child phases. It then takes one of two paths. The first is a short UPDATE
' over the project and all its descendants, after which it returns. The second builds a full
' UPDATE of this single row from every form control. Session("ProjectID") is turned into a quoted
' IN-list for the SQL and set back to the plain ID afterwards. Hidden change flags are cleared at
' the end so the next postback starts fresh.
Imports System.Data
Imports System.Data.OleDb
Imports System
Imports Microsoft.VisualBasic
Imports System.Math


Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.IO
Imports System.Collections.Generic

Partial Public Class Project_ProjectEdit
    Inherits System.Web.UI.Page


    ''' <summary>
    ''' Two Try levels are nested. An error in the save itself reaches the inner Catch, which shows
    ''' a generic alert, and the reset steps after it still run. Anything thrown outside that block
    ''' is shown by Alert.Show. An Exit Sub inside the inner block skips the group-list update and
    ''' the reset block that come after it.
    ''' </summary>
    Private Sub fp_Update()
        Try
            'Adding lblID to Session("ProjectID") to resolve errors when user clicks on back button immediately after updating a project/phase
            Session("ProjectID") = lblID.Text

            Dim ls_SQL As String = ""
            Try
                Dim lo_Command As OleDbCommand
                Dim ls_Status As String

                ' A partial entry stops the save before anything is written. Session("ProjectID")
                ' has already been set to the plain ID above.
                If ff_IsPartialEntry() = True Then Exit Sub
                Dim OldClientID As String
                Dim pStatus As String

                OldClientID = Session("pClientID")
                pStatus = cmbStatus.SelectedValue

                ' Custom-field validation for the project type must pass, or nothing is saved.
                If objCustomUIProject.ValidateOtherFieldsForTypes(Page) = False Then
                    Exit Sub
                End If

                ' This runs before any SQL is built, so whatever it changes on the page is what
                ' the UPDATE statements below read.
                If ChkSameasClient.Checked = True Then
                    'for adding Client information for Project when check box is True  
                    fp_UseClientAddress()
                End If

                ' Session("pClientID") holds the client last loaded or saved. It is refreshed at
                ' the end of each save, so the client-derived helpers run only when the client has
                ' changed since then.
                If txtClientAjax.Text.Trim <> Session("pClientID").ToString() Then
                    'Moved the specific code to the below function
                    fp_UpdatedClientID()
                    fp_UseClientTaxExp()
                    fp_SetClientFeeSchedule()
                End If


                ' The alerts from here to the recurring check are warnings only; none of them
                ' stops the save. Each uses the same type and key "Alert Message".
                ' ClientScriptManager keeps only the first block registered under a given type and
                ' key, so only the first warning in a request reaches the browser.
                If cmbStatus.SelectedValue = "Main" And cmbContractType.SelectedValue = "Recurring" Then
                    ls_Status = "If you assign the status Main to a " & Session("gs_Project_CusLabels_0") & ", you will"
                    ls_Status += " not be able to record time and expenses against this " & Session("gs_Project_CusLabels_0") & " ID."
                    ls_Status += " When the contract type is specified recurring, you will need to specify the frequency at which you like to bill on the billing tab."
                    ls_Status += " See help file for more information for phased " & Session("gs_Project_CusLabels_0") & "s and "
                    Page.ClientScript.RegisterClientScriptBlock(GetType(Project_ProjectEdit), "Alert Message", "<script language=Javascript> alert('" & ls_Status & "'); </script>")

                End If


                ' The warning text uses the custom project label from
                ' Session("gs_Project_CusLabels_0") for the word "project".
                If cmbStatus.SelectedValue = "Main" And hiddenProjPhase.Value <> "Main" Then
                    ls_Status = "If you assign the status Main to a " & Session("gs_Project_CusLabels_0") & ", you will"
                    ls_Status += " not be able to record time and expenses against this " & Session("gs_Project_CusLabels_0") & " ID."
                    ls_Status += " See help file for more information for phased " & Session("gs_Project_CusLabels_0") & "s."
                    Page.ClientScript.RegisterClientScriptBlock(GetType(Project_ProjectEdit), "Alert Message", "<script language=Javascript> alert('" & ls_Status & "'); </script>")
                End If

                ' Val returns 0 for text that is not numeric. So the amount part of the test fires
                ' only on a negative recurring amount; a missing frequency also fires it.
                If (cmbContractType.SelectedValue = "Recurring" Or cmbContractType.SelectedValue = "Recurring With Cap" Or cmbContractType.SelectedValue = "Recurring + Expense") And (Val(mskRecurring.Text) < 0 Or cmbFreq.SelectedValue = "" Or cmbFreq.Text = "") Then
                    Page.ClientScript.RegisterClientScriptBlock(GetType(Project_ProjectEdit), "Alert Message", "<script language=Javascript> alert('The contract type selected is Recurring type. Please select the recurring amount and frequency at which you like to bill on the billing tab.' ); </script>")
                End If


                Dim lo_TermCNMD As OleDbCommand
                Dim lo_TermID As Guid
                ' The selected term name is turned into its TermID with a parameterised query.
                ' lo_TermID is read again only where the same non-empty test holds.
                If ddProjectTerm.SelectedValue.ToString <> "" Then
                    ls_SQL = "Select TermID from TermsTable where Name = ?"
                    lo_TermCNMD = New OleDbCommand(ls_SQL, Session("cnGlobal"))
                    lo_TermCNMD.Parameters.AddWithValue("@Name", ddProjectTerm.SelectedValue)
                    lo_TermID = lo_TermCNMD.ExecuteScalar
                End If


                Dim lo_CurrencyID As Guid
                ' Works the same way for currency: the selected country is looked up to get its
                ' CurrencyID. The result is used only when a currency is selected.
                If ddProjectCurrency.SelectedValue <> "" Then
                    ls_SQL = "Select CurrencyID from CurrencyMultiplier where Country = ?"
                    Dim lo_CurrencyIDCmd As OleDbCommand
                    lo_CurrencyIDCmd = New OleDbCommand(ls_SQL, Session("cnGlobal"))
                    lo_CurrencyIDCmd.Parameters.AddWithValue("@Country", ddProjectCurrency.SelectedValue)
                    lo_CurrencyID = lo_CurrencyIDCmd.ExecuteScalar

                End If

                ' With custom numbering on and no number typed, the last number is taken from
                ' Session("LastInvNum"), keeping only the text between the first "{" and the "}"
                ' after it. Example: "ABC{1042}X" becomes "1042}X" after Remove(0, 4), then "1042"
                ' after Substring(0, 4). If there is no "}", Substring gets -1 and throws, which
                ' the inner Catch reports as a save error.
                If chkCustInvoiceNo.Checked = True And txtLastInvNo.Text = "" Then
                    txtLastInvNo.Text = Session("LastInvNum").ToString()
                    txtLastInvNo.Text = txtLastInvNo.Text.Remove(0, txtLastInvNo.Text.IndexOf("{") + 1)
                    txtLastInvNo.Text = txtLastInvNo.Text.Substring(0, txtLastInvNo.Text.IndexOf("}"))
                End If
                Dim ls_TotalInvNum As String = String.Empty

                ' Number, prefix and suffix are checked as one string. For example, 90 + 3 + 3 =
                ' 96 characters is rejected, and the method exits before any UPDATE runs.
                ls_TotalInvNum = txtLastInvNo.Text & txtLastInvNoPrefix.Text & txtLastInvNoSuffix.Text
                If ls_TotalInvNum.Length > 95 Then
                    Page.ClientScript.RegisterClientScriptBlock(GetType(Project_ProjectEdit), "Alert Message", "<script language=Javascript> alert('Last Invoice Number exceeds its maximum limit,please specify number within limits.' ); </script>")
                    Exit Sub
                End If

                ' ls_HierarcyData holds the descendant IDs of this project. It feeds the phase
                ' cascades below and is appended to the IN-list built in the short path. That
                ' concatenation expects it to already be SQL text that can follow a comma.
                ls_HierarcyData = ff_GetAllChildNodes(Session("ProjectID").ToString())

                ' Hidden fields carry change flags from the page. Only the exact text "True"
                ' triggers a cascade.
                If hdnPrjPhasesStatusChange.Value = "True" Then
                    fp_UpdatetProjectPhasesStatus(ls_HierarcyData)
                End If

                ' The hidden field's text is converted to Boolean for this comparison, so it must
                ' hold "True" or "False". The reset at the end writes False into it rather than an
                ' empty string.
                If hdnPrjPhasesCustomInvoicenoChange.Value = True Then
                    fp_UpdatetProjectPhasesCustInvNo(ls_HierarcyData)
                End If

                ' Recomputes the contract amount for each child phase that has a PhasePercent.
                If hdnContAmtChangeForPhases.Value = "True" Then
                    Dim ls_PhasesSQL As String = ""
                    Dim lt_PhasesTable As DataTable
                    Dim lt_PhasesTableAdpt As OleDbDataAdapter
                    ' The SQL provider gets IS NOT NULL; any other provider gets the "<> NULL"
                    ' form.
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        ls_PhasesSQL = "SELECT * FROM Project where ParentProjectID = ? and PhasePercent IS NOT NULL"
                    Else
                        ls_PhasesSQL = "SELECT * FROM Project where ParentProjectID = ? and PhasePercent <> NULL"
                    End If

                    lt_PhasesTable = New DataTable
                    lt_PhasesTableAdpt = New OleDbDataAdapter(ls_PhasesSQL, CType(Session("cnGlobal"), OleDbConnection))
                    ' Session("ProjectID") still holds the plain ID at this point, the same value
                    ' as lblID.Text. The IN-list form is assigned only later.
                    lt_PhasesTableAdpt.SelectCommand.Parameters.AddWithValue("@ParentProjectID", lblID.Text.Trim)
                    lt_PhasesTableAdpt.Fill(lt_PhasesTable)
                    If lt_PhasesTable.Rows.Count > 0 Then
                        ' One call per phase row. Each call passes the parent ID, the new contract
                        ' amount text and that row's PhasePercent.
                        For lint_Rowcnt As Integer = 0 To lt_PhasesTable.Rows.Count - 1
                            fp_ChangeContAmtForPhases(Session("ProjectID"), txtContractAmt.Text, lt_PhasesTable.Rows(lint_Rowcnt).Item("PhasePercent"))
                        Next
                    End If
                    lt_PhasesTableAdpt.Dispose()
                    lt_PhasesTable.Dispose()
                End If


                ' Short path: when either flag is "True", it updates only address, tax-exclusion,
                ' fee schedule, interest, contract amount and possibly status. It applies these to
                ' this project and every descendant, then exits. The group list and the reset of
                ' the contract-amount and phase-status flags at the end are skipped on this path.
                If hiddenProjPhase.Value = "True" Or hdnMainProjAddress.Value = "True" Then
                    ' Single quotes in the ID are doubled inside the literal. For example, P'1
                    ' becomes 'P''1', followed by the descendant list.
                    Session("ProjectID") = "'" & lblID.Text.Replace("'", "''") & "'," & ls_HierarcyData

                    ' OleDb parameters are positional. Values must be added in the same order as
                    ' their "?" placeholders appear in ls_SQL.
                    Dim lo_UpdateValues As New List(Of Object)
                    ls_SQL = "UPDATE Project " & "SET "

                    If hdnMainProjAddress.Value = "True" Then
                        ls_SQL = ls_SQL & "ProjectStreet = '" & mdlGProc.gf_CleanString(txtStreet.Text) & "', "
                        ls_SQL = ls_SQL & "ProjectStreet2 = '" & mdlGProc.gf_CleanString(txtStreet2.Text) & "', "
                        ls_SQL = ls_SQL & "ProjectCity = '" & mdlGProc.gf_CleanString(txtCity.Text) & "', "
                        ls_SQL = ls_SQL & "ProjectState = '" & mdlGProc.gf_CleanString(txtState.Text) & "', "
                        ls_SQL = ls_SQL & "ProjectZip = '" & mdlGProc.gf_CleanPhoneNumber(txtZip.Text) & "', "
                        ls_SQL = ls_SQL & "ProjectCountry = '" & mdlGProc.gf_CleanString(txtCountry.Text) & "', "
                        ' CInt(True) in VB is -1. These columns therefore receive the quoted text
                        ' '-1' or '0'.
                        ls_SQL = ls_SQL & "MSTNoItemTax = '" & CInt(chkMSTExcServiceTax.Checked) & "', "
                        ls_SQL = ls_SQL & "METNoItemTax = '" & CInt(chkMETExcExpenseTax.Checked) & "', "
                        ls_SQL = ls_SQL & "FSID = ?, "
                        lo_UpdateValues.Add(cmbFS2.SelectedValue)
                        ls_SQL = ls_SQL & "FSExpID = ?, "
                        lo_UpdateValues.Add(cmbFSExp2.SelectedValue)
                        ls_SQL = ls_SQL & "FSID2 = ?, "
                        lo_UpdateValues.Add(cmbDFS2.SelectedValue)
                        ls_SQL = ls_SQL & "ProjectIRateDays = ?, "
                        lo_UpdateValues.Add(txtInterestDays.Text)
                        ls_SQL = ls_SQL & "ProjectIRate = ?, "
                        ' Each clause here ends with ", " so that the ProjectConAmt clause can
                        ' follow.
                        lo_UpdateValues.Add(txtInterestMonthly.Text)
                    End If

                    'Contract Amount disappears
                    If txtContractAmt.Text <> 0 And txtContractAmt.Text <> "Infinity" Then
                        If IsNumeric(CDec(txtContractAmt.Text)) Then
                            'Value is not updating for amounts in Projects tree 
                            ls_SQL = ls_SQL & "ProjectConAmt = " & mdlGProc.gf_ConvertNumToUSDecimal(FormatNumber(CDec(txtContractAmt.Text), gs_DecimalPlacesForAmounts)) & " "
                        End If
                    Else
                        ' A zero amount is written as the literal 0.
                        If txtContractAmt.Text = 0 Or txtContractAmt.Text = "" Then
                            ls_SQL = ls_SQL & "ProjectConAmt = 0  "
                        End If
                    End If

                    ' Status is cascaded only for Inactive. The leading comma joins it to the
                    ' ProjectConAmt clause before it.
                    If hiddenProjPhase.Value = "True" Then
                        If cmbStatus.SelectedValue = "Inactive" Then
                            ls_SQL = ls_SQL & ", ProjectStatus = '" & cmbStatus.SelectedValue & "' "
                        End If
                    End If

                    ls_SQL += " WHERE ProjectID IN (" & Session("ProjectID") & ");"

                    Try
                        lo_Command = New OleDbCommand(ls_SQL, Session("cnGlobal"))
                        ' Binds the collected values in order, one for each placeholder.
                        For Each lo_Value As Object In lo_UpdateValues
                            lo_Command.Parameters.AddWithValue("?", lo_Value)
                        Next
                        lo_Command.ExecuteNonQuery()

                    Catch ex As Exception
                        ' Rethrows so that the inner Catch shows the generic save error.
                        Throw
                    End Try

                    'Write to the file
                    Try
                        ' A logging failure is swallowed so it never undoes or blocks the update
                        ' that already ran.
                        WriteToEventLogFile(Session("gs_UserID").ToString(), "Project", "Modify", lblID.Text.Trim & " ")
                    Catch exc As Exception
                    End Try

                    ' Repeats the reset done at the end of the method, because the Exit Sub below
                    ' bypasses that block. Session("ProjectID") goes back to the bare ID for later
                    ' requests.
                    Session("pClientID") = txtClientAjax.Text.Trim()
                    txtContractAmt.Attributes.Remove("onchange")
                    cmbStatus.Attributes.Remove("onchange")
                    hiddenProjPhase.Value = ""
                    hdnMainProjAddress.Value = ""
                    FSChildNodes.Clear()
                    Session("ProjectID") = lblID.Text
                    Exit Sub
                ElseIf hiddenProjPhase.Value = "False" Or hdnMainProjAddress.Value = "False" Then
                    Session("ProjectID") = "'" & lblID.Text.Replace("'", "''") & "'"
                Else
                    Session("ProjectID") = "'" & lblID.Text.Replace("'", "''") & "'"
                End If

                ' Every clause in the full UPDATE ends with a comma except the last one. Keep that
                ' pattern when adding or moving columns.
                ls_SQL = "UPDATE Project " & "SET "


                ' If any part of the date is still a placeholder (MM, DD or YYYY), an empty date
                ' is passed. Otherwise the three parts are combined, formatted with MakeUSDATE and
                ' written for the current provider.
                If cmbStartMonth.SelectedValue = "MM" Or cmbStartDay.SelectedValue = "DD" Or cmbStartYear.SelectedValue = "YYYY" Then
                    ls_SQL = ls_SQL & gf_AppendSQLUpdateString("ProjectStartDate", "", "Date", "JET") & ","
                Else
                    Dim ld_Date As Date
                    ld_Date = gf_ConvertDateToString(cmbStartDay.SelectedValue, cmbStartMonth.SelectedValue, cmbStartYear.SelectedValue)


                    ls_SQL = ls_SQL & gf_AppendSQLUpdateString("ProjectStartDate", MakeUSDATE(ld_Date), "Date", Session("gs_DataProvider")) & ","
                End If

                ' LastUpdated gets an empty date value. What is written is decided by
                ' gf_AppendSQLUpdateString for the current provider.
                ls_SQL = ls_SQL & gf_AppendSQLUpdateString("LastUpdated", "", "Date", Session("gs_DataProvider")) & ","

                If cmbDDMonth.SelectedValue = "MM" Or cmbDDDay.SelectedValue = "DD" Or cmbDDYear.SelectedValue = "YYYY" Then
                    ls_SQL = ls_SQL & gf_AppendSQLUpdateString("DueDate", "", "Date", "JET") & ","
                Else
                    Dim ld_Date As Date
                    ld_Date = gf_ConvertDateToString(cmbDDDay.SelectedValue, cmbDDMonth.SelectedValue, cmbDDYear.SelectedValue)


                    ls_SQL = ls_SQL & gf_AppendSQLUpdateString("DueDate", MakeUSDATE(ld_Date), "Date", Session("gs_DataProvider")) & ","
                End If


                ' Text columns pass "JET" as the provider whatever Session("gs_DataProvider")
                ' holds. Only date and guid columns use the session provider.
                ls_SQL = ls_SQL & gf_AppendSQLUpdateString("ProjectCode", txtCode.Text, "String", "JET") & ","
                ls_SQL = ls_SQL & gf_AppendSQLUpdateString("ProjectPhase", txtPhase.Text, "String", "JET") & ","
                ls_SQL = ls_SQL & gf_AppendSQLUpdateString("ProjectName", txtName.Text, "String", "JET") & ","

                ls_SQL = ls_SQL & gf_AppendSQLUpdateString("ProjectPONum", txtPONumber.Text, "String", "JET") & ","

                ls_SQL = ls_SQL & gf_AppendSQLUpdateString("ProjectStreet", txtStreet.Text, "String", "JET") & ","
                ls_SQL = ls_SQL & gf_AppendSQLUpdateString("ProjectStreet2", txtStreet2.Text, "String", "JET") & ","
                ls_SQL = ls_SQL & gf_AppendSQLUpdateString("ProjectCity", txtCity.Text, "String", "JET") & ","
                ls_SQL = ls_SQL & gf_AppendSQLUpdateString("ProjectState", txtState.Text, "String", "JET") & ","
                ls_SQL = ls_SQL & gf_AppendSQLUpdateString("ProjectZip", txtZip.Text, "String", "JET") & ","
                ls_SQL = ls_SQL & gf_AppendSQLUpdateString("ProjectCountry", txtCountry.Text, "String", "JET") & ","
                ls_SQL = ls_SQL & gf_AppendSQLUpdateString("ProjectOther1", txtOther1.Text, "String", "JET") & ","
                ls_SQL = ls_SQL & gf_AppendSQLUpdateString("ProjectOther2", txtOther2.Text, "String", "JET") & ","
                ls_SQL = ls_SQL & gf_AppendSQLUpdateString("ProjectOther3", txtOther3.Text, "String", "JET") & ","
                ls_SQL = ls_SQL & gf_AppendSQLUpdateString("ProjectOther4", txtOther4.Text, "String", "JET") & ","
                ls_SQL = ls_SQL & gf_AppendSQLUpdateString("ProjectMemo", txtMemo.Text, "String", "JET") & ","
                ls_SQL = ls_SQL & gf_AppendSQLUpdateString("ClientID", txtClientAjax.Text, "String", "JET") & ","
                ls_SQL = ls_SQL & gf_AppendSQLUpdateString("EmployeeID", txtMangr.Text, "String", "JET") & ","


                ' An over-long memo is cut to its first 254 characters; for example, 300 becomes
                ' 254. The cut text is written back to the box so the page shows what was saved.
                If txtMenoOnInvoice.Text.Length > 255 Then
                    Dim trimText = txtMenoOnInvoice.Text
                    txtMenoOnInvoice.Text = trimText.Substring(0, 254)
                End If

                ' Checkbox values are inlined unquoted here, as -1 for checked and 0 for
                ' unchecked.
                ls_SQL = ls_SQL & "MSTNoItemTax = " & (CInt(chkMSTExcServiceTax.Checked)) & ", "
                ls_SQL = ls_SQL & "METNoItemTax = " & (CInt(chkMETExcExpenseTax.Checked)) & ", "
                ls_SQL = ls_SQL & "ExpPartofContract = " & (CInt(chkExpensePartOfContract.Checked)) & ", "

                ls_SQL = ls_SQL & "UseCustomInvNum = " & CInt(chkCustInvoiceNo.Checked) & ", "
                ls_SQL = ls_SQL & "ProjectControlOff = " & CInt(ChkPCOff.Checked) & ", "

                ls_SQL = ls_SQL & "TEMemoRequired = " & CInt(chkTEMemoRequired.Checked) & ", "
                ls_SQL = ls_SQL & "ELMemoRequired = " & CInt(chkELMemoRequired.Checked) & ", "
                ls_SQL = ls_SQL & "ShowGST = " & CInt(chkShowGSTOnInvoices.Checked) & ", "
                ls_SQL = ls_SQL & "ShowACTSummary = " & CInt(ChkShowAccountSummaryOnInvoices.Checked) & ", "
                ' txtLastInvNo may hold the number taken from Session("LastInvNum") earlier in
                ' this method.
                ls_SQL = ls_SQL & gf_AppendSQLUpdateString("InvNum", txtLastInvNo.Text, "String", "JET") & ","

                ls_SQL = ls_SQL & gf_AppendSQLUpdateString("InvPrefix", txtLastInvNoPrefix.Text, "String", "JET") & ","
                ls_SQL = ls_SQL & gf_AppendSQLUpdateString("InvPostFix", txtLastInvNoSuffix.Text, "String", "JET") & ","

                ' Empty numeric boxes are set to 0 on the page. This happens before the
                ' conversions below read them.
                If txtRetainage.Text = "" Then
                    txtRetainage.Text = 0
                End If

                If txtRetainageMaxAmt.Text = "" Then
                    txtRetainageMaxAmt.Text = FormatNumber(0, gs_DecimalPlacesForAmounts)
                End If


                ls_SQL = ls_SQL & "RetainagePercent = " & mdlGProc.gf_ConvertNumToUSDecimal(txtRetainage.Text) & ", "
                ' The text is converted to Decimal, rounded to the configured decimal places, then
                ' written with a US decimal separator.
                ls_SQL = ls_SQL & "MaxRetainageAmt = " & mdlGProc.gf_ConvertNumToUSDecimal(FormatNumber(CType(txtRetainageMaxAmt.Text, Decimal), gs_DecimalPlacesForAmounts)) & ", "

                If txtMinRetainer.Text = "" Then
                    txtMinRetainer.Text = 0
                End If
                ls_SQL = ls_SQL & "MinimumRetainer = " & mdlGProc.gf_ConvertNumToUSDecimal(FormatNumber(CDbl(txtMinRetainer.Text), gs_DecimalPlacesForAmounts)) & ", "

                If txtFixedFee.Text = "" Then
                    txtFixedFee.Text = 0
                End If
                ls_SQL = ls_SQL & "FixedFee = " & mdlGProc.gf_ConvertNumToUSDecimal(txtFixedFee.Text) & ", "
                If txtFixedFeePercentage.Text = "" Then
                    txtFixedFeePercentage.Text = 0
                End If
                ' This percentage is written as a quoted value, unlike FixedFee just above.
                ls_SQL = ls_SQL & "FixedFeePercentage = '" & mdlGProc.gf_ConvertNumToUSDecimal(txtFixedFeePercentage.Text) & "', "

                ls_SQL = ls_SQL & gf_AppendSQLUpdateString("MessageOnInvoice", txtMenoOnInvoice.Text, "String", "JET") & ","

                ' The stored value is SelectedIndex - 1, and index 0 stores an empty string. For
                ' example, index 2 is stored as "1".
                If ddlTriggerType.SelectedIndex > 0 Then
                    ls_SQL = ls_SQL & gf_AppendSQLUpdateString("DelayFSTriggerType", ddlTriggerType.SelectedIndex - 1, "String", "JET") & ","
                Else
                    ls_SQL = ls_SQL & gf_AppendSQLUpdateString("DelayFSTriggerType", "", "String", "JET") & ","
                End If

                ' An empty trigger value defaults to 0 before it is written as a number.
                If txtTriggerValue.Text = "" Then
                    txtTriggerValue.Text = 0
                End If
                ls_SQL = ls_SQL & gf_AppendSQLUpdateString("DelayFSTriggerValue", txtTriggerValue.Text, "Number", "JET") & ","


                ' Each amount is rounded to gs_DecimalPlacesForAmounts places, then converted to a
                ' US decimal string for the Number clause.
                ls_SQL = ls_SQL & gf_AppendSQLUpdateString("PercentComplete", gf_ConvertNumToUSDecimal(txtProjPercentComplete.Text), "Number", "JET") & ","
                ls_SQL = ls_SQL & gf_AppendSQLUpdateString("ProjectConType", cmbContractType.SelectedValue, "String", "JET") & ","
                ls_SQL = ls_SQL & gf_AppendSQLUpdateString("ProjectConAmt", gf_ConvertNumToUSDecimal(FormatNumber(txtContractAmt.Text, gs_DecimalPlacesForAmounts)), "Number", "JET") & ","
                ls_SQL = ls_SQL & gf_AppendSQLUpdateString("ProjectConSettlementPercent", gf_ConvertNumToUSDecimal(FormatNumber(txtProjectSettelementAmt.Text, gs_DecimalPlacesForAmounts)), "Number", "JET") & ","
                ls_SQL = ls_SQL & gf_AppendSQLUpdateString("ContractLaborAmount", gf_ConvertNumToUSDecimal(FormatNumber(txtLaborAmt.Text, gs_DecimalPlacesForAmounts)), "Number", "JET") & ","
                ls_SQL = ls_SQL & gf_AppendSQLUpdateString("ContractExpAmount", gf_ConvertNumToUSDecimal(FormatNumber(txtExpAmt.Text, gs_DecimalPlacesForAmounts)), "Number", "JET") & ","

                ls_SQL = ls_SQL & gf_AppendSQLUpdateString("ProjectStatus", cmbStatus.SelectedValue, "String", "JET") & ","
                ' The four document types work the same way: a checked box stores "Custom" and an
                ' unchecked one stores "Standard". The paired file name is written either way.
                If ddInvType.Checked Then
                    ls_SQL = ls_SQL & gf_AppendSQLUpdateString("ProjectInvoiceType", "Custom", "String", "JET") & ","
                Else
                    ls_SQL = ls_SQL & gf_AppendSQLUpdateString("ProjectInvoiceType", "Standard", "String", "JET") & ","
                End If
                ls_SQL = ls_SQL & gf_AppendSQLUpdateString("ProjectInvoiceFile", txtInvFile.Text, "String", "JET") & ","
                If ddJointType.Checked Then
                    ls_SQL = ls_SQL & gf_AppendSQLUpdateString("ProjectJointInvType", "Custom", "String", "JET") & ","
                Else
                    ls_SQL = ls_SQL & gf_AppendSQLUpdateString("ProjectJointInvType", "Standard", "String", "JET") & ","
                End If
                ls_SQL = ls_SQL & gf_AppendSQLUpdateString("ProjectJointInvFile", txtJointFile.Text, "String", "JET") & ","
                If ddStatType.Checked Then
                    ls_SQL = ls_SQL & gf_AppendSQLUpdateString("ProjectStatementType", "Custom", "String", "JET") & ","
                Else
                    ls_SQL = ls_SQL & gf_AppendSQLUpdateString("ProjectStatementType", "Standard", "String", "JET") & ","
                End If
                ls_SQL = ls_SQL & gf_AppendSQLUpdateString("ProjectStatementFile", txtStatFile.Text, "String", "JET") & ","
                If ddMIType.Checked Then
                    ls_SQL = ls_SQL & gf_AppendSQLUpdateString("ProjectMIType", "Custom", "String", "JET") & ","
                Else
                    ls_SQL = ls_SQL & gf_AppendSQLUpdateString("ProjectMIType", "Standard", "String", "JET") & ","
                End If
                ls_SQL = ls_SQL & gf_AppendSQLUpdateString("ProjectMIFile", txtMIFile.Text, "String", "JET") & ","
                'rcv$ in invoice control 

                If mskRecurring.Text = "" Then
                    ' An empty recurring amount is set to "0" so that FormatNumber below gets a
                    ' number.
                    mskRecurring.Text = "0"
                End If
                ls_SQL = ls_SQL & gf_AppendSQLUpdateString("ProjectBillSchedRecurrAmt", gf_ConvertNumToUSDecimal(FormatNumber(mskRecurring.Text, gs_DecimalPlacesForAmounts)), "Number", "JET") & ","
                ls_SQL = ls_SQL & gf_AppendSQLUpdateString("ProjectBillSchedFreq", cmbFreq.SelectedValue, "String", "JET") & ","
                ' With no term selected, the column is set to NULL. Otherwise the TermID looked up
                ' earlier is written in guid form for the current provider.
                If ddProjectTerm.SelectedValue = "" Then
                    ls_SQL = ls_SQL & "TermID = NULL " & " , "
                Else
                    ls_SQL = ls_SQL & gf_AppendSQLUpdateString("TermID", lo_TermID.ToString, "guid", Session("gs_DataProvider")) & ","
                End If
                ' Currency follows the same NULL-or-guid rule, using the ID looked up earlier.
                If ddProjectCurrency.SelectedValue = "" Then
                    ls_SQL = ls_SQL & "CurrencyID = NULL " & " , "
                Else
                    ls_SQL = ls_SQL & gf_AppendSQLUpdateString("CurrencyID", lo_CurrencyID.ToString, "guid", Session("gs_DataProvider")) & ","
                End If


                ls_SQL = ls_SQL & gf_AppendSQLUpdateString("BudgetID", cmbBudget.SelectedValue, "String", "JET") & ","
                ls_SQL = ls_SQL & gf_AppendSQLUpdateString("FSID", cmbFS2.SelectedValue, "String", "JET") & ","
                ls_SQL = ls_SQL & gf_AppendSQLUpdateString("FSExpID", cmbFSExp2.SelectedValue, "String", "JET") & ","
                ls_SQL = ls_SQL & gf_AppendSQLUpdateString("FSID2", cmbDFS2.SelectedValue, "String", "JET") & ","
                ls_SQL = ls_SQL & gf_AppendSQLUpdateString("EstimateID", ddlEstimate.SelectedValue, "String", "JET") & ","
                ls_SQL = ls_SQL & gf_AppendSQLUpdateString("ProfileCode", txtProfileCode.Text, "String", "JET") & ","

                ls_SQL = ls_SQL & gf_AppendSQLUpdateString("CliConID", cmbContact2.SelectedValue, "String", "JET") & ","

                ' The retainer text goes through gf_ValidateConstraints before it is converted to
                ' a US decimal.
                ls_SQL = ls_SQL & gf_AppendSQLUpdateString("ProjectConRetainer", gf_ConvertNumToUSDecimal(gf_ValidateConstraints(mskRetainerAmt.Text, "String")), "Number", "JET") & ","

                ' ProjectIsPhase stores -1 or 0. ParentProjectID is taken from txtProjPhase as
                ' text.
                ls_SQL = ls_SQL & gf_AppendSQLUpdateString("ProjectIsPhase", CInt(chkProjectIsPhase.Checked), "Number", "JET") & ","
                ls_SQL = ls_SQL & gf_AppendSQLUpdateString("ParentProjectID", txtProjPhase.Text, "String", "JET") & ","
                ls_SQL = ls_SQL & gf_AppendSQLUpdateString("PhaseDescription", txtPhaseDescription.Text, "String", "JET") & ","

                ' PhasePercent is converted to a US decimal but written with the "String" type.
                ls_SQL = ls_SQL & gf_AppendSQLUpdateString("PhasePercent", mdlGProc.gf_ConvertNumToUSDecimal(txtPhasePercent.Text), "String", "JET") & ","

                ' The flags from here on are written as Number: -1 when checked, 0 when not.
                ls_SQL = ls_SQL & gf_AppendSQLUpdateString("SendInvToContact", CInt(SendInvoiceToContacts.Checked), "Number", "JET") & ","
                ls_SQL = ls_SQL & gf_AppendSQLUpdateString("SkipTEEval", CInt(chkSkipTEEval.Checked), "Number", "JET") & ","
                ls_SQL = ls_SQL & gf_AppendSQLUpdateString("SkipELEval", CInt(chkSkipELEval.Checked), "Number", "JET") & ","
                ls_SQL = ls_SQL & gf_AppendSQLUpdateString("StopatLimit", CInt(chkStopatLimit.Checked), "Number", "JET") & ","
                ls_SQL = ls_SQL & gf_AppendSQLUpdateString("PreventTEEL", CInt(chkUnPostTEEL.Checked), "Number", "JET") & ","
                ls_SQL = ls_SQL & gf_AppendSQLUpdateString("PreventEL", CInt(chkUnPostEL.Checked), "Number", "JET") & ","
                ls_SQL = ls_SQL & gf_AppendSQLUpdateString("ACRateSwitch", CInt(chkACRateSwitch.Checked), "Number", "JET") & ","
                ls_SQL = ls_SQL & gf_AppendSQLUpdateString("Use_ACfromBudgetOnly", CInt(chkUse_ACfromBudgetOnly.Checked), "Number", "JET") & ","
                ls_SQL = ls_SQL & gf_AppendSQLUpdateString("Use_ECfromBudgetOnly", CInt(chkUse_ECfromBudgetOnly.Checked), "Number", "JET") & ","
                ls_SQL = ls_SQL & gf_AppendSQLUpdateString("Use_EmpfromBudgetOnly", CInt(chkUseEmpfromBudg.Checked), "Number", "JET") & ","
                ls_SQL = ls_SQL & gf_AppendSQLUpdateString("Email_Invoice", CInt(chkEmail_Invoice.Checked), "Number", "JET") & ","
                ls_SQL = ls_SQL & gf_AppendSQLUpdateString("Joint_Invoice", CInt(chkJoint_Invoice.Checked), "Number", "JET") & ","
                ls_SQL = ls_SQL & gf_AppendSQLUpdateString("AutoApproveTE", CInt(chkautoappTE.Checked), "Number", "JET") & ","
                ls_SQL = ls_SQL & gf_AppendSQLUpdateString("AutoApproveEL", CInt(chkautoappEL.Checked), "Number", "JET") & ","
                ls_SQL = ls_SQL & gf_AppendSQLUpdateString("UseProjectMemoOnInv", CInt(chkProjectMemo.Checked), "Number", "JET") & ","
                ls_SQL = ls_SQL & gf_AppendSQLUpdateString("AlwaysInBR", CInt(chkAlwaysShowBR.Checked), "Number", "JET") & ","
                ls_SQL = ls_SQL & gf_AppendSQLUpdateString("StopatCtrlHrs", CInt(chkCtrlHrs.Checked), "Number", "JET") & ","
                ls_SQL = ls_SQL & gf_AppendSQLUpdateString("StopatCtrlExp", CInt(chkCtrlUnits.Checked), "Number", "JET") & ","
                ls_SQL = ls_SQL & gf_AppendSQLUpdateString("NoTax", CInt(chkTaxExempted.Checked), "Number", "JET") & ","

                ' Joining with "" turns Nothing into an empty string, so an empty or missing value
                ' writes 0 instead of calling the helper.
                If txtInterestDays.Text & "" = "" Then
                    ls_SQL = ls_SQL & "ProjectIRateDays = 0" & ","
                Else
                    ls_SQL = ls_SQL & gf_AppendSQLUpdateString("ProjectIRateDays", txtInterestDays.Text, "Number", "JET") & ","
                End If
                If txtInterestMonthly.Text & "" = "" Then
                    ls_SQL = ls_SQL & "ProjectIRate = 0" & ","
                Else
                    ls_SQL = ls_SQL & gf_AppendSQLUpdateString("ProjectIRate", gf_ConvertNumToUSDecimal(txtInterestMonthly.Text), "Number", "JET") & ","
                End If
                ls_SQL = ls_SQL & gf_AppendSQLUpdateString("MainServiceTax", gf_ConvertNumToUSDecimal(MainServiceTax.Text), "Number", "JET") & ","
                ls_SQL = ls_SQL & gf_AppendSQLUpdateString("MainExpenseTax", gf_ConvertNumToUSDecimal(MainExpenseTax.Text), "Number", "JET") & ","

                ls_SQL = ls_SQL & gf_AppendSQLUpdateString("ProjectOther5", txtOther5.Text, "String", "JET") & ","
                ls_SQL = ls_SQL & gf_AppendSQLUpdateString("ProjectOther6", txtOther6.Text, "String", "JET") & ","
                ls_SQL = ls_SQL & gf_AppendSQLUpdateString("DefaultGroupID", txtDefaultGroup.Text, "String", "JET") & ","
                ' This is the last SET clause, so it has no trailing comma.
                ls_SQL = ls_SQL & gf_AppendSQLUpdateString("ProjectOther7", txtOther7.Text, "String", "JET") & ""

                ' At this point Session("ProjectID") is a single quoted ID, so only this project
                ' row is matched.
                ls_SQL += " WHERE ProjectID IN (" & Session("ProjectID") & ");"

                ' The success message is registered before the UPDATE runs. A failure there goes
                ' to gp_ExceptionHandler, not to the generic save alert.
                Page.ClientScript.RegisterClientScriptBlock(GetType(Project_ProjectEdit), "Conformation Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Data Updated successfully!'); </script>")

                ' Session("ls_ConType") holds the contract type before this edit. Moving away from
                ' Marketing or Overhead calls fp_MarkTEasBillable(True), and this happens before
                ' the project row itself is updated.
                If (Session("ls_ConType") <> cmbContractType.SelectedValue) And (Session("ls_ConType") = "Marketing" Or Session("ls_ConType") = "Overhead") Then
                    Dim ls_Status1 As String
                    ls_Status1 = "Change detected to a marketing / overhead type " & Session("gs_Project_CusLabels_0") & ". "
                    ls_Status1 += " Time entries will automatically marked as Billable for this " & Session("gs_Project_CusLabels_0") & ""
                    Page.ClientScript.RegisterClientScriptBlock(GetType(Project_ProjectEdit), "Alert Message", "<script language=Javascript>alert('" & ls_Status1 & "' ); </script>")
                    fp_MarkTEasBillable(True)
                End If

                ' And binds tighter than Or, so this fires when the type has changed and either
                ' Fixed becomes Overhead or the new type is Marketing. For example, Overhead to
                ' Marketing meets both conditions: the first calls fp_MarkTEasBillable(True) and
                ' this one calls it with False.
                If (Session("ls_ConType") <> cmbContractType.SelectedValue) And (Session("ls_ConType") = "Fixed" And cmbContractType.SelectedValue = "Overhead" Or cmbContractType.SelectedValue = "Marketing") Then
                    Dim ls_Status1 As String
                    ls_Status1 = "Change detected to a marketing / overhead type " & Session("gs_Project_CusLabels_0") & ". "
                    ls_Status1 += " Time entries will automatically marked as NonBillable for this " & Session("gs_Project_CusLabels_0") & ""
                    Page.ClientScript.RegisterClientScriptBlock(GetType(Project_ProjectEdit), "Alert Message", "<script language=Javascript>alert('" & ls_Status1 & "' ); </script>")

                    fp_MarkTEasBillable(False)
                End If

                ' Errors here are handled in place and not rethrown, so logging and the reset
                ' below still run.
                Try
                    Dim lo_Command1 As OleDbCommand
                    lo_Command1 = New OleDbCommand(ls_SQL, Session("cnGlobal"))
                    lo_Command1.ExecuteNonQuery()
                Catch ex As Exception
                    mdlGProc.gp_ExceptionHandler(ex)
                End Try

                'Write to the file
                Try
                    ' A contract amount change gets its own log line and a journal entry, in
                    ' addition to the normal modify log.
                    If hdnContractAmountChanged.Value = "True" Then
                        WriteToEventLogFile(Session("gs_UserID").ToString(), "Project", "Modify", "Contract Amount Modified (" & lblID.Text.Trim & ")")
                        fp_InsertProjectJournalEntery()
                    End If

                    WriteToEventLogFile(Session("gs_UserID").ToString(), "Project", "Modify", lblID.Text.Trim & " ")
                Catch ex As Exception
                    mdlGProc.gp_ExceptionHandler(ex)
                End Try
            Catch ex As Exception
                ' The generic alert covers every error from the inner block. Execution then
                ' continues to the group update and the reset.
                Page.ClientScript.RegisterClientScriptBlock(GetType(Project_ProjectEdit), "Alert Message", "<script language=Javascript> alert('Error! Ocurred while saving data.' ); </script>")
            End Try


            ' Saves the group list selection for the project. This runs on the full-update path
            ' and after inner errors, but not on the early exits.
            gp_SetLstGroup(lblID.Text.Trim, "Project", lstGroups)

            ' Session("pClientID") takes the saved client, so the next save compares against it.
            ' The onchange handlers and the phase and address flags are cleared.
            Session("pClientID") = txtClientAjax.Text.Trim()
            txtContractAmt.Attributes.Remove("onchange")
            cmbStatus.Attributes.Remove("onchange")
            hiddenProjPhase.Value = ""
            hdnMainProjAddress.Value = ""
            FSChildNodes.Clear()

            ' Session("ProjectID") returns to the bare ID after being used as the IN-list, and the
            ' change flags are cleared for the next postback.
            Session("ProjectID") = lblID.Text
            hdnContractAmountChanged.Value = ""
            hdnPrjPhasesStatusChange.Value = ""
            ' fs_isUpdate is set only when this reset block runs.
            fs_isUpdate = True
            hdnPrjPhasesCustomInvoicenoChange.Value = False

        Catch ex As Exception
            ' Errors thrown outside the inner save block, such as from gp_SetLstGroup, are shown
            ' as a message box here.
            Alert.Show(ex.Message, "alert")
        End Try

    End Sub


End Class
