' Lets a user file a personal time off request for an employee, name an approver, and see that
' employee's approved vacation, sick and compensatory hours over a chosen period. On the first
' request the page checks the session and PTO access, loads the user's PTO rights into ViewState,
' builds the employee lookup table, sets the date dropdowns and computes usage. The rights that
' fp_getUserSecurityPTO stores in ViewState are read later by fp_FillEmployeeID,
' ff_IsEmployeeAllowed, fp_ImplementSecurities, fp_PrintReport and the popup URLs, so it must run
' before any of them. Sending a request inserts a PTORequests row and writes a workflow entry. It
' may also store an in-app message and send an email, then shows a confirmation panel whose Yes
' button opens a separate email window.
Option Strict Off
Imports System.Data.OleDb

Partial Class PTO_PTORequest
    Inherits System.Web.UI.Page


    '''''''''''''''''''''''''''''''''''''''''''''''''''''
    ''''''' Form Events
    '''''''''''''''''''''''''''''''''''''''''''''''''''''
    Private Emponly As Boolean = False

    ''' <summary>
    ''' Both guards below run on every request, postbacks included, and stop the response with
    ''' Response.End before any control is touched, because everything after them reads session
    ''' values.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' A Session("ID") that differs from the current SessionID is treated as an expired
        ' session, so only the timeout message is sent back.
        If (Session("ID") <> Session.SessionID) Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If

        ' ''user is not valid redirect and show access denied
        If Session("MainSecurity_PTO") = False Then
            ' Users without the main PTO permission get only the permission message; nothing after
            ' this point runs for them.
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If

        ' Reset on every load; the From list popup's client script sets it to 1, and txtEmpFrom's
        ' onfocus posts back only while it is 1, so at most one such postback follows each popup.
        HiddenField1.Value = 0
        gp_AddGlobalClientVar(Me.Page)
        ' First-request setup. The order matters: the dropdowns must be filled before
        ' SelectedValue is assigned, rights must be in ViewState before the employee filter is
        ' built, and the usage dropdowns must be set before GetPTOUsageInfo reads them.
        If Not Me.Page.IsPostBack() Then
            '' time off request period from
            gp_FillDateDropdowns(ddTimeOffMonthFrom, ddTimeOffDayFrom, ddTimeOffYearFrom, True)
            '' time off request period to
            gp_FillDateDropdowns(ddTimeOffMonthTo, ddTimeOffDayTo, ddTimeOffYearTo, True)

            ' The usage range dropdowns are filled like the time off ones, so
            ' fp_FillPTOUsageDatedd can later write any year that falls in their range into them.
            gp_FillDateDropdowns(ddUsageMonthFrom, ddUsageDayFrom, ddUsageYearFrom, True)
            gp_FillDateDropdowns(ddUsageMonthTo, ddUsageDayTo, ddUsageYearTo, True)

            ' Writes the six giPTO_ rights into ViewState; fp_ImplementSecurities and
            ' fp_FillEmployeeID both read them.
            fp_getUserSecurityPTO()

            ' Ends the response when the read right is off, so the lookup table is never built for
            ' such a user.
            fp_ImplementSecurities()

            ' Index 4 is the default usage period; both New handlers reset to the same index, so
            ' the selection depends on the item order in the markup.
            ddPTOPeriod.SelectedIndex = 4

            ' Builds the employee filter and caches the lookup table in Session("PTOTableAjax"),
            ' which the client-side autocomplete reads.
            Call fp_FillEmployeeID()

            gp_SetDDmonthDDdayLocation(ddTimeOffMonthFrom, ddTimeOffDayFrom)
            gp_SetDDmonthDDdayLocation(ddTimeOffMonthTo, ddTimeOffDayTo)

            ' fp_save parses this date, stores it as DateRequested and compares it with the
            ' closing date.
            txtDate.Text = Now.ToShortDateString()

            '' time off request period from
            ddTimeOffMonthFrom.SelectedValue = Today.Month()
            ' Both ends of the time off range default to today, so GetPTOUsageInfo counts one
            ' weekday on a weekday and zero on a weekend, giving zero hours on a weekend.
            ddTimeOffDayFrom.SelectedValue = Today.Day()
            ddTimeOffYearFrom.SelectedValue = Today.Year()
            '' time off request period to
            ddTimeOffMonthTo.SelectedValue = Today.Month()
            ddTimeOffDayTo.SelectedValue = Today.Day()
            ddTimeOffYearTo.SelectedValue = Today.Year()

            ' Must run before GetPTOUsageInfo, which reads the usage range from the dropdowns this
            ' sets.
            fp_FillPTOUsageDatedd()

            ' No employee is chosen yet, so this takes the branch that zeros the usage boxes and
            ' then multiplies zero daily hours by the weekday count.
            GetPTOUsageInfo()

            gp_MessageAlert(10, Me.Page, False)

            ' The checkbox caption uses the session's custom employee label, pluralised with an
            ' added "s".
            chkShowEmployeesOnly.Text = "Show " & Session("gs_Employee_CusLabels_0") & "s Only"

        End If
    End Sub

    ''' <summary>
    ''' Turns the usage period choice into a From/To date pair and writes it into the usage
    ''' dropdowns. The date panels and calendar images stay disabled unless the period is CUSTOM.
    ''' Each preset computes both dates itself, and the write-back at the end then overwrites
    ''' whatever the dropdowns held.
    ''' </summary>
    Private Sub fp_FillPTOUsageDatedd()
        Dim ldt_From As DateTime
        Dim ldt_To As DateTime
        Dim li_SubDay As Integer
        Dim ls_Period As String

        pnlDateFrom.Enabled = False
        pnlDateTo.Enabled = False
        ImgCalendarUsageFrom.Visible = False
        ImgCalendarUsageTo.Visible = False

        ' Upper-casing makes the Case labels match the dropdown values whatever their case.
        ls_Period = ddPTOPeriod.SelectedValue.ToString.ToUpper
        Select Case ls_Period
            ' ALL sets the dropdowns directly to 1 Jan 1970 through 1 Jan of next year; the
            ' write-back at the end skips ALL, so these values stay.
            Case "ALL"
                '' date from
                ddUsageDayFrom.SelectedValue = 1
                ddUsageMonthFrom.SelectedValue = 1
                ddUsageYearFrom.SelectedValue = 1970
                '' date to
                ddUsageDayTo.SelectedValue = 1
                ddUsageMonthTo.SelectedValue = 1
                ddUsageYearTo.SelectedValue = Today.Year + 1
            Case "THIS MONTH"
                ' Month start is found by subtracting day-of-month minus one: on 18 March,
                ' li_SubDay is 17, From becomes 1 March, and To is 1 April minus one day, which is
                ' 31 March.
                ldt_From = Now.ToString
                ldt_To = Now.ToString

                li_SubDay = Val(DatePart(DateInterval.Day, ldt_From)) - 1
                ldt_From = DateAdd(DateInterval.Day, -1 * li_SubDay, ldt_From)

                ldt_To = DateAdd(DateInterval.Month, 1, ldt_From)
                ldt_To = DateAdd(DateInterval.Day, -1, ldt_To)
            Case "LAST MONTH"
                ' The same steps start one month back. On 31 March, DateAdd gives the last day of
                ' February, so From becomes 1 Feb and To is the last day of February.
                ldt_From = DateAdd(DateInterval.Month, -1, Now).ToString
                ldt_To = DateAdd(DateInterval.Month, -1, Now).ToString

                li_SubDay = Val(DatePart(DateInterval.Day, ldt_From)) - 1
                ldt_From = DateAdd(DateInterval.Day, -1 * li_SubDay, ldt_From)

                ldt_To = DateAdd(DateInterval.Month, 1, ldt_From)
                ldt_To = DateAdd(DateInterval.Day, -1, ldt_To)
            Case "AS OF LAST MONTH"
                ' From is fixed at 1 Jan 1970 (day, month, year argument order, as in the CUSTOM
                ' branch). To is the last day of the month before the current one.
                ldt_From = gf_ConvertDateToString("1", "1", "1970")

                ldt_To = DateAdd(DateInterval.Month, -1, Now).ToString
                li_SubDay = Val(DatePart(DateInterval.Day, ldt_To)) - 1
                ldt_To = DateAdd(DateInterval.Day, -1 * li_SubDay, ldt_To)
                ldt_To = DateAdd(DateInterval.Month, 1, ldt_To)
                ldt_To = DateAdd(DateInterval.Day, -1, ldt_To)
            Case "THIS YEAR TO DATE"
                ' Subtracting DayOfYear minus one lands on 1 January: on 18 March, DayOfYear is
                ' 77, so 76 days are subtracted.
                ldt_From = DateAdd(DateInterval.Day, -Today.DayOfYear + 1, Today)
                ldt_To = Now.ToShortDateString
            Case "THIS YEAR"
                ldt_From = DateAdd(DateInterval.Day, -Today.DayOfYear + 1, Today)
                ' 1 January plus twelve months minus one day is 31 December of the same year.
                ldt_To = DateAdd(DateInterval.Month, 12, ldt_From)
                ldt_To = DateAdd(DateInterval.Day, -1, ldt_To)
            Case "THIS FISCAL YEAR TO DATE"
                ' The fiscal start is taken as stored in the session and is not moved to the
                ' current year. With a start of 1 July, the full fiscal year branch ends on 30
                ' June of the following year.
                ldt_From = Session("gs_CoFYBeginDate")
                ldt_To = Now.ToShortDateString
            Case "THIS FISCAL YEAR"
                ldt_From = Session("gs_CoFYBeginDate")
                ldt_To = DateAdd(DateInterval.Month, 12, ldt_From)
                ldt_To = DateAdd(DateInterval.Day, -1, ldt_To)
            Case "LAST 2 MONTHS"
                ' Same as LAST MONTH, with From then moved back one more month. On 18 March this
                ' gives 1 January to the last day of February, so the current month is not
                ' included.
                ldt_From = DateAdd(DateInterval.Month, -1, Now).ToString
                ldt_To = DateAdd(DateInterval.Month, -1, Now).ToString

                li_SubDay = Val(DatePart(DateInterval.Day, ldt_From)) - 1
                ldt_From = DateAdd(DateInterval.Day, -1 * li_SubDay, ldt_From)

                ldt_To = DateAdd(DateInterval.Month, 1, ldt_From)
                ldt_To = DateAdd(DateInterval.Day, -1, ldt_To)
                ldt_From = DateAdd(DateInterval.Month, -1, ldt_From).ToString
            Case "LAST 3 MONTHS"
                ' Like LAST 2 MONTHS but moved back two months: on 18 March this gives 1 December
                ' of last year to the last day of February.
                ldt_From = DateAdd(DateInterval.Month, -1, Now).ToString
                ldt_To = DateAdd(DateInterval.Month, -1, Now).ToString

                li_SubDay = Val(DatePart(DateInterval.Day, ldt_From)) - 1
                ldt_From = DateAdd(DateInterval.Day, -1 * li_SubDay, ldt_From)

                ldt_To = DateAdd(DateInterval.Month, 1, ldt_From)
                ldt_To = DateAdd(DateInterval.Day, -1, ldt_To)
                ldt_From = DateAdd(DateInterval.Month, -2, ldt_From).ToString
            Case "CUSTOM"
                ' Only CUSTOM enables manual date entry. Its dates are read back from the
                ' dropdowns, so the write-back below leaves them unchanged.
                pnlDateFrom.Enabled = True
                pnlDateTo.Enabled = True
                ImgCalendarUsageFrom.Visible = True
                ImgCalendarUsageTo.Visible = True

                ldt_From = gf_ConvertDateToString(ddUsageDayFrom.SelectedValue, ddUsageMonthFrom.SelectedValue, ddUsageYearFrom.SelectedValue)
                ldt_To = gf_ConvertDateToString(ddUsageDayTo.SelectedValue, ddUsageMonthTo.SelectedValue, ddUsageYearTo.SelectedValue)
        End Select


        ' Copies the computed dates into the usage dropdowns; GetPTOUsageInfo reads the range only
        ' from there, not from ldt_From/ldt_To.
        If (ddPTOPeriod.SelectedValue.ToString.ToUpper <> "ALL") Then
            ddUsageDayFrom.SelectedValue = ldt_From.Day
            ddUsageMonthFrom.SelectedValue = ldt_From.Month
            ddUsageYearFrom.SelectedValue = ldt_From.Year
            ddUsageDayTo.SelectedValue = ldt_To.Day
            ddUsageMonthTo.SelectedValue = ldt_To.Month
            ddUsageYearTo.SelectedValue = ldt_To.Year
        End If
    End Sub
    ''' <summary>
    ''' Builds the employee filter from the ViewState rights and loads the active employees it
    ''' allows. With the all-data right the filter is empty. With only the employees-I-manage right
    ''' it allows the user and anyone whose EmpManager is the user. Otherwise it allows only the
    ''' user.
    ''' </summary>
    Private Sub fp_FillEmployeeID()

        If (Me.ViewState("giPTO_AllowReadUpdateAllEmployeeData") = False) Then
            If (Me.ViewState("giPTO_AllowReadUpdateEmployeeIManage") = True) Then
                Me.ViewState("gs_EmpFilter") = " AND ((EmployeeID='" & Session("gs_UserID") & "') OR (EmployeeID IN ( SELECT EmployeeID FROM Employee WHERE Employee.EmpManager='" & Session("gs_UserID") & "')) )"
            Else
                Me.ViewState("gs_EmpFilter") = " AND (EmployeeID='" & Session("gs_UserID") & "') "
            End If
        Else
            Me.ViewState("gs_EmpFilter") = ""
        End If

        '' Fill the employees control
        Dim ldt_EmployeeID As Data.DataTable = Nothing
        Dim ls_sql As String = ""


        ' The Catch is empty, so on any failure Session("PTOTableAjax") keeps its previous value
        ' and no message is shown.
        Try

            '' Fill the employees control
            '' Fill the dropdownlist  and the listbox
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                ls_sql &= "SELECT  EmployeeID, EmployeeID + ' |. ' + COALESCE(EmpFName,'')  as ID "
            Else
                ls_sql &= "SELECT EmployeeID, EmployeeID & "" |. "" & EmpFName  as ID "
            End If

            ls_sql &= " FROM Employee WHERE Status = 'Active' "
            ls_sql += Me.ViewState("gs_EmpFilter") & ""
            ' When the checkbox is ticked, rows with isSUB set are dropped from the lookup.
            If chkShowEmployeesOnly.Checked Then
                ls_sql &= " AND isSUB = 0 "
            End If
            ls_sql &= " ORDER BY EmployeeID;"

            ldt_EmployeeID = gf_GetDataTable(CType(Session("CnGlobal"), OleDbConnection), ls_sql, 1, 10, Session("MaximumRecords"), True)

            ' The client onkeyup handlers pass this same session key to GetItems, so the
            ' autocomplete shows the rows loaded here.
            Session("PTOTableAjax") = ldt_EmployeeID

        Catch ex As Exception
        Finally

        End Try


    End Sub
    ''' <summary>
    ''' Runs from PreRender on every request, after the event handlers, so the popup URLs pick up
    ''' the Emponly value and ViewState rights as they stand for this response.
    ''' </summary>
    Private Sub fp_AddControlAttributes()
        ' Emponly is a page field that starts False on each request, so showemponly is True only
        ' in the response to a checkbox change that ticked it. This handler also sets HiddenField1
        ' to 1; the To list handler below does not.
        lstFromID.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=2&ReqObj=1&reqtextbxName=txtEmpFrom&flts=True&SkipEmployeeControl=True&showemponly=" & Emponly & "&TERUDNUrTEs=" & Me.ViewState("giPTO_AllowReadUpdateAllEmployeeData") & "&EmpMNGR=" & Me.ViewState("giPTO_AllowReadUpdateEmployeeIManage") & "','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();document.getElementById('HiddenField1').value=1;")
        lstToID.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=2&ReqObj=1&reqtextbxName=txtEmpTo&flts=True&SkipEmployeeControl=True&showemponly=" & Emponly & "&TERUDNUrTEs=" & Me.ViewState("giPTO_AllowReadUpdateAllEmployeeData") & "&EmpMNGR=" & Me.ViewState("giPTO_AllowReadUpdateEmployeeIManage") & "','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();")
        ' Any text containing '[' is cleared before the lookup runs against the session table.
        txtEmpFrom.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'PTOTableAjax',true)")
        txtEmpFrom.Attributes.Add("autocomplete", "off")
        txtEmpFrom.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtEmpFrom')")
        ' When the From popup has set the flag, focusing the box posts the page back so the server
        ' sees the chosen employee.
        txtEmpFrom.Attributes.Add("onfocus", "javascript:if(document.getElementById('HiddenField1').value==1) __doPostBack('txtProject','');")
        txtEmpTo.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'PTOTableAjax',true)")
        txtEmpTo.Attributes.Add("autocomplete", "off")
        txtEmpTo.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtEmpTo')")


        cmdHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/pto_request.htm',false);return false;")
        lnkHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/pto_request.htm',false);return false;")

        ' Any change to a time off date part validates that date and recalculates the hours on the
        ' client; the year boxes also do this on focus.
        ddTimeOffDayFrom.Attributes.Add("onchange", "javascript:validateDates2('ddTimeOffDayFrom','ddTimeOffMonthFrom','ddTimeOffYearFrom');getTOPHours('txtTOPHours');")
        ddTimeOffMonthFrom.Attributes.Add("onchange", "javascript:validateDates2('ddTimeOffDayFrom','ddTimeOffMonthFrom','ddTimeOffYearFrom');getTOPHours('txtTOPHours');")
        ddTimeOffYearFrom.Attributes.Add("onchange", "javascript:validateDates2('ddTimeOffDayFrom','ddTimeOffMonthFrom','ddTimeOffYearFrom');getTOPHours('txtTOPHours');")
        ddTimeOffYearFrom.Attributes.Add("onfocus", "javascript:getTOPHours('txtTOPHours');")
        ddTimeOffDayTo.Attributes.Add("onchange", "javascript:validateDates2('ddTimeOffDayTo','ddTimeOffMonthTo','ddTimeOffYearTo');getTOPHours('txtTOPHours');")
        ddTimeOffMonthTo.Attributes.Add("onchange", "javascript:validateDates2('ddTimeOffDayTo','ddTimeOffMonthTo','ddTimeOffYearTo');getTOPHours('txtTOPHours');")
        ddTimeOffYearTo.Attributes.Add("onchange", "javascript:validateDates2('ddTimeOffDayTo','ddTimeOffMonthTo','ddTimeOffYearTo');getTOPHours('txtTOPHours');")
        ddTimeOffYearTo.Attributes.Add("onfocus", "javascript:getTOPHours('txtTOPHours');")

        ' The memo is filtered on each keypress and cleaned on blur before it reaches fp_save.
        txtAreaPTORequest.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtAreaPTORequest.Attributes.Add("onkeypress", "javascript:return AlphaNumericMemoOnly(event)")

        ' PTOvalidate's return value decides whether the click posts back; false keeps fp_save
        ' from running.
        cmdSend.Attributes.Add("onclick", "Javascript:return PTOvalidate();")
        lnkSend.Attributes.Add("onclick", "Javascript:return PTOvalidate();")
    End Sub
    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        ' Attributes are added here and not in Page_Load, so they reflect state changed by this
        ' request's handlers.
        Call fp_AddControlAttributes()
    End Sub
    '''''''''''''''''''''''''''''''''''''''''''''''''''''
    ''''''' Toolbar buttons
    '''''''''''''''''''''''''''''''''''''''''''''''''''''
    Protected Sub cmdSend_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSend.Click
        ' cmdSend and lnkSend both lead to the same save routine.
        fp_save()
    End Sub
    ''' <summary>
    ''' Validates the form, inserts the request, then notifies the approver. Each check alerts,
    ''' focuses the field and exits before anything is written. The server repeats the employee
    ''' rights check because the From box accepts typed text, not only lookup picks.
    ''' </summary>
    Private Sub fp_save()
        Try

            If txtEmpFrom.Text.Trim = String.Empty Then
                Alert.Show("Please select the requested employee ID.", "alert")
                txtEmpFrom.Focus()
                Exit Sub
            End If

            If Not ff_IsEmployeeAllowed(txtEmpFrom.Text) Then
                Alert.Show("You do not have rights to request time off for this employee.", "alert")
                txtEmpFrom.Focus()
                Exit Sub
            End If

            If txtEmpTo.Text.Trim = String.Empty Then
                Alert.Show("Please select the concerned approval ID.", "alert")
                txtEmpTo.Focus()
                Exit Sub
            End If

            If txtTOPHours.Text.Trim = String.Empty Then
                Alert.Show("Please enter the value in Hours field.", "alert")
                txtTOPHours.Focus()
                Exit Sub
            End If

            ' The closing date check runs only when a request date is present. A date equal to the
            ' closing date is also rejected. Unparsable text makes DateTime.Parse throw, and the
            ' outer Catch shows the exception's message.
            If String.Concat(txtDate.Text, "") <> "" Then
                Dim ldt_Date As DateTime = DateTime.Parse(txtDate.Text)

                If Session("gs_ClosingDate") & "" <> "" Then
                    If ldt_Date <= Session("gs_ClosingDate") Then
                        Alert.Show("Requested date cannot be set to a date older than the closing date.", "alert")
                        Exit Sub
                    End If
                End If
            End If


            Dim ls_sql As String
            Dim ls_PTOID As String
            ls_sql = ""

            ' A new GUID keys the request and is also handed to gf_WriteToWorkFlow, tying the
            ' workflow entry to this row.
            Dim myGuid As Guid = Guid.NewGuid()
            ls_PTOID = myGuid.ToString

            Dim ls_StartDate As String
            Dim ls_EndDate As String
            ls_StartDate = gf_ConvertDateToString(ddTimeOffDayFrom.SelectedItem.Text, ddTimeOffMonthFrom.SelectedItem.Text, ddTimeOffYearFrom.SelectedItem.Text)
            ls_EndDate = gf_ConvertDateToString(ddTimeOffDayTo.SelectedItem.Text, ddTimeOffMonthTo.SelectedItem.Text, ddTimeOffYearTo.SelectedItem.Text)


            ls_sql = "INSERT INTO PTORequests (PTOID,EmployeeID,ApprovedBy,TotalHours,ApprovalStatus,RequestMemo,PaidHours,UnPaidHours,CompTimeHours,DateRequested,StartDate,EndDate,LastUpdated)"

            ls_sql &= " VALUES("
            ' JET takes a GUID literal in {guid {...}} form; other providers get it as a quoted,
            ' braced string.
            If UCase(Session("gs_DataProvider")) = "JET" Then
                ls_sql &= " {guid {" & ls_PTOID & "}}, "
            Else
                ls_sql &= " '{" & ls_PTOID & "}', "
            End If
            ' Single quotes are doubled so the IDs stay inside their SQL string literals.
            ls_sql &= "'" & txtEmpFrom.Text.Trim.Replace("'", "''") & "', "
            ls_sql &= "'" & txtEmpTo.Text.Trim.Replace("'", "''") & "', "
            ls_sql &= "" & gf_ConvertNumToUSDecimal(txtTOPHours.Text) & ","
            ' Every new request is inserted with approval status 1.
            ls_sql &= "1,'" 'approvalstatus =1
            ls_sql &= gf_CleanString(txtAreaPTORequest.Value) & "', "
            ' An empty hours box is stored as 0; otherwise the value goes through
            ' gf_ConvertNumToUSDecimal before being placed in the SQL.
            ls_sql += IIf(txtPaidHours.Text.Trim = "", 0, gf_ConvertNumToUSDecimal(txtPaidHours.Text.Trim)) & ", "
            ls_sql += IIf(txtUNPaidHours.Text.Trim = "", 0, gf_ConvertNumToUSDecimal(txtUNPaidHours.Text.Trim)) & ", "
            ls_sql += IIf(txtCompHours.Text.Trim = "", 0, gf_ConvertNumToUSDecimal(txtCompHours.Text.Trim)) & ", "
            ' SQL gets quoted dates and other providers get #-delimited ones. DateRequested comes
            ' from txtDate, and LastUpdated is the current time converted to UTC.
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                ls_sql &= "'" & MakeUSDATE(CDate(txtDate.Text), True) & "',"
                ls_sql &= "'" & MakeUSDATE(CDate(ls_StartDate), True) & "',"
                ls_sql &= "'" & MakeUSDATE(CDate(ls_EndDate), True) & "',"
                ls_sql &= "'" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "')"
            Else
                ls_sql &= "#" & MakeUSDATE(CDate(txtDate.Text), True) & "#,"
                ls_sql &= "#" & MakeUSDATE(CDate(ls_StartDate), True) & "#,"
                ls_sql &= "#" & MakeUSDATE(CDate(ls_EndDate), True) & "#,"
                ls_sql &= "#" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "#)"
            End If

            ' A result of -1 counts as a failed insert; the thrown message reaches the Catch, and
            ' no workflow entry or notification follows.
            If gf_ExecuteQuery(Session("cnGlobal"), ls_sql) = -1 Then Throw New Exception("The time off request was not saved.")

            gf_WriteToWorkFlow(ls_PTOID, 16, 1, Session("gs_UserID"), txtEmpTo.Text.Trim, gf_CleanString(txtAreaPTORequest.Value), "Billing and Payroll", Nothing, Nothing, "", -1)

            Dim lb_NotifyViaEMAIL As Boolean = False
            ' Notification settings are per approver: the key is the upper-cased approver ID plus
            ' a suffix, with "0" as the default.
            lb_NotifyViaEMAIL = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), txtEmpTo.Text.Trim.ToUpper & "_NOTIFY_PTO_VIA_EMAIL", "0", False, "")

            'Notify Via Message

            Dim ls_OutputDirective As String = String.Empty
            ls_OutputDirective = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), txtEmpTo.Text.Trim.ToUpper & "_SEND_BQMESSAGES_FOR_NOTIFICATIONS", "0", False, "")

            ' "1" means email only and "2" message only; "3" and any other value, including the
            ' default "0", mean both channels.
            Select Case ls_OutputDirective
                Case "1"
                    ls_OutputDirective = "Email"
                Case "2"
                    ls_OutputDirective = "Message"
                Case "3"
                    ls_OutputDirective = "Both"
                Case Else 'Both
                    ls_OutputDirective = "Both"
            End Select

            ' The notify flag gates both channels, so with it off neither a message nor an email
            ' is produced whatever the output directive says.
            If lb_NotifyViaEMAIL Then

                If ls_OutputDirective.ToUpper = "BOTH" Or ls_OutputDirective.ToUpper = "MESSAGE" Then

                    ' The request ID variable is reused for the message's own GUID; the workflow
                    ' entry already has the request's ID.
                    myGuid = Guid.NewGuid()
                    ls_PTOID = myGuid.ToString

                    Dim ls_MessageText As String = ""
                    ls_MessageText = txtEmpFrom.Text.Trim + " has requested Personal Time off "
                    ls_MessageText = ls_MessageText + " for " + txtTOPHours.Text + " hours, starting on "
                    ls_MessageText = ls_MessageText + ls_StartDate + " and ending on " + ls_EndDate + "." & vbCrLf
                    ls_MessageText = ls_MessageText + "Please go to the PTO Review screen to approve or reject this request."
                    ' The reason is appended only when the memo has text. This uses InnerText,
                    ' while the request row stored the memo's Value through gf_CleanString.
                    If String.Concat(txtAreaPTORequest.InnerText, "") <> "" Then
                        ls_MessageText = ls_MessageText + vbCrLf + "Reason for time off request:" + vbCrLf + "--------------------------------------" + vbCrLf + txtAreaPTORequest.InnerText + ""
                    End If

                    ls_sql = "INSERT INTO MessageTable (MessageID,MessageDate,LastUpdated,MessageFrom,MessageTo,MessageAction,MessageReaded,Message)"
                    ls_sql &= " VALUES("

                    If UCase(Session("gs_DataProvider")) = "JET" Then
                        ls_sql &= " {guid {" & ls_PTOID & "}}, "
                        ls_sql &= "#" & MakeUSDATE(CDate(txtDate.Text), True) & "#, "
                        ls_sql &= "#" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "#, "
                    Else
                        ls_sql &= " '{" & ls_PTOID & "}', "
                        ls_sql &= "'" & MakeUSDATE(CDate(txtDate.Text), True) & "', "
                        ls_sql &= "'" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "', "
                    End If
                    ls_sql &= "'" & txtEmpFrom.Text.Trim.Replace("'", "''") & "', "
                    ls_sql &= "'" & txtEmpTo.Text.Trim.Replace("'", "''") & "', "
                    ls_sql &= "6, " ' action pto request
                    ls_sql &= "0, " '' Message unread
                    ls_sql &= "'" & ls_MessageText.Replace("'", "''") & "')"

                    ' The result of the message insert is not checked, so a failure here does not
                    ' stop the confirmation or the email.
                    gf_ExecuteQuery(Session("cnGlobal"), ls_sql)
                End If
            End If

            ' The confirmation panel appears after every successful insert, whatever the settings.
            ' The main and bottom panels stay disabled until Yes or No is clicked.
            lblConfirm.Text = "Would you like application to send email notification?"
            PnlConfirmPanel.Visible = True
            pnlMain.Enabled = False
            pnlBottom.Enabled = False


            'Notify Via EMail

            If lb_NotifyViaEMAIL Then

                If ls_OutputDirective.ToUpper = "BOTH" Or ls_OutputDirective.ToUpper = "EMAIL" Then

                    Dim ls_SMTPAddress As String
                    ls_SMTPAddress = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "smtpOutGoingEmailAdd", "", False, "")
                    'Send email notification to recepients
                    Dim ls_RecepientEmail As String
                    Dim ln_rowsaffectedForSendEmail


                    ' The approver's address comes from Employee.EmpEmail; when it is empty no
                    ' email is sent, and gf_SendEmail's result is kept but never read.
                    ls_RecepientEmail = gf_ExecuteQueryScalar("SELECT EmpEmail FROM Employee WHERE EmployeeID = '" & txtEmpTo.Text.Trim.Replace("'", "''") & "';", Session("cnGlobal"))
                    If ls_RecepientEmail <> "" Then
                        ln_rowsaffectedForSendEmail = gf_SendEmail(ls_RecepientEmail, "", ls_SMTPAddress, txtEmpFrom.Text.Trim & " has requested Personal Time Off", txtEmpFrom.Text.Trim & " has requested Personal Time Off for your approval")
                    End If
                End If
            End If

            ' Send stays disabled after a successful save; only the New handlers enable it again.
            cmdSend.Enabled = False
            lnkSend.Enabled = False

            WriteToEventLogFile(Session("gs_UserID").ToString(), "PTO", "New", txtEmpFrom.Text.Trim)

        Catch ex As Exception
            ' Anything already done before the exception, such as the insert or workflow entry,
            ' stays in place; the user sees only the message.
            Alert.Show(ex.Message, "alert")
        End Try

    End Sub


    ''' <summary>
    ''' Fills the vacation, sick and comp usage boxes for the From employee and sets the time off
    ''' hours. The activity IDs come from BQStable, with defaults when empty. Only TimeEntry rows
    ''' with ApprovalStatus=2 whose TEDATE falls inside the usage range count. The daily hours are
    ''' then multiplied by the number of weekdays in the time off range.
    ''' </summary>
    Private Sub GetPTOUsageInfo()
        Dim ls_Sick As String = String.Empty      ''GEN:SICK
        Dim ls_PTO As String = String.Empty
        Dim ls_Vacati As String = String.Empty


        Try
            ' With no employee, or one the user may not see, all four boxes are set to 0 and no
            ' usage is read.
            If txtEmpFrom.Text.Trim <> "" AndAlso ff_IsEmployeeAllowed(txtEmpFrom.Text) Then
                '''''''''''BQStable''ACTIVITY_SICK''  =   'GEN:SICK" 
                ''''ACTIVITY_COMP    =  'GEN:COMP'
                ''''ACTIVITY_VAC     =  'GEN:VAC'
                ls_Sick = gf_ExecuteQueryScalar("Select ParamValue from BQStable where ParamName='ACTIVITY_SICK'", Session("CnGlobal"))
                If ls_Sick.Trim = String.Empty Then
                    ls_Sick = "GEN:SICK"
                End If
                ls_PTO = gf_ExecuteQueryScalar("Select ParamValue from BQStable where ParamName='ACTIVITY_COMP'", Session("CnGlobal"))
                If ls_PTO.Trim = String.Empty Then
                    ls_PTO = "GEN:COMP"
                End If
                ' ls_Vacati is still empty at this point, so the BQStable lookup always runs.
                If ls_Vacati.Trim = String.Empty Then
                    ls_Vacati = gf_ExecuteQueryScalar("Select ParamValue from BQStable where ParamName='ACTIVITY_VAC'", Session("CnGlobal"))
                    If ls_Vacati.Trim = String.Empty Then
                        ls_Vacati = "GEN:VAC"
                    End If
                End If

                Dim ls_Sql As String
                Dim ls_From As String
                Dim ls_To As String

                ls_From = gf_ConvertDateToString(ddUsageDayFrom.SelectedValue, ddUsageMonthFrom.SelectedValue, ddUsageYearFrom.SelectedValue)
                ls_To = gf_ConvertDateToString(ddUsageDayTo.SelectedValue, ddUsageMonthTo.SelectedValue, ddUsageYearTo.SelectedValue)

                ' BETWEEN includes both ends of the range; the date format and delimiters follow
                ' the provider, as in fp_save.
                If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                    ls_Sql = " AND TEDATE Between #" + MakeUSDATE(CDate(ls_From), False) + "# AND #" + MakeUSDATE(CDate(ls_To), False) + "# AND ApprovalStatus=2"
                Else
                    ls_Sql = " AND TEDATE Between '" + MakeUSDATE(CDate(ls_From), False) + "' AND '" + MakeUSDATE(CDate(ls_To), False) + "' AND ApprovalStatus=2"
                End If


                ''' Vacation
                txtPTOUVacation.Text = gf_ExecuteQueryScalar("SELECT SUM(TEHours) FROM TimeEntry WHERE ActivityID='" & ls_Vacati & "' AND EmployeeID='" & txtEmpFrom.Text.Replace("'", "''") & "' " & ls_Sql, Session("CnGlobal"))
                If txtPTOUVacation.Text.Trim = String.Empty Then
                    txtPTOUVacation.Text = "0"
                End If
                ''' Sick
                txtSick.Text = gf_ExecuteQueryScalar("SELECT SUM(TEHours) FROM TimeEntry WHERE ActivityID='" & ls_Sick & "' AND EmployeeID='" & txtEmpFrom.Text.Replace("'", "''") & "' " & ls_Sql, Session("CnGlobal"))
                If txtSick.Text.Trim = String.Empty Then
                    txtSick.Text = "0"
                End If
                ''' PTO Usage Compensatory Time
                txtPTOUCompTime.Text = gf_ExecuteQueryScalar("SELECT SUM(TEHours) FROM TimeEntry WHERE ActivityID='" & ls_PTO & "' AND TECompTime=0 AND EmployeeID='" & txtEmpFrom.Text.Replace("'", "''") & "' " & ls_Sql, Session("CnGlobal"))
                If txtPTOUCompTime.Text.Trim = String.Empty Then
                    txtPTOUCompTime.Text = "0"
                End If

                ''' Daily Hours based on the employee, we should use just the employes StandardDayHours
                ''' TimeOffPeriodHours
                txtTOPHours.Text = gf_ExecuteQueryScalar("SELECT SUM(StandardDayHours) FROM Employee WHERE EmployeeID='" & txtEmpFrom.Text.Replace("'", "''") & "'", Session("CnGlobal"))
                If txtTOPHours.Text.Trim = String.Empty Then
                    txtTOPHours.Text = "0"
                End If

                If Convert.ToDouble(txtTOPHours.Text) = 0 Then
                    txtTOPHours.Text = "8"
                End If

            Else
                txtPTOUVacation.Text = "0"
                txtSick.Text = "0"
                txtPTOUCompTime.Text = "0"
                txtTOPHours.Text = "0"
            End If

            ' Counts weekdays from From to To inclusive. Friday to Monday gives 2, so 8 daily
            ' hours become 16. A From later than To gives 0. Only Saturdays and Sundays are
            ' skipped.
            Dim ldt_Date1 As Date = gf_ConvertDateToString(ddTimeOffDayFrom.SelectedItem.Text, ddTimeOffMonthFrom.SelectedItem.Text, ddTimeOffYearFrom.SelectedItem.Text)
            Dim ldt_Date2 As Date = gf_ConvertDateToString(ddTimeOffDayTo.SelectedItem.Text, ddTimeOffMonthTo.SelectedItem.Text, ddTimeOffYearTo.SelectedItem.Text)
            Dim ll_DaysDiff As Long = 0
            While (ldt_Date1.Date <= ldt_Date2.Date)
                If ldt_Date1.DayOfWeek <> DayOfWeek.Saturday AndAlso ldt_Date1.DayOfWeek <> DayOfWeek.Sunday Then
                    ll_DaysDiff = ll_DaysDiff + 1
                End If
                ldt_Date1 = ldt_Date1.AddDays(1)
            End While


            ' The daily hours in this box are replaced by the total, so calling this routine again
            ' re-reads the daily value first.
            txtTOPHours.Text = CStr(ll_DaysDiff * Convert.ToDouble(txtTOPHours.Text))

        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Loads the user's PTO rights into ViewState. Every right starts as True and is turned off
    ''' only when security is on, the user is not SUPERVISOR, and the profile's digit is 0. The
    ''' settings string is read as single-character fields separated by "|".
    ''' </summary>
    Private Function fp_getUserSecurityPTO() As Boolean
        Dim ls_SecuritySettings As String
        Dim li_Security(6) As Byte
        Dim li_LoopControl1 As Short
        Dim i As Short

        ''Defaults
        Me.ViewState("giPTO_AllowRead") = True
        Me.ViewState("giPTO_AllowUpdateDelete") = True
        Me.ViewState("giPTO_AllowPrint") = True
        Me.ViewState("giPTO_AllowApproveReject") = True
        Me.ViewState("giPTO_AllowReadUpdateAllEmployeeData") = True
        Me.ViewState("giPTO_AllowReadUpdateEmployeeIManage") = True

        For li_LoopControl1 = 0 To 6
            ' Each slot defaults to 1, so a right whose position is missing from the profile stays
            ' granted.
            li_Security(li_LoopControl1) = "1"
        Next

        ''Get Security Profile
        ls_SecuritySettings = gf_GetSecuritySettings(49, Session("gs_UserID"), Session("cnGlobal"), True, False)
        ' Empty fields become "1". One pass is not enough for runs: "1|||0" becomes "1|1||0" after
        ' the first Replace and "1|1|1|0" after the second.
        ls_SecuritySettings = ls_SecuritySettings.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")


        ' Stepping by 2 takes the characters at positions 0, 2, 4 and so on; for "1|0|1" the slots
        ' get 1, 0, 1. Any Substring failure is ignored and i still advances.
        For li_LoopControl1 = 0 To Len(Trim(ls_SecuritySettings)) - 1 Step 2
            Try
                li_Security(i) = ls_SecuritySettings.Substring(li_LoopControl1, 1)
            Catch
            End Try
            i += 1
        Next

        ' The SUPERVISOR check is case-insensitive; for that user, and whenever security is off,
        ' every right keeps its True default.
        If (Session("gb_SecurityOn") = True) And Session("gs_UserID").ToUpper() <> "SUPERVISOR" Then ''Supervisor has access to everything

            If li_Security(0) = 0 Then Me.ViewState("giPTO_AllowRead") = False
            If li_Security(1) = 0 Then Me.ViewState("giPTO_AllowUpdateDelete") = False
            If li_Security(2) = 0 Then Me.ViewState("giPTO_AllowPrint") = False
            If li_Security(3) = 0 Then Me.ViewState("giPTO_AllowApproveReject") = False

            If li_Security(4) = 0 Then Me.ViewState("giPTO_AllowReadUpdateAllEmployeeData") = False
            If li_Security(5) = 0 Then Me.ViewState("giPTO_AllowReadUpdateEmployeeIManage") = False
        End If
    End Function
    '' A user without the all-employees right may pick only themselves, or with the employees-I-manage right the employees they manage
    Private Function ff_IsEmployeeAllowed(ByVal pEmployeeID As String) As Boolean
        ' The all-data right, or the user's own ID compared case-insensitively, passes without a
        ' database query.
        If Me.ViewState("giPTO_AllowReadUpdateAllEmployeeData") = True Or String.Compare(pEmployeeID.Trim, Session("gs_UserID") & "", True) = 0 Then Return True
        If Me.ViewState("giPTO_AllowReadUpdateEmployeeIManage") = False Then Return False
        Try
            ' OleDb binds ? placeholders by position, so the parameters must be added in this
            ' order; the parameter names do not matter.
            Using cmdAllowed As New OleDbCommand("SELECT COUNT(*) FROM Employee WHERE EmployeeID = ? AND EmpManager = ?", Session("cnGlobal"))
                cmdAllowed.Parameters.AddWithValue("@EmployeeID", pEmployeeID.Trim)
                cmdAllowed.Parameters.AddWithValue("@EmpManager", Session("gs_UserID") & "")
                Return cmdAllowed.ExecuteScalar() > 0
            End Using
        Catch ex As Exception
            ' A database error denies access; it does not grant it.
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Ends the response when the read right is off, and disables the print controls when the print
    ''' right is off.
    ''' </summary>
    Private Sub fp_ImplementSecurities()
        If Me.ViewState("giPTO_AllowRead") = False Then
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If

        If (Me.ViewState("giPTO_AllowPrint") = False) Then
            cmdPrint.Enabled = False
            lnkPrint.Enabled = False
            lnkPrintPTO2.Enabled = False
            lnkPrintPTO3.Enabled = False
        End If
    End Sub
    ''' <summary>
    ''' A new period rewrites the usage dropdowns before the usage is reread from them.
    ''' </summary>
    Protected Sub ddPTOPeriod_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddPTOPeriod.SelectedIndexChanged
        Call fp_FillPTOUsageDatedd()
        GetPTOUsageInfo()
        ddPTOPeriod.Focus()
    End Sub
    Protected Sub cmdRefresh_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdRefresh.Click
        ' Rereads usage for the current employee and date ranges without changing the period.
        Call GetPTOUsageInfo()
    End Sub
    Protected Sub txtEmpFrom_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtEmpFrom.TextChanged
        ' Choosing or typing a different employee recalculates usage and time off hours for that
        ' ID.
        Call GetPTOUsageInfo()
        txtEmpFrom.Focus()
    End Sub
    Protected Sub cmdClose_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClose.Click
        ' The close action only registers client script that calls LogoutNavigator.
        Me.Page.ClientScript.RegisterClientScriptBlock(GetType(PTO_PTORequest), "Close", "<script language=Javascript> LogoutNavigator(); </script>")
    End Sub
    ''' <summary>
    ''' Clears the employee, approver, hour and memo inputs, resets the period and recomputes with
    ''' no employee (so all boxes become 0), and enables Send again. The time off dates and request
    ''' date are left as they were.
    ''' </summary>
    Protected Sub cmdNew_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdNew.Click
        txtEmpFrom.Text = ""
        txtEmpTo.Text = ""

        txtUNPaidHours.Text = ""
        txtPaidHours.Text = ""
        txtCompHours.Text = ""

        txtAreaPTORequest.Value = ""

        ddPTOPeriod.SelectedIndex = 4
        fp_FillPTOUsageDatedd()
        GetPTOUsageInfo()

        cmdSend.Enabled = True
        lnkSend.Enabled = True
    End Sub
    ''' <summary>
    ''' Same close behaviour as cmdClose, through a link.
    ''' </summary>
    Protected Sub lnkClose_Click(sender As Object, e As EventArgs) Handles lnkClose.Click
        Me.Page.ClientScript.RegisterClientScriptBlock(GetType(PTO_PTORequest), "Close", "<script language=Javascript> LogoutNavigator(); </script>")
    End Sub
    ''' <summary>
    ''' Same reset as cmdNew, through a link.
    ''' </summary>
    Protected Sub lnkNew_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkNew.Click
        txtEmpFrom.Text = ""
        txtEmpTo.Text = ""

        txtUNPaidHours.Text = ""
        txtPaidHours.Text = ""
        txtCompHours.Text = ""

        txtAreaPTORequest.Value = ""

        ddPTOPeriod.SelectedIndex = 4
        fp_FillPTOUsageDatedd()
        GetPTOUsageInfo()

        cmdSend.Enabled = True
        lnkSend.Enabled = True
    End Sub

    ''' <summary>
    ''' Same refresh as cmdRefresh.
    ''' </summary>
    Protected Sub lnkRefresh_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkRefresh.Click
        Call GetPTOUsageInfo()
    End Sub
    Protected Sub lnkSend_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkSend.Click
        ' Same save as cmdSend.
        fp_save()
    End Sub
    ''' <summary>
    ''' Declining only closes the panel; the request stays saved.
    ''' </summary>
    Protected Sub btnNoConfirm_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnNoConfirm.Click
        pnlMain.Enabled = True
        pnlBottom.Enabled = True
        PnlConfirmPanel.Visible = False
    End Sub
    ''' <summary>
    ''' Opens PTOEmail.aspx with the request's details in the query string. "&amp;" in the IDs is
    ''' replaced with "$$" so it cannot split the query parameters.
    ''' </summary>
    Protected Sub btnYesConfirm_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnYesConfirm.Click
        pnlMain.Enabled = True
        pnlBottom.Enabled = True
        PnlConfirmPanel.Visible = False

        Dim ls_start As String = gf_ConvertDateToString(ddTimeOffDayFrom.SelectedItem.Text, ddTimeOffMonthFrom.SelectedItem.Text, ddTimeOffYearFrom.SelectedItem.Text)
        Dim ls_end As String = gf_ConvertDateToString(ddTimeOffDayTo.SelectedItem.Text, ddTimeOffMonthTo.SelectedItem.Text, ddTimeOffYearTo.SelectedItem.Text)
        Dim ls_parameters As String = "from=" + txtEmpFrom.Text.Trim.Replace("&", "$$") + "&to=" + txtEmpTo.Text.Trim.Replace("&", "$$") + "&hours=" + txtTOPHours.Text + "&dateFrom=" + ls_start + "&dateTo=" + ls_end

        Me.Page.ClientScript.RegisterClientScriptBlock(GetType(PTO_PTORequest), "MyWin", "<script language=Javascript> var Wnd=window.open('PTOEmail.aspx?" + ls_parameters + "','PTOEmail','status=0,top=200,left=300,toolbar=0,height=480,scrollbars=1,resizable=0, width=720');Wnd.focus()</script>")

    End Sub
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ''''   Extra Buttons
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Private Sub fp_PrintReport(Optional ByVal ls_report As String = "")
        ' An empty report name does nothing. Without the all-data right the report is always
        ' limited to the current user, whatever the From box holds.
        If ls_report <> "" Then

            If Me.ViewState("giPTO_AllowReadUpdateAllEmployeeData") = False Then
                Session("PTORequestFromID") = Session("gs_UserID")
            Else
                Session("PTORequestFromID") = txtEmpFrom.Text.Trim
            End If

            ' The append flag is False only when there is no employee ID to filter on.
            If Session("PTORequestFromID") = "" Then
                Session("PTORequest_AppendFormula") = False
            Else
                Session("PTORequest_AppendFormula") = True
            End If

            gp_OpenReport(ls_report, Session, Me.Page, True, False)
        End If
    End Sub
    ''' <summary>
    ''' Approver changes trigger no recalculation; only the focus is restored.
    ''' </summary>
    Protected Sub txtEmpTo_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtEmpTo.TextChanged
        txtEmpTo.Focus()
    End Sub
    Protected Sub lnkPrintPTO2_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkPrintPTO2.Click
        ' Each print link passes its own report name to fp_PrintReport.
        fp_PrintReport("Personal Time Off By Employee")
    End Sub
    Protected Sub lnkPrintPTO3_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkPrintPTO3.Click
        fp_PrintReport("Personal Time Off - Hours Taken")
    End Sub
    ''' <summary>
    ''' Emponly holds the new state for this request's PreRender. The lookup is reloaded so the
    ''' isSUB filter takes effect in Session("PTOTableAjax").
    ''' </summary>
    Protected Sub chkShowEmployeesOnly_CheckedChanged(sender As Object, e As EventArgs) Handles chkShowEmployeesOnly.CheckedChanged
        If chkShowEmployeesOnly.Checked Then
            Emponly = True
        Else
            Emponly = False
        End If
        fp_FillEmployeeID()
    End Sub


End Class
