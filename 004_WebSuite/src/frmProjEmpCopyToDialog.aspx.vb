' Runs a pop-up dialog that hands the project or employee ID held in Session("ProjIdSelecte") to a
' ProjectControl_Clone object, together with a target chosen from a drop-down. Session("Viewby")
' sets the mode by comparing it with the project and employee custom-label session values.
' chkGroup switches the drop-down between a group list built by PopulateGroups and an active
' project or employee list built by PopulateEmployeeProject. Both builders share the lazily
' created data-layer object and the page-level dt_Table, and each puts a blank entry first so an
' empty choice can be detected. The OK button and OK link run identical validation before calling
' Clone or EClone, while the cancel controls only close the browser window.
Imports System.Data.OleDb
Imports WebSuite.BQWebSuite_ProjectControl

Partial Class Project_frmProjEmpCopyToDialog
    Inherits System.Web.UI.Page

    Dim MaximumRecords As Integer
    Dim ProjCtrl_Dt As DataTable
    ''' <summary>
    ''' Scratch table shared by both list builders; each builder replaces it with a new table and
    ''' sets it back to Nothing in its Finally block once the drop-down is bound.
    ''' </summary>
    Dim dt_Table As DataTable
    ''' <summary>
    ''' Page fields are rebuilt on every request, so this data-layer object is created at most once
    ''' per request, by whichever builder runs first.
    ''' </summary>
    Dim _obj_DL_ProjCtrl As DL_ProjectControl

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' A session whose stored ID differs from the current SessionID, such as a new session with
        ' no "ID" value, gets the timeout message, and Response.End stops the request before any
        ' other handler runs.
        If Not Session("ID") = Session.SessionID Then
            gp_DisplaySessionTimeOutMessage()

            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If

        ' Runs on every request, including postbacks, before control events such as
        ' chkGroup_CheckedChanged, so those handlers can overwrite the label text it sets.
        Call fp_CheckPageTitle()

        ' The first request always loads the group list, whatever state chkGroup starts in; later
        ' postbacks keep the list through view state.
        If Page.IsPostBack = False Then
            If Session("Viewby") = Session("gs_Project_CusLabels_0") Then
                ddProjectGroup.DataTextField = "PGID"
                ddProjectGroup.DataValueField = "ID"
                Call PopulateGroups()
            ElseIf Session("Viewby") = Session("gs_Employee_CusLabels_0") Then
                ddProjectGroup.DataTextField = "EGID"
                ddProjectGroup.DataValueField = "ID"
                Call PopulateGroups()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Sets the window title, heading and drop-down label from the custom label of the current
    ''' mode; in employee mode the label also includes Session("VNDRCustonLabel"). Any exception,
    ''' such as a missing session value on ToString, is swallowed, which leaves the earlier text in
    ''' place.
    ''' </summary>
    Public Sub fp_CheckPageTitle()
        Try
            Select Case Session("Viewby")
                Case Session("gs_Employee_CusLabels_0")
                    Me.Page.Title = " Copy " & Session("gs_Employee_CusLabels_0").ToString & " Control"
                    lblTitle.Text = " Copy " & Session("gs_Employee_CusLabels_0").ToString & " Control"
                    If chkGroup.Checked Then
                        lblGroupName.Text = Session("gs_Employee_CusLabels_0").ToString + " / " + Session("VNDRCustonLabel").ToString & " Group"
                    Else
                        lblGroupName.Text = Session("gs_Employee_CusLabels_0").ToString + " / " + Session("VNDRCustonLabel").ToString
                    End If

                Case Session("gs_Project_CusLabels_0")
                    Me.Page.Title = " Copy " & Session("gs_Project_CusLabels_0").ToString & " Control"
                    lblTitle.Text = " Copy " & Session("gs_Project_CusLabels_0").ToString & " Control"
                    If chkGroup.Checked Then
                        lblGroupName.Text = Session("gs_Project_CusLabels_0").ToString & " Group"
                    Else
                        lblGroupName.Text = Session("gs_Project_CusLabels_0").ToString
                    End If

            End Select
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Fills the drop-down with groups. The text and value fields are set again here because
    ''' PopulateEmployeeProject switches both to "ID", and this method can be reached from
    ''' chkGroup_CheckedChanged after that.
    ''' </summary>
    Private Sub PopulateGroups()
        If Session("Viewby") = Session("gs_Project_CusLabels_0") Then
            ddProjectGroup.DataTextField = "PGID"
            ddProjectGroup.DataValueField = "ID"
        ElseIf Session("Viewby") = Session("gs_Employee_CusLabels_0") Then
            ddProjectGroup.DataTextField = "EGID"
            ddProjectGroup.DataValueField = "ID"
        End If

        If _obj_DL_ProjCtrl Is Nothing Then
            _obj_DL_ProjCtrl = New DL_ProjectControl()
            If Session("gs_DataProvider").ToUpper = "JET" Then
                _obj_DL_ProjCtrl.DatabaseType = BQENUMS.BQWS_DataBaseType.MSAccess
            Else
                _obj_DL_ProjCtrl.DatabaseType = BQENUMS.BQWS_DataBaseType.SQL
            End If
        End If


        Dim dr_Result As DataRow = Nothing
        Dim s_Query As String = String.Empty
        dt_Table = New DataTable

        ' Jet SQL has no two-argument isnull, so the Access queries use iif(isnull(x),'',x) while
        ' the SQL Server queries use isnull(x,''). In both, a null name becomes an empty string
        ' instead of making the whole concatenation null.
        If Session("gs_DataProvider").ToUpper = "JET" Then
            Select Case Session("ChkGroup")
                Case "Project"
                    ' With PGID "A1" and PGName "Alpha" the ID column is "A1 |. Alpha"; with a
                    ' null name it is "A1 |. ".
                    s_Query = "SELECT PGID,PGID +' |. '+ iif(isnull(PGName),'',PGName) as ID From ProjectGroup"
                Case "Employee"
                    s_Query = "Select EGID,EGID +' |. '+ iif(isnull(EGName),'',EGName) as ID FROM EmployeeGroup"
            End Select
        Else

            Select Case Session("ChkGroup")
                Case "Project"
                    s_Query = "SELECT PGID,PGID +' |. '+ isnull(PGName,'') as ID From ProjectGroup"
                Case "Employee"
                    s_Query = "Select EGID,EGID +' |. '+ isnull(EGName,'') as ID FROM EmployeeGroup"
            End Select
        End If
        ' The query text is chosen by Session("ChkGroup"), not by Viewby. If ChkGroup is neither
        ' "Project" nor "Employee", s_Query stays empty when it is passed here.
        dt_Table = _obj_DL_ProjCtrl.GetDataTable(CType(Session("cnGlobal"), OleDbConnection), s_Query, 1, 100, True)

        Try
            If Not dt_Table Is Nothing Then
                If dt_Table.Rows.Count > 0 Then
                    ' The new row only sets column 0 (PGID or EGID) to "", so the leading entry
                    ' has blank text and its ID column keeps its default. An empty result gets no
                    ' blank row and binds an empty list.
                    dr_Result = dt_Table.NewRow()

                    dr_Result.BeginEdit()
                    dr_Result(0) = ""
                    dr_Result.EndEdit()

                    dt_Table.Rows.InsertAt(dr_Result, 0)
                End If
                ' The displayed text is the bare group ID and the item value is the combined "ID
                ' |. Name" string; cmdOk_Click later reads SelectedItem.Text, so it receives the
                ' bare ID.
                ddProjectGroup.DataSource = dt_Table
                ddProjectGroup.DataBind()
            End If
        Catch ex As Exception
        Finally
            ' Errors from building or binding the list are swallowed by the empty Catch, and the
            ' drop-down keeps whatever it held before.
            If Not dt_Table Is Nothing Then
                dt_Table = Nothing
            End If

        End Try
    End Sub

    ''' <summary>
    ''' Returns with no response when the item list is empty or the mode matches neither label. On
    ''' success no script is registered, so the dialog stays open.
    ''' </summary>
    Protected Sub cmdOk_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdOk.Click
        ' A DropDownList's Text is its selected value, so choosing the leading blank entry yields
        ' "" here. The alert wording follows Session("ChkGroup"), and no alert is shown for any
        ' other value.
        If ddProjectGroup.Text.Trim = "" Then
            If Session("ChkGroup") = "Employee" Then
                Me.Page.ClientScript.RegisterStartupScript(Me.Page.GetType(), "Alert1Message", "<script language=Javascript>alert('Please select Employee/Group ID.'); </script>")
            ElseIf Session("ChkGroup") = "Project" Then
                Me.Page.ClientScript.RegisterStartupScript(Me.Page.GetType(), "Alert1Message", "<script language=Javascript>alert('Please select Project/Group ID.'); </script>")
            End If
            Exit Sub
        End If
        ' The condition is constant and always true, so the block always runs once the selection
        ' check passes.
        If 1 = 1 Then
            Dim _obj_ProjectControlClone As ProjectControl_Clone = New ProjectControl_Clone(Session("gs_ConnectString"))
            If Session("gs_DataProvider").ToUpper = "JET" Then
                _obj_ProjectControlClone.DatabaseType = BQENUMS.BQWS_DataBaseType.MSAccess
            Else
                _obj_ProjectControlClone.DatabaseType = BQENUMS.BQWS_DataBaseType.SQL
            End If

            ' In both control types the source ID in Session("ProjIdSelecte") must be present and
            ' non-blank after trimming, or an alert is registered and nothing is cloned. If
            ' ControlType matches neither value, no group ID is set before the clone call below.
            If Session("ControlType") = "ProjectControl" Then
                If ddProjectGroup.Items IsNot Nothing And ddProjectGroup.Items.Count > 0 Then
                    If Session("ProjIdSelecte") Is Nothing Then
                        Me.Page.ClientScript.RegisterStartupScript(Me.Page.GetType(), "Alert1Message", "<script language=Javascript>alert('Please select ID in Project/Employee Screen.'); </script>")
                        Exit Sub
                    Else
                        If Session("ProjIdSelecte").ToString.Trim.Length = 0 Then

                            Me.Page.ClientScript.RegisterStartupScript(Me.Page.GetType(), "Alert1Message", "<script language=Javascript>alert('Please select ID in Project/Employee Screen.'); </script>")
                            Exit Sub
                        End If
                    End If
                    ' SelectedItem.Text is the bare group ID in group mode and the project or
                    ' employee ID in list mode, because each builder uses that column as
                    ' DataTextField.
                    _obj_ProjectControlClone.ProjectGroupID = ddProjectGroup.SelectedItem.Text
                Else
                    Exit Sub
                End If
            ElseIf Session("ControlType") = "EmployeeControl" Then
                If ddProjectGroup.Items IsNot Nothing And ddProjectGroup.Items.Count > 0 Then
                    If Session("ProjIdSelecte") Is Nothing Then
                        Me.Page.ClientScript.RegisterStartupScript(Me.Page.GetType(), "Alert1Message", "<script language=Javascript>alert('Please select ID in Project/Employee Screen.'); </script>")
                        Exit Sub
                    Else
                        If Session("ProjIdSelecte").ToString.Trim.Length = 0 Then
                            Me.Page.ClientScript.RegisterStartupScript(Me.Page.GetType(), "Alert1Message", "<script language=Javascript>alert('Please select ID in Project/Employee Screen.'); </script>")
                            Exit Sub
                        End If
                    End If
                    _obj_ProjectControlClone.EmployeeGroupID = ddProjectGroup.SelectedItem.Text
                Else
                    Exit Sub
                End If
            End If


            ' The first Clone or EClone argument follows chkGroup.Checked, so it tells the clone
            ' object whether the drop-down held groups or individual IDs.
            If Session("Viewby").ToString.Trim = Session("gs_Project_CusLabels_0") Then
                If Session("ProjIdSelecte").ToString.Length > 0 Then
                    _obj_ProjectControlClone.ProjectID = Session("ProjIdSelecte").ToString.Trim
                    If chkGroup.Checked = True Then
                        _obj_ProjectControlClone.Clone(True, chkBasedOn.Checked)
                    ElseIf chkGroup.Checked = False Then
                        _obj_ProjectControlClone.Clone(False, chkBasedOn.Checked)
                    End If
                Else
                    Exit Sub
                End If

            ElseIf Session("Viewby").ToString.Trim = Session("gs_Employee_CusLabels_0") Then
                If Session("ProjIdSelecte").ToString.Trim.Length > 0 Then
                    _obj_ProjectControlClone.EmployeeID = Session("ProjIdSelecte").ToString.Trim
                    If chkGroup.Checked = True Then
                        ' With the group option ticked, employee mode always passes False as the
                        ' second argument and ignores chkBasedOn; project mode passes
                        ' chkBasedOn.Checked in both cases.
                        _obj_ProjectControlClone.EClone(True, False)
                    ElseIf chkGroup.Checked = False Then
                        _obj_ProjectControlClone.EClone(False, chkBasedOn.Checked)
                    End If
                Else
                    Exit Sub
                End If
            End If

            If _obj_ProjectControlClone IsNot Nothing Then
                _obj_ProjectControlClone = Nothing
            End If

        End If

    End Sub

    ''' <summary>
    ''' Runs after Page_Load, so the label set here overrides fp_CheckPageTitle for this postback.
    ''' It says "Groups" rather than "Group" and drops the VNDRCustonLabel part in employee mode,
    ''' and the next postback's fp_CheckPageTitle resets it.
    ''' </summary>
    Protected Sub chkGroup_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkGroup.CheckedChanged
        If chkGroup.Checked = True Then
            PopulateGroups()
            If Session("Viewby").ToString.Trim = Session("gs_Project_CusLabels_0") Then

                lblGroupName.Text = Session("gs_Project_CusLabels_0").ToString & " Groups"
            ElseIf Session("Viewby").ToString.Trim = Session("gs_Employee_CusLabels_0") Then
                lblGroupName.Text = Session("gs_Employee_CusLabels_0").ToString & " Groups"
            End If

        ElseIf chkGroup.Checked = False Then
            PopulateEmployeeProject()
            If Session("Viewby").ToString.Trim = Session("gs_Project_CusLabels_0") Then
                lblGroupName.Text = Session("gs_Project_CusLabels_0").ToString
            ElseIf Session("Viewby").ToString.Trim = Session("gs_Employee_CusLabels_0") Then
                lblGroupName.Text = Session("gs_Employee_CusLabels_0").ToString
                ' The employee query returns every active employee, so the selected source
                ' employee is removed from the bound list here. Both text and value are bound to
                ' ID, so the entry made from that string matches it.
                If Session("ProjIdSelecte") IsNot Nothing Then
                    ddProjectGroup.Items.Remove(Session("ProjIdSelecte").ToString)
                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' Fills the drop-down with individual IDs of the current mode, using the ID column as both
    ''' text and value. The leading blank row therefore has an empty value that cmdOk_Click rejects.
    ''' </summary>
    Private Sub PopulateEmployeeProject()
        ddProjectGroup.DataTextField = "ID"
        ddProjectGroup.DataValueField = "ID"

        If _obj_DL_ProjCtrl Is Nothing Then
            _obj_DL_ProjCtrl = New DL_ProjectControl()
            If Session("gs_DataProvider").ToUpper = "JET" Then
                _obj_DL_ProjCtrl.DatabaseType = BQENUMS.BQWS_DataBaseType.MSAccess
            Else
                _obj_DL_ProjCtrl.DatabaseType = BQENUMS.BQWS_DataBaseType.SQL
            End If

        End If


        Dim dr_Result As DataRow = Nothing
        Dim s_Query As String = String.Empty
        dt_Table = New DataTable

        If Session("Viewby").ToString.Trim = Session("gs_Project_CusLabels_0") Then
            ' Project mode excludes the source project in SQL and doubles single quotes in the
            ' session ID so it stays inside the literal; an ID of O'Neil is sent as O''Neil.
            s_Query = "SELECT ProjectID  AS ID FROM PROJECT   WHERE (ProjectID <>'" & Replace(CStr(Session("ProjIdSelecte")), "'", "''") & "' AND ProjectStatus = 'Active')"
        ElseIf Session("Viewby").ToString.Trim = Session("gs_Employee_CusLabels_0") Then

            s_Query = "SELECT EmployeeID  as ID FROM Employee WHERE (Status = 'Active')"

        End If

        dt_Table = _obj_DL_ProjCtrl.GetDataTable(CType(Session("cnGlobal"), OleDbConnection), s_Query, 1, 100, True)
        If Not dt_Table Is Nothing Then
            ' With no rows the method clears the drop-down and returns before binding, so no
            ' earlier items, such as the group list, remain.
            If dt_Table.Rows.Count = 0 Then
                ddProjectGroup.Items.Clear()
                Exit Sub
            End If
        End If
        Try
            If Not dt_Table Is Nothing Then
                If dt_Table.Rows.Count > 0 Then
                    dr_Result = dt_Table.NewRow()

                    dr_Result.BeginEdit()
                    dr_Result(0) = ""
                    dr_Result.EndEdit()

                End If
                ' This line is reached only when the table has rows, since the empty case returned
                ' above, so dr_Result has always been created before it is inserted at position 0.
                dt_Table.Rows.InsertAt(dr_Result, 0)
                ddProjectGroup.DataSource = dt_Table
                ddProjectGroup.DataBind()
            End If
        Catch ex As Exception
        Finally
            If Not dt_Table Is Nothing Then
                dt_Table = Nothing
            End If

        End Try
    End Sub

    ''' <summary>
    ''' Registers a script block that closes the browser window when the response loads;
    ''' lnkCancel_Click does the same for the link version of the button.
    ''' </summary>
    Protected Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdCancel.Click
        Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Project_frmProjEmpCopyToDialog), "MyWin", "<script language=Javascript>window.close();</script>")
    End Sub

    Protected Sub lnkCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkCancel.Click
        Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Project_frmProjEmpCopyToDialog), "MyWin", "<script language=Javascript>window.close();</script>")
    End Sub

    ''' <summary>
    ''' The link version of the OK button runs the same validation and clone calls as cmdOk_Click,
    ''' so any change to one has to be made in both.
    ''' </summary>
    Protected Sub lnkOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkOk.Click
        If ddProjectGroup.Text.Trim = "" Then
            If Session("ChkGroup") = "Employee" Then
                Me.Page.ClientScript.RegisterStartupScript(Me.Page.GetType(), "Alert1Message", "<script language=Javascript>alert('Please select Employee/Group ID.'); </script>")
            ElseIf Session("ChkGroup") = "Project" Then
                Me.Page.ClientScript.RegisterStartupScript(Me.Page.GetType(), "Alert1Message", "<script language=Javascript>alert('Please select Project/Group ID.'); </script>")
            End If
            Exit Sub
        End If
        If 1 = 1 Then

            Dim _obj_ProjectControlClone As ProjectControl_Clone = New ProjectControl_Clone(Session("gs_ConnectString"))
            If Session("gs_DataProvider").ToUpper = "JET" Then
                _obj_ProjectControlClone.DatabaseType = BQENUMS.BQWS_DataBaseType.MSAccess
            Else
                _obj_ProjectControlClone.DatabaseType = BQENUMS.BQWS_DataBaseType.SQL
            End If

            If Session("ControlType") = "ProjectControl" Then
                If ddProjectGroup.Items IsNot Nothing And ddProjectGroup.Items.Count > 0 Then
                    If Session("ProjIdSelecte") Is Nothing Then
                        Me.Page.ClientScript.RegisterStartupScript(Me.Page.GetType(), "Alert1Message", "<script language=Javascript>alert('Please select ID in Project/Employee Screen.'); </script>")
                        Exit Sub
                    Else
                        If Session("ProjIdSelecte").ToString.Trim.Length = 0 Then
                            Me.Page.ClientScript.RegisterStartupScript(Me.Page.GetType(), "Alert1Message", "<script language=Javascript>alert('Please select ID in Project/Employee Screen.'); </script>")
                            Exit Sub
                        End If
                    End If
                    _obj_ProjectControlClone.ProjectGroupID = ddProjectGroup.SelectedItem.Text
                Else
                    Exit Sub
                End If
            ElseIf Session("ControlType") = "EmployeeControl" Then
                If ddProjectGroup.Items IsNot Nothing And ddProjectGroup.Items.Count > 0 Then
                    If Session("ProjIdSelecte") Is Nothing Then
                        Me.Page.ClientScript.RegisterStartupScript(Me.Page.GetType(), "Alert1Message", "<script language=Javascript>alert('Please select ID in Project/Employee Screen.'); </script>")
                        Exit Sub
                    Else
                        If Session("ProjIdSelecte").ToString.Trim.Length = 0 Then
                            Me.Page.ClientScript.RegisterStartupScript(Me.Page.GetType(), "Alert1Message", "<script language=Javascript>alert('Please select ID in Project/Employee Screen.'); </script>")
                            Exit Sub
                        End If
                    End If
                    _obj_ProjectControlClone.EmployeeGroupID = ddProjectGroup.SelectedItem.Text
                Else
                    Exit Sub
                End If
            End If


            If Session("Viewby").ToString.Trim = Session("gs_Project_CusLabels_0") Then
                If Session("ProjIdSelecte").ToString.Length > 0 Then
                    _obj_ProjectControlClone.ProjectID = Session("ProjIdSelecte").ToString.Trim
                    If chkGroup.Checked = True Then
                        _obj_ProjectControlClone.Clone(True, chkBasedOn.Checked)
                    ElseIf chkGroup.Checked = False Then
                        _obj_ProjectControlClone.Clone(False, chkBasedOn.Checked)
                    End If
                Else
                    Exit Sub
                End If

            ElseIf Session("Viewby").ToString.Trim = Session("gs_Employee_CusLabels_0") Then
                If Session("ProjIdSelecte").ToString.Trim.Length > 0 Then
                    _obj_ProjectControlClone.EmployeeID = Session("ProjIdSelecte").ToString.Trim
                    If chkGroup.Checked = True Then
                        _obj_ProjectControlClone.EClone(True, False)
                    ElseIf chkGroup.Checked = False Then
                        _obj_ProjectControlClone.EClone(False, chkBasedOn.Checked)
                    End If
                Else
                    Exit Sub
                End If
            End If

            If _obj_ProjectControlClone IsNot Nothing Then
                _obj_ProjectControlClone = Nothing
            End If
        End If
    End Sub
End Class
