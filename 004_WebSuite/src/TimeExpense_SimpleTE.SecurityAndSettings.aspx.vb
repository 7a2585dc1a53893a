Imports System.Drawing
Imports Microsoft.VisualBasic.Strings
Imports com.WebSuite.app.web.business.AppDao

Partial Public Class TimeExpense_SimpleTE
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Loads time-card rights (group 8) and attachment menu rights (group 31) into Session flags.
    ''' It locks employee selection for users limited to their own time and ends the response for
    ''' users without time-card access. Every flag starts True, so a missing setting grants the
    ''' right.
    ''' </summary>
    Private Sub fp_GetTimeCardUserSecurity(ByVal UID As String)
        ' Purpose : Here we get/set all the time card security
        Dim iPos As Short 'position in the rights array
        Dim ii As Short 'loop counter
        Dim sSecurity As String = String.Empty


        'variables to hold security flags
        Dim b As Byte() = New Byte(38) {}


        'give everyone default right to use these options
        Session("giAllowToUseTC") = True
        Session("giTEAllowUpdate") = True
        Session("giTEAllowDelete") = True
        Session("giTEAllowAddNew") = True
        Session("giTERUDNUrTEs") = True
        Session("giAllowToApproveTEs") = True
        Session("giAllowBN_NB") = True
        Session("giTEAllowPrint") = True
        Session("giTEAdjustDateBeyondSystemSettings") = True
        Session("gi_TEAllowBilledEdit") = True
        Session("giTEAllowMemo") = True
        Session("gi_TEShowBill_CostRates") = True
        Session("gi_TEAllowPostedEdit") = True
        Session("gi_TEAllowDescriptionEdit") = True
        Session("gi_TEAllow_RUD_EmpMNGR") = True
        Session("gi_TEAllow_OT") = True
        Session("giTEAccesTopEval") = True
        Session("gi_TEAllowApproveOwnTime") = True
        Session("gi_ShowSubmitOptionsWhenSubmittingTime") = True  'Apply  ShowSubmitOptions In When Submittig Time
        Session("giTE_SkipEmployeeControl") = True
        ' This is kept in ViewState rather than Session, so it applies to this page only and lasts
        ' across its postbacks.
        ViewState("giTE_AllowCopyPaste") = True

        ' These two start off and are only ever turned on, from positions 34 and 35.
        Session("giTE_ApplyPConEC") = False
        Session("giTE_SelfEditingOnly") = False
        ' The supervisor leaves here with every default above in place. This skips the stored
        ' settings, the access check and the attachment menu rights below. ToUpper makes the match
        ' case-insensitive.
        If Session("gs_UserID").ToUpper = "SUPERVISOR" Then Exit Sub

        'Initialize all security settings to true
        ' make sure the fields are ZERO based, do not use NULL values
        For ii = 0 To b.Length - 1
            ' The string "1" converts to the number 1, not its character code, so the If b(n) = 0
            ' tests compare plain 0/1 values.
            b(ii) = "1"
        Next ii


        '1) Get/Set 5 attributes for T&E Status
        sSecurity = mdlGProc.gf_GetSecuritySettings(8, UID, Session("cnGlobal"), True, False)

        '2) Read from the database records till the Zero position
        '           Position     Security Description
        '	0		00		Allow to use Time cards
        '	1		01		Allow to update time cards
        '	2		02		Allow to delete time cards
        '	3		03		Allow to add new time cards
        '           4       04      Select only User as employee if you cannot see others T&E (RU)
        '           5       05      Not Used
        '           6       06      Allow to approve time cards
        '           7       07      Allow to BN NB time cards
        '           8       08      Not Used
        '           9       09      Access To TE Top Eval
        '           10      10      Allow to print timing report in time cards
        '           11      11      Allow Copy Paste Hrs In Simple Time Card
        '           12      12      AdjustDateBeyondSystemSettings 
        '           13      13      Allow to Edit Submitted Timecards (See Billed Security Settings below)
        '           14      14      Allow To See Per diem Allowed (Full Security Settings below)
        '           15      15      Show Hours and Cost Rates
        '           16      16      Allow To Edit Posted Timecards(Use Billed Security Settings below )
        '           17      17      Allow To Edit Description If Posted(Must be used with Allow To Edit Posted Timecards(16) security setting)
        '           18      18      Read/Update/Delete Time Of Managed Employees
        '           19      19      Access To Over Time Settings
        '           20      20      Show SubmitOptions in When Submittig Time
        '           21      21      Allow Employee To Approve Own Time
        '           22      22      Skip Employee Control
        '34. Allow To Skip Employee Control With PC selection
        '35. Allow To View and Edute Own Time Only


        sSecurity = sSecurity.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
        ' Empty fields mean allowed, so each "||" gets a 1. Replace matches do not overlap, so one
        ' pass fills only every other empty field in a run: "|||" becomes "|1||" after one pass
        ' and "|1|1|" after two. Three passes fill runs of up to seven empty fields; a longer run
        ' keeps an empty field.
        If Left(sSecurity, 1) = "|" Then
            ' Mid drops the first and last character, which assumes the string also ends with "|":
            ' "|1|0|1|" becomes "1|0|1". The loop then reads indexes 0, 2, 4, so every field must
            ' be exactly one character. A longer field shifts every later position.
            sSecurity = Mid(sSecurity, 2, sSecurity.Length - 2)
        End If
        'Now save Position and Right from sSecurity to bRights()
        For ii = 0 To Len(Trim(sSecurity)) - 1 Step 2
            'first may add missing "fields" to the bRights() array
            Try
                ' Setting 1 first keeps the default when the next Substring or its conversion to
                ' Byte fails on a non-digit character. The Catch also drops fields beyond the 39
                ' array slots.
                b(iPos) = "1"
            Catch

            End Try
            Try
                b(iPos) = sSecurity.Substring(ii, 1)
            Catch


            End Try
            ' iPos advances even when an assignment failed, so positions stay aligned with the
            ' field order.
            iPos += 1
        Next

        'now turn security on/off for each option
        If Session("gb_SecurityOn") = True Then

            '0.   Allow To Use Time Cards
            If b(0) = 0 Then Session("giAllowToUseTC") = False

            '1.   Allow To Update Time Cards
            If b(1) = 0 Then Session("giTEAllowUpdate") = False

            '2.   Allow To Delete Time Cards
            If b(2) = 0 Then Session("giTEAllowDelete") = False
            '3.   Allow To Add New Time Cards
            If b(3) = 0 Then Session("giTEAllowAddNew") = False

            ' 4.   Select only User as employee if he cannot see others' T&E (RU)
            '  If True then select only User as employee
            If b(4) = 0 Then
                Session("giTERUDNUrTEs") = False

                txtEmpProj.Text = Session("gs_UserID")
                txtEmpProj.Enabled = False
                txtEmpProj.BackColor = Color.AliceBlue
                lstcmbEmp1.Visible = False
                LnkEmpProjFilters.Visible = False
                cmbViewBy.Enabled = False
            End If

            '6.   Allow To Approve Time Cards
            If b(6) = 0 Then Session("giAllowToApproveTEs") = False
            '7.   Allow To Submitt Apprvd And BN NB Time Cards
            'If True then show Allow to Submitt Apprvd And BN NB Time Cards
            If b(7) = 0 Then Session("giAllowBN_NB") = False

            '9.   Access To TE Top Eval
            If b(9) = 0 Then Session("giTEAccesTopEval") = False
            '10.  Show Report in Time Cards
            ' if True then allow user to see view report in Time & Expense entery
            If b(10) = 0 Then
                Session("giTEAllowPrint") = False

            End If


            '11. Allow Copy Paste Hrs In Simple Time Card
            '         If True then allow user to see Copy Paste Days In Simple Time Card
            If b(11) = 0 Then

                Me.ViewState("giTE_AllowCopyPaste") = False

            End If

            'Security 12
            If b(12) = 0 Then Session("giTEAdjustDateBeyondSystemSettings") = False

            'Security 13
            If b(13) = 0 Then Session("gi_TEAllowBilledEdit") = False

            'Security 14
            If b(14) = 0 Then Session("giTEAllowMemo") = False
            'Security 15
            If b(15) = 0 Then Session("gi_TEShowBill_CostRates") = False

            'Security 16
            If b(16) = 0 Then Session("gi_TEAllowPostedEdit") = False

            'Security 17
            If b(17) = 0 Then Session("gi_TEAllowDescriptionEdit") = False
            'Security 18
            If b(18) = 0 Then Session("gi_TEAllow_RUD_EmpMNGR") = False
            ' This runs after the position 4 block, so managing employees re-enables the view-by
            ' list and the list image even for a user limited to their own time. txtEmpProj stays
            ' locked to their ID and the filter link stays hidden.
            If b(18) = 1 Then
                Session("gi_TEAllow_RUD_EmpMNGR") = True
                'Show viewby choice
                cmbViewBy.Enabled = True
                lstcmbEmp1.Visible = True
            End If
            'Security 19
            If b(19) = 0 Then Session("gi_TEAllow_OT") = False

            '20. Apply  ShowSubmitOptions In When Submittig Time

            If b(20) = 0 Then Session("gi_ShowSubmitOptionsWhenSubmittingTime") = False


            'Security 21
            If b(21) = 0 Then Session("gi_TEAllowApproveOwnTime") = False

            'Security 22
            If TimeLockRegLic.gvi_NumOfPaidUsers < 5 Then
                ' With fewer than 5 paid users, position 22 is ignored and employee control is
                ' always skipped. Otherwise any nonzero byte turns it on.
                Session("giTE_SkipEmployeeControl") = True
            Else
                Session("giTE_SkipEmployeeControl") = (CBool(b(22)))
            End If

            'Security 34
            If b(34) = 1 Then Session("giTE_ApplyPConEC") = True

            ' Every byte starts at 1 and only positions present in the stored string are
            ' overwritten. A string with fewer than 36 fields therefore leaves b(34) and b(35) at
            ' 1 and turns both flags on. For example, 23 stored fields give giTE_ApplyPConEC =
            ' True and giTE_SelfEditingOnly = True.
            If b(35) = 1 Then Session("giTE_SelfEditingOnly") = True
        End If
        ' We only deny access did not allow access to the entire time cards
        ' To make sure of additional security checks in the future
        If Session("giAllowToUseTC") = False Then
            ' Only position 0 can stop the page. When gb_SecurityOn is not True this flag stays
            ' True. Response.End ends the request here, so the attachment rights are never read
            ' for a user without access.
            Response.Write(mdlGProc.gs_SecurityPermissionMessage)
            Response.End()
        End If


        '--------------------------------------------------------------------------------------------------
        'Files attachment Menu Security

        'Security settings for file attachment menu item in Time and expense entry attachment menu
        ' This will make sure the attachment menu is displayed in specified security settings
        ' The values in Array are used to hide/show these Atachment Menu Items inside the TimeExpenseEntry.aspx
        ' pointed by the link button TSAttachmentMenu
        '1. Get all the defaults for first 5 attachment menu items for file attachment (1 if allowed, 0 if denied)
        Dim c As Byte() = New Byte(4) {}
        ' There are five slots, and fields past the fifth are dropped by the Catch below. Unlike
        ' the time-card flags, these apply whether or not gb_SecurityOn is set.
        ' gi_AllowProjectControl is never set True here, so it keeps its session value when both
        ' positions are 1.
        For ii = 0 To c.Length - 1
            c(ii) = "1"
        Next ii

        'Get the settings
        sSecurity = mdlGProc.gf_GetSecuritySettings(31, UID, Session("cnGlobal"), True, False)
        sSecurity = sSecurity.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
        If Left(sSecurity, 1) = "|" Then
            sSecurity = Mid(sSecurity, 2, sSecurity.Length - 2)
        End If

        ' iPos is shared with the first parse and must restart at 0.
        iPos = 0
        For ii = 0 To Len(Trim(sSecurity)) - 1 Step 2
            'first may add missing "fields" to the bRights() array
            Try
                c(iPos) = "1"
            Catch

            End Try
            Try
                c(iPos) = sSecurity.Substring(ii, 1)
            Catch

            End Try
            iPos = iPos + 1
        Next

        'Security 0
        If c(0) = 0 Then Session("gi_AllowProjectControl") = False

        ' Current project
        ' This is used to show/hide inside file attachment menu item CurrectProject.aspx
        'Security 1
        If c(1) = 0 Then Session("gi_AllowProjectControl") = False



        '------------------------------------------------------------------------------------------- -
    End Sub


    ''Handles saving/restoring Time Card settings 
    Public Sub fp_GetOtherSettings()
        ' Any failing read or conversion skips only that statement, so the session value or
        ' control keeps what it had. For example, a stored value CBool cannot read leaves the
        ' previous flag.
        On Error Resume Next

        Dim lsUID As String = UCase(Session("gs_UserID"))
        '21. View definition
        Dim aValues As String() = Nothing
        '22. Get user settings
        Dim sValue As String = String.Empty


        ' We need to surround all Session variables with radio/check boxes with 'if' condition
        ' The reason is the default settings in the page are used after return from page reports, etc.


        'Sort employees
        Session("TCWV_EmployeeListSortField") = mdlGProc.gf_GetSettings(Session("cnGlobal"), "TCWV_EMP_SORTFLD", _
            "EmployeeID", True, lsUID)

        'Grid sort order
        sValue = mdlGProc.gf_GetSettings(Session("cnGlobal"), "TCWV_GRD_SORTFLD", _
            "ASC", True, lsUID)
        Session("TCWV_GridSortOrder") = sValue

        'Sort projects by descending 
        Session("TCWV_ProjectListSortField") = mdlGProc.gf_GetSettings(Session("cnGlobal"), "TCWV_PROJ_SORTFLD", _
            "ProjectID", True, lsUID)
        'Sort activitiess by descending 
        Session("TCWV_ActivityListSortField") = mdlGProc.gf_GetSettings(Session("cnGlobal"), "TCWV_ACTIVITY_SORTFLD", _
            "ActivityID", True, lsUID)



        '15. Show Vendors
        Session("ShowVendors") = CBool(mdlGProc.gf_GetSettings(Session("cnGlobal"), "TCWV_SHOW_VENDORS", "True", True, _
                lsUID))

        '16. Return To Add New Mode With Delete or Save
        Session("RBAddNewModeTE") = CBool(mdlGProc.gf_GetSettings(Session("cnGlobal"), "RETURN_NEW_MODE_TE", _
            "True", True, lsUID))

        '24. show Bill Hrs TextBox 
        Session("ShowBHrs") = CBool(mdlGProc.gf_GetSettings(Session("cnGlobal"), "SHOW_B_HRS", _
        "False", False, ""))
        ' Visibility hidden keeps the text box's space in the layout, while display none removes
        ' the label's space.
        If Session("ShowBHrs") = False Then
            txtBHrs.Style("visibility") = "hidden"
            lblBHrs.Style("display") = "none"
        Else
            txtBHrs.Style("visibility") = "visible"
            lblBHrs.Style("display") = "block"
        End If


        '6. Do not show all totals 
        Session("DoNotShowTotalsSys") = CBool(mdlGProc.gf_GetSettings(Session("cnGlobal"), "SHOW_TOTALS_SYS", _
        "False", False, ""))



        '15. Maximum number of records in time & Expense Entry PROCESSING WINDOW forms
        Session("MaximumRecords") = mdlGProc.gf_GetSettings(Session("cnGlobal"), "MAX_RECORDS", _
            Session("MaximumRecords"), False, "")

        '?? Use Project Control Only in Simple Time Card
        Session("UseProjectCtrl") = True

        '13. First Day Of Week 
        Session("FirstDayOfWeek") = mdlGProc.gf_ConvertWeekDayToNumber(mdlGProc.gf_GetSettings(Session("cnGlobal"), _
            "WEEK_WEEKBEGINDAY", Globalization.CultureInfo.CurrentCulture.DateTimeFormat.DayNames(0), False, ""))

        'ON SimpleTimeCArd
        '27. Minimum time increment
        Session("MinTimeIncrement") = mdlGProc.gf_ConvertUSNumToGlobalDecimal(mdlGProc.gf_GetSettings( _
            Session("cnGlobal"), "FRMTIMECARD_TIMEINCR", "0.25", False, ""))

        'The most (n) back that Data Can Be Entered For Time Card Entry
        Session("DATE_ENT_OLDER") = mdlGProc.gf_GetSettings(Session("cnGlobal"), "FRMTIMECARD_TEDATELIMIT", "365", _
            False, "")

        'The most (n) forward that Data Can Be Entered For Time Card Entry
        ' If empty "", all the way in the future or 365 days
        Session("DATE_ENT_GREATER") = mdlGProc.gf_GetSettings(Session("cnGlobal"), "FRMTIMECARD_TEDATELIMITFORWARD", "365", _
            False, "")

        'Show Weekends
        Session("ShowWeekEnds") = CBool(mdlGProc.gf_GetSettings(Session("cnGlobal"), "SHOW_WEEKENDS", "1", True, _
            Session("gs_UserID").ToUpper))
        ' CBool accepts "True"/"False" and numeric text alike, so the default "1" reads as True
        ' and "0" as False.
        chkShowWeekends.Checked = Session("ShowWeekEnds")

        ' Don't Show Weekends
        Session("GlobalShowWeekends") = CBool(mdlGProc.gf_GetSettings(Session("cnGlobal"), _
            "GLOBAL_SHOW_WEEKENDS", "True", False, ""))

        'SortRecentProjectInSTC
        ' Give first option of the Sort Project by oldest/newest projects at timesheet settings
        Session("SortRecentProjectInSTC") = CBool(mdlGProc.gf_GetSettings(Session("cnGlobal"), _
            "GLOBAL_SORTPROJECTID_STC", "0", False, ""))


        'Show Start Stop
        Session("SHOW_START_STOP") = CBool(mdlGProc.gf_GetSettings(Session("cnGlobal"), _
            "SHOW_START_STOP", "0", True, lsUID))

        'AllowNegativeTimeInTE
        Session("AllowNegTE") = CBool(mdlGProc.gf_GetSettings(Session("cnGlobal"), _
           "FRMTIMECARD_ALLOW_NEGATIVE_ENTRY", "0", False, ""))

        '1, Selected Employee  
        '2. View by 
        '3. View Project
        '4. Expand/Contract
        '5. showBill
        '6. showCost
        '7. show Po Qty  
        '6. showBC Item 
        '7  Show Memos  
        '8. Show Filters   
        '9. Match By Name
        sValue = mdlGProc.gf_GetSettings(Session("cnGlobal"), _
            "TCST_DisplaySettings", "0", True, lsUID)

        ' The separator is the whole string " .| ", not each character. The default "0" splits
        ' into one part, so nothing below is applied. The parts used are 0 view by, 5 filters, 6
        ' show memo and 7 match by name.
        aValues = Split(sValue, " .| ")
        ' With four or five parts, aValues(5) does not exist; the error is passed over and
        ' chkFilters keeps its state. A view-by index outside the list is passed over the same
        ' way. Parts 6 and 7 are optional so shorter saved strings still load.
        If UBound(aValues) > 2 Then
            '17. View by
            cmbViewBy.SelectedIndex = CInt(aValues(0))

            '8.show Filters
            chkFilters.Checked = CBool(aValues(5))

            'Optimistic
            ' if we added more records to the array, since we need to signoff may not yet available
            ' 9. Show Memo
            If UBound(aValues) > 5 Then chkShowMemo.Checked = CBool(aValues(6))
            ' 10. Match By Name
            If UBound(aValues) > 6 Then chkMatchByName.Checked = CBool(aValues(7))

        End If

    End Sub

    ''' <summary>
    ''' Wires client-side script onto the page's controls and picks the save-button check from the
    ''' UseCustomJSValidation app settings.
    ''' </summary>
    Private Sub fp_ControlAttributes()
        '------------------------------------------------------------------------------
        'fp_ControlAttributes-  Add controls' attributes here
        '------------------------------------------------------------------------------

        'Hide calendar tool
        Me.Calendar1.Style.Add("visibility", "hidden")


        'list box messages
        Me.txtEmpProj.Attributes.Add("onkeyup", "javascript:GetItemsTE(this,'cmbViewBy',event,'false')")
        ' Stops the browser's own suggestion list from covering the lstMatch list.
        Me.txtEmpProj.Attributes.Add("autocomplete", "off")
        Me.txtEmpProj.Attributes.Add("onblur", "javascript:hideListboxGen('lstMatch','txtEmpProj')")

        '//Must set these session variables here, since they have to be pre-
        '//set by the time we instantiate MethodBrowse
        Session("UseCustomJSValidation") = False
        ' These are reset on every call so a value from an earlier request in the session is not
        ' reused when the config key is gone or false.
        Session("UseCustomJSValidationHoursLimit") = ""

        ' A missing or false key wires DisableSave, and a true key wires CalcColumnTotals with the
        ' hours limit. A value that CBool or CInt cannot read throws, as this method has no error
        ' handler.
        If Not System.Configuration.ConfigurationManager.AppSettings.Item("UseCustomJSValidation") Is Nothing Then
            Dim MaxHoursLimit As Integer = 100

            If CBool(System.Configuration.ConfigurationManager.AppSettings.Item("UseCustomJSValidation")) = True Then
                'check if in addition to the boolean value, we have an hours limit assigned
                'As of 2013.03 will use a default of 100hrs, unless specified otherwise in the web.config file

                Session("UseCustomJSValidation") = True
                If Not System.Configuration.ConfigurationManager.AppSettings.Item("UseCustomJSValidationHoursLimit") Is Nothing Then
                    MaxHoursLimit = CInt(System.Configuration.ConfigurationManager.AppSettings.Item("UseCustomJSValidationHoursLimit"))
                    ' This stays "" when no limit key is given, although the script then uses 100.
                    Session("UseCustomJSValidationHoursLimit") = MaxHoursLimit
                End If

                ' The limit is written into the script as a literal, e.g.
                ' CalcColumnTotals('gridTESimple',100).
                Me.cmdSave.Attributes.Add("onclick", "javascript:return CalcColumnTotals('gridTESimple'," & MaxHoursLimit & ");")
                Me.lnkSave.Attributes.Add("onclick", "javascript:return CalcColumnTotals('gridTESimple'," & MaxHoursLimit & ");")

            Else

                Me.cmdSave.Attributes.Remove("onclick")
                Me.lnkSave.Attributes.Remove("onclick")

                Me.cmdSave.Attributes.Add("onclick", "javascript:return DisableSave();")
                Me.lnkSave.Attributes.Add("onclick", "javascript:return DisableSave();")

            End If

        Else

            Me.cmdSave.Attributes.Add("onclick", "javascript:return DisableSave();")
            Me.lnkSave.Attributes.Add("onclick", "javascript:return DisableSave();")

        End If

        'work flow
        Me.lnkWorkFlow.Attributes.Add("onclick", "javascript:openWorkflow(2);return false;")
        ' The return false after each script call stops the button's postback.
        Me.lnkWorkFlow.Style("visibility") = "hidden"
        Me.cmdWorkFlow.Attributes.Add("onclick", "javascript:openWorkflow(2);return false;")
        Me.cmdWorkFlow.Style("visibility") = "hidden"

        'open attach files
        Me.lnkAttachFiles.Attributes.Add("onclick", "javascript:openFileAttachment(2);return false;")
        Me.lnkAttachFiles.Style("visibility") = "hidden"
        Me.cmdAttachFiles.Attributes.Add("onclick", "javascript:openFileAttachment(2);return false;")
        Me.cmdAttachFiles.Style("visibility") = "hidden"

        ' memo box calls
        txtMemo.Attributes.Add("onchange", "javascript:txtMemoOnChange(this);")
        txtMemo.Attributes.Add("onfocus", "javascript:txtMemoOnFocus(this);")
        ' CleanStringMemoNotes runs before txtMemoOnBlur.
        txtMemo.Attributes.Add("onblur", "javascript:CleanStringMemoNotes(this);txtMemoOnBlur(this);")
        txtMemo.Attributes.Add("onkeyup", "javascript:CloseFloatingMemoBoxKeyUp(this,event);")

        'checkboxes
        chkBillable.Attributes.Add("onclick", "javascript:chkOnClickSTCMoreOptions();")
        chkXtra.Attributes.Add("onclick", "javascript:chkOnClickSTCMoreOptions();")
        chkOT.Attributes.Add("onclick", "javascript:chkOnClickSTCMoreOptions();")
        txtBHrs.Attributes.Add("onchange", "javascript:chkOnClickSTCMoreOptions();")

        'validate numbers
        txtBHrs.Attributes.Add("onblur", "javascript:IsNumeric2(this);")
        ' Returning the result lets NumericOnly cancel a key press.
        txtBHrs.Attributes.Add("onkeypress", "javascript:return NumericOnly(event);")

        'changedate
        ddDay.Attributes.Add("onchange", "javascript:validateDates2('ddDay','ddMonth','ddYear');")
        ddMonth.Attributes.Add("onchange", "javascript:validateDates2('ddDay','ddMonth','ddYear');")
        ddYear.Attributes.Add("onchange", "javascript:validateDates2('ddDay','ddMonth','ddYear');")

        '-------------------------------------------------------------------------------
        Me.lnkToday.Attributes.Add("href", "javascript:ChangeDate2('ddDay','ddMonth','ddYear','today');")
        Me.lnkNextDay.Attributes.Add("href", "javascript:ChangeDate2('ddDay','ddMonth','ddYear','next');")
        Me.lnkPreviousDay.Attributes.Add("href", "javascript:ChangeDate2('ddDay','ddMonth','ddYear','previous');")
        '-------------------------------------------------------------------------------

        'Check valid date range  Copy Paste
        ddCopyPasteDay.Attributes.Add("onchange", "javascript:validateDates2('ddCopyPasteDay','ddCopyPasteMonth','ddCopyPasteYear');")
        ddCopyPasteMonth.Attributes.Add("onchange", "javascript:validateDates2('ddCopyPasteDay','ddCopyPasteMonth','ddCopyPasteYear');")
        ddCopyPasteYear.Attributes.Add("onchange", "javascript:validateDates2('ddCopyPasteDay','ddCopyPasteMonth','ddCopyPasteYear');")
        '-------------------------------------------------------------------------------
        'help
        Me.lnkHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/simple_time_card.htm','false'); return false;")
        Me.cmdHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/simple_time_card.htm','false'); return false;")

        'print report button
        If Session("giTEAllowPrint") = True Then
            ' The flag comes from fp_GetTimeCardUserSecurity. If it was never set it is Nothing,
            ' which does not equal True, so the print controls are disabled.
            Me.lnkPrintSV2.Attributes.Add("onclick", "javascript:return PrintTEReport('SimpleTE','TC1');")
        Else
            Me.lnkPrint.Enabled = False
            Me.cmdPrint.Enabled = False
        End If


    End Sub


End Class
