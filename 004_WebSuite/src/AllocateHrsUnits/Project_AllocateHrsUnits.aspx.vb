' Lets a user allocate hours or units of activities or expense codes to employees, vendors or
' employee groups on a project, viewed either by project or by employee. Page_Load checks a
' session permission flag and builds the shared Obj_ProjCtrl2 data object from the session
' connection. On the first request it also applies per-user permissions and loads lookup tables
' into the session keys ProjCtrl2Proj, ProjCtrl2EV, ProjCtrl2Act and ProjCtrl2Exp, which the
' client-side autocomplete scripts query by name. Text-change, view-by and vendor handlers rebuild
' those tables, while the save, update and delete handlers copy the form into Obj_ProjCtrl2 and
' call its insert, update or delete method. Page_PreRender runs after all of them, rebuilds
' Obj_ProjCtrl2, rebinds the grid with the session sort key and wires the list popups.
Imports System.Data.OleDb
Imports Microsoft.VisualBasic
Imports WebSuite.BQWS_EmployeeProjectData
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports WebSuite.BQENUMS

Namespace AllocateHrsUnits
Partial Public Class Project_AllocateHrsUnits
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Holds the record object used by the save, update and delete handlers. A page instance lives
    ''' for one request, so this field starts as Nothing each time, is filled in Page_Load, and is
    ''' replaced again in Page_PreRender for grid binding.
    ''' </summary>
    Dim Obj_ProjCtrl2 As WebSuite.BQWS_EmployeeProjectData.EmployeeProjectData

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The session value is compared late-bound, so a missing key (Nothing) also compares equal
        ' to False and is blocked. Response.End stops the request, so nothing below runs for a
        ' user without this permission.
        If Session("MainSecurity_AllocateHoursAndUnits") = False Then
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If
        ' The provider check picks the database type the same way everywhere in this page: "JET"
        ' in any letter case gives MSAccess, and any other value gives SQL. It needs
        ' gs_DataProvider and cnGlobal in session; a missing gs_DataProvider would fail on
        ' ToUpper.
        If Obj_ProjCtrl2 Is Nothing Then
            If Session("gs_DataProvider").ToUpper = "JET" Then
                Obj_ProjCtrl2 = New WebSuite.BQWS_EmployeeProjectData.EmployeeProjectData(DirectCast(Session("cnGlobal"), OleDbConnection), BQWS_DataBaseType.MSAccess)

            Else
                Obj_ProjCtrl2 = New WebSuite.BQWS_EmployeeProjectData.EmployeeProjectData(DirectCast(Session("cnGlobal"), OleDbConnection), BQWS_DataBaseType.SQL)

            End If
        End If

        gp_AddGlobalClientVar(Page)

        ' Order matters on the first request. The date lists must be filled before
        ' ControlAttributes selects their placeholder values. The security call must run before
        ' fp_FillDataTable, which reads Allocate_EmployeeControl. The view-by items are added only
        ' after fp_FillDataTable, so during that call ddViewBy.Text is empty and its project-view
        ' branch runs.
        If Not Page.IsPostBack Then
            gp_FillDateDropdowns(ddEndMonth, ddEndDay, ddEndYear, False)
            gp_FillDateDropdowns(ddStartMonth, ddStartDay, ddStartYear, False)
            AllocateHrsAndUnitsSecurity(Session("gs_UserID"))
            fp_FillDataTable()
            ControlAttributes()
            ' The two view-by items are the custom project and employee labels. Every view check
            ' in this page compares ddViewBy.Text to these session labels, so the project label is
            ' tested first wherever both are checked.
            ddViewBy.Items.Add(Session("gs_Project_CusLabels_0"))
            ddViewBy.Items.Add(Session("gs_Employee_CusLabels_0"))

            ddViewBy.SelectedValue = Session("gs_Project_CusLabels_0").ToString
            gp_SetDDmonthDDdayLocation(ddStartMonth, ddStartDay)
            gp_SetDDmonthDDdayLocation(ddEndMonth, ddEndDay)
        Else
            ' On every postback the hidden field is set to 1 for the client script. On the first
            ' request it is left unchanged.
            postback.Value = 1
        End If
        ' Labels and grid headers are rebuilt on every request from the session custom labels, so
        ' they always show the current label text rather than what view state saved.
        lblActivity.Text = Session("Activity_CustomLabel") & " ID:"
        lblEmployeeID.Text = Session("gs_Employee_CusLabels_0") & " ID:"
        lblProjectID.Text = Session("gs_Project_CusLabels_0") & " ID:"
        lblExpense.Text = Session("EC_CustomLabel") & " ID:"
        ' These are fixed column positions: 2 employee, 3 project, 4 activity or expense ID, 5
        ' hours or units. grdEmployeeProjectData_SelectedIndexChanged reads back the same indexes,
        ' so reordering grid columns means changing both places.
        With gridEmpControlData
            .Columns(2).HeaderText = Session("gs_Employee_CusLabels_0") & " ID"
            .Columns(3).HeaderText = Session("gs_Project_CusLabels_0") & " ID"
            .Columns(4).HeaderText = "ID"
            .Columns(5).HeaderText = "Units"
            .Columns(6).HeaderText = " " & Session("EC_CustomLabel")

        End With
        ' Records the current view label in session on every request. Nothing in this page reads
        ' it back.
        Session("ViewbyReturn") = ddViewBy.Text
        ' Focus goes to the key box of the current view: project box in project view, employee box
        ' in employee view.
        If ddViewBy.Text = Session("gs_Project_CusLabels_0") Then
            txtProject.Focus()
        ElseIf ddViewBy.Text = Session("gs_Employee_CusLabels_0") Then
            txtEmployee.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Wires client handlers that are set only once, on the first request. Save's onclick returns
    ''' formValidation(), so a false result cancels the postback. Each start or end dropdown calls
    ''' validateDates2 with the IDs of its own day, month and year trio.
    ''' </summary>
    Private Sub ControlAttributes()
        btnHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/Allocate.htm','false')")
        lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/Allocate.htm','false')")
        btnSave.Attributes.Add("onclick", "javascript:return formValidation();")
        ddStartDay.Attributes.Add("onchange", "javascript:validateDates2('ddStartDay','ddStartMonth','ddStartYear')")
        ddStartMonth.Attributes.Add("onchange", "javascript:validateDates2('ddStartDay','ddStartMonth','ddStartYear')")
        ddStartYear.Attributes.Add("onchange", "javascript:validateDates2('ddStartDay','ddStartMonth','ddStartYear')")
        ddEndDay.Attributes.Add("onchange", "javascript:validateDates2('ddEndDay','ddEndMonth','ddEndYear')")
        ddEndMonth.Attributes.Add("onchange", "javascript:validateDates2('ddEndDay','ddEndMonth','ddEndYear')")
        ddEndYear.Attributes.Add("onchange", "javascript:validateDates2('ddEndDay','ddEndMonth','ddEndYear')")
        ' The placeholders mean "no date". btnSave_Click and cmdUpdate_Click turn a date into an
        ' empty string if any of its three parts is still on its placeholder. Later selections
        ' survive postbacks through view state because this reset runs only on the first load.
        ddStartDay.SelectedValue = "DD"
        ddStartMonth.SelectedValue = "MM"
        ddStartYear.SelectedValue = "YYYY"
        ddEndDay.SelectedValue = "DD"
        ddEndMonth.SelectedValue = "MM"
        ddEndYear.SelectedValue = "YYYY"
    End Sub

    ''' <summary>
    ''' Fills the four session lookup tables used for autocomplete. The project list depends on view
    ''' and user. In employee view it holds controlled projects for the employee stored in
    ''' ProjIdSelecte. For a non-supervisor in project view it holds controlled projects for the
    ''' logged-in user. A supervisor gets all active projects.
    ''' </summary>
    Private Sub fp_FillDataTable()
        Dim objAjaxEngine As WebSuite.AJAXEngine.GetDataTables = Nothing
        If Session("gs_DataProvider").ToUpper = "JET" Then
            objAjaxEngine = New WebSuite.AJAXEngine.GetDataTables(DirectCast(Session("cnGlobal"), OleDbConnection), BQWS_DataBaseType.MSAccess)
        Else
            objAjaxEngine = New WebSuite.AJAXEngine.GetDataTables(DirectCast(Session("cnGlobal"), OleDbConnection), BQWS_DataBaseType.SQL)
        End If
        ' Rows are shown as "ID |. Name". The same " |. " separator is used by the employee and
        ' group rows built in fp_GetEmpVenWithGroups.
        objAjaxEngine.ProjectFieldNames = "ProjectID + ' |. ' + ProjectName"

        If ddViewBy.Text = Session("gs_Employee_CusLabels_0").ToString Then
            ' This branch reads ProjIdSelecte before the null guard further down, so employee view
            ' here relies on that session key already existing.
            objAjaxEngine.CurrentEmployeeID = Session("ProjIdSelecte").ToString.Trim
            Session("ProjCtrl2Proj") = objAjaxEngine.GetDataTable(BQWS_TableName.ControlProject, BQWS_Status.Active, BQWS_CallingPage.ProjectControl, "")
        Else
            ' The user ID "SUPERVISOR", compared case-insensitively, gets unrestricted lists here
            ' and in the later branches of this page.
            If Not Session("gs_UserID").ToUpper = "SUPERVISOR" Then
                objAjaxEngine.ProjectFieldNames = "ProjectID + ' |. ' + ProjectName"
                objAjaxEngine.CurrentEmployeeID = Session("gs_UserID").ToString
                objAjaxEngine.SkipEmployeeControl = True
                Session("ProjCtrl2Proj") = objAjaxEngine.GetDataTable(BQWS_TableName.ControlProject, BQWS_Status.Active, BQWS_CallingPage.ProjectControl, "")
            Else
                Session("ProjCtrl2Proj") = objAjaxEngine.GetDataTable(BQWS_TableName.Projects, BQWS_Status.Active, BQWS_CallingPage.TimeCardPage, "")
            End If
        End If

        ' Makes sure ProjIdSelecte is never Nothing, so the ToString.Trim calls that follow cannot
        ' fail. An empty string then stands for "no current project".
        If Not Session("ProjIdSelecte") Is Nothing Then
            objAjaxEngine.CurrentProjectID = Session("ProjIdSelecte").ToString.Trim
        Else
            Session("ProjIdSelecte") = String.Empty
        End If
        Dim pc As Short = 1
        ' Any non-blank trimmed result from gf_GetProjectCtrlItems turns the engine's
        ' ProjectControl flag on. A blank or all-space result leaves it off.
        If gf_GetProjectCtrlItems(pc, Session("ProjIdSelecte").ToString.Trim, DirectCast(Session("cnGlobal"), OleDbConnection)).Trim <> "" Then
            objAjaxEngine.ProjectControl = True
        Else
            objAjaxEngine.ProjectControl = False
        End If

        objAjaxEngine.GetAllEmployeeData = True
        txtExpense.Text = String.Empty
        txtActivity.Text = String.Empty
        txtEmployee.Text = String.Empty
        txtControlUnits.Text = String.Empty
        txtControlUnits.Text = String.Empty
        btnSave.Enabled = True
        lnkSave.Enabled = True

        ' Non-supervisors get activity and expense lists limited to controlled items of the
        ' current project, with their own ID as the logged-in user. Supervisors get every active
        ' activity and expense.
        If Not Session("gs_UserID").ToUpper = "SUPERVISOR" Then
            objAjaxEngine.CurrentProjectID = Session("ProjIdSelecte").ToString.Trim
            objAjaxEngine.CurrentUserLoggedIn = Session("gs_UserID").ToString
            If Not Session("gs_UserID").ToUpper = "SUPERVISOR" Then
                ' Allocate_EmployeeControl is stored as a Boolean, and late-bound comparison with
                ' the string "False" matches a stored False. In project view the engine already
                ' has SkipEmployeeControl = True from the project lookup above, so only a False
                ' flag turns it off for the activity and expense lookups.
                If Session("Allocate_EmployeeControl") = "False" Then
                    objAjaxEngine.SkipEmployeeControl = False
                End If
            Else
                objAjaxEngine.SkipEmployeeControl = True
            End If
            Session("ProjCtrl2Act") = objAjaxEngine.GetDataTable(BQWS_TableName.ControlActivity, BQWS_Status.Active, BQWS_CallingPage.ProjectControl, "")

            Session("ProjCtrl2Exp") = objAjaxEngine.GetDataTable(BQWS_TableName.ControlExpenses, BQWS_Status.Active, BQWS_CallingPage.ProjectControl, "")

            ' fp_GetEmpVenWithGroups reads txtProject, which is empty on the first load. The
            ' employee list is therefore not filtered by project control at that point.
            Session("ProjCtrl2EV") = fp_GetEmpVenWithGroups()

        Else
            Session("ProjCtrl2EV") = fp_GetEmpVenWithGroups()
            Session("ProjCtrl2Act") = objAjaxEngine.GetDataTable(BQWS_TableName.Activities, BQWS_Status.Active, BQWS_CallingPage.ProjectControl, "")

            Session("ProjCtrl2Exp") = objAjaxEngine.GetDataTable(BQWS_TableName.Expenses, BQWS_Status.Active, BQWS_CallingPage.ProjectControl, "")

        End If


    End Sub

    ''' <summary>
    ''' Builds a seven-slot permission array, indexes 0 to 6, with every slot starting at 1
    ''' (allowed). The supervisor keeps all 1s and always has employee control. Other users get
    ''' digits parsed from the settings string, and these are enforced only when gb_SecurityOn is
    ''' True: slot 0 is access, 1 new and save, 2 update, 3 delete, 4 print, 6 employee control. The
    ''' method is safe to call repeatedly; the grid selection handler uses that to reapply disabled
    ''' buttons.
    ''' </summary>
    Private Sub AllocateHrsAndUnitsSecurity(ByVal UID As String)
        Dim ixPerm As Short
        Dim PermData(6) As Byte
        ' Assigning the string "1" to a Byte converts it to the number 1.
        For i As Short = 0 To PermData.Length - 1
            PermData(i) = "1"
        Next
        ' AllowAddNew starts True and is cleared only when the new permission is 0.
        ' txtProject_TextChanged and txtEmployee_TextChanged read it to decide whether to
        ' re-enable Save.
        ViewState("AllowAddNew") = True

        If Session("gs_UserID").ToUpper = "SUPERVISOR" Then
            PermData(0) = 1  'Access
            PermData(1) = 1  'New
            PermData(2) = 1  'update
            PermData(3) = 1   'delete
            PermData(4) = 1   'print
            PermData(5) = 1   'save
            PermData(6) = 1   'save
            Session("Allocate_EmployeeControl") = True
        Else
            Dim str As String

            str = gf_GetSecuritySettings(54, UID, DirectCast(Session("cnGlobal"), OleDbConnection), True, False)
            ' Each empty field between two pipes becomes 1, so a missing digit counts as allowed.
            ' Replace handles non-overlapping matches only, hence several passes. For example
            ' "|1|||0|" becomes "|1|1||0|" after one pass and "|1|1|1|0|" after the second.
            str = str.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
            Try

                If Left(str, 1) = "|" Then
                    ' With a leading pipe, both the first and the last character are dropped. For
                    ' example "|1|1|1|0|" (length 9) gives Mid(2, 7) = "1|1|1|0". The loop then
                    ' reads positions 0, 2, 4 and 6, filling slots 0 to 3 with 1, 1, 1 and 0.
                    str = Mid(str, 2, str.Length - 2)
                End If
                For i As Short = 0 To Len(Trim(str)) - 1 Step 2
                    Try

                        ' The slot is reset to 1 before parsing, so a non-digit at that position
                        ' leaves it allowed. A field beyond slot 6 raises in both Try blocks; the
                        ' error is swallowed, so extra fields are ignored.
                        PermData(ixPerm) = "1"
                    Catch
                    End Try
                    Try
                        PermData(ixPerm) = CByte(str.Substring(i, 1))
                    Catch
                    End Try
                    ixPerm += 1
                Next
            Catch ex As Exception
            End Try

            ' When security is not on, the parsed values have no effect, and
            ' Allocate_EmployeeControl keeps whatever value the session already holds.
            If Session("gb_SecurityOn") = True Then
                ' A denied access slot ends the request the same way the Page_Load check does.
                If PermData(0) = 0 Then
                    Response.Write(gs_SecurityPermissionMessage)
                    Response.End()
                End If
                If PermData(1) = 0 Then
                    btnNew.Enabled = False
                    lnkNew.Enabled = False
                    btnSave.Enabled = False
                    lnkSave.Enabled = False
                    ViewState("AllowAddNew") = False
                End If
                If PermData(2) = 0 Then
                    cmdUpdate.Enabled = False
                    lnkUpdate.Enabled = False
                End If
                If PermData(3) = 0 Then

                    cmddelete.Enabled = False
                    lnkDelete.Enabled = False
                End If
                If PermData(4) = 0 Then

                    btnPrint.Enabled = False
                    lnkPrint.Enabled = False
                End If
                If PermData(5) = 0 Then
                End If
                ' Slot 6 is stored as a Boolean in session. The lookup builders and Page_PreRender
                ' later compare it to the string "False".
                If PermData(6) = 0 Then
                    Session("Allocate_EmployeeControl") = False
                Else
                    Session("Allocate_EmployeeControl") = True
                End If


            End If
        End If
    End Sub


    ''' <summary>
    ''' Builds and runs a query listing active employees as "ID |. First Last |. EMP or VEN", joined
    ''' by UNION to employee groups as "EGID |. EGName |. IsGroup". When a project is entered,
    ''' project control is on and that project has ControlType 1 rows, the employee part is limited
    ''' to those control IDs. Unchecking chk_Vendor drops vendors (IsSub = -1) and vendor groups.
    ''' Only the provider values JET and SQL (any case) get a query.
    ''' </summary>
    Private Function fp_GetEmpVenWithGroups() As DataTable
        Dim dt As DataTable
        Dim CtrlTyp As String = String.Empty
        Dim SQL As String = ""
        Dim ProjCtrlOn As Boolean
        ProjCtrlOn = gf_IsProjectControlON(txtProject.Text.Trim, CType(Session("cnGlobal"), OleDbConnection))
        ' The project-control check has already run even when the box is empty. CtrlTyp holds the
        ' count as text, and the else branch's 0 becomes "0", which is what the comparisons below
        ' test.
        If Not txtProject.Text.Trim = String.Empty And ProjCtrlOn Then
            ' Single quotes in the project ID are doubled so the value stays inside the SQL string
            ' literal. The same is done in every query built from user text in this page.
            CtrlTyp = gf_ExecuteQueryScalar("SELECT Count(*) FROM ProjectControl WHERE ControlType= 1 AND ProjectID ='" & txtProject.Text.Trim.Replace("'", "''") & "'", CType(Session("cnGlobal"), OleDbConnection))
        Else
            CtrlTyp = 0
        End If
        ' Exactly one of these two branches runs, since the checkbox is either checked or not.
        If chk_Vendor.Checked = True Then
            If UCase(CStr(Session("gs_DataProvider"))) = "JET" Then ' Access
                ' Null name parts become empty strings. For example employee E1 with first name X,
                ' no last name and IsSub 0 yields "E1 |. X  |. EMP", with two spaces.
                SQL = "SELECT EmployeeID + ' |. ' +iif(isnull(EmpFName),'',EmpFName) + ' ' + iif(isnull(EmpLName),'',EmpLName) + ' |. ' + IIf(Employee.IsSub=-1,'VEN','EMP') as ID FROM Employee WHERE ((Status = 'Active' ))"
                If CtrlTyp <> "0" Then
                    SQL = SQL & " AND EmployeeID IN("
                    SQL = SQL & " SELECT ControlID FROM ProjectControl WHERE ControlType= 1 AND ProjectID='" & txtProject.Text.Trim.Replace("'", "''") & "'"
                    SQL = SQL & ") "
                End If
                ' UNION also removes duplicate rows. The group suffix 'IsGroup' is the same text
                ' that hdnEmployee is tested for in save, update and notification code. The group
                ' rows are not filtered by project control.
                SQL = SQL & "  UNION SELECT   EGID + ' |. ' + EGName  + ' |. ' + 'IsGroup' AS ID FROM EmployeeGroup    "

            ElseIf UCase(CStr(Session("gs_DataProvider"))) = "SQL" Then ' SQL
                ' Same row layout as the JET query, using ISNULL and CASE in place of iif and
                ' isnull.
                SQL = "SELECT EmployeeID + ' |. ' + ISNULL(EmpFName,'') + ' ' + ISNULL(EmpLName,'') + ' |. ' + (CASE WHEN (Employee.IsSub=-1) THEN 'VEN' ELSE 'EMP' END) as ID FROM Employee WHERE ((Status = 'Active' ))"
                If CtrlTyp <> "0" Then
                    SQL = SQL & " AND EmployeeID IN("
                    SQL = SQL & " SELECT ControlID FROM ProjectControl WHERE ControlType= 1 AND ProjectID='" & txtProject.Text.Trim.Replace("'", "''") & "'"
                    SQL = SQL & ") "
                End If
                SQL = SQL & "  UNION SELECT   EGID + ' |. ' + EGName  + ' |. ' + 'IsGroup' AS ID FROM EmployeeGroup    "

            End If
        ElseIf chk_Vendor.Checked = False Then
            If UCase(CStr(Session("gs_DataProvider"))) = "JET" Then ' Access
                SQL = "SELECT EmployeeID + ' |. ' +iif(isnull(EmpFName),'',EmpFName) + ' ' + iif(isnull(EmpLName),'',EmpLName) + ' |. ' + IIf(Employee.IsSub=-1,'VEN','EMP') as ID FROM Employee WHERE ((Status = 'Active' AND IsSub <> -1)) "
                If CtrlTyp <> "0" Then
                    SQL = SQL & " AND EmployeeID IN("
                    SQL = SQL & " SELECT ControlID FROM ProjectControl WHERE ControlType= 1 AND ProjectID='" & txtProject.Text.Trim.Replace("'", "''") & "'"
                    SQL = SQL & ") "
                End If
                ' Without vendors, both individual vendors and groups flagged IsVendorGroup = -1
                ' are left out.
                SQL = SQL & " UNION SELECT   EGID + ' |. ' + EGName  + ' |. ' + 'IsGroup' AS ID FROM EmployeeGroup WHERE IsVendorGroup <> -1   "
            ElseIf UCase(CStr(Session("gs_DataProvider"))) = "SQL" Then ' SQL

                SQL = "SELECT EmployeeID + ' |. ' + ISNULL(EmpFName,'') + ' ' + ISNULL(EmpLName,'')  + ' |. ' + (CASE WHEN (Employee.IsSub=-1) THEN 'VEN' ELSE 'EMP' END) as ID FROM Employee WHERE ((Status = 'Active' AND IsSub <> -1)) "
                If CtrlTyp <> "0" Then
                    SQL = SQL & " AND EmployeeID IN("
                    SQL = SQL & " SELECT ControlID FROM ProjectControl WHERE ControlType= 1 AND ProjectID='" & txtProject.Text.Trim.Replace("'", "''") & "'"
                    SQL = SQL & ") "
                End If
                SQL = SQL & " UNION SELECT   EGID + ' |. ' + EGName  + ' |. ' + 'IsGroup' AS ID FROM EmployeeGroup WHERE IsVendorGroup <> -1   "
            End If
        End If
        dt = gf_GetDataTable(DirectCast(Session("cnGlobal"), OleDbConnection), SQL, 0, 10, Session("MaximumRecords"), True)
        Return dt
    End Function


    Private Sub fp_SetControlLoc()
        ' Shows panelmain2 and places the grid 208 pixels from the top through inline styles.
        panelmain2.Style("visibility") = "visible"
        panelmain2.Style("display") = "block"
        gridEmpControlData.Style("top") = "208px"
    End Sub


    ''' <summary>
    ''' Runs after a successful insert. It acts only when the per-user setting
    ''' "&lt;USERID&gt;_NOTIFY_ALLOCATE_VIA_EMAIL" converts to True; its default "0" converts to
    ''' False. The text says "Hours" when an activity is filled and "Units" otherwise. In-app
    ''' messages are also sent unless "&lt;USERID&gt;_SEND_BQMESSAGES_FOR_NOTIFICATIONS" is "1".
    ''' </summary>
    Private Sub fp_SendNotificationsAndEmails()
        Dim smtpServer As String = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "smtpOutGoingEmailAdd", "", False, "")
        Dim sETR As String
        ' The returned setting is used directly as a condition, so "0" means off and any other
        ' number means on. A non-numeric value would fail conversion to Boolean.
        If gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), CStr(Session("gs_UserID")).Trim.ToUpper & "_NOTIFY_ALLOCATE_VIA_EMAIL", "0", False, "") Then
            Dim EmailTo As String
            Dim Index As Integer
            Dim retValue As Object
            Dim dt As DataTable
            Dim Hours As String = ""
            Hours = IIf(txtActivity.Text <> "", "Hours", "Units")

            ' "IsGroup" in hdnEmployee means txtEmployee holds a group ID, so each member listed
            ' in EmployeeGroupDetail is notified in turn.
            If hdnEmployee.Value = "IsGroup" Then
                dt = gf_GetDataTable2(CType(Session("cnGlobal"), OleDbConnection), "SELECT EmployeeID FROM EmployeeGroupDetail WHERE EGID = '" & txtEmployee.Text.Trim.Replace("'", "''") & "';")
                If dt.Rows.Count > 0 Then
                    For Index = 0 To dt.Rows.Count - 1
                        EmailTo = gf_ExecuteQueryScalar("SELECT EmpEmail FROM Employee WHERE EmployeeID = '" & dt.Rows(Index).Item("EmployeeID").ToString.Replace("'", "''") & "';", CType(Session("cnGlobal"), OleDbConnection))
                        ' In the group path, only members with a non-empty email get mail, but the
                        ' in-app message check below runs for every member.
                        If EmailTo <> "" Then
                            retValue = gf_SendEmail(EmailTo, "", smtpServer, Session("gs_UserID") & " has allocated " & Hours & " to you", Session("gs_UserID") & " has allocated " & Hours & " to you")
                        End If
                        ' Only the exact value "1" suppresses in-app messages. The default "0" or
                        ' any other value sends them.
                        sETR = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), Session("gs_UserID").ToString.ToUpper.Trim & "_SEND_BQMESSAGES_FOR_NOTIFICATIONS", "0", False, "")
                        If Not sETR = "1" Then
                            gf_SendMessage(Session("gs_UserID") & " has allocated " & Hours & " to you", dt.Rows(Index).Item("EmployeeID"), Session("gs_UserID"))
                        End If
                    Next
                End If
            Else
                ' A single recipient is looked up by the employee ID typed in txtEmployee.
                EmailTo = gf_ExecuteQueryScalar("SELECT EmpEmail FROM Employee WHERE EmployeeID = '" & txtEmployee.Text.Trim.Replace("'", "''") & "';", CType(Session("cnGlobal"), OleDbConnection))
                retValue = gf_SendEmail(EmailTo, "", smtpServer, Session("gs_UserID") & " has allocated " & Hours & " to you", Session("gs_UserID") & " has allocated " & Hours & " to you")
                sETR = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), Session("gs_UserID").ToString.ToUpper.Trim & "_SEND_BQMESSAGES_FOR_NOTIFICATIONS", "0", False, "")
                If Not sETR = "1" Then
                    gf_SendMessage(Session("gs_UserID") & " has allocated " & Hours & " to you", txtEmployee.Text.Trim, Session("gs_UserID"))
                End If

            End If
        End If
    End Sub

    Private Sub gridEmpControlData_ItemDataBound(ByVal sender As System.Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridEmpControlData.ItemDataBound
        ' Only the header row gets tooltips. Cell indexes 2 to 7 match the grid columns whose
        ' header text Page_Load sets, plus the group column at 7.
        If e.Item.ItemType = ListItemType.Header Then
            e.Item.Cells(2).ToolTip = "The ID of the " & Session("gs_Employee_CusLabels_0") & " you are allocating hours or units"
            e.Item.Cells(3).ToolTip = "The ID of the " & Session("gs_Project_CusLabels_0") & " you are allocating hours or units"
            e.Item.Cells(4).ToolTip = Session("Activity_CustomLabel") & " for which you are defining hours or " & Session("EC_CustomLabel") & " code"
            e.Item.Cells(5).ToolTip = "The number of hours/units you expect the " & Session("gs_Employee_CusLabels_0") & " to spend on the selected " & Session("Activity_CustomLabel") & "/" & Session("EC_CustomLabel")
            e.Item.Cells(6).ToolTip = "Whether an " & Session("EC_CustomLabel")
            e.Item.Cells(7).ToolTip = "Displays if the allocation is specified to an " & Session("gs_Employee_CusLabels_0") & " or " & Session("VNDRCustonLabel") & " group"
        End If

    End Sub


    ''' <summary>
    ''' Loads the selected row into the form for editing. The security method runs at the start and
    ''' again at the end, because the steps between always enable Update and Delete. The final call
    ''' disables them again for a user without those rights.
    ''' </summary>
    Protected Sub grdEmployeeProjectData_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridEmpControlData.SelectedIndexChanged
        AllocateHrsAndUnitsSecurity(Session("gs_UserID"))
        ' A blank date cell renders as "&nbsp;", which is treated the same as no date, so the
        ' placeholders are restored.
        If Not IsDBNull(gridEmpControlData.SelectedItem.Cells(9).Text) AndAlso (gridEmpControlData.SelectedItem.Cells(9).Text.Trim <> "&nbsp;") Then
            ' The dropdowns are set from the parsed date's unpadded integers, so month 3 and day 5
            ' select the values "3" and "5". The lists must use those same value strings.
            Dim dt As DateTime = CDate(gridEmpControlData.SelectedItem.Cells(9).Text)
            ddStartMonth.SelectedValue = dt.Month
            ddStartDay.SelectedValue = dt.Day
            ddStartYear.SelectedValue = dt.Year
        Else
            ddStartMonth.SelectedValue = "MM"
            ddStartDay.SelectedValue = "DD"
            ddStartYear.SelectedValue = "YYYY"
        End If

        If Not IsDBNull(gridEmpControlData.SelectedItem.Cells(10).Text) AndAlso (gridEmpControlData.SelectedItem.Cells(10).Text.Trim <> "&nbsp;") Then
            Dim dt1 As DateTime
            dt1 = CDate(gridEmpControlData.SelectedItem.Cells(10).Text)
            ddEndMonth.SelectedValue = dt1.Month
            ddEndDay.SelectedValue = dt1.Day
            ddEndYear.SelectedValue = dt1.Year
        Else
            ddEndMonth.SelectedValue = "MM"
            ddEndDay.SelectedValue = "DD"
            ddEndYear.SelectedValue = "YYYY"
        End If

        ' lineid carries the selected row's key into cmdUpdate_Click and cmddelete_Click. Both
        ' exit at once when it is empty.
        lineid.Value = gridEmpControlData.SelectedItem.Cells(1).Text
        txtEmployee.Text = gridEmpControlData.SelectedItem.Cells(2).Text
        txtProject.Text = gridEmpControlData.SelectedItem.Cells(3).Text
        Dim chkBx As CheckBox

        ' The chkIsExpense template checkbox decides whether cells 4 and 5 hold an expense ID and
        ' units or an activity ID and hours. The other pair is cleared and made read-only so only
        ' one kind is edited. If the checkbox is not found, these boxes are left untouched.
        chkBx = CType(gridEmpControlData.SelectedItem.FindControl("chkIsExpense"), CheckBox)
        If Not chkBx Is Nothing Then
            If chkBx.Checked = True Then
                txtExpense.Text = gridEmpControlData.SelectedItem.Cells(4).Text
                txtControlUnits.Text = gridEmpControlData.SelectedItem.Cells(5).Text
                txtActivity.Text = ""
                txtControlHours.Text = ""
                txtActivity.ReadOnly = True
                txtControlHours.ReadOnly = True
                txtExpense.ReadOnly = False
                txtControlUnits.ReadOnly = False
            Else
                txtActivity.Text = gridEmpControlData.SelectedItem.Cells(4).Text
                txtControlHours.Text = gridEmpControlData.SelectedItem.Cells(5).Text
                txtExpense.Text = ""
                txtControlUnits.Text = ""
                txtActivity.ReadOnly = False
                txtControlHours.ReadOnly = False
                txtExpense.ReadOnly = True
                txtControlUnits.ReadOnly = True
            End If
        End If

        ' Switches to edit mode: Save is hidden and disabled, and Update and Delete are shown and
        ' enabled. btnNew_Click switches back.
        btnSave.Enabled = False
        lnkSave.Enabled = False
        cmdUpdate.Enabled = True
        lnkUpdate.Enabled = True
        cmddelete.Enabled = True
        lnkDelete.Enabled = True
        cmdUpdate.Visible = True
        lnkUpdate.Visible = True
        btnSave.Visible = False
        lnkSave.Visible = False
        AllocateHrsAndUnitsSecurity(Session("gs_UserID"))
    End Sub

    ''' <summary>
    ''' Sends the edited row to UpdateRecord. It needs a selected line plus both employee and
    ''' project. Blank hours or units are sent as 0. A group flag is assigned only when its box has
    ''' text, otherwise the new object's own value stands. A successful update clears lineid, so a
    ''' second update needs a new selection. The alert and log entry follow whatever the outcome.
    ''' </summary>
    Protected Sub cmdUpdate_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdUpdate.Click
        If lineid.Value.Length = 0 Then
            Exit Sub
        End If
        ' Or evaluates both sides, which is harmless because neither has side effects. Either box
        ' being empty or all spaces stops the update.
        If txtEmployee.Text.Trim.Equals(String.Empty) Or txtProject.Text.Trim.Equals(String.Empty) Then
            Exit Sub
        End If
        Obj_ProjCtrl2.EmployeeID = txtEmployee.Text
        Obj_ProjCtrl2.ProjectID = txtProject.Text
        Obj_ProjCtrl2.ExpenseID = txtExpense.Text
        Obj_ProjCtrl2.ActivityID = txtActivity.Text
        Obj_ProjCtrl2.LineID = lineid.Value
        Obj_ProjCtrl2.ControlHours = IIf(txtControlHours.Text <> "", txtControlHours.Text, 0)
        Obj_ProjCtrl2.ControlUnits = IIf(txtControlUnits.Text <> "", txtControlUnits.Text, 0)
        Dim StartDate As String
        Dim EndDate As String

        ' If any part is still on its placeholder, the whole date is sent as an empty string. For
        ' example, month and day chosen but year left on "YYYY" gives "". The check uses item text
        ' while ControlAttributes sets values, so the placeholders must serve as both text and
        ' value.
        If ddStartMonth.SelectedItem.Text = "MM" Or ddStartDay.SelectedItem.Text = "DD" Or ddStartYear.SelectedItem.Text = "YYYY" Then
            StartDate = ""
        Else
            StartDate = gf_ConvertDateToString(ddStartDay.SelectedValue, ddStartMonth.SelectedValue, ddStartYear.SelectedValue)
        End If
        If ddEndMonth.SelectedItem.Text = "MM" Or ddEndDay.SelectedItem.Text = "DD" Or ddEndYear.SelectedItem.Text = "YYYY" Then
            EndDate = ""
        Else
            EndDate = gf_ConvertDateToString(ddEndDay.SelectedValue, ddEndMonth.SelectedValue, ddEndYear.SelectedValue)
        End If
        Obj_ProjCtrl2.StartDate = StartDate
        Obj_ProjCtrl2.EndDate = EndDate

        If txtEmployee.Text <> "" Then
            ' "IsGroup" in the hidden field marks the entered ID as a group. Any other value,
            ' including empty, marks a single item.
            If hdnEmployee.Value.Trim = "IsGroup" Then
                Obj_ProjCtrl2.IsEmpGroup = True
            Else
                Obj_ProjCtrl2.IsEmpGroup = False
            End If
        End If
        If txtActivity.Text <> "" Then
            If hdnActivity.Value.Trim = "IsGroup" Then
                Obj_ProjCtrl2.IsGroup = True
            Else
                Obj_ProjCtrl2.IsGroup = False
            End If
        End If
        If txtExpense.Text <> "" Then
            If hdnExpense.Value.Trim = "IsGroup" Then
                Obj_ProjCtrl2.IsExpGroup = True
            Else
                Obj_ProjCtrl2.IsExpGroup = False
            End If
        End If
        If Obj_ProjCtrl2.UpdateRecord() Then
            txtControlHours.Text = String.Empty
            txtControlUnits.Text = String.Empty
            txtActivity.Text = String.Empty
            txtExpense.Text = String.Empty
            lineid.Value = ""
        End If
        ' The confirmation text is placed inside a single-quoted JavaScript string. The key
        ' "Alert1Message" is shared with btnSave_Click, and only one script per key is registered
        ' in a request.
        Page.ClientScript.RegisterStartupScript(Me.Page.GetType(), "Alert1Message", "<script language=Javascript>alert('" + Obj_ProjCtrl2.ConfirmationMessage + "') </script>")
        ' Logged after the request gets past the two early exits, whether or not the update
        ' succeeded.
        WriteToEventLogFile(Session("gs_UserID").ToString(), "Project Control", "Modify", txtProject.Text)

    End Sub

    Protected Sub lnkUpdate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkUpdate.Click
        ' The link handlers pass Nothing for sender and arguments. The button handlers never read
        ' those parameters.
        cmdUpdate_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Returns to add mode. Employee and project are kept so another allocation can be added for
    ''' the same pair, while the activity, expense and amount boxes are cleared and made editable.
    ''' </summary>
    Protected Sub btnNew_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnNew.Click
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

    ''' <summary>
    ''' Inserts a new allocation. It needs employee and project text. Hours and units are set only
    ''' when non-blank, whereas cmdUpdate_Click sends 0 for blanks. After a successful insert Save
    ''' is disabled so the same entry is not posted twice, and notifications are sent.
    ''' </summary>
    Protected Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnSave.Click

        If txtEmployee.Text = "" Or txtProject.Text = "" Then
            Exit Sub
        End If
        Dim StartDate As String
        Dim EndDate As String

        If ddStartMonth.SelectedItem.Text = "MM" Or ddStartDay.SelectedItem.Text = "DD" Or ddStartYear.SelectedItem.Text = "YYYY" Then
            StartDate = ""
        Else
            StartDate = gf_ConvertDateToString(ddStartDay.SelectedValue, ddStartMonth.SelectedValue, ddStartYear.SelectedValue)
        End If
        If ddEndMonth.SelectedItem.Text = "MM" Or ddEndDay.SelectedItem.Text = "DD" Or ddEndYear.SelectedItem.Text = "YYYY" Then
            EndDate = ""
        Else
            EndDate = gf_ConvertDateToString(ddEndDay.SelectedValue, ddEndMonth.SelectedValue, ddEndYear.SelectedValue)
        End If
        Obj_ProjCtrl2.EmployeeID = txtEmployee.Text
        Obj_ProjCtrl2.ProjectID = txtProject.Text
        Obj_ProjCtrl2.ExpenseID = txtExpense.Text
        Obj_ProjCtrl2.ActivityID = txtActivity.Text
        Obj_ProjCtrl2.StartDate = StartDate
        Obj_ProjCtrl2.EndDate = EndDate

        If txtEmployee.Text <> "" Then
            If hdnEmployee.Value.Trim = "IsGroup" Then
                Obj_ProjCtrl2.IsEmpGroup = True
            Else
                Obj_ProjCtrl2.IsEmpGroup = False
            End If
        End If
        If txtActivity.Text <> "" Then
            If hdnActivity.Value.Trim = "IsGroup" Then
                Obj_ProjCtrl2.IsGroup = True
            Else
                Obj_ProjCtrl2.IsGroup = False
            End If
        End If
        If txtExpense.Text <> "" Then
            If hdnExpense.Value.Trim = "IsGroup" Then
                Obj_ProjCtrl2.IsExpGroup = True
            Else
                Obj_ProjCtrl2.IsExpGroup = False
            End If
        End If
        If Not txtControlHours.Text.Trim.Equals(String.Empty) Then
            Obj_ProjCtrl2.ControlHours = txtControlHours.Text
        End If
        If Not txtControlUnits.Text.Trim.Equals(String.Empty) Then
            Obj_ProjCtrl2.ControlUnits = txtControlUnits.Text
        End If
        If Obj_ProjCtrl2.InsertRecord() Then
            btnSave.Enabled = False
            lnkSave.Enabled = False
            ' The notification code reads txtEmployee, txtActivity and hdnEmployee, so it must run
            ' before those fields and hidden markers are cleared below.
            fp_SendNotificationsAndEmails()
        End If
        Page.ClientScript.RegisterStartupScript(Me.Page.GetType(), "Alert1Message", "<script language=Javascript>alert('" + Obj_ProjCtrl2.ConfirmationMessage + "') </script>")
        txtActivity.Text = String.Empty
        txtControlHours.Text = String.Empty
        txtControlUnits.Text = String.Empty
        txtExpense.Text = String.Empty
        ' The hidden group markers are cleared so the next entry does not inherit a group flag.
        ' Employee and project text stay for the log call and for further entries.
        hdnActivity.Value = String.Empty
        hdnExpense.Value = String.Empty
        hdnEmployee.Value = String.Empty
        WriteToEventLogFile(Session("gs_UserID").ToString(), "Project Control", "New", txtProject.Text)
    End Sub

    Protected Sub lnkSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        btnSave_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Removes the four lookup tables from session and registers the LogoutNavigator script.
    ''' Page_PreRender still runs after this handler in the same request and builds a new
    ''' Obj_ProjCtrl2 for the grid.
    ''' </summary>
    Protected Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnClose.Click
        Session.Remove("ProjCtrl2Proj")
        Session.Remove("ProjCtrl2EV")
        Session.Remove("ProjCtrl2Act")
        Session.Remove("ProjCtrl2Exp")

        If Not Obj_ProjCtrl2 Is Nothing Then
            Obj_ProjCtrl2 = Nothing
        End If
        Page.Dispose()
        Me.MaintainScrollPositionOnPostBack = False
        Page.ClientScript.RegisterStartupScript(GetType(Project_AllocateHrsUnits), "Alert Message", "<script language=Javascript> LogoutNavigator(); </script>")
    End Sub

    Protected Sub lnkClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkClose.Click
        btnClose_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Deletes by line ID only. On success the entry boxes are cleared and Update is disabled. The
    ''' confirmation prompt comes from Page_PreRender, and the log entry is written whether or not
    ''' the delete succeeded.
    ''' </summary>
    Protected Sub cmddelete_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmddelete.Click
        If lineid.Value.Length = 0 Then
            Exit Sub
        End If

        Obj_ProjCtrl2.LineID = lineid.Value
        If Obj_ProjCtrl2.DeleteRecord() Then
            txtActivity.Text = String.Empty
            txtControlHours.Text = String.Empty
            txtControlUnits.Text = String.Empty
            txtEmployee.Text = String.Empty
            txtExpense.Text = String.Empty
            cmdUpdate.Enabled = False
            lnkUpdate.Enabled = False
        End If

        WriteToEventLogFile(Session("gs_UserID").ToString(), "Project Control", "Delete", txtProject.Text)

    End Sub

    Protected Sub lnkDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkDelete.Click
        cmddelete_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Runs only in project view. It rebuilds the employee, activity and expense lookups for the
    ''' project now typed, records in UseProjectCtrl whether it has controlled items, and clears the
    ''' other entry boxes. Save is re-enabled only if AllowAddNew is still True. Focus moves to the
    ''' employee box in either view.
    ''' </summary>
    Protected Sub txtProject_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtProject.TextChanged
        If ddViewBy.Text = Session("gs_Project_CusLabels_0").ToString Then
            Session("Viewby") = Session("gs_Project_CusLabels_0").ToString
            Dim objAjaxEngine As WebSuite.AJAXEngine.GetDataTables = Nothing
            If Session("gs_DataProvider").ToUpper = "JET" Then
                objAjaxEngine = New WebSuite.AJAXEngine.GetDataTables(DirectCast(Session("cnGlobal"), OleDbConnection), BQWS_DataBaseType.MSAccess)
            Else
                objAjaxEngine = New WebSuite.AJAXEngine.GetDataTables(DirectCast(Session("cnGlobal"), OleDbConnection), BQWS_DataBaseType.SQL)
            End If
            objAjaxEngine.CurrentProjectID = txtProject.Text.Trim
            Dim pc As Short = 1
            ' Non-blank control items switch both the engine flag and the UseProjectCtrl session
            ' flag on. Page_PreRender recomputes UseProjectCtrl later in the request whenever a
            ' project is entered.
            If gf_GetProjectCtrlItems(pc, txtProject.Text.Trim, DirectCast(Session("cnGlobal"), OleDbConnection)).Trim <> "" Then
                objAjaxEngine.ProjectControl = True
                Session("UseProjectCtrl") = True
            Else
                objAjaxEngine.ProjectControl = False
                Session("UseProjectCtrl") = False
            End If
            objAjaxEngine.GetAllEmployeeData = True
            txtExpense.Text = String.Empty
            txtActivity.Text = String.Empty
            txtEmployee.Text = String.Empty
            txtControlUnits.Text = String.Empty
            txtControlHours.Text = String.Empty
            If ViewState("AllowAddNew") = True Then
                btnSave.Enabled = True
                lnkSave.Enabled = True
            Else
                btnSave.Enabled = False
                lnkSave.Enabled = False
            End If
            ' txtProject now holds the new ID, so the employee list is filtered to this project's
            ' ControlType 1 entries when project control applies.
            Session("ProjCtrl2EV") = fp_GetEmpVenWithGroups()
            If Not Session("gs_UserID").ToUpper = "SUPERVISOR" Then
                objAjaxEngine.CurrentProjectID = txtProject.Text.Trim
                objAjaxEngine.CurrentUserLoggedIn = Session("gs_UserID").ToString
                If Not Session("gs_UserID").ToUpper = "SUPERVISOR" Then
                    ' Same rule as in fp_FillDataTable: only a stored False turns
                    ' SkipEmployeeControl off. Otherwise the engine keeps its existing setting.
                    If Session("Allocate_EmployeeControl") = "False" Then
                        objAjaxEngine.SkipEmployeeControl = False
                    End If
                Else
                    objAjaxEngine.SkipEmployeeControl = True
                End If
                Session("ProjCtrl2Act") = objAjaxEngine.GetDataTable(BQWS_TableName.ControlActivity, BQWS_Status.Active, BQWS_CallingPage.ProjectControl, "")

                Session("ProjCtrl2Exp") = objAjaxEngine.GetDataTable(BQWS_TableName.ControlExpenses, BQWS_Status.Active, BQWS_CallingPage.ProjectControl, "")

            Else
                Session("ProjCtrl2EV") = fp_GetEmpVenWithGroups()
                Session("ProjCtrl2Act") = objAjaxEngine.GetDataTable(BQWS_TableName.Activities, BQWS_Status.Active, BQWS_CallingPage.ProjectControl, "")

                Session("ProjCtrl2Exp") = objAjaxEngine.GetDataTable(BQWS_TableName.Expenses, BQWS_Status.Active, BQWS_CallingPage.ProjectControl, "")

            End If
        End If
        txtEmployee.Focus()

    End Sub

    ''' <summary>
    ''' Runs only in employee view. It clears the project and amount boxes, rebuilds the employee,
    ''' project, activity and expense lookups, and re-enables Save only if AllowAddNew is still
    ''' True.
    ''' </summary>
    Protected Sub txtEmployee_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtEmployee.TextChanged
        If ddViewBy.Text = Session("gs_Employee_CusLabels_0") Then
            Dim objAjaxEngine As WebSuite.AJAXEngine.GetDataTables = Nothing
            If Session("gs_DataProvider").ToUpper = "JET" Then
                objAjaxEngine = New WebSuite.AJAXEngine.GetDataTables(DirectCast(Session("cnGlobal"), OleDbConnection), BQWS_DataBaseType.MSAccess)
            Else
                objAjaxEngine = New WebSuite.AJAXEngine.GetDataTables(DirectCast(Session("cnGlobal"), OleDbConnection), BQWS_DataBaseType.SQL)
            End If
            objAjaxEngine.ProjectFieldNames = "ProjectID + ' |. ' + ProjectName"
            objAjaxEngine.CurrentEmployeeID = txtEmployee.Text.Trim
            objAjaxEngine.SkipEmployeeControl = True
            objAjaxEngine.GetAllEmployeeData = True

            txtExpense.Text = String.Empty
            txtActivity.Text = String.Empty
            txtProject.Text = String.Empty
            txtControlUnits.Text = String.Empty
            txtControlHours.Text = String.Empty
            If ViewState("AllowAddNew") = True Then
                btnSave.Enabled = True
                lnkSave.Enabled = True
            Else
                btnSave.Enabled = False
                lnkSave.Enabled = False
            End If

            ' txtProject was just cleared, so this employee list is not filtered by any project's
            ' control entries.
            Session("ProjCtrl2EV") = fp_GetEmpVenWithGroups()

            ' For non-supervisors, CurrentEmployeeID is replaced by the logged-in user ID before
            ' the project lookup. Supervisors get the full active Projects table.
            If Not Session("gs_UserID").ToUpper = "SUPERVISOR" Then
                objAjaxEngine.ProjectFieldNames = "ProjectID + ' |. ' + ProjectName"
                objAjaxEngine.CurrentEmployeeID = Session("gs_UserID").ToString
                objAjaxEngine.SkipEmployeeControl = True
                Session("ProjCtrl2Proj") = objAjaxEngine.GetDataTable(BQWS_TableName.ControlProject, BQWS_Status.Active, BQWS_CallingPage.ProjectControl, "")
            Else
                Session("ProjCtrl2Proj") = objAjaxEngine.GetDataTable(BQWS_TableName.Projects, BQWS_Status.Active, BQWS_CallingPage.TimeCardPage, "")
            End If

            objAjaxEngine.CurrentProjectID = txtEmployee.Text.Trim
            If Not Session("gs_UserID").ToUpper = "SUPERVISOR" Then
                objAjaxEngine.CurrentProjectID = Session("gs_UserID").ToString

                If Session("Allocate_EmployeeControl") = "False" Then
                    objAjaxEngine.SkipEmployeeControl = False
                End If
            Else
                objAjaxEngine.SkipEmployeeControl = True
            End If
            Session("ProjCtrl2Act") = objAjaxEngine.GetDataTable(BQWS_TableName.ControlActivity, BQWS_Status.Active, BQWS_CallingPage.ProjectControl, "")

            Session("ProjCtrl2Exp") = objAjaxEngine.GetDataTable(BQWS_TableName.ControlExpenses, BQWS_Status.Active, BQWS_CallingPage.ProjectControl, "")

        End If

    End Sub

    Protected Sub gridEmpControlData_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles gridEmpControlData.SortCommand
        ' The sort expression is kept in session so Page_PreRender applies it on this and every
        ' later request in the session, until another sort replaces it.
        Session("SortStr") = e.SortExpression.ToString
    End Sub

    Protected Sub ddViewBy_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ddViewBy.SelectedIndexChanged
        ' A view change delegates to the text-change handler of the new key field. That handler
        ' clears the other boxes and rebuilds the lookups for the new view.
        If ddViewBy.Text = Session("gs_Employee_CusLabels_0") Then
            txtEmployee_TextChanged(Nothing, Nothing)
        ElseIf ddViewBy.Text = Session("gs_Project_CusLabels_0") Then
            txtProject_TextChanged(Nothing, Nothing)
        End If
    End Sub

    Protected Sub chk_Vendor_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chk_Vendor.CheckedChanged
        Dim objAjaxEngine As WebSuite.AJAXEngine.GetDataTables = Nothing
        If Session("gs_DataProvider").ToUpper = "JET" Then
            objAjaxEngine = New WebSuite.AJAXEngine.GetDataTables(DirectCast(Session("cnGlobal"), OleDbConnection), BQWS_DataBaseType.MSAccess)
        Else
            objAjaxEngine = New WebSuite.AJAXEngine.GetDataTables(DirectCast(Session("cnGlobal"), OleDbConnection), BQWS_DataBaseType.SQL)
        End If
        ' Only the employee and vendor lookup depends on the checkbox. Page_PreRender also
        ' switches the employee popup address to match.
        Session("ProjCtrl2EV") = fp_GetEmpVenWithGroups()
    End Sub

    Protected Sub btnPrint_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnPrint.Click
        ' The report name follows the current view. lnkPrint_Click repeats the same choice.
        If ddViewBy.Text = Session("gs_Project_CusLabels_0") Then
            gp_OpenReport("AllocateProject", Session, Page, True, False)
        ElseIf ddViewBy.Text = Session("gs_Employee_CusLabels_0") Then
            gp_OpenReport("AllocateEmployee", Session, Page, True, False)
        End If
    End Sub

    Protected Sub lnkPrint_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrint.Click
        If ddViewBy.Text = Session("gs_Project_CusLabels_0") Then
            gp_OpenReport("AllocateProject", Session, Page, True, False)
        ElseIf ddViewBy.Text = Session("gs_Employee_CusLabels_0") Then
            gp_OpenReport("AllocateEmployee", Session, Page, True, False)
        End If
    End Sub

    ''' <summary>
    ''' Runs after every event handler, so the grid reflects any insert, update or delete made in
    ''' this request. It also recomputes UseProjectCtrl and rebuilds Obj_ProjCtrl2, filtered by the
    ''' current view's key box.
    ''' </summary>
    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        If Not txtProject.Text = String.Empty Then
            Session("UseProjectCtrl") = gf_IsProjectControlON(txtProject.Text.Trim, CType(Session("cnGlobal"), OleDbConnection))
        End If

        ' The third argument of GetItemsPC is the session key name, so it must match the keys
        ' filled by the server code: ProjCtrl2EV, ProjCtrl2Exp, ProjCtrl2Proj and ProjCtrl2Act.
        txtEmployee.Attributes.Add("onkeyup", "javascript:SwapListMatch(this);GetItemsPC(this,event,'ProjCtrl2EV',true)")
        txtEmployee.Attributes.Add("autocomplete", "off")
        txtExpense.Attributes.Add("onkeyup", "javascript:SwapListMatch(this);GetItemsPC(this,event,'ProjCtrl2Exp',true)")
        txtExpense.Attributes.Add("autocomplete", "off")
        txtProject.Attributes.Add("onkeyup", "javascript:SwapListMatch(this);GetItemsPC(this,event,'ProjCtrl2Proj',true)")
        txtProject.Attributes.Add("autocomplete", "off")
        txtActivity.Attributes.Add("onkeyup", "javascript:SwapListMatch(this);GetItemsPC(this,event,'ProjCtrl2Act',true)")
        txtActivity.Attributes.Add("autocomplete", "off")
        txtControlHours.Attributes.Add("onkeyup", "javascript:return IsNumeric2(this)")
        txtControlUnits.Attributes.Add("onkeyup", "javascript:return IsNumeric2(this)")
        txtControlHours.Attributes.Add("onblur", "javascript:RatesEdited('txtControlHours');")
        ' The units box passes gs_DecimalPlacesForUnits to RatesEdited, while the hours box passes
        ' only its ID.
        txtControlUnits.Attributes.Add("onblur", "javascript:RatesEdited('txtControlUnits','" & gs_DecimalPlacesForUnits & "');")
        If Session("gs_DataProvider").ToUpper = "JET" Then
            Obj_ProjCtrl2 = New WebSuite.BQWS_EmployeeProjectData.EmployeeProjectData(DirectCast(Session("cnGlobal"), OleDbConnection), BQWS_DataBaseType.MSAccess)

        Else
            Obj_ProjCtrl2 = New WebSuite.BQWS_EmployeeProjectData.EmployeeProjectData(DirectCast(Session("cnGlobal"), OleDbConnection), BQWS_DataBaseType.SQL)

        End If
        ' Project view filters the grid by project ID and employee view by employee ID. The other
        ' ID is left unset on the new object.
        If ddViewBy.Text = Session("gs_Project_CusLabels_0").ToString Then
            Obj_ProjCtrl2.ProjectID = txtProject.Text
        ElseIf ddViewBy.Text = Session("gs_Employee_CusLabels_0").ToString Then
            Obj_ProjCtrl2.EmployeeID = txtEmployee.Text
        End If
        Dim dt As DataTable = Obj_ProjCtrl2.GetEmployeeProjectData
        ' Page size is set to the row count so every row fits on one page. An empty result leaves
        ' the page size as it was.
        If dt.Rows.Count <> 0 Then
            gridEmpControlData.PageSize = dt.Rows.Count
        End If
        ' Comparing with Nothing late-bound also treats an empty string as Nothing, so both a
        ' missing and an empty sort key fall back to "ID".
        If Session("SortStr") = Nothing Then
            Session("SortStr") = "ID"
        End If
        Obj_ProjCtrl2.SortString = Session("SortStr").ToString
        Dim SortString As String = Obj_ProjCtrl2.SortString
        ' A sort expression naming a column that is not in the table throws. The catch then leaves
        ' the grid unbound for this request.
        Try
            Dim dv2 As New DataView(dt)
            dv2.Sort = Obj_ProjCtrl2.SortString
            gridEmpControlData.DataSource = dv2
            gridEmpControlData.DataBind()
        Catch Ex As Exception

        End Try

        imgList.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/ListGlow.gif')")
        imgList.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/List.gif')")
        imgList.Attributes.Add("OnClick", "javascript: var win1=window.open('../TimeExpense/frmList.aspx?txtBx=1&ReqObj=1&reqtextbxName=txtProject&EmpMNGR=True&status=1&CRul=False&flts=False','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');win1.focus();document.getElementById('hdn_doPostBackProject').value=1;")
        ' The list popup sets hdn_doPostBackProject to 1. When the project box next gets focus, it
        ' posts back as txtProject, which raises txtProject_TextChanged if the text changed.
        txtProject.Attributes.Add("onfocus", "if(document.getElementById('hdn_doPostBackProject').value==1) __doPostBack('txtProject','');")

        imglstEmp.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/ListGlow.gif')")
        imglstEmp.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/List.gif')")
        ' The employee popup address differs by checkbox state (txtBx 2 with ReqObj 1 when vendors
        ' are shown, txtBx 1 with ReqObj 0 when not). Both carry the current project and the PC
        ' value.
        If chk_Vendor.Checked = True Then
            imglstEmp.Attributes.Add("OnClick", "javascript: var win1=window.open('../TimeExpense/frmList.aspx?txtBx=2&ReqObj=1&reqtextbxName=txtEmployee&CRul=True&flts=False&FromPC=True&cPID='+returnValue('txtProject') + '&PC='+returnPCVal(),'List_Form','status=1,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');win1.focus();return false;")

        ElseIf chk_Vendor.Checked = False Then
            imglstEmp.Attributes.Add("OnClick", "javascript: var win1=window.open('../TimeExpense/frmList.aspx?txtBx=1&ReqObj=0&reqtextbxName=txtEmployee&CRul=True&flts=False&FromPC=True&cPID='+returnValue('txtProject') + '&PC='+returnPCVal(),'List_Form','status=1,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');win1.focus();return false;")
        End If

        imgLstAct.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/ListGlow.gif')")
        imgLstAct.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/List.gif')")
        imgLstExp.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/ListGlow.gif')")
        imgLstExp.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/List.gif')")
        imgLstExp.Attributes.Add("OnClick", "javascript: var win1=window.open('../TimeExpense/frmList.aspx?txtBx=4&ReqObj=&reqtextbxName=txtExpense&CRul=False&flts=True&FromPC=True&cPID='+returnValue('txtProject') + '&PC='+returnPCVal(),'List_Form','status=1,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');win1.focus();return false;")
        ' The popup addresses depend on view and user. Supervisors pass SkipEmployeeControl=True
        ' for activities and False for expenses. A non-supervisor whose employee control is False
        ' gets SkipEmployeeControl=False, anyone else True, with their own ID embedded as cEID.
        ' Adding the same attribute key again replaces the earlier value.
        If ddViewBy.Text = Session("gs_Project_CusLabels_0").ToString Then
            If Session("gs_UserID").ToUpper = "SUPERVISOR" Then
                imgLstAct.Attributes.Add("OnClick", "javascript: var win1=window.open('../TimeExpense/frmList.aspx?txtBx=3&ReqObj=&reqtextbxName=txtActivity&CRul=False&flts=False&FromPC=False&PC='+returnPCVal() + '&SkipEmployeeControl=True&cEID='+ returnValue('txtEmployee')+ '&cPID='+returnValue('txtProject') ,'List_Form','status=1,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');win1.focus();return false;")
                imgLstExp.Attributes.Add("OnClick", "javascript: var win1=window.open('../TimeExpense/frmList.aspx?txtBx=4&ReqObj=&reqtextbxName=txtExpense&CRul=False&flts=False&FromPC=False&PC='+returnPCVal() + '&SkipEmployeeControl=False&cEID='+ returnValue('txtEmployee')+ '&cPID='+returnValue('txtProject') ,'List_Form','status=1,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');win1.focus();return false;")
                imgList.Attributes.Add("OnClick", "javascript: var win1=window.open('../TimeExpense/frmList.aspx?txtBx=25&ReqObj=1&reqtextbxName=txtProject&CRul=False&flts=False&FromPC=False&PC='+returnPCVal()+ '&cPID='+returnValue('txtProject'),'List_Form','status=1,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');win1.focus();document.getElementById('hdn_doPostBackProject').value=1;")
            ElseIf Session("Allocate_EmployeeControl") = "False" Then

                imgLstExp.Attributes.Add("OnClick", "javascript: var win1=window.open('../TimeExpense/frmList.aspx?txtBx=4&ReqObj=&reqtextbxName=txtExpense&CRul=False&flts=False&FromPC=True&FromPC=True&SkipEmployeeControl=False&cPID='+returnValue('txtProject') + '&PC='+returnPCVal(),'List_Form','status=1,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');win1.focus();return false;")
                imgLstAct.Attributes.Add("OnClick", "javascript: var win1=window.open('../TimeExpense/frmList.aspx?txtBx=3&ReqObj=&reqtextbxName=txtActivity&CRul=False&flts=False&FromPC=True&FromPC=True&SkipEmployeeControl=False&cPID='+ returnValue('txtProject') + '&PC='+returnPCVal(),'List_Form','status=1,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');win1.focus();return false;")
                imgList.Attributes.Add("OnClick", "javascript: var win1=window.open('../TimeExpense/frmList.aspx?txtBx=25&ReqObj=1&reqtextbxName=txtProject&CRul=False&flts=False&FromPC=False&SkipEmployeeControl=False&PC=False&cEID=" & Session("gs_UserID") & "' ,'List_Form','status=1,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');win1.focus(); document.getElementById('hdn_doPostBackProject').value=1;")
            Else
                imgLstExp.Attributes.Add("OnClick", "javascript: var win1=window.open('../TimeExpense/frmList.aspx?txtBx=4&ReqObj=&reqtextbxName=txtExpense&CRul=False&flts=False&FromPC=True&FromPC=True&SkipEmployeeControl=True&cPID='+returnValue('txtProject') + '&PC='+returnPCVal(),'List_Form','status=1,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');win1.focus();return false;")
                imgLstAct.Attributes.Add("OnClick", "javascript: var win1=window.open('../TimeExpense/frmList.aspx?txtBx=3&ReqObj=&reqtextbxName=txtActivity&CRul=False&flts=False&FromPC=True&FromPC=True&SkipEmployeeControl=True&cPID='+ returnValue('txtProject') + '&PC='+returnPCVal(),'List_Form','status=1,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');win1.focus();return false;")
                imgList.Attributes.Add("OnClick", "javascript: var win1=window.open('../TimeExpense/frmList.aspx?txtBx=25&ReqObj=1&reqtextbxName=txtProject&CRul=False&flts=False&FromPC=False&SkipEmployeeControl=True&PC=False&cEID=" & Session("gs_UserID") & "' ,'List_Form','status=1,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');win1.focus();document.getElementById('hdn_doPostBackProject').value=1;")
            End If

        ElseIf ddViewBy.Text = Session("gs_Employee_CusLabels_0").ToString Then
            ' In employee view the activity list uses txtBx 23. Supervisors pass the typed
            ' employee ID, while other users get their own session user ID written into the
            ' address.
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

        ' The delete prompt is attached only while a grid row is selected. With no selection the
        ' attribute is removed, and cmddelete_Click exits anyway while lineid is empty.
        If gridEmpControlData.SelectedIndex <> -1 Then
            lnkDelete.Attributes.Add("onclick", "javascript:return confirm('Are you sure you want to delete the selected record?');")
            cmddelete.Attributes.Add("onclick", "javascript:return confirm('Are you sure you want to delete the selected record?');")
        Else
            lnkDelete.Attributes.Remove("onclick")
            cmddelete.Attributes.Remove("onclick")
        End If
    End Sub

End Class
End Namespace
