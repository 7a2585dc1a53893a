' Serves the home page shown after login. Page_Load first rejects a request whose stored session
' "ID" does not match the current SessionID. On a first load it turns permission strings into
' session flags, renders a quick summary of hours and expenses, and fills the TN1 tree with items
' awaiting the user's approval plus the user's own rejected items. Each tree node value packs its
' fields with Chr(254) separators, and TN1_SelectedNodeChanged splits them back into Session keys
' (ShowSubmitted*, SelectSubmittedFilter, ShowDraftOnly, NewPOCloneID) before sending the parent
' window to a sheet view, expense log, invoice review or purchase order page. On the first render
' in a session, PreRenderComplete schedules a client call whose postback runs the
' recurring-invoice check.
Imports System.Drawing
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports System.Web
Imports System.Web.UI.WebControls

Partial Public Class Home
    Inherits System.Web.UI.Page


#Region " Code Behind "

    ''' <summary>
    ''' Runs on every request. The session guard comes first so an expired session never reaches the
    ''' queries below. The first load builds the permissions, summary and tree, while a postback
    ''' only runs the recurring-invoice check when that check is its target.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The session is treated as expired whenever the stored "ID" entry differs from the
        ' current SessionID, including when the entry was never set.
        If Session.Item("ID") <> Session.SessionID Then
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            ' Response.End stops the page here, so none of the data loading below runs for an
            ' expired session.
            Response.End()
        End If

        If Not IsPostBack Then
            fp_getUserReminderSecurity()
            fp_getUserMessageSecurity()
            gp_MessageAlert(6, Page, True)
            ' Starts as True on every first load. fp_GetIRSecurity may later overwrite it with the
            ' permission-derived value.
            Session("giIR_SkipEmployeeControl") = True

            ' The SUPERVISOR account and installations with security off skip the invoice-review
            ' permission lookup and keep the default set just above.
            If HttpContext.Current.Session("gb_SecurityOn") = True And HttpContext.Current.Session("gs_UserID").ToUpper() <> "SUPERVISOR" Then
                fp_GetIRSecurity(Session("gs_UserID").ToString())
            End If

            fp_GetQuickSummary()

            ' With Or, any one of the three flags being False replaces the reminder area with the
            ' no-permission notice. AllowReminders_EmpVen comes from the employee/vendor branch of
            ' fp_getUserReminderSecurity.
            If Session("MainSecurity_Reminder") = False Or Session("giReminder_AllowRead") = False Or _
                    Session("AllowReminders_EmpVen") = False Then
                lblReminderContent.Text = "<br><br><center><b>You do not have permission to view reminders</b></center>"
            End If

            ' Either a global message switch or the message-read permission being False is enough
            ' to hide the message list.
            If Session("MainSecurity_Message") = False Or Session("giMS_AllowRead") = False Then
                lblMessagesContent.Text = "<br><br><center><b>You do not have permission to view messages</b></center>"
            End If

            ' The tree is built only when the page is not a postback. The TreeView keeps its nodes
            ' in view state, so a later node click can still read the values built here.
            fp_FillTreeNode()
        ElseIf Request.Form("__EVENTTARGET") = "CheckMemorizedInvoices" Then
            ' A postback whose __EVENTTARGET form field equals "CheckMemorizedInvoices" lands
            ' here. Other postbacks, such as tree clicks, pass through both branches and are
            ' handled by their control events.
            fp_CheckMemorizedInvoices()
        End If
    End Sub

    ''' <summary>
    ''' Decodes the clicked node of the tree built by fp_FillTreeNode. Leaf values are "ProjectID þ
    ''' EmployeeID þ MinDate þ MaxDate þ Type", with a sixth field holding the invoice number for IR
    ''' leaves, where þ stands for Chr(254). Employee nodes hold "EmployeeID þ Type". The result is
    ''' stored in Session keys and the parent window is sent to the matching page.
    ''' </summary>
    Protected Sub TN1_SelectedNodeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TN1.SelectedNodeChanged
        Dim bNodesAvailable As Boolean
        Dim sEmpID, sProjID, sParentNodeNodeValue As String
        Dim sMaxDate As String = ""
        Dim sMinDate As String = ""
        Dim bParentNodeIsEmployee As Boolean = False
        Dim sInvNum As String = ""
        Dim arrParentNodeValue() As String
        Dim sTmpValueArray() As String
        Dim i As Integer
        Dim sTmpDate As String

        ' Top-level group nodes only expand or collapse and carry no record to open, so clicks on
        ' them do nothing.
        If TN1.SelectedNode.Value = "TE" Or TN1.SelectedNode.Value = "EL" Or TN1.SelectedNode.Value = "IR" Or TN1.SelectedNode.Value = "RTE" Or TN1.SelectedNode.Value = "REL" Then
            Exit Sub
        ElseIf TN1.SelectedNode.Value = "PO" Then
            Exit Sub

        End If

        ' A node with children is an employee (or submitter) grouping. Its children supply the
        ' invoice numbers or date range for the whole group.
        If TN1.SelectedNode.ChildNodes.Count > 0 Then
            bNodesAvailable = True

            ' A purchase-order submitter node is not opened. Only its PONumber leaves navigate.
            If TN1.SelectedNode.Parent.Value = "PO" Then
                Exit Sub

            ElseIf TN1.SelectedNode.Parent.Value = "EL" Or TN1.SelectedNode.Parent.Value = "REL" Then
                bParentNodeIsEmployee = True
            Else
                bParentNodeIsEmployee = False
            End If

            ' The first Chr(254) field of a grouping node is the employee ID, or the SubmittedBy
            ' value for invoice groups.
            arrParentNodeValue = TN1.SelectedNode.Value.Split(Chr(254))

            sEmpID = arrParentNodeValue(0)

            ' For an invoice group, this collects each child's invoice number (field 5) as a
            ' quoted list joined by Chr(254), skipping numbers that begin with "<". If every child
            ' starts with "<", the second loop below takes them all instead, so the list is never
            ' left empty.
            If TN1.SelectedNode.Parent.Value = "IR" Then
                For i = 0 To TN1.SelectedNode.ChildNodes.Count - 1
                    sTmpValueArray = Split(TN1.SelectedNode.ChildNodes(i).Value, Chr(254))

                    If sTmpValueArray(5).StartsWith("<") Then
                        Continue For
                    End If

                    sInvNum &= "'" & sTmpValueArray(5) & "'" & Chr(254)
                Next i

                If sInvNum = "" Then
                    For i = 0 To TN1.SelectedNode.ChildNodes.Count - 1
                        sTmpValueArray = Split(TN1.SelectedNode.ChildNodes(i).Value, Chr(254))

                        sInvNum &= "'" & sTmpValueArray(5) & "'" & Chr(254)
                    Next i
                End If

                ' Drops the trailing Chr(254). For example, children 1001 and 1002 give
                ' "'1001'þ'1002'þ", which becomes "'1001'þ'1002'". The group always has at least
                ' one child here, so the string is non-empty.
                sInvNum = sInvNum.Substring(0, Len(sInvNum) - 1)
            Else
                ' For a time or expense group, this scans the children for the earliest start date
                ' (field 2) and the latest end date (field 3). For example, children spanning 3–9
                ' and 5–12 of the same month give 3 and 12. CDate parses the stored strings with
                ' the current culture.
                sInvNum = ""

                For i = 0 To TN1.SelectedNode.ChildNodes.Count - 1
                    sTmpValueArray = Split(TN1.SelectedNode.ChildNodes(i).Value, Chr(254))

                    sTmpDate = sTmpValueArray(2)

                    If sMinDate <> "" Then
                        If CDate(sTmpDate) < CDate(sMinDate) Then
                            sMinDate = sTmpDate
                        End If
                    Else
                        sMinDate = sTmpDate
                    End If

                    sTmpDate = sTmpValueArray(3)

                    If sMaxDate <> "" Then
                        If CDate(sTmpDate) > CDate(sMaxDate) Then
                            sMaxDate = sTmpDate
                        End If
                    Else
                        sMaxDate = sTmpDate
                    End If
                Next i ' next child node array
            End If
        Else
            ' The clicked node is a leaf, so all the values come from its own fields and its
            ' parent's first field.
            bNodesAvailable = False

            'PO Changes

            If TN1.SelectedNode.Value = "PONumber" Then
                ' PO leaves carry the literal value "PONumber", so the purchase order number is
                ' read from the second field of the submitter node above them.
                arrParentNodeValue = TN1.SelectedNode.Parent.Value.Split(Chr(254))
                Session.Item("NewPOCloneID") = arrParentNodeValue(1)
                ' Uses parent.location because the page is hosted inside wbFrmMain.aspx, which
                ' loads the requested module by pageName.
                ClientScript.RegisterClientScriptBlock(GetType(Object), "PO", "<script language=Javascript>parent.location.href='wbFrmMain.aspx?pageName=PurchaseOrder';</script>")
                Exit Sub
            End If

            ' Fields of a time, expense or invoice leaf: 0 project, 1 employee, 2 min date, 3 max
            ' date, 4 type tag, 5 invoice number for IR leaves.
            sTmpValueArray = Split(TN1.SelectedNode.Value, Chr(254))

            sProjID = sTmpValueArray(0)
            sMinDate = sTmpValueArray(2)
            sMaxDate = sTmpValueArray(3)

            sParentNodeNodeValue = TN1.SelectedNode.Parent.Value

            arrParentNodeValue = sParentNodeNodeValue.Split(Chr(254))
            sEmpID = arrParentNodeValue(0)

            ' The type tag decides the destination below: EL/REL leaves go to the expense log and
            ' TE/RTE leaves go to the sheet view.
            If sTmpValueArray(4) = "EL" Or sTmpValueArray(4) = "REL" Then
                bParentNodeIsEmployee = True
            Else
                bParentNodeIsEmployee = False
            End If

            If sTmpValueArray(4) = "IR" Then
                sInvNum = "'" & sTmpValueArray(5) & "'"
            Else
                sInvNum = ""
            End If
        End If

        ' A non-empty invoice list means an invoice-review node was clicked, whether a group or a
        ' leaf. Otherwise bParentNodeIsEmployee chooses between the time sheet and the expense
        ' log.
        If sInvNum <> "" Then
            ' A submitter group filters invoice review by submitter and clears the invoice filter.
            ' A single invoice leaf clears the submitter and passes its invoice number instead.
            If bNodesAvailable = True Then
                Session("ShowSubmitted") = True
                Session("ShowSubmittedEmpID") = sEmpID
                Session("ShowSubmittedInvNum") = ""
            Else

                Session("ShowSubmitted") = True
                Session("ShowSubmittedEmpID") = ""

                ' Quotes are removed so the session value holds the bare number, for example
                ' "'1001'" becomes "1001".
                sInvNum = sInvNum.Replace("'", "")
                Session("ShowSubmittedInvNum") = sInvNum
            End If

            ' Only the leaf branch strips the quotes, so a leading "<" is seen here for a selected
            ' draft leaf. A group's list still begins with a quote.
            If sInvNum.StartsWith("<") Then
                Session("ShowDraftOnly") = True
            Else
                Session("ShowDraftOnly") = False
            End If

            ClientScript.RegisterClientScriptBlock(GetType(Object), "IR", "<script language=Javascript>parent.location.href='wbFrmMain.aspx?pageName=InvoiceReview';</script>")
        ElseIf bParentNodeIsEmployee = False Then
            ' Time sheet routing. An employee group shows all of that employee's projects, while a
            ' leaf narrows the view to one project and one employee.
            If bNodesAvailable = True Then
                Session("ShowSubmitted") = True
                Session("ShowSubmittedEmpID") = sEmpID
                Session("ShowSubmittedProjectID") = ""

                ' After the child loop, sTmpValueArray holds the last child's fields. Children
                ' share their group's tag, so "RTE" still identifies a rejected-time group.
                If sTmpValueArray(4) = "RTE" Then
                    Session("SelectSubmittedFilter") = "Rejected"
                Else
                    Session("SelectSubmittedFilter") = "Submitted"
                End If

                ClientScript.RegisterClientScriptBlock(GetType(Object), "TC", "<script language=Javascript>parent.location.href='wbFrmMain.aspx?pageName=sheetview';</script>")
            Else

                ' The leaf case clears ShowSubmittedEmpID and passes the employee through
                ' ShowOnlyEmployee together with the project.
                Session("ShowSubmitted") = True
                Session("ShowSubmittedEmpID") = ""
                Session("ShowSubmittedProjectID") = sProjID
                Session("ShowOnlyEmployee") = sEmpID

                If sTmpValueArray(4) = "RTE" Then
                    Session("SelectSubmittedFilter") = "Rejected"
                Else
                    Session("SelectSubmittedFilter") = "Submitted"
                End If

                ClientScript.RegisterClientScriptBlock(GetType(Object), "TC", "<script language=Javascript>parent.location.href='wbFrmMain.aspx?pageName=sheetview';</script>")
            End If
        Else
            ' Expense log routing mirrors the time branch, with "REL" marking rejected expenses.
            If bNodesAvailable = True Then
                Session("ShowSubmitted") = True
                Session("ShowSubmittedEmpID") = sEmpID
                Session("ShowSubmittedProjectID") = ""

                If sTmpValueArray(4) = "REL" Then
                    Session("SelectSubmittedFilter") = "Rejected"
                Else
                    Session("SelectSubmittedFilter") = "Submitted"
                End If

                ClientScript.RegisterClientScriptBlock(GetType(Object), "EL", "<script language=Javascript>parent.location.href='wbFrmMain.aspx?pageName=expenselog';</script>")
            Else

                Session("ShowSubmitted") = True
                Session("ShowSubmittedEmpID") = ""
                Session("ShowSubmittedProjectID") = sProjID
                Session("ShowOnlyEmployee") = sEmpID

                If sTmpValueArray(4) = "REL" Then
                    Session("SelectSubmittedFilter") = "Rejected"
                Else
                    Session("SelectSubmittedFilter") = "Submitted"
                End If

                ClientScript.RegisterClientScriptBlock(GetType(Object), "EL", "<script language=Javascript>parent.location.href='wbFrmMain.aspx?pageName=expenselog';</script>")
            End If
        End If
    End Sub

    Protected Sub Page_PreRenderComplete(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRenderComplete
        ' Runs once per session. The marker is stored right after registering, so later renders in
        ' the same session do not schedule the check again.
        If Session("HomePageLoadedIstTime") Is Nothing Then
            ' Calls the client function fCheckMemorizedInvoices after half a second. It shares the
            ' key "MyWin" with the popup script in fp_CheckMemorizedInvoices, which runs on a
            ' later request.
            ClientScript.RegisterClientScriptBlock(GetType(Home), "MyWin", "<script language=Javascript> setTimeout('fCheckMemorizedInvoices()', 500);</script>")
            Session("HomePageLoadedIstTime") = Session("ID")
        End If
    End Sub

#End Region


#Region "Tall Aspects"

    ''' <summary>
    ''' Fills QuickSummaryContent with a table of today, this week, two weeks and this month. A user
    ''' with no direct reports (other than SUPERVISOR) sees their own totals split by
    ''' TEBill/ELBillable. Managers and SUPERVISOR get an employee dropdown and totals split by
    ''' billing status 'P'/'N' for the selected employee. Any exception leaves the label unchanged.
    ''' </summary>
    Private Sub fp_GetQuickSummary()
        Try
            Dim sHTML As String = ""
            Dim iRowsCount As Integer
            Dim dNow As Date
            Dim EndOfWeek, BeginOfWeek As Date
            ' Single quotes are doubled so the ID can sit inside the quoted SQL literals below.
            Dim sUserID As String = Replace(CStr(Session("gs_UserID")), "'", "''")

            ' Counts employees whose manager is this user, excluding the user's own row, so a
            ' self-managed account still counts as a non-manager.
            iRowsCount = gf_ExecuteQueryScalar("SELECT COUNT(*) FROM Employee WHERE EmpManager='" & sUserID & "' AND EmployeeID <> '" & sUserID & "'", Session("cnGlobal"))

            ' Assigning the short date string back to a Date drops the time of day, leaving today
            ' at midnight.
            dNow = Now.ToShortDateString

            'if user is not a manager of anyone besides himself....
            If iRowsCount = 0 And Session("gs_UserID").ToString().ToUpper() <> "SUPERVISOR" Then

                ' Non-manager layout. Each cell is one ff_GetQuickSummaryData call, with -1
                ' selecting billable rows and 0 non-billable rows. The day range runs from
                ' midnight plus one second to 23:59:59.
                sHTML = "<table width='450' align='center' class='quickSummaryTable'><tr >"
                sHTML += "<td colspan='3' width='225' align='left' style='color:#006699; font-family:'Trebuchet MS',Arial,Helvetica,sans-serif !important; font-size:small;><b>Time Summary</b></td>"
                sHTML += "<td colspan='3' width='225' align='left' style='color:#006699; font-family:'Trebuchet MS',Arial,Helvetica,sans-serif !important; font-size:small;><b>Expense Summary</b></td></tr>"
                sHTML += "<tr style='font-size:small'>"
                sHTML += "<td>Time</td><td title='Billable Hours'>Billable</td>"
                sHTML += "<td title='Non-Billable Hours'>Non-Billable(H)</td>"
                sHTML += "<td>Time</td><td title='Billable Expense'>Billable</td>"
                sHTML += "<td title='Nonbillable Expense Amount'>Non-Billable</td></tr>"


                ' TodaySummary
                sHTML += "<tr><td>Today</td><td align='center'>" & ff_GetQuickSummaryData(dNow.AddSeconds(1), dNow.AddHours(23).AddMinutes(59).AddSeconds(59), Session("gs_UserID"), " TEBill=-1", "TimeSummary") & "</td><td align='center'>" & ff_GetQuickSummaryData(dNow.AddSeconds(1), dNow.AddHours(23).AddMinutes(59).AddSeconds(59), Session("gs_UserID"), " TEBill=0", "TimeSummary") & "</td>" _
                        & "<td>Today</td><td align='center'>" & ff_GetQuickSummaryData(dNow.AddSeconds(1), dNow.AddHours(23).AddMinutes(59).AddSeconds(59), Session("gs_UserID"), " ELBillable=-1", "ExpenseSummary") & "</td><td align='center'>" & ff_GetQuickSummaryData(dNow.AddSeconds(1), dNow.AddHours(23).AddMinutes(59).AddSeconds(59), Session("gs_UserID"), " ELBillable=0", "ExpenseSummary") & "</td></tr>"


                'This week's Summary.
                BeginOfWeek = DateAdd("d", 0 - Weekday(dNow) + gf_ConvertWeekDayToNumber(gf_GetSettings(System.Web.HttpContext.Current.Session("cnGlobal"), "WEEK_WEEKBEGINDAY", CultureInfo.CurrentCulture.DateTimeFormat.DayNames(0), False, "")), dNow)
                ' The week start is today minus Weekday(today) (Sunday = 1) plus the number
                ' derived from the WEEK_WEEKBEGINDAY setting. For example, Weekday 4 with a
                ' setting number of 2 moves back 2 days. A setting number of 6 would land 2 days
                ' ahead, so 7 days are subtracted to move back 5 days instead.
                If BeginOfWeek > dNow Then BeginOfWeek = BeginOfWeek.AddDays(-7)
                ' Inclusive seven-day span. The bi-weekly row reuses it with the start moved back
                ' 7 days, covering 14 days.
                EndOfWeek = BeginOfWeek.AddDays(6)

                ' WeeklySummary
                sHTML += "<tr><td >Weekly</td><td align='center'>" & ff_GetQuickSummaryData(BeginOfWeek, EndOfWeek, Session("gs_UserID"), " TEBill=-1", "TimeSummary") & "</td><td align='center'>" & ff_GetQuickSummaryData(BeginOfWeek, EndOfWeek, Session("gs_UserID"), " TEBill=0", "TimeSummary") & "</td>" _
                        & "<td >Weekly</td><td align='center'>" & ff_GetQuickSummaryData(BeginOfWeek, EndOfWeek, Session("gs_UserID"), " ELBillable=-1", "ExpenseSummary") & "</td><td align='center'>" & ff_GetQuickSummaryData(BeginOfWeek, EndOfWeek, Session("gs_UserID"), " ELBillable=0", "ExpenseSummary") & "</td></tr>"

                ' Bi Weekly Summary
                sHTML += "<tr><td>Bi-Weekly</td><td align='center'>" & ff_GetQuickSummaryData(BeginOfWeek.AddDays(-7), EndOfWeek, Session("gs_UserID"), " TEBill=-1", "TimeSummary") & "</td><td align='center'>" & ff_GetQuickSummaryData(BeginOfWeek.AddDays(-7), EndOfWeek, Session("gs_UserID"), " TEBill=0", "TimeSummary") & "</td>" _
                     & "<td>Bi-Weekly</td><td align='center'>" & ff_GetQuickSummaryData(BeginOfWeek.AddDays(-7), EndOfWeek, Session("gs_UserID"), " ELBillable=-1", "ExpenseSummary") & "</td><td align='center'>" & ff_GetQuickSummaryData(BeginOfWeek.AddDays(-7), EndOfWeek, Session("gs_UserID"), " ELBillable=0", "ExpenseSummary") & "</td></tr>"

                'This Months Summary
                dNow = Now.ToShortDateString
                ' DatePart("D") returns the day of the month, so adding 1 minus that day moves to
                ' the 1st. For example, on day 17 this adds -16.
                dNow = DateAdd("D", -1 * DatePart("D", dNow, Microsoft.VisualBasic.FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1, dNow)
                ' Adding one month to the 1st and then subtracting a day gives the month's last
                ' day, for example the 30th in a 30-day month. EndOfWeek is reused here as the
                ' month end.
                EndOfWeek = dNow.AddMonths(1)
                EndOfWeek = EndOfWeek.AddDays(-1)

                ' Month Summary
                sHTML += "<tr><td>Month</td><td align='center'>" & ff_GetQuickSummaryData(dNow, EndOfWeek, Session("gs_UserID"), " TEBill=-1", "TimeSummary") & "</td><td align='center'>" & ff_GetQuickSummaryData(dNow, EndOfWeek, Session("gs_UserID"), " TEBill=0", "TimeSummary") & "</td>" _
                      & "<td>Month</td><td align='center'>" & ff_GetQuickSummaryData(dNow, EndOfWeek, Session("gs_UserID"), " ELBillable=-1", "ExpenseSummary") & "</td><td align='center'>" & ff_GetQuickSummaryData(dNow, EndOfWeek, Session("gs_UserID"), " ELBillable=0", "ExpenseSummary") & "</td></tr></table>"

                ' The chart option is hidden in the non-manager layout.
                chkShowChart.Style.Add("display", "none")
            Else
                ' Manager or SUPERVISOR layout: the figures follow whichever employee is selected
                ' in ddEmployeeID.
                Dim sCmd As String = String.Empty
                Dim dsManagerEmp As DataTable = Nothing
                Dim drNewRow As DataRow = Nothing

                ddEmployeeID.Visible = True
                Label4.Visible = True

                ' The dropdown is bound only when the page is not a postback, so a posted
                ' selection is not overwritten by a rebind.
                If Not Page.IsPostBack Then
                    sCmd = "SELECT EmployeeID FROM Employee WHERE EmpManager='" & sUserID & "' AND EmployeeID <> '" & sUserID & "';"

                    ' SUPERVISOR can pick any employee, listed in ID order. Other managers see
                    ' their direct reports.
                    If Session("gs_UserID").ToString().ToUpper() = "SUPERVISOR" Then
                        sCmd = "select EmployeeID from Employee order by EmployeeID"
                    End If

                    ddEmployeeID.DataValueField = "EmployeeID"
                    ddEmployeeID.DataTextField = "EmployeeID"
                    dsManagerEmp = gf_GetDataTable(Session("CnGlobal"), sCmd, 1, 10, Session("MaximumRecords"), True)

                    'if user is not a direct manager, add own user id to dropdownlist.
                    If Session("gs_UserID").ToString().ToUpper() <> "SUPERVISOR" Then
                        ' The user's own ID is inserted at position 0, so it is the dropdown's
                        ' first and initially selected entry. SUPERVISOR gets no such row.
                        drNewRow = dsManagerEmp.NewRow()
                        drNewRow(0) = Session("gs_UserID")
                        dsManagerEmp.Rows.InsertAt(drNewRow, 0)
                    End If

                    ddEmployeeID.DataSource = dsManagerEmp
                    ddEmployeeID.DataBind()

                End If

                ' Manager layout. 'P' and 'N' billing-status values feed the Billed and Unbilled
                ' columns for the dropdown's current SelectedValue.
                sHTML = "<table width='450' align='center' class='quickSummaryTable'><tr >"
                sHTML += "<td colspan='3' width='225' align='left' style='color:#006699; font-family:'Trebuchet MS',Arial,Helvetica,sans-serif !important; font-size:small;'><u>Time Summary</u></td>"
                sHTML += "<td colspan='3' width='225' align='left' style='color:#006699; font-family:'Trebuchet MS',Arial,Helvetica,sans-serif !important; font-size:small;><u>Expense Summary</u></td></tr>"
                sHTML += "<tr style='font-size:small; text-align:center; '><td></td>"
                sHTML += "<td title='Billed Hours'><u>Billed</u></td><td title='Unbilled Hours'><u>Unbilled</u></td>"
                sHTML += "<td></td><td title='Billed Expense'><u>Billed</u></td><td title='Unbilled Expense'><u>Unbilled</u></td></tr>"

                ' TodaySummary
                sHTML += "<tr><td>Today</td><td align='center'>" & ff_GetQuickSummaryData(dNow.AddSeconds(1), dNow.AddHours(23).AddMinutes(59).AddSeconds(59), ddEmployeeID.SelectedValue, " TEBillStatus='P'", "TimeSummary") & "</td><td align='center'>" & ff_GetQuickSummaryData(dNow.AddSeconds(1), dNow.AddHours(23).AddMinutes(59).AddSeconds(59), ddEmployeeID.SelectedValue, " TEBillStatus='N'", "TimeSummary") & "</td>" _
                        & "<td>Today</td><td align='center'>" & ff_GetQuickSummaryData(dNow.AddSeconds(1), dNow.AddHours(23).AddMinutes(59).AddSeconds(59), ddEmployeeID.SelectedValue, " ELBilled='P'", "ExpenseSummary") & "</td><td align='center'>" & ff_GetQuickSummaryData(dNow.AddSeconds(1), dNow.AddHours(23).AddMinutes(59).AddSeconds(59), ddEmployeeID.SelectedValue, " ELBilled='N'", "ExpenseSummary") & "</td></tr>"


                'This week's Summary.
                BeginOfWeek = DateAdd("d", 0 - Weekday(dNow) + gf_ConvertWeekDayToNumber(gf_GetSettings(System.Web.HttpContext.Current.Session("cnGlobal"), "WEEK_WEEKBEGINDAY", CultureInfo.CurrentCulture.DateTimeFormat.DayNames(0), False, "")), dNow)
                ' Same week-start correction as the non-manager branch: a start that lands after
                ' today is pulled back a week.
                If BeginOfWeek > dNow Then BeginOfWeek = BeginOfWeek.AddDays(-7)
                EndOfWeek = BeginOfWeek.AddDays(6)

                ' WeeklySummary
                sHTML += "<tr><td >Weekly</td><td align='center'>" & ff_GetQuickSummaryData(BeginOfWeek, EndOfWeek, ddEmployeeID.SelectedValue, " TEBillStatus='P'", "TimeSummary") & "</td><td align='center'>" & ff_GetQuickSummaryData(BeginOfWeek, EndOfWeek, ddEmployeeID.SelectedValue, " TEBillStatus='N'", "TimeSummary") & "</td>" _
                        & "<td >Weekly</td><td align='center'>" & ff_GetQuickSummaryData(BeginOfWeek, EndOfWeek, ddEmployeeID.SelectedValue, " ELBilled='P'", "ExpenseSummary") & "</td><td align='center'>" & ff_GetQuickSummaryData(BeginOfWeek, EndOfWeek, ddEmployeeID.SelectedValue, " ELBilled='N'", "ExpenseSummary") & "</td></tr>"

                ' Bi Weekly Summary
                sHTML += "<tr><td>Bi-Weekly</td><td align='center'>" & ff_GetQuickSummaryData(BeginOfWeek.AddDays(-7), EndOfWeek, ddEmployeeID.SelectedValue, " TEBillStatus='P'", "TimeSummary") & "</td><td align='center'>" & ff_GetQuickSummaryData(BeginOfWeek.AddDays(-7), EndOfWeek, ddEmployeeID.SelectedValue, " TEBillStatus='N'", "TimeSummary") & "</td>" _
                    & "<td>Bi-Weekly</td><td align='center'>" & ff_GetQuickSummaryData(BeginOfWeek.AddDays(-7), EndOfWeek, ddEmployeeID.SelectedValue, " ELBilled='P'", "ExpenseSummary") & "</td><td align='center'>" & ff_GetQuickSummaryData(BeginOfWeek.AddDays(-7), EndOfWeek, ddEmployeeID.SelectedValue, " ELBilled='N'", "ExpenseSummary") & "</td></tr>"

                'This Months Summary
                dNow = Now.ToShortDateString

                ' Same month-start calculation as above. The month end follows on the next two
                ' lines.
                dNow = DateAdd("D", -1 * DatePart("D", dNow, Microsoft.VisualBasic.FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1, dNow)
                EndOfWeek = dNow.AddMonths(1)
                EndOfWeek = EndOfWeek.AddDays(-1)

                ' Month Summary
                sHTML += "<tr><td>Month</td><td align='center'>" & ff_GetQuickSummaryData(dNow, EndOfWeek, ddEmployeeID.SelectedValue, " TEBillStatus='P'", "TimeSummary") & "</td><td align='center'>" & ff_GetQuickSummaryData(dNow, EndOfWeek, ddEmployeeID.SelectedValue, " TEBillStatus='N'", "TimeSummary") & "</td>" _
                      & "<td>Month</td><td align='center'>" & ff_GetQuickSummaryData(dNow, EndOfWeek, ddEmployeeID.SelectedValue, " ELBilled='P'", "ExpenseSummary") & "</td><td align='center'>" & ff_GetQuickSummaryData(dNow, EndOfWeek, ddEmployeeID.SelectedValue, " ELBilled='N'", "ExpenseSummary") & "</td></tr></table>"

            End If

            ' The HTML is assigned only after every cell has been computed, so a failure part way
            ' through leaves the previous content in place.
            QuickSummaryContent.Text = sHTML

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Returns one formatted total for one employee and date range. "TimeSummary" sums hours from
    ''' TimeEntry, "ExpenseSummary" sums units times cost from ExpenseLog, and pWhereClause is
    ''' appended after " AND ". If the type is unknown or any step throws, the function ends without
    ''' a Return and yields Nothing, which renders as an empty table cell.
    ''' </summary>
    Private Function ff_GetQuickSummaryData(ByVal pDateFrom As DateTime, ByVal pDateTo As DateTime, ByVal pEmpID As String, ByVal pWhereClause As String, ByVal pSummaryType As String) As String

        Try
            Dim sCmd As String = ""

            ' The type is matched case-insensitively, so "TimeSummary" and "TIMESUMMARY" behave
            ' the same.
            Select Case pSummaryType.ToUpper
                Case "TIMESUMMARY"

                    sCmd = "SELECT SUM(aHours) FROM TimeEntry where EmployeeID='" & Replace(pEmpID, "'", "''") & "' "

                    ' Jet date literals need # delimiters, while other providers take quoted
                    ' strings. Both use MakeUSDATE for the text of the date.
                    If Session("gs_DataProvider").ToString().ToUpper = "JET" Then
                        sCmd &= "AND TEDate BETWEEN #" & MakeUSDATE(pDateFrom, False) & "# AND #" & MakeUSDATE(pDateTo, False) & "#"
                    Else
                        sCmd &= "AND TEDate BETWEEN '" & MakeUSDATE(pDateFrom, False) & "' AND '" & MakeUSDATE(pDateTo, False) & "'"
                    End If

                Case "EXPENSESUMMARY"

                    ' The expense total is SUM(ELUnits * ELCost), rounded only later by
                    ' FormatCurrency.
                    sCmd = "SELECT SUM (ELUnits * ELCost) as ELCost FROM ExpenseLog where EmployeeID='" & Replace(pEmpID, "'", "''") & "' "

                    If Session("gs_DataProvider").ToString().ToUpper = "JET" Then
                        sCmd &= "AND ELDate BETWEEN #" & MakeUSDATE(pDateFrom, False) & "# AND #" & MakeUSDATE(pDateTo, False) & "#"
                    Else
                        sCmd &= "AND ELDate BETWEEN '" & MakeUSDATE(pDateFrom, False) & "' AND '" & MakeUSDATE(pDateTo, False) & "'"
                    End If

            End Select

            ' The caller's fragment is added unchanged, so it must be a complete condition such as
            ' " TEBill=-1".
            sCmd &= " AND " & pWhereClause & ";"

            ' sCmd is reused to hold the scalar result.
            sCmd = gf_ExecuteQueryScalar(sCmd, Session("cnGlobal"))

            ' A SUM over no rows comes back empty. It becomes zero written with the session's
            ' decimal character (for example "0.0" when gs_decChar is "."), so the formatting
            ' below still parses it.
            If sCmd = "" Then sCmd = "0" & gs_decChar & "0"

            Select Case pSummaryType.ToUpper
                Case "TIMESUMMARY"

                    ' Hours are shown with two decimals, for example 7.5 becomes "7.50".
                    Return FormatNumber(sCmd, 2)


                Case "EXPENSESUMMARY"
                    ' Expense totals use the current culture's currency format with two decimals.
                    Return FormatCurrency(sCmd, 2)

            End Select

        Catch ex As Exception  ' no error message if the user may not see this client's info
        End Try

    End Function
#End Region

#Region "REMINDER"

    ''' <summary>
    ''' Builds lblReminderContent as a bullet list from five sources: the user's own reminder, the
    ''' next important date, projects due on pDateFrom, open billing schedule lines and unprinted
    ''' invoices. cnt counts the entries added. If none are added, the list is replaced by a "no
    ''' reminders" notice.
    ''' </summary>
    Private Sub fp_getReminder(ByVal pDateFrom As Date)

        Dim sCmd As String = ""

        Dim sListOfProjects As String = ""
        Dim iCountofProjectDue As Integer = 0

        Dim dtReader As OleDb.OleDbDataReader = Nothing
        Dim dtCommand As OleDb.OleDbCommand = Nothing
        Dim cnt As Integer = 0
        Dim sToolTip As String = ""
        Dim iBiCount As Integer = 0
        ' Quotes are doubled so the ID can be embedded in the SQL string literals below.
        Dim sUserID As String = Replace(CStr(Session("gs_UserID")), "'", "''")

        Try

            ' Reads the user's reminder only when it is switched on and dated on or after
            ' pDateFrom. Jet again takes #-delimited dates.
            sCmd = "SELECT EmpReminderDate,  EmpReminderMessage, IsSub FROM Employee WHERE EmployeeID ='" & sUserID & "' AND( EmpReminderDate "
            If Session("gs_DataProvider").ToString().ToUpper = "JET" Then
                sCmd &= ">=#" & MakeUSDATE(pDateFrom, False) & "#) "
            Else
                sCmd &= ">= '" & MakeUSDATE(pDateFrom, False) & "') "
            End If

            sCmd &= " AND (EmpReminderOnOff <> 0);"

            dtCommand = New OleDb.OleDbCommand(sCmd, System.Web.HttpContext.Current.Session.Item("cnGlobal"))
            dtReader = dtCommand.ExecuteReader

            lblReminderContent.Text = "<ul class='reminderSummary'>"

            ' Only the first matching row is read. The user's row is selected by EmployeeID.
            If dtReader.HasRows = True Then

                dtReader.Read()
                ' IsSub = 0 picks the employee custom label, and any other value picks the vendor
                ' label.
                lblReminderContent.Text += "<li>" & IIf(dtReader.Item("IsSub") = 0, Session.Item("gs_Employee_CusLabels_0"), Session.Item("VNDRCustonLabel")) & " Reminder dated " & dtReader.Item("EmpReminderDate") & " : " & dtReader.Item("EmpReminderMessage") & "</li>"

                cnt += 1

            End If

            sCmd = "SELECT EmpNextImpDate, IsSub FROM Employee WHERE EmployeeID ='" & sUserID & "' AND( EmpNextImpDate "
            If Session("gs_DataProvider").ToString().ToUpper = "JET" Then
                sCmd &= ">=#" & MakeUSDATE(pDateFrom, False) & "#) "
            Else
                sCmd &= ">= '" & MakeUSDATE(pDateFrom, False) & "') "
            End If

            sCmd &= " AND (EmpLoadReminder <> 0);"

            ' The scalar is the next important date when the load reminder is on and the date is
            ' not before pDateFrom. No match gives an empty string.
            sCmd = gf_ExecuteQueryScalar(sCmd, Session("cnGlobal"))

            If sCmd <> "" Then
                lblReminderContent.Text &= "<li>Important Date Reminder : Next important date for you  is " & CDate(sCmd).ToShortDateString & "</li>"
                cnt += 1
            End If

            ' Due-date reminders compare DueDate with pDateFrom exactly and leave out Canceled,
            ' Inactive and Completed projects.
            If Session("gs_DataProvider").ToString().ToUpper = "JET" Then
                sCmd = "SELECT ProjectID FROM Project WHERE (DueDate=#" & MakeUSDATE(pDateFrom, False) & "# AND ProjectStatus <> 'Canceled' AND ProjectStatus <> 'Inactive' AND ProjectStatus <> 'Completed');"
            Else
                sCmd = "SELECT ProjectID FROM Project WHERE (DueDate='" & MakeUSDATE(pDateFrom, False) & "' AND ProjectStatus <> 'Canceled' AND ProjectStatus <> 'Inactive' AND ProjectStatus <> 'Completed');"

            End If

            dtCommand = New OleDb.OleDbCommand(sCmd, System.Web.HttpContext.Current.Session.Item("cnGlobal"))

            dtReader = dtCommand.ExecuteReader
            If dtReader.HasRows = True Then

                While dtReader.Read()
                    sListOfProjects &= dtReader.Item("ProjectID") & ", "
                    iCountofProjectDue += 1
                End While

                If iCountofProjectDue > 0 Then
                    ' Trims the list's tail: "P1, P2, " is trimmed to "P1, P2," and then loses its
                    ' final comma.
                    sListOfProjects = sListOfProjects.Trim.Substring(0, sListOfProjects.Trim.Length - 1)

                    ' Singular and plural wording uses the custom project label, for example "2
                    ' Projects [P1, P2] are due today." when the label is "Project".
                    If iCountofProjectDue = 1 Then
                        sListOfProjects = CStr(iCountofProjectDue & " " & Session("gs_Project_CusLabels_0") & " [" & sListOfProjects & "] is due today.")

                    Else
                        sListOfProjects = CStr(iCountofProjectDue & " " & Session("gs_Project_CusLabels_0") & "s [" & sListOfProjects & "] are due today.")

                    End If
                    lblReminderContent.Text += "<li>" & Session("gs_Project_CusLabels_0") & " Due Date Reminder : " & sListOfProjects & "</li>"
                    cnt += 1
                End If
            End If

            If Session("gs_DataProvider").ToString().ToUpper = "JET" Then
                ' Jet uses DISTINCTROW, while other providers select the rows plainly.
                sCmd = "SELECT DISTINCTROW BSDCounter,  "
            Else
                sCmd = "SELECT BSDCounter, "
            End If
            sCmd &= " BSDAmount, ProjectID "
            sCmd &= " FROM BillingScheduleDetail"

            If Session("gs_DataProvider").ToString().ToUpper = "JET" Then
                sCmd &= " WHERE (((BillingScheduleDetail.BSDDate)<= #" & MakeUSDATE(pDateFrom, False) & "#) AND"
            Else
                sCmd &= " WHERE (((BillingScheduleDetail.BSDDate)<= '" & MakeUSDATE(pDateFrom, False) & "') AND"
            End If

            ' By SQL precedence the filter is (date on or before pDateFrom AND status null) OR
            ' status other than 'P', so a line with a non-'P' status is included whatever its
            ' date.
            sCmd &= " ((BillingScheduleDetail.BSDStatus) Is Null)) OR "
            sCmd &= " (((BillingScheduleDetail.BSDStatus)<>'P'));"

            ' Running total of BSDAmount across all returned billing lines, shown in the reminder
            ' text.
            Dim sI2Cid As Double = 0.0
            Dim costCount As Integer = 0

            Dim sToolTipCost As String = ""

            dtCommand = New OleDb.OleDbCommand(sCmd, System.Web.HttpContext.Current.Session.Item("cnGlobal"))

            dtReader = dtCommand.ExecuteReader

            ' Populate the Return Value
            While dtReader.Read()
                ' Each billing line adds to the count, the total, and a tooltip line naming its
                ' project and amount.
                iBiCount += 1
                sI2Cid = sI2Cid + dtReader.Item("BSDAmount")
                sToolTip += "Process Invoice for " & dtReader.Item("ProjectID") & " :   Amount " & gs_decCurrSym & " " & dtReader.Item("BSDAmount") & Environment.NewLine
            End While

            ' The tooltip lines are joined with Environment.NewLine inside the title attribute, so
            ' hovering the item lists each pending invoice.
            If iBiCount > 0 Then
                lblReminderContent.Text &= "<li title='" & sToolTip & "'>Billing Reminder :  You have " & iBiCount & " invoices worth " & gs_decCurrSym & sI2Cid & " </li>"
                cnt += 1
            End If


            'Code for Invoice Reminder 
            Dim Amount As Double = 0

            ' Grouping by invoice number makes each result row one invoice: sent-bill flag 'Y',
            ' not a draft, invoice number other than '0', and no payment ID.
            sCmd = "SELECT Sum(TransactionTable.TransactionInvBillAmt) AS cAmount "
            sCmd &= "FROM TransactionTable "
            sCmd &= "WHERE (((TransactionTable.TransactionInvSendBillFlag)='Y') AND "
            sCmd &= "((TransactionTable.IsDraft)=0 Or (TransactionTable.IsDraft) Is Null) AND "
            sCmd &= "((TransactionTable.TransactionInvNum)<>'0') AND ((TransactionTable.PayID) Is Null)) "
            sCmd &= "GROUP BY TransactionTable.TransactionInvNum;"

            dtCommand = New OleDb.OleDbCommand(sCmd, System.Web.HttpContext.Current.Session.Item("cnGlobal"))
            dtReader = dtCommand.ExecuteReader

            ' The counter is reset because it was last used for the billing lines above.
            iBiCount = 0
            While dtReader.Read()
                iBiCount += 1
                Amount = Amount + dtReader.Item("cAmount")
            End While

            ' Plural "s" is added unless exactly one invoice was counted.
            If iBiCount >= 0 Then
                lblReminderContent.Text += "<li>" & "Invoice Reminder : You have " & iBiCount & " unprinted invoice" & IIf(iBiCount = 1, "", "s") & "</li>"
                cnt += 1
            End If

            ' The list is closed before the empty check, which replaces the whole label text when
            ' nothing was added.
            lblReminderContent.Text &= "</ul>"

            If cnt = 0 Then
                lblReminderContent.Text = "<br><br><center><b>You do not have any reminders</b></center>"
            End If


        Catch ex As Exception

        Finally
            ' Closes the reader and disposes the command held in the variables at this point,
            ' which are the last ones created.
            dtReader.Close()
            dtReader = Nothing
            dtCommand.Dispose()
        End Try

    End Sub

#End Region

#Region "MESSAGE"

    ''' <summary>
    ''' Lists up to five of the user's most recent messages that are not in delete status 2, each as
    ''' a link to MessageView.aspx with its MessageID. The preview is the first 30 characters
    ''' followed by " ...". If no rows are found, a "no new messages" notice is shown instead.
    ''' </summary>
    Private Sub fp_getMessage()

        Dim sCmd As String
        Dim dtCommand As OleDb.OleDbCommand = Nothing
        Dim dtReader As OleDb.OleDbDataReader = Nothing
        Dim iCnt As Integer = 0
        Dim sUserID As String = Replace(CStr(Session("gs_UserID")), "'", "''")

        Try
            ' TOP 5 with ORDER BY MessageDate DESC keeps the newest five.
            sCmd = "SELECT TOP 5 MessageID, MessageDate, MessageFrom, MessageReaded, "

            ' SQL Server uses SUBSTRING and other providers use MID to cut the preview. The
            ' filters are otherwise identical.
            If Session("gs_DataProvider").ToString().ToUpper = "SQL" Then
                sCmd &= "SUBSTRING([Message],1,30) + ' ...' AS [Message] " & _
                    "FROM MessageTable WHERE MessageTo='" & sUserID & "' "
                sCmd &= " AND (MessageReaded=0 or MessageReaded=-1) AND (DeleteStatus <> 2 OR DeleteStatus IS NULL) "
                sCmd &= " ORDER BY MessageDate DESC;"
            Else
                sCmd &= " MID([Message],1,30) + ' ...' AS [Message] " &
                    "FROM MessageTable WHERE MessageTo='" & sUserID & "' "
                sCmd &= " AND (MessageReaded=0 or MessageReaded=-1) AND (DeleteStatus <> 2 OR DeleteStatus IS NULL) "
                sCmd &= " ORDER BY MessageDate DESC;"
            End If

            dtCommand = New OleDb.OleDbCommand(sCmd, System.Web.HttpContext.Current.Session.Item("cnGlobal"))
            dtReader = dtCommand.ExecuteReader

            ' The list opens before reading, and an empty list is replaced further down.
            lblMessagesContent.Text = "<ul class='MessageSummary'>"


            If dtReader.HasRows = True Then
                While dtReader.Read

                    ' MessageReaded = 0 wraps the entry in bold to mark it unread. The preview and
                    ' sender are HTML-encoded before insertion, while the MessageID goes into the
                    ' link unencoded.
                    lblMessagesContent.Text += "<li><a href='Message/MessageView.aspx?MessageID=" & dtReader.Item("MessageID").ToString & "'>" & IIf(dtReader.Item("MessageReaded") = 0, "<b>", "") & HttpUtility.HtmlEncode(dtReader.Item("Message").ToString) & "  From : " & HttpUtility.HtmlEncode(dtReader.Item("MessageFrom").ToString) & IIf(dtReader.Item("MessageReaded") = 0, "</b>", "") & "</a></li>"
                    iCnt += 1
                End While
            End If

            lblMessagesContent.Text &= "</ul>"

            ' iCnt counts the rendered entries, so no rows gives the empty-inbox notice in place
            ' of an empty list.
            If iCnt = 0 Then
                lblMessagesContent.Text = "<br><br><center><b>You have no new messages in your inbox</b></center>"
            End If


        Catch ex As Exception

        Finally

            ' The reader may still be Nothing if building or running the query failed, hence the
            ' check before closing.
            If Not dtReader Is Nothing Then
                dtReader.Close()
            End If
            dtCommand.Dispose()
        End Try

    End Sub

#End Region

#Region "Security"

    ''' <summary>
    ''' Sets the session flags giReminder_AllowRead, giReminder_AllowDelete and
    ''' AllowReminders_EmpVen. Each starts as True and is lowered only by a 0 in the relevant
    ''' permission string while security is on for a user other than SUPERVISOR. Any exception
    ''' leaves whatever values were already set. The function's Boolean result is never assigned.
    ''' </summary>
    Private Function fp_getUserReminderSecurity() As Boolean

        ' actions: 0=Read, 1=Delete

        Try
            ' Three slots, 0 to 2. Only slots 0 (read) and 1 (delete) are checked below.
            Dim raryAllow(2) As Byte
            Dim idx As Short
            Dim row As Short

            Dim sPermission As String

            Dim chkEmployee As Integer

            ' Flags are set to True first, so an exception later in the method still leaves
            ' reminders allowed.
            Session.Item("giReminder_AllowRead") = True
            Session.Item("giReminder_AllowDelete") = True

            ' by default, assume all allowed
            For row = 0 To 2
                ' The string "1" converts to Byte 1, so every slot starts as allowed.
                raryAllow(row) = "1"
            Next row

            ' and then override with access rights
            ' get permissions only for the new control
            sPermission = gf_GetSecuritySettings(26, Session("gs_UserID"), Session("cnGlobal"), True, False)

            ' Each Replace pass fills every other empty slot in a run, so three passes are needed
            ' for longer runs. For example, "0|||1" becomes "0|1||1" after the first pass and
            ' "0|1|1|1" after the second, and an empty slot ends up meaning allowed.
            sPermission = sPermission.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")

            '' for new control
            For row = 0 To Len(Trim(sPermission)) - 1 Step 2
                ' Reads the character at every even position, which assumes single-character
                ' values separated by single pipes: "0|1|1" gives 0, 1, 1. A character that is not
                ' a digit, or a slot index past the array end, throws and is swallowed, leaving
                ' that slot at 1.
                Try
                    ' note the value can be "" or ",2" or ",4" for example
                    raryAllow(idx) = CByte(sPermission.Substring(row, 1))
                Catch ex As Exception
                End Try
                ' idx is a Short that defaults to 0, so this first loop starts filling at slot 0.
                idx += 1
            Next

            ' Permissions are applied only when security is on and the user is not SUPERVISOR.
            ' Otherwise both flags stay True.
            If Session.Item("gb_SecurityOn") = True And Session.Item("gs_UserID").ToUpper <> "SUPERVISOR" Then
                If raryAllow(0) = 0 Then Session.Item("giReminder_AllowRead") = False
                If raryAllow(1) = 0 Then Session.Item("giReminder_AllowDelete") = False
            End If

            If Session.Item("gb_SecurityOn") = True And Session.Item("gs_UserID").ToUpper <> "SUPERVISOR" Then

                ' get the allow setting for Menus 17(single security for customer/vendor page)
                chkEmployee = gf_ExecuteQueryScalar("select IsSub from Employee where EmployeeID='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "'", Session("cnGlobal"))
                If chkEmployee = 0 Then

                    ' ReDim without Preserve makes a fresh 14-slot array of zeros, which the loop
                    ' then sets to 1.
                    ReDim raryAllow(13)

                    Session.Item("AllowReminders_EmpVen") = True

                    ' by default, assume all allowed
                    For row = 0 To 13
                        raryAllow(row) = "1"
                    Next row


                    ' Group 9 permissions go through the same empty-slot filling as above.
                    sPermission = gf_GetSecuritySettings(9, Session("gs_UserID"), Session("cnGlobal"), True, False)

                    sPermission = sPermission.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
                    ' A leading pipe means the string is wrapped in pipes, so Mid drops the first
                    ' and last characters: "|0|1|" becomes "0|1". After that, value characters sit
                    ' at even positions.
                    If Left(sPermission, 1) = "|" Then
                        sPermission = Mid(sPermission, 2, (sPermission.Length) - 2)
                    End If

                    ' idx is reset because it still holds the count from the first loop.
                    idx = 0
                    For row = 0 To Len(Trim(sPermission)) - 1 Step 2
                        Try
                            raryAllow(idx) = CByte(sPermission.Substring(row, 1))
                        Catch ex As Exception
                        End Try
                        idx += 1
                    Next
                    ' Slot 10 of group 9 is the one checked for the employee reminder permission.
                    If raryAllow(10) = 0 Then Session.Item("AllowReminders_EmpVen") = False

                Else

                    ' The vendor path uses 15 slots, all preset to 1, before parsing group 29.
                    ReDim raryAllow(14)
                    Session.Item("AllowReminders_EmpVen") = True


                    ' by default, assume all allowed
                    For row = 0 To raryAllow.Length - 1
                        raryAllow(row) = "1"
                    Next row


                    sPermission = gf_GetSecuritySettings(29, Session("gs_UserID"), Session("cnGlobal"), True, False)

                    sPermission = sPermission.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")

                    If Left(sPermission, 1) = "|" Then
                        sPermission = Mid(sPermission, 2, (sPermission.Length) - 2)
                    End If

                    ' The outer Try means any failure in the loop skips straight to the slot 11
                    ' test, using whatever values were parsed up to that point.
                    Try
                        idx = 0
                        For row = 0 To Len(Trim(sPermission)) - 1 Step 2
                            Try
                                raryAllow(idx) = CByte(sPermission.Substring(row, 1))
                            Catch ex As Exception
                            End Try
                            idx += 1
                        Next
                    Catch ex As Exception

                    End Try

                    ' for reading reminder
                    If raryAllow(11) = 0 Then Session.Item("AllowReminders_EmpVen") = False
                End If
            Else
                ' With security off or the SUPERVISOR account, employee/vendor reminders are
                ' always allowed.
                Session.Item("AllowReminders_EmpVen") = True

            End If


        Catch ex As Exception

        End Try

    End Function

    ''' <summary>
    ''' Turns permission group 37 into giMS_AllowRead, giMS_AllowSend and giMS_AllowDelete from
    ''' slots 0, 1 and 2. All three start True and become False only for a 0 while security is on
    ''' for a user other than SUPERVISOR.
    ''' </summary>
    Private Function fp_getUserMessageSecurity() As Boolean

        Try
            ' Four slots, 0 to 3. Slot 3 is filled but not checked.
            Dim raryAllow(3) As Byte
            Dim idx As Short
            Dim row As Short

            Dim sPermission As String

            ' These defaults remain in effect if the lookup or parsing throws.
            Session.Item("giMS_AllowRead") = True
            Session.Item("giMS_AllowSend") = True
            Session.Item("giMS_AllowDelete") = True

            ' by default, assume all allowed
            For row = 0 To 3
                raryAllow(row) = "1"
            Next row

            ' This string is not stripped of a leading pipe before parsing, unlike the group 9, 29
            ' and 13 strings.
            sPermission = gf_GetSecuritySettings(37, Session("gs_UserID"), Session("cnGlobal"), True, False)

            'New Message Module 
            sPermission = sPermission.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")

            ' Same even-position parsing as the reminder routine. Bad characters and overflow past
            ' slot 3 are swallowed per slot.
            For row = 0 To Len(Trim(sPermission)) - 1 Step 2
                Try
                    ' note the value can be "" or ",2" or ",4" for example
                    raryAllow(idx) = CByte(sPermission.Substring(row, 1))
                Catch ex As Exception

                End Try
                idx += 1
            Next

            ' SUPERVISOR and security-off cases keep all three message flags True.
            If Session.Item("gb_SecurityOn") = True And Session.Item("gs_UserID").ToUpper <> "SUPERVISOR" Then
                If raryAllow(0) = 0 Then Session.Item("giMS_AllowRead") = False
                If raryAllow(1) = 0 Then Session.Item("giMS_AllowSend") = False
                If raryAllow(2) = 0 Then Session.Item("giMS_AllowDelete") = False
            End If

        Catch ex As Exception
        End Try

    End Function

    ''' <summary>
    ''' Sets giIR_SkipEmployeeControl from permission group 13 for the given user. With fewer than 5
    ''' paid users the flag is forced True. Otherwise it becomes CBool of slot 11, so 0 gives False
    ''' and any other digit gives True. With security off the method stops after setting the
    ''' default.
    ''' </summary>
    Private Sub fp_GetIRSecurity(ByVal UID As String)
        Dim sPermissionString As String = ""
        Dim i As Short = 0
        Dim raryAllow(12) As Byte
        Dim idx As Short

        ' True is set before anything else, so it is the result whenever security is off.
        Session.Item("giIR_SkipEmployeeControl") = True

        ' All 13 slots start as allowed.
        For row As Short = 0 To 12
            raryAllow(row) = "1"
        Next row

        If Session("gb_SecurityOn") = True Then

            ' Group 13 gets the same empty-slot filling as the other permission strings.
            sPermissionString = gf_GetSecuritySettings(13, UID, Session("cnGlobal"), True, False)
            sPermissionString = sPermissionString.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")

            ' Convert COL_Project permission to an array so we can access it per function
            If Left(sPermissionString, 1) = "|" Then sPermissionString = Mid(sPermissionString, 2, (sPermissionString.Length) - 2)

            ' In this loop idx walks the string positions in steps of 2 and i counts slots, the
            ' reverse of the names used in the other parsers. Positions beyond slot 12 throw and
            ' are ignored.
            For idx = 0 To Len(Trim(sPermissionString)) - 1 Step 2
                Try
                    ' note the value can be "" or ",2" or ",4" for example
                    raryAllow(i) = "1"
                Catch

                End Try

                ' A parse failure keeps the 1 written just before, so that slot stays allowed.
                Try
                    raryAllow(i) = CByte(sPermissionString.Substring(idx, 1))
                Catch

                End Try
                i += 1
            Next

            ' Below 5 paid users the permission is ignored and the skip flag stays True.
            If TimeLockRegLic.gvi_NumOfPaidUsers < 5 Then
                Session.Item("giIR_SkipEmployeeControl") = True
            Else
                ' Slot 11 decides the flag. A string with fewer than 12 values leaves the slot's
                ' default of 1, which gives True.
                Session.Item("giIR_SkipEmployeeControl") = CBool(raryAllow(11))
            End If
        End If
    End Sub

#End Region

#Region "CallingsheetView"
    ''' <summary>
    ''' Rebuilds TN1 as up to six groups in this order: Submitted Time (TE), Rejected Time (RTE),
    ''' Submitted Expenses (EL), Rejected Expenses (REL), Submitted Purchase Order (PO) and
    ''' Submitted Invoices (IR). The rejected groups are built only for users other than SUPERVISOR.
    ''' Each group appears only when its query returns rows. TN1 stays hidden unless at least one
    ''' group is added. The Chr(254)-packed values written here are the exact layout
    ''' TN1_SelectedNodeChanged splits.
    ''' </summary>
    Friend Sub fp_FillTreeNode()

        Dim dsSumOfTime, dsSumOfExpense As DataTable
        Dim dsUnSubmitted As DataTable
        Dim sCmd As String
        Dim MyintCount As Integer
        Dim laststDTId, laststDTPid, laststDTPName, laststDTProdId, laststDTProdName, laststDTTSID, stemp As String
        Dim laststEId As String = ""
        Dim laststEPId As String = ""
        Dim laststInvNum As String = ""
        Dim laststProjId As String = ""
        Dim laststEmpName As String
        Dim bTimeGroupByEmployee As Boolean
        Dim sUserID As String = Replace(CStr(Session.Item("gs_UserID")), "'", "''")

        'time entry

        sCmd = "SELECT TimeEntry.EmployeeID, Employee.EmpFName, Employee.EmpLName, "
        ' Per employee and project, this takes the project name, total TEHours and the earliest
        ' and latest entry dates. The earliest and latest dates become the range fields of each
        ' leaf.
        sCmd &= "TimeEntry.ProjectID, Max(TimeEntry.ProjectName) AS MaxOfProjectName, "
        sCmd &= "Sum(TimeEntry.TEHours) AS SumOfTEHours, MAX(TimeEntry.TEDate) as MaxofTEDate, MIN(TimeEntry.TEDate) as MinofTEDate "
        sCmd &= " FROM (TimeEntry INNER JOIN "

        ' The inner query keeps, for each LinkedRecordID and WorkFlowType pair, only the row with
        ' the newest LastUpdated. This lets the current state of each workflow decide whether the
        ' record is pending.
        sCmd &= " ( SELECT DISTINCT WorkFlow.LinkedRecordID FROM WorkFlow INNER JOIN"
        sCmd &= " (SELECT WorkFlow.LinkedRecordID, WorkFlow.WorkFlowType, Max(WorkFlow.LastUpdated) AS MaxOfLastUpdated"
        sCmd &= " FROM WorkFlow GROUP BY WorkFlow.LinkedRecordID, WorkFlow.WorkFlowType) LastWFItems"
        sCmd &= " ON (WorkFlow.LinkedRecordID = LastWFItems.LinkedRecordID AND WorkFlow.WorkFlowType = LastWFItems.WorkFlowType AND WorkFlow.LastUpdated ="
        sCmd &= " LastWFItems.MaxofLastUpdated)"
        ' EntryType 8 selects time-entry workflows. Only actions 1 or 3 on the latest workflow row
        ' keep a record in the list.
        sCmd &= " WHERE (WorkFlow.EntryType = 8) AND (WorkFlow.WorkFlowAction=1 OR WorkFlow.WorkFlowAction=3) "

        ' Users other than SUPERVISOR see only items whose latest workflow row is addressed to
        ' them. SUPERVISOR sees every pending item.
        If HttpContext.Current.Session("gs_UserID").ToUpper() <> "SUPERVISOR" Then
            sCmd &= " AND (WorkFlow.SentTo='" & sUserID & "')"
        End If

        sCmd &= " ) WorkFlow "

        ' For providers other than SQL, the linked ID is wrapped in braces before it is compared
        ' with TEID.
        If HttpContext.Current.Session("gs_DataProvider").ToUpper() = "SQL" Then
            sCmd &= " ON TimeEntry.TEID=WorkFlow.LinkedRecordID) "
        Else
            sCmd &= " ON TimeEntry.TEID=('{' + WorkFlow.LinkedRecordID + '}')) "
        End If
        sCmd &= " INNER JOIN Employee ON TimeEntry.EmployeeID = Employee.EmployeeID "
        sCmd &= " WHERE "

        ' Limits the tree to entries dated within the last six months. Jet again uses #-delimited
        ' dates.
        If Session.Item("gs_DataProvider") <> "SQL" Then
            'To improve Calling sheet view load time
            sCmd &= " (TimeEntry.TEDate > #" & MakeUSDATE(DateAdd(DateInterval.Month, -6, Now), False) & "#) "
        Else
            'Fixed date string to properly convert to US format
            sCmd &= " (TimeEntry.TEDate > '" & MakeUSDATE(DateAdd(DateInterval.Month, -6, Now), False) & "') "
        End If

        ' The flag is fixed to False here, so every group below uses the employee-first layout,
        ' with employee nodes and project leaves.
        bTimeGroupByEmployee = False

        If bTimeGroupByEmployee = True Then
            sCmd &= " GROUP BY TimeEntry.ProjectID, TimeEntry.EmployeeID, Employee.EmpFName, Employee.EmpLName "
            sCmd &= "ORDER BY TimeEntry.ProjectID,TimeEntry.EmployeeID;"
        Else
            sCmd &= " GROUP BY TimeEntry.EmployeeID, Employee.EmpFName, Employee.EmpLName, TimeEntry.ProjectID "
            sCmd &= "ORDER BY TimeEntry.EmployeeID, TimeEntry.ProjectID;"
        End If

        ' The empty DataTable is replaced at once by the query result. The Nothing check below
        ' covers a failed fetch.
        dsSumOfTime = New DataTable
        dsSumOfTime = gf_GetDataTable(Session("cnGlobal"), sCmd, 1, 100, 0, True)
        ' Clears old nodes first so a rebuild does not duplicate the groups.
        TN1.Nodes.Clear()

        ' Hidden until a group is actually added. Each group that finds rows makes it visible
        ' again.
        TN1.Visible = False

        If Not dsSumOfTime Is Nothing Then
            If dsSumOfTime.Rows.Count > 0 Then

                ' This project-first layout is taken only when the flag is True. With the flag set
                ' above, the Else branch builds the tree.
                If bTimeGroupByEmployee = True Then


                    TN1.Visible = True

                    Dim tnSubmitted As New TreeNode("Submitted Time", "TE")
                    TN1.Nodes.Add(tnSubmitted)

                    Dim sString As String = ""
                    Dim tnProject, tn2 As TreeNode
                    Dim stempDT, sMaxDT, sMinDT, sTE As String

                    For MyintCount = 0 To dsSumOfTime.Rows.Count - 1

                        If dsSumOfTime.Rows(MyintCount).Item("ProjectID") <> laststProjId Then
                            laststProjId = dsSumOfTime.Rows(MyintCount).Item("ProjectID")
                            stemp = "(" & laststProjId & ") " & dsSumOfTime.Rows(MyintCount).Item("MaxOfProjectName")
                            tnProject = New TreeNode(stemp, laststProjId & Chr(254) & "TE")
                            tnSubmitted.ChildNodes.Add(tnProject)
                        End If

                        sString = dsSumOfTime.Rows(MyintCount).Item("EmployeeID") & Chr(254) & laststProjId

                        sMaxDT = dsSumOfTime.Rows(MyintCount).Item("MaxofTEDate") & ""
                        sMinDT = dsSumOfTime.Rows(MyintCount).Item("MinofTEDate") & ""

                        sString = sString & Chr(254) & sMinDT & Chr(254) & sMaxDT & Chr(254) & "TE"

                        sTE = dsSumOfTime.Rows(MyintCount).Item("EmpFName") & " " & dsSumOfTime.Rows(MyintCount).Item("EmpLName") & " (" & dsSumOfTime.Rows(MyintCount).Item("SumOfTEHours") & ")"

                        tn2 = New TreeNode(sTE, sString)
                        tnProject.ChildNodes.Add(tn2)

                    Next

                    tnSubmitted.Expanded = True

                Else
                    TN1.Visible = True

                    Dim tnSubmitted As New TreeNode("Submitted Time", "TE")
                    TN1.Nodes.Add(tnSubmitted)

                    Dim tnEmp As TreeNode = Nothing

                    ' Relies on the ORDER BY EmployeeID: a new employee node starts whenever the
                    ' ID changes. For example, rows (E1,P1), (E1,P2), (E2,P1) give E1 with two
                    ' leaves and E2 with one.
                    For MyintCount = 0 To dsSumOfTime.Rows.Count - 1

                        ' laststEId starts empty, so the first row always creates an employee node
                        ' before any leaf is added to tnEmp.
                        If dsSumOfTime.Rows(MyintCount).Item("EmployeeID") <> laststEId Then
                            laststEId = dsSumOfTime.Rows(MyintCount).Item("EmployeeID")
                            laststEmpName = dsSumOfTime.Rows(MyintCount).Item("EmpFName") & " " & dsSumOfTime.Rows(MyintCount).Item("EmpLName")
                            tnEmp = New TreeNode(laststEmpName, laststEId & Chr(254) & "TE")
                            tnSubmitted.ChildNodes.Add(tnEmp)
                        End If

                        ' The leaf value starts with ProjectID then EmployeeID, which the click
                        ' handler reads as fields 0 and 1.
                        Dim sString As String = dsSumOfTime.Rows(MyintCount).Item("ProjectID") & Chr(254) & laststEId

                        Dim sMaxDT = dsSumOfTime.Rows(MyintCount).Item("MaxofTEDate") & ""
                        Dim sMinDT = dsSumOfTime.Rows(MyintCount).Item("MinofTEDate") & ""
                        ' Leaf text is the project name followed by the summed hours, for example
                        ' "Design (12.5)".
                        Dim sTE = dsSumOfTime.Rows(MyintCount).Item("MaxOfProjectName") & " (" & dsSumOfTime.Rows(MyintCount).Item("SumOfTEHours") & ")"

                        ' Appending "" turns a DBNull date into an empty string. Fields 2 and 3
                        ' are the date range and field 4 is the TE tag.
                        sString = sString & Chr(254) & sMinDT & Chr(254) & sMaxDT & Chr(254) & "TE"

                        Dim tnTime As New TreeNode(sTE, sString)
                        tnEmp.ChildNodes.Add(tnTime)

                    Next

                    tnSubmitted.Expanded = True

                End If
            Else
                TN1.Visible = False

            End If




        End If

        ' The grouping flag keeps its False value for the expense block further down.
        dsSumOfTime = Nothing


        ' show the user's own rejected time
        If HttpContext.Current.Session("gs_UserID").ToUpper() <> "SUPERVISOR" Then
            'Rejected Time
            sCmd = "SELECT TimeEntry.EmployeeID, Employee.EmpFName, Employee.EmpLName, "
            ' Same per-employee, per-project aggregation as submitted time, but limited to the
            ' user's own rows with ApprovalStatus 4 and no workflow join.
            sCmd &= "TimeEntry.ProjectID, Max(TimeEntry.ProjectName) AS MaxOfProjectName, "
            sCmd &= "Sum(TimeEntry.TEHours) AS SumOfTEHours, MAX(TimeEntry.TEDate) as MaxofTEDate, MIN(TimeEntry.TEDate) as MinofTEDate "
            sCmd &= "FROM TimeEntry "
            sCmd &= "INNER JOIN Employee ON TimeEntry.EmployeeID = Employee.EmployeeID "
            sCmd &= "WHERE (((TimeEntry.ApprovalStatus)=4) "

            sCmd &= "AND ((TimeEntry.EmployeeID)='" & sUserID & "')"
            If Session.Item("gs_DataProvider") <> "SQL" Then
                'To improve Calling sheet view load time
                sCmd &= " AND (TimeEntry.TEDate > #" & MakeUSDATE(DateAdd(DateInterval.Month, -6, Now), False) & "#)) "
            Else
                'Fixed date string to properly convert to US format
                sCmd &= " AND (TimeEntry.TEDate > '" & MakeUSDATE(DateAdd(DateInterval.Month, -6, Now), False) & "')) "
            End If

            sCmd &= " GROUP BY TimeEntry.EmployeeID, Employee.EmpFName, Employee.EmpLName, TimeEntry.ProjectID "
            sCmd &= "ORDER BY TimeEntry.EmployeeID, TimeEntry.ProjectID;"
            Dim dsRejectTime As New DataTable

            ' The rejected query uses the same fetch arguments as the submitted-time query.
            dsRejectTime = gf_GetDataTable(Session("cnGlobal"), sCmd, 1, 100, 0, True)

            ' The last-seen trackers are reset so the first rejected row always opens a new
            ' employee node.
            laststEId = ""
            laststInvNum = ""
            laststProjId = ""
            laststEmpName = ""

            If Not dsRejectTime Is Nothing Then
                If dsRejectTime.Rows.Count > 0 Then

                    TN1.Visible = True
                    Dim tnSubmitted As New TreeNode("Rejected Time", "RTE")
                    TN1.Nodes.Add(tnSubmitted)

                    Dim tnEmp As TreeNode = Nothing

                    For MyintCount = 0 To dsRejectTime.Rows.Count - 1

                        ' Only the user's own rows are returned, so this group normally holds a
                        ' single employee node.
                        If dsRejectTime.Rows(MyintCount).Item("EmployeeID") <> laststEId Then
                            laststEId = dsRejectTime.Rows(MyintCount).Item("EmployeeID")
                            laststEmpName = dsRejectTime.Rows(MyintCount).Item("EmpFName") & " " & dsRejectTime.Rows(MyintCount).Item("EmpLName")
                            tnEmp = New TreeNode(laststEmpName, laststEId & Chr(254) & "RTE")
                            tnSubmitted.ChildNodes.Add(tnEmp)
                        End If

                        Dim sString As String = dsRejectTime.Rows(MyintCount).Item("ProjectID") & Chr(254) & laststEId

                        Dim sMaxDT = dsRejectTime.Rows(MyintCount).Item("MaxofTEDate") & ""
                        Dim sMinDT = dsRejectTime.Rows(MyintCount).Item("MinofTEDate") & ""
                        Dim sTE = dsRejectTime.Rows(MyintCount).Item("MaxOfProjectName") & " (" & dsRejectTime.Rows(MyintCount).Item("SumOfTEHours") & ")"

                        ' The RTE tag in field 4 is what makes the click handler set the filter to
                        ' "Rejected".
                        sString = sString & Chr(254) & sMinDT & Chr(254) & sMaxDT & Chr(254) & "RTE"

                        Dim tnTime As New TreeNode(sTE, sString)
                        tnEmp.ChildNodes.Add(tnTime)

                    Next

                    tnSubmitted.Expanded = True


                End If
            End If

            dsRejectTime = Nothing
        End If

        ' Expense aggregation per employee and project: ELChgAmt is summed, the min/max ELDate
        ' gives the range, and names come through MAX so that only the two IDs need grouping.
        sCmd = "SELECT Expenselog.EmployeeID, Expenselog.ProjectID, MAX(Employee.EmpFName) AS EmpFName, MAX(Employee.EmpLName) AS EmpLName, "
        sCmd &= " Max(Project.ProjectName) AS MaxOfProjectName, "
        sCmd &= " Sum(Expenselog.ELChgAmt) AS SumofAmount, MAX(Expenselog.ELDate) as MaxofELDate, MIN(Expenselog.ELDate) as MinofELDate "

        sCmd &= " FROM ((Expenselog INNER JOIN "

        ' Same latest-workflow-row subquery as for time, with EntryType 7 for expense records.
        sCmd &= " ( SELECT DISTINCT WorkFlow.LinkedRecordID FROM WorkFlow INNER JOIN"
        sCmd &= " (SELECT WorkFlow.LinkedRecordID, WorkFlow.WorkFlowType, Max(WorkFlow.LastUpdated) AS MaxOfLastUpdated"
        sCmd &= " FROM WorkFlow GROUP BY WorkFlow.LinkedRecordID, WorkFlow.WorkFlowType) LastWFItems"
        sCmd &= " ON (WorkFlow.LinkedRecordID = LastWFItems.LinkedRecordID AND WorkFlow.WorkFlowType = LastWFItems.WorkFlowType AND WorkFlow.LastUpdated ="
        sCmd &= " LastWFItems.MaxofLastUpdated)"
        ' EntryType 7 selects expense workflows, keeping actions 1 or 3 on the latest row.
        sCmd &= " WHERE (WorkFlow.EntryType = 7) AND (WorkFlow.WorkFlowAction=1 OR WorkFlow.WorkFlowAction=3) "

        If HttpContext.Current.Session("gs_UserID").ToUpper() <> "SUPERVISOR" Then
            sCmd &= " AND (WorkFlow.SentTo='" & sUserID & "')"
        End If

        sCmd &= " ) WorkFlow "

        ' The brace wrapping for non-SQL providers matches the time query, here against ELID.
        If HttpContext.Current.Session("gs_DataProvider").ToUpper() = "SQL" Then
            sCmd &= " ON Expenselog.ELID=WorkFlow.LinkedRecordID) "
        Else
            sCmd &= " ON Expenselog.ELID=('{' + WorkFlow.LinkedRecordID + '}')) "
        End If
        sCmd &= " INNER JOIN Employee ON Expenselog.EmployeeID = Employee.EmployeeID) "
        ' Unlike the time query, the expense query has no six-month date window.
        sCmd &= " INNER JOIN Project ON ExpenseLog.ProjectID = Project.ProjectID "

        If bTimeGroupByEmployee = True Then
            sCmd &= " GROUP BY Expenselog.ProjectID, Expenselog.EmployeeID "
            sCmd &= " ORDER BY Expenselog.ProjectID,Expenselog.EmployeeID;"
        Else
            sCmd &= " GROUP BY Expenselog.EmployeeID, Expenselog.ProjectID "
            sCmd &= " ORDER BY Expenselog.EmployeeID, Expenselog.ProjectID;"
        End If


        Dim dsSubmitted As New DataTable

        dsSubmitted = gf_GetDataTable(Session("cnGlobal"), sCmd, 1, 100, 0, True)

        ' Trackers are reset so the first expense row starts a new employee node.
        laststEId = ""
        laststInvNum = ""
        laststProjId = ""
        laststEmpName = ""

        If Not dsSubmitted Is Nothing Then
            If dsSubmitted.Rows.Count > 0 Then
                If bTimeGroupByEmployee = True Then

                    TN1.Visible = True
                    Dim tnSubmitted As New TreeNode("Submitted Expenses", "EL")
                    TN1.Nodes.Add(tnSubmitted)

                    Dim sString As String = ""
                    Dim tnLeaf As TreeNode
                    Dim tn2 As TreeNode
                    Dim stempDT, sMaxDT, sMinDT, sEL As String


                    For MyintCount = 0 To dsSubmitted.Rows.Count - 1

                        If dsSubmitted.Rows(MyintCount).Item("ProjectID") <> laststProjId Then

                            laststProjId = dsSubmitted.Rows(MyintCount).Item("ProjectID")
                            stemp = "(" & laststProjId & ") " & dsSubmitted.Rows(MyintCount).Item("MaxOfProjectName")
                            tn2 = New TreeNode(stemp, laststProjId & Chr(254) & "EL")
                            tnSubmitted.ChildNodes.Add(tn2)
                        End If

                        sString = dsSubmitted.Rows(MyintCount).Item("EmployeeID") & Chr(254) & laststProjId

                        sMaxDT = dsSubmitted.Rows(MyintCount).Item("MaxofELDate") & ""
                        sMinDT = dsSubmitted.Rows(MyintCount).Item("MinofELDate") & ""

                        sString = sString & Chr(254) & sMinDT & Chr(254) & sMaxDT & Chr(254) & "EL"

                        sEL = dsSubmitted.Rows(MyintCount).Item("EmpFName") & " " & dsSubmitted.Rows(MyintCount).Item("EmpLName") & " (" & FormatCurrency(dsSubmitted.Rows(MyintCount).Item("SumOfAmount"), 2) & ")"

                        tnLeaf = New TreeNode(sEL, sString)
                        tn2.ChildNodes.Add(tnLeaf)
                    Next

                    tnSubmitted.Expanded = True

                Else


                    ' Employee-first expense layout, chosen because the grouping flag is False.
                    TN1.Visible = True
                    Dim tnSubmitted As New TreeNode("Submitted Expenses", "EL")
                    TN1.Nodes.Add(tnSubmitted)

                    Dim tnEmp As TreeNode = Nothing

                    For MyintCount = 0 To dsSubmitted.Rows.Count - 1

                        ' Depends on ORDER BY EmployeeID so that each employee's projects are
                        ' adjacent.
                        If dsSubmitted.Rows(MyintCount).Item("EmployeeID") <> laststEId Then
                            laststEId = dsSubmitted.Rows(MyintCount).Item("EmployeeID")
                            laststEmpName = dsSubmitted.Rows(MyintCount).Item("EmpFName") & " " & dsSubmitted.Rows(MyintCount).Item("EmpLName")

                            tnEmp = New TreeNode(laststEmpName, laststEId & Chr(254) & "EL")
                            tnSubmitted.ChildNodes.Add(tnEmp)
                        End If
                        Dim sString As String = dsSubmitted.Rows(MyintCount).Item("ProjectID") & Chr(254) & laststEId
                        Dim sMaxDT = dsSubmitted.Rows(MyintCount).Item("MaxofELDate") & ""
                        Dim sMinDT = dsSubmitted.Rows(MyintCount).Item("MinofELDate") & ""
                        ' Leaf text is the project name followed by the charge total in currency
                        ' format.
                        Dim sEL = dsSubmitted.Rows(MyintCount).Item("MaxOfProjectName") & " (" & FormatCurrency(dsSubmitted.Rows(MyintCount).Item("SumOfAmount"), 2) & ")"


                        ' The EL tag in field 4 makes the click handler open the expense log with
                        ' the "Submitted" filter.
                        sString = sString & Chr(254) & sMinDT & Chr(254) & sMaxDT & Chr(254) & "EL"
                        Dim tnItem As New TreeNode(sEL, sString)
                        tnEmp.ChildNodes.Add(tnItem)

                    Next

                    tnSubmitted.Expanded = True

                End If
            End If
        End If

        dsSubmitted = Nothing


        ' show the user's own rejected expenses
        If HttpContext.Current.Session("gs_UserID").ToUpper() <> "SUPERVISOR" Then
            'Rejected Expenses
            sCmd = "SELECT Expenselog.EmployeeID, Employee.EmpFName, Employee.EmpLName, "
            ' Rejected expenses: the user's own ExpenseLog rows with ApprovalStatus 4, grouped per
            ' project, with no date window.
            sCmd &= "Project.ProjectID, Max(Project.ProjectName) AS MaxOfProjectName, "
            sCmd &= "Sum(Expenselog.ELChgAmt) AS SumofAmount, MAX(Expenselog.ELDate) as MaxofELDate, MIN(Expenselog.ELDate) as MinofELDate "
            sCmd &= "FROM (Expenselog INNER JOIN Project ON Expenselog.ProjectID = Project.ProjectID) "
            sCmd &= "INNER JOIN Employee ON Expenselog.EmployeeID = Employee.EmployeeID "
            ' ApprovalStatus 4 is the same value used to select rejected time.
            sCmd &= "WHERE (((Expenselog.ApprovalStatus)=4) "
            sCmd &= "AND ((Expenselog.EmployeeID)='" & sUserID & "')"
            sCmd &= ") GROUP BY Expenselog.EmployeeID, Employee.EmpFName, Employee.EmpLName, Project.ProjectID "
            sCmd &= "ORDER BY Expenselog.EmployeeID, Project.ProjectID;"

            Dim dsRejected As New DataTable

            dsRejected = gf_GetDataTable(Session("cnGlobal"), sCmd, 1, 100, 0, True)

            laststEId = ""
            laststInvNum = ""
            laststProjId = ""
            laststEmpName = ""

            If Not dsRejected Is Nothing Then
                If dsRejected.Rows.Count > 0 Then
                    TN1.Visible = True
                    Dim tnSubmitted As New TreeNode("Rejected Expenses", "REL")
                    TN1.Nodes.Add(tnSubmitted)

                    Dim tnEmp As TreeNode = Nothing

                    For MyintCount = 0 To dsRejected.Rows.Count - 1

                        ' Builds the same shape as rejected time, tagged REL for the click
                        ' handler.
                        If dsRejected.Rows(MyintCount).Item("EmployeeID") <> laststEId Then
                            laststEId = dsRejected.Rows(MyintCount).Item("EmployeeID")
                            laststEmpName = dsRejected.Rows(MyintCount).Item("EmpFName") & " " & dsRejected.Rows(MyintCount).Item("EmpLName")
                            tnEmp = New TreeNode(laststEmpName, laststEId & Chr(254) & "REL")
                            tnSubmitted.ChildNodes.Add(tnEmp)
                        End If

                        Dim sString As String = dsRejected.Rows(MyintCount).Item("ProjectID") & Chr(254) & laststEId

                        Dim sMaxDT = dsRejected.Rows(MyintCount).Item("MaxofELDate") & ""
                        Dim sMinDT = dsRejected.Rows(MyintCount).Item("MinofELDate") & ""
                        Dim sEL = dsRejected.Rows(MyintCount).Item("MaxOfProjectName") & " (" & FormatCurrency(dsRejected.Rows(MyintCount).Item("SumOfAmount"), 2) & ")"

                        ' The REL tag routes the click to the expense log with the "Rejected"
                        ' filter.
                        sString = sString & Chr(254) & sMinDT & Chr(254) & sMaxDT & Chr(254) & "REL"

                        Dim tnTime As New TreeNode(sEL, sString)
                        tnEmp.ChildNodes.Add(tnTime)

                    Next

                    tnSubmitted.Expanded = True


                End If
            End If

            dsRejected = Nothing
        End If

        ' Purchase orders with ApprovalStatus 1 whose ApprovedBy is this user. No SUPERVISOR
        ' exception and no date window apply here.
        sCmd = "SELECT PONumber, SubmittedBy, VendorID, PODate  FROM PurchaseOrder "
        sCmd &= "WHERE ApprovalStatus=1 "

        sCmd &= "AND ApprovedBy='" & sUserID & "'"

        Dim dsPOSubmitted As DataTable

        dsPOSubmitted = New DataTable
        ' This call uses different fetch arguments from the other queries, and its result is used
        ' without a Nothing check.
        dsPOSubmitted = gf_GetDataTable(Session("cnGlobal"), sCmd, 0, 50, 0, False)

        laststEId = ""
        laststInvNum = ""
        laststProjId = ""
        laststEmpName = ""

        ' The PO group is added only when rows exist, and it makes TN1 visible.
        If dsPOSubmitted.Rows.Count > 0 Then
            TN1.Visible = True

            'PO Changes for Submitted PO
            Dim tnSubmittedPo As New TreeNode("Submitted Purchase Order", "PO")
            TN1.Nodes.Add(tnSubmittedPo)

            Dim sString As String = ""
            Dim tnEmp As TreeNode = Nothing

            For MyintCount = 0 To dsPOSubmitted.Rows.Count - 1

                ' Rows are grouped by SubmittedBy as they arrive. The query has no ORDER BY, so
                ' rows of one submitter that are not adjacent produce separate submitter nodes.
                If dsPOSubmitted.Rows(MyintCount).Item("SubmittedBy") <> laststEId Then
                    laststEId = dsPOSubmitted.Rows(MyintCount).Item("SubmittedBy")
                    laststEmpName = dsPOSubmitted.Rows(MyintCount).Item("SubmittedBy")
                    ' The submitter node value is "SubmittedBy þ PONumber þ PO". A leaf click
                    ' reads field 1 of this value as NewPOCloneID.
                    tnEmp = New TreeNode(laststEmpName, laststEId & Chr(254) & dsPOSubmitted.Rows(MyintCount).Item("PONumber") & Chr(254) & "PO")
                    tnSubmittedPo.ChildNodes.Add(tnEmp)
                End If

                Dim sTextStrings As String = dsPOSubmitted.Rows(MyintCount).Item("PONumber") & " (" & dsPOSubmitted.Rows(MyintCount).Item("VendorID") & "-" & dsPOSubmitted.Rows(MyintCount).Item("PODate") & ")"
                ' Every PO leaf has the literal value "PONumber", which the click handler
                ' recognises. The visible text shows the number, vendor and PO date.
                Dim tn As New TreeNode(sTextStrings, "PONumber")
                tnEmp.ChildNodes.Add(tn)

            Next

            tnSubmittedPo.Expanded = True

        End If

        dsPOSubmitted = Nothing

        ' The trackers are reset once more before the invoice group is built.
        laststEId = ""
        laststInvNum = ""
        laststProjId = ""
        laststEmpName = ""

        'Invoice Review

        sCmd = "SELECT TransactionTable.SubmittedBy, TransactionTable.SubmittedBy AS EmpFName, '' AS EmpLName, "
        ' Invoice rows: SubmittedBy doubles as the display first name and the last name is an
        ' empty literal, so the node text shows the submitter ID.
        sCmd &= " TransactionTable.ProjectID,TransactionTable.TransactionInvNum, "
        sCmd &= " MAX(TransactionTable.TransactionDate) as MaxofIRDate, MIN(TransactionTable.TransactionDate) as MinofIRDate "
        sCmd &= " ,'Billing' AS WorkflowType "

        sCmd &= " FROM TransactionTable INNER JOIN "

        ' Same latest-workflow-row subquery, here for billing entries.
        sCmd &= " ( SELECT DISTINCT WorkFlow.LinkedRecordID FROM WorkFlow INNER JOIN"
        sCmd &= " (SELECT WorkFlow.LinkedRecordID, WorkFlow.WorkFlowType, Max(WorkFlow.LastUpdated) AS MaxOfLastUpdated"
        sCmd &= " FROM WorkFlow GROUP BY WorkFlow.LinkedRecordID, WorkFlow.WorkFlowType"
        sCmd &= " ) LastWFItems"
        sCmd &= " ON (WorkFlow.LinkedRecordID = LastWFItems.LinkedRecordID AND WorkFlow.WorkFlowType = LastWFItems.WorkFlowType AND WorkFlow.LastUpdated = LastWFItems.MaxofLastUpdated)"
        ' EntryType 9 selects invoice workflows with actions 1 or 3.
        sCmd &= " WHERE (WorkFlow.EntryType = 9) AND (WorkFlow.WorkFlowAction=1 OR WorkFlow.WorkFlowAction=3) "

        If HttpContext.Current.Session("gs_UserID").ToUpper() <> "SUPERVISOR" Then
            ' For invoices the user ID is upper-cased before being compared with SentTo.
            sCmd &= " AND (WorkFlow.SentTo='" & UCase(sUserID) & "')"
        End If

        sCmd &= " ) WorkFlow "

        ' Invoice rows link to the workflow by TransactionInvNum, with no brace wrapping for any
        ' provider.
        sCmd &= " ON TransactionTable.TransactionInvNum=WorkFlow.LinkedRecordID "
        ' Only unpaid invoices (PayID null) dated within the last six months are listed.
        If Session("gs_DataProvider") <> "SQL" Then
            'To improve Calling sheet view load time
            sCmd &= " WHERE (PayID IS NULL AND (TransactionTable.InvoiceDate > #" & MakeUSDATE(DateAdd(DateInterval.Month, -6, Now), False) & "#)) "
        Else
            'Fixed date string to properly convert to US format
            sCmd &= " WHERE (PayID IS NULL AND (TransactionTable.InvoiceDate > '" & MakeUSDATE(DateAdd(DateInterval.Month, -6, Now), False) & "')) "
        End If

        ' The flag is set to False again, so the invoice group uses the submitter-first layout.
        bTimeGroupByEmployee = False
        'changes for group by employee checkbox
        If bTimeGroupByEmployee = True Then
            sCmd &= " GROUP BY TransactionTable.ProjectID, TransactionTable.SubmittedBy, TransactionTable.TransactionInvNum"
            sCmd &= " ORDER BY TransactionTable.ProjectID,TransactionTable.SubmittedBy,TransactionTable.TransactionInvNum;"
        Else
            sCmd &= " GROUP BY TransactionTable.SubmittedBy, TransactionTable.TransactionInvNum,TransactionTable.ProjectID"
            sCmd &= " ORDER BY TransactionTable.SubmittedBy, TransactionTable.ProjectID,TransactionTable.TransactionInvNum;"
        End If

        dsUnSubmitted = New DataTable
        ' The connection is read from Session("CnGlobal"). Session keys are not case-sensitive, so
        ' this is the same entry as "cnGlobal".
        dsUnSubmitted = gf_GetDataTable(Session("CnGlobal"), sCmd, 1, 100, 0, True)

        If Not dsUnSubmitted Is Nothing Then


            If dsUnSubmitted.Rows.Count > 0 Then
                ' Project-first invoice layout. It is not taken while the flag is False.
                If bTimeGroupByEmployee = True Then

                    TN1.Visible = True
                    Dim tnSubmitted As New TreeNode("Submitted Invoices", "IR")
                    TN1.Nodes.Add(tnSubmitted)

                    Dim sString As String = ""
                    Dim tnLeaf As TreeNode
                    Dim tn2 As TreeNode
                    Dim stempDT, sMaxDT, sMinDT, sMaxDT2, sMinDT2, sIR As String
                    Dim sInvAmount As String

                    For MyintCount = 0 To dsUnSubmitted.Rows.Count - 1

                        If dsUnSubmitted.Rows(MyintCount).Item("ProjectID") <> laststProjId Then

                            laststProjId = dsUnSubmitted.Rows(MyintCount).Item("ProjectID")


                            stemp = "(" & laststProjId & ") "

                            tn2 = New TreeNode(laststProjId, laststProjId & Chr(254) & "IR")
                            tnSubmitted.ChildNodes.Add(tn2)


                        End If

                        sInvAmount = dsUnSubmitted.Rows(MyintCount).Item("InvoiceAmount") & ""
                        laststEId = dsUnSubmitted.Rows(MyintCount).Item("SubmittedBy")

                        sString = dsUnSubmitted.Rows(MyintCount).Item("SubmittedBy") & Chr(254) & laststProjId
                        sMinDT = dsUnSubmitted.Rows(MyintCount).Item("MinofIRDate") & ""
                        sMaxDT = dsUnSubmitted.Rows(MyintCount).Item("MaxofIRDate") & ""
                        sString = sString & Chr(254) & sMinDT & Chr(254) & sMaxDT & Chr(254) & "IR" & Chr(254) & dsUnSubmitted.Rows(MyintCount).Item("TransactionInvNum")

                        sIR = dsUnSubmitted.Rows(MyintCount).Item("EmpFName") & " " & dsUnSubmitted.Rows(MyintCount).Item("EmpLName") & " (" & dsUnSubmitted.Rows(MyintCount).Item("TransactionInvNum") & ") - " & FormatCurrency(sInvAmount, 2)

                        tnLeaf = New TreeNode(sIR, sString)
                        tn2.ChildNodes.Add(tnLeaf)

                    Next

                    tnSubmitted.Expanded = True

                Else

                    ' Submitter-first invoice layout, with one node per SubmittedBy and one leaf
                    ' per project and invoice.
                    TN1.Visible = True
                    Dim tnSubmitted As New TreeNode("Submitted Invoices", "IR")
                    TN1.Nodes.Add(tnSubmitted)

                    Dim tnEmp As TreeNode = Nothing

                    For MyintCount = 0 To dsUnSubmitted.Rows.Count - 1

                        ' Depends on ORDER BY SubmittedBy so that each submitter's invoices are
                        ' adjacent.
                        If dsUnSubmitted.Rows(MyintCount).Item("SubmittedBy") <> laststEId Then
                            laststEId = dsUnSubmitted.Rows(MyintCount).Item("SubmittedBy")
                            laststEmpName = dsUnSubmitted.Rows(MyintCount).Item("EmpFName") & " " & dsUnSubmitted.Rows(MyintCount).Item("EmpLName")

                            tnEmp = New TreeNode(laststEmpName, laststEId & Chr(254) & "IR")
                            tnSubmitted.ChildNodes.Add(tnEmp)
                        End If

                        ' The leaf value starts with ProjectID then SubmittedBy, which the handler
                        ' reads as fields 0 and 1.
                        Dim sString = dsUnSubmitted.Rows(MyintCount).Item("ProjectID") & Chr(254) & laststEId

                        Dim sMaxDT = dsUnSubmitted.Rows(MyintCount).Item("MaxofIRDate") & ""
                        Dim sMinDT = dsUnSubmitted.Rows(MyintCount).Item("MinofIRDate") & ""

                        ' Field 5 carries the invoice number. The handler collects it for group
                        ' clicks and passes it directly for leaf clicks.
                        sString = sString & Chr(254) & sMinDT & Chr(254) & sMaxDT & Chr(254) & "IR" & Chr(254) & dsUnSubmitted.Rows(MyintCount).Item("TransactionInvNum")


                        ' Leaf text is the project ID followed by the invoice number in
                        ' parentheses.
                        Dim sIR = dsUnSubmitted.Rows(MyintCount).Item("ProjectID") & " (" & dsUnSubmitted.Rows(MyintCount).Item("TransactionInvNum") & ") "


                        Dim tnItem As New TreeNode(sIR, sString)
                        tnEmp.ChildNodes.Add(tnItem)

                    Next
                    tnSubmitted.Expanded = True
                End If
            End If
        End If

        dsUnSubmitted = Nothing
    End Sub

#End Region

#Region "check if memorizedinvoices for this user exists"
    ''' <summary>
    ''' Counts the user's recurring schedules that are due and, when there is at least one, opens
    ''' the memorized invoice list in a popup. Runs only on the postback targeted at
    ''' "CheckMemorizedInvoices". Exceptions are swallowed, so a failed count simply shows nothing.
    ''' </summary>
    Protected Sub fp_CheckMemorizedInvoices()
        Try
            Dim sCmd As String
            Dim sRecurTranCount As String


            'checking table recurringschedules
            sCmd = "SELECT Count(*) AS CountOfTransactionID FROM ("
            ' The three UNION branches reach an active project through the transaction, through
            ' the retainer history, or directly from the schedule. UNION removes identical rows,
            ' so a schedule found through two routes with the same fields is counted once.
            sCmd &= "SELECT RecurringSchedules.TransactionID,RecurringSchedules.[ProcessCounter],RecurringSchedules.[isInActive],RecurringSchedules.[EmployeeID], "
            sCmd &= "RecurringSchedules.[StartDate],RecurringSchedules.[RecurOption],RecurringSchedules.[RecurValue] FROM (RecurringSchedules INNER JOIN TransactionTable ON RecurringSchedules.TransactionID = TransactionTable.TransactionID) "
            sCmd &= "INNER JOIN Project ON TransactionTable.ProjectID = Project.ProjectID WHERE Project.ProjectStatus='Active' "
            sCmd &= "UNION "
            sCmd &= "SELECT RecurringSchedules.TransactionID,RecurringSchedules.[ProcessCounter],RecurringSchedules.[isInActive],RecurringSchedules.[EmployeeID], "
            sCmd &= "RecurringSchedules.[StartDate],RecurringSchedules.[RecurOption],RecurringSchedules.[RecurValue] FROM (RecurringSchedules INNER JOIN RetainerHistory ON RecurringSchedules.TransactionID = RetainerHistory.TransactionID) "
            sCmd &= "INNER JOIN Project ON RetainerHistory.ProjectID = Project.ProjectID WHERE Project.ProjectStatus='Active' "
            sCmd &= "UNION "
            sCmd &= " SELECT RecurringSchedules.TransactionID,RecurringSchedules.[ProcessCounter],RecurringSchedules.[isInActive],RecurringSchedules.[EmployeeID], "
            sCmd &= " RecurringSchedules.[StartDate],RecurringSchedules.[RecurOption],RecurringSchedules.[RecurValue] FROM (RecurringSchedules "
            sCmd &= " INNER JOIN Project ON RecurringSchedules.ProjectID = Project.ProjectID) WHERE Project.ProjectStatus='Active' "
            sCmd &= ") AS PARTIALTABLE "
            ' Keeps schedules belonging to this user that are not inactive and have a non-negative
            ' ProcessCounter.
            sCmd += "WHERE ProcessCounter >= 0 AND isInActive=0 AND PARTIALTABLE.EmployeeID='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "' AND "

            ' StartDate plus ProcessCounter adds days. SQL Server compares that with today's date
            ' in yyyy-mm-dd form, while other providers compare with Now(), which includes the
            ' time.
            sCmd &= "(Startdate + ProcessCounter) <= " & If(Session("gs_DataProvider").ToString().ToUpper = "SQL", "CONVERT(VARCHAR(10),GETDATE(),126)", "Now()") & " AND "
            If Session("gs_DataProvider").ToString().ToUpper = "SQL" Then
                ' RecurOption 1 always qualifies. Option 2 requires the next date to be on or
                ' before RecurValue minus 2. Option 3 requires ProcessCounter below RecurValue.
                sCmd &= "(1=CASE WHEN(RecurOption = 1) THEN 1 ELSE CASE WHEN(RecurOption = 2 AND (StartDate+ProcessCounter)<= RecurValue-2) THEN 1 ELSE CASE WHEN(RecurOption = 3 AND ProcessCounter < RecurValue) THEN 1 ELSE 0 END END END);"
            Else
                ' Access form of the same rules using nested IIF. Option 2 here compares against
                ' RecurValue itself.
                sCmd &= "(1=IIF(RecurOption=1, 1,IIF(RecurOption=2 AND (StartDate+ProcessCounter)<= RecurValue, 1, IIF(RecurOption=3 AND ProcessCounter < RecurValue, 1,0))));"
            End If

            ' The count comes back as text and is empty when the query returns nothing.
            sRecurTranCount = gf_ExecuteQueryScalar(sCmd, System.Web.HttpContext.Current.Session.Item("cnGlobal"))

            ' An empty or blank result is treated as zero before the numeric comparison that
            ' follows.
            If sRecurTranCount.Trim = "" Then
                sRecurTranCount = "0"
            End If

            'if recurring transactions exists then open MemorizedInvoicesList

            If sRecurTranCount > 0 Then
                ' Opens MemorizedInvoicesList.aspx in a 700 by 600 window named FileAttach and
                ' gives it focus. The "MyWin" key is the same one PreRenderComplete uses on its
                ' earlier request.
                ClientScript.RegisterClientScriptBlock(GetType(Home), "MyWin", "<script language=Javascript> var Wnd=window.open('Billing/MemorizedInvoicesList.aspx','FileAttach','status=0,top=200,left=50,toolbar=0,width=700,height=600,scrollbars=1,resizable=0');Wnd.focus()</script>")
                gp_MessageAlert(6, Page, False)
            End If
        Catch ex As Exception

        End Try
    End Sub

#End Region
End Class
