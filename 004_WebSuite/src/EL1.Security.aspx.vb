' Turns a user's stored expense-log permission string into on/off flags, then applies those flags
' to the page's buttons, checkboxes, text boxes and grid columns. fp_GetExpenseLogUserSecurity
' first gives each flag a default. When security is switched on, it overwrites them from the
' parsed string. Most flags go into Session, while the custom-field, currency-multiplier and
' account flags go into ViewState. fp_SetSecurity reads those same keys back and enables, hides or
' makes read-only the matching controls, so the flags must be stored before it runs.
Imports System.Collections.Generic
Imports System.Data.OleDb
Imports Microsoft.VisualBasic
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Partial Public Class EL1
    Inherits System.Web.UI.Page
    Implements System.Web.UI.ICallbackEventHandler

    ''' <summary>
    ''' Builds the permission flags for the given user ID. The defaults below are what a SUPERVISOR
    ''' user, or any user while security is off, ends up with. With security on, each flag is taken
    ''' from one position of the settings string. A 0 at positions 0 to 21 only revokes a default,
    ''' while positions 23 to 37 become True only on a 1.
    ''' </summary>
    Private Function fp_GetExpenseLogUserSecurity(ByVal UID As String) As Boolean
        Dim lb_RetStat As Boolean
        Dim li_CurStartChar As Short
        Dim li_SecOffset As Short
        Dim ls_SecurityString As String = ""
        Dim lb_Security() As Byte
        ' Thirty-nine slots, indexes 0 to 38; any settings value past the 39th has no slot and is
        ' dropped.
        ReDim lb_Security(38)
        ' Most permissions start granted. Adjusting dates, posting when the employee is a manager
        ' and self-editing-only start off, and the income and expense accounts start shown.
        Session("giAllowToUseEL") = True
        Session("giELAllowUpdate") = True
        Session("giELAllowDelete") = True
        Session("giELReadAllEmpData") = True
        Session("giELAccesTopEval") = True
        Session("giELAllowPrint") = True
        Session("giELAccesBillCol") = True
        Session("giELAllowRemb") = True
        Session("giELAllowMarkPaid") = True
        Session("giELAllowPost") = True
        Session("giELAllowMemo") = True
        Session("gi_ELAllowBilledEdit") = True
        Session("gi_ELAllowPostedEdit") = True
        Session("giELAllowAddNew") = True
        Session("giELAllowAdjustDate") = False
        Session("giELPostWhenEmpIsMgr") = False
        Session("gi_ELAllowDescriptionEdit") = True
        Session("gi_ELAllow_RUD_EmpMNGR") = True
        Session("gi_ELShowSubmitoptionswhensubmitingExpense") = True
        Session("gi_ELAllowApproveMyExpenseEntries") = True
        Session("gi_ELAllowApproveOwnTime") = True
        Session("giEL_SkipEmployeeControl") = True
        Session("gi_ELShowMarkup") = True
        Session("gi_ELShowChargeAmount") = True
        Session("gi_ELShowCostAmount") = True
        Session("gi_ELShowCost") = True
        Session("gi_ELShowClassification") = True
        ViewState("gi_ELShowCustom_1") = True
        ViewState("gi_ELShowCustom_2") = True
        ViewState("gi_ELShowCustom_3") = True
        Session("Module_AllowToUse_EL_Only") = True
        Session("Module_AllowToUse_SEL_Only") = True
        ViewState("gi_ELEditCurrencyMultiplier") = True
        Session("giEL_ApplyPConEC") = True
        Session("giEL_SelfEditingOnly") = False
        ViewState("giEL_HideIncomeAccount") = False
        ViewState("giEL_HideExpenseAccount") = False
        ' The comparison ignores case, so "supervisor" also exits here. It happens before any
        ' settings are read or the security switch is checked, so every default above stays in
        ' place.
        If Session("gs_UserID").ToUpper = "SUPERVISOR" Then Exit Function
        ' Assigning the string "1" to a Byte stores 1, so every slot starts as granted; slots the
        ' settings string does not reach keep this value.
        For li_CurStartChar = 0 To lb_Security.Length - 1
            lb_Security(li_CurStartChar) = "1"
        Next
        ' Reads settings group 10 for this user through the global connection kept in Session.
        ls_SecurityString = (mdlGProc.gf_GetSecuritySettings(10, UID, Session("cnGlobal"), True, False))
        ' Fields are pipe-separated single characters, and an empty field between two pipes is
        ' filled with 1. Replace does not rescan its own output, so a run of empties needs
        ' repeated passes: "|||" becomes "|1||" after the first pass and "|1|1|" after the second,
        ' and the third pass covers one more empty in a row.
        ls_SecurityString = ls_SecurityString.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
        ' Reads every second character, expecting each value to be one character followed by one
        ' separator. For example, "0|1|1" puts 0, 1 and 1 into slots 0, 1 and 2.
        For li_CurStartChar = 0 To Len(Trim(ls_SecurityString)) - 1 Step 2
            Try
                ' Resets the slot to granted first and swallows the index error once li_SecOffset
                ' passes 38, so surplus values are ignored instead of failing the page.
                lb_Security(li_SecOffset) = "1"
            Catch Exp1 As Exception
            End Try
            Try
                ' If the character cannot be converted to a Byte, the exception is swallowed and
                ' the slot keeps the 1 set just above.
                lb_Security(li_SecOffset) = ls_SecurityString.Substring(li_CurStartChar, 1)
            Catch Exp2 As Exception
            End Try
            ' li_SecOffset starts at 0 and advances once per value, so slot numbers count values,
            ' not character positions.
            li_SecOffset += 1
        Next
        ' all security not effective if gb_SecurityOn = False
        If Session("gb_SecurityOn") = True Then
            'Security Settings for EL
            If lb_Security(0) = 0 Then Session("giAllowToUseEL") = False
            ' Below, a slot holding 0 only revokes a permission granted by default, and any other
            ' value leaves the default. Slots 8 and 11 are not read.
            If lb_Security(1) = 0 Then Session("giELAllowUpdate") = False
            If lb_Security(2) = 0 Then Session("giELAllowDelete") = False
            If lb_Security(3) = 0 Then Session("giELAllowAddNew") = False
            If lb_Security(4) = 0 Then Session("giELReadAllEmpData") = False
            ' Slots 5 and 13 set their flag both ways, so any value other than 0 turns on these
            ' permissions, which are off by default.
            If lb_Security(5) = 0 Then Session("giELPostWhenEmpIsMgr") = False Else Session("giELPostWhenEmpIsMgr") = True

            If lb_Security(6) = 0 Then Session("giELAllowPost") = False
            If lb_Security(7) = 0 Then Session("giELAccesBillCol") = False
            If lb_Security(9) = 0 Then Session("giELAllowRemb") = False
            If lb_Security(10) = 0 Then Session("giELAllowMarkPaid") = False
            If lb_Security(12) = 0 Then Session("giELAccesTopEval") = False

            ' Adjusting dates is granted only here, by any nonzero value in slot 13.
            If lb_Security(13) = 0 Then Session("giELAllowAdjustDate") = False Else Session("giELAllowAdjustDate") = True
            If lb_Security(14) = 0 Then Session("gi_ELAllowBilledEdit") = False
            If lb_Security(15) = 0 Then Session("gi_ELAllowPostedEdit") = False
            If lb_Security(16) = 0 Then Session("giELAllowMemo") = False
            If lb_Security(17) = 0 Then Session("giELAllowPrint") = False

            If lb_Security(18) = 0 Then Session("gi_ELAllowDescriptionEdit") = False
            If lb_Security(19) = 0 Then Session("gi_ELAllow_RUD_EmpMNGR") = False
            If lb_Security(20) = 0 Then Session("gi_ELShowSubmitoptionswhensubmitingExpense") = False
            If lb_Security(21) = 0 Then Session("gi_ELAllowApproveMyExpenseEntries") = False
            ' Approving one's own time has no slot of its own; it copies the
            ' approve-my-expense-entries flag set just above.
            Session("gi_ELAllowApproveOwnTime") = Session("gi_ELAllowApproveMyExpenseEntries")

            ' Slots 23 to 37 grant only on an exact 1, so a 0 or any other digit such as 2 turns
            ' the flag off.
            If lb_Security(23) = 1 Then Session("gi_ELShowMarkup") = True Else Session("gi_ELShowMarkup") = False
            If lb_Security(24) = 1 Then Session("gi_ELShowChargeAmount") = True Else Session("gi_ELShowChargeAmount") = False
            If lb_Security(25) = 1 Then Session("gi_ELShowCostAmount") = True Else Session("gi_ELShowCostAmount") = False
            If lb_Security(26) = 1 Then Session("gi_ELShowCost") = True Else Session("gi_ELShowCost") = False
            If lb_Security(27) = 1 Then Session("gi_ELShowClassification") = True Else Session("gi_ELShowClassification") = False

            ' These three custom-field flags, the currency multiplier and the two account-hiding
            ' flags are kept in ViewState, so they belong to this page rather than the whole
            ' session.
            If lb_Security(28) = 1 Then ViewState("gi_ELShowCustom_1") = True Else ViewState("gi_ELShowCustom_1") = False
            If lb_Security(29) = 1 Then ViewState("gi_ELShowCustom_2") = True Else ViewState("gi_ELShowCustom_2") = False
            If lb_Security(30) = 1 Then ViewState("gi_ELShowCustom_3") = True Else ViewState("gi_ELShowCustom_3") = False
            If lb_Security(31) = 1 Then Session("Module_AllowToUse_EL_Only") = True Else Session("Module_AllowToUse_EL_Only") = False
            If lb_Security(32) = 1 Then Session("Module_AllowToUse_SEL_Only") = True Else Session("Module_AllowToUse_SEL_Only") = False
            If lb_Security(33) = 1 Then ViewState("gi_ELEditCurrencyMultiplier") = True Else ViewState("gi_ELEditCurrencyMultiplier") = False

            If lb_Security(34) = 1 Then Session("giEL_ApplyPConEC") = True Else Session("giEL_ApplyPConEC") = False
            If lb_Security(35) = 1 Then Session("giEL_SelfEditingOnly") = True Else Session("giEL_SelfEditingOnly") = False
            If lb_Security(36) = 1 Then ViewState("giEL_HideIncomeAccount") = True Else ViewState("giEL_HideIncomeAccount") = False
            If lb_Security(37) = 1 Then ViewState("giEL_HideExpenseAccount") = True Else ViewState("giEL_HideExpenseAccount") = False

            ' With fewer than five paid users the employee control is always skipped and slot 22
            ' is ignored.
            If TimeLockRegLic.gvi_NumOfPaidUsers < 5 Then
                Session("giEL_SkipEmployeeControl") = True
            Else
                ' CBool treats any nonzero byte as True, so the employee control is skipped unless
                ' slot 22 holds 0.
                Session("giEL_SkipEmployeeControl") = CBool(lb_Security(22))
            End If
            ' A user without expense-log access gets only the permission message, and Response.End
            ' stops processing the rest of the page.
            If Session("giAllowToUseEL") = False Then
                Response.Write(mdlGProc.gs_SecurityPermissionMessage)
                Response.End()
            End If
        End If
    End Function
    ''' <summary>
    ''' Applies the stored flags to the page's controls, with Session("MainSecurity_Find") coming
    ''' from elsewhere. With security on, each flag sets its controls in both branches, so their
    ''' state fully follows the flag. With security off, only the print, submit and approval
    ''' controls are enabled, and the rest keep their existing settings.
    ''' </summary>
    Private Sub fp_SetSecurity()
        'Security Settings for EL
        If Session("gb_SecurityOn") = True Then
            ' Find depends only on the main security flag, not on any expense-log slot.
            If Session("MainSecurity_Find") = False Then
                lnkFind.Enabled = False
            Else
                lnkFind.Enabled = True
            End If

            'Item	Function	Description
            'Submitted	Update Expense Record	Determine if the expense record can be changed and updated
            If (Session("giELAllowUpdate") = False) Then
                lnkSubmit.Enabled = False
                cmdSubmit.Enabled = False
            Else
                lnkSubmit.Enabled = True
                cmdSubmit.Enabled = True
            End If


            'Item	Function	Description
            'Delete	Delete Expense Entry	Determine if the expense record can be deleted.
            If (Session("giELAllowDelete") = False) Then
                lnkDelete.Enabled = False
                cmdDelete.Enabled = False
            Else
                lnkDelete.Enabled = True
                cmdDelete.Enabled = True
            End If


            ' The Approved checkbox is governed by the post permission.
            If (Session("giELAllowPost") = False) Then
                chkApproved.Enabled = False
            Else
                chkApproved.Enabled = True
            End If


            'Item	Function	Description
            'Billable	Disable "Billable" field	Determine if the user is able to update the EL record's Billable option.
            If (Session("giELAccesBillCol") = False) Then
                chkBillable.Enabled = False
            Else
                chkBillable.Enabled = True
            End If


            'Item	Function	Description
            'Print	Print Expense Logs	Determine if the EL is printable
            If (Session("giELAllowPrint") = False) Then
                lnkPrint.Enabled = False
                cmdPrint.Enabled = False
                ' Removing the client onclick handlers stops the print scripts from running from
                ' either print link. lnkPrintEL2 is not disabled, only stripped of its handler.
                lnkPrint.Attributes.Remove("onclick")
                lnkPrintEL2.Attributes.Remove("onclick")
            Else
                lnkPrint.Enabled = True
                cmdPrint.Enabled = True
            End If


            'Item	Function	Description
            'Memo	Allow Memo Edit	Allow editing of the expense log item memo.
            If (Session("giELAllowMemo") = False) Then
                txtELMemo.Enabled = False
            Else
                txtELMemo.Enabled = True
            End If


            'Item	Function	Description
            'Add New	Create New Expense log	Determine if the expense record can be created
            If (Session("giELAllowAddNew") = False) Then
                lnkNew.Enabled = False
                cmdNew.Enabled = False
            Else
                lnkNew.Enabled = True
                cmdNew.Enabled = True
            End If


            'Item	Function	Description
            'Reimbursible	Update Expense Entry "Reimbursible" Field	Determine if the EL entry is reimbursible 
            If (Session("giELAllowRemb") = False) Then
                chkReimb.Enabled = False
            Else
                chkReimb.Enabled = True
            End If

            'Item	Function	Description
            'Paid	Update "Paid" Field	Determine if the EL entry item cost can be marked as paid
            If (Session("giELAllowMarkPaid") = False) Then
                chkPaid.Enabled = False
            Else
                chkPaid.Enabled = True
            End If


            'Item	Function	Description
            'Description	Update EL item description field	Determine if the EL item description can be updated
            If (Session("gi_ELAllowDescriptionEdit") = False) Then
                ' The description box stays enabled but read-only, so its text is still shown.
                txtELDescription.ReadOnly = True
            Else
                txtELDescription.ReadOnly = False
            End If

            'Item	Function	Description
            'Mark-UP	Update EL Item Mark-UP Field	Determine if the EL Mark-UP field can be updated
            If (Session("gi_ELShowMarkup") = False) Then
                lblmu.Visible = False
                ' Input boxes are hidden with CSS rather than Visible = False, so they are still
                ' rendered into the page, whereas a server control with Visible = False is not
                ' rendered at all. Both display and visibility are set.
                txtMU.Style.Add("display", "none")
                txtMU.Style.Add("visibility", "hidden")
            Else
                lblmu.Visible = True
                txtMU.Style.Add("display", "block")
                txtMU.Style.Add("visibility", "visible")
            End If


            'Item	Function	Description
            'Charge Amount	Update EL Item Charge Amount Field	Determine if the EL Charge Amount field can be updated
            If (Session("gi_ELShowChargeAmount") = False) Then
                ' Grid column 10 follows the charge-amount flag, and column 9 below follows the
                ' cost flag.
                gridEL.Columns(10).Visible = False
                lblchgAmt.Visible = False
                txtchgAmt.Style.Add("display", "none")
                txtchgAmt.Style.Add("visibility", "hidden")
            Else
                lblchgAmt.Visible = True
                txtchgAmt.Style.Add("display", "block")
                txtchgAmt.Style.Add("visibility", "visible")
                gridEL.Columns(10).Visible = True
            End If


            'Item	Function	Description
            'Cost Amount	Update EL Item Cost Amount Field	Determine if the EL Cost Amount field can be updated
            If (Session("gi_ELShowCost") = False) Then
                ' Hiding cost also hides the foreign-currency cost box; the granting branch shows
                ' the foreign cost box and the cost label.
                gridEL.Columns(9).Visible = False
                lblCost.Visible = False
                txtCost.Style.Add("display", "none")
                txtCost.Style.Add("visibility", "hidden")
                txtForeignCost.Style.Add("display", "none")
                txtForeignCost.Style.Add("visibility", "hidden")
            Else
                gridEL.Columns(9).Visible = True
                lblCost.Visible = True
                txtForeignCost.Style.Add("display", "block")
                txtForeignCost.Style.Add("visibility", "visible")
            End If

            'ShowClassificationFields
            If (Session("gi_ELShowClassification") = False) Then
                txtClassification.Style.Add("display", "none")
                txtClassification.Style.Add("visibility", "hidden")
                lblClassification.Style.Add("display", "none")
                lstClassification.Style.Add("display", "none")
            Else
                txtClassification.Style.Add("display", "block")
                txtClassification.Style.Add("visibility", "visible")
                lblClassification.Style.Add("display", "block")
                lstClassification.Style.Add("display", "block")
            End If

            'Item	Function	Description
            'Custom_1	Update EL Item Custom Text 1 Field	Determine if the EL Custom Text 1 field is available for updating
            If (ViewState("gi_ELShowCustom_1") = False) Then
                TxtCstm1.Style.Add("display", "none")
                TxtCstm1.Style.Add("visibility", "hidden")
                LblExpnsOthr1.Visible = False
            Else
                ' When the custom field is allowed, the user's own preference decides visibility.
                ' CBool of a missing ViewState entry (Nothing) is False, so the field stays hidden
                ' until a preference is stored.
                TxtCstm1.Visible = CBool(ViewState("ShowCustomEL_1_UserPref"))
                LblExpnsOthr1.Visible = CBool(ViewState("ShowCustomEL_1_UserPref"))
            End If


            'Item	Function	Description
            'Custom_2	Update EL Item Custom Text 2 Field	Determine if the EL Custom Text 2 field is available for updating
            If (ViewState("gi_ELShowCustom_2") = False) Then
                TxtCstm2.Style.Add("display", "none")
                TxtCstm2.Style.Add("visibility", "hidden")
                LblExpnsOthr2.Visible = False
            Else
                TxtCstm2.Visible = CBool(ViewState("ShowCustomEL_2_UserPref"))
                LblExpnsOthr2.Visible = CBool(ViewState("ShowCustomEL_2_UserPref"))
            End If

            'Item	Function	Description
            'Custom_3	Update EL Item Custom Text 3 Field	Determine if the EL Custom Text 3 field is available for updating
            If (ViewState("gi_ELShowCustom_3") = False) Then
                TxtCstm3.Style.Add("display", "none")
                TxtCstm3.Style.Add("visibility", "hidden")
                LblExpnsOthr3.Visible = False
            Else
                TxtCstm3.Visible = CBool(ViewState("ShowCustomEL_3_UserPref"))
                LblExpnsOthr3.Visible = CBool(ViewState("ShowCustomEL_3_UserPref"))
            End If
            'Item	Function	Description
            'Currency Multiplier	Update EL Item Currency Multiplier field	Determine if expense item currency multiplier can be edited
            If (ViewState("gi_ELEditCurrencyMultiplier") = False) Then
                ' The currency multiplier is never hidden here, only locked, so its value still
                ' shows.
                txtCurrencyMultiplier.ReadOnly = True
            Else
                txtCurrencyMultiplier.ReadOnly = False
            End If

            ' The account flags work the other way round: True hides the income account text box,
            ' label and list.
            If (ViewState("giEL_HideIncomeAccount") = True) Then
                txtIncomeAccount.Style.Add("display", "none")
                txtIncomeAccount.Style.Add("visibility", "hidden")
                lblIncomeAcount.Style.Add("display", "none")
                lstIncomeAccount.Style.Add("display", "none")
            Else
                txtIncomeAccount.Style.Add("display", "block")
                txtIncomeAccount.Style.Add("visibility", "visible")
                lblIncomeAcount.Style.Add("display", "block")
                lstIncomeAccount.Style.Add("display", "block")
            End If

            If (ViewState("giEL_HideExpenseAccount") = True) Then
                txtExpenseAccount.Style.Add("display", "none")
                txtExpenseAccount.Style.Add("visibility", "hidden")
                lblExpenseAccount.Style.Add("display", "none")
                lstExpenseAccount.Style.Add("display", "none")
            Else
                txtExpenseAccount.Style.Add("display", "block")
                txtExpenseAccount.Style.Add("visibility", "visible")
                lblExpenseAccount.Style.Add("display", "block")
                lstExpenseAccount.Style.Add("display", "block")
            End If

        Else
            ' With security off, only these five controls are enabled here, and every other
            ' control keeps whatever state it already has.
            cmdPrint.Enabled = True
            lnkPrint.Enabled = True
            cmdSubmit.Enabled = True
            lnkSubmit.Enabled = True
            chkApproved.Enabled = True
        End If
    End Sub

End Class
