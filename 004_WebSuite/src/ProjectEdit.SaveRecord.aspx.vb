' Handles the save step of the project edit page by building one new Project row from the page's
' controls and inserting it. fp_SaveRecord first runs guard checks that end the save early: a
' partial entry, a duplicate code:phase ID, failed custom-field validation, a recurring contract
' with no amount or frequency, and an over-long invoice number. It then fills blank fields with
' defaults taken from settings and from the selected client, copies every control into a DataRow,
' and inserts it through a command-builder adapter. After the insert it updates group and security
' tables, logs the action, advances the project code counter and redirects to reload the project.
' Session("ProjectID") links these steps.
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.IO
Imports System.Web
Imports System.Web.Services
Imports System.Web.Script.Services

Partial Class Project_ProjectEdit
    Inherits System.Web.UI.Page

#Region "Save Function"
    'DESCRIPTION:   Update the record, or create a new one
    'PARAMETERS:    None
    Private Sub fp_SaveRecord()
        Dim strSQL As String
        Dim cmdBuilder As OleDb.OleDbCommandBuilder
        Dim da As OleDb.OleDbDataAdapter
        Dim dataRow As DataRow
        Dim dataTable As DataTable
        Dim lastinvno As String = String.Empty
        Try
            'Check that this is not a partial entry.  If it is, don't save the record.
            If ff_IsPartialEntry() = True Then
                lblID.Visible = False
                btnCreatePhase.Visible = False
                txtCode.Visible = True
                txtPhase.Visible = True
                txtCode.Focus()
                Exit Sub
            End If

            'perform processing that sets default values
            fp_defaultValues()
            strSQL = ""
            Dim NewDate As Date
            Dim NewDueDate As Date

            'Build the project ID from code and phase
            Dim strSQL_Primary As String
            strSQL_Primary = ""
            ' The primary key is the code and phase joined by a colon, e.g. code "1001" and phase
            ' "02" give "1001:02".
            strSQL_Primary = txtCode.Text & ":" & txtPhase.Text

            'If Project Code and Phase exists Then give duplicate ID Message.
            If ff_IsDuplicateProjectID(strSQL_Primary) Then
                Exit Sub
            End If

            'Check the custom fields on the page
            If objCustomUIProject.ValidateOtherFieldsForTypes(Page) = False Then
                Exit Sub
            End If

            ' The ID is stored in the session before the remaining checks run. Later steps read it
            ' back as the row key, for the group and security table updates, and in the redirect
            ' URL.
            Session("ProjectID") = strSQL_Primary
            lblID.Text = Session("ProjectID")

            '>> Copy the client address to the project if it applies
            If ChkSameasClient.Checked = True Then
                fp_UseClientAddress()
            End If

            ' A monthly interest rate of exactly "0" counts as unset. It is replaced by the
            ' MODULE_INTEREST_RATE setting (fallback "1.5") unless that setting is also zero.
            If txtInterestMonthly.Text = "0" Then
                Dim dInterestRate As Decimal
                dInterestRate = gf_ConvertUSNumToGlobalDecimal(gf_GetSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), "MODULE_INTEREST_RATE", "1.5", False, ""))
                If dInterestRate <> 0 Then
                    txtInterestMonthly.Text = dInterestRate
                End If
            End If 'Interest Rate

            ' A selected payment term wins over the days setting. Its text loses the "Net "
            ' prefix, so "Net 30" stores 30 interest days. Only when no term is chosen and the
            ' days are "0" is MODULE_INTEREST_DAYS (fallback "45") used.
            If ddProjectTerm.SelectedValue.ToString() <> "" Then
                txtInterestDays.Text = ddProjectTerm.Text.Replace("Net ", "")
            ElseIf txtInterestDays.Text = "0" Then
                Dim sInterestDays As Short
                sInterestDays = gf_GetSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), "MODULE_INTEREST_DAYS", "45", False, "")
                If sInterestDays <> 0 Then
                    txtInterestDays.Text = sInterestDays
                End If
            End If 'Interest Days
            '> Copy the client tax Exp if it applies
            fp_UseClientTaxExp()
            'If the Contract type is Recurring, then the recurring amount and recurring frequency fields cannot be blank
            If (cmbContractType.SelectedValue = "Recurring" Or cmbContractType.SelectedValue = "Recurring With Cap" Or cmbContractType.SelectedValue = "Recurring + Expense") And (mskRecurring.Text = "0" Or mskRecurring.Text = "" Or cmbFreq.Text = "") Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(Project_ProjectEdit), "Alert Message", "<script language=Javascript> alert('The contract type selected is Recurring type. Please select the recurring amount and frequency at which you like to bill on the billing tab.' ); </script>")
                Exit Sub
            End If

            Dim phaseMsg As String = String.Empty
            ' Status Main only triggers a warning. The save goes on, using the project label from
            ' the session in the message text.
            If cmbStatus.SelectedValue = "Main" Then
                phaseMsg = "If you assign the status Main to a " & Session("gs_Project_CusLabels_0") & ", you will"
                phaseMsg = phaseMsg & " not be able to record time and expenses against this " & Session("gs_Project_CusLabels_0") & " ID."
                phaseMsg = phaseMsg & " See help file for more information for phased " & Session("gs_Project_CusLabels_0") & "s."
                Page.ClientScript.RegisterClientScriptBlock(GetType(Project_ProjectEdit), "Alert Message", "<script language=Javascript> alert('" & phaseMsg & "'); </script>")
            End If
            'Get the invoice prefix autoincrement
            If chkCustInvoiceNo.Checked = True And txtLastInvNo.Text = "" Then
                Dim LasInvNo As String
                LasInvNo = String.Empty
                LasInvNo = Session("LastInvNum").ToString.Trim
                If Session("LastInvNum").ToString.Trim <> "" Then
                    txtLastInvNo.Text = LasInvNo.Substring(LasInvNo.LastIndexOf("{") + 1, LasInvNo.LastIndexOf("}") - LasInvNo.LastIndexOf("{") - 1)
                End If
            End If

            'get TAX values from client....
            Dim rdCl As OleDb.OleDbDataReader = Nothing
            Dim sCLTax As String
            ' The client's service and expense tax rates fill the project's rates in two cases. A
            ' blank project rate always takes the client's value, with a blank client value read
            ' as "0". A project rate of zero takes the client's rate only when that rate is
            ' positive, e.g. project "0" and client "8.25" give "8.25". A nonzero project rate is
            ' kept.
            Dim cmdCL As New OleDb.OleDbCommand("SELECT MainServiceTax, MainExpenseTax FROM Client WHERE ClientID = ?", CType(Session("cnGlobal"), OleDb.OleDbConnection))
            cmdCL.Parameters.AddWithValue("@ClientID", txtClientAjax.Text)
            Try
                rdCl = cmdCL.ExecuteReader()
                If rdCl.Read Then
                    sCLTax = rdCl("MainServiceTax") & ""
                    If sCLTax = "" Then sCLTax = "0"
                    If MainServiceTax.Text.Trim <> "" Then
                        If gf_ConvertUSNumToGlobalDecimal(MainServiceTax.Text) = 0 _
                              AndAlso gf_ConvertUSNumToGlobalDecimal(sCLTax) > 0 Then
                            MainServiceTax.Text = sCLTax
                        End If
                    Else
                        MainServiceTax.Text = sCLTax
                    End If
                    sCLTax = rdCl("MainExpenseTax") & ""
                    If sCLTax = "" Then sCLTax = "0"
                    If MainExpenseTax.Text.Trim <> "" Then
                        If gf_ConvertUSNumToGlobalDecimal(MainExpenseTax.Text) = 0 _
                              AndAlso gf_ConvertUSNumToGlobalDecimal(sCLTax) > 0 Then
                            MainExpenseTax.Text = sCLTax
                        End If
                    Else
                        MainExpenseTax.Text = sCLTax
                    End If
                End If
            Catch
            Finally
                ' The command is disposed only when a reader was opened. The reader is closed here
                ' whether or not the read succeeded.
                If Not (rdCl Is Nothing) Then
                    If Not (rdCl.IsClosed) Then
                        rdCl.Close()
                    End If
                    rdCl = Nothing
                    cmdCL.Dispose()
                End If
            End Try

            Try
                ' A checked auto-approve box is kept. An unchecked one is reset from the
                ' FRMTIMECARD_AUTOPOST setting, and the expense-log box below from
                ' FRMEXPLOG_AUTOPOST, so the global setting can turn auto-approval on for this
                ' project.
                If chkautoappTE.Checked = True Then

                Else
                    If CBool(gf_GetSettings(CType(HttpContext.Current.Session("cnGlobal"), OleDb.OleDbConnection), "FRMTIMECARD_AUTOPOST", "0", False, "")) = True Then
                        chkautoappTE.Checked = True
                    Else
                        chkautoappTE.Checked = False
                    End If
                End If
                If chkautoappEL.Checked = True Then

                Else
                    If CBool(gf_GetSettings(CType(HttpContext.Current.Session("cnGlobal"), OleDb.OleDbConnection), "FRMEXPLOG_AUTOPOST", "0", False, "")) = True Then
                        chkautoappEL.Checked = True
                    Else
                        chkautoappEL.Checked = False
                    End If
                End If
                Dim boolInt As Integer

                ' Negating the Boolean gives 1 when FRMTIMECARD_SKIP_EVAL is true and 0 otherwise.
                ' That one setting can only switch on, never off, both the time-entry and
                ' expense-log skip boxes.
                boolInt = -(CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), "FRMTIMECARD_SKIP_EVAL", "0", False, "")))
                If chkSkipTEEval.Checked <> True Then
                    If boolInt <> 0 Then
                        chkSkipTEEval.Checked = True
                    End If
                End If
                If chkSkipELEval.Checked <> True Then
                    If boolInt <> 0 Then
                        chkSkipELEval.Checked = True
                    End If
                End If

            Catch ex As Exception

            End Try


            ' Number, prefix and suffix are measured together. For example, a 90-character number
            ' with a 6-character prefix is 96 characters and is rejected before any row is built.
            lastinvno = txtLastInvNo.Text & txtLastInvNoPrefix.Text & txtLastInvNoSuffix.Text
            If lastinvno.Length > 95 Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(Project_ProjectEdit), "Alert Message", "<script language=Javascript> alert('Last Invoice Number exceeds its maximum limit,please specify number within limits.' ); </script>")
                Exit Sub
            End If
            ' The always-false WHERE returns the Project schema with no rows. The command builder
            ' then derives the INSERT that Update issues for the one row added below, so this path
            ' always creates a new record.
            strSQL = "SELECT Project.* FROM Project WHERE 1 = 2 ;"
            da = New OleDb.OleDbDataAdapter(strSQL, CType(Session("CnGlobal"), OleDb.OleDbConnection))
            dataTable = New DataTable
            cmdBuilder = New OleDb.OleDbCommandBuilder(da)
            da.Fill(dataTable)
            dataRow = dataTable.NewRow()

            'Check the date fields. If there are null dates, set to DBNull here.
            If cmbStartMonth.SelectedValue = "MM" Or cmbStartDay.SelectedValue = "DD" Or cmbStartYear.SelectedValue = "YYYY" Then
                dataRow("ProjectStartDate") = DBNull.Value
            Else
                NewDate = gf_ConvertDateToString(cmbStartDay.SelectedValue, cmbStartMonth.SelectedValue, cmbStartYear.SelectedValue)
                dataRow("ProjectStartDate") = NewDate
            End If
            'If Not Due Date Combos have all NOT selected... save the due date
            If cmbDDMonth.SelectedValue = "MM" Or cmbDDDay.SelectedValue = "DD" Or cmbDDYear.SelectedValue = "YYYY" Then
                dataRow("DueDate") = DBNull.Value
            Else
                NewDueDate = gf_ConvertDateToString(cmbDDDay.SelectedValue, cmbDDMonth.SelectedValue, cmbDDYear.SelectedValue)
                dataRow("DueDate") = NewDueDate
            End If

            'Store the last update time in UTC
            dataRow("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now())

            dataRow("ProjectID") = Session("ProjectID").ToString().Trim()
            dataRow("ProjectCode") = gf_ValidateConstraints(txtCode.Text.Trim(), "String")
            dataRow("ProjectPhase") = gf_ValidateConstraints(txtPhase.Text.Trim(), "String")
            dataRow("ProjectName") = gf_ValidateConstraints(txtName.Text.Trim(), "String")
            dataRow("ProjectStreet") = gf_ValidateConstraints(txtStreet.Text.Trim(), "String")
            dataRow("ProjectStreet2") = gf_ValidateConstraints(txtStreet2.Text.Trim(), "String")
            dataRow("ProjectCity") = gf_ValidateConstraints(txtCity.Text.Trim(), "String")
            dataRow("ProjectState") = gf_ValidateConstraints(txtState.Text.Trim(), "String")
            ' The zip code goes through the phone-number cleaner instead of a plain Trim.
            dataRow("ProjectZip") = gf_ValidateConstraints(gf_CleanPhoneNumber(txtZip.Text), "String")
            dataRow("ProjectCountry") = gf_ValidateConstraints(txtCountry.Text.Trim(), "String")

            dataRow("ClientID") = gf_ValidateConstraints(txtClientAjax.Text.Trim(), "String")
            dataRow("EmployeeID") = gf_ValidateConstraints(txtMangr.Text.Trim(), "String")
            dataRow("ProjectMemo") = gf_ValidateConstraints(txtMemo.Text, "String")

            'Save the Default Memo on Invoice if don't have any 
            If txtMenoOnInvoice.Text.Trim = String.Empty Then

                Try
                    strSQL = "SELECT MessageOnInvoice FROM Client WHERE ClientID = ?"
                    Dim cmd As OleDb.OleDbCommand
                    cmd = New OleDb.OleDbCommand(strSQL, CType(Session("cnGlobal"), OleDb.OleDbConnection))
                    cmd.Parameters.AddWithValue("@ClientID", txtClientAjax.Text)
                    If cmd.ExecuteScalar Is DBNull.Value Then

                    Else
                        txtMenoOnInvoice.Text = cmd.ExecuteScalar
                    End If
                Catch ex As Exception

                End Try

            End If
            ' A memo longer than 255 characters is cut to its first 254, e.g. 300 characters keep
            ' 254. A memo of exactly 255 is left whole.
            If txtMenoOnInvoice.Text.Length > 255 Then
                Dim String1 As String
                String1 = txtMenoOnInvoice.Text
                txtMenoOnInvoice.Text = String1.Substring(0, 254)
            End If
            dataRow("MessageOnInvoice") = gf_ValidateConstraints(gf_CleanString(txtMenoOnInvoice.Text), "String")
            dataRow("DelayFSTriggerValue") = gf_ValidateConstraints(txtTriggerValue.Text, "String")
            ' CInt of a checked box gives -1 in Visual Basic and of an unchecked box 0, so each
            ' flag column of this kind stores -1 or 0.
            dataRow("MSTNoItemTax") = CInt(chkMSTExcServiceTax.Checked)
            dataRow("METNoItemTax") = CInt(chkMETExcExpenseTax.Checked)
            dataRow("ExpPartofContract") = CInt(chkExpensePartOfContract.Checked)
            dataRow("UseCustomInvNum") = CInt(chkCustInvoiceNo.Checked)
            dataRow("ProjectControlOff") = CInt(ChkPCOff.Checked)
            dataRow("TEMemoRequired") = CInt(chkTEMemoRequired.Checked)
            dataRow("ELMemoRequired") = CInt(chkELMemoRequired.Checked)
            dataRow("ShowGST") = CInt(chkShowGSTOnInvoices.Checked)
            dataRow("ShowACTSummary") = CInt(ChkShowAccountSummaryOnInvoices.Checked)
            dataRow("InvNum") = gf_ValidateConstraints(txtLastInvNo.Text, "String")
            dataRow("InvPrefix") = gf_ValidateConstraints(txtLastInvNoPrefix.Text, "String")
            dataRow("InvPostFix") = gf_ValidateConstraints(txtLastInvNoSuffix.Text, "String")

            ' Blank retainage, fixed fee and percentage boxes are set to 0 on the page itself,
            ' which lets the CDbl conversions below succeed and shows the saved zeros.
            If txtRetainage.Text = "" Then txtRetainage.Text = 0
            If txtRetainageMaxAmt.Text = "" Then txtRetainageMaxAmt.Text = FormatNumber(0, gs_DecimalPlacesForAmounts)

            dataRow("RetainagePercent") = CDbl(txtRetainage.Text)
            dataRow("MaxRetainageAmt") = FormatNumber(CDbl(txtRetainageMaxAmt.Text), gs_DecimalPlacesForAmounts)


            If txtMinRetainer.Text = "" Then
                dataRow("MinimumRetainer") = FormatNumber(0.0, gs_DecimalPlacesForAmounts)
            Else
                dataRow("MinimumRetainer") = FormatNumber(CDbl(txtMinRetainer.Text), gs_DecimalPlacesForAmounts)
            End If
            If txtFixedFee.Text = "" Then txtFixedFee.Text = 0
            dataRow("FixedFee") = CDbl(txtFixedFee.Text)
            If txtFixedFeePercentage.Text = "" Then txtFixedFeePercentage.Text = 0
            dataRow("FixedFeePercentage") = CDbl(txtFixedFeePercentage.Text)

            'trigger for when to delay first billing after everything is entered
            If ddlTriggerType.SelectedIndex > 0 Then
                ' The stored trigger type is one less than the list position, because position 0
                ' means no delay. Position 1 stores 0 and position 2 stores 1, while position 0
                ' stores DBNull.
                dataRow("DelayFSTriggerType") = ddlTriggerType.SelectedIndex - 1
            Else
                dataRow("DelayFSTriggerType") = DBNull.Value
            End If
            ' The contract type selection is passed to the combo helper before its value is
            ' written, and only when one is chosen.
            If cmbContractType.SelectedValue <> "" Then gf_HandleMissingComboItem(cmbContractType, cmbContractType.SelectedValue)
            dataRow("ProjectConType") = cmbContractType.SelectedValue
            dataRow("ProjectStatus") = cmbStatus.SelectedValue

            If IsDBNull(txtProjPercentComplete.Text) = False Then
                dataRow("PercentComplete") = txtProjPercentComplete.Text
            End If

            ' A chosen payment term is resolved by name to its TermID. No matching row gives
            ' Guid.Empty. Both provider branches wrap the GUID in braces.
            If ddProjectTerm.SelectedValue.ToString() <> "" Then
                strSQL = "SELECT TermID FROM TermsTable WHERE Name = ?"
                Dim _comm As OleDb.OleDbCommand
                Dim _guid As Guid
                _comm = New OleDb.OleDbCommand(strSQL, CType(Session("cnGlobal"), OleDb.OleDbConnection))
                _comm.Parameters.AddWithValue("@Name", ddProjectTerm.SelectedValue)
                Dim Res As Object = _comm.ExecuteScalar
                If Res Is Nothing Then
                    _guid = Guid.Empty
                Else
                    _guid = CType(Res, Guid)
                End If
                Dim resultPaymentID As Guid
                resultPaymentID = _guid
                Select Case UCase(Session("gs_DataProvider"))
                    Case "SQL"
                        dataRow("TermID") = "{" & resultPaymentID.ToString() & "}"
                    Case Else
                        dataRow("TermID") = "{" & resultPaymentID.ToString() & "}"
                End Select

            Else
                ' With no term chosen, the client's TermID is used. The client ID is placed in the
                ' SQL with single quotes doubled. A missing client or null TermID leaves the
                ' column unset, and errors are ignored.
                Try
                    Dim strSQLSelect As String
                    strSQLSelect = "SELECT  TermID, CurrencyID "
                    strSQLSelect = strSQLSelect & "FROM Client WHERE ClientID = '" & Trim(txtClientAjax.Text).Replace("'", "''") & "';"
                    Dim dtProject As New DataTable
                    dtProject = gf_GetDataTable(CType(Session("cnGlobal"), OleDb.OleDbConnection), strSQLSelect, 1, 10, 10, True)
                    If dtProject.Rows.Count > 0 Then
                        If IsDBNull(dtProject.Rows(0).Item("TermID")) = False Then
                            Select Case UCase(Session("gs_DataProvider"))
                                Case "SQL"
                                    dataRow("TermID") = "{" & dtProject.Rows(0).Item("TermID").ToString() & "}"
                                Case Else
                                    dataRow("TermID") = "{" & dtProject.Rows(0).Item("TermID").ToString() & "}"
                            End Select
                        End If
                    End If

                Catch ex As Exception
                End Try

            End If

            ' Currency follows the same pattern as the term. A chosen country is looked up in
            ' CurrencyMultiplier, otherwise the client's CurrencyID is copied, and the value is
            ' always stored in braces.
            If ddProjectCurrency.SelectedValue.ToString() <> "" Then
                strSQL = "SELECT CurrencyID FROM CurrencyMultiplier WHERE Country = ?"
                Dim _comm As OleDb.OleDbCommand
                Dim _guid As Guid
                _comm = New OleDb.OleDbCommand(strSQL, CType(Session("cnGlobal"), OleDb.OleDbConnection))
                _comm.Parameters.AddWithValue("@Country", ddProjectCurrency.SelectedValue)
                Dim Res As Object = _comm.ExecuteScalar
                If Res Is Nothing Then
                    _guid = Guid.Empty
                Else
                    _guid = CType(Res, Guid)
                End If
                Dim resultPaymentID As Guid
                resultPaymentID = _guid
                Select Case UCase(Session("gs_DataProvider"))
                    Case "SQL"
                        dataRow("CurrencyID") = "{" & resultPaymentID.ToString() & "}"
                    Case Else
                        dataRow("CurrencyID") = "{" & resultPaymentID.ToString() & "}"
                End Select
            Else
                Try
                    Dim strSQLSelect As String
                    strSQLSelect = "SELECT   CurrencyID "
                    strSQLSelect = strSQLSelect & "FROM Client WHERE ClientID = '" & Trim(txtClientAjax.Text).Replace("'", "''") & "';"
                    Dim dtProject As New DataTable
                    dtProject = gf_GetDataTable(CType(Session("cnGlobal"), OleDb.OleDbConnection), strSQLSelect, 1, 10, 10, True)
                    If dtProject.Rows.Count > 0 Then

                        If IsDBNull(dtProject.Rows(0).Item("CurrencyID")) = False Then

                            Select Case UCase(Session("gs_DataProvider"))
                                Case "SQL"
                                    dataRow("CurrencyID") = "{" & dtProject.Rows(0).Item("CurrencyID").ToString() & "}"
                                Case Else
                                    dataRow("CurrencyID") = "{" & dtProject.Rows(0).Item("CurrencyID").ToString() & "}"
                            End Select
                        End If
                    End If

                Catch ex As Exception
                End Try

            End If 'currency

            Try
                ' For a phase with a percentage, the contract amount is recomputed from the parent
                ' project's ProjectConAmt. For example, 25 percent of 10000 gives 2500, rounded to
                ' the configured amount decimals. Any error keeps the amount the user typed.
                If Val(txtPhasePercent.Text) > 0 Then
                    strSQL = "SELECT Project.ProjectConAmt FROM Project WHERE ProjectID = ?"
                    Dim _comm3 As OleDb.OleDbCommand
                    _comm3 = New OleDb.OleDbCommand(strSQL, CType(Session("cnGlobal"), OleDb.OleDbConnection))
                    _comm3.Parameters.AddWithValue("@ProjectID", txtProjPhase.Text)
                    Dim conAmount As Double = _comm3.ExecuteScalar
                    txtContractAmt.Text = Decimal.Round(CDec((CDbl(txtPhasePercent.Text) * conAmount) / 100), gs_DecimalPlacesForAmounts)
                End If
            Catch ex As Exception
            Finally
            End Try

            ' Each amount is written only when its box is non-empty. Otherwise the column keeps
            ' the new row's default.
            If txtContractAmt.Text <> "" Then
                If IsNumeric(Val(txtContractAmt.Text)) = True Then dataRow("ProjectConAmt") = FormatNumber(CDec(txtContractAmt.Text), gs_DecimalPlacesForAmounts)
            End If
            If txtProjectSettelementAmt.Text <> "" Then
                If IsNumeric(Val(txtProjectSettelementAmt.Text)) = True Then dataRow("ProjectConSettlementPercent") = Val(txtProjectSettelementAmt.Text)
            End If
            If txtLaborAmt.Text <> "" Then
                If IsNumeric(Val(txtLaborAmt.Text)) = True Then dataRow("ContractLaborAmount") = FormatNumber(CDec(txtLaborAmt.Text), gs_DecimalPlacesForAmounts)
            End If

            If txtExpAmt.Text <> "" Then
                If IsNumeric(Val(txtExpAmt.Text)) = True Then dataRow("ContractExpAmount") = FormatNumber(CDec(txtExpAmt.Text), gs_DecimalPlacesForAmounts)
            End If

            If mskRetainerAmt.Text <> "" Then
                If IsNumeric(Val(mskRetainerAmt.Text)) = True Then dataRow("ProjectConRetainer") = Val(mskRetainerAmt.Text)
            End If
            dataRow("ProjectOther1") = gf_ValidateConstraints(txtOther1.Text, "String")
            dataRow("ProjectOther2") = gf_ValidateConstraints(txtOther2.Text, "String")
            dataRow("ProjectOther3") = gf_ValidateConstraints(txtOther3.Text, "String")
            dataRow("ProjectOther4") = gf_ValidateConstraints(txtOther4.Text, "String")
            dataRow("ProjectPONum") = gf_ValidateConstraints(txtPONumber.Text, "String")
            dataRow("ProfileCode") = gf_ValidateConstraints(txtProfileCode.Text, "String")

            ' The budget helper runs only when no budget is selected, and the blank value is then
            ' stored.
            If cmbBudget.SelectedValue = "" Then gf_HandleMissingComboItem(cmbBudget, cmbBudget.SelectedValue)
            dataRow("BudgetID") = gf_ValidateConstraints(cmbBudget.SelectedValue, "String")
            dataRow("CliConID") = gf_ValidateConstraints(cmbContact2.SelectedValue, "String")

            'Added the blank validation
            If cmbFS2.SelectedValue = "" Then
                cmbFS2.SelectedValue = gf_ExecuteQueryScalar("SELECT FSID FROM Client WHERE ClientID = '" & txtClientAjax.Text.Trim().Replace("'", "''") & "';", CType(Session("cnGlobal"), Data.OleDb.OleDbConnection))
                dataRow("FSID") = gf_ValidateConstraints(cmbFS2.SelectedValue, "String")
            Else
                dataRow("FSID") = gf_ValidateConstraints(cmbFS2.SelectedValue, "String")
            End If
            If cmbFSExp2.SelectedValue = "" Then
                cmbFSExp2.SelectedValue = gf_ExecuteQueryScalar("SELECT FSExpID FROM CLient WHERE ClientID = '" & txtClientAjax.Text.Trim().Replace("'", "''") & "';", CType(Session("cnGlobal"), Data.OleDb.OleDbConnection))
                dataRow("FSExpID") = gf_ValidateConstraints(cmbFSExp2.SelectedValue, "String")
            Else
                dataRow("FSExpID") = gf_ValidateConstraints(cmbFSExp2.SelectedValue, "String")
            End If
            dataRow("FSID2") = gf_ValidateConstraints(cmbDFS2.SelectedValue, "String")

            dataRow("EstimateID") = gf_ValidateConstraints(ddlEstimate.SelectedValue, "String")
            dataRow("ProjectBillSchedFreq") = gf_ValidateConstraints(cmbFreq.SelectedValue, "String")
            ' A blank recurring amount becomes 0 so CDec does not fail. The value is stored as
            ' formatted text with the configured decimals.
            If mskRecurring.Text = "" Then mskRecurring.Text = 0
            dataRow("ProjectBillSchedRecurrAmt") = gf_ValidateConstraints(FormatNumber(CDec(mskRecurring.Text), gs_DecimalPlacesForAmounts), "String")
            ' Tax text is converted from US number format to the server's decimal format before
            ' being stored as Double.
            dataRow("MainExpenseTax") = CDbl(gf_ConvertUSNumToGlobalDecimal(CStr(gf_ValidateConstraints(MainExpenseTax.Text, "String"))))
            dataRow("MainServiceTax") = CDbl(gf_ConvertUSNumToGlobalDecimal(CStr(gf_ValidateConstraints(MainServiceTax.Text, "String"))))
            dataRow("Joint_Invoice") = CInt(chkJoint_Invoice.Checked)
            dataRow("Email_Invoice") = CInt(chkEmail_Invoice.Checked)
            dataRow("ACRateSwitch") = CInt(chkACRateSwitch.Checked)
            dataRow("Use_ACfromBudgetOnly") = CInt(chkUse_ACfromBudgetOnly.Checked)
            dataRow("Use_EmpfromBudgetOnly") = CInt(chkUseEmpfromBudg.Checked)
            dataRow("Use_ECfromBudgetOnly") = CInt(chkUse_ECfromBudgetOnly.Checked)
            dataRow("ProjectOther5") = gf_ValidateConstraints(txtOther5.Text, "String")
            dataRow("ProjectOther6") = gf_ValidateConstraints(txtOther6.Text, "String")
            dataRow("ProjectOther7") = gf_ValidateConstraints(txtOther7.Text, "String")
            ' This checkbox value can be overwritten below by the session's SendInvToContact
            ' value, because the later assignment to the same column wins.
            dataRow("SendInvToContact") = CInt(SendInvoiceToContacts.Checked)
            dataRow("SkipTEEval") = CInt(chkSkipTEEval.Checked)
            dataRow("SkipELEval") = CInt(chkSkipELEval.Checked)
            dataRow("AutoApproveTE") = CInt(chkautoappTE.Checked)
            dataRow("AutoApproveEL") = CInt(chkautoappEL.Checked)
            dataRow("StopatLimit") = CInt(chkStopatLimit.Checked)
            dataRow("UseProjectMemoOnInv") = CInt(chkProjectMemo.Checked)
            dataRow("AlwaysInBR") = CInt(chkAlwaysShowBR.Checked)
            dataRow("NoTax") = CInt(chkTaxExempted.Checked)


            ' A project set as its own parent is unlinked. The parent box is cleared and the phase
            ' flag turned off before the phase columns are written.
            If Session("ProjectID") = txtProjPhase.Text Then

                txtProjPhase.Text = ""
                chkProjectIsPhase.Checked = False
            End If

            dataRow("ParentProjectID") = gf_ValidateConstraints(txtProjPhase.Text, "String")
            dataRow("ProjectIsPhase") = CInt(chkProjectIsPhase.Checked)
            dataRow("PhasePercent") = gf_ValidateConstraints(txtPhasePercent.Text, "String")
            dataRow("PreventTEEL") = CInt(chkUnPostTEEL.Checked)
            dataRow("PreventEL") = CInt(chkUnPostEL.Checked)
            dataRow("PhaseDescription") = gf_ValidateConstraints(txtPhaseDescription.Text, "String")
            ' Separate phase invoicing comes from the session, not from a control on this page.
            dataRow("SeparatePhaseInvoice") = CInt(Session("SeparatePhaseInvoice")) 'For Separate Phase Invoice to be GLOBAL copy
            'Added for comparing the difference of the rolled working hours

            If lblNetLaborCost.Text <> "" Then
                If IsNumeric(Val(lblNetLaborCost.Text)) = True Then dataRow("calc_TotLaborCostWOExtra") = Val(lblNetLaborCost.Text)
            End If
            If lblExtraLaborCost.Text <> "" Then
                If IsNumeric(Val(lblExtraLaborCost.Text)) = True Then dataRow("calc_TotLaborCostExtra") = Val(lblExtraLaborCost.Text)
            End If

            If lblTotLbrCostAmt.Text <> "" Then
                If IsNumeric(Val(lblTotLbrCostAmt.Text)) = True Then dataRow("calc_TotalLaborCostAmt") = Val(lblTotLbrCostAmt.Text)
            End If
            If lblNetLaborBillAmt.Text <> "" Then
                If IsNumeric(Val(lblNetLaborBillAmt.Text)) = True Then dataRow("calc_TotalLaborBillAmtWOExtra") = Val(lblNetLaborBillAmt.Text)
            End If
            If lblExtraLaborAmt.Text <> "" Then
                If IsNumeric(Val(lblExtraLaborAmt.Text)) = True Then dataRow("calc_TotalExtraLaborBillAmt") = Val(lblExtraLaborAmt.Text)
            End If
            If lblTotLbrCostAmt.Text <> "" Then
                If IsNumeric(Val(lblTotLbrCostAmt.Text)) = True Then dataRow("calc_TotalLaborBillAmt") = Val(lblTotLbrCostAmt.Text)
            End If

            If lblNonReimbExpCost.Text <> "" Then
                If IsNumeric(Val(lblNonReimbExpCost.Text)) = True Then dataRow("calc_TotNonReimbExpCost") = Val(lblNonReimbExpCost.Text)
            End If
            If lblReimbExpCost.Text <> "" Then
                If IsNumeric(Val(lblReimbExpCost.Text)) = True Then dataRow("calc_TotReimbExpCost") = Val(lblReimbExpCost.Text)
            End If

            If lblTotExpCostAmt.Text <> "" Then
                If IsNumeric(Val(lblTotExpCostAmt.Text)) = True Then dataRow("calc_TotalExpCostAmt") = Val(lblTotExpCostAmt.Text)
            End If


            ' ProjectCost comes from the session, so it is written only when an earlier step
            ' stored a value there.
            If Session("ProjectCost") <> "" Then
                If IsNumeric(Val(Session("ProjectCost"))) = True Then dataRow("ProjectCost") = Val(Session("ProjectCost"))
            End If

            If lblTotExpBillAmt.Text <> "" Then
                If IsNumeric(Val(lblTotExpBillAmt.Text)) = True Then dataRow("calc_TotalExpBillAmt") = Val(lblTotExpBillAmt.Text)
            End If

            If lblTotAmtBillable.Text <> "" Then
                If IsNumeric(Val(lblTotAmtBillable.Text)) = True Then dataRow("calc_TotalAmtBillable") = Val(lblTotAmtBillable.Text)
            End If

            If lblTotAmtBilled.Text <> "" Then
                If IsNumeric(Val(lblTotAmtBilled.Text)) = True Then dataRow("calc_TotalAmtBilled") = Val(lblTotAmtBilled.Text)
            End If
            If lblTotAmtPaid.Text <> "" Then
                If IsNumeric(Val(lblTotAmtPaid.Text)) = True Then dataRow("calc_TotalAmtPaid") = Val(lblTotAmtPaid.Text)
            End If
            If lblTotalAmtOwed.Text <> "" Then
                If IsNumeric(Val(lblTotalAmtOwed.Text)) = True Then dataRow("calc_TotalAmtOwed") = Val(lblTotalAmtOwed.Text)
            End If

            If lblRetainerPaid.Text <> "" Then
                If IsNumeric(Val(lblRetainerPaid.Text)) = True Then dataRow("calc_RetainerPaid") = Val(lblRetainerPaid.Text)
            End If
            If LblTotalBHours.Text <> "" Then
                If IsNumeric(Val(LblTotalBHours.Text)) = True Then dataRow("calc_Total_bHours") = Val(LblTotalBHours.Text)
            End If
            If LblTotalAHours.Text <> "" Then
                If IsNumeric(Val(LblTotalAHours.Text)) = True Then dataRow("calc_Total_aHours") = Val(LblTotalAHours.Text)
            End If

            ' A non-empty session value replaces the SendInvToContact checkbox value assigned
            ' earlier.
            If Session("SendInvToContact") <> "" Then
                If IsNumeric(Val(Session("SendInvToContact"))) = True Then dataRow("SendInvToContact") = Val(Session("SendInvToContact"))
            End If

            ' Interest rate and days are stored as the text left in the boxes after the defaulting
            ' steps at the start of this method.
            dataRow("ProjectIRate") = gf_ValidateConstraints(txtInterestMonthly.Text, "String")
            dataRow("ProjectIRateDays") = gf_ValidateConstraints(txtInterestDays.Text, "String")
            dataRow("StopatCtrlHrs") = CInt(chkCtrlHrs.Checked)
            dataRow("StopatCtrlExp") = CInt(chkCtrlUnits.Checked)

            'Reports Tab fields
            'Change the fields according to the contract type
            If txtInvFile.Text.Trim = "" Then
                If dataRow("ProjectConType") IsNot DBNull.Value Then
                    txtInvFile.Text = gf_GetDefaultInvoices(cmbContractType.SelectedValue.ToString(), False)
                End If
            End If
            If txtMIFile.Text.Trim = "" Then txtMIFile.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), "REPORTS_MANUALINV", "Manual Invoices\Manual Invoice.rpc", False, "")
            If txtJointFile.Text.Trim = "" Then txtJointFile.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), "REPORTS_JOINTINV", "Joint Invoices\Joint Invoice.rpc", False, "")
            If txtStatFile.Text.Trim = "" Then

                If dataRow("ProjectConType") IsNot DBNull.Value Then
                    txtStatFile.Text = gf_GetDefaultInvoices(cmbContractType.SelectedValue.ToString(), True)
                    If txtStatFile.Text = "" Then
                        txtStatFile.Text = "Billing\Statement(by project).rpt"
                    End If
                End If

            End If

            'Invoice, joint invoice, statement and manual invoice files
            If ddInvType.Checked Then
                dataRow("ProjectInvoiceType") = "Custom"
            Else
                dataRow("ProjectInvoiceType") = gf_ValidateConstraints("", "String")
            End If
            dataRow("ProjectInvoiceFile") = gf_ValidateConstraints(gf_CleanString(txtInvFile.Text), "String")
            If ddJointType.Checked Then
                dataRow("ProjectJointInvType") = "Custom"
            Else
                dataRow("ProjectJointInvType") = gf_ValidateConstraints("", "String")
            End If
            dataRow("ProjectJointInvFile") = gf_ValidateConstraints(gf_CleanString(txtJointFile.Text), "String")
            If ddStatType.Checked Then
                dataRow("ProjectStatementType") = "Custom"
            Else
                dataRow("ProjectStatementType") = gf_ValidateConstraints("", "String")
            End If
            dataRow("ProjectStatementFile") = gf_ValidateConstraints(gf_CleanString(txtStatFile.Text), "String")
            If ddMIType.Checked Then
                dataRow("ProjectMIType") = "Custom"
            Else
                dataRow("ProjectMIType") = gf_ValidateConstraints("", "String")
            End If
            dataRow("ProjectMIFile") = gf_ValidateConstraints(gf_CleanString(txtMIFile.Text), "String")
            ' A blank default group becomes "ALL" both on the page and in the row.
            If txtDefaultGroup.Text.Trim() <> "" Then
                dataRow("DefaultGroupID") = gf_ValidateConstraints(txtDefaultGroup.Text.Trim, "String")
            Else
                txtDefaultGroup.Text = "ALL"
                dataRow("DefaultGroupID") = gf_ValidateConstraints(txtDefaultGroup.Text.Trim, "String")
            End If

            'Add the row and save it
            dataTable.Rows.Add(dataRow)
            da.Update(dataTable)
            dataTable = Nothing

            ' The success message is registered before the group and security updates, so it still
            ' appears if one of those later steps throws.
            Page.ClientScript.RegisterClientScriptBlock(GetType(Project_ProjectEdit), "Conformation Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Data Saved successfully!'); </script>")
            'Update the group tables
            gp_UpdateGroupTables(CType((Session("cnGlobal")), Data.OleDb.OleDbConnection), Session("ProjectID").ToString(), "Project", Session("gs_DataProvider"), "")
            ' Security rows are written only when project employee control is not skipped,
            ' security is on, and the user is not SUPERVISOR. The user ID comparison is
            ' case-insensitive.
            If (Session("giProject_SkipEmployeeControl") = False) And (Session("gb_SecurityOn") = True) And (Session("gs_UserID").ToUpper <> "SUPERVISOR") Then
                'Update the EmployeeControl (Security) table
                gp_UpdateEmployeeControlTable(Session("ProjectID").ToString(), "Project", "", False)
            End If
            'This function is meant purely for logging activities for users
            Try
                ' Logging errors are swallowed so a logging failure cannot undo or report failure
                ' for a save that already succeeded.
                WriteToEventLogFile(Session("gs_UserID").ToString(), "Project", "New", Session("ProjectID") & " ")
            Catch ex As Exception

            End Try

            'Done to avoid Recursion error
            If Session("chk_Auto_Inc_Proj_Code") = True Then
                Dim autoCode As String = String.Empty
                If Not Session("IncrProjectCode") Is Nothing Then
                    autoCode = gf_AutoIncrement(Session, gs_LastProjectID, "LAST_PROJECTID", False, "PROJ")
                    gp_UpdateInvoiceNum(Session, "PROJ", autoCode)
                    AutoProjectID = False
                End If
            End If
            ' The saved ID is kept for cloning, and the page switches from the code and phase
            ' inputs to the read-only ID label.
            Session("NewPCloneID") = Session("ProjectID")
            lblID.Visible = True
            lblProject.Visible = True
            lblProjCode.Visible = False
            txtPhase.Visible = False
            lblProjPhase.Visible = False
            txtCode.Visible = False

            'For Redirecting it to the Phase Window..
            btnCreatePhase.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../Project/frmProjectPhase.aspx','ProjectPhase','status=0,top=230,left=250,toolbar=0,scrollbars=0,resizable=0,width=660,Height=440'); Nwnd.focus();return false;")

            ' Redirect ends the request, so the saved project is reloaded from the query
            ' string with ProjectLevel=1.
            ' Without ending the thread: under Mono an abort caught by the Catch below leaves the
            ' worker in a broken state (the next request on it fails).
            Response.Redirect("ProjectEdit.aspx?ProjectID=" & Session("ProjectID") & "&ProjectLevel=1 ", False)
            Context.ApplicationInstance.CompleteRequest()
            Exit Sub
            fp_ClickNew()
            Chk_Auto_Inc()
        Catch ex As Exception
            ' Any unhandled failure in the method ends here with one generic alert. Depending on
            ' where it occurred, the row may or may not already be inserted.
            Page.ClientScript.RegisterClientScriptBlock(GetType(Project_ProjectEdit), "Alert Message", "<script language=Javascript> alert('Error! Ocurred while saving data.' ); </script>")
        End Try

    End Sub
#End Region
End Class
