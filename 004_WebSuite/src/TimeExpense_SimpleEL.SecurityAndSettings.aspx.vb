' Turns the signed-in user's stored expense-log permissions and preferences into Session flags and
' page control state. fp_GetExpenseLogUserSecurity parses a pipe-delimited permission string into
' numbered byte tokens, writes one Session flag per permission, and may end the response.
' fp_SetExpenseLogUserSecurity then reads those same Session flags to enable checkboxes and fill a
' hidden field for client script, so it depends on the first having run in this or an earlier
' request. fp_GetOtherSettings loads sort orders, date limits and display preferences into Session
' and controls, and fp_ControlAttributes attaches client-side handlers, using the print flag set
' earlier. Option Strict Off is what lets strings, bytes and booleans be assigned to and compared
' with each other throughout.
Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Web.UI
Partial Public Class TimeExpense_SimpleEL
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Starts from defaults that mostly grant access, so when the user ID is SUPERVISOR, or
    ''' gb_SecurityOn is not True, those defaults stand. Otherwise each permission field from the
    ''' stored string becomes one byte token, and a zero token turns its flag off; some tokens also
    ''' change controls on the page.
    ''' </summary>
    Private Function fp_GetExpenseLogUserSecurity(ByVal UID As String) As Boolean

        Dim sSql As String = String.Empty
        ' Holds 39 slots, indexes 0 to 38, one per permission, 1 for granted and 0 for denied; a
        ' Byte compared with False is equal only when it is 0.
        Dim bSecurityTokens(38) As Byte
        Dim nCounter As Short

        'set default to true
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
        ' Adjusting dates, posting when the employee is a manager and self-editing-only start
        ' False, unlike the rest, so they stay off for a supervisor or when security is off.
        Session("giELAllowAdjustDate") = False
        Session("giELPostWhenEmpIsMgr") = False
        Session("gi_ELAllowDescriptionEdit") = True
        Session("gi_ELAllow_RUD_EmpMNGR") = True
        Session("giELAdjustDateBeyondSystemSettings") = True
        Session("gi_ELShowMarkup") = True
        Session("gi_ELShowChargeAmount") = True
        Session("gi_ELShowCostAmount") = True
        Session("gi_ELShowCost") = True
        Session("gi_ELShowSubmitoptionswhensubmitingExpense") = True
        Session("gi_ELAllowApproveMyExpenseEntries") = True
        Session("gi_ELAllowApproveOwnTime") = True
        Session("giEL_SkipEmployeeControl") = True
        Session("giEL_ApplyPConEC") = True
        Session("giEL_SelfEditingOnly") = False

        'expense log will always be turned on at the front end due to PM CPE login
        If Session("gs_UserID").ToUpper = "SUPERVISOR" Then Exit Function

        ' Every slot starts at 1 so a permission missing from a short stored string counts as
        ' granted; the string "1" converts to the byte 1 under Option Strict Off.
        For nCounter = 0 To bSecurityTokens.Length - 1
            bSecurityTokens(nCounter) = "1"
        Next

        sSql = gf_GetSecuritySettings(10, UID, Session("cnGlobal"), True, False)
        ' An empty field would shift every later token by one position, so each "||" gets a 1 put
        ' in it. The replace runs three times because one pass skips overlapping pairs: "1|||0"
        ' becomes "1|1||0" after one pass and "1|1|1|0" after two.
        sSql = sSql.Replace("||", "|" & "1" & "|").Replace("||", "|" & "1" & "|").Replace("||", "|" & "1" & "|")

        Dim nPosition As Short

        ' Reads every second character, so values are taken as one character with single
        ' separators: "1|0|1" gives tokens 1, 0, 1 from positions 0, 2 and 4, with nPosition
        ' counting tokens from 0.
        For nCounter = 0 To Len(Trim(sSql)) - 1 Step 2

            Try
                ' Resets the slot to 1 first so that if the character cannot convert to a byte,
                ' the failed assignment below leaves the permission granted; past slot 38 both
                ' assignments throw and are swallowed, so extra fields are ignored.
                bSecurityTokens(nPosition) = ("1")
            Catch ex As Exception
            End Try

            Try
                bSecurityTokens(nPosition) = sSql.Substring(nCounter, 1)
            Catch ex As Exception
            End Try

            nPosition = nPosition + 1

        Next

        ' Tokens are applied only when security is switched on; otherwise the parsed values are
        ' dropped and the defaults stay.
        If Session("gb_SecurityOn") = True Then

            If bSecurityTokens(0) = False Then Session("giAllowToUseEL") = False
            If bSecurityTokens(1) = False Then Session("giELAllowUpdate") = False
            If bSecurityTokens(2) = False Then Session("giELAllowDelete") = False
            If bSecurityTokens(3) = False Then Session("giELAllowAddNew") = False
            ' Without the read-all-employees token the employee box is fixed to the user's own ID,
            ' and the employee list, filters link and view selector are hidden or disabled.
            If bSecurityTokens(4) = False Then
                Session("giELReadAllEmpData") = False
                txtEmpProj.Text = Session("gs_UserID")
                txtEmpProj.Enabled = False
                txtEmpProj.BackColor = Drawing.Color.AliceBlue
                lstcmbEmp1.Visible = False
                LnkEmpProjFilters.Visible = False
                cmbViewBy.Enabled = False
            End If
            ' Tokens 5 and 13 set their flags both ways because their defaults are False; most
            ' other tokens here can only clear a True default.
            If bSecurityTokens(5) = False Then Session("giELPostWhenEmpIsMgr") = False Else Session("giELPostWhenEmpIsMgr") = True
            If bSecurityTokens(6) = False Then Session("giELAllowPost") = False
            If bSecurityTokens(7) = False Then Session("giELAccesBillCol") = False
            If bSecurityTokens(9) = False Then Session("giELAllowRemb") = False
            If bSecurityTokens(10) = False Then Session("giELAllowMarkPaid") = False
            If bSecurityTokens(12) = False Then Session("giELAccesTopEval") = False
            If bSecurityTokens(13) = False Then
                Session("giELAllowAdjustDate") = False
            Else
                Session("giELAllowAdjustDate") = True
            End If
            ' A zero token 13 also clears the beyond-system-settings flag, which otherwise stays
            ' True.
            If bSecurityTokens(13) = False Then Session("giELAdjustDateBeyondSystemSettings") = False
            If bSecurityTokens(14) = False Then Session("gi_ELAllowBilledEdit") = False
            If bSecurityTokens(15) = False Then Session("gi_ELAllowPostedEdit") = False
            If bSecurityTokens(16) = False Then Session("giELAllowMemo") = False
            If bSecurityTokens(17) = False Then Session("giELAllowPrint") = False
            If bSecurityTokens(18) = False Then Session("gi_ELAllowDescriptionEdit") = False

            'Edit records of other employees token
            If bSecurityTokens(19) = False Then
                Session("gi_ELAllow_RUD_EmpMNGR") = False
            End If

            ' Runs after the token 4 block, so token 19 set to 1 brings back the view selector and
            ' employee list even when token 4 took them away; the text box stays locked.
            If bSecurityTokens(19) = 1 Then
                Session("gi_ELAllow_RUD_EmpMNGR") = True
                cmbViewBy.Enabled = True
                lstcmbEmp1.Visible = True
            End If

            If bSecurityTokens(20) = False Then Session("gi_ELShowSubmitoptionswhensubmitingExpense") = False
            If bSecurityTokens(21) = False Then Session("gi_ELAllowApproveMyExpenseEntries") = False
            ' Approving own time follows the same token as approving own expense entries.
            Session("gi_ELAllowApproveOwnTime") = Session("gi_ELAllowApproveMyExpenseEntries")

            ' With fewer than 5 paid users the employee-control skip is forced on; otherwise CBool
            ' of token 22 gives False only for 0.
            If gvi_NumOfPaidUsers < 5 Then
                Session("giEL_SkipEmployeeControl") = True
            Else
                Session("giEL_SkipEmployeeControl") = CBool(bSecurityTokens(22))
            End If

            ' For these display tokens only the value 1 means True; 0 or any other value turns the
            ' column off.
            If bSecurityTokens(24) = 1 Then
                Session("gi_ELShowMarkup") = True
            Else
                Session("gi_ELShowMarkup") = False
            End If
            If bSecurityTokens(25) = 1 Then
                Session("gi_ELShowChargeAmount") = True
            Else
                Session("gi_ELShowChargeAmount") = False
            End If
            If bSecurityTokens(26) = 1 Then
                Session("gi_ELShowCostAmount") = True
            Else
                Session("gi_ELShowCostAmount") = False
            End If
            If bSecurityTokens(27) = 1 Then
                Session("gi_ELShowCost") = True
            Else
                Session("gi_ELShowCost") = False
            End If

            If bSecurityTokens(34) = 1 Then
                Session("giEL_ApplyPConEC") = True
            Else
                Session("giEL_ApplyPConEC") = False
            End If

            If bSecurityTokens(35) = 1 Then
                Session("giEL_SelfEditingOnly") = True
            Else
                Session("giEL_SelfEditingOnly") = False
            End If


            ' A denied user gets the permission message, and Response.End stops the page here, so
            ' nothing after this call in the request runs.
            If Session("giAllowToUseEL") = False Then
                Response.Write(gs_SecurityPermissionMessage)
                Response.End()
            End If
        End If

    End Function

    ''' <summary>
    ''' Copies the Session flags from fp_GetExpenseLogUserSecurity onto the option checkboxes; with
    ''' security off the controls keep whatever state they already had.
    ''' </summary>
    Private Sub fp_SetExpenseLogUserSecurity()
        If Session("gb_SecurityOn") = True Then
            If Session("giELAllowPost") = False Then
                chkApproved.Enabled = False
            Else
                chkApproved.Enabled = True
            End If

            If Session("giELAccesBillCol") = False Then
                chkBillable.Enabled = False
            Else
                chkBillable.Enabled = True
            End If

            If Session("giELAllowRemb") = False Then
                chkReimb.Enabled = False
            Else
                chkReimb.Enabled = True
            End If

            If Session("giELAllowMarkPaid") = False Then
                chkPaid.Enabled = False
            Else
                chkPaid.Enabled = True
            End If

            If Session("giELAllowPost") = True Then
                chkApproved.Enabled = True
            Else
                chkApproved.Enabled = False
            End If

            ' Five flags joined by pipes in a fixed order (memo, billable column, reimbursable,
            ' mark paid, posted edit), each rendered as True or False, so client script that
            ' splits this value depends on that order.
            hdnSELOPtionalPanelSecurity.Value = Session("giELAllowMemo") & "|" & _
                                                Session("giELAccesBillCol") & "|" & _
                                                Session("giELAllowRemb") & "|" & _
                                                Session("giELAllowMarkPaid") & "|" & _
                                                Session("gi_ELAllowPostedEdit")
        End If
    End Sub

    ''' <summary>
    ''' On Error Resume Next means a failing statement is skipped and the next one runs, so a bad or
    ''' missing setting leaves the earlier value in place instead of stopping the page.
    ''' </summary>
    Private Sub fp_GetOtherSettings()
        On Error Resume Next
        Dim sSortOrder() As String
        Dim sList As String
        Dim sqlMode As String


        ' The upper-cased user ID is the per-user settings key; the grid sort is stored under "EL"
        ' plus this ID, the other preferences under the bare ID.
        sqlMode = UCase(Session("gs_UserID"))

        'get user's preference for sorting, and show vendors flags
        sList = gf_GetSettings(Session("cnGlobal"), "EL_GRID_SORTFLD", "ELDate", True, "EL" & sqlMode)

        'sort order by clause
        Session("EL_OrderByEL") = "ORDER BY " & sList & " "

        'get users preference for sorting by employee/project
        Session("EL_EmployeeListSortField") = gf_GetSettings(Session("cnGlobal"), "EL_EMP_SORTFLD", "EmployeeID", True, sqlMode)

        Session("EL_ProjectListSortField") = gf_GetSettings(Session("cnGlobal"), "EL_PROJ_SORTFLD", "ProjectID", True, sqlMode)

        Session("EL_ExpenseListSortField") = gf_GetSettings(Session("cnGlobal"), "EXPENSE_SORTFLD", "ExpID", True, sqlMode)

        ' CBool accepts text such as True, False or a number; a value it cannot convert raises an
        ' error, the statement is skipped, and the Session entry keeps its previous value.
        Session("ShowVendors") = CBool(gf_GetSettings(Session("cnGlobal"), "SHOW_VENDORS", "True", True, sqlMode))

        Session("RBAddNewModeEE") = CBool(gf_GetSettings(Session("cnGlobal"), "RETURN_NEW_MODE_EE", "False", True, sqlMode))

        'Get user's preference for which flavor of Eval Billables they want to use
        'Do it here in case the admin changes it on options
        System.Web.HttpContext.Current.Session("EVALTEBILLABLEHRSONLY") = False
        ' Any stored value other than "0" turns billable-only evaluation on.
        If gf_GetSettings(System.Web.HttpContext.Current.Session("cnGlobal"), "FRMTIMECARD_EVALTEBILLABLEHRSONLY", "0") = "0" Then
            System.Web.HttpContext.Current.Session("EVALTEBILLABLEHRSONLY") = False
        Else
            System.Web.HttpContext.Current.Session("EVALTEBILLABLEHRSONLY") = True
        End If


        ' Both limits default to 365 and are stored as the returned strings.
        Session("DATE_ENT_OLDER_EXP") = gf_GetSettings(Session("cnGlobal"), "FRMEXPLOG_ELDATELIMIT", "365")
        Session("DATE_ENT_GREATER_EXP") = gf_GetSettings(Session("cnGlobal"), "FRMEXPLOG_ELDATELIMITFORWARD", "365")

        'set our first day of week global
        Session("FirstDayOfWeek") = gf_ConvertWeekDayToNumber(gf_GetSettings(Session("cnGlobal"), "WEEK_WEEKBEGINDAY", Globalization.CultureInfo.CurrentCulture.DateTimeFormat.DayNames(0)))

        'get user's preference for weekends flag
        chkShowWeekends.Checked = CBool(gf_GetSettings(Session("cnGlobal"), "SEL_SHOW_WEEKENDS", "1", True, Session("gs_UserID").ToUpper))

        'get user preferences for display settings
        sList = gf_GetSettings(Session("cnGlobal"), "SEL_DisplaySettings", "0", True, sqlMode)
        ' Split with a string delimiter breaks only on the whole " .| " sequence, not on each
        ' character; the default "0" yields a single element, so the block below is skipped.
        sSortOrder = Split(sList, " .| ")
        If UBound(sSortOrder) > 2 Then
            '  0 = view
            '  1 = project or calendar option
            '  2 = branch this value passes in the boolean that specifies
            '      whether the user does or wants to see the projects selection
            '      in the options part of the form
            '  3 = not counting
            '  4 = not counting
            '  5 = postedTime detail and option checkbox
            cmbViewBy.SelectedIndex = sSortOrder(0)

            'if 5th element contains a bool then use it as the value for the preference option
            chkFilters.Checked = CBool(sSortOrder(5))


            ' Elements 6 to 8 are each read only when the list is long enough to hold them, so
            ' shorter stored lists leave those controls as they are.
            If UBound(sSortOrder) > 5 Then
                chkShowMemo.Checked = CBool(sSortOrder(6))
            End If

            If UBound(sSortOrder) > 6 Then
                chkMatchByName.Checked = CBool(sSortOrder(7))
            End If

            If UBound(sSortOrder) > 7 Then
                ' Element 8 equal to "0" selects units and sets the hidden amount value to 0; any
                ' other value selects amount and -1.
                If sSortOrder(8) = "0" Then
                    optUnits.Checked = True
                    optAmount.Checked = False
                    txtShowAmount.Value = 0
                Else
                    optAmount.Checked = True
                    optUnits.Checked = False
                    txtShowAmount.Value = -1
                End If

            End If
        End If


        '-system wide setting
        Session("DoNotShowTotalsSys") = CBool(gf_GetSettings(Session("cnGlobal"), "SHOW_TOTALS_SYS", "False"))


    End Sub

    ''' <summary>
    ''' Attaches client-side handlers and relies on giELAllowPrint already being in Session from the
    ''' security method.
    ''' </summary>
    Private Sub fp_ControlAttributes()

        ' Hidden through the visibility style, the calendar still renders and keeps its space, so
        ' client script can show it without a postback.
        Calendar1.Style.Add("visibility", "hidden")

        txtEmpProj.Attributes.Add("onkeyup", "javascript:GetItemsTE(this,'cmbViewBy',event,'false')")
        txtEmpProj.Attributes.Add("autocomplete", "off")
        txtEmpProj.Attributes.Add("onblur", "javascript:hideListboxGen('lstMatch','txtEmpProj')")

        'save button on top
        cmdSave.Attributes.Remove("onclick")
        lnkSave.Attributes.Remove("onclick")
        'back up the onclick
        '  this was adding the event twice so this should take care of it
        cmdSave.Attributes.Add("onclick", "javascript:return DisableSave();")
        lnkSave.Attributes.Add("onclick", "javascript:return DisableSave();")


        txtMemo.Attributes.Add("onchange", "javascript:txtMemoOnChangeEL(this);")
        txtMemo.Attributes.Add("onfocus", "javascript:txtMemoOnFocus(this);")
        txtMemo.Attributes.Add("onblur", "javascript:CleanStringMemoNotes(this);txtMemoOnBlur(this);")
        txtMemo.Attributes.Add("onkeyup", "javascript:CloseFloatingMemoBoxKeyUp(this,event);")
        chkReimb.Attributes.Add("onclick", "javascript:chkMoreOptionsOnChangeEL(this);")
        chkPaid.Attributes.Add("onclick", "javascript:chkMoreOptionsOnChangeEL(this);")
        chkELXtra.Attributes.Add("onclick", "javascript:chkMoreOptionsOnChangeEL(this);")
        chkBillable.Attributes.Add("onclick", "javascript:chkMoreOptionsOnChangeEL(this);")
        chkApproved.Attributes.Add("onclick", "javascript:chkMoreOptionsOnChangeEL(this);")
        chkCostIncludesPurchaseTax.Attributes.Add("onclick", "javascript:chkMoreOptionsOnChangeEL(this);")

        ' All three date dropdowns call the same validator with all three IDs, so changing any
        ' part rechecks the whole date.
        ddDay.Attributes.Add("onchange", "javascript:validateDates2('ddDay','ddMonth','ddYear')")
        ddMonth.Attributes.Add("onchange", "javascript:validateDates2('ddDay','ddMonth','ddYear')")
        ddYear.Attributes.Add("onchange", "javascript:validateDates2('ddDay','ddMonth','ddYear')")
        lnkToday.Attributes.Add("href", "javascript:ChangeDate2('ddDay','ddMonth','ddYear','today')")
        lnkNextDay.Attributes.Add("href", "javascript:ChangeDate2('ddDay','ddMonth','ddYear','next')")
        lnkPreviousDay.Attributes.Add("href", "javascript:ChangeDate2('ddDay','ddMonth','ddYear','previous')")

        'help
        cmdHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/simple_expense_log.htm','false');return false;")
        lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/simple_expense_log.htm','false')")

        'print reports
        If Session("giELAllowPrint") = True Then
            ' Only lnkPrintEL2 gets a print handler when printing is allowed; when it is not,
            ' lnkPrint and cmdPrint are disabled instead.
            lnkPrintEL2.Attributes.Add("onclick", "javascript:return PrintELReport('SimpleEL')")
        Else
            lnkPrint.Enabled = False
            cmdPrint.Enabled = False
        End If

        optAmount.Attributes.Add("onClick", "javascript:return ShowHideUnitCost('amount')")
        optUnits.Attributes.Add("onClick", "javascript:return ShowHideUnitCost('units')")


        ' new attachment controls
        ' workflow and workflow link, you can call a function to set these, i expect this will be 
        '   broken out so we can add workflow without adding attachments.
        lnkAttachFiles.Attributes.Add("onclick", "javascript:openFileAttachment(1);return false;")
        ' Handlers are attached while the links start hidden, so changing only the visibility
        ' style makes them usable.
        lnkAttachFiles.Style("visibility") = "hidden"

        ' this should drive the button hides
        lnkWorkFlow.Attributes.Add("onclick", "javascript:openWorkflow(1);return false;")
        lnkWorkFlow.Style("visibility") = "hidden"
        cmdWorkFlow.Attributes.Add("onclick", "javascript:openWorkflow(1);return false;")
        cmdWorkFlow.Style("visibility") = "hidden"
        cmdAttachFiles.Attributes.Add("onclick", "javascript:openFileAttachment(1);return false;")
        cmdAttachFiles.Style("visibility") = "hidden"

        ' for other options it members check the security in onload

    End Sub

End Class
