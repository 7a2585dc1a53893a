' Shows entries from monthly text log files in a paged, sortable DataGrid, filtered by a period
' (Day, Week, Month, Custom or Year) and optionally by user, module or action, and lets permitted
' users delete entries by rewriting the month file. Page_Load checks the session and the page
' permission and rebuilds the empty LogTable on every request; the first load also fills the
' dropdowns, restores filters saved in session and binds. Each change handler calls
' fp_PopulateGrid, which calls lp_ReadFromFile to gather the file text; every split line then goes
' through lp_AddToLogView for the period test and lp_addToDataTable to become a row. Session keys
' carry the permissions, the saved filters and the current page across requests, and HiddenField1
' holding "True" means go back to page one. weekdayStart and weekdayEnd are valid only after
' lp_weekSettings has run in the same request.
Option Explicit On

Imports System.IO
Imports System.Text
Imports System.Globalization
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Public Class Logviewer
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Holds only the rows of the current request: fp_MakeLogDataTables replaces this instance on
    ''' every load and lp_ReadFromFile clears and refills it before each bind, so paging and sorting
    ''' always re-read the files rather than keeping rows between postbacks.
    ''' </summary>
    Private LogTable As New DataTable
    ''' <summary>
    ''' Start of the week around the From date, paired with weekdayEnd; both are written by
    ''' lp_weekSettings and read by lp_ReadFromFile and lp_AddToLogView, so they hold nothing useful
    ''' until it has run in this request.
    ''' </summary>
    Dim weekdayStart As Date
    Dim weekdayEnd As Date

    Dim fs_MaxRecords As Integer
    ''' <summary>
    ''' Must name a column of LogTable, because it goes straight into DataView.Sort; a sort
    ''' expression that matches no column makes the sort throw, and fp_PopulateGrid's empty Catch
    ''' then skips the bind.
    ''' </summary>
    Private sortfield As String = "DateTime"

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' Hides the grid column that the chosen filter would make identical on every row: view 1
    ''' (user) hides column 2, view 2 (module) hides column 3 and view 3 (action) hides column 4,
    ''' the same mapping lp_ReadFromFile applies after reading.
    ''' </summary>
    Private Sub fp_ToggleLabels()
        Dim a As Integer = Me.cmbViewBy.SelectedIndex
        ' The Integer index is compared with string cases through implicit conversion; an index of
        ' -1, when nothing is selected, matches no case and leaves the label and the columns as
        ' they were.
        Select Case a
            Case "0"
                lblAction.Text = ""
                gridLogviewer.Columns(2).Visible = True
                gridLogviewer.Columns(3).Visible = True
                gridLogviewer.Columns(4).Visible = True
            Case "1"
                lblAction.Text = "User"
                gridLogviewer.Columns(2).Visible = False
                gridLogviewer.Columns(3).Visible = True
                gridLogviewer.Columns(4).Visible = True
            Case "2"
                lblAction.Text = "Module"
                gridLogviewer.Columns(3).Visible = False
                gridLogviewer.Columns(2).Visible = True
                gridLogviewer.Columns(4).Visible = True
            Case "3"
                lblAction.Text = "Action"
                gridLogviewer.Columns(4).Visible = False
                gridLogviewer.Columns(2).Visible = True
                gridLogviewer.Columns(3).Visible = True
        End Select

    End Sub


    ''' <summary>
    ''' The single place where the grid is rebound, and every handler goes through it. PageNumber -1
    ''' means the page is chosen from HiddenField1 and the session, while an explicit value comes
    ''' from paging or from a delete.
    ''' </summary>
    Public Sub fp_PopulateGrid(Optional ByVal PageNumber As Integer = -1, Optional ByVal NotAllRows As Boolean = False)

        Dim dtGrid As New DataSet
        Try

            If PageNumber = -1 Then
                ' "True" is set by the filter handlers and by fp_FillList so that a new filter
                ' result starts on page one; the flag is consumed here, so the next plain refresh
                ' keeps the current page.
                If HiddenField1.Value = "True" Then
                    gridLogviewer.CurrentPageIndex = 0
                    gridLogviewer.SelectedIndex = -1

                    Me.HiddenField1.Value = "False"

                    Session("logViewer_PageNumber") = 0
                Else
                    ' This is the page stored by gridLogviewer_PageIndexChanged. Page_Load stores
                    ' the string "0", which converts to 0 here, and a missing key converts from
                    ' Nothing to 0 as well.
                    gridLogviewer.CurrentPageIndex = CType(Session("logViewer_PageNumber"), Integer)
                End If
            Else
                gridLogviewer.CurrentPageIndex = CType(PageNumber, Integer)
            End If


            ' ddRows values must be whole numbers; a non-numeric value throws, and the empty Catch
            ' then skips the whole bind.
            gridLogviewer.PageSize = CType(ddRows.SelectedValue, Integer)


            ' Fills LogTable from the log files using the current period, view and date dropdowns.
            ' It runs after the page index is chosen and before the rows are counted.
            lp_ReadFromFile()

            Dim lCount As Integer
            If LogTable.Rows.Count > 0 Then
                lCount = LogTable.Rows.Count
            Else
                lCount = 0
            End If

            ' Print is enabled first and fp_ImplementSecurity may then disable it again, so the
            ' security call has to stay after these two lines. With no rows the method leaves
            ' before binding, so the grid is hidden rather than emptied.
            If lCount > 0 Then
                cmdPrint.Enabled = True
                Me.lnkPrint.Enabled = True
                fp_ImplementSecurity()
                gridLogviewer.Visible = True
                lblStatus.Visible = False
            Else
                gridLogviewer.Visible = False
                cmdPrint.Enabled = False
                lnkPrint.Enabled = False
                lblStatus.Visible = True
                Exit Sub
            End If
            Dim gridview As DataView = LogTable.DefaultView

            If sortfield <> "" Then
                ' The direction is kept in the page's view state, so each user has their own. Each
                ' sort click flips it, and the new direction applies to every later bind. sortfield
                ' is reset to "DateTime" on each request, so only a sort postback uses another
                ' column.
                If CType(ViewState("SortToggle"), Boolean) Then
                    ' With no stored value the cast of Nothing gives False, so the first bind
                    ' sorts descending, which puts the newest entry first for the default
                    ' "DateTime" column. The first header click then flips the toggle to True and
                    ' the sort to ascending.
                    gridview.Sort = sortfield & " ASC"
                Else
                    gridview.Sort = sortfield & " DESC"
                End If

            End If

            ' The DataView is bound rather than the table, so that its Sort order reaches the
            ' grid.
            gridLogviewer.DataSource = gridview
            gridLogviewer.DataBind()


        Catch

        End Try

    End Sub


    ''' <summary>
    ''' Saves the filters to session so that fp_getLastSettings can restore them on the next first
    ''' load, then registers a script block that calls the client function LogoutNavigator;
    ''' cmdClose_Click runs the same steps.
    ''' </summary>
    Protected Sub lnkClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkClose.Click
        fp_SaveSetings()
        Page.ClientScript.RegisterClientScriptBlock(GetType(Logviewer), "MyWin", "<script language=Javascript>LogoutNavigator();</script>")
    End Sub
    ''' <summary>
    ''' Fills cmbAction with the choices for the selected view, then rebinds the grid from page one.
    ''' View 0 needs no second list, so that list is hidden.
    ''' </summary>
    Private Sub fp_FillList()
        Dim Sql As String
        Dim dr As DataRow

        Try
            Session("ViewBy") = Me.cmbViewBy.SelectedItem
            Select Case cmbViewBy.SelectedIndex
                Case 0
                    cmbAction.Visible = False
                Case 1  'user
                    cmbAction.Visible = True
                    Dim dgRs As OleDb.OleDbDataAdapter
                    Dim dtGrid As New DataTable
                    Try
                        ' The second list for the user view comes from the employee IDs in the
                        ' database, using the connection kept in session.
                        Sql = "Select EmployeeID FROM WebUsers ORDER BY EmployeeID;"
                        dgRs = New OleDb.OleDbDataAdapter(Sql, CType(Session("cnGlobal"), OleDb.OleDbConnection))
                        Me.cmbAction.DataSource = Nothing
                        Me.cmbAction.DataTextField = Nothing
                        If Not dtGrid Is Nothing Then
                            dtGrid.Rows.Clear()
                        End If
                        ' OleDbDataAdapter.Fill opens the connection when it is closed and closes
                        ' it again afterwards, so no explicit open is needed here.
                        dgRs.Fill(dtGrid)
                        ' The extra row is appended after the ordered query rows, so it always
                        ' comes last in the list. A failure anywhere in this block is swallowed;
                        ' the list then stays empty, but the grid is still rebound below.
                        dr = dtGrid.NewRow
                        dr.Item("EmployeeID") = "SUPERVISOR"
                        dtGrid.Rows.Add(dr)

                        Me.cmbAction.DataSource = dtGrid
                        Me.cmbAction.DataTextField = "EmployeeID"
                        Me.cmbAction.DataBind()


                    Catch ex As Exception

                    End Try

                Case 2  'Module
                    cmbAction.Visible = True
                    ' Module entries shown to the user are the session's custom labels, not the
                    ' fixed names stored in the log, and lf_getCustomName maps a chosen label back
                    ' to the stored name before filtering, so the two must stay in step. A missing
                    ' label joined with a suffix gives just the suffix, such as " Group".
                    Dim aModuleList As New ArrayList
                    aModuleList.Clear()
                    Me.cmbAction.DataSource = Nothing
                    Me.cmbAction.DataTextField = Nothing
                    aModuleList.Add(Session.Item("gs_Employee_CusLabels_0"))
                    aModuleList.Add(Session.Item("VNDRCustonLabel"))
                    aModuleList.Add(Session.Item("Client_CustomLabel"))
                    aModuleList.Add(Session.Item("gs_Project_CusLabels_0"))
                    aModuleList.Add(Session.Item("TECustomLabel"))
                    aModuleList.Add(Session.Item("ELCustomLabel"))
                    aModuleList.Add(Session.Item("Budget_CustomLabel"))
                    aModuleList.Add(Session.Item("Estimate_CustomLabel"))
                    aModuleList.Add(Session.Item("Activity_CustomLabel"))
                    aModuleList.Add(Session.Item("EC_CustomLabel"))
                    aModuleList.Add(Session.Item("CompanyCustomLabel"))
                    aModuleList.Add(Session.Item("ClientCon_CustomLabel"))
                    aModuleList.Add("Invoice Review")
                    aModuleList.Add("Billing Review")
                    aModuleList.Add("Payment")
                    aModuleList.Add("Manual Invoice")
                    aModuleList.Add("Expense Fee Schedule")
                    aModuleList.Add("Service Fee Schedule")
                    aModuleList.Add("Billing Schedule")
                    aModuleList.Add("Currency Manager")
                    aModuleList.Add("Terms")
                    aModuleList.Add("Settings")
                    aModuleList.Add(Session.Item("Client_CustomLabel") & " Group")
                    aModuleList.Add(Session.Item("gs_Employee_CusLabels_0") & " Group")
                    aModuleList.Add(Session.Item("gs_Project_CusLabels_0") & " Group")
                    aModuleList.Add(Session.Item("Activity_CustomLabel") & " Group")
                    aModuleList.Add(Session.Item("VNDRCustonLabel") & " Group")
                    aModuleList.Add(Session.Item("EC_CustomLabel") & " Group")
                    aModuleList.Add("Security")
                    aModuleList.Add("Credit Memo")
                    aModuleList.Add("Retainer History")
                    aModuleList.Add(Session.Item("gs_Project_CusLabels_0") & " Control")
                    aModuleList.Add(Session.Item("gs_Project_CusLabels_0") & " Journal")
                    aModuleList.Add(Session.Item("VNDRCustonLabel") & " Bills")
                    aModuleList.Add("Chart of Accounts")
                    aModuleList.Add(Session.Item("PurchaseOrder_CustomLabel"))
                    aModuleList.Add("Received Items")
                    aModuleList.Add("Report List")
                    aModuleList.Add("Report Permissions")
                    aModuleList.Add("Attachments")
                    aModuleList.Add("Memorized Invoices")
                    aModuleList.Add("PTO")
                    aModuleList.Add("Journal Category List")
                    aModuleList.Add("Allocate Hours and Units")
                    aModuleList.Add("To-Do Tasks")
                    aModuleList.Add("Custom List")
                    aModuleList.Add("Workflow")
                    aModuleList.Add("Login")
                    aModuleList.Add(Session.Item("gs_Project_CusLabels_0") & "center")
                    Me.cmbAction.DataSource = aModuleList
                    ' DataSource refers to this same ArrayList object, so sorting after assigning
                    ' it still changes the order that DataBind sees. The module list is therefore
                    ' alphabetical, while the action list below keeps its written order.
                    aModuleList.Sort()
                    Me.cmbAction.DataBind()
                Case 3  'Action
                    Dim aActionList As New ArrayList
                    cmbAction.Visible = True
                    Me.cmbAction.DataSource = Nothing
                    Me.cmbAction.DataTextField = Nothing
                    ' These words must equal the action field of the log lines after trimming,
                    ' because lp_ReadFromFile compares the fourth field with the selected text.
                    aActionList.Add("New")
                    aActionList.Add("Modify")
                    aActionList.Add("Delete")
                    aActionList.Add("Bill")
                    aActionList.Add("Reverse")
                    aActionList.Add("Started")
                    aActionList.Add("Stopped")
                    aActionList.Add("Voided")
                    Me.cmbAction.DataSource = aActionList
                    Me.cmbAction.DataBind()
            End Select
            ' Marks the filter as changed, so the rebind starts on page one and clears the
            ' selection.
            HiddenField1.Value = "True"
            fp_PopulateGrid()
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Applies the flags that fp_SetLogViewerSecurity writes into session; with security off it
    ''' changes nothing. It runs at the first load and again on every bind that finds rows.
    ''' </summary>
    Private Sub fp_ImplementSecurity()
        If Session("gb_SecurityOn") = False Then
            Exit Sub
        End If
        ' Without read rights the page writes the message and Response.End stops the request, so
        ' nothing after this point runs.
        If Session("giLV_AllowRead") = False Then
            MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If
        If Session("giLV_AllowDelete") = False Then

        End If
        ' Page_Load adds the print script before it calls this method, so removing the onclick
        ' attributes here takes effect on the first render.
        If Session("giLV_AllowPrint") = False Then
            cmdPrint.Enabled = False
            lnkPrint.Enabled = False
            cmdPrint.Attributes.Remove("onclick")
            lnkPrint.Attributes.Remove("onclick")
        End If
    End Sub
    Private Sub fp_SetControlSizes()

        Me.cmbViewBy.Style.Add("width", "120px")
        Me.cmbAction.Style.Add("width", "185px")
    End Sub

    ''' <summary>
    ''' Session("ID") is expected to equal the current session ID. When it differs, the time-out
    ''' message is shown and the request ends before any other work is done.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            Call gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If
        ' The page-level permission is checked on every request, including postbacks.
        If Session("MainSecurity_LOGVIEWER") = False Then
            MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If


        ' Runs on every request, before the event handlers that follow Load, so LogTable always
        ' has its columns when a handler rebinds.
        fp_MakeLogDataTables()

        If Page.IsPostBack = False Then 'This will be TRUE only on the INITIAL page load, and NOT on postbacks

            gp_FillNumofGridRowsDropdown(ddRows)

            lnkPrint.Attributes.Add("onclick", "javascript:ff_PrintLog('divPrint');")
            ' Computes the permission flags into session, and fp_ImplementSecurity reads them on
            ' the next line, so the two calls must stay in this order.
            fp_SetLogViewerSecurity()
            fp_ImplementSecurity()


            gp_FillDateDropdowns(Me.ddFromMonth, Me.ddFromDay, Me.ddFromYear, False)
            gp_FillDateDropdowns(Me.ddToMonth, Me.ddToDay, Me.ddToYear, False)

            gp_SetDDmonthDDdayLocation(ddFromMonth, ddFromDay)
            gp_SetDDmonthDDdayLocation(ddToMonth, ddToDay)

            ' Both ends of the range start at today; fp_getLastSettings replaces them when earlier
            ' settings are saved in session.
            fp_SetDateToToday(Me.ddFromMonth, Me.ddFromDay, Me.ddFromYear)
            fp_SetDateToToday(ddToMonth, ddToDay, ddToYear)

            ' When saved settings exist, this also calls fp_FillList, which binds the grid once
            ' already; the lines below then reset the page and bind again.
            fp_getLastSettings()
            Me.fs_MaxRecords = CType(gf_GetSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), "MAX_RECORDS", CType(Session("MaximumRecords"), String), False, ""), Integer)
            ' With the hidden field set to "False", the bind below takes its page from this value,
            ' so the first view opens on page one.
            Session("logViewer_PageNumber") = "0"

            Me.HiddenField1.Value = "False"

            fp_PopulateGrid()
        End If
    End Sub
    ''' <summary>
    ''' Called from Page_PreRender on every request; adding a key that already exists replaces its
    ''' value, so repeated calls don't pile up handlers. Each date dropdown passes the IDs of its
    ''' three parts to the client function validateDates2.
    ''' </summary>
    Private Sub fp_AddControlAttributes()
        Me.ddFromDay.Attributes.Add("onchange", "javascript:validateDates2('ddFromDay','ddFromMonth','ddFromYear')")
        Me.ddFromMonth.Attributes.Add("onchange", "javascript:validateDates2('ddFromDay','ddFromMonth','ddFromYear')")
        Me.ddFromYear.Attributes.Add("onchange", "javascript:validateDates2('ddFromDay','ddFromMonth','ddFromYear')")
        Me.ddToDay.Attributes.Add("onchange", "javascript:validateDates2('ddToDay','ddToMonth','ddToYear')")
        Me.ddToMonth.Attributes.Add("onchange", "javascript:validateDates2('ddToDay','ddToMonth','ddToYear')")
        Me.ddToYear.Attributes.Add("onchange", "javascript:validateDates2('ddToDay','ddToMonth','ddToYear')")
        Me.lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/log_viewer.htm',false)")

        ' The refresh buttons and the filter lists pass the ID of HiddenField1 to the client
        ' function checkStatus. On the server, "True" in that field is what sends fp_PopulateGrid
        ' back to page one.
        Me.cmdRefresh.Attributes.Add("onclick", "javascript:checkStatus('HiddenField1');")
        Me.lnkRefresh.Attributes.Add("onclick", "javascript:checkStatus('HiddenField1');")
        cmbAction.Attributes.Add("onclick", "javascript:checkStatus('HiddenField1');")
        cmbViewBy.Attributes.Add("onclick", "javascript:checkStatus('HiddenField1');")
        cmbPeriod.Attributes.Add("onclick", "javascript:checkStatus('HiddenField1');")
        ddRows.Attributes.Add("onclick", "javascript:checkStatus('HiddenField1');")
    End Sub
    ''' <summary>
    ''' Turns the stored permission string for item 35 into the three session flags. Every right
    ''' defaults to allowed, and one is removed only when security is on and its position holds 0.
    ''' </summary>
    Private Sub fp_SetLogViewerSecurity()
        Dim lsSecurity As String
        Dim lbytesecurity(3) As Byte
        Dim iLoopVariable As Short
        Dim iIndex As Short
        Session.Item("giLV_AllowRead") = True
        Session.Item("giLV_AllowDelete") = True
        Session.Item("giLV_AllowPrint") = True
        For iLoopVariable = 0 To 3
            lbytesecurity(iLoopVariable) = CType("1", Byte)
        Next iLoopVariable
        ' The loop below reads one digit at each even position of a |-separated value, so "1|0|1"
        ' grants read, denies delete and grants print.
        lsSecurity = gf_GetSecuritySettings(35, CType(Session.Item("gs_UserID"), String), CType(Session("cnGlobal"), OleDb.OleDbConnection), True, False)
        'In case the setting is not found in the table 
        lsSecurity = lsSecurity.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
        'In case we loose the values 
        For iLoopVariable = 0 To Len(Trim(lsSecurity)) - 1 Step 2
            Try
                ' The Replace above runs three times because one pass can't fill neighbouring
                ' gaps: "1|||0" becomes "1|1||0" after one pass and "1|1|1|0" after two, so each
                ' empty field reads as 1. A non-digit character fails the conversion, and a fifth
                ' or later field overflows the four-byte array; both errors are caught and the
                ' default 1 stays.
                lbytesecurity(iIndex) = CType(lsSecurity.Substring(iLoopVariable, 1), Byte)
            Catch
            End Try
            ' The index advances even when a conversion fails, so each field keeps its position.
            iIndex = CType(iIndex + 1, Short)
        Next iLoopVariable
        ' When security is off, the flags stay True whatever the string holds.
        If Session.Item("gb_SecurityOn") = True Then
            If lbytesecurity(0) = 0 Then
                Session.Item("giLV_AllowRead") = False
            End If
            If lbytesecurity(1) = 0 Then
                Session.Item("giLV_AllowDelete") = False
            End If
            If lbytesecurity(2) = 0 Then
                Session.Item("giLV_AllowPrint") = False
            End If
        End If
    End Sub
    ''' <summary>
    ''' Restores the filters saved by fp_SaveSetings; the "LogViewBy" key marks that a save has
    ''' happened. Setting a selected value that a dropdown doesn't contain throws, and the empty
    ''' Catch stops the restore there, leaving the later dropdowns with the values Page_Load gave
    ''' them.
    ''' </summary>
    Private Sub fp_getLastSettings()
        Try
            If Session.Item("LogViewBy") IsNot Nothing Then
                Me.cmbViewBy.SelectedIndex = CType(Session.Item("LogViewBy"), Integer)
                cmbAction.SelectedIndex = CType(Session.Item("LogAction"), Integer)
                cmbPeriod.SelectedIndex = CType(Session.Item("LogPeriod"), Integer)
                Dim fromDate As DateTime = CType(Session.Item("LogDateFrom"), DateTime)
                Dim toDate As DateTime = CType(Session.Item("LogDateTo"), DateTime)
                ddRows.SelectedValue = CType(Session.Item("LogddRows"), String)
                ddFromDay.SelectedValue = fromDate.Day.ToString()
                ddFromMonth.SelectedValue = fromDate.Month.ToString()
                ddFromYear.SelectedValue = fromDate.Year.ToString()
                ddToDay.SelectedValue = toDate.Day.ToString()
                ddToMonth.SelectedValue = toDate.Month.ToString()
                ddToYear.SelectedValue = toDate.Year.ToString()
                ' Column visibility and the second list are rebuilt for the restored view, and
                ' fp_FillList also rebinds the grid.
                fp_ToggleLabels()
                fp_FillList()
            End If
        Catch ex As Exception

        End Try
    End Sub
    Private Sub fp_SaveSetings()

        ' Stores the indexes and values that fp_getLastSettings reads back. The dates are stored as
        ' dates; a date part left unpicked stops here and keeps the dates and rows saved before.
        Try
            ' Indexes rather than texts are stored, so a restored action index points at the same
            ' item only while the list built by fp_FillList has the same contents and order.
            Session.Item("LogViewBy") = Me.cmbViewBy.SelectedIndex
            Session.Item("LogAction") = Me.cmbAction.SelectedIndex
            Session.Item("LogPeriod") = Me.cmbPeriod.SelectedIndex
            Session.Item("LogDateFrom") = CDate(gf_ConvertDateToString(ddFromDay.SelectedValue, ddFromMonth.SelectedValue, ddFromYear.SelectedValue))
            Session.Item("LogDateTo") = CDate(gf_ConvertDateToString(ddToDay.SelectedValue, ddToMonth.SelectedValue, ddToYear.SelectedValue))
            Session.Item("LogddRows") = ddRows.SelectedValue
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Builds the file prefix from the log folder and the data name, joins the text of every month
    ''' file the period touches, then splits it into lines and fields and passes each line that
    ''' matches the view filter to lp_AddToLogView.
    ''' </summary>
    Private Sub lp_ReadFromFile()

        Dim DataLines As Object
        DataLines = ""
        LogTable.Clear()

        'read files
        ' The log folder comes from LogPath. A blank or missing folder falls back to the
        ' application root, and a trailing backslash is added so the file name can be appended.
        Dim path As String = TimeLockRegLic.ff_GetSettings("APPSETTINGS", "LogPath", CType(HttpContext.Current.Session("gs_SettingPath"), String))
        If path.Trim = "" Then
            path = My.Request.PhysicalApplicationPath
        End If
        If IO.Directory.Exists(path) = False Then
            path = My.Request.PhysicalApplicationPath
        End If
        If path.EndsWith("\") = False Then
            path = path & "\"
        End If


        Dim Filename As String
        ' For the JET provider, Dir returns only the file-name part of the database path, or an
        ' empty string when that file doesn't exist; other providers use the catalog name.
        ' lp_DeleteRow builds the same prefix, so the two must change together.
        If UCase(Session.Item("gs_DataProvider")) = "JET" Then
            Filename = CType(Session.Item("DBName"), String)
            Filename = Dir(Filename)
        Else
            Filename = CType(Session.Item("gs_InitialCatalog"), String)
        End If

        Try

            ' Month and Day read only the file for the From month and year. Week reads the files
            ' for the months of its first and last day. When no file exists the table stays
            ' empty and the grid is hidden.
            If Me.cmbPeriod.Text.Trim = "Week" Then
                lp_weekSettings()
                ' The months from weekdayStart and weekdayEnd carry their own years, so a week
                ' running from December into January reads month 12 of one year and month 1 of the
                ' next.
                DataLines &= fs_ReadMonthLog(path & Filename, weekdayStart.Month.ToString, weekdayStart.Year.ToString)
                If weekdayEnd.Month <> weekdayStart.Month Then
                    DataLines &= fs_ReadMonthLog(path & Filename, weekdayEnd.Month.ToString, weekdayEnd.Year.ToString)
                End If
                If DataLines.Trim = "" Then
                    Exit Sub
                End If
            ElseIf Me.cmbPeriod.Text.Trim = "Month" Or Me.cmbPeriod.Text.Trim = "Day" Then
                ' Day also reads only the From month's file, and lp_AddToLogView then keeps only
                ' the lines from the From date.
                DataLines = fs_ReadMonthLog(path & Filename, Me.ddFromMonth.Text, Me.ddFromYear.Text)
            ElseIf Me.cmbPeriod.Text.Trim = "Custom" Then
                Dim diff As Integer
                ' DateDiff in months counts month boundaries, not full months: From month 11 to To
                ' month 2 of the next year gives 3, so the loop reads months 11, 12, 1 and 2,
                ' rolling the year when the month reaches 13. A To date before the From date gives
                ' a negative count, the loop doesn't run and nothing is shown.
                diff = DateDiff(DateInterval.Month, CType(gf_ConvertDateToString(ddFromDay.Text, ddFromMonth.Text, ddFromYear.Text), Date), CType(gf_ConvertDateToString(ddToDay.Text, ddToMonth.Text, ddToYear.Text), Date))
                Dim mCurrent As Integer = CType(Me.ddFromMonth.Text, Integer)
                Dim yCurrent As Integer = CType(Me.ddFromYear.Text, Integer)
                Dim i As Integer
                For i = 0 To diff
                    If mCurrent = 13 Then
                        mCurrent = 1
                        yCurrent = yCurrent + 1
                    End If
                    DataLines &= fs_ReadMonthLog(path & Filename, mCurrent.ToString, yCurrent.ToString)
                    mCurrent = mCurrent + 1
                Next
                If DataLines.Trim = "" Then
                    Exit Sub
                End If
            Else
                ' Any other period, such as Year, reads all twelve files of the From year.
                For i As Integer = 1 To 12
                    DataLines &= fs_ReadMonthLog(path & Filename, CType(i, String), Me.ddFromYear.Text)
                Next
                If DataLines.Trim = "" Then
                    Exit Sub
                End If
            End If
            If DataLines.Trim <> "" Then
                Dim MyDataArray As Object
                MyDataArray = DataLines
                Dim mydata As Object
                mydata = MyDataArray
                If mydata.Trim <> "" Then
                    ' Lines are split on line feed only, so a carriage return can stay at the end
                    ' of a line's last part; the five fields the grid uses come before it.
                    MyDataArray = Split(CType(mydata, String), vbLf)
                End If
                ' The view list's values must be "0" to "3", because its Text, the selected value,
                ' is compared with these strings; any other value adds no rows.
                Select Case Me.cmbViewBy.Text.Trim
                    Case CType(0, String)
                        Dim i As Integer
                        For i = 0 To MyDataArray.Length - 1
                            ' The fields, in order, are date and time, user, module, action and
                            ' entry ID, as lp_addToDataTable reads them.
                            Dim myData2() As Object = Split(MyDataArray(i), "~ö~")
                            Try
                                Dim j As Integer
                                ' Because of Exit For, the inner loop runs at most once, and only
                                ' when the line has at least two fields, so blank lines are
                                ' skipped, including the one after the final line feed. An error
                                ' while adding a line is caught, and only that line is lost.
                                For j = 0 To UBound(myData2) - 1
                                    Call lp_AddToLogView(myData2, 0)
                                    Exit For
                                Next
                            Catch ex As Exception
                            End Try

                        Next
                        ' Keeps the visible columns in line with fp_ToggleLabels for the view that
                        ' was actually read.
                        gridLogviewer.Columns(4).Visible = True
                        gridLogviewer.Columns(2).Visible = True
                        gridLogviewer.Columns(3).Visible = True
                    Case CType(1, String) 'Name
                        Dim i As Integer
                        For i = 0 To MyDataArray.Length - 1
                            Dim myData2() As Object = Split(MyDataArray(i), "~ö~")
                            Try
                                Dim j As Integer
                                For j = 0 To UBound(myData2) - 1
                                    ' User filter: the second field must match the selected entry,
                                    ' with both sides trimmed.
                                    If myData2(1).Trim = Me.cmbAction.Text.Trim Then
                                        Call lp_AddToLogView(myData2, 0)
                                    End If
                                    Exit For
                                Next
                            Catch ex As Exception
                            End Try

                        Next
                        gridLogviewer.Columns(4).Visible = True
                        gridLogviewer.Columns(2).Visible = False
                        gridLogviewer.Columns(3).Visible = True
                    Case CType(2, String)  'Module
                        ' With nothing chosen in the module list, no row is added.
                        If Me.cmbAction.Text.Trim <> "" Then
                            Dim i As Integer
                            For i = 0 To MyDataArray.Length - 1
                                Dim myData2() As Object = Split(MyDataArray(i), "~ö~")
                                Try
                                    Dim j As Integer
                                    For j = 0 To UBound(myData2) - 1
                                        ' Turns the chosen label back into the fixed module name
                                        ' stored in the file; it gives the same result for every
                                        ' line.
                                        Dim custom As String = lf_getCustomName()
                                        If myData2(2).Trim = custom.Trim Then
                                            Call lp_AddToLogView(myData2, 0)
                                        End If
                                        Exit For
                                    Next
                                Catch ex As Exception
                                End Try

                            Next
                        End If
                        gridLogviewer.Columns(4).Visible = True
                        gridLogviewer.Columns(2).Visible = True
                        gridLogviewer.Columns(3).Visible = False
                    Case CType(3, String) 'Action
                        Dim i As Integer
                        For i = 0 To MyDataArray.Length - 1
                            Dim myData2() As Object = Split(MyDataArray(i), "~ö~")
                            Try
                                Dim j As Integer
                                For j = 0 To UBound(myData2) - 1
                                    ' Action filter: compares the fourth field with the chosen
                                    ' action word.
                                    If myData2(3).Trim = Me.cmbAction.Text.Trim Then
                                        Call lp_AddToLogView(myData2, 0)
                                    End If
                                    Exit For
                                Next
                            Catch ex As Exception
                            End Try
                        Next
                        gridLogviewer.Columns(4).Visible = False
                        gridLogviewer.Columns(2).Visible = True
                        gridLogviewer.Columns(3).Visible = True
                End Select

            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Selects by value, so the month, day and year lists need unpadded numbers as values, for
    ''' example "7" and not "07". A value missing from a list throws, and nothing in this method
    ''' catches it.
    ''' </summary>
    Private Sub fp_SetDateToToday(ByVal ddMM As DropDownList, ByVal ddDD As DropDownList, ByVal ddYY As DropDownList)

        ddMM.SelectedValue = Today.Month
        ddDD.SelectedValue = Today.Day
        ddYY.SelectedValue = Today.Year
    End Sub

    Private Sub lp_AddToLogView(ByRef MyDataArray As Object, ByRef I As Integer)
        Dim ToDate As DateTime
        ' Both ends come from the same dropdowns that chose the files; Day uses only FromDate.
        ToDate = gf_ConvertDateToString(Me.ddToDay.Text, Me.ddToMonth.Text, Me.ddToYear.Text)
        Dim FromDate As DateTime = gf_ConvertDateToString(Me.ddFromDay.Text, Me.ddFromMonth.Text, Me.ddFromYear.Text)
        Dim valuetoCheck As String = MyDataArray(I)
        Dim temp As String
        ' The three patterns built here are all day-first, and the Year case checks whether the
        ' current culture's short date pattern is one of them.
        Dim sdateSeparator As String = DateTimeFormatInfo.CurrentInfo.DateSeparator
        Dim MDYEnglishDate As String = "d" & sdateSeparator & "MM" & sdateSeparator & "yyyy"
        Dim DMYEnglishDate As String = "dd" & sdateSeparator & "MM" & sdateSeparator & "yyyy"
        Dim YMDEnglishDate As String = "d" & sdateSeparator & "M" & sdateSeparator & "yyyy"
        ' When the current culture can't read the first field as a date, its first two separator
        ' parts are swapped, so a day-first text such as 25/3/year becomes 3/25/year under a
        ' month-first culture. The swapped text is written back into the array, so the later tests
        ' and lp_addToDataTable see it. Text with no separator throws here, and the caller skips
        ' that line.
        If Not IsDate(valuetoCheck) Then
            Dim parts() As String = Nothing
            parts = valuetoCheck.Split(sdateSeparator)
            temp = parts(0)
            parts(0) = parts(1)
            parts(1) = temp
            valuetoCheck = Join(parts, sdateSeparator)
            MyDataArray(I) = valuetoCheck
        End If
        Select Case Me.cmbPeriod.Text.Trim
            Case "Month"
                ' Month needs no date test, because the only file read is the From month's.
                Call lp_addToDataTable(MyDataArray, I)
            Case "Week"
                ' Recomputed for each line; the result depends only on the From date and the
                ' setting, so it is the same each time.
                lp_weekSettings()
                ' The string field is converted to a date for the comparison. The end bound is the
                ' day after weekdayEnd, compared with "<", so entries at any time on the last day
                ' are kept.
                If MyDataArray(I) >= weekdayStart And MyDataArray(I) < DateAdd(DateInterval.Day, 1, weekdayEnd) Then
                    Call lp_addToDataTable(MyDataArray, I)
                End If
            Case "Day"
                ' Both sides are cut to the date through ToShortDateString, so the time of day is
                ' ignored and only entries on the From date pass.
                Dim myCheckDate As Date = MyDataArray(I).Trim
                If CType(myCheckDate.ToShortDateString, DateTime) = FromDate Then
                    Call lp_addToDataTable(MyDataArray, I)
                End If
            Case "Custom"
                Dim myCheckDate As Date = MyDataArray(I).Trim
                ' Both bounds are inclusive and compare dates only, so an entry late on the To
                ' date still passes.
                If CType(myCheckDate.ToShortDateString, DateTime) >= FromDate And CType(CType(MyDataArray(I).Trim, Date).ToShortDateString, DateTime) <= ToDate Then
                    Call lp_addToDataTable(MyDataArray, I)
                End If
            Case "Year"
                ' Day-first cultures get the year's last day written as 31, 12, year, and other
                ' cultures get 12, 31, year. The first day reads the same either way, and "<"
                ' against the following day keeps every entry of the last day.
                If (DateTimeFormatInfo.CurrentInfo.ShortDatePattern = MDYEnglishDate) Or (DateTimeFormatInfo.CurrentInfo.ShortDatePattern = DMYEnglishDate) Or (DateTimeFormatInfo.CurrentInfo.ShortDatePattern = YMDEnglishDate) Then
                    If (MyDataArray(I) >= CDate("01" & sdateSeparator & "01" & sdateSeparator & ddFromYear.Text)) And (MyDataArray(I) < DateAdd(DateInterval.Day, 1, CDate("31" & sdateSeparator & "12" & sdateSeparator & ddFromYear.Text))) Then
                        Call lp_addToDataTable(MyDataArray, I)
                    End If
                Else
                    If (MyDataArray(I) >= CDate("01" & sdateSeparator & "01" & sdateSeparator & ddFromYear.Text)) And (MyDataArray(I) < DateAdd(DateInterval.Day, 1, CDate("12" & sdateSeparator & "31" & sdateSeparator & ddFromYear.Text))) Then
                        Call lp_addToDataTable(MyDataArray, I)
                    End If
                End If
        End Select

    End Sub
    ''' <summary>
    ''' The text of one month's log file, named from the prefix (log folder and data file name), the
    ''' month and the four-digit year, or "" when that file is missing.
    ''' </summary>
    Private Function fs_ReadMonthLog(ByVal ls_Prefix As String, ByVal ls_Month As String, ByVal ls_Year As String) As String
        ' For month 3 the name ends in "_3" followed by the year, and for month 11 in "_11", so
        ' the month is padded only if the caller passes it padded; lp_DeleteRow builds the same
        ' pattern from a date.
        Dim ls_File As String = ls_Prefix & "_Log_WS2012_" & ls_Month & ls_Year & ".txt"
        If IO.File.Exists(ls_File) = False Then
            Return ""
        End If
        ' Read with the system default encoding, the same one lp_DeleteRow uses to write the file
        ' back; the Using block closes the reader even though the method returns from inside it.
        Using lsr As New StreamReader(ls_File, System.Text.Encoding.Default)
            Return lsr.ReadToEnd
        End Using
    End Function
    ''' <summary>
    ''' Finds the week containing the From date. The start-day setting defaults to the culture's
    ''' first day name; only a converted value of "2" starts weeks on Monday, and anything else,
    ''' including blank, starts them on Sunday.
    ''' </summary>
    Private Sub lp_weekSettings()
        Dim fs_WeekDayStart As String
        Dim weekStartMethod As Integer = 1
        Dim lsWeekDay As Date
        fs_WeekDayStart = gf_ConvertWeekDayToNumber(gf_GetSettings(CType(HttpContext.Current.Session("cnGlobal"), OleDb.OleDbConnection), "WEEK_WEEKBEGINDAY", CType(System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.DayNames(0), String), False, ""))
        lsWeekDay = gf_ConvertDateToString(Me.ddFromDay.Text, Me.ddFromMonth.Text, Me.ddFromYear.Text)

        Dim defaultStartDay As String
        If Trim(fs_WeekDayStart) = "" Then
            defaultStartDay = "1"
        Else
            ' Start day set in database
            defaultStartDay = fs_WeekDayStart
        End If
        Select Case defaultStartDay
            Case "2"
                weekStartMethod = 2
            Case Else
                weekStartMethod = 1
        End Select

        ' Weekday with Sunday as the first day gives 1 for Sunday up to 7 for Saturday. For a
        ' Wednesday (4), method 1 moves back 3 days to Sunday and method 2 moves back 2 days to
        ' Monday.
        weekdayStart = DateAdd("d", -Weekday(lsWeekDay, FirstDayOfWeek.Sunday) + weekStartMethod, lsWeekDay)

        ' The week covers seven days inclusive; lp_AddToLogView compares against the day after
        ' this one to take in the whole last day.
        weekdayEnd = DateAdd(DateInterval.Day, 6, weekdayStart)
    End Sub
    ''' <summary>
    ''' Maps five consecutive fields, starting at index i, into a new row. A line with fewer fields
    ''' throws on the missing index, and the caller's Catch drops it.
    ''' </summary>
    Private Sub lp_addToDataTable(ByRef myDataArray As Object, ByRef i As Integer)
        Dim dr As DataRow
        dr = LogTable.NewRow

        ' The DateTime column is typed, so the text must convert to a date; if it doesn't, the
        ' line is dropped as well.
        dr.Item("DateTime") = myDataArray(i)
        dr.Item("User") = myDataArray(i + 1)
        ' Replaces the stored module names with the session's custom labels for display. Order
        ' matters: "Client Contact" is replaced before "Client" and "Expense Log" before
        ' "Expense", since otherwise the shorter name would rewrite part of the longer one first.
        ' The replaced text is written back into the caller's array.
        myDataArray(i + 2) = Replace(myDataArray(i + 2), "Employee", CType(Session("gs_Employee_CusLabels_0"), String))
        myDataArray(i + 2) = Replace(myDataArray(i + 2), "Vendor", CType(Session("VNDRCustonLabel"), String))
        myDataArray(i + 2) = Replace(myDataArray(i + 2), "Project", CType(Session("gs_Project_CusLabels_0"), String))
        myDataArray(i + 2) = Replace(myDataArray(i + 2), "Client Contact", CType(Session("ClientCon_CustomLabel"), String))
        myDataArray(i + 2) = Replace(myDataArray(i + 2), "Client", CType(Session("Client_CustomLabel"), String))
        myDataArray(i + 2) = Replace(myDataArray(i + 2), "Time Entry", CType(Session("TECustomLabel"), String))
        myDataArray(i + 2) = Replace(myDataArray(i + 2), "Expense Log", CType(Session("ELCustomLabel"), String))
        myDataArray(i + 2) = Replace(myDataArray(i + 2), "Budget", CType(Session("Budget_CustomLabel"), String))
        myDataArray(i + 2) = Replace(myDataArray(i + 2), "Estimate", CType(Session("Estimate_CustomLabel"), String))
        myDataArray(i + 2) = Replace(myDataArray(i + 2), "Activity", CType(Session("Activity_CustomLabel"), String))
        myDataArray(i + 2) = Replace(myDataArray(i + 2), "Expense", CType(Session("EC_CustomLabel"), String))
        myDataArray(i + 2) = Replace(myDataArray(i + 2), "Company", CType(Session("CompanyCustomLabel"), String))
        myDataArray(i + 2) = Replace(myDataArray(i + 2), "Purchase Order", CType(Session("PurchaseOrder_CustomLabel"), String))
        dr.Item("ModuleType") = myDataArray(i + 2)
        dr.Item("Action") = myDataArray(i + 3)

        dr.Item("EntryID") = myDataArray(i + 4)

        ' Status always holds "None"; gridLogviewer_ItemDataBound chooses the row icon from the
        ' action text instead.
        dr.Item("Status") = "None"
        LogTable.Rows.Add(dr)
    End Sub
    ''' <summary>
    ''' Reverses lp_addToDataTable's label replacement for the module filter, turning the label
    ''' picked in cmbAction back into the fixed name stored in the log. Exact label matches are
    ''' tried first; a text containing " Group" is matched by the label it contains, in the order
    ''' tested; anything unmatched, such as "Invoice Review", is returned unchanged.
    ''' </summary>
    Private Function lf_getCustomName() As String
        If Session.Item("gs_Employee_CusLabels_0") = Me.cmbAction.Text.Trim Then
            Return "Employee"
        ElseIf Session.Item("VNDRCustonLabel") = Me.cmbAction.Text.Trim Then
            Return "Vendor"
        ElseIf Session.Item("gs_Project_CusLabels_0") = Me.cmbAction.Text.Trim Then
            Return "Project"
        ElseIf Session.Item("Client_CustomLabel") = Me.cmbAction.Text.Trim Then
            Return "Client"
        ElseIf Session.Item("TECustomLabel") = Me.cmbAction.Text.Trim Then
            Return "Time Entry"
        ElseIf Session.Item("ELCustomLabel") = Me.cmbAction.Text.Trim Then
            Return "Expense Log"
        ElseIf Session.Item("Budget_CustomLabel") = Me.cmbAction.Text.Trim Then
            Return "Budget"
        ElseIf Session.Item("Estimate_CustomLabel") = Me.cmbAction.Text.Trim Then
            Return "Estimate"
        ElseIf Session.Item("Activity_CustomLabel") = Me.cmbAction.Text.Trim Then
            Return "Activity"
        ElseIf Session.Item("ClientCon_CustomLabel") = Me.cmbAction.Text.Trim Then
            Return "Client Contact"
        ElseIf Session.Item("CompanyCustomLabel") = Me.cmbAction.Text.Trim Then
            Return "Company"
        ElseIf Session.Item("EC_CustomLabel") = Me.cmbAction.Text.Trim Then
            Return "Expense"
        ElseIf Session.Item("gs_Project_CusLabels_0") & " Control" = Me.cmbAction.Text.Trim Then
            Return "Project Control"
        ElseIf Session.Item("gs_Project_CusLabels_0") & " Journal" = Me.cmbAction.Text.Trim Then
            Return "Project Journal"
        ElseIf Session.Item("VNDRCustonLabel") & " Bills" = Me.cmbAction.Text.Trim Then
            Return "Vendor Bills"
        ElseIf Session.Item("PurchaseOrder_CustomLabel") = Me.cmbAction.Text.Trim Then
            Return "Purchase Order"
        ElseIf InStr(Me.cmbAction.Text.Trim, " Group") <> 0 Then
            If InStr(Me.cmbAction.Text.Trim, Session.Item("gs_Employee_CusLabels_0")) <> 0 Then
                Return "Employee Group"
            ElseIf InStr(Me.cmbAction.Text.Trim, Session.Item("VNDRCustonLabel")) <> 0 Then
                Return "Vendor Group"
            ElseIf InStr(Me.cmbAction.Text.Trim, Session.Item("gs_Project_CusLabels_0")) <> 0 Then
                Return "Project Group"
            ElseIf InStr(Me.cmbAction.Text.Trim, Session.Item("Client_CustomLabel")) <> 0 Then
                Return "Client Group"
            ElseIf InStr(Me.cmbAction.Text.Trim, Session.Item("EC_CustomLabel")) <> 0 Then
                Return "Expense Group"
            ElseIf InStr(Me.cmbAction.Text.Trim, Session.Item("Activity_CustomLabel")) <> 0 Then
                Return "Activity Group"
            End If
        End If
        Return Me.cmbAction.Text.Trim

    End Function
    ''' <summary>
    ''' Builds a new typed table on every request. DateTime is typed as a date, so sorting on it,
    ''' the default sort field, is chronological rather than by text; the column names are the ones
    ''' lp_addToDataTable fills.
    ''' </summary>
    Private Sub fp_MakeLogDataTables()
        LogTable = New DataTable("LOGS")
        Dim dateTimeColumn As New DataColumn("DateTime")
        Dim userColumn As New DataColumn("User")
        Dim moduletypeColumn As New DataColumn("ModuleType")
        Dim actionColumn As New DataColumn("Action")
        Dim journalEntryIDColumn As New DataColumn("EntryID")
        Dim statusColumn As New DataColumn("Status")

        dateTimeColumn.DataType = System.Type.GetType("System.DateTime")
        userColumn.DataType = System.Type.GetType("System.String")
        moduletypeColumn.DataType = System.Type.GetType("System.String")
        actionColumn.DataType = System.Type.GetType("System.String")
        journalEntryIDColumn.DataType = System.Type.GetType("System.String")
        statusColumn.DataType = System.Type.GetType("System.Object")
        LogTable.Columns.Add(dateTimeColumn)
        LogTable.Columns.Add(userColumn)
        LogTable.Columns.Add(moduletypeColumn)
        LogTable.Columns.Add(actionColumn)
        LogTable.Columns.Add(journalEntryIDColumn)
        LogTable.Columns.Add(statusColumn)

    End Sub

    ''' <summary>
    ''' Column visibility is set first, then fp_FillList rebuilds the second list and rebinds from
    ''' page one.
    ''' </summary>
    Private Sub cmbViewBy_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbViewBy.SelectedIndexChanged
        fp_ToggleLabels()
        fp_FillList()
    End Sub

    Protected Sub cmdPrint_Click(sender As Object, e As ImageClickEventArgs) Handles cmdPrint.Click

    End Sub

    ''' <summary>
    ''' A change of filter, period or row count marks the page for a return to page one before the
    ''' rebind.
    ''' </summary>
    Protected Sub DDAssignFS_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbAction.SelectedIndexChanged
        HiddenField1.Value = "True"
        fp_PopulateGrid()


    End Sub
    Protected Sub cmbPeriod_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbPeriod.SelectedIndexChanged
        HiddenField1.Value = "True"
        fp_PopulateGrid()
    End Sub

    ''' <summary>
    ''' Only records the intent. The deletion runs in gridLogviewer_SelectedIndexChanged, because
    ''' lp_DeleteRow works from the selected row, so it happens only if the same click also changes
    ''' the selection.
    ''' </summary>
    Protected Sub gridLogviewer_ItemCommand(source As Object, e As DataGridCommandEventArgs) Handles gridLogviewer.ItemCommand

        If e.CommandArgument.ToString().ToUpper() = "DELETEROW" Then
            ViewState("action") = "Delete"
        End If

    End Sub
    ''' <summary>
    ''' The new page is saved in session, so later binds without a page number stay on it. The
    ''' selection is cleared because a row index from the old page would point at another entry.
    ''' </summary>
    Protected Sub gridLogviewer_PageIndexChanged(source As Object, e As DataGridPageChangedEventArgs) Handles gridLogviewer.PageIndexChanged
        Try
            gridLogviewer.CurrentPageIndex = e.NewPageIndex
            Session("logViewer_PageNumber") = e.NewPageIndex
            fp_PopulateGrid(e.NewPageIndex)
            gridLogviewer.SelectedIndex = -1
        Catch

        End Try
    End Sub

    Protected Sub ddRows_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ddRows.SelectedIndexChanged
        HiddenField1.Value = "True"
        fp_PopulateGrid()
    End Sub
    ''' <summary>
    ''' sortfield is set only for this request, so the chosen column applies to this bind. The
    ''' direction flips on every click, including a click on a different column.
    ''' </summary>
    Private Sub gridLogviewer_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles gridLogviewer.SortCommand


        sortfield = e.SortExpression
        ViewState("SortToggle") = Not CType(ViewState("SortToggle"), Boolean)
        fp_PopulateGrid()

    End Sub

    ''' <summary>
    ''' Same steps as lnkClose_Click.
    ''' </summary>
    Protected Sub cmdClose_Click(sender As Object, e As ImageClickEventArgs) Handles cmdClose.Click
        fp_SaveSetings()
        Page.ClientScript.RegisterClientScriptBlock(GetType(Logviewer), "MyWin", "<script language=Javascript>LogoutNavigator();</script>")

    End Sub
    ''' <summary>
    ''' Rewrites the selected row's month file without that row: the file is read whole, deleted and
    ''' written again line by line. Both a selection and delete permission are required.
    ''' </summary>
    Private Sub lp_DeleteRow()
        Dim filepath As String
        Dim Filename As String
        Dim MyFileStreamWriter As StreamWriter
        Dim MyData As Object
        Dim MyDataArray2 As Object

        If gridLogviewer.SelectedIndex = -1 Then
            Exit Sub
        End If
        If CType(Session.Item("giLV_AllowDelete"), Boolean) = False Then
            gridLogviewer.SelectedIndex = -1
            Exit Sub
        End If

        Try

            ' Uses the same folder rules as lp_ReadFromFile, so the file rewritten here is the one
            ' the grid was read from.
            filepath = TimeLockRegLic.ff_GetSettings("APPSETTINGS", "LogPath", CType(HttpContext.Current.Session("gs_SettingPath"), String))

            If filepath.Trim = "" Then
                filepath = My.Request.PhysicalApplicationPath
            End If
            If IO.Directory.Exists(filepath) = False Then
                filepath = My.Request.PhysicalApplicationPath
            End If

            If filepath.EndsWith("\") = False Then
                filepath = filepath & "\"
            End If
            If UCase(Session.Item("gs_DataProvider")) = "JET" Then
                'GET File Name From Session variable
                Filename = CType(Session.Item("DBName"), String)
                'Extract File Name from DB Path
                Filename = Dir(Filename)
            Else
                Filename = CType(Session.Item("gs_InitialCatalog"), String)

            End If


            'Create file name for the Month/year being used in the log view
            Dim myDate As DateTime
            ' The timestamp is parsed from the text of the grid's second cell, so it has whatever
            ' precision the grid displays; its month and year pick the file.
            myDate = CType(gridLogviewer.SelectedItem.Cells(1).Text, DateTime)
            ' Uses the unpadded month followed by the year, matching the names fs_ReadMonthLog
            ' builds.
            Filename = filepath & Filename & "_Log_WS2012_" & myDate.Month & myDate.Year & ".txt"

            MyData = ""

            'Check that file Exists
            If IO.File.Exists(Filename) = False Then
                ' Exit Sub inside Try still runs the Finally block, but it skips the reset and
                ' rebind at the end of the method.
                Exit Sub
            End If
            'Open fhe file in Read Mode
            Dim sr As TextReader = New StreamReader(Filename, System.Text.Encoding.Default)
            MyData = sr.ReadToEnd()
            sr.Close()
            sr.Dispose()

            'Read data from file
            If MyData.Trim <> "" Then

                ' The file is deleted only after its whole text is in memory, and the writer below
                ' recreates it in append mode, so until the loop ends the file holds only the
                ' lines written so far.
                System.IO.File.Delete(Filename)

                'Map Data Into Array 
                MyDataArray2 = MyData

                If MyDataArray2.Trim <> "" Then
                    MyDataArray2 = Split(CType(MyDataArray2, String), vbLf)
                End If
                MyData = ""

                Try
                    ' A failure to create the writer is swallowed; each later write then fails
                    ' inside its own Catch.
                    MyFileStreamWriter = New StreamWriter(Filename, True, System.Text.Encoding.Default)
                Catch ex As Exception
                End Try

                'iterate through lines to find matching line
                Dim I As Integer
                For I = 0 To MyDataArray2.Length - 1
                    'map the line to a new array of data items
                    Dim MyDataArray3() As Object = Split(MyDataArray2(I), "~ö~")
                    Dim J As Integer
                    For J = 0 To 0

                        ' A line is dropped when its first field parses to exactly the timestamp
                        ' of the selected row, so every entry with that date and time is removed
                        ' together. Every other dated line is written back as five trimmed fields,
                        ' each followed by the delimiter; a line without a date is kept as it was.
                        If Not IsDate(MyDataArray3(J).Trim) Then
                            ' Blank lines are not written back, and the carriage return is trimmed
                            ' because WriteLine adds its own line ending.
                            If CType(MyDataArray2(I), String).Trim <> "" Then
                                Try
                                    MyFileStreamWriter.WriteLine(CType(MyDataArray2(I), String).TrimEnd(ControlChars.Cr))
                                Catch ex As Exception
                                End Try
                            End If
                        ElseIf CType(MyDataArray3(J).Trim, DateTime) <> myDate Then
                            'Rebuild file
                            MyData = MyDataArray3(J).Trim & "~ö~" & MyDataArray3(J + 1).Trim & "~ö~" & MyDataArray3(J + 2).Trim & "~ö~" & MyDataArray3(J + 3).Trim & "~ö~" & MyDataArray3(J + 4).Trim & "~ö~"
                            Try
                                MyFileStreamWriter.WriteLine(MyData)
                            Catch ex As Exception
                            End Try
                        End If
                    Next
                Next
                ' The writer is closed here and again in Finally; the second close is the one that
                ' runs when an error leaves the loop early.
                MyFileStreamWriter.Close()
                MyFileStreamWriter.Dispose()
            End If

        Catch ex As Exception

        Finally

            If MyFileStreamWriter IsNot Nothing Then
                MyFileStreamWriter.Close()
                MyFileStreamWriter.Dispose()

            End If
        End Try
        ' Resets the selection and the page, then re-reads the grid from the files, so the deleted
        ' entries disappear.
        gridLogviewer.SelectedIndex = -1
        gridLogviewer.CurrentPageIndex = 0
        fp_PopulateGrid(0)

    End Sub

    ''' <summary>
    ''' Attributes are set in PreRender, so they are present on every response, postbacks included.
    ''' </summary>
    Protected Sub Page_PreRender(sender As Object, e As EventArgs) Handles Me.PreRender
        fp_AddControlAttributes()

    End Sub

    ''' <summary>
    ''' A plain row selection does nothing here; only a click flagged by gridLogviewer_ItemCommand
    ''' deletes. The flag is then cleared so that the next selection doesn't delete.
    ''' </summary>
    Protected Sub gridLogviewer_SelectedIndexChanged(sender As Object, e As EventArgs) Handles gridLogviewer.SelectedIndexChanged

        If ViewState("action") = "Delete" Then
            lp_DeleteRow()
            ViewState("action") = ""

        End If
    End Sub

    Protected Sub gridLogviewer_PreRender(sender As Object, e As EventArgs) Handles gridLogviewer.PreRender
        Call gp_SpanDataGridFooter(gridLogviewer)
    End Sub

    ''' <summary>
    ''' Rebinds on the current page, reading the files again so new entries appear; the page resets
    ''' only when HiddenField1 holds "True".
    ''' </summary>
    Protected Sub cmdRefresh_Click(sender As Object, e As ImageClickEventArgs) Handles cmdRefresh.Click
        fp_PopulateGrid()
    End Sub

    Protected Sub lnkRefresh_Click(sender As Object, e As EventArgs) Handles lnkRefresh.Click
        fp_PopulateGrid()
    End Sub

    ''' <summary>
    ''' Header, footer and pager items are skipped. The delete cell (index 7) follows the delete
    ''' permission, and the status image is chosen from the action text in cell 4, compared in upper
    ''' case; actions such as "Started", "Stopped" or "Voided" get no image set here.
    ''' </summary>
    Protected Sub gridLogviewer_ItemDataBound(sender As Object, e As DataGridItemEventArgs) Handles gridLogviewer.ItemDataBound

        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.EditItem Or e.Item.ItemType = ListItemType.SelectedItem Or e.Item.ItemType = ListItemType.AlternatingItem Then
            Dim iamgeDelete As System.Web.UI.WebControls.Image
            e.Item.Cells(7).Enabled = CType(Session.Item("giLV_AllowDelete"), Boolean)


            Dim action As String = e.Item.Cells(4).Text.ToUpper()

            If action = "NEW" Then
                iamgeDelete = CType(e.Item.FindControl("Status"), System.Web.UI.WebControls.Image)
                iamgeDelete.ImageUrl = "~/Images/Logviewer_add.png"
            ElseIf action = "MODIFY" Then
                iamgeDelete = CType(e.Item.FindControl("Status"), System.Web.UI.WebControls.Image)
                iamgeDelete.ImageUrl = "~/Images/Logviewer_edit1.png"
            ElseIf action = "BILL" Then
                iamgeDelete = CType(e.Item.FindControl("Status"), System.Web.UI.WebControls.Image)
                iamgeDelete.ImageUrl = "~/Images/Logviewer_Bill.png"
            ElseIf action = "DELETE" Then
                iamgeDelete = CType(e.Item.FindControl("Status"), System.Web.UI.WebControls.Image)
                iamgeDelete.ImageUrl = "~/Images/Logviewer_delete.png"
            ElseIf action = "REVERSE" Then
                iamgeDelete = CType(e.Item.FindControl("Status"), System.Web.UI.WebControls.Image)
                iamgeDelete.ImageUrl = "~/Images/reverse.png"
            ElseIf action = "LOGGED IN" Then
                iamgeDelete = CType(e.Item.FindControl("Status"), System.Web.UI.WebControls.Image)
                iamgeDelete.ImageUrl = "~/Images/Logged_in.png"
            ElseIf action = "LOGGED OUT" Then
                iamgeDelete = CType(e.Item.FindControl("Status"), System.Web.UI.WebControls.Image)
                iamgeDelete.ImageUrl = "~/Images/logged_out.png"
            End If
        End If
    End Sub


End Class
