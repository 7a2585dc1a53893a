' Moves an employee's control assignments to another employee. On the first request the page
' checks the session and permission, loads two employee lookup tables into Session for the
' client-side autocomplete, and wires the list popups. On save it rewrites EmployeeControl,
' ProjectControl and EmployeeProjectData rows from the source ID to the target ID, then deletes
' control rows that have become duplicates. The same permission rules are applied twice: once on
' load to disable the controls, and again on save to block the work itself. A ViewState flag set
' on the first load decides on every request whether Close or Cancel is shown.
Option Explicit On
Imports System.Web.UI
Imports System.Data.OleDb

Partial Public Class Project_Re_AssignEmployee
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Holds the query-string value only during the first request; it carries over to postbacks
    ''' only through the ViewState copy made in Page_Load.
    ''' </summary>
    Dim prjempctrl As Boolean

#Region " Page_Load "

    ''' <summary>
    ''' Both guard blocks call Response.End, so a failing check stops the request and none of the
    ''' later setup runs.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The request counts as expired when the ID stored in Session differs from the current
        ' SessionID, for example when Session was reset.
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()

            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If

        ' A missing or False project-control permission in Session ends the request with the
        ' permission message.
        If Session("MainSecurity_PROJECTCONTROL") = False Then
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If


        ' Setup runs only on the first request; postbacks rely on the Session tables and control
        ' state already in place.
        If Not Page.IsPostBack Then
            ' The value is implicitly converted to Boolean, and the ViewState copy is what
            ' fp_ShowHideControls reads later.
            If Request.QueryString("pectrl") <> Nothing Then
                prjempctrl = Request.QueryString("pectrl")
                Me.ViewState("CalledFrom_ProjEmp_Control") = prjempctrl
            End If

            ' If the security setup throws, Exit Sub leaves Page_Load entirely, so attributes,
            ' lookup tables, focus and Close/Cancel visibility are all skipped for this request.
            Try
                Call fp_SetSecurityForReassignment()
            Catch ex As Exception
                Exit Sub
            End Try

            control_Attributes()
            Call fp_CallReassignEmp()

        End If
        ' These run on every request, including postbacks, so focus and button visibility always
        ' reflect the current state.
        fp_SetFocus()
        fp_ShowHideControls()
    End Sub

#End Region


#Region "Set Focus"
    ''' <summary>
    ''' Focus goes to the first field still empty. For example, with From filled and To empty, the
    ''' Else branch focuses cmbReassignWith; with both filled, focus goes to Save.
    ''' </summary>
    Private Sub fp_SetFocus()
        If cmbEmpToReassign.Text = ("") Then
            cmbEmpToReassign.Focus()
        ElseIf (cmbEmpToReassign.Text <> ("")) And (cmbReassignWith.Text <> "") Then
            cmbSave.Focus()
        Else
            cmbReassignWith.Focus()
        End If
    End Sub
#End Region

#Region "Call Reassign AutoComplete"
    ''' <summary>
    ''' Builds two lookup tables: employees who currently hold any control assignment (the possible
    ''' sources) and all active employees (the possible targets). It stores them under Session keys
    ''' that the client-side GetItems calls in Page_PreRender name.
    ''' </summary>
    Private Sub fp_CallReassignEmp()
        '-----------------------------------------------------------
        'Purpose:To assign employee to reassign autcomplete
        '-----------------------------------------------------------
        Dim strEmployeeQuery As String
        Dim dtEmployee As DataTable
        Dim i, intListBoxWidth As Integer

        ' Each row's ID column joins EmployeeID, last name, first name, middle initial and title
        ' with " |. " separators. The SQL branch wraps each part in COALESCE so one null part does
        ' not null the whole string.
        If UCase(Session("gs_DataProvider")) = ("SQL") Then
            strEmployeeQuery = "SELECT EmployeeID + ' |. ' + COALESCE(EmpLName,'') + ' |. '  + COALESCE(EmpFName,'')" _
                + " + ' |. ' + COALESCE(EmpMI,'') + ' |. ' + " _
                + " COALESCE(EmpTitle,'') as ID, IsSub FROM Employee where EmployeeID in (SELECT DISTINCT(EmployeeID) from EmployeeControl)"

            ' UNION merges holders from EmployeeControl with employees acting as ControlID in
            ' ProjectControl where ControlType is 1, and removes duplicate rows.
            strEmployeeQuery &= " UNION "

            strEmployeeQuery &= "SELECT EmployeeID + ' |. ' + COALESCE(EmpLName,'') + ' |. '  + COALESCE(EmpFName,'')" _
                + " + ' |. ' + COALESCE(EmpMI,'') + ' |. ' + " _
                + " COALESCE(EmpTitle,'') as ID, IsSub FROM Employee where EmployeeID in (SELECT DISTINCT(ControlID) from ProjectControl WHERE ControlType = 1) "

        Else
            ' The non-SQL branch uses the Jet & operator and doubled quotes inside the VB string
            ' to produce literal " |. " separators.
            strEmployeeQuery = "SELECT EmployeeID & "" |. "" & EmpLName & "" |. ""  & EmpFName" _
              & " & "" |. "" & EmpMI & "" |. "" & " _
              & " EmpTitle as ID, IsSub FROM Employee where EmployeeID in (SELECT DISTINCT(EmployeeID) from EmployeeControl)"

            strEmployeeQuery &= " UNION "

            strEmployeeQuery &= "SELECT EmployeeID & "" |. "" & EmpLName & "" |. ""  & EmpFName" _
              & " & "" |. "" & EmpMI & "" |. "" & " _
              & " EmpTitle as ID, IsSub FROM Employee where EmployeeID in (SELECT DISTINCT(ControlID) from ProjectControl WHERE ControlType = 1) "

        End If

        ' The new DataTable is replaced at once by the result of gf_GetDataTable.
        dtEmployee = New DataTable()
        dtEmployee = gf_GetDataTable(CType(Session("CnGlobal"), OleDbConnection), strEmployeeQuery, 1, 10, Session("MaximumRecords"), True)
        ' These values are passed to the popup as the txtBx and ReqObj query parameters; the first
        ' popup uses a fixed txtBx of 28 instead of intListBoxWidth.
        intListBoxWidth = 2
        i = 1
        ' The key name must match the one passed to GetItems for cmbEmpToReassign in
        ' Page_PreRender.
        Session("SelectedEmpToReassign") = dtEmployee

        ' Targets are limited to employees whose Status is 'Active', ordered by EmployeeID.
        If UCase(Session("gs_DataProvider")) = ("SQL") Then
            strEmployeeQuery = "SELECT EmployeeID + ' |. ' + COALESCE(EmpLName,'') + ' |. '  + COALESCE(EmpFName,'')" _
                   + " + ' |. ' + COALESCE(EmpMI,'') + ' |. ' + " _
                   + " COALESCE(EmpTitle,'') AS ID, IsSub FROM Employee WHERE  Status='Active' Order by EmployeeID;"
        Else
            strEmployeeQuery = "SELECT EmployeeID & "" |. "" & EmpLName & "" |. ""  & EmpFName" _
             & " & "" |. "" & EmpMI & "" |. "" & " _
             & " EmpTitle AS ID, IsSub FROM Employee WHERE  Status='Active' Order by EmployeeID;"

        End If
        dtEmployee = gf_GetDataTable(CType(Session("CnGlobal"), OleDbConnection), strEmployeeQuery, 1, 10, Session("MaximumRecords"), True)

        Session("SelectedEmpReassignWith") = dtEmployee


        ' reqtextbxName tells frmList.aspx which textbox receives the chosen value, and the script
        ' also sets the element Hidden1 to 1.
        imgList.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?" & _
                                     "txtBx=28&ReqObj=" & i & "&reqtextbxName=cmbEmpToReassign&flts=True','List_Form','status=0,top=20," & _
                                     "left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');" & _
                                     "Nwnd.focus();document.getElementById('Hidden1').value=1;")
        imgList1.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?" & _
                                        "txtBx=" & intListBoxWidth & "&ReqObj=" & i & "&reqtextbxName=cmbReassignWith&flts=True','List_Form','status=0,top=20," & _
                                        "left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');" & _
                                        "Nwnd.focus();document.getElementById('Hidden1').value=1;")
    End Sub

#End Region

#Region "Set Security"
    ''' <summary>
    ''' Applies only when security is on and the user is not SUPERVISOR; the comparison is
    ''' case-insensitive through ToUpper. Failing setting (31,1,5) disables all inputs and hides
    ''' both list images. Failing either of the other two settings disables only the save controls.
    ''' </summary>
    Private Sub fp_SetSecurityForReassignment()

        If Session("gb_SecurityOn") = True Then
            If Not Session("gs_UserID").ToUpper = "SUPERVISOR" Then

                If gf_GetSingleSecuritySetting(31, 1, 5) = False Then
                    cmbReassignWith.Enabled = False
                    cmbEmpToReassign.Enabled = False
                    cmbSave.Enabled = False
                    lnkSave.Enabled = False
                    imgList.Visible = False
                    imgList1.Visible = False

                End If

                If gf_GetSingleSecuritySetting(54, 2, 7) = False Or _
                    gf_GetSingleSecuritySetting(9, 1, 13) = False Then
                    cmbSave.Enabled = False
                    lnkSave.Enabled = False

                End If
            End If

        End If

    End Sub
#End Region

#Region "Reassign Employee"
    ''' <summary>
    ''' Runs only when both fields have text. Each of the three updates has its own Try block, and a
    ''' failure shows an alert and exits. Updates that already ran stay applied, because no
    ''' transaction is used here.
    ''' </summary>
    Private Sub fp_ReassingEmp()
        '-----------------------------------------------------------
        'Purpose:To Reassign employee from one employee to another employee
        '-----------------------------------------------------------
        Dim strSqlQuery As String = ""
        Dim dtEmployeeReassignList As DataTable
        Dim intTraverse As Integer
        Dim str As String

        If Not (cmbReassignWith.Text = "" Or cmbEmpToReassign.Text = "") Then

            ' The comparison uses the raw text, so values that differ only by surrounding spaces
            ' pass this check.
            If cmbReassignWith.Text = cmbEmpToReassign.Text Then
                ' do not reassign the same employe
                Alert.Show("The From and To " & Session("gs_Employee_CusLabels_0") & " cannot be same.", "alert")
                Exit Sub
            End If

            Try
                'Employee Control Reassignment
                strSqlQuery = "UPDATE EmployeeControl SET EmployeeID = '" & cmbReassignWith.Text.Trim().Replace("'", "''") & "',"
                ' Jet date literals need # delimiters, while other providers get a quoted string.
                ' The timestamp is the current time converted to UTC and formatted by MakeUSDATE.
                If UCase(Session("gs_DataProvider")) = ("JET") Then
                    strSqlQuery &= " LastUpdated = #" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "# "
                Else
                    strSqlQuery &= " LastUpdated = '" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "' "
                End If
                strSqlQuery &= " WHERE EmployeeID = '" & cmbEmpToReassign.Text.Replace("'", "''") & "';"
                ' Only -1 from gf_ExecuteQuery counts as failure. Zero affected rows, meaning the
                ' source held no rows, still continues.
                If gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), strSqlQuery) = -1 Then Throw New ApplicationException(strSqlQuery)
                ' Date.Now is appended directly after the source ID with no separator.
                WriteToEventLogFile(Session("gs_UserID").ToString(), Session("gs_Employee_CusLabels_0"), Session("gs_Employee_CusLabels_0") & "Re-Assign updated", cmbReassignWith.Text.Trim() & " for " & cmbEmpToReassign.Text.Trim() & Date.Now)
            Catch exp As Exception
                Alert.Show(Session("gs_Employee_CusLabels_0") & " Re-Assign could not be completed.", "alert")
                Exit Sub
            End Try

            ' ControlID in ProjectControl holds the employee ID here, so the same from/to swap is
            ' applied to that column.
            Try
                'Project Control Reassignment
                strSqlQuery = "UPDATE ProjectControl SET ControlID = '" & cmbReassignWith.Text.Trim().Replace("'", "''") & "',"
                If UCase(Session("gs_DataProvider")) = ("JET") Then
                    strSqlQuery &= " LastUpdated = #" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "# "
                Else
                    strSqlQuery &= " LastUpdated = '" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "' "
                End If
                strSqlQuery &= " WHERE ControlID = '" & cmbEmpToReassign.Text.Replace("'", "''") & "';"
                If gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), strSqlQuery) = -1 Then Throw New ApplicationException(strSqlQuery)
                WriteToEventLogFile(Session("gs_UserID").ToString(), Session("gs_Employee_CusLabels_0"), Session("gs_Employee_CusLabels_0") & "Re-Assign updated", cmbReassignWith.Text.Trim() & " for " & cmbEmpToReassign.Text.Trim() & Date.Now)
            Catch exp As Exception
                Alert.Show(Session("gs_Employee_CusLabels_0") & " Re-Assign could not be completed.", "alert")
                Exit Sub
            End Try

            ' After the move, the target may hold the same (EmployeeID, ControlType, ControlID)
            ' combination twice. Each group with COUNT(*) > 1 is reduced to one row. This scan
            ' covers the whole table, not just the reassigned employee.
            strSqlQuery = "SELECT COUNT(*), EmployeeID, ControlType, ControlID FROM EmployeeControl GROUP BY EmployeeID, ControlType, ControlID HAVING COUNT(*) > 1;"
            dtEmployeeReassignList = gf_GetDataTable(CType(Session("CnGlobal"), OleDbConnection), strSqlQuery, 1, 10, Session("MaximumRecords"), True)
            If dtEmployeeReassignList.Rows.Count > 0 Then
                For intTraverse = 0 To dtEmployeeReassignList.Rows.Count - 1
                    ' Column 0 is COUNT(*), so count-1 rows are deleted. For example, with a count
                    ' of 3 the loop runs for 2 and 3, deleting two rows and leaving one.
                    For intDup As Integer = 2 To CInt(dtEmployeeReassignList.Rows(intTraverse)(0))
                        strSqlQuery = ("SELECT EmployeeControlID FROM  EmployeeControl" & " WHERE EmployeeID ='" & dtEmployeeReassignList.Rows(intTraverse)("EmployeeID").ToString().Replace("'", "''") & "'" & " AND ControlType = " & dtEmployeeReassignList.Rows(intTraverse)("ControlType") & " AND ControlID = '" & dtEmployeeReassignList.Rows(intTraverse)("ControlID").ToString().Replace("'", "''") & "';")

                        ' Each pass fetches one remaining EmployeeControlID for the group, so the
                        ' next pass finds a different row once this one is deleted.
                        str = gf_ExecuteQueryScalar(strSqlQuery, Session("cnGlobal")).ToString

                        strSqlQuery = "DELETE FROM EmployeeControl WHERE EmployeeControlID ='" & str & "';"

                        ' History is recorded only when the delete affected rows and an ID was
                        ' actually found.
                        If (gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), strSqlQuery) > 0 AndAlso str <> "") Then
                            gp_ChangeIDHistoryAddRecord(1, "EmployeeControl", str, str, System.Web.HttpContext.Current.Session("gs_UserID").ToString)
                        End If
                    Next
                Next
            End If

            ' Same duplicate cleanup for ProjectControl, grouped by ProjectID instead of
            ' EmployeeID.
            strSqlQuery = ("SELECT COUNT(*) , ProjectID, ControlType, ControlID FROM ProjectControl" & " GROUP BY ProjectID, ControlType, ControlID hAVING COUNT(*) > 1;")
            dtEmployeeReassignList = gf_GetDataTable(CType(Session("CnGlobal"), OleDbConnection), strSqlQuery, 1, 10, Session("MaximumRecords"), True)
            If dtEmployeeReassignList.Rows.Count > 0 Then
                For intTraverse = 0 To dtEmployeeReassignList.Rows.Count - 1
                    For intDup As Integer = 2 To CInt(dtEmployeeReassignList.Rows(intTraverse)(0))
                        strSqlQuery = ("SELECT ProjectControlID FROM  ProjectControl" & " WHERE ProjectID ='" & dtEmployeeReassignList.Rows(intTraverse)("ProjectID").ToString().Replace("'", "''") & "'" & " AND ControlType = " & dtEmployeeReassignList.Rows(intTraverse)("ControlType") & " AND ControlID = '" & dtEmployeeReassignList.Rows(intTraverse)("ControlID").ToString().Replace("'", "''") & "';")

                        str = gf_ExecuteQueryScalar(strSqlQuery, Session("cnGlobal")).ToString

                        strSqlQuery = "DELETE FROM ProjectControl WHERE ProjectControlID ='" & str & "';"

                        If (gf_ExecuteQuery(Session("cnGlobal"), strSqlQuery) > 0 AndAlso str <> "") Then
                            gp_ChangeIDHistoryAddRecord(1, "ProjectControl", str, str, System.Web.HttpContext.Current.Session("gs_UserID").ToString)
                        End If
                    Next
                Next

            End If

            ' Only rows with IsEmployeeGroup = 0 are moved, so employee-group rows keep the source
            ' ID. This update runs after the duplicate cleanup, so its rows are not deduplicated
            ' here.
            Try
                'Employee Project Data table Reassignment
                strSqlQuery = "UPDATE EmployeeProjectData SET EmployeeID = '" & cmbReassignWith.Text.Trim().Replace("'", "''") & "',"
                If UCase(Session("gs_DataProvider")) = ("JET") Then
                    strSqlQuery &= " LastUpdated = #" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "# "
                Else
                    strSqlQuery &= " LastUpdated = '" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "' "
                End If
                strSqlQuery &= " WHERE IsEmployeeGroup = 0 AND EmployeeID = '" & cmbEmpToReassign.Text.Replace("'", "''") & "';"
                If gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), strSqlQuery) = -1 Then Throw New ApplicationException(strSqlQuery)
                WriteToEventLogFile(Session("gs_UserID").ToString(), Session("gs_Employee_CusLabels_0"), Session("gs_Employee_CusLabels_0") & "Re-Assign updated", cmbReassignWith.Text.Trim() & " for " & cmbEmpToReassign.Text.Trim() & Date.Now)
            Catch exp As Exception
                Alert.Show(Session("gs_Employee_CusLabels_0") & " Re-Assign could not be completed.", "alert")
                Exit Sub
            End Try

            ' The success message is registered only after all three updates have passed.
            Page.ClientScript.RegisterClientScriptBlock(GetType(Project_Re_AssignEmployee), "Confirmation Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('" & Session("gs_Employee_CusLabels_0") & " Re-Assigned Successfully!','MID'); </script>")

        End If
    End Sub
#End Region

#Region "Show Hide Controls"
    ''' <summary>
    ''' A missing ViewState flag converts to False, so a page not opened with pectrl shows Close.
    ''' When the flag is True, Cancel is shown, which returns to ProjectControl.aspx.
    ''' </summary>
    Private Sub fp_ShowHideControls()
        If Me.ViewState("CalledFrom_ProjEmp_Control") Then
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
#End Region

#Region "Control Attributes"
    ''' <summary>
    ''' Called only on the first request. The help handlers return false so the click opens help
    ''' without posting back.
    ''' </summary>
    Sub control_Attributes()

        fp_ShowHideControls()
        imgList.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/ListGlow.gif')")
        imgList.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/List.gif')")

        cmdHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/re_assign.htm',false);return false;")
        lnkHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/re_assign.htm',false);return false;")

    End Sub
#End Region

#Region "Page_PreRender"
    ''' <summary>
    ''' Runs on every request. On keyup, a textbox containing '[' is cleared before GetItems looks
    ''' up matches in the named Session table. Turning autocomplete off keeps the browser's own
    ''' suggestions from covering the match list.
    ''' </summary>
    Protected Sub Page_PreRender(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
        '-----------------------------------------------------------
        'Purpose:It provides the textbox event attachment
        '-----------------------------------------------------------

        cmbEmpToReassign.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'SelectedEmpToReassign',true)")
        cmbEmpToReassign.Attributes.Add("autocomplete", "off")
        cmbEmpToReassign.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','cmbEmpToReassign')")

        cmbReassignWith.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'SelectedEmpReassignWith',true)")
        cmbReassignWith.Attributes.Add("autocomplete", "off")
        cmbReassignWith.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','cmbReassignWith')")

    End Sub
#End Region

#Region " Command Control Events "

#Region "Save Button"
    ''' <summary>
    ''' Image button and link button share one save path.
    ''' </summary>
    Protected Sub cmbSave_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmbSave.Click
        fp_SaveOnClick()
    End Sub
    Protected Sub lnkSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        fp_SaveOnClick()
    End Sub

    ''' <summary>
    ''' fp_ShowHideControls runs after the save attempt whether or not the save was allowed.
    ''' </summary>
    Private Sub fp_SaveOnClick()
        If fp_CanSaveReassignment() Then
            fp_ReassingEmp()
        End If
        fp_ShowHideControls()
    End Sub

    ''' <summary>
    ''' Repeats the load-time permission rules, so a save posted while the controls should have been
    ''' disabled still does nothing. Returns True when security is off or the user is SUPERVISOR.
    ''' </summary>
    Private Function fp_CanSaveReassignment() As Boolean
        If Session("gb_SecurityOn") = True AndAlso Not Session("gs_UserID").ToUpper = "SUPERVISOR" Then
            If gf_GetSingleSecuritySetting(31, 1, 5) = False Then
                Return False
            End If
            If gf_GetSingleSecuritySetting(54, 2, 7) = False Or _
                gf_GetSingleSecuritySetting(9, 1, 13) = False Then
                Return False
            End If
        End If
        Return True
    End Function
#End Region

#Region "Close Button"
    ''' <summary>
    ''' Both Close controls register the same LogoutNavigator script under the same key.
    ''' </summary>
    Protected Sub cmdClose_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClose.Click
        Page.ClientScript.RegisterClientScriptBlock(GetType(Project_Re_AssignEmployee), _
       "Alert Message", "<script language=Javascript> " & _
        " LogoutNavigator(); </script>")
    End Sub

    Protected Sub lnkClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkClose.Click
        Page.ClientScript.RegisterClientScriptBlock(GetType(Project_Re_AssignEmployee), _
       "Alert Message", "<script language=Javascript> " & _
        " LogoutNavigator(); </script>")

    End Sub

#End Region

#Region "cancel Button"
    ''' <summary>
    ''' Cancel is visible only when the page was opened with the pectrl flag, and it sends the user
    ''' back to ProjectControl.aspx.
    ''' </summary>
    Protected Sub cmbCancel_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmbCancel.Click
        Response.Redirect("ProjectControl.aspx")
    End Sub

    Protected Sub lnkCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkCancel.Click
        Response.Redirect("ProjectControl.aspx")
    End Sub

#End Region

#End Region

End Class
