' Clears or fills the project edit form for one project from the Project table. One method does
' both jobs: with pDoReset it puts every form control and several session keys back to new-project
' defaults, and with pDoFlood and a project ID it reads that Project row and copies each column
' into the matching text box, check box or combo box. When both flags are set, the reset runs
' first, so any field the load leaves alone keeps its default. While loading, it gathers address
' parts, fee-schedule IDs, tax rates and interest values into FSChildNodes, which is bound to
' ddHddAddLst only when the project's status is "Main". Term and currency names come from two
' extra lookups on the same session connection, and the load marks the session as editing this
' project.
#Region " Imports "

Imports System
Imports System.Data.OleDb
Imports CrystalDecisions.Web
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.IO.File
Imports Jayrock.Json
Imports Jayrock.Json.Conversion
Imports System.Web.Script
Imports System.Web.Script.Serialization
Imports System.Linq
#End Region

Partial Public Class Project_ProjectEdit
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' With pDoReset it clears the form, and with pDoFlood it loads row pID. Either, both or
    ''' neither can run. A load with an empty pID does nothing, and so does a call with both flags
    ''' false.
    ''' </summary>
    Private Sub fp_ProcessControlData(ByVal pDoReset As Boolean, Optional ByVal pDoFlood As Boolean = False, Optional ByVal pID As String = "")

        Dim lo_Cmd As OleDbCommand
        Dim lo_DataReader As OleDbDataReader
        Dim ls_MasterSQL As String
        Dim ls_FieldData As String
        ' Holds the project start date first and then the due date, while each one is split into
        ' day, month and year combo selections.
        Dim ls_FixDate As Date

        ' The whole reset sits inside one Try with an empty Catch. If one assignment throws, such
        ' as a SelectedValue that matches no item, the controls after it keep their old values and
        ' no message appears.
        If pDoReset Then
            Try
                ' Empties the collected list so that a following load starts it from nothing.
                ' Apart from this, only the non-Main branch of the load clears it.
                FSChildNodes.Clear()
                ' The code box is disabled here, and nothing in the load enables it again.
                txtCode.Enabled = False
                chkCtrlHrs.Checked = False
                chkCtrlUnits.Checked = False
                ' An empty ProjectMode marks a new project. The load sets it to "Edit" only when a
                ' matching row is found.
                Session("ProjectMode") = ""
                Session("ProjectID") = ""
                Session("pClientID") = ""
                lblID.Text = ""
                txtCode.Text = ""
                txtPhase.Text = ""
                txtName.Text = ""
                hdnMainProjAddress.Value = ""
                txtStreet.Text = ""
                txtStreet2.Text = ""
                txtCity.Text = ""
                txtState.Text = ""
                txtZip.Text = ""
                txtCountry.Text = ""
                txtOther1.Text = ""
                txtOther2.Text = ""
                txtOther3.Text = ""
                txtOther4.Text = ""
                txtClientAjax.Text = ""
                cmbContractType.SelectedValue = "Hourly"
                ' FormatCurrency uses gs_DecimalPlacesForAmounts digits. With 2 digits under an
                ' en-US culture, zero becomes "$0.00".
                txtContractAmt.Text = FormatCurrency(0, gs_DecimalPlacesForAmounts)
                txtLaborAmt.Text = FormatCurrency(0, gs_DecimalPlacesForAmounts)
                txtExpAmt.Text = FormatCurrency(0, gs_DecimalPlacesForAmounts)
                ' A Double assigned to Text is converted to a string, so 0.0 shows as "0", not
                ' "0.0". The same happens for the other numeric zeros in this block.
                txtProjectSettelementAmt.Text = 0.0
                txtProjPercentComplete.Text = 0.0
                txtMangr.Text = ""
                cmbStatus.SelectedValue = "Active"
                txtPONumber.Text = ""
                ' Today's day, month and year become text such as "5", "3" and a four-digit year.
                ' The combo items must have exactly those values, or the assignment throws and the
                ' empty Catch skips the rest of the reset.
                cmbStartDay.SelectedValue = Today.Day
                cmbStartMonth.SelectedValue = Today.Month
                cmbStartYear.SelectedValue = Today.Year
                ' "DD", "MM" and "YYYY" are placeholder items that mean no due date. The load
                ' selects the same placeholders when a stored date is NULL.
                cmbDDDay.SelectedValue = "DD"
                cmbDDMonth.SelectedValue = "MM"
                cmbDDYear.SelectedValue = "YYYY"
                txtMemo.Text = ""
                ChkSameasClient.Checked = False
                ddInvType.Checked = False
                txtInvFile.Text = ""
                ddJointType.Checked = False
                txtJointFile.Text = ""
                ddStatType.Checked = False
                txtStatFile.Text = ""
                ddMIType.Checked = False
                txtMIFile.Text = ""
                ' Runs before the term and currency selections below, which then pick the empty
                ' value.
                fp_TermCurrencyCombo()
                ddProjectTerm.SelectedValue = ""
                ddProjectCurrency.SelectedValue = ""
                mskRecurring.Text = FormatCurrency(0, gs_DecimalPlacesForAmounts)
                ' Calls the helper only when no frequency is selected, passing that empty value. A
                ' frequency that is already selected stays as it is.
                If cmbFreq.SelectedValue = "" Then gf_HandleMissingComboItem(cmbFreq, cmbFreq.SelectedValue)
                cmbBudget.SelectedValue = ""
                cmbFS2.SelectedValue = ""
                cmbFSExp2.SelectedValue = ""
                cmbDFS2.SelectedValue = ""
                ddlEstimate.SelectedValue = ""
                txtTriggerValue.Text = CType(0, Double)
                chkMSTExcServiceTax.Checked = False
                chkMETExcExpenseTax.Checked = False
                chkExpensePartOfContract.Checked = False
                chkCustInvoiceNo.Checked = False
                ChkPCOff.Checked = False
                txtLastInvNo.Text = ""
                txtLastInvNoPrefix.Text = ""
                txtLastInvNoSuffix.Text = ""
                txtRetainage.Text = ""
                txtRetainageMaxAmt.Text = ""
                txtFixedFee.Text = ""
                txtFixedFeePercentage.Text = ""
                ddlTriggerType.SelectedValue = ""
                txtProfileCode.Text = ""
                cmbContact2.SelectedValue = ""
                mskRetainerAmt.Text = 0.0
                chkProjectIsPhase.Checked = False
                txtProjPhase.Text = ""
                txtPhaseDescription.Text = ""
                txtPhasePercent.Text = CType(0, Integer)
                SendInvoiceToContacts.Checked = False
                chkSkipTEEval.Checked = False
                chkSkipELEval.Checked = False
                chkStopatLimit.Checked = False
                chkUnPostTEEL.Checked = False
                chkUnPostEL.Checked = False
                chkProjectMemo.Checked = False
                chkAlwaysShowBR.Checked = False
                chkACRateSwitch.Checked = False
                chkUse_ACfromBudgetOnly.Checked = False
                chkUse_ECfromBudgetOnly.Checked = False
                chkUseEmpfromBudg.Checked = False
                chkEmail_Invoice.Checked = False
                chkJoint_Invoice.Checked = False
                chkautoappTE.Checked = False
                chkautoappEL.Checked = False
                chkShowGSTOnInvoices.Checked = False
                ' The account-summary box is the one check box that the reset sets directly to
                ' True. The memo-required boxes that follow take their state from global settings
                ' instead.
                ChkShowAccountSummaryOnInvoices.Checked = True
                ' The setting defaults to "0". CBool accepts numeric text, so "0" gives unchecked
                ' and "1" gives checked.
                chkELMemoRequired.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMPROJECT_EL_MEMO_REQUIRED", "0", False, ""))
                chkTEMemoRequired.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMPROJECT_TE_MEMO_REQUIRED", "0", False, ""))
                txtInterestDays.Text = CInt(0)
                txtInterestMonthly.Text = CInt(0)
                MainServiceTax.Text = CType(0, Integer)
                MainExpenseTax.Text = CType(0, Integer)
                chkTaxExempted.Checked = False
                txtOther5.Text = ""
                txtOther6.Text = ""
                txtOther7.Text = ""
                txtMenoOnInvoice.Text = ""
                txtDefaultGroup.Text = ""
            Catch lo_Excep As Exception
            End Try
        End If

        ' The load path. The locals are reset so that the Finally block always starts from known
        ' values.
        If pDoFlood Then
            lo_DataReader = Nothing
            lo_Cmd = Nothing
            ls_MasterSQL = String.Empty
            ls_FieldData = String.Empty

            ' With an empty ID no query runs. The form keeps its current values, or the reset
            ' defaults if pDoReset was set.
            If pID <> "" Then
                ' The ? placeholder is filled by the parameter added below. OleDb binds parameters
                ' by position, so the name "@ProjectID" does not have to match anything in the
                ' SQL.
                ls_MasterSQL = "SELECT * FROM Project WHERE ProjectID = ?;"
                ' Any exception in this block stops loading at the failing field and is
                ' shown to the user. Fields not yet reached keep what they held, which
                ' is the reset defaults when pDoReset was also true.
                Try
                    ' Reads the shared connection stored in the session under "CnGlobal", the same
                    ' entry as "cnGlobal" because session keys are not case-sensitive. The
                    ' connection is not opened here, so it must already be open.
                    lo_Cmd = New OleDbCommand(ls_MasterSQL, CType(Session("CnGlobal"), OleDbConnection))
                    lo_Cmd.Parameters.AddWithValue("@ProjectID", pID)
                    ' If no row matches, the loop body never runs. The session keys, the form and
                    ' FSChildNodes then stay exactly as they were before the call.
                    lo_DataReader = lo_Cmd.ExecuteReader()
                    ' Each row read overwrites every control. If several rows ever matched, the
                    ' last one would win on the form, while FSChildNodes would keep the values of
                    ' each Main row.
                    While lo_DataReader.Read()
                        ' The session is marked as editing this project only once a row has
                        ' actually been read.
                        Session("ProjectMode") = "Edit"
                        Session("ProjectID") = pID
                        Session("ProjectName") = lo_DataReader("ProjectName")
                        ' Concatenating with "" turns a DBNull column into an empty string. This
                        ' pattern is used throughout, so a NULL text column shows as an empty box.
                        lblID.Text = lo_DataReader("ProjectID") & ""
                        txtCode.Text = lo_DataReader("ProjectCode") & ""
                        txtPhase.Text = lo_DataReader("ProjectPhase") & ""
                        txtName.Text = lo_DataReader("ProjectName") & ""
                        ' Each address part that is not NULL is appended to FSChildNodes. The
                        ' order is street, street 2, city, state, zip and country.
                        If Not (IsDBNull(lo_DataReader("ProjectStreet"))) Then  ' add to tree
                            FSChildNodes.Add(lo_DataReader("ProjectStreet"))
                        End If
                        txtStreet.Text = lo_DataReader("ProjectStreet") & ""
                        If Not (IsDBNull(lo_DataReader("ProjectStreet2"))) Then  ' add to tree
                            FSChildNodes.Add(lo_DataReader("ProjectStreet2"))
                        End If
                        txtStreet2.Text = lo_DataReader("ProjectStreet2") & ""
                        If Not (IsDBNull(lo_DataReader("ProjectCity"))) Then  ' add to tree
                            FSChildNodes.Add(lo_DataReader("ProjectCity"))
                        End If
                        txtCity.Text = lo_DataReader("ProjectCity") & ""
                        If Not (IsDBNull(lo_DataReader("ProjectState"))) Then  ' add to tree
                            FSChildNodes.Add(lo_DataReader("ProjectState"))
                        End If
                        txtState.Text = lo_DataReader("ProjectState") & ""
                        ' The zip is formatted with the mask held in Session("Pro_Zip") before the
                        ' NULL check. The formatted text, not the raw column, is the value
                        ' appended to the list below.
                        txtZip.Text = gf_FormatPhoneNumber2(lo_DataReader("ProjectZip") & "", Session("Pro_Zip"), "Zip")
                        If Not (IsDBNull(lo_DataReader("ProjectZip"))) Then  ' add to tree
                            FSChildNodes.Add(txtZip.Text)
                        End If

                        txtDefaultGroup.Text = lo_DataReader("DefaultGroupID") & ""

                        txtCountry.Text = lo_DataReader("ProjectCountry") & ""
                        If Not (IsDBNull(lo_DataReader("ProjectCountry"))) Then  ' add to tree
                            FSChildNodes.Add(lo_DataReader("ProjectCountry"))
                        End If
                        txtOther1.Text = lo_DataReader("ProjectOther1") & ""
                        txtOther2.Text = lo_DataReader("ProjectOther2") & ""
                        txtOther3.Text = lo_DataReader("ProjectOther3") & ""
                        txtOther4.Text = lo_DataReader("ProjectOther4") & ""
                        txtClientAjax.Text = lo_DataReader("ClientID") & ""
                        ' The client ID is stored in the session from the text box, so a NULL
                        ' client gives an empty session value.
                        Session("pClientID") = txtClientAjax.Text
                        ' A blank contract type leaves the current selection unchanged, which is
                        ' "Hourly" after a reset. A non-blank type is also kept in
                        ' Session("ls_ConType").
                        If lo_DataReader("ProjectConType") & "" <> "" Then
                            gf_HandleMissingComboItem(cmbContractType, CStr(lo_DataReader("ProjectConType")))
                            Session("ls_ConType") = lo_DataReader("ProjectConType")
                        End If
                        ' A NULL or empty amount shows as zero currency. Otherwise the Decimal is
                        ' formatted, so under en-US with 2 places, 1234.5 becomes "$1,234.50".
                        If lo_DataReader("ProjectConAmt") & "" = "" Then
                            txtContractAmt.Text = FormatCurrency(0, gs_DecimalPlacesForAmounts)
                        Else
                            txtContractAmt.Text = FormatCurrency((CType(lo_DataReader("ProjectConAmt"), Decimal)), gs_DecimalPlacesForAmounts)
                        End If
                        ' The hidden field receives the formatted currency text, symbol and
                        ' separators included, not the raw number.
                        hiddenProPercentComp.Value = txtContractAmt.Text
                        ' Late-bound comparison treats a missing session value as equal to False,
                        ' so the amount is hidden unless the key holds True. Nothing here makes
                        ' the real box visible again once it has been hidden.
                        If Session("Show_ContractAmount") = False Then
                            txtContractAmt.Visible = False
                            txtContAmtHide.Visible = True
                            txtContAmtHide.Enabled = False
                            txtContAmtHide.Text = CType(0, Integer)
                        End If
                        ' The settlement percent is shown as plain Decimal text, not currency
                        ' formatted. NULL shows "0".
                        If (lo_DataReader("ProjectConSettlementPercent") & "" = "") Then
                            txtProjectSettelementAmt.Text = 0
                        Else
                            txtProjectSettelementAmt.Text = (CType(lo_DataReader("ProjectConSettlementPercent"), Decimal))
                        End If
                        If lo_DataReader("ContractLaborAmount") & "" = "" Then
                            txtLaborAmt.Text = FormatCurrency(0, gs_DecimalPlacesForAmounts)
                        Else
                            txtLaborAmt.Text = FormatCurrency((CType(lo_DataReader("ContractLaborAmount"), Decimal)), gs_DecimalPlacesForAmounts)
                        End If
                        If lo_DataReader("ContractExpAmount") & "" = "" Then
                            txtExpAmt.Text = FormatCurrency(0, gs_DecimalPlacesForAmounts)
                        Else
                            txtExpAmt.Text = FormatCurrency((CType(lo_DataReader("ContractExpAmount"), Decimal)), gs_DecimalPlacesForAmounts)
                        End If

                        txtMangr.Text = lo_DataReader("EmployeeID") & ""

                        ' The status combo changes only for a non-blank status. The hidden field
                        ' below always receives the raw status text, empty when NULL.
                        If lo_DataReader("ProjectStatus") & "" <> "" Then gf_HandleMissingComboItem(cmbStatus, CStr(lo_DataReader("ProjectStatus")))
                        hiddenProjPhase.Value = lo_DataReader("ProjectStatus") & ""
                        txtProjPercentComplete.Text = lo_DataReader("PercentComplete") & ""

                        txtPONumber.Text = lo_DataReader("ProjectPONum") & ""
                        ' Only the exact status "Main" checks the cumulative-data box. This box is
                        ' not touched by the reset.
                        If lo_DataReader("ProjectStatus") & "" = "Main" Then
                            chkCumulativeData.Checked = True
                        Else
                            chkCumulativeData.Checked = False
                        End If
                        ' The column is converted to Boolean. "True", "False" and numeric
                        ' text convert. A NULL leaves the box unchecked. The same holds for
                        ' the next four lines and for NoTax below.
                        chkMSTExcServiceTax.Checked = Not IsDBNull(lo_DataReader("MSTNoItemTax")) AndAlso CBool(lo_DataReader("MSTNoItemTax"))
                        chkMETExcExpenseTax.Checked = Not IsDBNull(lo_DataReader("METNoItemTax")) AndAlso CBool(lo_DataReader("METNoItemTax"))
                        chkExpensePartOfContract.Checked = Not IsDBNull(lo_DataReader("ExpPartofContract")) AndAlso CBool(lo_DataReader("ExpPartofContract"))
                        chkCustInvoiceNo.Checked = Not IsDBNull(lo_DataReader("UseCustomInvNum")) AndAlso CBool(lo_DataReader("UseCustomInvNum"))
                        ChkPCOff.Checked = Not IsDBNull(lo_DataReader("ProjectControlOff")) AndAlso CBool(lo_DataReader("ProjectControlOff"))

                        ' The last invoice number, its prefix and its suffix are copied as stored,
                        ' with NULL shown as empty.
                        txtLastInvNo.Text = lo_DataReader("InvNum") & ""
                        txtLastInvNoPrefix.Text = lo_DataReader("InvPrefix") & ""
                        txtLastInvNoSuffix.Text = lo_DataReader("InvPostFix") & ""
                        txtRetainage.Text = lo_DataReader("RetainagePercent") & ""
                        ' A NULL shows an empty box.
                        If (lo_DataReader("MaxRetainageAmt") & "") <> "" Then txtRetainageMaxAmt.Text = FormatCurrency(lo_DataReader("MaxRetainageAmt") & "", gs_DecimalPlacesForAmounts) Else txtRetainageMaxAmt.Text = ""
                        ' A NULL minimum retainer leaves the box unchanged. The reset does not
                        ' clear this box either, so it can keep a value from earlier.
                        If (lo_DataReader("MinimumRetainer") & "") <> "" Then
                            txtMinRetainer.Text = FormatCurrency(lo_DataReader("MinimumRetainer") & "", gs_DecimalPlacesForAmounts)
                        End If
                        txtFixedFee.Text = lo_DataReader("FixedFee") & ""
                        txtFixedFeePercentage.Text = lo_DataReader("FixedFeePercentage") & ""

                        ' The start date is split into three combo selections in day, month, year
                        ' order. If one part has no matching item, the inner empty Catch skips the
                        ' remaining parts while keeping those already set. For example, if the
                        ' year is missing from its list, the day and month still change.
                        If Not IsDBNull(lo_DataReader("ProjectStartDate")) Then
                            ls_FixDate = CDate(lo_DataReader("ProjectStartDate"))
                            Try
                                cmbStartDay.SelectedValue = ls_FixDate.Day
                                cmbStartMonth.SelectedValue = ls_FixDate.Month
                                cmbStartYear.SelectedValue = ls_FixDate.Year
                            Catch lo_Excep As Exception
                            End Try
                        Else
                            cmbStartDay.SelectedValue = "DD"
                            cmbStartMonth.SelectedValue = "MM"
                            cmbStartYear.SelectedValue = "YYYY"
                        End If
                        ' Same handling for the due date. A NULL due date selects the
                        ' placeholders.
                        If Not IsDBNull(lo_DataReader("DueDate")) Then
                            ls_FixDate = CDate(lo_DataReader("DueDate"))
                            Try
                                cmbDDDay.SelectedValue = ls_FixDate.Day
                                cmbDDMonth.SelectedValue = ls_FixDate.Month
                                cmbDDYear.SelectedValue = ls_FixDate.Year
                            Catch lo_Excep As Exception
                            End Try
                        Else
                            cmbDDDay.SelectedValue = "DD"
                            cmbDDMonth.SelectedValue = "MM"
                            cmbDDYear.SelectedValue = "YYYY"
                        End If
                        ' The memo column is converted from RTF to plain text. An empty memo
                        ' leaves the box unchanged rather than clearing it.
                        ls_FieldData = lo_DataReader("ProjectMemo") & ""
                        If ls_FieldData.Length > 0 Then txtMemo.Text = CRTF2Text(ls_FieldData)

                        ls_FieldData = lo_DataReader("MessageOnInvoice") & ""
                        If ls_FieldData.Length > 0 Then txtMenoOnInvoice.Text = CRTF2Text(ls_FieldData)

                        ' Is and = have equal precedence and are evaluated left to right, so this
                        ' tests "not DBNull". Only the exact text "Custom" checks the box, and any
                        ' other value or NULL unchecks it. The same rule holds for the joint,
                        ' statement and MI types below.
                        If lo_DataReader("ProjectInvoiceType") Is DBNull.Value = False Then
                            If lo_DataReader("ProjectInvoiceType") = "Custom" Then
                                ddInvType.Checked = True
                            Else
                                ddInvType.Checked = False
                            End If
                        Else
                            ddInvType.Checked = False
                        End If

                        ' The file name is loaded whether or not the type is "Custom".
                        txtInvFile.Text = lo_DataReader("ProjectInvoiceFile") & ""
                        If lo_DataReader("ProjectJointInvType") Is DBNull.Value = False Then
                            If lo_DataReader("ProjectJointInvType") = "Custom" Then
                                ddJointType.Checked = True
                            Else
                                ddJointType.Checked = False
                            End If
                        Else
                            ddJointType.Checked = False
                        End If

                        txtJointFile.Text = lo_DataReader("ProjectJointInvFile") & ""
                        If lo_DataReader("ProjectStatementType") Is DBNull.Value = False Then
                            If lo_DataReader("ProjectStatementType") = "Custom" Then
                                ddStatType.Checked = True
                            Else
                                ddStatType.Checked = False
                            End If
                        Else
                            ddStatType.Checked = False
                        End If

                        txtStatFile.Text = lo_DataReader("ProjectStatementFile") & ""
                        If lo_DataReader("ProjectMIType") Is DBNull.Value = False Then
                            If lo_DataReader("ProjectMIType") = "Custom" Then
                                ddMIType.Checked = True
                            Else
                                ddMIType.Checked = False
                            End If
                        Else
                            ddMIType.Checked = False
                        End If

                        txtMIFile.Text = lo_DataReader("ProjectMIFile") & ""
                        ' A NULL recurring amount shows an empty box, where a reset shows zero
                        ' currency.
                        If IsDBNull(lo_DataReader("ProjectBillSchedRecurrAmt")) = True Then
                            mskRecurring.Text = ""
                        Else
                            mskRecurring.Text = FormatCurrency((lo_DataReader("ProjectBillSchedRecurrAmt") & ""), gs_DecimalPlacesForAmounts)
                        End If

                        If IsDBNull(lo_DataReader("ProjectBillSchedFreq")) = True Then
                            cmbFreq.SelectedValue = ""
                        Else
                            gf_HandleMissingComboItem(cmbFreq, CStr(lo_DataReader("ProjectBillSchedFreq")))
                        End If
                        '---------------Term and Currency Description
                        If IsDBNull(lo_DataReader("TermID")) = False Then
                            ' The ID text is wrapped in braces. For the "SQL" provider the braced
                            ' text is also quoted as a string, and for any other provider it goes
                            ' in bare.
                            If UCase(Session("gs_DataProvider")) = "SQL" Then
                                ls_MasterSQL = "Select Name from TermsTable where TermID = '{" & lo_DataReader("TermID").ToString & "}'"
                            Else
                                ls_MasterSQL = "Select Name from TermsTable where TermID = {" & lo_DataReader("TermID").ToString & "}"
                            End If
                            Using lo_LookupCmd As New OleDbCommand(ls_MasterSQL, CType(Session("cnGlobal"), OleDbConnection))
                                Dim lo_CommandResult As String
                                ' The term's Name, not its ID, is selected, so ddProjectTerm items
                                ' must use term names as values. If no TermsTable row matches,
                                ' ExecuteScalar returns Nothing, and the empty value is selected.
                                lo_CommandResult = CType(lo_LookupCmd.ExecuteScalar, String)
                                ddProjectTerm.SelectedValue = lo_CommandResult & ""
                            End Using
                        Else
                            ddProjectTerm.SelectedValue = ""
                        End If


                        ' The currency lookup builds its query the same way as the term lookup,
                        ' against CurrencyMultiplier.
                        If IsDBNull(lo_DataReader("CurrencyID")) = False Then
                            If UCase(Session("gs_DataProvider")) = "SQL" Then
                                ls_MasterSQL = "Select Country  from CurrencyMultiplier  where CurrencyID= '{" & lo_DataReader("CurrencyID").ToString & "}'"
                            Else
                                ls_MasterSQL = "Select Country  from CurrencyMultiplier  where CurrencyID = {" & lo_DataReader("CurrencyID").ToString & "}"
                            End If
                            Using lo_LookupCmd As New OleDbCommand(ls_MasterSQL, CType(Session("cnGlobal"), OleDbConnection))
                                Dim lo_CommandResult As String
                                ' Same rule as for the term: the currency's Country text is
                                ' selected, and no matching row selects the empty value.
                                lo_CommandResult = CType(lo_LookupCmd.ExecuteScalar, String)
                                ddProjectCurrency.SelectedValue = lo_CommandResult & ""
                            End Using
                        Else
                            ddProjectCurrency.SelectedValue = ""
                        End If

                        ' A non-NULL budget ID is passed to the helper as text, and NULL selects
                        ' the empty item. The same pattern follows for the fee-schedule, estimate
                        ' and contact combos.
                        If IsDBNull(lo_DataReader("BudgetID")) = False Then
                            gf_HandleMissingComboItem(cmbBudget, CStr(lo_DataReader("BudgetID")))
                        Else
                            cmbBudget.SelectedValue = ""
                        End If

                        ' FSID is used twice: once to select the combo and once, in the next
                        ' block, to be appended to FSChildNodes. The list receives FSID, FSExpID
                        ' and FSID2 after the address parts, in that order.
                        If IsDBNull(lo_DataReader("FSID")) = False Then
                            gf_HandleMissingComboItem(cmbFS2, CStr(lo_DataReader("FSID")))
                        Else
                            cmbFS2.SelectedValue = ""
                        End If
                        If IsDBNull(lo_DataReader("FSID")) = False Then
                            FSChildNodes.Add(lo_DataReader("FSID")) ' add to tree
                        End If

                        If IsDBNull(lo_DataReader("FSExpID")) = False Then
                            gf_HandleMissingComboItem(cmbFSExp2, CStr(lo_DataReader("FSExpID")))
                        Else
                            cmbFSExp2.SelectedValue = ""
                        End If
                        If IsDBNull(lo_DataReader("FSExpID")) = False Then
                            FSChildNodes.Add(lo_DataReader("FSExpID")) ' add to tree
                        End If

                        If IsDBNull(lo_DataReader("FSID2")) = False Then
                            gf_HandleMissingComboItem(cmbDFS2, CStr(lo_DataReader("FSID2")))
                        Else
                            cmbDFS2.SelectedValue = ""
                        End If
                        If IsDBNull(lo_DataReader("FSID2")) = False Then
                            FSChildNodes.Add(lo_DataReader("FSID2")) ' add to tree
                        End If

                        If IsDBNull(lo_DataReader("EstimateID")) = False Then
                            gf_HandleMissingComboItem(ddlEstimate, CStr(lo_DataReader("EstimateID")))
                        Else
                            ddlEstimate.SelectedValue = ""
                        End If

                        txtProfileCode.Text = lo_DataReader("ProfileCode") & ""

                        If IsDBNull(lo_DataReader("CliConID")) = False Then
                            gf_HandleMissingComboItem(cmbContact2, CStr(lo_DataReader("CliConID")))
                        Else
                            cmbContact2.SelectedValue = ""
                        End If
                        ' The retainer is shown as raw Decimal text, and NULL or empty shows "0".
                        If (lo_DataReader("ProjectConRetainer") & "" = "") Then
                            mskRetainerAmt.Text = CType(0, Integer)
                        Else
                            mskRetainerAmt.Text = (CType(lo_DataReader("ProjectConRetainer"), Decimal))
                        End If
                        ' The trigger value is shown as Double text, so a stored 2.5 shows "2.5",
                        ' and NULL shows "0".
                        If (lo_DataReader("DelayFSTriggerValue") & "" = "") Then
                            txtTriggerValue.Text = CType(0, Integer)
                        Else
                            txtTriggerValue.Text = CType(lo_DataReader("DelayFSTriggerValue"), Double)
                        End If

                        ' A stored trigger type n of zero or more selects item n+1, so 0 selects
                        ' index 1 and 2 selects index 3. A negative value is used as the index
                        ' itself, so -1 clears the selection. A NULL leaves the current selection
                        ' unchanged.
                        If IsDBNull(lo_DataReader("DelayFSTriggerType")) = False Then
                            If lo_DataReader("DelayFSTriggerType") >= CInt(0) Then
                                ddlTriggerType.SelectedIndex = (lo_DataReader("DelayFSTriggerType") + 1)
                            Else
                                ddlTriggerType.SelectedIndex = CInt(lo_DataReader("DelayFSTriggerType"))
                            End If
                        End If

                        ' From here, the If/Else blocks follow the same rule as the one-line
                        ' check-box assignments above: a non-NULL value goes through CBool, and
                        ' NULL unchecks the box.
                        If IsDBNull(lo_DataReader("ProjectIsPhase")) = False Then
                            chkProjectIsPhase.Checked = CBool(lo_DataReader("ProjectIsPhase"))
                        Else
                            chkProjectIsPhase.Checked = False
                        End If

                        ' The parent project ID and phase description are copied as stored.
                        txtProjPhase.Text = lo_DataReader("ParentProjectID") & ""
                        txtPhaseDescription.Text = lo_DataReader("PhaseDescription") & ""
                        ' A NULL phase percent shows "0".
                        If IsDBNull(lo_DataReader("PhasePercent")) = False Then
                            txtPhasePercent.Text = CStr(lo_DataReader("PhasePercent"))
                        Else
                            txtPhasePercent.Text = CType(0, String)
                        End If
                        If IsDBNull(lo_DataReader("SendInvToContact")) = False Then
                            SendInvoiceToContacts.Checked = CBool(lo_DataReader("SendInvToContact"))
                        Else
                            SendInvoiceToContacts.Checked = False
                        End If
                        If IsDBNull(lo_DataReader("SkipTEEval")) = False Then
                            chkSkipTEEval.Checked = CBool(lo_DataReader("SkipTEEval"))
                        Else
                            chkSkipTEEval.Checked = False
                        End If
                        If IsDBNull(lo_DataReader("SkipELEval")) = False Then
                            chkSkipELEval.Checked = CBool(lo_DataReader("SkipELEval"))
                        Else
                            chkSkipELEval.Checked = False
                        End If

                        If IsDBNull(lo_DataReader("StopatLimit")) = False Then
                            chkStopatLimit.Checked = CBool(lo_DataReader("StopatLimit"))
                        Else
                            chkStopatLimit.Checked = False
                        End If
                        If IsDBNull(lo_DataReader("PreventTEEL")) = False Then
                            chkUnPostTEEL.Checked = CBool(lo_DataReader("PreventTEEL"))
                        Else
                            chkUnPostTEEL.Checked = False
                        End If
                        If IsDBNull(lo_DataReader("PreventEL")) = False Then
                            chkUnPostEL.Checked = CBool(lo_DataReader("PreventEL"))
                        Else
                            chkUnPostEL.Checked = False
                        End If
                        If IsDBNull(lo_DataReader("ShowGST")) = False Then
                            chkShowGSTOnInvoices.Checked = CBool(lo_DataReader("ShowGST"))
                        Else
                            chkShowGSTOnInvoices.Checked = False
                        End If
                        ' A NULL unchecks the account-summary box, even though a reset checks it
                        ' by default.
                        If IsDBNull(lo_DataReader("ShowACTSummary")) = False Then
                            ChkShowAccountSummaryOnInvoices.Checked = CBool(lo_DataReader("ShowACTSummary"))
                        Else
                            ChkShowAccountSummaryOnInvoices.Checked = False
                        End If

                        ' A non-NULL value here replaces the global-setting default chosen during
                        ' reset, and a NULL unchecks the box.
                        If IsDBNull(lo_DataReader("TEMemoRequired")) = False Then
                            chkTEMemoRequired.Checked = CBool(lo_DataReader("TEMemoRequired"))
                        Else
                            chkTEMemoRequired.Checked = False
                        End If
                        If IsDBNull(lo_DataReader("ELMemoRequired")) = False Then
                            chkELMemoRequired.Checked = CBool(lo_DataReader("ELMemoRequired"))
                        Else
                            chkELMemoRequired.Checked = False
                        End If

                        If IsDBNull(lo_DataReader("UseProjectMemoOnInv")) = False Then
                            chkProjectMemo.Checked = CBool(lo_DataReader("UseProjectMemoOnInv"))
                        Else
                            chkProjectMemo.Checked = False
                        End If
                        If IsDBNull(lo_DataReader("AlwaysInBR")) = False Then
                            chkAlwaysShowBR.Checked = CBool(lo_DataReader("AlwaysInBR"))
                        Else
                            chkAlwaysShowBR.Checked = False
                        End If

                        If IsDBNull(lo_DataReader("ACRateSwitch")) = False Then
                            chkACRateSwitch.Checked = CBool(lo_DataReader("ACRateSwitch"))
                        Else
                            chkACRateSwitch.Checked = False
                        End If
                        If IsDBNull(lo_DataReader("Use_ACfromBudgetOnly")) = False Then
                            chkUse_ACfromBudgetOnly.Checked = CBool(lo_DataReader("Use_ACfromBudgetOnly"))
                        Else
                            chkUse_ACfromBudgetOnly.Checked = False
                        End If

                        If IsDBNull(lo_DataReader("Use_ECfromBudgetOnly")) = False Then
                            chkUse_ECfromBudgetOnly.Checked = CBool(lo_DataReader("Use_ECfromBudgetOnly"))
                        Else
                            chkUse_ECfromBudgetOnly.Checked = False
                        End If
                        If IsDBNull(lo_DataReader("Use_EmpfromBudgetOnly")) = False Then
                            chkUseEmpfromBudg.Checked = CBool(lo_DataReader("Use_EmpfromBudgetOnly"))
                        Else
                            chkUseEmpfromBudg.Checked = False
                        End If

                        If IsDBNull(lo_DataReader("Email_Invoice")) = False Then
                            chkEmail_Invoice.Checked = CBool(lo_DataReader("Email_Invoice"))
                        Else
                            chkEmail_Invoice.Checked = False
                        End If
                        If IsDBNull(lo_DataReader("Joint_Invoice")) = False Then
                            chkJoint_Invoice.Checked = CBool(lo_DataReader("Joint_Invoice"))
                        Else
                            chkJoint_Invoice.Checked = False
                        End If
                        If IsDBNull(lo_DataReader("AutoApproveTE")) = False Then
                            chkautoappTE.Checked = CBool(lo_DataReader("AutoApproveTE"))
                        Else
                            chkautoappTE.Checked = False
                        End If
                        If IsDBNull(lo_DataReader("AutoApproveEL")) = False Then
                            chkautoappEL.Checked = CBool(lo_DataReader("AutoApproveEL"))
                        Else
                            chkautoappEL.Checked = False
                        End If

                        ' A tax rate shows as Double text, so 7.25 stays "7.25", and NULL or empty
                        ' shows "0". The non-NULL raw value is then appended to the list.
                        If lo_DataReader("MainServiceTax") & "" = "" Then
                            MainServiceTax.Text = CType(0, Integer)
                        Else
                            MainServiceTax.Text = CType(lo_DataReader("MainServiceTax"), Double)
                        End If
                        If IsDBNull(lo_DataReader("MainServiceTax")) = False Then
                            FSChildNodes.Add(lo_DataReader("MainServiceTax"))
                        End If
                        If lo_DataReader("MainExpenseTax") & "" = "" Then
                            MainExpenseTax.Text = CType(0, Integer)
                        Else
                            MainExpenseTax.Text = CType(lo_DataReader("MainExpenseTax"), Double)
                        End If
                        If IsDBNull(lo_DataReader("MainExpenseTax")) = False Then
                            FSChildNodes.Add(lo_DataReader("MainExpenseTax"))
                        End If
                        ' The interest rate is appended before the interest days. The list
                        ' therefore ends with the service tax, expense tax, interest rate and
                        ' interest days that are not NULL.
                        If IsDBNull(lo_DataReader("ProjectIRate")) = False Then
                            FSChildNodes.Add(lo_DataReader("ProjectIRate"))  ' add to tree
                        End If

                        txtInterestMonthly.Text = lo_DataReader("ProjectIRate") & ""
                        txtInterestDays.Text = lo_DataReader("ProjectIRateDays") & ""

                        If IsDBNull(lo_DataReader("ProjectIRateDays")) = False Then
                            FSChildNodes.Add(lo_DataReader("ProjectIRateDays"))  ' add to tree
                        End If
                        txtOther5.Text = lo_DataReader("ProjectOther5") & ""
                        txtOther6.Text = lo_DataReader("ProjectOther6") & ""
                        txtOther7.Text = lo_DataReader("ProjectOther7") & ""
                        ' StopatCtrlHrs drives chkCtrlHrs, and StopatCtrlExp drives chkCtrlUnits.
                        ' A NULL unchecks either box.
                        If IsDBNull(lo_DataReader("StopatCtrlHrs")) = False Then
                            chkCtrlHrs.Checked = CBool(lo_DataReader("StopatCtrlHrs"))
                        Else
                            chkCtrlHrs.Checked = False
                        End If
                        If IsDBNull(lo_DataReader("StopatCtrlExp")) = False Then
                            chkCtrlUnits.Checked = CBool(lo_DataReader("StopatCtrlExp"))
                        Else
                            chkCtrlUnits.Checked = False
                        End If

                        chkTaxExempted.Checked = Not IsDBNull(lo_DataReader("NoTax")) AndAlso CBool(lo_DataReader("NoTax"))
                        ' The session flag is set to "0" for each loaded row, while the
                        ' ChkSameasClient box itself is not changed here.
                        Session("CheckSameAsClient") = "0"
                        ' Only a "Main" project binds the collected list to ddHddAddLst. For
                        ' example, with street, city and FSID set, the list holds those three
                        ' values in that order. Any other status empties the list, so a later load
                        ' without a reset appends only to what a Main load left behind.
                        If lo_DataReader("ProjectStatus") & "" = "Main" Then
                            ddHddAddLst.DataSource = FSChildNodes
                            ddHddAddLst.DataBind()
                        Else
                            FSChildNodes.Clear()
                        End If

                    End While
                    ' Closing and clearing the reader here lets the Finally block skip closing it
                    ' a second time.
                    lo_DataReader.Close()
                    lo_DataReader = Nothing
                Catch lo_Excep As Exception
                    ' Any failure in the load shows the same browser alert, without the exception
                    ' details. The fixed type and key register the script once per page, so
                    ' repeated failures show a single alert.
                    Page.ClientScript.RegisterClientScriptBlock(GetType(Project_ProjectEdit), "Alert Message", "<script language=Javascript> alert('Error! Ocurred while loading data.' ); </script>")
                Finally
                    ' The reader is closed here only when an exception left it open.
                    If lo_DataReader IsNot Nothing Then lo_DataReader.Close()
                    lo_Cmd.Dispose()
                    lo_Cmd = Nothing
                    ls_MasterSQL = Nothing
                    ls_FixDate = Nothing
                    ls_FieldData = Nothing
                End Try
            End If
        End If
    End Sub
End Class
