Imports Microsoft.VisualBasic
Imports System.data
Imports System.data.oledb
Imports System.Globalization.CultureInfo
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.HttpContext
Imports System.Web.Services
Partial Public Class ToDo_frmTasks
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Created on first use in fp_UpdateTask. ASP.NET builds a new page instance for each request,
    ''' so this field starts as Nothing on every postback.
    ''' </summary>
    Dim obj As BQWS_ToDoLists.ToDoLists

    ''' <summary>
    ''' Holds 15 until Page_Load overwrites it from the MAX_RECORDS setting on every request.
    ''' fp_BindGrid passes it as the record limit to gf_GetDataTable.
    ''' </summary>
    Dim fs_MaxRecords As Integer = 15
    ''' <summary>
    ''' Holds the table last bound to the grid; only fp_BindGrid assigns it.
    ''' </summary>
    Dim f_TodoListDt As DataTable = Nothing
#Region "Page Load"
    ''' <summary>
    ''' Runs on every request, including postbacks. Either guard can end the response before any
    ''' control is filled.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The page only proceeds when the stored Session("ID") matches the live session id.
        ' Otherwise it writes the expiry message and Response.End stops the request, so nothing
        ' below runs.
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostback = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If
        ' Under late binding a missing key compares equal to False, so a session without this flag
        ' is also turned away.
        If System.Web.HttpContext.Current.Session("MainSecurity_ToDoTask") = False Then
            Me.MaintainScrollPositionOnPostback = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If
        gp_AddGlobalClientVar(Page)
        ' Reread on postbacks too, so paging and sorting always use the current limit.
        fs_MaxRecords = gf_GetSettings(Session("cnGlobal"), "MAX_RECORDS", Session("MaximumRecords"), False, "")
        ' Order matters on first load. Permissions are computed first so
        ' fp_ImplementToDoSecurities can end the response before anything is populated.
        ' fp_GetToDoSettings sets ddViewBy.SelectedValue before fp_FillModuleData and
        ' fp_getDetailsInGrid read it.
        If Page.IsPostBack = False Then
            fp_GetToDoSecurity()
            fp_ImplementToDoSecurities()
            ' Gives client script a lower-case short date pattern with a two-digit year. For
            ' example "M/d/yyyy" becomes "m/d/yyyy" and then "m/d/yy".
            currentDateString.Value = CurrentCulture.DateTimeFormat.ShortDatePattern.ToLower
            currentDateString.Value = currentDateString.Value.Replace("yyyy", "yy")
            fp_PopulateCombos()
            fp_GetToDoSettings()
            fp_FillModuleData()
            fp_getDetailsInGrid(ddViewBy.SelectedItem.Value)
            ' "Hide Edit Panel" shows the grid, and "First Load" then hides the Clone buttons.
            Me.HideControls("Hide Edit Panel")
            Me.HideControls("First Load")
        End If
        ' A postback raised by the existing-task box fills the form from the task in
        ' hdnCloneFromGuid with pExisting set, which blanks the date, percent and reminder fields.
        ' The hidden GUID is then reset to empty so the next save inserts a new record instead of
        ' overwriting the source task.
        If Not (Request(postEventSourceID) Is Nothing) AndAlso Request(postEventSourceID).StartsWith("txtSelectExisting") Then
            fp_PopulateFormFields(pDoReset:=True, pDoFlood:=True, pID:=hdnCloneFromGuid.Value, pExisting:=True)
            hdnIsExistingTaskGUID.Value = Guid.Empty.ToString
        End If
    End Sub

    ''' <summary>
    ''' The parameter is a string, but the cases are integers, so VB converts before comparing; "2"
    ''' picks the client label. Any value outside 0 to 3 leaves the title unchanged.
    ''' </summary>
    Private Sub fp_SetFormTitleCustomlabels(pEntrytype As String)
        Select Case pEntrytype
            Case 2
                Me.Title = Session("Client_CustomLabel") & " Tasks"
            Case 0
                Me.Title = Session("gs_Employee_CusLabels_0") & " Tasks"
            Case 1
                Me.Title = Session("VNDRCustonLabel") & " Tasks"
            Case 3
                Me.Title = Session("gs_Project_CusLabels_0") & " Tasks"
        End Select
    End Sub
    ''' <summary>
    ''' Starts with every right granted and every Perm slot at 1. It then reads the stored security
    ''' string for item 55 and clears a right only where its slot parses to 0.
    ''' </summary>
    Private Sub fp_GetToDoSecurity()
        Dim IntCounter As Short
        Dim mlDummyCounter1 As Short
        Dim Perm(4) As Byte
        Dim StrToDoSecurity As String
        Session("giToDo_AllowRead") = True
        Session("giToDo_AllowAddNew") = True
        Session("giToDo_AllowUpdate") = True
        Session("giToDo_AllowDelete") = True
        Session("giToDo_AllowRUDForAllEmpData") = True
        For IntCounter = 0 To 4
            Perm(IntCounter) = CType("1", Byte)
        Next
        'Get Security Settings for ToDos for EE ,supervisor has all rights
        StrToDoSecurity = gf_GetSecuritySettings(55, Session("gs_UserID"), Session("cnGlobal"), True, False)
        ' Fills empty fields with "1" (granted). One Replace pass cannot fill neighbouring
        ' empties, so it repeats. Example: "0|||1" becomes "0|1||1" after the first pass and
        ' "0|1|1|1" after the second.
        StrToDoSecurity = StrToDoSecurity.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
        ' Reads the characters at positions 0, 2, 4 and so on, expecting single-digit values with
        ' one separator between them. For example "1|0|1|1|0" gives Perm = 1,0,1,1,0. A character
        ' that does not convert is caught and keeps its default of 1. A sixth field overruns Perm,
        ' and that error is caught too, so extra fields are ignored.
        For IntCounter = 0 To Len(Trim(StrToDoSecurity)) - 1 Step 2
            Try
                Perm(mlDummyCounter1) = CType(StrToDoSecurity.Substring(IntCounter, 1), Byte)
            Catch
            End Try
            mlDummyCounter1 = mlDummyCounter1 + 1
        Next
        ' Restrictions apply only when security is on and the user is not SUPERVISOR. Otherwise
        ' the session keeps all five rights set above.
        If Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper() <> "SUPERVISOR" Then
            If Perm(0) = 0 Then
                Session("giToDo_AllowRead") = False
            End If
            If Perm(1) = 0 Then
                Session("giToDo_AllowAddNew") = False
            End If
            If Perm(2) = 0 Then
                Session("giToDo_AllowUpdate") = False
            End If
            If Perm(3) = 0 Then
                Session("giToDo_AllowDelete") = False
            End If
            If Perm(4) = 0 Then
                Session("giToDo_AllowRUDForAllEmpData") = False
            End If
        End If
    End Sub
#End Region
#Region "Setup"
    ''' <summary>
    ''' Called on first load, after a grid row is selected and from fp_New. The Update button checks
    ''' read cmdUpdate.ToolTip, so callers must set that tooltip first: fp_NewTask sets "Save New
    ''' Task" and gridToDoLists_SelectedIndexChanged sets "Update Existing Task".
    ''' </summary>
    Private Sub fp_ImplementToDoSecurities()
        'If user doesn't have rights then flow breaks 
        If Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper() = "SUPERVISOR" Then
            ' SUPERVISOR gets every right whatever fp_GetToDoSecurity stored.
            Session("giToDo_AllowRead") = True
            Session("giToDo_AllowAddNew") = True
            Session("giToDo_AllowUpdate") = True
            Session("giToDo_AllowDelete") = True
            Session("giToDo_AllowRUDForAllEmpData") = True
        End If
        ' Without read rights the page ends here, before any control state below is set.
        If Session("giToDo_AllowRead") = False Then
            Me.MaintainScrollPositionOnPostback = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If
        'AllowAddNew will set the New button and also Update button [If someone has only New permission with no Update permission ,then also Update button will be disabled]
        'AllowUpdate will set the Update button
        If Session("giToDo_AllowAddNew") = False Then
            Me.cmdNew.Enabled = False
            Me.lnkNew.Enabled = False
            Me.cmdClone.Enabled = False
            Me.lnkClone.Enabled = False
            ' Without add rights, Update is disabled only while the form is in new-task mode. In
            ' edit mode it is re-enabled, but the update check below can still disable it.
            If Me.cmdUpdate.ToolTip = "Save New Task" Then
                Me.cmdUpdate.Enabled = False
                Me.lnkUpdate.Enabled = False
            Else
                Me.cmdUpdate.Enabled = True
                Me.lnkUpdate.Enabled = True
            End If
        End If
        If Session("giToDo_AllowUpdate") = False Then
            ' Without update rights, Update is disabled only in edit mode. A new-task form keeps
            ' it unless the add check above disabled it, because that check ran first.
            If Me.cmdUpdate.ToolTip = "Update Existing Task" Then
                Me.cmdUpdate.Enabled = False
                Me.lnkUpdate.Enabled = False
            Else
                Me.cmdUpdate.Enabled = True
                Me.lnkUpdate.Enabled = True
            End If
        End If
        ' Writes back the flag's own truth value. A missing key compares equal to False, so it
        ' becomes an explicit False.
        If Session("giToDo_AllowRUDForAllEmpData") = False Then
            Session("giToDo_AllowRUDForAllEmpData") = False
        Else
            Session("giToDo_AllowRUDForAllEmpData") = True
        End If
    End Sub

    ''' <summary>
    ''' Switches the page between grid mode and edit-panel mode. The grid and panel are toggled
    ''' through CSS display, so both stay in the page; the buttons are toggled through Visible. The
    ''' mode text is trimmed and compared case-insensitively. An unknown mode changes nothing.
    ''' </summary>
    Public Sub HideControls(Optional ByVal pMode As String = "Hide Grid")
        Select Case pMode.Trim.ToUpper
            Case "Hide Edit Panel".Trim.ToUpper
                Me.PnlNewTask.Style.Add("display", "none")
                Me.PnlNewTask.Style.Add("top", "55px")
                Me.PnlNewTask.Style.Add("display", "none")
                Me.gridToDoLists.Style.Add("display", "block")
                Me.cmdClone.Visible = False
                Me.lnkClone.Visible = False
                Me.cmdUpdate.Visible = False
                Me.lnkUpdate.Visible = False
                Me.cmdClose.Visible = True
                Me.lnkClose.Visible = True
                Me.cmdReturn.Visible = False
                Me.lnkReturn.Visible = False
                Me.chkActiveOnly.Visible = True
                ' Session("EntryType") is set when the page is opened for one linked record and
                ' cleared by fp_NewTask. While it is set, the view-by and task-of choosers are
                ' hidden, because the grid is fixed to that record.
                If Session("EntryType") IsNot Nothing Then
                    Me.ddViewBy.Visible = False
                    Me.lblViewBy.Visible = False
                    Me.lblTaskOf.Visible = False
                    Me.txtTaskOf.Visible = False
                    Me.imgTaskOf.Visible = False
                Else
                    Me.ddViewBy.Visible = True
                    Me.lblViewBy.Visible = True
                    Me.lblTaskOf.Visible = True
                    Me.txtTaskOf.Visible = True
                    Me.imgTaskOf.Visible = True
                End If
            Case "Hide Grid".Trim.ToUpper
                Me.PnlNewTask.Style.Add("display", "block")
                Me.PnlNewTask.Style.Add("top", "55px")
                Me.PnlNewTask.Style.Add("display", "block")
                Me.gridToDoLists.Style.Add("display", "none")
                Me.chkActiveOnly.Visible = False
                If Session("ToDoMode") = "New" Then
                    Me.cmdClone.Visible = False
                    Me.lnkClone.Visible = False
                ElseIf Session("ToDoMode") = "Edit" Then
                    Me.cmdClone.Visible = True
                    Me.lnkClone.Visible = True
                End If
                If Session("EntryType") IsNot Nothing Then
                    Me.ddViewBy.Visible = False
                    Me.lblViewBy.Visible = False
                    Me.lblTaskOf.Visible = False
                    Me.txtTaskOf.Visible = False
                    Me.imgTaskOf.Visible = False
                Else
                    Me.ddViewBy.Visible = True
                    Me.lblViewBy.Visible = True
                    Me.lblTaskOf.Visible = True
                    Me.txtTaskOf.Visible = True
                    Me.imgTaskOf.Visible = True
                End If
                ' The General view has no linked record, so the task-of box and its list button
                ' are hidden.
                If Me.ddViewBy.SelectedItem.Text = "General" Then
                    Me.lblTaskOf.Visible = False
                    Me.txtTaskOf.Visible = False
                    Me.imgTaskOf.Visible = False
                End If
                Me.cmdUpdate.Visible = True
                Me.lnkUpdate.Visible = True
                Me.cmdClose.Visible = False
                Me.lnkClose.Visible = False
                Me.cmdReturn.Visible = True
                Me.lnkReturn.Visible = True
            Case "First Load".Trim.ToUpper
                Me.cmdClone.Visible = False
                Me.lnkClone.Visible = False
        End Select
    End Sub
#End Region
#Region "Update Existing Entry"
    ''' <summary>
    ''' The required fields are checked in order, and the first blank one raises an alert and takes
    ''' focus without saving. When all four pass, the form values are copied onto obj. obj then
    ''' inserts or saves, depending on whether the GUID in hdnIsExistingTaskGUID already exists.
    ''' </summary>
    Private Sub fp_UpdateTask()
        If txtSubject.Text.Trim = "" Then
            Alert.Show("Description is a required field", "alert")
            txtSubject.Focus()
        ElseIf txtAssignedTo.Text.Trim = "" Then
            Alert.Show("Assigned To is a required field", "alert")
            txtAssignedTo.Focus()
        ElseIf cmbPriority.Text.Trim = "" Then
            Alert.Show("Priority is a required field", "alert")
            cmbPriority.Focus()
        ElseIf cmbStatus.Text.Trim = "" Then
            Alert.Show("Status is a required field", "alert")
            cmbStatus.Focus()
        Else
            Dim llRowsUpdated As Boolean
            Dim strMsg As String
            ' Never assigned, so it has no value; blank date boxes pass this empty nullable to
            ' obj.
            Dim l_Nulldate As Nullable(Of Date)

            If obj Is Nothing Then
                If Session("gs_DataProvider").ToString.ToUpper = "SQL" Then
                    obj = New BQWS_ToDoLists.ToDoLists(Session("cnGlobal"), BQWS_ToDoLists.DataBaseType.SQL)
                Else
                    obj = New BQWS_ToDoLists.ToDoLists(Session("cnGlobal"), BQWS_ToDoLists.DataBaseType.MSAccess)
                End If
            End If

            ' A page fixed to one linked record uses that record's entry type. Otherwise it uses
            ' the module chosen in ddViewBy, which ddViewBy_SelectedIndexChanged keeps in
            ' ViewState.
            If Not Session("EntryType") Is Nothing Then
                obj.EntryType = Session("EntryType")
            Else
                obj.EntryType = Me.ViewState("f_ModuleID")
            End If
            If txtTaskOf.Text = "" Then
                obj.LinkedRecordID = ""
            Else
                obj.LinkedRecordID = txtTaskOf.Text.Trim()
            End If

            obj.Subject = txtSubject.Text

            If dtpStartDate.Text = "" Then
                obj.StartDate = l_Nulldate
            Else
                obj.StartDate = dtpStartDate.Text
            End If
            If dtpEndDate.Text = "" Then
                obj.EndDate = l_Nulldate
            Else
                obj.EndDate = dtpEndDate.Text
            End If

            obj.Priority = cmbPriority.SelectedValue

            obj.Status = cmbStatus.Text

            ' A blank percent box stores 0; otherwise the typed text is passed as is. For example
            ' "" gives 0 and "45" gives "45".
            obj.PercentComplete = IIf(txtCompletePercent.Text.Trim() = "", 0, txtCompletePercent.Text)

            If dtpRemindOn.Text = "" Then
                obj.RemindOn = l_Nulldate
            Else
                obj.RemindOn = dtpRemindOn.Text
            End If
            obj.OwnerID = Session("gs_UserID").ToString
            obj.Notes = txtMemo.Text

            If dtpDateCompleted.Text = "" Then
                obj.DateCompleted = l_Nulldate
            Else
                obj.DateCompleted = dtpDateCompleted.Text
            End If

            obj.AssignedTo = txtAssignedTo.Text

            ' Stamps the current time converted to UTC. For a non-SQL provider the value is
            ' wrapped in #...#, the Access date-literal delimiter.
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                obj.LastUpdated = gf_ConvertDateToISOFormat(TimeZone.CurrentTimeZone.ToUniversalTime(Now))
            Else
                obj.LastUpdated = "#" & gf_ConvertDateToISOFormat(TimeZone.CurrentTimeZone.ToUniversalTime(Now)) & "#"
            End If

            llRowsUpdated = True

            strMsg = ""
            ' The hidden field holds the empty GUID for a new or cloned task. If obj does not find
            ' the GUID, a fresh one is generated and inserted. A failed insert resets the field to
            ' empty, so the next click tries another insert. After a successful insert the field
            ' keeps the new GUID, so later clicks save the same record.
            If Not obj.CheckExisting(hdnIsExistingTaskGUID.Value) Then
                hdnIsExistingTaskGUID.Value = Guid.NewGuid.ToString
                llRowsUpdated = obj.InsertNewEntry(hdnIsExistingTaskGUID.Value)
                If llRowsUpdated = False Then
                    hdnIsExistingTaskGUID.Value = Guid.Empty.ToString
                Else
                    ' The assignee is notified only after a successful insert, not when an
                    ' existing task is saved.
                    Call fp_SendNotificationsAndEmails()
                    strMsg = "Entry saved successfully."
                End If
                ' Set even when the insert fails, so HideControls shows the Clone buttons for the
                ' form.
                Session("ToDoMode") = "Edit"
            Else
                llRowsUpdated = obj.SaveRecord(hdnIsExistingTaskGUID.Value)
                If llRowsUpdated = True Then
                    strMsg = "Entry updated successfully."
                End If
            End If
            If llRowsUpdated = True Then
                ' The success text is embedded in a client script call, which runs only when the
                ' insert or save reported success.
                Page.ClientScript.RegisterClientScriptBlock(GetType(ToDo_frmTasks), "Confirmation Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('" & strMsg & "','" & "MID" & "'); </script>")
            End If
            ' The form stays open after saving. The button handlers call this again, which also
            ' keeps the panel visible after a validation alert.
            Me.HideControls("Hide Grid")
        End If
    End Sub

    ''' <summary>
    ''' Notification settings are stored per assignee under the upper-cased assignee id plus a
    ''' suffix. For example, assignee "e01" reads "E01_NOTIFY_TODO_VIA_EMAIL". Nothing is sent
    ''' unless that setting is true.
    ''' </summary>
    Private Sub fp_SendNotificationsAndEmails()
        Dim strSMTPAddress As String
        Dim strNotifyThru As String
        Dim strEmailThru As String
        Dim result As Object
        Dim strMessage As String

        strSMTPAddress = gf_GetSettings(Session("cnGlobal"), "smtpOutGoingEmailAdd", "", False, "")

        If gf_GetSettings(Session("cnGlobal"), txtAssignedTo.Text.Trim.ToUpper & "_NOTIFY_TODO_VIA_EMAIL", "0", False, "") = True Then
            strNotifyThru = String.Empty
            strEmailThru = gf_GetSettings(Session("cnGlobal"), txtAssignedTo.Text.Trim.ToUpper & "_SEND_BQMESSAGES_FOR_NOTIFICATIONS", "0", False, "")
            ' "1" means email only and "2" means message only. "3" and any other value, including
            ' the default "0", mean both.
            If strEmailThru = "1" Then
                strNotifyThru = "Email"
            ElseIf strEmailThru = "2" Then
                strNotifyThru = "Message"
            ElseIf strEmailThru = "3" Then
                strNotifyThru = "Both"
            Else
                strNotifyThru = "Both"
            End If

            If strNotifyThru.ToUpper = "BOTH" Or strNotifyThru.ToUpper = "EMAIL" Then
                Dim strToAddress As String
                ' The email address comes from the Employee row for the assignee. No email is sent
                ' when the lookup returns an empty string.
                strToAddress = gf_ExecuteQueryScalar("SELECT EmpEmail FROM Employee WHERE EmployeeID = '" & txtAssignedTo.Text.Trim.Replace("'", "''") & "';", Session("cnGlobal"))
                If strToAddress <> "" Then
                    result = gf_SendEmail(strToAddress, "", strSMTPAddress, Session("gs_UserID") & " has assigned a new ToDo task to you", Session("gs_UserID") & " has assigned " & txtSubject.Text.Trim & " task to you")
                End If
            End If
            ' The message body is the assignment line, a dashed separator line and then the memo
            ' text.
            If strNotifyThru.ToUpper = "BOTH" Or strNotifyThru.ToUpper = "MESSAGE" Then
                strMessage = Session("gs_UserID") & " has assigned " & txtSubject.Text.Trim & " task to you" & vbNewLine
                strMessage = strMessage & "-----------------------------------------" & vbNewLine
                strMessage = strMessage & txtMemo.Text.Trim
                gf_SendMessage(strMessage, txtAssignedTo.Text.Trim.Trim, Session("gs_UserID"))
            End If
        End If
    End Sub

#End Region
#Region "New Task"
    ''' <summary>
    ''' Resets the form for a new task, with start and end dates set to today. The "Save New Task"
    ''' tooltip is what fp_ImplementToDoSecurities reads as new-task mode. The empty GUID makes
    ''' fp_UpdateTask take its insert path. Clearing Session("EntryType") makes the save use the
    ''' ViewState module instead of a fixed linked record.
    ''' </summary>
    Private Sub fp_NewTask()
        txtSubject.Text = ""
        txtAssignedTo.Text = ""
        txtCompletePercent.Text = ""
        txtMemo.Text = ""
        dtpStartDate.Text = Now.Date
        dtpEndDate.Text = Now.Date
        dtpDateCompleted.Text = ""
        dtpRemindOn.Text = ""
        cmdUpdate.ToolTip = "Save New Task"
        lnkUpdate.ToolTip = "Save New Task"
        fp_PopulateCombos()
        hdnIsExistingTaskGUID.Value = Guid.Empty.ToString
        Session("EntryType") = Nothing
    End Sub
#End Region

#Region "Populate Combo"
    ''' <summary>
    ''' Rebuilds the priority and status lists and selects the values passed in. The defaults are
    ''' priority 1 (Medium) and Active. It also reloads the assignee lookup into
    ''' Session("TasksTableAjax"), the key that the txtAssignedTo script names in Page_PreRender.
    ''' Any failure shows an alert.
    ''' </summary>
    Private Sub fp_PopulateCombos(Optional ByVal pPriority As Integer = 1, Optional ByVal pStatus As String = "Active", Optional ByVal pReadNone As Boolean = False)
        Try
            Dim dtPriority As DataTable
            Dim drPriority As DataRow
            dtPriority = New DataTable
            drPriority = dtPriority.NewRow()
            dtPriority.Columns.Add("Name", GetType(String))
            dtPriority.Columns.Add("Value", GetType(Double))

            ' The priority codes are High = 0, Medium = 1 and Low = 2. gridToDoLists_ItemDataBound
            ' and fp_GetExistingTasks use the same mapping.
            drPriority("Name") = "High"
            drPriority("Value") = 0
            dtPriority.Rows.Add(drPriority)

            drPriority = dtPriority.NewRow()
            drPriority("Name") = "Medium"
            drPriority("Value") = 1
            dtPriority.Rows.Add(drPriority)

            drPriority = dtPriority.NewRow()
            drPriority("Name") = "Low"
            drPriority("Value") = 2
            dtPriority.Rows.Add(drPriority)

            cmbPriority.DataSource = dtPriority
            ' Keeps a copy of the priority table in ViewState under its own key.
            ViewState("priorityDataTable") = dtPriority
            cmbPriority.DataBind()
            cmbPriority.SelectedValue = pPriority

            ' A fixed status list. A task whose stored status is not in this list cannot be
            ' selected by SelectedValue.
            Dim strStatus() As String = {"Active", "Inactive", "Hold", "Complete", "Incomplete"}
            cmbStatus.DataSource = strStatus
            cmbStatus.DataBind()
            cmbStatus.SelectedValue = pStatus
            Dim dtAssignedTo As DataTable = New DataTable
            Dim strSQLQuery As String = ""

            If UCase(CType(Session("gs_DataProvider"), String)) = "SQL" Then
                ' Each active employee becomes one "ID" string whose fields are joined by " |. ".
                ' SQL Server needs coalesce so a null part does not null the whole string. The
                ' Access branch uses &, which already treats null as empty.
                strSQLQuery = "SELECT  EmployeeID + ' |. ' + coalesce(EmpLName,'') + ' |. '  + coalesce(EmpFName,'') + ' |. ' + coalesce(EmpMI,'') + ' |. ' +  coalesce(EmpTitle,'') as ID, IsSub FROM Employee WHERE  Status='Active' Order by EmployeeID;"
            Else
                strSQLQuery = "SELECT  EmployeeID & "" |. "" & EmpLName & "" |. ""  & EmpFName & "" |. "" & EmpMI & "" |. "" &  EmpTitle as ID, IsSub FROM Employee WHERE  Status='Active' Order by EmployeeID;"
            End If

            Dim f_ModuleTableGuid As Integer = 2
            Dim f_ModuleID As Integer = 1

            dtAssignedTo = gf_GetDataTable(Session("CnGlobal"), strSQLQuery, 1, 10, Session("MaximumRecords"), True)
            Dim row As DataRow
            row = dtAssignedTo.NewRow()
            ' A built-in SUPERVISOR entry is added at the top, laid out like the query rows so it
            ' lists alongside them.
            row("ID") = "SUPERVISOR |. Built-In  |. Account |.  |. "
            dtAssignedTo.Rows.InsertAt(row, 0)

            Session("TasksTableAjax") = dtAssignedTo

            ' Opens the list picker with table 2 and request object 1, and names txtAssignedTo as
            ' the box to fill.
            imgList.Attributes.Add("onclick", "javascript:" & "var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=" & f_ModuleTableGuid & "&ReqObj=" & f_ModuleID & "&reqtextbxName=txtAssignedTo&flts=True&ShowSupervisor=True','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();")
        Catch ex As Exception
            Alert.Show(ex.Message, "alert")
        End Try
    End Sub

#End Region
#Region "Bind Grid"
    ''' <summary>
    ''' Builds the lookup query for the "task of" box from the current view-by choice. The result
    ''' goes to Session("SelectedModule_DT"), which the txtTaskOf script names. Each query returns
    ''' ProjectID, a " |. " joined display string with the module's custom label, and IsGroup 0.
    ''' Choosing All exits early, so the previous lookup and picker script stay in place.
    ''' </summary>
    Private Sub fp_FillModuleData()
        Dim lstGridTable As DataTable
        Dim llEntryType, llTable As Integer
        Dim lsTasksOf As String = ""
        Try
            Select Case ddViewBy.SelectedItem.Value
                Case mdlGProc.enTables.All
                    Exit Sub
                Case mdlGProc.enTables.Client
                    If UCase(CType(Session("gs_DataProvider"), String)) = "SQL" Then
                        lsTasksOf = "SELECT ClientID AS ProjectID,ClientID + ' |. '  +  coalesce(ClientLName,'') + ' |. '  +   coalesce(ClientFName,'')  + ' |. ' + coalesce(ClientCompany,'') + ' |. ' +  '" & Session("Client_CustomLabel") & "' AS ID,0 AS IsGroup"
                    Else
                        lsTasksOf = "SELECT ClientID AS ProjectID,ClientID & "" |. "" & ClientLName & "" |. "" &   ClientFName  & ""  |. "" & ClientCompany  & ""  |. "" &  '" & Session("Client_CustomLabel") & "' AS ID,0 AS IsGroup"
                    End If

                    lsTasksOf = lsTasksOf & " FROM Client WHERE Status = 'Active' "
                    llTable = 29
                    llEntryType = 1
                Case mdlGProc.enTables.Employee
                    If UCase(CType(Session("gs_DataProvider"), String)) = "SQL" Then
                        lsTasksOf = "SELECT  EmployeeID AS ProjectID, EmployeeID +  ' |. ' +  EmpFName + ' |. ' +   coalesce(EmpLName,'') + ' |. ' +  '" & Session("gs_Employee_CusLabels_0") & "' AS ID,IsSub, 0 AS IsGroup"
                    Else
                        lsTasksOf = "SELECT EmployeeID AS ProjectID,EmployeeID & "" |. "" &  EmpFName & "" |. "" &   EmpLName & "" |. "" &  '" & Session("gs_Employee_CusLabels_0") & "' AS  ID,IsSub, 0 AS IsGroup"
                    End If
                    ' Employees are Employee rows whose IsSub is null or 0. Vendors below are
                    ' Employee rows with IsSub = -1, the value Access stores for True.
                    lsTasksOf = lsTasksOf & " FROM Employee WHERE (IsSub IS NULL OR IsSub = 0)"
                    llTable = 29
                    llEntryType = enTables.Employee
                Case mdlGProc.enTables.Project
                    If UCase(CType(Session("gs_DataProvider"), String)) = "SQL" Then
                        lsTasksOf = "SELECT  ProjectID, ProjectID + ' |. ' + ProjectName + ' |. ' +  '" & Session("gs_Project_CusLabels_0") & "' AS ID,0 AS IsGroup"
                    Else
                        lsTasksOf = "SELECT ProjectID,ProjectID & "" |. "" & ProjectName & "" |. "" &  '" & Session("gs_Project_CusLabels_0") & "' AS ID, 0 AS IsGroup"
                    End If
                    lsTasksOf = lsTasksOf & " FROM Project"
                    llTable = 29
                    llEntryType = enTables.Project
                Case mdlGProc.enTables.Vendor
                    If UCase(CType(Session("gs_DataProvider"), String)) = "SQL" Then
                        lsTasksOf = "SELECT  EmployeeID AS ProjectID, EmployeeID + ' |. ' + coalesce(EmpLName,'') + ' |. ' + coalesce(EmpFName,'') + ' |. ' +  '" & Session("VNDRCustonLabel") & "'  AS ID,IsSub, 0 AS IsGroup"
                    Else
                        lsTasksOf = "SELECT EmployeeID AS ProjectID,EmployeeID & "" |. "" & EmpLName & "" |. "" & EmpFName  & "" |. "" &  '" & Session("VNDRCustonLabel") & "' AS ID,IsSub, 0 AS IsGroup"
                    End If
                    lsTasksOf = lsTasksOf & " FROM Employee WHERE Status = 'Active' AND IsSub = -1"
                    llTable = 29
                    llEntryType = 2
            End Select

            ' The list picker receives the table and entry-type codes chosen above and fills
            ' txtTaskOf.
            imgTaskOf.Attributes.Add("onclick", "javascript:" & "var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=" & llTable & "&ReqObj=" & llEntryType & "&reqtextbxName=txtTaskOf&flts=True','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();")
            lstGridTable = gf_GetDataTable(Session("CnGlobal"), lsTasksOf, 1, 10, Session("MaximumRecords"), True)
            Session("SelectedModule_DT") = lstGridTable
        Catch ex As Exception
            Alert.Show(ex.Message, "alert")
        Finally

        End Try
    End Sub
    ''' <summary>
    ''' A non-empty pParticularLinkedRecordID query value fixes the page to one linked record. The
    ''' entry type then goes into the session (which hides the choosers in HideControls), the title
    ''' gets the custom label, and the grid is filtered by that record. A missing query value reads
    ''' as Nothing, which equals "" in VB, so it falls to the module branch. Errors here are
    ''' swallowed.
    ''' </summary>
    Private Sub fp_getDetailsInGrid(Optional ByVal pModuleID As enTables = enTables.All)
        Try
            If Request.QueryString("pParticularLinkedRecordID") <> "" Then
                Dim strEntryType As String
                Dim ParticularLinkedRecordID As String = Request.QueryString("pParticularLinkedRecordID").ToString
                strEntryType = Request.QueryString("EntryType").ToString
                Session("EntryType") = strEntryType
                Call fp_SetFormTitleCustomlabels(strEntryType)
                fp_BindGrid(False, "", strEntryType, ParticularLinkedRecordID)
            Else
                ' A module chosen earlier in this page's ViewState overrides the parameter.
                If ViewState("f_ModuleID") IsNot Nothing Then
                    fp_BindGrid(False, "", ViewState("f_ModuleID"))
                Else
                    fp_BindGrid(False, "", pModuleID)
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Builds the task query from the current filters and saves it in Session("SelectQuery") for
    ''' the sort handler. It counts the matching rows to size the pager, then fetches one page of
    ''' 20. Example: with Active only checked, a restricted user "U1" and module 3, the query ends
    ''' "WHERE 1=1 AND Status = 'Active' AND (OwnerID = 'U1' OR AssignedTo = 'U1') AND EntryType =
    ''' 3".
    ''' </summary>
    Private Sub fp_BindGrid(Optional ByVal pbSchemaOnly As Boolean = False, Optional ByVal pToDoID As String = "", _
                            Optional ByVal pModuleID As enTables = enTables.All, Optional ByVal pParticularLinkedRecordID As String = "", Optional ByVal pPageNumber As Integer = 0)
        Try
            Dim mvObj As Object
            Dim mvarStrSQLQuery As String
            mvarStrSQLQuery = "SELECT * FROM ToDoTable "
            If pbSchemaOnly = False Then
                ' WHERE 1=1 lets every later filter start with AND. The schema-only branch uses
                ' 1=2, which returns the columns with no rows.
                mvarStrSQLQuery = mvarStrSQLQuery & " WHERE 1=1 "
                If chkActiveOnly.Checked Then
                    mvarStrSQLQuery = mvarStrSQLQuery & " AND Status = 'Active' "
                End If
                ' Users without the all-data right see only tasks they own or that are assigned to
                ' them. fp_GetExistingTasks and fp_DeleteTask apply the same rule.
                If Session("giToDo_AllowRUDForAllEmpData") = False Then
                    mvarStrSQLQuery = mvarStrSQLQuery & " AND (OwnerID = '" & Session("gs_UserID").ToString.Replace("'", "''") & "' OR AssignedTo = '" & Session("gs_UserID").ToString.Replace("'", "''") & "')"
                End If
                ' A specific task id replaces the linked-record and module filters; the status and
                ' ownership filters still apply.
                If pToDoID <> "" Then
                    If UCase(CType(Session("gs_DataProvider"), String)) = "SQL" Then
                        ' The GUID literal differs by provider: quoted and braced for SQL Server,
                        ' {guid {...}} for Access. fp_PopulateFormFields and fp_DeleteTask use the
                        ' same two forms.
                        mvarStrSQLQuery = mvarStrSQLQuery & " AND ToDoID = '{" & pToDoID.Replace("'", "''") & "}'"
                    Else
                        mvarStrSQLQuery = mvarStrSQLQuery & " AND ToDoID = {guid {" & pToDoID.Replace("'", "''") & "}}"
                    End If
                Else
                    If pParticularLinkedRecordID <> "" Then
                        mvarStrSQLQuery = mvarStrSQLQuery & " AND LinkedRecordID = '" & pParticularLinkedRecordID.Replace("'", "''") & "' "
                    End If
                    If pModuleID <> mdlGProc.enTables.All Then
                        mvarStrSQLQuery = mvarStrSQLQuery & " AND EntryType = " & pModuleID & " "
                    End If
                End If
            Else
                mvarStrSQLQuery = mvarStrSQLQuery & " WHERE 1=2 "
            End If
            Session("SelectQuery") = mvarStrSQLQuery

            mvObj = gf_ExecuteQueryScalar(mvarStrSQLQuery.Replace("SELECT * FROM ToDoTable ", "SELECT COUNT(ToDoID) FROM ToDoTable "), Session("cnGlobal"))
            If mvObj <> "" Then
                ' The total count, not the rows on this page, decides how many pages the grid
                ' offers.
                gridToDoLists.VirtualItemCount = mvObj
            Else
                gridToDoLists.VirtualItemCount = 0
            End If

            gridToDoLists.CurrentPageIndex = pPageNumber

            ' Passes the grid's page index and a page size of 20, so only the requested page is
            ' fetched.
            f_TodoListDt = gf_GetDataTable(Session("cnGlobal"), mvarStrSQLQuery, pPageNumber, 20, fs_MaxRecords, False)

            gridToDoLists.DataSource = f_TodoListDt
            gridToDoLists.DataBind()
            ' The empty-list message is shown when no rows are bound.
            If gridToDoLists.Items.Count <= 0 Then
                txtMsg.Style.Add("display", "block")
            Else
                txtMsg.Style.Add("display", "none")
            End If
        Catch ex As Exception
            Alert.Show(ex.Message, "alert")
        Finally
            ' Runs even after an exception, so a failed bind with no rows also hides the grid.
            If gridToDoLists.Items.Count > 0 Then
                gridToDoLists.Visible = True
            Else
                gridToDoLists.Visible = False
            End If
        End Try
    End Sub
#End Region
#Region "pnlTB Alignment"
    ''' <summary>
    ''' Runs in every PreRender, after the event handlers have called HideControls. The help topic
    ''' therefore follows the mode being rendered: the grid hidden means the detail topic.
    ''' </summary>
    Private Sub fp_ControlAttributes()
        If gridToDoLists.Style("display") = "none" Then
            cmdHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/to_do_list_-_details.htm',false);return false;")
            lnkHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/to_do_list_-_details.htm',false);return false;")
        Else
            cmdHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/To_Do_List.htm',false);return false;")
            lnkHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/To_Do_List.htm',false);return false;")
        End If
        ' The print buttons do nothing on the client; reports are opened through
        ' lnkPrintToDoEntrType and lnkPrintToDoPriority.
        cmdPrint.Attributes.Add("onclick", "javascript:return false;")
        lnkPrint.Attributes.Add("onclick", "javascript:return false;")
        txtSubject.MaxLength = 255
        txtCompletePercent.MaxLength = 5
        txtCompletePercent.Attributes.Add("onkeyup", "javascript:PercentageValidation(this);")
        txtSelectExisting.Attributes.Add("onclick", "javascript:changeColor(this);")
        ' Reset on every render, so the gray hint text comes back after each postback.
        txtSelectExisting.Text = "Type an existing task name"
        txtSelectExisting.ForeColor = System.Drawing.Color.LightGray
        imgList.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/ListGlow.gif')")
        imgList.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/List.gif')")
        cmdClose.Attributes.Add("onclick", "javascript:window.close()")
        lnkClose.Attributes.Add("onclick", "javascript:window.close()")

        txtMemo.Attributes.Add("onblur", "javascript:CleanString(this)")
    End Sub
#End Region
#Region "Populate Form Fields"
    Private Sub fp_PopulateFormFields(ByVal pDoReset As Boolean, _
                                    Optional ByVal pDoFlood As Boolean = False, _
                                    Optional ByVal pID As String = "", Optional ByVal pExisting As Boolean = False)
        Try
            If pDoReset Then

            End If
            If pDoFlood Then

                Dim ors As OleDbDataReader = Nothing
                Dim ocmd As OleDbCommand = Nothing
                Dim sql, mtxt As String
                sql = String.Empty
                mtxt = String.Empty
                If pID <> "" Then
                    If UCase(CType(Session("gs_DataProvider"), String)) = "SQL" Then
                        sql = "SELECT * FROM ToDoTable WHERE ToDoID = '" & pID.Replace("'", "''") & "';"
                    Else
                        sql = "SELECT * FROM ToDoTable WHERE ToDoID = {guid {" & pID.Replace("'", "''") & "}};"
                    End If
                    ' Uses the connection kept in Session("cnGlobal"). ExecuteReader needs that
                    ' connection already open, and it is not opened here.
                    ocmd = New OleDbCommand(sql, Session("cnGlobal"))
                    Try
                        ors = ocmd.ExecuteReader
                        ' If several rows match, the last one wins. If none match, the form keeps
                        ' its values but still switches to the edit panel.
                        While ors.Read
                            ' Appending "" turns a DBNull column into an empty string.
                            txtSubject.Text = ors.Item("Subject") & ""

                            If pExisting Then
                                dtpStartDate.Text = ""
                                dtpEndDate.Text = ""
                            Else
                                dtpStartDate.Text = ors.Item("StartDate") & ""
                                dtpEndDate.Text = ors.Item("EndDate") & ""
                            End If
                            cmbPriority.SelectedValue = ors.Item("Priority") & ""
                            cmbStatus.SelectedValue = ors.Item("Status") & ""
                            If pExisting Then
                                txtCompletePercent.Text = ""
                            Else
                                txtCompletePercent.Text = ors.Item("PercentComplete") & ""
                            End If
                            If pExisting Then
                                dtpRemindOn.Text = ""
                            Else
                                dtpRemindOn.Text = ors.Item("RemindOn") & ""
                            End If
                            mtxt = ors.Item("Notes") & ""
                            ' An empty Notes value leaves whatever text txtMemo already held.
                            If mtxt.Length > 0 Then
                                txtMemo.Text = CRTF2Text(mtxt)
                            End If
                            If pExisting Then
                                dtpDateCompleted.Text = ""
                            Else
                                dtpDateCompleted.Text = ors.Item("DateCompleted") & ""
                            End If
                            txtAssignedTo.Text = ors.Item("AssignedTo") & ""

                        End While
                        ' fp_PopulateCombos rebinds both lists, so the values just loaded are
                        ' passed back in to stay selected.
                        Call fp_PopulateCombos(cmbPriority.SelectedValue, cmbStatus.SelectedValue, True)
                        Me.HideControls("Hide Grid")
                    Catch ex As Exception
                        Alert.Show(ex.Message, "alert")
                    Finally
                        ' The command and reader are released even after an error. The session
                        ' connection is left open for later use.
                        ocmd.Dispose()
                        ocmd = Nothing
                        sql = Nothing
                        If ors IsNot Nothing Then ors.Close()
                        ors = Nothing
                        mtxt = Nothing
                    End Try
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub
#End Region
#Region "Populate Form Fields Ajax"
    ''' <summary>
    ''' An AJAX page method with no page instance, so it works through HttpContext.Current.Session.
    ''' It returns nothing to the caller. Instead it stores a table of existing tasks in
    ''' Session("TasksGetExisting"), the key the txtSelectExisting script names. Without read rights
    ''' it clears that key and stops.
    ''' </summary>
    <WebMethod()> _
    Public Shared Sub fp_GetExistingTasks(ByVal args As String)
        Dim drNew As DataRow = Nothing

        Dim lstAutoSuggestBox As DataTable
        lstAutoSuggestBox = New DataTable

        Dim strSQLQuery As String = ""

        If HttpContext.Current.Session("giToDo_AllowRead") = False Then
            HttpContext.Current.Session("TasksGetExisting") = Nothing
            Return
        End If

        If UCase(CType(HttpContext.Current.Session("gs_DataProvider"), String)) = "SQL" Then
            ' Each row's ID reads task id " |. " subject " | " priority name " | " owner " | "
            ' assignee. SQL Server uses CASE and coalesce; Access uses nested IIF.
            strSQLQuery = "SELECT ToDoID, CONVERT(VARCHAR(40),ToDoTable.ToDoID) + ' |. '  + coalesce(Subject,'')  + ' | '  + CASE Priority WHEN 0 THEN 'High'  WHEN 1 THEN 'Medium' ELSE 'Low'  End  + ' | '  + coalesce(OwnerID,'')  + ' | '  + coalesce(AssignedTo,'') as ID FROM ToDoTable"
        Else
            strSQLQuery = "SELECT ToDoID, ToDoID & ' |. ' & Subject & ' | ' & IIF(Priority = 0,'High', IIF(Priority = 1,'Medium', 'Low')) & ' | ' & OwnerID & ' | ' & AssignedTo as ID FROM ToDoTable"
        End If

        ' The view name maps to an entry type: General 17, Employees 0, Vendors 1, Clients 2 and
        ' Projects 3. Any other name adds no entry-type filter.
        Select Case args.ToUpper
            Case "GENERAL"
                strSQLQuery = strSQLQuery & " WHERE EntryType=17"
            Case "EMPLOYEES"
                strSQLQuery = strSQLQuery & " WHERE EntryType=0" 'enTables.Employee
            Case "VENDORS"
                strSQLQuery = strSQLQuery & " WHERE EntryType=1" 'enTables.Vendor
            Case "CLIENTS"
                strSQLQuery = strSQLQuery & " WHERE EntryType=2" 'enTables.Client
            Case "PROJECTS"
                strSQLQuery = strSQLQuery & " WHERE EntryType=3" 'enTables.Project
        End Select
        ' The ownership filter joins with AND when an entry-type filter already added WHERE, and
        ' starts its own WHERE otherwise.
        If HttpContext.Current.Session("giToDo_AllowRUDForAllEmpData") = False Then
            strSQLQuery = strSQLQuery & IIf(strSQLQuery.Contains(" WHERE "), " AND", " WHERE") & " (OwnerID = '" & HttpContext.Current.Session("gs_UserID").ToString.Replace("'", "''") & "' OR AssignedTo = '" & HttpContext.Current.Session("gs_UserID").ToString.Replace("'", "''") & "')"
        End If

        ' Priority 0 is High, so the most urgent tasks come first.
        strSQLQuery = strSQLQuery & " Order by Priority;"

        Dim f_ModuleTableGuid As Integer = 2
        Dim f_ModuleID As Integer = 1

        lstAutoSuggestBox = gf_GetDataTable(HttpContext.Current.Session("CnGlobal"), strSQLQuery, 1, 10, HttpContext.Current.Session("MaximumRecords"), True)
        HttpContext.Current.Session("TasksGetExisting") = lstAutoSuggestBox
    End Sub

    ''' <summary>
    ''' Wires the client-side autosuggest. Each box's script names the session key holding its list:
    ''' TasksTableAjax for assignees, TasksGetExisting for existing tasks and SelectedModule_DT for
    ''' linked records. Typing "[" clears the box. Turning off browser autocomplete keeps its
    ''' suggestions from covering the list.
    ''' </summary>
    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        fp_ControlAttributes()
        txtAssignedTo.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItemsExistingTasks(this,event,'TasksTableAjax',true)")
        txtAssignedTo.Attributes.Add("autocomplete", "off")
        txtAssignedTo.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtAssignedTo')")

        txtSelectExisting.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItemsExistingTasks(this,event,'TasksGetExisting',true)")
        txtSelectExisting.Attributes.Add("autocomplete", "off")
        txtSelectExisting.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtSelectExisting')")

        txtTaskOf.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItemsExistingTasks(this,event,'SelectedModule_DT',false)")
        txtTaskOf.Attributes.Add("autocomplete", "off")
        txtTaskOf.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtOldID')")
    End Sub
#End Region
#Region "Remove TODO Record"
    ''' <summary>
    ''' Deletes the task whose id is in args. It first checks the session id, the delete right and,
    ''' for restricted users, that the task is owned by or assigned to them. Each failed check
    ''' returns without any response.
    ''' </summary>
    <WebMethod()> _
    Public Shared Sub fp_DeleteTask(ByVal args As String)
        Dim obj As BQWS_ToDoLists.ToDoLists = Nothing
        Dim llRowsUpdated As Boolean
        If HttpContext.Current.Session("ID") <> HttpContext.Current.Session.SessionID Then Exit Sub
        If obj Is Nothing Then
            If HttpContext.Current.Session("gs_DataProvider").ToString.ToUpper = "SQL" Then
                obj = New BQWS_ToDoLists.ToDoLists(HttpContext.Current.Session("cnGlobal"), BQWS_ToDoLists.DataBaseType.SQL)
            Else
                obj = New BQWS_ToDoLists.ToDoLists(HttpContext.Current.Session("cnGlobal"), BQWS_ToDoLists.DataBaseType.MSAccess)
            End If
        End If

        If HttpContext.Current.Session("giToDo_AllowDelete") = False Then
            Return
        End If
        If HttpContext.Current.Session("giToDo_AllowRUDForAllEmpData") = False Then
            ' Val of an empty or "0" count is 0, so a task the user may not touch, or one that
            ' does not exist, is not deleted.
            If Val(gf_ExecuteQueryScalar("SELECT COUNT(ToDoID) FROM ToDoTable WHERE ToDoID = " & IIf(UCase(CType(HttpContext.Current.Session("gs_DataProvider"), String)) = "SQL", "'" & args.Trim().Replace("'", "''") & "'", "{guid {" & args.Trim().Replace("'", "''") & "}}") & " AND (OwnerID = '" & HttpContext.Current.Session("gs_UserID").ToString.Replace("'", "''") & "' OR AssignedTo = '" & HttpContext.Current.Session("gs_UserID").ToString.Replace("'", "''") & "');", HttpContext.Current.Session("cnGlobal"))) = 0 Then
                Return
            End If
        End If

        llRowsUpdated = obj.DeleteEntry(args.Trim())

    End Sub

#End Region
#Region "Data Grid Events"
    Protected Sub gridToDoLists_ItemDataBound(ByVal sender As System.Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridToDoLists.ItemDataBound
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.EditItem Or e.Item.ItemType = ListItemType.SelectedItem Or e.Item.ItemType = ListItemType.AlternatingItem Then
            CType(e.Item.Cells(10), TableCell).Enabled = Session("giToDo_AllowDelete")

            ' Turns the stored priority code into the same names that fp_PopulateCombos uses.
            If e.Item.Cells(6).Text = "0" Then
                e.Item.Cells(6).Text = "High"
            ElseIf e.Item.Cells(6).Text = "1" Then
                e.Item.Cells(6).Text = "Medium"
            ElseIf e.Item.Cells(6).Text = "2" Then
                e.Item.Cells(6).Text = "Low"
            End If

            CType(e.Item.FindControl("imgDeleteButton"), ImageButton).Attributes.Add("onclick", "javascript: return getRow(this,'" & e.Item.Cells(1).Text & "');")
            If Not Session("giToDo_AllowDelete") Then
                CType(e.Item.FindControl("imgDeleteButton"), ImageButton).Enabled = False
                CType(e.Item.FindControl("imgDeleteButton"), ImageButton).ToolTip = "Delete disabled due to security reason"
            End If
            Dim strEntryType As String = ""
            strEntryType = e.Item.Cells(2).Text
            ' Turns the entry type code into an icon: 0 employee, 1 vendor, 2 client, 3 project
            ' and 17 general. From here on, cell 2 holds this HTML instead of the code.
            If strEntryType = "0" Then e.Item.Cells(2).Text = "<img src=../imagescss/tab_employee.png border=0/>"
            If strEntryType = "1" Then e.Item.Cells(2).Text = "<img src=../imagescss/tab_vendor.png border=0/>"
            If strEntryType = "2" Then e.Item.Cells(2).Text = "<img src=../imagescss/tab_client.png border=0/>"
            If strEntryType = "3" Then e.Item.Cells(2).Text = "<img src=../imagescss/tab_project.png border=0/>"
            If strEntryType = "17" Then e.Item.Cells(2).Text = "<img src=../Images/general.png border=0/>"
        End If
        If e.Item.ItemType = ListItemType.Header Then
            CType(e.Item.Cells(6), TableCell).ToolTip = "Task Priority"
        End If
    End Sub
    ''' <summary>
    ''' Rebinds with the new page index and the current ddViewBy value, then returns to grid mode.
    ''' </summary>
    Protected Sub gridToDoLists_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles gridToDoLists.PageIndexChanged
        Try
            gridToDoLists.CurrentPageIndex = e.NewPageIndex
            fp_BindGrid(False, "", ddViewBy.SelectedItem.Value, "", e.NewPageIndex)
            Call Me.HideControls("Hide Edit Panel")
            Call Me.HideControls("First Load")
        Catch ex As Exception

        End Try
    End Sub
    Protected Sub gridToDoLists_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridToDoLists.PreRender
        Call gp_SpanDataGridFooter(gridToDoLists)
    End Sub
    Protected Sub gridToDoLists_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridToDoLists.SelectedIndexChanged
        cmdUpdate.ToolTip = "Update Existing Task"
        lnkUpdate.ToolTip = "Update Existing Task"
        fp_ImplementToDoSecurities()
        Session("ToDoMode") = "Edit"
        hdnIsExistingTaskGUID.Value = gridToDoLists.SelectedItem.Cells(1).Text
        ViewState("ExistingTaskGuid") = gridToDoLists.SelectedItem.Cells(1).Text
        fp_DetermineEntryType(gridToDoLists.SelectedItem.Cells(2).Text)
        fp_PopulateFormFields(True, True, ViewState("ExistingTaskGuid"))
        Me.HideControls("Hide Grid")
    End Sub
    Private Sub fp_DetermineEntryType(Optional ByVal pEntryImagename As String = "")
        Dim strEntryType As String = ""
        strEntryType = pEntryImagename
        Select Case strEntryType
            Case "<img src=../Images/profile.png border=0/>"

            Case "<img src=../Images/suppliers.png border=0/>"

            Case "<img src=../Images/clients.png border=0/>"

            Case "<img src=../Images/projects.png border=0/>"

            Case "<img src=../Images/general.png border=0/>"

        End Select
    End Sub
#End Region
#Region "Return Button"
    ''' <summary>
    ''' Goes back to the grid and rebinds it with the module kept in ViewState.
    ''' </summary>
    Private Sub fp_Return()
        Me.HideControls("Hide Edit Panel")
        fp_BindGrid(False, "", ViewState("f_ModuleID"))
    End Sub
    Protected Sub cmdReturn_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdReturn.Click
        fp_Return()
    End Sub
    Protected Sub lnkReturn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkReturn.Click
        fp_Return()
    End Sub
#End Region
#Region "Button Events"
#Region "mdlGProc.gf"
    ''' <summary>
    ''' The image and link versions of each button share one routine. Calling HideControls again
    ''' keeps the edit panel shown even when validation failed.
    ''' </summary>
    Protected Sub cmdUpdate_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdUpdate.Click
        fp_UpdateTask()
        Me.HideControls("Hide Grid")
    End Sub
    Protected Sub lnkUpdate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkUpdate.Click
        fp_UpdateTask()
        Me.HideControls("Hide Grid")
    End Sub
    Protected Sub cmdNew_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdNew.Click

        fp_New()
    End Sub
    Protected Sub lnkNew_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkNew.Click
        fp_New()
    End Sub
    Private Sub fp_New()
        Session("ToDoMode") = "New"
        fp_NewTask()
        Me.HideControls("Hide Grid")
        fp_ImplementToDoSecurities()
    End Sub

#End Region
    ''' <summary>
    ''' Registers a client script that calls LogoutNavigator when the page renders.
    ''' </summary>
    Private Sub fp_Close()
        Page.ClientScript.RegisterClientScriptBlock(GetType(ToDo_frmTasks), "Close Window", "<script language=Javascript> LogoutNavigator(); </script>")
    End Sub
    Protected Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClose.Click
        fp_Close()
    End Sub
    Protected Sub lnkClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkClose.Click
        fp_Close()
    End Sub
    ''' <summary>
    ''' Saves the choice per user as "1" or "0"; fp_GetToDoSettings reads it back on the next first
    ''' load. The grid is then rebound from the first page.
    ''' </summary>
    Protected Sub chkActiveOnly_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkActiveOnly.CheckedChanged
        If chkActiveOnly.Checked = True Then
            gf_WriteSettings(Session("cnGlobal"), "SHOW_ACTIVE_TODOs", "1", True, UCase(Session("gs_UserID")))
        Else
            gf_WriteSettings(Session("cnGlobal"), "SHOW_ACTIVE_TODOs", "0", True, UCase(Session("gs_UserID")))
        End If
        fp_BindGrid(False, "", ddViewBy.SelectedItem.Value)
        Me.HideControls("Hide Edit Panel")
        Me.HideControls("First Load")
    End Sub
#Region "sort_Funk"
    ''' <summary>
    ''' Clicking the same column again flips the direction, and a new column starts ascending. For
    ''' example, two clicks on Subject give "Subject ASC" and then "Subject DESC". The ORDER BY is
    ''' appended to the query that fp_BindGrid last saved. If that query is empty, the previous sort
    ''' query is reused. The order applies only to this bind, because fp_BindGrid does not read
    ''' these keys. Errors are swallowed, and the grid view is shown either way.
    ''' </summary>
    Protected Sub gridToDoLists_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles gridToDoLists.SortCommand
        Dim dtTemp = New DataTable
        Try
            Dim strOrderBY As String
            If Session("fs_LastSortField_TODO") = e.SortExpression.ToString() Then
                If Session("fs_LastSortOrder_TODO") = "ASC" Then
                    strOrderBY = e.SortExpression.ToString() + " DESC"
                    Session("fs_LastSortOrder_TODO") = "DESC"
                Else
                    strOrderBY = e.SortExpression.ToString() + " ASC"
                    Session("fs_LastSortOrder_TODO") = "ASC"

                End If
            Else
                strOrderBY = e.SortExpression.ToString() + " ASC"
                Session("fs_LastSortOrder_TODO") = "ASC"
            End If
            Session("fs_LastSortField_TODO") = e.SortExpression.ToString()
            Session("fs_OrderBy_TODO") = "ORDER BY " + strOrderBY
            If Session("SelectQuery").ToString() <> "" Then
                Session("strSortSQL") = Session("SelectQuery") & Session("fs_OrderBy_TODO") & ";"
            End If
            dtTemp = gf_GetDataTable(Session("cnGlobal"), Session("strSortSQL"), gridToDoLists.CurrentPageIndex, 20, Session("MaximumRecords"), False)
            gridToDoLists.DataSource = dtTemp
            gridToDoLists.DataBind()
            Session("fs_LastSortField_TODO") = e.SortExpression.ToString()
            gridToDoLists.SelectedIndex = 0
            ' Stores the chosen order as a per-user setting.
            gf_WriteSettings(Session("cnGlobal"), "GRIDSORTFIELD_TODOTASKS", strOrderBY, True, Session("gs_UserID").ToUpper)
        Catch
        End Try

        Me.HideControls("Hide Edit Panel")
    End Sub

#End Region
    ''' <summary>
    ''' These postbacks keep the edit panel showing rather than falling back to the grid.
    ''' </summary>
    Protected Sub cmbEntryType_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbEntryType.SelectedIndexChanged
        Me.HideControls("Hide Grid")
    End Sub
    Protected Sub txtAssignedTo_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtAssignedTo.TextChanged
        Me.HideControls("Hide Grid")
    End Sub
    Protected Sub txtSelectExisting_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSelectExisting.TextChanged
        Me.HideControls("Hide Grid")
    End Sub

    ''' <summary>
    ''' Opens the report and then restores the view that was showing, read from the panel's display
    ''' style.
    ''' </summary>
    Protected Sub lnkPrintToDoEntrType_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrintToDoEntrType.Click
        gp_OpenReport("To-Do Tasks By Entry Type", Session, Page, True, False)
        If PnlNewTask.Attributes.CssStyle("display") = "block" Then
            Me.HideControls("Hide Grid")
        Else
            Me.HideControls("Hide Edit Panel")
        End If
    End Sub

    Protected Sub lnkPrintToDoPriority_Command(sender As Object, e As System.Web.UI.WebControls.CommandEventArgs) Handles lnkPrintToDoPriority.Command
        gp_OpenReport("To-Do Tasks By Priority", Session, Page, True, False)
        If PnlNewTask.Attributes.CssStyle("display") = "block" Then
            Me.HideControls("Hide Grid")
        Else
            Me.HideControls("Hide Edit Panel")
        End If
    End Sub
#End Region
#Region "Other Functions"

    ''' <summary>
    ''' Settings are stored per upper-cased user id. The saved view-by value defaults to the current
    ''' selection, so the first visit keeps the markup's default.
    ''' </summary>
    Private Sub fp_GetToDoSettings()
        chkActiveOnly.Checked = gf_GetSettings(Session("cnGlobal"), "SHOW_ACTIVE_TODOs", "0", True, Session("gs_UserID").ToUpper)
        ddViewBy.SelectedValue = gf_GetSettings(Session("cnGlobal"), "VIEWBY_MODE_TODO", ddViewBy.SelectedItem.Value, True, Session("gs_UserID").ToUpper)
    End Sub
    ''' <summary>
    ''' ViewState keeps the choice for later binds, for fp_Return and for the entry type in
    ''' fp_UpdateTask. The lookup is rebuilt and the grid rebound, the choice is saved per user, and
    ''' the current view is kept.
    ''' </summary>
    Private Sub ddViewBy_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddViewBy.SelectedIndexChanged
        ViewState("f_ModuleID") = ddViewBy.SelectedItem.Value
        Call fp_FillModuleData()
        fp_BindGrid(False, "", ViewState("f_ModuleID"))
        gf_WriteSettings(Session("cnGlobal"), "VIEWBY_MODE_TODO", ddViewBy.SelectedItem.Value, True, UCase(Session("gs_UserID")))
        If PnlNewTask.Attributes.CssStyle("display") = "block" Then
            Me.HideControls("Hide Grid")
        Else
            Me.HideControls("Hide Edit Panel")
        End If

    End Sub
#End Region
End Class
