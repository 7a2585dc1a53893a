' Implements the page for reviewing Personal Time Off requests: it lists them in a paged, sortable
' grid filtered by date range, approval status and an employee or group range, and lets the user
' approve, reject, unapprove, edit memos, delete and print. Page_Load checks the session and
' permissions, then builds the filters and binds the grid. Each action loops over the checked grid
' rows, writes to PTORequests through the shared connection held in Session("cnGlobal"), and then
' calls fp_BindGrid again. Permission flags, the employee filter and the last sort are kept in
' ViewState so that every postback rebuilds the same SQL.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data.OleDb
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Web

Partial Public Class PTO_PTOReview
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Runs on every request. The session and security gates come first because Response.End stops
    ''' the page before any control is filled or any event handler runs.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' A session is treated as valid only when the stored ID matches the current ASP.NET
        ' session ID, so a new or expired session fails this test.
        If Session("ID") <> Session.SessionID Then
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If
        ' Module-level access is read from the session; the finer per-action flags are worked out
        ' later by fp_getUserSecurityPTO.
        If Session("MainSecurity_PTO") = False Then
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If
        gp_AddGlobalClientVar(Me.Page)

        ' The order below matters. The security flags must be in ViewState before fp_FillDD builds
        ' its employee filter. The date dropdowns must hold items before fp_FillDatedd sets their
        ' SelectedValue. The saved checkbox settings must be restored before fp_BindGrid reads
        ' them to build its status filter.
        If Not Page.IsPostBack Then
            Call fp_getUserSecurityPTO()
            Call fp_ImplementSecurities()

            ' The dropdowns are filled here only. On later postbacks their items and selections
            ' come back from ViewState.
            Call gp_FillDateDropdowns(ddMonthTo, ddDayTo, ddYearTo, True)
            Call gp_FillDateDropdowns(ddMonthFrom, ddDayFrom, ddYearFrom, True)

            Call fp_FillCombos()
            Call fp_FillDD()

            Call fp_GetLastUserInfo()

            Call fp_FillDatedd()
            Call fp_BindGrid(0, 15)
            Call gp_MessageAlert(10, Me.Page, False)

            ''Added to from time management screen TimeManagement
            If Not Request.QueryString("PTOID") Is Nothing Then
                ' The value must parse as a GUID before it is placed into SQL. Any other value
                ' leaves the default grid as it is.
                If Request.QueryString("PTOID") <> "" AndAlso ff_IsPTOID(Request.QueryString("PTOID").ToString) Then
                    ' The condition is passed as the third argument, which fp_BindGrid appends
                    ' where it would normally put the ORDER BY clause. The query therefore gets an
                    ' extra "AND PTOID=..." condition and no sort clause, which should give a
                    ' single row.
                    fp_BindGrid(0, 15, " AND PTOID=" & gf_AppendSQLInsertString(Request.QueryString("PTOID").ToString, "GUID", Session("gs_DataProvider")))
                    ' Selecting row 0 and calling the selection handler directly loads that
                    ' request's memos and workflow links, just as a click on the row would.
                    Me.gridPTOReview.SelectedIndex = 0
                    gridPTOReview_SelectedIndexChanged(Nothing, Nothing)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Restores the four status checkboxes from the per-user setting that fp_SaveDisplaySettings
    ''' writes when the page is closed.
    ''' </summary>
    Private Sub fp_GetLastUserInfo()
        Dim ls_LastUserINFO As String

        Dim ls_Username As String = UCase(Session("gs_UserID"))

        ' The key is stored per user under the upper-cased user ID, so each user keeps their own
        ' checkbox state. "0" is the default when nothing has been saved.
        ls_LastUserINFO = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "PTO_REVIEW_Setting", "0", True, ls_Username)

        ' A saved value looks like "1,0,1,0", one flag per checkbox in the order approved,
        ' unapproved, submitted, rejected. Each "1" or "0" string converts to True or False when
        ' assigned to Checked.
        Dim g_array = Split(ls_LastUserINFO, ",")
        If UBound(g_array) > 1 Then
            chkApprovedOnly.Checked = g_array(0)
            chkUnApprovedOnly.Checked = g_array(1)
            chkSubmittedOnly.Checked = g_array(2)
            chkRejectedOnly.Checked = g_array(3)
        End If
    End Sub

    ''' <summary>
    ''' Builds the "1,0,1,0" string that fp_GetLastUserInfo reads back. Any failure while saving is
    ''' swallowed, so closing the page never stops because of a settings error.
    ''' </summary>
    Private Sub fp_SaveDisplaySettings()
        Dim ls_LastUserINFO As String
        Dim ls_Username As String = Session("gs_UserID").ToUpper

        Try
            ' In VB True is -1, so negating CBool gives 1 for a checked box and 0 for an unchecked
            ' one. For example, approved and submitted checked produce "1,0,1,0".
            ls_LastUserINFO = CStr(-CBool(chkApprovedOnly.Checked))
            ls_LastUserINFO += "," & CStr(-CBool(chkUnApprovedOnly.Checked))
            ls_LastUserINFO += "," & CStr(-CBool(chkSubmittedOnly.Checked))
            ls_LastUserINFO += "," & CStr(-CBool(chkRejectedOnly.Checked))
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "PTO_REVIEW_Setting", ls_LastUserINFO, True, ls_Username)
        Catch ex As Exception
        End Try
    End Sub

#Region "View By Item"
    ''' <summary>
    ''' The five entries are positional. fp_FillDD, ff_GetEmpQuery and fp_PrintReport all switch on
    ''' SelectedIndex 0 to 4 (all, employees, the vendor-labelled set, employee groups,
    ''' vendor-labelled groups), so the array order must not change.
    ''' </summary>
    Private Sub fp_FillCombos()
        Dim m_ViewBy() As String = {"All " & Session("gs_Employee_CusLabels_0") & " and " & Session("VNDRCustonLabel") & "", Session("gs_Employee_CusLabels_0") & " Only", Session("VNDRCustonLabel") & " Only", Session("gs_Employee_CusLabels_0") & " Groups", Session("VNDRCustonLabel") & " Groups"}

        ddViewBy.DataSource = m_ViewBy
        ddViewBy.DataBind()
    End Sub
    ''' <summary>
    ''' Client attributes are added in PreRender, after all event handlers have run, so each
    ''' rendered page carries them whatever happened during the postback.
    ''' </summary>
    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        Call fp_AddControlAttributes()
    End Sub
#End Region

#Region "Dates"
    ''' <summary>
    ''' Converts the chosen period in ddPTOPeriod into concrete From and To dates in the day, month
    ''' and year dropdowns, which fp_BindGrid later reads. The manual date controls are enabled only
    ''' for the CUSTOM period.
    ''' </summary>
    Private Sub fp_FillDatedd()
        pnlDateFrom.Enabled = False
        pnlDateTo.Enabled = False
        ImgCalendarFrom.Visible = False
        ImgCalendarTo.Visible = False

        ''**For Dates
        Dim StartDate As Date
        Dim EndDate As Date

        ' Several cases below find the first day of a month by subtracting (day-of-month minus 1)
        ' days. For example, on day 15, k is 14, so StartDate moves back to day 1. Adding one
        ' month and then subtracting one day gives the last day of that month.
        Select Case ddPTOPeriod.SelectedValue.ToString().ToUpper()
            ' ALL skips the shared assignment at the end and writes the dropdowns directly: a
            ' fixed early start on day 1 of month 1, and an end on day 1 of month 1 of next year,
            ' so every request up to the end of this year is included.
            Case "ALL" : ddDayFrom.SelectedValue = 1 : ddMonthFrom.SelectedValue = 1 : ddYearFrom.SelectedValue = 1970 : ddDayTo.SelectedValue = 1 : ddMonthTo.SelectedValue = 1 : ddYearTo.SelectedValue = Today.Year + 1
            ' Worked example: on day 20 of a 31-day month, k is 19, the start becomes day 1, and
            ' one month later minus one day gives day 31 of the same month.
            Case "THIS MONTH" : StartDate = Now.ToString() : EndDate = Now.ToString() : Dim k As Integer : k = Val(DatePart(DateInterval.Day, StartDate, Microsoft.VisualBasic.FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)) - 1 : StartDate = DateAdd(DateInterval.Day, -1 * k, StartDate) : EndDate = DateAdd(DateInterval.Month, 1, StartDate) : EndDate = DateAdd(DateInterval.Day, -1, EndDate)
            ' The same arithmetic as THIS MONTH, applied to a date one month back, so the range
            ' covers the whole previous calendar month.
            Case "LAST MONTH" : StartDate = DateAdd(DateInterval.Month, -1, Now()).ToString() : EndDate = DateAdd(DateInterval.Month, -1, Now()).ToString() : Dim k As Integer : k = Val(DatePart(DateInterval.Day, StartDate, Microsoft.VisualBasic.FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)) - 1 : StartDate = DateAdd(DateInterval.Day, -1 * k, StartDate) : EndDate = DateAdd(DateInterval.Month, 1, StartDate) : EndDate = DateAdd(DateInterval.Day, -1, EndDate)
            ' The start is fixed at the early base date. Only the end is moved, to the last day of
            ' the previous month, so every request up to the end of last month is included.
            Case "AS OF LAST MONTH" : StartDate = gf_ConvertDateToString("1", "1", "1970") : EndDate = DateAdd(DateInterval.Month, -1, Now()).ToString() : Dim k As Integer : k = Val(DatePart(DateInterval.Day, EndDate, Microsoft.VisualBasic.FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)) - 1 : EndDate = DateAdd(DateInterval.Day, -1 * k, EndDate) : EndDate = DateAdd(DateInterval.Month, 1, EndDate) : EndDate = DateAdd(DateInterval.Day, -1, EndDate)
            ' DayOfYear minus 1 days before today is the first day of the current year. The range
            ' ends today.
            Case "THIS YEAR TO DATE" : StartDate = DateAdd(DateInterval.Day, -1 * Today.DayOfYear + 1, Today) : EndDate = Now.ToShortDateString()
            Case "THIS YEAR" : StartDate = DateAdd(DateInterval.Day, -1 * Today.DayOfYear + 1, Today) : EndDate = DateAdd(DateInterval.Month, 12, StartDate) : EndDate = DateAdd(DateInterval.Day, -1, EndDate)
            ' Both fiscal cases depend on Session("gs_CoFYBeginDate") holding a value that CDate
            ' can convert.
            Case "THIS FISCAL YEAR TO DATE" : StartDate = CDate(Session("gs_CoFYBeginDate")) : EndDate = Now.ToShortDateString()
            Case "THIS FISCAL YEAR" : StartDate = CDate(Session("gs_CoFYBeginDate")) : EndDate = DateAdd(DateInterval.Month, 12, StartDate) : EndDate = DateAdd(DateInterval.Day, -1, EndDate)
            ' First builds the full previous month, as in LAST MONTH, then moves only the start
            ' back one more month, so the range covers the two complete months before the current
            ' one.
            Case "LAST 2 MONTHS" : StartDate = DateAdd(DateInterval.Month, -1, Now()).ToString() : EndDate = DateAdd(DateInterval.Month, -1, Now()).ToString() : Dim k As Integer : k = Val(DatePart(DateInterval.Day, StartDate, Microsoft.VisualBasic.FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)) - 1 : StartDate = DateAdd(DateInterval.Day, -1 * k, StartDate) : EndDate = DateAdd(DateInterval.Month, 1, StartDate) : EndDate = DateAdd(DateInterval.Day, -1, EndDate) : StartDate = DateAdd(DateInterval.Month, -1, StartDate).ToString()
            ' Same as LAST 2 MONTHS, but the start moves back two months, so the range covers the
            ' three complete months before the current one.
            Case "LAST 3 MONTHS" : StartDate = DateAdd(DateInterval.Month, -1, Now()).ToString() : EndDate = DateAdd(DateInterval.Month, -1, Now()).ToString() : Dim k As Integer : k = Val(DatePart(DateInterval.Day, StartDate, Microsoft.VisualBasic.FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)) - 1 : StartDate = DateAdd(DateInterval.Day, -1 * k, StartDate) : EndDate = DateAdd(DateInterval.Month, 1, StartDate) : EndDate = DateAdd(DateInterval.Day, -1, EndDate) : StartDate = DateAdd(DateInterval.Month, -2, StartDate).ToString()

            ' CUSTOM unlocks the date panels and calendar images and takes the range from whatever
            ' the dropdowns already hold. Writing those values back below leaves them unchanged.
            Case "CUSTOM" : pnlDateFrom.Enabled = True : pnlDateTo.Enabled = True : ImgCalendarFrom.Visible = True : ImgCalendarTo.Visible = True : StartDate = gf_ConvertDateToString(ddDayFrom.SelectedValue, ddMonthFrom.SelectedValue, ddYearFrom.SelectedValue) : EndDate = gf_ConvertDateToString(ddDayTo.SelectedValue, ddMonthTo.SelectedValue, ddYearTo.SelectedValue)
        End Select

        ' Every period except ALL writes its computed dates into the dropdowns here, which gives
        ' fp_BindGrid one place to read the range from.
        If ddPTOPeriod.SelectedValue.ToString().ToUpper() <> "ALL" Then
            ddDayFrom.SelectedValue = StartDate.Day
            ddMonthFrom.SelectedValue = StartDate.Month
            ddYearFrom.SelectedValue = StartDate.Year
            ddDayTo.SelectedValue = EndDate.Day
            ddMonthTo.SelectedValue = EndDate.Month
            ddYearTo.SelectedValue = EndDate.Year
        End If

    End Sub
#End Region

#Region "Add ControlAttributes"
    ''' <summary>
    ''' Attaches client-side behaviour: autocomplete on the From and To range boxes, confirmation on
    ''' reject and delete, input filtering on the two memo areas, and date checks on the dropdowns.
    ''' </summary>
    Private Sub fp_AddControlAttributes()
        ' Any text containing '[' is cleared before the lookup runs. 'PTOReviewTableAjax' is the
        ' same key under which fp_FillDD stores the lookup table in Session.
        txtFrom.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'PTOReviewTableAjax',true)")
        txtFrom.Attributes.Add("autocomplete", "off")
        txtFrom.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtFrom')")

        txtTo.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'PTOReviewTableAjax',true)")
        txtTo.Attributes.Add("autocomplete", "off")
        txtTo.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtTo')")

        cmdReject.Attributes.Add("onclick", "Javascript:return PTORejectMessageConfirm();")

        lnkReject.Attributes.Add("onclick", "Javascript:return PTORejectMessageConfirm();")

        ' Both memo areas run the same client-side cleaning and key filtering. The text is also
        ' passed through gf_CleanString on the server in fp_UpdatePTO.
        txtAreaPTORequest.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtAreaPTORequest.Attributes.Add("onkeypress", "javascript:return AlphaNumericMemoOnly(event)")

        txtAreaPTOApproval.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtAreaPTOApproval.Attributes.Add("onkeypress", "javascript:return AlphaNumericMemoOnly(event)")

        ' The confirmation appears only while the server-rendered delete button is enabled. The
        ' grid checkboxes enable that button on the client, and fp_BindGrid disables it after
        ' every rebind.
        cmdDelete.Attributes.Add("onclick", "Javascript:if(document.getElementById('cmdDelete').disabled==true){return false;} else{ return confirm('Are you sure you want to delete the PTO Request(s)?');}")

        lnkDelete.Attributes.Add("onclick", "Javascript:if(document.getElementById('cmdDelete').disabled==true){return false;} else{ return confirm('Are you sure you want to delete the PTO Request(s)?');}")


        '***For Dates
        ddDayFrom.Attributes.Add("onchange", "javascript:validateDates2('ddDayFrom','ddMonthFrom','ddYearFrom');")
        ' Each dropdown of a triplet passes all three ids of its own triplet, so a change to the
        ' day, month or year checks the whole From date or the whole To date.
        ddMonthFrom.Attributes.Add("onchange", "javascript:validateDates2('ddDayFrom','ddMonthFrom','ddYearFrom');")
        ddYearFrom.Attributes.Add("onchange", "javascript:validateDates2('ddDayFrom','ddMonthFrom','ddYearFrom');")
        ddDayTo.Attributes.Add("onchange", "javascript:validateDates2('ddDayTo','ddMonthTo','ddYearTo');")
        ddMonthTo.Attributes.Add("onchange", "javascript:validateDates2('ddDayTo','ddMonthTo','ddYearTo');")
        ddYearTo.Attributes.Add("onchange", "javascript:validateDates2('ddDayTo','ddMonthTo','ddYearTo');")

    End Sub
#End Region

#Region "Fill Employee Combos"
    ''' <summary>
    ''' Builds the employee-visibility filter from the permission flags, then loads the entries for
    ''' the current View By choice into Session("PTOReviewTableAjax"). That table feeds the
    ''' autocomplete on txtFrom and txtTo. It also points the list pop-up buttons at the matching
    ''' list type.
    ''' </summary>
    Private Sub fp_FillDD()
        Dim lt_EMPVND As DataTable = Nothing
        Dim li_L1 As Integer
        Dim li_L2 As Integer
        Dim ls_SQL As String = ""
        '****Make Class Filter And view filters******

        If Me.ViewState("giPTO_AllowReadUpdateAllEmployeeData") = False Then
            ' With the manager flag set, the user sees their own ID and every employee whose
            ' EmpManager is the user. With neither flag set, only their own ID is visible.
            If Me.ViewState("giPTO_AllowReadUpdateEmployeeIManage") = True Then
                Me.ViewState("gs_EmpFilter") = "AND ((EmployeeID = '" & Session("gs_UserID") & "') OR EmployeeID in ( SELECT EmployeeID FROM Employee WHERE EmpManager='" & Session("gs_UserID") & "')) "
            Else
                Me.ViewState("gs_EmpFilter") = "AND (EmployeeID = '" & Session("gs_UserID") & "') "
            End If
        Else
            ' The all-data case limits rows to the IDs returned by ff_GetEmpQuery, which depend on
            ' the current View By choice and range, plus the SUPERVISOR ID.
            Me.ViewState("gs_EmpFilter") = "AND (EmployeeID IN (" & ff_GetEmpQuery() & ") OR EmployeeID='SUPERVISOR') "
        End If
        Try
            ' The branches differ mainly in concatenation syntax. The SQL provider uses + with
            ' coalesce, and the other provider uses &. Every branch returns a ProjectID value and
            ' a display ID of the form "key |. name".
            Select Case ddViewBy.SelectedIndex
                Case 0
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        ls_SQL = "SELECT  EmployeeID AS ProjectID, EmployeeID + ' |. ' + coalesce(EmpFName,'')  as ID "
                    Else
                        ls_SQL = "SELECT EmployeeID AS ProjectID, EmployeeID & "" |. "" & EmpFName  as ID "
                    End If

                    ls_SQL += " FROM Employee WHERE Status = 'Active' "
                    ls_SQL += Me.ViewState("gs_EmpFilter") & ";"
                    ' li_L1 and li_L2 are passed unchanged to the list window as txtBx and ReqObj,
                    ' so each View By case must keep its own pair.
                    li_L1 = 2
                    li_L2 = 1
                Case 1
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        ls_SQL = "SELECT  EmployeeID AS ProjectID, EmployeeID + ' |. ' + coalesce(EmpFName,'')  as ID "
                    Else
                        ls_SQL = "SELECT EmployeeID AS ProjectID, EmployeeID & "" |. "" & EmpFName  as ID "
                    End If

                    ls_SQL += " FROM Employee WHERE Status = 'Active' AND IsSub=0 "
                    ls_SQL += Me.ViewState("gs_EmpFilter") & ";"
                    li_L1 = 1
                    li_L2 = 0
                Case 2
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        ls_SQL = "SELECT  EmployeeID AS ProjectID, EmployeeID + ' |. ' + coalesce(EmpFName,'')  as ID "
                    Else
                        ls_SQL = "SELECT EmployeeID AS ProjectID, EmployeeID & "" |. "" & EmpFName  as ID "
                    End If

                    ls_SQL += " FROM Employee WHERE Status = 'Active' AND IsSub=-1 "
                    ls_SQL += Me.ViewState("gs_EmpFilter") & ";"
                    li_L1 = 1
                    li_L2 = 2
                Case 3
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        ls_SQL = "SELECT  EGID AS ProjectID, EGID + ' |. ' + coalesce(EGName,'')  as ID "
                    Else
                        ls_SQL = "SELECT EGID AS ProjectID, EGID & "" |. "" & EGName  as ID "
                    End If

                    ' The group views list only active groups and split them by the IsVendorGroup
                    ' flag. They do not apply the employee visibility filter.
                    ls_SQL += " FROM EmployeeGroup WHERE IsInActive = 0 AND IsVendorGroup=0;"
                    li_L1 = 6
                    li_L2 = 0
                Case 4
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        ls_SQL = "SELECT  EGID AS ProjectID, EGID + ' |. ' + coalesce(EGName,'')  as ID "
                    Else
                        ls_SQL = "SELECT EGID AS ProjectID, EGID & "" |. "" & EGName  as ID "
                    End If

                    ls_SQL += " From EmployeeGroup WHERE IsInActive = 0 AND IsVendorGroup=-1;"
                    li_L1 = 26
                    li_L2 = 0
            End Select
            ' The pop-up receives both permission flags as query parameters, so the list it shows
            ' matches the same access rules used here.
            imgListFrom.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=" & li_L1 & "&ReqObj=" & li_L2 & "&reqtextbxName=txtFrom&flts=True&TERUDNUrTEs=" & Me.ViewState("giPTO_AllowReadUpdateAllEmployeeData") & "&EmpMNGR=" & Me.ViewState("giPTO_AllowReadUpdateEmployeeIManage") & "','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();")
            imgListTo.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=" & li_L1 & "&ReqObj=" & li_L2 & "&reqtextbxName=txtTo&flts=True&TERUDNUrTEs=" & Me.ViewState("giPTO_AllowReadUpdateAllEmployeeData") & "&EmpMNGR=" & Me.ViewState("giPTO_AllowReadUpdateEmployeeIManage") & "','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();")

            ' Any failure leaves the previous session table in place, because the Catch block is
            ' empty.
            lt_EMPVND = gf_GetDataTable(CType(Session("CnGlobal"), OleDbConnection), ls_SQL, 1, 10, Session("MaximumRecords"), True)
            Session("PTOReviewTableAjax") = lt_EMPVND
        Catch ex As Exception
        Finally
        End Try

    End Sub

    ''' <summary>
    ''' Clears the range boxes because IDs typed for one View By mode (for example an employee) have
    ''' no meaning in another (for example a group). The lookup data is then reloaded for the new
    ''' mode.
    ''' </summary>
    Protected Sub ddViewBy_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddViewBy.SelectedIndexChanged
        Me.txtFrom.Text = ""
        Me.txtTo.Text = ""
        fp_FillDD()
        txtFrom.Focus()
    End Sub
#End Region

#Region "Bind Grid"
    ''' <summary>
    ''' Rebuilds the grid for one page. A COUNT query sets VirtualItemCount for custom paging, then
    ''' gf_GetDataTable fetches only page pCurrentPage of size pPageSize. pSortField, when given,
    ''' must be a complete " ORDER BY ...;" clause, because it is appended unchanged.
    ''' </summary>
    Private Sub fp_BindGrid(Optional ByVal pCurrentPage As Short = 0, Optional ByVal pPageSize As Short = 15, Optional ByVal pSortField As String = "")
        Dim ls_sql As String = ""
        Dim lt_PTOReviewGrid As New DataTable
        ' The range is always read from the dropdowns, which fp_FillDatedd keeps in line with the
        ' chosen period.
        Dim ls_StartDate As String = gf_ConvertDateToString(ddDayFrom.SelectedValue, ddMonthFrom.SelectedValue, ddYearFrom.SelectedValue)
        Dim ls_EndDate As String = gf_ConvertDateToString(ddDayTo.SelectedValue, ddMonthTo.SelectedValue, ddYearTo.SelectedValue)
        Try
            Dim ls_DateCheck As String = ""

            ' ls_DateCheck holds the rest of the WHERE clause. The caller's prefix "(DateRequested
            ' BETWEEN " opens the bracket that the ") " here closes. JET needs # delimiters for
            ' dates, and other providers get quoted strings.
            If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                ls_DateCheck = "#" & MakeUSDATE(CDate(ls_StartDate), False) & "# AND #" & MakeUSDATE(CDate(ls_EndDate), False) & "#) "
            Else
                ls_DateCheck = "'" & MakeUSDATE(CDate(ls_StartDate), False) & "' AND '" & MakeUSDATE(CDate(ls_EndDate), False) & "') "
            End If

            If chkApprovedOnly.Checked = True Then ls_sql = "ApprovalStatus=2"
            If chkUnApprovedOnly.Checked = True Then ls_sql += If(ls_sql.Trim() = "", "ApprovalStatus <> 2", " OR ApprovalStatus <> 2")
            If chkSubmittedOnly.Checked = True Then ls_sql += If(ls_sql.Trim() = "", "ApprovalStatus = 1", " OR ApprovalStatus = 1")
            If chkRejectedOnly.Checked = True Then ls_sql += If(ls_sql.Trim() = "", "ApprovalStatus = 4", " OR ApprovalStatus = 4")
            ' With no box checked, the fallback condition accepts every row that has a status
            ' value.
            If ls_sql.Trim() = "" Then ls_sql = "(ApprovalStatus IS NOT NULL) OR (ApprovalStatus > 0)"

            ls_DateCheck += " AND (" & ls_sql & ")"

            '****Make Class Filter And view filters******

            If Me.ViewState("giPTO_AllowReadUpdateAllEmployeeData") = False Then
                ' The same visibility rules as fp_FillDD are rebuilt here, this time qualified
                ' with the PTORequests table name.
                If Me.ViewState("giPTO_AllowReadUpdateEmployeeIManage") = True Then
                    ls_DateCheck += "AND ((PTORequests.EmployeeID = '" & Session("gs_UserID") & "') OR PTORequests.EmployeeID in (Select EmployeeID from Employee where EmpManager='" & Session("gs_UserID") & "')) "
                Else
                    ls_DateCheck += "AND (PTORequests.EmployeeID = '" & Session("gs_UserID") & "') "
                End If
            Else
                ls_DateCheck += "AND (PTORequests.EmployeeID IN (" & ff_GetEmpQuery() & ") or PTORequests.EmployeeID='SUPERVISOR') "
            End If

            ' The count uses exactly the same WHERE clause as the page query, so the pager's page
            ' count matches the rows that can actually be fetched.
            Dim li_TotalRows As Object = gf_ExecuteQueryScalar("SELECT COUNT(*) FROM PTORequests WHERE (DateRequested BETWEEN " & ls_DateCheck, CType(Session("cnGlobal"), OleDbConnection))
            If li_TotalRows <> "" Then
                gridPTOReview.VirtualItemCount = li_TotalRows
            Else
                gridPTOReview.VirtualItemCount = 0
            End If
            ' The page index is set before DataBind so that the pager shows the requested page.
            gridPTOReview.CurrentPageIndex = pCurrentPage

            ' When no sort is passed, the last sort saved by gridPTOReview_SortCommand is reused.
            ' If none has been saved, newest requests come first.
            If pSortField = "" Then pSortField = If(Me.ViewState("fs_LastSortField_PTO") Is Nothing, " ORDER BY DateRequested DESC;", " ORDER BY " & Me.ViewState("fs_LastSortField_PTO") & " " & Me.ViewState("fs_LastSortOrder_PTO") & ";")
            ls_sql = "SELECT * FROM PTORequests WHERE (DateRequested BETWEEN " & ls_DateCheck & pSortField
            lt_PTOReviewGrid = gf_GetDataTable(CType(Session("CnGlobal"), OleDbConnection), ls_sql, pCurrentPage, pPageSize, Session("MaximumRecords"), False)
            gridPTOReview.DataSource = lt_PTOReviewGrid
            gridPTOReview.DataBind()

            ' After each rebind no row is selected, so delete is disabled and the memo areas are
            ' cleared. gridPTOReview_SelectedIndexChanged turns delete back on when a row is
            ' chosen.
            cmdDelete.Enabled = False
            txtAreaPTOApproval.Value = ""
            txtAreaPTORequest.Value = ""
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Returns a SELECT of EmployeeIDs for use inside an IN (...) subquery. It narrows by the typed
    ''' range only when both txtFrom and txtTo hold text; otherwise only the View By type filter
    ''' applies. Quotes are doubled in the typed text before it is placed in the SQL.
    ''' </summary>
    Private Function ff_GetEmpQuery() As String
        Dim ls_sql As String = "SELECT EmployeeID FROM Employee "

        Try
            Select Case ddViewBy.SelectedIndex
                Case 0
                    ' The range applies only when both boxes are filled. Trimming first means a
                    ' box holding only spaces counts as empty.
                    If txtFrom.Text.Trim() = "" Or txtTo.Text.Trim() = "" Then
                        ls_sql = "SELECT EmployeeID  FROM Employee "
                    Else
                        ls_sql = "SELECT EmployeeID FROM Employee where EmployeeID Between '" & txtFrom.Text.Trim().Replace("'", "''") & "' AND '" & txtTo.Text.Trim().Replace("'", "''") & "'"
                    End If

                Case 1
                    If txtFrom.Text.Trim() = "" Or txtTo.Text.Trim() = "" Then
                        ls_sql = "SELECT EmployeeID FROM Employee where isSub=0"
                    Else
                        ls_sql = "SELECT EmployeeID FROM Employee WHERE EmployeeID BETWEEN '" & txtFrom.Text.Trim().Replace("'", "''") & "' AND '" & txtTo.Text.Trim().Replace("'", "''") & "' AND isSub=0 "
                    End If
                Case 2
                    If txtFrom.Text.Trim() = "" Or txtTo.Text.Trim() = "" Then
                        ls_sql = "SELECT EmployeeID FROM Employee where isSub=-1"
                    Else
                        ls_sql = "SELECT EmployeeID FROM Employee WHERE EmployeeID BETWEEN '" & txtFrom.Text.Trim().Replace("'", "''") & "' AND '" & txtTo.Text.Trim().Replace("'", "''") & "' AND isSub=-1 "
                    End If
                ' For employee groups, the range is compared with EGID through
                ' employeeGroupDetail, and DISTINCT drops duplicates when an employee belongs to
                ' several groups in the range.
                Case 3
                    If txtFrom.Text.Trim() = "" Or txtTo.Text.Trim() = "" Then
                        ls_sql = "SELECT EmployeeID  FROM Employee where isSub=0"
                    Else
                        ls_sql = "SELECT Distinct Employee.EmployeeID FROM Employee LEFT JOIN employeeGroupDetail ON  employeeGroupDetail.EmployeeID=Employee.EmployeeID  WHERE EGID between '" & txtFrom.Text.Trim().Replace("'", "''") & "' AND '" & txtTo.Text.Trim().Replace("'", "''") & "' AND Employee.IsSub=0"
                    End If
                ' With no range, this view returns all employees. With a range, it keeps employees
                ' whose IsSub is not zero.
                Case 4
                    If txtFrom.Text.Trim() = "" Or txtTo.Text.Trim() = "" Then
                        ls_sql = "SELECT EmployeeID  FROM Employee"
                    Else
                        ls_sql = "SELECT Distinct Employee.EmployeeID FROM Employee LEFT JOIN EmployeeGroupDetail ON  EmployeeGroupDetail.EmployeeID=Employee.EmployeeID  WHERE EGID between '" & txtFrom.Text.Trim().Replace("'", "''") & "' AND '" & txtTo.Text.Trim().Replace("'", "''") & "' AND Employee.IsSub <>0 "
                    End If
            End Select
            ' If anything fails, the Catch block falls through, and the second Return passes back
            ' whatever value ls_sql held at that point.
            Return ls_sql
        Catch ex As Exception
        End Try
        Return ls_sql
    End Function
#End Region

#Region "Security"

    ''' <summary>
    ''' Sets all six permission flags to True, reads the user's security string for this screen, and
    ''' then turns off each flag whose slot holds 0. This happens only when security is on and the
    ''' user is not SUPERVISOR. The flags live in ViewState so later postbacks can check them
    ''' without querying again.
    ''' </summary>
    Private Function fp_getUserSecurityPTO() As Boolean
        Dim ls_Security As String = ""
        ' Seven slots, indexed 0 to 6, all preset to 1 so that a missing value means the
        ' permission is allowed.
        Dim ystates(6) As Byte
        Dim LoopCounter As Short
        Dim LoopLCNT As Short
        'Default Security
        Me.ViewState("giPTO_AllowRead") = True
        Me.ViewState("giPTO_AllowUpdateDelete") = True
        Me.ViewState("giPTO_AllowPrint") = True
        Me.ViewState("giPTO_AllowApproveReject") = True
        Me.ViewState("giPTO_AllowReadUpdateAllEmployeeData") = True
        Me.ViewState("giPTO_AllowReadUpdateEmployeeIManage") = True
        For LoopCounter = 0 To 6
            ystates(LoopCounter) = "1"
        Next
        ls_Security = gf_GetSecuritySettings(49, Session("gs_UserID"), CType(Session("cnGlobal"), OleDbConnection), True, False)
        ' Empty fields become "1". For example, "1||0" becomes "1|1|0". Each pass fills only every
        ' other empty field in a run of empty fields, which is why the same Replace is applied
        ' three times.
        ls_Security = ls_Security.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")

        ' The values sit at even offsets with a separator between them, so stepping by 2 picks one
        ' value per slot. For example, "1|0|1" gives slots 0 to 2 as 1, 0 and 1. A character
        ' beyond slot 6, or one that cannot convert to Byte, throws inside the Try and is skipped.
        For LoopCounter = 0 To Len(Trim((ls_Security))) - 1 Step 2
            Try
                ystates(LoopLCNT) = ls_Security.Substring(LoopCounter, 1)
            Catch ex As Exception
            End Try
            LoopLCNT = LoopLCNT + 1
        Next
        If Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
            If ystates(0) = 0 Then Me.ViewState("giPTO_AllowRead") = False
            If ystates(1) = 0 Then Me.ViewState("giPTO_AllowUpdateDelete") = False
            If ystates(2) = 0 Then Me.ViewState("giPTO_AllowPrint") = False
            If ystates(3) = 0 Then Me.ViewState("giPTO_AllowApproveReject") = False
            If ystates(4) = 0 Then Me.ViewState("giPTO_AllowReadUpdateAllEmployeeData") = False
            If ystates(5) = 0 Then Me.ViewState("giPTO_AllowReadUpdateEmployeeIManage") = False
        End If

    End Function

    ''' <summary>
    ''' Applies the ViewState flags to the page. Without read access, the response ends right away.
    ''' Each missing right disables both the image-button and link-button form of its actions.
    ''' </summary>
    Private Sub fp_ImplementSecurities()
        If Me.ViewState("giPTO_AllowRead") = False Then
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If
        If Me.ViewState("giPTO_AllowPrint") = False Then
            cmdPrint.Enabled = False
            lnkPrint.Enabled = False

            lnkPrintPTO1.Enabled = False
            lnkPrintPTO2.Enabled = False
            lnkPrintPTO3.Enabled = False
        End If

        If Me.ViewState("giPTO_AllowApproveReject") = False Then
            cmdReject.Enabled = False
            lnkReject.Enabled = False
            cmdApprove.Enabled = False
            lnkApprove.Enabled = False
            ' Unapprove is disabled here and again in the update/delete block below, so it needs
            ' both approve/reject and update/delete rights.
            cmdUnapprove.Enabled = False
            lnkUnapprove.Enabled = False
        End If

        If Me.ViewState("giPTO_AllowUpdateDelete") = False Then
            cmdDelete.Enabled = False
            lnkDelete.Enabled = False
            cmdSave.Enabled = False
            lnkSave.Enabled = False

            cmdUnapprove.Enabled = False
            lnkUnapprove.Enabled = False
        End If
    End Sub
#End Region

#Region "PTORequest"

    ''' <summary>
    ''' Clears the selection before rebinding so no stale row stays selected. Paging restarts at the
    ''' first page.
    ''' </summary>
    Protected Sub cmdRefresh_Click(ByVal sender As Object, ByVal e As ImageClickEventArgs) Handles cmdRefresh.Click
        gridPTOReview.SelectedIndex = -1
        fp_BindGrid(0, 15)
    End Sub

    ''' <summary>
    ''' Changing the period only rewrites the date dropdowns. The grid keeps the old range until the
    ''' user refreshes.
    ''' </summary>
    Protected Sub ddPTOPeriod_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ddPTOPeriod.SelectedIndexChanged
        fp_FillDatedd()
        ddPTOPeriod.Focus()
    End Sub

    Protected Sub cmdApprove_Click(ByVal sender As Object, ByVal e As ImageClickEventArgs) Handles cmdApprove.Click
        fp_ApprovePTO()
    End Sub

    ''' <summary>
    ''' Approves each checked row whose first cell holds a valid GUID. It sets status 2 and
    ''' ApprovedBy to the current user, writes a workflow entry, and notifies the employee if the
    ''' employee's notification setting is on. The grid is rebound afterwards, even if the loop
    ''' failed partway.
    ''' </summary>
    Protected Sub fp_ApprovePTO()
        Dim li_loop As Integer
        Dim ls_sql As String = ""
        Dim ls_fromAddress As String
        Dim ls_toAddress As String
        Dim ls_NotificationApproach As String
        Dim lo_ret As Object
        Try
            ' The sender address is read once for the whole batch.
            ls_fromAddress = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "smtpOutGoingEmailAdd", "", False, "")
            For li_loop = 0 To GridPTOReview.Items.Count - 1
                ' Cell 0 holds the PTOID and cell 4 the employee ID. The GUID check keeps anything
                ' that is not a GUID out of the UPDATE statement.
                If CType(GridPTOReview.Items(li_loop).Cells(1).FindControl("chkSelect"), CheckBox).Checked = True AndAlso ff_IsPTOID(Me.GridPTOReview.Items(li_loop).Cells(0).Text) Then
                    ls_sql = "UPDATE PTORequests SET ApprovalStatus = 2, ApprovedBy='" & Session("gs_UserID") & "'"
                    ' The SQL provider takes the GUID as a braced string literal, and the other
                    ' provider uses the {guid {...}} escape syntax.
                    If Session("gs_DataProvider").ToString.ToUpper = "SQL" Then
                        ls_sql += " WHERE PTOID ='{" & Me.GridPTOReview.Items(li_loop).Cells(0).Text.Trim() & "}'"
                    Else
                        ls_sql += " WHERE PTOID = {guid {" & Me.GridPTOReview.Items(li_loop).Cells(0).Text.Trim() & "}}"
                    End If

                    gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), ls_sql)

                    ' Cell 13 text is passed to the workflow entry with the grid's HTML
                    ' non-breaking space for empty cells removed.
                    gf_WriteToWorkFlow(Me.GridPTOReview.Items(li_loop).Cells(0).Text.Trim(), 16, 2, CType(Session("gs_UserID"), String), "", Me.GridPTOReview.Items(li_loop).Cells(13).Text.Replace("&nbsp;", ""), "Billing and Payroll", Nothing, Nothing, "", -1)

                    ' The setting key is built from the employee ID, so each employee has their
                    ' own notification switch. The "0" default turns notifications off.
                    If gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), GridPTOReview.Items(li_loop).Cells(4).Text.Trim().ToUpper & "_NOTIFY_PTOAPPREJ_VIA_EMAIL", "0", False, "") Then
                        Dim ls_NotifyApproach As String = ""
                        ' "1" means email only and "2" means message only. "3" and any other
                        ' value, including the "0" default, mean both.
                        ls_NotificationApproach = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), GridPTOReview.Items(li_loop).Cells(4).Text.Trim().ToUpper & "_SEND_BQMESSAGES_FOR_NOTIFICATIONS", "0", False, "")
                        If ls_NotificationApproach = "1" Then
                            ls_NotifyApproach = "Email"
                        ElseIf ls_NotificationApproach = "2" Then
                            ls_NotifyApproach = "Message"
                        ElseIf ls_NotificationApproach = "3" Then
                            ls_NotifyApproach = "Both"
                        Else
                            ls_NotifyApproach = "Both"
                        End If
                        ' The employee's email is looked up by ID with quotes doubled. An empty
                        ' result skips the email, but an in-app message is still sent when the
                        ' approach allows it.
                        ls_toAddress = gf_ExecuteQueryScalar("SELECT EmpEmail FROM Employee WHERE EmployeeID = '" & GridPTOReview.Items(li_loop).Cells(4).Text.Trim().Replace("'", "''") & "';", CType(Session("cnGlobal"), OleDbConnection))
                        If ls_NotifyApproach.ToUpper = "BOTH" OrElse ls_NotifyApproach.ToUpper = "EMAIL" Then
                            If ls_toAddress <> "" Then
                                lo_ret = gf_SendEmail(ls_toAddress, "", ls_fromAddress, Session("gs_UserID") & " has approved your Personal Time Off request", Session("gs_UserID") & " has approved your Personal Time Off request")
                            End If
                        End If
                        If ls_NotifyApproach.ToUpper = "BOTH" OrElse ls_NotifyApproach.ToUpper = "MESSAGE" Then
                            gf_SendMessage(Session("gs_UserID") & " has approved your Personal Time Off request", GridPTOReview.Items(li_loop).Cells(4).Text.Trim(), Session("gs_UserID"))
                        End If
                    End If
                End If
            Next
        Catch ex As Exception
        End Try
        ' The current page index is kept, so the user stays on the same page of the grid after the
        ' update.
        fp_BindGrid(GridPTOReview.CurrentPageIndex, 15)
    End Sub

    ''' <summary>
    ''' Attaches client handlers to the select checkboxes and sets a status tooltip on each data
    ''' row.
    ''' </summary>
    Protected Sub gridPTOReview_ItemDataBound(ByVal sender As Object, ByVal e As DataGridItemEventArgs) Handles gridPTOReview.ItemDataBound
        If e.Item.ItemType = ListItemType.Header Then
            If Not (e.Item.FindControl("chkSelectHeader") Is Nothing) Then
                ' The header checkbox first checks or unchecks every row box, then enables the
                ' delete buttons only if the user holds update/delete rights. Negating the flag
                ' gives the JavaScript literal: with rights, disabled=false; without rights,
                ' disabled=true. Unchecking disables both buttons.
                CType(e.Item.FindControl("chkSelectHeader"), CheckBox).Attributes.Add("onclick", "javascript:selectAllChk('" & CType(e.Item.FindControl("chkSelectHeader"), CheckBox).ClientID & "','chkSelect','gridPTOReview',3);if(document.getElementById('" & CType(e.Item.FindControl("chkSelectHeader"), CheckBox).ClientID & "').checked==true){document.getElementById('cmdDelete').disabled=" & (Not Me.ViewState("giPTO_AllowUpdateDelete")).ToString.ToLower() & ";document.getElementById('lnkDelete').disabled=" & (Not Me.ViewState("giPTO_AllowUpdateDelete")).ToString.ToLower() & ";} else {document.getElementById('cmdDelete').disabled=true;document.getElementById('lnkDelete').disabled=true;}")
            End If
        End If
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Then
            If Not (e.Item.FindControl("chkSelect") Is Nothing) Then
                ' A row checkbox can only enable delete. Unchecking a row does not disable it
                ' again on the client.
                CType(e.Item.FindControl("chkSelect"), CheckBox).Attributes.Add("onclick", "javascript:if(document.getElementById('" & CType(e.Item.FindControl("chkSelect"), CheckBox).ClientID & "').checked==true){document.getElementById('cmdDelete').disabled=" & (Not Me.ViewState("giPTO_AllowUpdateDelete")).ToString.ToLower() & ";document.getElementById('lnkDelete').disabled=" & (Not Me.ViewState("giPTO_AllowUpdateDelete")).ToString.ToLower() & ";}")
            End If
            If Not (e.Item.FindControl("imgStatusButton") Is Nothing) Then
                ' Cell 12 holds ApprovalStatus: 1 submitted, 2 approved, 3 forward, 4 rejected.
                ' These are the same codes the approve, reject and unapprove actions write.
                If e.Item.Cells(12).Text = "1" Then
                    CType(e.Item.FindControl("imgStatusButton"), Image).ToolTip = "Submitted"
                ElseIf e.Item.Cells(12).Text = "2" Then
                    CType(e.Item.FindControl("imgStatusButton"), Image).ToolTip = "Approved"
                ElseIf e.Item.Cells(12).Text = "3" Then
                    CType(e.Item.FindControl("imgStatusButton"), Image).ToolTip = "Forward"
                ElseIf e.Item.Cells(12).Text = "4" Then
                    CType(e.Item.FindControl("imgStatusButton"), Image).ToolTip = "Rejected"
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Rebinds the new page with the current filters and the saved sort.
    ''' </summary>
    Protected Sub gridPTOReview_PageIndexChanged(ByVal source As Object, ByVal e As DataGridPageChangedEventArgs) _
        Handles gridPTOReview.PageIndexChanged
        Try
            gridPTOReview.CurrentPageIndex = e.NewPageIndex
            fp_BindGrid(e.NewPageIndex, 15)
            ' Row 0 is marked as selected, but the selection handler is not called, so the memo
            ' areas stay empty from the rebind until a row is clicked.
            gridPTOReview.SelectedIndex = 0
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Loads the memos of the selected request into the two text areas, ticks that row's checkbox,
    ''' enables delete according to rights, and points the workflow link and button at the request's
    ''' ID.
    ''' </summary>
    Protected Sub gridPTOReview_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) _
        Handles gridPTOReview.SelectedIndexChanged

        Dim ls_sql As String = ""
        Dim myCommand As OleDbCommand = Nothing
        Dim myReader As OleDbDataReader = Nothing
        txtAreaPTORequest.Value = ""
        txtAreaPTOApproval.Value = ""
        Dim ls_PTOIDD As String = ""
        Try
            ls_PTOIDD = Me.gridPTOReview.SelectedItem.Cells(0).Text.Trim()
            ' The row's checkbox is ticked before the GUID check, so a selected row counts as
            ' checked for the batch actions even when its memos are not loaded.
            CType(gridPTOReview.SelectedItem.Cells(2).FindControl("chkSelect"), CheckBox).Checked = True
            If Not ff_IsPTOID(ls_PTOIDD) Then Exit Sub
            ls_sql = "SELECT RequestMemo, AdminMemo FROM PTORequests WHERE PTOID = "
            ' Unlike the action methods, this branch tests for JET rather than SQL. JET gets the
            ' {guid {...}} escape and every other provider gets a braced string literal.
            If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                ls_sql += "{guid {" & ls_PTOIDD & "}}"
            Else
                ls_sql += "'{" & ls_PTOIDD & "}'"
            End If
            myCommand = New OleDbCommand(ls_sql, CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))
            ' The reader runs on the shared session connection, so it must be closed before that
            ' connection runs another command.
            myReader = myCommand.ExecuteReader()
            If myReader.HasRows Then
                myReader.Read()
                If Not (IsDBNull(myReader.Item("RequestMemo"))) Then
                    txtAreaPTORequest.Value = CRTF2Text(myReader.Item("RequestMemo"))
                End If
                If Not (IsDBNull(myReader.Item("AdminMemo"))) Then
                    txtAreaPTOApproval.Value = CRTF2Text(myReader.Item("AdminMemo"))
                End If
            End If
            myReader.Close()
            myReader = Nothing
            myCommand.Dispose()

            ' Delete is enabled here only if the user has update/delete rights, because
            ' fp_BindGrid always disables it.
            cmdDelete.Enabled = Me.ViewState("giPTO_AllowUpdateDelete")

            lnkDelete.Enabled = Me.ViewState("giPTO_AllowUpdateDelete")

            If ls_PTOIDD.ToString <> "" Then
                lnkWorkFlow.Attributes.Add("href", "javascript:var Nwnd= window.open('../Workflow/frmWorkflow.aspx?pFromScreen=fromTEScreen&pTEID=" & ls_PTOIDD.ToString() & "','Workflow','status=0,top=200,left=50,toolbar=0,width=955,height=740,scrollbars=1,resizable=0');Nwnd.focus();")
                cmdWorkFlow.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../Workflow/frmWorkflow.aspx?pFromScreen=fromTEScreen&pTEID=" & ls_PTOIDD.ToString() & "','Workflow','status=0,top=200,left=50,toolbar=0,width=955,height=740,scrollbars=1,resizable=0');Nwnd.focus();return false;")
            End If
        Catch ex As Exception
        End Try
    End Sub

    Protected Sub cmdReject_Click(ByVal sender As Object, ByVal e As ImageClickEventArgs) Handles cmdReject.Click
        fp_RejectPTORequest()
    End Sub
    ''' <summary>
    ''' Rejects checked rows, but only those whose status is 1 or 3 (submitted or forward). The
    ''' employee of every checked row is still added to ls_UserNames. When the hidden message flag
    ''' is 1, the user is then sent to the message compose page addressed to those employees.
    ''' </summary>
    Protected Sub fp_RejectPTORequest()
        Dim li_Loop As Integer
        Dim ls_sql As String = ""
        Dim ls_UserNames As String = ""
        Dim ls_fromAddress As String
        Dim ls_toAddress As String
        Dim ls_NotificationApproach As String
        Dim lo_ret As Object
        ' The sender address is read before the Try, so a failure here is not caught by this
        ' method.
        ls_fromAddress = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "smtpOutGoingEmailAdd", "", False, "")
        Try
            '***Only employees should have reject ability so after submit
            For li_Loop = 0 To gridPTOReview.Items.Count - 1
                If CType(gridPTOReview.Items(li_Loop).Cells(1).FindControl("chkSelect"), CheckBox).Checked = True AndAlso ff_IsPTOID(Me.GridPTOReview.Items(li_Loop).Cells(0).Text) Then
                    If IsDBNull(gridPTOReview.Items(li_Loop).Cells(12).Text.Trim()) = False Then
                        ' Names are collected even for rows whose status is not rejectable. For
                        ' example, two checked rows for E1 and E2 give "E1,E2,".
                        ls_UserNames += gridPTOReview.Items(li_Loop).Cells(4).Text.Trim() & ","
                        ' The cell text is compared with numbers, so VB converts it for the
                        ' comparison. Approved (2) and already rejected (4) rows are left
                        ' unchanged.
                        If gridPTOReview.Items(li_Loop).Cells(12).Text.Trim() = 1 Or gridPTOReview.Items(li_Loop).Cells(12).Text.Trim() = 3 Then
                            ls_sql = "UPDATE PTORequests SET ApprovalStatus = 4, ApprovedBy='" & Session("gs_UserID") & "'"
                            If Session("gs_DataProvider").ToString.ToUpper = "SQL" Then
                                ls_sql += " WHERE PTOID ='{" & Me.GridPTOReview.Items(li_Loop).Cells(0).Text.Trim() & "}'"
                            Else
                                ls_sql += " WHERE PTOID = {guid {" & Me.GridPTOReview.Items(li_Loop).Cells(0).Text.Trim() & "}}"
                            End If
                            gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), ls_sql)

                            gf_WriteToWorkFlow(Me.GridPTOReview.Items(li_Loop).Cells(0).Text.Trim(), 16, 4, CType(Session("gs_UserID"), String), "", Me.GridPTOReview.Items(li_Loop).Cells(13).Text.Replace("&nbsp;", ""), "Billing and Payroll", Nothing, Nothing, "", -1)

                            ' Same notification scheme as approval, but the email address is
                            ' fetched before the approach is known.
                            If gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), GridPTOReview.Items(li_Loop).Cells(4).Text.Trim().ToUpper & "_NOTIFY_PTOAPPREJ_VIA_EMAIL", "0", False, "") Then
                                ls_toAddress = gf_ExecuteQueryScalar("SELECT EmpEmail FROM Employee WHERE EmployeeID = '" & GridPTOReview.Items(li_Loop).Cells(4).Text.Trim().Replace("'", "''") & "';", CType(Session("cnGlobal"), OleDbConnection))
                                Dim ls_NotifyApproach As String = ""
                                ls_NotificationApproach = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), GridPTOReview.Items(li_Loop).Cells(4).Text.Trim().ToUpper & "_SEND_BQMESSAGES_FOR_NOTIFICATIONS", "0", False, "")
                                If ls_NotificationApproach = "1" Then
                                    ls_NotifyApproach = "Email"
                                ElseIf ls_NotificationApproach = "2" Then
                                    ls_NotifyApproach = "Message"
                                ElseIf ls_NotificationApproach = "3" Then
                                    ls_NotifyApproach = "Both"
                                Else
                                    ls_NotifyApproach = "Both"
                                End If

                                If ls_NotifyApproach.ToUpper = "BOTH" OrElse ls_NotifyApproach.ToUpper = "EMAIL" Then
                                    If ls_toAddress <> "" Then
                                        lo_ret = gf_SendEmail(ls_toAddress, "", ls_fromAddress, Session("gs_UserID") & " has rejected your Personal Time Off request", Session("gs_UserID") & " has rejected your Personal Time Off request")
                                    End If
                                End If
                                If ls_NotifyApproach.ToUpper = "BOTH" OrElse ls_NotifyApproach.ToUpper = "MESSAGE" Then
                                    gf_SendMessage(Session("gs_UserID") & " has rejected your Personal Time Off request", GridPTOReview.Items(li_Loop).Cells(4).Text.Trim(), Session("gs_UserID"))
                                End If
                            End If
                        End If
                    End If
                End If
            Next
            ' When HiddenMessage arrives as 1, it is reset to 0 so the redirect does not repeat on
            ' a later postback.
            If Me.HiddenMessage.Value = 1 Then
                Me.HiddenMessage.Value = 0
                If ls_UserNames <> "" Then
                    ' Drops the trailing comma: "E1,E2," becomes "E1,E2". The result is handed to
                    ' the compose page through Session("pSubmittedBy").
                    ls_UserNames = ls_UserNames.Remove(ls_UserNames.Length - 1, 1)
                    ' Navigates the parent window, not this page, to the main shell with the
                    ' compose tab open.
                    Page.ClientScript.RegisterClientScriptBlock(GetType(PTO_PTOReview), "MyWin", "<SCRIPT LANGUAGE=JAVASCRIPT>parent.location.href='../wbFrmMain.aspx?pageLink=Message/MessageCompose.aspx?CalledFrm=PTOREVIEW&currentTabStrip=ts_home&pagetitle=Message&currentBtn=btnhome&currentTabButton=tab_message';</SCRIPT>")
                    Session("pSubmittedBy") = ls_UserNames
                End If
            End If

        Catch ex As Exception
        End Try
        fp_BindGrid(GridPTOReview.CurrentPageIndex, 15)
    End Sub

    Protected Sub cmdUnapprove_Click(ByVal sender As Object, ByVal e As ImageClickEventArgs) Handles cmdUnapprove.Click
        fp_UnapprovePTORequest()
    End Sub

    ''' <summary>
    ''' Sets each checked, valid row back to status 1 (submitted) and records the current user in
    ''' ApprovedBy. No workflow entry or notification is written.
    ''' </summary>
    Protected Sub fp_UnapprovePTORequest()
        Dim li_Loop As Integer
        Dim ls_sql As String = ""
        Try
            For li_Loop = 0 To GridPTOReview.Items.Count - 1
                If CType(GridPTOReview.Items(li_Loop).Cells(1).FindControl("chkSelect"), CheckBox).Checked = True AndAlso ff_IsPTOID(Me.GridPTOReview.Items(li_Loop).Cells(0).Text) Then
                    ls_sql = "UPDATE PTORequests SET ApprovalStatus = 1, ApprovedBy='" & Session("gs_UserID") & "'"
                    If Session("gs_DataProvider").ToString.ToUpper = "SQL" Then
                        ls_sql += " WHERE PTOID ='{" & Me.GridPTOReview.Items(li_Loop).Cells(0).Text.Trim() & "}'"
                    Else
                        ls_sql += " WHERE PTOID = {guid {" & Me.GridPTOReview.Items(li_Loop).Cells(0).Text.Trim() & "}}"
                    End If

                    gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), ls_sql)
                End If
            Next
        Catch ex As Exception
        End Try
        fp_BindGrid(GridPTOReview.CurrentPageIndex, 15)
    End Sub

    Protected Sub cmdSave_Click(ByVal sender As Object, ByVal e As ImageClickEventArgs) Handles cmdSave.Click
        fp_UpdatePTO()
    End Sub
    ''' <summary>
    ''' Saves both memo areas to the selected request and logs a Modify activity for its employee.
    ''' With no selection, or an invalid ID, the method does nothing. The grid is not rebound, so
    ''' the edited text stays on screen.
    ''' </summary>
    Protected Sub fp_UpdatePTO()
        Dim ls_sql As String = ""
        Try
            If gridPTOReview.SelectedIndex = -1 OrElse Not ff_IsPTOID(gridPTOReview.SelectedItem.Cells(0).Text) Then
            Else
                ' Both memos are trimmed and passed through gf_CleanString before being placed
                ' into the quoted SQL literals.
                ls_sql = "UPDATE PTORequests SET RequestMemo='" & gf_CleanString(txtAreaPTORequest.Value.Trim()) & "',"
                ls_sql += " AdminMemo='" & gf_CleanString(txtAreaPTOApproval.Value.Trim) & "' "
                If Session("gs_DataProvider").ToString.ToUpper = "SQL" Then
                    ls_sql += " WHERE PTOID ='{" & gridPTOReview.SelectedItem.Cells(0).Text.Trim() & "}'"
                Else
                    ls_sql += " WHERE PTOID = {guid {" & gridPTOReview.SelectedItem.Cells(0).Text.Trim() & "}}"
                End If
                gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), ls_sql)
                WriteToEventLogFile(Session("gs_UserID").ToString(), "Activity", "Modify", gridPTOReview.SelectedItem.Cells(4).Text.Trim())
            End If
        Catch ex As Exception
        End Try
    End Sub

    Protected Sub cmdDelete_Click(ByVal sender As Object, ByVal e As ImageClickEventArgs) Handles cmdDelete.Click
        fp_DeletePTORequest()
    End Sub
    ''' <summary>
    ''' Deletes each checked row with a valid PTOID. Attached files and workflow entries are removed
    ''' only when the DELETE reports at least one affected row, so nothing is cleaned up for a
    ''' request that was not deleted. This method has no Try block.
    ''' </summary>
    Protected Sub fp_DeletePTORequest()
        Dim li_Loop As Integer
        Dim li_count As Integer = 0
        Dim ls_sql As String = ""
        For li_Loop = 0 To gridPTOReview.Items.Count - 1
            If CType(gridPTOReview.Items(li_Loop).Cells(2).FindControl("chkSelect"), CheckBox).Checked AndAlso ff_IsPTOID(gridPTOReview.Items(li_Loop).Cells(0).Text) Then
                ' gf_AppendSQLInsertString formats the GUID for the current provider, replacing
                ' the manual SQL/JET branches used elsewhere.
                ls_sql = "DELETE FROM PTORequests WHERE PTOID =" & gf_AppendSQLInsertString(gridPTOReview.Items(li_Loop).Cells(0).Text.Trim(), "guid", Session("gs_DataProvider")) & ";"
                If gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), ls_sql) > 0 Then
                    li_count += 1
                    gp_DeleteAttachedFiles(gridPTOReview.Items(li_Loop).Cells(0).Text.Trim(), "PTORequests", FileAttachmentEntryType.PTO)
                    gf_DeleteFromWorkFlow(gridPTOReview.Items(li_Loop).Cells(0).Text.Trim(), True, Nothing, 16)
                End If
            End If
        Next
        ' The grid is rebound on page 0 only when something was deleted. Otherwise the current
        ' page stays as it is and the prompt asks the user to make a selection.
        If li_count > 0 Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(PTO_PTOReview), "Alert Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('" & li_count & " record(s) deleted successfully.'); </script>")
            fp_BindGrid(0, 15)
        Else
            Page.ClientScript.RegisterClientScriptBlock(GetType(PTO_PTOReview), "Alert Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Please select message(s) '); </script>")
        End If
    End Sub

    ''' <summary>
    ''' Accepts only text that parses as a GUID after trimming. Nothing, an empty cell or
    ''' "&amp;nbsp;" returns False.
    ''' </summary>
    Private Function ff_IsPTOID(ByVal ps_Value As String) As Boolean
        Dim lg_ID As Guid
        If ps_Value Is Nothing Then Return False
        Return Guid.TryParse(ps_Value.Trim(), lg_ID)
    End Function

    ''' <summary>
    ''' Accepts a sort field only if it equals a non-empty SortExpression of one of the grid's
    ''' columns, so the ORDER BY clause is limited to names defined on the grid.
    ''' </summary>
    Private Function ff_IsGridSortField(ByVal ps_Field As String) As Boolean
        For Each lo_Column As DataGridColumn In gridPTOReview.Columns
            If lo_Column.SortExpression <> "" AndAlso lo_Column.SortExpression = ps_Field Then Return True
        Next
        Return False
    End Function

#End Region

    ''' <summary>
    ''' Opens the request entry screen in a new browser window and leaves this review page as it is.
    ''' </summary>
    Protected Sub cmdNew_Click(ByVal sender As Object, ByVal e As ImageClickEventArgs) Handles cmdNew.Click
        Page.ClientScript.RegisterClientScriptBlock(GetType(Object), "Open Timer Window", "<script language=Javascript> window.open('../wbFrmMain.aspx?pageName=ptorequest','_blank','');</script>")
    End Sub

    ''' <summary>
    ''' Saves the status checkbox choices before leaving, so fp_GetLastUserInfo restores them the
    ''' next time the page is opened.
    ''' </summary>
    Protected Sub cmdClose_Click(ByVal sender As Object, ByVal e As ImageClickEventArgs) Handles cmdClose.Click
        Call fp_SaveDisplaySettings()
        Page.ClientScript.RegisterClientScriptBlock(GetType(PTO_PTOReview), "Close", "<script language=Javascript> LogoutNavigator(); </script>")
    End Sub

    Protected Sub lnkClose_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkClose.Click
        Call fp_SaveDisplaySettings()
        Page.ClientScript.RegisterClientScriptBlock(GetType(PTO_PTOReview), "Close", "<script language=Javascript> LogoutNavigator(); </script>")
    End Sub

    Protected Sub lnkNew_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkNew.Click
        Page.ClientScript.RegisterClientScriptBlock(GetType(Object), "Open Timer Window", "<script language=Javascript> window.open('../wbFrmMain.aspx?pageName=ptorequest','_blank','');</script>")
    End Sub

    Protected Sub lnkSave_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkSave.Click
        fp_UpdatePTO()
    End Sub

    Protected Sub lnkApprove_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkApprove.Click
        fp_ApprovePTO()
    End Sub

    Protected Sub lnkReject_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkReject.Click
        fp_RejectPTORequest()
    End Sub

    Protected Sub lnkUnapprove_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkUnapprove.Click
        fp_UnapprovePTORequest()
    End Sub

    Protected Sub lnkDelete_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkDelete.Click
        fp_DeletePTORequest()
    End Sub

    Protected Sub lnkRefresh_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkRefresh.Click
        cmdRefresh_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Toggles the sort direction on repeated clicks of the same column. For example, clicking
    ''' DateRequested once gives ASC, clicking it again gives DESC, and clicking another column
    ''' resets to ASC. The field and order are kept in ViewState so fp_BindGrid reuses them when
    ''' paging and after actions.
    ''' </summary>
    Protected Sub gridPTOReview_SortCommand(ByVal source As Object, ByVal e As DataGridSortCommandEventArgs) Handles gridPTOReview.SortCommand
        Dim ls_sort_Ord As String
        ' Unknown expressions are ignored, so the text passed to ORDER BY is always one of the
        ' grid's own sort expressions.
        If Not ff_IsGridSortField(e.SortExpression.ToString()) Then Exit Sub
        If Me.ViewState("fs_LastSortField_PTO") = e.SortExpression.ToString() Then
            If Me.ViewState("fs_LastSortOrder_PTO") = "ASC" Then
                ls_sort_Ord = e.SortExpression.ToString & " DESC"
                Me.ViewState("fs_LastSortOrder_PTO") = "DESC"
            Else
                ls_sort_Ord = e.SortExpression.ToString & " ASC"
                Me.ViewState("fs_LastSortOrder_PTO") = "ASC"
            End If
        Else
            ls_sort_Ord = e.SortExpression.ToString & " ASC"
            Me.ViewState("fs_LastSortOrder_PTO") = "ASC"
        End If
        Me.ViewState("fs_LastSortField_PTO") = e.SortExpression.ToString
        ls_sort_Ord = " ORDER BY " + ls_sort_Ord + ";"

        ' The grid is rebound at the current page index, so a new sort does not return to page 0.
        fp_BindGrid(GridPTOReview.CurrentPageIndex, 15, ls_sort_Ord)
    End Sub

    ''' <summary>
    ''' Passes the range boxes to the report through Session, then opens the named report. An empty
    ''' report name does nothing.
    ''' </summary>
    Private Sub fp_PrintReport(Optional ByVal ls_report As String = "")
        If ls_report <> "" Then
            Session("PTOReviewFromID") = Me.txtFrom.Text.Trim()
            Session("PTOReviewToID") = Me.txtTo.Text.Trim()
            ' The formula flag is False only when both boxes are empty. One filled box is enough
            ' to set it to True.
            If txtFrom.Text.Trim() = "" And txtTo.Text.Trim() = "" Then
                Session("PTOReview_AppendFormula") = False
            Else
                Session("PTOReview_AppendFormula") = True
            End If
            ' For the two group views the range holds group IDs, not employee IDs, so the formula
            ' is turned off whatever was typed.
            If ddViewBy.SelectedIndex = 3 Or ddViewBy.SelectedIndex = 4 Then Session("PTOReview_AppendFormula") = False

            gp_OpenReport(ls_report, Session, Me.Page, True, False)
        End If
    End Sub

    ''' <summary>
    ''' Both handlers only put focus back in their text box after the postback, so typing can
    ''' continue.
    ''' </summary>
    Protected Sub txtFrom_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtFrom.TextChanged
        txtFrom.Focus()
    End Sub

    Protected Sub txtTo_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtTo.TextChanged
        txtTo.Focus()
    End Sub
    ''' <summary>
    ''' Keeps the grid selection in step with the row checkboxes. Checking a row selects it and
    ''' loads its memos; unchecking the selected row clears the selection and the memo areas.
    ''' Unchecking any other row changes nothing.
    ''' </summary>
    Protected Sub chkSelect_Clicked(ByVal sender As Object, ByVal e As EventArgs)

        Dim chk As CheckBox = CType(sender, CheckBox)
        ' The checkbox sits inside a grid row, so its NamingContainer is that DataGridItem, and
        ' ItemIndex is its position on the current page.
        Dim grdItem As DataGridItem = CType(chk.NamingContainer, DataGridItem)
        Dim li_index As Object = grdItem.ItemIndex
        If chk.Checked Then
            gridPTOReview.SelectedIndex = li_index
            gridPTOReview_SelectedIndexChanged(Nothing, Nothing)
        Else
            If gridPTOReview.SelectedIndex = li_index Then
                gridPTOReview.SelectedIndex = -1
                txtAreaPTOApproval.Value = ""
                txtAreaPTORequest.Value = ""
            End If
        End If
    End Sub
    ''' <summary>
    ''' Each print link passes a fixed report name to fp_PrintReport. The same Session values are
    ''' set for all three reports.
    ''' </summary>
    Protected Sub lnkPrintPTO1_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkPrintPTO1.Click
        fp_PrintReport("Personal Time Off - Hours Taken (PTOReview)")
    End Sub
    Protected Sub lnkPrintPTO2_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkPrintPTO2.Click
        fp_PrintReport("Personal Time Off By Employee (PTOReview)")
    End Sub
    Protected Sub lnkPrintPTO3_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkPrintPTO3.Click
        fp_PrintReport("Personal Time Off - Permitted, Taken & Remaining")
    End Sub

End Class
