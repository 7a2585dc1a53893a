' Serves a page where the user picks one project or one employee and sets which items are assigned
' to it (employees or projects, activities, expense items), then saves those assignments.
' Page_Load checks the session and the page permission, chooses the view from the query string or
' session, rebuilds the ID lookup source and resets labels and help links. Event handlers then
' reload GridProjectControl through fp_CallGrid_Load or fp_Load_Grid, which read the ID box, the
' view dropdown, the three radio buttons and the filter checkboxes. Page_PreRender runs last: it
' recomputes the PCSecurity byte array and uses it to lock grid checkboxes and popups, so
' permissions apply to whatever grid the events produced. State crosses requests only through
' Session keys such as ViewBYAssign, Viewby, ProjIdSelecte, PCSecurity and ProjCtrl2Proj, and
' through the controls' view state.
#Region " Options "
Option Explicit On
#End Region

#Region " Namespaces "
Imports System.Web.UI
Imports WebSuite.AJAXEngine
Imports System.Data.OleDb
Imports WebSuite.DAL
Imports System.Web.UI.WebControls
#End Region

Namespace BQWebSuite_ProjectControl
Partial Public Class ProjectControl
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Read from Session("MaximumRecords") on every Page_Load and handed to BL_ProjectControl in
    ''' fp_Load_Grid; CInt turns a missing session value into 0.
    ''' </summary>
    Private MaximumRecords As Integer
    ''' <summary>
    ''' Holds grid data for the current request only. fp_Load_Grid sets it and fp_Bind_Security
    ''' reads it, so on a request that never loads the grid it stays Nothing and no row locking
    ''' happens.
    ''' </summary>
    Private ProjCtrl_Dt As DataTable
    Private dt_Table As DataTable
    Dim _obj_DL_ProjCtrl As DL_ProjectControl
    ''' <summary>
    ''' List-source builder created in Page_Load on every request. fp_ProjectControlSecurity may
    ''' replace it, and chkShowVendors_CheckedChanged reuses it; that works because Load always runs
    ''' before control event handlers.
    ''' </summary>
    Dim obj As GetDataTables
    ''' <summary>
    ''' Set only by fp_IsEmployeeControlOn, which creates a new instance on each call.
    ''' </summary>
    Dim obj1 As DL_ProjectControl
#Region "Page Load"
    ''' <summary>
    ''' Runs on every request, first load or postback, before any control event handler. The view,
    ''' labels and list source it sets up are what the handlers then see.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Clearing the cached list here makes the Is Nothing test further down true on every
        ' request, so the list source and the view-dependent labels are rebuilt each time.
        Session("ProjCtrl2Proj") = Nothing
        lnkHelp.Attributes.Remove("onclick")
        ' When the stored ID differs from the live session ID, the session is treated as expired;
        ' Response.End stops the request, so nothing below runs.
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If
        'Security
        If Session("MainSecurity_PROJECTCONTROL") = False Then
            ' Page-level permission flag; when it is False the page writes only the permission
            ' message and ends.
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If
        'Fill dropdown values only whe page loads first time
        If Not Page.IsPostBack Then
            ' Items are added only on the first request because the dropdowns keep their items in
            ' view state across postbacks. The project label is added first, so with no other
            ' selection the page starts in project view.
            gp_FillNumofGridRowsDropdown(ddRows)

            ddViewBy.Items.Add(Session("gs_Project_CusLabels_0"))
            ddViewBy.Items.Add(Session("gs_Employee_CusLabels_0"))
            Session("Refresh") = Nothing
            ' Called once only: attributes added to web controls are kept in view state, so the
            ' help and copy scripts survive later postbacks.
            fp_AddControlAttributes()

        End If


        ' When the user comes back from the re-assign page, a startup script tells the parent
        ' frame to reselect the tab that matches the view stored in ViewBYAssign before the jump.
        If Page.Request.UrlReferrer IsNot Nothing AndAlso Page.Request.UrlReferrer.ToString.Contains("Re-AssignEmployee.aspx") Then
            If Session("ViewBYAssign") = Session("gs_Employee_CusLabels_0") Then


                Page.ClientScript.RegisterStartupScript(Page.GetType(), _
                                                          "Change tab", _
                                                          "<script language=Javascript>parent.pageLoadfromTabs(null, 'ts_management', 'Employee Control', 'tab_employeecontrol'); </script>")
            Else

                Page.ClientScript.RegisterStartupScript(Page.GetType(), _
                                                         "Change tab", _
                                                         "<script language=Javascript>parent.pageLoadfromTabs(null, 'ts_management', 'Project Control', 'tab_projectcontrol');</script>")
            End If

        End If

        ' The view is chosen in this order: the query string pSViewBY first ("pEC" for employee,
        ' "pPC" for project), then the value left in ViewBYAssign. Each branch writes the same
        ' four session keys so other pages see one consistent view. Each fills the ID box only
        ' when it is empty, so a typed ID is not overwritten.
        If Not Request.QueryString("pSViewBY") Is Nothing AndAlso Request.QueryString("pSViewBY") = "pEC" Then

            Session("ViewBYAssign") = Session("gs_Employee_CusLabels_0")

            ' Setting Text on a DropDownList selects the item whose value matches; the item values
            ' are the two label strings added on first load.
            ddViewBy.Text = CStr(Session("gs_Employee_CusLabels_0"))

            Session("Viewby") = Session("gs_Employee_CusLabels_0")
            Session("ControlType") = "EmployeeControl"
            Session("ChkGroup") = "Employee"
            If txtProject.Text = "" Then
                txtProject.Text = CStr(Session("txtEmpID"))
                txtProjectName.Text = CStr(Session("txtEmpFName"))
            End If
        ElseIf Not Request.QueryString("pSViewBY") Is Nothing AndAlso Request.QueryString("pSViewBY") = "pPC" Then

            Session("ViewBYAssign") = Session("gs_Project_CusLabels_0")
            ddViewBy.Text = CStr(Session("gs_Project_CusLabels_0"))
            Session("Viewby") = Session("gs_Project_CusLabels_0")
            Session("ControlType") = "ProjectControl"
            Session("ChkGroup") = "Project"
            If txtProject.Text = "" Then
                txtProject.Text = CStr(Session("ProjectID"))
                txtProjectName.Text = CStr(Session("ProjectName"))
            End If
        ElseIf Session("ViewBYAssign") & "" = Session("gs_Employee_CusLabels_0") Then

            Session("ViewBYAssign") = Session("gs_Employee_CusLabels_0")
            ddViewBy.Text = CStr(Session("gs_Employee_CusLabels_0"))
            Session("Viewby") = Session("gs_Employee_CusLabels_0")
            Session("ControlType") = "EmployeeControl"
            Session("ChkGroup") = "Employee"
            If txtProject.Text = "" Then
                txtProject.Text = CStr(Session("txtEmpID"))
                txtProjectName.Text = CStr(Session("txtEmpFName"))
            End If
        ElseIf Session("ViewBYAssign") & "" = Session("gs_Project_CusLabels_0") Then
            Session("ViewBYAssign") = Session("gs_Project_CusLabels_0")
            ddViewBy.Text = CStr(Session("gs_Project_CusLabels_0"))
            Session("Viewby") = Session("gs_Project_CusLabels_0")
            Session("ControlType") = "ProjectControl"
            Session("ChkGroup") = "Project"
            If txtProject.Text = "" Then
                txtProject.Text = CStr(Session("ProjectID"))
                txtProjectName.Text = CStr(Session("ProjectName"))
            End If
        End If

        MaximumRecords = CInt(Session("MaximumRecords"))

        ' Builds the lookup source for the current view. GetDataTables receives the shared session
        ' connection and a database type; the JET-or-SQL test recurs wherever this page creates a
        ' data object.
        If Session("ProjCtrl2Proj") Is Nothing Then ' It doesn't exist

            If Session("gs_DataProvider").ToUpper = "JET" Then
                obj = New WebSuite.AJAXEngine.GetDataTables(CType(Session("cnGlobal"), OleDbConnection), WebSuite.BQENUMS.BQWS_DataBaseType.MSAccess)
            Else
                obj = New WebSuite.AJAXEngine.GetDataTables(CType(Session("cnGlobal"), OleDbConnection), WebSuite.BQENUMS.BQWS_DataBaseType.SQL)
            End If
            obj.FiltersONOFF = True
            obj.CurrentUserLoggedIn = CStr(Session("gs_UserID"))

            obj.GetAllEmployeeData = True
            imgList.Attributes.Remove("onclick")
            ' Security is computed before ProjectFieldNames and GetDataTable are used. When
            ' PCSecurity(4) is 0, fp_ProjectControlSecurity replaces obj with a builder whose
            ' Allow_View_all_proj is "False", and that replacement is the object queried below.
            fp_ProjectControlSecurity(CStr(Session("gs_UserID")))
            fp_Bind_Security()
            ' Employee view: the first radio button, rbEmployee, is relabelled with the project
            ' label, because in this view the grid lists projects for the chosen employee. Code
            ' elsewhere tells the views apart by comparing rbEmployee.Text with the two labels.
            If ddViewBy.Text = Session("gs_Employee_CusLabels_0") Then
                rbEmployee.Text = CStr(Session("gs_Project_CusLabels_0"))
                obj.ProjectFieldNames = "EmployeeID + ' |. ' +EmpFName"

                ' With vendors shown, the lookup table is EmpVen and the list popup gets txtBx=2;
                ' otherwise it is Employees with txtBx=1. Both popups write back into txtProject
                ' and set hdnProject to 1.
                If chkShowVendors.Checked Then
                    Session("ProjCtrl2Proj") = obj.GetDataTable(WebSuite.BQENUMS.BQWS_TableName.EmpVen, WebSuite.BQENUMS.BQWS_Status.Active, WebSuite.BQENUMS.BQWS_CallingPage.TimeCardPage, "")
                    imgList.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=2&ReqObj=1&reqtextbxName=txtProject&PCEmpMNGR=True&status=1&CRul=False&flts=True','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();document.getElementById('hdnProject').value=1;return false;")
                Else
                    Session("ProjCtrl2Proj") = obj.GetDataTable(WebSuite.BQENUMS.BQWS_TableName.Employees, WebSuite.BQENUMS.BQWS_Status.Active, WebSuite.BQENUMS.BQWS_CallingPage.TimeCardPage, "")
                    imgList.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=1&ReqObj=0&reqtextbxName=txtProject&flts=True','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();document.getElementById('hdnProject').value=1;return false;")
                End If

                lblProject.Text = CStr(Session("gs_Employee_CusLabels_0") & " ID:")
                lblProjectName.Text = CStr(Session("gs_Employee_CusLabels_0") & " Name:")
                lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/employee_control.htm','false')") 'HREF FOR SMARTHELP
                btnHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/employee_control.htm','false');return false;")
                ' Employee view hides budget linking and shows the skip-employee-control link; the
                ' project branch below does the reverse.
                btnFromBudget.Visible = False
                lnkFromBudget.Visible = False
                imgSkipECFor.Visible = True
                lnkSkipECFor.Visible = True

                Session("Viewby") = (Session("gs_Employee_CusLabels_0"))


                'END LEFT NAVIGATION CONFIGURATION

            Else
                ' Project view: rbEmployee shows the employee label and the lookup list is active
                ' projects.
                rbEmployee.Text = CStr(Session("gs_Employee_CusLabels_0"))
                obj.ProjectFieldNames = "ProjectID + ' |. ' + ProjectName"
                Session("ProjCtrl2Proj") = obj.GetDataTable(WebSuite.BQENUMS.BQWS_TableName.Projects, WebSuite.BQENUMS.BQWS_Status.Active, WebSuite.BQENUMS.BQWS_CallingPage.TimeCardPage, "")

                ' PCSecurity(4) sets the popup's PCEmpMNGR flag: 0 gives True and 1 gives False.
                ' Any other value leaves the list image without a click script.
                If Session("PCSecurity")(CInt(4)) = 0 Then
                    imgList.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=1&ReqObj=1&reqtextbxName=txtProject&PCEmpMNGR=True&status=1&CRul=False&flts=True','List_Form','status=1,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();document.getElementById('hdnProject').value=1;return false;")
                ElseIf Session("PCSecurity")(CInt(4)) = 1 Then
                    imgList.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=1&ReqObj=1&reqtextbxName=txtProject&PCEmpMNGR=False&status=1&CRul=False&flts=True','List_Form','status=1,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();document.getElementById('hdnProject').value=1;return false;")
                End If


                lblProject.Text = CStr(Session("gs_Project_CusLabels_0") & " ID:")
                lblProjectName.Text = CStr(Session("gs_Project_CusLabels_0") & " Name:")
                lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/project_control.htm','false')") 'HREF FOR SMARTHELP
                btnHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/project_control.htm','false');return false;")

                'LEFT NAVIGATION CONFIGURATION
                btnFromBudget.Visible = True
                lnkFromBudget.Visible = True
                imgSkipECFor.Visible = False
                lnkSkipECFor.Visible = False
                chkShowVendors.Enabled = True




                'END LEFT NAVIGATION CONFIGURATION

            End If
        End If

        If ddViewBy.Text = Session("gs_Project_CusLabels_0") Then

            ' Refreshes the name box from the database on every request, using whatever is in the
            ' ID box. Single quotes are doubled, so an ID such as O'Neil becomes 'O''Neil' inside
            ' the SQL literal.
            txtProjectName.Text = gf_ExecuteQueryScalar("SELECT ProjectName FROM Project WHERE ProjectID='" & txtProject.Text.Replace("'", "''") & "';", CType(Session("cnGlobal"), OleDbConnection))

        ElseIf ddViewBy.Text = Session("gs_Employee_CusLabels_0") Then

            ' The employee name is the first and last name joined by a space.
            txtProjectName.Text = gf_ExecuteQueryScalar("SELECT EmpFName + ' ' + EmpLName as EmpName FROM Employee WHERE EmployeeID='" & txtProject.Text.Replace("'", "''") & "';", CType(Session("cnGlobal"), OleDbConnection))

        End If

        ' Captions come from per-installation custom labels kept in session and are reset on every
        ' request.
        EmployeeReAssign.Text = "Re-Assign " & Session("gs_Employee_CusLabels_0")
        chkShowVendors.Text = "Show " & Session("VNDRCustonLabel")
        rbActivity.Text = CType(Session("Activity_CustomLabel"), String)
        rbExpense.Text = CType(Session("EC_CustomLabel"), String)
        ' GetItemsPC runs on each key press in the ID box. Turning autocomplete off stops the
        ' browser from offering its own remembered entries there.
        txtProject.Attributes.Add("onkeyup", "javascript:GetItemsPC(this,event)")
        txtProject.Attributes.Add("autocomplete", "off")
        lnkFromBudget.Text = CType(Session("Budget_CustomLabel"), String)
        lblProjectGroup.Text = "Group"

        ' ViewbyReturn is a one-shot hand-off from another page: this block reapplies that view
        ' once, then sets the key to an empty string so later requests skip it. And evaluates both
        ' operands, unlike AndAlso.
        If Not Session("ViewbyReturn") Is Nothing And Session("ViewbyReturn") <> "" Then

            If Session("ViewbyReturn") = Session("gs_Project_CusLabels_0") Then
                ddViewBy.Text = Session("gs_Project_CusLabels_0")
            ElseIf Session("ViewbyReturn") = Session("gs_Employee_CusLabels_0") Then

                ' Returning to employee view repeats the setup of the employee branch above
                ' (labels, help, list popup, Employees list). When an employee ID is known, it
                ' also loads the project grid at once.
                ddViewBy.Text = Session("gs_Employee_CusLabels_0")
                btnFromBudget.Visible = False
                lnkFromBudget.Visible = False
                imgSkipECFor.Visible = True
                lnkSkipECFor.Visible = True


                ddViewBy.SelectedValue = Session("gs_Employee_CusLabels_0").ToString

                ' With no stored employee ID the box is emptied, so the grid load below is
                ' skipped.
                If Session("txtEmpID") Is Nothing Then
                    txtProject.Text = ""

                Else

                    txtProject.Text = CStr(Session("txtEmpID"))
                    txtProjectName.Text = CStr(Session("txtEmpFName"))
                End If
                rbEmployee.Text = CStr(Session("gs_Project_CusLabels_0"))
                obj.ProjectFieldNames = "EmployeeID + ' |. ' +EmpFName"
                ' Uses the obj built earlier in this Load. It always exists here because the
                ' list-source block above runs on every request.
                Session("ProjCtrl2Proj") = obj.GetDataTable(WebSuite.BQENUMS.BQWS_TableName.Employees, WebSuite.BQENUMS.BQWS_Status.Active, WebSuite.BQENUMS.BQWS_CallingPage.TimeCardPage, "")

                imgList.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=1&ReqObj=0&reqtextbxName=txtProject&flts=True','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();document.getElementById('hdnProject').value=1;return false;")
                lblProject.Text = CStr(Session("gs_Employee_CusLabels_0") & " ID:")
                lblProjectName.Text = CStr(Session("gs_Employee_CusLabels_0") & " Name:")
                lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/employee_control.htm','false')") 'HREF FOR SMARTHELP
                btnHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/employee_control.htm','false');return false;")
                Session("ChkGroup") = "Employee"
                If txtProject.Text <> "" Then
                    fp_Load_Grid(WebSuite.BQENUMS.BQWS_FillGridAS.Project, False, False)
                End If


            End If
            Session("ViewbyReturn") = ""
        End If

        ' Mirrors the checkbox into session on every request so other pages can read whether
        ' vendors are shown.
        If chkShowVendors.Checked Then
            Session("PCShowVendor") = True
        ElseIf chkShowVendors.Checked = False Then
            Session("PCShowVendor") = False
        End If


        ' On the first request the grid is filled only when an ID was prefilled from the query
        ' string or session above.
        If Not Me.Page.IsPostBack Then
            fp_Refresh()

        End If


    End Sub

#End Region

#Region "DropdownIndexChanged"

    ''' <summary>
    ''' Switches between project and employee view. It relabels the ID fields, records ControlType
    ''' and ChkGroup for rights checks, and reloads the grid with the counterpart list.
    ''' GridAttributes runs first and reads only the radio buttons, not the dropdown.
    ''' </summary>
    Protected Sub ddViewBy_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles ddViewBy.SelectedIndexChanged

        GridAttributes()
        If (ddViewBy.Text = CStr(Session("gs_Project_CusLabels_0"))) Then
            lblProject.Text = CStr(Session("gs_Project_CusLabels_0") & " ID:")
            lblProjectName.Text = CStr(Session("gs_Project_CusLabels_0") & " Name:")
            'added for rights
            Session("ControlType") = "ProjectControl"
            Session("ChkGroup") = "Project"
            ' fp_Load_Grid uses the ID box as it stands at this point, before the box is reset
            ' below, and returns at once when the box is empty.
            fp_Load_Grid(WebSuite.BQENUMS.BQWS_FillGridAS.Employee, False, False)
            chkShowVendors.Enabled = True

        ElseIf (ddViewBy.Text = CType(Session("gs_Employee_CusLabels_0"), String)) Then
            lblProject.Text = CStr(Session("gs_Employee_CusLabels_0") & " ID:")
            lblProjectName.Text = CStr(Session("gs_Employee_CusLabels_0") & " Name:")
            Session("ControlType") = "EmployeeControl"
            'added for rights
            Session("ChkGroup") = "Employee"
            fp_Load_Grid(WebSuite.BQENUMS.BQWS_FillGridAS.Project, False, False)

        End If
        ' The box is reset to a single space. Length-based checks, as in fp_Load_Grid and
        ' fp_Refresh, count it as filled; Trim-based checks, as in fp_BeforeSave, count it as
        ' blank.
        txtProject.Text = " "

        txtProjectName.Text = ""
    End Sub


#End Region

#Region "CheckBoxChanged"
    ''' <summary>
    ''' The only-assigned and unassigned filters are mutually exclusive, so ticking one clears the
    ''' other before the grid is reloaded from the first page.
    ''' </summary>
    Private Sub chkOnlyAssigned_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkOnlyAssigned.CheckedChanged
        chkUnAssigned.Checked = False

        GridProjectControl.CurrentPageIndex = 0
        fp_CallGrid_Load()
        ' Show-active can be changed only while filtering to assigned items; otherwise it is
        ' forced on and disabled. The reload above already used the posted show-active value, so
        ' this change takes effect from the next grid load.
        If chkOnlyAssigned.Checked Then
            chkShowActive.Enabled = True

        ElseIf chkOnlyAssigned.Checked = False Then
            chkShowActive.Enabled = False
            chkShowActive.Checked = True

        End If
        ' Each filter or list change makes pAssign visible; the same two style lines recur in the
        ' other handlers.
        pAssign.Style("visibility") = "visible"
        pAssign.Style("display") = "block"


    End Sub

#Region "Fill Data Table "
    Private Sub fp_FillDataTable()
        If Session("ProjCtrl2Proj") Is Nothing Then
            Dim obj As GetDataTables
            If Session("gs_DataProvider").ToUpper = "JET" Then
                obj = New WebSuite.AJAXEngine.GetDataTables(CType(Session("cnGlobal"), OleDbConnection), WebSuite.BQENUMS.BQWS_DataBaseType.MSAccess)
            Else
                obj = New WebSuite.AJAXEngine.GetDataTables(CType(Session("cnGlobal"), OleDbConnection), WebSuite.BQENUMS.BQWS_DataBaseType.SQL)
            End If
            obj.MaximumRecords = CInt(Session("MaximumRecords"))

            obj.ProjectFieldNames = "ProjectID + ' |. ' + ProjectName"
            Session("ProjCtrl2Proj") = obj.GetDataTable(WebSuite.BQENUMS.BQWS_TableName.Projects, WebSuite.BQENUMS.BQWS_Status.Active, WebSuite.BQENUMS.BQWS_CallingPage.TimeCardPage, "")

        End If
    End Sub
#End Region

    ''' <summary>
    ''' Fires when the first radio is picked. Which list loads depends on the view, because
    ''' rbEmployee means projects in employee view and employees in project view. The page index is
    ''' reset so the new list starts on page one.
    ''' </summary>
    Private Sub rbEmployee_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbEmployee.CheckedChanged

        GridProjectControl.CurrentPageIndex = 0
        If ddViewBy.Text = CStr(Session("gs_Employee_CusLabels_0")) Then
            fp_Load_Grid(WebSuite.BQENUMS.BQWS_FillGridAS.Project, chkOnlyAssigned.Checked, chkUnAssigned.Checked)
        ElseIf ddViewBy.Text = CStr(Session("gs_Project_CusLabels_0")) Then

            fp_Load_Grid(WebSuite.BQENUMS.BQWS_FillGridAS.Employee, chkOnlyAssigned.Checked, chkUnAssigned.Checked)
        End If

        'added for rights
        Session("ChkGroup") = "Project"

        pAssign.Style("visibility") = "visible"
        pAssign.Style("display") = "block"
    End Sub

    ''' <summary>
    ''' Shows activities for the chosen project or employee and keeps the assigned and unassigned
    ''' filters.
    ''' </summary>
    Private Sub rbActivity_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbActivity.CheckedChanged

        GridProjectControl.CurrentPageIndex = 0
        fp_Load_Grid(WebSuite.BQENUMS.BQWS_FillGridAS.Activity, chkOnlyAssigned.Checked, chkUnAssigned.Checked)
        'added for rights
        Session("ChkGroup") = "Project"
        pAssign.Style("visibility") = "visible"
        pAssign.Style("display") = "block"
    End Sub

    ''' <summary>
    ''' Works like the activity handler, but for expense items.
    ''' </summary>
    Private Sub rbExpense_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbExpense.CheckedChanged

        GridProjectControl.CurrentPageIndex = 0
        fp_Load_Grid(WebSuite.BQENUMS.BQWS_FillGridAS.Expense, chkOnlyAssigned.Checked, chkUnAssigned.Checked)
        'added for rights
        Session("ChkGroup") = "Project"
        pAssign.Style("visibility") = "visible"
        pAssign.Style("display") = "block"
    End Sub
#End Region

#Region "ImageClick"

    ''' <summary>
    ''' The page index is reset because the old index could lie past the last page at the new size.
    ''' For example, page index 4 of 10-row pages over 50 rows has no counterpart when pages hold 25
    ''' rows and there are only two pages.
    ''' </summary>
    Private Sub ddRows_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ddRows.SelectedIndexChanged
        GridProjectControl.CurrentPageIndex = 0
        fp_CallGrid_Load()

    End Sub

    ''' <summary>
    ''' Copies assignments from a budget into project control for the chosen ID. The checked radio
    ''' decides which Assign method runs, and a False return is shown as an alert naming the budget
    ''' label. The grid is then reloaded after a half-second pause so the new assignments appear.
    ''' </summary>
    Private Sub btnFromBudget_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnFromBudget.Click

        ' ProjectControl_FromBudget takes the raw connection string from session, not the shared
        ' OleDb connection.
        Dim obj As New ProjectControl_FromBudget(CStr(Session("gs_ConnectString")))
        If Session("gs_DataProvider").ToUpper = "JET" Then
            obj.DatabaseType = WebSuite.BQENUMS.BQWS_DataBaseType.MSAccess
        Else
            obj.DatabaseType = WebSuite.BQENUMS.BQWS_DataBaseType.SQL
        End If
        ' Only one of ProjectID or EmployeeID is set, chosen by the view; an empty ID box sets
        ' neither.
        If ddViewBy.Text = CStr(Session("gs_Project_CusLabels_0")) Then
            If txtProject.Text.Length > 0 Then
                obj.ProjectID = txtProject.Text.Trim
            End If
        ElseIf ddViewBy.Text = CStr(Session("gs_Employee_CusLabels_0")) Then
            If txtProject.Text.Length > 0 Then
                obj.EmployeeID = txtProject.Text.Trim
            End If
        End If

        If rbEmployee.Checked Then
            If Not obj.AssignEmployeesToProjectControl Then
                Page.ClientScript.RegisterStartupScript(Page.GetType(), _
                                                       "Alert1Message", _
                                                       "<script language=Javascript>alert('No " & Session("Budget_CustomLabel") & " exists for this project.'); </script>")
            End If
        ElseIf rbActivity.Checked Then
            If Not obj.AssignActivitiesToProjectControl Then

                Page.ClientScript.RegisterStartupScript(Page.GetType(), _
                                                       "Alert1Message", _
                                                       "<script language=Javascript>alert('No " & Session("Budget_CustomLabel") & " exists for this project.'); </script>")
            End If
        ElseIf rbExpense.Checked Then
            If Not obj.AssignExpensesToProjectControl Then
                Page.ClientScript.RegisterStartupScript(Page.GetType(), _
                                                       "Alert1Message", _
                                                       "<script language=Javascript>alert('No " & Session("Budget_CustomLabel") & " exists for this project.'); </script>")
            End If
        End If

        If Not obj Is Nothing Then
            obj = Nothing
        End If

        System.Threading.Thread.Sleep(500)
        fp_CallGrid_Load()
    End Sub

    ''' <summary>
    ''' Link version of the budget button. Its body is identical to btnFromBudget_Click, so a change
    ''' to one must be made in both.
    ''' </summary>
    Private Sub lnkFromBudget_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkFromBudget.Click

        Dim obj As New ProjectControl_FromBudget(CStr(Session("gs_ConnectString")))
        If Session("gs_DataProvider").ToUpper = "JET" Then
            obj.DatabaseType = WebSuite.BQENUMS.BQWS_DataBaseType.MSAccess
        Else
            obj.DatabaseType = WebSuite.BQENUMS.BQWS_DataBaseType.SQL
        End If
        If ddViewBy.Text = CStr(Session("gs_Project_CusLabels_0")) Then
            If txtProject.Text.Length > 0 Then
                obj.ProjectID = txtProject.Text.Trim
            End If
        ElseIf ddViewBy.Text = CStr(Session("gs_Employee_CusLabels_0")) Then
            If txtProject.Text.Length > 0 Then
                obj.EmployeeID = txtProject.Text.Trim
            End If
        End If

        If rbEmployee.Checked Then
            If Not obj.AssignEmployeesToProjectControl Then
                Page.ClientScript.RegisterStartupScript(Page.GetType(), _
                                                       "Alert1Message", _
                                                       "<script language=Javascript>alert('No " & Session("Budget_CustomLabel") & " exists for this project.'); </script>")
            End If
        ElseIf rbActivity.Checked Then
            If Not obj.AssignActivitiesToProjectControl Then

                Page.ClientScript.RegisterStartupScript(Page.GetType(), _
                                                       "Alert1Message", _
                                                       "<script language=Javascript>alert('No " & Session("Budget_CustomLabel") & " exists for this project.'); </script>")
            End If
        ElseIf rbExpense.Checked Then
            If Not obj.AssignExpensesToProjectControl Then
                Page.ClientScript.RegisterStartupScript(Page.GetType(), _
                                                       "Alert1Message", _
                                                       "<script language=Javascript>alert('No " & Session("Budget_CustomLabel") & " exists for this project.'); </script>")
            End If
        End If

        If Not obj Is Nothing Then
            obj = Nothing
        End If

        System.Threading.Thread.Sleep(500)
        fp_CallGrid_Load()
    End Sub


#Region "Save,cancel,close"

#Region "Clone"
    ''' <summary>
    ''' Stores the trimmed ID for the copy dialog. The client script from fp_AddControlAttributes
    ''' returns false after opening the dialog, which cancels the postback. This handler therefore
    ''' runs only when that script does not return false, as when the box is blank.
    ''' </summary>
    Private Sub btnClone_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnClone.Click
        Session("ProjIdSelecte") = txtProject.Text.Trim

    End Sub

    Private Sub lnkClone_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkClone.Click
    End Sub

#End Region

#Region "Save "

    ''' <summary>
    ''' The save button and the save link both go through fp_SaveOnClick.
    ''' </summary>
    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnSave.Click
        fp_SaveOnClick()
    End Sub

    Private Sub lnkSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        fp_SaveOnClick()
    End Sub


    ''' <summary>
    ''' Saves only when fp_BeforeSave approves, then in employee view may warn that employee control
    ''' is off. hddnECMesage is compared with 1 and reset to 0 afterwards, so the warning is raised
    ''' at most once each time the field is set to 1.
    ''' </summary>
    Private Sub fp_SaveOnClick()
        If fp_BeforeSave() Then
            fp_Save()
        End If

        If ddViewBy.Text = Session("gs_Employee_CusLabels_0") Then
            btnClose.Attributes.Remove("onclick")
            If txtProject.Text.Trim <> "" And hddnECMesage.Value = 1 Then
                ' The ID in the box is passed as the user to check, and the alert appears only
                ' when none of the checked settings is on for it.
                If fp_IsEmployeeControlOn(txtProject.Text.ToString, False) = False Then
                    Page.ClientScript.RegisterStartupScript(Page.GetType(), _
                    "Alert1Message", _
                    "<script language=Javascript>alert('Employee Control for Employee/Vendor is Turned Off and needs to be turned on for changes to have effect.'); </script>")
                End If
            End If
            hddnECMesage.Value = 0
        End If
    End Sub

    ''' <summary>
    ''' When the trimmed ID box is blank, shows an alert naming the current view's label and returns
    ''' False. It returns True whenever the box holds any non-blank text. If the box is blank and
    ''' the dropdown matches neither label, the function ends without a Return and yields False.
    ''' </summary>
    Private Function fp_BeforeSave() As Boolean


        If txtProject.Text.Trim = "" Then
            If ddViewBy.Text = CStr(Session("gs_Project_CusLabels_0")) Then
                Me.Page.ClientScript.RegisterClientScriptBlock( _
                  GetType(ProjectControl), _
                  "Alert Message", _
                   "<script language=Javascript> alert('Please select " & CStr(Session("gs_Project_CusLabels_0")) & " ID" & _
                   " to save the data.'); </script>")
                Return False
            ElseIf ddViewBy.Text = CStr(Session("gs_Employee_CusLabels_0")) Then
                Me.Page.ClientScript.RegisterClientScriptBlock( _
                    GetType(ProjectControl), _
                    "Alert Message", _
                   "<script language=Javascript> alert('Please select " & Session("gs_Employee_CusLabels_0") & " ID" & _
                    " to save the data.'); </script>")
                Return False
            End If
        Else
            Dim obj_DL_PC As BL_ProjectControl
            If Session("gs_DataProvider").ToUpper = "JET" Then
                obj_DL_PC = New BL_ProjectControl(WebSuite.BQENUMS.BQWS_DataBaseType.MSAccess)
            Else
                obj_DL_PC = New BL_ProjectControl(WebSuite.BQENUMS.BQWS_DataBaseType.SQL)
            End If
            obj_DL_PC.ConnectionString = CStr(Session("gs_ConnectString"))

            If rbEmployee.Text = Session("gs_Project_CusLabels_0") Then 'Project
                If txtProject.Text.Length > 0 Then
                    obj_DL_PC.ProjectID = txtProject.Text.Trim
                End If
            ElseIf rbEmployee.Text = Session("gs_Employee_CusLabels_0") Then 'Employee
                If txtProject.Text.Length > 0 Then
                    obj_DL_PC.EmployeeID = txtProject.Text.Trim
                End If
            End If

            Return True
        End If

    End Function
#End Region

#Region "Grid Save Click"

    ''' <summary>
    ''' Column headers and visibility are reset just before every bind, so they always match the
    ''' radio that is checked when the grid is bound.
    ''' </summary>
    Private Sub GridProjectControl_DataBinding(ByVal sender As Object, ByVal e As System.EventArgs) Handles GridProjectControl.DataBinding
        GridAttributes()
    End Sub

    'Code added on 14 March to display vendor image
    Protected Sub GridProjectControl_ItemDataBound(ByVal sender As System.Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles GridProjectControl.ItemDataBound
        ' Any failing statement in this handler is skipped and execution continues with the next
        ' one. For example, a row without a Billable field, or a missing image control, leaves
        ' that row's icon unchanged.
        On Error Resume Next


        Select Case e.Item.ItemType

            ' Adds client scripts to each data row. The assign checkbox calls CheckCtrlBillable
            ' with the client IDs of the three checkboxes in the same row. On change, the
            ' classification dropdown copies its value into that row's text box.
            Case ListItemType.Item, ListItemType.AlternatingItem, ListItemType.EditItem

                If Not e.Item.FindControl("chkProjCtrl") Is Nothing Then
                    CType(e.Item.FindControl("chkProjCtrl"), CheckBox).Attributes.Add("onclick", "javascript:CheckCtrlBillable('" & _
                                                    CType(e.Item.FindControl("chkProjCtrl"), CheckBox).ClientID & "','" & _
                                                    CType(e.Item.FindControl("chkBillable"), CheckBox).ClientID & "','" & _
                                                     CType(e.Item.FindControl("chkCtrlBillable"), CheckBox).ClientID & "' );")


                End If


                If Not e.Item.FindControl("ddPCClassification") Is Nothing Then

                    CType(e.Item.FindControl("ddPCClassification"), DropDownList).Attributes.Add("onchange", "javascript:document.getElementById('" & _
                                                    CType(e.Item.FindControl("txtPCClassification"), TextBox).ClientID & "').value=document.getElementById('" & _
                                                     CType(e.Item.FindControl("ddPCClassification"), DropDownList).ClientID & "').value;")


                End If

                If rbEmployee.Checked Then


                    ' While rbEmployee is checked, a row whose Billable field equals -1 gets the
                    ' vendor icon and any other row gets the employee icon.
                    If e.Item.DataItem("Billable") = -1 Then


                        CType(e.Item.FindControl("imgVendor"), System.Web.UI.WebControls.Image).ImageUrl = "~/images/Buttons/vendor_16x16.png"
                    Else

                        CType(e.Item.FindControl("imgVendor"), System.Web.UI.WebControls.Image).ImageUrl = "~/images/Buttons/employee_16x16.png"

                    End If
                End If

            ' In the header of the employee list, cell 6 is renamed to show both the employee and
            ' vendor labels when vendors are included.
            Case ListItemType.Header
                If rbEmployee.Checked Then
                    If chkShowVendors.Checked = True Then
                        e.Item.Cells(6).Text = CStr(Session("gs_Employee_CusLabels_0")) & "/" & CStr(Session("VNDRCustonLabel"))


                    Else
                        e.Item.Cells(6).Text = CStr(Session("gs_Employee_CusLabels_0"))
                    End If

                End If

        End Select

    End Sub
#End Region

    ''' <summary>
    ''' The new page index is stored before reloading because fp_Load_Grid passes CurrentPageIndex
    ''' to the data layer. Setting SelectedIndex to -1 clears any row selection on the new page.
    ''' </summary>
    Private Sub GridProjectControl_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles GridProjectControl.PageIndexChanged
        GridProjectControl.CurrentPageIndex = e.NewPageIndex
        fp_CallGrid_Load()
        GridProjectControl.SelectedIndex = -1
    End Sub

    ''' <summary>
    ''' Runs after all event handlers, so the security recomputed here and the row locks from
    ''' fp_Bind_Security apply to whichever grid an event just loaded.
    ''' </summary>
    Private Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        fp_ProjectControlSecurity(CStr(Session("gs_UserID")))
        fp_Bind_Security()
        ApplyToolTips()
        If ddViewBy.Text = Session("gs_Project_CusLabels_0") Then
            ' The Copy To dialog copies from ProjIdSelecte: the project shown, however it was filled in.
            Session("ProjIdSelecte") = txtProject.Text.Trim
            imgSkipECFor.Attributes.Remove("onclick")
            lnkSkipECFor.Attributes.Remove("onclick")
            If rbEmployee.Checked Then
                chkShowVendors.Visible = True
            End If
        ElseIf ddViewBy.Text = Session("gs_Employee_CusLabels_0") Then
            ' In employee view ProjIdSelecte follows the employee ID untrimmed, unlike the trimmed
            ' value stored in project view.
            If Session("ProjIdSelecte") <> txtProject.Text Then
                Session("ProjIdSelecte") = txtProject.Text
            End If
            ' The skip-employee-control popup opens only when PCSecurity(1) is 1; otherwise both
            ' controls show a permission alert and cancel the click. Late binding converts the
            ' string "1" into an index of the Byte array.
            If Session("PCSecurity")("1") = 1 Then
                imgSkipECFor.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../Project/frmSkipEmployeeControlFor.aspx','SkipEmployeeControl','status=0,top=230,left=400,toolbar=0,,scrollbars=0,resizable=0,width=570,Height=490'); Nwnd.focus();")
                lnkSkipECFor.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../Project/frmSkipEmployeeControlFor.aspx','SkipEmployeeControl','status=0,top=230,left=400,toolbar=0,,scrollbars=0,resizable=0,width=570,Height=490'); Nwnd.focus();")
            Else
                imgSkipECFor.Attributes.Add("onclick", "JavaScript:alert('You do not have permission to access this page.Please contact your System Administrator.');return false;")
                lnkSkipECFor.Attributes.Add("onclick", "JavaScript:alert('You do not have permission to access this page.Please contact your System Administrator.');return false;")
            End If
        End If
    End Sub

    ''' <summary>
    ''' The close button and the close link both go through fp_FormClose.
    ''' </summary>
    Private Sub btnClose_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnClose.Click
        fp_FormClose()
    End Sub

    Private Sub lnkClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkClose.Click
        fp_FormClose()
    End Sub

    ''' <summary>
    ''' Returns to the page named by pReturnFrom and passes the current ID, plus pRowindex for the
    ''' employee page; without pReturnFrom it registers the client LogoutNavigator script.
    ''' Response.Redirect ends the response, so the final registration is reached only when
    ''' pReturnFrom is absent or holds another value. A second registration with the same type and
    ''' key is ignored, so the script is emitted once.
    ''' </summary>
    Private Sub fp_FormClose()
        Me.Page.Dispose()
        If Not String.IsNullOrEmpty(Request.QueryString("pReturnFrom")) Then
            If Request.QueryString("pReturnFrom").Trim = "pEmployee" Then
                Response.Redirect("..\Employee\EmployeeView.aspx?EmployeeID=" & txtProject.Text & "&pRowindex=" & Request.Params("pRowindex"))
            ElseIf Request.QueryString("pReturnFrom").Trim = "pProject" Then
                Response.Redirect("ProjectEdit.aspx?ProjectID=" & txtProject.Text & "")
            End If
        Else
            Me.Page.ClientScript.RegisterStartupScript(GetType(ProjectControl), "Alert Message", "<script language=Javascript> LogoutNavigator(); </script>")
        End If
        Me.Page.ClientScript.RegisterStartupScript(GetType(ProjectControl), "Alert Message", "<script language=Javascript> LogoutNavigator(); </script>")
    End Sub

    ''' <summary>
    ''' The report name follows the view; when neither label matches, no report opens.
    ''' </summary>
    Private Sub btnPrint_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnPrint.Click
        If ddViewBy.Text = Session("gs_Project_CusLabels_0") Then
            gp_OpenReport("Project Control1", Session, Me.Page, True, False)
        ElseIf ddViewBy.Text = Session("gs_Employee_CusLabels_0") Then
            gp_OpenReport("Employee Control", Session, Me.Page, True, False)
        End If
    End Sub

    Private Sub lnkPrint_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrint.Click
        If ddViewBy.Text = Session("gs_Project_CusLabels_0") Then
            gp_OpenReport("Project Control1", Session, Me.Page, True, False)
        ElseIf ddViewBy.Text = Session("gs_Employee_CusLabels_0") Then
            gp_OpenReport("Employee Control", Session, Me.Page, True, False)
        End If
    End Sub

    ''' <summary>
    ''' Changing vendor display always switches to the first radio's list and reloads it from page
    ''' one. Page_Load has already chosen EmpVen or Employees from the posted checkbox state on this
    ''' request. In employee view, the block below sets the vendor list source and popup again when
    ''' the box is ticked.
    ''' </summary>
    Private Sub chkShowVendors_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkShowVendors.CheckedChanged
        If ddViewBy.Text = Session("gs_Project_CusLabels_0") Then
            GridProjectControl.CurrentPageIndex = 0
            rbExpense.Checked = False
            rbActivity.Checked = False
            rbEmployee.Checked = True
            fp_Load_Grid(WebSuite.BQENUMS.BQWS_FillGridAS.Employee, chkOnlyAssigned.Checked, chkUnAssigned.Checked)
            pAssign.Style("visibility") = "visible"
            pAssign.Style("display") = "block"
        ElseIf ddViewBy.Text = Session("gs_Employee_CusLabels_0") Then
            GridProjectControl.CurrentPageIndex = 0
            rbExpense.Checked = False
            rbActivity.Checked = False
            rbEmployee.Checked = True
            fp_Load_Grid(WebSuite.BQENUMS.BQWS_FillGridAS.Project, chkOnlyAssigned.Checked, chkUnAssigned.Checked)
            If chkShowVendors.Checked Then
                Session("ProjCtrl2Proj") = obj.GetDataTable(WebSuite.BQENUMS.BQWS_TableName.EmpVen, WebSuite.BQENUMS.BQWS_Status.Active, WebSuite.BQENUMS.BQWS_CallingPage.TimeCardPage, "")
                imgList.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=2&ReqObj=1&reqtextbxName=txtProject&PCEmpMNGR=True&status=1&CRul=False&flts=True','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();document.getElementById('hdnProject').value=1;return false;")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Loads one page of grid data for the ID in the box; AssignTo names what is listed against
    ''' that ID. When the box is empty it returns without touching the grid, so the previous rows
    ''' stay. The BL object receives the filters, paging from CurrentPageIndex and ddRows, the
    ''' vendor and active flags, and PCSecurity(4) as ViewAllProject.
    ''' </summary>
    Private Sub fp_Load_Grid(ByVal AssignTo As WebSuite.BQENUMS.BQWS_FillGridAS, ByVal ShowOnlyAssigned As Boolean, ByVal ShowOnlyUnAssigned As Boolean)
        If txtProject.Text.Length < 1 Then
            Exit Sub
        End If

        Dim dr As DataRow
        Dim dt As DataTable
        Dim r As Integer
        Dim ddClass As DropDownList
        Dim obj_BL_PC As BL_ProjectControl
        If Session("gs_DataProvider").ToUpper = "JET" Then
            obj_BL_PC = New BL_ProjectControl(WebSuite.BQENUMS.BQWS_DataBaseType.MSAccess)
        Else
            obj_BL_PC = New BL_ProjectControl(WebSuite.BQENUMS.BQWS_DataBaseType.SQL)
        End If
        obj_BL_PC.ConnectionString = CStr(Session("gs_ConnectString"))
        obj_BL_PC.ShowOnlyAssigned = ShowOnlyAssigned
        obj_BL_PC.ShowOnlyUnAssigned = ShowOnlyUnAssigned
        obj_BL_PC.MaximumRecords = MaximumRecords
        ' CShort limits both the page index and the page size to 32767.
        obj_BL_PC.CurrentPage = CShort(GridProjectControl.CurrentPageIndex)
        obj_BL_PC.PageSize = CShort(ddRows.SelectedValue)
        obj_BL_PC.ShowVendors = chkShowVendors.Checked
        obj_BL_PC.ShowActive = chkShowActive.Checked
        Dim objUserMgmt As UserManagement
        obj_BL_PC.ViewAllProject = CShort(Session("PCSecurity")("4"))
        ' The view sets ControlStatus and which ID is filled in: employee view sets EmployeeID,
        ' and any other view sets ProjectID.
        If ddViewBy.Text = Session("gs_Employee_CusLabels_0") Then
            obj_BL_PC.ControlStatus = "Employee"
            obj_BL_PC.EmployeeID = txtProject.Text.Trim
        Else
            obj_BL_PC.ControlStatus = "Project"
            obj_BL_PC.ProjectID = txtProject.Text.Trim
        End If
        ' The grid's page size also comes from ddRows, so it matches the page size sent to the
        ' data layer.
        GridProjectControl.PageSize = CInt(ddRows.SelectedValue)
        ProjCtrl_Dt = obj_BL_PC.FillGrid(AssignTo)
        GridProjectControl.DataSource = ProjCtrl_Dt
        GridProjectControl.DataBind()
        r = 0
        Dim cnGlobal As OleDbConnection
        If ProjCtrl_Dt IsNot Nothing Then
            ' Each grid row's classification dropdown is bound to every distinct non-empty
            ' employee title and project-control classification. An empty row is inserted at
            ' position 0 so no classification can be chosen. The query runs once per row, and row
            ' r of ProjCtrl_Dt is taken to belong to grid item r.
            For r = 0 To GridProjectControl.Items.Count - 1
                If GridProjectControl.Items.Count = r Then Exit For
                ddClass = CType(GridProjectControl.Items(r).FindControl("ddPCClassification"), DropDownList)
                cnGlobal = CType(System.Web.HttpContext.Current.Session("cnGlobal"), OleDbConnection)
                dt = gf_GetDataTable2(cnGlobal, "Select DISTINCT Employee.EmpTitle as EClassification from Employee where Employee.EmpTitle <>'' UNION Select DISTINCT ProjectControl.Classification as EClassification from ProjectControl  where  ProjectControl.Classification  <>'';")
                dr = dt.NewRow
                dr(0) = ""
                dt.Rows.InsertAt(dr, 0)
                ddClass.DataSource = dt
                ddClass.DataTextField = "EClassification"
                ddClass.DataValueField = "EClassification"
                ddClass.DataBind()
                ' When fields 5 and 6 of the row and the row's classification text box are all
                ' empty, the text box gets the title of the employee whose ID is in field 0, with
                ' quotes doubled as in Page_Load.
                If ProjCtrl_Dt.Rows(r)(5).ToString = "" And ProjCtrl_Dt.Rows(r)(6).ToString = "" AndAlso CType(GridProjectControl.Items(r).FindControl("txtPCClassification"), TextBox).Text = "" Then
                    CType(GridProjectControl.Items(r).FindControl("txtPCClassification"), TextBox).Text = gf_ExecuteQueryScalar("SELECT EmpTitle FROM Employee WHERE EmployeeID='" & ProjCtrl_Dt.Rows(r)(0).ToString.Replace("'", "''") & "';", CType(Session("cnGlobal"), OleDbConnection))
                End If
            Next
        End If
        ' The loaded table is also kept in session under ProjCtrl_Dt.
        Session("ProjCtrl_Dt") = ProjCtrl_Dt
        objUserMgmt = New UserManagement
        ' fp_BindGridCheckBox receives the index of the first row on the current page,
        ' CurrentPageIndex times PageSize; page index 2 with 20 rows per page gives 40. CShort
        ' limits that product to 32767.
        objUserMgmt.fp_BindGridCheckBox(ProjCtrl_Dt, GridProjectControl, "chkProjCtrl", "IsAssigned", CShort(GridProjectControl.CurrentPageIndex * GridProjectControl.PageSize), Me.Page, 3, CStr(-1))
        If Not obj_BL_PC Is Nothing Then
            obj_BL_PC = Nothing
        End If
        If Not objUserMgmt Is Nothing Then
            objUserMgmt = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Sets the headers and visibility of the eight grid columns from the checked radio. Columns 3
    ''' and 4 (Billable, Control Billable) show only for activities and expenses, and columns 6 and
    ''' 7 only when rbEmployee lists employees. With no radio checked, nothing changes.
    ''' </summary>
    Private Sub GridAttributes()
        If rbEmployee.Checked Then
            ' rbEmployee.Text shows which entity the first radio lists: the employee label in
            ' project view, the project label in employee view.
            If rbEmployee.Text = CStr(Session("gs_Employee_CusLabels_0")) Then
                GridProjectControl.Columns(0).HeaderText = CStr(Session("gs_Employee_CusLabels_0") & " ID")
                GridProjectControl.Columns(1).HeaderText = CStr(Session("gs_Employee_CusLabels_0") & " Name")
                GridProjectControl.Columns(2).HeaderText = "Assign"
                GridProjectControl.Columns(3).Visible = False
                GridProjectControl.Columns(3).HeaderText = "Vendor"
                GridProjectControl.Columns(4).Visible = False
                GridProjectControl.Columns(5).HeaderText = "Active"
                GridProjectControl.Columns(6).Visible = True

                GridProjectControl.Columns(7).Visible = True


            ElseIf rbEmployee.Text = CStr(Session("gs_Project_CusLabels_0")) Then

                GridProjectControl.Columns(0).HeaderText = CStr(Session("gs_Project_CusLabels_0") & " ID")
                GridProjectControl.Columns(1).HeaderText = CStr(Session("gs_Project_CusLabels_0") & " Name")
                GridProjectControl.Columns(2).HeaderText = "Assign"
                GridProjectControl.Columns(3).Visible = False
                GridProjectControl.Columns(4).Visible = False
                GridProjectControl.Columns(5).HeaderText = "Active"
                GridProjectControl.Columns(6).Visible = False

                GridProjectControl.Columns(7).Visible = False

            End If
        ElseIf rbActivity.Checked Then

            GridProjectControl.Columns(0).HeaderText = CStr(Session("Activity_CustomLabel") & " ID")
            GridProjectControl.Columns(1).HeaderText = CStr(Session("Activity_CustomLabel") & " Description")
            GridProjectControl.Columns(2).HeaderText = "Assign"
            GridProjectControl.Columns(3).Visible = True
            GridProjectControl.Columns(3).HeaderText = "Billable"
            GridProjectControl.Columns(4).Visible = True
            GridProjectControl.Columns(4).HeaderText = "Control Billable"

            GridProjectControl.Columns(5).HeaderText = "Active"
            GridProjectControl.Columns(6).Visible = False

            GridProjectControl.Columns(7).Visible = False

        ElseIf rbExpense.Checked Then
            GridProjectControl.Columns(0).HeaderText = CStr(Session("EC_CustomLabel") & " ID")
            GridProjectControl.Columns(1).HeaderText = CStr(Session("EC_CustomLabel") & " Description")
            GridProjectControl.Columns(2).HeaderText = "Assign"
            GridProjectControl.Columns(3).Visible = True
            GridProjectControl.Columns(3).HeaderText = "Billable"
            GridProjectControl.Columns(4).Visible = True
            GridProjectControl.Columns(4).HeaderText = "Control Billable"
            GridProjectControl.Columns(5).HeaderText = "Active"
            GridProjectControl.Columns(6).Visible = False

            GridProjectControl.Columns(7).Visible = False


        End If

    End Sub

    ''' <summary>
    ''' Reloads the grid for the checked radio and keeps the current filters. The first radio maps
    ''' to Employee or Project by its text, so the same call works in both views. With no radio
    ''' checked, nothing loads.
    ''' </summary>
    Private Sub fp_CallGrid_Load()

        If (rbEmployee.Checked = True) And (rbEmployee.Text = CStr(Session("gs_Employee_CusLabels_0"))) Then
            fp_Load_Grid(WebSuite.BQENUMS.BQWS_FillGridAS.Employee, chkOnlyAssigned.Checked, chkUnAssigned.Checked)
        ElseIf (rbEmployee.Checked = True) And (rbEmployee.Text = CStr(Session("gs_Project_CusLabels_0"))) Then


            fp_Load_Grid(WebSuite.BQENUMS.BQWS_FillGridAS.Project, chkOnlyAssigned.Checked, chkUnAssigned.Checked)
        ElseIf rbActivity.Checked Then

            fp_Load_Grid(WebSuite.BQENUMS.BQWS_FillGridAS.Activity, chkOnlyAssigned.Checked, chkUnAssigned.Checked)
        ElseIf rbExpense.Checked Then


            fp_Load_Grid(WebSuite.BQENUMS.BQWS_FillGridAS.Expense, chkOnlyAssigned.Checked, chkUnAssigned.Checked)
        End If
    End Sub


    ''' <summary>
    ''' Sets the help and copy-dialog scripts for the view current on first load. The copy script
    ''' defines a string trim for its check and alerts with the view's label when the ID box is
    ''' blank. Otherwise it opens frmProjEmpCopyToDialog and returns false, so the click does not
    ''' post back.
    ''' </summary>
    Private Sub fp_AddControlAttributes()

        If ddViewBy.Text = CStr(Session("gs_Project_CusLabels_0")) Then


            lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/project_control.htm','false')") 'HREF FOR SMARTHELP
            btnHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/project_control.htm','false');return false;")

            btnClone.Attributes.Add("onclick", "JavaScript:try{ String.prototype.trim = function() { a = this.replace(/^\s+/, ''); return a.replace(/\s+$/, '');}; if (document.getElementById('txtProject').value.trim()==''){ alert('Please select' +  ' " & Session("gs_Project_CusLabels_0") & " ' +  'ID.');} else {var Nwnd= window.open('frmProjEmpCopyToDialog.aspx','CopyTo','status=0,top=300,left=200,toolbar=0,height=245,scrollbars=0,resizable=0,width=455');Nwnd.focus();return false; }}catch(e){} ")
            lnkClone.Attributes.Add("onclick", "JavaScript:try{ String.prototype.trim = function() { a = this.replace(/^\s+/, ''); return a.replace(/\s+$/, '');}; if (document.getElementById('txtProject').value.trim()==''){ alert('Please select' +  ' " & Session("gs_Project_CusLabels_0") & " ' +  'ID.');} else {var Nwnd= window.open('frmProjEmpCopyToDialog.aspx','CopyTo','status=0,top=300,left=200,toolbar=0,height=245,scrollbars=0,resizable=0,width=455');Nwnd.focus();return false; }}catch(e){} ")

        ElseIf ddViewBy.Text = CStr(Session("gs_Employee_CusLabels_0")) Then

            lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/employee_control.htm','false')") 'HREF FOR SMARTHELP
            btnHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/employee_control.htm','false');return false;")
            btnClone.Attributes.Add("onclick", "JavaScript:try{ String.prototype.trim = function() { a = this.replace(/^\s+/, ''); return a.replace(/\s+$/, '');}; if (document.getElementById('txtProject').value.trim()==''){ alert('Please select' +  ' " & Session("gs_Employee_CusLabels_0") & " ' +  'ID.');} else {var Nwnd= window.open('frmProjEmpCopyToDialog.aspx','CopyTo','status=0,top=300,left=200,toolbar=0,height=245,scrollbars=0,resizable=0,width=455');Nwnd.focus();return false; }}catch(e){} ")
            lnkClone.Attributes.Add("onclick", "JavaScript:try{ String.prototype.trim = function() { a = this.replace(/^\s+/, ''); return a.replace(/\s+$/, '');}; if (document.getElementById('txtProject').value.trim()==''){ alert('Please select' +  ' " & Session("gs_Employee_CusLabels_0") & " ' +  'ID.');} else {var Nwnd= window.open('frmProjEmpCopyToDialog.aspx','CopyTo','status=0,top=300,left=200,toolbar=0,height=245,scrollbars=0,resizable=0,width=455');Nwnd.focus();return false; }}catch(e){} ")

        End If

    End Sub


    ''' <summary>
    ''' Builds PCSecurity, a five-byte array (indexes 0 to 4) in which 1 allows and 0 denies. Every
    ''' slot starts at 1, and the SUPERVISOR user keeps all ones. For other users the stored setting
    ''' string is parsed one digit per slot. Slots 0 and 3 are enforced here when session security
    ''' is on; the other slots are read by Page_Load, fp_Load_Grid, Page_PreRender and
    ''' fp_Bind_Security.
    ''' </summary>
    Private Sub fp_ProjectControlSecurity(ByVal UID As String)
        Dim Grate(4) As Byte
        Dim ecount As Short
        Dim s_SecSetting As String
        Dim i As Short
        For i = 0 To Grate.Length - 1
            Grate(i) = CType("1", Byte)
        Next
        If Session("gs_UserID").ToUpper = "SUPERVISOR" Then ' First
            Grate(0) = 1 : Grate(1) = 1 : Grate(2) = 1 : Grate(3) = 1 : Grate(4) = 1
            Session("PCSecurity") = Grate
        Else
            s_SecSetting = gf_GetSecuritySettings(31, UID, CType(Session("cnGlobal"), OleDbConnection), True, False)
            ' Empty slots between pipes become 1. One pass leaves gaps in runs of pipes, so the
            ' replace is repeated: "|||" becomes "|1||" after one pass and "|1|1|" after two.
            s_SecSetting = s_SecSetting.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
            Try
                ' A leading pipe means the string is also closed by one, so Mid drops both ends:
                ' "|1|1|0|" becomes "1|1|0".
                If Left(s_SecSetting, 1) = "|" Then
                    s_SecSetting = Mid(s_SecSetting, 2, s_SecSetting.Length - 2)
                End If
                ' Reads every second character, one digit per slot: for "1|1|0", positions 0, 2
                ' and 4 give 1, 1 and 0. A character that is not a digit leaves its slot at 1, and
                ' the inner Try drops any entry past the fifth.
                For i = 0 To Len(Trim(s_SecSetting)) - 1 Step 2
                    Try : Grate(ecount) = CType("1", Byte) : Catch : End Try
                    Try : Grate(ecount) = CType(s_SecSetting.Substring(i, 1), Byte) : Catch : End Try
                    ecount += 1
                Next
                Session("PCSecurity") = Grate

                'Fill View all projects option
                If Grate(4) = 0 Then
                    ' When slot 4 is 0, the page-level obj is replaced with a builder whose
                    ' Allow_View_all_proj is "False"; Page_Load depends on this happening before
                    ' it queries obj.
                    If Session("gs_DataProvider").ToUpper = "JET" Then
                        obj = New WebSuite.AJAXEngine.GetDataTables(CType(Session("cnGlobal"), OleDbConnection), WebSuite.BQENUMS.BQWS_DataBaseType.MSAccess)
                    Else
                        obj = New WebSuite.AJAXEngine.GetDataTables(CType(Session("cnGlobal"), OleDbConnection), WebSuite.BQENUMS.BQWS_DataBaseType.SQL)
                    End If
                    obj.FiltersONOFF = True
                    obj.GetAllEmployeeData = True
                    obj.Allow_View_all_proj = "False"
                    obj.CurrentUserLoggedIn = CStr(Session("gs_UserID"))
                End If

            Catch ex As Exception
            End Try

            If Session("gb_SecurityOn") = True Then
                ' With security on, a 0 in slot 0 ends the request with the permission message. A
                ' 0 in slot 3 disables the copy button and link and removes their click scripts.
                If Grate(0) = 0 Then
                    Response.Write(gs_SecurityPermissionMessage)
                    Response.End()
                End If
                If Grate(3) = 0 Then
                    btnClone.Enabled = False
                    lnkClone.Enabled = False
                    btnClone.Attributes.Remove("onclick")
                    lnkClone.Attributes.Remove("onclick")
                End If
            End If

        End If
    End Sub

    ''' <summary>
    ''' The first radio's tooltip names the counterpart entity, matching the relabelling done in
    ''' Page_Load.
    ''' </summary>
    Private Sub ApplyToolTips()

        'ToolTips
        chkOnlyAssigned.ToolTip = "Show only items assigned."
        If ddViewBy.Text = CStr(Session("gs_Project_CusLabels_0")) Then
            rbEmployee.ToolTip = "Show " & CStr(Session("gs_Employee_CusLabels_0")) & "."
        Else
            rbEmployee.ToolTip = "Show " & CStr(Session("gs_Project_CusLabels_0")) & "."
        End If
        rbActivity.ToolTip = "Show " & CStr(Session("Activity_CustomLabel")) & "."
        rbExpense.ToolTip = "Show " & CStr(Session("EC_CustomLabel")) & "."

        btnClone.ToolTip = "Click to copy current settings"
        lnkClone.ToolTip = "Click to copy current settings"
        btnFromBudget.ToolTip = "Link a " & CStr(Session("Budget_CustomLabel")) & " to a selected " & CStr(Session("gs_Project_CusLabels_0")) & "."
        lnkFromBudget.ToolTip = "Link a " & CStr(Session("Budget_CustomLabel")) & " to a selected " & CStr(Session("gs_Project_CusLabels_0")) & "."

        btnPrint.ToolTip = "Print The Report"
        lnkPrint.ToolTip = "Print The Report"
        btnSave.ToolTip = "Save Record"
        lnkSave.ToolTip = "Save Record"

    End Sub

    ''' <summary>
    ''' Entering or changing the ID reloads the grid from page one and records the ID and view in
    ''' session for other pages. It then re-applies security and row locks and moves focus to the
    ''' first radio. chkShowActive_CheckedChanged calls it directly with Nothing arguments to force
    ''' a full reload.
    ''' </summary>
    Protected Sub txtProject_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtProject.TextChanged

        GridProjectControl.CurrentPageIndex = 0
        If txtProject.Text.Length > 0 Then
            fp_CallGrid_Load()
        End If

        Session("ProjIdSelecte") = txtProject.Text.Trim


        If ddViewBy.Text = CType(Session("gs_Employee_CusLabels_0").ToString, String) Then
            Session("Viewby") = Session("gs_Employee_CusLabels_0").ToString
        ElseIf ddViewBy.Text = CType(Session("gs_Project_CusLabels_0").ToString, String) Then
            Session("Viewby") = Session("gs_Project_CusLabels_0").ToString
        End If
        Session("ProjIdSelecte") = txtProject.Text.Trim
        pAssign.Style("visibility") = "visible"
        pAssign.Style("display") = "block"

        ' Security is re-applied here as well as in Page_PreRender; fp_Bind_Security works on the
        ' ProjCtrl_Dt that was just loaded.
        fp_ProjectControlSecurity(CStr(Session("gs_UserID")))
        fp_Bind_Security()
        rbEmployee.Focus()
    End Sub

#Region "Refresh"

    Protected Sub btnRefresh_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnRefresh.Click
        fp_Refresh()
    End Sub

    Protected Sub lnkRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkRefresh.Click
        fp_Refresh()
    End Sub


    ''' <summary>
    ''' Used by the refresh button, the refresh link and the first page load. It returns to page one
    ''' and reloads only when the ID box is non-empty.
    ''' </summary>
    Private Sub fp_Refresh()
        GridProjectControl.CurrentPageIndex = 0
        If txtProject.Text.Length > 0 Then
            fp_CallGrid_Load()
        End If

    End Sub


#End Region

#Region "Save "
    ''' <summary>
    ''' Passes the grid itself to BL_ProjectControl to be saved. Only the current view's ID is set:
    ''' a non-empty ProjectID selects the project save, otherwise a non-empty EmployeeID selects the
    ''' employee save. The checked radio picks the control type. Afterwards a confirmation script
    ''' and an event-log entry for the ID are written.
    ''' </summary>
    Private Sub fp_Save()
        Dim obj_DL_PC As BL_ProjectControl
        If Session("gs_DataProvider").ToUpper = "JET" Then
            obj_DL_PC = New BL_ProjectControl(WebSuite.BQENUMS.BQWS_DataBaseType.MSAccess)
        Else
            obj_DL_PC = New BL_ProjectControl(WebSuite.BQENUMS.BQWS_DataBaseType.SQL)
        End If
        obj_DL_PC.ConnectionString = CStr(Session("gs_ConnectString"))

        If ddViewBy.Text = CStr(Session("gs_Project_CusLabels_0")) Then 'Project
            If txtProject.Text.Length > 0 Then
                obj_DL_PC.ProjectID = txtProject.Text.Trim
            End If
        ElseIf ddViewBy.Text = CStr(Session("gs_Employee_CusLabels_0")) Then 'Employee
            If txtProject.Text.Length > 0 Then
                obj_DL_PC.EmployeeID = txtProject.Text.Trim
            End If
        End If

        ' The data layer receives the grid's page size, MaximumRecords 1000 and GetAllRows True
        ' along with the grid.
        obj_DL_PC.PageSize = CShort(GridProjectControl.PageSize)
        obj_DL_PC.MaximumRecords = 1000
        obj_DL_PC.GetAllRows = True

        If obj_DL_PC.ProjectID <> "" Then  'Save for Project
            If rbEmployee.Checked Then

                obj_DL_PC.SaveProjectControl(GridProjectControl, WebSuite.BQENUMS.BQWS_ProjectControlType.Employee)

            ElseIf rbActivity.Checked Then

                obj_DL_PC.SaveProjectControl(GridProjectControl, WebSuite.BQENUMS.BQWS_ProjectControlType.Activity)

            ElseIf rbExpense.Checked Then

                obj_DL_PC.SaveProjectControl(GridProjectControl, WebSuite.BQENUMS.BQWS_ProjectControlType.Expense)

            End If


            If Not obj_DL_PC Is Nothing Then
                obj_DL_PC = Nothing
            End If

        ElseIf obj_DL_PC.EmployeeID <> "" Then 'Save for Employee
            If rbEmployee.Checked Then

                'Saving only the changed status 
                obj_DL_PC.SaveEmployeeControl(GridProjectControl, WebSuite.BQENUMS.BQWS_EmployeeControlType.Project)

            ElseIf rbActivity.Checked Then

                obj_DL_PC.SaveEmployeeControl(GridProjectControl, WebSuite.BQENUMS.BQWS_EmployeeControlType.Activity)

            ElseIf rbExpense.Checked Then

                obj_DL_PC.SaveEmployeeControl(GridProjectControl, WebSuite.BQENUMS.BQWS_EmployeeControlType.Expense)
            End If

            If Not obj_DL_PC Is Nothing Then
                obj_DL_PC = Nothing
            End If
        End If
        ' The script is keyed by the Employee_EmployeeView type, so its key does not collide with
        ' blocks registered under ProjectControl.
        Me.Page.ClientScript.RegisterClientScriptBlock( _
                       GetType(Employee_EmployeeView), _
                       "Confirmation Message", _
                       "<script language=Javascript> gf_DisplayUpdateAddMessage('" & _
                       "Data saved successfully" & "','" & "MID" & _
                       "'); </script>")
        WriteToEventLogFile(Session("gs_UserID").ToString, "Project Control", "Modify", txtProject.Text)

    End Sub
#End Region

#End Region

#End Region


    Protected Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Unload
        imgList.Attributes.Remove("onclick")
    End Sub

    ''' <summary>
    ''' Mirrors chkOnlyAssigned_CheckedChanged: it clears the other filter and reloads from page
    ''' one, and when unassigned items are shown it forces show-active on and disabled. Unticking
    ''' this box does not re-enable show-active here.
    ''' </summary>
    Protected Sub chkUnAssigned_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkUnAssigned.CheckedChanged

        chkOnlyAssigned.Checked = False

        GridProjectControl.CurrentPageIndex = 0
        fp_CallGrid_Load()
        If chkUnAssigned.Checked Then
            chkShowActive.Enabled = False
            chkShowActive.Checked = True
        End If
        pAssign.Style("visibility") = "visible"
        pAssign.Style("display") = "block"
    End Sub
    ''' <summary>
    ''' Returns True as soon as any security setting in the list is on for the user, and False when
    ''' none is. The comma string is read as pairs: each even position gives the first argument of
    ''' fp_GetSpecificSecurity and the next position the second. The full list holds 25 pairs and
    ''' the short one 2; an odd count would make TEEL(i + 1) run past the end.
    ''' </summary>
    Public Function fp_IsEmployeeControlOn(ByVal s_UserID As String, Optional ByVal bTEELOnly As Boolean = False) As Boolean
        obj1 = New DL_ProjectControl
        'Setting TEELOnly values for SupportChanges features.
        '8     1   Time Only 
        '22    0   Timecard Entry by Day
        '10    0   Timecard Entry by Week
        '22    1   Grid entry
        Dim TEEL() As String
        Dim s_TEEL As String
        If bTEELOnly = False Then
            s_TEEL = "1,11,2,5,4,12,5,8,6,15,8,22,10,22,11,6,12,6,13,11,14,10,16,14,21,11,23,8,24,1,25,1,33,8,34,4,39,1,41,5,44,6,46,5,19,4,18,4,17,12"
        Else
            'Used for Gateway Setup Changes
            s_TEEL = "8,22,10,22"
        End If
        Dim i As Short

        TEEL = s_TEEL.Split(CChar(","))

        ' With "8,22,10,22" the loop runs for i = 0 and i = 2, calling with (8, 22) and then (10,
        ' 22).
        For i = 0 To TEEL.Length - 1 Step 2
            If obj1.fp_GetSpecificSecurity(CType(Session("cnGlobal"), OleDbConnection), CShort(TEEL(i)), CShort(TEEL(i + 1)), 1, s_UserID) Then
                Return True
            End If
        Next
        Return False

    End Function

    ''' <summary>
    ''' Treated as a change of ID, so the grid reloads with the new active filter and security is
    ''' re-applied.
    ''' </summary>
    Protected Sub chkShowActive_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkShowActive.CheckedChanged

        txtProject_TextChanged(Nothing, Nothing)
        pAssign.Style("visibility") = "visible"
        pAssign.Style("display") = "block"
    End Sub

#Region "Cancel"
    ''' <summary>
    ''' Cancel discards unsaved ticks by reloading the current list from the database.
    ''' </summary>
    Protected Sub btncancel_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btncancel.Click
        fp_RebindGrid()
    End Sub

    Protected Sub lnkcancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkcancel.Click
        fp_RebindGrid()
    End Sub
    ''' <summary>
    ''' Unlike fp_CallGrid_Load, this chooses the list from the dropdown. When neither the first
    ''' radio nor the activity radio is checked it loads expenses, and it keeps the current page
    ''' index.
    ''' </summary>
    Private Sub fp_RebindGrid()
        If txtProject.Text <> "" Then
            If ddViewBy.Text = Session("gs_Employee_CusLabels_0") Then
                If rbEmployee.Checked = True Then
                    fp_Load_Grid(WebSuite.BQENUMS.BQWS_FillGridAS.Project, chkOnlyAssigned.Checked, chkUnAssigned.Checked)
                ElseIf rbActivity.Checked Then
                    fp_Load_Grid(WebSuite.BQENUMS.BQWS_FillGridAS.Activity, chkOnlyAssigned.Checked, chkUnAssigned.Checked)
                Else
                    fp_Load_Grid(WebSuite.BQENUMS.BQWS_FillGridAS.Expense, chkOnlyAssigned.Checked, chkUnAssigned.Checked)
                End If

            ElseIf ddViewBy.Text = Session("gs_Project_CusLabels_0") Then
                If rbEmployee.Checked = True Then
                    fp_Load_Grid(WebSuite.BQENUMS.BQWS_FillGridAS.Employee, chkOnlyAssigned.Checked, chkUnAssigned.Checked)
                ElseIf rbActivity.Checked Then
                    fp_Load_Grid(WebSuite.BQENUMS.BQWS_FillGridAS.Activity, chkOnlyAssigned.Checked, chkUnAssigned.Checked)
                Else
                    fp_Load_Grid(WebSuite.BQENUMS.BQWS_FillGridAS.Expense, chkOnlyAssigned.Checked, chkUnAssigned.Checked)
                End If
            End If
        End If

    End Sub

#End Region

    ''' <summary>
    ''' Locks grid controls according to PCSecurity. A 0 in slot 2 disables ticked assign and
    ''' control-billable boxes, so they cannot be unticked. A 0 in slot 3 disables unticked ones, so
    ''' nothing new can be ticked. A 0 in slot 1 disables the control-billable box and both
    ''' classification controls. Rows are matched by position, and the loop stops at the shorter of
    ''' the table and the grid.
    ''' </summary>
    Public Sub fp_Bind_Security()
        Dim chk As CheckBox
        Dim r As Integer = 0
        Dim Dgi As DataGridItem = Nothing
        Dim WSNumber As String = ""
        If ProjCtrl_Dt IsNot Nothing Then
            For r = 0 To ProjCtrl_Dt.Rows.Count - 1
                If GridProjectControl.Items.Count = r Then Exit For
                chk = CType(GridProjectControl.Items(r).FindControl("chkProjCtrl"), CheckBox)
                If chk IsNot Nothing Then
                    If Session("PCSecurity")("2") = 0 Then
                        If CType(GridProjectControl.Items(r).FindControl("chkProjCtrl"), CheckBox).Checked = True Then
                            CType(GridProjectControl.Items(r).FindControl("chkProjCtrl"), CheckBox).Enabled = False
                        End If

                        If CType(GridProjectControl.Items(r).FindControl("chkCtrlBillable"), CheckBox).Checked = True Then
                            CType(GridProjectControl.Items(r).FindControl("chkCtrlBillable"), CheckBox).Enabled = False
                        End If
                    End If
                    If Session("PCSecurity")("3") = 0 Then
                        If CType(GridProjectControl.Items(r).FindControl("chkProjCtrl"), CheckBox).Checked = False Then
                            CType(GridProjectControl.Items(r).FindControl("chkProjCtrl"), CheckBox).Enabled = False
                        End If

                        If CType(GridProjectControl.Items(r).FindControl("chkCtrlBillable"), CheckBox).Checked = False Then
                            CType(GridProjectControl.Items(r).FindControl("chkCtrlBillable"), CheckBox).Enabled = False
                        End If
                    End If
                    If Session("PCSecurity")("1") = 0 Then
                        CType(GridProjectControl.Items(r).FindControl("chkCtrlBillable"), CheckBox).Enabled = False
                        CType(GridProjectControl.Items(r).FindControl("txtPCClassification"), TextBox).Enabled = False
                        CType(GridProjectControl.Items(r).FindControl("ddPCClassification"), DropDownList).Enabled = False

                    End If
                End If


            Next
        End If
    End Sub



    ''' <summary>
    ''' Opens the re-assign page by redirect. When that page sends the user back, Page_Load sees it
    ''' in UrlReferrer and reselects the matching tab.
    ''' </summary>
    Protected Sub EmployeeReAssign_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles EmployeeReAssign.Click
        Response.Redirect("..\Project\Re-AssignEmployee.aspx?pectrl=True")
    End Sub
End Class
End Namespace
