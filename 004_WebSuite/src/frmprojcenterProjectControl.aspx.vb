' Serves one page that edits the links between a chosen project or employee and the employees,
' projects, activities or expense items tied to it. Page_Load checks the session and the main
' permission, settles the view from the ddViewBy choice, the query string or session return flags,
' and wires the picker and help scripts. Most event handlers then change a filter or the chosen ID
' and go through CallGrid_Load or Grid_load, which asks BL_ProjectControl for a page of rows and
' binds GridProjectControl. ProjectControlSecurity turns the user's permission string into
' Session("PCSecurity"), which Grid_load and fp_Bind_Security read, and Page_PreRender reapplies
' both after every handler so freshly bound rows are locked as the flags demand. Fields last one
' request only, so state that must survive postbacks lives in Session keys such as ProjCtrl2Proj,
' ProjIdSelecte, Viewby and ChkGroup.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Public Class ProjectCenter_frmprojcenterProjectControl
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Copied from Session("MaximumRecords") on each load and handed to the business object by
    ''' Grid_load.
    ''' </summary>
    Private MaximumRecords As Integer
    ''' <summary>
    ''' Table bound by the latest Grid_load in this request; fp_Bind_Security walks its rows, so it
    ''' is Nothing and the row lock-down does nothing until a grid load has run in the same request.
    ''' </summary>
    Private ProjCtrl_Dt As DataTable
    Private dt_Table As DataTable

    ''' <summary>
    ''' 'Create and instance for Data Layer (Do not instantiate Bao Layer instance here)
    ''' </summary>
    ''' <remarks></remarks>
    '*********************************************************************************************** 
    Private _obj_DL_ProjCtrl As BQWebSuite_ProjectControl.DL_ProjectControl
    ''' <summary>
    ''' Lookup helper built by Page_Load on every request that passes the checks;
    ''' ProjectControlSecurity may replace it with a user-limited instance, and
    ''' chkShowVendors_CheckedChanged reuses whichever instance is current.
    ''' </summary>
    Private obj As AJAXEngine.GetDataTables
    ''' <summary>
    ''' Created afresh by fp_IsEmployeeControlOn on each call.
    ''' </summary>
    Private obj1 As BQWebSuite_ProjectControl.DL_ProjectControl

    ''' <summary>
    ''' Order matters here: the session and permission checks can end the request early, the lookup
    ''' block rebuilds obj and the picker script for the current view, the first-visit block fills
    ''' the view list and loads the first grid, and the ViewbyReturn and ViewBYAssign blocks then
    ''' override the view when another page asked for one. Event handlers run after this method and
    ''' see the state it leaves.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Clearing this key first means the lookup block further down runs on every request that
        ' gets past the session and permission checks, first visit or postback, so obj is built
        ' before any handler runs.
        Session("ProjCtrl2Proj") = Nothing
        'remove event listener for the help link
        Me.lnkHelp.Attributes.Remove("onclick")

        'Check session
        If Session("ID") <> Session.SessionID Then
            ' A session ID that no longer matches the stored one means the session was lost or
            ' replaced; the timeout message is written and Response.End stops the request, so no
            ' handler or grid load runs.
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If


        ' Without the main permission flag the request ends here with the permission message and
        ' nothing else is rendered.
        If (Session("MainSecurity_PROJECTCONTROL") = False) Then
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If

        '' This three line code is added to change the tab on click at project section CR # T-00045
        If (Not Request.Params("pSViewBY") Is Nothing And Request.Params("pSViewBY") = "pPC") Then
            ' pSViewBY=pPC picks the project view and pEC the employee view; ViewBYAssign keeps
            ' the choice for the lock-down block at the end of this method. And does not
            ' short-circuit, so both comparisons run, but a missing parameter compares as an empty
            ' string in VB and matches neither code.
            Session("ViewBYAssign") = Session("gs_Project_CusLabels_0")
            Me.ddViewBy.Text = Session("gs_Project_CusLabels_0")
        ElseIf (Not Request.Params("pSViewBY") Is Nothing And Request.Params("pSViewBY") = "pEC") Then
            Session("ViewBYAssign") = Session("gs_Employee_CusLabels_0")
            Me.ddViewBy.Text = Session("gs_Employee_CusLabels_0")
        End If


        ' Coming back from the re-assign page, the parent frame is told to switch to the tab that
        ' matches ViewBYAssign; both scripts share the key Change tab, so at most one is emitted
        ' per response.
        If Me.Page.Request.UrlReferrer IsNot Nothing AndAlso Me.Page.Request.UrlReferrer.ToString().Contains("Re-AssignEmployee.aspx") Then
            If (Session("ViewBYAssign") = Session("gs_Project_CusLabels_0")) Then
                Me.Page.ClientScript.RegisterStartupScript(Me.Page.GetType(), "Change tab", "<script language=Javascript>parent.pageLoadfromTabs(null, 'ts_management', 'Project Control', 'tab_projectcontrol');</script>")
            Else
                Me.Page.ClientScript.RegisterStartupScript(Me.Page.GetType(), "Change tab", "<script language=Javascript>parent.pageLoadfromTabs(null, 'ts_management', 'Employee Control', 'tab_employeecontrol'); </script>")
            End If
        End If

        'Set local variable to maximum record number back from server side userprofile control
        MaximumRecords = Session("MaximumRecords")


        If Session("ProjCtrl2Proj") Is Nothing Then
            ' JET connections are treated as MSAccess and every other provider as SQL; the same
            ' test recurs wherever a data object is built in this class.
            If Session("gs_DataProvider").ToUpper = "JET" Then
                obj = New AJAXEngine.GetDataTables(Session("cnGlobal"), BQENUMS.BQWS_DataBaseType.MSAccess)
            Else
                obj = New AJAXEngine.GetDataTables(Session("cnGlobal"), BQENUMS.BQWS_DataBaseType.SQL)
            End If
            obj.FiltersONOFF = True
            obj.CurrentUserLoggedIn = CStr(Session("gs_UserID"))
            obj.GetAllEmployeeData = True
            ' The list-button script is removed first because attributes persist in view state; if
            ' no branch below adds a new one, no script from an earlier view survives.
            Me.imgList.Attributes.Remove("onclick")
            ' Security must run before the branches below read Session("PCSecurity")(4); when that
            ' flag is 0 ProjectControlSecurity also replaces obj with an instance limited to the
            ' current user.
            ProjectControlSecurity(Session("gs_UserID"))
            fp_Bind_Security()

            ' An empty selection means no view has been picked yet and falls back to the project
            ' view; the fuller project block below is skipped in that case because empty text
            ' matches neither label.
            If CStr(Me.ddViewBy.Text) = "" Then
                Session("Viewby") = Session("gs_Project_CusLabels_0")
                Me.rbEmployee.Text = Session("gs_Employee_CusLabels_0")
                obj.ProjectFieldNames = "ProjectID + ' |. ' + ProjectName"
                ' Active projects are fetched with a display field built from ID, a ' |. '
                ' separator and name, so ID P100 named Alpha gives P100 |. Alpha, and the table is
                ' kept in session under ProjCtrl2Proj.
                Session("ProjCtrl2Proj") = obj.GetDataTable(BQENUMS.BQWS_TableName.Projects, BQENUMS.BQWS_Status.Active, BQENUMS.BQWS_CallingPage.TimeCardPage, "")

                ' Index 4 of the permission array sets the flag in the picker URL: 0 sends
                ' PCEmpMNGR=True, 1 sends False, and any other value leaves the list button with
                ' no script.
                If Session("PCSecurity")(4) = 0 Then ''Viewall Project Employee Managers
                    Me.imgList.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=1&ReqObj=1&reqtextbxName=txtProject&PCEmpMNGR=True&status=1&CRul=False&flts=True','List_Form','status=1,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();document.getElementById('Hidden1').value=1;return false;")
                ElseIf Session("PCSecurity")(4) = 1 Then ''Viewall Project Non-Employee Managers
                    Me.imgList.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=1&ReqObj=1&reqtextbxName=txtProject&PCEmpMNGR=False&status=1&CRul=False&flts=True','List_Form','status=1,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();document.getElementById('Hidden1').value=1;return false;")
                End If
                ' The picker window path sets Hidden1 to 1; when focus comes back to the ID box
                ' the page posts back with txtProject as target so the chosen ID reaches the
                ' server.
                Me.txtProject.Attributes.Add("onfocus", "if( document.getElementById('Hidden1').value==1) __doPostBack('txtProject','');")
                Me.lblProject.Text = Session("gs_Project_CusLabels_0") & " ID:"
                Me.lblProjectName.Text = Session("gs_Project_CusLabels_0") & " Name:"
                Me.btnHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/project_control.htm','false');return false;")
                Me.lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/project_control.htm','false')")
            End If

            ' In the project view the first radio button carries the employee label because the
            ' grid lists employees for the chosen project; the budget import is offered and the
            ' skip-employee-control link hidden.
            If Me.ddViewBy.Text = Session("gs_Project_CusLabels_0") Then
                Me.rbEmployee.Text = Session("gs_Employee_CusLabels_0")
                obj.ProjectFieldNames = "ProjectID + ' |. ' + ProjectName"
                Session("ProjCtrl2Proj") = obj.GetDataTable(BQENUMS.BQWS_TableName.Projects, BQENUMS.BQWS_Status.Active, BQENUMS.BQWS_CallingPage.TimeCardPage, "")
                If Session("PCSecurity")(4) = 0 Then ''Viewall Project Employee Managers
                    Me.imgList.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=1&ReqObj=1&reqtextbxName=txtProject&PCEmpMNGR=True&status=1&CRul=False&flts=True','List_Form','status=1,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();document.getElementById('Hidden1').value=1;return false;")
                ElseIf Session("PCSecurity")(4) = 1 Then ''Viewall Project Non-Employee Managers
                    Me.imgList.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=1&ReqObj=1&reqtextbxName=txtProject&PCEmpMNGR=False&status=1&CRul=False&flts=True','List_Form','status=1,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();document.getElementById('Hidden1').value=1;return false;")
                End If
                Me.txtProject.Attributes.Add("onfocus", "if( document.getElementById('Hidden1').value==1) __doPostBack('txtProject','');")
                Me.lblProject.Text = Session("gs_Project_CusLabels_0") & " ID:"
                Me.lblProjectName.Text = Session("gs_Project_CusLabels_0") & " Name:"
                Me.lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/project_control.htm','false')")
                Me.btnHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/project_control.htm','false');return false;")
                Me.btnFromBudget.Visible = True
                Me.lnkFromBudget.Visible = True
                Me.imgSkipECFor.Visible = False
                Me.lnkSkipECFor.Visible = False
                Me.chkShowVendors.Enabled = True


            ElseIf Me.ddViewBy.Text = Session("gs_Employee_CusLabels_0") Then
                ' In the employee view the captions swap: the first radio button shows the project
                ' label and the grid lists projects for the chosen employee. CallGrid_Load,
                ' GridAttributes and fp_BeforeSave read this caption to tell the two cases apart,
                ' so it must be set before any of them runs.
                Me.rbEmployee.Text = Session("gs_Project_CusLabels_0")

                ' Employees are fetched with a display field of ID, separator and first name.
                obj.ProjectFieldNames = "EmployeeID + ' |. ' +EmpFName"
                Session("ProjCtrl2Proj") = obj.GetDataTable(BQENUMS.BQWS_TableName.Employees, BQENUMS.BQWS_Status.Active, BQENUMS.BQWS_CallingPage.TimeCardPage, "")
                ' The employee picker URL carries ReqObj=0 and no manager flag, unlike the project
                ' picker.
                Me.imgList.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=1&ReqObj=0&reqtextbxName=txtProject&flts=True','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();document.getElementById('Hidden1').value=1;return false;")

                Me.txtProject.Attributes.Add("onfocus", "if( document.getElementById('Hidden1').value==1) __doPostBack('txtProject','');")
                Me.lblProject.Text = Session("gs_Employee_CusLabels_0") & " ID:"
                Me.lblProjectName.Text = Session("gs_Employee_CusLabels_0") & " Name:"
                Me.lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/employee_control.htm','false')")
                Me.btnHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/employee_control.htm','false');return false;")
                Me.btnFromBudget.Visible = False
                Me.lnkFromBudget.Visible = False
                Me.imgSkipECFor.Visible = True
                Me.lnkSkipECFor.Visible = True
                Session("Viewby") = Session("gs_Employee_CusLabels_0")
            End If
        End If
        '*****************************
        'Project Control Initial Set
        '*****************************
        If Page.IsPostBack = False Then
            'Fill number of grid rows dropdown
            gp_FillNumofGridRowsDropdown(ddRows)

            Session("Refresh") = Nothing

            ' The view list is filled only on the first visit, project label first and employee
            ' label second; view state keeps both entries on later postbacks, so adding them again
            ' would duplicate them.
            Me.ddViewBy.Items.Add(Session("gs_Project_CusLabels_0"))
            Me.ddViewBy.Items.Add(Session("gs_Employee_CusLabels_0"))

            ' ControlType is set to ProjectControl or EmployeeControl to match the chosen view, as
            ' ddViewBy_SelectedIndexChanged does when the view changes later.
            If Not Request.Params("pSViewBY") Is Nothing And Request.Params("pSViewBY") = "pPC" Then
                Me.ddViewBy.Text = Session("gs_Project_CusLabels_0")
                Session("Viewby") = Session("gs_Project_CusLabels_0")
                Session("ControlType") = "ProjectControl"
            ElseIf Not Request.Params("pSViewBY") Is Nothing And Request.Params("pSViewBY") = "pEC" Then
                Me.ddViewBy.Text = Session("gs_Employee_CusLabels_0")
                Session("Viewby") = Session("gs_Employee_CusLabels_0")
                Session("ControlType") = "EmployeeControl"
            End If

            ' The ID and name boxes start from the values kept in session under
            ' ProjectID_projcenter and ProjectName_projcenter.
            Me.txtProject.Text = Session("ProjectID_projcenter")
            Me.txtProjectName.Text = Session("ProjectName_projcenter")
            Session("ChkGroup") = "Project"
            ' The first grid is loaded as an employee list with no assignment filters; when the
            ' page was opened for the employee view through ViewBYAssign, the block at the end of
            ' this method reloads it as a project list.
            Grid_load(BQENUMS.BQWS_FillGridAS.Employee, False, False)
            'Add control attributes
            AddControlAttributes()
        Else


            ' On postbacks the ID box is reset from the session value and the display name is read
            ' again from the database for that ID. Single quotes are doubled before the ID goes
            ' into the query, so O'Neil is sent as 'O''Neil'.
            Me.txtProject.Text = Session("ProjectID_projcenter")
            Me.txtProjectName.Text = Session("ProjectName_projcenter")
            If Me.ddViewBy.Text = Session("gs_Project_CusLabels_0") Then
                Me.txtProjectName.Text = gf_ExecuteQueryScalar("SELECT ProjectName FROM Project WHERE ProjectID='" & Me.txtProject.Text.Replace("'", "''") & "';", Session("cnGlobal"))
            ElseIf Me.ddViewBy.Text = Session("gs_Employee_CusLabels_0") Then
                ' For employees the shown name is first and last name joined by a space.
                Me.txtProjectName.Text = gf_ExecuteQueryScalar("SELECT EmpFName + ' ' + EmpLName as EmpName FROM Employee WHERE EmployeeID='" & Me.txtProject.Text.Replace("'", "''") & "';", Session("cnGlobal"))
            End If
        End If
        '#### 2012.12.06 modified for TEL V3
        Me.EmployeeReAssign.Text = "Re-Assign " & Session("gs_Employee_CusLabels_0")
        Me.chkShowVendors.Text = "Show " & Session("VNDRCustonLabel")
        Me.rbActivity.Text = Session("Activity_CustomLabel")
        Me.rbExpense.Text = Session("EC_CustomLabel")
        '#### - 2012.12.06
        Me.txtProject.Attributes.Add("onkeyup", "javascript:GetItemsPC(this,event)")
        ' Browser autocompletion is switched off so it does not get in the way of the key-up
        ' script attached to the same box.
        Me.txtProject.Attributes.Add("autocomplete", "off")

        Me.lnkFromBudget.Text = Session("Budget_CustomLabel")
        Me.lblProjectGroup.Text = "Group"

        ' ViewbyReturn is a one-shot flag: when it names the employee view the page switches to
        ' that view, refills the picker table with employees and loads the project list, and the
        ' key is then set to an empty string so the switch does not repeat on the next request.
        If Session("ViewbyReturn") IsNot Nothing And Session("ViewbyReturn") <> "" Then
            If Session("ViewbyReturn") = Session("gs_Project_CusLabels_0") Then
                Me.ddViewBy.Text = Session("gs_Project_CusLabels_0")
            ElseIf Session("ViewbyReturn") = Session("gs_Employee_CusLabels_0") Then
                Me.ddViewBy.Text = Session("gs_Employee_CusLabels_0")
                Me.btnFromBudget.Visible = False
                Me.lnkFromBudget.Visible = False
                Me.imgSkipECFor.Visible = True
                Me.lnkSkipECFor.Visible = True


                Me.ddViewBy.SelectedValue = Session("gs_Employee_CusLabels_0").ToString

                ' Without a stored employee the ID box is cleared; otherwise the ID and first name
                ' kept in session are restored.
                If Session("txtEmpID") Is Nothing Then
                    Me.txtProject.Text = ""
                Else
                    Me.txtProject.Text = Session("txtEmpID")
                    Me.txtProjectName.Text = Session("txtEmpFName")
                End If


                Me.rbEmployee.Text = Session("gs_Project_CusLabels_0")
                obj.ProjectFieldNames = "EmployeeID + ' |. ' +EmpFName"
                ' The picker table and script are rebuilt for employees here because the lookup
                ' block above chose them from the view list as it stood before this switch.
                Session("ProjCtrl2Proj") = obj.GetDataTable(BQENUMS.BQWS_TableName.Employees, BQENUMS.BQWS_Status.Active, BQENUMS.BQWS_CallingPage.TimeCardPage, "")
                Me.imgList.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=1&ReqObj=0&reqtextbxName=txtProject&flts=True','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();document.getElementById('Hidden1').value=1;return false;")
                Me.txtProject.Attributes.Add("onfocus", "if( document.getElementById('Hidden1').value==1) __doPostBack('txtProject','');")
                Me.lblProject.Text = Session("gs_Employee_CusLabels_0") & " ID:"
                Me.lblProjectName.Text = Session("gs_Employee_CusLabels_0") & " Name:"
                Me.lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/employee_control.htm','false')")
                Me.btnHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/employee_control.htm','false');return false;")
                Session("ChkGroup") = "Employee"
                Grid_load(BQENUMS.BQWS_FillGridAS.Project, False, False)
            End If
            Session("ViewbyReturn") = ""
        End If

        ' Runs only on the first visit after another page set ViewBYAssign, and disables the view
        ' list so the user stays in the view they came for. Any exception, such as a custom label
        ' missing from session, is caught and ignored and the page carries on.
        Try
            ' Employee view: the grid is reloaded as a project list for the employee kept in
            ' txtEmpID.
            If Session("ViewBYAssign") = Session("gs_Employee_CusLabels_0").ToString And Not Page.IsPostBack = True Then
                Me.btnFromBudget.Visible = False
                Me.lnkFromBudget.Visible = False
                Me.imgSkipECFor.Visible = True
                Me.lnkSkipECFor.Visible = True
                Me.ddViewBy.SelectedValue = Session("gs_Employee_CusLabels_0").ToString
                Me.ddViewBy.Enabled = False

                If Session("txtEmpID") Is Nothing Then
                    Me.txtProject.Text = ""
                Else
                    Me.txtProject.Text = Session("txtEmpID")
                    Me.txtProjectName.Text = Session("txtEmpFName")
                End If
                Me.rbEmployee.Text = Session("gs_Project_CusLabels_0")
                obj.ProjectFieldNames = "EmployeeID + ' |. ' +EmpFName"
                Session("ProjCtrl2Proj") = obj.GetDataTable(BQENUMS.BQWS_TableName.Employees, BQENUMS.BQWS_Status.Active, BQENUMS.BQWS_CallingPage.TimeCardPage, "")
                Me.imgList.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=1&ReqObj=0&reqtextbxName=txtProject&flts=True','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();document.getElementById('Hidden1').value=1;return false;")
                Me.txtProject.Attributes.Add("onfocus", "if( document.getElementById('Hidden1').value==1) __doPostBack('txtProject','');")
                Me.lblProject.Text = Session("gs_Employee_CusLabels_0") & " ID:"
                Me.lblProjectName.Text = Session("gs_Employee_CusLabels_0") & " Name:"
                Me.lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/employee_control.htm','false')")
                Me.btnHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/employee_control.htm','false');return false;")
                Session("ChkGroup") = "Employee"
                Grid_load(BQENUMS.BQWS_FillGridAS.Project, False, False)
            ElseIf Session("ViewBYAssign") = Session("gs_Project_CusLabels_0") And Not Page.IsPostBack = True Then
                ' Project view: the ID and name come from ProjectID and ProjectName in session and
                ' ProjIdSelecte is aligned with them; no reload is made here, so the grid keeps
                ' what the first-visit block loaded.
                Me.btnFromBudget.Visible = True
                Me.lnkFromBudget.Visible = True
                Me.imgSkipECFor.Visible = False
                Me.lnkSkipECFor.Visible = False
                Me.ddViewBy.Enabled = False

                Me.txtProject.Text = Session("ProjectID")
                Me.txtProjectName.Text = Session("ProjectName")

                Session("ProjIdSelecte") = Session("ProjectID")
                Me.rbEmployee.Text = Session("gs_Employee_CusLabels_0")
            End If
        Catch Ex As Exception

        End Try

        ' The vendor box state is copied to PCShowVendor on every request that reaches this point.
        If Me.chkShowVendors.Checked = True Then
            Session("PCShowVendor") = True
        ElseIf Me.chkShowVendors.Checked = False Then
            Session("PCShowVendor") = False
        End If

    End Sub

    ''' <summary>
    ''' Runs after Page_Load has already reacted to the new selection and swapped the first radio
    ''' button's caption, so GridAttributes here sets headers for the new view before the grid is
    ''' reloaded without filters.
    ''' </summary>
    Protected Sub ddViewBy_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddViewBy.SelectedIndexChanged

        GridAttributes()

        If CStr(Me.ddViewBy.Text) = Session("gs_Project_CusLabels_0") Then
            Me.lblProject.Text = Session("gs_Project_CusLabels_0") & " ID:"
            Me.lblProjectName.Text = Session("gs_Project_CusLabels_0") & " Name:"
            Session("ControlType") = "ProjectControl"
            Session("ChkGroup") = "Project"
            Grid_load(BQENUMS.BQWS_FillGridAS.Employee, False, False)
            Me.chkShowVendors.Enabled = True
        ElseIf CStr(Me.ddViewBy.Text) = Session("gs_Employee_CusLabels_0") Then
            Me.lblProject.Text = Session("gs_Employee_CusLabels_0") & " ID:"
            Me.lblProjectName.Text = Session("gs_Employee_CusLabels_0") & " Name:"
            Session("ControlType") = "EmployeeControl"
            Session("ChkGroup") = "Employee"
            Grid_load(BQENUMS.BQWS_FillGridAS.Project, False, False)
        End If

        ' The box is set to a single space, not emptied: Length stays above zero, so fp_Refresh
        ' and txtProject_TextChanged still reload, while Trim turns the ID into an empty string.
        Me.txtProject.Text = " "
        Me.txtProjectName.Text = ""
    End Sub

    ''' <summary>
    ''' Only-assigned and unassigned are kept exclusive by clearing the other box; the page index
    ''' returns to 0 because the filtered list may have fewer pages than the current index.
    ''' </summary>
    Private Sub chkOnlyAssigned_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkOnlyAssigned.CheckedChanged
        Me.chkUnAssigned.Checked = False
        GridProjectControl.CurrentPageIndex = 0

        CallGrid_Load()
        ' The Active box is offered only with only-assigned; otherwise it is disabled and forced
        ' on.
        If Me.chkOnlyAssigned.Checked = True Then
            Me.chkShowActive.Enabled = True
        ElseIf Me.chkOnlyAssigned.Checked = False Then
            Me.chkShowActive.Enabled = False
            Me.chkShowActive.Checked = True
        End If
        ' The assignment panel is forced visible after each of these postbacks; the same two style
        ' lines recur in the other filter handlers.
        Me.pAssign.Style("visibility") = "visible"
        Me.pAssign.Style("display") = "block"
    End Sub
    ''' <summary>
    ''' Fills ProjCtrl2Proj with active projects only when the key is empty, using a local data
    ''' object rather than the page field and capping it with MaximumRecords from session.
    ''' </summary>
    Private Sub fp_FillDataTable()
        Dim obj As AJAXEngine.GetDataTables
        If Session("ProjCtrl2Proj") Is Nothing Then
            If Session("gs_DataProvider").ToUpper = "JET" Then
                obj = New AJAXEngine.GetDataTables(Session("cnGlobal"), BQENUMS.BQWS_DataBaseType.MSAccess)
            Else
                obj = New AJAXEngine.GetDataTables(Session("cnGlobal"), BQENUMS.BQWS_DataBaseType.SQL)
            End If
            obj.MaximumRecords = Session("MaximumRecords")
            obj.ProjectFieldNames = "ProjectID + ' |. ' + ProjectName"
            Session("ProjCtrl2Proj") = obj.GetDataTable(BQENUMS.BQWS_TableName.Projects, BQENUMS.BQWS_Status.Active, BQENUMS.BQWS_CallingPage.TimeCardPage, "")
        End If

    End Sub
    ''' <summary>
    ''' Reloads the list for the first radio button from page 0, employees in the project view and
    ''' projects in the employee view, with the current assigned and unassigned filters.
    ''' </summary>
    Private Sub rbEmployee_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbEmployee.CheckedChanged

        If Me.rbEmployee.Text = Session("gs_Employee_CusLabels_0").ToString() Then
        End If
        GridProjectControl.CurrentPageIndex = 0
        If CStr(Me.ddViewBy.Text) = Session("gs_Employee_CusLabels_0") Then
            Grid_load(BQENUMS.BQWS_FillGridAS.Project, Me.chkOnlyAssigned.Checked, Me.chkUnAssigned.Checked)
        ElseIf CStr(Me.ddViewBy.Text) = Session("gs_Project_CusLabels_0") Then
            Grid_load(BQENUMS.BQWS_FillGridAS.Employee, Me.chkOnlyAssigned.Checked, Me.chkUnAssigned.Checked)
        End If

        Session("ChkGroup") = "Project"
        Me.pAssign.Style("visibility") = "visible"
        Me.pAssign.Style("display") = "block"
    End Sub

    ''' <summary>
    ''' Vendors apply only to the employee list, so the vendor box is cleared and hidden before
    ''' activities load; Page_PreRender shows it again in the project view once the first radio
    ''' button is checked.
    ''' </summary>
    Private Sub rbActivity_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbActivity.CheckedChanged
        GridProjectControl.CurrentPageIndex = 0
        Me.chkShowVendors.Checked = False
        Me.chkShowVendors.Visible = False
        Grid_load(BQENUMS.BQWS_FillGridAS.Activity, Me.chkOnlyAssigned.Checked, Me.chkUnAssigned.Checked)
        Session("ChkGroup") = "Project"
        Me.pAssign.Style("visibility") = "visible"
        Me.pAssign.Style("display") = "block"
    End Sub

    ''' <summary>
    ''' Same steps as the activity handler, for expense items.
    ''' </summary>
    Private Sub rbExpense_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbExpense.CheckedChanged
        GridProjectControl.CurrentPageIndex = 0
        Me.chkShowVendors.Checked = False
        Me.chkShowVendors.Visible = False
        Grid_load(BQENUMS.BQWS_FillGridAS.Expense, Me.chkOnlyAssigned.Checked, Me.chkUnAssigned.Checked)
        Session("ChkGroup") = "Project"
        Me.pAssign.Style("visibility") = "visible"
        Me.pAssign.Style("display") = "block"
    End Sub
    ''' <summary>
    ''' A new page size can leave the old page index past the end, so paging restarts at 0.
    ''' </summary>
    Private Sub ddRows_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ddRows.SelectedIndexChanged

        GridProjectControl.CurrentPageIndex = 0
        CallGrid_Load()

    End Sub


    ''' <summary>
    ''' Asks the budget import object to assign employees, activities or expenses, matching the
    ''' checked radio button, for the ID in the box; a False result is reported in an alert worded
    ''' with the custom budget label, and the grid is then reloaded.
    ''' </summary>
    Private Sub btnFromBudget_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnFromBudget.Click
        Dim obj As New BQWebSuite_ProjectControl.ProjectControl_FromBudget(Session("gs_ConnectString"))

        If Session("gs_DataProvider").ToUpper = "JET" Then
            obj.DatabaseType = BQENUMS.BQWS_DataBaseType.MSAccess
        Else
            obj.DatabaseType = BQENUMS.BQWS_DataBaseType.SQL
        End If
        ' The ID goes to ProjectID or EmployeeID by view; a blank box sets neither.
        If CStr(Me.ddViewBy.Text) = Session("gs_Project_CusLabels_0") Then
            If Me.txtProject.Text.Length > 0 Then
                obj.ProjectID = Me.txtProject.Text.Trim
            End If
        ElseIf CStr(Me.ddViewBy.Text) = Session("gs_Employee_CusLabels_0") Then
            If Me.txtProject.Text.Length > 0 Then
                obj.EmployeeID = Me.txtProject.Text.Trim
            End If
        End If

        If rbEmployee.Checked = True Then
            If obj.AssignEmployeesToProjectControl = False Then
                Me.Page.ClientScript.RegisterStartupScript(Me.Page.GetType(), "Alert1Message", "<script language=Javascript>alert('No " & Session("Budget_CustomLabel") & " exists for this project.'); </script>")
            End If
        ElseIf rbActivity.Checked = True Then
            If obj.AssignActivitiesToProjectControl = False Then
                Me.Page.ClientScript.RegisterStartupScript(Me.Page.GetType(), "Alert1Message", "<script language=Javascript>alert('No " & Session("Budget_CustomLabel") & " exists for this project.'); </script>")
            End If

        ElseIf rbExpense.Checked = True Then
            If obj.AssignExpensesToProjectControl = False Then
                Me.Page.ClientScript.RegisterStartupScript(Me.Page.GetType(), "Alert1Message", "<script language=Javascript>alert('No " & Session("Budget_CustomLabel") & " exists for this project.'); </script>")
            End If

        End If
        If obj Is Nothing = False Then
            obj = Nothing
        End If
        System.Threading.Thread.Sleep(500)

        CallGrid_Load()


    End Sub

    ''' <summary>
    ''' Same steps as btnFromBudget_Click, for the text link beside the image button.
    ''' </summary>
    Private Sub lnkFromBudget_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkFromBudget.Click
        Dim obj As New BQWebSuite_ProjectControl.ProjectControl_FromBudget(Session("gs_ConnectString"))

        If Session("gs_DataProvider").ToUpper = "JET" Then
            obj.DatabaseType = BQENUMS.BQWS_DataBaseType.MSAccess
        Else
            obj.DatabaseType = BQENUMS.BQWS_DataBaseType.SQL
        End If
        If CStr(Me.ddViewBy.Text) = Session("gs_Project_CusLabels_0") Then
            If Me.txtProject.Text.Length > 0 Then
                obj.ProjectID = Me.txtProject.Text.Trim
            End If
        ElseIf CStr(Me.ddViewBy.Text) = Session("gs_Employee_CusLabels_0") Then
            If Me.txtProject.Text.Length > 0 Then
                obj.EmployeeID = Me.txtProject.Text.Trim
            End If
        End If

        If rbEmployee.Checked = True Then
            If obj.AssignEmployeesToProjectControl = False Then
                Me.Page.ClientScript.RegisterStartupScript(Me.Page.GetType(), "Alert1Message", "<script language=Javascript>alert('No " & Session("Budget_CustomLabel") & " exists for this project.'); </script>")
            End If
        ElseIf rbActivity.Checked = True Then
            If obj.AssignActivitiesToProjectControl = False Then
                Me.Page.ClientScript.RegisterStartupScript(Me.Page.GetType(), "Alert1Message", "<script language=Javascript>alert('No " & Session("Budget_CustomLabel") & " exists for this project.'); </script>")
            End If

        ElseIf rbExpense.Checked = True Then
            If obj.AssignExpensesToProjectControl = False Then
                Me.Page.ClientScript.RegisterStartupScript(Me.Page.GetType(), "Alert1Message", "<script language=Javascript>alert('No " & Session("Budget_CustomLabel") & " exists for this project.'); </script>")
            End If

        End If
        If obj Is Nothing = False Then
            obj = Nothing
        End If
        System.Threading.Thread.Sleep(500)
        CallGrid_Load()

    End Sub

    ''' <summary>
    ''' Stores the trimmed ID under ProjIdSelecte, the key that Page_PreRender and
    ''' txtProject_TextChanged also keep current.
    ''' </summary>
    Private Sub btnClone_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnClone.Click
        Session("ProjIdSelecte") = Me.txtProject.Text.Trim

    End Sub

    Private Sub lnkClone_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkClone.Click

    End Sub
    ''' <summary>
    ''' Saves the grid; in the employee view the close button's script is removed, and when
    ''' hddnECMesage is 1 and employee control is off for the entered ID an alert is shown. The
    ''' hidden field is reset to 0 so the check runs again only after the client sets it.
    ''' </summary>
    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnSave.Click

        fp_BeforeSave()
        fp_Save()
        If CStr(Me.ddViewBy.Text) = Session("gs_Employee_CusLabels_0") Then
            Me.btnClose.Attributes.Remove("onclick")

            ' The ID in the box is passed to fp_IsEmployeeControlOn as its s_UserID argument.
            If (Me.txtProject.Text.Trim <> "") And (CDbl(Me.hddnECMesage.Value) = 1) Then
                If Not fp_IsEmployeeControlOn(Me.txtProject.Text.ToString()) Then
                    Me.Page.ClientScript.RegisterStartupScript(Me.Page.GetType(), "Alert1Message", "<script language=Javascript>alert('Employee Control for Employee/Vendor is Turned Off and needs to be turned on for changes to have effect.'); </script>")
                End If
            End If
            Me.hddnECMesage.Value = 0  '#### 2013.08.02

        End If



    End Sub

    ''' <summary>
    ''' Same steps as btnSave_Click, for the text link.
    ''' </summary>
    Private Sub lnkSave_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkSave.Click

        fp_BeforeSave()
        fp_Save()
        If CStr(Me.ddViewBy.Text) = Session("gs_Employee_CusLabels_0") Then
            Me.btnClose.Attributes.Remove("onclick")

            If (Me.txtProject.Text.Trim <> "") And (CDbl(Me.hddnECMesage.Value) = 1) Then
                If Not fp_IsEmployeeControlOn(Me.txtProject.Text.ToString()) Then
                    Me.Page.ClientScript.RegisterStartupScript(Me.Page.GetType(), "Alert1Message", "<script language=Javascript>alert('Employee Control for Employee/Vendor is Turned Off and needs to be turned on for changes to have effect.'); </script>")
                End If
            End If
            Me.hddnECMesage.Value = 0  '#### 2013.08.02

        End If

    End Sub
    ''' <summary>
    ''' With a blank ID an alert asks for a project or employee ID, worded with the label of the
    ''' current view; RegisterClientScriptBlock puts the script near the top of the form, and the
    ''' shared key allows one such alert per response.
    ''' </summary>
    Private Sub fp_BeforeSave()
        If (Me.txtProject.Text.Trim = "") Then

            If (CStr(Me.ddViewBy.Text) = Session("gs_Project_CusLabels_0")) Then
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(BQWebSuite_ProjectControl.ProjectControl), "Alert Message", "<script language=Javascript> alert('Please select " & Session("gs_Project_CusLabels_0") & " ID" & " to save the data.'); </script>")
            ElseIf (CStr(Me.ddViewBy.Text) = Session("gs_Employee_CusLabels_0")) Then
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(BQWebSuite_ProjectControl.ProjectControl), "Alert Message", "<script language=Javascript> alert('Please select " & Session("gs_Employee_CusLabels_0") & " ID" & " to save the data.'); </script>")
            End If
        Else
            Dim obj As BQWebSuite_ProjectControl.BL_ProjectControl

            If Session("gs_DataProvider").ToUpper = "JET" Then
                obj = New BQWebSuite_ProjectControl.BL_ProjectControl(BQENUMS.BQWS_DataBaseType.MSAccess)
            Else
                obj = New BQWebSuite_ProjectControl.BL_ProjectControl(BQENUMS.BQWS_DataBaseType.SQL)
            End If
            obj.ConnectionString = Session("gs_ConnectString")
            If (CStr(Me.rbEmployee.Text) = Session("gs_Project_CusLabels_0")) Then
                If Me.txtProject.Text.Length > 0 Then
                    obj.ProjectID = Me.txtProject.Text.Trim
                End If
            ElseIf CStr(Me.rbEmployee.Text) = Session("gs_Employee_CusLabels_0") Then
                If Me.txtProject.Text.Length > 0 Then
                    obj.EmployeeID = Me.txtProject.Text.Trim
                End If
            End If
        End If

    End Sub
    ''' <summary>
    ''' Each DataBind raises this event before rows are bound, so column headers and visibility
    ''' match the checked radio button at bind time.
    ''' </summary>
    Private Sub GridProjectControl_DataBinding(ByVal sender As Object, ByVal e As System.EventArgs) Handles GridProjectControl.DataBinding
        GridAttributes()
    End Sub

    ''' <summary>
    ''' On Error Resume Next makes a failed statement, such as a control missing from a template,
    ''' move on to the next statement instead of stopping the bind.
    ''' </summary>
    Protected Sub GridProjectControl_ItemDataBound(ByVal sender As Object, ByVal e As DataGridItemEventArgs) Handles GridProjectControl.ItemDataBound
        On Error Resume Next
        Select Case e.Item.ItemType
            Case ListItemType.AlternatingItem, ListItemType.EditItem, ListItemType.Item, ListItemType.SelectedItem
                ' Ticking the assign box calls CheckCtrlBillable with the client IDs of the
                ' assign, billable and control-billable boxes of the same row.
                If e.Item.FindControl("chkProjCtrl") IsNot Nothing Then
                    CType(e.Item.FindControl("chkProjCtrl"), CheckBox).Attributes.Add("onclick", "javascript:CheckCtrlBillable('" & CType(e.Item.FindControl("chkProjCtrl"), CheckBox).ClientID & "','" & CType(e.Item.FindControl("chkBillable"), CheckBox).ClientID & "','" & CType(e.Item.FindControl("chkCtrlBillable"), CheckBox).ClientID & "' );")

                    ' The classification list copies its value into the row's text box in the
                    ' browser, so the text box carries the choice on postback.
                    If e.Item.FindControl("ddPCClassification") IsNot Nothing Then
                        CType(e.Item.FindControl("ddPCClassification"), DropDownList).Attributes.Add("onchange", "javascript:document.getElementById('" & CType(e.Item.FindControl("txtPCClassification"), TextBox).ClientID & "').value=document.getElementById('" & CType(e.Item.FindControl("ddPCClassification"), DropDownList).ClientID & "').value;")
                    End If
                    ' In the employee list a Billable value of -1 marks a vendor row and shows the
                    ' vendor icon; any other value shows the employee icon.
                    If rbEmployee.Checked = True Then
                        If e.Item.DataItem("Billable") = -1 Then
                            CType(e.Item.FindControl("imgVendor"), Image).ImageUrl = "~/images/Buttons/vendor_16x16.png"
                        Else
                            CType(e.Item.FindControl("imgVendor"), Image).ImageUrl = "~/images/Buttons/employee_16x16.png"
                        End If
                    End If
                End If

            ' Column 6's header is set here rather than in GridAttributes: the employee label
            ' alone, or followed by a slash and the vendor label when vendors are shown.
            Case ListItemType.Header
                If rbEmployee.Checked = True Then
                    If Me.chkShowVendors.Checked = True Then
                        GridProjectControl.Columns(6).HeaderText = Session("gs_Employee_CusLabels_0") & "/" & Session("VNDRCustonLabel")
                    ElseIf Me.chkShowVendors.Checked = False Then
                        GridProjectControl.Columns(6).HeaderText = Session("gs_Employee_CusLabels_0")
                    End If
                End If
        End Select

    End Sub

    Private Sub GridProjectControl_PageIndexChanged(ByVal source As System.Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles GridProjectControl.PageIndexChanged
        'Set current page index to new page selected
        GridProjectControl.CurrentPageIndex = e.NewPageIndex

        'Reload the data grid
        CallGrid_Load()

        'Clear DataGrid selected index
        GridProjectControl.SelectedIndex = -1
    End Sub

    ''' <summary>
    ''' Runs after all event handlers, so security is read again and fp_Bind_Security locks the rows
    ''' of whatever grid a handler loaded during this request.
    ''' </summary>
    Private Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
        ProjectControlSecurity(Session("gs_UserID"))
        fp_Bind_Security()

        ApplyToolTips()

        ' In the project view the skip-employee-control scripts are removed, and the vendor box is
        ' shown again when the first radio button is checked.
        If (CStr(Me.ddViewBy.Text) = Session("gs_Project_CusLabels_0")) Then
            Me.imgSkipECFor.Attributes.Remove("onclick")
            Me.lnkSkipECFor.Attributes.Remove("onclick")
            If rbEmployee.Checked Then
                Me.chkShowVendors.Visible = True
            End If
        ElseIf (CStr(Me.ddViewBy.Text) = Session("gs_Employee_CusLabels_0")) Then
            ' CHECK TO SEE IF THE VALUE STORED IN THE txtProject FoR THE FIRST TIME AFTER THE PAGE LOADS IS SAME AS Prev Value
            ' If the Values are Same then Do not Change the ProjId value otherwise they are not then change by the initial one

            If Session("ProjIdSelecte") <> Me.txtProject.Text Then
                ' In the employee view ProjIdSelecte follows the ID in the box at render time, and
                ' the skip-employee-control window script is attached to both the image and the
                ' link.
                Session("ProjIdSelecte") = Me.txtProject.Text
            End If
            Me.imgSkipECFor.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../Project/frmSkipEmployeeControlFor.aspx','SkipEmployeeControl','status=0,top=230,left=400,toolbar=0,,scrollbars=0,resizable=0,width=570,Height=490'); Nwnd.focus();")
            Me.lnkSkipECFor.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../Project/frmSkipEmployeeControlFor.aspx','SkipEmployeeControl','status=0,top=230,left=400,toolbar=0,,scrollbars=0,resizable=0,width=570,Height=490'); Nwnd.focus();")
        End If

    End Sub
    ''' <summary>
    ''' Response.Redirect ends the response, so in the two return cases the LogoutNavigator
    ''' registrations never run. With no pReturnFrom, or a value other than pEmployee or pProject,
    ''' LogoutNavigator is registered; the second registration has the same type and key, which
    ''' ClientScriptManager ignores, so the script appears once.
    ''' </summary>
    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnClose.Click

        Me.Page.Dispose()

        If (Not String.IsNullOrEmpty(Request.QueryString("pReturnFrom"))) Then
            If (Request.QueryString("pReturnFrom").Trim() = "pEmployee") Then
                ' pEmployee goes back to the employee view with the ID and the incoming pRowindex;
                ' pProject goes back to the project editor with the ID.
                Response.Redirect("..\Employee\EmployeeView.aspx?EmployeeID=" & Me.txtProject.Text & "&pRowindex=" & Request.Params("pRowindex"))
            ElseIf (Request.QueryString("pReturnFrom").Trim() = "pProject") Then
                Response.Redirect("ProjectEdit.aspx?ProjectID=" & Me.txtProject.Text & "")
            End If
        Else
            Me.Page.ClientScript.RegisterStartupScript(GetType(BQWebSuite_ProjectControl.ProjectControl), "Alert Message", "<script language=Javascript> LogoutNavigator(); </script>")
        End If

        Me.Page.ClientScript.RegisterStartupScript(GetType(BQWebSuite_ProjectControl.ProjectControl), "Alert Message", "<script language=Javascript> LogoutNavigator(); </script>")

    End Sub

    ''' <summary>
    ''' Same steps as btnClose_Click, for the text link.
    ''' </summary>
    Private Sub lnkClose_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkClose.Click


        Me.Page.Dispose()
        If (Not String.IsNullOrEmpty(Request.QueryString("pReturnFrom"))) Then
            If (Request.QueryString("pReturnFrom").Trim() = "pEmployee") Then
                Response.Redirect("..\Employee\EmployeeView.aspx?EmployeeID=" & Me.txtProject.Text & "&pRowindex=" & Request.Params("pRowindex"))
            ElseIf (Request.QueryString("pReturnFrom").Trim() = "pProject") Then
                Response.Redirect("ProjectEdit.aspx?ProjectID=" & Me.txtProject.Text & "")
            End If
        Else
            Me.Page.ClientScript.RegisterStartupScript(GetType(BQWebSuite_ProjectControl.ProjectControl), "Alert Message", "<script language=Javascript> LogoutNavigator(); </script>")

        End If
        Me.Page.ClientScript.RegisterStartupScript(GetType(BQWebSuite_ProjectControl.ProjectControl), "Alert Message", "<script language=Javascript> LogoutNavigator(); </script>")

    End Sub
    ''' <summary>
    ''' Opens the Project Control1 report in the project view and Employee Control in the employee
    ''' view; with neither label selected nothing opens.
    ''' </summary>
    Private Sub btnPrint_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnPrint.Click


        If (CStr(Me.ddViewBy.Text) = Session("gs_Project_CusLabels_0")) Then
            gp_OpenReport("Project Control1", Session, Me.Page, True, False)

        ElseIf (CStr(Me.ddViewBy.Text) = Session("gs_Employee_CusLabels_0")) Then
            gp_OpenReport("Employee Control", Session, Me.Page, True, False)

        End If

    End Sub

    ''' <summary>
    ''' Same steps as btnPrint_Click, for the text link.
    ''' </summary>
    Private Sub lnkPrint_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkPrint.Click


        If (CStr(Me.ddViewBy.Text) = Session("gs_Project_CusLabels_0")) Then
            gp_OpenReport("Project Control1", Session, Me.Page, True, False)

        ElseIf (CStr(Me.ddViewBy.Text) = Session("gs_Employee_CusLabels_0")) Then
            gp_OpenReport("Employee Control", Session, Me.Page, True, False)

        End If


    End Sub
    ''' <summary>
    ''' Changing the vendor box switches back to the first radio button and reloads from page 0 with
    ''' the current filters; in the employee view that is the project list.
    ''' </summary>
    Private Sub chkShowVendors_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkShowVendors.CheckedChanged

        If (CStr(Me.ddViewBy.Text) = Session("gs_Project_CusLabels_0")) Then
            GridProjectControl.CurrentPageIndex = 0
            Me.rbExpense.Checked = False
            Me.rbActivity.Checked = False
            Me.rbEmployee.Checked = True
            Grid_load(BQENUMS.BQWS_FillGridAS.Employee, Me.chkOnlyAssigned.Checked, Me.chkUnAssigned.Checked) 'modify 07.08.2011
            Me.pAssign.Style("visibility") = "visible"
            Me.pAssign.Style("display") = "block"
        ElseIf (CStr(Me.ddViewBy.Text) = Session("gs_Employee_CusLabels_0")) Then
            GridProjectControl.CurrentPageIndex = 0
            Me.rbExpense.Checked = False
            Me.rbActivity.Checked = False
            Me.rbEmployee.Checked = True


            Grid_load(BQENUMS.BQWS_FillGridAS.Project, Me.chkOnlyAssigned.Checked, Me.chkUnAssigned.Checked) ''modify 07.08.2011

            If Me.chkShowVendors.Checked = True Then
                ' When vendors are shown, the picker table is refilled with employees and vendors
                ' through the obj built in Page_Load for this request, and the picker URL switches
                ' to txtBx=2.
                Session("ProjCtrl2Proj") = obj.GetDataTable(BQENUMS.BQWS_TableName.EmpVen, BQENUMS.BQWS_Status.Active, BQENUMS.BQWS_CallingPage.TimeCardPage, "")
                Me.imgList.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=2&ReqObj=1&reqtextbxName=txtProject&PCEmpMNGR=True&status=1&CRul=False&flts=True','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();document.getElementById('Hidden1').value=1;return false;")
            End If

        End If

    End Sub

    ''' <summary>
    ''' Builds a business object with filters, paging and permission settings, asks it for rows of
    ''' the kind AssignTo names, binds them, fills each row's classification list and default title,
    ''' then keeps the table in session and ticks the assign boxes. ddViewBy decides whether the box
    ''' holds a project or an employee ID.
    ''' </summary>
    Private Sub Grid_load(ByVal AssignTo As BQENUMS.BQWS_FillGridAS, ByVal ShowOnlyAssigned As Boolean, ByVal ShowOnlyUnAssigned As Boolean)

        Dim obj As BQWebSuite_ProjectControl.BL_ProjectControl

        If Session("gs_DataProvider").ToUpper = "JET" Then
            obj = New BQWebSuite_ProjectControl.BL_ProjectControl(BQENUMS.BQWS_DataBaseType.MSAccess)
        Else
            obj = New BQWebSuite_ProjectControl.BL_ProjectControl(BQENUMS.BQWS_DataBaseType.SQL)
        End If
        obj.ConnectionString = Session("gs_ConnectString")
        obj.ShowOnlyAssigned = ShowOnlyAssigned
        obj.ShowOnlyUnAssigned = ShowOnlyUnAssigned
        obj.MaximumRecords = MaximumRecords
        ' CurrentPage and PageSize let the business layer return the page the grid shows; the
        ' grid's own PageSize gets the same value just before binding.
        obj.CurrentPage = GridProjectControl.CurrentPageIndex
        obj.PageSize = Me.ddRows.SelectedValue
        obj.ShowVendors = Me.chkShowVendors.Checked
        obj.ShowActive = Me.chkShowActive.Checked
        ' Index 4 of the permission array is passed as the view-all setting; late binding turns
        ' the string index "4" into 4.
        obj.ViewAllProject = Session("PCSecurity")("4")
        ' In the project view a blank box leaves ProjectID unset; in the employee view EmployeeID
        ' is set to the trimmed box value, empty or not.
        If CStr(Me.ddViewBy.Text) = Session("gs_Project_CusLabels_0") Then
            obj.ControlStatus = "Project"
            If Me.txtProject.Text.Length > 0 Then
                obj.ProjectID = Me.txtProject.Text.Trim
            End If
        ElseIf CStr(Me.ddViewBy.Text) = Session("gs_Employee_CusLabels_0") Then
            If Me.txtProject.Text.Length >= 0 Then
                obj.EmployeeID = Me.txtProject.Text.Trim
                obj.ControlStatus = "Employee"
            Else
                Exit Sub
            End If
        End If
        Me.GridProjectControl.PageSize = CInt(Me.ddRows.SelectedValue)
        ' FillGrid supplies the rows; DataBind then raises DataBinding, which sets the column
        ' headers, and ItemDataBound once per row.
        ProjCtrl_Dt = obj.FillGrid(AssignTo)
        GridProjectControl.DataSource = ProjCtrl_Dt
        GridProjectControl.DataBind()

        Dim i As Integer = 0
        Dim ddPCClassification As System.Web.UI.WebControls.DropDownList

        If ProjCtrl_Dt IsNot Nothing Then
            For i = 0 To GridProjectControl.Items.Count - 1
                If GridProjectControl.Items.Count = i Then
                    Exit For
                End If

                ' Each row's classification list holds every non-empty employee title and existing
                ' classification, deduplicated by the UNION, with an empty entry inserted at
                ' position 0 so a blank choice comes first.
                ddPCClassification = CType(GridProjectControl.Items(i).FindControl("ddPCClassification"), DropDownList)
                Dim cn1 As System.Data.OleDb.OleDbConnection
                Dim GetData As DataTable
                cn1 = System.Web.HttpContext.Current.Session("cnGlobal")
                GetData = gf_GetDataTable2(cn1, "Select DISTINCT Employee.EmpTitle as EClassification from Employee where Employee.EmpTitle <>'' UNION Select DISTINCT ProjectControl.Classification as EClassification from ProjectControl  where  ProjectControl.Classification  <>'';")
                Dim dr As DataRow
                dr = GetData.NewRow
                dr(0) = ""
                GetData.Rows.InsertAt(dr, 0)
                ddPCClassification.DataSource = GetData
                ddPCClassification.DataTextField = "EClassification"
                ddPCClassification.DataValueField = "EClassification"
                ddPCClassification.DataBind()

                ' When columns 5 and 6 of the matching data row are both empty and the row's
                ' classification text is blank, the text defaults to the employee title looked up
                ' by the ID in column 0, with quotes doubled.
                If ProjCtrl_Dt.Rows(i).Item(5).ToString = "" And ProjCtrl_Dt.Rows(i).Item(6).ToString = "" Then
                    If CType(GridProjectControl.Items(i).FindControl("txtPCClassification"), System.Web.UI.WebControls.TextBox).Text = "" Then
                        CType(GridProjectControl.Items(i).FindControl("txtPCClassification"), System.Web.UI.WebControls.TextBox).Text = gf_ExecuteQueryScalar("SELECT EmpTitle FROM Employee WHERE EmployeeID='" & ProjCtrl_Dt.Rows(i).Item(0).ToString().Replace("'", "''") & "';", Session("cnGlobal"))

                    End If
                End If
            Next

        End If


        Session("ProjCtrl_Dt") = ProjCtrl_Dt  ''store the the datatable on session
        Dim objUserManagement As UserManagement
        objUserManagement = New UserManagement()
        ' The starting row offset is page index times page size, so page index 2 with 25 rows per
        ' page starts at 50; the IsAssigned column decides which chkProjCtrl boxes are ticked.
        objUserManagement.fp_BindGridCheckBox(ProjCtrl_Dt, GridProjectControl, "chkProjCtrl", "IsAssigned", GridProjectControl.CurrentPageIndex * GridProjectControl.PageSize, Me.Page, 3, -1)
        If Not obj Is Nothing Then
            obj = Nothing
        End If

        If Not objUserManagement Is Nothing Then
            objUserManagement = Nothing
        End If

    End Sub
    ''' <summary>
    ''' Sets headers and visibility of columns 0 to 7 for the list shown: the employee list shows 6
    ''' and 7 and hides 3 and 4, the project list hides 3, 4, 6 and 7, and activity or expense lists
    ''' show Billable and Control Billable in 3 and 4 and hide 6 and 7. Column 5 is headed Active in
    ''' every case, and with no radio button checked nothing changes.
    ''' </summary>
    Private Sub GridAttributes()
        If rbEmployee.Checked = True Then
            If (Me.rbEmployee.Text = Session("gs_Employee_CusLabels_0")) Then
                GridProjectControl.Columns(0).HeaderText = Session("gs_Employee_CusLabels_0") & " ID"
                GridProjectControl.Columns(1).HeaderText = Session("gs_Employee_CusLabels_0") & " Name"
                GridProjectControl.Columns(2).HeaderText = "Assign"
                GridProjectControl.Columns(3).Visible = False
                GridProjectControl.Columns(3).HeaderText = "Vendor"
                GridProjectControl.Columns(4).Visible = False
                GridProjectControl.Columns(5).HeaderText = "Active"
                GridProjectControl.Columns(6).Visible = True
                GridProjectControl.Columns(7).Visible = True

            ElseIf (Me.rbEmployee.Text = Session("gs_Project_CusLabels_0")) Then
                GridProjectControl.Columns(0).HeaderText = Session("gs_Project_CusLabels_0") & " ID"
                GridProjectControl.Columns(1).HeaderText = Session("gs_Project_CusLabels_0") & " Name"
                GridProjectControl.Columns(2).HeaderText = "Assign"
                GridProjectControl.Columns(3).Visible = False
                GridProjectControl.Columns(4).Visible = False
                GridProjectControl.Columns(5).HeaderText = "Active"
                GridProjectControl.Columns(6).Visible = False
                GridProjectControl.Columns(7).Visible = False
            End If
        ElseIf rbActivity.Checked = True Then
            GridProjectControl.Columns(0).HeaderText = Session("Activity_CustomLabel") & " ID"
            GridProjectControl.Columns(1).HeaderText = Session("Activity_CustomLabel") & " Description"
            GridProjectControl.Columns(2).HeaderText = "Assign"
            GridProjectControl.Columns(3).Visible = True
            GridProjectControl.Columns(3).HeaderText = "Billable"
            GridProjectControl.Columns(4).Visible = True
            GridProjectControl.Columns(4).HeaderText = "Control Billable"
            GridProjectControl.Columns(5).HeaderText = "Active"
            GridProjectControl.Columns(6).Visible = False
            GridProjectControl.Columns(7).Visible = False
        ElseIf rbExpense.Checked = True Then
            GridProjectControl.Columns(0).HeaderText = Session("EC_CustomLabel") & " ID"
            GridProjectControl.Columns(1).HeaderText = Session("EC_CustomLabel") & " Description"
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
    ''' Reloads with the current filters for the checked radio button; the first radio button gives
    ''' an employee list when captioned with the employee label and a project list when captioned
    ''' with the project label. With no button checked nothing is reloaded.
    ''' </summary>
    Private Sub CallGrid_Load()
        If rbEmployee.Checked = True And rbEmployee.Text = Session("gs_Employee_CusLabels_0") Then

            Grid_load(BQENUMS.BQWS_FillGridAS.Employee, Me.chkOnlyAssigned.Checked, Me.chkUnAssigned.Checked)
        ElseIf rbEmployee.Checked = True And rbEmployee.Text = Session("gs_Project_CusLabels_0") Then
            Grid_load(BQENUMS.BQWS_FillGridAS.Project, Me.chkOnlyAssigned.Checked, Me.chkUnAssigned.Checked)
        ElseIf rbActivity.Checked = True Then
            Grid_load(BQENUMS.BQWS_FillGridAS.Activity, Me.chkOnlyAssigned.Checked, Me.chkUnAssigned.Checked)
        ElseIf rbExpense.Checked = True Then
            Grid_load(BQENUMS.BQWS_FillGridAS.Expense, Me.chkOnlyAssigned.Checked, Me.chkUnAssigned.Checked)
        End If
    End Sub

    ''' <summary>
    ''' Called only on the first visit; attributes live in view state, so they last across postbacks
    ''' unless Page_Load replaces them, as it does for the help links.
    ''' </summary>
    Private Sub AddControlAttributes()

        ' Add atributes to the controls
        If CStr(Me.ddViewBy.Text) = Session("gs_Project_CusLabels_0") Then
            Me.lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/project_center_assignment_tab.htm','false')")
            Me.btnHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/project_center_assignment_tab.htm','false');return false;")
            ' The clone script trims the ID box in the browser: a blank box shows an alert and
            ' lets the postback go ahead, while a filled box opens the copy dialog and returns
            ' false so no postback happens.
            Me.btnClone.Attributes.Add("onclick", "JavaScript:try{ String.prototype.trim = function() { a = this.replace(/^\s+/, ''); return a.replace(/\s+$/, '');}; if (document.getElementById('txtProject').value.trim()==''){ alert('Please select' +  ' " & Session("gs_Project_CusLabels_0") & " ' +  'ID.');} else {var Nwnd= window.open('frmProjEmpCopyToDialog.aspx','CopyTo','status=0,top=300,left=200,toolbar=0,height=205,scrollbars=0,resizable=0,width=450');Nwnd.focus();return false; }}catch(e){} ")
            Me.lnkClone.Attributes.Add("onclick", "JavaScript:try{ String.prototype.trim = function() { a = this.replace(/^\s+/, ''); return a.replace(/\s+$/, '');}; if (document.getElementById('txtProject').value.trim()==''){ alert('Please select' +  ' " & Session("gs_Project_CusLabels_0") & " ' +  'ID.');} else {var Nwnd= window.open('frmProjEmpCopyToDialog.aspx','CopyTo','status=0,top=300,left=200,toolbar=0,height=205,scrollbars=0,resizable=0,width=450');Nwnd.focus();return false; }}catch(e){} ")
        ElseIf CStr(Me.ddViewBy.Text) = Session("gs_Employee_CusLabels_0") Then
            Me.lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/employee_control.htm','false')")
            Me.btnHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/employee_control.htm','false');return false;")
            Me.btnClone.Attributes.Add("onclick", "JavaScript:try{ String.prototype.trim = function() { a = this.replace(/^\s+/, ''); return a.replace(/\s+$/, '');}; if (document.getElementById('txtProject').value.trim()==''){ alert('Please select' +  ' " & Session("gs_Employee_CusLabels_0") & " ' +  'ID.');} else {var Nwnd= window.open('frmProjEmpCopyToDialog.aspx','CopyTo','status=0,top=300,left=200,toolbar=0,height=205,scrollbars=0,resizable=0,width=450');Nwnd.focus();return false; }}catch(e){} ")
            Me.lnkClone.Attributes.Add("onclick", "JavaScript:try{ String.prototype.trim = function() { a = this.replace(/^\s+/, ''); return a.replace(/\s+$/, '');}; if (document.getElementById('txtProject').value.trim()==''){ alert('Please select' +  ' " & Session("gs_Employee_CusLabels_0") & " ' +  'ID.');} else {var Nwnd= window.open('frmProjEmpCopyToDialog.aspx','CopyTo','status=0,top=300,left=200,toolbar=0,height=205,scrollbars=0,resizable=0,width=450');Nwnd.focus();return false; }}catch(e){} ")

        End If
    End Sub

    ''' <summary>
    ''' Builds five permission flags, indices 0 to 4, each starting at 1, stores them in
    ''' Session("PCSecurity") and applies the page-level locks.
    ''' </summary>
    Private Sub ProjectControlSecurity(ByVal UID As String)
        Dim PermSet(4) As Byte
        Dim i As Short
        For i = 0 To PermSet.Length - 1
            PermSet(i) = CByte("1")
        Next

        ' The SUPERVISOR user, in any letter case, gets every flag at 1 and skips the settings
        ' lookup and the locks below.
        If Session("gs_UserID").ToUpper = "SUPERVISOR" Then
            PermSet(0) = 1 ''Assign access
            PermSet(1) = 1 ''Change Assignee 	
            PermSet(2) = 1 ''Delete Assignee	
            PermSet(3) = 1 ''Control billable
            PermSet(4) = 1 ''View All Project Employee Managers.
            Session("PCSecurity") = PermSet
            Exit Sub
        End If

        Dim tmp_str As String
        tmp_str = gf_GetSecuritySettings(31, UID, Session("cnGlobal"), True, False)
        ' Empty fields are filled with 1 before parsing. Replace does not reuse the pipe it just
        ' matched, so each pass fills only alternate empty fields in a run: ||| becomes |1|| after
        ' one pass and |1|1| after two, hence the repeated calls.
        tmp_str = tmp_str.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
        Dim index As Short
        Try
            ' A leading pipe is dropped with the last character, so |1|0|1|1|0| becomes 1|0|1|1|0,
            ' and the loop reads one character at each even position, giving flags 1,0,1,1,0. A
            ' character that is not a number keeps the preset 1, and writes past index 4 are
            ' swallowed by the inner catch.
            If Left(tmp_str, 1) = "|" Then tmp_str = Mid(tmp_str, 2, tmp_str.Length - 2)
            For i = 0 To Len(Trim(tmp_str)) - 1 Step 2
                Try
                    PermSet(index) = CByte("1")
                Catch
                End Try
                Try
                    PermSet(index) = CByte(tmp_str.Substring(i, 1))
                Catch
                End Try
                index += 1
            Next
            Session("PCSecurity") = PermSet
            'CR - T-259
            If PermSet(4) = 0 Then
                ' Without the view-all flag the page's obj is replaced by a lookup limited to the
                ' current user, which the picker table built later in Page_Load then uses.
                If Session("gs_DataProvider").ToUpper = "JET" Then
                    obj = New AJAXEngine.GetDataTables(Session("cnGlobal"), BQENUMS.BQWS_DataBaseType.MSAccess)
                Else
                    obj = New AJAXEngine.GetDataTables(Session("cnGlobal"), BQENUMS.BQWS_DataBaseType.SQL)
                End If
                obj.FiltersONOFF = True
                obj.GetAllEmployeeData = True
                obj.Allow_View_all_proj = "False"
                obj.CurrentUserLoggedIn = Session("gs_UserID")
            End If
        Catch ex As Exception
        End Try
        ' These locks apply only when security is switched on: flag 0 at zero ends the request
        ' with the permission message, and flag 3 at zero disables both clone controls and strips
        ' their scripts.
        If Session("gb_SecurityOn") = True Then
            If PermSet(0) = 0 Then
                Response.Write(gs_SecurityPermissionMessage)
                Response.End()
            End If
            'When ever you do the modifications form GPSEC change the PermSet Code Here
            If PermSet(3) = 0 Then
                Me.btnClone.Enabled = False
                Me.lnkClone.Enabled = False
                Me.btnClone.Attributes.Remove("onclick")
                Me.lnkClone.Attributes.Remove("onclick")
            End If
        End If

    End Sub

    '*************************************************
    'Apply Tooltips to the control
    '*************************************************
    '*********************************************************************************************** 
    ' Procedure:	ApplyToolTips
    ' Description:  Applies tool tips to the buttons on the page
    ' Parameters:	<none>
    ' Returns:		<none>
    '*********************************************************************************************** 
    Private Sub ApplyToolTips()
        chkOnlyAssigned.ToolTip = "Show only items assigned."
        rbEmployee.ToolTip = "Show " & Session("gs_Employee_CusLabels_0") & "."
        rbActivity.ToolTip = "Show " & Session("Activity_CustomLabel") & "."
        rbExpense.ToolTip = "Show " & Session("EC_CustomLabel") & "."

        btnClone.ToolTip = "Click to copy current settings"
        lnkClone.ToolTip = "Click to copy current settings"

        btnFromBudget.ToolTip = "Link a " & Session("Budget_CustomLabel") & " to a selected " & Session("gs_Project_CusLabels_0") & "."

        lnkFromBudget.ToolTip = "Link a " & Session("Budget_CustomLabel") & " to a selected " & Session("gs_Project_CusLabels_0") & "."

        btnPrint.ToolTip = "Print The Report"
        lnkPrint.ToolTip = "Print The Report"

        btnSave.ToolTip = "Save Record"
        lnkSave.ToolTip = "Save Record"

    End Sub
    '*********************************************************************************************** 

    Protected Sub txtProject_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtProject.TextChanged
        ' A new ID restarts paging at 0 and reloads only when the box is not empty; security is
        ' then read again so fp_Bind_Security locks the rows just loaded, and focus moves to the
        ' first radio button.
        GridProjectControl.CurrentPageIndex = 0

        If Me.txtProject.Text.Length > 0 Then
            CallGrid_Load()
        End If
        Session("ProjIdSelecte") = txtProject.Text.Trim() 'T-00179  - need to show the same text every page
        If CStr(Me.ddViewBy.Text) = Session("gs_Employee_CusLabels_0").ToString Then
            Session("Viewby") = Session("gs_Employee_CusLabels_0").ToString
        ElseIf CStr(Me.ddViewBy.Text) = Session("gs_Project_CusLabels_0").ToString Then
            Session("Viewby") = Session("gs_Project_CusLabels_0").ToString
        End If
        Session("ProjIdSelecte") = txtProject.Text.Trim()
        Me.pAssign.Style("visibility") = "visible"
        Me.pAssign.Style("display") = "block"

        ProjectControlSecurity(Session("gs_UserID"))
        fp_Bind_Security()
        Me.rbEmployee.Focus()
    End Sub

    Protected Sub btnRefresh_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnRefresh.Click
        fp_Refresh()
    End Sub

    Protected Sub lnkRefresh_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkRefresh.Click
        fp_Refresh()
    End Sub


    ''' <summary>
    ''' Reloads from the database from page 0; a blank box means no reload, while the single space
    ''' left by a view change still counts as filled.
    ''' </summary>
    Private Sub fp_Refresh()
        GridProjectControl.CurrentPageIndex = 0
        'Reload data directly from database
        If Me.txtProject.Text.Length > 0 Then
            CallGrid_Load()
        End If
    End Sub

    ''' <summary>
    ''' Passes the grid itself to the business layer: a project ID saves project control and an
    ''' employee ID saves employee control, with the list kind taken from the checked radio button.
    ''' </summary>
    Private Sub fp_Save()
        Dim obj As BQWebSuite_ProjectControl.BL_ProjectControl

        If Session("gs_DataProvider").ToUpper = "JET" Then
            obj = New BQWebSuite_ProjectControl.BL_ProjectControl(BQENUMS.BQWS_DataBaseType.MSAccess)
        Else
            obj = New BQWebSuite_ProjectControl.BL_ProjectControl(BQENUMS.BQWS_DataBaseType.SQL)
        End If

        obj.ConnectionString = Session("gs_ConnectString")
        If (CStr(Me.ddViewBy.Text) = Session("gs_Project_CusLabels_0")) Then
            If Me.txtProject.Text.Length > 0 Then
                obj.ProjectID = Me.txtProject.Text.Trim
            End If
        ElseIf CStr(Me.ddViewBy.Text) = Session("gs_Employee_CusLabels_0") Then
            If Me.txtProject.Text.Length > 0 Then
                obj.EmployeeID = Me.txtProject.Text.Trim
            End If
        End If

        ' All rows are requested, up to 1000, rather than just the page in view.
        obj.PageSize = GridProjectControl.PageSize
        ' Next we need to set the MaximumRecords.  

        obj.MaximumRecords = 1000
        obj.GetAllRows = True

        ' The ID set above decides the branch; in the employee view the first radio button is the
        ' project list, which is why it pairs with EmployeeControlType.Project.
        If obj.ProjectID <> "" Then
            If Me.rbEmployee.Checked = True Then
                obj.SaveProjectControl(GridProjectControl, BQENUMS.BQWS_ProjectControlType.Employee)
            ElseIf rbActivity.Checked = True Then
                obj.SaveProjectControl(GridProjectControl, BQENUMS.BQWS_ProjectControlType.Activity)
            ElseIf Me.rbExpense.Checked = True Then
                obj.SaveProjectControl(GridProjectControl, BQENUMS.BQWS_ProjectControlType.Expense)
            End If
            If (Not obj Is Nothing) Then
                obj = Nothing
            End If
        ElseIf obj.EmployeeID <> "" Then
            If Me.rbEmployee.Checked = True Then
                obj.SaveEmployeeControl(GridProjectControl, BQENUMS.BQWS_EmployeeControlType.Project)
            ElseIf rbActivity.Checked = True Then
                obj.SaveEmployeeControl(GridProjectControl, BQENUMS.BQWS_EmployeeControlType.Activity)
            ElseIf Me.rbExpense.Checked = True Then
                obj.SaveEmployeeControl(GridProjectControl, BQENUMS.BQWS_EmployeeControlType.Expense)

            End If

            If (Not obj Is Nothing) Then
                obj = Nothing
            End If
        End If
        ' The Modify entry is logged with the user and the ID box text whether or not a save
        ' branch ran.
        WriteToEventLogFile(Session("gs_UserID").ToString, "Project Control", "Modify", txtProject.Text)
    End Sub

    Protected Sub Page_Unload(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Unload
        Me.imgList.Attributes.Remove("onclick")
    End Sub

    ''' <summary>
    ''' Mirrors chkOnlyAssigned_CheckedChanged: the other filter is cleared, paging restarts at 0,
    ''' and while unassigned rows are shown the Active box is disabled and forced on.
    ''' </summary>
    Protected Sub chkUnAssigned_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkUnAssigned.CheckedChanged
        Me.chkOnlyAssigned.Checked = False
        GridProjectControl.CurrentPageIndex = 0

        CallGrid_Load()
        If Me.chkUnAssigned.Checked = True Then
            Me.chkShowActive.Enabled = False
            Me.chkShowActive.Checked = True
        End If
        Me.pAssign.Style("visibility") = "visible"
        Me.pAssign.Style("display") = "block"
    End Sub

    'CR T-451
    ''' <summary>
    '''     This function will check if Employee Control is on for the specified Provider Type.
    ''' </summary>
    ''' <param name="s_UserID"></param>
    ''' <param name="bTEELOnly"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    '*********************************************************************************************** 
    '' Procedure:	 fp_IsEmployeeControlOn
    '' Description: This function will check if Employee Control is on for the specified Provider Type.
    '' Parameters:	s_UserID, bTEELOnly 
    '' Returns:		boolean
    '*********************************************************************************************** 
    Public Function fp_IsEmployeeControlOn(ByVal s_UserID As String, Optional ByVal bTEELOnly As Boolean = False) As Boolean

        obj1 = New BQWebSuite_ProjectControl.DL_ProjectControl
        Dim ArrSec() As String
        Dim SecStr As String
        Dim j As Int16
        ' SecStr is a flat list of number pairs, 25 pairs in the full list and two when bTEELOnly
        ' is True.
        If bTEELOnly = False Then
            SecStr = "1,11,2,5,4,12,5,8,6,15,8,22,10,22,11,6,12,6,13,11,14,10,16,14,21,11,23,8,24,1,25,1,33,8,34,4,39,1,41,5,44,6,46,5,19,4,18,4,17,12"
        Else
            SecStr = "8,22,10,22"
        End If
        ArrSec = SecStr.Split(",")

        ' Pairs are tried in order, each with a fixed 1 and the given ID; the first True from
        ' fp_GetSpecificSecurity returns True, and if none match the result is False.
        For j = 0 To ArrSec.Length - 1 Step 2
            If obj1.fp_GetSpecificSecurity(CType(Session("cnGlobal"), System.Data.OleDb.OleDbConnection), ArrSec(j), ArrSec(j + 1), 1, s_UserID) = True Then
                Return True
            End If
        Next j
        Return False

    End Function


    Protected Sub chkShowActive_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkShowActive.CheckedChanged
        ' Reuses txtProject_TextChanged, which does not read its sender or arguments, to reload
        ' from page 0 with the new Active setting.
        txtProject_TextChanged(Nothing, Nothing)
        Me.pAssign.Style("visibility") = "visible"
        Me.pAssign.Style("display") = "block"
    End Sub


    '*********************************************************************************************** 
    ' Procedure:	btncancel_Click
    ' Parameters:	imageClickEventArgs
    ' Returns:		<none>
    'Revision history: Created 08/06/2008
    '*********************************************************************************************** 
    Protected Sub btncancel_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btncancel.Click
        ' Discards unsaved ticks by reloading the list from the database; a blank ID does nothing,
        ' the employee view reloads the project list and the project view the employee list.
        If (Me.txtProject.Text = "") Then
            Exit Sub
        End If
        If (Me.ddViewBy.Text = Session("gs_Employee_CusLabels_0")) Then
            Grid_load(BQENUMS.BQWS_FillGridAS.Project, Me.chkOnlyAssigned.Checked, Me.chkUnAssigned.Checked)
        ElseIf (Me.ddViewBy.Text = Session("gs_Project_CusLabels_0")) Then
            Grid_load(BQENUMS.BQWS_FillGridAS.Employee, Me.chkOnlyAssigned.Checked, Me.chkUnAssigned.Checked)
        End If
    End Sub
    '*********************************************************************************************** 
    '*********************************************************************************************** 
    ' Procedure:	lnkcancel_Click
    ' Parameters:	EventArgs
    ' Returns:		<none>
    'Revision history: Created 08/06/2008
    '*********************************************************************************************** 
    Protected Sub lnkcancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkcancel.Click
        ' Same steps as btncancel_Click, for the text link.
        If (Me.txtProject.Text = "") Then
            Exit Sub
        End If
        If (Me.ddViewBy.Text = Session("gs_Employee_CusLabels_0")) Then
            Grid_load(BQENUMS.BQWS_FillGridAS.Project, Me.chkOnlyAssigned.Checked, Me.chkUnAssigned.Checked)
        ElseIf (Me.ddViewBy.Text = Session("gs_Project_CusLabels_0")) Then
            Grid_load(BQENUMS.BQWS_FillGridAS.Employee, Me.chkOnlyAssigned.Checked, Me.chkUnAssigned.Checked)
        End If
    End Sub
    '*********************************************************************************************** 
    'Set the Disable atribute according to the Security PermSet

    Sub fp_Bind_Security()
        ' Walks the rows of the table from the last Grid_load next to the grid items, stopping
        ' when the grid has fewer items, and disables checkboxes by permission flag. With flags
        ' 1,1,0,1,1, for example, ticked assign and control-billable boxes are locked, so
        ' assignments can be added but not removed.
        Dim chkAssigned As CheckBox
        Dim rowIndex As Integer = 0
        Dim item As DataGridItem = Nothing
        Dim s_ClassifyTitle As String = ""
        If Not ProjCtrl_Dt Is Nothing Then
            For rowIndex = 0 To ProjCtrl_Dt.Rows.Count - 1
                If GridProjectControl.Items.Count = rowIndex Then
                    Exit For
                End If

                chkAssigned = CType(GridProjectControl.Items(rowIndex).FindControl("chkProjCtrl"), CheckBox)
                If chkAssigned IsNot Nothing Then
                    ' Flag 2 at zero locks ticked boxes, so existing assignments and
                    ' control-billable marks cannot be cleared.
                    If Session("PCSecurity")("2") = 0 Then
                        If CType(GridProjectControl.Items(rowIndex).FindControl("chkProjCtrl"), System.Web.UI.WebControls.CheckBox).Checked = True Then
                            CType(GridProjectControl.Items(rowIndex).FindControl("chkProjCtrl"), System.Web.UI.WebControls.CheckBox).Enabled = False
                        End If
                        If CType(GridProjectControl.Items(rowIndex).FindControl("chkCtrlBillable"), System.Web.UI.WebControls.CheckBox).Checked = True Then
                            CType(GridProjectControl.Items(rowIndex).FindControl("chkCtrlBillable"), System.Web.UI.WebControls.CheckBox).Enabled = False
                        End If
                    End If

                    ' Flag 3 at zero locks unticked boxes, so nothing new can be assigned or
                    ' marked control-billable.
                    If Session("PCSecurity")("3") = 0 Then
                        If CType(GridProjectControl.Items(rowIndex).FindControl("chkProjCtrl"), System.Web.UI.WebControls.CheckBox).Checked = False Then
                            CType(GridProjectControl.Items(rowIndex).FindControl("chkProjCtrl"), System.Web.UI.WebControls.CheckBox).Enabled = False
                        End If
                        If CType(GridProjectControl.Items(rowIndex).FindControl("chkCtrlBillable"), System.Web.UI.WebControls.CheckBox).Checked = False Then
                            CType(GridProjectControl.Items(rowIndex).FindControl("chkCtrlBillable"), System.Web.UI.WebControls.CheckBox).Enabled = False
                        End If

                    End If
                    ' Flag 1 at zero locks the assign box whether ticked or not, and the
                    ' control-billable box as well.
                    If Session("PCSecurity")("1") = 0 Then
                        If (CType(GridProjectControl.Items(rowIndex).FindControl("chkProjCtrl"), System.Web.UI.WebControls.CheckBox).Checked = True) Or _
                           CType(GridProjectControl.Items(rowIndex).FindControl("chkProjCtrl"), System.Web.UI.WebControls.CheckBox).Checked = False Then
                            CType(GridProjectControl.Items(rowIndex).FindControl("chkProjCtrl"), System.Web.UI.WebControls.CheckBox).Enabled = False
                        End If
                        CType(GridProjectControl.Items(rowIndex).FindControl("chkCtrlBillable"), System.Web.UI.WebControls.CheckBox).Enabled = False
                    End If


                End If
            Next
        End If
    End Sub

    Protected Sub EmployeeReAssign_Click(ByVal sender As Object, ByVal e As EventArgs) Handles EmployeeReAssign.Click
        ' Opens the re-assign page with pectrl=True; if the next request here comes from that
        ' page, Page_Load's referrer check switches the parent tab.
        Response.Redirect("..\ProjectCenter\Re-AssignEmployee.aspx?pectrl=True")
    End Sub

End Class
