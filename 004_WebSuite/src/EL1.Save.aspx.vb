' Saves one expense-log entry from the page's form controls, either inserting a new ExpenseLog row
' or updating the row whose GUID is in txtELID. fp_updateEL first rejects the save on missing
' fields, the DCAA same-user rule, the date window, budget membership and unit control. It then
' resolves approval, reimbursable, tax, markup and cost values from form controls, session
' settings and the Expense, Project and fee-schedule tables, and computes the charge amount. Next
' it builds provider-specific SQL text and runs it on Session("cnGlobal") after a closing-date
' check. Journal, event-log and workflow calls follow a successful run, and every string literal
' spliced into the SQL goes through fp_SqlText or gf_CleanString first.
#Region "Imports"
Imports System.Data.OleDb
Imports WebConfiguration
Imports System.Data.Common
Imports System.Web.UI.WebControls
#End Region

Partial Public Class EL1
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' pIsExisting True updates the row named by txtELID and False inserts a row with a fresh GUID.
    ''' The return value is True once the statement has run past the closing-date check without an
    ''' exception. Validation failures return False, usually after registering an alert script. The
    ''' DCAA branch uses Exit Function, which returns the Boolean default of False.
    ''' </summary>
    Private Function fp_updateEL(ByVal pIsExisting As Boolean) As Boolean

        Dim l_bBoolParam As Boolean
        Dim l_bHasError As Boolean
        Dim l_bNoMemo As Boolean
        Dim l_bCheckUnits As Boolean = False
        Dim l_dTotalAmount As Decimal

        'GlobalCurrency : Multi - Currency changes start here
        Dim l_dCurrencyMultiplier As Decimal = 1
        ' Cost typed in the entry's own currency. Dividing it by the currency multiplier later
        ' gives the base cost stored in ELCost.
        Dim l_curELCostForeign As Decimal = 0
        Dim l_curOldELCostForeign As Decimal = 0
        Dim l_curELChgAmtForeign As Decimal = 0
        Dim l_curOldELChgAmtForeign As Decimal = 0
        '*----------End -------------------*

        Dim l_curELUnits As Decimal

        Dim l_curELMarkup As Decimal
        Dim l_curPreviousELMarkup As Decimal

        Dim l_curELTax1 As Decimal
        Dim l_curELtax2 As Decimal
        Dim l_curELtax3 As Decimal

        Dim l_curELTotal_UNUSED As Decimal

        Dim l_curELCost As Decimal
        Dim l_curPreviousELCost As Decimal
        ' Holds the rate from ff_GetRatesFromExpenseTable when the matched fee-schedule row has a
        ' null ExpCost. It is the fallback used when the expense type or employee changed.
        Dim l_curExpenseRate As Decimal = 0

        Dim l_curELTax1_Rate As Decimal
        Dim l_curPreviousELTax1_Rate As Decimal

        Dim l_curELtax2_Rate As Decimal
        Dim l_curPreviousELTax2_Rate As Decimal

        Dim l_curELtax3_Rate As Decimal
        Dim l_curPreviousELTax3_Rate As Decimal

        Dim l_curELTotal_UNUSED_Rate As Decimal

        Dim l_curELchgAmt As Decimal

        ' Markup settled before the fee-schedule loop. It is used as the fallback when the
        ' fee-schedule row's FSExpMarkup is null.
        Dim l_dPreviousMarkUp As Decimal

        Dim l_sELID As String = String.Empty
        Dim l_sELDate As String = String.Empty
        Dim l_sEmployeeID As String = String.Empty
        Dim l_sProjectID As String = String.Empty
        Dim l_sExpenseID As String = String.Empty
        Dim l_sELDescription As String = String.Empty
        Dim l_sELUnits As String = String.Empty
        Dim l_sELCost As String = String.Empty
        Dim l_sELMarkUP As String = String.Empty
        Dim l_sELTax1 As String = String.Empty
        Dim l_sELTax2 As String = String.Empty
        Dim l_sELTax3 As String = String.Empty
        Dim l_sELchgAmt As String = String.Empty
        Dim l_sELBilled As String = String.Empty
        Dim l_sELMemo As String = String.Empty
        Dim l_sExpenseDesc As String = String.Empty
        Dim l_sApprovedBy As String = String.Empty
        Dim l_sApprovalStatus As String = String.Empty
        Dim l_wsWorkDesc As String = String.Empty
        ' Only 0, 2 and 5 are assigned in this method. 2 always goes with a posted value of -1,
        ' and 5 is set when an existing entry changes to unposted. Both values trigger workflow
        ' writes after the save.
        Dim l_iApprovalStatus As Short
        Dim l_sWorkSiteID As String = String.Empty

        Dim l_sPlusXtraAmt As String = String.Empty
        Dim l_sEmAlertMsg As String = String.Empty
        Dim l_sTaxRate As String = String.Empty
        Dim l_sContractMsg As String = String.Empty
        Dim l_sSavedELID As String = String.Empty
        Dim l_sSql As String = String.Empty
        Dim l_sTaxFlag As String = String.Empty
        ' Loaded from Project.ELMemoRequired. A nonzero value makes a non-empty memo mandatory.
        Dim l_iMemoRequired As Short

        Dim l_sOther1 As String = String.Empty
        Dim l_sOther2 As String = String.Empty
        Dim l_sOther3 As String = String.Empty
        Dim l_sClassification As String = String.Empty
        Dim l_sIncomeAccountID As String = String.Empty
        Dim l_sExpenseAccountID As String = String.Empty

        l_sELID = String.Empty
        l_sPlusXtraAmt = String.Empty
        l_sELDate = String.Empty
        l_sEmployeeID = String.Empty
        l_sIncomeAccountID = ""
        l_sExpenseAccountID = ""


        l_curELTotal_UNUSED = 0
        l_curELCost = 0
        l_curPreviousELCost = 0

        l_curPreviousELMarkup = 0

        l_curPreviousELTax1_Rate = 0
        l_curPreviousELTax2_Rate = 0
        l_curPreviousELTax3_Rate = 0

        l_curELTotal_UNUSED_Rate = 0

        l_iApprovalStatus = 0
        l_bBoolParam = False

        l_curELchgAmt = 0

        l_wsWorkDesc = String.Empty

        ' Reset to "0" at the start of every save attempt, before any validation can return.
        txtBufferState.Value = "0"


        ' CHECK THAT THE REQUIRED DATA IS ENTERED
        ' check compulsory entries 
        If txtExpense.Text = String.Empty Or _
            txtEmpProj.Text = String.Empty Or _
            txtEmpProj2.Text = String.Empty Then
            ' Runs when the expense, first or second box is blank. Nothing has been read or
            ' changed yet, so returning here leaves the form as posted.
            Page.ClientScript.RegisterClientScriptBlock(GetType(EL1), "Alert Message", "<script language=Javascript> alert('Please enter required fields.'); </script>")
            Return False
        End If


        ' With DCAA compliance on, a user may save only entries carrying their own ID. The box
        ' that holds the employee depends on View By: index 0 or 2 puts it in the first box and
        ' index 1 in the second.
        If ViewState("DCAA_Compliant") = True Then
            If cmbViewBy.SelectedIndex <> 1 Then
                If Session("gs_UserID") <> txtEmpProj.Text.Trim() Then
                    If ViewState("DCAA_Compliant") = True Then
                        Alert.Show("DCAA Compliant setting is enabled in 'Global Setting' screen. You cannot save/modify time entry with this " & Session("gs_Employee_CusLabels_0") & " ID.", "alert")
                    End If
                    ' Exit Function returns False. The only message the user sees is the one from
                    ' Alert.Show.
                    Exit Function
                End If
            ElseIf cmbViewBy.SelectedIndex = 1 Then
                If Session("gs_UserID") <> txtEmpProj2.Text.Trim() Then
                    If ViewState("DCAA_Compliant") = True Then
                        Alert.Show("DCAA Compliant setting is enabled in 'Global Setting' screen. You cannot save/modify time entry with this " & Session("gs_Employee_CusLabels_0") & " ID.", "alert")
                    End If
                    Exit Function
                End If
            End If
        End If


        l_curELUnits = 0

        l_curELCost = 0
        l_curPreviousELCost = 0
        l_curPreviousELMarkup = 0

        l_curPreviousELTax1_Rate = 0
        l_curPreviousELTax2_Rate = 0
        l_curPreviousELTax3_Rate = 0

        Dim l_iBillable As Short = 0
        Dim l_iNotBillable As Short = 0
        Dim l_iXtra As Short = 0
        Dim l_iNotXtra As Short = 0

        l_iApprovalStatus = 0

        Dim l_iPosted As Short = 0
        Dim l_iUnPosted As Short = 0

        l_bBoolParam = False


        Dim l_bAutoApproveEmp As Boolean = False

        Dim l_bAutoApprove As Boolean = False

        Dim l_sConsType As String = String.Empty
        Dim l_iPaid As Short = 0
        Dim l_iReimb As Short = 0

        Dim l_sName As String = String.Empty

        'GlobalCurrency : Multi - Currency changes start here
        Dim l_curForeignRate As Decimal = 0

        l_sWorkSiteID = String.Empty

        Dim l_TempString As String
        Dim l_TempCostString As String = String.Empty
        Dim l_sCustmEle, l_sCustmEle1, l_sCustmEle2 As String

        Dim cmd As OleDbCommand
        Dim rsLoad As OleDbDataReader

        Dim l_sMGAcctID As String = ""
        Dim l_sTSAcctID As String = ""
        Dim CRTFmemo As String

        Dim l_result As Integer

        l_TempString = ""
        l_sELID = ""
        rsLoad = Nothing

        l_bHasError = False

        l_sOther1 = ""
        l_sOther2 = ""
        l_sOther3 = ""

        l_sCustmEle = ""

        l_sCustmEle1 = ""
        l_sCustmEle2 = ""

        l_bNoMemo = False

        Dim l_sField As String

        l_sField = ""
        ' The hidden ELID from the grid selection identifies the row to update.
        l_sELID = txtELID.Text

        Dim l_gELID As Guid
        ' Only a hyphenated 36-character GUID ("D" format) is kept; anything else becomes empty.
        ' Text wrapped in braces also fails "D" and is cleared, so the braces added later in the
        ' SQL literal are never doubled.
        If l_sELID.Trim <> "" AndAlso Not Guid.TryParseExact(l_sELID.Trim, "D", l_gELID) Then
            l_sELID = ""
        End If

        ' An update with no usable ELID flags an error and queues a message, but processing
        ' continues. The flag only decides whether txtMsg is shown further down.
        If l_sELID.Trim = "" And pIsExisting = True Then
            l_bHasError = True
            l_sEmAlertMsg = l_sEmAlertMsg + "Lost pointer to record. Select data again from grid." & vbCrLf
        End If

        Dim a() As String
        Dim l_sTmpFieldVal As String = ""

        ' The entry date comes from the second set of date dropdowns, which page load defaults to
        ' today.
        l_sELDate = gf_ConvertDateToString(ddDay2.SelectedValue, ddMonth2.SelectedValue, ddYear2.SelectedValue)

        ' Date validation.------------------------
        ' get system/global setings for date range

        Dim _dateDiffs As Integer = DateDiff(DateInterval.Day, CType(l_sELDate, Date), CDate(Now.ToShortDateString))

        ' Below condition replaces [giTEAdjustDateBeyondSystemSettings = true] condition
        If Session("giTEAdjustDateBeyondSystemSettings") = False Then

            ' Get range in global setting form
            Dim gRang1, gRang2 As Integer
            gRang1 = Session("DATE_ENT_OLDER_EXP")
            gRang2 = Session("DATE_ENT_GREATER_EXP")

            ' _dateDiffs is today minus the entry date in days, so a positive value is a past
            ' entry. For example, an entry 10 days old with DATE_ENT_OLDER_EXP = 7 gives 10 > 7
            ' and is refused. An entry 3 days ahead gives -3, which is compared as 3 against
            ' DATE_ENT_GREATER_EXP. Zero always passes, and the whole check is skipped when
            ' giTEAdjustDateBeyondSystemSettings is True.
            Select Case _dateDiffs
                Case 0

                Case Is > 0
                    If _dateDiffs > gRang1 Then
                        ' In a VB string "\n" is a literal backslash and n. Inside the JavaScript
                        ' string literal it becomes a line break in the alert.
                        l_sEmAlertMsg = "Your security settings restrict you from recording a expense entry " & "\n"

                        l_sEmAlertMsg = l_sEmAlertMsg & "that is more than " & gRang1 & " days old."
                        ' RegisterStartupScript emits the alert after the form's markup, unlike
                        ' the client script blocks used elsewhere in this method.
                        Page.ClientScript.RegisterStartupScript(GetType(EL1), "Alert1Message", "<script language=Javascript>alert('" & l_sEmAlertMsg & "') </script>")
                        Return False
                    End If
                Case Is < 0
                    If Math.Abs(_dateDiffs) > gRang2 Then
                        l_sEmAlertMsg = "Your security settings restrict you from recording a expense entry " & "\n"

                        l_sEmAlertMsg = l_sEmAlertMsg & "that is more than " & gRang2 & " days in advance."
                        Page.ClientScript.RegisterStartupScript(GetType(EL1), "Alert1Message", "<script language=Javascript>alert('" & l_sEmAlertMsg & "') </script>")
                        Return False
                    End If

            End Select
        End If

        '-----------------------------------------------------------------------

        l_sEmployeeID = ""
        l_sProjectID = ""

        ' Same box-to-role mapping as page load: for Employee (0) and Vendor (2) the first box is
        ' the employee or vendor, and for Project (1) the boxes swap.
        If (cmbViewBy.SelectedIndex() = 0 Or cmbViewBy.SelectedIndex() = 2) Then
            l_sEmployeeID = txtEmpProj.Text
            l_sProjectID = txtEmpProj2.Text
        ElseIf (cmbViewBy.SelectedIndex() = 1) Then
            l_sEmployeeID = txtEmpProj2.Text
            l_sProjectID = txtEmpProj.Text
        End If

        l_sExpenseID = ""

        l_sExpenseID = txtExpense.Text

        ' Runs after the mapping and returns without an alert when any of the three IDs is empty.
        If l_sEmployeeID = "" Or l_sProjectID = "" Or l_sExpenseID = "" Then
            Return False
        End If

        ' When the user cannot edit the billable column, billability comes from
        ' Expense.ExpBillable, and a failed query counts as billable (-1). Assigning the Short to
        ' chkBillable.Checked turns any nonzero value into True. The checkbox matters because the
        ' fee-schedule loop and the new-record Xtra logic read chkBillable again.
        If Session("giELAccesBillCol") = False Then

            'check Expense Table for a billable flag setting
            Try
                l_iBillable = gf_ExecuteQueryScalar("SELECT ExpBillable FROM Expense WHERE ExpID = '" & fp_SqlText(l_sExpenseID) & "';", Session("CnGlobal"))
            Catch ex As Exception
                l_iBillable = -1
            End Try
            chkBillable.Checked = l_iBillable
        Else

            ' use flag on the time log screen
            If chkBillable.Checked Then
                ' Only a checked box sets -1. An unchecked box leaves the declared 0.
                l_iBillable = -1
            End If
        End If

        l_sELDescription = ""

        ' GET THE MEMO
        If Session("gi_ELAllowDescriptionEdit") = True Then
            ' get the memo from text box
            l_sELDescription = txtELDescription.Text.Trim

            ' The memo text is cut to its first 100 characters before cleaning, so a 150-character
            ' entry keeps characters 0 through 99.
            If l_sELDescription.Length() > 100 Then
                l_sELDescription = l_sELDescription.Substring(0, 100)
            End If

            l_sELDescription = gf_CleanString(l_sELDescription)

        Else
            'CHECK TIME AND EXPENSE SETUP IN THE BG PROJECTGROUP TABLE, RETURN DEFAULT MEMO
            l_sTmpFieldVal = "SELECT ExpDescription FROM Expense WHERE ExpID = '" & fp_SqlText(l_sExpenseID) & "';"
            ' The default description from Expense.ExpDescription is passed through fp_SqlText
            ' because ELDescription is concatenated into the SQL without further escaping.
            l_sELDescription = fp_SqlText(gf_ExecuteQueryScalar(l_sTmpFieldVal, Session("CnGlobal")))

        End If

        'GET UNITS
        If hdnActualUnits.Value.Trim() = "" Then
            ' When the hidden units value is present it takes priority over the visible text box.
            l_sTmpFieldVal = txtUnits.Text.Trim()
        Else
            l_sTmpFieldVal = hdnActualUnits.Value.Trim()
        End If

        If l_sTmpFieldVal = "" Then
            ' Blank units default to one unit, so a blank field saves as a quantity of 1.
            l_sTmpFieldVal = "1"
        End If

        ' The text is read as a US-formatted number and converted to a Decimal for the
        ' unit-control check and the amount formula.
        l_curELUnits = gf_ConvertUSNumToGlobalDecimal(l_sTmpFieldVal)
        l_sTmpFieldVal = ""

        '*** CHECK BUDGET
        '31-Mar-2004 Don't allow a user to add/edit a expense entry if there is a budget and he/she is not listed in it
        If Not ff_CheckBudgetedEmpsOnly(l_sProjectID, l_sEmployeeID) Then

            ' Reached when ff_CheckBudgetedEmpsOnly rejects this project and employee pair. The
            ' three custom labels are read only to build the alert text.
            Dim l_strProj As String
            l_strProj = ""
            l_strProj = Session("gs_Project_CusLabels_0")
            Dim l_strBudg As String
            l_strBudg = ""
            l_strBudg = Session("Budget_CustomLabel")
            Dim l_strEmp As String
            l_strEmp = ""
            l_strEmp = Session("gs_Employee_CusLabels_0")

            ' The labels are placed inside a single-quoted JavaScript string, and the method
            ' returns False right after registering the alert.
            Page.ClientScript.RegisterClientScriptBlock(GetType(EL1), "BudgetMessage", "<script language=Javascript>alert('You are not allowed to record expense(s) against this " + l_strProj + ". REASON: The " + l_strProj + " has a " + l_strBudg + " associated to it. Also, the " + l_strProj + " settings have been restricted to expense entry to those " + l_strEmp + " who are listed in the budget. Your " + l_strEmp + " id is not a part of that budget and therfore is restricted.') </script>")
            Return False
        Else

            Dim l_dPreviousStatusUnits As Double = 0
            Dim l_dCurrentStatusUnits As Double = CDbl(l_curELUnits)
            Dim l_dControlUnits As Double = 0

            ' The previous units, control units and check flag tested below get their values from
            ' this call, since nothing else in this method sets them first.
            gp_CheckControlHoursUnits(Session, l_sProjectID, l_sEmployeeID, l_sExpenseID, -1, l_dPreviousStatusUnits, l_dControlUnits, l_bCheckUnits, l_sELID, l_sELDate)
            If l_bCheckUnits Then

                If (l_dControlUnits > 0) Then
                    ' Example: with 100 control units, 95 already recorded and 10 being entered,
                    ' 100 - (95 + 10) = -5 exceeds the limit and the message reports 5 units over.
                    ' The save is blocked only when Project.StopatCtrlExp is "-1"; otherwise the
                    ' overage is saved without a message.
                    If (l_dControlUnits - (l_dPreviousStatusUnits + l_dCurrentStatusUnits)) < 0 Then
                        'units for current status exceeded
                        l_sTmpFieldVal = ""
                        l_sTmpFieldVal = gf_ExecuteQueryScalar("SELECT StopatCtrlExp FROM Project WHERE ProjectID = '" & fp_SqlText(l_sProjectID) & "';", Session("cnGlobal"))
                        If l_sTmpFieldVal = "-1" Then
                            Dim l_sTmpUnits As String = ""
                            l_sTmpUnits = "By recording this expense you have exceeded the assigned " + (l_dControlUnits).ToString + " units "
                            l_sTmpUnits = l_sTmpUnits + "by " & CStr(((l_dPreviousStatusUnits + l_dCurrentStatusUnits) - (l_dControlUnits))) + " units." & "\n"
                            l_sTmpUnits += "The settings for this " & Session("gs_Project_CusLabels_0") & " prevent you from recording expenses beyond the "
                            l_sTmpUnits += "assigned units. Please contact your supervisor." & "\n"

                            Page.ClientScript.RegisterClientScriptBlock(GetType(EL1), "Alert Message", "<script language=Javascript> alert('" & l_sTmpUnits & "'); </script>")

                            Return False
                        End If
                    End If
                End If
            End If
        End If

        'check expense log table 

        If Not pIsExisting Then

            ' For new entries only, a nonzero Project.AutoApproveEL marks the entry posted and
            ' sets the project auto-approve flag.
            l_sTmpFieldVal = "SELECT AutoApproveEL FROM Project WHERE ProjectID = '" & fp_SqlText(l_sProjectID) & "';"
            l_sTmpFieldVal = gf_ExecuteQueryScalar(l_sTmpFieldVal, Session("CnGlobal"))
            If l_sTmpFieldVal <> 0 Then
                l_iPosted = -1
                l_bAutoApprove = True
            End If
        End If

        If Not pIsExisting Then

            ' Employee.AutoApproveExpense is tested the same way. A blank result is skipped before
            ' Integer.Parse, so an empty value does not throw.
            l_sTmpFieldVal = "SELECT AutoApproveExpense FROM Employee WHERE EmployeeID = '" & fp_SqlText(l_sEmployeeID) & "';"
            l_sTmpFieldVal = gf_ExecuteQueryScalar(l_sTmpFieldVal, Session("CnGlobal"))
            If l_sTmpFieldVal.Trim <> "" Then
                If Integer.Parse(l_sTmpFieldVal.Trim) <> 0 Then
                    l_iPosted = -1
                    l_bAutoApproveEmp = True
                End If
            End If
        End If

        'check if this is has not been set to auto approve
        If pIsExisting Then
            ' For an existing entry, posted follows the Approved checkbox and the approval status
            ' starts at 0.
            l_iApprovalStatus = 0
            If chkApproved.Checked Then
                l_iPosted = -1
            Else
                l_iPosted = 0
            End If

            ' When the user may not post, or is editing their own entry without self-approval
            ' rights, nothing else runs. In that case posted follows the checkbox and the status
            ' stays 0.
            If Session("giELAllowPost") = False Or (Session("gs_UserID").ToUpper() = l_sEmployeeID.ToUpper() And Session("gi_ELAllowApproveMyExpenseEntries") = False) Then
            Else
                'existing record we need to check if the approved status has changed via DB by another user
                Dim l_sSQLApproved As String
                ' The stored ELPosted is compared with the checkbox state. If they differ, the
                ' approval status becomes 5 for unposted or 2 for posted. Example: stored -1 with
                ' the box now cleared gives posted 0 and status 5.
                l_sSQLApproved = "SELECT ELPosted FROM ExpenseLog WHERE "

                If Session("gs_DataProvider") = "SQL" Then
                    ' Here the quoted '{guid}' form is used only when the provider is exactly
                    ' "SQL". Any other provider value gets the {guid {...}} literal.
                    l_sSQLApproved = l_sSQLApproved & " ELID = '{" & l_sELID & "}';"
                Else
                    l_sSQLApproved = l_sSQLApproved & " ELID = {guid {" & l_sELID & "}};"
                End If
                Try
                    l_iUnPosted = gf_ExecuteQueryScalar(l_sSQLApproved, Session("CnGlobal"))

                Catch ex As Exception
                    ' A failed read counts as unposted (0), so a checked box then registers as a
                    ' change to posted.
                    l_iUnPosted = 0

                End Try

                If l_iUnPosted <> l_iPosted Then

                    If l_iPosted = 0 Then
                        l_iPosted = 0
                        l_iApprovalStatus = 5
                    End If
                    If l_iPosted = -1 Then
                        l_iPosted = -1
                        l_iApprovalStatus = 2
                    End If
                Else
                    'get the current status
                    Dim l_sApprovalSQL As String
                    ' When the posted state is unchanged, the stored ApprovalStatus is kept. An
                    ' empty result leaves the status at 0.
                    l_sApprovalSQL = ""
                    If Session("gs_DataProvider") = "SQL" Then
                        l_sApprovalSQL = "SELECT ApprovalStatus FROM ExpenseLog WHERE ELID = '{" & l_sELID & "}';"
                    Else
                        l_sApprovalSQL = "SELECT ApprovalStatus FROM ExpenseLog WHERE ELID = {guid {" & l_sELID & "}};"
                    End If
                    Dim l_sApprovalStatusReturn As String
                    l_sApprovalStatusReturn = gf_ExecuteQueryScalar(l_sApprovalSQL, Session("cnGlobal"))
                    If l_sApprovalStatusReturn <> "" Then

                        l_iApprovalStatus = CInt(l_sApprovalStatusReturn)
                    End If

                End If
            End If

        Else

            'set the approval status for new records if not set to auto approve
            If l_iPosted = 0 Then
                ' New entries that are not already auto-posted take their state from the checkbox:
                ' checked gives posted -1 with status 2, and unchecked gives 0 with 0.
                If chkApproved.Checked Then
                    l_iPosted = -1
                    l_iApprovalStatus = 2
                Else
                    l_iPosted = 0
                    l_iApprovalStatus = 0
                End If
            Else
                l_iPosted = -1
                l_iApprovalStatus = 2
            End If

            'check the system setting system does not allow
            ' logging rec time 
            If Session("giELAllowPost") = False Then

                ' When the system does not allow posting, the entry is forced back to unposted.
                l_iPosted = 0
                l_iApprovalStatus = 0

            End If

            'if the logged in user is the user that is viewing do not allow approval if 
            ' flag set not to 0 
            If Session("gs_UserID").ToUpper() = l_sEmployeeID.ToUpper() And Session("gi_ELAllowApproveMyExpenseEntries") = False Then
                ' A user saving their own entry without self-approval rights also gets an unposted
                ' entry.
                l_iPosted = 0
                l_iApprovalStatus = 0
            End If


            ' This runs last, so project or employee auto-approval overrides both restrictions
            ' above. Example: a user's own entry with self-approval off on an auto-approve project
            ' ends as posted -1, status 2.
            If l_bAutoApprove Or l_bAutoApproveEmp Then
                l_iPosted = -1
                l_iApprovalStatus = 2
            End If
        End If

        'reimbursable
        'checks global settings then the individual record for reimbursable flag 
        'since it can be modified at the record level. However, if this is disabled, then 
        ' just sets it to false

        If Not chkReimb.Enabled Then
            'get the record flag and set it to the corresponding entry 
            'note: ensure disabled before checking the record value as it may not
            'always be false, ie an error

            l_sTmpFieldVal = "SELECT Reimbursable FROM Expense WHERE ExpID = '" & fp_SqlText(l_sExpenseID) & "';"
            ' While the Reimbursable checkbox is disabled, the Expense record's Reimbursable text
            ' is assigned to a Short, so "-1" becomes -1. An empty result gives 0.
            l_sTmpFieldVal = gf_ExecuteQueryScalar(l_sTmpFieldVal, Session("cnGlobal"))

            If l_sTmpFieldVal <> "" Then
                l_iReimb = l_sTmpFieldVal
            Else
                l_iReimb = 0
            End If

        Else
            If chkReimb.Checked = True Then
                ' When the box is enabled, the checkbox decides: checked gives -1, unchecked gives
                ' 0.
                l_iReimb = -1
            Else
                l_iReimb = 0
            End If

        End If

        If ChkPaid.Checked = True Then
            ' Marking an entry paid also makes it reimbursable, whatever was resolved above.
            l_iPaid = -1
            l_iReimb = -1
        End If

        If l_iPosted = -1 Then
            ' ApprovedBy is recorded, upper-cased, only for posted entries. Otherwise the update
            ' leaves that column unchanged and the insert omits it.
            l_sApprovedBy = UCase(Session("gs_UserID"))
        End If

        '*********************************************************************
        ' CHECK TAX EMPTY 

        l_curELTax1 = 0
        l_curELtax2 = 0
        l_curELtax3 = 0

        l_sTmpFieldVal = "SELECT NoTax FROM Project WHERE ProjectID='" & fp_SqlText(l_sProjectID) & "';"
        ' l_TempCostString holds Project.NoTax. When it is "-1", the branches below zero the
        ' taxes, and the fee-schedule loop skips its tax handling.
        l_TempCostString = gf_ExecuteQueryScalar(l_sTmpFieldVal, Session("cnGlobal"))

        'end project no tax check

        Try
            ' New entries on a project whose NoTax is "-1" skip to the Else branch, which takes
            ' all three taxes straight from their text boxes, with a blank box giving 0. The tax 2
            ' and tax 3 blocks below are then skipped as well.
            If l_TempCostString <> "-1" Or pIsExisting = True Then
                'tax 1 
                If Session("ShowTax1FieldforEE") = True Then


                    ' there is a tax 1 field

                    If txtELTax1.Text.Trim <> "" Then
                        ' The raw text is converted here. Most branches below replace this value.
                        l_curELTax1 = txtELTax1.Text
                    End If

                    l_sTaxRate = gf_ExecuteQueryScalar("SELECT Tax1_Rate FROM Expense WHERE ExpID = '" & fp_SqlText(l_sExpenseID) & "';", Session("cnGlobal"))

                    ' No input - default action for existing entries is not to apply the default tax rate.
                    If txtELTax1.Text.Trim = "" Then
                        ' A blank box is set to "0" so the numeric comparisons with the box text
                        ' further down do not fail.
                        txtELTax1.Text = 0
                    End If

                    ' A zero or blank entry takes the Expense.Tax1_Rate default for new entries
                    ' and 0 for existing ones. A nonzero entry is used only when that default is
                    ' non-empty and nonzero; otherwise the value from the text box conversion
                    ' above stays.
                    If txtELTax1.Text.Trim = "" Or gf_ConvertUSNumToGlobalDecimal(txtELTax1.Text) = 0 Then
                        If Not pIsExisting Then
                            l_curELTax1 = l_sTaxRate
                        Else
                            l_curELTax1 = 0
                        End If

                        'non zero rate entered 

                    ElseIf (l_sTaxRate <> String.Empty And l_sTaxRate <> "0") Then
                        l_curELTax1 = gf_ConvertUSNumToGlobalDecimal(txtELTax1.Text)
                    End If

                    ' changing expense log type or employee from dialog causes restore of default
                    If Not (Session("PreviousExpID") Is Nothing) Then
                        ' A missing or different PreviousExpID or PreviousEmpID counts as a
                        ' change, because VB compares a Nothing session value as an empty string.
                        ' A change resets tax 1 to the expense default, or to 0 on a project whose
                        ' NoTax is "-1".
                        If Session("PreviousExpID") <> l_sExpenseID Then
                            l_curELTax1 = IIf(l_TempCostString = "-1", 0, l_sTaxRate)
                        End If
                    End If

                    If Not (Session("PreviousEmpID") Is Nothing) Then
                        If Session("PreviousEmpID") <> l_sEmployeeID Then
                            l_curELTax1 = IIf(l_TempCostString = "-1", 0, l_sTaxRate)
                        End If
                    End If

                    ' no tax should always be zero
                    If l_TempCostString = "-1" Then
                        ' A project whose NoTax is "-1" always ends with zero tax 1, after every
                        ' override above.
                        l_curELTax1 = 0
                    End If
                    ' retrieve with global setting 0, set to default
                ElseIf Not pIsExisting Then
                    ' When the tax 1 field is not shown, new entries take a nonzero expense
                    ' default and existing entries keep their stored ELTax1.
                    l_sTaxRate = gf_ExecuteQueryScalar("SELECT Tax1_Rate FROM Expense WHERE ExpID = '" & fp_SqlText(l_sExpenseID) & "';", Session("cnGlobal"))
                    If l_sTaxRate <> String.Empty And l_sTaxRate <> "0" Then
                        l_curELTax1 = gf_ConvertUSNumToGlobalDecimal(l_sTaxRate)
                    End If
                Else
                    l_sTmpFieldVal = "SELECT ELTax1 FROM ExpenseLog WHERE "

                    If Session("gs_DataProvider") = "SQL" Then
                        l_sTmpFieldVal = l_sTmpFieldVal & " ELID = '{" & l_sELID & "}';"
                    Else
                        l_sTmpFieldVal = l_sTmpFieldVal & " ELID = {guid {" & l_sELID & "}};"
                    End If

                    l_sTaxRate = gf_ExecuteQueryScalar(l_sTmpFieldVal, Session("CnGlobal"))
                    If l_sTaxRate <> String.Empty And l_sTaxRate <> "0" Then
                        l_curELTax1 = gf_ConvertUSNumToGlobalDecimal(l_sTaxRate)
                    End If
                End If

                ' Keeps the last rate text read as the fallback for a null fee-schedule Tax1_Rate.
                ' An empty rate makes CDec throw, and the empty Catch then leaves tax 1 as already
                ' set.
                l_curPreviousELTax1_Rate = CDec(l_sTaxRate)

            Else
                ' Reached only for a new entry on a project whose NoTax is "-1". In that case the
                ' three boxes are used as typed.
                l_curELTax1 = IIf(txtELTax1.Text.Trim = "", 0, gf_ConvertUSNumToGlobalDecimal(txtELTax1.Text))
                l_curELtax2 = IIf(txtELTax2.Text.Trim = "", 0, gf_ConvertUSNumToGlobalDecimal(txtELTax2.Text))
                l_curELtax3 = IIf(txtELTax3.Text.Trim = "", 0, gf_ConvertUSNumToGlobalDecimal(txtELTax3.Text))
            End If
        Catch myex As Exception

        End Try

        'tax2
        Try
            ' Tax 2 follows the same rules as tax 1, except that the default rate is read after
            ' the blank box is set to "0".
            If l_TempCostString <> "-1" Or pIsExisting = True Then
                If Session("ShowTax2FieldforEE") = True Then
                    ' there is a tax 2 field

                    If txtELTax2.Text.Trim <> "" Then
                        l_curELtax2 = gf_ConvertUSNumToGlobalDecimal(txtELTax2.Text)
                    End If

                    ' No input - default action for existing entries is not to apply the default tax rate.
                    If txtELTax2.Text.Trim = "" Then
                        ' Set to "0" so the zero test below and the final ELTax2 column test
                        ' compare numerically.
                        txtELTax2.Text = 0
                    End If

                    l_sTaxRate = gf_ExecuteQueryScalar("SELECT Tax2_Rate FROM Expense WHERE ExpID = '" & fp_SqlText(l_sExpenseID) & "';", Session("cnGlobal"))
                    If txtELTax2.Text.Trim = "" Or gf_ConvertUSNumToGlobalDecimal(txtELTax2.Text) = 0 Then
                        If Not pIsExisting Then
                            l_curELtax2 = l_sTaxRate
                        Else
                            l_curELtax2 = 0
                        End If

                        'non zero rate entered 

                    ElseIf (l_sTaxRate <> String.Empty And l_sTaxRate <> "0") Then
                        l_curELtax2 = gf_ConvertUSNumToGlobalDecimal(txtELTax2.Text)
                    End If

                    If Not (Session("PreviousExpID") Is Nothing) Then
                        If Session("PreviousExpID") <> l_sExpenseID Then
                            ' An expense or employee change restores the tax 2 default, in the
                            ' same way as tax 1.
                            l_curELtax2 = IIf(l_TempCostString = "-1", 0, l_sTaxRate)
                        End If
                    End If

                    If Not (Session("PreviousEmpID") Is Nothing) Then
                        If Session("PreviousEmpID") <> l_sEmployeeID Then
                            l_curELtax2 = IIf(l_TempCostString = "-1", 0, l_sTaxRate)
                        End If
                    End If

                    If l_TempCostString = "-1" Then
                        l_curELtax2 = 0
                    End If
                ElseIf Not pIsExisting Then
                    l_sTaxRate = gf_ExecuteQueryScalar("SELECT Tax2_Rate FROM Expense WHERE ExpID = '" & fp_SqlText(l_sExpenseID) & "';", Session("cnGlobal"))
                    If l_sTaxRate <> String.Empty And l_sTaxRate <> "0" Then
                        l_curELtax2 = gf_ConvertUSNumToGlobalDecimal(l_sTaxRate)
                    End If
                Else
                    l_sTmpFieldVal = "SELECT ELTax2 FROM ExpenseLog WHERE "

                    If Session("gs_DataProvider") = "SQL" Then
                        l_sTmpFieldVal = l_sTmpFieldVal & " ELID = '{" & l_sELID & "}';"
                    Else
                        l_sTmpFieldVal = l_sTmpFieldVal & " ELID = {guid {" & l_sELID & "}};"
                    End If

                    l_sTaxRate = gf_ExecuteQueryScalar(l_sTmpFieldVal, Session("CnGlobal"))
                    If l_sTaxRate <> String.Empty And l_sTaxRate <> "0" Then
                        l_curELtax2 = gf_ConvertUSNumToGlobalDecimal(l_sTaxRate)
                    End If
                End If
                ' This fallback for a null fee-schedule Tax2_Rate is set only when the tax block
                ' ran.
                l_curPreviousELTax2_Rate = gf_ConvertUSNumToGlobalDecimal(l_sTaxRate)
            End If
        Catch myex As Exception

        End Try

        'tax3
        Try
            ' Tax 3 repeats the tax 1 rules, reading Expense.Tax3_Rate or the stored ELTax3.
            If l_TempCostString <> "-1" Or pIsExisting = True Then
                If Session("ShowTax3FieldforEE") = True Then

                    ' there is a tax 3 field

                    If txtELTax3.Text.Trim <> "" Then
                        l_curELtax3 = txtELTax3.Text
                    End If

                    ' No input - default action for existing entries is not to apply the default tax rate.
                    If txtELTax3.Text.Trim = "" Then
                        txtELTax3.Text = 0
                    End If

                    l_sTaxRate = gf_ExecuteQueryScalar("SELECT Tax3_Rate FROM Expense WHERE ExpID = '" & fp_SqlText(l_sExpenseID) & "';", Session("cnGlobal"))
                    ' Comparing the box text with 0 is numeric in VB, so "0.00" also counts as
                    ' zero.
                    If txtELTax3.Text.Trim = "" Or txtELTax3.Text = 0 Then
                        If Not pIsExisting Then
                            l_curELtax3 = l_sTaxRate
                        Else
                            l_curELtax3 = 0
                        End If
                        'non zero rate entered 

                    ElseIf (l_sTaxRate <> String.Empty And l_sTaxRate <> "0") Then
                        l_curELtax3 = txtELTax3.Text

                    End If

                    If Not (Session("PreviousExpID") Is Nothing) Then
                        If Session("PreviousExpID") <> l_sExpenseID Then
                            l_curELtax3 = IIf(l_TempCostString = "-1", 0, l_sTaxRate)
                        End If
                    End If

                    If Not (Session("PreviousEmpID") Is Nothing) Then
                        If Session("PreviousEmpID") <> l_sEmployeeID Then
                            l_curELtax3 = IIf(l_TempCostString = "-1", 0, l_sTaxRate)
                        End If
                    End If

                    If l_TempCostString = "-1" Then
                        l_curELtax3 = 0
                    End If
                ElseIf Not pIsExisting Then
                    l_sTaxRate = gf_ExecuteQueryScalar("SELECT Tax3_Rate FROM Expense WHERE ExpID = '" & fp_SqlText(l_sExpenseID) & "';", Session("cnGlobal"))
                    If l_sTaxRate <> String.Empty And l_sTaxRate <> "0" Then
                        l_curELtax3 = l_sTaxRate
                    End If
                Else
                    l_sTmpFieldVal = "SELECT ELTax3 FROM ExpenseLog WHERE "

                    If Session("gs_DataProvider") = "SQL" Then
                        l_sTmpFieldVal = l_sTmpFieldVal & " ELID = '{" & l_sELID & "}';"
                    Else
                        l_sTmpFieldVal = l_sTmpFieldVal & " ELID = {guid {" & l_sELID & "}};"
                    End If

                    l_sTaxRate = gf_ExecuteQueryScalar(l_sTmpFieldVal, Session("CnGlobal"))
                    If l_sTaxRate <> String.Empty And l_sTaxRate <> "0" Then
                        l_curELtax3 = l_sTaxRate
                    End If
                End If

                ' This fallback for a null fee-schedule Tax3_Rate comes from the last rate text
                ' read in this block.
                l_curPreviousELTax3_Rate = l_sTaxRate
            End If
        Catch myex As Exception

        End Try

        ' The tax flag is -1 when any of the three taxes is nonzero. For example, rates 0, 5 and 0
        ' give -1.
        If l_curELTax1 = 0 And l_curELtax2 = 0 And l_curELtax3 = 0 Then
            l_sTaxFlag = "0"
        Else
            l_sTaxFlag = "-1"
        End If


        'get the mark up price

        If hdnActualMU.Value.Trim() = "" Then
            ' When the hidden markup value is present it takes priority over the visible box.
            l_sELMarkUP = txtMU.Text.Trim()
        Else
            l_sELMarkUP = hdnActualMU.Value.Trim()
        End If

        ' The converted Decimal is stored back into the string variable as text.
        l_sELMarkUP = gf_ConvertUSNumToGlobalDecimal(l_sELMarkUP.Trim())

        Try
            ' An empty markup string makes this conversion throw. The empty Catch leaves the
            ' markup at 0.
            l_curELMarkup = l_sELMarkUP
            l_dPreviousMarkUp = l_curELMarkup
        Catch
        End Try

        Try
            ' An empty markup is set to "0" in the variable, the box and the hidden field alike.
            If (l_sELMarkUP = "") Then
                l_sELMarkUP = "0"
                txtMU.Text = "0"
                hdnActualMU.Value = "0"
            End If
            ' When the posted markup differs from Session("PreviousMarkUP"), the value typed in
            ' txtMU wins. If txtMU is blank while the hidden field had a value, the
            ' Expense.ExpMarkup default is used. Otherwise the resolved string is used.
            If (Not Session("PreviousMarkUP") Is Nothing) _
                AndAlso (Session("PreviousMarkUP") <> l_sELMarkUP) Then

                l_curELMarkup = gf_ConvertUSNumToGlobalDecimal(txtMU.Text.Trim())
                l_dPreviousMarkUp = l_curELMarkup

            ElseIf txtMU.Text.Trim = "" Then

                l_sSql = "SELECT ExpMarkup FROM Expense WHERE ExpID = '" & fp_SqlText(l_sExpenseID) & "';"
                l_sField = gf_ExecuteQueryScalar(l_sSql, Session("cnGlobal"))

                If l_sField = "" Then
                    l_sField = "0"
                End If

                l_sELMarkUP = l_sField
                l_curELMarkup = CDec(l_sELMarkUP)
                l_dPreviousMarkUp = l_curELMarkup

            Else

                l_curELMarkup = l_sELMarkUP
                l_dPreviousMarkUp = l_curELMarkup

            End If
        Catch ex As OverflowException
            ' An overflow is recorded as an error, and the save continues.
            l_bHasError = True
            l_sEmAlertMsg = l_sEmAlertMsg + "Value is too large for Mark Up field." & vbCrLf
        End Try

        'get the work site for the project
        l_wsWorkDesc = String.Empty
        ' Project.FSExpID names the fee schedule that sets rates for this project. When it is
        ' empty, the cost comes from the Expense table instead.
        l_wsWorkDesc = gf_ExecuteQueryScalar("SELECT FSExpID FROM Project WHERE ProjectID='" & fp_SqlText(l_sProjectID) & "';", Session("cnGlobal"))
        l_sContractMsg = String.Empty
        Dim l_sForeignCostRate As String = ""
        ' When the hidden foreign cost is present it takes priority over the cost box.
        If hdnActualForeignCost.Value.Trim() = "" Then
            l_sForeignCostRate = txtCost.Text.Trim()
        Else
            l_sForeignCostRate = hdnActualForeignCost.Value.Trim()
        End If
        If l_wsWorkDesc <> "" Then

            Dim l_sSQLRate As String
            ' The joins let a fee-schedule row match either the expense directly or through its
            ' expense group, and either the employee directly or through an employee group.
            ' Ascending PriorityNumber puts the preferred row first, and the loop reads only that
            ' row.
            l_sSQLRate = "SELECT fsd.FSExpID, fsd.ExpID, fsd.ExpCost, fsd.Amount, fsd.FSExpMarkup, fsd.Reimbursable, "
            l_sSQLRate = l_sSQLRate + "fsd.EmployeeID, fsd.Tax1_Rate, fsd.Tax2_Rate, fsd.Tax3_Rate, fsd.EGID, fsd.XGID,fsd.Classification,"
            l_sSQLRate = l_sSQLRate + "ExpenseGroupDetail.ExpID , EmployeeGroupDetail.EmployeeID "
            l_sSQLRate = l_sSQLRate + " FROM Employee RIGHT JOIN (((FeeScheduleDetailExp AS fsd LEFT JOIN ExpenseGroupDetail "
            l_sSQLRate = l_sSQLRate + "ON fsd.XGID = ExpenseGroupDetail.XGID) LEFT JOIN EmployeeGroupDetail ON "
            l_sSQLRate = l_sSQLRate + "fsd.EGID = EmployeeGroupDetail.EGID) LEFT JOIN Employee AS Employee_1 ON "
            l_sSQLRate = l_sSQLRate + "fsd.EmployeeID = Employee_1.EmployeeID) ON "
            l_sSQLRate = l_sSQLRate + "Employee.EmployeeID = EmployeeGroupDetail.EmployeeID "
            l_sSQLRate = l_sSQLRate + " WHERE ((FSExpID = '" & fp_SqlText(l_wsWorkDesc) & "') "
            l_sSQLRate = l_sSQLRate + " AND ((fsd.ExpID = '" & fp_SqlText(Trim(l_sExpenseID)) & "' OR "
            l_sSQLRate = l_sSQLRate + "ExpenseGroupDetail.ExpID = '" & fp_SqlText(Trim(l_sExpenseID)) & "') AND "
            l_sSQLRate = l_sSQLRate + "(fsd.EmployeeID = '" & fp_SqlText(Trim(l_sEmployeeID)) & "' OR "
            l_sSQLRate = l_sSQLRate + "EmployeeGroupDetail.EmployeeID = '" & fp_SqlText(Trim(l_sEmployeeID)) & "'))) ORDER BY PriorityNumber ASC;"


            ' The reader uses the shared session connection and is closed in both the rows and
            ' no-rows branches.
            cmd = New System.Data.OleDb.OleDbCommand(l_sSQLRate, Session("CnGlobal"))
            rsLoad = cmd.ExecuteReader


            If rsLoad.HasRows Then


                While rsLoad.Read
                    If pIsExisting Then
                        ' For an existing entry, a blank or "0" cost box zeroes the cost.
                        ' Otherwise the typed foreign cost is used, or the fee-schedule ExpCost
                        ' when the foreign cost is blank or zero.
                        If txtCost.Text.Trim() = "" Or txtCost.Text = "0" Then
                            l_curELCost = 0
                            txtCost.Text = "0"
                        Else
                            If Not (IsDBNull(rsLoad("ExpCost"))) Then
                                If (l_sForeignCostRate.Trim() = "" Or l_sForeignCostRate.Trim() = "0") Then

                                    If (rsLoad("ExpCost") & "" <> "" AndAlso CDec(rsLoad("ExpCost")) <> 0) Then
                                        l_sForeignCostRate = rsLoad("ExpCost") & ""
                                    End If
                                End If
                            End If

                            If l_sForeignCostRate.Trim() <> "" And l_sForeignCostRate.Trim() <> "0" Then
                                l_curELCost = CDec(l_sForeignCostRate.Trim)
                            End If
                        End If
                    Else
                        ' A new entry takes the fee-schedule ExpCost. If that is null, it takes
                        ' the Expense-table rate, which is also kept as the change fallback.
                        If Not (IsDBNull(rsLoad("ExpCost"))) Then

                            If CStr(rsLoad("ExpCost") & "") <> "" Then
                                l_curELCost = CStr(rsLoad("ExpCost") & "")
                            End If
                        Else
                            ' 05/26/05 Rate for foreign cost is returned here

                            l_curELCost = ff_GetRatesFromExpenseTable(l_sExpenseID)
                            l_curExpenseRate = l_curELCost
                        End If

                    End If

                    ' changing expense log type or employee from dialog causes restore of default
                    If Session("PreviousExpID") <> l_sExpenseID Then

                        ' A changed expense type resets the cost to the fee-schedule cost, or to
                        ' the Expense-table rate when the row's cost is null.
                        l_curELCost = IIf(IsDBNull(rsLoad("ExpCost")), l_curExpenseRate, rsLoad("ExpCost"))

                    End If


                    ' changing employee causes restore of default, no need to check for cost rate, 
                    ' exp type change triggers change to all rates

                    If Session("PreviousEmpID") <> l_sEmployeeID Then

                        ' A changed employee resets the cost the same way. A missing session value
                        ' counts as a change.
                        l_curELCost = IIf(IsDBNull(rsLoad("ExpCost")), l_curExpenseRate, rsLoad("ExpCost"))

                    End If

                    ' use previous rate if can't find any rate

                    If l_curELCost = 0 Then
                        ' A cost still at zero falls back to the cost box text.
                        l_curELCost = txtCost.Text
                    End If

                    If txtCost.Text.Trim = "" Then
                        ' A blank box becomes 0 so the CDbl test below does not throw.
                        txtCost.Text = 0

                    End If

                    ' For new entries, a positive typed cost overrides every rate found above.
                    If Not pIsExisting And CDbl(txtCost.Text) > 0 Then
                        l_curELCost = txtCost.Text.Trim
                    End If

                    If pIsExisting Then
                        ' For existing entries, a blank or zero markup box zeroes the markup.
                        ' Otherwise the box value is kept when the resolved markup string is
                        ' nonzero. New entries take FSExpMarkup.
                        If txtMU.Text.Trim = "" Or txtMU.Text = "0" Then
                            l_curELMarkup = 0
                            txtMU.Text = "0"
                        Else
                            If l_sELMarkUP <> String.Empty And l_sELMarkUP <> "0" Then
                                l_curELMarkup = gf_ConvertUSNumToGlobalDecimal(txtMU.Text.Trim())
                            End If
                        End If
                    Else

                        If Not IsDBNull(rsLoad("FSExpMarkup")) Then
                            If CStr(rsLoad("FSExpMarkup") & "") <> "" Then
                                l_curELMarkup = CStr(rsLoad("FSExpMarkup") & "")
                            End If

                        End If
                    End If

                    If Session("PreviousExpID") <> l_sExpenseID Then
                        ' A changed expense type or employee resets the markup to FSExpMarkup, or
                        ' to the markup settled before the loop when FSExpMarkup is null.
                        l_curELMarkup = IIf(IsDBNull(rsLoad("FSExpMarkup")), l_dPreviousMarkUp, rsLoad("FSExpMarkup"))
                    End If

                    If Session("PreviousEmpID") <> l_sEmployeeID Then
                        l_curELMarkup = IIf(IsDBNull(rsLoad("FSExpMarkup")), l_dPreviousMarkUp, rsLoad("FSExpMarkup"))
                    End If

                    If txtMU.Text.Trim = "" Then
                        txtMU.Text = 0
                    End If

                    'note PLEASE DONT REMOVE THE ABOVE REVISIONS
                    If Session("PreviousMarkUP") Is Nothing Then
                        ' With no previous markup in the session, a new entry keeps its typed
                        ' markup when it differs from the Expense.ExpMarkup default. For example,
                        ' a default of 10 and a typed 15 save as 15.
                        If Not pIsExisting Then
                            ' does not use default markup, retain entered markup
                            l_sField = gf_ExecuteQueryScalar("SELECT ExpMarkup FROM Expense WHERE ExpID = '" & fp_SqlText(l_sExpenseID) & "';", Session("cnGlobal"))
                            If l_sField = "" Then
                                l_sField = "0"
                            End If

                            If CDbl(l_sField) <> CDec(gf_ConvertUSNumToGlobalDecimal(txtMU.Text.Trim())) Then
                                l_curELMarkup = gf_ConvertUSNumToGlobalDecimal(txtMU.Text.Trim())
                            End If
                        End If
                    End If

                    ' Fee-schedule taxes are applied only on projects where NoTax is not "-1".
                    If l_TempCostString <> "-1" Then

                        If pIsExisting Then
                            ' For existing entries, a blank or zero box gives 0. Otherwise the box
                            ' is used when l_sTaxRate, the last rate text read by the tax blocks
                            ' above, is nonzero.
                            If txtELTax1.Text.Trim = "" Or txtELTax1.Text = "0" Then
                                l_curELTax1 = 0
                            Else
                                If l_sTaxRate <> String.Empty And l_sTaxRate <> "0" Then
                                    l_curELTax1 = txtELTax1.Text
                                End If
                            End If

                        Else

                            If Not IsDBNull(rsLoad("Tax1_Rate")) Then
                                If CStr(rsLoad("Tax1_Rate") & "") <> "" Then
                                    l_curELTax1 = CStr(rsLoad("Tax1_Rate") & "")
                                End If
                            End If

                        End If
                        If Session("PreviousExpID") <> l_sExpenseID Then
                            ' A change restores the row's Tax1_Rate. When that is null, the rate
                            ' saved before the loop is used.
                            l_curELTax1 = IIf(IsDBNull(rsLoad("Tax1_Rate")), l_curPreviousELTax1_Rate, rsLoad("Tax1_Rate"))
                        End If

                        If Session("PreviousEmpID") <> l_sEmployeeID Then
                            l_curELTax1 = IIf(IsDBNull(rsLoad("Tax1_Rate")), l_curPreviousELTax1_Rate, rsLoad("Tax1_Rate"))
                        End If

                        If txtELTax1.Text.Trim = "" Then
                            txtELTax1.Text = 0
                        End If

                        ' For new entries, a positive typed tax 1 overrides the fee-schedule rate.
                        If Not pIsExisting And CDbl(txtELTax1.Text) > 0 Then
                            l_curELTax1 = txtELTax1.Text.Trim()
                        End If


                        ' Tax 2 repeats the tax 1 steps against the row's Tax2_Rate.
                        If pIsExisting Then
                            If txtELTax2.Text.Trim = "" Or txtELTax2.Text = "0" Then
                                l_curELtax2 = 0
                            Else
                                If l_sTaxRate <> String.Empty And l_sTaxRate <> "0" Then
                                    l_curELtax2 = txtELTax2.Text
                                End If
                            End If
                        Else

                            If Not IsDBNull(rsLoad("Tax2_Rate")) Then
                                If CStr(rsLoad("Tax2_Rate") & "") <> "" Then
                                    l_curELtax2 = CStr(rsLoad("Tax2_Rate") & "")
                                End If
                            End If
                        End If

                        If Session("PreviousExpID") <> l_sExpenseID Then
                            l_curELtax2 = IIf(IsDBNull(rsLoad("Tax2_Rate")), l_curPreviousELTax2_Rate, rsLoad("Tax2_Rate"))
                        End If

                        If Session("PreviousEmpID") <> l_sEmployeeID Then
                            l_curELtax2 = IIf(IsDBNull(rsLoad("Tax2_Rate")), l_curPreviousELTax2_Rate, rsLoad("Tax2_Rate"))
                        End If

                        If txtELTax2.Text.Trim = "" Then
                            txtELTax2.Text = 0
                        End If

                        If Not pIsExisting And CDbl(txtELTax2.Text) > 0 Then
                            l_curELtax2 = txtELTax2.Text.Trim()
                        End If


                        ' Tax 3 repeats the same steps against the row's Tax3_Rate.
                        If pIsExisting Then
                            If txtELTax3.Text.Trim = "" Or txtELTax3.Text = "0" Then
                                l_curELtax3 = 0
                            Else
                                If l_sTaxRate <> String.Empty And l_sTaxRate <> "0" Then
                                    l_curELtax3 = txtELTax3.Text
                                End If
                            End If
                        Else

                            If Not IsDBNull(rsLoad("Tax3_Rate")) Then
                                If CStr(rsLoad("Tax3_Rate") & "") <> "" Then
                                    l_curELtax3 = CStr(rsLoad("Tax3_Rate") & "")
                                End If
                            End If

                        End If

                        If Session("PreviousExpID") <> l_sExpenseID Then
                            l_curELtax3 = IIf(IsDBNull(rsLoad("Tax3_Rate")), l_curPreviousELTax3_Rate, rsLoad("Tax3_Rate"))
                        End If

                        If Session("PreviousEmpID") <> l_sEmployeeID Then
                            l_curELtax3 = IIf(IsDBNull(rsLoad("Tax3_Rate")), l_curPreviousELTax3_Rate, rsLoad("Tax3_Rate"))
                        End If

                        If txtELTax3.Text.Trim = "" Then
                            txtELTax3.Text = 0

                        End If

                        If Not pIsExisting And CDbl(txtELTax3.Text) > 0 Then
                            l_curELtax3 = txtELTax3.Text.Trim()
                        End If
                    End If

                    If Not IsDBNull(rsLoad("Reimbursable")) Then
                        If CStr(rsLoad("Reimbursable") & "") <> "" Then
                            ' The fee-schedule Reimbursable value applies to new entries, and
                            ' existing entries follow the checkbox instead. A reimbursable result
                            ' ticks Paid on the form; otherwise Paid is cleared in both the box
                            ' and l_iPaid. l_iPaid is not set to -1 here.
                            l_iReimb = CStr(rsLoad("Reimbursable") & "")
                            If pIsExisting Then
                                If chkReimb.Checked Then
                                    l_iReimb = -1
                                Else
                                    l_iReimb = 0
                                End If
                            End If
                            If l_iReimb = -1 Then
                                ChkPaid.Checked = True
                            Else
                                l_iPaid = 0
                                ChkPaid.Checked = False
                            End If
                        End If
                    End If

                    ' Inside a matched fee schedule, billability follows the checkbox, which
                    ' earlier code may have synced from the Expense table.
                    If chkBillable.Checked Then
                        l_iBillable = -1
                    Else
                        l_iBillable = 0
                    End If

                    ' Only the highest-priority row is used.
                    Exit While
                End While

                If Not rsLoad Is Nothing Then
                    rsLoad.Close()
                End If
            Else ' COMMENT NOT HAS ROWS
                ' With no matching fee-schedule row, a blank or zero foreign cost becomes 0 for
                ' existing entries or the Expense-table rate for new ones. Any other value is used
                ' as typed.
                rsLoad.Close()
                'not work site ammount has been setup
                'set the timeammt to 0
                If l_sForeignCostRate = "" Or l_sForeignCostRate = "0" Then
                    l_sForeignCostRate = "0"
                    If pIsExisting Then
                        l_curELCost = 0
                        l_sForeignCostRate = "0"

                    Else
                        l_curELCost = ff_GetRatesFromExpenseTable(l_sExpenseID)
                    End If
                Else
                    l_curELCost = CDec(l_sForeignCostRate)
                End If

                If pIsExisting Then
                    ' For existing entries, a cost that differs from Session("PreviousELCost") is
                    ' re-read from the typed foreign cost. If the cost is unchanged but the
                    ' expense type or employee changed, the table rate is reloaded and shown.
                    If Session("PreviousELCost") <> l_curELCost Then
                        Try
                            l_curELCost = CDec(l_sForeignCostRate)
                        Catch ex As OverflowException

                            l_bHasError = True
                            l_sEmAlertMsg = l_sEmAlertMsg + "Value is too large for Cost Rate field." & vbCrLf
                        End Try
                    Else
                        If Session("PreviousExpID") <> l_sExpenseID OrElse Session("PreviousEmpID") <> l_sEmployeeID Then
                            l_curELCost = ff_GetRatesFromExpenseTable(l_sExpenseID)
                            txtCost.Text = l_curELCost
                        End If
                    End If

                End If
            End If  ' end has rows resultset
        Else   ' not work site desc

            ' Session("OldExp") is set from l_sExpenseID, which holds txtExpense.Text, so the
            ' comparison below matches and the typed foreign cost is used.
            Session("OldExp") = l_sExpenseID.ToString
            If l_sForeignCostRate = "" Then
                l_sForeignCostRate = "0"
            End If
            ' A zero or blank foreign cost takes Expense.ExpCost, and the cost box shows it.
            If CDec(gf_ConvertUSNumToGlobalDecimal(l_sForeignCostRate)) = 0 Or l_sForeignCostRate = "" Then
                l_sSql = "SELECT ExpCost FROM Expense WHERE ExpID = '" & fp_SqlText(l_sExpenseID) & "';"
                l_sField = gf_ExecuteQueryScalar(l_sSql, Session("cnGlobal"))
                If (l_sField = "") Then l_sField = "0"
                l_curELCost = gf_ConvertUSNumToGlobalDecimal(l_sField)
                txtCost.Text = l_curELCost
            Else
                Try
                    If Session("OldExp") = txtExpense.Text Then
                        l_curELCost = gf_ConvertUSNumToGlobalDecimal(l_sForeignCostRate)
                    Else
                        l_sSql = "SELECT ExpCost FROM Expense WHERE ExpID = '" & fp_SqlText(l_sExpenseID) & "';"
                        l_sField = gf_ExecuteQueryScalar(l_sSql, Session("cnGlobal"))
                        If (l_sField = "") Then l_sField = "0"
                        l_curELCost = gf_ConvertUSNumToGlobalDecimal(l_sField)
                        txtCost.Text = l_curELCost
                    End If

                Catch ex As OverflowException
                    l_bHasError = True
                    l_sEmAlertMsg = l_sEmAlertMsg + "Value is too large for Cost Rate field." & vbCrLf
                End Try

            End If
        End If


        If txtELPurchaseTaxRate.Text = "" Then
            ' A blank purchase tax rate becomes 0, so the amount formula divides by 1.
            txtELPurchaseTaxRate.Text = 0
        End If

        txtELPurchaseTaxRate.Text = gf_ConvertUSNumToGlobalDecimal(txtELPurchaseTaxRate.Text.Trim())

        If l_iBillable = -1 Then
            'load the project type
            l_sSql = "SELECT ProjectConType FROM PROJECT WHERE ProjectID = '" & fp_SqlText(l_sProjectID) & "';"
            l_sTmpFieldVal = gf_ExecuteQueryScalar(l_sSql, Session("cnGlobal"))


            ' Billable entries on projects whose contract type is marketing or overhead, in any
            ' letter case, become non-billable.
            Select Case l_sTmpFieldVal.ToLower

                Case "marketing", "overhead"
                    l_iBillable = 0
                    chkBillable.Checked = False
            End Select
        End If

        '******************** SAVE Employee Log *************************

        'check to see if memo needs to be created:

        l_sELMemo = ""

        ' l_bNoMemo True keeps ELMemo out of an insert and sets it to NULL on an update.
        l_bNoMemo = True ' don't add memo
        l_sExpenseDesc = ""
        l_sApprovalStatus = ""
        l_sOther1 = ""
        CRTFmemo = ""

        l_sELMemo = txtELMemo.Text.Trim
        If Not pIsExisting Then
            'New record
            If l_sELMemo <> "" Then
                ' A new entry uses the typed memo. Without one, it uses the Expense memo converted
                ' from its RTF text by mdlGProc.CRTF2Text and shows that text in the memo box.
                l_bNoMemo = False ' must create memo entry  -- FORMERLY WHEN CREATED MEMO BY SCRIPT THIS WAS TRUE
                l_sExpenseDesc = gf_CleanString(l_sELMemo)
            Else
                l_bNoMemo = True ' don't create memo entry -- FORMERLY WHEN LET MEMO BE CREATED BY SCRIPT THIS WAS FALSE
                l_sExpenseDesc = ""
                l_sOther1 = "SELECT Exp_Memo FROM Expense WHERE ExpID = '" & fp_SqlText(l_sExpenseID) & "';"
                CRTFmemo = gf_ExecuteQueryScalar(l_sOther1, Session("cnGlobal"))
                If CRTFmemo <> "" Then
                    l_sExpenseDesc = gf_CleanString(mdlGProc.CRTF2Text(CRTFmemo))

                    If l_sExpenseDesc <> "" Then
                        l_bNoMemo = False ' there must be stuff in memo then check if any thing is written if not
                        ' then update memo
                        txtELMemo.Text = l_sExpenseDesc
                    End If
                End If
            End If

        Else
            'Existing Record
            Dim hidFieldValue = Request.Form("Hidden1") & ""

            ' make employee log memo case sensitive -- 16-Dec-2010

            hidFieldValue = "True"

            ' hidFieldValue is set to "True" just above, so this branch is the one that runs.
            If (hidFieldValue = "True") Then 'If memo false means dont update the memo.
                l_sOther1 = "SELECT Exp_Memo FROM Expense WHERE ExpID = '" & fp_SqlText(l_sExpenseID) & "';"
                CRTFmemo = gf_ExecuteQueryScalar(l_sOther1, Session("cnGlobal"))
                ' An existing entry with a blank memo takes the Expense default memo. Otherwise
                ' the typed memo is used, and a blank one is still written as NULL because the
                ' update requires non-empty text.
                If CRTFmemo <> "" And l_sELMemo = "" Then
                    l_bNoMemo = True ' use the existing memo in the Expense table
                    l_sExpenseDesc = ""
                    l_sExpenseDesc = gf_CleanString(mdlGProc.CRTF2Text(CRTFmemo))
                    If l_sExpenseDesc <> "" Then
                        l_bNoMemo = False
                        txtELMemo.Text = l_sExpenseDesc
                    End If
                Else
                    l_bNoMemo = False
                    l_sExpenseDesc = gf_CleanString(l_sELMemo)
                End If
            Else ' this means they checked the checkbox for Overwrite of the ELMemo field
                ' we dont want to overrite it with blank because they could be creating an new entry
                ' and in that case we want to keep the existing one. 
                If l_sELMemo <> "" Then
                    l_bNoMemo = False
                    l_sExpenseDesc = gf_CleanString(l_sELMemo)
                Else
                    l_bNoMemo = True
                    l_sExpenseDesc = ""
                End If
            End If
        End If
        ' l_sELBilled is still empty here, so a nonzero ELMemoRequired together with an empty memo
        ' blocks the save.
        l_iMemoRequired = CShort(gf_ExecuteQueryScalar("SELECT ELMemoRequired FROM Project WHERE ProjectID = '" & fp_SqlText(l_sProjectID) & "';", Session("cnGlobal")))

        If l_iMemoRequired <> 0 And l_sExpenseDesc = "" And l_sELBilled <> "P" Then
            Alert.Show("Expense Log " & "Memo is required.", "alert")
            Return False
        End If

        'get the error message for field with highest priority
        If l_bHasError Then
            ' txtMsg is shown only when an earlier step flagged an error, such as a lost ELID or a
            ' markup or cost overflow.
            txtMsg.Style.Add("display", "block")
        Else
            txtMsg.Style.Add("display", "none")
        End If

        'Validating custom fields      '04/28/2008

        Dim objTextBoxControl(2) As TextBox
        ' The three custom boxes are validated against the field types stored in the session. A
        ' failure focuses the first box and returns False.
        Dim arrtitles() As String
        Dim ms_Msg As String

        objTextBoxControl(0) = TxtCstm1
        objTextBoxControl(1) = TxtCstm2
        objTextBoxControl(2) = TxtCstm3


        ReDim arrtitles(2)
        arrtitles(0) = Session("Other1TypeExpens").ToString
        arrtitles(1) = Session("Other2TypeExpens").ToString
        arrtitles(2) = Session("Other3TypeExpens").ToString

        If Not fp_ValidateExpense_CustomFields(objTextBoxControl, arrtitles) Then
            TxtCstm1.Focus()
            Return False
        End If
        'End changes 04/28/2008

        l_sOther1 = gf_CleanString(TxtCstm1.Text)
        l_sOther2 = gf_CleanString(TxtCstm2.Text)
        l_sOther3 = gf_CleanString(TxtCstm3.Text)
        l_sClassification = gf_CleanString(txtClassification.Text)

        'Check ProjectGroup Account. If YES, get Project Income,Expense Account 
        If String.IsNullOrWhiteSpace(txtIncomeAccount.Text) Then
            l_sIncomeAccountID = ""
        Else
            ' Account text has the form "ID . Name", so "4000 . Sales" saves as "4000".
            l_sIncomeAccountID = Split(txtIncomeAccount.Text, " . ")(0)
        End If

        If String.IsNullOrWhiteSpace(txtExpenseAccount.Text) Then
            l_sExpenseAccountID = ""
        Else
            l_sExpenseAccountID = Split(txtExpenseAccount.Text, " . ")(0)
        End If

        Dim bjRet As Boolean
        Dim l_objParams(7) As Object
        Dim AmtSpent As Double = 0

        If txtCost.Text.Trim() = "" Then
            ' A blank cost box zeroes the cost before it is passed to the contract check below.
            l_curELCost = 0
        End If

        'build 6.11 adding Xtra field
        If pIsExisting Then
            ' changing from X to non X
            If Session("ExpPartofContract") = False AndAlso l_iBillable = 0 Then
                ' For existing entries, an entry that is neither under contract nor billable is
                ' never Xtra. Otherwise the Xtra checkbox decides.
                l_iXtra = 0
            Else
                If chkELXtra.Checked = True Then
                    l_iXtra = -1
                Else
                    l_iXtra = 0
                End If
            End If
        Else
            ' new record

            ' there is no contract
            If Session("ExpPartofContract") = False Then
                ' For new entries without a contract, the billable checkbox sets both billable and
                ' Xtra. With a contract, only the Xtra checkbox decides Xtra.
                If chkBillable.Checked Then
                    l_iBillable = -1
                    l_iXtra = -1
                Else
                    l_iXtra = 0
                    l_iBillable = 0
                End If
            Else
                ' there is a contract exists
                If chkELXtra.Checked = True Then
                    l_iXtra = -1
                Else
                    l_iXtra = 0
                End If
            End If
        End If

        ' The contract helper receives the values in this fixed order: cost, units, markup, the
        ' three taxes, Xtra and billable.
        l_objParams(0) = l_curELCost
        l_objParams(1) = l_curELUnits
        l_objParams(2) = l_curELMarkup
        l_objParams(3) = l_curELTax1
        l_objParams(4) = l_curELtax2
        l_objParams(5) = l_curELtax3
        l_objParams(6) = l_iXtra
        l_objParams(7) = l_iBillable

        AmtSpent = ff_ContractAmountSpentByCurrentEntry(Session("ExpPartofContract"), l_objParams, False)

        'build 6.11
        If gf_CheckLockContractAmount(Session, l_sProjectID, CType(Session("CnGlobal"), OleDbConnection), AmtSpent, CDbl(Session("ELOriginalTotalAmount")), l_iBillable, l_sContractMsg, l_wsWorkDesc) Then
            ' When the contract check applies and the stop-at-limit and over-amount flags are both
            ' set, the user sees l_sContractMsg. The flags are reset before returning False, so
            ' they do not carry into the next save.
            If Session("ELStopAtLimit") = True And Session("IsContractAmtOver") = True Then

                Page.ClientScript.RegisterClientScriptBlock(GetType(EL1), "Alert Message", "<script language=Javascript> alert('" & l_sContractMsg _
                        & "'); </script>")

                Session("ELStopAtLimit") = False
                Session("IsContractAmtOver") = False
                Return False

                'Added for Contract Amount Spent lock function -- wi1863 
            ElseIf Session("PreventEL") = True Then

                ' displays a message and prevent saving of the EL record
                Page.ClientScript.RegisterClientScriptBlock(GetType(EL1), "Alert Message", "<script language=Javascript> alert('" & l_sContractMsg _
                        & "'); </script>")

                ' The prevent flag is cleared after its alert, so a later save evaluates it
                ' afresh.
                Session("PreventEL") = False

                Return False

            End If

        End If

        l_curForeignRate = 1
        l_curELTotal_UNUSED = 0
        Dim l_dCurrencyMultiplierTemp As Decimal = 0
        Dim l_curELCostForeignTemp As Decimal = 0


        ' When the hidden foreign cost is present it takes priority, but it is used only when the
        ' foreign cost box itself is not blank.
        If hdnActualForeignCost.Value.Trim() = "" Then
            l_sELCost = txtForeignCost.Text.Trim()

        Else
            l_sELCost = hdnActualForeignCost.Value.Trim()
        End If

        If txtForeignCost.Text.Trim() <> "" Then
            l_curELCostForeign = gf_ConvertUSNumToGlobalDecimal(l_sELCost)
        Else
            l_curELCostForeign = 0
        End If
        'end Foreign Add

        If txtCurrencyMultiplier.Text.Trim() <> "" Then
            l_dCurrencyMultiplier = CDec(gf_ConvertUSNumToGlobalDecimal(txtCurrencyMultiplier.Text.Trim()))

        Else
            l_dCurrencyMultiplier = 1
        End If

        ' A zero, negative or blank multiplier is treated as 1, so the division below never uses
        ' zero.
        If l_dCurrencyMultiplier <= 0 Then
            l_dCurrencyMultiplier = 1
        End If


        ' The base cost is the foreign cost divided by the multiplier. For example, 110 at a
        ' multiplier of 1.1 gives 100.
        l_curELCost = l_curELCostForeign / l_dCurrencyMultiplier


        ' Purchase tax is stripped from units times cost. For example, 2 units at 100 with a 10%
        ' purchase tax give 200 / 1.1 = 181.82.
        l_curELchgAmt = ((l_curELUnits * l_curELCost) / (1 + (CDbl(gf_ConvertUSNumToGlobalDecimal(txtELPurchaseTaxRate.Text.Trim())) / 100)))

        l_curELTotal_UNUSED = ((l_curELUnits * (l_curELCostForeign)) / (1 + (CDbl(gf_ConvertUSNumToGlobalDecimal(txtELPurchaseTaxRate.Text.Trim())) / 100)))

        l_curELTotal_UNUSED_Rate = (l_curELTotal_UNUSED) * (1 + l_curELMarkup / 100) * (1 + (l_curELTax1 + l_curELtax2 + l_curELtax3) / 100)

        ' Markup and the sum of the three taxes are then applied. For example, 181.82 with a 10%
        ' markup and 5% total tax gives 181.82 * 1.1 * 1.05 = 210.00.
        l_dTotalAmount = (l_curELchgAmt) * (1 + l_curELMarkup / 100) * (1 + (l_curELTax1 + l_curELtax2 + l_curELtax3) / 100)

        ' The total is rounded to the session's amount decimal places before it is shown and
        ' saved.
        l_dTotalAmount = FormatNumber(l_dTotalAmount, CInt(Session("DecimalPlacesForAmounts")))

        txtchgAmt.Text = l_dTotalAmount

        'SQL COMMAND

        Dim l_sSqlIns As String
        Dim l_sSqlVal As String
        Dim l_sELIDNew As System.Guid

        Dim l_sNextBllNumOrig As String

        l_sSqlIns = ""
        l_sSqlVal = ""
        ' A fresh GUID is made on every call but is used only for inserts.
        l_sELIDNew = System.Guid.NewGuid ' Set next reference number.
        l_sSql = ""
        l_sNextBllNumOrig = ""

        If pIsExisting = True Then
            l_sSqlIns = "UPDATE ExpenseLog SET "
            ' JET receives dates wrapped in # and other providers receive quoted strings.
            ' MakeUSDATE gives US order, and LastUpdated is stored in UTC.
            If (UCase(Session("gs_DataProvider")) = "JET") Then
                l_sSqlIns = l_sSqlIns & "ELDate = #" & MakeUSDATE(CDate(l_sELDate), False) & "#, "
                l_sSqlIns = l_sSqlIns & "LastUpdated = #" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "#, "
                If l_iPaid = -1 Then
                    ' The paid date puts the day first unless the culture's short pattern is
                    ' exactly "M/d/yyyy".
                    If System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern <> "M/d/yyyy" Then
                        l_TempString = CStr(ddDayPaid.SelectedValue) & "/" & CStr(ddMonthPaid.SelectedValue) & "/" & CStr(ddYearPaid.SelectedValue)
                    Else
                        l_TempString = CStr(ddMonthPaid.SelectedValue) & "/" & CStr(ddDayPaid.SelectedValue) & "/" & CStr(ddYearPaid.SelectedValue)
                    End If

                    If l_TempString <> "MM/DD/YYYY" Then
                        l_sSqlIns = l_sSqlIns & "DatePaid = #" & MakeUSDATE(CDate(l_TempString), False) & "#, "
                    End If
                End If
            Else
                l_sSqlIns = l_sSqlIns & "ELDate = '" & MakeUSDATE(CDate(l_sELDate), False) & "', "
                l_sSqlIns = l_sSqlIns & "LastUpdated = '" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "', "
                If l_iPaid = -1 Then

                    If System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern <> "M/d/yyyy" Then
                        l_TempString = CStr(ddDayPaid.SelectedValue) & "/" & CStr(ddMonthPaid.SelectedValue) & "/" & CStr(ddYearPaid.SelectedValue)

                    Else
                        l_TempString = CStr(ddMonthPaid.SelectedValue) & "/" & CStr(ddDayPaid.SelectedValue) & "/" & CStr(ddYearPaid.SelectedValue)

                    End If
                    If l_TempString <> "MM/DD/YYYY" Then
                        l_sSqlIns = l_sSqlIns & "DatePaid = '" & MakeUSDATE(CDate(l_TempString), False) & "', "
                    End If
                End If
            End If

            l_sSqlIns = l_sSqlIns & "EmployeeID = '" & fp_SqlText(l_sEmployeeID) & "', "
            l_sSqlIns = l_sSqlIns & "ProjectID = '" & fp_SqlText(l_sProjectID) & "', " 'BG_UPDATE_TO_ProjectID_DB
            l_sSqlIns = l_sSqlIns & "ExpID = '" & fp_SqlText(l_sExpenseID) & "', "
            l_sSqlIns = l_sSqlIns & "ELDescription = '" & l_sELDescription & "', "
            If l_sApprovedBy <> "" Then
                l_sSqlIns = l_sSqlIns & "ApprovedBy = '" & fp_SqlText(l_sApprovedBy) & "', "
            End If
            ' The memo is written with flag -1 only when the memo is wanted and non-empty.
            ' Otherwise it is cleared to NULL with flag 0.
            If l_bNoMemo = False And l_sExpenseDesc <> "" Then
                l_sSqlIns = l_sSqlIns & "ELMemo = '" & l_sExpenseDesc & "', "
                l_sSqlIns = l_sSqlIns & "ELMemoFlag = -1, "
            Else
                l_sSqlIns = l_sSqlIns & "ELMemo=NULL,"
                l_sSqlIns = l_sSqlIns & "ELMemoFlag = 0, "
            End If
            ' Numbers pass through gf_ConvertNumToUSDecimal before splicing, so the SQL gets a
            ' US-style decimal whatever the culture.
            l_sSqlIns = l_sSqlIns & "ELUnits = " & gf_ConvertNumToUSDecimal(CStr(l_curELUnits)) & ", "
            l_sSqlIns = l_sSqlIns & "ELCost = " & gf_ConvertNumToUSDecimal(CStr(l_curELCost)) & ", "
            l_sSqlIns = l_sSqlIns & "ELMarkUP = " & gf_ConvertNumToUSDecimal(CStr(l_curELMarkup)) & ", "

            l_sSqlIns = l_sSqlIns & "ElchgAmt = " & gf_ConvertNumToUSDecimal(CStr(l_dTotalAmount)) & ", "
            ' The box text is compared numerically. A box showing zero stores 0 even when the
            ' resolved rate is not zero.
            If txtELTax1.Text = 0 Then
                l_sSqlIns = l_sSqlIns & "ELTax1 = 0, "
            Else
                l_sSqlIns = l_sSqlIns & "ELTax1 = " & gf_ConvertNumToUSDecimal(CStr(l_curELTax1)) & ", "
            End If
            If txtELTax2.Text = 0 Then
                l_sSqlIns = l_sSqlIns & "ELTax2 = 0, "
            Else
                l_sSqlIns = l_sSqlIns & "ELTax2 = " & gf_ConvertNumToUSDecimal(CStr(l_curELtax2)) & ", "
            End If
            If txtELTax3.Text = 0 Then
                l_sSqlIns = l_sSqlIns & "ELTax3 = 0, "
            Else
                l_sSqlIns = l_sSqlIns & "ELTax3 = " & gf_ConvertNumToUSDecimal(CStr(l_curELtax3)) & ", "
            End If

            l_sSqlIns = l_sSqlIns & "ELTaxFlag = " & l_sTaxFlag & ", "

            l_sSqlIns = l_sSqlIns & "ELBillable = " & l_iBillable & ", "
            l_sSqlIns = l_sSqlIns & "ELPosted = " & l_iPosted & ", "
            l_sSqlIns = l_sSqlIns & "Reimbursable = " & l_iReimb & ", "
            l_sSqlIns = l_sSqlIns & "ELPaid = " & l_iPaid & ", "
            l_sSqlIns = l_sSqlIns & "Other1 = '" & l_sOther1 & "',"
            l_sSqlIns = l_sSqlIns & "Other2 = '" & l_sOther2 & "',"
            l_sSqlIns = l_sSqlIns & "Other3 = '" & l_sOther3 & "',"
            l_sSqlIns = l_sSqlIns & "ELXtra = " & l_iXtra & ","
            ''Added for tracking work flow change history
            l_sSqlIns = l_sSqlIns + "ELFlag1 = '" & IIf(chkFlag1.Checked, -1, 0) & "',"
            l_sSqlIns = l_sSqlIns + "ELFlag2 = '" & IIf(chkFlag2.Checked, -1, 0) & "',"
            l_sSqlIns = l_sSqlIns + "ELFlag3 = '" & IIf(chkFlag3.Checked, -1, 0) & "',"

            ' In VB True is -1, so a checked box gives -1 * -1 = 1 and an unchecked box gives 0.
            l_sSqlIns = l_sSqlIns & "ShowMemoOnInvoice = '" & chkShowELMemoOnInvoice.Checked * -1 & "',"
            l_sSqlIns = l_sSqlIns & "ShowMemoOnJournal = '" & chkShowELMemoOnJournal.Checked * -1 & "',"
            l_sSqlIns = l_sSqlIns & "ApprovalStatus = " & l_iApprovalStatus & ","

            l_sSqlIns = l_sSqlIns & "PurchaseTaxRate = " & gf_ConvertNumToUSDecimal(txtELPurchaseTaxRate.Text.Trim()) & ", "
            If Not l_sClassification = "" Then
                l_sSqlIns = l_sSqlIns & " Classification = '" & l_sClassification & "',"
            Else ' Classification Empty Text Issue 15-Jan-10
                l_sSqlIns = l_sSqlIns & " Classification=NULL,"
            End If
            If Not l_sIncomeAccountID = "" Then
                l_sSqlIns = l_sSqlIns & " IncomeAccountID = '" & fp_SqlText(l_sIncomeAccountID) & "',"
            Else
                l_sSqlIns = l_sSqlIns & " IncomeAccountID=NULL,"
            End If
            If Not l_sExpenseAccountID = "" Then
                l_sSqlIns = l_sSqlIns & " ExpenseAccountID = '" & fp_SqlText(l_sExpenseAccountID) & "',"
            Else
                l_sSqlIns = l_sSqlIns & " ExpenseAccountID=NULL,"
            End If

            'Foreign Cost Field Add
            If l_curELCostForeign <> 0 Then
                l_sSqlIns = l_sSqlIns & " ELCostForeign = " & gf_ConvertNumToUSDecimal(CStr(l_curELCostForeign)) & ", "
            Else
                l_sSqlIns = l_sSqlIns & " ELCostForeign=0,"
            End If

            ' A blank or "0" multiplier box stores 1, and any other value stores the resolved
            ' multiplier.
            If txtCurrencyMultiplier.Text = "" OrElse txtCurrencyMultiplier.Text = "0" Then
                l_sSqlIns = l_sSqlIns & "CurrencyMultiplier = 1, "
            Else
                l_sSqlIns = l_sSqlIns & "CurrencyMultiplier = " & gf_ConvertNumToUSDecimal(CStr(l_dCurrencyMultiplier)) & ", "
            End If


            Dim l_CurID As String = ""

            ' The currency dropdown value has the form "ID|...", so the part before the bar is the
            ' currency ID. This is the last SET item and carries no trailing comma.
            l_CurID = ddELCurrency.SelectedItem.Value.Split("|"c)(0)
            If l_CurID = "" Then
                l_sSqlIns += " CurrencyID=NULL"
            ElseIf UCase(Session("gs_DataProvider")) = "JET" Then
                l_sSqlIns = l_sSqlIns & " CurrencyID= {guid {" & l_CurID & "}}"
            Else
                l_sSqlIns = l_sSqlIns & " CurrencyID='" & l_CurID & "'"
            End If

            ''end foreign cost add 05/25/2007
            If l_sELBilled = "" Then
                l_sELBilled = "N"
            End If
            If (UCase(Session("gs_DataProvider")) = "JET") Then
                ' The row is matched by its GUID in the provider's literal form.
                l_sSqlIns = l_sSqlIns & " WHERE ELID = {guid {" & l_sELID & "}};"
            Else
                l_sSqlIns = l_sSqlIns & " WHERE ELID = '{" & l_sELID & "}';"
            End If

            ' The saved ID is passed to the journal after the statement runs.
            l_sSavedELID = l_sELID.ToString
            l_TempString = "Data Updated Successfully"

        Else

            'add record
            l_sSqlIns = "INSERT INTO ExpenseLog ("
            ' Column names and values are built in two parallel strings. Each column added must
            ' get exactly one value in the same position.
            If (UCase(Session("gs_DataProvider")) = "JET") Then
                l_sSqlIns = l_sSqlIns & "ELID,"
                l_sSqlVal = l_sSqlVal & "{guid {" & l_sELIDNew.ToString & "}},"
                l_sSavedELID = l_sELIDNew.ToString
                l_sSqlIns = l_sSqlIns & "LastUpdated,"
                l_sSqlVal = l_sSqlVal & "#" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "#,"
                l_sSqlIns = l_sSqlIns & "ELDate,"
                l_sSqlVal = l_sSqlVal & "#" & MakeUSDATE(CDate(l_sELDate), False) & "#,"

                If l_iPaid = -1 Then

                    If System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern <> "M/d/yyyy" Then
                        l_TempString = CStr(ddDayPaid.SelectedValue) & "/" & CStr(ddMonthPaid.SelectedValue) & "/" & CStr(ddYearPaid.SelectedValue)
                    Else

                        l_TempString = CStr(ddMonthPaid.SelectedValue) & "/" & CStr(ddDayPaid.SelectedValue) & "/" & CStr(ddYearPaid.SelectedValue)

                    End If
                    l_sSqlIns = l_sSqlIns & "DatePaid,"
                    l_sSqlVal = l_sSqlVal & "#" & MakeUSDATE(CDate(l_TempString), False) & "#, "
                End If

            Else
                l_sSqlIns = l_sSqlIns & "ELID,"
                l_sSqlVal = l_sSqlVal & "'{" & l_sELIDNew.ToString & "}',"
                l_sSavedELID = l_sELIDNew.ToString
                l_sSqlIns = l_sSqlIns & "LastUpdated,"
                l_sSqlVal = l_sSqlVal & "'" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "',"

                l_sSqlIns = l_sSqlIns & "ELDate,"
                l_sSqlVal = l_sSqlVal & "'" & MakeUSDATE(CDate(l_sELDate), False) & "',"
                If l_iPaid = -1 Then
                    ' The non-JET path builds the paid date with gf_ConvertDateToString rather
                    ' than the culture test used for JET.
                    l_TempString = gf_ConvertDateToString(ddDayPaid.SelectedValue, ddMonthPaid.SelectedValue, ddYearPaid.SelectedValue)

                    l_sSqlIns = l_sSqlIns & "DatePaid,"
                    l_sSqlVal = l_sSqlVal & "'" & MakeUSDATE(CDate(l_TempString), False) & "', "
                End If
            End If

            l_sSqlIns = l_sSqlIns & "EmployeeID,"
            l_sSqlVal = l_sSqlVal & "'" & fp_SqlText(l_sEmployeeID) & "',"
            l_sSqlIns = l_sSqlIns & "ProjectID,"
            l_sSqlVal = l_sSqlVal & "'" & fp_SqlText(l_sProjectID) & "'," 'BG_UPDATE_TO_ProjectID_DB
            l_sSqlIns = l_sSqlIns & "ExpID,"
            l_sSqlVal = l_sSqlVal & "'" & fp_SqlText(l_sExpenseID) & "',"
            l_sSqlIns = l_sSqlIns & "ELDescription,"
            l_sSqlVal = l_sSqlVal & "'" & l_sELDescription & "',"
            If l_sApprovedBy <> "" Then
                l_sSqlIns = l_sSqlIns & "ApprovedBy,"
                l_sSqlVal = l_sSqlVal & "'" & fp_SqlText(l_sApprovedBy) & "',"
            End If
            l_sSqlIns = l_sSqlIns & "ELBilled,"
            ' New entries always start unbilled ('N').
            l_sSqlVal = l_sSqlVal & "'N',"

            If Not l_bNoMemo Then
                l_sSqlIns = l_sSqlIns & "ELMemo,"
                l_sSqlVal = l_sSqlVal & "'" & l_sExpenseDesc & "',"
                l_sSqlIns = l_sSqlIns & "ELMemoFlag,"
                l_sSqlVal = l_sSqlVal & "-1,"
            Else
                l_sSqlIns = l_sSqlIns & "ELMemoFlag,"
                l_sSqlVal = l_sSqlVal & "0,"
            End If
            l_sSqlIns = l_sSqlIns & "ELUnits,"
            l_sSqlVal = l_sSqlVal & gf_ConvertNumToUSDecimal(CStr(l_curELUnits)) & ","
            l_sSqlIns = l_sSqlIns & "ELCost,"
            l_sSqlVal = l_sSqlVal & gf_ConvertNumToUSDecimal(CStr(l_curELCost)) & ","
            l_sSqlIns = l_sSqlIns & "ELMarkup,"
            l_sSqlVal = l_sSqlVal & gf_ConvertNumToUSDecimal(CStr(l_curELMarkup)) & ","
            l_sSqlIns = l_sSqlIns & "ELchgAmt,"
            l_sSqlVal = l_sSqlVal & gf_ConvertNumToUSDecimal(CStr(l_dTotalAmount)) & ","
            l_sSqlIns = l_sSqlIns & "ELTax1,"
            ' The condition equals the box's Visible state. A hidden box saves the resolved rate,
            ' and a visible box showing zero saves 0.
            If IIf(txtELTax1.Visible = False, False, True) = False Then
                l_sSqlVal = l_sSqlVal & gf_ConvertNumToUSDecimal(CStr(l_curELTax1)) & ","
            ElseIf txtELTax1.Text = 0 Then
                l_sSqlVal = l_sSqlVal & "0,"
            Else
                l_sSqlVal = l_sSqlVal & gf_ConvertNumToUSDecimal(CStr(l_curELTax1)) & ","
            End If

            l_sSqlIns = l_sSqlIns & "ELTax2,"
            If IIf(txtELTax2.Visible = False, False, True) = False Then
                l_sSqlVal = l_sSqlVal & gf_ConvertNumToUSDecimal(CStr(l_curELtax2)) & ","
            ElseIf txtELTax2.Text = 0 Then
                l_sSqlVal = l_sSqlVal & "0,"
            Else
                l_sSqlVal = l_sSqlVal & gf_ConvertNumToUSDecimal(CStr(l_curELtax2)) & ","
            End If

            l_sSqlIns = l_sSqlIns & "ELTax3,"
            If IIf(txtELTax3.Visible = False, False, True) = False Then
                l_sSqlVal = l_sSqlVal & gf_ConvertNumToUSDecimal(CStr(l_curELtax3)) & ","
            ElseIf txtELTax3.Text = 0 Then
                l_sSqlVal = l_sSqlVal & "0,"
            Else
                l_sSqlVal = l_sSqlVal & gf_ConvertNumToUSDecimal(CStr(l_curELtax3)) & ","
            End If

            l_sSqlIns = l_sSqlIns & "ELTaxFlag,"
            l_sSqlVal = l_sSqlVal & l_sTaxFlag & ","

            l_sSqlIns = l_sSqlIns & "ELBillable,"
            l_sSqlVal = l_sSqlVal & l_iBillable & ","

            l_sSqlIns = l_sSqlIns & "ApprovalStatus,"
            l_sSqlVal = l_sSqlVal & l_iApprovalStatus & ","

            l_sSqlIns = l_sSqlIns & "Reimbursable,"
            l_sSqlVal = l_sSqlVal & l_iReimb & ","

            l_sSqlIns = l_sSqlIns & "ELPaid,"
            l_sSqlVal = l_sSqlVal & l_iPaid & ","
            l_sSqlIns = l_sSqlIns & "ShowMemoOnInvoice,"
            l_sSqlVal = l_sSqlVal & CInt(chkShowELMemoOnInvoice.Checked) * (-1) & ","
            l_sSqlIns = l_sSqlIns & "ShowMemoOnJournal,"
            l_sSqlVal = l_sSqlVal & CInt(chkShowELMemoOnJournal.Checked) * (-1) & ","
            '***************************************************
            '   custom fields in expense log table
            '***************************************************
            l_sSqlIns = l_sSqlIns + "Other1,"
            ' The custom field text was cleaned with gf_CleanString above before being quoted
            ' here.
            l_sSqlVal = l_sSqlVal + "'" + l_sOther1 + "',"
            l_sSqlIns = l_sSqlIns + "Other2,"
            l_sSqlVal = l_sSqlVal + "'" + l_sOther2 + "',"
            l_sSqlIns = l_sSqlIns + "Other3,"
            l_sSqlVal = l_sSqlVal + "'" + l_sOther3 + "',"
            l_sSqlIns = l_sSqlIns & "PurchaseTaxRate, "
            l_sSqlVal = l_sSqlVal & gf_ConvertNumToUSDecimal(txtELPurchaseTaxRate.Text.Trim()) & ", "

            If Not l_sClassification = "" Then
                l_sSqlIns = l_sSqlIns & "Classification,"
                l_sSqlVal = l_sSqlVal & "'" & l_sClassification & "',"
            Else      ' Classification Empty Text Issue 15-Jan-10
                l_sSqlIns = l_sSqlIns & "Classification,"
                l_sSqlVal = l_sSqlVal & "NULL,"
            End If

            If Not l_sIncomeAccountID = "" Then
                l_sSqlIns = l_sSqlIns & "IncomeAccountID,"
                l_sSqlVal = l_sSqlVal & "'" & fp_SqlText(l_sIncomeAccountID) & "',"
            Else
                l_sSqlIns = l_sSqlIns & "IncomeAccountID,"
                l_sSqlVal = l_sSqlVal & "NULL,"
            End If

            If Not l_sExpenseAccountID = "" Then
                l_sSqlIns = l_sSqlIns & "ExpenseAccountID,"
                l_sSqlVal = l_sSqlVal & "'" & fp_SqlText(l_sExpenseAccountID) & "',"
            Else
                l_sSqlIns = l_sSqlIns & "ExpenseAccountID,"
                l_sSqlVal = l_sSqlVal & "NULL,"
            End If

            'tracking extra field
            l_sSqlIns = l_sSqlIns & "ELXtra,"
            l_sSqlVal = l_sSqlVal & l_iXtra & ","
            ''Added for tracking work flow change history
            l_sSqlIns = l_sSqlIns + "ELFlag1,"
            l_sSqlVal = l_sSqlVal + "'" & IIf(chkFlag1.Checked, -1, 0) & "',"
            l_sSqlIns = l_sSqlIns + "ELFlag2,"
            l_sSqlVal = l_sSqlVal + "'" & IIf(chkFlag2.Checked, -1, 0) & "',"
            l_sSqlIns = l_sSqlIns + "ELFlag3,"
            l_sSqlVal = l_sSqlVal + "'" & IIf(chkFlag3.Checked, -1, 0) & "',"

            If (UCase(Session("gs_DataProvider").ToString) = "JET") Then
                l_sSqlIns = l_sSqlIns & "CreatedOn,"
                l_sSqlVal = l_sSqlVal & "#" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "#, "
            Else

                l_sSqlIns = l_sSqlIns & "CreatedOn,"
                l_sSqlVal = l_sSqlVal & "'" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "', "

            End If
            ' added for invoice screen 

            l_sSqlIns = l_sSqlIns & "ELPosted,"
            l_sSqlVal = l_sSqlVal & l_iPosted & ","

            'Foreign Cost Field Add
            If l_curELCostForeign <> 0 Then
                l_sSqlIns = l_sSqlIns & "ELCostForeign,"
                l_sSqlVal = l_sSqlVal & gf_ConvertNumToUSDecimal(CStr(l_curELCostForeign)) & ","
            Else
                l_sSqlIns = l_sSqlIns & "ELCostForeign,"
                l_sSqlVal = l_sSqlVal & "0,"
            End If

            l_sSqlIns = l_sSqlIns & "CurrencyMultiplier,"
            l_sSqlVal = l_sSqlVal & gf_ConvertNumToUSDecimal(CStr(l_dCurrencyMultiplier)) & ","

            Dim l_CurrID As String = ""

            ' The currency ID is read only when the dropdown has a selected value. Otherwise
            ' CurrencyID is saved as NULL.
            If Not ddELCurrency.SelectedValue Is Nothing Then
                l_CurrID = ddELCurrency.SelectedItem.Value.Split("|"c)(0)
            End If

            If l_CurrID = "" Then
                l_sSqlIns += "CurrencyID"
                l_sSqlVal += "NULL"
            ElseIf UCase(Session("gs_DataProvider")) = "JET" Then
                l_sSqlIns += "CurrencyID"
                l_sSqlVal += "{guid {" & l_CurrID.ToString & "}}"
            Else
                l_sSqlIns += "CurrencyID"
                l_sSqlVal += "'" & l_CurrID.ToString & "'"
            End If
            ''end foreign cost add 05/25/2007
            l_sSqlIns = l_sSqlIns & ") VALUES ( " & l_sSqlVal & ");"
            l_TempString = "Data Saved Successfully"
        End If

        Dim l_oCmd As OleDbCommand

        ' The statement runs on the shared session connection.
        l_oCmd = New OleDbCommand(l_sSqlIns, Session("cnGlobal"))

        Try
            If pIsExisting = True Then
                Dim l_objCheckClosingDate As DateTime
                l_objCheckClosingDate = CDate(l_sELDate)

                ' Updates run only for entry dates after the closing date. Otherwise the user gets
                ' a closing-date alert and the result is False.
                If l_objCheckClosingDate > Session("gs_ClosingDate") Then
                    l_oCmd.ExecuteNonQuery()

                    'log changes to table
                    l_bBoolParam = True
                    ' The journal call receives True here for an update, and False for the insert
                    ' further down.
                    fp_AddJournal(l_sSavedELID, l_bNoMemo, True)


                    mdlGProc.WriteToEventLogFile(Session("gs_UserID").ToString, "Expense Log", "Modify", txtEmpProj.Text)

                    'write back to work flow module - check that the item is checked out and was approved and set to unapproved
                    ' after approve status has been set to unapprove for an existing record
                    If l_iApprovalStatus = 2 Then
                        ' Status 2 records the approval in workflow. Status 5 with an unposted
                        ' entry records the change back to pending.
                        gf_WriteToWorkFlow(l_sELID.ToString, 7, 2, Session("gs_UserID"), l_sEmployeeID & "", "", "Billing and Payroll", Nothing, Nothing, "", -1)

                    ElseIf l_iApprovalStatus = 5 And l_iPosted = 0 Then

                        'write back to work flow module - check that the item is checked out and was approved and set to unapproved
                        ' after approve status has been set to pending for an existing record
                        gf_WriteToWorkFlow(l_sELID.ToString, 7, 5, Session("gs_UserID"), l_sEmployeeID & "", "", "Billing and Payroll", Nothing, Nothing, "", -1)

                    End If
                Else
                    l_bBoolParam = False
                    Page.ClientScript.RegisterClientScriptBlock(GetType(EL1), "Alert Message", "<script language=Javascript> alert('Expense Log entries with date prior to the closing date cannot be updated.'); </script>")

                End If
            Else
                ' A Date compared with Nothing is compared with its default value, so the
                ' closing-date block applies only when both dates are set and the entry date is on
                ' or before the closing date.
                If CDate(l_sELDate) <> Nothing AndAlso CDate(Session("gs_ClosingDate")) <> Nothing AndAlso CDate(l_sELDate) <= CDate(Session("gs_ClosingDate")) Then
                    l_bBoolParam = False
                    Page.ClientScript.RegisterClientScriptBlock(GetType(EL1), "Alert Message", "<script language=Javascript> alert('Expense entry date cannot be set to a date older than the closing date.'); </script>")
                Else
                    l_result = l_oCmd.ExecuteNonQuery() '  Return Rows Affected
                    If l_result > 0 Then
                        ' pIsExisting is ByVal, so this change stays inside this call. txtELID
                        ' takes the new GUID, so the next save updates this row.
                        pIsExisting = True
                        txtELID.Text = l_sELIDNew.ToString()
                        If l_iApprovalStatus = 2 Then
                            'write back to work flow module - check that the item is checked out and was approved and set to unapproved
                            'For a new record that has not been approved to set to approved
                            gf_WriteToWorkFlow(l_sELIDNew.ToString, 7, 2, Session("gs_UserID"), l_sEmployeeID & "", "", "Billing and Payroll", Nothing, Nothing, "", -1)
                        End If
                    End If

                    ' Journaling and event logging run whether or not any row was reported as
                    ' inserted.
                    l_bBoolParam = True
                    fp_AddJournal(l_sSavedELID, l_bNoMemo, False)


                    mdlGProc.WriteToEventLogFile(Session("gs_UserID").ToString, "Expense Log", "New", txtEmpProj.Text)


                    If Session("RBAddNewModeEE") = True Then
                        ' In add-new mode the form is reset for another entry. Otherwise the
                        ' attachment and workflow links appear for the saved row.
                        fp_NewEL()
                    ElseIf l_bBoolParam Then
                        lnkAttachFiles.Visible = True
                        cmdAttachFiles.Visible = True
                        lnkWorkFlow.Visible = True
                        cmdWorkFlow.Visible = True
                    End If
                End If
            End If


        Catch ex As Exception
            ' Any exception during execution or journaling makes the result False and sets the
            ' error message text.
            mdlGProc.gp_ExceptionHandler(ex)
            l_bBoolParam = False
            l_TempString = "Error occured while saving or updating data."
        End Try

        If l_bBoolParam AndAlso Session("TurnOffSaveUpdateMsgAlerts") = -1 Then
            ' With save alerts turned off (-1), the result goes only to the browser status bar.
            Page.ClientScript.RegisterClientScriptBlock(GetType(EL1), "Alert Message", "<script language=Javascript>window.status='" & l_TempString & "' </script>")
        ElseIf l_bBoolParam = True AndAlso (l_TempString.Contains("Data Saved Successfully") Or l_TempString.Contains("Data Updated Successfully")) Then
            ' A success message is shown through the client function gf_DisplayUpdateAddMessage.
            ' Any other outcome falls through to a plain alert of l_TempString.
            Page.ClientScript.RegisterClientScriptBlock(GetType(EL1), "Confirmation Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('" & l_TempString & "','MID'); </script>")
        Else
            Page.ClientScript.RegisterClientScriptBlock(GetType(EL1), "Alert Message", "<script language=Javascript>alert('" & l_TempString & "') </script>")
        End If

        Return l_bBoolParam

    End Function

    ''' <summary>
    ''' fp_SqlText doubles single quotes so a value stays inside a SQL string literal; for example,
    ''' O'Neil becomes O''Neil. A Nothing value returns an empty string instead of throwing.
    ''' </summary>
    Private Shared Function fp_SqlText(ByVal pValue As String) As String
        If pValue Is Nothing Then
            Return ""
        End If
        Return pValue.Replace("'", "''")
    End Function

End Class
