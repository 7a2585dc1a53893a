' Answers AJAX requests from time-entry and expense-entry pages by rebuilding lookup lists and
' computing rates for the chosen employee, project and activity or expense. ProcessRequest reads
' the operation and IDs from the request and skips the work when the IDs match those saved in
' Session by the previous call. Otherwise it hands off to one of four builders, chosen by
' operation and then by sender ID. Each builder configures a GetDataTables reader from Session
' settings and stores the resulting DataTables in Session. It fills rate, tax, account and
' currency values through ByRef helpers and writes them to the response joined by fs_Separator.
' All database work uses the connection held in Session("cnGlobal").
Imports System.Data
Imports System.Data.OleDb
Imports System.Web
Imports System.Web.SessionState

''' <summary>
''' Implements IRequiresSessionState so Session can be read and written here; every method depends
''' on it for settings, the shared connection, the last-request values and the cached lookup tables.
''' </summary>
Public Class BRINOMEXAjax
    Implements System.Web.IHttpHandler, IRequiresSessionState

    ''' <summary>
    ''' Field delimiter placed between the values written to the response; a client must split the
    ''' body on this exact text, spaces included.
    ''' </summary>
    Private fs_Separator As String

    Sub New()
        ' The same text appears inside the ProjectFieldNames expressions below, but those only
        ' shape the DataTables kept in Session; none of them is written to the response.
        fs_Separator = " |. "
    End Sub

    ReadOnly Property IsReusable() As Boolean Implements System.Web.IHttpHandler.IsReusable
        Get
            ' False makes ASP.NET create a new handler for each request, so the instance field
            ' never carries state between requests; all cross-request state lives in Session.
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Entry point. RESETBRID is handled at once. Every other operation runs only when the
    ''' employee, project, activity, expense, sender or filter value changed since the last call in
    ''' this session, and the new values are recorded afterwards. A skipped or unknown operation
    ''' returns an empty body.
    ''' </summary>
    Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest
        Dim ls_Operation As String
        ' Request.Item searches the query string, form, cookies and server variables in turn, so
        ' the operation may arrive by GET or POST.
        ls_Operation = context.Request.Item("operation")
        ' If the operation parameter is absent, ls_Operation is Nothing and ToUpper throws a
        ' NullReferenceException, so callers must always send it; matching is case-insensitive.
        Select Case ls_Operation.ToUpper
            Case "RESETBRID"
                ' Passes False to gp_ResetTEEL, while the Progress page passes True. The Last*
                ' session values are left as they are, so the next refresh with unchanged IDs is
                ' still skipped.
                mdlGProc.gp_ResetTEEL(False)
                context.Response.Write("done")
            ' Every other operation needs the six request values below; any parameter that is
            ' missing arrives as Nothing.
            Case Else
                Dim ls_SenderID As String = context.Request.Item("senderid")
                Dim ls_EmployeeID As String = context.Request.Item("employeeid")
                Dim ls_ProjectID As String = context.Request.Item("projectid")
                Dim ls_ActivityID As String = context.Request.Item("activityid")
                Dim ls_ExpenseID As String = context.Request.Item("expenseid")
                ' The request text is converted to Boolean by Visual Basic's late conversion
                ' rules, so values such as True, False or a number are accepted; text that is
                ' neither makes the conversion throw.
                Dim lb_FilterOn As Boolean = context.Request.Item("filteron")
                ' Change detection: the builders run only if at least one of the six values
                ' differs from the one saved by the previous request. Before the first request the
                ' saved values are Nothing, which compare as empty text or False. For example,
                ' REFRESHEXPENSECODELIST followed by GETEXPENSERATESANDCLASSIFICATION with
                ' identical IDs and flag writes nothing for the second call, because the operation
                ' name is not part of the comparison.
                If (context.Session("LastAjaxSenderID") <> ls_SenderID Or context.Session("LastAjaxEmployeeID") <> ls_EmployeeID Or context.Session("LastAjaxProjectID") <> ls_ProjectID Or _
                context.Session("LastAjaxFilterOn") <> lb_FilterOn Or context.Session("LastAjaxActivityID") <> ls_ActivityID Or context.Session("LastAjaxExpenseID") <> ls_ExpenseID) Then
                    ' Second dispatch on the same upper-cased operation; an operation name not
                    ' listed here writes nothing, yet still updates the saved values below.
                    Select Case ls_Operation.ToUpper
                        ' Both activity-list operations share one builder; which lists are rebuilt
                        ' depends on the sender ID, not on which of the two names was sent.
                        Case "REFRESHACTIVITYCODELIST", "REFRESHTIMERACTIVITYCODELIST"
                            BuildActivityTable(context, ls_SenderID, ls_EmployeeID, ls_ProjectID, lb_FilterOn, ls_ActivityID)
                        ' Expense-list refresh; BuildExpenseTable acts on the EXPENSELOG and
                        ' SIMPLEEL senders.
                        Case "REFRESHEXPENSECODELIST"
                            BuildExpenseTable(context, ls_SenderID, ls_EmployeeID, ls_ProjectID, lb_FilterOn, ls_ExpenseID)
                        ' Produces the same Session lists and response as REFRESHACTIVITYCODELIST
                        ' for the same sender.
                        Case "GETTIMERATESANDCLASSIFICATION"
                            GetTimeRatesAndClassification(context, ls_SenderID, ls_EmployeeID, ls_ProjectID, lb_FilterOn, ls_ActivityID)
                        ' Same Session lists and response as REFRESHEXPENSECODELIST for
                        ' EXPENSELOG; for SIMPLEEL it also records ELST_CurrentProjectID.
                        Case "GETEXPENSERATESANDCLASSIFICATION"
                            GetExpenseRatesAndClassification(context, ls_SenderID, ls_EmployeeID, ls_ProjectID, lb_FilterOn, ls_ExpenseID)
                    End Select
                End If
                ' Saved only after the builder returns; if a builder throws, the old values remain
                ' and an identical retry is not suppressed.
                context.Session("LastAjaxSenderID") = ls_SenderID
                context.Session("LastAjaxEmployeeID") = ls_EmployeeID
                context.Session("LastAjaxProjectID") = ls_ProjectID
                ' Stored as a Boolean, so the next comparison with lb_FilterOn compares Booleans
                ' rather than text.
                context.Session("LastAjaxFilterOn") = lb_FilterOn
                context.Session("LastAjaxActivityID") = ls_ActivityID
                context.Session("LastAjaxExpenseID") = ls_ExpenseID
        End Select
    End Sub

#Region " Build Table Methods "

    ''' <summary>
    ''' Configures a GetDataTables reader for time entry and fills the Session lookup tables for the
    ''' sending page. For SHEETVIEW and TIMER it also writes the rate details to the response.
    ''' SIMPLETC only refreshes Session and leaves the response empty; an unrecognised sender
    ''' changes nothing beyond Session("UseProjectCtrl").
    ''' </summary>
    Private Sub BuildActivityTable(ByVal context As HttpContext, ByVal pSenderID As String, ByVal pEmployeeID As String, ByVal pProjectID As String, ByVal pFilterOn As Boolean, ByVal pActivityID As String)
        Dim l_GetDataTable As WebSuite.AJAXEngine.GetDataTables
        ' Only a data provider named JET, in any case, selects the Access dialect; every other
        ' value uses SQL. If gs_DataProvider is missing from Session, ToString throws.
        If context.Session("gs_DataProvider").ToString.ToUpper = "JET" Then
            l_GetDataTable = New WebSuite.AJAXEngine.GetDataTables(context.Session("cnGlobal"), BQENUMS.BQWS_DataBaseType.MSAccess)
        Else
            l_GetDataTable = New WebSuite.AJAXEngine.GetDataTables(context.Session("cnGlobal"), BQENUMS.BQWS_DataBaseType.SQL)
        End If
        ' Row limit taken from Session when present, otherwise 10000; the Session value is
        ' converted implicitly to the property's type.
        If context.Session("MaximumRecords") IsNot Nothing Then
            l_GetDataTable.MaximumRecords = context.Session("MaximumRecords")
        Else
            l_GetDataTable.MaximumRecords = 10000
        End If
        ' CurrentEmployeeID and CurrentProjectID take the request values untrimmed; only the
        ' fee-schedule queries in the rate helpers trim the IDs themselves.
        l_GetDataTable.CurrentEmployeeID = pEmployeeID
        l_GetDataTable.CurrentProjectID = pProjectID
        ' CType of a missing Session key yields Nothing here rather than an error.
        l_GetDataTable.CurrentUserLoggedIn = CType(context.Session("gs_UserID"), String)
        l_GetDataTable.EmpFilter = CType(context.Session("gs_EmpFilter"), String)
        ' The request's filter flag is applied as is; it is also echoed to the client as flts in
        ' each fragment.
        l_GetDataTable.FiltersONOFF = pFilterOn
        ' Project rows are labelled ID first, then name, joined by the same ' |. ' text used as
        ' the response separator.
        l_GetDataTable.ProjectFieldNames = "ProjectID + ' |. ' + ProjectName"
        ' Recomputed on every call and kept in Session, where the response fragments below read it
        ' back as the PC value; the same result is both applied to the reader and reported to the
        ' client.
        context.Session("UseProjectCtrl") = mdlGProc.gf_IsProjectControlON(pProjectID, CType(context.Session("cnGlobal"), OleDbConnection))
        l_GetDataTable.ProjectControl = CType(context.Session("UseProjectCtrl"), Boolean)
        ' Each sender takes its security flags from its own Session keys: giTE_* for SHEETVIEW and
        ' SIMPLETC, giTimer_* for TIMER.
        Select Case pSenderID.ToUpper
            Case "SHEETVIEW"
                ' CType of a missing Session key to Boolean gives False, so an unset flag leaves
                ' that control off.
                l_GetDataTable.SkipEmployeeControl = CType(context.Session("giTE_SkipEmployeeControl"), Boolean)
                l_GetDataTable.ProjectControlOnEmployeeControl = CType(context.Session("giTE_ApplyPConEC"), Boolean)
                l_GetDataTable.GetAllEmployeeData = CType(context.Session("giTERUDNUrTEs"), Boolean)
                l_GetDataTable.EmployeeManagerSecurity = CType(context.Session("gi_TEAllow_RUD_EmpMNGR"), Boolean)
                ' A starting classification; GetAjaxTimeRatesAndClassification replaces it only
                ' when the matched fee-schedule row has a non-null Classification.
                l_GetDataTable.Classification = mdlGProc.gf_GetClassification(String.Empty, pProjectID, pEmployeeID)
                ' Properties passed ByRef are copied into temporaries and written back when the
                ' call returns, so the reader's BillRate, CostRate, Classification, Billable and
                ' three tax properties end up holding the computed values. The Boolean result is
                ' not checked: after a caught error, the properties get whatever had been set
                ' before it.
                GetAjaxTimeRatesAndClassification(context, pProjectID, pEmployeeID, pActivityID, l_GetDataTable.BillRate, l_GetDataTable.CostRate, l_GetDataTable.Classification, l_GetDataTable.Billable, l_GetDataTable.Tax1, l_GetDataTable.Tax2, l_GetDataTable.Tax3)

                'get info for TimeSheetView EmpVen

                context.Session("TcSVEmpVenTableAJAX") = l_GetDataTable.GetDataTable(WebSuite.BQENUMS.BQWS_TableName.EmpVen, WebSuite.BQENUMS.BQWS_Status.Active, WebSuite.BQENUMS.BQWS_CallingPage.TimeCardPage, "")
                ' Each lookup list is cached under its own Session key for the sheet view page.
                ' GetTimeRatesAndClassification writes the same keys, so whichever of the two runs
                ' last wins.
                context.Session("TcSVEmployeeTableAJAX") = l_GetDataTable.GetDataTable(WebSuite.BQENUMS.BQWS_TableName.Employees, WebSuite.BQENUMS.BQWS_Status.Active, WebSuite.BQENUMS.BQWS_CallingPage.TimeCardPage, "")
                context.Session("TcSVVendorTableAJAX") = l_GetDataTable.GetDataTable(WebSuite.BQENUMS.BQWS_TableName.Vendors, WebSuite.BQENUMS.BQWS_Status.Active, WebSuite.BQENUMS.BQWS_CallingPage.TimeCardPage, "")
                context.Session("TcSVProjectTableAJAX") = l_GetDataTable.GetDataTable(WebSuite.BQENUMS.BQWS_TableName.Projects, WebSuite.BQENUMS.BQWS_Status.Active, WebSuite.BQENUMS.BQWS_CallingPage.TimeCardPage, "")
                context.Session("TcSVActivityTableAJAX") = l_GetDataTable.GetDataTable(WebSuite.BQENUMS.BQWS_TableName.Activities, WebSuite.BQENUMS.BQWS_Status.Active, WebSuite.BQENUMS.BQWS_CallingPage.TimeCardPage, "")
                ' Loaded before GetIncomeAndExpenseAccountIDs, which reads this Session key to
                ' turn account IDs into display text instead of building the table again.
                context.Session("TcSVIncomeExpenseAccountTableAJAX") = l_GetDataTable.GetDataTable(WebSuite.BQENUMS.BQWS_TableName.IncomeExpenseAccount, WebSuite.BQENUMS.BQWS_Status.Active, WebSuite.BQENUMS.BQWS_CallingPage.TimeCardPage, "")
                ' The "-1" flag makes the helper read IncomeAccountID and ExpenseAccountID from
                ' the Activity row for pActivityID.
                GetIncomeAndExpenseAccountIDs(context, "-1", pActivityID, l_GetDataTable.IncomeAccountID, l_GetDataTable.ExpenseAccountID)
                ' The SHEETVIEW response is 13 values joined by fs_Separator: the TCSV marker,
                ' three query-string fragments, then Classification, BillRate, CostRate, Billable,
                ' Tax1, Tax2, Tax3, IncomeAccountID and ExpenseAccountID. A client reads them by
                ' position, so inserting or reordering a Write shifts every later field.
                context.Response.Write("TCSV")
                context.Response.Write(fs_Separator)
                ' Each fragment is a run of &name=value pairs built from Session flags and the
                ' request IDs. Only the IDs are URL-encoded; Session values are concatenated as
                ' text, so a Boolean appears as True or False and a missing value as empty text.
                context.Response.Write("&EmpMNGR=" & context.Session("gi_TEAllow_RUD_EmpMNGR") & "&TERUDNUrTEs=" & context.Session("giTERUDNUrTEs") & "&cEID=" & context.Server.UrlEncode(pEmployeeID) & "&CRul=True" & "&cPID=" & context.Server.UrlEncode(pProjectID) & "&PC=" & context.Session("UseProjectCtrl") & "&reqtextbxName=txtEmpProj" & "&flts=" & pFilterOn & "&SkipEmployeeControl=" & context.Session("giTE_SkipEmployeeControl") & "&PConEcSecurity=" & context.Session("giTE_ApplyPConEC"))
                context.Response.Write(fs_Separator)
                ' Identical to the fragment above apart from reqtextbxName; the three fragments
                ' differ only in that value: txtEmpProj, txtEmpProj2 and txtActivity.
                context.Response.Write("&EmpMNGR=" & context.Session("gi_TEAllow_RUD_EmpMNGR") & "&TERUDNUrTEs=" & context.Session("giTERUDNUrTEs") & "&cEID=" & context.Server.UrlEncode(pEmployeeID) & "&CRul=True" & "&cPID=" & context.Server.UrlEncode(pProjectID) & "&PC=" & context.Session("UseProjectCtrl") & "&reqtextbxName=txtEmpProj2" & "&flts=" & pFilterOn & "&SkipEmployeeControl=" & context.Session("giTE_SkipEmployeeControl") & "&PConEcSecurity=" & context.Session("giTE_ApplyPConEC"))
                context.Response.Write(fs_Separator)
                context.Response.Write("&EmpMNGR=" & context.Session("gi_TEAllow_RUD_EmpMNGR") & "&TERUDNUrTEs=" & context.Session("giTERUDNUrTEs") & "&cEID=" & context.Server.UrlEncode(pEmployeeID) & "&CRul=True" & "&cPID=" & context.Server.UrlEncode(pProjectID) & "&PC=" & context.Session("UseProjectCtrl") & "&reqtextbxName=txtActivity" & "&flts=" & pFilterOn & "&SkipEmployeeControl=" & context.Session("giTE_SkipEmployeeControl") & "&PConEcSecurity=" & context.Session("giTE_ApplyPConEC"))
                context.Response.Write(fs_Separator)
                context.Response.Write(l_GetDataTable.Classification)
                context.Response.Write(fs_Separator)
                ' Rates are Doubles and Billable an Integer, each written in its default text
                ' form.
                context.Response.Write(l_GetDataTable.BillRate)
                context.Response.Write(fs_Separator)
                context.Response.Write(l_GetDataTable.CostRate)
                context.Response.Write(fs_Separator)
                context.Response.Write(l_GetDataTable.Billable)
                context.Response.Write(fs_Separator)
                context.Response.Write(l_GetDataTable.Tax1)
                context.Response.Write(fs_Separator)
                context.Response.Write(l_GetDataTable.Tax2)
                context.Response.Write(fs_Separator)
                context.Response.Write(l_GetDataTable.Tax3)
                context.Response.Write(fs_Separator)
                ' When the account table had rows, these hold what GetIncomeAndExpenseAccountIDs
                ' produced: the matching row's ID column, the raw account ID when no row matched,
                ' or empty text.
                context.Response.Write(l_GetDataTable.IncomeAccountID)
                context.Response.Write(fs_Separator)
                context.Response.Write(l_GetDataTable.ExpenseAccountID)


            ' Simple time card: rebuilds Session lists only and writes no response body.
            Case "SIMPLETC"

                ' The project ID is parked in Session. When it is not Nothing, project control is
                ' recomputed from the trimmed ID, overriding the untrimmed result stored above. A
                ' missing projectid parameter leaves that earlier result in place.
                context.Session("STC_TempProjectID_PC") = pProjectID
                If context.Session("STC_TempProjectID_PC") IsNot Nothing Then
                    context.Session("UseProjectCtrl") = gf_IsProjectControlON(context.Session("STC_TempProjectID_PC").ToString.Trim, CType(context.Session("cnGlobal"), OleDbConnection))
                End If
                ' Reapplied so the reader uses the trimmed-ID result.
                l_GetDataTable.ProjectControl = CType(context.Session("UseProjectCtrl"), Boolean)
                l_GetDataTable.SkipEmployeeControl = CType(context.Session("giTE_SkipEmployeeControl"), Boolean)
                l_GetDataTable.ProjectControlOnEmployeeControl = CType(context.Session("giTE_ApplyPConEC"), Boolean)
                l_GetDataTable.GetAllEmployeeData = CType(context.Session("giTERUDNUrTEs"), Boolean)
                l_GetDataTable.EmployeeManagerSecurity = CType(context.Session("gi_TEAllow_RUD_EmpMNGR"), Boolean)
                'get info for SimpleTimeCard EmpVen
                context.Session("TcSTEmployeeTableAJAX") = l_GetDataTable.GetDataTable(WebSuite.BQENUMS.BQWS_TableName.Employees, WebSuite.BQENUMS.BQWS_Status.Active, WebSuite.BQENUMS.BQWS_CallingPage.TimeCardPage, "")
                ' The Vendors table is stored under the TcSTEmpVenTableAJAX key, while Employees
                ' has its own TcSTEmployeeTableAJAX key.
                context.Session("TcSTEmpVenTableAJAX") = l_GetDataTable.GetDataTable(WebSuite.BQENUMS.BQWS_TableName.Vendors, WebSuite.BQENUMS.BQWS_Status.Active, WebSuite.BQENUMS.BQWS_CallingPage.TimeCardPage, "")
                ' ProjectFieldNames is switched between the two Projects requests, so one list is
                ' labelled ID first and the other name first; each value must be set before its
                ' own GetDataTable call.
                l_GetDataTable.ProjectFieldNames = "ProjectID + ' |. ' + ProjectName"
                context.Session("TcSTProjectTableAJAX") = l_GetDataTable.GetDataTable(WebSuite.BQENUMS.BQWS_TableName.Projects, WebSuite.BQENUMS.BQWS_Status.Active, WebSuite.BQENUMS.BQWS_CallingPage.TimeCardPage, "")
                l_GetDataTable.ProjectFieldNames = "ProjectName + ' |. ' + ProjectID"
                ' Passes "ByProjectName" as the last argument, unlike the ID-first request, which
                ' passes empty text.
                context.Session("TcSTProjectNameTableAJAX") = l_GetDataTable.GetDataTable(WebSuite.BQENUMS.BQWS_TableName.Projects, WebSuite.BQENUMS.BQWS_Status.Active, WebSuite.BQENUMS.BQWS_CallingPage.TimeCardPage, "ByProjectName")
                context.Session("TcSTActivityTableAJAX") = l_GetDataTable.GetDataTable(WebSuite.BQENUMS.BQWS_TableName.Activities, WebSuite.BQENUMS.BQWS_Status.Active, WebSuite.BQENUMS.BQWS_CallingPage.TimeCardPage, "")
            ' Timer page: uses the giTimer_* Session flags, and employee-manager security is
            ' always off for it.
            Case "TIMER"
                l_GetDataTable.SkipEmployeeControl = CType(context.Session("giTimer_SkipEmployeeControl"), Boolean)
                l_GetDataTable.ProjectControlOnEmployeeControl = CType(context.Session("giTimer_ApplyPConEC"), Boolean)
                l_GetDataTable.GetAllEmployeeData = CType(context.Session("giTimerEmpData"), Boolean)
                ' Kept in step with the EmpMNGR=False text hard-coded into the TIMER fragments
                ' below.
                l_GetDataTable.EmployeeManagerSecurity = False
                l_GetDataTable.Classification = mdlGProc.gf_GetClassification(String.Empty, pProjectID, pEmployeeID)
                ' Same rate computation and ByRef write-back as the sheet view.
                GetAjaxTimeRatesAndClassification(context, pProjectID, pEmployeeID, pActivityID, l_GetDataTable.BillRate, l_GetDataTable.CostRate, l_GetDataTable.Classification, l_GetDataTable.Billable, l_GetDataTable.Tax1, l_GetDataTable.Tax2, l_GetDataTable.Tax3)
                context.Session("TimerEmpVenTableAJAX") = l_GetDataTable.GetDataTable(WebSuite.BQENUMS.BQWS_TableName.EmpVen, WebSuite.BQENUMS.BQWS_Status.Active, WebSuite.BQENUMS.BQWS_CallingPage.TimeCardPage, "")
                context.Session("TimerProjectTableAJAX") = l_GetDataTable.GetDataTable(WebSuite.BQENUMS.BQWS_TableName.Projects, WebSuite.BQENUMS.BQWS_Status.Active, WebSuite.BQENUMS.BQWS_CallingPage.TimeCardPage, "")
                context.Session("TimerActivityTableAJAX") = l_GetDataTable.GetDataTable(WebSuite.BQENUMS.BQWS_TableName.Activities, WebSuite.BQENUMS.BQWS_Status.Active, WebSuite.BQENUMS.BQWS_CallingPage.TimeCardPage, "")
                ' The TIMER response is 10 values: the marker, three fragments, then BillRate,
                ' CostRate, Billable, Tax1, Tax2 and Tax3. It has no classification or account
                ' fields, so after the fragments its positions differ from TCSV.
                context.Response.Write("TIMER")
                context.Response.Write(fs_Separator)
                ' TERUDNUrTEs carries giTimerEmpData here, and reqtextbxName uses the lower-case
                ' names txtempProj and txtempproj2, unlike the sheet view.
                context.Response.Write("&EmpMNGR=False&TERUDNUrTEs=" & context.Session("giTimerEmpData") & "&cEID=" & context.Server.UrlEncode(pEmployeeID) & "&CRul=True" & "&cPID=" & context.Server.UrlEncode(pProjectID) & "&PC=" & context.Session("UseProjectCtrl") & "&reqtextbxName=txtempProj" & "&flts=" & pFilterOn & "&SkipEmployeeControl=" & context.Session("giTimer_SkipEmployeeControl") & "&PConEcSecurity=" & context.Session("giTimer_ApplyPConEC"))
                context.Response.Write(fs_Separator)
                context.Response.Write("&EmpMNGR=False&TERUDNUrTEs=" & context.Session("giTimerEmpData") & "&cEID=" & context.Server.UrlEncode(pEmployeeID) & "&CRul=True" & "&cPID=" & context.Server.UrlEncode(pProjectID) & "&PC=" & context.Session("UseProjectCtrl") & "&reqtextbxName=txtempproj2" & "&flts=" & pFilterOn & "&SkipEmployeeControl=" & context.Session("giTimer_SkipEmployeeControl") & "&PConEcSecurity=" & context.Session("giTimer_ApplyPConEC"))
                context.Response.Write(fs_Separator)
                context.Response.Write("&EmpMNGR=False&TERUDNUrTEs=" & context.Session("giTimerEmpData") & "&cEID=" & context.Server.UrlEncode(pEmployeeID) & "&CRul=True" & "&cPID=" & context.Server.UrlEncode(pProjectID) & "&PC=" & context.Session("UseProjectCtrl") & "&reqtextbxName=txtActivity" & "&flts=" & pFilterOn & "&SkipEmployeeControl=" & context.Session("giTimer_SkipEmployeeControl") & "&PConEcSecurity=" & context.Session("giTimer_ApplyPConEC"))
                context.Response.Write(fs_Separator)
                context.Response.Write(l_GetDataTable.BillRate)
                context.Response.Write(fs_Separator)
                context.Response.Write(l_GetDataTable.CostRate)
                context.Response.Write(fs_Separator)
                context.Response.Write(l_GetDataTable.Billable)
                context.Response.Write(fs_Separator)
                context.Response.Write(l_GetDataTable.Tax1)
                context.Response.Write(fs_Separator)
                context.Response.Write(l_GetDataTable.Tax2)
                context.Response.Write(fs_Separator)
                context.Response.Write(l_GetDataTable.Tax3)
        End Select
    End Sub

    ''' <summary>
    ''' Expense-side counterpart of BuildActivityTable. The giEL_* security flags are applied before
    ''' the sender switch, so both EXPENSELOG and SIMPLEEL use them. Only EXPENSELOG computes rates,
    ''' accounts and currency and writes a response; SIMPLEEL only refreshes Session lists.
    ''' </summary>
    Private Sub BuildExpenseTable(ByVal context As HttpContext, ByVal pSenderID As String, ByVal pEmployeeID As String, ByVal pProjectID As String, ByVal pFilterOn As Boolean, ByVal pExpenseID As String)
        Dim l_GetDataTable As WebSuite.AJAXEngine.GetDataTables
        If context.Session("gs_DataProvider").ToString.ToUpper = "JET" Then
            l_GetDataTable = New WebSuite.AJAXEngine.GetDataTables(context.Session("cnGlobal"), BQENUMS.BQWS_DataBaseType.MSAccess)
        Else
            l_GetDataTable = New WebSuite.AJAXEngine.GetDataTables(context.Session("cnGlobal"), BQENUMS.BQWS_DataBaseType.SQL)
        End If
        ' Unlike BuildActivityTable, ProjectFieldNames and ProjectControl are not set before the
        ' switch; each sender sets them itself.
        l_GetDataTable.CurrentEmployeeID = pEmployeeID
        l_GetDataTable.CurrentProjectID = pProjectID
        l_GetDataTable.CurrentUserLoggedIn = CType(context.Session("gs_UserID"), String)
        l_GetDataTable.EmpFilter = CType(context.Session("gs_EmpFilter"), String)
        l_GetDataTable.FiltersONOFF = pFilterOn
        If context.Session("MaximumRecords") IsNot Nothing Then
            l_GetDataTable.MaximumRecords = context.Session("MaximumRecords")
        Else
            l_GetDataTable.MaximumRecords = 10000
        End If
        ' Applied for every sender, including one that matches neither case below.
        l_GetDataTable.SkipEmployeeControl = CType(context.Session("giEL_SkipEmployeeControl"), Boolean)
        l_GetDataTable.ProjectControlOnEmployeeControl = CType(context.Session("giEL_ApplyPConEC"), Boolean)
        l_GetDataTable.GetAllEmployeeData = CType(context.Session("giELReadAllEmpData"), Boolean)
        l_GetDataTable.EmployeeManagerSecurity = CType(context.Session("gi_ELAllow_RUD_EmpMNGR"), Boolean)
        Select Case pSenderID.ToUpper

            ' Expense log page: the full path, with rates, account display text, currency and an
            ' 18-value response.
            Case "EXPENSELOG"

                ' ID-first project labels, set here because this method has no default before the
                ' switch.
                l_GetDataTable.ProjectFieldNames = "ProjectID + ' |. ' + ProjectName"
                context.Session("UseProjectCtrl") = mdlGProc.gf_IsProjectControlON(pProjectID, CType(context.Session("cnGlobal"), OleDbConnection))
                l_GetDataTable.ProjectControl = CType(context.Session("UseProjectCtrl"), Boolean)
                ' Starting classification, replaced whenever a matching expense fee-schedule row
                ' exists, even by empty text.
                l_GetDataTable.Classification = mdlGProc.gf_GetClassification(String.Empty, pProjectID, pEmployeeID)
                ' The reader's properties are passed ByRef and written back: EFSAmount, CostRate,
                ' MarkUp, the three taxes, Reimbursable, Classification and ExpPurchaseTaxRate. As
                ' on the time side, the Boolean result is ignored.
                GetAjaxExpenseRatesAndClassification(context, pProjectID, pEmployeeID, pExpenseID, l_GetDataTable.EFSAmount, l_GetDataTable.CostRate, l_GetDataTable.MarkUp, l_GetDataTable.Tax1, l_GetDataTable.Tax2, l_GetDataTable.Tax3, l_GetDataTable.Reimbursable, l_GetDataTable.Classification, l_GetDataTable.ExpPurchaseTaxRate)
                ' Stored under the TcSV key shared with the time sheet, because
                ' GetIncomeAndExpenseAccountIDs looks up the account table by that key.
                context.Session("TcSVIncomeExpenseAccountTableAJAX") = l_GetDataTable.GetDataTable(WebSuite.BQENUMS.BQWS_TableName.IncomeExpenseAccount, WebSuite.BQENUMS.BQWS_Status.Active, WebSuite.BQENUMS.BQWS_CallingPage.TimeCardPage, "")
                ' The "0" flag, like any value other than "-1", makes the helper read the accounts
                ' from the Expense row for pExpenseID.
                GetIncomeAndExpenseAccountIDs(context, "0", pExpenseID, l_GetDataTable.IncomeAccountID, l_GetDataTable.ExpenseAccountID)
                ' Currency is looked up for pEmployeeID; when none is found, CurrentMultiplier is
                ' set to 1.
                GetEmployeeVendorCurrency(context, pEmployeeID, l_GetDataTable.CurrencyID, l_GetDataTable.CurrentMultiplier, l_GetDataTable.CurrencySymbol)
                ' The expense-log lists pass ExpenseLogPage as the calling page, whereas the
                ' IncomeExpenseAccount request above passes TimeCardPage.
                context.Session("ExpEmpVenTableAJAX") = l_GetDataTable.GetDataTable(WebSuite.BQENUMS.BQWS_TableName.EmpVen, WebSuite.BQENUMS.BQWS_Status.Active, WebSuite.BQENUMS.BQWS_CallingPage.ExpenseLogPage, "")
                context.Session("ExpEmployeeTableAJAX") = l_GetDataTable.GetDataTable(WebSuite.BQENUMS.BQWS_TableName.Employees, WebSuite.BQENUMS.BQWS_Status.Active, WebSuite.BQENUMS.BQWS_CallingPage.ExpenseLogPage, "")
                context.Session("ExpVendorTableAJAX") = l_GetDataTable.GetDataTable(WebSuite.BQENUMS.BQWS_TableName.Vendors, WebSuite.BQENUMS.BQWS_Status.Active, WebSuite.BQENUMS.BQWS_CallingPage.ExpenseLogPage, "")
                context.Session("ExpProjectTableAJAX") = l_GetDataTable.GetDataTable(WebSuite.BQENUMS.BQWS_TableName.Projects, WebSuite.BQENUMS.BQWS_Status.Active, WebSuite.BQENUMS.BQWS_CallingPage.ExpenseLogPage, "")
                context.Session("ExpenseTableAJAX") = l_GetDataTable.GetDataTable(WebSuite.BQENUMS.BQWS_TableName.Expenses, WebSuite.BQENUMS.BQWS_Status.Active, WebSuite.BQENUMS.BQWS_CallingPage.ExpenseLogPage, "")

                ' The response is 18 values: ELSV and three fragments (txtEmpProj, txtEmpProj2,
                ' txtExpense). Then come Classification, EFSAmount, CostRate, ExpPurchaseTaxRate,
                ' MarkUp, Reimbursable, Tax1, Tax2, Tax3, IncomeAccountID, ExpenseAccountID,
                ' CurrencyID, CurrentMultiplier and CurrencySymbol. The purchase tax rate sits
                ' fourth here, although it is the last ByRef argument of the rate helper.
                context.Response.Write("ELSV")
                context.Response.Write(fs_Separator)
                ' Built from the giEL_* and gi_ELAllow_RUD_EmpMNGR Session flags; on this page
                ' TERUDNUrTEs carries giELReadAllEmpData.
                context.Response.Write("&EmpMNGR=" & context.Session("gi_ELAllow_RUD_EmpMNGR") & "&TERUDNUrTEs=" & context.Session("giELReadAllEmpData") & "&cEID=" & context.Server.UrlEncode(pEmployeeID) & "&CRul=True" & "&cPID=" & context.Server.UrlEncode(pProjectID) & "&PC=" & context.Session("UseProjectCtrl") & "&reqtextbxName=txtEmpProj" & "&flts=" & pFilterOn & "&SkipEmployeeControl=" & context.Session("giEL_SkipEmployeeControl") & "&PConEcSecurity=" & context.Session("giEL_ApplyPConEC"))
                context.Response.Write(fs_Separator)
                context.Response.Write("&EmpMNGR=" & context.Session("gi_ELAllow_RUD_EmpMNGR") & "&TERUDNUrTEs=" & context.Session("giELReadAllEmpData") & "&cEID=" & context.Server.UrlEncode(pEmployeeID) & "&CRul=True" & "&cPID=" & context.Server.UrlEncode(pProjectID) & "&PC=" & context.Session("UseProjectCtrl") & "&reqtextbxName=txtEmpProj2" & "&flts=" & pFilterOn & "&SkipEmployeeControl=" & context.Session("giEL_SkipEmployeeControl") & "&PConEcSecurity=" & context.Session("giEL_ApplyPConEC"))
                context.Response.Write(fs_Separator)
                context.Response.Write("&EmpMNGR=" & context.Session("gi_ELAllow_RUD_EmpMNGR") & "&TERUDNUrTEs=" & context.Session("giELReadAllEmpData") & "&cEID=" & context.Server.UrlEncode(pEmployeeID) & "&CRul=True" & "&cPID=" & context.Server.UrlEncode(pProjectID) & "&PC=" & context.Session("UseProjectCtrl") & "&reqtextbxName=txtExpense" & "&flts=" & pFilterOn & "&SkipEmployeeControl=" & context.Session("giEL_SkipEmployeeControl") & "&PConEcSecurity=" & context.Session("giEL_ApplyPConEC"))
                context.Response.Write(fs_Separator)
                context.Response.Write(l_GetDataTable.Classification)
                context.Response.Write(fs_Separator)
                context.Response.Write(l_GetDataTable.EFSAmount)
                context.Response.Write(fs_Separator)
                context.Response.Write(l_GetDataTable.CostRate)
                context.Response.Write(fs_Separator)
                context.Response.Write(l_GetDataTable.ExpPurchaseTaxRate)
                context.Response.Write(fs_Separator)
                context.Response.Write(l_GetDataTable.MarkUp)
                context.Response.Write(fs_Separator)
                context.Response.Write(l_GetDataTable.Reimbursable)
                context.Response.Write(fs_Separator)
                context.Response.Write(l_GetDataTable.Tax1)
                context.Response.Write(fs_Separator)
                context.Response.Write(l_GetDataTable.Tax2)
                context.Response.Write(fs_Separator)
                context.Response.Write(l_GetDataTable.Tax3)
                context.Response.Write(fs_Separator)
                context.Response.Write(l_GetDataTable.IncomeAccountID)
                context.Response.Write(fs_Separator)
                context.Response.Write(l_GetDataTable.ExpenseAccountID)
                context.Response.Write(fs_Separator)
                context.Response.Write(l_GetDataTable.CurrencyID)
                context.Response.Write(fs_Separator)
                ' CurrentMultiplier is text, and it is "1" when the employee has no currency, the
                ' currency row is missing or its multiplier is empty.
                context.Response.Write(l_GetDataTable.CurrentMultiplier)
                context.Response.Write(fs_Separator)
                context.Response.Write(l_GetDataTable.CurrencySymbol)

            ' Simple expense log: refreshes Session lists only and writes no response body.
            Case "SIMPLEEL"

                ' The project ID is parked in Session and also set as CurrentProjectID. Project
                ' control is recomputed from the trimmed ID only when that value is not Nothing;
                ' otherwise the result from an earlier request remains.
                context.Session("SEL_TempProjectID_PC") = pProjectID
                l_GetDataTable.CurrentProjectID = CType(context.Session("SEL_TempProjectID_PC"), String)
                If context.Session("SEL_TempProjectID_PC") IsNot Nothing Then
                    context.Session("UseProjectCtrl") = gf_IsProjectControlON(context.Session("SEL_TempProjectID_PC").ToString.Trim, CType(context.Session("cnGlobal"), OleDbConnection))
                End If
                ' Falls back to False when no project-control result exists yet in this session.
                If context.Session("UseProjectCtrl") IsNot Nothing Then
                    l_GetDataTable.ProjectControl = CType(context.Session("UseProjectCtrl"), Boolean)
                Else
                    l_GetDataTable.ProjectControl = False
                End If
                ' The simple expense lists pass TimeCardPage as the calling page, unlike the
                ' EXPENSELOG lists above.
                context.Session("ELSTEmployeeTableAJAX") = l_GetDataTable.GetDataTable(WebSuite.BQENUMS.BQWS_TableName.Employees, WebSuite.BQENUMS.BQWS_Status.Active, WebSuite.BQENUMS.BQWS_CallingPage.TimeCardPage, "")
                context.Session("ELSTVendorTableAJAX") = l_GetDataTable.GetDataTable(WebSuite.BQENUMS.BQWS_TableName.Vendors, WebSuite.BQENUMS.BQWS_Status.Active, WebSuite.BQENUMS.BQWS_CallingPage.TimeCardPage, "")
                ' Name-first labelling for the first Projects request, then ID-first for the
                ' second; each value must be in place before its own call.
                l_GetDataTable.ProjectFieldNames = "ProjectName + ' |. ' + ProjectID"
                context.Session("ELSTProjectNameTableAJAX") = l_GetDataTable.GetDataTable(WebSuite.BQENUMS.BQWS_TableName.Projects, WebSuite.BQENUMS.BQWS_Status.Active, WebSuite.BQENUMS.BQWS_CallingPage.TimeCardPage, "ByProjectName")
                l_GetDataTable.ProjectFieldNames = "ProjectID + ' |. ' + ProjectName"
                context.Session("ELSTProjectTableAJAX") = l_GetDataTable.GetDataTable(WebSuite.BQENUMS.BQWS_TableName.Projects, WebSuite.BQENUMS.BQWS_Status.Active, WebSuite.BQENUMS.BQWS_CallingPage.TimeCardPage, "")
                ' ExpenseTableAJAX is the same key EXPENSELOG writes, so the two pages share one
                ' cached expense list.
                context.Session("ExpenseTableAJAX") = l_GetDataTable.GetDataTable(WebSuite.BQENUMS.BQWS_TableName.Expenses, WebSuite.BQENUMS.BQWS_Status.Active, WebSuite.BQENUMS.BQWS_CallingPage.TimeCardPage, "")
        End Select

    End Sub

#End Region

#Region " Get Rates & Classification "

    ''' <summary>
    ''' Handles GETTIMERATESANDCLASSIFICATION. For SHEETVIEW, SIMPLETC and TIMER it sets the same
    ''' reader properties, fills the same Session keys and writes the same response as
    ''' BuildActivityTable, so both operations give the same result. A layout change made in only
    ''' one of the two methods leaves the other operation answering in the old layout.
    ''' </summary>
    Private Sub GetTimeRatesAndClassification(ByVal context As HttpContext, ByVal pSenderID As String, ByVal pEmployeeID As String, ByVal pProjectID As String, ByVal pFilterOn As Boolean, ByVal pActivityID As String)
        Dim l_GetDataTable As WebSuite.AJAXEngine.GetDataTables
        If context.Session("gs_DataProvider").ToString.ToUpper = "JET" Then
            l_GetDataTable = New WebSuite.AJAXEngine.GetDataTables(context.Session("cnGlobal"), BQENUMS.BQWS_DataBaseType.MSAccess)
        Else
            l_GetDataTable = New WebSuite.AJAXEngine.GetDataTables(context.Session("cnGlobal"), BQENUMS.BQWS_DataBaseType.SQL)
        End If
        If context.Session("MaximumRecords") IsNot Nothing Then
            l_GetDataTable.MaximumRecords = context.Session("MaximumRecords")
        Else
            l_GetDataTable.MaximumRecords = 10000
        End If
        l_GetDataTable.CurrentEmployeeID = pEmployeeID
        l_GetDataTable.CurrentProjectID = pProjectID
        l_GetDataTable.CurrentUserLoggedIn = CType(context.Session("gs_UserID"), String)
        l_GetDataTable.EmpFilter = CType(context.Session("gs_EmpFilter"), String)
        l_GetDataTable.FiltersONOFF = pFilterOn
        l_GetDataTable.ProjectFieldNames = "ProjectID + ' |. ' + ProjectName"
        ' Project control from the untrimmed ID; only SIMPLETC recomputes it from the trimmed ID.
        context.Session("UseProjectCtrl") = mdlGProc.gf_IsProjectControlON(pProjectID, CType(context.Session("cnGlobal"), OleDbConnection))
        l_GetDataTable.ProjectControl = CType(context.Session("UseProjectCtrl"), Boolean)
        Select Case pSenderID.ToUpper
            Case "SHEETVIEW"
                l_GetDataTable.SkipEmployeeControl = CType(context.Session("giTE_SkipEmployeeControl"), Boolean)
                l_GetDataTable.ProjectControlOnEmployeeControl = CType(context.Session("giTE_ApplyPConEC"), Boolean)
                l_GetDataTable.GetAllEmployeeData = CType(context.Session("giTERUDNUrTEs"), Boolean)
                l_GetDataTable.EmployeeManagerSecurity = CType(context.Session("gi_TEAllow_RUD_EmpMNGR"), Boolean)
                l_GetDataTable.Classification = mdlGProc.gf_GetClassification(String.Empty, pProjectID, pEmployeeID)
                GetAjaxTimeRatesAndClassification(context, pProjectID, pEmployeeID, pActivityID, l_GetDataTable.BillRate, l_GetDataTable.CostRate, l_GetDataTable.Classification, l_GetDataTable.Billable, l_GetDataTable.Tax1, l_GetDataTable.Tax2, l_GetDataTable.Tax3)
                context.Session("TcSVEmpVenTableAJAX") = l_GetDataTable.GetDataTable(WebSuite.BQENUMS.BQWS_TableName.EmpVen, WebSuite.BQENUMS.BQWS_Status.Active, WebSuite.BQENUMS.BQWS_CallingPage.TimeCardPage, "")
                context.Session("TcSVEmployeeTableAJAX") = l_GetDataTable.GetDataTable(WebSuite.BQENUMS.BQWS_TableName.Employees, WebSuite.BQENUMS.BQWS_Status.Active, WebSuite.BQENUMS.BQWS_CallingPage.TimeCardPage, "")
                context.Session("TcSVVendorTableAJAX") = l_GetDataTable.GetDataTable(WebSuite.BQENUMS.BQWS_TableName.Vendors, WebSuite.BQENUMS.BQWS_Status.Active, WebSuite.BQENUMS.BQWS_CallingPage.TimeCardPage, "")
                context.Session("TcSVProjectTableAJAX") = l_GetDataTable.GetDataTable(WebSuite.BQENUMS.BQWS_TableName.Projects, WebSuite.BQENUMS.BQWS_Status.Active, WebSuite.BQENUMS.BQWS_CallingPage.TimeCardPage, "")
                context.Session("TcSVActivityTableAJAX") = l_GetDataTable.GetDataTable(WebSuite.BQENUMS.BQWS_TableName.Activities, WebSuite.BQENUMS.BQWS_Status.Active, WebSuite.BQENUMS.BQWS_CallingPage.TimeCardPage, "")
                context.Session("TcSVIncomeExpenseAccountTableAJAX") = l_GetDataTable.GetDataTable(WebSuite.BQENUMS.BQWS_TableName.IncomeExpenseAccount, WebSuite.BQENUMS.BQWS_Status.Active, WebSuite.BQENUMS.BQWS_CallingPage.TimeCardPage, "")
                GetIncomeAndExpenseAccountIDs(context, "-1", pActivityID, l_GetDataTable.IncomeAccountID, l_GetDataTable.ExpenseAccountID)
                ' Same 13-value TCSV layout as BuildActivityTable.
                context.Response.Write("TCSV")
                context.Response.Write(fs_Separator)
                context.Response.Write("&EmpMNGR=" & context.Session("gi_TEAllow_RUD_EmpMNGR") & "&TERUDNUrTEs=" & context.Session("giTERUDNUrTEs") & "&cEID=" & context.Server.UrlEncode(pEmployeeID) & "&CRul=True" & "&cPID=" & context.Server.UrlEncode(pProjectID) & "&PC=" & context.Session("UseProjectCtrl") & "&reqtextbxName=txtEmpProj" & "&flts=" & pFilterOn & "&SkipEmployeeControl=" & context.Session("giTE_SkipEmployeeControl") & "&PConEcSecurity=" & context.Session("giTE_ApplyPConEC"))
                context.Response.Write(fs_Separator)
                context.Response.Write("&EmpMNGR=" & context.Session("gi_TEAllow_RUD_EmpMNGR") & "&TERUDNUrTEs=" & context.Session("giTERUDNUrTEs") & "&cEID=" & context.Server.UrlEncode(pEmployeeID) & "&CRul=True" & "&cPID=" & context.Server.UrlEncode(pProjectID) & "&PC=" & context.Session("UseProjectCtrl") & "&reqtextbxName=txtEmpProj2" & "&flts=" & pFilterOn & "&SkipEmployeeControl=" & context.Session("giTE_SkipEmployeeControl") & "&PConEcSecurity=" & context.Session("giTE_ApplyPConEC"))
                context.Response.Write(fs_Separator)
                context.Response.Write("&EmpMNGR=" & context.Session("gi_TEAllow_RUD_EmpMNGR") & "&TERUDNUrTEs=" & context.Session("giTERUDNUrTEs") & "&cEID=" & context.Server.UrlEncode(pEmployeeID) & "&CRul=True" & "&cPID=" & context.Server.UrlEncode(pProjectID) & "&PC=" & context.Session("UseProjectCtrl") & "&reqtextbxName=txtActivity" & "&flts=" & pFilterOn & "&SkipEmployeeControl=" & context.Session("giTE_SkipEmployeeControl") & "&PConEcSecurity=" & context.Session("giTE_ApplyPConEC"))
                context.Response.Write(fs_Separator)
                context.Response.Write(l_GetDataTable.Classification)
                context.Response.Write(fs_Separator)
                context.Response.Write(l_GetDataTable.BillRate)
                context.Response.Write(fs_Separator)
                context.Response.Write(l_GetDataTable.CostRate)
                context.Response.Write(fs_Separator)
                context.Response.Write(l_GetDataTable.Billable)
                context.Response.Write(fs_Separator)
                context.Response.Write(l_GetDataTable.Tax1)
                context.Response.Write(fs_Separator)
                context.Response.Write(l_GetDataTable.Tax2)
                context.Response.Write(fs_Separator)
                context.Response.Write(l_GetDataTable.Tax3)
                context.Response.Write(fs_Separator)
                context.Response.Write(l_GetDataTable.IncomeAccountID)
                context.Response.Write(fs_Separator)
                context.Response.Write(l_GetDataTable.ExpenseAccountID)

            ' Simple time card: Session lists only and no response, with project control
            ' recomputed from the trimmed ID as in BuildActivityTable.
            Case "SIMPLETC"

                context.Session("STC_TempProjectID_PC") = pProjectID
                If context.Session("STC_TempProjectID_PC") IsNot Nothing Then
                    context.Session("UseProjectCtrl") = gf_IsProjectControlON(context.Session("STC_TempProjectID_PC").ToString.Trim, CType(context.Session("cnGlobal"), OleDbConnection))
                End If
                l_GetDataTable.ProjectControl = CType(context.Session("UseProjectCtrl"), Boolean)
                l_GetDataTable.SkipEmployeeControl = CType(context.Session("giTE_SkipEmployeeControl"), Boolean)
                l_GetDataTable.ProjectControlOnEmployeeControl = CType(context.Session("giTE_ApplyPConEC"), Boolean)
                l_GetDataTable.GetAllEmployeeData = CType(context.Session("giTERUDNUrTEs"), Boolean)
                l_GetDataTable.EmployeeManagerSecurity = CType(context.Session("gi_TEAllow_RUD_EmpMNGR"), Boolean)
                'get info for SimpleTimeCard EmpVen
                context.Session("TcSTEmployeeTableAJAX") = l_GetDataTable.GetDataTable(WebSuite.BQENUMS.BQWS_TableName.Employees, WebSuite.BQENUMS.BQWS_Status.Active, WebSuite.BQENUMS.BQWS_CallingPage.TimeCardPage, "")
                context.Session("TcSTEmpVenTableAJAX") = l_GetDataTable.GetDataTable(WebSuite.BQENUMS.BQWS_TableName.Vendors, WebSuite.BQENUMS.BQWS_Status.Active, WebSuite.BQENUMS.BQWS_CallingPage.TimeCardPage, "")
                l_GetDataTable.ProjectFieldNames = "ProjectID + ' |. ' + ProjectName"
                context.Session("TcSTProjectTableAJAX") = l_GetDataTable.GetDataTable(WebSuite.BQENUMS.BQWS_TableName.Projects, WebSuite.BQENUMS.BQWS_Status.Active, WebSuite.BQENUMS.BQWS_CallingPage.TimeCardPage, "")
                l_GetDataTable.ProjectFieldNames = "ProjectName + ' |. ' + ProjectID"
                context.Session("TcSTProjectNameTableAJAX") = l_GetDataTable.GetDataTable(WebSuite.BQENUMS.BQWS_TableName.Projects, WebSuite.BQENUMS.BQWS_Status.Active, WebSuite.BQENUMS.BQWS_CallingPage.TimeCardPage, "ByProjectName")
                context.Session("TcSTActivityTableAJAX") = l_GetDataTable.GetDataTable(WebSuite.BQENUMS.BQWS_TableName.Activities, WebSuite.BQENUMS.BQWS_Status.Active, WebSuite.BQENUMS.BQWS_CallingPage.TimeCardPage, "")
            ' Timer: giTimer_* flags, manager security off and the 10-value TIMER response.
            Case "TIMER"
                l_GetDataTable.SkipEmployeeControl = CType(context.Session("giTimer_SkipEmployeeControl"), Boolean)
                l_GetDataTable.ProjectControlOnEmployeeControl = CType(context.Session("giTimer_ApplyPConEC"), Boolean)
                l_GetDataTable.GetAllEmployeeData = CType(context.Session("giTimerEmpData"), Boolean)
                l_GetDataTable.EmployeeManagerSecurity = False
                l_GetDataTable.Classification = mdlGProc.gf_GetClassification(String.Empty, pProjectID, pEmployeeID)
                GetAjaxTimeRatesAndClassification(context, pProjectID, pEmployeeID, pActivityID, l_GetDataTable.BillRate, l_GetDataTable.CostRate, l_GetDataTable.Classification, l_GetDataTable.Billable, l_GetDataTable.Tax1, l_GetDataTable.Tax2, l_GetDataTable.Tax3)
                context.Session("TimerEmpVenTableAJAX") = l_GetDataTable.GetDataTable(WebSuite.BQENUMS.BQWS_TableName.EmpVen, WebSuite.BQENUMS.BQWS_Status.Active, WebSuite.BQENUMS.BQWS_CallingPage.TimeCardPage, "")
                context.Session("TimerProjectTableAJAX") = l_GetDataTable.GetDataTable(WebSuite.BQENUMS.BQWS_TableName.Projects, WebSuite.BQENUMS.BQWS_Status.Active, WebSuite.BQENUMS.BQWS_CallingPage.TimeCardPage, "")
                context.Session("TimerActivityTableAJAX") = l_GetDataTable.GetDataTable(WebSuite.BQENUMS.BQWS_TableName.Activities, WebSuite.BQENUMS.BQWS_Status.Active, WebSuite.BQENUMS.BQWS_CallingPage.TimeCardPage, "")
                ' Same 10-value TIMER layout as BuildActivityTable.
                context.Response.Write("TIMER")
                context.Response.Write(fs_Separator)
                context.Response.Write("&EmpMNGR=False&TERUDNUrTEs=" & context.Session("giTimerEmpData") & "&cEID=" & context.Server.UrlEncode(pEmployeeID) & "&CRul=True" & "&cPID=" & context.Server.UrlEncode(pProjectID) & "&PC=" & context.Session("UseProjectCtrl") & "&reqtextbxName=txtempProj" & "&flts=" & pFilterOn & "&SkipEmployeeControl=" & context.Session("giTimer_SkipEmployeeControl") & "&PConEcSecurity=" & context.Session("giTimer_ApplyPConEC"))
                context.Response.Write(fs_Separator)
                context.Response.Write("&EmpMNGR=False&TERUDNUrTEs=" & context.Session("giTimerEmpData") & "&cEID=" & context.Server.UrlEncode(pEmployeeID) & "&CRul=True" & "&cPID=" & context.Server.UrlEncode(pProjectID) & "&PC=" & context.Session("UseProjectCtrl") & "&reqtextbxName=txtempproj2" & "&flts=" & pFilterOn & "&SkipEmployeeControl=" & context.Session("giTimer_SkipEmployeeControl") & "&PConEcSecurity=" & context.Session("giTimer_ApplyPConEC"))
                context.Response.Write(fs_Separator)
                context.Response.Write("&EmpMNGR=False&TERUDNUrTEs=" & context.Session("giTimerEmpData") & "&cEID=" & context.Server.UrlEncode(pEmployeeID) & "&CRul=True" & "&cPID=" & context.Server.UrlEncode(pProjectID) & "&PC=" & context.Session("UseProjectCtrl") & "&reqtextbxName=txtActivity" & "&flts=" & pFilterOn & "&SkipEmployeeControl=" & context.Session("giTimer_SkipEmployeeControl") & "&PConEcSecurity=" & context.Session("giTimer_ApplyPConEC"))
                context.Response.Write(fs_Separator)
                context.Response.Write(l_GetDataTable.BillRate)
                context.Response.Write(fs_Separator)
                context.Response.Write(l_GetDataTable.CostRate)
                context.Response.Write(fs_Separator)
                context.Response.Write(l_GetDataTable.Billable)
                context.Response.Write(fs_Separator)
                context.Response.Write(l_GetDataTable.Tax1)
                context.Response.Write(fs_Separator)
                context.Response.Write(l_GetDataTable.Tax2)
                context.Response.Write(fs_Separator)
                context.Response.Write(l_GetDataTable.Tax3)

        End Select
    End Sub

    ''' <summary>
    ''' Handles GETEXPENSERATESANDCLASSIFICATION. Unlike BuildExpenseTable, project control is
    ''' computed once before the switch for both senders, and the giEL_* flags are set inside each
    ''' case. An unknown sender still updates Session("UseProjectCtrl") but sets no flags.
    ''' </summary>
    Private Sub GetExpenseRatesAndClassification(ByVal context As HttpContext, ByVal pSenderID As String, ByVal pEmployeeID As String, ByVal pProjectID As String, ByVal pFilterOn As Boolean, ByVal pExpenseID As String)
        Dim l_GetDataTable As WebSuite.AJAXEngine.GetDataTables
        If context.Session("gs_DataProvider").ToString.ToUpper = "JET" Then
            l_GetDataTable = New WebSuite.AJAXEngine.GetDataTables(context.Session("cnGlobal"), BQENUMS.BQWS_DataBaseType.MSAccess)
        Else
            l_GetDataTable = New WebSuite.AJAXEngine.GetDataTables(context.Session("cnGlobal"), BQENUMS.BQWS_DataBaseType.SQL)
        End If
        If context.Session("MaximumRecords") IsNot Nothing Then
            l_GetDataTable.MaximumRecords = context.Session("MaximumRecords")
        Else
            l_GetDataTable.MaximumRecords = 10000
        End If
        l_GetDataTable.CurrentEmployeeID = pEmployeeID
        l_GetDataTable.CurrentProjectID = pProjectID
        l_GetDataTable.CurrentUserLoggedIn = CType(context.Session("gs_UserID"), String)
        l_GetDataTable.EmpFilter = CType(context.Session("gs_EmpFilter"), String)
        l_GetDataTable.FiltersONOFF = pFilterOn
        l_GetDataTable.ProjectFieldNames = "ProjectID + ' |. ' + ProjectName"
        context.Session("UseProjectCtrl") = mdlGProc.gf_IsProjectControlON(pProjectID, CType(context.Session("cnGlobal"), OleDbConnection))
        ' Set once here for both senders; SIMPLEEL does not reapply it.
        l_GetDataTable.ProjectControl = CType(context.Session("UseProjectCtrl"), Boolean)
        Select Case pSenderID.ToUpper
            Case "EXPENSELOG"
                l_GetDataTable.SkipEmployeeControl = CType(context.Session("giEL_SkipEmployeeControl"), Boolean)
                l_GetDataTable.ProjectControlOnEmployeeControl = CType(context.Session("giEL_ApplyPConEC"), Boolean)
                l_GetDataTable.GetAllEmployeeData = CType(context.Session("giELReadAllEmpData"), Boolean)
                l_GetDataTable.EmployeeManagerSecurity = CType(context.Session("gi_ELAllow_RUD_EmpMNGR"), Boolean)
                l_GetDataTable.Classification = mdlGProc.gf_GetClassification(String.Empty, pProjectID, pEmployeeID)
                GetAjaxExpenseRatesAndClassification(context, pProjectID, pEmployeeID, pExpenseID, l_GetDataTable.EFSAmount, l_GetDataTable.CostRate, l_GetDataTable.MarkUp, l_GetDataTable.Tax1, l_GetDataTable.Tax2, l_GetDataTable.Tax3, l_GetDataTable.Reimbursable, l_GetDataTable.Classification, l_GetDataTable.ExpPurchaseTaxRate)
                ' Here the lookup lists are stored before the IncomeExpenseAccount table. The
                ' account table still comes before GetIncomeAndExpenseAccountIDs, which needs it
                ' in Session.
                context.Session("ExpEmpVenTableAJAX") = l_GetDataTable.GetDataTable(WebSuite.BQENUMS.BQWS_TableName.EmpVen, WebSuite.BQENUMS.BQWS_Status.Active, WebSuite.BQENUMS.BQWS_CallingPage.ExpenseLogPage, "")
                context.Session("ExpEmployeeTableAJAX") = l_GetDataTable.GetDataTable(WebSuite.BQENUMS.BQWS_TableName.Employees, WebSuite.BQENUMS.BQWS_Status.Active, WebSuite.BQENUMS.BQWS_CallingPage.ExpenseLogPage, "")
                context.Session("ExpVendorTableAJAX") = l_GetDataTable.GetDataTable(WebSuite.BQENUMS.BQWS_TableName.Vendors, WebSuite.BQENUMS.BQWS_Status.Active, WebSuite.BQENUMS.BQWS_CallingPage.ExpenseLogPage, "")
                context.Session("ExpProjectTableAJAX") = l_GetDataTable.GetDataTable(WebSuite.BQENUMS.BQWS_TableName.Projects, WebSuite.BQENUMS.BQWS_Status.Active, WebSuite.BQENUMS.BQWS_CallingPage.ExpenseLogPage, "")
                context.Session("ExpenseTableAJAX") = l_GetDataTable.GetDataTable(WebSuite.BQENUMS.BQWS_TableName.Expenses, WebSuite.BQENUMS.BQWS_Status.Active, WebSuite.BQENUMS.BQWS_CallingPage.ExpenseLogPage, "")
                context.Session("TcSVIncomeExpenseAccountTableAJAX") = l_GetDataTable.GetDataTable(WebSuite.BQENUMS.BQWS_TableName.IncomeExpenseAccount, WebSuite.BQENUMS.BQWS_Status.Active, WebSuite.BQENUMS.BQWS_CallingPage.TimeCardPage, "")
                ' Expense accounts ("0") and the employee's currency are fetched after the tables,
                ' so GetIncomeAndExpenseAccountIDs reads the account table stored just above.
                GetIncomeAndExpenseAccountIDs(context, "0", pExpenseID, l_GetDataTable.IncomeAccountID, l_GetDataTable.ExpenseAccountID)
                GetEmployeeVendorCurrency(context, pEmployeeID, l_GetDataTable.CurrencyID, l_GetDataTable.CurrentMultiplier, l_GetDataTable.CurrencySymbol)
                ' Same 18-value ELSV layout as BuildExpenseTable.
                context.Response.Write("ELSV")
                context.Response.Write(fs_Separator)
                context.Response.Write("&EmpMNGR=" & context.Session("gi_ELAllow_RUD_EmpMNGR") & "&TERUDNUrTEs=" & context.Session("giELReadAllEmpData") & "&cEID=" & context.Server.UrlEncode(pEmployeeID) & "&CRul=True" & "&cPID=" & context.Server.UrlEncode(pProjectID) & "&PC=" & context.Session("UseProjectCtrl") & "&reqtextbxName=txtEmpProj" & "&flts=" & pFilterOn & "&SkipEmployeeControl=" & context.Session("giEL_SkipEmployeeControl") & "&PConEcSecurity=" & context.Session("giEL_ApplyPConEC"))
                context.Response.Write(fs_Separator)
                context.Response.Write("&EmpMNGR=" & context.Session("gi_ELAllow_RUD_EmpMNGR") & "&TERUDNUrTEs=" & context.Session("giELReadAllEmpData") & "&cEID=" & context.Server.UrlEncode(pEmployeeID) & "&CRul=True" & "&cPID=" & context.Server.UrlEncode(pProjectID) & "&PC=" & context.Session("UseProjectCtrl") & "&reqtextbxName=txtEmpProj2" & "&flts=" & pFilterOn & "&SkipEmployeeControl=" & context.Session("giEL_SkipEmployeeControl") & "&PConEcSecurity=" & context.Session("giEL_ApplyPConEC"))
                context.Response.Write(fs_Separator)
                context.Response.Write("&EmpMNGR=" & context.Session("gi_ELAllow_RUD_EmpMNGR") & "&TERUDNUrTEs=" & context.Session("giELReadAllEmpData") & "&cEID=" & context.Server.UrlEncode(pEmployeeID) & "&CRul=True" & "&cPID=" & context.Server.UrlEncode(pProjectID) & "&PC=" & context.Session("UseProjectCtrl") & "&reqtextbxName=txtExpense" & "&flts=" & pFilterOn & "&SkipEmployeeControl=" & context.Session("giEL_SkipEmployeeControl") & "&PConEcSecurity=" & context.Session("giEL_ApplyPConEC"))
                context.Response.Write(fs_Separator)
                context.Response.Write(l_GetDataTable.Classification)
                context.Response.Write(fs_Separator)
                context.Response.Write(l_GetDataTable.EFSAmount)
                context.Response.Write(fs_Separator)
                context.Response.Write(l_GetDataTable.CostRate)
                context.Response.Write(fs_Separator)
                context.Response.Write(l_GetDataTable.ExpPurchaseTaxRate)
                context.Response.Write(fs_Separator)
                context.Response.Write(l_GetDataTable.MarkUp)
                context.Response.Write(fs_Separator)
                context.Response.Write(l_GetDataTable.Reimbursable)
                context.Response.Write(fs_Separator)
                context.Response.Write(l_GetDataTable.Tax1)
                context.Response.Write(fs_Separator)
                context.Response.Write(l_GetDataTable.Tax2)
                context.Response.Write(fs_Separator)
                context.Response.Write(l_GetDataTable.Tax3)
                context.Response.Write(fs_Separator)
                context.Response.Write(l_GetDataTable.IncomeAccountID)
                context.Response.Write(fs_Separator)
                context.Response.Write(l_GetDataTable.ExpenseAccountID)
                context.Response.Write(fs_Separator)
                context.Response.Write(l_GetDataTable.CurrencyID)
                context.Response.Write(fs_Separator)
                context.Response.Write(l_GetDataTable.CurrentMultiplier)
                context.Response.Write(fs_Separator)
                context.Response.Write(l_GetDataTable.CurrencySymbol)

            Case "SIMPLEEL"

                ' Besides the project ID kept for project control, this path records the ID as
                ' ELST_CurrentProjectID. Unlike BuildExpenseTable's SIMPLEEL case, it does not
                ' recompute project control from the trimmed ID.
                context.Session("ELST_CurrentProjectID") = pProjectID
                context.Session("SEL_TempProjectID_PC") = pProjectID
                l_GetDataTable.SkipEmployeeControl = CType(context.Session("giEL_SkipEmployeeControl"), Boolean)
                l_GetDataTable.ProjectControlOnEmployeeControl = CType(context.Session("giEL_ApplyPConEC"), Boolean)
                l_GetDataTable.GetAllEmployeeData = CType(context.Session("giELReadAllEmpData"), Boolean)
                l_GetDataTable.EmployeeManagerSecurity = CType(context.Session("gi_ELAllow_RUD_EmpMNGR"), Boolean)
                context.Session("ELSTEmployeeTableAJAX") = l_GetDataTable.GetDataTable(WebSuite.BQENUMS.BQWS_TableName.Employees, WebSuite.BQENUMS.BQWS_Status.Active, WebSuite.BQENUMS.BQWS_CallingPage.TimeCardPage, "")
                context.Session("ELSTVendorTableAJAX") = l_GetDataTable.GetDataTable(WebSuite.BQENUMS.BQWS_TableName.Vendors, WebSuite.BQENUMS.BQWS_Status.Active, WebSuite.BQENUMS.BQWS_CallingPage.TimeCardPage, "")
                l_GetDataTable.ProjectFieldNames = "ProjectName + ' |. ' + ProjectID"
                context.Session("ELSTProjectNameTableAJAX") = l_GetDataTable.GetDataTable(WebSuite.BQENUMS.BQWS_TableName.Projects, WebSuite.BQENUMS.BQWS_Status.Active, WebSuite.BQENUMS.BQWS_CallingPage.TimeCardPage, "ByProjectName")
                l_GetDataTable.ProjectFieldNames = "ProjectID + ' |. ' + ProjectName"
                context.Session("ELSTProjectTableAJAX") = l_GetDataTable.GetDataTable(WebSuite.BQENUMS.BQWS_TableName.Projects, WebSuite.BQENUMS.BQWS_Status.Active, WebSuite.BQENUMS.BQWS_CallingPage.TimeCardPage, "")
                context.Session("ExpenseTableAJAX") = l_GetDataTable.GetDataTable(WebSuite.BQENUMS.BQWS_TableName.Expenses, WebSuite.BQENUMS.BQWS_Status.Active, WebSuite.BQENUMS.BQWS_CallingPage.TimeCardPage, "")
        End Select
    End Sub

    ''' <summary>
    ''' Computes the time rates for one employee, project and activity. A matching row in the
    ''' project's active fee schedule supplies bill and cost rates and may supply a classification;
    ''' without one, the project's ACRateSwitch chooses activity or employee rates. Billable and the
    ''' three tax rates come from the Activity row when it exists. Outputs are ByRef and keep their
    ''' incoming values for anything not found. True means the lookups ran; False means an exception
    ''' was caught.
    ''' </summary>
    Private Function GetAjaxTimeRatesAndClassification(ByVal context As HttpContext, ByVal pProjectID As String, ByVal pEmployeeID As String, ByVal pActivityID As String, ByRef pBillRate As Double, ByRef pCostRate As Double, ByRef pClassification As String, ByRef pBillable As Integer, ByRef pTax1 As Double, ByRef pTax2 As Double, ByRef pTax3 As Double) As Boolean
        Dim l_sSQL As String = ""
        Dim l_RsRateTable As OleDbDataReader = Nothing
        Dim l_OleDbCommand As OleDbCommand
        Dim l_GeneralAllowZeroRates As String
        ' The Try covers every query and conversion here and in GetRatesFromEmpActivity.
        Try
            Dim lo_FSID As Object
            'the last row in output will have the highest pri

            'first get the fs id
            l_sSQL = " SELECT Project.FSID FROM Project INNER JOIN FeeSchedule "
            ' The join keeps the FSID only when the schedule is not marked InActive and belongs to
            ' this project; doubling single quotes keeps the project ID inside its SQL literal.
            l_sSQL = l_sSQL & " ON (Project.FSID = FeeSchedule.FSID and FeeSchedule.status <> 'InActive' "
            l_sSQL = l_sSQL & " AND Project.ProjectID='" & Replace(pProjectID, "'", "''") & "') "
            l_OleDbCommand = Nothing
            ' A project with no active schedule yields an empty or Nothing result; both compare
            ' equal to "" in the test below, so the fee-schedule step is skipped.
            lo_FSID = gf_ExecuteQueryScalar(l_sSQL, context.Session("cnGlobal"))
            'the last match will have the highest priority
            'the only required value from query is BillRate rest all can be empty
            If lo_FSID <> "" Then
                ' Each row joins a fee-schedule detail with its activity-group and employee-group
                ' members, so a detail can match the activity directly or through its group, and
                ' the employee likewise.
                l_sSQL = " SELECT fsd.FSID, fsd.ActivityID, fsd.FSBillRate , fsd.FSCostRate, fsd.FSOTMulti, "
                l_sSQL = l_sSQL & "fsd.EmployeeID, fsd.FSDirectMulti, fsd.EGID, fsd.AGID, fsd.FSBRMarkup, fsd.FSMinHours, fsd.FSMemo,fsd.Classification,"
                l_sSQL = l_sSQL & "ActivityGroupDetail.ActivityID , EmployeeGroupDetail.EmployeeID, "
                l_sSQL = l_sSQL & "Employee.EmpBillRate, Employee.EmpCostRate*Employee.OverheadFactor AS EmpCostRate,  "
                l_sSQL = l_sSQL & "Employee.EmpOTBillRate, Employee_1.EmpBillRate, Employee_1.EmpOTCostRate*Employee_1.OverheadFactor AS EmpOTCostRate "
                l_sSQL = l_sSQL & " FROM Employee RIGHT JOIN (((FeeScheduleDetail AS fsd LEFT JOIN ActivityGroupDetail "
                l_sSQL = l_sSQL & "ON fsd.AGID = ActivityGroupDetail.AGID) LEFT JOIN EmployeeGroupDetail ON "
                l_sSQL = l_sSQL & "fsd.EGID = EmployeeGroupDetail.EGID) LEFT JOIN Employee AS Employee_1 ON "
                l_sSQL = l_sSQL & "fsd.EmployeeID = Employee_1.EmployeeID) ON "
                l_sSQL = l_sSQL & "Employee.EmployeeID = EmployeeGroupDetail.EmployeeID "
                ' Activity and employee IDs are trimmed and quote-doubled, so surrounding spaces
                ' in the request do not prevent a match here; the later Activity and Employee
                ' lookups use the untrimmed IDs.
                l_sSQL = l_sSQL & " WHERE ((FSID = '" & lo_FSID.ToString & "') "
                l_sSQL = l_sSQL & " AND ((fsd.ActivityID = '" & Replace(Trim(pActivityID), "'", "''") & "' OR "
                l_sSQL = l_sSQL & "ActivityGroupDetail.ActivityID = '" & Replace(Trim(pActivityID), "'", "''") & "') AND "
                l_sSQL = l_sSQL & "(fsd.EmployeeID = '" & Replace(Trim(pEmployeeID), "'", "''") & "' OR "
                l_sSQL = l_sSQL & "EmployeeGroupDetail.EmployeeID = '" & Replace(Trim(pEmployeeID), "'", "''") & "'))) ORDER BY PriorityNumber ASC;"
                'End get match for Bill rate,costrate,Overtime
                l_OleDbCommand = New OleDbCommand(l_sSQL, context.Session("cnGlobal"))
                ' CommandBehavior.CloseConnection ties the shared Session connection to this
                ' reader: closing the reader also closes cnGlobal.
                l_RsRateTable = l_OleDbCommand.ExecuteReader(CommandBehavior.CloseConnection)
                ' The zero-rate setting is read once, before any row, and compared as text with
                ' "0" and "-1" below.
                l_GeneralAllowZeroRates = gf_GetSettings(CType(context.Session("cnGlobal"), OleDbConnection), "GENERAL_ALLOW_ZERO_RATES_IN_SFS", "0", False, "")
                ' The loop body ends in Return True, so only the first row read is used: the one
                ' with the lowest PriorityNumber. With no rows, the method falls through to the
                ' rate-switch path.
                While l_RsRateTable.Read()
                    ' Bill rate: a NULL fee-schedule rate, or a zero rate while the setting is
                    ' "0", falls back to GetRatesFromEmpActivity; any other zero, and every
                    ' non-zero rate, is taken as is. For example, FSBillRate 0 with the setting
                    ' "0" gives the activity or employee rate, with "-1" it gives 0, and
                    ' FSBillRate 85 gives 85 either way.
                    If IsDBNull(l_RsRateTable("FSBillRate")) Then
                        GetRatesFromEmpActivity(context, pProjectID, pEmployeeID, pActivityID, pBillRate, True, pBillable, pTax1, pTax2, pTax3)
                    ElseIf l_RsRateTable("FSBillRate") = 0 And l_GeneralAllowZeroRates = "0" Then 'No Rates enter in feeschedude for the activity
                        GetRatesFromEmpActivity(context, pProjectID, pEmployeeID, pActivityID, pBillRate, True, pBillable, pTax1, pTax2, pTax3)
                    ElseIf l_RsRateTable("FSBillRate") = 0 And l_GeneralAllowZeroRates = "-1" Then
                        pBillRate = l_RsRateTable("FSBillRate")
                    Else
                        pBillRate = l_RsRateTable("FSBillRate")
                    End If

                    ' The cost rate follows the same rules, with False telling the helper to
                    ' return a cost rather than a bill rate.
                    If IsDBNull(l_RsRateTable("FSCostRate")) Then
                        GetRatesFromEmpActivity(context, pProjectID, pEmployeeID, pActivityID, pCostRate, False, pBillable, pTax1, pTax2, pTax3)
                    ElseIf l_RsRateTable("FSCostRate") = 0 And l_GeneralAllowZeroRates = "0" Then 'No Rates enter in feeschedude for the activity
                        GetRatesFromEmpActivity(context, pProjectID, pEmployeeID, pActivityID, pCostRate, False, pBillable, pTax1, pTax2, pTax3)
                    ElseIf l_RsRateTable("FSCostRate") = 0 And l_GeneralAllowZeroRates = "-1" Then
                        pCostRate = l_RsRateTable("FSCostRate")
                    Else
                        pCostRate = l_RsRateTable("FSCostRate")
                    End If

                    ' Only a non-null classification replaces the value passed in, which the
                    ' callers set from gf_GetClassification.
                    If Not IsDBNull(l_RsRateTable("Classification")) Then
                        pClassification = l_RsRateTable("Classification") & ""
                    End If

                    ' Billable and taxes are read after the rates, so they overwrite any values
                    ' GetRatesFromEmpActivity set. A NULL becomes 0, and a missing Activity row
                    ' leaves them unchanged.
                    l_sSQL = "SELECT ActivityBillable, Tax1_Rate, Tax2_Rate, Tax3_Rate, AC_Memo FROM Activity WHERE ActivityID='" & Replace(pActivityID, "'", "''") & "'"
                    l_OleDbCommand = New OleDbCommand(l_sSQL, context.Session("cnGlobal"))
                    l_RsRateTable = l_OleDbCommand.ExecuteReader(CommandBehavior.CloseConnection)
                    While l_RsRateTable.Read()
                        ' IIf evaluates both branches; that is fine here, since reading a NULL
                        ' column returns DBNull rather than failing. The Object result is then
                        ' converted to the output's type.
                        pBillable = IIf(IsDBNull(l_RsRateTable("ActivityBillable")), 0, l_RsRateTable("ActivityBillable"))
                        pTax1 = IIf(IsDBNull(l_RsRateTable("Tax1_Rate")), 0, l_RsRateTable("Tax1_Rate"))
                        pTax2 = IIf(IsDBNull(l_RsRateTable("Tax2_Rate")), 0, l_RsRateTable("Tax2_Rate"))
                        pTax3 = IIf(IsDBNull(l_RsRateTable("Tax3_Rate")), 0, l_RsRateTable("Tax3_Rate"))
                    End While
                    Return True
                End While
            End If
            ' Fallback when there is no active schedule or no matching detail row. The scalar
            ' variable is reused for the project's ACRateSwitch: empty becomes "0", and any other
            ' value turns the activity-rate path on.
            l_sSQL = "SELECT ACRateSwitch FROM Project WHERE ProjectID='" & Replace(pProjectID, "'", "''") & "'"
            lo_FSID = gf_ExecuteQueryScalar(l_sSQL, context.Session("cnGlobal"))
            If lo_FSID = "" Then
                lo_FSID = "0"
            End If
            If lo_FSID <> "0" Then
                ' With the switch on but no activity ID, the employee's rates are used, just as
                ' when the switch is off.
                If pActivityID <> "" Then
                    ' Activity-rate path: AC_BillRate and AC_CostRate; an unknown activity leaves
                    ' both unchanged.
                    l_sSQL = "SELECT AC_CostRate, AC_BillRate FROM Activity WHERE ActivityID='" & Replace(pActivityID, "'", "''") & "'"
                    l_OleDbCommand = New OleDbCommand(l_sSQL, context.Session("cnGlobal"))
                    l_RsRateTable = l_OleDbCommand.ExecuteReader(CommandBehavior.CloseConnection)
                    While l_RsRateTable.Read()
                        ' Rates are assigned straight from the row, so a NULL here fails the
                        ' conversion to Double and the Catch below turns that into a False result.
                        pBillRate = l_RsRateTable("AC_BillRate")
                        pCostRate = l_RsRateTable("AC_CostRate")
                    End While
                Else
                    l_sSQL = "SELECT EmpCostRate, EmpBillRate FROM Employee WHERE  EmployeeID='" & Replace(pEmployeeID, "'", "''") & "';"
                    l_OleDbCommand = New OleDbCommand(l_sSQL, context.Session("cnGlobal"))
                    l_RsRateTable = l_OleDbCommand.ExecuteReader(CommandBehavior.CloseConnection)
                    While l_RsRateTable.Read()
                        pBillRate = l_RsRateTable("EmpBillRate")
                        pCostRate = l_RsRateTable("EmpCostRate")
                    End While
                End If
            Else
                ' Switch off: the employee's bill and cost rates; an unknown employee leaves both
                ' unchanged.
                l_sSQL = "SELECT EmpCostRate, EmpBillRate FROM Employee WHERE  EmployeeID='" & Replace(pEmployeeID, "'", "''") & "';"
                l_OleDbCommand = New OleDbCommand(l_sSQL, context.Session("cnGlobal"))
                l_RsRateTable = l_OleDbCommand.ExecuteReader(CommandBehavior.CloseConnection)
                While l_RsRateTable.Read()
                    pBillRate = l_RsRateTable("EmpBillRate")
                    pCostRate = l_RsRateTable("EmpCostRate")
                End While
            End If

            ' Same Activity lookup as in the fee-schedule branch: the billable flag and three
            ' taxes, with NULL read as 0.
            l_sSQL = "SELECT ActivityBillable, Tax1_Rate, Tax2_Rate, Tax3_Rate, AC_Memo FROM Activity WHERE ActivityID='" & Replace(pActivityID, "'", "''") & "'"
            l_OleDbCommand = New OleDbCommand(l_sSQL, context.Session("cnGlobal"))
            l_RsRateTable = l_OleDbCommand.ExecuteReader(CommandBehavior.CloseConnection)
            While l_RsRateTable.Read()
                pBillable = IIf(IsDBNull(l_RsRateTable("ActivityBillable")), 0, l_RsRateTable("ActivityBillable"))
                pTax1 = IIf(IsDBNull(l_RsRateTable("Tax1_Rate")), 0, l_RsRateTable("Tax1_Rate"))
                pTax2 = IIf(IsDBNull(l_RsRateTable("Tax2_Rate")), 0, l_RsRateTable("Tax2_Rate"))
                pTax3 = IIf(IsDBNull(l_RsRateTable("Tax3_Rate")), 0, l_RsRateTable("Tax3_Rate"))
            End While
            Return True

        Catch ex As Exception
            ' Any exception, whether from SQL, a conversion or the fallback helper, lands here;
            ' ByRef values set before it are kept by the caller.
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Fills one rate, bill or cost as chosen by pIsBillRate, when the fee schedule gives none.
    ''' With the project's ACRateSwitch set, the rate comes from the activity's AC_BillRate or
    ''' AC_CostRate and the billable flag and taxes are left alone. Otherwise it comes from the
    ''' employee's EmpBillRate or EmpCostRate, and the activity's billable flag and three tax rates
    ''' are also read. It has no Try, so errors surface in the calling function's Catch.
    ''' </summary>
    Private Sub GetRatesFromEmpActivity(ByVal context As HttpContext, ByVal pProjectID As String, ByVal pEmployeeID As String, ByVal pActivityID As String, ByRef pRate As Double, ByVal pIsBillRate As Boolean, ByRef pACBillable As Integer, ByRef pTax1 As Double, ByRef pTax2 As Double, ByRef pTax3 As Double)
        Dim l_sSQL As String = ""
        Dim l_RsRateTable As OleDbDataReader = Nothing
        Dim l_OleDbCommand As OleDbCommand = Nothing
        Dim lo_FSID As Object

        ' Reads the same ACRateSwitch as the main function's fallback: empty is treated as "0",
        ' and anything else selects the activity rates.
        l_sSQL = "SELECT ACRateSwitch FROM Project WHERE ProjectID='" & Replace(pProjectID, "'", "''") & "'"
        lo_FSID = gf_ExecuteQueryScalar(l_sSQL, context.Session("cnGlobal"))
        If lo_FSID = "" Then
            lo_FSID = "0"
        End If
        If lo_FSID <> "0" Then
            l_sSQL = "SELECT AC_CostRate, AC_BillRate FROM Activity WHERE ActivityID='" & Replace(pActivityID, "'", "''") & "'"
            l_OleDbCommand = New OleDbCommand(l_sSQL, context.Session("cnGlobal"))
            l_RsRateTable = l_OleDbCommand.ExecuteReader(CommandBehavior.CloseConnection)
            ' Only one of the two rates is written, so a bill-rate fallback never changes the cost
            ' rate, and vice versa.
            While l_RsRateTable.Read()
                If pIsBillRate Then
                    pRate = l_RsRateTable("AC_BillRate")
                Else
                    pRate = l_RsRateTable("AC_CostRate")
                End If
            End While
        Else
            l_sSQL = "SELECT EmpCostRate, EmpBillRate FROM Employee WHERE EmployeeID='" & Replace(pEmployeeID, "'", "''") & "';"
            l_OleDbCommand = New OleDbCommand(l_sSQL, context.Session("cnGlobal"))
            l_RsRateTable = l_OleDbCommand.ExecuteReader(CommandBehavior.CloseConnection)
            While l_RsRateTable.Read()
                If pIsBillRate Then
                    pRate = l_RsRateTable("EmpBillRate")
                Else
                    pRate = l_RsRateTable("EmpCostRate")
                End If
            End While
            ' Only this employee branch refreshes the billable flag and taxes; the calling
            ' function reads them again from Activity afterwards in any case.
            l_sSQL = "SELECT ActivityBillable, Tax1_Rate, Tax2_Rate, Tax3_Rate, AC_Memo FROM Activity WHERE ActivityID='" & Replace(pActivityID, "'", "''") & "'"
            l_OleDbCommand = New OleDbCommand(l_sSQL, context.Session("cnGlobal"))
            l_RsRateTable = l_OleDbCommand.ExecuteReader(CommandBehavior.CloseConnection)
            While l_RsRateTable.Read()
                pACBillable = IIf(IsDBNull(l_RsRateTable("ActivityBillable")), 0, l_RsRateTable("ActivityBillable"))
                pTax1 = IIf(IsDBNull(l_RsRateTable("Tax1_Rate")), 0, l_RsRateTable("Tax1_Rate"))
                pTax2 = IIf(IsDBNull(l_RsRateTable("Tax2_Rate")), 0, l_RsRateTable("Tax2_Rate"))
                pTax3 = IIf(IsDBNull(l_RsRateTable("Tax3_Rate")), 0, l_RsRateTable("Tax3_Rate"))
            End While
        End If
    End Sub

    ''' <summary>
    ''' Computes expense rates for one employee, project and expense. A matching row in the
    ''' project's active expense fee schedule supplies amount, cost, markup, taxes, reimbursable
    ''' flag and classification, with the purchase tax rate taken from the Expense row. Without a
    ''' match, everything but amount and classification comes from the Expense row. Outputs are
    ''' ByRef and keep their incoming values when nothing matches; False means an exception was
    ''' caught.
    ''' </summary>
    Private Function GetAjaxExpenseRatesAndClassification(ByVal context As HttpContext, ByVal pProjectID As String, ByVal pEmployeeID As String, ByVal pExpenseID As String, ByRef pEFSAmount As Double, ByRef pCostRate As Double, ByRef pMarkUp As Double, ByRef pTax1 As Double, ByRef pTax2 As Double, ByRef pTax3 As Double, ByRef pReimbursable As Integer, ByRef pClassification As String, ByRef pPurchaseTaxRate As Double) As Boolean
        Try
            Dim l_sSQL As String = ""
            Dim l_RsRateTable As OleDbDataReader = Nothing
            Dim l_OleDbCommand As OleDbCommand

            Dim lo_FSExpID As Object

            'first get the fs id
            'the last row in output will have the highest pri
            l_sSQL = " SELECT Project.FSExpID FROM Project INNER JOIN FeeScheduleExp "
            ' Joins Project to its expense fee schedule, keeping it only when it is not InActive;
            ' no row means the fee-schedule step is skipped.
            l_sSQL = l_sSQL & " ON (Project.FSExpID = FeeScheduleExp.FSExpID and FeeScheduleExp.Status <> 'InActive' "
            l_sSQL = l_sSQL & " AND Project.ProjectID='" & Replace(pProjectID, "'", "''") & "') "
            l_OleDbCommand = Nothing
            lo_FSExpID = gf_ExecuteQueryScalar(l_sSQL, context.Session("cnGlobal"))
            'the last match will have the highest priority
            'the only required value from query is BillRate rest all can be empty
            If lo_FSExpID <> "" Then
                ' Matches the expense directly or through its expense group, and the employee
                ' directly or through an employee group, in ascending PriorityNumber order.
                l_sSQL = "SELECT fsd.FSExpID, fsd.ExpID, fsd.ExpCost, fsd.Amount, fsd.FSExpMarkup, fsd.Reimbursable, "
                l_sSQL = l_sSQL & "fsd.EmployeeID, fsd.Tax1_Rate, fsd.Tax2_Rate, fsd.Tax3_Rate, fsd.EGID, fsd.XGID,fsd.Classification, "
                l_sSQL = l_sSQL & "ExpenseGroupDetail.ExpID , EmployeeGroupDetail.EmployeeID "
                l_sSQL = l_sSQL & " FROM Employee RIGHT JOIN (((FeeScheduleDetailExp AS fsd LEFT JOIN ExpenseGroupDetail "
                l_sSQL = l_sSQL & "ON fsd.XGID = ExpenseGroupDetail.XGID) LEFT JOIN EmployeeGroupDetail ON "
                l_sSQL = l_sSQL & "fsd.EGID = EmployeeGroupDetail.EGID) LEFT JOIN Employee AS Employee_1 ON "
                l_sSQL = l_sSQL & "fsd.EmployeeID = Employee_1.EmployeeID) ON "
                l_sSQL = l_sSQL & "Employee.EmployeeID = EmployeeGroupDetail.EmployeeID "
                ' FSExpID is matched with the value from the scalar. Expense and employee IDs are
                ' trimmed and quote-doubled, while the later Expense lookups use the untrimmed
                ' expense ID.
                l_sSQL = l_sSQL & " WHERE ((FSExpID = '" & lo_FSExpID.ToString & "') "
                l_sSQL = l_sSQL & " AND ((fsd.ExpID = '" & Replace(Trim(pExpenseID), "'", "''") & "' OR "
                l_sSQL = l_sSQL & "ExpenseGroupDetail.ExpID = '" & Replace(Trim(pExpenseID), "'", "''") & "') AND "
                l_sSQL = l_sSQL & "(fsd.EmployeeID = '" & Replace(Trim(pEmployeeID), "'", "''") & "' OR "
                l_sSQL = l_sSQL & "EmployeeGroupDetail.EmployeeID = '" & Replace(Trim(pEmployeeID), "'", "''") & "'))) ORDER BY PriorityNumber ASC;"
                'End get match for Bill rate,costrate,Overtime
                l_OleDbCommand = New OleDbCommand(l_sSQL, context.Session("cnGlobal"))
                l_RsRateTable = l_OleDbCommand.ExecuteReader(CommandBehavior.CloseConnection)
                ' As on the time side, Return True inside the loop means only the first row, the
                ' one with the lowest PriorityNumber, is used.
                While l_RsRateTable.Read()
                    ' Every numeric field reads NULL as 0, so a matched row with blank columns
                    ' zeroes those outputs rather than leaving the incoming values.
                    pEFSAmount = IIf(IsDBNull(l_RsRateTable("Amount")), 0, l_RsRateTable("Amount"))
                    pCostRate = IIf(IsDBNull(l_RsRateTable("ExpCost")), 0, l_RsRateTable("ExpCost"))
                    pMarkUp = IIf(IsDBNull(l_RsRateTable("FSExpMarkup")), 0, l_RsRateTable("FSExpMarkup"))
                    pTax1 = IIf(IsDBNull(l_RsRateTable("Tax1_Rate")), 0, l_RsRateTable("Tax1_Rate"))
                    pTax2 = IIf(IsDBNull(l_RsRateTable("Tax2_Rate")), 0, l_RsRateTable("Tax2_Rate"))
                    pTax3 = IIf(IsDBNull(l_RsRateTable("Tax3_Rate")), 0, l_RsRateTable("Tax3_Rate"))
                    pReimbursable = IIf(IsDBNull(l_RsRateTable("Reimbursable")), 0, l_RsRateTable("Reimbursable"))
                    ' Concatenating with "" turns a NULL classification into empty text, so a
                    ' matched row always replaces the incoming classification.
                    pClassification = l_RsRateTable("Classification") & ""
                    ' The purchase tax rate comes from the Expense row even when the fee schedule
                    ' matched. An empty result leaves pPurchaseTaxRate unchanged; other text is
                    ' converted to Double.
                    l_sSQL = "SELECT PurchaseTaxRate FROM Expense WHERE ExpID='" & Replace(pExpenseID, "'", "''") & "'"
                    Dim ls_PurchaseTaxRate As String = gf_ExecuteQueryScalar(l_sSQL, context.Session("cnGlobal"))
                    If ls_PurchaseTaxRate <> "" Then
                        pPurchaseTaxRate = ls_PurchaseTaxRate
                    End If
                    Return True
                End While
            End If
            'End Fee sched check
            l_sSQL = "SELECT ExpCost, ExpMarkup,Reimbursable, Tax1_Rate, Tax2_Rate, Tax3_Rate,PurchaseTaxRate FROM Expense WHERE ExpID='" & Replace(pExpenseID, "'", "''") & "'"
            ' Fallback with no schedule or no matching row: cost, markup, taxes, purchase tax and
            ' reimbursable come from the Expense row, with NULL read as 0; pEFSAmount and
            ' pClassification are not touched.
            l_OleDbCommand = New OleDbCommand(l_sSQL, context.Session("cnGlobal"))
            l_RsRateTable = l_OleDbCommand.ExecuteReader(CommandBehavior.CloseConnection)
            While l_RsRateTable.Read()
                pCostRate = IIf(IsDBNull(l_RsRateTable("ExpCost")), 0, l_RsRateTable("ExpCost"))
                pMarkUp = IIf(IsDBNull(l_RsRateTable("ExpMarkup")), 0, l_RsRateTable("ExpMarkup"))
                pTax1 = IIf(IsDBNull(l_RsRateTable("Tax1_Rate")), 0, l_RsRateTable("Tax1_Rate"))
                pTax2 = IIf(IsDBNull(l_RsRateTable("Tax2_Rate")), 0, l_RsRateTable("Tax2_Rate"))
                pTax3 = IIf(IsDBNull(l_RsRateTable("Tax3_Rate")), 0, l_RsRateTable("Tax3_Rate"))
                ' Unlike the fee-schedule path, the purchase tax rate here is read with the other
                ' columns, and a NULL gives 0.
                pPurchaseTaxRate = IIf(IsDBNull(l_RsRateTable("PurchaseTaxRate")), 0, l_RsRateTable("PurchaseTaxRate"))
                pReimbursable = IIf(IsDBNull(l_RsRateTable("Reimbursable")), 0, l_RsRateTable("Reimbursable"))
            End While
            ' True even when the Expense row was not found, in which case every output keeps its
            ' incoming value.
            Return True

        Catch ex As Exception
            ' An exception returns False, with whatever outputs were already set.
            Return False
        End Try

    End Function

#End Region

#Region "GetIncomeAndExpenseAccountID"

    ''' <summary>
    ''' Fills the two account display texts for an activity (pIsActivity "-1") or an expense (any
    ''' other value). The raw account IDs come from the item's row. Each is then looked up by
    ''' AccountID in the IncomeExpenseAccount DataTable cached in Session and replaced by that row's
    ''' ID column. When the cached table is empty or missing, both outputs keep their incoming
    ''' values.
    ''' </summary>
    Private Sub GetIncomeAndExpenseAccountIDs(ByVal context As HttpContext, ByVal pIsActivity As String, ByVal pItemID As String, ByRef pIncomeAccountDisplayText As String, ByRef pExpenseAccountDisplayText As String)
        Dim l_sSQL As String = ""
        Dim l_RsRateTable As OleDbDataReader = Nothing
        Dim l_OleDbCommand As OleDbCommand = Nothing

        Dim ls_IncomeAccountID As String = ""
        Dim ls_ExpenseAccountID As String = ""

        If pIsActivity = "-1" Then
            l_sSQL = "SELECT IncomeAccountID, ExpenseAccountID FROM Activity WHERE ActivityID='" & Replace(pItemID, "'", "''") & "'"
            l_OleDbCommand = New OleDbCommand(l_sSQL, context.Session("cnGlobal"))
            l_RsRateTable = l_OleDbCommand.ExecuteReader(CommandBehavior.CloseConnection)
            While l_RsRateTable.Read()
                ' NULL account columns become empty text; when no item row matches, both IDs stay
                ' empty.
                ls_IncomeAccountID = IIf(IsDBNull(l_RsRateTable("IncomeAccountID")), "", l_RsRateTable("IncomeAccountID"))
                ls_ExpenseAccountID = IIf(IsDBNull(l_RsRateTable("ExpenseAccountID")), "", l_RsRateTable("ExpenseAccountID"))
            End While
        Else
            l_sSQL = "SELECT IncomeAccountID, ExpenseAccountID FROM Expense WHERE ExpID ='" & Replace(pItemID, "'", "''") & "'"
            l_OleDbCommand = New OleDbCommand(l_sSQL, context.Session("cnGlobal"))
            l_RsRateTable = l_OleDbCommand.ExecuteReader(CommandBehavior.CloseConnection)
            While l_RsRateTable.Read()
                ls_IncomeAccountID = IIf(IsDBNull(l_RsRateTable("IncomeAccountID")), "", l_RsRateTable("IncomeAccountID"))
                ls_ExpenseAccountID = IIf(IsDBNull(l_RsRateTable("ExpenseAccountID")), "", l_RsRateTable("ExpenseAccountID"))
            End While
        End If

        ' Builds and caches the account table only when the Session key holds nothing. The callers
        ' in this class store it just before calling, so this runs only when that stored value was
        ' Nothing. This reader gets no MaximumRecords, filters or project settings.
        If context.Session("TcSVIncomeExpenseAccountTableAJAX") Is Nothing Then
            Dim mo_GetDataTable As WebSuite.AJAXEngine.GetDataTables
            If context.Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                mo_GetDataTable = New WebSuite.AJAXEngine.GetDataTables(context.Session("cnGlobal"), BQENUMS.BQWS_DataBaseType.MSAccess)
            Else
                mo_GetDataTable = New WebSuite.AJAXEngine.GetDataTables(context.Session("cnGlobal"), BQENUMS.BQWS_DataBaseType.SQL)
            End If
            context.Session("TcSVIncomeExpenseAccountTableAJAX") = mo_GetDataTable.GetDataTable(WebSuite.BQENUMS.BQWS_TableName.IncomeExpenseAccount, WebSuite.BQENUMS.BQWS_Status.Active, WebSuite.BQENUMS.BQWS_CallingPage.TimeCardPage, "")
        End If
        ' The cached value is cast to DataTable; a Nothing cache leaves both outputs untouched.
        Dim l_IncomesExpensesTable As DataTable = CType(context.Session("TcSVIncomeExpenseAccountTableAJAX"), DataTable)
        If (Not l_IncomesExpensesTable Is Nothing) Then
            If l_IncomesExpensesTable.Rows.Count > 0 Then
                ' Both outputs are reset here, so an ID that is empty or equal to "12000" yields
                ' empty text rather than the caller's earlier value.
                pIncomeAccountDisplayText = ""
                pExpenseAccountDisplayText = ""
                Dim rows() As DataRow
                Dim filterstring As String = ""

                If ls_IncomeAccountID <> "" AndAlso ls_IncomeAccountID <> "12000" Then
                    Try
                        filterstring = "AccountID='" & ls_IncomeAccountID & "'"
                        rows = l_IncomesExpensesTable.Select(filterstring)
                        ' rows(0) throws when the filter matches nothing, and the Catch falls back
                        ' to the raw ID; an ID containing a single quote makes the filter
                        ' expression invalid and takes the same path. For example, account 4000
                        ' with a matching row gives that row's ID; without one it gives "4000".
                        pIncomeAccountDisplayText = CStr(rows(0).Item("ID"))
                    Catch ex As Exception
                        pIncomeAccountDisplayText = ls_IncomeAccountID
                    End Try
                End If

                ' Same lookup for the expense account, with the same fallbacks.
                If ls_ExpenseAccountID <> "" AndAlso ls_ExpenseAccountID <> "12000" Then
                    Try
                        filterstring = "AccountID='" & ls_ExpenseAccountID & "'"
                        rows = l_IncomesExpensesTable.Select(filterstring)
                        pExpenseAccountDisplayText = CStr(rows(0).Item("ID"))
                    Catch ex As Exception
                        pExpenseAccountDisplayText = ls_ExpenseAccountID
                    End Try
                End If
                rows = Nothing
            End If
        End If
        l_IncomesExpensesTable = Nothing
    End Sub

#End Region

#Region "Currency"

    ''' <summary>
    ''' Looks up the employee's currency and returns its ID, multiplier and symbol as text. The ID
    ''' is matched against the Employee table only, so an ID with no Employee row gets no currency.
    ''' The multiplier becomes "1" when no currency is found, the lookup fails or the stored
    ''' multiplier is empty. When no currency is found or the lookup fails, the ID and symbol keep
    ''' their incoming values.
    ''' </summary>
    Private Sub GetEmployeeVendorCurrency(ByVal context As HttpContext, ByVal pEmpVenID As String, ByRef pCurrencyID As String, ByRef pCurrencyMultiplier As String, ByRef pCurrencySymbol As String)
        Dim l_sSQL As String = ""

        Dim ldt_DataRowCollection As DataRowCollection = Nothing

        Dim strCurrencyID As String
        l_sSQL = "SELECT CurrencyID FROM Employee WHERE EmployeeID='" & Replace(pEmpVenID, "'", "''") & "';"
        ' A Nothing result compares equal to "" in Visual Basic string comparison, so a missing
        ' result takes the else branch.
        strCurrencyID = gf_ExecuteQueryScalar(l_sSQL, context.Session("cnGlobal"))

        If strCurrencyID <> "" Then
            l_sSQL = "SELECT CurrencyID,CurrentMultiplier,CurrencySymbol FROM CurrencyMultiplier WHERE "
            ' Only a provider named SQL, in any case, gets the quoted '{...}' text form; every
            ' other provider, JET included, gets Jet's {guid {...}} literal. The other methods
            ' test for JET instead, so a third provider name counts as SQL there but as Jet here.
            If context.Session("gs_DataProvider").ToString.ToUpper = "SQL" Then
                l_sSQL = l_sSQL & " CurrencyID = '{" & strCurrencyID & "}';"
            Else
                l_sSQL = l_sSQL & " CurrencyID = {guid {" & strCurrencyID & "}};"
            End If
            Try
                ' gf_GetDataRows receives only the SQL text; an empty result makes the index on
                ' row 0 throw, which is handled below.
                ldt_DataRowCollection = gf_GetDataRows(l_sSQL)
                ' CurrencyID is taken from the CurrencyMultiplier row, so its text form is
                ' whatever the provider returns for that column.
                pCurrencyID = ldt_DataRowCollection(0)("CurrencyID").ToString
                pCurrencyMultiplier = ldt_DataRowCollection(0)("CurrentMultiplier") & ""
                ' An empty or NULL multiplier becomes "1", since concatenating with "" turns NULL
                ' into empty text.
                If pCurrencyMultiplier = "" Then pCurrencyMultiplier = "1"
                pCurrencySymbol = ldt_DataRowCollection(0)("CurrencySymbol") & ""

                ldt_DataRowCollection = Nothing
            Catch ex As Exception
                ' Any failure sets the multiplier to 1, which the String parameter holds as "1".
                pCurrencyMultiplier = 1
            End Try
        Else
            ' No currency on the employee: the multiplier is "1", and the ID and symbol are left
            ' unchanged.
            pCurrencyMultiplier = 1
        End If
    End Sub

#End Region

End Class
