' Builds customer billing statements from a web form and either previews them or emails one report
' per client. The user picks a statement layout, an invoice date rule, specific clients, projects,
' managers or groups, balance and aging thresholds, and a date range whose clients are left out.
' PrvPrnReport turns that form state into a Crystal selection formula with {?PARAMn} placeholders.
' Printing passes the formula, plus a filtered copy of the session filter DataSet, to
' gp_PrintReportNET. Emailing calls it in filter-only mode so ff_MakeSQLforClientList can rewrite
' the formula as SQL that lists matching client IDs. Chosen items live in Session("fDs_Filters")
' as tables _SelectItem1 to _SelectItem5, with _SelectItem10 and _SelectItem11 holding members
' expanded from chosen groups.
Imports System.Web
Imports System.Data
Imports System.Data.OleDb
Imports CrystalDecisions.CrystalReports.Engine
Imports System.IO
Imports System.Collections.Generic
Imports System.Web.UI.WebControls
Partial Public Class Billing_Statements
    Inherits System.Web.UI.Page

    Private fDs_Filters As New DataSet
    ''' <summary>
    ''' Set to True only while the cmbDateShortCuts and cmbDateShortCuts1 handlers overwrite the
    ''' date text boxes, and set back to False as soon as they finish.
    ''' </summary>
    Private fb_SkipDDChange As Boolean


    ''' <summary>
    ''' Every request first checks that the stored session ID still matches. On the first load it
    ''' then sets security, labels, templates and control states. On later postbacks it only raises
    ''' the postback flag.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Criteria to check whether the session is valid or not
        If Session("ID") <> Session.SessionID Then
            ' Response.End stops the page here, so no handler or rendering runs for an expired
            ' session. The user sees only the timeout message.
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If

        ' fp_SetSecurity runs first because it can end the response for users without permission,
        ' before any database work is done.
        If (Not Page.IsPostBack) Then
            fp_SetSecurity()
            fp_GetDisplaySettings()
            fp_ShowHideControls(btnBasic)
            ' The change handlers are called directly with Nothing because they read only control
            ' state and ignore sender and e. Calling them here makes enabled states and cleared
            ' selections match the default choices before the first render.
            InvoiceDateFilters_SelectedIndexChanged(Nothing, Nothing)
            StatementType_SelectedIndexChanged(Nothing, Nothing)
            Basic_AllClients_SelectedIndexChanged(Nothing, Nothing)
            Basic_AllProjects_SelectedIndexChanged(Nothing, Nothing)
            Basic_AllManagers_SelectedIndexChanged(Nothing, Nothing)
            Groups_AllClients_SelectedIndexChanged(Nothing, Nothing)
            Groups_AllProjects_SelectedIndexChanged(Nothing, Nothing)
            chkExclude_CheckedChanged(Nothing, Nothing)
            cmbDateShortCuts1_SelectedIndexChanged(Nothing, Nothing)
            ' Template rows must exist in ViewState before any postback, because
            ' fp_AddStatementTemplate and fp_CheckStatementReportCompatibility read
            ' "dtTemp_Statements" back from it.
            fp_StatementTemplates()
            fp_SetCustomLabels()
            ' The browse button opens the shared folder picker in its own window. The picker is
            ' told to write a relative .rpt path under the Reports root into cmbTemplates, which
            ' later raises cmbTemplates_TextChanged.
            cmdBrowseReports.Attributes.Add("onClick", "javascript:var Nwnd= window.open('../FolderList.aspx?frm=Statements&txtBox=cmbTemplates&RootFolder=Reports&FileType=rpt&SelMode=File&IsAbsolutePath=False','List_Form','status=0,top=20,left=70,toolbar=0,width=580,height=600,scrollbars=1,resizable=1');Nwnd.focus();")
            ' Gives client script a lower-case short date pattern with a two-digit year. For
            ' example, the pattern M/d/yyyy becomes m/d/yyyy here and then m/d/yy on the next
            ' line.
            currentDateString.Value = System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.ToLower
            currentDateString.Value = currentDateString.Value.Replace("yyyy", "yy")
        Else
            ' Hidden field read by client script to tell a postback render from the first one.
            postback.Value = 1
        End If

    End Sub
    ''' <summary>
    ''' Loads the saved statement message from the MESSAGE_RTF setting and shows it as plain text.
    ''' cmdClose_Click writes the box back to the same setting. An empty stored value leaves
    ''' whatever the text box already holds.
    ''' </summary>
    Private Sub fp_GetDisplaySettings()
        Dim tempValue As String
        'Get the Message on Statement
        tempValue = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "MESSAGE_RTF", "", False, "")
        If tempValue <> "" Then
            txtMessageonStatement.Text = mdlGProc.CRTF2Text(tempValue)
        End If

    End Sub
    ''' <summary>
    ''' Emails statements one client at a time. pMailTo is "Client", "Client Manager", "No Preview"
    ''' or "Other", as passed by the link and image button handlers below. The client list comes
    ''' from ff_MakeSQLforClientList. For each listed client the address is looked up, the selection
    ''' formula is narrowed to that client, and gp_PrintReportNET is called in EMAIL mode.
    ''' </summary>
    Private Sub fp_EmailStatements(ByRef pMailTo As String)
        Dim fb_PreviewOff As Boolean
        Dim fi_ClientCount As Integer

        Dim fdt_Start As DateTime
        Dim fdt_End As DateTime
        Dim fs_ReportSelString As String
        Dim fs_ReportFilePath As String
        Dim fs_ClientList As String
        Dim fs_Query As String
        Dim fs_ReportFilters As String
        Dim fs_ReportFilterDescription As String
        Dim fs_EmailList As String
        Dim fs_EmailAddress As String
        Dim fs_MessageOnstmt() As String
        Dim fs_SubCaptions() As String

        fs_ClientList = ""
        fs_EmailList = ""
        fs_ReportSelString = ""
        fs_EmailAddress = ""
        fs_ReportFilters = ""
        fs_ReportFilePath = ""
        fs_Query = ""
        fs_ReportFilterDescription = ""

        Try
            ' Besides returning the client-list SQL, this call fills the selection formula, the
            ' group selection (fs_Query) and the from/to dates through its ByRef arguments.
            fs_ClientList = ff_MakeSQLforClientList(fs_ReportSelString, fs_Query, fdt_Start, fdt_End)
            If (fs_ReportSelString <> "") Then
                ' A formula without any brace holds no Crystal field reference and is dropped. For
                ' example, when the only filter was a client selection, ff_MakeSQLforClientList
                ' has turned it into "(1=1)", and the formula is cleared so the per-client
                ' condition stands alone.
                If (Not fs_ReportSelString.Contains("{")) Then
                    fs_ReportSelString = ""
                End If
            End If


            ' Unset DateTime values equal Nothing. Both unset means no date rule, so the text says
            ' "up to today". Only an end date means the single statement date was used. Otherwise
            ' the from/to boxes give the range.
            If fdt_Start = Nothing And fdt_End = Nothing Then
                fs_ReportFilterDescription = " [Date Range: Upto " & FormatDateTime(Today, DateFormat.ShortDate) & "]"
            ElseIf fdt_Start = Nothing Then
                fs_ReportFilterDescription = " [Date Range: Upto " & FormatDateTime(cmbStatDate.Text.Trim, DateFormat.ShortDate) & "]"
            Else
                fs_ReportFilterDescription = " [Date Range: " & FormatDateTime(dateFrom1.Text.Trim, DateFormat.ShortDate) & " To " & FormatDateTime(dateTo1.Text.Trim, DateFormat.ShortDate) & "]"
            End If

            ' Only "No Preview" turns the preview off. Every other mode opens a mail window per
            ' client, and those windows count toward the limit below.
            If (pMailTo.ToUpper = "NO PREVIEW") Then
                fb_PreviewOff = True
            Else
                fb_PreviewOff = False
            End If

            ' Only the "CLIENT" and "CLIENT MANAGER" modes get an address lookup query. For any
            ' other mode fs_EmailList stays empty.
            Select Case (pMailTo.ToUpper)

                Case "CLIENT"
                    ' '@PARAM' is a text placeholder, swapped for each client's ID inside the loop
                    ' before the scalar query runs.
                    fs_EmailList = "SELECT ClientEmail FROM Client WHERE ClientID='@PARAM';"

                Case "CLIENT MANAGER"
                    fs_EmailList = "SELECT EmpEmail FROM Employee INNER JOIN Client ON Employee.EmployeeID=Client.EmployeeID WHERE ClientID='@PARAM';"

            End Select

            ' The report file is chosen the same way PrvPrnReport chooses it. When a custom
            ' template is selected but its box is empty, the first grid row's text is copied into
            ' the box and fs_ReportFilePath stays empty for this run.
            If StatementType.Items(0).Selected Then
                fs_ReportFilePath = Session("ReportsPath") & "\Billing" & "\" & "Statement(by Client).rpt"
            ElseIf StatementType.Items(1).Selected Then
                fs_ReportFilePath = Session("ReportsPath") & "\Billing" & "\" & "Statement(by Project).rpt"
            Else
                '--------------- This is done as the event for cmbTemplates is not fired but server side date change happens on index change -------------
                If cmbTemplates.Text = "" Then
                    cmbTemplates.Text = gridStatementTypes.Items(0).Cells(1).Text
                Else
                    '-------------------------
                    If (ViewState("ls_ReportFilePath_Add") = Nothing) Then
                        fs_ReportFilePath = ViewState("ls_ReportFilePath_Default")
                    Else
                        fs_ReportFilePath = ViewState("ls_ReportFilePath_Add")
                    End If
                End If
            End If

            ' An exception inside ff_MakeSQLforClientList returns Nothing, which VB compares equal
            ' to "", so in that case nothing is emailed and no message is shown.
            If (fs_ClientList <> "") Then
                Dim fds_Client As New DataTable

                fds_Client = gf_GetDataTable2(CType(Session("cnGlobal"), OleDbConnection), fs_ClientList)

                If (fds_Client.Rows.Count > 0) Then
                    Dim fdr_row As DataRow
                    Dim fs_SelectString As String

                    For Each fdr_row In fds_Client.Rows
                        fs_SelectString = ""
                        ' fi_ClientCount counts the clients that opened a mail window. When it
                        ' reaches 10, the next client gets the alert instead and the loop stops,
                        ' so later clients get no statement in this run.
                        If (fi_ClientCount <> 10) Then
                            ' MailTo is Client then EmailID should be taken
                            If (pMailTo.ToUpper <> "OTHER") Then

                                ' The scalar result is the client's or manager's address.
                                ' Appending "" turns a DBNull ID into empty text instead of
                                ' failing.
                                fs_SelectString = gf_ExecuteQueryScalar(fs_EmailList.Replace("@PARAM", fdr_row(0) & ""), CType(Session("cnGlobal"), OleDbConnection))
                            End If

                            ' Narrows the shared formula to one client. For example, "({@Age} > 30
                            ' )" for client C01 becomes "({@Age} > 30 ) AND
                            ' {Client.ClientID}='C01'". With no formula it is just
                            ' "{Client.ClientID}='C01'".
                            If (fs_ReportSelString <> "") Then
                                fs_EmailAddress = fs_ReportSelString & " AND {Client.ClientID}='" & fdr_row(0) & "'" '-- this is for Email address 
                            Else
                                fs_EmailAddress = fs_ReportSelString & "{Client.ClientID}='" & fdr_row(0) & "'"   '-- this is for Email address 
                            End If

                            ' Packs the recipient address, two tab characters and the description,
                            ' such as "Statement for C01 [Date Range: ...]", into the single
                            ' filter-text argument of gp_PrintReportNET.
                            fs_ReportFilters = fs_SelectString
                            fs_ReportFilters = fs_ReportFilters & vbTab & vbTab

                            fs_ReportFilters += "Statement for " & fdr_row(0) & "" & fs_ReportFilterDescription

                            ' The message array is built only when the box has text. Otherwise
                            ' fs_MessageOnstmt stays Nothing for the first client and keeps
                            ' whatever an earlier iteration set.
                            If (txtMessageonStatement.Text.Trim <> "") Then
                                Dim fs_MessageString As String
                                ReDim fs_MessageOnstmt(0)
                                fs_MessageOnstmt(0) = "MESSAGE_ON_STATEMENT"
                                fs_MessageString = txtMessageonStatement.Text.Trim
                                fs_MessageString = """" & fs_MessageString & """"
                                ReDim fs_MessageOnstmt(0)
                                fs_MessageOnstmt(0) = """" & fs_MessageString & """"
                            End If

                            ' The formula count passed is 0, and fs_Query carries the balance
                            ' group selection built by PrvPrnReport.
                            mdlReports.gp_PrintReportNET("EMAIL", fs_ReportFilePath, fs_EmailAddress, 0, fs_MessageOnstmt, fs_SubCaptions, fs_ReportFilters, True, "", False, Nothing, fs_Query, fb_PreviewOff, False, "", Nothing, "", "")
                            ' A client is not counted only when preview is off and an address was
                            ' found, since no window opens in that case. For example, 15 clients
                            ' who all have addresses in "No Preview" mode never hit the limit,
                            ' while in "Client" mode the 11th client triggers the alert.
                            If ((fb_PreviewOff) And (fs_SelectString <> "")) Then

                            Else
                                fi_ClientCount = fi_ClientCount + 1
                            End If
                        Else
                            Dim fs_ErrMsg As String

                            fs_ErrMsg = ""
                            fs_ErrMsg = "There is a limit of 10 email windows that can be opened concurrently in the application." & "\n"
                            fs_ErrMsg += "To overcome this limitation, ensure that the option 'Send without preview' is checked and all " & Session("Client_CustomLabel") & "'s have an associated email address."
                            Alert.Show(fs_ErrMsg, "alert")
                            Exit For
                        End If

                    Next
                Else
                    ' Shown when the SQL ran but matched no clients.
                    Alert.Show("No " & Session("Client_CustomLabel") & "'s found that fulfil the current filters selected." & "\n" & "Please change the filters and try again.", "alert")
                End If
            End If

        Catch fExcp As Exception
        End Try

    End Sub
    ''' <summary>
    ''' Converts the Crystal selection formula from PrvPrnReport into an OleDb SQL query that
    ''' returns the distinct client IDs to email. pReportSelString gets the formula with list
    ''' placeholders neutralised, pGroupSelec gets the balance group selection, and
    ''' pDateFrom/pDateTo get the chosen dates. The return value is the SELECT text plus any HAVING
    ''' clause.
    ''' </summary>
    Private Function ff_MakeSQLforClientList(ByRef pReportSelString As String, ByRef pGroupSelec As String, ByRef pDateFrom As DateTime, ByRef pDateTo As DateTime) As String

        Dim fs_QueryString As String
        Dim fb_UseBalance As Boolean
        Dim fb_GrouByDocID As Boolean
        ' Despite their names, these two DateTime locals receive the from and to invoice dates
        ' from PrvPrnReport.
        Dim fb_InternalQuery As DateTime
        Dim fb_FinalQuery As DateTime
        Dim fa_ProjectFilterFound As DataRow()
        Dim fs_SelectString As String
        Dim fs_InQuery As String
        Dim frw_List As DataRow

        Try
            ' pGetFilterOnly = True makes PrvPrnReport build and return the formula without
            ' printing. It also fills pGroupSelec when the balance box is checked.
            PrvPrnReport("", True, fs_QueryString, fb_InternalQuery, fb_FinalQuery, pGroupSelec)
            pDateFrom = fb_InternalQuery
            pDateTo = fb_FinalQuery
            pReportSelString = fs_QueryString

            ' fb_UseBalance is set only for a nonzero balance. PrvPrnReport has already turned an
            ' empty balance box into a zero value, so CDec does not see empty text on that path.
            If (chkBalanceCheck.Checked) Then

                If CDec(txtBalance.Text) <> 0 Then
                    fb_UseBalance = True
                End If

            End If


            If (fs_QueryString <> "") Then
                ' Replaces the client list placeholder with an OR chain of the checked IDs for
                ' SQL. For example, C01 and C02 give "TransactionTable.ClientID='C01' OR
                ' TransactionTable.ClientID='C02'", and the parentheses the formula already had
                ' keep the chain grouped. In the formula copy the condition becomes (1=1), because
                ' each email adds its own client condition.
                If (fs_QueryString.Contains("IN {?PARAM1}")) Then
                    If CType(Session("fDs_Filters"), System.Data.DataSet).Tables("_SelectItem1").Rows.Count > 0 Then
                        fa_ProjectFilterFound = CType(Session("fDs_Filters"), System.Data.DataSet).Tables("_SelectItem1").Select("SEL <> 0")
                        If (fa_ProjectFilterFound.Length > 0) Then
                            For Each frw_List In fa_ProjectFilterFound
                                fs_InQuery = fs_InQuery & "TransactionTable.ClientID='" & gf_CleanString(frw_List(0).ToString) & "' OR "
                            Next

                            ' Removing from the last " OR " drops the trailing separator left by
                            ' the loop.
                            fs_InQuery = fs_InQuery.Remove(fs_InQuery.LastIndexOf(" OR "))
                            fs_QueryString = fs_QueryString.Replace("{TransactionTable.ClientID} IN {?PARAM1}", fs_InQuery)
                            pReportSelString = pReportSelString.Replace("({TransactionTable.ClientID} IN {?PARAM1})", "(1=1)")
                        End If
                    End If
                End If

                ' Same rewrite for checked projects from _SelectItem2. fs_InQuery is cleared first
                ' so the client chain from above is not carried over.
                If (fs_QueryString.Contains("IN {?PARAM2}")) Then
                    If CType(Session("fDs_Filters"), System.Data.DataSet).Tables("_SelectItem2").Rows.Count > 0 Then
                        fa_ProjectFilterFound = CType(Session("fDs_Filters"), System.Data.DataSet).Tables("_SelectItem2").Select("SEL <> 0")
                        If (fa_ProjectFilterFound.Length > 0) Then
                            fs_InQuery = ""
                            For Each frw_List In fa_ProjectFilterFound
                                fs_InQuery = fs_InQuery & "TransactionTable.ProjectID='" & gf_CleanString(frw_List(0).ToString) & "' OR "
                            Next
                            fs_InQuery = fs_InQuery.Remove(fs_InQuery.LastIndexOf(" OR "))
                            fs_QueryString = fs_QueryString.Replace("{TransactionTable.ProjectID} IN {?PARAM2}", fs_InQuery)
                            pReportSelString = pReportSelString.Replace("({TransactionTable.ProjectID} IN {?PARAM2})", "(1=1)")
                        End If
                    End If
                End If

                ' Same rewrite for project managers, matched on Project.EmployeeID from
                ' _SelectItem3.
                If (fs_QueryString.Contains("IN {?PARAM3}")) Then
                    If CType(Session("fDs_Filters"), System.Data.DataSet).Tables("_SelectItem3").Rows.Count > 0 Then
                        fa_ProjectFilterFound = CType(Session("fDs_Filters"), System.Data.DataSet).Tables("_SelectItem3").Select("SEL <> 0")
                        If (fa_ProjectFilterFound.Length > 0) Then
                            fs_InQuery = ""
                            For Each frw_List In fa_ProjectFilterFound
                                fs_InQuery = fs_InQuery & "Project.EmployeeID='" & gf_CleanString(frw_List(0).ToString) & "' OR "
                            Next
                            fs_InQuery = fs_InQuery.Remove(fs_InQuery.LastIndexOf(" OR "))
                            fs_QueryString = fs_QueryString.Replace("{Project.EmployeeID} IN {?PARAM3}", fs_InQuery)
                            pReportSelString = pReportSelString.Replace("({Project.EmployeeID} IN {?PARAM3})", "(1=1)")
                        End If
                    End If
                End If


                ' Client groups are filtered by member client IDs from _SelectItem10, which
                ' fp_MakeGroupDiscreteDataTable fills, not by the group IDs in _SelectItem4.
                If (fs_QueryString.Contains("IN {?PARAM4}")) Then
                    If CType(Session("fDs_Filters"), System.Data.DataSet).Tables("_SelectItem10").Rows.Count > 0 Then
                        fa_ProjectFilterFound = CType(Session("fDs_Filters"), System.Data.DataSet).Tables("_SelectItem10").Select("SEL <> 0")
                        If (fa_ProjectFilterFound.Length > 0) Then
                            fs_InQuery = ""
                            For Each frw_List In fa_ProjectFilterFound
                                fs_InQuery = fs_InQuery & "TransactionTable.ClientID='" & gf_CleanString(frw_List(0).ToString) & "' OR "
                            Next
                            fs_InQuery = fs_InQuery.Remove(fs_InQuery.LastIndexOf(" OR "))
                            fs_QueryString = fs_QueryString.Replace("{TransactionTable.ClientID} IN {?PARAM4}", fs_InQuery)
                            pReportSelString = pReportSelString.Replace("({TransactionTable.ClientID} IN {?PARAM4})", "(1=1)")
                        End If
                    End If
                End If


                ' Project groups work the same way, using member project IDs from _SelectItem11.
                If (fs_QueryString.Contains("IN {?PARAM5}")) Then
                    If CType(Session("fDs_Filters"), System.Data.DataSet).Tables("_SelectItem11").Rows.Count > 0 Then
                        fa_ProjectFilterFound = CType(Session("fDs_Filters"), System.Data.DataSet).Tables("_SelectItem11").Select("SEL <> 0")
                        If (fa_ProjectFilterFound.Length > 0) Then
                            fs_InQuery = ""
                            For Each frw_List In fa_ProjectFilterFound
                                fs_InQuery = fs_InQuery & "TransactionTable.ProjectID='" & gf_CleanString(frw_List(0).ToString) & "' OR "
                            Next
                            fs_InQuery = fs_InQuery.Remove(fs_InQuery.LastIndexOf(" OR "))
                            fs_QueryString = fs_QueryString.Replace("{TransactionTable.ProjectID} IN {?PARAM5}", fs_InQuery)
                            pReportSelString = pReportSelString.Replace("({TransactionTable.ProjectID} IN {?PARAM5})", "(1=1)")
                        End If
                    End If
                End If

                ' Stripping braces turns Crystal field references such as {Client.Status} into SQL
                ' column names and {@Age} into "@Age", which the aging check below searches for.
                fs_QueryString = fs_QueryString.Replace("{", "")
                fs_QueryString = fs_QueryString.Replace("}", "")

                ' The exclusion list written by PrvPrnReport as IN ["C01", "C02"] becomes IN
                ' ("C01", "C02").
                fs_QueryString = fs_QueryString.Replace("[", "(")
                fs_QueryString = fs_QueryString.Replace("]", ")") ' Crystal uses this to join where conditions

                ' fp_CrystalDate rebuilds the exact "(Date(yyyy,MM,dd) )" text PrvPrnReport wrote
                ' after <= or >=, so the whole call can be swapped for a provider literal. That is
                ' #date# for JET and 'date' for other providers, using the DateTime's default
                ' string form.
                If fb_InternalQuery <> Nothing Then
                    Dim fs_InternalQuery As String
                    fs_InternalQuery = fp_CrystalDate(fb_InternalQuery)
                    fs_QueryString = fs_QueryString.Replace(fs_InternalQuery, If(UCase(Session("gs_DataProvider")) = "JET", "#" & fb_InternalQuery & "#", "'" & fb_InternalQuery & "'"))
                End If

                If fb_FinalQuery <> Nothing Then
                    Dim fs_FinalQuery As String
                    fs_FinalQuery = fp_CrystalDate(fb_FinalQuery)
                    fs_QueryString = fs_QueryString.Replace(fs_FinalQuery, If(UCase(Session("gs_DataProvider")) = "JET", "#" & fb_FinalQuery & "#", "'" & fb_FinalQuery & "'"))
                End If

                ' For providers other than JET, " ucase " is replaced with " upper ". The
                ' exclusion clause, written as "IN (...) = False", is rewritten to NOT IN, its "=
                ' False" is dropped, and double quotes become single quotes.
                If UCase(Session("gs_DataProvider")) <> "JET" Then
                    If (fs_QueryString.ToUpper.Contains(" UCASE(")) Then
                        fs_QueryString = fs_QueryString.Replace(" ucase ", " upper ")
                    End If
                    If (fs_QueryString.Contains("TransactionTable.ClientID IN (")) Then
                        fs_QueryString = fs_QueryString.Replace("TransactionTable.ClientID IN (", "TransactionTable.ClientID NOT IN (")
                        fs_QueryString = fs_QueryString.Replace("TransactionTable.ClientID IN (", "TransactionTable.ClientID NOT IN (")
                        fs_QueryString = fs_QueryString.Replace(" = False", "")
                        fs_QueryString = fs_QueryString.Replace("""", "'")
                    End If
                End If

                ' With aging on, the formula's "(@Age > n )" condition is replaced by (1=1) and
                ' aging is tested per invoice instead. The text must match what PrvPrnReport
                ' wrote: aging 30 gives "(@Age > 30 )" with a space before the closing
                ' parenthesis.
                If fs_QueryString.Contains("@Age >") Then
                    If fs_QueryString.Contains("(@Age > " & CDec(txtAging.Text) & " )") Then
                        fs_QueryString = fs_QueryString.Replace("(@Age > " & CDec(txtAging.Text) & " )", "(1=1)")
                    End If

                    If fs_QueryString <> "" Then
                        fs_QueryString = " WHERE " & fs_QueryString
                    End If
                    ' Grouping by invoice number and client gives one row per invoice, and
                    ' DISTINCT then collapses those rows to one per client.
                    fs_QueryString = "SELECT DISTINCT MAX(TransactionTable.ClientID) FROM (TransactionTable INNER JOIN Project ON TransactionTable.ProjectID=Project.ProjectID) INNER JOIN Client ON Client.ClientID=TransactionTable.ClientID  " & fs_QueryString & " GROUP BY TransactionInvNum,TransactionTable.ClientID "
                    If UCase(Session("gs_DataProvider")) = "JET" Then
                        ' An invoice qualifies when it has no payments summed, or still has an
                        ' unpaid amount, and its oldest invoice date is at least txtAging days
                        ' ago. JET uses DATE() and other providers use GETDATE().
                        fs_SelectString = "HAVING (ISNULL(sum(TransactionInvBillAmt)-sum(TransactionPayAmtApplied)) Or sum(TransactionInvBillAmt)-sum(TransactionPayAmtApplied)>0) And max(DATE()-Invoicedate)>=" & CDbl(txtAging.Text) ' max is added as the invoicedate is grouped with TransactionInvNum
                    Else
                        fs_SelectString = "HAVING ((sum(TransactionInvBillAmt) > 0) AND (sum(TransactionPayAmtApplied) IS NULL)) Or (sum(TransactionInvBillAmt)-sum(TransactionPayAmtApplied)>0) And max(GETDATE()-Invoicedate)>=" & CDbl(txtAging.Text) ' max is added as the invoicedate is grouped with TransactionInvNum
                    End If
                    ' Tells the balance block below that a HAVING clause already exists, so it
                    ' must append with AND.
                    fb_GrouByDocID = True
                Else
                    ' Without aging, the WHERE text is used directly on a plain distinct client
                    ' query.
                    If (fs_QueryString <> "") Then
                        fs_QueryString = " WHERE " & fs_QueryString
                    End If
                    fs_QueryString = "SELECT DISTINCT TransactionTable.ClientID FROM (TransactionTable INNER JOIN Project ON TransactionTable.ProjectID=Project.ProjectID) INNER JOIN Client ON Client.ClientID=TransactionTable.ClientID  " & fs_QueryString
                End If
            ElseIf fb_UseBalance = False Then
                fs_QueryString = "SELECT DISTINCT TransactionTable.ClientID FROM (TransactionTable INNER JOIN Project ON TransactionTable.ProjectID=Project.ProjectID) INNER JOIN Client ON Client.ClientID=TransactionTable.ClientID  "
            End If

            ' Adds the outstanding-balance test per invoice. For example, a balance of 100 with no
            ' aging produces "...GROUP BY TransactionInvNum,TransactionTable.ClientID
            ' HAVING(SUM(...InvBillAmt) - SUM(...PayAmtApplied) > 100)".
            If fb_UseBalance = True Then
                If (fb_GrouByDocID) Then
                    fs_SelectString = fs_SelectString & " AND "
                Else
                    fs_QueryString = "SELECT DISTINCT MAX(TransactionTable.ClientID) FROM (TransactionTable INNER JOIN Project ON TransactionTable.ProjectID=Project.ProjectID) INNER JOIN Client ON Client.ClientID=TransactionTable.ClientID  " & fs_QueryString & " GROUP BY TransactionInvNum,TransactionTable.ClientID "
                    fs_SelectString = fs_SelectString & "HAVING"
                End If

                fs_SelectString = fs_SelectString & "(SUM(TransactionTable.TransactionInvBillAmt) - SUM(TransactionTable.TransactionPayAmtApplied) > " & CDbl(txtBalance.Text) & ")"

            End If
            ff_MakeSQLforClientList = fs_QueryString + fs_SelectString
        Catch fExcp As Exception

        End Try


    End Function
    ''' <summary>
    ''' Produces the same Date(yyyy,MM,dd) text PrvPrnReport writes into the formula, wrapped as
    ''' "(Date(...) )", so ff_MakeSQLforClientList can find it by plain string replace. Any change
    ''' to either format must be made in both places.
    ''' </summary>
    Private Function fp_CrystalDate(ByVal pDate As DateTime)
        Try

            fp_CrystalDate = "(Date(" & Format(pDate, "yyyy,MM,dd") & ") )"
        Catch
        End Try
    End Function
    ''' <summary>
    ''' Decides whether the project picker lists every project or only those assigned to the user.
    ''' The result is stored in ViewState("giSTMT_SkipEmployeeControl"). The supervisor, or any user
    ''' when security is off, returns early and always gets the full list.
    ''' </summary>
    Private Sub fp_SetSecurity()

        If (Session("gs_UserID").Trim().ToUpper = "SUPERVISOR" Or Session("gb_SecurityOn") = False) Then
            Return
        End If

        ' Users without the MainSecurity_BR right get the permission message, and the response
        ' ends here.
        If Not CBool(Session("MainSecurity_BR")) Then
            MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If

        Try
            ' With fewer than 5 paid users the per-employee restriction is skipped. Otherwise
            ' security setting 17, 12, 13 decides. Any exception also skips the restriction.
            If TimeLockRegLic.gvi_NumOfPaidUsers < 5 Then
                ViewState("giSTMT_SkipEmployeeControl") = True
            Else
                If gf_GetSingleSecuritySetting(17, 12, 13) = True Then
                    ViewState("giSTMT_SkipEmployeeControl") = True
                Else
                    ViewState("giSTMT_SkipEmployeeControl") = False
                End If
            End If
        Catch
            ViewState("giSTMT_SkipEmployeeControl") = True
        End Try

    End Sub
    ''' <summary>
    ''' Swaps the words Client and Project in captions for the session's custom labels. For example,
    ''' with the label Customer, every "Client" in a caption becomes "Customer". It runs on the
    ''' first load only.
    ''' </summary>
    Private Sub fp_SetCustomLabels()
        StatementType.Items(0).Text = StatementType.Items(0).Text.Replace("Client", Session("Client_CustomLabel"))
        Basic_AllClients.Items(0).Text = Basic_AllClients.Items(0).Text.Replace("Client", Session("Client_CustomLabel"))
        ChkActiveClients.Text = ChkActiveClients.Text.Replace("Client", Session("Client_CustomLabel"))
        ChkInActiveClients.Text = ChkInActiveClients.Text.Replace("Client", Session("Client_CustomLabel"))

        StatementType.Items(1).Text = StatementType.Items(1).Text.Replace("Project", Session("gs_Project_CusLabels_0"))
        Basic_AllProjects.Items(0).Text = Basic_AllProjects.Items(0).Text.Replace("Project", Session("gs_Project_CusLabels_0"))
        ChkActiveProjects.Text = ChkActiveProjects.Text.Replace("Project", Session("gs_Project_CusLabels_0"))
        ChkInActiveProjects.Text = ChkInActiveProjects.Text.Replace("Project", Session("gs_Project_CusLabels_0"))

        Groups_AllClients.Items(0).Text = Groups_AllClients.Items(0).Text.Replace("Client", Session("Client_CustomLabel"))
        Groups_AllProjects.Items(0).Text = Groups_AllProjects.Items(0).Text.Replace("Project", Session("gs_Project_CusLabels_0"))


        chkExclude.Text = chkExclude.Text.Replace("Client", Session("Client_CustomLabel"))
    End Sub
    ''' <summary>
    ''' Builds the statement template list shown in gridStatementTypes. It starts with five built-in
    ''' layouts, then adds report paths stored in BQSTable under the REPORTS_* statement keys and
    ''' REPORTS_CUSTOM_STATEMENT* entries. The table is kept in ViewState for later template
    ''' additions and duplicate checks.
    ''' </summary>
    Private Sub fp_StatementTemplates()

        Dim fdr_Row As DataRow
        Dim fdt_Statements As New DataTable
        fdt_Statements.Columns.Add("FriendlyName")
        fdt_Statements.Columns.Add("FileName")
        Dim _Index As Short
        Dim i As Integer
        Dim fs_ReportPaths(,) As String = {
                               {"Project Statement - Outstanding Invoices", "Statement(by project).rpt"},
                               {"Project Statement - Full Detail", "Statement(by project) Complete.rpt"},
                               {"Outstanding Invoices by Project", "Statement(by client).rpt"},
                               {"Client Statement by Project - Full Detail", "Statement(by client) Complete.rpt"},
                               {"Client Statement - Full Detail", "Statement(detail).rpt"}
                              }
        Dim fb_duplicate As Boolean
        Dim fdt_BQSTable As New DataTable
        Dim fs_SQL As String
        Dim fs_SessionStatements As String = ""


        For _Index = 0 To fs_ReportPaths.GetUpperBound(0)
            fdr_Row = fdt_Statements.NewRow
            fdr_Row(0) = fs_ReportPaths(_Index, 0)
            fdr_Row(1) = fs_ReportPaths(_Index, 1)
            fdt_Statements.Rows.Add(fdr_Row)
        Next

        fs_SQL = "SELECT ParamName,ParamValue FROM BQSTable WHERE "
        fs_SQL &= "ParamName='REPORTS_HOURLYST' OR "
        fs_SQL &= "ParamName='REPORTS_MANUALST' OR "
        fs_SQL &= "ParamName='REPORTS_MARKETINGST' OR "
        fs_SQL &= "ParamName='REPORTS_OVERHEADST' OR "
        fs_SQL &= "ParamName='REPORTS_PERCENTAGEST' OR "
        fs_SQL &= "ParamName='REPORTS_RECURRINGST' OR "
        fs_SQL &= "ParamName='REPORTS_RNTEST' OR "
        fs_SQL &= "ParamName='REPORTS_FIXEDST' OR "
        fs_SQL &= "ParamName='REPORTS_HNTEST' OR "
        ' LIKE with % picks up every numbered custom entry that fp_AddStatementTemplate inserts,
        ' such as REPORTS_CUSTOM_STATEMENT1 and REPORTS_CUSTOM_STATEMENT2.
        fs_SQL &= "ParamName LIKE " & "'REPORTS_CUSTOM_STATEMENT%'"
        fdt_BQSTable = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), fs_SQL, 0, 0, 0, True)


        For _Index = 0 To fdt_BQSTable.Rows.Count - 1
            For i = 0 To fdt_Statements.Rows.Count - 1
                fb_duplicate = False
                ' Compares only the file name after the last backslash with the FileName column.
                ' For example, a stored "...\Billing\Statement(detail).rpt" matches the built-in
                ' "Statement(detail).rpt" and is not added again. Exit For keeps fb_duplicate True
                ' once a match is found.
                If fdt_BQSTable.Rows(_Index)(1).ToString.Substring(fdt_BQSTable.Rows(_Index)(1).ToString.LastIndexOf("\") + 1) = fdt_Statements.Rows(i)(1) Then
                    fb_duplicate = True
                    Exit For
                End If
            Next
            If fb_duplicate = False Then
                fdr_Row = fdt_Statements.NewRow
                ' Stored templates show their file name as FriendlyName but keep the full stored
                ' path in FileName.
                fdr_Row(0) = fdt_BQSTable.Rows(_Index)(1).ToString.Substring(fdt_BQSTable.Rows(_Index)(1).ToString.LastIndexOf("\") + 1)
                fdr_Row(1) = fdt_BQSTable.Rows(_Index)(1).ToString
                fdt_Statements.Rows.Add(fdr_Row)
            End If
        Next

        ViewState("dtTemp_Statements") = fdt_Statements

        fs_SessionStatements = Session("ReportsPath") & "\Billing"

        ' Until a grid row is picked, the default custom path is the Billing folder itself.
        ' gridStatementTypes_SelectedIndexChanged later appends the chosen report name.
        ViewState("ls_ReportFilePath_Default") = fs_SessionStatements

        gridStatementTypes.DataSource = fdt_Statements
        gridStatementTypes.DataBind()


    End Sub
    ''' <summary>
    ''' Switches between the Basic tab (clients, projects, managers) and the Groups tab (client
    ''' groups, project groups) based on the clicked LinkButton's text. Hidden controls keep their
    ''' selections, and PrvPrnReport reads both tabs regardless of visibility, so filters set on
    ''' both tabs apply together.
    ''' </summary>
    Public Sub fp_ShowHideControls(Optional ByVal sender As Object = "")
        If CType(sender, LinkButton).Text = "Basic" Then
            Groups_AllClients.Visible = False
            txtDiscrete4.Visible = False
            imgtxtDiscrete4.Visible = False
            Groups_AllProjects.Visible = False
            txtDiscrete5.Visible = False
            imgtxtDiscrete5.Visible = False
            pnlBasic.CssClass = "BQTabElementInsideSelected"
            pnlGroups.CssClass = "BQTabElementInside"

            Basic_AllClients.Visible = True
            txtDiscrete1.Visible = True
            imgtxtDiscrete1.Visible = True
            Basic_AllProjects.Visible = True
            txtDiscrete2.Visible = True
            imgtxtDiscrete2.Visible = True
            Basic_AllManagers.Visible = True
            txtDiscrete3.Visible = True
            imgtxtDiscrete3.Visible = True
        Else
            Basic_AllClients.Visible = False
            txtDiscrete1.Visible = False
            imgtxtDiscrete1.Visible = False
            Basic_AllProjects.Visible = False
            txtDiscrete2.Visible = False
            imgtxtDiscrete2.Visible = False
            pnlGroups.CssClass = "BQTabElementInsideSelected"
            pnlBasic.CssClass = "BQTabElementInside"

            Basic_AllManagers.Visible = False
            txtDiscrete3.Visible = False
            imgtxtDiscrete3.Visible = False
            Groups_AllClients.Visible = True
            txtDiscrete4.Visible = True
            imgtxtDiscrete4.Visible = True
            Groups_AllProjects.Visible = True
            txtDiscrete5.Visible = True
            imgtxtDiscrete5.Visible = True
        End If
    End Sub
    ''' <summary>
    ''' Builds the Crystal record selection formula from every filter on the form, joining
    ''' conditions with AND, and builds a separate group selection for the balance test. With
    ''' pGetFilterOnly it hands back the formula, dates and group selection without printing.
    ''' Otherwise it prints in "PV" mode and opens the report viewer window. Validation failures
    ''' show an alert and exit, leaving the ByRef outputs as they were passed.
    ''' </summary>
    Private Sub PrvPrnReport(ByVal PrvPrn As String, Optional ByRef pGetFilterOnly As Boolean = False, Optional ByRef pSQLFilter As String = "", Optional ByRef pDateFrom As DateTime = Nothing, Optional ByRef pDateTo As DateTime = Nothing, Optional ByRef pGroupSel As String = "")

        Dim fds_Temp As DataSet
        Dim sCrtlNam As String
        Dim sInternalQuery As String
        Dim sSortOrder As String
        Dim sfinalReportName As String
        Dim sReportFileName As String
        Dim lsSelFormula(10) As String
        Dim lsSubCaptions(10) As String
        Dim ReportCriteria_temp As String
        Dim fi_FormulaCount As Int16

        Dim fs_FromDate As String
        Dim fs_ToDate As String


        ReportCriteria_temp = ""

        ' Placeholders take the form {?PARAM1} to {?PARAM5}. ff_MakeSQLforClientList searches for
        ' these exact texts, so their spelling and spacing must stay in step.
        sCrtlNam = "{?PARAM"
        sSortOrder = ""
        sfinalReportName = ""
        sReportFileName = ""
        fi_FormulaCount = 0

        ' A custom statement type needs a template before anything else is built.
        If StatementType.SelectedValue = "optCustomStat" And cmbTemplates.Text = "" Then
            Alert.Show("Please select a report and then click Print", "alert")
            Exit Sub
        End If

        'Dates

        If (Not InvoiceDateFilters.Items(0).Selected) Then
            ' Item 0 means no date rule. Item 1 is a single statement date used as an upper bound
            ' on the invoice date, and the remaining choice is a from/to range. Both bounds are
            ' written as Crystal Date(year,month,day) calls.
            If InvoiceDateFilters.Items(1).Selected Then
                If Not IsDate(cmbStatDate.Text) Then
                    Alert.Show("Please enter a valid date", "alert")
                    Exit Sub
                End If
                fs_ToDate = "Date(" & Format(CDate(cmbStatDate.Text.Trim), "yyyy,MM,dd") & ") "

                ReportCriteria_temp = "({TransactionTable.InvoiceDate} <=(" & fs_ToDate & "))"
                If (pGetFilterOnly) Then
                    ' Only in filter-only mode are the dates handed back, so
                    ' ff_MakeSQLforClientList can find the Date(...) text and build its
                    ' description.
                    pDateTo = Format(cmbStatDate.Text.Trim, "yyyy,MM,dd")
                End If
            Else
                If Not IsDate(dateFrom1.Text) Then
                    Alert.Show("Please enter a valid From: date", "alert")
                    Exit Sub
                End If

                If Not IsDate(dateTo1.Text) Then
                    Alert.Show("Please enter a valid To: date", "alert")
                    Exit Sub
                End If
                fs_FromDate = "Date(" & Format(CDate(dateFrom1.Text), "yyyy,MM,dd") & ") "
                fs_ToDate = "Date(" & Format(CDate(dateTo1.Text), "yyyy,MM,dd") & ") "

                ReportCriteria_temp = "({TransactionTable.InvoiceDate} >=(" & fs_FromDate & ") AND {TransactionTable.InvoiceDate} <=(" & fs_ToDate & "))"
                If (pGetFilterOnly) Then
                    pDateFrom = Format(CDate(dateFrom1.Text), "yyyy,MM,dd")
                    pDateTo = Format(CDate(dateTo1.Text), "yyyy,MM,dd")
                End If
            End If

        End If

        ''Categories
        If Basic_AllClients.Items(1).Selected And txtDiscrete1.Text <> "Select Items" Then
            ' "Select Items" in the text box means nothing is checked. fp_FinalizeSelection sets
            ' that text when no rows are selected and "n Items Selected" otherwise. The first
            ' condition is written without a leading AND, and each later one is prefixed with it.
            If ReportCriteria_temp <> "" Then
                ReportCriteria_temp = ReportCriteria_temp + " AND ({TransactionTable.ClientID} IN " & sCrtlNam & "1})"
            Else
                ReportCriteria_temp = ReportCriteria_temp + "({TransactionTable.ClientID} IN " & sCrtlNam & "1})"
            End If
        End If
        If Basic_AllProjects.Items(1).Selected And txtDiscrete2.Text <> "Select Items" Then
            If ReportCriteria_temp <> "" Then
                ReportCriteria_temp = ReportCriteria_temp + " AND ({TransactionTable.ProjectID} IN " & sCrtlNam & "2})"
            Else
                ReportCriteria_temp = ReportCriteria_temp + "({TransactionTable.ProjectID} IN " & sCrtlNam & "2})"
            End If
        End If

        If Basic_AllManagers.Items(1).Selected And txtDiscrete3.Text <> "Select Items" Then
            If ReportCriteria_temp <> "" Then
                ReportCriteria_temp = ReportCriteria_temp + " AND ({Project.EmployeeID} IN " & sCrtlNam & "3})"
            Else
                ReportCriteria_temp = ReportCriteria_temp + "({Project.EmployeeID} IN " & sCrtlNam & "3})"
            End If
        End If

        ' sInternalQuery becomes the group selection formula. It is kept apart from
        ' ReportCriteria_temp because it sums values per invoice group.
        sInternalQuery = ""

        If chkBalanceCheck.Checked Then
            ' The balance text is brought to the local decimal separator. An empty box or a lone
            ' separator becomes "0" plus the separator plus "00". CInt then rounds, so an entry
            ' such as 0.40 rounds to 0 and adds no condition, while 150 adds "> 150".
            txtBalance.Text = txtBalance.Text.Replace(".", gs_DecimalSeperator)
            If txtBalance.Text = gs_DecimalSeperator OrElse txtBalance.Text = "0.00" OrElse txtBalance.Text = "" Then
                txtBalance.Text = "0" & gs_DecimalSeperator & "00"
            End If
            If CInt(txtBalance.Text) <> 0 Then
                If (sInternalQuery <> "") Then
                    sInternalQuery = sInternalQuery & " AND (sum({@InvBillAmtMinusRetainage},{TransactionTable.TransactionInvNum}) - sum({TransactionTable.TransactionPayAmtApplied},{TransactionTable.TransactionInvNum}) > " & CDbl(txtBalance.Text) & ")"
                Else
                    sInternalQuery = sInternalQuery & "(sum({@InvBillAmtMinusRetainage},{TransactionTable.TransactionInvNum}) - sum({TransactionTable.TransactionPayAmtApplied},{TransactionTable.TransactionInvNum}) > " & CDbl(txtBalance.Text) & ")"
                End If
            End If
            ' pGroupSel is only written when the balance box is checked. fp_EmailStatements passes
            ' it on as the group selection for each email.
            pGroupSel = sInternalQuery
        End If


        If chkAging.Checked Then
            ' An empty aging box defaults to 30 days. The condition "({@Age} > 30 )" keeps a space
            ' before the closing parenthesis, which ff_MakeSQLforClientList relies on when it
            ' replaces the condition.
            If txtAging.Text = gs_DecimalSeperator Or txtAging.Text = "" Then txtAging.Text = "30"
            If ReportCriteria_temp <> "" Then
                ReportCriteria_temp = ReportCriteria_temp + " AND ({@Age} > " & CInt(txtAging.Text) & " )"
            Else
                ReportCriteria_temp = ReportCriteria_temp + "({@Age} > " & CInt(txtAging.Text) & " )"
            End If

        End If
        ' The CheckedChanged handlers below uncheck the opposite box, so on a normal postback at
        ' most one status condition is added per entity.
        If ChkInActiveClients.Checked Then
            If ReportCriteria_temp <> "" Then
                ReportCriteria_temp &= " AND (ucase({Client.Status})='INACTIVE')"
            Else
                ReportCriteria_temp &= "(ucase({Client.Status})='INACTIVE')"
            End If
        End If

        'ActiveClients
        If ChkActiveClients.Checked Then
            If ReportCriteria_temp <> "" Then
                ReportCriteria_temp &= " AND (ucase({Client.Status})='ACTIVE')"
            Else
                ReportCriteria_temp &= "(ucase({Client.Status})='ACTIVE')"
            End If
        End If

        'InActiveProjects
        If ChkInActiveProjects.Checked Then
            If ReportCriteria_temp <> "" Then
                ReportCriteria_temp &= " AND (ucase({Project.ProjectStatus})='INACTIVE')"
            Else
                ReportCriteria_temp &= "(ucase({Project.ProjectStatus})='INACTIVE')"
            End If
        End If

        'ActiveProjects
        If ChkActiveProjects.Checked Then
            If ReportCriteria_temp <> "" Then
                ReportCriteria_temp &= " AND (ucase({Project.ProjectStatus})='ACTIVE')"
            Else
                ReportCriteria_temp &= "(ucase({Project.ProjectStatus})='ACTIVE')"
            End If
        End If

        ' Same report file rules as fp_EmailStatements. Both places must change together.
        If StatementType.Items(0).Selected Then
            sReportFileName = Session("ReportsPath") & "\Billing" & "\" & "Statement(by Client).rpt"
        ElseIf StatementType.Items(1).Selected Then
            sReportFileName = Session("ReportsPath") & "\Billing" & "\" & "Statement(by Project).rpt"
        Else
            '--------------- This is done as the event for cmbTemplates is not fired but server side date change happens on index change -------------
            If cmbTemplates.Text = "" Then
                cmbTemplates.Text = gridStatementTypes.Items(0).Cells(1).Text
            Else
                '-------------------------

                If (ViewState("ls_ReportFilePath_Add") = Nothing) Then
                    sReportFileName = ViewState("ls_ReportFilePath_Default")
                Else
                    sReportFileName = ViewState("ls_ReportFilePath_Add")
                End If
            End If
        End If

        ' Selected groups are first expanded into member IDs (tables _SelectItem10 and
        ' _SelectItem11). Then a placeholder is added that ff_MakeSQLforClientList, or the report
        ' binding through fds_Temp, resolves.
        If Groups_AllClients.Items(1).Selected Or Groups_AllProjects.Items(1).Selected Then
            If Groups_AllClients.Items(1).Selected Then
                If txtDiscrete4.Text <> "Select Items" Then
                    fp_MakeGroupDiscreteDataTable("4")
                    If ReportCriteria_temp <> "" Then
                        ReportCriteria_temp = ReportCriteria_temp + " AND ({TransactionTable.ClientID} IN " & sCrtlNam & "4})"
                    Else
                        ReportCriteria_temp = ReportCriteria_temp + "({TransactionTable.ClientID} IN " & sCrtlNam & "4})"
                    End If
                End If
            End If
            If Groups_AllProjects.Items(1).Selected Then
                If txtDiscrete5.Text <> "Select Items" Then
                    fp_MakeGroupDiscreteDataTable("5")
                    If ReportCriteria_temp <> "" Then
                        ReportCriteria_temp = ReportCriteria_temp + " AND ({TransactionTable.ProjectID} IN " & sCrtlNam & "5})"
                    Else
                        ReportCriteria_temp = ReportCriteria_temp + "({TransactionTable.ProjectID} IN " & sCrtlNam & "5})"
                    End If
                End If
            End If
        End If

        ' Leaves out every client that has an invoice dated inside the exclusion range. When no
        ' range is typed, the range comes from the shortcut list.
        If chkExclude.Checked Then
            Dim sClientList As String = ""
            Dim sSQL As String = ""

            If dateFrom_EX.Text = "" Then
                ' If date range is not selected use default range
                Dim startDate As DateTime
                Dim endDate As DateTime

                gp_selStaticDate(cmbDateShortCuts1.SelectedItem.Text, startDate, endDate)
                dateFrom_EX.Text = startDate
                dateTo_EX.Text = endDate
            End If

            sSQL = "SELECT DISTINCT ClientID FROM TransactionTable WHERE "
            ' Only the "SQL" provider gets quoted date literals. Any other provider gets #...#
            ' literals.
            If Session("gs_DataProvider").ToString.ToUpper = "SQL" Then
                sSQL &= "(InvoiceDate BETWEEN '" & MakeUSDATE(CDate(dateFrom_EX.Text), False) & "' AND '" & MakeUSDATE(CDate(dateTo_EX.Text), False) & "');"
            Else
                sSQL &= "(InvoiceDate BETWEEN #" & MakeUSDATE(CDate(dateFrom_EX.Text), False) & "# AND #" & MakeUSDATE(CDate(dateTo_EX.Text), False) & "#);"
            End If

            Dim ClientRows As DataTable
            ' Check if records exist
            ClientRows = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), sSQL, 0, 0, 0, True)
            If Not (ClientRows Is Nothing) Then
                If ClientRows.Rows.Count > 0 Then
                    Dim i As Integer
                    For i = 0 To ClientRows.Rows.Count - 1
                        If sClientList = "" Then

                            ' Chr(34) is a double quote, so the list reads like "C01", "C02". It
                            ' is written inside square brackets as a Crystal array and compared
                            ' with = False to mean "not in". For example:
                            ' ({TransactionTable.ClientID} IN ["C01", "C02"]) = False.
                            sClientList = Chr(34) & ClientRows.Rows(i)(0) & Chr(34)
                        Else
                            sClientList += ", " & Chr(34) & ClientRows.Rows(i)(0) & Chr(34)
                        End If
                    Next
                End If
            End If

            If sClientList <> "" Then
                If ReportCriteria_temp <> "" Then
                    ReportCriteria_temp = ReportCriteria_temp & "AND ({TransactionTable.ClientID} IN [" & sClientList & "]) = False "
                Else
                    ReportCriteria_temp = "({TransactionTable.ClientID} IN [" & sClientList & "]) = False "
                End If
            End If

        End If

        ' Works on a copy, so the session tables keep every row with its checkmark for the next
        ' time the pop-up opens. In the copy each selection table is replaced, under the same
        ' name, by only its checked rows.
        If (Session("fDs_Filters") IsNot Nothing) Then
            fds_Temp = CType(Session("fDs_Filters"), System.Data.DataSet).Copy
            Dim v As DataView
            If CType(Session("fDs_Filters"), System.Data.DataSet).Tables("_SelectItem1") IsNot Nothing Then
                v = fds_Temp.Tables("_SelectItem1").DefaultView
                v.RowFilter = "Sel <> 0"
                fds_Temp.Tables.Remove("_SelectItem1")
                fds_Temp.Tables.Add(v.ToTable("_SelectItem1"))
            End If
            If CType(Session("fDs_Filters"), System.Data.DataSet).Tables("_SelectItem2") IsNot Nothing Then
                v = fds_Temp.Tables("_SelectItem2").DefaultView
                v.RowFilter = "Sel <> 0"
                fds_Temp.Tables.Remove("_SelectItem2")
                fds_Temp.Tables.Add(v.ToTable("_SelectItem2"))
            End If
            If CType(Session("fDs_Filters"), System.Data.DataSet).Tables("_SelectItem3") IsNot Nothing Then
                v = fds_Temp.Tables("_SelectItem3").DefaultView
                v.RowFilter = "Sel <> 0"
                fds_Temp.Tables.Remove("_SelectItem3")
                fds_Temp.Tables.Add(v.ToTable("_SelectItem3"))
            End If

            If CType(Session("fDs_Filters"), System.Data.DataSet).Tables("_SelectItem10") IsNot Nothing Then
                v = fds_Temp.Tables("_SelectItem10").DefaultView
                v.RowFilter = "Sel <> 0"
                fds_Temp.Tables.Remove("_SelectItem10")
                fds_Temp.Tables.Add(v.ToTable("_SelectItem10"))
                ' When group members were expanded, the group table itself is dropped from the
                ' copy, so only the member table goes to the report.
                If CType(Session("fDs_Filters"), System.Data.DataSet).Tables("_SelectItem4") IsNot Nothing Then
                    fds_Temp.Tables.Remove("_SelectItem4")
                End If
            End If
            If CType(Session("fDs_Filters"), System.Data.DataSet).Tables("_SelectItem11") IsNot Nothing Then
                v = fds_Temp.Tables("_SelectItem11").DefaultView
                v.RowFilter = "Sel <> 0"
                fds_Temp.Tables.Remove("_SelectItem11")
                fds_Temp.Tables.Add(v.ToTable("_SelectItem11"))
                If CType(Session("fDs_Filters"), System.Data.DataSet).Tables("_SelectItem5") IsNot Nothing Then
                    fds_Temp.Tables.Remove("_SelectItem5")
                End If
            End If

        End If

        ' Filter-only callers get the formula here, before the message, file name and print steps.
        If pGetFilterOnly Then
            pSQLFilter = ReportCriteria_temp
            Exit Sub
            ' Print the report
        Else
            Try

                Dim message As String


                ' A typed message becomes the single formula value MESSAGE_ON_STATEMENT, wrapped
                ' in double quotes with CR/LF pairs removed. For example, Thank you becomes "Thank
                ' you".
                If txtMessageonStatement.Text.Trim() <> "" Then
                    fi_FormulaCount = 1
                    lsSelFormula(0) = "MESSAGE_ON_STATEMENT"
                    message = txtMessageonStatement.Text.Trim()
                    message = """" & message & """"
                    lsSubCaptions(0) = message.Replace(vbCrLf, "")
                End If

                ' The window name is the report file name with spaces, parentheses, hyphens,
                ' commas, & and + removed. For example, "Statement(by Client)" gives
                ' "StatementbyClient", so each layout opens in its own named window.
                sfinalReportName = Path.GetFileNameWithoutExtension(sReportFileName)
                sSortOrder = sfinalReportName
                sSortOrder = Replace(sSortOrder, " ", "")
                sSortOrder = Replace(sSortOrder, "(", "")
                sSortOrder = Replace(sSortOrder, ")", "")
                sSortOrder = Replace(sSortOrder, "-", "")
                sSortOrder = Replace(sSortOrder, ",", "")
                sSortOrder = Replace(sSortOrder, "-", "")
                sSortOrder = Replace(sSortOrder, "&", "")
                sSortOrder = Replace(sSortOrder, "+", "")
                sfinalReportName = "PV"


                ' Print using New Reportcenter
                Dim v_reporttitle As String
                Dim v_reportheader As String
                Dim v_filtersperformed As String

                Dim libRet As String
                Dim xmlfilepath As String = ""

                v_reporttitle = ""
                v_reportheader = ""
                v_filtersperformed = ""


                ' The report is prepared with the formula, the message formula, the filtered
                ' DataSet copy and the balance group selection. Nothing is shown until the viewer
                ' page opens.
                libRet = mdlReports.gp_PrintReportNET(sfinalReportName, sReportFileName, ReportCriteria_temp, fi_FormulaCount, lsSelFormula, lsSubCaptions, v_filtersperformed, True, v_reporttitle, False, fds_Temp, sInternalQuery, False, False, "", Nothing, v_reportheader, xmlfilepath)

                ' An empty return opens the report viewer. "False" shows nothing. Any other text
                ' is shown as an alert, encoded with JavaScriptStringEncode so quotes in the
                ' message cannot break the script literal.
                If libRet <> "" Then

                    If libRet <> "False" Then

                        Page.ClientScript.RegisterClientScriptBlock(GetType(Billing_Statements), "Alert Message", "<script language=Javascript> alert('" & System.Web.HttpUtility.JavaScriptStringEncode(libRet) & "' ); </script>")
                    End If

                Else
                    Page.ClientScript.RegisterClientScriptBlock(GetType(Billing_Statements), "MyWin", "<script language=Javascript> var RptWnd=window.open('../ReportCenter/Report_View.aspx','" & sSortOrder & "','status=0,top=20,left=70,toolbar=0,height=800,scrollbars=1,resizable=1, width=900');RptWnd.focus();</script>")

                End If
            Catch ExcpErr As Exception
                gp_ExceptionHandler(ExcpErr)
            Finally

            End Try
        End If
    End Sub

    ''' <summary>
    ''' Adds the template named in cmbTemplates, a path relative to the Reports root, to the list.
    ''' The path is kept only if it resolves inside that root and
    ''' fp_CheckStatementReportCompatibility accepts it. An accepted file is appended to the
    ''' ViewState table and saved in BQSTable as the next numbered REPORTS_CUSTOM_STATEMENT entry.
    ''' </summary>
    Public Sub fp_AddStatementTemplate()
        Try
            Dim fs_ReportFilePath As String = ""
            Dim fdt_Statements As New DataTable
            Dim fdr_Row As DataRow
            Dim fb_Save As Boolean
            Dim fs_ReturnValue As String
            Dim fs_SQL As String


            fs_ReportFilePath = Session("ReportsPath") & "\" & cmbTemplates.Text
            ' Rejects relative paths that climb out of the Reports root, such as "..\other\x.rpt".
            ' The box is cleared so the rejected name is not printed.
            If Not ff_IsInsideFolder(Session("ReportsPath") & "", fs_ReportFilePath) Then
                Alert.Show("This report file is not compatible with the Statements Screen." & "Please choose another template.", "alert")
                cmbTemplates.Text = ""
                Exit Sub
            End If
            ViewState("ls_ReportFilePath_Add") = fs_ReportFilePath
            'Statement Type Check - Compatibility check
            fb_Save = fp_CheckStatementReportCompatibility(fs_ReportFilePath)

            'Update report, if no duplicates found
            If fb_Save = True Then
                ' The DataTable read from ViewState is the same object ViewState holds, so the row
                ' added here is saved with the page state.
                fdt_Statements = ViewState("dtTemp_Statements")

                fdr_Row = fdt_Statements.NewRow
                fdr_Row(0) = System.IO.Path.GetFileName(fs_ReportFilePath)
                fdr_Row(1) = System.IO.Path.GetFileName(fs_ReportFilePath)

                fdt_Statements.Rows.Add(fdr_Row)


                fs_SQL = "SELECT Count(*) FROM BQSTable WHERE ParamName LIKE 'REPORTS_CUSTOM_STATEMENT%';"
                fs_ReturnValue = gf_ExecuteQueryScalar(fs_SQL, CType(Session("cnGlobal"), OleDbConnection))

                ' The new key number is the current count plus one. For example, two existing
                ' custom rows give REPORTS_CUSTOM_STATEMENT3. An empty scalar starts the numbering
                ' at 1.
                If fs_ReturnValue <> "" Then
                    fs_ReturnValue = CInt(fs_ReturnValue) + 1
                Else
                    fs_ReturnValue = 1
                End If

                fs_SQL = "INSERT INTO BQSTable (ParamName,ParamValue) VALUES(?,?);"
                ' OleDb binds ? markers by position and ignores the parameter names, so ParamName
                ' must be added before ParamValue.
                Using fo_Command As New OleDbCommand(fs_SQL, CType(Session("cnGlobal"), OleDbConnection))
                    fo_Command.Parameters.AddWithValue("@ParamName", "REPORTS_CUSTOM_STATEMENT" & fs_ReturnValue)
                    fo_Command.Parameters.AddWithValue("@ParamValue", fs_ReportFilePath)
                    fo_Command.ExecuteNonQuery()
                End Using


                gridStatementTypes.DataSource = fdt_Statements
                gridStatementTypes.DataBind()


            Else
                Exit Sub
            End If


        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' GetFullPath resolves ".." segments before the prefix test. The trailing backslash on the
    ''' base stops a sibling folder that shares the same prefix, such as Reports and ReportsOld,
    ''' from passing. An empty base means the root of the current drive, and the comparison ignores
    ''' case.
    ''' </summary>
    Private Function ff_IsInsideFolder(ByVal pBaseFolder As String, ByVal pFilePath As String) As Boolean
        Dim fs_Base As String = Path.GetFullPath(If(pBaseFolder = "", "\", pBaseFolder)).TrimEnd("\"c) & "\"
        Return Path.GetFullPath(pFilePath).StartsWith(fs_Base, StringComparison.OrdinalIgnoreCase)
    End Function
    ''' <summary>
    ''' Accepts a report only if its database tables include Project, Client, Payment and
    ''' TransactionTable, and its full path does not already equal a FileName in the ViewState
    ''' template table. A report that fails to load lands in the Catch and returns False without an
    ''' alert.
    ''' </summary>
    Private Function fp_CheckStatementReportCompatibility(ByRef pReportFile As String) As Boolean
        Try
            Dim i As Integer
            Dim myReport As New ReportDocument()
            myReport.Load(pReportFile)

            Dim fb_ProjectTable As Boolean
            Dim fb_ClientTable As Boolean
            Dim fb_PaymentTable As Boolean
            Dim fb_TransactionTable As Boolean
            Dim fdt_Temp As DataTable

            For i = 0 To myReport.Database.Tables.Count - 1
                If myReport.Database.Tables(i).Name = "Project" Then fb_ProjectTable = True
                If myReport.Database.Tables(i).Name = "Client" Then fb_ClientTable = True
                If myReport.Database.Tables(i).Name = "Payment" Then fb_PaymentTable = True
                If myReport.Database.Tables(i).Name = "TransactionTable" Then fb_TransactionTable = True
            Next

            If fb_ProjectTable = False Or _
                fb_ClientTable = False Or _
                fb_PaymentTable = False Or _
                fb_TransactionTable = False Then
                Alert.Show("This report file is not compatible with the Statements Screen." & "Please choose another template.", "alert")
                fp_CheckStatementReportCompatibility = False
                cmbTemplates.Text = "" ' If incompatible reset the textbox
                Exit Function
            Else
                fp_CheckStatementReportCompatibility = True
            End If

            'Check for duplicate entries
            If fp_CheckStatementReportCompatibility Then
                fdt_Temp = New DataTable
                fdt_Temp = ViewState("dtTemp_Statements")
                For i = 0 To fdt_Temp.Rows.Count - 1
                    If fdt_Temp.Rows(i)(1) = pReportFile Then
                        ' Chr(92) is a backslash, so the alert text carries the same \n sequence
                        ' the other alerts use for a line break.
                        Alert.Show("This report file is already added to the Statements Screen" + Chr(92) + "n.Please choose another template.", "alert")
                        fp_CheckStatementReportCompatibility = False
                        Exit For
                    Else
                        fp_CheckStatementReportCompatibility = True
                    End If
                Next

            End If

        Catch
            fp_CheckStatementReportCompatibility = False

        End Try
    End Function
    ''' <summary>
    ''' Runs when the pop-up grid closes. It copies each grid row's checkbox into the Sel column of
    ''' the matching session table row, matching by position, since the grid was bound to that table
    ''' in the same order. A row that cannot be written is skipped. The text box then shows the
    ''' checked count, or "Select Items" and the table is dropped so the next opening queries the
    ''' database again.
    ''' </summary>
    Public Sub fp_FinalizeSelection(ByVal Sender As Object)
        Dim i As Integer
        Dim fb_Selected As Boolean
        Dim sender_temp As ImageButton

        sender_temp = CType(Sender, ImageButton)
        ' The case labels compare ClientID to the bare control IDs, which holds only while the
        ' buttons sit outside any naming container that would add a prefix.
        Select Case sender_temp.ClientID
            Case "imgtxtDiscrete1"
                If Session("fDs_Filters") IsNot Nothing Then
                    For i = 0 To gridStatements_PC.Items.Count - 1
                        fb_Selected = CType(gridStatements_PC.Items.Item(i).Cells(0).Controls(1), CheckBox).Checked ' using gridStatements_PC to retrieve the check box in the gridStatements_PC item
                        Try
                            CType(Session("fDs_Filters"), DataSet).Tables("_SelectItem1").Rows(i).Item("Sel") = fb_Selected
                        Catch Exc As Exception
                        End Try
                    Next
                    If CType(Session("fDs_Filters"), DataSet).Tables("_SelectItem1") IsNot Nothing Then
                        Dim fa_SelectedRows() As DataRow
                        fa_SelectedRows = CType(Session("fDs_Filters"), DataSet).Tables("_SelectItem1").Select("Sel <> 0")
                        If fa_SelectedRows.Length > 0 Then
                            txtDiscrete1.Text = fa_SelectedRows.Length & " Items Selected"
                        Else
                            txtDiscrete1.Text = "Select Items"
                            ' If no records are selected and Ok is clicked, it is handled by this block
                            ' This logic is changed, so that the reset datatable is used properly.
                            CType(Session("fDs_Filters"), DataSet).Tables.Remove("_SelectItem1")
                        End If
                    End If
                End If

            Case "imgtxtDiscrete2"
                If Session("fDs_Filters") IsNot Nothing Then
                    For i = 0 To gridStatements_PC.Items.Count - 1
                        fb_Selected = CType(gridStatements_PC.Items.Item(i).Cells(0).Controls(1), CheckBox).Checked ' using gridStatements_PC to retrieve the check box in the gridStatements_PC item
                        Try
                            CType(Session("fDs_Filters"), DataSet).Tables("_SelectItem2").Rows(i).Item("Sel") = fb_Selected
                        Catch Exc As Exception
                        End Try
                    Next
                    If CType(Session("fDs_Filters"), DataSet).Tables("_SelectItem2") IsNot Nothing Then
                        Dim fa_SelectedRows() As DataRow
                        fa_SelectedRows = CType(Session("fDs_Filters"), DataSet).Tables("_SelectItem2").Select("Sel <> 0")
                        If fa_SelectedRows.Length > 0 Then
                            txtDiscrete2.Text = fa_SelectedRows.Length & " Items Selected"
                        Else
                            txtDiscrete2.Text = "Select Items"
                            ' If no records are selected and Ok is clicked, it is handled by this block
                            ' This logic is changed, so that the reset datatable is used properly.
                            CType(Session("fDs_Filters"), DataSet).Tables.Remove("_SelectItem2")
                        End If
                    End If
                End If

            Case "imgtxtDiscrete3"
                If Session("fDs_Filters") IsNot Nothing Then
                    For i = 0 To gridStatements_PC.Items.Count - 1
                        fb_Selected = CType(gridStatements_PC.Items.Item(i).Cells(0).Controls(1), CheckBox).Checked ' using gridStatements_PC to retrieve the check box in the gridStatements_PC item
                        Try
                            CType(Session("fDs_Filters"), DataSet).Tables("_SelectItem3").Rows(i).Item("Sel") = fb_Selected
                        Catch Exc As Exception
                        End Try
                    Next
                    If CType(Session("fDs_Filters"), DataSet).Tables("_SelectItem3") IsNot Nothing Then
                        Dim fa_SelectedRows() As DataRow
                        fa_SelectedRows = CType(Session("fDs_Filters"), DataSet).Tables("_SelectItem3").Select("Sel <> 0")
                        If fa_SelectedRows.Length > 0 Then
                            txtDiscrete3.Text = fa_SelectedRows.Length & " Items Selected"
                        Else
                            txtDiscrete3.Text = "Select Items"
                            ' If no records are selected and Ok is clicked, it is handled by this block
                            ' This logic is changed, so that the reset datatable is used properly.
                            CType(Session("fDs_Filters"), DataSet).Tables.Remove("_SelectItem3")
                        End If
                    End If
                End If

            Case "imgtxtDiscrete4"
                If Session("fDs_Filters") IsNot Nothing Then
                    For i = 0 To gridStatements_PC.Items.Count - 1
                        fb_Selected = CType(gridStatements_PC.Items.Item(i).Cells(0).Controls(1), CheckBox).Checked ' using gridStatements_PC to retrieve the check box in the gridStatements_PC item
                        Try
                            CType(Session("fDs_Filters"), DataSet).Tables("_SelectItem4").Rows(i).Item("Sel") = fb_Selected
                        Catch Exc As Exception
                        End Try
                    Next
                    If CType(Session("fDs_Filters"), DataSet).Tables("_SelectItem4") IsNot Nothing Then
                        Dim fa_SelectedRows() As DataRow
                        fa_SelectedRows = CType(Session("fDs_Filters"), DataSet).Tables("_SelectItem4").Select("Sel <> 0")
                        If fa_SelectedRows.Length > 0 Then
                            txtDiscrete4.Text = fa_SelectedRows.Length & " Items Selected"
                        Else
                            txtDiscrete4.Text = "Select Items"
                            ' If no records are selected and Ok is clicked, it is handled by this block
                            ' This logic is changed, so that the reset datatable is used properly.
                            CType(Session("fDs_Filters"), DataSet).Tables.Remove("_SelectItem4")
                            ' Dropping a client-group selection also drops its expanded member
                            ' table, so PrvPrnReport and ff_MakeSQLforClientList do not see stale
                            ' members.
                            If CType(Session("fDs_Filters"), DataSet).Tables("_SelectItem10") IsNot Nothing Then
                                CType(Session("fDs_Filters"), DataSet).Tables.Remove("_SelectItem10")
                            End If

                        End If
                    End If
                End If

            Case "imgtxtDiscrete5"
                If Session("fDs_Filters") IsNot Nothing Then
                    For i = 0 To gridStatements_PC.Items.Count - 1
                        fb_Selected = CType(gridStatements_PC.Items.Item(i).Cells(0).Controls(1), CheckBox).Checked ' using gridStatements_PC to retrieve the check box in the gridStatements_PC item
                        Try
                            CType(Session("fDs_Filters"), DataSet).Tables("_SelectItem5").Rows(i).Item("Sel") = fb_Selected
                        Catch Exc As Exception
                        End Try
                    Next
                    If CType(Session("fDs_Filters"), DataSet).Tables("_SelectItem5") IsNot Nothing Then
                        Dim fa_SelectedRows() As DataRow
                        fa_SelectedRows = CType(Session("fDs_Filters"), DataSet).Tables("_SelectItem5").Select("Sel <> 0")
                        If fa_SelectedRows.Length > 0 Then
                            txtDiscrete5.Text = fa_SelectedRows.Length & " Items Selected"
                        Else
                            txtDiscrete5.Text = "Select Items"
                            ' If no records are selected and Ok is clicked, it is handled by this block
                            ' This logic is changed, so that the reset datatable is used properly.
                            CType(Session("fDs_Filters"), DataSet).Tables.Remove("_SelectItem5")
                            If CType(Session("fDs_Filters"), DataSet).Tables("_SelectItem11") IsNot Nothing Then
                                CType(Session("fDs_Filters"), DataSet).Tables.Remove("_SelectItem11")
                            End If
                        End If
                    End If
                End If
        End Select


    End Sub
    ''' <summary>
    ''' Moves the pop-up grid panel under the column whose button was clicked: 42px for the client
    ''' and client-group buttons, 296px for the project and project-group buttons, and 555px for the
    ''' manager button.
    ''' </summary>
    Public Sub fp_HandleGridPosition(ByVal Sender As Object)
        Dim fwa_sender As String
        fwa_sender = CType(Sender, Object).ClientID.ToString
        If fwa_sender = "imgtxtDiscrete1" Or fwa_sender = "imgtxtDiscrete4" Then
            Me.PnlStatementType_PC.Style.Add("left", "42px")
        ElseIf fwa_sender = "imgtxtDiscrete2" Or fwa_sender = "imgtxtDiscrete5" Then
            Me.PnlStatementType_PC.Style.Add("left", "296px")
        ElseIf fwa_sender = "imgtxtDiscrete3" Then
            Me.PnlStatementType_PC.Style.Add("left", "555px")
        End If
    End Sub
    ''' <summary>
    ''' Expands the checked client or project groups into their member IDs. The result is stored in
    ''' the session as _SelectItem10 (clients) or _SelectItem11 (projects), and the
    ''' {?PARAM4}/{?PARAM5} conditions filter on it. Each member row gets SEL = -1 so a "Sel
    ''' &lt;&gt; 0" filter keeps it.
    ''' </summary>
    Private Sub fp_MakeGroupDiscreteDataTable(ByRef pFilterNum As String)

        Dim fs_SessionName As String
        Dim fs_TableName As String
        Dim fs_ColumnName As String
        Dim fs_SQL As String
        Dim fs_WhereString As String
        Dim fdr_Row As System.Data.DataRow
        Dim fdv_SelectedRows As System.Data.DataView
        Dim fi_Count As Integer
        Dim fdt_SearchResults As System.Data.DataTable
        Dim fs_TempTableName As String
        Dim fs_ItemType As String

        Try
            fs_SessionName = ""
            fs_TableName = ""
            fs_ColumnName = ""
            fdt_SearchResults = Nothing
            fs_TempTableName = ""
            fs_ItemType = ""

            'Determine the ItemType. Temp table name in the filters dataset.
            Select Case pFilterNum

                Case "4"
                    fs_SessionName = "_SelectItem4"
                    fs_TempTableName = "_SelectItem10"
                    fs_TableName = Session("Client_CustomLabel") & " Group"
                    fs_ItemType = txtDiscrete4.Text

                Case "5"
                    fs_SessionName = "_SelectItem5"
                    fs_TempTableName = "_SelectItem11"
                    fs_TableName = Session("gs_Project_CusLabels_0") & " Group"
                    fs_ItemType = txtDiscrete5.Text

            End Select


            ' Nothing is expanded when no group is checked.
            If (fs_ItemType = "Select Items") Then
                Exit Sub
            End If

            fs_WhereString = ""
            fs_SQL = ""


            'Get the selected rows into a Table object
            Dim fds_Temp As New DataSet
            ' A copy is filtered so the session's group table keeps its unchecked rows.
            fds_Temp = CType(Session("fDs_Filters"), System.Data.DataSet).Copy
            fdv_SelectedRows = fds_Temp.Tables(fs_SessionName).DefaultView
            fdv_SelectedRows.RowFilter = "Sel <> 0"

            Select Case fs_TableName

                Case Session("gs_Project_CusLabels_0") & " Group"
                    fs_SQL = "SELECT ProjectID,-1 AS SEL," & pFilterNum & " AS ComboOrder,0 AS CustomValue,0 As IsNumericValue FROM ProjectGroupDetail WHERE "

                    ' Query to be formed with multiple rows
                    For fi_Count = 0 To fdv_SelectedRows.Count - 1
                        If fi_Count <> 0 Then
                            ' Builds an OR chain of group IDs. For example, groups G1 and G2 give
                            ' "PGID ='G1' OR PGID ='G2' ".
                            fs_WhereString += "OR PGID ='" & fdv_SelectedRows(fi_Count).Item(0) & "' "
                        Else
                            fs_WhereString = "PGID ='" & fdv_SelectedRows(fi_Count).Item(0) & "' "
                        End If
                    Next
                    ' -------------------------------------

                    fs_SQL += fs_WhereString

                    ' Form a temp table with the selected rows with the fixed value.


                    fdt_SearchResults = GetDataTable(fs_SQL)
                    fdt_SearchResults.TableName = fs_TempTableName

                    ' Save the template in the Session
                    If CType(Session("fDs_Filters"), System.Data.DataSet) Is Nothing Then
                        Session("fDs_Filters") = New System.Data.DataSet
                    End If
                    ' If the table is already present then remove it
                    If CType(Session("fDs_Filters"), System.Data.DataSet).Tables(fs_TempTableName) IsNot Nothing Then
                        CType(Session("fDs_Filters"), System.Data.DataSet).Tables.Remove(fs_TempTableName)
                        CType(Session("fDs_Filters"), System.Data.DataSet).Tables.Add(fdt_SearchResults)
                    Else
                        CType(Session("fDs_Filters"), System.Data.DataSet).Tables.Add(fdt_SearchResults)
                    End If
                Case Session("Client_CustomLabel") & " Group"
                    fs_SQL = "SELECT ClientID,-1 AS SEL," & pFilterNum & " AS ComboOrder,0 AS CustomValue,0 As IsNumericValue FROM ClientGroupDetail WHERE "

                    ' Query to be formed with multiple rows
                    For fi_Count = 0 To fdv_SelectedRows.Count - 1
                        If fi_Count <> 0 Then
                            fs_WhereString += "OR CGID ='" & fdv_SelectedRows(fi_Count).Item(0) & "' "
                        Else
                            fs_WhereString = "CGID ='" & fdv_SelectedRows(fi_Count).Item(0) & "' "
                        End If
                    Next
                    ' -------------------------------------

                    fs_SQL += fs_WhereString

                    ' Form a temp table with the selected rows with the fixed value.


                    fdt_SearchResults = GetDataTable(fs_SQL)
                    fdt_SearchResults.TableName = fs_TempTableName

                    ' Save the template in the Session
                    If CType(Session("fDs_Filters"), System.Data.DataSet) Is Nothing Then
                        Session("fDs_Filters") = New System.Data.DataSet
                    End If
                    ' If the table is already present then remove it
                    If CType(Session("fDs_Filters"), System.Data.DataSet).Tables(fs_TempTableName) IsNot Nothing Then
                        CType(Session("fDs_Filters"), System.Data.DataSet).Tables.Remove(fs_TempTableName)
                        CType(Session("fDs_Filters"), System.Data.DataSet).Tables.Add(fdt_SearchResults)
                    Else
                        CType(Session("fDs_Filters"), System.Data.DataSet).Tables.Add(fdt_SearchResults)
                    End If
            End Select

            ' The placeholder row is added to the same table object the session now holds, so it
            ' reaches the session too. Its empty ID makes ff_MakeSQLforClientList build
            ' ClientID='' or ProjectID='', which matches no transactions.
            If fdt_SearchResults IsNot Nothing Then
                If fdt_SearchResults.Rows.Count = 0 Then

                    fdr_Row = fdt_SearchResults.NewRow
                    fdr_Row(0) = ""
                    fdr_Row(1) = -1
                    fdr_Row(2) = pFilterNum
                    fdr_Row(3) = 0
                    fdr_Row(4) = 0
                    fdt_SearchResults.Rows.Add(fdr_Row)

                End If
            End If
            ' This is done for -- if no valid rows are selected then the search is done on Dummy row.

        Catch Exc As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Runs SQL on the session connection and loads the rows into a new DataTable, disposing the
    ''' command and reader. The connection must already be open, because nothing here opens it.
    ''' </summary>
    Private Function GetDataTable(ByVal SQL As String) As DataTable
        Using cmd As OleDbCommand = New OleDbCommand(SQL, CType(Session("cnGlobal"), OleDbConnection))
            Using dr = cmd.ExecuteReader()
                Dim dt = New DataTable()
                dt.Load(dr)
                Return dt
            End Using
        End Using
    End Function
    ''' <summary>
    ''' Adds one bound column per data column except Sel. ComboOrder, CustomValues and
    ''' IsNumericValue are added but hidden, so they stay available to the grid without being shown.
    ''' </summary>
    Public Sub fp_MakeGridColumns(ByVal dt As DataTable)
        Dim _index As Integer
        Dim col As BoundColumn
        For _index = 0 To dt.Columns.Count - 1
            If dt.Columns(_index).Caption <> "Sel" Then
                col = New System.Web.UI.WebControls.BoundColumn
                col.HeaderText = dt.Columns(_index).Caption
                col.DataField = dt.Columns(_index).ColumnName
                If dt.Columns(_index).ColumnName = "ComboOrder" Or dt.Columns(_index).ColumnName = "CustomValues" Or dt.Columns(_index).ColumnName = "IsNumericValue" Then
                    col.Visible = False
                Else
                    col.Visible = True
                End If


                gridStatements_PC.Columns.Add(col)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Fills a DataTable with a data adapter on the given connection. BeginLoadData and EndLoadData
    ''' suspend notifications and constraints during the fill. On an exception the function returns
    ''' Nothing, and the adapter is disposed in Finally.
    ''' </summary>
    Public Function gf_GetDataTable_NoDataSet(ByVal pSQL As String, ByRef pConn As System.Data.OleDb.OleDbConnection) As DataTable
        Dim fo_Dataset As System.Data.OleDb.OleDbDataAdapter
        Dim fs_Select As String
        Dim fo_Connection As System.Data.OleDb.OleDbConnection

        Try
            fo_Connection = pConn
            Dim lort_Table As New DataTable
            fs_Select = pSQL
            fo_Dataset = New System.Data.OleDb.OleDbDataAdapter(fs_Select, fo_Connection)
            lort_Table.BeginLoadData()
            fo_Dataset.Fill(lort_Table)
            lort_Table.EndLoadData()
            Return lort_Table
        Catch Exc As Exception
        Finally
            fo_Dataset.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Drops a combo's session selection table so its next pop-up requeries the database. Combos 4
    ''' and 5 also drop their expanded member tables.
    ''' </summary>
    Private Sub fp_ResetDataTable(ByVal pComboOrder As String)
        Try
            ' resets the data table and the searchresult textbox
            Select Case pComboOrder
                Case "1"
                    If CType(Session("fDs_Filters"), DataSet) IsNot Nothing Then
                        If CType(Session("fDs_Filters"), DataSet).Tables("_SelectItem1") IsNot Nothing Then
                            CType(Session("fDs_Filters"), DataSet).Tables.Remove("_SelectItem1")
                        End If
                    End If
                Case "2"
                    If CType(Session("fDs_Filters"), DataSet) IsNot Nothing Then
                        If CType(Session("fDs_Filters"), DataSet).Tables("_SelectItem2") IsNot Nothing Then
                            CType(Session("fDs_Filters"), DataSet).Tables.Remove("_SelectItem2")
                        End If
                    End If
                Case "3"
                    If CType(Session("fDs_Filters"), DataSet) IsNot Nothing Then
                        If CType(Session("fDs_Filters"), DataSet).Tables("_SelectItem3") IsNot Nothing Then
                            CType(Session("fDs_Filters"), DataSet).Tables.Remove("_SelectItem3")
                        End If
                    End If

                Case "4"
                    If CType(Session("fDs_Filters"), DataSet) IsNot Nothing Then
                        If CType(Session("fDs_Filters"), DataSet).Tables("_SelectItem4") IsNot Nothing Then
                            CType(Session("fDs_Filters"), DataSet).Tables.Remove("_SelectItem4")
                        End If
                        If CType(Session("fDs_Filters"), DataSet).Tables("_SelectItem10") IsNot Nothing Then
                            CType(Session("fDs_Filters"), DataSet).Tables.Remove("_SelectItem10")
                        End If
                    End If

                Case "5"
                    If CType(Session("fDs_Filters"), DataSet) IsNot Nothing Then
                        If CType(Session("fDs_Filters"), DataSet).Tables("_SelectItem5") IsNot Nothing Then
                            CType(Session("fDs_Filters"), DataSet).Tables.Remove("_SelectItem5")
                        End If
                    End If
                    If CType(Session("fDs_Filters"), DataSet).Tables("_SelectItem11") IsNot Nothing Then
                        CType(Session("fDs_Filters"), DataSet).Tables.Remove("_SelectItem11")
                    End If
            End Select

        Catch Exc As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Both tab buttons pass themselves as sender, because fp_ShowHideControls picks the tab from
    ''' the LinkButton's text.
    ''' </summary>
    Protected Sub btnBasic_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnBasic.Click
        fp_ShowHideControls(sender)
    End Sub

    Protected Sub btnGroups_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnGroups.Click
        fp_ShowHideControls(sender)
    End Sub

    ''' <summary>
    ''' Index 0 (no date rule) disables every date control. Index 1 enables only the statement date.
    ''' Index 2 enables the shortcut list and the from/to boxes. Any open pop-up panel is closed.
    ''' </summary>
    Protected Sub InvoiceDateFilters_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles InvoiceDateFilters.SelectedIndexChanged
        Select Case InvoiceDateFilters.SelectedIndex
            Case 0
                cmbDateShortCuts.Enabled = Not InvoiceDateFilters.Items(0).Selected
                lblFROM.Enabled = Not InvoiceDateFilters.Items(0).Selected
                dateFrom1.Enabled = Not InvoiceDateFilters.Items(0).Selected
                lblTO.Enabled = Not InvoiceDateFilters.Items(0).Selected
                dateTo1.Enabled = Not InvoiceDateFilters.Items(0).Selected
                cmbStatDate.Enabled = Not InvoiceDateFilters.Items(0).Selected
            Case 1
                cmbDateShortCuts.Enabled = Not InvoiceDateFilters.Items(1).Selected
                lblFROM.Enabled = Not InvoiceDateFilters.Items(1).Selected
                dateFrom1.Enabled = Not InvoiceDateFilters.Items(1).Selected
                lblTO.Enabled = Not InvoiceDateFilters.Items(1).Selected
                dateTo1.Enabled = Not InvoiceDateFilters.Items(1).Selected
                cmbStatDate.Enabled = InvoiceDateFilters.Items(1).Selected
            Case 2
                cmbDateShortCuts.Enabled = InvoiceDateFilters.Items(2).Selected
                lblFROM.Enabled = InvoiceDateFilters.Items(2).Selected
                dateFrom1.Enabled = InvoiceDateFilters.Items(2).Selected
                lblTO.Enabled = InvoiceDateFilters.Items(2).Selected
                dateTo1.Enabled = InvoiceDateFilters.Items(2).Selected
                cmbStatDate.Enabled = Not InvoiceDateFilters.Items(2).Selected
        End Select

        If PnlStatementType.Visible Then
            PnlStatementType.Visible = False
        End If
        If PnlStatementType_PC.Visible Then
            PnlStatementType_PC.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' "Custom" leaves typed dates alone. Any other shortcut fills both boxes from
    ''' gp_selStaticDate, and the DateTime values are turned into current-culture text.
    ''' </summary>
    Protected Sub cmbDateShortCuts_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbDateShortCuts.SelectedIndexChanged
        If cmbDateShortCuts.SelectedItem.Text = "Custom" Then
            Exit Sub
        End If

        fb_SkipDDChange = True
        Dim startDate As DateTime
        Dim endDate As DateTime

        gp_selStaticDate(cmbDateShortCuts.SelectedItem.Text, startDate, endDate)
        dateFrom1.Text = startDate
        dateTo1.Text = endDate
        fb_SkipDDChange = False
    End Sub

    Protected Sub imgbtnStatementTypes_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles imgbtnStatementTypes.Click
        If PnlStatementType.Visible Then
            PnlStatementType.Visible = False
        Else
            PnlStatementType.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' Template controls are usable only for the third statement type. fp_EnableDisableControls
    ''' then blocks the filter pop-ups until a template is chosen.
    ''' </summary>
    Protected Sub StatementType_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles StatementType.SelectedIndexChanged
        cmbTemplates.Enabled = StatementType.Items(2).Selected
        imgbtnStatementTypes.Enabled = StatementType.Items(2).Selected
        cmdBrowseReports.Visible = StatementType.Items(2).Selected
        fp_EnableDisableControls()
        If PnlStatementType.Visible Then PnlStatementType.Visible = False
        If PnlStatementType_PC.Visible Then PnlStatementType_PC.Visible = False
    End Sub

    ''' <summary>
    ''' Picking a grid row copies its visible name into cmbTemplates and its report name into the
    ''' hidden field. Both ViewState paths then point to that file in the Billing folder. The panel
    ''' toggles, which closes it after a pick.
    ''' </summary>
    Protected Sub gridStatementTypes_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridStatementTypes.SelectedIndexChanged
        cmbTemplates.Text = gridStatementTypes.SelectedItem.Cells(1).Text
        hdn_Reportname.Value = gridStatementTypes.SelectedItem.Cells(2).Text

        ViewState("ls_ReportFilePath_Default") = Session("ReportsPath") & "\Billing" & "\" & hdn_Reportname.Value

        If PnlStatementType.Visible Then
            PnlStatementType.Visible = False
        Else
            PnlStatementType.Visible = True
        End If

        ViewState("ls_ReportFilePath_Add") = Session("ReportsPath") & "\Billing" & "\" & hdn_Reportname.Value
    End Sub

    ''' <summary>
    ''' Keeps "all" (item 0) and "selected" (item 1) opposite. Choosing "all" discards the stored
    ''' selection and resets the text box, so PrvPrnReport adds no client condition. The next four
    ''' handlers apply the same rule to projects, managers, client groups and project groups.
    ''' </summary>
    Protected Sub Basic_AllClients_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Basic_AllClients.SelectedIndexChanged
        Basic_AllClients.Items(1).Selected = Not Basic_AllClients.Items(0).Selected
        txtDiscrete1.Enabled = Not Basic_AllClients.Items(0).Selected
        imgtxtDiscrete1.Enabled = Not Basic_AllClients.Items(0).Selected
        If Basic_AllClients.Items(0).Selected Then
            fp_ResetDataTable("1")
            txtDiscrete1.Text = "Select Items"
        End If
        If PnlStatementType.Visible Then PnlStatementType.Visible = False
        If PnlStatementType_PC.Visible Then PnlStatementType_PC.Visible = False
    End Sub
    Protected Sub Basic_AllProjects_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Basic_AllProjects.SelectedIndexChanged
        Basic_AllProjects.Items(1).Selected = Not Basic_AllProjects.Items(0).Selected
        txtDiscrete2.Enabled = Not Basic_AllProjects.Items(0).Selected
        imgtxtDiscrete2.Enabled = Not Basic_AllProjects.Items(0).Selected
        If Basic_AllProjects.Items(0).Selected Then
            fp_ResetDataTable("2")
            txtDiscrete2.Text = "Select Items"
        End If
        If PnlStatementType.Visible Then PnlStatementType.Visible = False
        If PnlStatementType_PC.Visible Then PnlStatementType_PC.Visible = False
    End Sub

    Protected Sub Basic_AllManagers_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Basic_AllManagers.SelectedIndexChanged
        Basic_AllManagers.Items(1).Selected = Not Basic_AllManagers.Items(0).Selected
        txtDiscrete3.Enabled = Not Basic_AllManagers.Items(0).Selected
        imgtxtDiscrete3.Enabled = Not Basic_AllManagers.Items(0).Selected
        If Basic_AllManagers.Items(0).Selected Then
            fp_ResetDataTable("3")
            txtDiscrete3.Text = "Select Items"
        End If
        If PnlStatementType.Visible Then PnlStatementType.Visible = False
        If PnlStatementType_PC.Visible Then PnlStatementType_PC.Visible = False
    End Sub

    Protected Sub Groups_AllClients_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Groups_AllClients.SelectedIndexChanged
        Groups_AllClients.Items(1).Selected = Not Groups_AllClients.Items(0).Selected
        txtDiscrete4.Enabled = Not Groups_AllClients.Items(0).Selected
        imgtxtDiscrete4.Enabled = Not Groups_AllClients.Items(0).Selected
        If Groups_AllClients.Items(0).Selected Then
            fp_ResetDataTable("4")
            txtDiscrete4.Text = "Select Items"
        End If
        If PnlStatementType.Visible Then PnlStatementType.Visible = False
        If PnlStatementType_PC.Visible Then PnlStatementType_PC.Visible = False
    End Sub

    Protected Sub Groups_AllProjects_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Groups_AllProjects.SelectedIndexChanged
        Groups_AllProjects.Items(1).Selected = Not Groups_AllProjects.Items(0).Selected
        txtDiscrete5.Enabled = Not Groups_AllProjects.Items(0).Selected
        imgtxtDiscrete5.Enabled = Not Groups_AllProjects.Items(0).Selected
        If Groups_AllProjects.Items(0).Selected Then
            fp_ResetDataTable("5")
            txtDiscrete5.Text = "Select Items"
        End If
        If PnlStatementType.Visible Then PnlStatementType.Visible = False
        If PnlStatementType_PC.Visible Then PnlStatementType_PC.Visible = False
    End Sub

    ''' <summary>
    ''' Handles all five filter buttons. The first click opens the pop-up grid for that filter, and
    ''' clicking the same button again closes it and saves the checks through fp_FinalizeSelection.
    ''' Clicking a different button while the grid is open reopens it for the new filter without
    ''' saving the previous one. A session table that already exists is reused, keeping its checks;
    ''' otherwise the list is queried and stored.
    ''' </summary>
    Protected Sub imgtxtDiscrete1_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles imgtxtDiscrete1.Click, imgtxtDiscrete2.Click, imgtxtDiscrete3.Click, imgtxtDiscrete4.Click, imgtxtDiscrete5.Click
        Dim fb_SameButtonOnDifferentCombo As Boolean
        Dim fs_SessionName As String
        Dim fs_PopulateClick As String
        Dim fs_SQL As String
        Dim fbtn_ClickedButton As System.Web.UI.WebControls.ImageButton

        fs_SessionName = ""
        fs_PopulateClick = ""
        fs_SQL = ""
        fbtn_ClickedButton = CType(sender, ImageButton) ' this must be set before the If close so that the value would be available if 
        ' it is required for the program to trace back previously selected button when the grid is still open.

        'Determine if the same button is pressed on a different combo, if it is pressed on a different combo

        If Not Session("CurrentCombo") Is Nothing Then
            ' Session("CurrentCombo") holds the number of the last opened filter. For example,
            ' with 1 stored, clicking imgtxtDiscrete3 gives True here, because "imgtxtDiscrete3"
            ' does not end with "1".
            fb_SameButtonOnDifferentCombo = Not CType(sender, ImageButton).ID.ToString.EndsWith(Session("CurrentCombo").ToString)
        End If

        If PnlStatementType_PC.Visible = True And fb_SameButtonOnDifferentCombo = False Then
            PnlStatementType_PC.Visible = False
            fp_FinalizeSelection(sender)
        Else
            PnlStatementType_PC.Visible = True
            fp_HandleGridPosition(fbtn_ClickedButton)
            Try

                Dim ogridStatementType_PC As BoundColumn
                Dim _index As Integer
                Dim fdt_SearchResults As DataTable

                Select Case fbtn_ClickedButton.ClientID
                    Case "imgtxtDiscrete1"
                        imgSender.Value = "imgtxtDiscrete1"
                        fs_PopulateClick = "1"
                        fs_SQL = "SELECT ClientID AS [" & Session("Client_CustomLabel") & " ID], ClientCompany AS Company"
                        fs_SQL &= ",0 As Sel, " & fs_PopulateClick & " as ComboOrder, 0 as CustomValues, 0 as IsNumericValue "
                        fs_SQL &= "FROM Client ORDER BY ClientID;"

                        fs_SessionName = "_SelectItem1"

                        'Call the code to build the datagrid with items

                        Session("CurrentCombo") = 1


                        'If the search results are present, then skip the sql via dataadapter
                        If Not CType(Session("fDs_Filters"), DataSet) Is Nothing Then
                            If Not CType(Session("fDs_Filters"), DataSet).Tables("_SelectItem1") Is Nothing Then

                                fp_MakeGridColumns(CType(Session("fDs_Filters"), DataSet).Tables("_SelectItem1"))

                                gridStatements_PC.DataSource = CType(Session("fDs_Filters"), DataSet).Tables("_SelectItem1")
                                gridStatements_PC.DataBind()

                                Exit Sub
                            End If
                        End If

                    Case "imgtxtDiscrete2"
                        imgSender.Value = "imgtxtDiscrete2"
                        fs_PopulateClick = "2"
                        ' condition to check the user has  security permission to see only the projects belongs to him.
                        If (Me.ViewState("giSTMT_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR") Then
                            fs_SQL = "SELECT ProjectID AS [" & Session("gs_Project_CusLabels_0") & " ID], ProjectName AS Name"
                            fs_SQL &= ",0 As Sel, " & fs_PopulateClick & " as ComboOrder, 0 as CustomValues, 0 as IsNumericValue "
                            fs_SQL &= "FROM Project INNER JOIN EmployeeControl " & _
                                   "ON Project.ProjectID = EmployeeControl.ControlID "
                            fs_SQL &= " WHERE (EmployeeControl.EmployeeID='" & Session("gs_UserID") & "') AND (EmployeeControl.ControlType=1) "
                        Else
                            fs_SQL = "SELECT ProjectID AS [" & Session("gs_Project_CusLabels_0") & " ID], ProjectName AS Name"
                            fs_SQL &= ",0 As Sel, " & fs_PopulateClick & " as ComboOrder, 0 as CustomValues, 0 as IsNumericValue "
                            fs_SQL &= "FROM Project ORDER BY ProjectID;"
                        End If
                        fs_SessionName = "_SelectItem2"

                        'Call the code to build the datagrid with items

                        Session("CurrentCombo") = 2


                        'If the search results are present, then skip the sql via dataadapter
                        If Not CType(Session("fDs_Filters"), DataSet) Is Nothing Then
                            If Not CType(Session("fDs_Filters"), DataSet).Tables("_SelectItem2") Is Nothing Then

                                fp_MakeGridColumns(CType(Session("fDs_Filters"), DataSet).Tables("_SelectItem2"))

                                gridStatements_PC.DataSource = CType(Session("fDs_Filters"), DataSet).Tables("_SelectItem2")
                                gridStatements_PC.DataBind()

                                Exit Sub
                            End If
                        End If
                    Case "imgtxtDiscrete3"
                        imgSender.Value = "imgtxtDiscrete3"
                        fs_PopulateClick = "3"
                        fs_SQL = "SELECT EmployeeID AS [" & Session("gs_Employee_CusLabels_0") & " ID], EmpLName AS [Last Name]"
                        fs_SQL &= ",0 As Sel, " & fs_PopulateClick & " as ComboOrder, 0 as CustomValues, 0 as IsNumericValue "
                        fs_SQL &= "FROM Employee ORDER BY EmployeeID;"
                        fs_SessionName = "_SelectItem3"

                        'Call the code to build the datagrid with items

                        Session("CurrentCombo") = 3

                        'If the search results are present, then skip the sql via dataadapter
                        If Not CType(Session("fDs_Filters"), DataSet) Is Nothing Then
                            If Not CType(Session("fDs_Filters"), DataSet).Tables("_SelectItem3") Is Nothing Then

                                fp_MakeGridColumns(CType(Session("fDs_Filters"), DataSet).Tables("_SelectItem3"))

                                gridStatements_PC.DataSource = CType(Session("fDs_Filters"), DataSet).Tables("_SelectItem3")
                                gridStatements_PC.DataBind()

                                Exit Sub
                            End If
                        End If
                    Case "imgtxtDiscrete4"
                        imgSender.Value = "imgtxtDiscrete4"
                        fs_PopulateClick = "4"
                        fs_SQL = "SELECT CGID AS ID,CGNAME AS Name,"
                        fs_SQL &= "0 As Sel, " & fs_PopulateClick & " as ComboOrder, 0 as CustomValues, 0 as IsNumericValue "
                        fs_SQL &= "FROM ClientGroup ORDER BY CGID"

                        fs_SessionName = "_SelectItem4"

                        'Call the code to build the datagrid with items

                        Session("CurrentCombo") = 4


                        'If the search results are present, then skip the sql via dataadapter
                        If Not CType(Session("fDs_Filters"), DataSet) Is Nothing Then
                            If Not CType(Session("fDs_Filters"), DataSet).Tables("_SelectItem4") Is Nothing Then

                                fp_MakeGridColumns(CType(Session("fDs_Filters"), DataSet).Tables("_SelectItem4"))

                                gridStatements_PC.DataSource = CType(Session("fDs_Filters"), DataSet).Tables("_SelectItem4")
                                gridStatements_PC.DataBind()

                                Exit Sub
                            End If
                        End If
                    Case "imgtxtDiscrete5"
                        imgSender.Value = "imgtxtDiscrete5"
                        fs_PopulateClick = "5"

                        fs_SQL = "SELECT PGID AS ID,PGNAME AS Name,"
                        fs_SQL &= "0 As Sel, " & fs_PopulateClick & " as ComboOrder, 0 as CustomValues, 0 as IsNumericValue "
                        fs_SQL &= "FROM ProjectGroup ORDER BY PGID"

                        fs_SessionName = "_SelectItem5"

                        'Call the code to build the datagrid with items

                        Session("CurrentCombo") = 5


                        'If the search results are present, then skip the sql via dataadapter
                        If Not CType(Session("fDs_Filters"), DataSet) Is Nothing Then
                            If Not CType(Session("fDs_Filters"), DataSet).Tables("_SelectItem5") Is Nothing Then
                                fp_MakeGridColumns(CType(Session("fDs_Filters"), DataSet).Tables("_SelectItem5"))
                                gridStatements_PC.DataSource = CType(Session("fDs_Filters"), DataSet).Tables("_SelectItem5")
                                gridStatements_PC.DataBind()
                                Exit Sub
                            End If
                        End If
                End Select
                ' Reached only when no stored table exists for this filter, so Tables.Add below
                ' cannot collide with an existing name.
                fdt_SearchResults = gf_GetDataTable_NoDataSet(fs_SQL, CType(Session("cnGlobal"), OleDbConnection))
                fdt_SearchResults.TableName = fs_SessionName

                'Save the template in the Session
                If CType(Session("fDs_Filters"), DataSet) Is Nothing Then
                    Session("fDs_Filters") = New DataSet
                End If

                CType(Session("fDs_Filters"), DataSet).Tables.Add(fdt_SearchResults)

                For _index = 0 To fdt_SearchResults.Columns.Count - 1
                    If fdt_SearchResults.Columns(_index).Caption <> "Sel" Then
                        ogridStatementType_PC = New BoundColumn
                        ogridStatementType_PC.HeaderText = fdt_SearchResults.Columns(_index).Caption
                        ogridStatementType_PC.DataField = fdt_SearchResults.Columns(_index).ColumnName
                        If fdt_SearchResults.Columns(_index).ColumnName = "ComboOrder" Or fdt_SearchResults.Columns(_index).ColumnName = "CustomValues" Or fdt_SearchResults.Columns(_index).ColumnName = "IsNumericValue" Then
                            ogridStatementType_PC.Visible = False
                        Else
                            ogridStatementType_PC.Visible = True
                        End If

                        gridStatements_PC.Columns.Add(ogridStatementType_PC)
                    End If
                Next _index

                gridStatements_PC.DataSource = CType(Session("fDs_Filters"), DataSet).Tables(fs_SessionName)
                gridStatements_PC.DataBind()
            Catch exc As Exception
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Each status checkbox unchecks its opposite, so PrvPrnReport never adds both ACTIVE and
    ''' INACTIVE for the same entity. The next three handlers follow the same rule.
    ''' </summary>
    Protected Sub ChkActiveClients_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ChkActiveClients.CheckedChanged
        If ChkActiveClients.Checked Then
            ChkInActiveClients.Checked = False
        End If
    End Sub

    Protected Sub ChkInActiveClients_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ChkInActiveClients.CheckedChanged
        If ChkInActiveClients.Checked Then
            ChkActiveClients.Checked = False
        End If
    End Sub

    Protected Sub ChkActiveProjects_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ChkActiveProjects.CheckedChanged
        If ChkActiveProjects.Checked Then
            ChkInActiveProjects.Checked = False
        End If
    End Sub

    Protected Sub ChkInActiveProjects_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ChkInActiveProjects.CheckedChanged
        If ChkInActiveProjects.Checked Then
            ChkActiveProjects.Checked = False
        End If
    End Sub

    ''' <summary>
    ''' Raised on postback after the browse picker writes a path into cmbTemplates. Setting the text
    ''' from code, as the print and email paths do, does not raise it.
    ''' </summary>
    Protected Sub cmbTemplates_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbTemplates.TextChanged
        fp_AddStatementTemplate()
        fp_EnableDisableControls()
    End Sub

    ''' <summary>
    ''' Filter pop-ups stay disabled while a custom statement has no template, matching the guard at
    ''' the top of PrvPrnReport.
    ''' </summary>
    Private Sub fp_EnableDisableControls()
        If StatementType.SelectedValue = "optCustomStat" And cmbTemplates.Text = "" Then
            imgtxtDiscrete1.Enabled = False
            imgtxtDiscrete2.Enabled = False
            imgtxtDiscrete3.Enabled = False
            imgtxtDiscrete4.Enabled = False
            imgtxtDiscrete5.Enabled = False
        Else
            imgtxtDiscrete1.Enabled = True
            imgtxtDiscrete2.Enabled = True
            imgtxtDiscrete3.Enabled = True
            imgtxtDiscrete4.Enabled = True
            imgtxtDiscrete5.Enabled = True

        End If
    End Sub

    ''' <summary>
    ''' The attributes are added on every request, right before render. NumericOnly and DisplayHelp
    ''' are client script functions the page is expected to provide.
    ''' </summary>
    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        txtAging.Attributes.Add("onkeypress", "javascript:return NumericOnly(event)")
        txtBalance.Attributes.Add("onkeypress", "javascript:return NumericOnly(event)")
        cmdHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/statements.htm',false);")
        lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/statements.htm',false);")
    End Sub

    ''' <summary>
    ''' Print and its link twin both run PrvPrnReport in full print mode.
    ''' </summary>
    Protected Sub cmdPrint_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdPrint.Click
        PrvPrnReport("PV")
    End Sub

    Protected Sub lnkPrint_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrint.Click
        PrvPrnReport("PV")
    End Sub

    ''' <summary>
    ''' Fills the exclusion range from its shortcut list, just as cmbDateShortCuts fills the main
    ''' range. "Custom" leaves typed dates alone.
    ''' </summary>
    Protected Sub cmbDateShortCuts1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbDateShortCuts1.SelectedIndexChanged
        If cmbDateShortCuts1.Text = "Custom" Then
            Exit Sub
        End If

        fb_SkipDDChange = True
        Dim startDate As DateTime
        Dim endDate As DateTime

        gp_selStaticDate(cmbDateShortCuts1.SelectedItem.Text, startDate, endDate)
        dateFrom_EX.Text = startDate
        dateTo_EX.Text = endDate
        fb_SkipDDChange = False
    End Sub

    ''' <summary>
    ''' Exclusion date controls follow the checkbox, and PrvPrnReport reads them only while it is
    ''' checked.
    ''' </summary>
    Protected Sub chkExclude_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkExclude.CheckedChanged
        cmbDateShortCuts1.Enabled = chkExclude.Checked
        lblFROM_EX.Enabled = chkExclude.Checked
        dateFrom_EX.Enabled = chkExclude.Checked
        lblTO_EX.Enabled = chkExclude.Checked
        dateTo_EX.Enabled = chkExclude.Checked

        If PnlStatementType.Visible Then PnlStatementType.Visible = False
        If PnlStatementType_PC.Visible Then PnlStatementType_PC.Visible = False
    End Sub

    ''' <summary>
    ''' Each email link and its image-button twin pass the same mode text that fp_EmailStatements
    ''' switches on.
    ''' </summary>
    Protected Sub lnkClient_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkClient.Click
        fp_EmailStatements("Client")
    End Sub

    Protected Sub lnkClientManager_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkClientManager.Click
        fp_EmailStatements("Client Manager")
    End Sub

    Protected Sub lnkSWPreview_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSWPreview.Click
        fp_EmailStatements("No Preview")
    End Sub

    Protected Sub lnkOther_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkOther.Click
        fp_EmailStatements("Other")
    End Sub

    Protected Sub cmdOther_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdOther.Click
        fp_EmailStatements("Other")
    End Sub

    Protected Sub cmdSWPreview_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSWPreview.Click
        fp_EmailStatements("No Preview")
    End Sub

    Protected Sub cmdClientManager_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClientManager.Click
        fp_EmailStatements("Client Manager")
    End Sub

    Protected Sub cmdClient_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClient.Click
        fp_EmailStatements("Client")
    End Sub

    ''' <summary>
    ''' Saves the statement message before leaving, so fp_GetDisplaySettings shows it next time. An
    ''' empty box leaves the stored message unchanged. The registered script then calls the
    ''' client-side LogoutNavigator.
    ''' </summary>
    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClose.Click
        If txtMessageonStatement.Text.Trim() <> "" Then
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "MESSAGE_RTF", gf_CleanString(txtMessageonStatement.Text), False, "")
        End If
        Page.ClientScript.RegisterClientScriptBlock(GetType(TimeExpense_SimpleTE), "Alert Message", "<script language=Javascript> LogoutNavigator(); </script>")

    End Sub
    Private Sub lnkClose_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkClose.Click
        cmdClose_Click(Nothing, Nothing)
    End Sub
End Class
