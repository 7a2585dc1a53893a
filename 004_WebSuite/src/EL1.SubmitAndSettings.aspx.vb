' Submits the expense-log entries checked in the grid for approval, and prepares the page's
' per-user settings and client-side behaviour. fp_SubmitAll gathers the checked ELIDs into Session
' and picks an approval route from the employee's SubmitTo code. With no fixed route it redirects
' to SubmitForm.aspx. Otherwise it reloads the current view's ExpenseLog rows, runs workflow
' processing, sets ApprovalStatus and ApprovedBy, and writes the modified rows back.
' fp_GetOtherSettings copies stored settings into Session, ViewState and control state, and
' fp_ControlAttributes attaches JavaScript handlers to the form controls. Both submit controls
' route to the same submit routine.
#Region "Imports"
Imports System.Web.UI.Page
Imports System.Math
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Drawing.Color
Imports System.Web.Mail
Imports Microsoft.VisualBasic
Imports System.Data
Imports System.Data.OleDb
Imports System.Data.Odbc
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Web
Imports CrystalDecisions.Shared
Imports System.Globalization
Imports System.Web.Services

#End Region

Partial Public Class EL1
    Inherits System.Web.UI.Page
    Implements System.Web.UI.ICallbackEventHandler

    ''' <summary>
    ''' Collects the checked grid rows, resolves who they go to, and either hands off to
    ''' SubmitForm.aspx or updates ApprovalStatus and ApprovedBy directly in ExpenseLog.
    ''' </summary>
    Private Sub fp_SubmitAll()
        Dim chkBox As System.Web.UI.WebControls.CheckBox
        Dim drELs() As DataRow
        Dim s As String
        Dim ds As DataSet
        Dim lrow As DataGridItem
        Dim strSelELs() As String
        Dim intCtr As Int32 = 0

        MaintainScrollPositionOnPostBack = False
        ' An empty grid does nothing, so no alert is shown and Session is left untouched.
        If gridEL.Items.Count = 0 Then
        Else

            ' Previous selections are cleared first, so a submit that finds no checked rows leaves
            ' no stale IDs behind.
            Session("SubmitELIDs") = Nothing
            Session("SubmitFilterOn") = Nothing

            intCtr = 0
            ' The array is sized for every row and trimmed afterwards. For example, 5 rows with 2
            ' checked gives ReDim Preserve strSelELs(1), which has length 2. With none checked it
            ' becomes strSelELs(-1), an empty array that the check below rejects.
            ReDim strSelELs(gridEL.Items.Count - 1)
            For Each lrow In gridEL.Items()
                ' Expects the row's checkbox as control 1 of cell 1 and the ELID as the text of
                ' cell 2.
                chkBox = lrow.Cells(1).Controls(1)
                If chkBox.Checked = True Then
                    strSelELs(intCtr) = lrow.Cells(2).Text
                    intCtr = intCtr + 1
                End If
            Next
            ReDim Preserve strSelELs(intCtr - 1)

            If strSelELs.Length < 1 Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(EL1), "Alert Message", "<script language=Javascript> alert('None of the expense records have been selected.'); </script>")
                Exit Sub
            End If

            ' The selected IDs and the filter checkbox state go into Session, where
            ' SubmitForm.aspx can reach them after the redirect below.
            Session.Add("SubmitELIDs", strSelELs)
            Session.Add("SubmitFilterOn", chkFilters.Checked)

            ' Of these nine origin flags, only FROM_EL3 is set True, marking this page as the
            ' source of the submit.
            Session("FROM_TCSV1") = False
            Session("FROM_EL1") = False
            Session("FROM_TCWV1") = False

            Session("FROM_TCSV2") = False
            Session("FROM_EL2") = False
            Session("FROM_TCWV2") = False

            Session("FROM_TCSV3") = False
            Session("FROM_EL3") = True
            Session("FROM_TCWV3") = False
            fp_SaveDisplaySettings()

            Dim lsEmpID As String = ""
            ' View-by index 0 or 2 takes the employee from txtEmpProj and index 1 from
            ' txtEmpProj2. Any other index leaves lsEmpID empty, and the lookups then match no
            ' employee.
            If cmbViewBy.SelectedIndex = 0 Or cmbViewBy.SelectedIndex = 2 Then
                lsEmpID = txtEmpProj.Text
            ElseIf cmbViewBy.SelectedIndex = 1 Then
                lsEmpID = txtEmpProj2.Text
            End If
            Dim lsSelectTo As String = ""

            ' When submit options are not to be shown, the employee's stored SubmitTo code picks a
            ' fixed route: "1" maps to CM, "2" to PM and "3" to EM. Any other code, or an empty
            ' result, leaves lsSelectTo empty and falls through to the redirect.
            If Session("gi_ELShowSubmitoptionswhensubmitingExpense") = False Then
                lsSelectTo = gf_ExecuteQueryScalar("SELECT SubmitTo FROM Employee WHERE EmployeeID = '" & lsEmpID.Replace("'", "''") & "';", Session("cnGlobal"))
                If lsSelectTo <> "" Then
                    Select Case lsSelectTo
                        Case "1"
                            lsSelectTo = "CM"
                        Case "2"
                            lsSelectTo = "PM"
                        Case "3"
                            lsSelectTo = "EM"
                        Case Else
                            lsSelectTo = ""
                    End Select
                End If
            End If
            'Redirect to Submit Form
            If lsSelectTo = "" Then
                ' Stores the raw SubmitTo code for the submit form unless the view-by selection
                ' equals the project label setting.
                If cmbViewBy.SelectedValue <> Session("gs_Project_CusLabels_0") Then
                    Session("SubmitTowhome") = gf_ExecuteQueryScalar("SELECT SubmitTo FROM Employee WHERE EmployeeID = '" & lsEmpID.Replace("'", "''") & "';", Session("cnGlobal"))
                End If
                ' Response.Redirect with one argument ends the response, so the row updates below
                ' run only when a fixed route was found.
                Response.Redirect("SubmitForm.aspx")
            Else
                Select Case lsSelectTo
                    Case "CM"
                        lsSelectTo = "CM"
                    Case "PM"
                        lsSelectTo = "PM"
                    Case "EM"
                        lsSelectTo = "EM"
                End Select
            End If

            ' Reads back the same ID array that was placed in Session above.
            strSelELs = Session("SubmitELIDs")
            ds = New DataSet
            Dim sql As String
            ' Session("EL_Where") is appended as the row filter, so only rows in the current view
            ' are loaded. A selected ID outside that set is not found below.
            sql = "SELECT ExpenseLog.ELID, ExpenseLog.EmployeeID, ExpenseLog.ProjectID, ExpenseLog.ExpID, ExpenseLog.ELDescription, ExpenseLog.ELCost, ExpenseLog.ELMarkup, ExpenseLog.ELBillable, ExpenseLog.ELChgAmt, ExpenseLog.ELMemo, ExpenseLog.ELBilled, ExpenseLog.ELBilled, ExpenseLog.ELDate, ExpenseLog.TransactionID, ExpenseLog.ELUnits, ExpenseLog.TransNumOld, ExpenseLog.ELMemoFlag, ExpenseLog.ELPosted, ExpenseLog.ELFlag1, ExpenseLog.ELFlag2, ExpenseLog.ELFlag3, ExpenseLog.ELTax1, ExpenseLog.ELTax2, ExpenseLog.ELTax3, ExpenseLog.ELTaxFlag, ExpenseLog.Reimbursable, ExpenseLog.ELPaid, ExpenseLog.IsProduct, ExpenseLog.isSub, ExpenseLog.LastUpdated, ExpenseLog.ApprovedBy, ExpenseLog.ApprovalStatus,ExpenseLog.Classification FROM ExpenseLog "

            sql += Session("EL_Where")

            Dim da As New OleDbDataAdapter(sql, CType(Session("cnGlobal"), OleDbConnection))
            ' The command builder derives the UPDATE command used by da.Update at the end of this
            ' method from this SELECT.
            Dim cb As New OleDbCommandBuilder(da)
            da.Fill(ds, "DataEL")
            Dim approvalSubmitted As String = "Selected entries were successfully Submitted for Approval"

            For Each s In strSelELs
                ' Looks up the selected ELID among the loaded rows. A miss replaces the success
                ' text with the skipped-entries message instead of failing.
                drELs = ds.Tables("DataEL").Select("ELID='" & s.ToString & "'")
                If drELs.Length > 0 Then
                    If drELs IsNot Nothing AndAlso drELs.Length > 0 Then
                        Call mdlGProc.gp_ProcessWorkFlow(Nothing, drELs(0), "ExpenseLog", lsSelectTo, Nothing)
                    End If
                    drELs(0).BeginEdit()
                    Dim sSubmitTO As String = ""
                    ' CM goes to the employee of the project's client, falling back to the
                    ' project's own employee when the client has none.
                    If lsSelectTo = "CM" Then
                        sSubmitTO = gf_ExecuteQueryScalar("SELECT Client.EmployeeID FROM Project LEFT JOIN Client ON Project.ClientID = Client.ClientID WHERE Project.ProjectID ='" & Trim(drELs(0)("ProjectID")).Replace("'", "''") & "'", Session("cnGlobal"))
                        If sSubmitTO.Trim = "" Then sSubmitTO = gf_ExecuteQueryScalar("SELECT Project.EmployeeID FROM Project WHERE Project.ProjectID ='" & Trim(drELs(0)("ProjectID")).Replace("'", "''") & "'", Session("cnGlobal"))
                    End If
                    If lsSelectTo = "PM" Then sSubmitTO = gf_ExecuteQueryScalar("SELECT Project.EmployeeID FROM Project WHERE Project.ProjectID ='" & Trim(drELs(0)("ProjectID")).Replace("'", "''") & "'", Session("cnGlobal"))
                    ' EM goes to the current user's manager. A user named SUPERVISOR, or a user
                    ' with no manager, falls back to the project's employee.
                    If lsSelectTo = "EM" Then
                        If Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                            sSubmitTO = gf_ExecuteQueryScalar("SELECT Employee.EmpManager FROM Employee WHERE EmployeeID='" & CStr(Session("gs_UserID")).Replace("'", "''") & "';", Session("cnGlobal"))
                        End If
                        If sSubmitTO.Trim = "" Or Session("gs_UserID").ToUpper = "SUPERVISOR" Then
                            sSubmitTO = gf_ExecuteQueryScalar("SELECT Project.EmployeeID FROM Project WHERE Project.ProjectID ='" & Trim(drELs(0)("ProjectID")).Replace("'", "''") & "'", Session("cnGlobal"))
                        End If
                    End If
                    ' Status transitions: null, 0 or 4 become 1 with the new approver. A status of
                    ' 1 stays 1 when the approver is unchanged and becomes 3 otherwise. For
                    ' example, ApprovedBy "P1" with new target "C2" gives status 3 and ApprovedBy
                    ' "C2". Any other status, such as 2, keeps both fields.
                    If IsDBNull(drELs(0)("ApprovalStatus")) Then
                        drELs(0)("ApprovalStatus") = 1
                        drELs(0)("ApprovedBy") = sSubmitTO
                    ElseIf drELs(0)("ApprovalStatus") = 0 Then
                        drELs(0)("ApprovalStatus") = 1
                        drELs(0)("ApprovedBy") = sSubmitTO
                    ElseIf drELs(0)("ApprovalStatus") = 1 Then
                        If sSubmitTO <> drELs(0)("ApprovedBy") Then
                            drELs(0)("ApprovalStatus") = 3
                        End If
                        drELs(0)("ApprovedBy") = sSubmitTO
                    ElseIf drELs(0)("ApprovalStatus") = 4 Then
                        drELs(0)("ApprovalStatus") = 1
                        drELs(0)("ApprovedBy") = sSubmitTO
                    End If
                    ' LastUpdated is stored in UTC, converted from the server's local time.
                    drELs(0)("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)
                    drELs(0).EndEdit()
                Else
                    approvalSubmitted = "Some of the Entries were skipped because they were already Approved"
                End If
            Next
            ' Only rows in the ModifiedCurrent state are passed to Update, so untouched rows
            ' generate no commands. Nothing is written when no row changed.
            If ds.HasChanges(DataRowState.Modified) Then da.Update(ds.Tables("DataEL").Select(Nothing, Nothing, DataViewRowState.ModifiedCurrent))
            drELs = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Link and image button both route to the same submit routine.
    ''' </summary>
    Private Sub lnkSubmit_Click(sender As System.Object, e As System.EventArgs) Handles lnkSubmit.Click
        fp_SubmitAll()
    End Sub

    Private Sub cmdSubmit_Click(sender As System.Object, e As System.Web.UI.ImageClickEventArgs) Handles cmdSubmit.Click
        fp_SubmitAll()
    End Sub

    ''' <summary>
    ''' Loads stored user and system settings into Session, ViewState and form controls. On Error
    ''' Resume Next makes a failing read or conversion skip to the next statement rather than stop
    ''' the load.
    ''' </summary>
    Private Sub fp_GetOtherSettings()
        On Error Resume Next
        Dim lsUserId As String
        Dim lsDisplaySettings As String
        Dim lsTemp() As String
        Dim lsMatchByName As String

        ' Get Settings for other form controls

        lsDisplaySettings = ""

        lsUserId = UCase(Session("gs_UserID"))
        ' The grid sort field is scoped to "EL" plus the upper-cased user ID and stored as a
        ' ready-made ORDER BY clause with a trailing space. Its default is ELDate.
        Session("EL_OrderByEL") = "ORDER BY " & gf_GetSettings(Session("cnGlobal"), "EL_GRID_SORTFLD", "ELDate", True, "EL" & lsUserId) & " "
        Session("EL_EmployeeListSortField") = gf_GetSettings(Session("cnGlobal"), "EL_EMP_SORTFLD", "EmployeeID", True, lsUserId)
        Session("EL_ProjectListSortField") = gf_GetSettings(Session("cnGlobal"), "EL_PROJ_SORTFLD", "ProjectID", True, lsUserId)
        Session("EL_ExpenseListSortField") = gf_GetSettings(Session("cnGlobal"), "EXPENSE_SORTFLD", "ExpID", True, lsUserId)
        ' CBool converts stored "True" or "False" strings. ShowVendors defaults to True and the
        ' tax and custom-field flags to False.
        Session("ShowVendors") = CBool(gf_GetSettings(Session("cnGlobal"), "SHOW_VENDORS", "True", True, lsUserId))

        Session("RBAddNewModeEE") = CBool(gf_GetSettings(Session("cnGlobal"), "RETURN_NEW_MODE_EE", "False", True, lsUserId))

        Session("ShowTax1FieldforEE") = CBool(gf_GetSettings(Session("cnGlobal"), "SHOW_TAX1_FLD_EE", "False", True, lsUserId))
        ' A hidden tax textbox is still rendered but concealed with display and visibility styles,
        ' so client scripts can still reach it. Its label is not rendered at all.
        If Session("ShowTax1FieldforEE") = True Then
            txtELTax1.Style.Add("display", "block")
            txtELTax1.Style.Add("visibility", "visible")
            lblELTax1.Visible = True
        Else
            txtELTax1.Style.Add("display", "none")
            txtELTax1.Style.Add("visibility", "hidden")
            lblELTax1.Visible = False
        End If

        Session("ShowTax2FieldforEE") = CBool(gf_GetSettings(Session("cnGlobal"), "SHOW_TAX2_FLD_EE", "False", True, lsUserId))
        If Session("ShowTax2FieldforEE") = True Then
            txtELTax2.Style.Add("display", "block")
            txtELTax2.Style.Add("visibility", "visible")
            lblELTax2.Visible = True
        Else
            txtELTax2.Style.Add("display", "none")
            txtELTax2.Style.Add("visibility", "hidden")
            lblELTax2.Visible = False
        End If

        Session("ShowTax3FieldforEE") = CBool(gf_GetSettings(Session("cnGlobal"), "SHOW_TAX3_FLD_EE", "False", True, lsUserId))
        If Session("ShowTax3FieldforEE") = True Then
            txtELTax3.Style.Add("display", "block")
            txtELTax3.Style.Add("visibility", "visible")
            lblELTax3.Visible = True
        Else
            txtELTax3.Style.Add("display", "none")
            txtELTax3.Style.Add("visibility", "hidden")
            lblELTax3.Visible = False
        End If
        ' Only users with the post permission flag can change the approved checkbox.
        If Session("giELAllowPost") = True Then
            chkApproved.Enabled = True
        Else
            chkApproved.Enabled = False
        End If

        ' Display settings are one string split on " .| ". Element 0 is the view-by index, 7 is
        ' the filter checkbox and 8 is match-by-name. The default "0" yields a single element, so
        ' the stored values below are not applied.
        lsDisplaySettings = gf_GetSettings(Session("cnGlobal"), "EL_DisplaySettings", "0", True, lsUserId)
        lsTemp = Split(lsDisplaySettings, " .| ")

        Session("UseProjectCtrl") = True
        ' Uses cmbViewBy's index as it stands before the stored view-by setting is applied further
        ' down. Project control is checked only in project view with a project entered.
        If cmbViewBy.SelectedIndex = 1 Then
            If txtEmpProj.Text <> "" Then
                Session("UseProjectCtrl") = gf_IsProjectControlON(txtEmpProj.Text.Trim, Session("cnGlobal"))
            End If
        End If
        HttpContext.Current.Session("EVALTEBILLABLEHRSONLY") = False
        ' A global (not per-user) setting, where "0" means False and any other value means True.
        If gf_GetSettings(HttpContext.Current.Session("cnGlobal"), "FRMTIMECARD_EVALTEBILLABLEHRSONLY", "0", False, "") = "0" Then
            HttpContext.Current.Session("EVALTEBILLABLEHRSONLY") = False
        Else
            HttpContext.Current.Session("EVALTEBILLABLEHRSONLY") = True
        End If
        ' Backward and forward date-entry limits in days. Both default to 365 and are kept as the
        ' returned strings.
        Session("DATE_ENT_OLDER_EXP") = gf_GetSettings(Session("cnGlobal"), "FRMEXPLOG_ELDATELIMIT", "365", False, "")
        Session("DATE_ENT_GREATER_EXP") = gf_GetSettings(Session("cnGlobal"), "FRMEXPLOG_ELDATELIMITFORWARD", "365", False, "")


        'Get the first day of the week from settings or by using the current regional setting 
        Session("FirstDayOfWeek") = gf_ConvertWeekDayToNumber(gf_GetSettings(Session("cnGlobal"), "WEEK_WEEKBEGINDAY", CultureInfo.CurrentCulture.DateTimeFormat.DayNames(0), False, ""))


        ' If there is no setting use default
        If UBound(lsTemp) > 2 Then
            ' Applied only when the split yields at least four elements. Element 8 is read only
            ' when a ninth element exists.
            cmbViewBy.SelectedIndex = lsTemp(0)
            chkFilters.Checked = lsTemp(7)
            If UBound(lsTemp) > 7 Then
                chkMatchByName.Checked = lsTemp(8)
            End If
        End If


        ' Custom-field visibility preferences go into ViewState, so they travel with this page's
        ' postbacks rather than the session.
        ViewState("ShowCustomEL_1_UserPref") = CBool(gf_GetSettings(Session("cnGlobal"), "SHOW_OTHER1_FLD_EE", "False", True, lsUserId))
        ViewState("ShowCustomEL_2_UserPref") = CBool(gf_GetSettings(Session("cnGlobal"), "SHOW_OTHER2_FLD_EE", "False", True, lsUserId))
        ViewState("ShowCustomEL_3_UserPref") = CBool(gf_GetSettings(Session("cnGlobal"), "SHOW_OTHER3_FLD_EE", "False", True, lsUserId))


        ' System-wide settings, read with an empty scope. GENERAL_CMPT defaults to "0", which
        ' CBool turns into False.
        Session("DoNotShowTotalsSys") = CBool(gf_GetSettings(Session("cnGlobal"), "SHOW_TOTALS_SYS", "False", False, ""))
        ViewState("DCAA_Compliant") = CBool(gf_GetSettings(Session("cnGlobal"), "GENERAL_CMPT", "0", False, ""))


    End Sub
    ''' <summary>
    ''' Attaches client-side handlers to the form controls. Browser autocomplete is turned off on
    ''' lookup fields because typing fills the shared lstMatch list, which each field hides again on
    ''' blur.
    ''' </summary>
    Private Sub fp_ControlAttributes()
        ' Set the onkeyup attributes of the following controls
        txtExpense.Attributes.Add("onkeyup", "javascript:GetItemsTE(this,'cmbViewBy',event);")
        txtExpense.Attributes.Add("autocomplete", "off")
        txtExpense.Attributes.Add("onblur", "javascript:hideListboxGen('lstMatch','txtExpense');")

        txtEmpProj.Attributes.Add("onkeyup", "javascript:GetItemsTE(this,'cmbViewBy',event);")
        txtEmpProj.Attributes.Add("autocomplete", "off")
        txtEmpProj.Attributes.Add("onblur", "javascript:hideListboxGen('lstMatch','txtEmpProj');")

        txtEmpProj2.Attributes.Add("onkeyup", "javascript:GetItemsTE(this,'cmbViewBy',event);")
        txtEmpProj2.Attributes.Add("autocomplete", "off")
        txtEmpProj2.Attributes.Add("onblur", "javascript:hideListboxGen('lstMatch','txtEmpProj2');")

        txtClassification.Attributes.Add("onkeyup", "javascript:GetItemsTE(this,'cmbViewBy',event);")
        txtClassification.Attributes.Add("autocomplete", "off")
        txtClassification.Attributes.Add("onblur", "javascript:hideListboxGen('lstMatch','txtClassification');")

        ' The account fields use a different lookup script, passing the key
        ' 'getincomeexpenseaccountid' to select which items to fetch.
        txtIncomeAccount.Attributes.Add("onkeyup", "javascript:GetDropdownItemsTEEL(this,event,'getincomeexpenseaccountid');")
        txtIncomeAccount.Attributes.Add("autocomplete", "off")
        txtIncomeAccount.Attributes.Add("onblur", "javascript:hideListboxGen('lstMatch','txtIncomeAccount');")

        txtExpenseAccount.Attributes.Add("onkeyup", "javascript:GetDropdownItemsTEEL(this,event,'getincomeexpenseaccountid');")
        txtExpenseAccount.Attributes.Add("autocomplete", "off")
        txtExpenseAccount.Attributes.Add("onblur", "javascript:hideListboxGen('lstMatch','txtExpenseAccount');")

        ' Charge amount on blur saves the raw value, recalculates markup and applies the global
        ' decimal count. Tabbing out moves focus to txtForeignAmount.
        txtchgAmt.Attributes.Add("onblur", "javascript:fp_SaveActualValues(this);calculateMU();EnforceNumberOfGlobalDecimals(this,'Amount');")
        txtchgAmt.Attributes.Add("onchange", "javascript:fp_SaveActualChargeAmount(this);")
        txtchgAmt.Attributes.Add("onkeydown", "javascript:FocusOnTabOut('txtForeignAmount',event);")

        chkPaid.Attributes.Add("onclick", "javascript:isPaid();")
        chkReimb.Attributes.Add("onclick", "javascript:isReimb();")

        lnkFind.Attributes.Add("href", "javascript:FindScreen();")
        cmdFind.Attributes.Add("onclick", "javascript:FindScreen();")

        ' The three tax fields share handlers: on blur they save the typed value, recalculate the
        ' amount and restore the previous tax.
        txtELTax1.Attributes.Add("onfocus", "javascript:FocusedTEandEL(this);")
        txtELTax1.Attributes.Add("onblur", "javascript:fp_SaveActualValues(this);calcAmount(this);RestorePreviousTax(this);")

        txtELTax2.Attributes.Add("onfocus", "javascript:FocusedTEandEL(this);")
        txtELTax2.Attributes.Add("onblur", "javascript:fp_SaveActualValues(this);calcAmount(this);RestorePreviousTax(this);")

        txtELTax3.Attributes.Add("onfocus", "javascript:FocusedTEandEL(this);")
        txtELTax3.Attributes.Add("onblur", "javascript:fp_SaveActualValues(this);calcAmount(this);RestorePreviousTax(this);")

        ' Each day, month and year trio is validated as a group, passing its own three control
        ' IDs. The trios are entry date, second date and paid date.
        ddDay.Attributes.Add("onchange", "javascript:validateDates2('ddDay','ddMonth','ddYear');")
        ddMonth.Attributes.Add("onchange", "javascript:validateDates2('ddDay','ddMonth','ddYear');")
        ddYear.Attributes.Add("onchange", "javascript:validateDates2('ddDay','ddMonth','ddYear');")

        ddDay2.Attributes.Add("onchange", "javascript:validateDates2('ddDay2','ddMonth2','ddYear2');")
        ddMonth2.Attributes.Add("onchange", "javascript:validateDates2('ddDay2','ddMonth2','ddYear2');")
        ddYear2.Attributes.Add("onchange", "javascript:validateDates2('ddDay2','ddMonth2','ddYear2');")

        ddDayPaid.Attributes.Add("onchange", "javascript:validateDates2('ddDayPaid','ddMonthPaid','ddYearPaid');")
        ddMonthPaid.Attributes.Add("onchange", "javascript:validateDates2('ddDayPaid','ddMonthPaid','ddYearPaid');")
        ddYearPaid.Attributes.Add("onchange", "javascript:validateDates2('ddDayPaid','ddMonthPaid','ddYearPaid');")

        ' Today, next and previous links shift the first date trio. The links below do the same
        ' for the second trio.
        lnkToday.Attributes.Add("href", "javascript:ChangeDate2('ddDay','ddMonth','ddYear','today');")
        lnkNextDay.Attributes.Add("href", "javascript:ChangeDate2('ddDay','ddMonth','ddYear','next');")
        lnkPreviousDay.Attributes.Add("href", "javascript:ChangeDate2('ddDay','ddMonth','ddYear','previous');")


        lnkToday2.Attributes.Add("href", "javascript:ChangeDate2('ddDay2','ddMonth2','ddYear2','today');")
        lnkNextDay2.Attributes.Add("href", "javascript:ChangeDate2('ddDay2','ddMonth2','ddYear2','next');")
        lnkPreviousDay2.Attributes.Add("href", "javascript:ChangeDate2('ddDay2','ddMonth2','ddYear2','previous');")

        lnkPrintEL2.Attributes.Add("onclick", "javascript:return PrintELReport('EL1');")

        txtELDescription.Attributes.Add("onblur", "javascript:checklength(this, '100');CleanString(this);")

        ' The session's short date-time pattern is embedded in the script, so stamps inserted into
        ' txtELMemo follow the user's format.
        memoTimeStamp.Attributes.Add("OnClick", "javascript:insertTimeStamp('txtELMemo','" & Session("ShortDateTimePattern") & "');")

    End Sub
End Class
