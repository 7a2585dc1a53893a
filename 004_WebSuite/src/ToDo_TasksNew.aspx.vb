Imports System.Globalization
Imports System.Data.OleDb
Imports System.Web.UI
Imports System.Web.Services

Public Class ToDo_TasksNew
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Created only when fp_SaveNewTask first needs it, so each request that saves builds its own
    ''' instance from the session connection and provider.
    ''' </summary>
    Private objToDo As BQWS_ToDoLists.ToDoLists
    ''' <summary>
    ''' Set only on the first request, from the query string; on postbacks it is 0 again, so the
    ''' saved entry type travels in ViewState instead.
    ''' </summary>
    Dim fi_EntryType As Integer
    ''' <summary>
    ''' Like fi_EntryType, this is filled only on the first request and reaches later saves through
    ''' ViewState("PLinkedRecordID").
    ''' </summary>
    Dim fi_LinkedRecordID As String = ""

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' If the stored ID does not match the current session ID, the timeout message is written
        ' and Response.End stops the rest of the request.
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If

        ' Users without the to-do permission get the permission message, and the request ends
        ' before any controls are filled.
        If Web.HttpContext.Current.Session("MainSecurity_ToDoTask") = False Then
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If

        'Add Client Side variable
        gp_AddGlobalClientVar(Me.Page)

        ' Everything in this block runs only on the initial GET; postbacks keep these values
        ' through control state and ViewState.
        If Not Page.IsPostBack Then

            ' An empty GUID here means nothing has been saved from this form yet, so the first
            ' save takes the insert branch.
            hdnIsExistingGUID.Value = Guid.Empty.ToString
            ' Get User Rights
            '-----------------
            fp_GetToDoSecurity()
            ' Must run after fp_GetToDoSecurity, because it reads the session flags that call
            ' writes. It can also end the response when read access is off.
            fp_ImplementToDoSecurities()

            dtpStartDate.Text = Now.Date
            dtpEndDate.Text = Now.Date
            dtpDateCompleted.Text = ""
            dtpRemindOn.Text = ""
            ' Lower-cases the culture's short date pattern and shortens a four-digit year; for
            ' example "M/d/yyyy" becomes "m/d/yyyy" and then "m/d/yy".
            currentDateString.Value = CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.ToLower()
            currentDateString.Value = currentDateString.Value.Replace("yyyy", "yy")
            fp_PopulateCombos()
            fp_ControlAttributes()
            HideControls("NO OF TASKS")

            ' Convert.ToInt32 returns 0 for a missing parameter, so a URL without EntryType is
            ' treated as type 0. A non-numeric value throws.
            fi_EntryType = Convert.ToInt32(Request.QueryString("EntryType"))
            fi_LinkedRecordID = Request.QueryString("pLinkedrecordID")

            ' Only types 0 to 3 get a custom title. Type 17 and any other value keep the page's
            ' default title.
            fp_SetFormTitleCustomlabels(fi_EntryType)

            ' Type 17 is the value fp_GetExistingTasks filters as "GENERAL". Only that type lets
            ' the user choose the entry type. Every other type locks the combo and stores the type
            ' and linked record in ViewState, which fp_SaveNewTask prefers over the combo.
            If fi_EntryType = 17 Then
                cmbEntryType.Enabled = True
                lblEntryType.Enabled = True
            Else
                cmbEntryType.Enabled = False
                lblEntryType.Enabled = False
                cmbEntryType.SelectedValue = fi_EntryType
                ViewState("EntryType") = fi_EntryType
                ViewState("PLinkedRecordID") = fi_LinkedRecordID

            End If
            HideControls("Hide Controls")

        End If

        ' Runs on every request. When the postback came from a control whose ID starts with
        ' txtSelectExisting, the chosen task is copied in template mode. The key is then reset so
        ' the next save inserts a new record instead of updating.
        If Request(postEventSourceID) IsNot Nothing Then
            If (Request(postEventSourceID).StartsWith("txtSelectExisting")) Then
                fp_GetTaskFields(True)
                hdnIsExistingGUID.Value = Guid.Empty.ToString
            End If
        End If
    End Sub

    ''' <summary>
    ''' The type arrives as a String and is compared with numbers by late binding. Each label is
    ''' read from a session value set elsewhere.
    ''' </summary>
    Private Sub fp_SetFormTitleCustomlabels(pEntrytype As String)
        If pEntrytype = 2 Then
            Title = "New " & Session("Client_CustomLabel") & " Task"
        ElseIf pEntrytype = 0 Then
            Title = "New " & Session("gs_Employee_CusLabels_0") & " Task"
        ElseIf pEntrytype = 1 Then
            Title = "New " & Session("VNDRCustonLabel") & " Task"
        ElseIf pEntrytype = 3 Then
            Title = "New " & Session("gs_Project_CusLabels_0") & " Task"
        End If
    End Sub
    ''' <summary>
    ''' The mode is matched after trimming and upper-casing, so "No of Tasks" and "NO OF TASKS" both
    ''' select the counting branch.
    ''' </summary>
    Public Sub HideControls(Optional ByVal pMode As String = "Show Controls" _
                                )
        Dim lintControlCount As Object
        Select Case pMode.Trim.ToUpper
            Case "SHOW CONTROLS"

            Case "HIDE CONTROLS"
            Case "NO OF TASKS"
                ' Counts every task in the table, regardless of entry type or owner.
                lintControlCount = gf_ExecuteQueryScalar("SELECT COUNT(ToDoID) FROM ToDoTable ", Session("cnGlobal"))

                ' The result is an Object, so it is compared as a string first. An empty result
                ' leaves both clone controls as they were.
                If lintControlCount <> "" Then
                    If CType(lintControlCount, Integer) > 0 Then
                        cmdClone.Enabled = True
                        lnkClone.Enabled = True
                    Else
                        cmdClone.Enabled = False
                        lnkClone.Enabled = False
                    End If
                End If

        End Select
    End Sub
    ''' <summary>
    ''' Copies fields from the task whose key is in hdnCloneFromGuid. A value that does not parse as
    ''' a GUID skips the query and leaves the form unchanged. SQL Server takes the key as a quoted
    ''' string, and the other provider takes it in the {guid {...}} escape form.
    ''' </summary>
    Private Sub fp_GetTaskFields(Optional ByVal pExisting As Boolean = False)

        Try

            Dim lstrSQL As String
            Dim lcmdCommand As OleDbCommand
            Dim lDR As OleDbDataReader = Nothing
            Dim lstrSQLWhere As String
            Dim lstrSQLCaseNo As String
            Dim lstrCloneFrm As String
            Dim lguidClone As Guid

            lcmdCommand = Nothing
            lstrSQL = String.Empty
            lstrSQLWhere = String.Empty
            lstrSQLCaseNo = ""

            lstrCloneFrm = hdnCloneFromGuid.Value

            If lstrCloneFrm <> "" AndAlso Guid.TryParse(lstrCloneFrm, lguidClone) Then
                If UCase(CType(Session("gs_DataProvider"), String)) = "SQL" Then
                    lstrSQL = "SELECT * FROM ToDoTable WHERE ToDoID = '" & lstrCloneFrm & "';"
                Else
                    lstrSQL = "SELECT * FROM ToDoTable WHERE ToDoID = {guid {" & lstrCloneFrm & "}};"
                End If
                lcmdCommand = New OleDbCommand(lstrSQL, Session("cnGlobal"))

                Try
                    lDR = lcmdCommand.ExecuteReader()

                    ' If no row matches, the form is untouched. If several rows match, the last
                    ' one's values remain. Appending "" turns DBNull columns into empty strings.
                    While lDR.Read()
                        txtSubject.Text = lDR("Subject") & ""
                        ' In template mode (pExisting True), the start and end dates, percent,
                        ' reminder and completion date are cleared. The subject, priority, status,
                        ' notes and assignee are still copied.
                        If pExisting Then
                            dtpStartDate.Text = ""
                        Else
                            dtpStartDate.Text = lDR("StartDate") & ""
                        End If
                        If pExisting Then
                            dtpEndDate.Text = ""
                        Else
                            dtpEndDate.Text = lDR("EndDate") & ""
                        End If
                        cmbPriority.SelectedValue = lDR("Priority") & ""
                        cmbStatus.SelectedValue = lDR("Status") & ""

                        If pExisting Then
                            txtCompletePercent.Text = ""
                        Else
                            txtCompletePercent.Text = lDR("PercentComplete") & ""
                        End If

                        If pExisting Then
                            dtpRemindOn.Text = ""
                        Else
                            dtpRemindOn.Text = lDR("RemindOn") & ""
                        End If
                        txtMemo.Text = lDR("Notes") & ""

                        If pExisting Then
                            dtpDateCompleted.Text = ""
                        Else
                            dtpDateCompleted.Text = lDR("DateCompleted") & ""
                        End If
                        txtAssignedTo.Text = lDR("AssignedTo") & ""

                    End While
                Catch ex As Exception
                    ' Read errors are reported in an alert. Any error outside this inner block is
                    ' caught by the outer Catch and ignored without a message.
                    Alert.Show("Unable to load the selected task.", "alert")
                Finally
                    ' lcmdCommand is always set before the inner Try, so disposing it here cannot
                    ' meet Nothing.
                    lcmdCommand.Dispose()
                    lcmdCommand = Nothing

                    lstrSQL = Nothing
                    If Not lDR Is Nothing Then
                        lDR.Close()
                    End If
                    lDR = Nothing

                    lstrSQLWhere = Nothing
                End Try
            End If
        Catch

        End Try

    End Sub
    ''' <summary>
    ''' Starts with all five flags granted, then turns off only those the stored settings mark as 0.
    ''' This happens only when security is on and the user is not SUPERVISOR.
    ''' </summary>
    Private Sub fp_GetToDoSecurity()

        Dim lintCounter As Int16
        Session("giToDo_AllowRead") = True
        Session("giToDo_AllowAddNew") = True
        Session("giToDo_AllowUpdate") = True
        Session("giToDo_AllowDelete") = True
        Session("giToDo_AllowRUDForAllEmpData") = True

        Dim liToDoCounter As Int16
        Dim lintnum As Int16
        Dim lstrToDoSecurity As String = ""

        Dim liArrToDoSecurity(4) As Byte

        'initialise all settings to 1
        For lintCounter = 0 To 4
            ' The string "1" converts implicitly to the byte 1, so any position not found in the
            ' settings string stays granted.
            liArrToDoSecurity(lintCounter) = "1"
        Next

        lstrToDoSecurity = gf_GetSecuritySettings(36, Session("gs_UserID"), Session("cnGlobal"), True, False)

        ' Fills empty fields with 1. Three passes are needed because Replace works on
        ' non-overlapping matches: "1|||0" becomes "1|1||0" after one pass and "1|1|1|0" after
        ' two.
        lstrToDoSecurity = lstrToDoSecurity.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")

        liToDoCounter = 0
        ' Reads every second character, which assumes one-digit values separated by single pipes.
        ' For example, "1|0|1|1|0" yields 1,0,1,1,0. A non-digit character, or a sixth value that
        ' overruns the five-slot array, is caught and ignored.
        For lintCounter = 0 To CInt(Len(Trim((lstrToDoSecurity))) - 1) Step 2
            Try
                liArrToDoSecurity(liToDoCounter) = CByte(lstrToDoSecurity.Substring(lintCounter, 1))
            Catch
            End Try
            liToDoCounter = liToDoCounter + 1
        Next

        ' Index order: 0 read, 1 add new, 2 update, 3 delete, 4 access to all records rather than
        ' only one's own.
        If Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper() <> "SUPERVISOR" Then
            If liArrToDoSecurity(0) = 0 Then
                Session("giToDo_AllowRead") = False
            End If
            If liArrToDoSecurity(1) = 0 Then
                Session("giToDo_AllowAddNew") = False
            End If
            If liArrToDoSecurity(2) = 0 Then
                Session("giToDo_AllowUpdate") = False
            End If
            If liArrToDoSecurity(3) = 0 Then
                Session("giToDo_AllowDelete") = False
            End If
            If liArrToDoSecurity(4) = 0 Then
                Session("giToDo_AllowRUDForAllEmpData") = False
            End If
        End If


    End Sub
    Private Sub fp_ImplementToDoSecurities()
        ' Re-grants read, add and all-records access to SUPERVISOR; the update and delete flags
        ' are not touched here.
        If Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper() = "SUPERVISOR" Then
            Session("giToDo_AllowRead") = True
            Session("giToDo_AllowAddNew") = True
            Session("giToDo_AllowRUDForAllEmpData") = True
        End If

        'Allow ToDo read?
        '
        If Session("giToDo_AllowRead") = False Then
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If

        'Allow ToDo addnew
        '
        If Session("giToDo_AllowAddNew") = False Then
            ' Without add rights both save controls are disabled, so neither click handler can
            ' reach fp_SaveNewTask.
            cmdSave.Enabled = False
            lnkSave.Enabled = False
        End If

        'Allow ToDo to the RUD permission for all the clients/projects or not
        '
        If Session("giToDo_AllowRUDForAllEmpData") = False Then
            ' Rewrites the flag as a plain Boolean. fp_GetExistingTasks reads it to decide whether
            ' to restrict tasks to the user's own.
            Session("giToDo_AllowRUDForAllEmpData") = False
        Else
            Session("giToDo_AllowRUDForAllEmpData") = True
        End If
    End Sub
    ''' <summary>
    ''' Fills the priority, status and assignee sources. An exception in any step shows one alert,
    ''' and the remaining steps are skipped.
    ''' </summary>
    Private Sub fp_PopulateCombos()
        Try
            'Load Combos
            ' Load Priority Combo
            Dim dtStatic As New DataTable
            Dim drNew As DataRow
            drNew = dtStatic.NewRow()
            dtStatic.Columns.Add("Name", GetType(String))
            dtStatic.Columns.Add("Value", GetType(Double))

            ' High, Medium, Low - Lookup in Settings Table
            drNew("Name") = "High" : drNew("Value") = 0
            dtStatic.Rows.Add(drNew)
            drNew = dtStatic.NewRow()
            drNew("Name") = "Medium" : drNew("Value") = 1
            dtStatic.Rows.Add(drNew)
            drNew = dtStatic.NewRow()
            drNew("Name") = "Low" : drNew("Value") = 2
            dtStatic.Rows.Add(drNew)
            cmbPriority.DataSource = dtStatic
            cmbPriority.DataBind()
            ' Medium (value 1) is the default priority for a new task.
            cmbPriority.SelectedValue = 1

            ' Load Status Combo
            Dim arrItems(4) As String
            arrItems(0) = "Active"
            arrItems(1) = "Inactive"
            arrItems(2) = "Hold"
            arrItems(3) = "Complete"
            arrItems(4) = "Incomplete"

            ' The status strings serve as both text and value; fp_SaveNewTask stores
            ' cmbStatus.Text.
            cmbStatus.DataSource = arrItems
            cmbStatus.DataBind()
            cmbStatus.SelectedValue = "Active"

            ' Load data into datatable for the populating assigned to dropdown
            Dim dtData As New DataTable
            Dim lstrSql As String = ""
            ' Builds one "ID" column of the form "EmployeeID |. Last |. First |. MI |. Title" for
            ' active employees. The SQL Server branch uses coalesce so that one null part does not
            ' null the whole string. In the Access branch, & already treats Null as empty.
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                lstrSql = _
                "SELECT  EmployeeID + ' |. ' + coalesce(EmpLName,'') + ' |. '  + coalesce(EmpFName,'') + ' |. ' + coalesce(EmpMI,'') + ' |. ' +  coalesce(EmpTitle,'') " & _
                "as ID, IsSub " & _
                "FROM Employee WHERE  Status='Active' Order by EmployeeID;"
            Else
                lstrSql = _
                "SELECT  EmployeeID & "" |. "" & EmpLName & "" |. ""  & EmpFName & "" |. "" & EmpMI & "" |. "" &  EmpTitle " & _
                "as ID, IsSub " & _
                "FROM Employee WHERE  Status='Active' Order by EmployeeID;"
            End If

            Dim ltxtSelectionControl As Integer = 2
            Dim lintCallingField As Integer = 1

            dtData = gf_GetDataTable(Session("CnGlobal"),
                                    lstrSql, 1, 10, Session("MaximumRecords"), True)

            Dim drSuperVisor As DataRow
            drSuperVisor = dtData.NewRow()
            ' A SUPERVISOR row in the same five-part format is inserted at the top. The table then
            ' goes to Session("TasksTableAjax"), which the txtAssignedTo keyup handler names.
            drSuperVisor("ID") = "SUPERVISOR |. Built-In  |. Account |.  |. "
            dtData.Rows.InsertAt(drSuperVisor, 0)
            Session("TasksTableAjax") = dtData
            ' Opens the shared list form as a popup. Its query string names txtAssignedTo as the
            ' target box; the Boolean flags are concatenated as the text "True".
            imgList.Attributes.Add("onclick", "javascript:var Nwnd= window.open(" & _
                        "'../TimeExpense/frmList.aspx?txtBx=" & ltxtSelectionControl & _
                        "&ReqObj=" & lintCallingField & _
                        "&reqtextbxName=txtAssignedTo" & _
                        "&flts=" & True & _
                        "&ShowSupervisor=" & True & _
                        "','List_Form','" & _
                        "status=0,top=20,left=70,toolbar=0," & _
                        "width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();")
        Catch ex As Exception
            Alert.Show("Unable to load the Assigned To list.", "alert")
        End Try
    End Sub
    Private Sub fp_ControlAttributes()

        ' Shows a grey hint in txtSelectExisting; the client-side changeColor handler runs when
        ' the box is clicked.
        txtSelectExisting.Attributes.Add("onclick", "javascript:changeColor(this);")

        txtSelectExisting.Text = "Type an existing task name"

        txtSelectExisting.ForeColor = Drawing.Color.LightGray

        txtSubject.MaxLength = 255
        ' Five characters leave room for values such as "100.0"; PercentageValidation also checks
        ' the input on each keyup.
        txtCompletePercent.MaxLength = 5
        txtCompletePercent.Attributes.Add("onkeyup", "javascript:PercentageValidation(this);")
        imgList.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/ListGlow.gif')")
        imgList.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/List.gif')")

        cmdHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/To_Do_List_-_Details.htm',false);return false;")
        lnkHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/To_Do_List_-_Details.htm',false);return false;")
        cmdClose.Attributes.Add("onclick", "javascript:window.close()")
        lnkClose.Attributes.Add("onclick", "javascript:window.close()")

    End Sub
    ' Save a new Tasks
    '******************
    Private Sub fp_SaveNewTask()

        ' Handles both the first insert and later updates of the same record. Which one runs
        ' depends on hdnIsExistingGUID and ViewState("SavedToDoID").
        Dim lblnOK As Boolean
        Dim lstrMsg As String
        Dim lblnSaved As Boolean
        Dim lstrOrgGUID As String

        ' Check if entry is valid
        '*************************
        If txtSubject.Text.Trim() = "" Then
            ' The checks run in order and stop at the first empty required field, focusing it so
            ' no partial save happens.
            Alert.Show("Description is a required field", "alert")
            txtSubject.Focus()
            Exit Sub
        End If
        If txtAssignedTo.Text.Trim() = "" Then
            Alert.Show("Assigned To is a required field", "alert")
            txtAssignedTo.Focus()
            Exit Sub
        End If
        If cmbPriority.Text.Trim() = "" Then
            Alert.Show("Priority is a required field", "alert")
            cmbPriority.Focus()
            Exit Sub
        End If
        If cmbStatus.Text.Trim() = "" Then
            Alert.Show("Status is a required field", "alert")
            cmbStatus.Focus()
            Exit Sub
        End If
        ' The database type passed in is chosen by the session's provider: "SQL" selects SQL
        ' Server, and any other value selects MS Access.
        If objToDo Is Nothing Then
            If Session("gs_DataProvider").ToString().ToUpper() = "SQL" Then
                objToDo = New BQWS_ToDoLists.ToDoLists(Session("cnGlobal"), BQWS_ToDoLists.DataBaseType.SQL)
            Else
                objToDo = New BQWS_ToDoLists.ToDoLists(Session("cnGlobal"), BQWS_ToDoLists.DataBaseType.MSAccess)
            End If
        End If
        ' ViewState holds a type only when the page opened with a type other than 17. In that case
        ' the locked combo is ignored and the linked record ID is also sent.
        If Not ViewState("EntryType") Is Nothing Then
            objToDo.EntryType = ViewState("EntryType")
            objToDo.LinkedRecordID = ViewState("PLinkedRecordID")

        Else
            objToDo.EntryType = cmbEntryType.SelectedValue
        End If
        objToDo.Subject = txtSubject.Text
        ' A blank date box is sent as Nothing rather than an empty string, and the same applies to
        ' the other optional dates below.
        If dtpStartDate.Text = "" Then
            objToDo.StartDate = Nothing
        Else
            objToDo.StartDate = dtpStartDate.Text
        End If
        If dtpEndDate.Text = "" Then
            objToDo.EndDate = Nothing
        Else
            objToDo.EndDate = dtpEndDate.Text
        End If
        objToDo.Priority = cmbPriority.SelectedValue
        objToDo.Status = cmbStatus.Text
        ' A blank percent is saved as 0; any other text is passed through as typed.
        objToDo.PercentComplete = IIf(txtCompletePercent.Text.Trim() = "", 0, txtCompletePercent.Text)
        If dtpRemindOn.Text = "" Then
            objToDo.RemindOn = Nothing
        Else
            objToDo.RemindOn = dtpRemindOn.Text
        End If
        objToDo.OwnerID = Session("gs_UserID").ToString()
        objToDo.Notes = txtMemo.Text
        If dtpDateCompleted.Text = "" Then
            objToDo.DateCompleted = Nothing
        Else
            objToDo.DateCompleted = dtpDateCompleted.Text
        End If
        objToDo.AssignedTo = txtAssignedTo.Text
        ' The timestamp is UTC. For Access it is wrapped in # signs as a date literal, and for SQL
        ' Server it is passed as a value.
        If UCase(Session("gs_DataProvider")) = "SQL" Then
            objToDo.LastUpdated = TimeZone.CurrentTimeZone.ToUniversalTime(Now())
        Else
            objToDo.LastUpdated = "#" & TimeZone.CurrentTimeZone.ToUniversalTime(Now()) & "#"
        End If

        lblnOK = True
        lstrMsg = ""
        ' On the first save the key is the empty GUID, so a fresh GUID is made and used for the
        ' insert. If the insert fails, the key is reset to empty so the next click inserts again.
        ' If it succeeds, notifications go out and the key is remembered in ViewState.
        If objToDo.CheckExisting(hdnIsExistingGUID.Value) = False Then
            ' add new record
            hdnIsExistingGUID.Value = Guid.NewGuid().ToString()

            lblnSaved = objToDo.InsertNewEntry(hdnIsExistingGUID.Value)
            If lblnSaved = False Then
                hdnIsExistingGUID.Value = Guid.Empty.ToString
            Else
                ' Send Email and Msg if needed
                fp_SendNotificationsAndEmails()
                lstrMsg = "Entry saved successfully."
                ViewState("SavedToDoID") = hdnIsExistingGUID.Value
            End If

        Else
            ' Save existing record
            If Not hdnIsExistingGUID.Value.Equals(ViewState("SavedToDoID")) Then
                Alert.Show("The entry could not be updated.", "alert")
                Exit Sub
            End If
            lblnSaved = objToDo.SaveRecord(hdnIsExistingGUID.Value)
            If lblnSaved = True Then
                lstrMsg = "Entry updated successfully."
            End If
        End If

        ' The confirmation script is registered only after a successful insert or update; failures
        ' show no message from here.
        If lblnSaved = True Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(WebSuite.ToDo_TasksNew),
                                                        "Confirmation Message",
                                                        "<script language=Javascript> gf_DisplayUpdateAddMessage('" + lstrMsg + "','" + "MID" + "'); </script>")

        End If

        HideControls("Hide Controls")

    End Sub
    ''' <summary>
    ''' Runs only after a successful insert. Nothing is sent unless the saving user's
    ''' "&lt;USERID&gt;_NOTIFY_TODO_VIA_EMAIL" setting is true. The delivery mode then comes from
    ''' the assignee's own setting.
    ''' </summary>
    Private Sub fp_SendNotificationsAndEmails()
        Dim lstrOutGoingEmail As String
        Dim lstrMode As String = ""
        Dim lstrAssignedEmail As String
        Dim lblnReturn As Object
        Dim lstrMessage As String
        lstrOutGoingEmail = gf_GetSettings(Session("cnGlobal"), "smtpOutGoingEmailAdd", "", False, "")
        If gf_GetSettings(Session("cnGlobal"), _
                Session("gs_UserID").Trim().ToUpper() & "_NOTIFY_TODO_VIA_EMAIL", "0", False, "") = True Then

            lstrMode = String.Empty
            ' The setting key is built from the upper-cased assignee text; for example, EMP01
            ' gives "EMP01_SEND_BQMESSAGES_FOR_NOTIFICATIONS". A value of 1 means email, 2 means
            ' message, and 3 or anything else means both.
            Select Case gf_GetSettings(Session("cnGlobal"), _
                    txtAssignedTo.Text.Trim().ToUpper() + "_SEND_BQMESSAGES_FOR_NOTIFICATIONS", "0", False, "")
                Case "1"
                    lstrMode = "Email"
                Case "2"
                    lstrMode = "Message"
                Case "3"
                    lstrMode = "Both"
                Case Else
                    lstrMode = "Both"
            End Select

            If lstrMode.ToUpper() = "BOTH" OrElse lstrMode.ToUpper() = "EMAIL" Then
                ' The assignee text is matched directly against EmployeeID, with single quotes
                ' doubled. No email is sent when the lookup returns an empty string.
                lstrAssignedEmail = gf_ExecuteQueryScalar("SELECT EmpEmail FROM Employee WHERE EmployeeID = '" &
                        txtAssignedTo.Text.Trim().Replace("'", "''") & "';", Session("cnGlobal"))
                If lstrAssignedEmail <> "" Then
                    lblnReturn = gf_SendEmail(lstrAssignedEmail,
                        "", lstrOutGoingEmail, (Session("gs_UserID") & " has assigned a new ToDo task to you"),
                        Session("gs_UserID") & " has assigned " & txtSubject.Text.Trim() & " task to you")
                End If
            End If

            If lstrMode.ToUpper() = "BOTH" OrElse lstrMode.ToUpper() = "MESSAGE" Then
                lstrMessage = Session("gs_UserID") & " has assigned " & txtSubject.Text.Trim() & " task to you" & vbNewLine
                lstrMessage += "-----------------------------------------" & vbNewLine
                lstrMessage += txtMemo.Text.Trim()
                ' The in-app message carries the subject line, a separator and the memo text, sent
                ' from the current user to the assignee.
                gf_SendMessage(lstrMessage, txtAssignedTo.Text.Trim().Trim(), Session("gs_UserID"))
            End If

        End If
    End Sub
    ''' <summary>
    ''' Runs on every request, so both lookup boxes get their client handlers after each postback
    ''' too. Typing "[" clears the box, and GetItemsExistingTasks is passed the session key whose
    ''' table it searches.
    ''' </summary>
    Protected Sub Page_PreRender(sender As Object, e As EventArgs) Handles Me.PreRender
        'The following code proves simulation of the rebinding drop down and if the user clicks on the dropdown
        ' it preenables evebts for the dropdown
        txtAssignedTo.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';" +
                                                "GetItemsExistingTasks(this,event,'TasksTableAjax',true)")
        ' Browser autocomplete is turned off so it does not cover the custom match list, which is
        ' hidden again on blur.
        txtAssignedTo.Attributes.Add("autocomplete", "off")
        txtAssignedTo.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtAssignedTo')")
        txtSelectExisting.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';" +
                                                "GetItemsExistingTasks(this,event,'TasksGetExisting',true)")

        txtSelectExisting.Attributes.Add("autocomplete", "off")
        txtSelectExisting.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtSelectExisting')")
    End Sub

    Protected Sub cmdSave_Click(sender As Object, e As ImageClickEventArgs) Handles cmdSave.Click
        fp_SaveNewTask()
    End Sub

    Protected Sub lnkSave_Click(sender As Object, e As EventArgs) Handles lnkSave.Click
        fp_SaveNewTask()
    End Sub

    Protected Sub cmdClose_Click(sender As Object, e As ImageClickEventArgs) Handles cmdClose.Click
        ' The client-side onclick from fp_ControlAttributes already closes the window; this server
        ' handler only disposes the page object.
        Page.Dispose()
    End Sub

    <WebMethod>
    Public Shared Sub fp_GetExistingTasks(args As String)
        Dim dtData As DataTable = Nothing, drAddNew As DataRow = Nothing
        dtData = New DataTable
        Dim lstrSql As String = ""
        If Web.HttpContext.Current.Session("giToDo_AllowRead") = False Then
            Web.HttpContext.Current.Session("TasksGetExisting") = Nothing
            Return
        End If
        If UCase(Web.HttpContext.Current.Session("gs_DataProvider")) = "SQL" Then
            lstrSql = _
             "SELECT ToDoID, CONVERT(VARCHAR(40),ToDoTable.ToDoID) + ' |. '  + coalesce(Subject,'') " &
             " + ' | ' " &
             " + CASE Priority WHEN 0 THEN 'High' " &
             " WHEN 1 THEN 'Medium'" &
             " ELSE 'Low' " &
             " End " &
             " + ' | ' " &
             " + coalesce(OwnerID,'') " &
             " + ' | '  + coalesce(AssignedTo,'') as ID FROM ToDoTable"
        Else
            lstrSql = "SELECT ToDoID, ToDoID & ' |. ' & Subject & ' | ' & IIF(Priority = 0,'High', IIF(Priority = 1,'Medium', 'Low')) & ' | ' & OwnerID & ' | ' & AssignedTo as ID FROM ToDoTable"
        End If
        ' Case-insensitive: "Clients" filters EntryType=2. An unrecognised argument adds no
        ' filter, so tasks of every type are returned.
        Select Case args.ToUpper()

            Case "GENERAL"

                lstrSql += " WHERE EntryType=17"
            Case "EMPLOYEES"

                lstrSql += " WHERE EntryType=0"
            Case "VENDORS"

                lstrSql += " WHERE EntryType=1"
            Case "CLIENTS"

                lstrSql += " WHERE EntryType=2"
            Case "PROJECTS"

                lstrSql += " WHERE EntryType=3"

        End Select
        ' Users without all-records rights see only tasks they own or are assigned to. The clause
        ' is joined with AND after an entry-type filter, or with WHERE otherwise. For example,
        ' "Clients" gives "WHERE EntryType=2 AND (OwnerID = '...' OR AssignedTo = '...')".
        If Web.HttpContext.Current.Session("giToDo_AllowRUDForAllEmpData") = False Then
            lstrSql += IIf(lstrSql.Contains(" WHERE "), " AND", " WHERE") & " (OwnerID = '" & Web.HttpContext.Current.Session("gs_UserID").ToString.Replace("'", "''") & "' OR AssignedTo = '" & Web.HttpContext.Current.Session("gs_UserID").ToString.Replace("'", "''") & "')"
        End If

        ' Ascending priority puts High (0) tasks first in the lookup list.
        lstrSql += " ORDER BY Priority;"
        Dim Ordinal As Integer, intCallingObject As Integer
        Ordinal = 2
        intCallingObject = 1

        dtData = gf_GetDataTable(Web.HttpContext.Current.Session("CnGlobal"),
                                 lstrSql, 1, 10, Web.HttpContext.Current.Session("MaximumRecords"), True)

        Web.HttpContext.Current.Session("TasksGetExisting") = dtData
    End Sub

    Protected Sub txtAssignedTo_TextChanged(sender As Object, e As EventArgs) Handles txtAssignedTo.TextChanged
        HideControls("Hide Controls")
    End Sub
End Class
