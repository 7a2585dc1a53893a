' Lets a user move every control assignment held by one employee onto another employee. Page_Load
' first checks the session and page permission, then, on the first request only, applies security,
' sets control attributes and loads two employee lists into Session for the client-side lookup
' boxes that Page_PreRender wires up. Either save control runs fp_ReassingEmp, which updates
' EmployeeControl and then ProjectControl, deletes the duplicate rows the merge can create, and
' finally updates EmployeeProjectData. A "pectrl" query-string flag, kept in ViewState across
' postbacks, decides whether Close or Cancel controls are shown.
Imports System.web
Imports System.web.UI.WebControls

Partial Class ProjectCenter_Re_AssignEmployee
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'The following placeholder declaration is required by the Web Form Designer.
    Private designerPlaceholderDeclaration As System.Object

#End Region

    ''' <summary>
    ''' Set only on the first request from the query string; page fields do not survive postbacks,
    ''' so the value is also stored in ViewState, which fp_ShowHideControls reads.
    ''' </summary>
    Dim prjempctrl As Boolean

    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' A stored session ID that does not match the current session ID is treated as an expired
        ' session. Response.End stops the request, so nothing below runs.
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If

        ' Check whether user has permission to access this page.
        If (Session("MainSecurity_PROJECTCONTROL") = False) Then
            ' Response.End halts the page here, so no lists are loaded and no controls are wired
            ' for a user without the PROJECTCONTROL permission.
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If

        ' Query flag, security and list data are set up once; on postback they come back from
        ' ViewState and Session instead.
        If Not Page.IsPostBack Then
            ' In VB an empty string equals Nothing, so an empty "pectrl" is treated the same as a
            ' missing one.
            If Request.QueryString("pectrl") <> Nothing Then
                ' The query text is converted to Boolean by VB's implicit string conversion.
                prjempctrl = Request.QueryString("pectrl")
                ViewState("CalledFrom_ProjEmp_Control") = prjempctrl
            End If
            ' If the security check throws, every editing control is locked and Exit Sub leaves
            ' Page_Load entirely, so the lists, attributes, focus and show/hide steps are all
            ' skipped.
            Try

                Call fp_SetSecurityForReassignment() 'Check the page level Permission


            Catch ex As Exception
                cmbReassignWith.Enabled = False
                cmbEmpToReassign.Enabled = False
                cmbSave.Enabled = False
                lnkSave.Enabled = False
                imgList.Visible = False
                imgList1.Visible = False
                Exit Sub
            End Try

            ' control_Attributes already calls fp_ShowHideControls, so on the first request that
            ' method runs twice, here and again just below.
            Call control_Attributes()
            Call fp_CallReassignEmp()
        End If
        ' Runs on every request, postbacks included, so focus and button visibility always match
        ' the current box contents and ViewState flag.
        fp_SetFocus()
        fp_ShowHideControls()
    End Sub

    ''' <summary>
    ''' Focus goes to the first empty box in order. For example, with From filled and To empty,
    ''' focus lands on cmbReassignWith; with both filled, it lands on Save.
    ''' </summary>
    Private Sub fp_SetFocus()
        If cmbEmpToReassign.Text = "" Then
            cmbEmpToReassign.Focus()
        ElseIf cmbEmpToReassign.Text <> "" And cmbReassignWith.Text <> "" Then
            cmbSave.Focus()
        Else
            cmbReassignWith.Focus()
        End If
    End Sub

    ' Purpose:
    '   1. Compute the Javascript ArrayList variable used for ListBox type controls.
    Private Sub fp_CallReassignEmp()

        Dim lstrsql As String
        Dim ldtbList As DataTable
        Dim intright As Integer
        Dim intleft As Integer
        ' Both popups send intleft as ReqObj; the From popup sends txtBx=28 and the To popup sends
        ' intright as txtBx.
        intleft = 1
        intright = 2

        ' Each row's ID column joins employee ID, last name, first name, middle initial and title
        ' with ' |. '. The SQL branch wraps the name parts in COALESCE because in SQL Server +
        ' with a NULL gives NULL, which would blank the whole entry; the other branch uses the
        ' Access & operator, which treats Null as an empty string.
        If UCase(Session("gs_DataProvider")) = "SQL" Then
            ' From list: employees that appear in EmployeeControl or as a ControlID in
            ' ProjectControl with ControlType 1. UNION drops repeated rows, so an employee found
            ' in both sources appears once when IsSub matches.
            lstrsql = "SELECT EmployeeID + ' |. ' + COALESCE(EmpLName,'') + ' |. '  + COALESCE(EmpFName,'') + ' |. ' + COALESCE(EmpMI,'') + ' |. ' +  COALESCE(EmpTitle,'') as ID, IsSub FROM Employee where EmployeeID in (SELECT DISTINCT(EmployeeID) from EmployeeControl)"
            lstrsql = lstrsql & " UNION "
            lstrsql = lstrsql & "SELECT EmployeeID + ' |. ' + COALESCE(EmpLName,'') + ' |. '  + COALESCE(EmpFName,'') + ' |. ' + COALESCE(EmpMI,'') + ' |. ' +  COALESCE(EmpTitle,'') as ID, IsSub FROM Employee where EmployeeID in (SELECT DISTINCT(ControlID) from ProjectControl WHERE ControlType = 1) "
        Else
            lstrsql = _
            "SELECT EmployeeID & "" |. "" & EmpLName & "" |. ""  & EmpFName & "" |. "" & EmpMI & "" |. "" &  EmpTitle as ID, IsSub FROM Employee where EmployeeID in (SELECT DISTINCT(EmployeeID) from EmployeeControl)"
            lstrsql = lstrsql & " UNION "
            lstrsql = lstrsql & "SELECT EmployeeID & "" |. "" & EmpLName & "" |. ""  & EmpFName & "" |. "" & EmpMI & "" |. "" &  EmpTitle as ID, IsSub FROM Employee where EmployeeID in (SELECT DISTINCT(ControlID) from ProjectControl WHERE ControlType = 1) "
        End If
        ' The new table is replaced at once by the result of gf_GetDataTable.
        ldtbList = New DataTable
        ldtbList = gf_GetDataTable(CType(Session("CnGlobal"), OleDb.OleDbConnection), lstrsql, 1, 10, Session("MaximumRecords"), True)

        ' This Session key is the same string that Page_PreRender passes to GetItems for
        ' cmbEmpToReassign, which is how the From box finds its list.
        Session("SelectedEmpToReassign") = ldtbList

        If UCase(Session("gs_DataProvider")) = "SQL" Then
            ' To list: every employee with Status 'Active', ordered by ID. It is read by
            ' cmbReassignWith's GetItems call under the key SelectedEmpReassignWith.
            lstrsql = "SELECT EmployeeID + ' |. ' + COALESCE(EmpLName,'') + ' |. '  + COALESCE(EmpFName,'') + ' |. ' + COALESCE(EmpMI,'') + ' |. ' +  COALESCE(EmpTitle,'') as ID, IsSub FROM Employee WHERE  Status='Active' Order by EmployeeID;"
        Else
            lstrsql = _
                "SELECT EmployeeID & "" |. "" & EmpLName & "" |. ""  & EmpFName & "" |. "" & EmpMI & "" |. "" &  EmpTitle as ID, IsSub FROM Employee WHERE  Status='Active' Order by EmployeeID;"
        End If
        ldtbList = gf_GetDataTable(CType(Session("CnGlobal"), OleDb.OleDbConnection), lstrsql, 1, 10, Session("MaximumRecords"), True)

        Session("SelectedEmpReassignWith") = ldtbList
        ' Opens frmList.aspx and names the target textbox in reqtextbxName, then sets the page
        ' element Hidden1 to 1.
        imgList.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=28&ReqObj=" & intleft & "&reqtextbxName=cmbEmpToReassign&flts=True','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();document.getElementById('Hidden1').value=1;")
        imgList1.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=" & intright & "&ReqObj=" & intleft & "&reqtextbxName=cmbReassignWith&flts=True','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();document.getElementById('Hidden1').value=1;")
    End Sub

    ' Purpose:
    '   1. To set the Security for Re-Assignment button
    Private Sub fp_SetSecurityForReassignment()

        ' Checks run only when security is on and the user ID, compared upper-cased, is not
        ' SUPERVISOR; the supervisor keeps every control enabled.
        If Session("gb_SecurityOn") = True AndAlso Session("gs_UserID").ToUpper() <> "SUPERVISOR" Then

            ' A failed first setting locks the whole form: both boxes, both save controls and both
            ' list popups.
            If gf_GetSingleSecuritySetting(31, 1, 5) = False Then
                cmbReassignWith.Enabled = False
                cmbEmpToReassign.Enabled = False
                cmbSave.Enabled = False
                lnkSave.Enabled = False
                imgList.Visible = False
                imgList1.Visible = False
            End If
            ' Or, not OrElse, so both settings are always evaluated. Failing either one disables
            ' only saving, and the boxes stay usable.
            If gf_GetSingleSecuritySetting(54, 2, 7) = False Or gf_GetSingleSecuritySetting(9, 1, 13) = False Then
                cmbSave.Enabled = False
                lnkSave.Enabled = False
            End If


        End If
    End Sub

    ' Purpose:
    '   1. To Reassign the selected employee with new employee
    Private Sub fp_ReassingEmp()

        Dim lstrsql As String = ""
        Dim ldtbProject As DataTable
        Dim lintCount As Integer
        Dim lstrEmpContrldtIDTBl As String
        Dim lstrProjctContrldtIDTBl As String
        ' Both boxes must be filled; otherwise the method returns without a message.
        If cmbReassignWith.Text = "" Or cmbEmpToReassign.Text = "" Then
            Exit Sub
        End If

        If cmbReassignWith.Text = cmbEmpToReassign.Text Then
            Alert.Show("The From and To " & Session("gs_Employee_CusLabels_0") & " cannot be same.", "alert")
            Exit Sub
        End If

        ' Each of the three updates has its own Try. A failure shows an alert and exits, and
        ' updates that already succeeded are not undone here.
        Try
            ' Quotes are doubled to form a SQL literal. The new ID is written untrimmed, while the
            ' WHERE clause uses the trimmed From text.
            lstrsql = "UPDATE EmployeeControl SET EmployeeID = '" & Replace(cmbReassignWith.Text, "'", "''") & "',"
            ' Jet date literals need # delimiters, while other providers take a quoted string.
            ' Both use MakeUSDATE applied to the current UTC time.
            If UCase(Session("gs_DataProvider")) = "JET" Then
                lstrsql = lstrsql & " LastUpdated = #" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "#"
            Else
                lstrsql = lstrsql & " LastUpdated = '" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "'"
            End If
            lstrsql = lstrsql & " WHERE EmployeeID = '" & Replace(cmbEmpToReassign.Text.Trim(), "'", "''") & "';"

            ' A return of -1 is turned into an exception carrying the SQL text, so the catch below
            ' shows the alert and the log line is written only on success.
            If gf_ExecuteQuery(CType(Session("cnGlobal"), OleDb.OleDbConnection), lstrsql) = -1 Then Throw New ApplicationException(lstrsql)
            WriteToEventLogFile(Session("gs_UserID").ToString(), CType(Session("gs_Employee_CusLabels_0"), String), CType(Session("gs_Employee_CusLabels_0") & "Re-Assign updated", String), cmbReassignWith.Text.Trim() & " for " & cmbEmpToReassign.Text.Trim() & Date.Now)
        Catch exc As Exception
            Alert.Show("The " & Session("gs_Employee_CusLabels_0") & " could not be re-assigned.", "alert")
            Exit Sub
        End Try
        Try
            ' No ControlType filter, so ProjectControl rows of every control type move from the
            ' old ID to the new one.
            lstrsql = "UPDATE ProjectControl SET ControlID = '" & Replace(cmbReassignWith.Text, "'", "''") & "',"
            If UCase(Session("gs_DataProvider")) = "JET" Then
                lstrsql = lstrsql & " LastUpdated = #" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "#"
            Else
                lstrsql = lstrsql & " LastUpdated = '" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "'"
            End If
            lstrsql = lstrsql & " WHERE ControlID = '" & Replace(cmbEmpToReassign.Text.Trim(), "'", "''") & "';"

            If gf_ExecuteQuery(CType(Session("cnGlobal"), OleDb.OleDbConnection), lstrsql) = -1 Then Throw New ApplicationException(lstrsql)
            WriteToEventLogFile(Session("gs_UserID").ToString(), CType(Session("gs_Employee_CusLabels_0"), String), CType(Session("gs_Employee_CusLabels_0") & "Re-Assign updated", String), cmbReassignWith.Text.Trim() & " for " & cmbEmpToReassign.Text.Trim() & Date.Now)
        Catch exc As Exception
            Alert.Show("The " & Session("gs_Employee_CusLabels_0") & " could not be re-assigned.", "alert")
            Exit Sub
        End Try

        ' To delete exactly repeated rows.
        'Changed Query to SQL Suggested Clause
        '(In View of ROWCOUNT syntax support) 3rd Jan 2008
        lstrsql = "SELECT COUNT(*), EmployeeID, ControlType, ControlID " & _
                "FROM EmployeeControl " & _
                "GROUP BY EmployeeID, ControlType, ControlID " & _
                "HAVING COUNT(*)>1"
        ' The merge can leave the new employee holding the same control twice. This query finds
        ' every group with more than one row, in the whole table, with the count in column 0. The
        ' inner loop runs count−1 times, deleting one row per pass, so a group of 3 runs for 2 and
        ' 3, deletes two rows and keeps one.
        ldtbProject = gf_GetDataTable(CType(Session("CnGlobal"), OleDb.OleDbConnection), lstrsql, 1, 10, Session("MaximumRecords"), True)
        If ldtbProject.Rows.Count > 0 Then
            For lintCount = 0 To (ldtbProject.Rows.Count - 1)
                For lintDup As Integer = 2 To CInt(ldtbProject.Rows(lintCount).Item(0))
                    lstrsql = "SELECT EmployeeControlID FROM  EmployeeControl WHERE EmployeeID ='" & ldtbProject.Rows(lintCount).Item("EmployeeID").ToString().Replace("'", "''") & "' AND ControlType = " & ldtbProject.Rows(lintCount).Item("ControlType") & " AND ControlID = '" & ldtbProject.Rows(lintCount).Item("ControlID").ToString().Replace("'", "''") & "'"
                    ' The scalar query returns one matching ID. Because the previous pass already
                    ' deleted a row, each pass picks up a different one.
                    lstrEmpContrldtIDTBl = gf_ExecuteQueryScalar(lstrsql, CType(Session("cnGlobal"), OleDb.OleDbConnection)).ToString()
                    lstrsql = "DELETE FROM EmployeeControl WHERE EmployeeControlID ='" & lstrEmpContrldtIDTBl.Replace("'", "''") & "'"
                    gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), OleDb.OleDbConnection), lstrsql)
                    ' The delete runs first; a history record is added only when an ID was
                    ' actually found, passing that ID as both ID arguments.
                    If lstrEmpContrldtIDTBl <> "" Then
                        gp_ChangeIDHistoryAddRecord(1, "EmployeeControl", lstrEmpContrldtIDTBl, lstrEmpContrldtIDTBl, HttpContext.Current.Session("gs_UserID").ToString())
                    End If
                Next
            Next
        End If
        'Changed Query to SQL Suggested Clause
        '(In View of ROWCOUNT syntax support) 3rd Jan 2008
        lstrsql = "SELECT COUNT(*), ProjectID, ControlType, ControlID " & _
                  "FROM ProjectControl " & _
                  "GROUP BY ProjectID, ControlType, ControlID " & _
                  "HAVING COUNT(*) > 1 ;"

        ' Same duplicate cleanup for ProjectControl, grouped by ProjectID instead of EmployeeID.
        ldtbProject = gf_GetDataTable(CType(Session("CnGlobal"), OleDb.OleDbConnection), lstrsql, 1, 10, Session("MaximumRecords"), True)
        If ldtbProject.Rows.Count > 0 Then
            For lintCount = 0 To (ldtbProject.Rows.Count - 1)
                For lintDup As Integer = 2 To CInt(ldtbProject.Rows(lintCount).Item(0))
                    lstrsql = "SELECT ProjectControlID FROM  ProjectControl WHERE ProjectID ='" & ldtbProject.Rows(lintCount).Item("ProjectID").ToString().Replace("'", "''") & "' AND ControlType = " & ldtbProject.Rows(lintCount).Item("ControlType") & " AND ControlID = '" & ldtbProject.Rows(lintCount).Item("ControlID").ToString().Replace("'", "''") & "';"
                    lstrProjctContrldtIDTBl = gf_ExecuteQueryScalar(lstrsql, CType(Session("cnGlobal"), OleDb.OleDbConnection)).ToString()
                    lstrsql = "DELETE FROM ProjectControl WHERE ProjectControlID ='" & lstrProjctContrldtIDTBl.Replace("'", "''") & "';"
                    gf_ExecuteQuery(CType(Session("cnGlobal"), System.Data.OleDb.OleDbConnection), lstrsql)
                    If lstrProjctContrldtIDTBl <> "" Then
                        gp_ChangeIDHistoryAddRecord(1, "ProjectControl", lstrProjctContrldtIDTBl, lstrProjctContrldtIDTBl, HttpContext.Current.Session("gs_UserID").ToString())
                    End If
                Next
            Next
        End If

        Try
            ' Runs after the cleanup, and no cleanup follows for this table. Rows with
            ' IsEmployeeGroup other than 0 keep the old employee ID.
            lstrsql = "UPDATE EmployeeProjectData SET EmployeeID = '" & Replace(cmbReassignWith.Text, "'", "''") & "',"
            If UCase(Session("gs_DataProvider")) = "JET" Then
                lstrsql = lstrsql & " LastUpdated = #" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "#"
            Else
                lstrsql = lstrsql & " LastUpdated = '" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "'"
            End If
            lstrsql = lstrsql & " WHERE IsEmployeeGroup = 0 AND EmployeeID = '" & Replace(cmbEmpToReassign.Text, "'", "''") & "';"

            If gf_ExecuteQuery(CType(Session("cnGlobal"), OleDb.OleDbConnection), lstrsql) = -1 Then Throw New ApplicationException(lstrsql)
            WriteToEventLogFile(Session("gs_UserID").ToString(), CType(Session("gs_Employee_CusLabels_0"), String), CType(Session("gs_Employee_CusLabels_0") & "Re-Assign updated", String), cmbReassignWith.Text.Trim() & " for " & cmbEmpToReassign.Text.Trim() & Date.Now)
        Catch exc As Exception
            Alert.Show("The " & Session("gs_Employee_CusLabels_0") & " could not be re-assigned.", "alert")
            Exit Sub
        End Try

        ' Reached only when all three updates succeeded; the client function
        ' gf_DisplayUpdateAddMessage shows the success text.
        Page.ClientScript.RegisterClientScriptBlock(GetType(Global.WebSuite.Project_Re_AssignEmployee), "Confirmation Message", _
            "<script language=Javascript> gf_DisplayUpdateAddMessage('" & Session("gs_Employee_CusLabels_0") & "Re-Assigned Successfully!','MID'); </script>")
    End Sub

    ' Purpose:
    '   1. To show/Hide the controls by the flag of project center employee control.
    ' Date:     30th Jan 2006
    Private Sub fp_ShowHideControls()

        ' ViewState returns Object. If the flag was never stored it is Nothing, which converts to
        ' False, so the Close controls are shown by default.
        If ViewState("CalledFrom_ProjEmp_Control") Then
            ' When the page was opened with the pectrl flag, Cancel, which redirects back to the
            ' project control page, replaces Close.
            cmdClose.Visible = False
            lnkClose.Visible = False
            cmbCancel.Visible = True
            lnkCancel.Visible = True
        Else
            cmdClose.Visible = True
            lnkClose.Visible = True
            cmbCancel.Visible = False
            lnkCancel.Visible = False
        End If
    End Sub

    ' Purpose:
    '   1. Set the attributes of the controls on Page
    Public Sub control_Attributes()

        ' Called during the first load, so visibility is right before the attributes below are
        ' added.
        Call fp_ShowHideControls()


        ' Only imgList gets the hover glow; imgList1 has no mouseover or mouseout handlers.
        imgList.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/ListGlow.gif')")
        imgList.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/List.gif')")
        ' return false cancels the button's own postback, so Help only opens the help page on the
        ' client.
        cmdHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/re_assign.htm',false);return false;")
        lnkHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/re_assign.htm',false);return false;")
    End Sub

    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        ' Typing clears the box if the text contains '[', then GetItems filters the Session list
        ' named by the key. Turning browser autocomplete off keeps its suggestions from covering
        ' the lstMatch list, which onblur hides again.
        cmbEmpToReassign.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'SelectedEmpToReassign',true)")
        cmbEmpToReassign.Attributes.Add("autocomplete", "off")
        cmbEmpToReassign.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','cmbEmpToReassign')")
        cmbReassignWith.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'SelectedEmpReassignWith',true)")
        cmbReassignWith.Attributes.Add("autocomplete", "off")
        cmbReassignWith.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','cmbReassignWith')")
    End Sub

    ''' <summary>
    ''' The image and link save controls share one path: reassign, then re-apply Close/Cancel
    ''' visibility from ViewState.
    ''' </summary>
    Protected Sub cmbSave_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmbSave.Click
        Call fp_ReassingEmp()
        Call fp_ShowHideControls()
    End Sub

    Protected Sub lnkSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        Call fp_ReassingEmp()
        Call fp_ShowHideControls()
    End Sub

    ''' <summary>
    ''' Registers a script that calls LogoutNavigator on the client when the response renders;
    ''' lnkClose does the same.
    ''' </summary>
    Protected Sub cmdClose_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClose.Click
        Page.ClientScript.RegisterClientScriptBlock(GetType(Global.WebSuite.ProjectCenter_Re_AssignEmployee), "Alert Message", "<script language=Javascript>  LogoutNavigator(); </script>")
    End Sub

    Protected Sub lnkClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkClose.Click
        Page.ClientScript.RegisterClientScriptBlock(GetType(Global.WebSuite.ProjectCenter_Re_AssignEmployee), "Alert Message", "<script language=Javascript>  LogoutNavigator(); </script>")
    End Sub

    Protected Sub cmbCancel_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmbCancel.Click
        ' Returns to the project control page; the link version below behaves the same.
        Response.Redirect("frmprojcenterProjectControl.aspx")
    End Sub

    Protected Sub lnkCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkCancel.Click
        Response.Redirect("frmprojcenterProjectControl.aspx")
    End Sub
End Class
