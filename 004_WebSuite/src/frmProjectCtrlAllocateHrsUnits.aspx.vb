' Serves the page that allocates control hours and units. Each grid row ties an employee, employee
' group or vendor to a project, with either an activity and hours or an expense and units, plus
' optional start and end dates. Page_Load checks access and applies AllocateHrsAndUnitsSecurity.
' On first load it also fills the date dropdowns and the Session lookup tables ProjCtrl2Proj,
' ProjCtrl2EV, ProjCtrl2Act and ProjCtrl2Exp, which client autocomplete reads by key name. The
' save, update and delete handlers copy the form into Obj_ProjCtrl2 and call its record methods,
' and selecting a grid row loads that row into the form. Page_PreRender then builds a fresh
' Obj_ProjCtrl2, reloads and sorts the rows for the chosen project or employee, binds the grid and
' wires the list-window scripts.
Imports System.Data.SqlClient
Imports System.Web.UI.WebControls
Imports System.Drawing
Public Class ProjectCenter_frmprojCenterAllocateHrsUnits
    Inherits System.Web.UI.Page

    Protected WithEvents Head1 As Global.System.Web.UI.HtmlControls.HtmlHead
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents pannelTB As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents btnHelp As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkHelp As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents btnPrint As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkPrint As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents btnNew As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkNew As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmddelete As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkDelete As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents btnSave As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkSave As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdUpdate As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkUpdate As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents btnRefresh As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkRefresh As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents btnClose As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkClose As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents panelmain2 As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents lblStartDate As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblActivity As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtActivity As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lblEndDate As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblExpense As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblControlUnits As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtExpense As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lblControlHrs As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtControlHours As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtControlUnits As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents imgLstAct As Global.System.Web.UI.WebControls.Image
    Protected WithEvents imgLstExp As Global.System.Web.UI.WebControls.Image
    Protected WithEvents ddStartDay As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents ddStartMonth As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents ddStartYear As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents ddEndDay As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents ddEndMonth As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents ddEndYear As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents l As Global.System.Web.UI.WebControls.Label
    Protected WithEvents gridEmpControlData As Global.System.Web.UI.WebControls.DataGrid
    Protected WithEvents panelmain As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents lblProjectID As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtProject As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lblEmployeeID As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtEmployee As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents imgList As Global.System.Web.UI.WebControls.Image
    Protected WithEvents imglstEmp As Global.System.Web.UI.WebControls.Image
    Protected WithEvents lblViewBy As Global.System.Web.UI.WebControls.Label
    Protected WithEvents ddViewBy As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents chk_Vendor As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents lineid As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnMore As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnAllocateGrid As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents postback As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnEmployee As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnActivity As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnExpense As Global.System.Web.UI.WebControls.HiddenField

    ''' <summary>
    ''' Data object for allocation rows. Page_Load builds it so the click handlers can write through
    ''' it. Page_PreRender then replaces it with a new instance that reads the rows for the grid, so
    ''' the grid shows the effect of an insert, update or delete made earlier in the same request.
    ''' LineID must be set before UpdateRecord or DeleteRecord.
    ''' </summary>
    Private Obj_ProjCtrl2 As BQWS_EmployeeProjectData.EmployeeProjectData
#Region " Page Load handler "
    ''' <summary>
    ''' Runs on every request before any control event handler, so the security state and the data
    ''' object it prepares are ready for the save, update, delete and selection handlers.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        'Note: Libre le code utilisateur pour initialiser la page
        If Session("MainSecurity_AllocateHoursAndUnits") = False Then
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If

        ' ASP.NET creates a new page object for each request, so this field starts empty here and
        ' the data object is built on every load. The JET provider gets the MSAccess database type
        ' and any other provider gets SQL.
        If Obj_ProjCtrl2 Is Nothing Then
            If Session("gs_DataProvider").ToUpper = "JET" Then
                Obj_ProjCtrl2 = New BQWS_EmployeeProjectData.EmployeeProjectData(Session("cnGlobal"), BQENUMS.BQWS_DataBaseType.MSAccess)
            Else
                Obj_ProjCtrl2 = New BQWS_EmployeeProjectData.EmployeeProjectData(Session("cnGlobal"), BQENUMS.BQWS_DataBaseType.SQL)
            End If
        End If
        gp_AddGlobalClientVar(Page)
        ' The first-load steps depend on their order. AllocateHrsAndUnitsSecurity must run before
        ' fp_FillDataTable because it writes Session("Allocate_EmployeeControl"), which
        ' fp_FillDataTable reads. ControlAttributes must run after the date dropdowns are filled
        ' because it selects their placeholder items. fp_FillDataTable runs before ddViewBy has
        ' items, so ddViewBy.Text is still empty when it runs.
        If Not Page.IsPostBack Then
            'Import des dates dans les dropdowns
            gp_FillDateDropdowns(ddEndMonth, ddEndDay, ddEndYear, False)
            gp_FillDateDropdowns(ddStartMonth, ddStartDay, ddStartYear, False)
            AllocateHrsAndUnitsSecurity(Session("gs_UserID"))
            fp_FillDataTable()
            ControlAttributes()
            ' The two view modes are the custom project and employee labels, and later code
            ' compares ddViewBy.Text against these Session values to choose its branch. Project
            ' view is selected by default.
            ddViewBy.Items.Add(Session("gs_Project_CusLabels_0"))
            ddViewBy.Items.Add(Session("gs_Employee_CusLabels_0"))
            ddViewBy.SelectedValue = Session("gs_Project_CusLabels_0").ToString
            gp_SetDDmonthDDdayLocation(ddStartMonth, ddStartDay)
            gp_SetDDmonthDDdayLocation(ddEndMonth, ddEndDay)
            'Verify if the project selected in the project Control
            'Set the project name and id in case if it exists
            If Not IsNothing(Session("ProjectID_projcenter")) OrElse Session("ProjectID_projcenter") <> "" Then
                ' Carries over the project chosen in the project center, so the grid in
                ' Page_PreRender starts filtered to that project.
                txtProject.Text = Session("ProjectID_projcenter").ToString
            End If
        Else
            ' The hidden field is set to 1 on every postback and keeps its initial value on the
            ' first render.
            postback.Value = 1
        End If
        ' Labels are rebuilt on every request from the custom terms in Session, so a renamed term
        ' takes effect without restarting the page.
        lblActivity.Text = Session("Activity_CustomLabel") & " ID:"
        lblEmployeeID.Text = Session("gs_Employee_CusLabels_0") & " ID:"
        lblProjectID.Text = Session("gs_Project_CusLabels_0") & " ID:"
        lblExpense.Text = Session("EC_CustomLabel") & " ID:"

        'Changing the Header Text of the grid according to the Custom Lables
        With gridEmpControlData
            ' These column positions must stay in step with the cell indexes read in
            ' grdEmpControlData_SelectedIndexChanged: column 2 is the employee, 3 the project, 4
            ' the activity or expense ID and 5 the hours or units.
            .Columns(2).HeaderText = Session("gs_Employee_CusLabels_0") & " ID"
            .Columns(3).HeaderText = Session("gs_Project_CusLabels_0") & " ID"
            .Columns(4).HeaderText = "ID"
            .Columns(5).HeaderText = "Units"
            .Columns(6).HeaderText = " " & Session("EC_CustomLabel")
        End With
        'init the session variable
        Session("ViewbyReturn") = ddViewBy.Text
        'Make the Cursor On the corresponding textBox
        If ddViewBy.Text = Session("gs_Project_CusLabels_0") Then
            txtProject.Focus()
        ElseIf ddViewBy.Text = Session("gs_Employee_CusLabels_0") Then
            txtEmployee.Focus()
        End If
    End Sub
#End Region
#Region " btnSave Click handler "
    ''' <summary>
    ''' Inserts one allocation row from the form. It needs both an employee and a project. A date is
    ''' sent as an empty string when any of its three dropdowns still shows a placeholder.
    ''' </summary>
    Protected Sub btnSave_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnSave.Click

        Dim strDefaultStartDate As String
        Dim strDefaultEndDate As String
        ' Returns silently, with no alert, when either required ID is blank. Whitespace is not
        ' trimmed here, unlike in cmdUpdate_Click.
        If txtEmployee.Text = "" Or txtProject.Text = "" Then
            Exit Sub
        End If

        ' A single placeholder blanks the whole date. For example, a real day and year with month
        ' still at "MM" gives an empty start date, which means no start date at all.
        If ddStartMonth.SelectedItem.Text = "MM" Or ddStartDay.SelectedItem.Text = "DD" Or ddStartYear.SelectedItem.Text = "YYYY" Then
            strDefaultStartDate = ""
        Else

            ' The arguments go in day, month, year order. Reordering them would swap the day and
            ' month fields.
            strDefaultStartDate = gf_ConvertDateToString(ddStartDay.SelectedValue, ddStartMonth.SelectedValue, ddStartYear.SelectedValue)
        End If
        If ddEndMonth.SelectedItem.Text = "MM" Or ddEndDay.SelectedItem.Text = "DD" Or ddEndYear.SelectedItem.Text = "YYYY" Then
            strDefaultEndDate = ""
        Else
            strDefaultEndDate = gf_ConvertDateToString(ddEndDay.SelectedValue, ddEndMonth.SelectedValue, ddEndYear.SelectedValue)
        End If
        Obj_ProjCtrl2.EmployeeID = txtEmployee.Text
        Obj_ProjCtrl2.ProjectID = txtProject.Text
        Obj_ProjCtrl2.ExpenseID = txtExpense.Text
        Obj_ProjCtrl2.ActivityID = txtActivity.Text
        Obj_ProjCtrl2.StartDate = strDefaultStartDate
        Obj_ProjCtrl2.EndDate = strDefaultEndDate
        If txtEmployee.Text <> "" Then
            ' Group flags use -1 for a group and 0 otherwise. The hidden fields are compared with
            ' the "IsGroup" marker that group rows carry in the lookup lists built by
            ' fp_GetEmpVenWithGroups. When the matching textbox is empty, the flag is not assigned
            ' at all.
            If hdnEmployee.Value.Trim = "IsGroup" Then
                Obj_ProjCtrl2.IsEmpGroup = -1
            Else
                Obj_ProjCtrl2.IsEmpGroup = 0
            End If
        End If
        If txtActivity.Text <> "" Then
            If hdnActivity.Value.Trim = "IsGroup" Then
                Obj_ProjCtrl2.IsGroup = -1
            Else
                Obj_ProjCtrl2.IsGroup = 0
            End If
        End If
        If txtExpense.Text <> "" Then
            If hdnExpense.Value.Trim = "IsGroup" Then
                Obj_ProjCtrl2.IsExpGroup = -1
            Else
                Obj_ProjCtrl2.IsExpGroup = 0
            End If
        End If
        ' Hours and units are only assigned when typed. A blank entry leaves the data object's own
        ' value in place, unlike the update path, which sends 0.0.
        If Not txtControlHours.Text.Trim.Equals(String.Empty) Then
            Obj_ProjCtrl2.ControlHours = txtControlHours.Text
        End If
        If Not txtControlUnits.Text.Trim.Equals(String.Empty) Then
            Obj_ProjCtrl2.ControlUnits = txtControlUnits.Text
        End If
        ' After a successful insert, Save is disabled so a second click cannot insert the same row
        ' again. New, or a project or employee change, turns it back on.
        If Obj_ProjCtrl2.InsertRecord() Then
            btnSave.Enabled = False
            lnkSave.Enabled = False
        End If
        ' The confirmation text from the data object is shown for success and failure alike.
        ' JavaScriptStringEncode escapes quotes and line breaks so the message cannot break out of
        ' the alert string literal.
        Page.ClientScript.RegisterStartupScript(Page.GetType(), "Alert1Message", "<script language=Javascript>alert('" & System.Web.HttpUtility.JavaScriptStringEncode(Convert.ToString(Obj_ProjCtrl2.ConfirmationMessage)) & "') </script>")
        ' Only the activity, expense, amount and group fields are cleared. The employee and
        ' project stay filled so another allocation for the same pair can be typed straight away.
        txtActivity.Text = String.Empty
        txtControlHours.Text = String.Empty
        txtControlUnits.Text = String.Empty
        txtExpense.Text = String.Empty
        hdnActivity.Value = String.Empty
        hdnExpense.Value = String.Empty
        hdnEmployee.Value = String.Empty
        ' The "New" event is logged whatever InsertRecord returned, using the project text, which
        ' is not cleared above.
        WriteToEventLogFile(Session("gs_UserID").ToString, "Project Control", "New", txtProject.Text)

    End Sub
    ''' <summary>
    ''' The image-button handler does not use its arguments, so the link version passes Nothing for
    ''' both.
    ''' </summary>
    Protected Sub lnkSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        btnSave_Click(Nothing, Nothing)
    End Sub
#End Region
#Region " btnClose Click handler "

    ''' <summary>
    ''' Drops the four lookup tables this page keeps in Session, then asks the client script
    ''' LogoutNavigator to leave the page.
    ''' </summary>
    Protected Sub btnClose_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnClose.Click
        Session.Remove("ProjCtrl2Proj")
        Session.Remove("ProjCtrl2EV")
        Session.Remove("ProjCtrl2Act")
        Session.Remove("ProjCtrl2Exp")
        If Not Obj_ProjCtrl2 Is Nothing Then
            Obj_ProjCtrl2 = Nothing
        End If
        Me.Page.Dispose()
        Me.MaintainScrollPositionOnPostBack = False
        Page.ClientScript.RegisterStartupScript(GetType(ProjectCenter_frmprojCenterAllocateHrsUnits), "Alert Message", "<script language=Javascript> LogoutNavigator(); </script>")
    End Sub
    ''' <summary>
    ''' Same steps as btnClose_Click, except that the scroll-position setting is not changed.
    ''' </summary>
    Protected Sub lnkClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkClose.Click
        Session.Remove("ProjCtrl2Proj")
        Session.Remove("ProjCtrl2EV")
        Session.Remove("ProjCtrl2Act")
        Session.Remove("ProjCtrl2Exp")
        If Not Obj_ProjCtrl2 Is Nothing Then
            Obj_ProjCtrl2 = Nothing
        End If
        Me.Page.Dispose()
        Page.ClientScript.RegisterStartupScript(GetType(ProjectCenter_frmprojCenterAllocateHrsUnits), "Alert Message", "<script language=Javascript> LogoutNavigator(); </script>")
    End Sub
#End Region
    ''' <summary>
    ''' Wires the client handlers and resets the dates. If formValidation returns false, the Save
    ''' postback is cancelled. Each date dropdown passes the IDs of its day, month and year trio to
    ''' validateDates2. All six dropdowns start on their placeholders, so a new entry has no dates
    ''' until the user picks them.
    ''' </summary>
    Private Sub ControlAttributes()

        btnHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/project_center_allocate_tab.htm','false')")
        lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/project_center_allocate_tab.htm','false')")
        btnSave.Attributes.Add("onclick", "javascript:return formValidation();")
        ddStartDay.Attributes.Add("onchange", "javascript:validateDates2('ddStartDay','ddStartMonth','ddStartYear')")
        ddStartMonth.Attributes.Add("onchange", "javascript:validateDates2('ddStartDay','ddStartMonth','ddStartYear')")
        ddStartYear.Attributes.Add("onchange", "javascript:validateDates2('ddStartDay','ddStartMonth','ddStartYear')")
        ddEndDay.Attributes.Add("onchange", "javascript:validateDates2('ddEndDay','ddEndMonth','ddEndYear')")
        ddEndMonth.Attributes.Add("onchange", "javascript:validateDates2('ddEndDay','ddEndMonth','ddEndYear')")
        ddEndYear.Attributes.Add("onchange", "javascript:validateDates2('ddEndDay','ddEndMonth','ddEndYear')")
        ddStartDay.SelectedValue = "DD"
        ddStartMonth.SelectedValue = "MM"
        ddStartYear.SelectedValue = "YYYY"
        ddEndDay.SelectedValue = "DD"
        ddEndMonth.SelectedValue = "MM"
        ddEndYear.SelectedValue = "YYYY"
    End Sub
#Region " gridEmpControlData (Grid) Change Index handler "
    ''' <summary>
    ''' Loads the clicked grid row into the form and switches the page to edit mode. Security is
    ''' applied again at the end because this handler enables Update and Delete, and that second
    ''' call disables them again for users without those rights.
    ''' </summary>
    Protected Sub grdEmployeeProjectData_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridEmpControlData.SelectedIndexChanged
        'Add App Securit every time I select an index
        AllocateHrsAndUnitsSecurity(Session("gs_UserID"))
        ' A DataGrid renders an empty cell as "&nbsp;", and that text means no start date.
        ' Otherwise the cell is parsed with CDate and its month, day and year numbers are
        ' selected. Setting SelectedValue throws if a dropdown has no item with that value.
        If Not IsDBNull(gridEmpControlData.SelectedItem.Cells(9).Text) AndAlso gridEmpControlData.SelectedItem.Cells(9).Text.Trim <> "&nbsp;" Then
            Dim dt As Date = CDate(gridEmpControlData.SelectedItem.Cells(9).Text)
            ddStartMonth.SelectedValue = dt.Month
            ddStartDay.SelectedValue = dt.Day
            ddStartYear.SelectedValue = dt.Year
        Else
            ddStartMonth.SelectedValue = "MM"
            ddStartDay.SelectedValue = "DD"
            ddStartYear.SelectedValue = "YYYY"
        End If
        ' Same parsing for the end date in cell 10: an empty cell puts the placeholders back.
        If Not IsDBNull(gridEmpControlData.SelectedItem.Cells(10).Text) AndAlso gridEmpControlData.SelectedItem.Cells(10).Text.Trim <> "&nbsp;" Then
            Dim dtEnd As Date = CDate(gridEmpControlData.SelectedItem.Cells(10).Text)
            ddEndMonth.SelectedValue = dtEnd.Month
            ddEndDay.SelectedValue = dtEnd.Day
            ddEndYear.SelectedValue = dtEnd.Year
        Else
            ddEndMonth.SelectedValue = "MM"
            ddEndDay.SelectedValue = "DD"
            ddEndYear.SelectedValue = "YYYY"
        End If
        ' The line ID kept in this hidden field is what cmdUpdate_Click and cmddelete_Click use to
        ' target the row. Both exit early while it is empty.
        lineid.Value = gridEmpControlData.SelectedItem.Cells(1).Text 'Line id
        txtEmployee.Text = gridEmpControlData.SelectedItem.Cells(2).Text  'Employee
        txtProject.Text = gridEmpControlData.SelectedItem.Cells(3).Text  'Project
        ' The row's checkbox decides the mode. Checked rows are expense rows, where cells 4 and 5
        ' hold the expense ID and units. Unchecked rows are activity rows, where the same cells
        ' hold the activity ID and hours. If the row has no such checkbox, the four fields are
        ' left as they were.
        Dim chk As CheckBox = CType(gridEmpControlData.SelectedItem.FindControl("chkIsExpense"), CheckBox)
        'Make Expense mode editable 
        If Not chk Is Nothing Then
            ' Only one side of the row can be edited. The activity and hours fields are emptied
            ' and made read-only so an update cannot send both an activity and an expense.
            If chk.Checked Then
                txtExpense.Text = gridEmpControlData.SelectedItem.Cells(4).Text 'Assign , Expense ID
                txtControlUnits.Text = gridEmpControlData.SelectedItem.Cells(5).Text 'Assign , Units
                'Make Activity mode  Not editable 
                txtActivity.Text = ""
                txtControlHours.Text = ""
                'Set the Readonly Atribute
                txtActivity.ReadOnly = True
                txtControlHours.ReadOnly = True
                txtExpense.ReadOnly = False
                txtControlUnits.ReadOnly = False
            Else
                ' The mirror case: the activity and hours become editable, and the expense and
                ' units are emptied and locked.
                txtActivity.Text = gridEmpControlData.SelectedItem.Cells(4).Text 'Assign , Activity
                txtControlHours.Text = gridEmpControlData.SelectedItem.Cells(5).Text 'Assign ,Hours
                'Make Expense mode  Not editable 
                txtExpense.Text = ""
                txtControlUnits.Text = ""
                'Set the Readonly Atribute
                txtActivity.ReadOnly = False
                txtControlHours.ReadOnly = False
                txtExpense.ReadOnly = True
                txtControlUnits.ReadOnly = True
            End If
        End If
        'Make the save button Not Enable
        btnSave.Enabled = False
        lnkSave.Enabled = False
        'Make the Update button Enable
        cmdUpdate.Enabled = True
        lnkUpdate.Enabled = True
        'Make the Delete button Enable
        cmddelete.Enabled = True
        lnkDelete.Enabled = True
        cmdUpdate.Visible = True
        lnkUpdate.Visible = True
        btnSave.Visible = False
        lnkSave.Visible = False
        'Add App Securit every time I select an index
        AllocateHrsAndUnitsSecurity(Session("gs_UserID"))
    End Sub
#End Region
    ''' <summary>
    ''' Builds the lookup tables the client autocomplete reads and stores them in Session under the
    ''' ProjCtrl2 keys. It is called once, on first load, after AllocateHrsAndUnitsSecurity.
    ''' Non-supervisors get the control-based tables and the supervisor gets the full active
    ''' project, activity and expense lists.
    ''' </summary>
    Private Sub fp_FillDataTable()

        Dim objDT As AJAXEngine.GetDataTables = Nothing
        If Session("gs_DataProvider").ToUpper = "JET" Then
            objDT = New AJAXEngine.GetDataTables(Session("cnGlobal"), BQENUMS.BQWS_DataBaseType.MSAccess)
        Else
            objDT = New AJAXEngine.GetDataTables(Session("cnGlobal"), BQENUMS.BQWS_DataBaseType.SQL)
        End If

        ' Lookup rows are shown as the ID and the name joined by " |. ".
        objDT.ProjectFieldNames = "ProjectID + ' |. ' + ProjectName"
        ' The employee branch reads the employee from Session("ProjIdSelecte"). On first load
        ' ddViewBy has no items yet, so its Text is empty and the project branch below runs,
        ' unless the employee label itself is empty.
        If ddViewBy.Text = Session("gs_Employee_CusLabels_0").ToString Then
            objDT.CurrentEmployeeID = Session("ProjIdSelecte").ToString.Trim
            Session("ProjCtrl2Proj") = objDT.GetDataTable(BQENUMS.BQWS_TableName.ControlProject, BQENUMS.BQWS_Status.Active, BQENUMS.BQWS_CallingPage.ProjectControl, "")
        Else
            ' A non-supervisor only sees the projects listed for their own user ID in the
            ' control-project table, with employee control skipped for that lookup.
            If Not Session("gs_UserID").ToUpper = "SUPERVISOR" Then
                objDT.ProjectFieldNames = "ProjectID + ' |. ' + ProjectName"
                objDT.CurrentEmployeeID = Session("gs_UserID").ToString
                objDT.SkipEmployeeControl = True
                Session("ProjCtrl2Proj") = objDT.GetDataTable(BQENUMS.BQWS_TableName.ControlProject, BQENUMS.BQWS_Status.Active, BQENUMS.BQWS_CallingPage.ProjectControl, "")
            Else
                ' The supervisor account gets every active project. This call uses the time-card
                ' calling context instead of the project-control one.
                Session("ProjCtrl2Proj") = objDT.GetDataTable(BQENUMS.BQWS_TableName.Projects, BQENUMS.BQWS_Status.Active, BQENUMS.BQWS_CallingPage.TimeCardPage, "")

            End If
        End If


        ' A missing ProjIdSelecte is replaced by an empty string, so the ToString calls that
        ' follow do not fail on Nothing.
        If Session("ProjIdSelecte") IsNot Nothing Then
            objDT.CurrentProjectID = Session("ProjIdSelecte").ToString.Trim
        Else
            Session("ProjIdSelecte") = String.Empty
        End If

        ' Project control is treated as on when gf_GetProjectCtrlItems returns any non-blank text
        ' for the selected project.
        If Not gf_GetProjectCtrlItems(1, Session("ProjIdSelecte").ToString.Trim, CType(Session("cnGlobal"), System.Data.OleDb.OleDbConnection)).Trim = "" Then
            objDT.ProjectControl = True
        Else
            objDT.ProjectControl = False
        End If
        objDT.GetAllEmployeeData = True
        txtExpense.Text = String.Empty
        txtActivity.Text = String.Empty
        txtEmployee.Text = String.Empty
        txtControlUnits.Text = String.Empty
        txtControlUnits.Text = String.Empty
        ' Save starts enabled here. AllocateHrsAndUnitsSecurity, which ran earlier, may have
        ' disabled it, and this line turns it back on.
        btnSave.Enabled = True
        lnkSave.Enabled = True
        ' Non-supervisors get control-based activity and expense lists limited to the selected
        ' project and the logged-in user.
        If Not Session("gs_UserID").ToUpper = "SUPERVISOR" Then
            objDT.CurrentProjectID = Session("ProjIdSelecte").ToString.Trim
            objDT.CurrentUserLoggedIn = Session("gs_UserID").ToString
            If Not Session("gs_UserID").ToUpper = "SUPERVISOR" Then
                ' When Allocate_EmployeeControl is False, which AllocateHrsAndUnitsSecurity sets
                ' from the seventh security setting, employee control is applied to these lookups.
                ' Otherwise SkipEmployeeControl keeps whatever value it already has.
                If Session("Allocate_EmployeeControl") = "False" Then
                    objDT.SkipEmployeeControl = False
                End If
            Else
                objDT.SkipEmployeeControl = True
            End If
            Session("ProjCtrl2Act") = objDT.GetDataTable(BQENUMS.BQWS_TableName.ControlActivity, BQENUMS.BQWS_Status.Active, BQENUMS.BQWS_CallingPage.ProjectControl, "")
            Session("ProjCtrl2Exp") = objDT.GetDataTable(BQENUMS.BQWS_TableName.ControlExpenses, BQENUMS.BQWS_Status.Active, BQENUMS.BQWS_CallingPage.ProjectControl, "")
            Session("ProjCtrl2EV") = fp_GetEmpVenWithGroups()
        Else
            ' The supervisor gets the full active activity and expense tables. The employee and
            ' vendor list comes from the same query for every user.
            Session("ProjCtrl2EV") = fp_GetEmpVenWithGroups()
            Session("ProjCtrl2Act") = objDT.GetDataTable(BQENUMS.BQWS_TableName.Activities, BQENUMS.BQWS_Status.Active, BQENUMS.BQWS_CallingPage.ProjectControl, "")
            Session("ProjCtrl2Exp") = objDT.GetDataTable(BQENUMS.BQWS_TableName.Expenses, BQENUMS.BQWS_Status.Active, BQENUMS.BQWS_CallingPage.ProjectControl, "")
        End If


    End Sub

    ''' <summary>
    ''' Runs after every event handler in the request, so the grid it binds reflects any insert,
    ''' update, delete, sort or selection change made earlier in the same request.
    ''' </summary>
    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        'Note: Libre le code utilisateur pour afficher la page
        If txtProject.Text <> "" Then
            ' Stores in Session whether project control is on for the entered project. With an
            ' empty project textbox, the previous value is kept.
            Session("UseProjectCtrl") = gf_IsProjectControlON(txtProject.Text.Trim, CType(Session("cnGlobal"), System.Data.OleDb.OleDbConnection))
        End If

        'Add an AutoComplete Function for the different javascript Lookup 
        txtEmployee.Attributes.Add("onkeyup", "javascript:GetItemsPC(this,event,'ProjCtrl2EV',true)")
        ' Each lookup textbox passes its Session key to GetItemsPC, and these keys must match the
        ' keys filled by fp_FillDataTable and the text-changed handlers. Browser autocomplete is
        ' switched off so its suggestions do not cover the page's own list.
        txtEmployee.Attributes.Add("autocomplete", "off")
        txtExpense.Attributes.Add("onkeyup", "javascript:GetItemsPC(this,event,'ProjCtrl2Exp',true)")
        txtExpense.Attributes.Add("autocomplete", "off")
        txtProject.Attributes.Add("onkeyup", "javascript:GetItemsPC(this,event,'ProjCtrl2Proj',true)")
        txtProject.Attributes.Add("autocomplete", "off")
        txtActivity.Attributes.Add("onkeyup", "javascript:GetItemsPC(this,event,'ProjCtrl2Act',true)")
        txtActivity.Attributes.Add("autocomplete", "off")
        ' The hours and units boxes are checked as the user types by IsNumeric2, and RatesEdited
        ' runs when they lose focus.
        txtControlHours.Attributes.Add("onkeyup", "javascript:return IsNumeric2(this)")
        txtControlUnits.Attributes.Add("onkeyup", "javascript:return IsNumeric2(this)")
        txtControlHours.Attributes.Add("onblur", "javascript:RatesEdited('txtControlHours');")
        txtControlUnits.Attributes.Add("onblur", "javascript:RatesEdited('txtControlUnits');")

        ' A fresh data object is built here, so the rows read below carry no ID, date or amount
        ' values left over from a save or update handler.
        If Session("gs_DataProvider").ToUpper = "JET" Then
            Obj_ProjCtrl2 = New BQWS_EmployeeProjectData.EmployeeProjectData(Session("cnGlobal"), BQENUMS.BQWS_DataBaseType.MSAccess)
        Else
            Obj_ProjCtrl2 = New BQWS_EmployeeProjectData.EmployeeProjectData(Session("cnGlobal"), BQENUMS.BQWS_DataBaseType.SQL)
        End If

        ' Project view filters the rows by the project textbox and employee view by the employee
        ' textbox. With any other view text, no filter is set.
        If ddViewBy.Text = Session("gs_Project_CusLabels_0").ToString Then
            Obj_ProjCtrl2.ProjectID = txtProject.Text

        ElseIf ddViewBy.Text = Session("gs_Employee_CusLabels_0").ToString Then
            Obj_ProjCtrl2.EmployeeID = txtEmployee.Text

        End If

        Dim objDT As DataTable
        objDT = Obj_ProjCtrl2.GetEmployeeProjectData
        ' PageSize is set to the row count so every row fits on one page. For example, 37 rows
        ' give a page size of 37. With zero rows, the existing page size is kept.
        If objDT.Rows.Count <> 0 Then
            gridEmpControlData.PageSize = objDT.Rows.Count
        End If

        ' Sorting defaults to the ID column. gridEmpControlData_SortCommand only stores a new
        ' expression in Session, and it takes effect when this method binds the grid.
        If Session("SortStr") = Nothing Then
            Session("SortStr") = "ID"
        End If
        Obj_ProjCtrl2.SortString = Session("SortStr").ToString
        Dim TempSortExression As String
        TempSortExression = Obj_ProjCtrl2.SortString
        ' Any error while sorting or binding is caught and ignored, and the grid is then not
        ' rebound with new data on this request.
        Try
            Dim dv As New DataView(objDT)
            dv.Sort = Obj_ProjCtrl2.SortString
            gridEmpControlData.DataSource = dv
            gridEmpControlData.DataBind()
        Catch ex As Exception
        End Try
        'Ajout du javascript pour la gestion de l'affichage des images 
        imgList.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/ListGlow.gif')")
        imgList.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/List.gif')")
        ' Default project-list window. Opening it sets hdn_doPostBackProject to 1, and the onfocus
        ' script below then posts txtProject back when focus returns to the box. That postback
        ' lets txtProject_TextChanged rebuild the lookups for the chosen project.
        imgList.Attributes.Add("OnClick", "javascript: var win1=window.open('../TimeExpense/frmList.aspx?txtBx=1&ReqObj=1&reqtextbxName=txtProject&EmpMNGR=True&status=1&CRul=False&flts=False','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');win1.focus();document.getElementById('hdn_doPostBackProject').value=1;")
        txtProject.Attributes.Add("onfocus", "if(document.getElementById('hdn_doPostBackProject').value==1) __doPostBack('txtProject','');")

        imglstEmp.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/ListGlow.gif')")
        imglstEmp.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/List.gif')")

        ' The employee list window asks for vendors too when the vendor box is checked, and for
        ' employees only otherwise. In both cases it passes the current project and
        ' project-control value read by the client helpers.
        If chk_Vendor.Checked = "True" Then
            imglstEmp.Attributes.Add("OnClick", "javascript: var win1=window.open('../TimeExpense/frmList.aspx?txtBx=2&ReqObj=1&reqtextbxName=txtEmployee&CRul=True&flts=False&FromPC=True&cPID='+returnValue('txtProject') + '&PC='+returnPCVal(),'List_Form','status=1,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');win1.focus();return false;")
        ElseIf chk_Vendor.Checked = "False" Then
            imglstEmp.Attributes.Add("OnClick", "javascript: var win1=window.open('../TimeExpense/frmList.aspx?txtBx=1&ReqObj=0&reqtextbxName=txtEmployee&CRul=True&flts=False&FromPC=True&cPID='+returnValue('txtProject') + '&PC='+returnPCVal(),'List_Form','status=1,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');win1.focus();return false;")
        End If
        imgLstAct.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/ListGlow.gif')")
        imgLstAct.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/List.gif')")
        imgLstExp.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/ListGlow.gif')")
        imgLstExp.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/List.gif')")
        ' Default expense-list window. The view-specific branches below overwrite it whenever the
        ' view text matches one of the two labels.
        imgLstExp.Attributes.Add("OnClick", "javascript: var win1=window.open('../TimeExpense/frmList.aspx?txtBx=4&ReqObj=&reqtextbxName=txtExpense&CRul=False&flts=True&FromPC=True&cPID='+returnValue('txtProject') + '&PC='+returnPCVal(),'List_Form','status=1,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');win1.focus();return false;")
        ' In project view the list windows depend on the user. The supervisor gets lists filtered
        ' by the entered employee and project. Other users get lists where SkipEmployeeControl
        ' follows the Allocate_EmployeeControl setting.
        If ddViewBy.Text = Session("gs_Project_CusLabels_0").ToString Then
            If Session("gs_UserID").ToUpper = "SUPERVISOR" Then
                imgLstAct.Attributes.Add("OnClick", "javascript: var win1=window.open('../TimeExpense/frmList.aspx?txtBx=3&ReqObj=&reqtextbxName=txtActivity&CRul=False&flts=False&FromPC=False&PC='+returnPCVal() + '&SkipEmployeeControl=True&cEID='+ returnValue('txtEmployee')+ '&cPID='+returnValue('txtProject') ,'List_Form','status=1,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');win1.focus();return false;")
                imgLstExp.Attributes.Add("OnClick", "javascript: var win1=window.open('../TimeExpense/frmList.aspx?txtBx=4&ReqObj=&reqtextbxName=txtExpense&CRul=False&flts=False&FromPC=False&PC='+returnPCVal() + '&SkipEmployeeControl=False&cEID='+ returnValue('txtEmployee')+ '&cPID='+returnValue('txtProject') ,'List_Form','status=1,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');win1.focus();return false;")
                '(txtBx)If =25 mean the list is for the site of Allocate hours and units List.aspx Has orverride pour allocate hours
                imgList.Attributes.Add("OnClick", "javascript: var win1=window.open('../TimeExpense/frmList.aspx?txtBx=25&ReqObj=1&reqtextbxName=txtProject&CRul=False&flts=False&FromPC=False&PC='+returnPCVal()+ '&cPID='+returnValue('txtProject'),'List_Form','status=1,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');win1.focus();document.getElementById('hdn_doPostBackProject').value=1;")
            ElseIf Session("Allocate_EmployeeControl") = "False" Then
                'If Employee Control for allocate project is set to false 
                imgLstExp.Attributes.Add("OnClick", "javascript: var win1=window.open('../TimeExpense/frmList.aspx?txtBx=4&ReqObj=&reqtextbxName=txtExpense&CRul=False&flts=False&FromPC=True&FromPC=True&SkipEmployeeControl=False&cPID='+returnValue('txtProject') + '&PC='+returnPCVal(),'List_Form','status=1,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');win1.focus();return false;")
                ' For non-supervisors without the employee-control right, the activity and expense
                ' lists are sent SkipEmployeeControl=False and filtered by the entered project.
                imgLstAct.Attributes.Add("OnClick", "javascript: var win1=window.open('../TimeExpense/frmList.aspx?txtBx=3&ReqObj=&reqtextbxName=txtActivity&CRul=False&flts=False&FromPC=True&FromPC=True&SkipEmployeeControl=False&cPID='+ returnValue('txtProject') + '&PC='+returnPCVal(),'List_Form','status=1,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');win1.focus();return false;")
                '(txtBx)If =25 mean that the list is for the project center module.
                imgList.Attributes.Add("OnClick", "javascript: var win1=window.open('../TimeExpense/frmList.aspx?txtBx=25&ReqObj=1&reqtextbxName=txtProject&CRul=False&flts=False&FromPC=False&SkipEmployeeControl=False&PC=False&cEID=" & Session("gs_UserID") & "' ,'List_Form','status=1,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');win1.focus(); document.getElementById('hdn_doPostBackProject').value=1;")
            Else
                imgLstExp.Attributes.Add("OnClick", "javascript: var win1=window.open('../TimeExpense/frmList.aspx?txtBx=4&ReqObj=&reqtextbxName=txtExpense&CRul=False&flts=False&FromPC=True&FromPC=True&SkipEmployeeControl=True&cPID='+returnValue('txtProject') + '&PC='+returnPCVal(),'List_Form','status=1,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');win1.focus();return false;")
                imgLstAct.Attributes.Add("OnClick", "javascript: var win1=window.open('../TimeExpense/frmList.aspx?txtBx=3&ReqObj=&reqtextbxName=txtActivity&CRul=False&flts=False&FromPC=True&FromPC=True&SkipEmployeeControl=True&cPID='+ returnValue('txtProject') + '&PC='+returnPCVal(),'List_Form','status=1,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');win1.focus();return false;")
                ' The user ID is written into the script text when the page renders, so this
                ' project list always opens for the logged-in user and not for the employee typed
                ' in the form.
                imgList.Attributes.Add("OnClick", "javascript: var win1=window.open('../TimeExpense/frmList.aspx?txtBx=25&ReqObj=1&reqtextbxName=txtProject&CRul=False&flts=False&FromPC=False&SkipEmployeeControl=True&PC=False&cEID=" & Session("gs_UserID") & "' ,'List_Form','status=1,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');win1.focus();document.getElementById('hdn_doPostBackProject').value=1;")
            End If
        ElseIf ddViewBy.Text = Session("gs_Employee_CusLabels_0").ToString Then
            ' In employee view, the supervisor's activity and expense lists filter on the entered
            ' employee. Other users' lists are fixed to their own user ID.
            If Session("gs_UserID").ToUpper = "SUPERVISOR" Then
                imgLstAct.Attributes.Add("OnClick", "javascript: var win1=window.open('../TimeExpense/frmList.aspx?txtBx=23&ReqObj=&reqtextbxName=txtActivity&CRul=False&flts=False&FromPC=False&PC=False&SkipEmployeeControl=True&cEID='+ returnValue('txtEmployee') ,'List_Form','status=1,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');win1.focus();return false;")
                imgLstExp.Attributes.Add("OnClick", "javascript: var win1=window.open('../TimeExpense/frmList.aspx?txtBx=4&ReqObj=&reqtextbxName=txtExpense&CRul=False&flts=False&FromPC=False&PC=False&SkipEmployeeControl=False&cEID='+ returnValue('txtEmployee') ,'List_Form','status=1,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');win1.focus();return false;")
                imgList.Attributes.Add("OnClick", "javascript: var win1=window.open('../TimeExpense/frmList.aspx?txtBx=25&ReqObj=1&reqtextbxName=txtProject&CRul=False&flts=False&FromPC=False&PC=False' ,'List_Form','status=1,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');win1.focus(); document.getElementById('hdn_doPostBackProject').value=1;")
            Else
                imgLstAct.Attributes.Add("OnClick", "javascript: var win1=window.open('../TimeExpense/frmList.aspx?txtBx=23&ReqObj=&reqtextbxName=txtActivity&CRul=False&flts=False&FromPC=True&SkipEmployeeControl=True&cEID=" & Session("gs_UserID") & "' + '&PC='+returnPCVal(),'List_Form','status=1,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');win1.focus();return false;")
                imgLstExp.Attributes.Add("OnClick", "javascript: var win1=window.open('../TimeExpense/frmList.aspx?txtBx=4&ReqObj=&reqtextbxName=txtExpense&CRul=False&flts=False&FromPC=True&FromPC=True&cEID=" & Session("gs_UserID") & "' + '&PC='+returnPCVal(),'List_Form','status=1,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');win1.focus();return false;")
                imgList.Attributes.Add("OnClick", "javascript: var win1=window.open('../TimeExpense/frmList.aspx?txtBx=25&ReqObj=1&reqtextbxName=txtProject&CRul=False&flts=False&FromPC=True&cEID=" & Session("gs_UserID") & "' ,'List_Form','status=1,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');win1.focus();document.getElementById('hdn_doPostBackProject').value=1;")
            End If
        End If
        ' The delete confirmation is attached only while a grid row is selected. Otherwise it is
        ' removed, so the attribute does not persist from an earlier request.
        If gridEmpControlData.SelectedIndex <> -1 Then

                lnkDelete.Attributes.Add("onclick", "javascript:return confirm('Are you sure you want to delete the selected record?');")
                cmddelete.Attributes.Add("onclick", "javascript:return confirm('Are you sure you want to delete the selected record?');")

        Else
            lnkDelete.Attributes.Remove("onclick")
            cmddelete.Attributes.Remove("onclick")
        End If
    End Sub
#Region " btnUpdate Click handler "
    ''' <summary>
    ''' Updates the row selected in the grid from the current form values and then shows the data
    ''' object's confirmation message.
    ''' </summary>
    Protected Sub cmdUpdate_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdUpdate.Click
        'If Id text box is empty , we don't have a record to update
        If lineid.Value.Length = 0 Then
            Exit Sub
        End If
        ' Unlike the save path, whitespace-only IDs count as blank here.
        If txtEmployee.Text.Trim.Equals(String.Empty) Or txtProject.Text.Trim.Equals(String.Empty) Then
            Exit Sub
        End If

        Obj_ProjCtrl2.EmployeeID = txtEmployee.Text
        Obj_ProjCtrl2.ProjectID = txtProject.Text
        Obj_ProjCtrl2.ExpenseID = txtExpense.Text
        Obj_ProjCtrl2.ActivityID = txtActivity.Text
        Obj_ProjCtrl2.LineID = lineid.Value
        ' A blank hours or units box is sent as 0.0, so clearing a field on update stores zero.
        ' IIf evaluates both branches, which is harmless here because both are plain values.
        Obj_ProjCtrl2.ControlHours = IIf(txtControlHours.Text <> "", txtControlHours.Text, 0.0)
        Obj_ProjCtrl2.ControlUnits = IIf(txtControlUnits.Text <> "", txtControlUnits.Text, 0.0)
        Dim strDefaultStartDate As String
        Dim strDefaultEndDate As String

        ' Date handling matches btnSave_Click: any placeholder gives an empty date, and otherwise
        ' the date is built in day, month, year order.
        If ddStartMonth.SelectedItem.Text = "MM" Or ddStartDay.SelectedItem.Text = "DD" Or ddStartYear.SelectedItem.Text = "YYYY" Then
            strDefaultStartDate = ""
        Else
            strDefaultStartDate = gf_ConvertDateToString(ddStartDay.SelectedValue, ddStartMonth.SelectedValue, ddStartYear.SelectedValue)
        End If
        If ddEndMonth.SelectedItem.Text = "MM" Or ddEndDay.SelectedItem.Text = "DD" Or ddEndYear.SelectedItem.Text = "YYYY" Then
            strDefaultEndDate = ""
        Else
            strDefaultEndDate = gf_ConvertDateToString(ddEndDay.SelectedValue, ddEndMonth.SelectedValue, ddEndYear.SelectedValue)
        End If
        Obj_ProjCtrl2.StartDate = strDefaultStartDate
        Obj_ProjCtrl2.EndDate = strDefaultEndDate
        ' Group flags are set with the same -1/0 rule as in btnSave_Click, and are only set when
        ' the matching textbox is filled.
        If txtEmployee.Text <> "" Then
            If hdnEmployee.Value.Trim = "IsGroup" Then
                Obj_ProjCtrl2.IsEmpGroup = -1
            Else
                Obj_ProjCtrl2.IsEmpGroup = 0
            End If
        End If
        If txtActivity.Text <> "" Then
            If hdnActivity.Value.Trim = "IsGroup" Then
                Obj_ProjCtrl2.IsGroup = -1
            Else
                Obj_ProjCtrl2.IsGroup = 0
            End If
        End If
        If txtExpense.Text <> "" Then
            If hdnExpense.Value.Trim = "IsGroup" Then
                Obj_ProjCtrl2.IsExpGroup = -1
            Else
                Obj_ProjCtrl2.IsExpGroup = 0
            End If
        End If
        ' On success the editable fields and the line ID are cleared. A second Update click then
        ' exits early until another row is selected.
        If Obj_ProjCtrl2.UpdateRecord() Then
            txtControlHours.Text = String.Empty
            txtControlUnits.Text = String.Empty
            txtActivity.Text = String.Empty
            txtExpense.Text = String.Empty
            lineid.Value = ""
        End If

        ' Shows the data object's confirmation message whether the update succeeded or not. The
        ' text is JavaScript-encoded before it goes into the alert.
        Page.ClientScript.RegisterStartupScript(Page.GetType(), "Alert1Message", "<script language=Javascript>alert('" & System.Web.HttpUtility.JavaScriptStringEncode(Convert.ToString(Obj_ProjCtrl2.ConfirmationMessage)) & "') </script>")
        ' Logs a "Modify" event whatever UpdateRecord returned, using the project text, which
        ' stays filled.
        WriteToEventLogFile(Session("gs_UserID").ToString, "Project Control", "Modify", txtProject.Text)
    End Sub
    Protected Sub lnkUpdate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkUpdate.Click
        cmdUpdate_Click(Nothing, Nothing)
    End Sub
#End Region
#Region " btnNew Click handler"

    ''' <summary>
    ''' Switches the page to insert mode. Update and Delete are disabled and hidden, Save is shown
    ''' and enabled, and the activity, expense and amount fields are emptied and made editable again
    ''' after row selection may have locked them.
    ''' </summary>
    Protected Sub btnNew_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnNew.Click
        cmdUpdate.Enabled = False
        lnkUpdate.Enabled = False
        txtActivity.ReadOnly = False
        txtControlHours.ReadOnly = False
        txtExpense.ReadOnly = False
        txtControlUnits.ReadOnly = False
        cmddelete.Enabled = False
        lnkDelete.Enabled = False
        txtActivity.Text = String.Empty
        txtControlHours.Text = String.Empty
        txtControlUnits.Text = String.Empty
        txtExpense.Text = String.Empty
        cmdUpdate.Visible = False
        lnkUpdate.Visible = False
        btnSave.Visible = True
        lnkSave.Visible = True
        btnSave.Enabled = True
        lnkSave.Enabled = True
    End Sub
    Protected Sub lnkNew_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkNew.Click
        btnNew_Click(Nothing, Nothing)
    End Sub
#End Region
#Region " btnDelete Click handler"

    ''' <summary>
    ''' Deletes the row whose line ID was kept when it was selected in the grid. The client confirm
    ''' added in Page_PreRender runs before this postback.
    ''' </summary>
    Protected Sub cmddelete_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmddelete.Click

        If lineid.Value.Length = 0 Then
            Exit Sub
        End If

        Obj_ProjCtrl2.LineID = lineid.Value

        ' After a successful delete, the entry fields are cleared and Update is disabled. The
        ' project text is kept, and the "Delete" event is logged with it whatever DeleteRecord
        ' returned.
        If Obj_ProjCtrl2.DeleteRecord() Then
            txtActivity.Text = String.Empty
            txtControlHours.Text = String.Empty
            txtControlUnits.Text = String.Empty
            txtEmployee.Text = String.Empty
            txtExpense.Text = String.Empty
            cmdUpdate.Enabled = False
            lnkUpdate.Enabled = False
        End If
        WriteToEventLogFile(Session("gs_UserID").ToString, "Project Control", "Delete", txtProject.Text)
    End Sub
    Protected Sub lnkDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkDelete.Click
        cmddelete_Click(Nothing, Nothing)
    End Sub
#End Region
#Region " txtProject Text Changed handler"
    ''' <summary>
    ''' In project view, a change of project rebuilds the activity, expense and employee lookups for
    ''' the new project. It also clears the other fields so that nothing chosen for the old project
    ''' is carried over.
    ''' </summary>
    Protected Sub txtProject_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtProject.TextChanged
        If ddViewBy.Text = Session("gs_Project_CusLabels_0").ToString Then
            Session("Viewby") = Session("gs_Project_CusLabels_0").ToString
            Dim objDT As AJAXEngine.GetDataTables = Nothing
            If Session("gs_DataProvider").ToUpper = "JET" Then
                objDT = New AJAXEngine.GetDataTables(Session("cnGlobal"), BQENUMS.BQWS_DataBaseType.MSAccess)
            Else
                objDT = New AJAXEngine.GetDataTables(Session("cnGlobal"), BQENUMS.BQWS_DataBaseType.SQL)
            End If
            objDT.CurrentProjectID = txtProject.Text.Trim
            ' Project control is on for the new project when gf_GetProjectCtrlItems returns
            ' non-blank text. The result is also kept in Session("UseProjectCtrl").
            If Not gf_GetProjectCtrlItems(1, txtProject.Text.Trim, CType(Session("cnGlobal"), System.Data.OleDb.OleDbConnection)).Trim = "" Then
                objDT.ProjectControl = True
                Session("UseProjectCtrl") = True
            Else
                objDT.ProjectControl = False
                Session("UseProjectCtrl") = False
            End If
            objDT.GetAllEmployeeData = True
            txtExpense.Text = String.Empty
            txtActivity.Text = String.Empty
            txtEmployee.Text = String.Empty
            txtControlUnits.Text = String.Empty
            txtControlHours.Text = String.Empty
            ' Save follows the add-new right that AllocateHrsAndUnitsSecurity stored in ViewState.
            ' If that value was never set, the comparison is false and Save stays disabled.
            If Me.ViewState("AllowAddNew") = True Then
                btnSave.Enabled = True
                lnkSave.Enabled = True
            Else
                btnSave.Enabled = False
                lnkSave.Enabled = False
            End If
            ' fp_GetEmpVenWithGroups reads txtProject, so the employee list is now limited to the
            ' employees controlled on the new project, if that project has any.
            Session("ProjCtrl2EV") = fp_GetEmpVenWithGroups()
            ' Non-supervisors get control-based activity and expense lists for the new project.
            ' The supervisor gets the full active lists.
            If Not Session("gs_UserID").ToUpper = "SUPERVISOR" Then
                objDT.CurrentProjectID = txtProject.Text.Trim
                objDT.CurrentUserLoggedIn = Session("gs_UserID").ToString
                If Not Session("gs_UserID").ToUpper = "SUPERVISOR" Then
                    If Session("Allocate_EmployeeControl") = "False" Then
                        objDT.SkipEmployeeControl = False
                    End If
                Else
                    objDT.SkipEmployeeControl = True
                End If
                Session("ProjCtrl2Act") = objDT.GetDataTable(BQENUMS.BQWS_TableName.ControlActivity, BQENUMS.BQWS_Status.Active, BQENUMS.BQWS_CallingPage.ProjectControl, "")
                Session("ProjCtrl2Exp") = objDT.GetDataTable(BQENUMS.BQWS_TableName.ControlExpenses, BQENUMS.BQWS_Status.Active, BQENUMS.BQWS_CallingPage.ProjectControl, "")
            Else
                Session("ProjCtrl2EV") = fp_GetEmpVenWithGroups()
                Session("ProjCtrl2Act") = objDT.GetDataTable(BQENUMS.BQWS_TableName.Activities, BQENUMS.BQWS_Status.Active, BQENUMS.BQWS_CallingPage.ProjectControl, "")
                Session("ProjCtrl2Exp") = objDT.GetDataTable(BQENUMS.BQWS_TableName.Expenses, BQENUMS.BQWS_Status.Active, BQENUMS.BQWS_CallingPage.ProjectControl, "")
            End If
        End If
        txtEmployee.Focus()
    End Sub
#End Region
#Region " cdgEmpControlDataGrid (Grid) Sort Command handler "

    ''' <summary>
    ''' Only records the chosen sort expression. Page_PreRender applies it when it rebinds the grid
    ''' later in the same request.
    ''' </summary>
    Protected Sub gridEmpControlData_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles gridEmpControlData.SortCommand
        Session("SortStr") = e.SortExpression.ToString()
    End Sub
#End Region
#Region " ddViewBy_SelectedIndexChanged "

    ''' <summary>
    ''' A change of view mode reruns the matching text-changed handler, so the lookups and cleared
    ''' fields fit the new mode.
    ''' </summary>
    Protected Sub ddViewBy_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddViewBy.SelectedIndexChanged
        If ddViewBy.Text = Session("gs_Employee_CusLabels_0") Then
            Call txtEmployee_TextChanged(Nothing, Nothing)
        ElseIf ddViewBy.Text = Session("gs_Project_CusLabels_0") Then
            Call txtProject_TextChanged(Nothing, Nothing)
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Reads this user's allocate-page permissions into seven flags and applies them to the page.
    ''' The supervisor account gets every right. For other users, flags only take effect when
    ''' Session("gb_SecurityOn") is True.
    ''' </summary>
    Private Sub AllocateHrsAndUnitsSecurity(ByVal UID As String)
        Dim Way As Short
        Dim i As Short
        Dim b(6) As Byte
        Dim stSecurity As String
        ' Every flag starts as 1, so a setting missing from the stored string counts as allowed.
        For i = 0 To b.Length - 1
            b(i) = "1"
        Next

        ' The supervisor skips the stored settings: add-new is allowed and employee control is
        ' marked on.
        If Session("gs_UserID").ToUpper = "SUPERVISOR" Then
            b(0) = 1
            b(1) = 1
            b(2) = 1
            b(3) = 1
            b(4) = 1
            b(5) = 1
            b(6) = 1
            Me.ViewState("AllowAddNew") = True
            Session("Allocate_EmployeeControl") = True
        Else
            stSecurity = gf_GetSecuritySettings(54, UID, Session("cnGlobal"), True, False)
            ' An empty slot between pipes counts as allowed. Replace does not match overlapping
            ' text, so "|||" becomes "|1||" after one pass and "|1|1|" after the second. That is
            ' why the call is repeated.
            stSecurity = stSecurity.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
            Try
                ' When the string starts with a pipe, the first and last characters are dropped.
                ' For example, "|1|0|1|" becomes "1|0|1".
                If Left(stSecurity, 1) = "|" Then
                    stSecurity = Mid(stSecurity, 2, stSecurity.Length - 2)
                End If
                ' Only the even positions, which hold the flag digits, are read. For example,
                ' "1|0|1" gives b(0)=1, b(1)=0 and b(2)=1. Any setting past the seventh throws
                ' inside the inner Try and is ignored.
                For i = 0 To (Len(Trim(stSecurity)) - 1) Step 2
                    Try
                        b(Way) = "1"
                    Catch
                    End Try
                    Try
                        b(Way) = stSecurity.Substring(i, 1)
                    Catch
                    End Try
                    Way = Way + 1
                Next
            Catch ex As Exception
            End Try

            ' The flags are only enforced when security is switched on. With security off, a
            ' non-supervisor gets no AllowAddNew or Allocate_EmployeeControl value from this
            ' method.
            If Session("gb_SecurityOn") = True Then
                ' The first flag controls access to the whole page: 0 ends the response with the
                ' permission message.
                If b(0) = 0 Then
                    Response.Write(gs_SecurityPermissionMessage)
                    Response.End()
                End If
                ' Without the add right, New and Save are disabled and AllowAddNew is stored as
                ' False, which the text-changed handlers check before they enable Save again.
                If b(1) = 0 Then
                    btnNew.Enabled = False
                    lnkNew.Enabled = False
                    btnSave.Enabled = False
                    lnkSave.Enabled = False
                    Me.ViewState("AllowAddNew") = False
                End If
                If b(2) = 0 Then
                    cmdUpdate.Enabled = False
                    lnkUpdate.Enabled = False
                End If
                If b(3) = 0 Then
                    cmddelete.Enabled = False
                    lnkDelete.Enabled = False
                End If
                If b(4) = 0 Then
                    btnPrint.Enabled = False
                    lnkPrint.Enabled = False
                End If
                If b(5) = 0 Then
                    'Con enable donc je peux l'utiliser pour la methode special case
                End If
                ' The seventh flag becomes Session("Allocate_EmployeeControl"), which decides
                ' whether the activity and expense lookups and list windows apply employee
                ' control.
                If b(6) = 0 Then
                    Session("Allocate_EmployeeControl") = False
                Else
                    Session("Allocate_EmployeeControl") = True
                End If
            End If
        End If
    End Sub

#Region " chk_Vendor Check Changed handler"
    ''' <summary>
    ''' Rebuilds only the employee and vendor lookup, because fp_GetEmpVenWithGroups includes or
    ''' leaves out vendors depending on this checkbox.
    ''' </summary>
    Protected Sub chk_Vendor_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chk_Vendor.CheckedChanged
        Dim objDT As AJAXEngine.GetDataTables = Nothing
        If Session("gs_DataProvider").ToUpper = "JET" Then
            objDT = New AJAXEngine.GetDataTables(Session("cnGlobal"), BQENUMS.BQWS_DataBaseType.MSAccess)
        Else
            objDT = New AJAXEngine.GetDataTables(Session("cnGlobal"), BQENUMS.BQWS_DataBaseType.SQL)
        End If
        Session("ProjCtrl2EV") = fp_GetEmpVenWithGroups()

    End Sub
    ''' <summary>
    ''' Builds the employee lookup table. Each row is a single ID column holding "EmployeeID |.
    ''' First Last |. EMP" or "|. VEN", with a union of groups shown as "EGID |. EGName |. IsGroup".
    ''' Vendors and vendor groups are only included when the vendor box is checked. For any provider
    ''' other than JET or SQL the command stays empty.
    ''' </summary>
    Private Function fp_GetEmpVenWithGroups() As DataTable

        Dim sqlCommand As String = String.Empty
        Dim stControlCount As String = ""
        Dim blProjectControl As Boolean
        Dim stSubWhere As String = ""

        blProjectControl = gf_IsProjectControlON(txtProject.Text.Trim, CType(Session("cnGlobal"), System.Data.OleDb.OleDbConnection))
        ' The control count is only queried when a project is entered and project control is on
        ' for it. Otherwise it is 0, which means no employee filter.
        If Not txtProject.Text.Trim = String.Empty And blProjectControl Then
            ' Apostrophes in the project ID are doubled so the value stays inside its SQL string
            ' literal.
            stControlCount = gf_ExecuteQueryScalar("SELECT Count(*) FROM ProjectControl WHERE ControlType= 1 AND ProjectID ='" & txtProject.Text.Trim.Replace("'", "''") & "'", Session("cnGlobal"))
        Else
            stControlCount = 0
        End If

        If chk_Vendor.Checked = "True" Then
            If UCase(Session("gs_DataProvider")) = "JET" Then
                'In case we need to narrow to only employe 
                sqlCommand = "SELECT EmployeeID + ' |. ' +iif(isnull(EmpFName),''," & _
                "EmpFName) + ' ' + iif(isnull(EmpLName),''," & _
                "EmpLName) + ' |. ' + IIf(Employee.IsSub=-1,'VEN','EMP') as ID FROM Employee WHERE ((Status = 'Active' ))"
                ' When the project has controlled employees, for example a count of "3", only the
                ' employees listed in ProjectControl with ControlType 1 for that project are kept.
                ' A count of "0" keeps every active employee.
                If stControlCount <> "0" Then
                    sqlCommand = sqlCommand & " AND EmployeeID IN("
                    sqlCommand = sqlCommand & " SELECT ControlID FROM ProjectControl WHERE ControlType= 1 AND ProjectID='" & txtProject.Text.Trim.Replace("'", "''") & "'"
                    sqlCommand = sqlCommand & ") "
                End If
                ' Groups are added by UNION and are not filtered by project control. With the
                ' vendor box checked, vendor groups are included too.
                sqlCommand = sqlCommand & "  UNION SELECT   EGID + ' |. ' + EGName  + ' |. ' + " & _
                "'IsGroup' AS ID FROM EmployeeGroup    "
            Else
                If UCase(Session("gs_DataProvider")) = "SQL" Then
                    'In case we need to narrow to only employe 
                    sqlCommand = "SELECT EmployeeID + ' |. ' + ISNULL(EmpFName,'') + ' '" & _
                    " + ISNULL(EmpLName,'') + ' |. ' + (CASE WHEN (Employee.IsSub=-1)" & _
                    " THEN 'VEN' ELSE 'EMP' END) as ID FROM Employee WHERE ((Status = 'Active' ))"
                    If stControlCount <> "0" Then
                        sqlCommand = sqlCommand & " AND EmployeeID IN("
                        sqlCommand = sqlCommand & " SELECT ControlID FROM ProjectControl WHERE ControlType= 1 AND ProjectID='" & txtProject.Text.Trim.Replace("'", "''") & "'"
                        sqlCommand = sqlCommand & ") "
                    End If
                    sqlCommand = sqlCommand & "  UNION SELECT   EGID + ' |. ' + EGName  + ' |. ' + " & _
                    "'IsGroup' AS ID FROM EmployeeGroup    "
                End If
            End If

        ElseIf chk_Vendor.Checked = "False" Then
            ' With the vendor box unchecked, rows where IsSub is -1 are left out, and so are
            ' groups marked as vendor groups.
            If UCase(Session("gs_DataProvider")) = "JET" Then
                'In case we need to narrow to only employe 
                sqlCommand = "SELECT EmployeeID + ' |. ' +iif(isnull(EmpFName),''," & _
                "EmpFName) + ' ' + iif(isnull(EmpLName),''," & _
                "EmpLName) + ' |. ' + IIf(Employee.IsSub=-1,'VEN','EMP') as ID FROM Employee WHERE ((Status = 'Active' AND IsSub <> -1)) "
                If stControlCount <> "0" Then
                    sqlCommand = sqlCommand & " AND EmployeeID IN("
                    sqlCommand = sqlCommand & " SELECT ControlID FROM ProjectControl WHERE ControlType= 1 AND ProjectID='" & txtProject.Text.Trim.Replace("'", "''") & "'"
                    sqlCommand = sqlCommand & ") "
                End If
                sqlCommand = sqlCommand & " UNION SELECT   EGID + ' |. ' + EGName  + ' |. ' + " & _
                "'IsGroup' AS ID FROM EmployeeGroup WHERE IsVendorGroup <> -1   "
            Else
                ' The SQL Server version of the same query uses ISNULL and CASE instead of
                ' Access's isnull and IIf, so the missing-name handling and the EMP/VEN tag match.
                If UCase(Session("gs_DataProvider")) = "SQL" Then


                    'In case we need to narrow to only employeeData 
                    sqlCommand = "SELECT EmployeeID + ' |. ' + ISNULL(EmpFName,'') + ' '" & _
                    " + ISNULL(EmpLName,'')  + ' |. ' + (CASE WHEN (Employee.IsSub=-1)" & _
                    " THEN 'VEN' ELSE 'EMP' END) as ID FROM Employee WHERE" & _
                    " ((Status = 'Active' AND IsSub <> -1)) "
                    If stControlCount <> "0" Then
                        sqlCommand = sqlCommand & " AND EmployeeID IN("
                        sqlCommand = sqlCommand & " SELECT ControlID FROM ProjectControl WHERE ControlType= 1 AND ProjectID='" & txtProject.Text.Trim.Replace("'", "''") & "'"
                        sqlCommand = sqlCommand & ") "
                    End If
                    sqlCommand = sqlCommand & " UNION SELECT   EGID + ' |. ' + EGName  + ' |. ' + " & _
                    "'IsGroup' AS ID FROM EmployeeGroup WHERE IsVendorGroup <> -1   "
                End If
            End If
        End If

        ' The query runs on the shared OleDb connection from Session, with the row limit taken
        ' from Session("MaximumRecords").
        Return gf_GetDataTable(CType(Session("cnGlobal"), System.Data.OleDb.OleDbConnection), sqlCommand, 0, 10, CInt(Session("MaximumRecords")), True)

    End Function
#End Region

#Region " txtEmployee Text Changed handler"
    ''' <summary>
    ''' In employee view, a change of employee rebuilds the project, activity, expense and employee
    ''' lookups and clears the other fields. For non-supervisors, the project lookup is keyed to the
    ''' logged-in user and not to the entered employee.
    ''' </summary>
    Protected Sub txtEmployee_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtEmployee.TextChanged
        If ddViewBy.Text = Session("gs_Employee_CusLabels_0") Then
            Dim objDT As AJAXEngine.GetDataTables = Nothing
            If Session("gs_DataProvider").ToUpper = "JET" Then
                objDT = New AJAXEngine.GetDataTables(Session("cnGlobal"), BQENUMS.BQWS_DataBaseType.MSAccess)
            Else
                objDT = New AJAXEngine.GetDataTables(Session("cnGlobal"), BQENUMS.BQWS_DataBaseType.SQL)
            End If

            objDT.ProjectFieldNames = "ProjectID + ' |. ' + ProjectName"
            objDT.CurrentEmployeeID = txtEmployee.Text.Trim
            objDT.SkipEmployeeControl = True
            objDT.GetAllEmployeeData = True
            txtExpense.Text = String.Empty
            txtActivity.Text = String.Empty
            txtProject.Text = String.Empty
            txtControlUnits.Text = String.Empty
            txtControlHours.Text = String.Empty
            ' Save follows the add-new right that AllocateHrsAndUnitsSecurity stored in ViewState,
            ' in the same way as in txtProject_TextChanged.
            If Me.ViewState("AllowAddNew") = True Then
                btnSave.Enabled = True
                lnkSave.Enabled = True
            Else
                btnSave.Enabled = False
                lnkSave.Enabled = False
            End If
            Session("ProjCtrl2EV") = fp_GetEmpVenWithGroups()
            ' Non-supervisors get the control-project list for their own user ID. The supervisor
            ' gets every active project in the time-card context.
            If Not Session("gs_UserID").ToUpper = "SUPERVISOR" Then
                objDT.ProjectFieldNames = "ProjectID + ' |. ' + ProjectName"
                objDT.CurrentEmployeeID = Session("gs_UserID").ToString
                objDT.SkipEmployeeControl = True
                Session("ProjCtrl2Proj") = objDT.GetDataTable(BQENUMS.BQWS_TableName.ControlProject, BQENUMS.BQWS_Status.Active, BQENUMS.BQWS_CallingPage.ProjectControl, "")
            Else
                Session("ProjCtrl2Proj") = objDT.GetDataTable(BQENUMS.BQWS_TableName.Projects, BQENUMS.BQWS_Status.Active, BQENUMS.BQWS_CallingPage.TimeCardPage, "")
            End If
            objDT.CurrentProjectID = txtEmployee.Text.Trim
            If Not Session("gs_UserID").ToUpper = "SUPERVISOR" Then
                objDT.CurrentProjectID = Session("gs_UserID").ToString
                If Session("Allocate_EmployeeControl") = "False" Then
                    objDT.SkipEmployeeControl = False
                End If
            Else
                objDT.SkipEmployeeControl = True
            End If
            Session("ProjCtrl2Act") = objDT.GetDataTable(BQENUMS.BQWS_TableName.ControlActivity, BQENUMS.BQWS_Status.Active, BQENUMS.BQWS_CallingPage.ProjectControl, "")
            Session("ProjCtrl2Exp") = objDT.GetDataTable(BQENUMS.BQWS_TableName.ControlExpenses, BQENUMS.BQWS_Status.Active, BQENUMS.BQWS_CallingPage.ProjectControl, "")
        End If
    End Sub
#End Region
#Region " btnPrint Clicked handler "

    ''' <summary>
    ''' Opens the report that matches the view mode. If the view text matches neither label, no
    ''' report opens.
    ''' </summary>
    Protected Sub btnPrint_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnPrint.Click
        If ddViewBy.Text = Session("gs_Project_CusLabels_0") Then
            gp_OpenReport("AllocateProject", Session, Page, True, False)
        ElseIf ddViewBy.Text = Session("gs_Employee_CusLabels_0") Then
            gp_OpenReport("AllocateEmployee", Session, Page, True, False)
        End If

    End Sub

#End Region
#Region " lnkPrint Clicked handler "

    ''' <summary>
    ''' Same report choice as btnPrint_Click, for the link-button version.
    ''' </summary>
    Protected Sub lnkPrint_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrint.Click
        If ddViewBy.Text = Session("gs_Project_CusLabels_0") Then
            gp_OpenReport("AllocateProject", Session, Page, True, False)
        ElseIf ddViewBy.Text = Session("gs_Employee_CusLabels_0") Then
            gp_OpenReport("AllocateEmployee", Session, Page, True, False)
        End If
    End Sub

#End Region


    ''' <summary>
    ''' Shows the second main panel and places the grid 208 pixels from the top through inline
    ''' styles.
    ''' </summary>
    Private Sub fp_SetControlLoc()
        panelmain2.Style("visibility") = "visible"
        panelmain2.Style("display") = "block"
        gridEmpControlData.Style("top") = "208px"
    End Sub

End Class
