' Code-behind for a report-selection page that fills the range-filter lists and checks report
' security from values held in the ASP.NET session. Each flood_ method loads its lookup table once
' per session under an Rpt_ key, reuses it on later calls, then enables one numbered option pair
' (1, 2 or 3) and sets its "All" caption. Schedule and group lookups are also bound to the
' matching pair of drop-down lists, which replace the free-text boxes. ResetControls returns every
' filter to its disabled default. DisableFilterControls locks the page when a report-security
' check fails. StoreNames and RetrieveNames keep a shared table of actual report names keyed by
' module and location.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports CrystalDecisions
Imports CrystalDecisions.Web
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Data.OleDb
Imports System.Web.Security
Imports System.Web.UI.HtmlControls
Imports Jayrock.Json
Imports Jayrock.Json.Conversion


Partial Public Class Reports
    Inherits System.Web.UI.Page


#Region "DropDowns"

    ''' <summary>
    ''' Works on filter pair 1 and shows the free-text boxes for the project range; the query text
    ''' joins ID and name as "ID |. Name" in a single ID column.
    ''' </summary>
    Public Sub flood_ProjectIds()

        Dim mstrSql As String = String.Empty
        Dim mdatTempTable As DataTable

        mstrSql = "SELECT ProjectID + ' |. ' + ProjectName as ID FROM Project "
        mstrSql = mstrSql & "WHERE (ProjectStatus = 'Active')  "

        ' The table is cached in the session, so the database is queried only on the first call;
        ' projects made active later do not appear until Rpt_ProjectTable is removed from the
        ' session.
        If Session("Rpt_ProjectTable") IsNot Nothing Then
            mdatTempTable = CType(Session("Rpt_ProjectTable"), DataTable)
        Else
            mdatTempTable = mdlGProc.gf_GetDataTable(con, mstrSql, 0, 10, 0, True)
            Session("Rpt_ProjectTable") = mdatTempTable
        End If
        optOther1a.Enabled = True
        optother1b.Enabled = True
        ' The caption is built from the session's project label plus "s", so a label of "Matter"
        ' gives "All Matters".
        optOther1a.Text = "All " & Session("gs_Project_CusLabels_0") & "s"

        txt1a.Visible = True
        txt1b.Visible = True


        ' Clearing the local variable leaves the session copy in place for the next call.
        mdatTempTable = Nothing
    End Sub

    ''' <summary>
    ''' Fills the client lookup for filter pair 2, using the same session caching as
    ''' flood_ProjectIds under Rpt_ClientTable.
    ''' </summary>
    Public Sub flood_ClientIds()

        Dim mstrSql As String = String.Empty
        Dim mdatTempTable As DataTable

        ' The provider decides the SQL dialect; with a null company, plain concatenation would
        ' make the whole ID value null in SQL Server, so both branches turn a missing company into
        ' an empty string and keep "ID |. ".
        If UCase(Session("gs_DataProvider")) = "JET" Then
            'JET: IIF/ISNULL to replace a missing company name.
            mstrSql = "SELECT ClientID + ' |. ' + IIF(ISNULL(ClientCompany),'',ClientCompany) AS ID FROM Client  "
        Else
            'SQL Server: ISNULL with a replacement value.
            mstrSql = "SELECT ClientID + ' |. ' + ISNULL(ClientCompany,'') AS ID FROM Client  "
        End If


        If Session("Rpt_ClientTable") IsNot Nothing Then
            mdatTempTable = CType(Session("Rpt_ClientTable"), DataTable)
        Else
            mdatTempTable = mdlGProc.gf_GetDataTable(con, mstrSql, 0, 10, 0, True)
            Session("Rpt_ClientTable") = mdatTempTable
        End If

        optOther2a.Enabled = True
        optother2b.Enabled = True
        ' Same "All ...s" pattern, taken from the Client_CustomLabel session value.
        optOther2a.Text = "All " & Session("Client_CustomLabel") & "s"
        mdatTempTable = Nothing
    End Sub

    ''' <summary>
    ''' Uses filter pair 3, cached under Rpt_EmployeeTable; the query excludes rows with IsSub set.
    ''' </summary>
    Public Sub flood_EmployeeIds()


        Dim mstrSql As String = String.Empty
        Dim mdatTempTable As DataTable


        ' Each entry reads "EmployeeID |. First Last" in one ID column.
        mstrSql = "SELECT EmployeeID + ' |. ' + EmpFName + ' ' + EmpLName as ID FROM Employee "
        mstrSql = mstrSql & "WHERE IsSub=0 "


        If Session("Rpt_EmployeeTable") IsNot Nothing Then
            mdatTempTable = CType(Session("Rpt_EmployeeTable"), DataTable)
        Else
            mdatTempTable = mdlGProc.gf_GetDataTable(con, mstrSql, 0, 10, 0, True)
            Session("Rpt_EmployeeTable") = mdatTempTable
        End If
        optOther3a.Enabled = True
        optother3b.Enabled = True
        optOther3a.Text = "All " & Session("gs_Employee_CusLabels_0") & "s"

        mdatTempTable = Nothing
    End Sub

    ''' <summary>
    ''' Shares filter pair 1 with flood_ProjectIds and flood_ExpenseIds, so whichever of these runs
    ''' last sets the caption of optOther1a.
    ''' </summary>
    Private Sub flood_ActivityIds()


        Dim mstrSql As String = String.Empty
        Dim mdatTempTable As DataTable

        ' Only active activities (IsInActive=0) are listed; the result is cached under
        ' Rpt_ActivityTable.
        mstrSql = "SELECT ActivityID + ' |. ' + ActivityDescription as ID FROM Activity "
        mstrSql = mstrSql & "WHERE IsInActive=0 "


        If Session("Rpt_ActivityTable") IsNot Nothing Then
            mdatTempTable = CType(Session("Rpt_ActivityTable"), DataTable)
        Else

            mdatTempTable = mdlGProc.gf_GetDataTable(con, mstrSql, 0, 10, 0, True)
            Session("Rpt_ActivityTable") = mdatTempTable
        End If
        optOther1a.Enabled = True
        optother1b.Enabled = True
        ' Unlike the project caption, no "s" is appended, so a label of "Task" gives "All Task".
        optOther1a.Text = "All " & Session("Activity_CustomLabel")
        mdatTempTable = Nothing
    End Sub

    ''' <summary>
    ''' Also drives filter pair 1, with the expense table cached under Rpt_ExpenseTable.
    ''' </summary>
    Private Sub flood_ExpenseIds()


        Dim mstrSql As String = String.Empty
        Dim mdatTempTable As DataTable

        mstrSql = "SELECT ExpID + ' |. ' + ExpDescription as ID FROM Expense "
        mstrSql = mstrSql & "WHERE IsInActive=0 "

        If Session("Rpt_ExpenseTable") IsNot Nothing Then
            mdatTempTable = CType(Session("Rpt_ExpenseTable"), DataTable)
        Else

            mdatTempTable = mdlGProc.gf_GetDataTable(con, mstrSql, 0, 10, 0, True)
            Session("Rpt_ExpenseTable") = mdatTempTable
        End If
        optOther1a.Enabled = True
        optother1b.Enabled = True
        ' The caption ends in " IDs", for example "All Expense IDs" when EC_CustomLabel is
        ' "Expense".
        optOther1a.Text = "All " & Session("EC_CustomLabel") & " IDs"
        mdatTempTable = Nothing
    End Sub

    ''' <summary>
    ''' Fee schedules are picked from drop-down lists in filter pair 3 rather than typed in.
    ''' </summary>
    Public Sub flood_SFScheduleIds()


        Dim mstrSql As String = String.Empty
        Dim mdatTempTable As DataTable

        ' The ORDER BY keeps the list order stable, and because the table is cached that order
        ' holds for the rest of the session.
        mstrSql = "SELECT FSID FROM FeeSchedule ORDER BY FSID;"


        If Session("Rpt_FSTable") IsNot Nothing Then
            mdatTempTable = CType(Session("Rpt_FSTable"), DataTable)
        Else
            mdatTempTable = mdlGProc.gf_GetDataTable(con, mstrSql, 0, 10, 0, True)
            Session("Rpt_FSTable") = mdatTempTable

        End If
        optOther3a.Enabled = True
        optother3b.Enabled = True
        optOther3a.Text = "All Fee Schedules"

        ' Both ends of the range are bound to the same table, so the from and to lists hold
        ' identical items; with no DataTextField set, each item shows its FSID value as its text
        ' as well.
        cboOther3a.DataValueField = "FSID"
        cboOther3a.DataSource = mdatTempTable
        cboOther3a.DataBind()

        cboOther3b.DataValueField = "FSID"
        cboOther3b.DataSource = mdatTempTable
        cboOther3b.DataBind()


        mdatTempTable = Nothing
        ' The lists replace the text boxes for this pair, so they are shown and txt3a/txt3b are
        ' hidden.
        cboOther3a.Visible = True
        cboOther3b.Visible = True
        txt3a.Visible = False
        txt3b.Visible = False

    End Sub

    ''' <summary>
    ''' Same as flood_SFScheduleIds but for expense fee schedules, cached under Rpt_FSExpTable and
    ''' bound on FSExpID; it writes to the same pair 3 controls, so the later call wins.
    ''' </summary>
    Public Sub flood_EFScheduleIds()


        Dim mstrSql As String = String.Empty
        Dim mdatTempTable As DataTable

        mstrSql = "SELECT FSExpID FROM FeeScheduleExp ORDER BY FSExpID;"

        If Session("Rpt_FSExpTable") IsNot Nothing Then
            mdatTempTable = CType(Session("Rpt_FSExpTable"), DataTable)
        Else
            mdatTempTable = mdlGProc.gf_GetDataTable(con, mstrSql, 0, 10, 0, True)
            Session("Rpt_FSExpTable") = mdatTempTable

        End If
        optOther3a.Enabled = True
        optother3b.Enabled = True
        optOther3a.Text = "All Exp Fee Schedules"

        cboOther3a.DataValueField = "FSExpID"
        cboOther3a.DataSource = mdatTempTable
        cboOther3a.DataBind()

        cboOther3b.DataValueField = "FSExpID"
        cboOther3b.DataSource = mdatTempTable
        cboOther3b.DataBind()


        mdatTempTable = Nothing
        cboOther3a.Visible = True
        cboOther3b.Visible = True
        txt3a.Visible = False
        txt3b.Visible = False

    End Sub

    ''' <summary>
    ''' Activity groups use filter pair 2 with drop-down lists, cached under Rpt_AGTable and bound
    ''' on AGID.
    ''' </summary>
    Public Sub flood_ActivityGroupIds()


        Dim mstrSql As String = String.Empty
        Dim mdatTempTable As DataTable

        mstrSql = "SELECT AGID FROM ActivityGroup ORDER BY AGID;"


        If Session("Rpt_AGTable") IsNot Nothing Then
            mdatTempTable = CType(Session("Rpt_AGTable"), DataTable)
        Else
            mdatTempTable = mdlGProc.gf_GetDataTable(con, mstrSql, 0, 10, 0, True)
            Session("Rpt_AGTable") = mdatTempTable

        End If
        optOther2a.Enabled = True
        optother2b.Enabled = True
        ' With an Activity_CustomLabel of "Task" the caption becomes "All Task Groups".
        optOther2a.Text = "All " & Session("Activity_CustomLabel") & " Groups"

        cboOther2a.DataValueField = "AGID"
        cboOther2a.DataSource = mdatTempTable
        cboOther2a.DataBind()

        cboOther2b.DataValueField = "AGID"
        cboOther2b.DataSource = mdatTempTable
        cboOther2b.DataBind()


        mdatTempTable = Nothing

        ' The text boxes for pair 2 are hidden so that only the bound lists show.
        cboOther2a.Visible = True
        cboOther2b.Visible = True
        txt2a.Visible = False
        txt2b.Visible = False


    End Sub

#End Region

#Region "Security"
    ''' <summary>
    ''' Each known module maps to its own gi...Reports session flag; unlike fp_CheckMainSecurity,
    ''' this routine does not consult gb_SecurityOn, and a module name with no matching Case
    ''' disables nothing.
    ''' </summary>
    Private Sub fp_ImplementMainSecurity(ByVal ReportModule As String)
        'need to pass the reportmodule and set security

        Select Case ReportModule

            Case "Company"
                ' Or does not short-circuit, so all three session values are read; any one of them
                ' being False is enough to lock the filters.
                If Session("giCompanyReports") = False Or Session("MainSecurity_REPORTS") = False Or Session("giAllowRead") = False Then
                    DisableFilterControls()
                End If

            Case "Expense"
                If Session("giExpenseReports") = False Or Session("MainSecurity_REPORTS") = False Or Session("giAllowRead") = False Then
                    DisableFilterControls()
                End If

            Case "Aging"
                If Session("giAgingReports") = False Or Session("MainSecurity_REPORTS") = False Or Session("giAllowRead") = False Then
                    DisableFilterControls()
                End If

            Case "Employee"
                If Session("giEmployeeReports") = False Or Session("MainSecurity_REPORTS") = False Or Session("giAllowRead") = False Then
                    DisableFilterControls()
                End If

            Case "Billing"
                If Session("giBillingReports") = False Or Session("MainSecurity_REPORTS") = False Or Session("giAllowRead") = False Then
                    DisableFilterControls()
                End If
            Case "Activity"
                If Session("giActivityReports") = False Or Session("MainSecurity_REPORTS") = False Or Session("giAllowRead") = False Then
                    DisableFilterControls()
                End If
            Case "Project"
                If Session("giProjectReports") = False Or Session("MainSecurity_REPORTS") = False Or Session("giAllowRead") = False Then
                    DisableFilterControls()
                End If
            Case "Payment"
                If Session("giPaymentReports") = False Or Session("MainSecurity_REPORTS") = False Or Session("giAllowRead") = False Then
                    DisableFilterControls()
                End If
            Case "Client"
                If Session("giClientReports") = False Or Session("MainSecurity_REPORTS") = False Or Session("giAllowRead") = False Then
                    DisableFilterControls()
                End If

            Case "Analysis"
                If Session("giAnalysisReports") = False Or Session("MainSecurity_REPORTS") = False Or Session("giAllowRead") = False Then
                    DisableFilterControls()
                End If

        End Select

    End Sub

    'Checks if the security is on and returns boolean
    Private Function fp_CheckMainSecurity(ByVal ReportModule As String) As Boolean
        ' ** Purpose: Checks if the Main Security is turned on.

        If Session("gb_SecurityOn") = False Then
            ' With security off every module is allowed, and False here means "not restricted".
            Return False
        Else

            ' True means the report is restricted: the module flag, the overall reports flag or
            ' the read flag is False; a module name matching no Case falls out of the function and
            ' returns the default False.
            Select Case ReportModule

                Case "Company"
                    If Session("giCompanyReports") = False Or Session("MainSecurity_REPORTS") = False Or Session("giAllowRead") = False Then
                        Return True
                    Else
                        Return False
                    End If

                Case "Expense"
                    If Session("giExpenseReports") = False Or Session("MainSecurity_REPORTS") = False Or Session("giAllowRead") = False Then
                        Return True
                    Else
                        Return False
                    End If

                Case "Aging"
                    If Session("giAgingReports") = False Or Session("MainSecurity_REPORTS") = False Or Session("giAllowRead") = False Then
                        Return True
                    Else
                        Return False
                    End If

                Case "Employee"
                    If Session("giEmployeeReports") = False Or Session("MainSecurity_REPORTS") = False Or Session("giAllowRead") = False Then
                        Return True
                    Else
                        Return False
                    End If

                Case "Billing"
                    If Session("giBillingReports") = False Or Session("MainSecurity_REPORTS") = False Or Session("giAllowRead") = False Then
                        Return True
                    Else
                        Return False
                    End If
                Case "Activity"
                    If Session("giActivityReports") = False Or Session("MainSecurity_REPORTS") = False Or Session("giAllowRead") = False Then
                        Return True
                    Else
                        Return False
                    End If
                Case "Project"
                    If Session("giProjectReports") = False Or Session("MainSecurity_REPORTS") = False Or Session("giAllowRead") = False Then
                        Return True
                    Else
                        Return False
                    End If
                Case "Payment"
                    If Session("giPaymentReports") = False Or Session("MainSecurity_REPORTS") = False Or Session("giAllowRead") = False Then
                        Return True
                    Else
                        Return False
                    End If
                Case "Client"
                    If Session("giClientReports") = False Or Session("MainSecurity_REPORTS") = False Or Session("giAllowRead") = False Then
                        Return True
                    Else
                        Return False
                    End If

                Case "Analysis"
                    If Session("giAnalysisReports") = False Or Session("MainSecurity_REPORTS") = False Or Session("giAllowRead") = False Then
                        Return True
                    Else
                        Return False
                    End If
            End Select
        End If

    End Function

#End Region

    ''' <summary>
    ''' Shows both sets of from/to date drop-downs and enables the view button; it does not
    ''' re-enable the report list or the lookup lists hidden by DisableFilterControls.
    ''' </summary>
    Private Sub EnableControls()
        ' show the date controls and enable the view button
        ddFromMonth.Visible = True
        ddFromDay.Visible = True
        ddFromYear.Visible = True
        ddFromMonth1.Visible = True
        ddFromDay1.Visible = True
        ddFromYear1.Visible = True
        ddToMonth.Visible = True
        ddToDay.Visible = True
        ddToYear.Visible = True
        ddToMonth1.Visible = True
        ddToDay1.Visible = True
        ddToYear1.Visible = True

        ' Without this step a report cannot be run after DisableFilterControls has turned the
        ' button off.
        cmdViewReports.Enabled = True

    End Sub

    ''' <summary>
    ''' Puts every filter back to its default state. A flood_ method must run after this, not
    ''' before, because this clears and hides the lists and disables the options that method just
    ''' set up.
    ''' </summary>
    Private Sub ResetControls()
        ' reset options, date controls, lists and text boxes
        optOther1a.Text = "All"
        optOther1a.Enabled = False
        optother1b.Enabled = False
        optOther2a.Text = "All"
        optOther2a.Enabled = False
        optother2b.Enabled = False
        optOther3a.Text = "All"
        optOther3a.Enabled = False
        optother3b.Enabled = False
        cboOther1a.Enabled = False
        cboOther1b.Enabled = False
        cboOther2a.Enabled = False
        cboOther2b.Enabled = False
        cboOther3a.Enabled = False
        cboOther3b.Enabled = False

        ' The "All" option of each pair is left checked, so an untouched filter means no
        ' restriction.
        optOther1a.Checked = True
        optother1b.Checked = False
        optOther2a.Checked = True
        optother2b.Checked = False
        optOther3a.Checked = True
        optother3b.Checked = False

        optDate1a.Text = "All Dates"
        optDate1a.Enabled = False
        optdate1b.Enabled = False
        optDate2a.Text = "All Dates"
        optDate2a.Enabled = False
        optdate2b.Enabled = False
        optDate1a.Checked = True
        optdate1b.Checked = False

        Date1a.Enabled = False
        Date1b.Enabled = False
        Date2a.Enabled = False
        Date2b.Enabled = False

        FromLabel1.Enabled = False
        lnkFromPrevDay.Enabled = False
        lnkFromToday.Enabled = False
        lnkFromNextDay.Enabled = False
        ddFromMonth.Enabled = False
        ddFromDay.Enabled = False
        ddFromYear.Enabled = False

        ToLabel1.Enabled = False
        lnkToPrevDay.Enabled = False
        lnkToToday.Enabled = False
        lnkToNextDay.Enabled = False
        ddToMonth.Enabled = False
        ddToDay.Enabled = False
        ddToYear.Enabled = False


        FromLabel2.Enabled = False
        lnkFromPrevDay1.Enabled = False
        lnkFromToday1.Enabled = False
        lnkFromNextDay1.Enabled = False
        ddFromMonth1.Enabled = False
        ddFromDay1.Enabled = False
        ddFromYear1.Enabled = False

        ToLabel2.Enabled = False
        lnkToPrevDay1.Enabled = False
        lnkToToday1.Enabled = False
        lnkToNextDay1.Enabled = False
        ddToMonth1.Enabled = False
        ddToDay1.Enabled = False
        ddToYear1.Enabled = False

        optDate2a.Checked = True
        optdate2b.Checked = False
        Date1a.Text = ""
        Date1b.Text = ""
        Date2a.Text = ""
        Date2b.Text = ""

        ' Clearing the items here does not touch the session caches, so the next flood_ call
        ' rebinds from the cached tables without a new query.
        cboOther1a.Items.Clear()
        cboOther1b.Items.Clear()
        cboOther2a.Items.Clear()
        cboOther2b.Items.Clear()
        cboOther3a.Items.Clear()
        cboOther3b.Items.Clear()

        txt1a.Text = ""
        txt2a.Text = ""
        txt3a.Text = ""
        txt1b.Text = ""
        txt2b.Text = ""
        txt3b.Text = ""

        ' The text boxes are left visible but disabled, while the lists stay hidden until a flood_
        ' method that binds them switches them on.
        txt1a.Visible = True
        txt2a.Visible = True
        txt3a.Visible = True
        txt1b.Visible = True
        txt2b.Visible = True
        txt3b.Visible = True

        cboOther1a.Visible = False
        cboOther1b.Visible = False
        cboOther2a.Visible = False
        cboOther2b.Visible = False
        cboOther3a.Visible = False
        cboOther3b.Visible = False

        txt1a.Enabled = False
        txt2a.Enabled = False
        txt3a.Enabled = False
        txt1b.Enabled = False
        txt2b.Enabled = False
        txt3b.Enabled = False

        LabelTo1.Enabled = False
        LabelTo2.Enabled = False
        LabelTo3.Enabled = False
        LabelTo4.Enabled = False
        LabelTo5.Enabled = False

    End Sub
    ''' <summary>
    ''' Locks the page when a security check fails: the report selection is cleared, the list, view
    ''' button and find link are disabled, and Label1 is shown.
    ''' </summary>
    Private Sub DisableFilterControls()
        ' The selection is cleared before the list is disabled, so no earlier choice stays
        ' selected on the locked page.
        lstreports.SelectedValue = Nothing
        Label1.Visible = True
        lstreports.Enabled = False
        cmdViewReports.Enabled = False
        lnkFind.Enabled = False

        ' Every date drop-down and lookup list is hidden, which undoes both EnableControls and any
        ' flood_ binding.
        ddFromMonth.Visible = False
        ddFromMonth.Visible = False
        ddFromDay.Visible = False
        ddFromYear.Visible = False
        ddFromMonth1.Visible = False
        ddFromDay1.Visible = False
        ddFromYear1.Visible = False
        ddToMonth.Visible = False
        ddToDay.Visible = False
        ddToYear.Visible = False
        ddToMonth1.Visible = False
        ddToDay1.Visible = False
        ddToYear1.Visible = False

        cboOther1a.Visible = False
        cboOther2a.Visible = False
        cboOther3a.Visible = False
        cboOther1b.Visible = False
        cboOther2b.Visible = False
        cboOther3b.Visible = False

    End Sub

    ''' <summary>
    ''' Appends one row to ReportActualNameArray at the shared ArrayElement counter; the columns
    ''' hold the module ID, the location as text and the actual report name.
    ''' </summary>
    Private Sub StoreNames(ByVal ModuleId As String, ByVal location As Integer, ByVal ActualName As String)
        ' There is no bounds check, so a call once ArrayElement is past the array's
        ' first-dimension upper bound raises an IndexOutOfRangeException.
        ReportActualNameArray(ArrayElement, 0) = ModuleId
        ReportActualNameArray(ArrayElement, 1) = CStr(location)
        ReportActualNameArray(ArrayElement, 2) = ActualName
        ' The counter moves only forward, so storing the same module and location twice adds a
        ' second row, and RetrieveNames finds the earlier one first.
        ArrayElement = ArrayElement + 1

    End Sub

    ''' <summary>
    ''' Scans ReportActualNameArray row by row and returns the name from the first row whose module
    ''' and location match, or Nothing when no row matches.
    ''' </summary>
    Private Function RetrieveNames(ByVal moduleID As String, ByVal location As Integer) As String
        Dim Index As Integer
        Dim Actualname As String
        Actualname = String.Empty
        Index = 0
        ' Loop through all items in the collection.
        For Each Actualname In ReportActualNameArray
            ' For Each over a two-dimensional array visits every cell (rows times three), but
            ' Index counts rows, so this check stops the loop once every row has been tested.
            If Index > ReportActualNameArray.GetUpperBound(0) Then
                Exit For
            End If
            ' The stored location is text and is converted back to a number for the comparison;
            ' for example, after StoreNames("Billing", 2, "Invoice.rpt"), RetrieveNames("Billing",
            ' 2) turns "2" into 2, matches the row and returns "Invoice.rpt".
            If ReportActualNameArray(Index, 0) = moduleID And CDbl(ReportActualNameArray(Index, 1)) = location Then
                Return ReportActualNameArray(Index, 2)
            End If
            Index = Index + 1
        Next
        Return Nothing
    End Function


End Class
