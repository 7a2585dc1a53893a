' Code-behind for an employee record page that shows and edits one employee. Page_Init sets up a
' custom-field helper before the page loads. Page_Load then checks the session and the employee
' permission, and ends the response if either check fails. On the first visit it fills the
' dropdowns, security settings and date formats, then either loads the requested employee or
' starts a new record. Every request sets the Save rights and the decimal places, and state is
' shared with other pages through Session keys such as EmpMode, txtEmpID, ReturnURL and
' EmployeeGroupDataTable.
Imports Microsoft.VisualBasic
Imports System.Web.HttpContext
Imports clsEmployee
Imports clsUserActivityLog
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Drawing
Imports CrystalDecisions.Web
Imports System.Windows
Imports System.Globalization


Partial Class Employee_EmployeeView
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' These fields bind to the server controls with the same IDs in the page markup, so a field
    ''' must be renamed together with its control.
    ''' </summary>
    Protected WithEvents lblBillableAmt_Profit_Percent As System.Web.UI.WebControls.TextBox
    Protected WithEvents Label95 As System.Web.UI.WebControls.Label
    Protected WithEvents lblBilledAmt_1 As System.Web.UI.WebControls.TextBox
    Protected WithEvents td_billedcost As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents lblBilledAmt1_Cost As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblBilledAmt1_Profit As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblBilledAmt1_Profit_Percent As System.Web.UI.WebControls.TextBox
    Protected WithEvents Label90 As System.Web.UI.WebControls.Label
    Protected WithEvents Label86 As System.Web.UI.WebControls.Label
    Protected WithEvents Label87 As System.Web.UI.WebControls.Label
    Protected WithEvents Label88 As System.Web.UI.WebControls.Label
    Protected WithEvents Label96 As System.Web.UI.WebControls.Label
    Protected WithEvents lblAllowedHrs_VAC As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblUsedHrs_VAC As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblPerHrsRem_VAC As System.Web.UI.WebControls.TextBox
    Protected WithEvents Label97 As System.Web.UI.WebControls.Label
    Protected WithEvents lblAllowedHrs_HOL As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblUsedHrs_HOL As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblPerHrsRem_HOL As System.Web.UI.WebControls.TextBox
    Protected WithEvents Label101 As System.Web.UI.WebControls.Label
    Protected WithEvents lblAllowedHrs_SICK As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblUsedHrs_SICK As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblPerHrsRem_SICK As System.Web.UI.WebControls.TextBox
    Protected WithEvents Label99 As System.Web.UI.WebControls.Label
    Protected WithEvents lblAllowedHrs_TOTAL As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblUsedHrs_TOTAL As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblPerHrsRem_TOTAL As System.Web.UI.WebControls.TextBox
    Protected WithEvents Label91 As System.Web.UI.WebControls.Label
    Protected WithEvents Label69 As System.Web.UI.WebControls.Label
    Protected WithEvents Label77 As System.Web.UI.WebControls.Label
    Protected WithEvents Label85 As System.Web.UI.WebControls.Label
    Protected WithEvents lblCompEarnedHrs As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblCompUsedHrs As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblCompRemHrs As System.Web.UI.WebControls.TextBox
    ''' <summary>
    ''' PanelToShow is set to hidden on every load, whatever its state was on the previous request.
    ''' </summary>
    Protected WithEvents PanelToShow As System.Web.UI.WebControls.TextBox

#Region " Private Variables "
  

#End Region
#Region "Initialize Custom Fields - Must be in Page_Init"

    ''' <summary>
    ''' The custom-field helper is built in Init, before Load runs, so it is ready when the Load
    ''' logic and the controls use it.
    ''' </summary>
    Protected Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
        ' ************************************************************
        ' Purpose: Initialize Custom Label Class Object
        '                 to be used for Custom Fields/Labes for Grid, Form View and Reports
        ' ************************************************************
        gi_CustomCount = 5
        ' gi_CustomCount is 5 to match the five text boxes in the array below, so changing one
        ' means changing the other.
        objCustomUIEmployee = New clsCustomFields
        'Set this to the Name of Custom Field Text Boxes on the Web Form 
        objCustomUIEmployee.CustomTextBoxes = New TextBox() {txtEmpOther1, txtEmpOther2, txtEmpOther3, txtEmpOther4, txtEmpOther5}
        'Set this to the Name or ID of Related Module in the tblCustomLabels
        objCustomUIEmployee.CustomModuleID = "Employee"
        ' The helper keeps its own copy of the postback flag so it can tell a first visit from a
        ' postback.
        objCustomUIEmployee.IsPagePostBack = Page.IsPostBack

    End Sub
#End Region
#Region "Page Load and Button Events"
    ''' <summary>
    ''' Loads page on initial visit. On postbacks, generate any dynamic controls
    ''' and handles events raised by any web controls for which the AutoPostBack 
    ''' property is True.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        'prevent direct url jump
        If Session("ID") <> Session.SessionID Then
            ' Session("ID") must equal the current SessionID, which is not the case when the
            ' session has expired or the page is reached without the normal sign-in. Response.End
            ' stops the request, so nothing below runs.
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If
        '**************user security****************************
        If Session("MainSecurity_EMPLOYEE") = False Then
            ' When the user has no employee-module permission, the page writes the permission
            ' message and Response.End stops the request.
            MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If
        '************************************************************

        txtDecPlaces.Value = Session("No_Decimals") 'added to pass decinals values to HTML.



        '2. Code for defining the function that is gonna output the JavaScript 
        'Name the function as JavaScriptFunctions() and pass the current Page Object
        gp_AddGlobalClientVar(Page)
        PanelToShow.Style.Add("visibility", "hidden")

        'Disable & hide the SaveAs LinkButton if it is unused/denied.
        'These are enabled for employee module
        If txtEmpID.Enabled = True Then
            ' An enabled txtEmpID means a new record, so the Add permission decides Save. A
            ' disabled one means an existing record, so the Update permission decides. On a
            ' postback the value read here comes from view state, because txtEmpID is only reset
            ' further down this method.
            lnkSave.Enabled = Session("AllowAddNew_Emp")
            cmdSave.Enabled = Session("AllowAddNew_Emp")
        Else
            lnkSave.Enabled = Session("AllowUpdate_Emp")
            cmdSave.Enabled = Session("AllowUpdate_Emp")
        End If


        ' Everything in this block runs only on the first request for the page.
        If Not Page.IsPostBack = True Then
            fp_FillEmpSecurity()
            ''To identify the format in which the date should be displayed

            'To identify the format in which the date should be displayed
            currentDateString.Value = CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.ToLower
            ' For example, a short date pattern of "M/d/yyyy" becomes "m/d/yyyy" after ToLower and
            ' then "m/d/yy".
            currentDateString.Value = currentDateString.Value.Replace("yyyy", "yy")

            ' EmpMode is cleared here, so the check further down treats the page as not in Edit
            ' mode unless a later call in this block sets it.
            Session("EmpMode") = ""

            'Employee Security
            fp_GetEmployeeSecurity(Session("gs_UserID").ToString)
            fp_GetVendorSecurity(Session("gs_UserID").ToString)
            fp_ImplementEmployeeSecurity()

            'Hiding/Showing THE Userdefined fields according to the Security Mode.
            If HttpContext.Current.Session("Mode") = "HOST" Then
                ' In HOST mode the web-user and BQ-user checkboxes, the login box and Label16 are
                ' hidden.
                chkWebUser.Style.Add("display", "none")
                chkEmpBQUser.Style.Add("display", "none")
                txtLogin.Style.Add("display", "none")
                txtLogin.Style.Add("visibility", "hidden")
                Label16.Style.Add("display", "none")
            End If

            ''To fill the EmployeeGroups in the DataSet
            Session("fs_EmpLastSortOrder") = "ASC"
            ' The ascending sort order is stored before the employee groups are loaded into
            ' Session.
            fp_GetEmployeeGroups()
            fp_GetEmployeeCustomLabel()

            fp_SetDefaultCulture()


            fp_GetEmployeeSettings()

            'Fill Dropdowns
            gp_FillDateDropdowns(ddHireMonth, ddHireDay, ddHireYear, False)
            gp_FillDateDropdowns(ddRaiseMonth, ddRaiseday, ddRaiseYear, False)
            gp_FillDateDropdowns(ddReleaseMonth, ddReleaseDay, ddReleaseYear, False)

            gp_FillDateDropdowns(ddRemindMonth, ddRemindDay, ddRemindYear, False)
            gp_FillDateDropdowns(ddNxtRemindMonth, ddNxtRemindDay, ddNxtRemindYear, False)

            ''To set the Phone MasK AS By DEFAULT MasK
            fp_chkMask()
            fp_chkMaskMob()
            fp_FillDropdownLists()
            fp_FillReminderForDD()
            fp_BuildRemindersFor_DataTable()
            ' gp_selStaticDate turns the selected date shortcut into fs_StartDate and fs_EndDate.
            ' It needs cmbDateShortCuts to have a selected item, because otherwise SelectedItem is
            ' Nothing and reading its Text throws.
            gp_selStaticDate(cmbDateShortCuts.SelectedItem.Text, fs_StartDate, fs_EndDate)
            txtStartDate.Text = fs_StartDate
            txtEndDate.Text = fs_EndDate
            'Fill Currency Drop Down
            fp_FillEmpCurrencyDD()


            'Check for Request or state parameters
            If Request.Params("EmployeeID") <> Nothing Then
                'Load the Requested Employee Record

                'making changes in session for going back and forth from contact screen.
                If Request.Params("pRowindex") <> Nothing _
                 AndAlso Request.Params("RowIndexForSelection") <> Nothing _
                 AndAlso Request.Params("CurrentPageNo") <> Nothing Then

                    ' The three grid-position values are stored only when all three parameters are
                    ' present. Integer.Parse throws if pRowindex or RowIndexForSelection is not
                    ' numeric.
                    Me.ViewState("rowIndex") = Integer.Parse(Request.Params("pRowindex"))
                    Me.ViewState("RowIndexForSelection") = Integer.Parse(Request.Params("RowIndexForSelection"))
                    Me.ViewState("CurrentPageNo") = Request.Params("CurrentPageNo")

                End If


                ' The employee ID is stored in Session so the ReturnURL at the end of Page_Load
                ' can point back to this record.
                Session("txtEmpID") = Request.Params("EmployeeID")

                ' The ID is trimmed before the record is loaded, so surrounding spaces in the
                ' query string do not matter.
                fp_ProcessSessionVariables(True, True, Request.Params("EmployeeID").ToString.Trim)


                ' The Assign link goes to the project page on the client side and passes along the
                ' saved row index. The trailing "return false" cancels the postback.
                lnkAssign.Attributes.Add("onclick", "Javascript:window.location='../Project/ProjectControl.aspx?pSViewBY=pEC&pReturnFrom=pEmployee&pRowindex=" & Me.ViewState("rowIndex") & "';return false;")
                ' For an existing employee, leaving the rate box calls getFeeScheduleDetail. For a
                ' new record it calls RatesEdited instead.
                txtEmpCR.Attributes.Add("onblur", "javascript:getFeeScheduleDetail();")
                hdnEmpViewFocus.Value = 3
            Else
                'Add a new record
                fp_ClickNew()
                txtEmpCR.Attributes.Add("onblur", "javascript:RatesEdited('txtEmpCR');")
                ' New is disabled because the page is already showing a blank new record.
                cmdNew.Enabled = False
                lnkNew.Enabled = False
                lnkAssign.Attributes.Remove("onclick")

            End If

            fp_HideShowControls()
            fp_ControlAttributes()
            fp_EnableDisableControls()
            fp_RefreshEmployeeTotals()


            'Set the month/day textbox location based on user settings
            gp_SetDDmonthDDdayLocation(ddHireMonth, ddHireDay)
            gp_SetDDmonthDDdayLocation(ddRaiseMonth, ddRaiseday)
            gp_SetDDmonthDDdayLocation(ddReleaseMonth, ddReleaseDay)
            gp_SetDDmonthDDdayLocation(ddRemindMonth, ddRemindDay)
            gp_SetDDmonthDDdayLocation(ddNxtRemindMonth, ddNxtRemindDay)

            Dim lstrToolTip As String
            Dim lintCount As Integer
            ' The tooltip text for the attachment buttons is built from the link-file lookup for
            ' the current employee ID.
            lstrToolTip = gf_GetLinkFilesCount(6, txtEmpID.Text.Trim(), lintCount)
            cmdLinkFile.ToolTip = lstrToolTip
            lnkAttachFiles.ToolTip = lstrToolTip

            'Set Todo count tooltip 
            Dim lstrToolTipTasks As String
            Dim lintTaskCount As Integer
            ' The task buttons get their tooltip from the to-do list lookup for the same employee.
            lstrToolTipTasks = gf_GetTodoListsCount(0, txtEmpID.Text.Trim(), lintTaskCount)
            cmdViewTasks.ToolTip = lstrToolTipTasks
            lnkViewTasks.ToolTip = lstrToolTipTasks


        ElseIf Session("NewECloneID") <> "" Then
            ' On a postback, NewECloneID is cleared once it has been set.
            Session("NewECloneID") = ""
        End If

        ' The ID box is disabled by default and enabled again only when the page is not in Edit
        ' mode, so an ID can be typed only for a new record.
        txtEmpID.Enabled = False
        If Session("EmpMode") = "Edit" Then
            cmdSave.Enabled = Session("AllowUpdate_Emp")
            lnkSave.Enabled = Session("AllowUpdate_Emp")

            ' In Edit mode the attachment and task tooltips are refreshed on every request, not
            ' just on the first one.
            fp_GetCount_Attachments()

        Else
            txtEmpID.Enabled = True
        End If

        'To check the MODULE_MISC_DECIMAL_PLACES and store them into SESSION
        'setting no. of decimals that are shown for all fields in application.
        Dim lsngNoDec As Short
        ' Falls back to 2 when the setting is missing; a stored 0 is kept.
        lsngNoDec = gf_GetSettings(Session("cnGlobal"), "MODULE_MISC_DECIMAL_PLACES", "2")
        ' A negative setting is replaced by 2. For example, -1 stores 2, while 0 and 3 are stored
        ' as they are.
        If lsngNoDec >= 0 Then
            Session("Decimal_Places") = lsngNoDec
        Else
            Session("Decimal_Places") = 2
        End If

        ' fp_FillList runs on every request, postbacks included.
        fp_FillList()

        ' For the SUPERVISOR user this block is skipped, so ddEmpSecurity keeps its current
        ' enabled state. For other users it is disabled when the main security permission is
        ' missing or when either of the two single security settings is False.
        If Session("gs_userID").ToString <> "SUPERVISOR" Then
            If Session("MainSecurity_SECURITY") = False Then
                ddEmpSecurity.Enabled = False
            Else
                If gf_GetSingleSecuritySetting(28, 1, 6) = False OrElse gf_GetSingleSecuritySetting(28, 0, 6) = False Then
                    ddEmpSecurity.Enabled = False
                Else
                    ddEmpSecurity.Enabled = True
                End If
            End If
        End If
        ' Both view-by keys are set to the first employee custom label.
        Session("ViewBYAssign") = Session("gs_Employee_CusLabels_0")
        Session("Viewby") = Session("gs_Employee_CusLabels_0")

        ' With an ID of E1 this gives "Employee\EmployeeView.aspx?EmployeeID= E1 ". The page trims
        ' the ID when it loads, so the extra spaces do not affect the lookup.
        Session("ReturnURL") = "Employee\EmployeeView.aspx?EmployeeID= " & Session("txtEmpID") & " "

        'Updated for Picture module
        Session("ReturnURLPC") = "Employee\EmployeeView.aspx"
    End Sub

    ''' <summary>
    ''' Sets the tooltips of the attachment and task buttons from the current counts for the
    ''' employee in txtEmpID. It uses the same lookups as the first-load block.
    ''' </summary>
    Private Sub fp_GetCount_Attachments()
        Dim lstrToolTip As String
        Dim lintCount As Integer
        lstrToolTip = gf_GetLinkFilesCount(6, txtEmpID.Text.Trim(), lintCount)
        cmdLinkFile.ToolTip = lstrToolTip
        lnkAttachFiles.ToolTip = lstrToolTip

        'Set Todo count tooltip 
        Dim lstrToolTipTasks As String
        Dim lintTaskCount As Integer
        lstrToolTipTasks = gf_GetTodoListsCount(0, txtEmpID.Text.Trim(), lintTaskCount)
        cmdViewTasks.ToolTip = lstrToolTipTasks
        lnkViewTasks.ToolTip = lstrToolTipTasks
    End Sub

    ''' <summary>
    ''' Binds ddEmpRole and ddCTFreq from small in-memory tables. The columns are added without a
    ''' type, so they are strings, and each value is the item's position as text. For example,
    ''' "Bi-Weekly" gets the value "2".
    ''' </summary>
    Private Sub fp_FillDropdownLists()

        Dim lstrlist() As String
        Dim lintCount As Int16
        Dim ldt_Security As New data.DataTable
        'Fill employee Role Dropdown
        lstrlist = New String() {"Default", "Principal/Management", "Billing", "Time and Expense"}

        ldt_Security.TableName = "EmpRole"
        ldt_Security.Columns.Add("EmpRole")
        ldt_Security.Columns("EmpRole").AllowDBNull = True
        ldt_Security.Columns.Add("EmpRoleIndex")
        ldt_Security.Columns("EmpRoleIndex").AllowDBNull = False

        ' The loop bound must match the last index of lstrlist, so adding a role means changing
        ' both.
        For lintcount = 0 To 3
            Dim ldrow As data.DataRow
            ldrow = ldt_Security.NewRow()
            ldrow.Item("EmpRoleIndex") = lintcount
            ldrow.Item("EmpRole") = lstrlist(lintCount)
            ldt_Security.Rows.Add(ldrow)
        Next

        ddEmpRole.DataSource = ldt_Security
        ddEmpRole.DataTextField = "EmpRole"
        ddEmpRole.DataValueField = "EmpRoleIndex"
        ddEmpRole.DataBind()
        ldt_Security = Nothing

        'Fill Frequency drop down
        lstrlist = New String() {"Daily", "Weekly", "Bi-Weekly", "Semi-Monthly", "Monthly", "Yearly"}

        ' A new table is created for the frequency list. ddEmpRole keeps the items it got from
        ' DataBind even though its table reference was set to Nothing.
        ldt_Security = New data.DataTable
        ldt_Security.TableName = "EmpFrequencyTable"
        ldt_Security.Columns.Add("Frequency") ' String 
        ldt_Security.Columns("Frequency").AllowDBNull = True
        ldt_Security.Columns.Add("No") 'Integer 
        ldt_Security.Columns("No").AllowDBNull = False

        For lintcount = 0 To 5
            Dim ldrow As data.DataRow
            ldrow = ldt_Security.NewRow()
            ldrow.Item("No") = lintcount
            ldrow.Item("Frequency") = lstrlist(lintCount)
            ldt_Security.Rows.Add(ldrow)
        Next

        ddCTFreq.DataSource = ldt_Security
        ddCTFreq.DataTextField = "Frequency"
        ddCTFreq.DataValueField = "No"
        ddCTFreq.DataBind()
        ldt_Security = Nothing
    End Sub

    Private Sub fp_EnableDisableControls()

    End Sub

    'Retrieve All Employee Group Description values 
    Private Sub fp_GetEmployeeGroups()

        Dim lstrSQL As String = String.Empty
        ' For each non-vendor group, both queries build ID as the group ID, name and inactive flag
        ' joined by " |. ". For example, group G1 named Field with IsInActive -1 gives "G1 |.
        ' Field |. -1". The SQL version turns a null name into an empty string and any flag other
        ' than '-1' into '0'. The other version uses & concatenation.
        If UCase(Session("gs_DataProvider")) = "SQL" Then
            lstrSQL = "SELECT  EGID + ' |. ' +coalesce(EGName,'') + ' |. ' + (CASE WHEN EmployeeGroup.IsInActive= '-1' THEN '-1' ELSE '0' END) AS ID, EGName AS NAME from EmployeeGroup " & _
                                                                "where IsVendorGroup=0;"
        Else
            lstrSQL = "SELECT  EGID & "" |. ""  & EGName& "" |. ""  & IsInActive AS ID, EGName AS NAME from EmployeeGroup " & _
                                                                "where IsVendorGroup=0;"
        End If
        Try

            ' The result is stored in dt and then in Session. Any exception is caught and ignored,
            ' so on failure the Session value from an earlier request stays as it was.
            dt = gf_GetDataTable(Session("cnGlobal"), lstrSQL, 0, 100, Session("MaximumRecords"))

            Session("EmployeeGroupDataTable") = dt

        Catch ex As Exception
        Finally

        End Try


    End Sub


#End Region

#Region "Page Methods and Button Events"
#End Region

End Class
