' Shared page helpers for report printing, billing resets, workflow deletion and assorted lookups,
' all working through HttpContext.Current.Session for the connection (cnGlobal), the data provider
' and per-user values. gp_HandlePrintDialogue runs a two-step print flow on a report ListBox: the
' first postback only reveals the list, and a later one takes the chosen report, checks that its
' path stays under Session("ReportsPath"), runs gp_PrintReportNET and opens the viewer window.
' Session("gs_DataProvider") picks between Jet-style SQL (IIF, {guid {...}}, #...# dates) and the
' "SQL" provider's style (CASE, quoted braced GUIDs, quoted dates). Queries run through
' gf_ExecuteQuery and gf_ExecuteQueryScalar from the query helpers of this module.
Imports Microsoft.VisualBasic
Imports System
Imports System.IO
Imports System.Data
Imports System.Data.OleDb
Imports System.Web
Imports System.Web.Mail
Imports System.Web.UI
Imports System.Web.UI.Page
Imports System.Web.UI.WebControls
Imports System.DateTime
Imports CrystalDecisions.Web
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared

Imports Jayrock.Json

Partial Public Module mdlGProc

    '*****************************************
    '************************************************************

    Public Sub gp_InitializeSettingsFilePath()
        Dim ls_Site_Settings_Path As String
        ' MapPath of the application root gives the site's physical folder, so the settings file
        ' is looked up in its Setting subfolder; WriteToEventLogFile later reads this path back
        ' from Session("gs_SettingPath").
        ls_Site_Settings_Path = HttpContext.Current.Server.MapPath(HttpContext.Current.Request.ApplicationPath) & "\Setting\BQWEBIS2012.ini"
        HttpContext.Current.Session("gs_SettingPath") = ls_Site_Settings_Path
    End Sub

    ''' <summary>
    ''' The ListBox holds report file names plus a "Cancel" entry, and its visibility records which
    ''' step the dialogue is in. When it is hidden, the call only reveals it. When it is shown, the
    ''' call prints the picked report and hides it again. Each call also resets the selection to the
    ''' first item and rewires the client-side click handlers.
    ''' </summary>
    Public Sub gp_HandlePrintDialogue(ByVal pActualReportName As String, ByVal pls_SelFormula As String, ByVal plstReporttypes As ListBox, ByVal pPage As Page)
        Dim lsReportName As String = String.Empty
        Dim iAction As Short
        plstReporttypes.CssClass = "divWithAllBorder"
        iAction = 0
        Dim vaStringArray() As String = Nothing  '' Added On 300608 For Sending Two seperate Array
        Dim vaStringArray1() As String = Nothing  '' Added On 300608
        Dim strPageList As String = ""
        Dim strParameterVals As String = "{?PARAM"
        Dim sMsg As String = ""
        Try

            ' Choosing Cancel hides the list and returns early, so no report runs and the
            ' visibility toggle further down is skipped.
            If plstReporttypes.SelectedValue.Trim = "Cancel" Then
                plstReporttypes.Visible = False
                plstReporttypes.SelectedIndex = 0
                Return
            End If

            ' A double click posts back with this ListBox as the event target and the report name
            ' as the argument, so the posted argument takes precedence over SelectedValue.
            If (pPage.Request.Form("__EVENTTARGET").Equals(plstReporttypes.ID)) Then 'if the listbox triggered the postback
                lsReportName = pPage.Request.Form("__EVENTARGUMENT")
            End If

            ' On the call that reveals the list it is still hidden here, so nothing is printed;
            ' printing happens only on a postback that arrives while it is already showing.
            If plstReporttypes.Visible = True Then
                If lsReportName = "" Then
                    lsReportName = plstReporttypes.SelectedValue.Trim
                End If

                ' The selection formula is kept in the session as well as being passed to
                ' gp_PrintReportNET below.
                HttpContext.Current.Session("ls_SelFormula") = pls_SelFormula

                Dim ls_ReportDocuments As String
                Dim ls_ReportEXP As String
                Dim lsCrystalPrintFileName As String

                Try
                    ls_ReportDocuments = HttpContext.Current.Session("ReportsPath") & "\" & lsReportName
                    ' GetFullPath resolves any ".." in the report name. A name that lands outside
                    ' the reports folder leaves the inner Try with no print and no message, but
                    ' the list is still toggled shut below.
                    If Not lf_IsPathInsideFolder(HttpContext.Current.Session("ReportsPath") & "", ls_ReportDocuments) Then
                        Exit Try
                    End If
                    ls_ReportEXP = System.IO.Path.GetFileNameWithoutExtension(ls_ReportDocuments)
                    lsCrystalPrintFileName = ""
                    lsCrystalPrintFileName = ls_ReportEXP
                    ' These replacements turn the report's file name into a window name. For
                    ' example, "Invoice (Detail) - A&B.rpt" becomes "InvoiceDetailAB". Because
                    ' window.open reuses a window that has the same name, printing the same report
                    ' again refreshes its existing viewer window.
                    lsCrystalPrintFileName = Replace(lsCrystalPrintFileName, " ", "")
                    lsCrystalPrintFileName = Replace(lsCrystalPrintFileName, "(", "")
                    lsCrystalPrintFileName = Replace(lsCrystalPrintFileName, ")", "")
                    lsCrystalPrintFileName = Replace(lsCrystalPrintFileName, "-", "")
                    lsCrystalPrintFileName = Replace(lsCrystalPrintFileName, ",", "")
                    lsCrystalPrintFileName = Replace(lsCrystalPrintFileName, "-", "")
                    lsCrystalPrintFileName = Replace(lsCrystalPrintFileName, "&", "")
                    lsCrystalPrintFileName = Replace(lsCrystalPrintFileName, "+", "")
                    Dim strReportType As String = "PV"
                    Dim strTitle As String = ""
                    Dim blnSmartViewer As Boolean = True
                    Dim strPrinterName As String = ""
                    Dim blnLandscape As Boolean = False
                    Dim strReportFooter As String = ""
                    Dim blnSumarrize As Boolean = False
                    Dim blnDefault As Boolean = False
                    Dim strOutputFilePath As String = ""
                    Dim strReportParameters As String = ""
                    Dim strFromPage As String = ""
                    ' Most options are passed as neutral defaults, such as report type "PV", the
                    ' smart viewer on and portrait layout. Only the report path and the selection
                    ' formula come from the caller.
                    sMsg = gp_PrintReportNET(strReportType, ls_ReportDocuments, pls_SelFormula, iAction, vaStringArray, vaStringArray1, strTitle, blnSmartViewer, strPrinterName, blnLandscape, Nothing, strReportFooter, blnSumarrize, blnDefault, strOutputFilePath, Nothing, strReportParameters, strFromPage)
                    ' An empty result means success and opens the viewer. The text "False" is
                    ' dropped without a message, and any other text is shown to the user as an
                    ' alert.
                    If sMsg <> "" Then
                        If sMsg <> "False" Then
                            Alert.Show(sMsg, "alert")
                        End If
                    Else
                        ' The viewer page is opened as a fixed-size pop-up. The script is
                        ' registered under the key "MyWin", so a second registration in the same
                        ' response is ignored.
                        pPage.ClientScript.RegisterClientScriptBlock(GetType(mdlGProc), "MyWin", "<script language=Javascript> var RptWnd=window.open('../ReportCenter/Report_View.aspx','" & lsCrystalPrintFileName & "','status=0,top=20,left=70,toolbar=0,height=800,scrollbars=1,resizable=1, width=900');RptWnd.focus();</script>")
                    End If
                Catch ex As Exception
                    gp_ExceptionHandler(ex)
                Finally
                End Try
            End If

            ' This toggle is what moves the dialogue between its steps: a hidden list becomes
            ' visible, and a list that has just printed becomes hidden.
            plstReporttypes.Visible = Not (plstReporttypes.Visible)
            plstReporttypes.SelectedIndex = 0

            ' These handlers are rendered in the browser. Picking Cancel with a single click, or
            ' double-clicking any entry, posts back as the print button, and that postback brings
            ' the request back into this method.
            plstReporttypes.Attributes.Add("onClick", "if (document.getElementById('" & plstReporttypes.ID & "').value=='Cancel'){__doPostBack('cmdPrint','');}")
            plstReporttypes.Attributes.Add("ondblclick", "__doPostBack('cmdPrint','');")
        Catch ex As Exception
            ' Errors outside the printing block, for example in reading the posted form values,
            ' end up in this one generic alert.
            Alert.Show("Problem in printing report, please check your settings.", "alert")
        End Try

    End Sub

    ''' <summary>
    ''' A trailing separator is added to the base before comparing. Without it, a base of C:\R would
    ''' also accept C:\Reports\x.rpt. The comparison ignores case, in line with the way Windows
    ''' compares paths.
    ''' </summary>
    Private Function lf_IsPathInsideFolder(ByVal psBaseFolder As String, ByVal psPath As String) As Boolean
        Dim lsBase As String = System.IO.Path.GetFullPath(psBaseFolder & "\")
        Dim lsFull As String = System.IO.Path.GetFullPath(psPath)
        Return lsFull.StartsWith(lsBase, StringComparison.OrdinalIgnoreCase)
    End Function

    'Delete from WorkFlow table
    'For a work flow record to be deleted, the entire flow would need to be removed from WorkFlow table
    'psRecordID - is the LinkedRecordID

    Public Function gf_DeleteFromWorkFlow(ByVal psRecordID As String, Optional ByVal pbEntireFlow As Boolean = True, Optional ByVal lsCheckLatest As String = Nothing, Optional ByVal lsWorkFlowType As String = Nothing) As Integer
        ' With pbEntireFlow, every WorkFlow row linked to psRecordID is deleted. Otherwise
        ' psRecordID is matched against WorkFlowId, and only that one row is deleted. The result
        ' is gf_ExecuteQuery's row count, with -1 meaning failure. A -1 also comes back when the
        ' latest-record check below fails.
        Dim lsSQL As String = "DELETE FROM WorkFlow WHERE "
        If pbEntireFlow Then
            lsSQL = lsSQL & " LinkedRecordID = '" & Replace(psRecordID, "'", "''") & "'"
        Else
            'Check that the selected record is the latest in the work flow
            If lsCheckLatest <> "" Then
                'DFCWORD-5
                Dim lsCheckSQL As String = "SELECT Count(*) FROM Workflow " &
                " , (SELECT TOP 1 WorkFlowID as WFID FROM Workflow WHERE " &
                " LinkedRecordID = '" & Replace(lsCheckLatest, "'", "''") & "'" &
                " AND WorkFlowType = '" & Replace(lsWorkFlowType, "'", "''") & "'" &
                " ORDER BY LastUpdated DESC) WF " &
                "WHERE WorkFlowID = "
                ' On Jet, psRecordID has to parse as a GUID, because New Guid throws a
                ' FormatException on any other text and that exception reaches the caller.
                If UCase(HttpContext.Current.Session("gs_DataProvider")) = "JET" Then
                    lsCheckSQL = lsCheckSQL & " {guid {" & New Guid(psRecordID).ToString & "}}"
                Else
                    lsCheckSQL = lsCheckSQL & " '{" & Replace(psRecordID, "'", "''") & "}'"
                End If
                ' The derived table WF holds the newest WorkFlowID for the linked record and type,
                ' ordered by LastUpdated. The count is 1 only when psRecordID is that newest row.
                lsCheckSQL = lsCheckSQL & " AND WorkFlowID = WFID "

                lsCheckSQL = lsCheckSQL & ";"
                ' Only an exact "0" stops the delete. A failing check query makes
                ' gf_ExecuteQueryScalar return "", and in that case the delete goes ahead.
                If gf_ExecuteQueryScalar(lsCheckSQL, HttpContext.Current.Session("cnGlobal")) = "0" Then
                    Return -1
                End If
            End If

            If UCase(HttpContext.Current.Session("gs_DataProvider")) = "JET" Then
                lsSQL = lsSQL & " WorkFlowId = {guid {" & New Guid(psRecordID).ToString & "}}"
            Else
                lsSQL = lsSQL & " WorkFlowId = '{" & Replace(psRecordID, "'", "''") & "}'"
            End If
        End If
        lsSQL = lsSQL & ";"
        Return gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lsSQL)
    End Function

    Public Sub gp_ResetTEEL(Optional ByVal pResetAll As Boolean = False)
        ' This clears the bill-run link (BRID) on time entries and expense log rows. Status 'P' is
        ' kept, and every other status goes back to 'N'. pResetAll releases every linked row.
        ' Otherwise only rows tied to this session's bill run or manual invoice GUIDs are
        ' released. The row counts in lnRet are not used.
        Dim lsSQL As String = ""
        Dim lnRet As Integer

        'BQSupport 4581 Replacing Expense Entry with RE (new project)
        If pResetAll Then
            If UCase(HttpContext.Current.Session("gs_DataProvider")) = "SQL" Then
                ' The CASE here and the IIF in the other branch map statuses the same way. For
                ' example, 'P' stays 'P', while 'B', 'Y' or NULL all become 'N'.
                lsSQL = "UPDATE TimeEntry SET  TEBillStatus = CASE WHEN TEBillStatus='P' THEN 'P' ELSE 'N' END, BRID = NULL "
                lsSQL = lsSQL & "WHERE (BRID IS NOT NULL);"
                lnRet = gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lsSQL)

                lsSQL = "UPDATE ExpenseLog SET  ELBilled = CASE WHEN ELBilled='P' THEN 'P' ELSE 'N' END, BRID = NULL "
                lsSQL = lsSQL & "WHERE (BRID IS NOT NULL);"
                lnRet = gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lsSQL)
            Else
                lsSQL = "UPDATE TimeEntry SET TEBillStatus = IIF(TEBillStatus='P','P','N'), BRID = NULL "
                lsSQL = lsSQL & "WHERE (BRID IS NOT NULL);"
                lnRet = gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lsSQL)

                lsSQL = "UPDATE ExpenseLog SET ELBilled = IIF(ELBilled='P','P','N'), BRID = NULL "
                lsSQL = lsSQL & "WHERE (BRID IS NOT NULL);"
                lnRet = gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lsSQL)

            End If
        Else
            If UCase(HttpContext.Current.Session("gs_DataProvider")) = "SQL" Then
                lsSQL = "UPDATE TimeEntry SET  TEBillStatus = CASE WHEN TEBillStatus='P' THEN 'P' ELSE 'N' END, BRID = NULL "
                ' "(1=0)" seeds the condition so that each session GUID can be appended as "OR
                ' ...". With neither GUID in the session, the WHERE clause is false and no row
                ' changes. With only BR_SessionGUID set to G, it reads WHERE (((1=0) OR BRID =
                ' '{G}' )).
                lsSQL = lsSQL & "WHERE (((1=0) "
                If HttpContext.Current.Session("BR_SessionGUID") IsNot Nothing Then
                    lsSQL = lsSQL & " OR BRID = '{" & HttpContext.Current.Session("BR_SessionGUID").ToString & "}' "
                End If
                If HttpContext.Current.Session("ManInv_SessionGUID") IsNot Nothing Then
                    lsSQL = lsSQL & " OR BRID = '{" & HttpContext.Current.Session("ManInv_SessionGUID").ToString & "}' "
                End If
                lsSQL = lsSQL & "));"
            Else
                lsSQL = "UPDATE TimeEntry SET TEBillStatus = IIF(TEBillStatus='P','P','N'), BRID = NULL "
                lsSQL = lsSQL & "WHERE (((1=0) "

                If HttpContext.Current.Session("BR_SessionGUID") IsNot Nothing Then
                    lsSQL = lsSQL & " OR BRID = {guid {" & HttpContext.Current.Session("BR_SessionGUID").ToString & "}} "
                End If
                If HttpContext.Current.Session("ManInv_SessionGUID") IsNot Nothing Then
                    lsSQL = lsSQL & " OR BRID = {guid {" & HttpContext.Current.Session("ManInv_SessionGUID").ToString & "}} "
                End If
                lsSQL = lsSQL & "));"
            End If
            lnRet = gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lsSQL)

            If UCase(HttpContext.Current.Session("gs_DataProvider")) = "SQL" Then
                lsSQL = "UPDATE ExpenseLog SET  ELBilled = CASE WHEN ELBilled='P' THEN 'P' ELSE 'N' END, BRID = NULL "
                lsSQL = lsSQL & "WHERE (((1=0) "
                If HttpContext.Current.Session("BR_SessionGUID") IsNot Nothing Then
                    lsSQL = lsSQL & " OR BRID = '{" & HttpContext.Current.Session("BR_SessionGUID").ToString & "}' "
                End If
                If HttpContext.Current.Session("ManInv_SessionGUID") IsNot Nothing Then
                    lsSQL = lsSQL & "OR BRID = '{" & HttpContext.Current.Session("ManInv_SessionGUID").ToString & "}' "
                End If
                lsSQL = lsSQL & "));"
            Else
                lsSQL = "UPDATE ExpenseLog SET ELBilled = IIF(ELBilled='P','P','N'), BRID = NULL "
                lsSQL = lsSQL & "WHERE ( ((1=0) "

                If HttpContext.Current.Session("BR_SessionGUID") IsNot Nothing Then
                    lsSQL = lsSQL & " OR BRID = {guid {" & HttpContext.Current.Session("BR_SessionGUID").ToString & "}} "
                End If
                If HttpContext.Current.Session("ManInv_SessionGUID") IsNot Nothing Then
                    lsSQL = lsSQL & "OR BRID = {guid {" & HttpContext.Current.Session("ManInv_SessionGUID").ToString & "}} "
                End If

                lsSQL = lsSQL & "));"

            End If
            lnRet = gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lsSQL)

        End If

    End Sub

    ''' <summary>The progress page's own work: it shows the processing panel while the task that opened it runs.</summary>
    Public Sub gp_ProcessPage()
        HttpContext.Current.Response.Write("<div id='divProcessing'><b>Processing, please wait...</b></div>")
        ' Flushing sends the panel to the browser immediately instead of holding it until the
        ' whole response has been built.
        HttpContext.Current.Response.Flush()
    End Sub

    Public Function gf_GetCurrentFiscalYearStartDate(ByVal pStoredStartDate As String) As String
        Dim lsStartDate As String
        ' The result defaults to January 1 of the current year. This default is also used when no
        ' stored date was given or when it fails to parse. gf_ConvertDateToString is called here
        ' with day, month and year.
        lsStartDate = gf_ConvertDateToString("01", "01", Today.Year.ToString)
        Try
            If pStoredStartDate <> "" Then
                Dim ldStored As Date = CDate(pStoredStartDate)
                ' The stored day and month are moved into the current year. The day is clamped to
                ' the length of that month, so a stored February 29 becomes February 28 in a
                ' non-leap year.
                lsStartDate = gf_ConvertDateToString(Math.Min(ldStored.Day, DateTime.DaysInMonth(Today.Year, ldStored.Month)), ldStored.Month, Today.Year.ToString)
                ' If this year's start has not arrived yet, the fiscal year began a year ago. For
                ' example, with a stored start in July and today in March, the result is last
                ' July.
                If CDate(lsStartDate) > Today Then
                    lsStartDate = DateAdd(DateInterval.Year, -1, CDate(lsStartDate))
                End If
            End If
        Catch ex As Exception
            lsStartDate = gf_ConvertDateToString("01", "01", Today.Year.ToString)
        End Try
        Return lsStartDate
    End Function

    Public Function gf_IsLoggedInUserVendor() As Boolean
        ' SUPERVISOR is never treated as a vendor, and no query runs for it. For other users, only
        ' the text "-1" from Employee.IsSub counts. A missing employee row or a failed query gives
        ' "", and so returns False.
        If HttpContext.Current.Session("gs_UserID").ToString.ToUpper <> "SUPERVISOR" Then
            Dim lsVendorYN As String = gf_ExecuteQueryScalar("SELECT IsSub FROM Employee WHERE EmployeeID = '" & Replace(HttpContext.Current.Session("gs_UserID").ToString, "'", "''") & "';", HttpContext.Current.Session("cnGlobal"))
            If lsVendorYN = "-1" Then
                gf_IsLoggedInUserVendor = True
            Else
                gf_IsLoggedInUserVendor = False
            End If
        Else
            gf_IsLoggedInUserVendor = False
        End If
    End Function

    Public Function gf_GetClientComputerNameOnly() As String
        Try
            Dim lsClientComputerName As String
            Dim lsIPAddress As String
            lsClientComputerName = ""
            Try
                Dim pcDNS As System.Net.IPHostEntry
                ' A reverse DNS lookup of the remote host supplies the name. If the lookup fails,
                ' the name is simply left empty.
                pcDNS = Net.Dns.GetHostEntry(System.Web.HttpContext.Current.Request.ServerVariables("REMOTE_HOST"))
                lsClientComputerName = pcDNS.HostName.ToUpper()
            Catch ex As Exception
            End Try

            lsIPAddress = ""
            lsIPAddress = System.Web.HttpContext.Current.Request.ServerVariables.Item("HTTP_X_FORWARDED_FOR")
            If (String.IsNullOrEmpty(lsIPAddress)) Then
                lsIPAddress = System.Web.HttpContext.Current.Request.ServerVariables.Item("REMOTE_ADDR")
            Else
                ' X-Forwarded-For may list several comma-separated addresses, and the last one is
                ' used. For example, "a,b,c" gives "c". REMOTE_ADDR is used only when the header
                ' is absent or empty.
                Dim laIPAddresses() As String = lsIPAddress.Split(",")
                Dim lsLastIPAddress As String = laIPAddresses(laIPAddresses.Length - 1)
                lsIPAddress = lsLastIPAddress
            End If

            If (String.IsNullOrEmpty(lsClientComputerName)) Then
                lsClientComputerName = lsIPAddress
            End If

            ' The IP address doubles as the name when the lookup failed. An empty address yields
            ' an empty result even when a host name was found.
            If String.IsNullOrEmpty(lsClientComputerName) OrElse String.IsNullOrEmpty(lsIPAddress) Then
                Return String.Empty
            End If

            Return lsClientComputerName
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function

    Public Function gf_GetDefaultInvoices(ByVal ProjectType As String, ByVal IsStatement As Boolean) As String
        Dim Work As String = ""
        Dim lsRetVal As String

        ' Positions in this list decide the settings key below. "RECURRING + EXPENSE" shares
        ' RECURRING, and both cost-plus types share COSTPLUS. Because ProjectType is upper-cased
        ' first, the match ignores case.
        Dim DefRepList() As String = {"FIXED", "HOURLY", "HOURLY NOT TO EXCEED", "MARKETING", "OVERHEAD", "PERCENTAGE", "RECURRING", "RECURRING WITH CAP", "RECURRING + EXPENSE", "COST + PERCENTAGE", "COST + FIXED FEE", "MANUAL", "JOINT"}

        'Switch the type
        Select Case Array.IndexOf(DefRepList, ProjectType.ToUpper)
            ' A type not in the list gives index -1. No case matches, so Work stays empty, and the
            ' key becomes "REPORTS_ST" or "REPORTS_INV".
            Case 0 : Work = "FIXED"
            Case 1 : Work = "HOURLY"
            Case 2 : Work = "HNTE"
            Case 3 : Work = "MARKETING"
            Case 4 : Work = "OVERHEAD"
            Case 5 : Work = "PERCENTAGE"
            Case 6, 8 : Work = "RECURRING"
            Case 7 : Work = "RNTE"
            Case 9, 10 : Work = "COSTPLUS"
            Case 11 : Work = "MANUAL"
            Case 12 : Work = "JOINT" 'BQSupport 3800
        End Select

        If IsStatement Then
            Work = Work & "ST"          'STATEMENT
        Else
            Work = Work & "INV"         'INVOICE
        End If

        ' As an example, "Hourly Not To Exceed" as an invoice gives "REPORTS_HNTEINV".
        ' gf_GetSettings stores that key with its BQWS2009_ prefix and returns "" when it is
        ' unset.
        lsRetVal = gf_GetSettings(HttpContext.Current.Session("cnGlobal"), "REPORTS_" & Work, "", False, "").ToString
        Return lsRetVal
    End Function

    Public Sub gp_SpanDataGridFooter(ByRef pDatagrid As DataGrid)
        Dim lo_Row As TableRow
        Dim lo_Table As System.Web.UI.WebControls.Table = Nothing

        If Not pDatagrid Is Nothing Then
            If pDatagrid.Controls.Count > 0 Then
                ' A rendered DataGrid keeps its rows in a Table that is its first child control,
                ' so this only works after the grid has been bound.
                lo_Table = CType(pDatagrid.Controls.Item(0), System.Web.UI.WebControls.Table)
                lo_Row = lo_Table.Rows(lo_Table.Rows.Count - 1)        '' get the last footer row
                ' The grid must have at least two rows, because Rows(1) is read for the column
                ' count. With three columns, for example, the footer's first cell gets colspan="3"
                ' and stretches across the row.
                lo_Row.Cells(0).Attributes.Add("colspan", lo_Table.Rows(1).Cells.Count.ToString)       ' this top row has the heading count between each " | " character. assign the count to the new footer cell(0)
                If (Not (lo_Table) Is Nothing) Then
                    lo_Table.Dispose()
                    lo_Table = Nothing
                End If
            End If
        End If
    End Sub

    Public Sub gp_ChangeIDHistoryAddRecord(ByVal pOperation As Integer, ByVal pTableName As String, _
            ByVal pOriginalID As String, ByVal pNewID As String, ByVal pLastUpdatedBy As String)
        'operation: 1 = combine
        '           2 = rename
        '           3 = Import
        Dim lsSQL As String
        Try
            ' OperationID is written as an unquoted number. The IDs and the user name pass through
            ' gf_CleanString, which trims them and doubles their quotes.
            lsSQL = "INSERT INTO ChangeIDHistory (OperationID, BQTableName, OriginalID, NewID, LastUpdatedBy, LastUpdated) Values("
            lsSQL = lsSQL & pOperation & ","
            lsSQL = lsSQL & "'" & Replace(pTableName, "'", "''") & "',"
            lsSQL = lsSQL & "'" & gf_CleanString(pOriginalID) & "',"
            lsSQL = lsSQL & "'" & gf_CleanString(pNewID) & "',"
            lsSQL = lsSQL & "'" & gf_CleanString(pLastUpdatedBy) & "',"

            ' The timestamp is the current time in UTC. The "SQL" provider takes it as a quoted
            ' string, and other providers take it between # signs, which is Jet's date literal.
            If UCase(HttpContext.Current.Session("gs_DataProvider")) = "SQL" Then
                lsSQL = lsSQL & "'" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "');"
            Else
                lsSQL = lsSQL & "#" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "#);"
            End If

            ' Failures are swallowed, so the caller gets no signal when the history row is not
            ' written.
            gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), lsSQL)
        Catch ex As Exception

        End Try

    End Sub

    Public Sub gp_SetCompanyInfoSession()
        ' This call comes before the command below is built on Session("cnGlobal").
        Call gp_cnGlobal(True)

        Dim cmdCurrencyAddresses As OleDbCommand
        Dim rdrCurrencyAddresses As OleDbDataReader
        Dim lsSQL As String

        lsSQL = "SELECT CoName, COAddress, COAddress2, COCity, COState, COZip,CoPhone,CoFax FROM Company;"

        cmdCurrencyAddresses = New OleDbCommand(lsSQL, HttpContext.Current.Session("cnGlobal"))
        cmdCurrencyAddresses.CommandText = lsSQL
        ' ExecuteReader runs before the Try, so an error here reaches the caller. SingleRow means
        ' only the first Company row is used.
        rdrCurrencyAddresses = cmdCurrencyAddresses.ExecuteReader(CommandBehavior.SingleRow)

        Try
            ' With no Company row, the session values keep whatever they held before. Each value
            ' is trimmed, and a NULL becomes "".
            If rdrCurrencyAddresses.Read() Then
                HttpContext.Current.Session("gs_CoName") = rdrCurrencyAddresses("CoName").ToString.Trim
                HttpContext.Current.Session("gs_CoAddress") = rdrCurrencyAddresses("CoAddress").ToString.Trim
                HttpContext.Current.Session("gs_CoAddress2") = rdrCurrencyAddresses("CoAddress2").ToString.Trim
                HttpContext.Current.Session("gs_CoCity") = rdrCurrencyAddresses("CoCity").ToString.Trim
                HttpContext.Current.Session("gs_CoState") = rdrCurrencyAddresses("CoState").ToString.Trim
                HttpContext.Current.Session("gs_CoZip") = rdrCurrencyAddresses("CoZip").ToString.Trim
                HttpContext.Current.Session("gs_CoPhone") = rdrCurrencyAddresses("CoPhone").ToString.Trim
                HttpContext.Current.Session("gs_CoFax") = rdrCurrencyAddresses("CoFax").ToString.Trim
            End If
        Catch ex As Exception
        Finally
            If rdrCurrencyAddresses IsNot Nothing Then
                If Not rdrCurrencyAddresses.IsClosed Then
                    rdrCurrencyAddresses.Close()
                End If
                rdrCurrencyAddresses = Nothing
            End If
            cmdCurrencyAddresses.Dispose()
        End Try

    End Sub

    Public Sub gp_FillNumofGridRowsDropdown(ByVal pRowDD As DropDownList)
        pRowDD.Items.Clear()
        ' Binding a plain Integer array makes each item's text and value the number's string. That
        ' is why assigning 15 below matches the item "15".
        Dim laRowArray() As Integer = {15, 20, 30, 40, 50, 60, 70, 80, 90, 100, 150, 200, 300, 400, 500}
        pRowDD.DataSource = laRowArray
        pRowDD.DataBind()
        pRowDD.SelectedValue = 15 'line always default to lowest value 15
        laRowArray = Nothing
    End Sub

    ' BQSupport 6833
    Public Function gf_ApplyDecimalFormatterToGridColumn(ByVal pobjArrayOfGridColumns() As Object, ByVal pobjArrayOfFormatIdentifier() As Object, Optional ByVal pIsGridView As Boolean = False) As Boolean
        ' The two arrays are parallel, with one format identifier per column at the same index.
        ' Different lengths return False before any column is changed.
        If pobjArrayOfGridColumns.Count <> pobjArrayOfFormatIdentifier.Count Then
            Return False
        End If

        'BQSupport 6836
        Dim lsDecimalPlace As String = String.Empty
        Dim lsFormat As String = String.Empty
        Try
            Dim liIteratorPosition As Int32 = 0
            For Each lolmnAsObject As Object In pobjArrayOfGridColumns
                ' The format starts as currency for each column. For example, "Amount" with
                ' gs_DecimalPlacesForAmounts "2" gives "{0:C2}", and "Unit" with "3" gives
                ' "{0:N3}" with no currency sign.
                lsFormat = "0:C" 'default value. initialize every time.
                Select Case pobjArrayOfFormatIdentifier.GetValue(liIteratorPosition).ToString
                    Case "Amount"
                        lsDecimalPlace = gs_DecimalPlacesForAmounts
                    Case "Rate"
                        lsDecimalPlace = gs_DecimalPlacesForRates
                    Case "Unit"
                        lsDecimalPlace = gs_DecimalPlacesForUnits
                        lsFormat = "0:N" 'not adding any currency sign in front of numbers.
                    Case Else
                        lsDecimalPlace = gs_DecimalPlacesForAmounts 'defaulting to amount
                End Select

                If pIsGridView = True Then
                    ' pIsGridView chooses the column type: BoundField for a GridView and
                    ' BoundColumn for a DataGrid. A column of the other type throws an
                    ' InvalidCastException.
                    DirectCast(lolmnAsObject, BoundField).DataFormatString = "{" & lsFormat & lsDecimalPlace & "}"
                Else
                    DirectCast(lolmnAsObject, BoundColumn).DataFormatString = "{" & lsFormat & lsDecimalPlace & "}"
                End If


                liIteratorPosition = liIteratorPosition + 1
            Next
        Catch ex As Exception
            ' When a later column fails, the columns before it keep their new format even though
            ' False is returned.
            Return False
        End Try

        Return True

    End Function
End Module
