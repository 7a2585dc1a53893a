' Serves as one AJAX endpoint for many small requests. Page_Load first compares Session("ID") with
' Session.SessionID and ends the response with no body when they differ. Otherwise it picks one
' handler from the upper-cased "operation" query-string value. Each handler reads its inputs from
' the query string or posted form and runs SQL built as text against the OleDb connection held in
' Session("cnGlobal"). It then writes a short reply straight to the response: a number,
' "true"/"false", a pipe-separated field list, plain text or an HTML fragment. The handlers share
' no fields, only the session (user ID in gs_UserID, provider name in gs_DataProvider, custom
' labels, and tables and values other pages store there); values placed inside SQL string literals
' pass through fp_SqlText, and most handlers catch their own exceptions and write a fixed fallback
' so the caller still gets a reply of the expected shape.
Imports Microsoft.VisualBasic
Imports System.Data
Imports System.Data.OleDb
Imports System.Data.OleDb.OleDbConnection
Imports System.Data.OleDb.OleDbCommand
Imports System.Data.OleDb.OleDbDataReader
Imports System.Web
Imports System.Web.UI.WebControls
Imports System.Web.UI
Imports System.Web.UI.HtmlControls


''' <summary>
''' Inherits Page so each request runs through the normal page lifecycle; all work happens in
''' Page_Load and the handlers it calls, and output goes out through Response.Write rather than
''' through server controls.
''' </summary>
Public Class MultiPurposeAJAXFunctions
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Runs on every request. The session check must come before the dispatch, because Response.End
    ''' stops the request and so keeps any handler from running when Session("ID") does not match
    ''' this session.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If (Session("ID") <> Session.SessionID) Then
            'Session variable check failed reply back with blank page
            Response.Write("")
            ' In ASP.NET Response.End raises a ThreadAbortException that ends the request here;
            ' without it the dispatch below would still run for a mismatched session.
            Response.End()
        End If

        ' Each branch re-reads the query string and compares it after ToUpper, so the client may
        ' send the operation name in any case. The first matching name wins, and a name that
        ' matches no branch produces an empty reply.
        If Request.QueryString("operation").ToUpper() = "GETPTOHOURS" Then
            Call getPTOHours()
        ElseIf Request.QueryString("operation").ToUpper() = "GETFEESCHEDULEDETAIL" Then
            Call getFeeScheduleDetail()
        ElseIf Request.QueryString("operation").ToUpper() = "GETELMOREOPTIONSISTTIME" Then
            Call getELMoreOptionsIstTime()
        ElseIf Request.QueryString("operation").ToUpper() = "GETTEMOREOPTIONSISTTIME" Then
            Call getTEMoreOptionsIstTime()
        ElseIf Request.QueryString("operation").ToUpper() = "GETREMINDERDATA" Then
            ' Now is passed as the reference date, so every date test in fp_getReminder compares
            ' against the current server time as formatted by MakeUSDATE.
            Call fp_getReminder(Now)
        ElseIf Request.QueryString("operation").ToUpper() = "GETMESSAGEDATA" Then
            Call fp_getMessage()
        ElseIf Request.QueryString("operation").ToUpper() = "GETMEMORIZEDINVOICES" Then
            Call fp_getMemorizedInvoices()
        ElseIf Request.QueryString("operation").ToUpper() = "GETPROJECTGROUPDATA" Then
            Dim For_Temp As Object = Request.Params.AllKeys(3)
            gp_getProjectGroupsDetails()
        ElseIf Request.QueryString("operation").ToUpper() = "GETLOGGEDINUSERS" Then
            fp_getLoggedInUsers()
        ElseIf Request.QueryString("operation").ToUpper() = "SETLOGGEDINUSERSDATA" Then
            fp_SetLoggedInUsersData()
        ElseIf (Request.QueryString("operation").ToUpper() = "GETEMAILIDSFORPATCHNOTIFICATION") Then
        ElseIf (Request.QueryString("operation").ToUpper() = "GETREPORTDESCRIPTION") Then
            fp_getReportDescription()
        ElseIf (Request.QueryString("operation").ToUpper() = "GETEXPENSEPARTOFCONTRACTAMOUNT") Then
            fp_GetExpensePartOfContractAmount()
        ElseIf (Request.QueryString("operation").ToUpper() = "GETCONTROLHOURSSUMMARY") Then
            fp_GetControlHoursSummary()
        ElseIf (Request.QueryString("operation").ToUpper() = "UPDATEINVOICETEMPLATE") Then
            fp_UpdateInvoiceTemplate()
        ElseIf (Request.QueryString("operation").ToUpper() = "VALIDATESECURITYPROFILETEMPLATE") Then
            fp_ValidateSecurityProfileTemplate()
        ElseIf (Request.QueryString("operation").ToUpper() = "UPDATEEMPLOYEESECURITY") Then
            fp_UpdateEmployeeSecurity()
        ElseIf (Request.QueryString("operation").ToUpper() = "CHECKUSERSECURITYPROFILE") Then
            fp_checkUserSecurityProfile()
        ElseIf (Request.QueryString("operation").ToUpper() = "GETCONTROLUNITSSUMMARY") Then
            fp_GetControlUnitsSummary()
        ElseIf (Request.QueryString("operation").ToUpper() = "TEMPLATEDELETECONFIRMATION") Then
            fp_TemplateDeleteConfirmation()
        ElseIf (Request.QueryString("operation").ToUpper() = "RESETCURRENTBRIDSESSION") Then
            ' Calls gp_ResetTEEL with False; this branch writes no reply text of its own.
            gp_ResetTEEL(False)
        End If
    End Sub

    ''' <summary>
    ''' Writes the working hours in a date range: the number of Monday-to-Friday days from dateFrom
    ''' to dateTo inclusive, multiplied by the employee's StandardDayHours. Example: a
    ''' Monday-to-Friday range with StandardDayHours 7.5 gives 5 × 7.5 = 37.5. A blank employeeID
    ''' writes 0 without touching the database.
    ''' </summary>
    Protected Sub getPTOHours()
        If (Request.QueryString("employeeID").Trim() <> "") Then
            ' SUM over the Employee rows for this ID; a blank result, as for an unknown employee,
            ' is turned into "0" on the next lines.
            Dim hoursPerDay As String = gf_ExecuteQueryScalar("SELECT SUM(StandardDayHours) FROM Employee WHERE EmployeeID='" + fp_SqlText(Request.QueryString("employeeID").Trim()) + "'", Session("CnGlobal"))
            If (hoursPerDay.Trim() = String.Empty) Then
                hoursPerDay = "0"
            End If
            ' A zero or missing day length falls back to 8 hours, so an employee without
            ' StandardDayHours still gets a result; the Monday-to-Friday example above would then
            ' give 40.
            If (Convert.ToDouble(hoursPerDay) = 0) Then hoursPerDay = "8"
            Dim arrDateFrom As Array
            ' dateFrom and dateTo arrive as three parts joined by "$", and the parts are passed in
            ' order to gf_ConvertDateToString, so the client must send them in the order that
            ' helper expects. Fewer than three parts makes the indexing below throw, and this
            ' method has no Catch.
            arrDateFrom = Request.QueryString("dateFrom").ToString().Trim().Split("$")
            Dim arrDateTo As Array
            arrDateTo = Request.QueryString("dateTo").ToString().Trim().Split("$")
            Dim dateFrom As Date = gf_ConvertDateToString(arrDateFrom(0), arrDateFrom(1), arrDateFrom(2))
            Dim dateTo As Date = gf_ConvertDateToString(arrDateTo(0), arrDateTo(1), arrDateTo(2))
            ' Despite its name, hours counts weekdays; it becomes hours only when multiplied at
            ' the end. If dateFrom is after dateTo the loop does not run and 0 is written.
            Dim hours As Long = 0
            While (dateFrom.Date <= dateTo.Date)
                ' Saturdays and Sundays are skipped; no holiday list is consulted, so a public
                ' holiday on a weekday still counts as a full day.
                If (dateFrom.DayOfWeek <> DayOfWeek.Saturday AndAlso dateFrom.DayOfWeek <> DayOfWeek.Sunday) Then
                    hours = hours + 1
                End If
                dateFrom = dateFrom.AddDays(1)
            End While
            ' The Double product is written through its ToString form, which follows the current
            ' culture's decimal separator.
            Response.Write(hours * Convert.ToDouble(hoursPerDay))
        Else
            Response.Write("0")
        End If
    End Sub

    'This function will check if a Employee is having a direct multi Fee or not
    'as no direct multi fee means self assigned FS can be added, not otherwise
    Protected Sub getFeeScheduleDetail()
        ' Counts this employee's FeeScheduleDetail rows that have FSDirectMulti set; a blank or
        ' zero count writes "false" and any other count writes "true".
        Dim result As String = gf_ExecuteQueryScalar("SELECT COUNT(*) FROM FeeScheduleDetail WHERE EmployeeID='" + fp_SqlText(Request.QueryString("employeeID").Trim()) + "' AND FSDirectMulti IS NOT NULL", Session("CnGlobal"))
        If (result.Trim() = String.Empty Or result.Trim() = "0") Then
            result = "false"
        Else
            result = "true"
        End If
        Response.Write(result)
    End Sub

    'Different reminders checked because there were multiple users logged in and there was problem to retrieve the group id.
    'For same reason the following code to get the reminder list has been separated out from code used in wmFrmMain.aspx
    Private Sub fp_getReminder(ByVal pDateFrom As DateTime)
        ' Builds one HTML tree of reminder sections for the session user and writes it as the
        ' reply. Each section runs in its own Try with an empty Catch, so a failing query drops
        ' only that section. A section that finds rows appends one <li> folder whose nested <ul>
        ' lists one file item per row. strQuery, objCmd and objDR are reused section after
        ' section, and the Finally at the end closes the reader left by the last section.
        Dim strQuery As String = ""
        Dim objDR As OleDbDataReader = Nothing
        Dim objCmd As OleDbCommand = Nothing
        ' Row counter for the current section; each section resets it to 0 before reading, and the
        ' folder is appended only when it ends above 0.
        Dim lngCount As Integer = 0
        Dim strDueProjects As String = ""
        ' Number of folders appended to strBodyReminder; if it is still 0 at the end, the whole
        ' body is replaced by the "no reminders" message.
        Dim lngReminderGroupCountIT As Integer = 0
        Dim strBodyReminder As String = ""


        Try
            'Retrieve Employee Contact information reminder
            'The reminder entry is retrieved for the current employee or for any group the employee belongs to
            If Session("gs_UserID").ToUpper() <> "SUPERVISOR" Then
                'Group details are only added to the query when the login user is not the supervisor
                strQuery = "SELECT EmpReminderDate,  EmpReminderMessage, IsSub, EmployeeID FROM Employee WHERE ((ReminderFor " _
                                                    & " LIKE '%" & Chr(254) & fp_SqlText(Session("gs_UserID")) & Chr(254) & "%') "


                ' ReminderFor holds IDs wrapped in Chr(254), with group IDs also prefixed by
                ' Chr(251). The user's own ID was matched above, and each group the user belongs
                ' to adds one more OR'd LIKE pattern inside the same parenthesis. Example: a user
                ' in two groups yields three LIKE tests.
                Dim dtGroupListings As DataTable = gf_GetDataTable2(CType(Session("cnGlobal"), OleDbConnection), "SELECT DISTINCT EGID FROM EmployeeGroupDetail WHERE EmployeeID = '" & fp_SqlText(Session("gs_UserID")) & "';")
                If dtGroupListings.Rows.Count > 0 Then
                    For Each RowDet As DataRow In dtGroupListings.Rows
                        strQuery = strQuery & " OR (ReminderFor LIKE '%" & Chr(254) & Chr(251) & fp_SqlText(RowDet("EGID")) & Chr(254) & "%') "
                    Next
                End If

                ' Closes the OR group opened after WHERE and opens the date test; the operator and
                ' the date literal are appended after the provider check.
                strQuery &= ") AND( EmpReminderDate "
                dtGroupListings = Nothing

            Else
                'If login user is supervisor then there is no need to put group details into sql query
                strQuery = "SELECT EmpReminderDate,  EmpReminderMessage, IsSub, EmployeeID FROM Employee WHERE ( EmpReminderDate "
            End If
            ' Jet date literals are wrapped in # and other providers get a quoted string, with
            ' MakeUSDATE supplying the text in both cases. Rows must have EmpReminderDate on or
            ' after pDateFrom and a nonzero EmpReminderOnOff.
            If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                strQuery = strQuery & ">=#" & MakeUSDATE(CDate(pDateFrom), False) & "#) "
            Else
                strQuery = strQuery & ">= '" & MakeUSDATE(CDate(pDateFrom), False) & "') "
            End If
            strQuery &= " AND (EmpReminderOnOff <> 0);"

            ' The connection is taken from the session and neither opened nor closed here;
            ' ExecuteReader needs it to be open already.
            objCmd = New OleDbCommand(strQuery, HttpContext.Current.Session("cnGlobal"))
            objDR = objCmd.ExecuteReader
            Dim strTmp1 As String = "<ul>"
            Dim intIsSub As Integer = 0
            Dim strReminderDate As String = ""

            'For checking both employee & subconsultant contact reminder

            lngCount = 0
            ' Outer list of the reply; each section appends one <li> to it, and the final block
            ' closes it.
            strBodyReminder = "<ul id='browser' class='treeview-gray'>"

            If objDR.HasRows Then
                While objDR.Read
                    ' Each row becomes a file item labelled with the employee custom label when
                    ' IsSub is 0 and the vendor label otherwise, followed by the ID, date and
                    ' message.
                    strTmp1 = strTmp1 & "<li><span class='file'>" & IIf(objDR("IsSub") = 0, Session("gs_Employee_CusLabels_0"), Session("VNDRCustonLabel")) & " (" & objDR("EmployeeID") & ") " & "Reminder dated " & objDR("EmpReminderDate") & " : " & objDR("EmpReminderMessage") & "</span></li>"
                    lngCount = lngCount + 1
                    ' intIsSub and strReminderDate are overwritten on every row, so the folder
                    ' heading built below shows the label and date of the last row read. Example:
                    ' three rows give a heading with the third row's date and "You have 3
                    ' reminder(s)".
                    intIsSub = objDR("IsSub")
                    strReminderDate = objDR("EmpReminderDate") & ""
                End While
                If lngCount > 0 Then
                    ' strTmp1 opened its own <ul>; the "</ul></li>" appended here closes that
                    ' nested list and then the folder item.
                    strBodyReminder = strBodyReminder & "<li><span class='folder'>" & IIf(intIsSub = 0, Session("gs_Employee_CusLabels_0"), Session("VNDRCustonLabel")) & " Reminder dated " & strReminderDate & " :  You have " & lngCount & " reminder(s)</span>" & strTmp1 & "</ul></li>"
                    lngReminderGroupCountIT = lngReminderGroupCountIT + 1
                End If
            End If
        Catch ex As Exception

        End Try

        'Retrieve Employee next important date reminder
        Try
            'The reminder entry is retrieved for the current employee or for any group the employee belongs to
            If Session("gs_UserID").ToUpper() <> "SUPERVISOR" Then
                'Group details are only added to the query when the login user is not the supervisor
                strQuery = "SELECT EmpNextImpDate, IsSub, EmployeeID FROM Employee WHERE ((ReminderFor " _
                                                    & " LIKE '%" & Chr(254) & fp_SqlText(Session("gs_UserID")) & Chr(254) & "%') "

                ' Same ReminderFor matching as the contact reminder above; this section tests
                ' EmpNextImpDate instead of EmpReminderDate, and its flag is EmpLoadReminder.
                Dim dtGroupListings As DataTable = gf_GetDataTable2(CType(Session("cnGlobal"), OleDbConnection), "SELECT DISTINCT EGID FROM EmployeeGroupDetail WHERE EmployeeID = '" & fp_SqlText(Session("gs_UserID")) & "';")
                If dtGroupListings.Rows.Count > 0 Then
                    For Each RowDet As DataRow In dtGroupListings.Rows
                        strQuery = strQuery & " OR (ReminderFor LIKE '%" & Chr(254) & Chr(251) & fp_SqlText(RowDet("EGID")) & Chr(254) & "%') "
                    Next
                End If

                strQuery &= ") AND( EmpNextImpDate "
                dtGroupListings = Nothing

            Else
                'If login user is supervisor then there is no need to put group details into sql query
                strQuery = "SELECT EmpNextImpDate, IsSub, EmployeeID FROM Employee WHERE ( EmpNextImpDate "
            End If
            If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                strQuery = strQuery & ">=#" & MakeUSDATE(CDate(pDateFrom), False) & "#) "
            Else
                strQuery = strQuery & ">= '" & MakeUSDATE(CDate(pDateFrom), False) & "') "
            End If
            strQuery &= " AND (EmpLoadReminder <> 0);"

            objCmd = New OleDbCommand(strQuery, HttpContext.Current.Session("cnGlobal"))
            objDR = objCmd.ExecuteReader
            Dim strTmp2 As String = "<ul>"
            Dim strTmp2Date As String = ""

            lngCount = 0

            If objDR.HasRows Then
                While objDR.Read
                    ' ToShortDateString formats the important date with the current culture,
                    ' whereas the contact section shows EmpReminderDate in its default text form.
                    strTmp2 = strTmp2 & "<li><span class='file'>" & objDR("EmployeeID") & " Important Date Reminder : Next important date for you  is " & CDate(objDR("EmpNextImpDate")).ToShortDateString & "</span></li>"

                    lngCount = lngCount + 1
                End While
                If lngCount > 0 Then
                    strBodyReminder = strBodyReminder & "<li><span class='folder'>Important Date Reminder :  You have " & lngCount & " important date reminder(s)</span>" & strTmp2 & "</ul></li>"
                    lngReminderGroupCountIT = lngReminderGroupCountIT + 1
                End If
            End If
        Catch ex As Exception

        End Try

        'Retrieve Project Due Date reminder
        Try
            ' Lists projects due exactly on pDateFrom's date whose status is not Canceled,
            ' Inactive or Completed. Unlike the other sections, they are shown as one
            ' comma-separated folder line with no nested list.
            strQuery = "SELECT ProjectID FROM Project "

            ' When security is on for a non-SUPERVISOR user and gf_GetSingleSecuritySetting(16,
            ' 14, 17) returns False, only projects listed for the user in EmployeeControl with
            ' ControlType 1 are joined in. Because And does not short-circuit, that setting is
            ' read even for SUPERVISOR.
            If (Session("gs_UserID").ToUpper() <> "SUPERVISOR" AndAlso Session("gb_SecurityOn") = True) And Not gf_GetSingleSecuritySetting(16, 14, 17) Then
                strQuery += " INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE ControlType = 1 AND EmployeeID = '" & fp_SqlText(Session("gs_UserID")) & "') EC "
                strQuery += " ON Project.ProjectID = EC.ControlID "
            End If

            'Projects with status "Completed" are not considered
            If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                'Only today's due dates are shown
                strQuery += " WHERE (DueDate=#" & MakeUSDATE(CDate(pDateFrom), False) & "# AND ProjectStatus <> 'Canceled' AND ProjectStatus <> 'Inactive' AND ProjectStatus <> 'Completed') "
            Else
                'Only today's due dates are shown
                strQuery += " WHERE (DueDate='" & MakeUSDATE(CDate(pDateFrom), False) & "' AND ProjectStatus <> 'Canceled' AND ProjectStatus <> 'Inactive' AND ProjectStatus <> 'Completed') "
            End If

            ' A second setting, (16, 4, 17), further limits the list to projects whose EmployeeID
            ' is the user.
            If (Session("gs_UserID").ToUpper() <> "SUPERVISOR" AndAlso Session("gb_SecurityOn") = True) And Not gf_GetSingleSecuritySetting(16, 4, 17) Then
                strQuery &= " AND Project.EmployeeID = '" & fp_SqlText(Session("gs_UserID")) & "'"
            End If

            objCmd = New OleDbCommand(strQuery, HttpContext.Current.Session("cnGlobal"))
            objDR = objCmd.ExecuteReader

            lngCount = 0
            If objDR.HasRows Then
                While objDR.Read
                    ' Each ID is followed by ", ", and the last separator is removed once all rows
                    ' are read.
                    strDueProjects = strDueProjects & objDR("ProjectID") & ", "
                    lngCount = lngCount + 1
                End While
                If lngCount > 0 Then
                    ' Trim drops the trailing space and Substring drops the final comma. Example:
                    ' "P1, P2, " becomes "P1, P2," and then "P1, P2".
                    strDueProjects = strDueProjects.Trim.Substring(0, strDueProjects.Trim.Length - 1)
                    ' The count picks singular or plural wording; the plural form appends "s" to
                    ' the project custom label.
                    If lngCount = 1 Then
                        strDueProjects = lngCount & " " & Session("gs_Project_CusLabels_0") & " [" & strDueProjects & "] is due today."
                    Else
                        strDueProjects = lngCount & " " & Session("gs_Project_CusLabels_0") & "s [" & strDueProjects & "] are due today."
                    End If
                    strBodyReminder = strBodyReminder & "<li><span class='folder'>" & Session("gs_Project_CusLabels_0") & " Due Date Reminder : " & strDueProjects & "</span></li>"
                    lngReminderGroupCountIT = lngReminderGroupCountIT + 1
                End If
            End If


        Catch ex As Exception

        End Try

        'Retrieve Minmum Retainer reminder
        'Code copied from function GP_UpdateReminderTable 
        Try
            'need to calculate available retainer, query copied from rptRetUtil
            strQuery = "SELECT ProjectID, Project.MinimumRetainer, (Received - Applied) AS RetainerAvailable From (Project LEFT JOIN"

            ' Derived table Q1 pairs, per project, Received (sum of TransactionPayAmtApplied on
            ' rows whose TransactionInvNum is '0', excluding the '{CLIENT RETAINER}' project ID)
            ' with Applied (sum of PRA over all that project's rows). The outer Project LEFT JOIN
            ' keeps projects with no receipts, leaving RetainerAvailable null for them.
            strQuery += " (SELECT * FROM "

            strQuery += " (SELECT ProjectID AS P1, SUM(TransactionTable.TransactionPayAmtApplied) AS Received "
            strQuery += " FROM TransactionTable WHERE TransactionTable.TransactionInvNum='0' And ProjectID <>'{CLIENT RETAINER}' "
            strQuery += " GROUP BY TransactionTable.ProjectID) AS RetainerReceived "

            strQuery += " LEFT JOIN "

            ' Applied is joined LEFT onto Received, so a project with receipts but no PRA rows
            ' gets a null Applied and therefore a null Received - Applied.
            strQuery += " (SELECT ProjectID AS P2, SUM(TransactionTable.PRA) AS Applied "
            strQuery += " FROM TransactionTable "
            strQuery += " GROUP BY TransactionTable.ProjectID) AS RetainerPaid "

            strQuery += " ON RetainerReceived.P1 = RetainerPaid.P2"


            strQuery += " ) Q1 ON Project.ProjectID = Q1.P1)"

            ' Same project-access restriction as the due-date section. The parentheses around the
            ' Project LEFT JOIN let this extra INNER JOIN chain onto it, as Jet needs parentheses
            ' when joining more than two sources.
            If (Session("gs_UserID").ToUpper() <> "SUPERVISOR" AndAlso Session("gb_SecurityOn") = True) And Not gf_GetSingleSecuritySetting(16, 14, 17) Then
                strQuery += "INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE ControlType = 1 AND EmployeeID = '" & fp_SqlText(Session("gs_UserID")) & "') EC "
                strQuery += "ON Project.ProjectID = EC.ControlID "
            End If

            ' A project is listed when MinimumRetainer exceeds the available amount, or when a
            ' positive MinimumRetainer has no computable available amount. Example:
            ' MinimumRetainer 500, Received 800, Applied 400 leaves 400 available, so it is
            ' listed; with Applied 200 it leaves 600 and is not.
            strQuery += " WHERE (Project.MinimumRetainer > (Received - Applied) "
            strQuery += " OR (Project.MinimumRetainer > 0 AND (Received - Applied) IS NULL)) "

            If (Session("gs_UserID").ToUpper() <> "SUPERVISOR" AndAlso Session("gb_SecurityOn") = True) And Not gf_GetSingleSecuritySetting(16, 4, 17) Then
                strQuery &= " AND Project.EmployeeID = '" & fp_SqlText(Session("gs_UserID")) & "'"
            End If

            strQuery += " ;"

            lngCount = 0
            ' strTmpLoop opens a nested <ul> that the folder line closes.
            Dim strTmpLoop As String = "<ul>"
            objCmd = New OleDbCommand(strQuery, HttpContext.Current.Session("cnGlobal"))
            objDR = objCmd.ExecuteReader
            While objDR.Read()
                lngCount = lngCount + 1
                ' A null MinimumRetainer or RetainerAvailable is shown as 0 so FormatCurrency
                ' never receives DBNull; gs_DecimalPlaces sets the number of digits.
                strTmpLoop = strTmpLoop & "<li><span class='file'>Minimum Retainer Reminder for " & Session("gs_Project_CusLabels_0") & ": " & objDR("ProjectID") & " Minimum Retainer/Available Retainer: " & FormatCurrency(If(objDR("MinimumRetainer") Is DBNull.Value, 0, objDR("MinimumRetainer")), gs_DecimalPlaces) & "/" & FormatCurrency(If(objDR("RetainerAvailable") Is DBNull.Value, 0, objDR("RetainerAvailable")), gs_DecimalPlaces) & "</span></li>"
            End While
            If lngCount > 0 Then
                strBodyReminder = strBodyReminder & "<li><span class='folder'>" & Session("gs_Project_CusLabels_0") & " Minimum Retainer Reminder : You have " & lngCount & " Minimum Retainer Reminder  </span>" & strTmpLoop & "</ul></li>"
                lngReminderGroupCountIT = lngReminderGroupCountIT + 1
            End If
        Catch ex As Exception

        End Try


        'Retrieve billing schedule reminder
        Try
            ' Jet gets DISTINCTROW and other providers a plain SELECT; the remaining clauses are
            ' shared.
            If (Session("gs_DataProvider").ToString.ToUpper = "JET") Then
                strQuery = "SELECT DISTINCTROW BSDCounter,  "
            Else
                strQuery = "SELECT BSDCounter, "
            End If

            strQuery = strQuery & " BSDAmount, ProjectID "
            strQuery = strQuery & " FROM BillingScheduleDetail"
            'Finds the previous billing schedule invoices that have not been generated yet
            If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                strQuery = strQuery & " WHERE (((BillingScheduleDetail.BSDDate)<= #" & MakeUSDATE(CDate(pDateFrom), False) & "#) AND"
            Else
                strQuery = strQuery & " WHERE (((BillingScheduleDetail.BSDDate)<= '" & MakeUSDATE(CDate(pDateFrom), False) & "') AND"
            End If
            ' AND binds tighter than OR here, so a row matches when it is dated on or before
            ' pDateFrom with a null BSDStatus, or when BSDStatus holds any value other than 'P',
            ' whatever its date.
            strQuery = strQuery & " ((BillingScheduleDetail.BSDStatus) Is Null)) OR "
            strQuery = strQuery & " (((BillingScheduleDetail.BSDStatus)<>'P'));"

            ' totalAmount accumulates BSDAmount across the rows and appears in the folder heading
            ' right after gs_decCurrSym, while each item shows its own raw BSDAmount.
            Dim totalAmount As Double = 0
            Dim str As String = "<ul>"

            lngCount = 0

            objCmd = New OleDbCommand(strQuery, HttpContext.Current.Session("cnGlobal"))
            objDR = objCmd.ExecuteReader

            While objDR.Read
                lngCount = lngCount + 1
                totalAmount = totalAmount + CDbl(objDR("BSDAmount"))
                str = str & "<li><span class='file'>Process Invoice for " & objDR("ProjectID") & " :   Amount " & gs_decCurrSym & " " & objDR("BSDAmount") & "</span></li>"

            End While

            If lngCount > 0 Then
                strBodyReminder = strBodyReminder & "<li><span class='folder'>Billing Reminder :  You have " & lngCount & " invoices worth " & gs_decCurrSym & totalAmount & " </span>" & str & "</ul></li>"
                lngReminderGroupCountIT = lngReminderGroupCountIT + 1
            End If
        Catch ex As Exception

        End Try

        'Retrieve Unprinted Invoices reminder
        Try
            Dim totalAmount As Double = 0
            Dim str As String = "<ul>"
            ' Groups qualifying transaction rows by invoice number and sums TransactionInvBillAmt,
            ' so each item is one invoice with its total.
            strQuery = "SELECT Sum(TransactionTable.TransactionInvBillAmt) AS cAmount, TransactionTable.TransactionInvNum "

            ' The EmployeeControl join is wrapped in parentheses so the optional Project join
            ' below can follow it in Jet syntax; when the join is skipped, FROM names the bare
            ' table.
            If (Session("gs_UserID").ToUpper() <> "SUPERVISOR" AndAlso Session("gb_SecurityOn") = True) And Not gf_GetSingleSecuritySetting(16, 14, 17) Then
                strQuery += " FROM (TransactionTable "
                strQuery += " INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = '" & fp_SqlText(Session("gs_UserID")) & "') EC "
                strQuery += " ON TransactionTable.ProjectID = EC.ControlID "
                strQuery += " )"
            Else
                strQuery += " FROM TransactionTable "
            End If
            ' When security is on for a non-SUPERVISOR user without setting (13, 5, 20), only
            ' invoices on projects whose EmployeeID is the user are kept. The WHERE is then opened
            ' with that test followed by AND, so the shared conditions below can be appended in
            ' either case.
            If (Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper() <> "SUPERVISOR") AndAlso Not gf_GetSingleSecuritySetting(13, 5, 20) Then
                strQuery += " INNER JOIN (SELECT ProjectID AS PID, EmployeeID as EID FROM Project) AS Prj ON TransactionTable.ProjectID = Prj.PID "
                strQuery += " WHERE EID = '" & fp_SqlText(Session("gs_UserID")) & "' AND "
            Else
                strQuery += " WHERE "
            End If

            ' A row qualifies when TransactionInvSendBillFlag is 'Y', it is not a draft (IsDraft 0
            ' or null), it has an invoice number other than '0', and PayID is null.
            strQuery = strQuery & " (((TransactionTable.TransactionInvSendBillFlag)='Y') AND "
            strQuery = strQuery & "((TransactionTable.IsDraft)=0 Or (TransactionTable.IsDraft) Is Null) AND "
            strQuery = strQuery & "((TransactionTable.TransactionInvNum)<>'0') AND ((TransactionTable.PayID) Is Null)) "
            strQuery = strQuery & "GROUP BY TransactionTable.TransactionInvNum;"

            objCmd = New OleDbCommand(strQuery, HttpContext.Current.Session("cnGlobal"))
            objDR = objCmd.ExecuteReader
            lngCount = 0

            While objDR.Read
                lngCount = lngCount + 1
                totalAmount = totalAmount + CDbl(objDR("cAmount"))
                str = str & "<li><span class='file'>Unprinted invoices for " & objDR("TransactionInvNum") & " :   Amount " & gs_decCurrSym & " " & objDR("cAmount") & "</span></li>"

            End While

            If lngCount > 0 Then
                ' IIf adds "s" when the count is not 1.
                strBodyReminder = strBodyReminder & "<li><span class='folder'>Invoice Reminder : You have " & lngCount & " unprinted invoice" & IIf(lngCount = 1, "", "s") & "</span>" & str & "</ul></li>"
                lngReminderGroupCountIT = lngReminderGroupCountIT + 1
            End If
        Catch ex As Exception

        End Try

        'Retrieve PurchaseOrdre reminder
        Try
            ' Purchase orders with ApprovalStatus 1 whose ApprovedBy is the session user; each
            ' becomes one item naming PONumber and VendorID.
            strQuery = "SELECT PONumber, VendorID "
            strQuery = strQuery & " FROM PurchaseOrder"
            strQuery = strQuery & " WHERE ApprovalStatus= 1 AND  ApprovedBy = '" & fp_SqlText(Session("gs_UserID")) & "'"
            lngCount = 0
            Dim strTmpLoop As String = "<ul>"
            objCmd = New OleDbCommand(strQuery, HttpContext.Current.Session("cnGlobal"))
            objDR = objCmd.ExecuteReader
            While objDR.Read()
                lngCount = lngCount + 1
                strTmpLoop = strTmpLoop & "<li><span class='file'>" & Session("PurchaseOrder_CustomLabel") & " No. " & objDR("PONumber") & " for " & objDR("VendorID") & " waiting for your approval " & "</span></li>"
            End While
            If lngCount > 0 Then
                strBodyReminder = strBodyReminder & "<li><span class='folder'>" & Session("PurchaseOrder_CustomLabel") & " Reminder : " & lngCount & Session("PurchaseOrder_CustomLabel") & " (s) waiting for your approval  </span>" & strTmpLoop & "</ul></li>"
                lngReminderGroupCountIT = lngReminderGroupCountIT + 1
            End If
        Catch ex As Exception

        End Try

        'Retrieve vendorbills reminder
        Try
            ' Vendor bills with ApprovalStatus 1 or 3 whose ApprovedBy is the session user; each
            ' becomes one item naming BillNumber and VendorID.
            strQuery = "SELECT BillNumber, VendorID "
            strQuery = strQuery & " FROM VendorBill"
            strQuery = strQuery & " WHERE (ApprovalStatus=1 or ApprovalStatus = 3) AND  ApprovedBy = '" & fp_SqlText(Session("gs_UserID")) & "'"
            lngCount = 0
            Dim strTmpLoop As String = "<ul>"
            objCmd = New OleDbCommand(strQuery, HttpContext.Current.Session("cnGlobal"))
            objDR = objCmd.ExecuteReader
            While objDR.Read()
                lngCount = lngCount + 1
                strTmpLoop = strTmpLoop & "<li><span class='file'>" & Session("VNDRCustonLabel") & " Bill No. " & objDR("BillNumber") & " for " & objDR("VendorID") & " waiting for your approval " & "</span></li>"
            End While
            If lngCount > 0 Then
                strBodyReminder = strBodyReminder & "<li><span class='folder'>" & Session("VNDRCustonLabel") & " Bill Reminder : " & lngCount & Session("VNDRCustonLabel") & " Bill(s) waiting for your approval  </span>" & strTmpLoop & "</ul></li>"
                lngReminderGroupCountIT = lngReminderGroupCountIT + 1
            End If

        Catch ex As Exception

        End Try

        'Retrieve PTO Request reminder
        Try
            ' GROUP BY EmployeeID yields one row per requesting employee, so the count is
            ' employees with pending requests, not requests.
            strQuery = "SELECT EmployeeID "
            strQuery = strQuery & " FROM PTORequests"
            strQuery = strQuery & " WHERE (ApprovalStatus=1 or ApprovalStatus = 3) AND  ApprovedBy = '" & fp_SqlText(Session("gs_UserID")) & "' GROUP BY EmployeeID"
            lngCount = 0
            Dim strTmpLoop As String = "<ul>"
            objCmd = New OleDbCommand(strQuery, HttpContext.Current.Session("cnGlobal"))
            objDR = objCmd.ExecuteReader
            While objDR.Read()
                lngCount = lngCount + 1
                strTmpLoop = strTmpLoop & "<li><span class='file'>PTO request by " & objDR("EmployeeID") & " waiting for your approval " & "</span></li>"
            End While
            If lngCount > 0 Then
                strBodyReminder = strBodyReminder & "<li><span class='folder'>PTO Request Reminder : " & lngCount & " PTO request(s) waiting for your approval  </span>" & strTmpLoop & "</ul></li>"
                lngReminderGroupCountIT = lngReminderGroupCountIT + 1
            End If

        Catch ex As Exception

        End Try

        'Retrieve ToDoTable reminder
        Try

            ' The UNION's first half takes to-dos that someone else owns and assigned to the user
            ' and tags them MY = '0'; the second half takes the user's own to-dos and tags them
            ' '1'. Both halves need RemindOn on or after pDateFrom and Status 'Active'. Because
            ' OwnerID differs between the halves, no row appears in both.
            strQuery = "SELECT  EntryType, Subject,  EndDate, OwnerID, '0' as [MY] FROM ToDoTable WHERE ("
            'To-do entries assigned to the user by others
            strQuery = strQuery & "( OwnerID <> '" & fp_SqlText(Session("gs_UserID")) & "' AND AssignedTo ='" & fp_SqlText(Session("gs_UserID")) & "' ) AND "
            strQuery &= " RemindOn "

            If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                strQuery = strQuery & ">=#" & MakeUSDATE(CDate(pDateFrom), False) & "#) "
            Else
                strQuery = strQuery & ">= '" & MakeUSDATE(CDate(pDateFrom), False) & "') "
            End If
            strQuery = strQuery & "AND (Status='Active') "

            strQuery = strQuery & "UNION "
            strQuery = strQuery & "SELECT  EntryType, Subject, EndDate, OwnerID, '1' as [MY] FROM ToDoTable WHERE ("
            strQuery = strQuery & "(OwnerID = '" & fp_SqlText(Session("gs_UserID")) & "') AND "
            strQuery &= " RemindOn "

            If Session("gs_DataProvider").ToString.ToUpper() = "JET" Then
                strQuery = strQuery & ">=#" & MakeUSDATE(CDate(pDateFrom), False) & "#) "
            Else
                strQuery = strQuery & ">= '" & MakeUSDATE(CDate(pDateFrom), False) & "') "
            End If

            strQuery = strQuery & "AND (Status='Active')"


            lngCount = 0
            Dim strinnerbodyMY As String = "<ul>"
            Dim strinnerbodynotMY As String = "<ul>"
            Dim lngNotMYcount As Integer = 0
            objCmd = New OleDbCommand(strQuery, HttpContext.Current.Session("cnGlobal"))
            objDR = objCmd.ExecuteReader
            While objDR.Read()

                ' Rows are split on the MY tag into two lists with separate counters, and each
                ' non-empty list is emitted as its own folder below.
                If objDR("MY") = "1" Then
                    strinnerbodyMY = strinnerbodyMY & "<li><span class='file'>"

                    ' EntryType 0 to 3 map to the employee, vendor, client and project custom
                    ' labels and 17 to "General"; any other value adds no label, so the item text
                    ' starts with " : ".
                    Select Case objDR("EntryType")
                        Case 0 : strinnerbodyMY = strinnerbodyMY & Session("gs_Employee_CusLabels_0")
                        Case 1 : strinnerbodyMY = strinnerbodyMY & Session("VNDRCustonLabel")
                        Case 2 : strinnerbodyMY = strinnerbodyMY & Session("Client_CustomLabel")
                        Case 3 : strinnerbodyMY = strinnerbodyMY & Session("gs_Project_CusLabels_0")
                        Case 17 : strinnerbodyMY = strinnerbodyMY & "General"
                    End Select

                    strinnerbodyMY = strinnerbodyMY & " : " & objDR("Subject") & " (task assigned by " & objDR("OwnerID") & ")" & "</span></li>"

                    lngCount = lngCount + 1
                Else
                    strinnerbodynotMY = strinnerbodynotMY & "<li><span class='file'>"

                    Select Case objDR("EntryType")
                        Case 0 : strinnerbodynotMY = strinnerbodynotMY & Session("gs_Employee_CusLabels_0")
                        Case 1 : strinnerbodynotMY = strinnerbodynotMY & Session("VNDRCustonLabel")
                        Case 2 : strinnerbodynotMY = strinnerbodynotMY & Session("Client_CustomLabel")
                        Case 3 : strinnerbodynotMY = strinnerbodynotMY & Session("gs_Project_CusLabels_0")
                        Case 17 : strinnerbodynotMY = strinnerbodynotMY & "General"
                    End Select

                    strinnerbodynotMY = strinnerbodynotMY & " : " & objDR("Subject") & " (task end date " & objDR("EndDate") & ")" & "</span></li>"

                    lngNotMYcount = lngNotMYcount + 1

                End If

            End While
            If lngCount > 0 Then
                strBodyReminder = strBodyReminder & "<li><span class='folder'>To-Do Tasks Assigned to Me Reminder : You have " & lngCount & " To-Do Task(s) reminder  </span>" & strinnerbodyMY & "</ul></li>"
                lngReminderGroupCountIT = lngReminderGroupCountIT + 1
            End If
            If lngNotMYcount > 0 Then
                strBodyReminder = strBodyReminder & "<li><span class='folder'>My To-Do Tasks Reminder : You have " & lngNotMYcount & " To-Do Task(s) reminder  </span>" & strinnerbodynotMY & "</ul></li>"
                lngReminderGroupCountIT = lngReminderGroupCountIT + 1
            End If
        Catch ex As Exception

        End Try

        'Retrieve late entries reminder
        Try
            ' Runs the same late-task query for three scopes: i = 0 takes to-dos the user owns, i
            ' = 1 takes to-dos others assigned to the user, and i = 2 takes to-dos linked through
            ' LinkedRecordID to projects whose EmployeeID is the user. Each scope with rows gets
            ' its own folder. The Try wraps the whole loop, so an error in one scope also skips
            ' the scopes after it.
            For i As Integer = 0 To 2
                Dim Tasktype As String = ""
                Dim entrytype As String = ""
                strQuery = "SELECT ToDoID, EntryType, Subject, StartDate, EndDate, Priority, RemindOn, OwnerID "
                strQuery += " FROM ToDoTable "
                If i = 0 Then 'MY tasks
                    strQuery += " WHERE ( OwnerID = '" & fp_SqlText(Session("gs_UserID")) & "' )  "
                    Tasktype = " (My tasks) "
                ElseIf i = 1 Then
                    'To-do entries assigned to the user by others
                    strQuery += " WHERE ( OwnerID <> '" & fp_SqlText(Session("gs_UserID")) & "' AND AssignedTo ='" & fp_SqlText(Session("gs_UserID")) & "' )  "
                    Tasktype = " (Assigned to me) "
                Else
                    strQuery += " INNER JOIN Project ON Project.ProjectID = ToDoTable.LinkedRecordID "
                    strQuery += " WHERE Project.EmployeeID = '" & fp_SqlText(Session("gs_UserID")) & "'"
                    Tasktype = " (" & Session("gs_Project_CusLabels_0") & "s I Manage) "
                End If

                ' A task is late when DateCompleted is null, it has an EndDate on or before
                ' pDateFrom, and its Status is 'Active'.
                strQuery += " AND DateCompleted IS NULL AND EndDate IS NOT NULL "

                'End due date condition
                strQuery += " AND ( EndDate "
                ' Here the provider test is for "SQL", and any other provider name gets Jet-style
                ' # literals.
                Select Case UCase(Session("gs_DataProvider"))
                    Case "SQL" : strQuery = strQuery & "<= '" & MakeUSDATE(CDate(pDateFrom), False) & "') "
                    Case Else : strQuery = strQuery & "<= #" & MakeUSDATE(CDate(pDateFrom), False) & "#) "
                End Select
                strQuery = strQuery & "AND (Status='Active')"
                strQuery = strQuery & ";"

                lngCount = 0
                Dim strTmpLoop As String = "<ul>"
                objCmd = New OleDbCommand(strQuery, HttpContext.Current.Session("cnGlobal"))
                objDR = objCmd.ExecuteReader
                While objDR.Read()
                    ' EntryType is turned into text with & "" before matching; values outside 0 to
                    ' 3, including 17, fall to "General".
                    Select Case objDR("EntryType") & ""
                        Case 0 : entrytype = Session("gs_Employee_CusLabels_0")
                        Case 1 : entrytype = Session("VNDRCustonLabel")
                        Case 2 : entrytype = Session("Client_CustomLabel")
                        Case 3 : entrytype = Session("gs_Project_CusLabels_0")
                        Case Else : entrytype = "General"
                    End Select
                    lngCount = lngCount + 1
                    strTmpLoop = strTmpLoop & "<li><span class='file'>" & entrytype & " Task : " & objDR("Subject") & " " & CDate(objDR("EndDate")).ToShortDateString & "</span></li>"
                End While
                If lngCount > 0 Then
                    strBodyReminder = strBodyReminder & "<li><span class='folder'>Late To Do Tasks " & Tasktype & " :  You have " & lngCount & " Late To-Do Task(s) reminder  </span> " & strTmpLoop & "</ul></li>"
                    lngReminderGroupCountIT = lngReminderGroupCountIT + 1
                End If
            Next


        Catch ex As Exception

        End Try

        'Retrieve Unsubmitted time entries reminder
        Try
            ' Runs only when security is off, or when setting (8, 1, 27) is granted and
            ' Session("MainSecurity_TC") is True, and then only when the
            ' FRMTIMECARD_PROMPT_SUBMIT_TE_ENTRIES setting read through gf_GetSettings evaluates
            ' to True.
            If (Session("gb_SecurityOn") = False OrElse (gf_GetSingleSecuritySetting(8, 1, 27) _
                And Session("MainSecurity_TC") = True)) Then

                If gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_PROMPT_SUBMIT_TE_ENTRIES", "0", False, "") Then
                    If Session("gs_UserID").ToUpper() <> "SUPERVISOR" Then

                        ' Each branch sums Ahours per ProjectID over entries with ApprovalStatus
                        ' 0; the two branches differ only in their extra filter.
                        strQuery = "SELECT SUM(Ahours) as SumTE, Timeentry.ProjectID "
                        strQuery += " FROM TimeEntry WHERE "
                        strQuery += " TimeEntry.ApprovalStatus = 0 "
                        strQuery += " AND (VendorBillID IS NULL) GROUP BY ProjectID ;"

                    Else

                        strQuery = "SELECT SUM(Ahours) as SumTE ,Timeentry.ProjectID "
                        strQuery += " FROM TimeEntry WHERE "
                        strQuery += " TimeEntry.ApprovalStatus = 0 AND TimeEntry.EmployeeID = '" & fp_SqlText(Session("gs_UserID")) & "' GROUP BY ProjectID ;"

                    End If
                    lngCount = 0
                    Dim strTmpLoop As String = "<ul>"
                    objCmd = New OleDbCommand(strQuery, HttpContext.Current.Session("cnGlobal"))
                    objDR = objCmd.ExecuteReader
                    While objDR.Read()
                        lngCount = lngCount + 1
                        strTmpLoop = strTmpLoop & "<li><span class='file'>Time Entries waiting for submission for " & Session("gs_Project_CusLabels_0") & ": " & objDR("ProjectID") & " hours " & objDR("SumTE") & "</span></li>"
                    End While
                    If lngCount > 0 Then
                        strBodyReminder = strBodyReminder & "<li><span class='folder'>Time Entry Un-Submitted Reminder :  You have " & lngCount & " Un-Submitted Time Entries  </span>" & strTmpLoop & "</ul></li>"
                        lngReminderGroupCountIT = lngReminderGroupCountIT + 1
                    End If
                End If
            End If
        Catch ex As Exception

        End Try

        'Retrieve Unsubmitted Expense entries reminder
        Try
            ' Same structure as the time-entry section, summing ELChgAmt per project from
            ' ExpenseLog. It is gated by setting (10, 1, 26) and Session("MainSecurity_EL"), and
            ' it reads the same FRMTIMECARD_PROMPT_SUBMIT_TE_ENTRIES setting as the time-entry
            ' section.
            If (Session("gb_SecurityOn") = False OrElse (gf_GetSingleSecuritySetting(10, 1, 26) _
                And Session("MainSecurity_EL") = True)) Then

                If gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_PROMPT_SUBMIT_TE_ENTRIES", "0", False, "") Then
                    If Session("gs_UserID").ToUpper() <> "SUPERVISOR" Then

                        strQuery = "SELECT SUM(ELChgAmt) as SumEL, ExpenseLog.ProjectID "
                        strQuery += " FROM ExpenseLog WHERE "
                        strQuery += " ExpenseLog.ApprovalStatus = 0 "
                        strQuery += " AND (VendorBillID IS NULL) GROUP BY ProjectID ;"

                    Else

                        strQuery = "SELECT SUM(ELChgAmt) as SumEL ,ExpenseLog.ProjectID "
                        strQuery += " FROM ExpenseLog WHERE "
                        strQuery += " ExpenseLog.ApprovalStatus = 0 AND ExpenseLog.EmployeeID = '" & fp_SqlText(Session("gs_UserID")) & "' GROUP BY ProjectID ;"

                    End If

                    lngCount = 0
                    Dim strTmpLoop As String = "<ul>"
                    objCmd = New OleDbCommand(strQuery, HttpContext.Current.Session("cnGlobal"))
                    objDR = objCmd.ExecuteReader
                    While objDR.Read()
                        lngCount = lngCount + 1
                        strTmpLoop = strTmpLoop & "<li><span class='file'>Expense Entries waiting for submission for " & Session("gs_Project_CusLabels_0") & ": " & objDR("ProjectID") & " amount " & objDR("SumEL") & "</span></li>"
                    End While
                    If lngCount > 0 Then
                        strBodyReminder = strBodyReminder & "<li><span class='folder'>Expense Entry Un-Submitted Reminder : You have " & lngCount & " Un-Submitted Expense Entries  </span>" & strTmpLoop & "</ul></li>"
                        lngReminderGroupCountIT = lngReminderGroupCountIT + 1
                    End If

                End If

            End If
        Catch ex As Exception

        End Try

        Try
            ' Closes the outer <ul>; when no section appended a folder, the whole body is replaced
            ' by the message, and any error while writing sends the same message.
            strBodyReminder = strBodyReminder & "</ul>"
            If lngReminderGroupCountIT = 0 Then
                strBodyReminder = "<br><br><center><b>You do not have any reminders</b></center>"
            End If
            Response.Write(strBodyReminder)


        Catch ex As Exception
            Response.Write("<br><br><center><b>You do not have any reminders</b></center>")
        Finally
            ' Closes the reader and disposes the command left by the last section that ran.
            objDR.Close()
            objDR = Nothing
            objCmd.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Writes an HTML list of up to five unread messages addressed to the user (MessageReaded 0,
    ''' DeleteStatus not 2), newest first, each cut to its first 30 characters plus " ...".
    ''' </summary>
    Private Sub fp_getMessage()
        Dim strQuery As String = ""
        Dim objDR As OleDbDataReader = Nothing
        Dim objCmd As OleDbCommand = Nothing
        Dim lngCount As Integer = 0
        Dim strOutput As String = ""
        Try
            'Messages are matched on the MessageTo column

            strQuery = "SELECT TOP 5 MessageID, MessageDate, MessageFrom, MessageReaded, "
            ' SQL Server uses SUBSTRING and Jet uses MID for the same cut; both start at position
            ' 1.
            If Session("gs_DataProvider").ToString.ToUpper = "SQL" Then
                strQuery = strQuery & "SUBSTRING([Message],1,30) + ' ...' AS [Message] FROM MessageTable WHERE MessageTo='" & fp_SqlText(Session("gs_UserID")) & "' "
                strQuery = strQuery & " AND (MessageReaded=0) AND DeleteStatus <> 2 "
                strQuery = strQuery & " ORDER BY MessageDate DESC;"
            Else
                strQuery = strQuery & " MID([Message],1,30) + ' ...' AS [Message] FROM MessageTable WHERE MessageTo='" & fp_SqlText(Session("gs_UserID")) & "' "
                strQuery = strQuery & " AND (MessageReaded=0) AND DeleteStatus <> 2 "
                strQuery = strQuery & " ORDER BY MessageDate DESC;"
            End If

            objCmd = New OleDbCommand(strQuery, HttpContext.Current.Session("cnGlobal"))
            objDR = objCmd.ExecuteReader
            strOutput = "<ul class='MessageSummary'>"
            If objDR.HasRows Then
                While objDR.Read()
                    ' Each item is a link whose script sets parent.location, so the parent page,
                    ' not this frame, navigates to wbFrmMain.aspx with the message view as
                    ' pageLink and the MessageID in its query string.
                    strOutput = strOutput & "<li><a href='javascript:parent.location.href=""wbFrmMain.aspx?pageLink=Message/MessageView.aspx?MessageID=" & objDR("MessageID").ToString() & "&pageTitle=Message&currentTabButton=tab_message""'>" & objDR("Message") & "  From : " & objDR("MessageFrom") & "</a></li>"
                    lngCount = lngCount + 1
                End While
            End If
            strOutput = strOutput & "</ul>"
            ' With no rows lngCount stays 0, so the empty list is replaced by the empty-inbox
            ' text; the Catch writes the same text on any error.
            If lngCount = 0 Then
                strOutput = "<br><br><center>You have no new messages in your inbox</center>"
            End If
            Response.Write(strOutput)

        Catch ex As Exception
            Response.Write("<br><br><center>You have no new messages in your inbox</center>")
        Finally
            If Not objDR Is Nothing Then
                objDR.Close()
            End If
            objCmd.Dispose()

        End Try
    End Sub
    ''' <summary>
    ''' Returns eight pipe-separated flags for an expense row held in Session("ExpenseTableAJAX"),
    ''' found where ExpID equals ID. The row's ID column packs fields joined by " |. ": index 2 is
    ''' tested for "B" and "NB" and index 5 for "NR". Example: index 5 not "NR", index 2 "B",
    ''' ExpPartofContract not "-1" and the tax box ticked give "1|0|1|0|1|0|-1|-1". A blank ID
    ''' writes an empty reply.
    ''' </summary>
    Protected Sub getELMoreOptionsIstTime()
        Dim dtExpenseTableAJAX As New DataTable, dr As DataRow()
        Dim strSplitter() As String = Nothing
        Dim strOut As String = ""
        Try
            If (Request.QueryString("ID").Trim <> "") Then
                dtExpenseTableAJAX = Session("ExpenseTableAJAX")
                ' The ID is inserted into the DataTable.Select filter as a quoted literal, so it
                ' must not contain a single quote.
                dr = dtExpenseTableAJAX.Select("ExpID = '" & Request.QueryString("ID").Trim() & "'")
                ' With no matching row strSplitter stays Nothing, so the first index used below
                ' throws and the Catch writes the still-empty strOut.
                If Not dr Is Nothing AndAlso dr.Length > 0 Then
                    strSplitter = Split(dr(0).Item("ID").ToString, " |. ")
                    'strSplitter(0): Index(ELIndex) + 1 '
                    'strSplitter(1): EmployeeID
                    'strSplitter(2): ELBillableFlag
                    'strSplitter(3): ProjectID
                    'strSplitter(4): ActivityID
                End If
                Dim strSql As String
                Dim strIncludeTax As String

                Dim strAmountIncludesTax As String = "0"
                ' strAmountIncludesTax becomes "1" only when a ProjectID is given, that project's
                ' ExpPartofContract is not "-1", and the packed billable field is "B"; without a
                ' ProjectID it stays "0".
                If (Request.QueryString("ProjectID").Trim <> "") Then
                    strSql = "SELECT ExpPartofContract FROM Project WHERE ProjectID='" & fp_SqlText(Request.QueryString("ProjectID").Trim) & "'"
                    If gf_ExecuteQueryScalar(strSql, Session("CnGlobal")) = "-1" Then
                        strAmountIncludesTax = "0"
                    Else
                        If strSplitter(2) = "B" Then
                            strAmountIncludesTax = "1"
                        Else
                            strAmountIncludesTax = "0"
                        End If
                    End If
                End If

                strIncludeTax = "0"
                ' The tax flag is "-1" only for the exact text "true"; a missing parameter is
                ' tested for Nothing first so Trim is never called on it.
                If (Not Request.QueryString("chkAmountIncludesPurchaseTax") Is Nothing) AndAlso Request.QueryString("chkAmountIncludesPurchaseTax").Trim = "true" Then
                    strIncludeTax = "-1"
                Else
                    strIncludeTax = "0"
                End If

                ' The fields are built in a fixed order that the caller splits on "|", so adding
                ' or moving one shifts every later field.
                If strSplitter(5) = "NR" Then
                    strOut = "0"
                Else
                    strOut = "1"
                End If
                'Next 3 values for not implemented checkbox
                strOut &= "|0|"
                strOut &= strAmountIncludesTax
                strOut &= "|0|"
                If strSplitter(2) = "NB" Then
                    strOut &= "0"
                Else
                    strOut &= "1"
                End If
                strOut &= "|0|"
                strOut &= strIncludeTax
                strOut &= "|" & strIncludeTax
                Response.Write(strOut)
            Else
                Response.Write(strOut)
            End If

        Catch ex As Exception
            Response.Write(strOut)
        Finally
            If Not dtExpenseTableAJAX Is Nothing Then dtExpenseTableAJAX.Dispose()
            dtExpenseTableAJAX = Nothing
            dr = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Returns five pipe-separated fields for a time-card activity row in
    ''' Session("TcSTActivityTableAJAX"), found where ActivityID equals ID. The first field is "0"
    ''' when the packed billable field (index 2) is "NB" and "-1" otherwise, the next two are "0",
    ''' and the last two are empty, e.g. "-1|0|0||". A blank ID, a missing row or any error writes
    ''' the initial "||||", which has the same five-field shape.
    ''' </summary>
    Protected Sub getTEMoreOptionsIstTime()
        Dim dtTcSTActivity As New DataTable, dr As DataRow()
        Dim strSplitter() As String = Nothing
        Dim strOut As String = "||||"
        Try
            If (Request.QueryString("ID").Trim <> "") Then
                dtTcSTActivity = Session("TcSTActivityTableAJAX")
                dr = dtTcSTActivity.Select("ActivityID = '" & Request.QueryString("ID").Trim() & "'")
                If Not dr Is Nothing AndAlso dr.Length > 0 Then
                    strSplitter = Split(dr(0).Item("ID").ToString, " |. ")
                    'strSplitter(0): Index(TCSTIndex) + 1 '
                    'strSplitter(1): EmployeeID
                    'strSplitter(2): TCBillableFlag
                    'strSplitter(3): ProjectID
                    'strSplitter(4): ActivityID
                    'strSplitter(5): Start Time
                    'strSplitter(6): End Time
                End If
                If strSplitter(2) = "NB" Then
                    strOut = "0"
                Else
                    strOut = "-1"
                End If
                strOut &= "|0"
                strOut &= "|0"
                strOut &= "|"
                strOut &= "|"
                Response.Write(strOut)
            Else
                Response.Write(strOut)
            End If

        Catch ex As Exception
            Response.Write(strOut)
        Finally
            If Not dtTcSTActivity Is Nothing Then dtTcSTActivity.Dispose()
            dtTcSTActivity = Nothing
            dr = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Loads active project-group IDs other than 'ALL' into a temporary CheckBoxList, passes it
    ''' together with the ProjectID request value to gp_GetLstGroup, and then writes the list.
    ''' </summary>
    Protected Sub gp_getProjectGroupsDetails()


        Dim objDr As OleDbDataReader = Nothing
        Dim objCmd As OleDbCommand = Nothing
        Dim lstTempProjectGroups As New CheckBoxList
        Try
            ' On Jet both branches run the same LIKE query, and an empty ProjectGroupID makes the
            ' pattern '%%', which matches every non-null PGID. On other providers a query is built
            ' only when ProjectGroupID is blank.
            If UCase(Session("gs_DataProvider")) = "JET" Then
                If Request.QueryString("ProjectGroupID").Trim <> "" Then
                    objCmd = New OleDbCommand("SELECT PGID as PG FROM ProjectGroup where PGID <> 'ALL' AND isInactive<>-1 AND (PGID " & " Like '%" & fp_SqlText(Request.QueryString("ProjectGroupID").Trim) & "%') ORDER BY PGID;", Session("cnGlobal"))

                Else
                    objCmd = New OleDbCommand("SELECT PGID as PG FROM ProjectGroup where PGID <> 'ALL' AND isInactive<>-1 AND (PGID " & " Like '%" & fp_SqlText(Request.QueryString("ProjectGroupID").Trim) & "%') ORDER BY PGID;", Session("cnGlobal"))

                End If
            Else
                If Request.QueryString("ProjectGroupID").Trim = "" Then
                    objCmd = New OleDbCommand("SELECT PGID as PG FROM ProjectGroup where PGID <> 'ALL' AND isInactive<>-1 ORDER BY PGID;", Session("cnGlobal"))

                End If

            End If

            ' Items are added in PGID order because of the ORDER BY; the list is cleared first so
            ' it starts empty.
            objDr = objCmd.ExecuteReader
            lstTempProjectGroups.Items.Clear()
            While objDr.Read
                lstTempProjectGroups.Items.Add(objDr("PG"))
            End While
            gp_GetLstGroup(Request.Params("ProjectID").ToString.Trim, "Project", lstTempProjectGroups)
            Response.Write(lstTempProjectGroups)
        Catch ex As Exception
            Response.Write("")
        Finally
            objDr.Close()
            objDr = Nothing
            objCmd.Dispose()
            objCmd = Nothing
        End Try

    End Sub
    ''' <summary>
    ''' Writes how many recurring schedules owned by the user are due. PARTIALTABLE is the UNION of
    ''' schedules reached three ways (through TransactionTable, through RetainerHistory, and
    ''' directly by ProjectID), each only for projects with ProjectStatus 'Active'. UNION drops
    ''' duplicate rows, so a schedule found more than one way with identical columns is counted
    ''' once.
    ''' </summary>
    Protected Sub fp_getMemorizedInvoices()
        Try
            Dim strSql As String, strTempOutput As String
            strSql = "SELECT Count(*) AS CountOfTransactionID FROM ("
            'Recurring Schedule List linked through transactions, retainers and projects

            strSql &= "SELECT RecurringSchedules.TransactionID,RecurringSchedules.[ProcessCounter],RecurringSchedules.[isInActive],RecurringSchedules.[EmployeeID], "
            strSql &= "RecurringSchedules.[StartDate],RecurringSchedules.[RecurOption],RecurringSchedules.[RecurValue] FROM (RecurringSchedules INNER JOIN TransactionTable ON RecurringSchedules.TransactionID = TransactionTable.TransactionID) "
            strSql &= "INNER JOIN Project ON TransactionTable.ProjectID = Project.ProjectID WHERE Project.ProjectStatus='Active' "
            strSql &= "UNION "
            strSql &= "SELECT RecurringSchedules.TransactionID,RecurringSchedules.[ProcessCounter],RecurringSchedules.[isInActive],RecurringSchedules.[EmployeeID], "
            strSql &= "RecurringSchedules.[StartDate],RecurringSchedules.[RecurOption],RecurringSchedules.[RecurValue] FROM (RecurringSchedules INNER JOIN RetainerHistory ON RecurringSchedules.TransactionID = RetainerHistory.TransactionID) "
            strSql &= "INNER JOIN Project ON RetainerHistory.ProjectID = Project.ProjectID WHERE Project.ProjectStatus='Active' "
            strSql &= "UNION "
            strSql &= " SELECT RecurringSchedules.TransactionID,RecurringSchedules.[ProcessCounter],RecurringSchedules.[isInActive],RecurringSchedules.[EmployeeID], "
            strSql &= " RecurringSchedules.[StartDate],RecurringSchedules.[RecurOption],RecurringSchedules.[RecurValue] FROM (RecurringSchedules "
            strSql &= " INNER JOIN Project ON RecurringSchedules.ProjectID = Project.ProjectID) WHERE Project.ProjectStatus='Active' "
            strSql &= ") AS PARTIALTABLE "
            ' A schedule is due when ProcessCounter is not negative, isInActive is 0, and
            ' StartDate moved forward by ProcessCounter days falls on or before today. Example: a
            ' schedule started 10 days ago is not yet due with ProcessCounter 30, but is due with
            ' ProcessCounter 7.
            strSql &= "WHERE ProcessCounter >= 0 AND isInActive=0 AND PARTIALTABLE.EmployeeID='" & fp_SqlText(Session("gs_UserID")) & "' AND "
            ' SQL Server compares against today's date as yyyy-mm-dd text from CONVERT style 126,
            ' while Jet compares against Now().
            strSql &= "(Startdate + ProcessCounter) <= " & If(Session("gs_DataProvider").ToString.ToUpper = "SQL", "CONVERT(VARCHAR(10),GETDATE(),126)", "Now()") & " AND "
            ' RecurOption 1 passes this test unconditionally. Option 2 passes while StartDate +
            ' ProcessCounter stays within RecurValue, and the SQL Server form compares against
            ' RecurValue - 2. Option 3 passes while ProcessCounter is below RecurValue. Any other
            ' option is excluded. Example for option 3: RecurValue 12 passes with ProcessCounter
            ' 11 but not with 12.
            If Session("gs_DataProvider").ToString.ToUpper = "SQL" Then
                strSql &= "(1=CASE " &
                          "WHEN(RecurOption = 1) THEN 1 " &
                          "ELSE CASE " &
                          "WHEN(RecurOption = 2 AND (StartDate+ProcessCounter)<= RecurValue-2) THEN 1 " &
                          "ELSE CASE " &
                          "WHEN(RecurOption = 3 AND ProcessCounter < RecurValue) THEN 1 " &
                          "ELSE 0 " &
                          "END " &
                          "END " &
                          "END);"

            Else
                strSql &= "(1=IIF(" &
                          "RecurOption=1, 1," &
                          "IIF(RecurOption=2 AND (StartDate+ProcessCounter)<= RecurValue, 1, " &
                          "IIF(RecurOption=3 AND ProcessCounter < RecurValue, 1,0))));"

            End If
            strTempOutput = gf_ExecuteQueryScalar(strSql, HttpContext.Current.Session("cnGlobal"))
            ' A blank scalar becomes "0", and the Catch also writes "0", so the caller gets a
            ' number in every path.
            If strTempOutput.Trim = "" Then
                strTempOutput = "0"
            End If
            Response.Write(strTempOutput)
        Catch ex As Exception
            Response.Write("0")
        End Try
    End Sub
    ''' <summary>
    ''' Writes a plain-text list, not HTML, of BQUsers rows whose Misc1 equals
    ''' TimeLockRegLic.gs_ProdCode. With no rows a fixed explanatory message is written; on error
    ''' nothing is written.
    ''' </summary>
    Protected Sub fp_getLoggedInUsers()
        Dim objDR As OleDbDataReader = Nothing
        Dim objCmd As OleDbCommand
        Try
            Dim strTmp As String = ""
            Dim strMsg As String
            strMsg = ""

            objCmd = New OleDbCommand("SELECT * FROM BQUsers WHERE Misc1='" & TimeLockRegLic.gs_ProdCode & "';", Session("cnGlobal"))
            objDR = objCmd.ExecuteReader
            While objDR.Read()
                ' Each row gives EmployeeID and LoginTime followed by Chr(10) & Chr(13); strMsg
                ' stays empty, so it only adds spacing.
                strTmp = strTmp & "  " & objDR("EmployeeID") & "  " & strMsg & "  " & objDR("LoginTime") & Chr(10) & Chr(13)
            End While
            Dim strBody As String = ""
            If strTmp <> "" Then
                strBody = "Currently logged in user info:  " & Chr(10) & Chr(13)
                strBody &= strTmp
            Else
                strBody &= "User log is empty.User list is only available when the security is turned ON. " & Chr(10) & Chr(13)
            End If
            Response.Write(strBody)


        Catch ex As Exception
        Finally
            objDR.Close()
            objDR = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Records a LOGOFF entry for the session user through gf_UserLog; no reply text is written.
    ''' </summary>
    Protected Sub fp_SetLoggedInUsersData()
        Call gf_UserLog(Session("gs_UserID"), "LOGOFF")
    End Sub
    ''' <summary>
    ''' Looks up the ReportList Description for reportName and writes it HTML-encoded, so markup
    ''' stored in a description shows as text. The &amp; "" turns a null result into an empty reply.
    ''' </summary>
    Protected Sub fp_getReportDescription()
        Try
            Dim Result As Object = gf_ExecuteQueryScalar("SELECT Description FROM ReportList WHERE ReportFileName='" & fp_SqlText(Request.QueryString("reportName")) & "';", Session("cnGlobal"))
            Response.Write(Server.HtmlEncode(Result) & "")

        Catch ex As Exception
            Response.Write("")
        End Try
    End Sub
    ''' <summary>
    ''' Writes True or False from CBool of the project's ExpPartofContract, so a stored -1 gives
    ''' True and 0 gives False. A blank projectID writes nothing, and a value CBool cannot convert
    ''' lands in the Catch, which writes an empty reply.
    ''' </summary>
    Protected Sub fp_GetExpensePartOfContractAmount()
        Try
            If Request.QueryString("projectID").ToString() <> "" Then
                Dim strValue As String = gf_ExecuteQueryScalar("SELECT ExpPartofContract FROM Project WHERE ProjectID ='" & fp_SqlText(Request.QueryString("projectID").ToString()) & "';", Session("cnGlobal"))
                Response.Write(CBool(strValue))
            End If
        Catch ex As Exception
            Response.Write("")
        End Try
    End Sub
    'Code copied from fp_TCAuthChkAssgndFields in core module. 
    Protected Sub fp_GetControlHoursSummary()
        ' Builds an assigned/used/left hours summary for one project and activity pair.
        ' pCurrentWeekDate arrives as three "/"-separated parts passed in order to
        ' gf_ConvertDateToString, and paHours is the number of hours being entered now.
        Dim strSplitter() As String
        Dim blnHourOK As Boolean
        Dim dblAssignedHours, dblUsedHours As Double
        Dim strHrsSummary, strCurrentWeekDate, strCurrentAllocatedHours As String
        Try
            strHrsSummary = ""
            strCurrentWeekDate = Request.QueryString("pCurrentWeekDate").ToString() & ""
            strSplitter = Nothing
            strSplitter = strCurrentWeekDate.Split("/")
            strCurrentWeekDate = gf_ConvertDateToString(strSplitter(0), strSplitter(1), strSplitter(2))
            strSplitter = Nothing
            dblUsedHours = 0

            ' An empty paHours becomes 0 before gf_ConvertUSNumToGlobalDecimal runs, and CDbl
            ' later reads the converted text.
            strCurrentAllocatedHours = IIf(Request.QueryString("paHours").ToString() & "" = "", 0, Request.QueryString("paHours").ToString())
            strCurrentAllocatedHours = gf_ConvertUSNumToGlobalDecimal(strCurrentAllocatedHours)
            dblAssignedHours = 0
            ' gp_CheckControlHoursUnits gets 0 here, where the units version passes -1, plus the
            ' pTEID and the week date. This method reads dblUsedHours, dblAssignedHours and
            ' blnHourOK after the call, so it depends on that routine setting them.
            gp_CheckControlHoursUnits(HttpContext.Current.Session, Request.QueryString("pProjectID").ToString() & "", Request.QueryString("pEmployeeID").ToString() & "", _
                                      Request.QueryString("pActivityID").ToString() & "", 0, dblUsedHours, dblAssignedHours, blnHourOK, Request.QueryString("pTEID").ToString() & "", _
                                      strCurrentWeekDate & "")
            ' A summary is built only when the check passed and some hours are assigned. Used adds
            ' the current paHours to the recorded hours, and Left subtracts that total from
            ' Assigned. Example: Assigned 40, used 30 and paHours 6 give Used 36 and Left 4;
            ' paHours 12 would give Left -2.
            If (blnHourOK AndAlso dblAssignedHours > 0) Then
                strHrsSummary = "For " & Request.QueryString("pProjectID").ToString() & " and " & Request.QueryString("pActivityID").ToString() & " combination: " _
                                & " Assigned Hours = " & CStr(dblAssignedHours) & ", " _
                                & "  Used = " & CStr(dblUsedHours + CDbl(strCurrentAllocatedHours)) & ", " _
                                & "  Left = " & CStr(dblAssignedHours - (dblUsedHours + CDbl(strCurrentAllocatedHours)))
            End If

            ' Any other outcome writes "No Hours have been Allocated"; an exception, such as a
            ' week date with fewer than three parts, writes an empty reply.
            If (strHrsSummary <> "") Then
                Response.Write(strHrsSummary)
            Else
                Response.Write("No Hours have been Allocated")
            End If
        Catch ex As Exception
            Response.Write("")
        End Try
    End Sub
    ''' <summary>
    ''' Sets one invoice-template column of a project to pNewInvTemplate. A missing selector writes
    ''' "0" and stops. Request.Params merges query string, form, cookies and server variables, so
    ''' the values may come by GET or POST.
    ''' </summary>
    Protected Sub fp_UpdateInvoiceTemplate()
        Dim strSQL As String = ""
        Dim strColumnName As String = ""
        Try
            If IsNothing(Request.Params("pIsInvStandardJointOrManual")) Then
                Response.Write("0")
                Exit Sub
            Else
                Select Case Request.Params("pIsInvStandardJointOrManual")
                    Case "Standard Invoice"
                        strColumnName = "ProjectInvoiceFile"
                    Case "Manual Invoice"
                        strColumnName = "ProjectMIFile"
                    Case "Joint Invoice"
                        strColumnName = "ProjectJointInvFile"
                End Select
                ' Only "Standard Invoice", "Manual Invoice" and "Joint Invoice" name a column; any
                ' other selector text leaves strColumnName empty in this statement.
                strSQL = "UPDATE Project SET " & strColumnName & "='" & fp_SqlText(Request.Params("pNewInvTemplate")) & "'"
                strSQL &= " WHERE ProjectID='" & fp_SqlText(Request.Params("pProjectID")) & "';"
                ' The UPDATE runs through gf_ExecuteQueryScalar, and "Invoice Template Updated" is
                ' written once that call returns.
                Call gf_ExecuteQueryScalar(strSQL, Session("cnGlobal"))
                Response.Write("Invoice Template Updated")
            End If
        Catch ex As Exception
            Response.Write("0")
        End Try
    End Sub
    ''' <summary>
    ''' Writes "true" when an EmpSecurityTemplate row has the posted txtTemplate as its SettingName
    ''' and "false" otherwise; errors also give "false". The comparison with 0 relies on Visual
    ''' Basic's late conversion of the returned value.
    ''' </summary>
    Protected Sub fp_ValidateSecurityProfileTemplate()
        Try
            If gf_ExecuteQueryScalar("Select Count(*) From EmpSecurityTemplate WHERE SettingName='" & fp_SqlText(Context.Request.Form("txtTemplate")) & "';", Session("cnGlobal"), "") > 0 Then
                Response.Write("true")
            Else
                Response.Write("false")
            End If
        Catch ex As Exception
            Response.Write("false")
        End Try
    End Sub
    ''' <summary>
    ''' Applies a pending security change stored in Session("Security_UpdateValues"), choosing the
    ''' work from the posted pOperation and yesNo values. Each branch either rewrites SecurityTable
    ''' rows through a data adapter or moves employees to another EmpNSS profile name, or both. The
    ''' reply is "false" both at the end and in the Catch, so it does not report whether anything
    ''' was changed.
    ''' </summary>
    Protected Sub fp_UpdateEmployeeSecurity()
        Dim strSelectSQL As String
        Try
            strSelectSQL = ""
            ' The session value is split on Chr(251) into two parts, and each part is split on
            ' Chr(254) into strArray2 and strArray3. strArray2(0) is the module number placed
            ' unquoted in ModuleID tests, except in SAVE_TEMPLATE where it is a profile name.
            ' strArray2(1) is the settings text for non-zero modules, strArray3(1) supplies the
            ' module-0 settings, and strArray2(2) and strArray3(3) are profile names or, in one
            ' branch, an EmployeeID. Fewer than two Chr(251) parts makes strArray1(1) throw, so
            ' nothing changes.
            Dim strArray1() As String = Session("Security_UpdateValues").ToString.Split(Chr(251)), strArray2() As String = strArray1(0).Split(Chr(254)), strArray3() As String = strArray1(1).Split(Chr(254))
            ' For UPDATE with YES, the SecurityTable rows of every employee whose EmpNSS is
            ' strArray2(2) are rewritten for module 0 and module strArray2(0). With any other
            ' answer, those employees' EmpNSS is set to 'Custom' instead.
            If Context.Request.Form("pOperation") = "UPDATE" Then
                If Context.Request.Form("yesNo") = "YES" Then
                    Dim dsUpdate As New DataSet
                    ' The LEFT JOIN is filtered on Employee.EmpNss, so only SecurityTable rows
                    ' with a matching employee come back.
                    strSelectSQL = "SELECT SecurityTable.* FROM SecurityTable LEFT JOIN Employee ON SecurityTable.EmployeeID = Employee.EmployeeID WHERE Employee.EmpNss='" & fp_SqlText(strArray2(2)) & "' AND (SecurityTable.ModuleID=0 OR SecurityTable.ModuleID=" & strArray2(0) & ");"
                    Dim DaSec As New OleDbDataAdapter(strSelectSQL, CType(Session("cnGlobal"), OleDbConnection))
                    DaSec.Fill(dsUpdate, "SecurityUpdate")
                    If dsUpdate.Tables("SecurityUpdate").Rows.Count > 0 Then
                        ' The empty SELECT (WHERE 1=2) only gives OleDbCommandBuilder the
                        ' SecurityTable schema. The insert, update and delete commands it
                        ' generates are assigned to DaSec, whose own SELECT contains a join the
                        ' builder cannot use. OverwriteChanges makes the generated UPDATE match
                        ' rows by primary key alone, so SecurityTable needs a primary key.
                        Dim cmdSelect As New OleDbDataAdapter("SELECT * FROM SecurityTable WHERE 1=2;", CType(Session("cnGlobal"), OleDbConnection))
                        Dim cmdBldr As New OleDbCommandBuilder(cmdSelect)
                        cmdBldr.ConflictOption = ConflictOption.OverwriteChanges
                        DaSec.InsertCommand = cmdBldr.GetInsertCommand
                        DaSec.UpdateCommand = cmdBldr.GetUpdateCommand
                        DaSec.DeleteCommand = cmdBldr.GetDeleteCommand

                        For Each rowSecurityUpdate As DataRow In dsUpdate.Tables("SecurityUpdate").Rows
                            ' Module 0 keeps its own Settings text up to the first "|" and takes
                            ' the rest, from that "|" onward, from strArray3(1). Example: row
                            ' "A|x|y" with source "B|p|q" becomes "A|p|q". A Settings value with
                            ' no "|" makes IndexOf return -1 and Substring throw, ending in the
                            ' Catch before any row is saved.
                            If rowSecurityUpdate("ModuleID") = 0 Then
                                rowSecurityUpdate("Settings") = rowSecurityUpdate("Settings").ToString.Substring(0, rowSecurityUpdate("Settings").ToString.IndexOf("|")) & strArray3(1).ToString.Substring(strArray3(1).ToString.IndexOf("|"), strArray3(1).ToString.Length - strArray3(1).ToString.IndexOf("|"))
                            Else
                                rowSecurityUpdate("Settings") = strArray2(1)
                            End If
                            rowSecurityUpdate("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)
                        Next
                        ' Writes the changed rows back through the generated UpdateCommand, each
                        ' stamped with the current UTC time in LastUpdated.
                        DaSec.Update(dsUpdate.Tables("SecurityUpdate"))
                    End If

                Else
                    strSelectSQL = "UPDATE Employee SET EmpNSS = 'Custom'"
                    ' SQL Server receives an ISO date string and Jet a decimal date from
                    ' gf_GetDecimalDate, both for the current UTC time.
                    If HttpContext.Current.Session("gs_DataProvider").ToString.ToUpper = "SQL" Then
                        strSelectSQL = strSelectSQL & ",LastUpdated = '" + gf_ConvertDateToISOFormat(TimeZone.CurrentTimeZone.ToUniversalTime(Now)) + "'"
                    Else
                        strSelectSQL = strSelectSQL & ",LastUpdated = " + gf_GetDecimalDate(TimeZone.CurrentTimeZone.ToUniversalTime(Now))
                    End If
                    strSelectSQL = strSelectSQL & " WHERE EmpNSS ='" & fp_SqlText(strArray2(2)) & "';"
                    gf_ExecuteQuery(Session("cnGlobal"), strSelectSQL)

                End If
            ElseIf Context.Request.Form("pOperation") = "SAVE_UPDATE" Then
                ' For SAVE_UPDATE with YES, the same row rewrite is applied to employees whose
                ' EmpNSS is strArray3(3), and their EmpNSS is then renamed to strArray2(2). With
                ' any other answer nothing is changed.
                If Context.Request.Form("yesNo") = "YES" Then
                    Dim dsUpdate As New DataSet
                    strSelectSQL = "SELECT SecurityTable.* FROM SecurityTable LEFT JOIN Employee ON SecurityTable.EmployeeID = Employee.EmployeeID WHERE Employee.EmpNss='" & fp_SqlText(strArray3(3)) & "' AND (SecurityTable.ModuleID=0 OR SecurityTable.ModuleID=" & strArray2(0) & ");"
                    Dim DaSec As New OleDbDataAdapter(strSelectSQL, CType(Session("cnGlobal"), OleDbConnection))
                    DaSec.Fill(dsUpdate, "SecurityUpdate")
                    If dsUpdate.Tables("SecurityUpdate").Rows.Count > 0 Then
                        Dim cmdSelect As New OleDbDataAdapter("SELECT * FROM SecurityTable WHERE 1=2;", CType(Session("cnGlobal"), OleDbConnection))
                        Dim cmdBldr As New OleDbCommandBuilder(cmdSelect)
                        cmdBldr.ConflictOption = ConflictOption.OverwriteChanges
                        DaSec.InsertCommand = cmdBldr.GetInsertCommand
                        DaSec.UpdateCommand = cmdBldr.GetUpdateCommand
                        DaSec.DeleteCommand = cmdBldr.GetDeleteCommand

                        For Each rowSecurityUpdate As DataRow In dsUpdate.Tables("SecurityUpdate").Rows
                            If rowSecurityUpdate("ModuleID") = 0 Then
                                rowSecurityUpdate("Settings") = rowSecurityUpdate("Settings").ToString.Substring(0, rowSecurityUpdate("Settings").ToString.IndexOf("|")) & strArray3(1).ToString.Substring(strArray3(1).ToString.IndexOf("|"), strArray3(1).ToString.Length - strArray3(1).ToString.IndexOf("|"))
                            Else
                                rowSecurityUpdate("Settings") = strArray2(1)
                            End If
                            rowSecurityUpdate("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)
                        Next
                        DaSec.Update(dsUpdate.Tables("SecurityUpdate"))
                    End If
                    strSelectSQL = "UPDATE Employee SET EmpNSS = '" & fp_SqlText(strArray2(2)) & "'"
                    If HttpContext.Current.Session("gs_DataProvider").ToString.ToUpper = "SQL" Then
                        strSelectSQL = strSelectSQL & ",LastUpdated = '" + gf_ConvertDateToISOFormat(TimeZone.CurrentTimeZone.ToUniversalTime(Now)) + "'"
                    Else
                        strSelectSQL = strSelectSQL & ",LastUpdated = " + gf_GetDecimalDate(TimeZone.CurrentTimeZone.ToUniversalTime(Now))
                    End If
                    strSelectSQL = strSelectSQL & " WHERE EmpNSS ='" & fp_SqlText(strArray3(3)) & "';"
                    gf_ExecuteQuery(Session("cnGlobal"), strSelectSQL)
                End If

            ElseIf Context.Request.Form("pOperation") = "SAVE_TEMPLATE" Then
                ' For SAVE_TEMPLATE with YES, every module row of the EmpSecurityTemplate named
                ' strArray2(0) is copied onto the SecurityTable rows with the same ModuleID for
                ' each employee whose EmpNSS is strArray2(0); module 0 again keeps its part before
                ' the first "|". With any other answer, those employees are set to 'Custom'.
                If Context.Request.Form("yesNo") = "YES" Then
                    strSelectSQL = "SELECT SecurityTable.* FROM SecurityTable LEFT JOIN Employee ON SecurityTable.EmployeeID = Employee.EmployeeID WHERE Employee.EmpNSS = '" & fp_SqlText(strArray2(0)) & "'"
                    strSelectSQL += " ;"
                    Dim DaSec As New OleDbDataAdapter(strSelectSQL, CType(Session("cnGlobal"), OleDbConnection))
                    Dim dsUpdate As New DataSet
                    DaSec.Fill(dsUpdate, "SecurityUpdate")

                    If dsUpdate.Tables("SecurityUpdate").Rows.Count > 0 Then
                        Dim cmdSelect As New OleDbDataAdapter("SELECT * FROM SecurityTable WHERE 1=2;", CType(Session("cnGlobal"), OleDbConnection))
                        Dim cmdBldr As New OleDbCommandBuilder(cmdSelect)
                        cmdBldr.ConflictOption = ConflictOption.OverwriteChanges
                        DaSec.InsertCommand = cmdBldr.GetInsertCommand
                        DaSec.UpdateCommand = cmdBldr.GetUpdateCommand
                        DaSec.DeleteCommand = cmdBldr.GetDeleteCommand

                        Dim dtUpdate As DataTable = gf_GetDataTable2(CType(Session("cnGlobal"), OleDbConnection), "SELECT * FROM EmpSecurityTemplate WHERE SettingName = '" & fp_SqlText(strArray2(0)) & "';")
                        Dim rowsUpdate() As DataRow
                        For Each dr As DataRow In dtUpdate.Rows
                            ' Select on ModuleID returns that module's row for every employee on
                            ' the profile, so one template row can update several employees;
                            ' template modules with no SecurityTable rows are skipped.
                            rowsUpdate = dsUpdate.Tables("SecurityUpdate").Select("ModuleID = " & dr("ModuleID"))
                            For i As Integer = 0 To rowsUpdate.Length - 1
                                Dim rowSecurityUpdate As DataRow = rowsUpdate(i)
                                If dr("ModuleID") = 0 Then
                                    rowSecurityUpdate("Settings") = rowSecurityUpdate("Settings").ToString.Substring(0, rowSecurityUpdate("Settings").ToString.IndexOf("|")) & dr("Settings").ToString.Substring(dr("Settings").ToString.IndexOf("|"), dr("Settings").ToString.Length - dr("Settings").ToString.IndexOf("|"))
                                Else
                                    rowSecurityUpdate("Settings") = dr("Settings")
                                End If
                                rowSecurityUpdate("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)
                            Next
                        Next
                        DaSec.Update(dsUpdate.Tables("SecurityUpdate"))
                    End If

                Else
                    gf_ExecuteQuery(Session("cnGlobal"), "Update Employee SET EmpNSS = 'Custom' WHERE EmpNSS='" & fp_SqlText(strArray2(0)) & "';")
                End If
            ElseIf Context.Request.Form("pOperation") = "SAVE_EMPLOYEE" Then
                Dim strSecurityProfile As String = ""
                ' With YES, employees whose EmpNSS is strArray3(3) get their module-0 and
                ' strArray2(0) rows rewritten and their EmpNSS set to 'Custom'; both happen only
                ' when at least one row was found. With any other answer nothing is changed.
                If Context.Request.Form("yesNo") = "YES" Then

                    Dim dsUpdate As New DataSet
                    strSelectSQL = "SELECT SecurityTable.* FROM SecurityTable LEFT JOIN Employee ON SecurityTable.EmployeeID = Employee.EmployeeID WHERE Employee.EmpNss='" & fp_SqlText(strArray3(3)) & "' AND (SecurityTable.ModuleID=0 OR SecurityTable.ModuleID=" & strArray2(0) & ");"
                    Dim DaSec As New OleDbDataAdapter(strSelectSQL, CType(Session("cnGlobal"), OleDbConnection))
                    DaSec.Fill(dsUpdate, "SecurityUpdate")
                    If dsUpdate.Tables("SecurityUpdate").Rows.Count > 0 Then
                        Dim cmdSelect As New OleDbDataAdapter("SELECT * FROM SecurityTable WHERE 1=2;", CType(Session("cnGlobal"), OleDbConnection))
                        Dim cmdBldr As New OleDbCommandBuilder(cmdSelect)
                        cmdBldr.ConflictOption = ConflictOption.OverwriteChanges
                        DaSec.InsertCommand = cmdBldr.GetInsertCommand
                        DaSec.UpdateCommand = cmdBldr.GetUpdateCommand
                        DaSec.DeleteCommand = cmdBldr.GetDeleteCommand

                        For Each rowSecurityUpdate As DataRow In dsUpdate.Tables("SecurityUpdate").Rows
                            If rowSecurityUpdate("ModuleID") = 0 Then
                                rowSecurityUpdate("Settings") = rowSecurityUpdate("Settings").ToString.Substring(0, rowSecurityUpdate("Settings").ToString.IndexOf("|")) & strArray3(1).ToString.Substring(strArray3(1).ToString.IndexOf("|"), strArray3(1).ToString.Length - strArray3(1).ToString.IndexOf("|"))
                            Else
                                rowSecurityUpdate("Settings") = strArray2(1)
                            End If
                            rowSecurityUpdate("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)
                        Next
                        DaSec.Update(dsUpdate.Tables("SecurityUpdate"))

                        strSelectSQL = "UPDATE Employee SET EmpNSS = 'Custom'"
                        If HttpContext.Current.Session("gs_DataProvider").ToString.ToUpper = "SQL" Then
                            strSelectSQL = strSelectSQL & ",LastUpdated = '" + gf_ConvertDateToISOFormat(TimeZone.CurrentTimeZone.ToUniversalTime(Now)) + "'"
                        Else
                            strSelectSQL = strSelectSQL & ",LastUpdated = " + gf_GetDecimalDate(TimeZone.CurrentTimeZone.ToUniversalTime(Now))
                        End If
                        strSelectSQL = strSelectSQL & " WHERE EmpNSS ='" & fp_SqlText(strArray3(3)) & "';"
                        gf_ExecuteQuery(Session("cnGlobal"), strSelectSQL)
                    End If
                End If
            ElseIf Context.Request.Form("pOperation") = "UPDATE_EMPLOYEE_HAVING_SAME_TEMPLATE" Then
                ' With YES, employees on profile strArray2(2) are refreshed from that template's
                ' module-0 and strArray2(0) rows, using the same merge rule for module 0 as
                ' SAVE_TEMPLATE.
                If Context.Request.Form("yesNo") = "YES" Then
                    strSelectSQL = "SELECT SecurityTable.* FROM SecurityTable LEFT JOIN Employee ON SecurityTable.EmployeeID = Employee.EmployeeID WHERE Employee.EmpNSS = '" & fp_SqlText(strArray2(2)) & "' AND (SecurityTable.ModuleID=0 OR SecurityTable.ModuleID=" & strArray2(0) & ")"
                    strSelectSQL += " ;"
                    Dim DaSec As New OleDbDataAdapter(strSelectSQL, CType(Session("cnGlobal"), OleDbConnection))
                    Dim dsUpdate As New DataSet
                    DaSec.Fill(dsUpdate, "SecurityUpdate")
                    If dsUpdate.Tables("SecurityUpdate").Rows.Count > 0 Then
                        Dim cmdSelect As New OleDbDataAdapter("SELECT * FROM SecurityTable WHERE 1=2;", CType(Session("cnGlobal"), OleDbConnection))
                        Dim cmdBldr As New OleDbCommandBuilder(cmdSelect)
                        cmdBldr.ConflictOption = ConflictOption.OverwriteChanges
                        DaSec.InsertCommand = cmdBldr.GetInsertCommand
                        DaSec.UpdateCommand = cmdBldr.GetUpdateCommand
                        DaSec.DeleteCommand = cmdBldr.GetDeleteCommand

                        Dim dtUpdate As DataTable = gf_GetDataTable2(CType(Session("cnGlobal"), OleDbConnection), "SELECT * FROM EmpSecurityTemplate WHERE SettingName = '" & fp_SqlText(strArray2(2)) & "' AND (ModuleID=0 OR ModuleID=" & strArray2(0) & ");")
                        Dim rowsUpdate() As DataRow
                        For Each dr As DataRow In dtUpdate.Rows
                            rowsUpdate = dsUpdate.Tables("SecurityUpdate").Select("ModuleID = " & dr("ModuleID"))
                            For i As Integer = 0 To rowsUpdate.Length - 1
                                Dim rowSecurityUpdate As DataRow = rowsUpdate(i)
                                If dr("ModuleID") = 0 Then
                                    rowSecurityUpdate("Settings") = rowSecurityUpdate("Settings").ToString.Substring(0, rowSecurityUpdate("Settings").ToString.IndexOf("|")) & dr("Settings").ToString.Substring(dr("Settings").ToString.IndexOf("|"), dr("Settings").ToString.Length - dr("Settings").ToString.IndexOf("|"))
                                Else
                                    rowSecurityUpdate("Settings") = dr("Settings")
                                End If
                                rowSecurityUpdate("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)
                            Next
                        Next
                        DaSec.Update(dsUpdate.Tables("SecurityUpdate"))

                    End If

                Else
                    ' Otherwise only the employee whose EmployeeID is strArray3(3) receives the
                    ' settings from the session value, and every other employee on profile
                    ' strArray2(2) is then set to 'Custom'.
                    Dim dsUpdate As New DataSet
                    strSelectSQL = "SELECT SecurityTable.* FROM SecurityTable LEFT JOIN Employee ON SecurityTable.EmployeeID = Employee.EmployeeID WHERE Employee.EmployeeID='" & fp_SqlText(strArray3(3)) & "' AND (SecurityTable.ModuleID=0 OR SecurityTable.ModuleID=" & strArray2(0) & ");"
                    Dim DaSec As New OleDbDataAdapter(strSelectSQL, CType(Session("cnGlobal"), OleDbConnection))
                    DaSec.Fill(dsUpdate, "SecurityUpdate")
                    If dsUpdate.Tables("SecurityUpdate").Rows.Count > 0 Then
                        Dim cmdSelect As New OleDbDataAdapter("SELECT * FROM SecurityTable WHERE 1=2;", CType(Session("cnGlobal"), OleDbConnection))
                        Dim cmdBldr As New OleDbCommandBuilder(cmdSelect)
                        cmdBldr.ConflictOption = ConflictOption.OverwriteChanges
                        DaSec.InsertCommand = cmdBldr.GetInsertCommand
                        DaSec.UpdateCommand = cmdBldr.GetUpdateCommand
                        DaSec.DeleteCommand = cmdBldr.GetDeleteCommand

                        For Each rowSecurityUpdate As DataRow In dsUpdate.Tables("SecurityUpdate").Rows
                            If rowSecurityUpdate("ModuleID") = 0 Then
                                rowSecurityUpdate("Settings") = rowSecurityUpdate("Settings").ToString.Substring(0, rowSecurityUpdate("Settings").ToString.IndexOf("|")) & strArray3(1).ToString.Substring(strArray3(1).ToString.IndexOf("|"), strArray3(1).ToString.Length - strArray3(1).ToString.IndexOf("|"))
                            Else
                                rowSecurityUpdate("Settings") = strArray2(1)
                            End If
                            rowSecurityUpdate("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)
                        Next
                        DaSec.Update(dsUpdate.Tables("SecurityUpdate"))
                    End If
                    gf_ExecuteQuery(Session("cnGlobal"), "Update Employee SET EmpNSS = 'Custom' WHERE EmpNSS='" & fp_SqlText(strArray2(2)) & "' AND EmployeeID<>'" & fp_SqlText(strArray3(3)) & "';")
                End If
            End If
            ' The pending change is cleared after any branch that finishes, so a repeated call
            ' fails at the Split and also writes "false".
            Session("Security_UpdateValues") = Nothing
            Response.Write("false")
        Catch ex As Exception
            Response.Write("false")
        End Try
    End Sub
    ''' <summary>
    ''' Writes the employee's EmpNSS profile name, or "-1" when it is blank, when it is "Custom" in
    ''' any letter case, or when the lookup fails.
    ''' </summary>
    Protected Sub fp_checkUserSecurityProfile()
        Try
            ' & "" turns a null EmpNSS into an empty string, so ToUpper below does not run on
            ' Nothing.
            Dim strTempValue As String = gf_ExecuteQueryScalar("Select EmpNSS From Employee WHERE EmployeeID='" & fp_SqlText(Context.Request.Form("txtEmployee")) & "';", Session("cnGlobal")) & ""
            If Not (strTempValue = "") And Not (strTempValue.ToUpper() = "CUSTOM") Then
                Response.Write(strTempValue)
            Else
                Response.Write("-1")
            End If
        Catch ex As Exception
            Response.Write("-1")
        End Try
    End Sub
    'Code copied from fp_ELAuthChkAssgndFields in core module. 
    Protected Sub fp_GetControlUnitsSummary()
        ' Expense-unit counterpart of fp_GetControlHoursSummary: pELUnits is the quantity being
        ' entered, pExpenseID takes the activity's place, pELID is the entry ID, and -1 is passed
        ' where the hours version passes 0. The arithmetic is the same; for example, Assigned 10,
        ' used 4 and pELUnits 3 give Used 7 and Left 3.
        Dim strSplitter() As String
        Dim blnHourOK As Boolean
        Dim dblAssignedHours, dblUsedHours As Double
        Dim strHrsSummary, strCurrentWeekDate, strCurrentAllocatedHours As String
        Try
            strHrsSummary = ""
            strCurrentWeekDate = Request.QueryString("pCurrentWeekDate").ToString() & ""
            strSplitter = Nothing
            strSplitter = strCurrentWeekDate.Split("/")
            strCurrentWeekDate = gf_ConvertDateToString(strSplitter(0), strSplitter(1), strSplitter(2))
            strSplitter = Nothing
            dblUsedHours = 0


            ' An empty pELUnits becomes 0 before gf_ConvertUSNumToGlobalDecimal runs, as in the
            ' hours version.
            strCurrentAllocatedHours = IIf(Request.QueryString("pELUnits").ToString() & "" = "", 0, Request.QueryString("pELUnits").ToString())
            strCurrentAllocatedHours = gf_ConvertUSNumToGlobalDecimal(strCurrentAllocatedHours)
            dblAssignedHours = 0
            gp_CheckControlHoursUnits(HttpContext.Current.Session, Request.QueryString("pProjectID").ToString() & "", Request.QueryString("pEmployeeID").ToString() & "", _
                                      Request.QueryString("pExpenseID").ToString() & "", -1, dblUsedHours, dblAssignedHours, blnHourOK, Request.QueryString("pELID").ToString() & "", _
                                      strCurrentWeekDate & "")
            'blnHourOK is checked as PLID is not always populated
            If (blnHourOK AndAlso dblAssignedHours > 0) Then

                strHrsSummary = "For " & Request.QueryString("pProjectID").ToString() & " and " & Request.QueryString("pExpenseID").ToString() & " combination: " _
                                & " Assigned Units = " & CStr(dblAssignedHours) & ", " _
                                & "  Used = " & CStr(dblUsedHours + CDbl(strCurrentAllocatedHours)) & ", " _
                                & "  Left = " & CStr(dblAssignedHours - (dblUsedHours + CDbl(strCurrentAllocatedHours)))
            End If


            ' Any outcome without a summary writes "No Units have been Allocated"; an exception
            ' writes an empty reply.
            If (strHrsSummary <> "") Then
                Response.Write(strHrsSummary)
            Else
                Response.Write("No Units have been Allocated")
            End If
        Catch ex As Exception
            Response.Write("")
        End Try
    End Sub
    ''' <summary>
    ''' Chooses the delete-confirmation text for the posted template name, so the client can show
    ''' the warning that matches the data.
    ''' </summary>
    Protected Sub fp_TemplateDeleteConfirmation()
        Try
            ' If any Employee has this template as EmpNSS, the longer warning naming the employee
            ' and vendor custom labels is written; otherwise, and on error, the plain question is
            ' written.
            If gf_ExecuteQueryScalar("Select Count(EmployeeID) From Employee WHERE EmpNSS='" & fp_SqlText(Context.Request.Form("txtTemplate")) & "';", Session("cnGlobal"), "") > 0 Then
                Response.Write("The Template is in use. Are you sure you want to delete it? Note: If you choose `Ok` Security profile of " & Session("gs_Employee_CusLabels_0") & "/" & Session("VNDRCustonLabel") & " (s) who are assigned this template will be set to Default.")
            Else
                Response.Write("Are you sure you want to delete the selected Security Profile?")
            End If
        Catch ex As Exception
            Response.Write("Are you sure you want to delete the selected Security Profile?")
        End Try
    End Sub
    'Doubles single quotes so that a value can be placed inside a SQL string literal
    Private Shared Function fp_SqlText(ByVal pValue As Object) As String
        ' & "" turns Nothing into an empty string before the quotes are doubled. Example: it's
        ' becomes it''s.
        Return CStr(pValue & "").Replace("'", "''")
    End Function
End Class
