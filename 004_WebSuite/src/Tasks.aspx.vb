#Region "Namespace Imports"

Imports System
Imports System.Data
Imports System.Collections.Generic
Imports WebSuite.BQWS_ToDoLists
Imports System.Data.OleDb
Imports System.Web.UI.WebControls
Imports System.Web.HttpContext
Imports System.Drawing
Imports System.Web.UI
Imports System.Web
Imports System.Web.Services
Imports System.Globalization

#End Region

Partial Public Class ProjectCenter_frmprojectcenterTasks
    Inherits System.Web.UI.Page

#Region "Variables"

    ''' <summary>
    ''' Data-access object for saving tasks, created on demand in fp_UpdateTask with the provider
    ''' named in Session("gs_DataProvider"). A page instance lives for one request, so this field
    ''' does not carry over between postbacks.
    ''' </summary>
    Dim obj As ToDoLists

    ''' <summary>
    ''' Starts at 15 but is replaced on every load from the MAX_RECORDS setting, and BindGrid passes
    ''' it to gf_GetDataTable as the record limit.
    ''' </summary>
    Dim fs_MaxRecords As Int32 = 15

    ''' <summary>
    ''' Holds the rows last bound to the grid; BindGrid also copies them into
    ''' Session("f_TodoListDt").
    ''' </summary>
    Dim f_TodoListDt As DataTable = Nothing

#End Region

#Region "Form events"

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The page treats a mismatch between the stored Session("ID") and the current SessionID as
        ' an expired session. Response.End stops the request here, so nothing below it runs.
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If
        ' Page-level access flag, checked before the finer to-do flags read below. A False value
        ' ends the request with the permission message.
        If System.Web.HttpContext.Current.Session("MainSecurity_ToDoTask") = False Then
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End() 'opens security denied message if security denied 
        End If

        gp_AddGlobalClientVar(Me.Page)

        ' Read on every request, postbacks included, so paging and rebinding use the current
        ' setting rather than the field default.
        fs_MaxRecords = gf_GetSettings(Session("cnGlobal"), "MAX_RECORDS", Session("MaximumRecords"), False)
        ' Setup that runs only on the first GET; postbacks rely on view state and the Session
        ' values written here.
        If Not Page.IsPostBack Then
            '' Getting and applying Security that are related to the 'Todo Tasks' Grid-Menu
            fp_GetToDoSecurity()
            ' Must run after fp_GetToDoSecurity, because it reads and acts on the Session flags
            ' that method writes.
            fp_ImplementToDoSecurities()

            ''To get the current Date format that the user uses
            currentDateString.Value = System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat().ShortDatePattern.ToLower()
            ''Convert any 4 digit code in the date (eg. 31/12/2012  to 31/12/12                                                        
            currentDateString.Value = currentDateString.Value.Replace("yyyy", "yy")

            ' Starts the form as Medium priority (value 1) and Active status, and builds the
            ' assignee lookup table in Session.
            fp_PopulateCombos(1, "Active", False)
            fp_ControlAttributes()
            fp_getDetailsInGrid()
            ' "Hide Edit Panel" shows the grid; "First Load" then hides the Clone buttons, which
            ' no task has been loaded for yet.
            HideControls("Hide Edit Panel")
            HideControls("First Load")
        End If

        'Added this condition to handle the situation when #If EnableSimpleQuickFilters= 1 Then is Enabled in the aspx page
        If Request.Item(postEventSourceID) IsNot Nothing Then
            ' A postback raised by the existing-task box loads the chosen task as a template:
            ' pExisting True clears its dates, percent, reminder and completion date. The hidden
            ' GUID is then reset so that saving inserts a new task instead of overwriting the
            ' source.
            If Request.Item(postEventSourceID).StartsWith("txtSelectExisting") Then
                fp_PopulateFormFields(True, True, hdnCloneFromGuid.Value, True)
                'To set that current session is not working with an existing task
                hdnIsExistingTaskGUID.Value = Guid.Empty.ToString()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sets the page title from a Session custom label chosen by entry type; the string argument is
    ''' compared with numbers through VB conversion. For example, "2" uses the client label, and
    ''' values outside 0 to 3 (such as 17) leave the title as it was.
    ''' </summary>
    Private Sub fp_SetFormTitleCustomlabels(ByVal pEntrytype As String)
        If pEntrytype = 2 Then
            Title = Session("Client_CustomLabel") & " Tasks"
        ElseIf pEntrytype = 0 Then
            Title = Session("gs_Employee_CusLabels_0") & " Tasks"
        ElseIf pEntrytype = 1 Then
            Title = Session("VNDRCustonLabel") & " Tasks"
        ElseIf pEntrytype = 3 Then
            Title = Session("gs_Project_CusLabels_0") & " Tasks"
        End If
    End Sub

    ''' <summary>
    ''' Turns the pipe-separated security string into five Session flags, in this order: read, add,
    ''' update, delete, and rights over other users' tasks. Each flag starts as allowed, and only a
    ''' "0" in its slot clears it.
    ''' </summary>
    Private Sub fp_GetToDoSecurity()
        Dim liSecCnt As Int16
        Dim lsSecuritySet As String
        Dim liCounter As Int16 = 0
        ' Five slots, one for each flag, indexed 0 to 4.
        Dim lbyRetValue(4) As Byte

        'Default permission
        Session("giToDo_AllowRead") = True
        Session("giToDo_AllowAddNew") = True
        Session("giToDo_AllowUpdate") = True
        Session("giToDo_AllowDelete") = True
        Session("giToDo_AllowRUDForAllEmpData") = True

        ' Every slot defaults to 1 (allowed), so a short or missing security string leaves those
        ' permissions granted.
        For liSecCnt = 0 To 4
            lbyRetValue(liSecCnt) = "1"
        Next liSecCnt

        ' Passes the fixed id 55 together with the current user and connection as they stand.
        lsSecuritySet = gf_GetSecuritySettings(55, Session("gs_UserID"), Session("cnGlobal"), True)
        ' Empty fields between pipes become "1" (allowed). Replace skips overlapping matches, so
        ' one pass over "|||" gives "|1||" and a second pass gives "|1|1|"; the three passes fill
        ' runs of adjacent empty fields.
        lsSecuritySet = lsSecuritySet.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
        ' Reads every second character, so flags are expected to be single characters with a
        ' single separator. For example, "1|0|1|1|0" is read at positions 0, 2, 4, 6 and 8.
        For liSecCnt = 0 To Len(Trim(lsSecuritySet)) - 1 Step 2
            ' A character that cannot convert to Byte, or a sixth or later flag past index 4,
            ' throws here and is ignored, leaving that slot at its default.
            Try
                lbyRetValue(liCounter) = lsSecuritySet.Substring(liSecCnt, 1)
            Catch
            End Try
            liCounter = liCounter + 1
        Next liSecCnt

        ' Flags are cleared only when security is on and the user is not SUPERVISOR; in every
        ' other case the defaults set above stay True.
        If Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
            If lbyRetValue(0) = 0 Then
                Session("giToDo_AllowRead") = False
            End If
            If lbyRetValue(1) = 0 Then
                Session("giToDo_AllowAddNew") = False
            End If
            If lbyRetValue(2) = 0 Then
                Session("giToDo_AllowUpdate") = False
            End If
            If lbyRetValue(3) = 0 Then
                Session("giToDo_AllowDelete") = False
            End If
            If lbyRetValue(4) = 0 Then
                Session("giToDo_AllowRUDForAllEmpData") = False
            End If
        End If

    End Sub

    ''' <summary>
    ''' Applies the Session flags to the page: SUPERVISOR gets every right, a user without read
    ''' access is stopped, and the add and update buttons are disabled as needed. The delete flag
    ''' takes effect per grid row in gridToDoLists_ItemDataBound and again in fp_DeleteTask.
    ''' </summary>
    Private Sub fp_ImplementToDoSecurities()
        If Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper = "SUPERVISOR" Then
            Session("giToDo_AllowRead") = True
            Session("giToDo_AllowAddNew") = True
            Session("giToDo_AllowUpdate") = True
            Session("giToDo_AllowDelete") = True
            Session("giToDo_AllowRUDForAllEmpData") = True
        End If

        If Session("giToDo_AllowRead") = False Then
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End() 'opens security denied message if security denied 
        End If

        ' Cloning creates a new task, so it is tied to the add right along with New.
        If Session("giToDo_AllowAddNew") = False Then
            cmdNew.Enabled = False
            lnkNew.Enabled = False
            cmdClone.Enabled = False
            lnkClone.Enabled = False
        End If
        If Session("giToDo_AllowUpdate") = False Then
            cmdUpdate.Enabled = False
            lnkUpdate.Enabled = False
        End If

        If Session("giToDo_AllowRUDForAllEmpData") = False Then
            Session("giToDo_AllowRUDForAllEmpData") = False
        Else
            Session("giToDo_AllowRUDForAllEmpData") = True
        End If

    End Sub

    ''' <summary>
    ''' Switches between the grid view and the edit panel. Modes are compared after trimming and
    ''' upper-casing, so "hide grid" also matches, and an unknown mode does nothing.
    ''' </summary>
    Sub HideControls(Optional ByVal pMode As String = "Hide Grid")
        Select Case pMode.Trim.ToUpper
            'To enable/disable edit controls in edit mode(For edit form)
            Case "Hide Edit Panel".Trim.ToUpper
                ' Edit panel hidden and grid shown; Update and Return are hidden, while Close and
                ' the active-only filter are shown.
                PnlNewTask.Style.Add("display", "none")
                PnlNewTask.Style.Add("top", "55px")
                PnlNewTask.Style.Add("display", "none")
                gridToDoLists.Style.Add("display", "block")
                cmdUpdate.Visible = False
                lnkUpdate.Visible = False
                cmdClose.Visible = True
                lnkClose.Visible = True
                cmdReturn.Visible = False
                lnkReturn.Visible = False
                chkActiveOnly.Visible = True
                'To enable/disable edit controls in edit mode(For edit form)
            Case "Hide Grid".Trim.ToUpper
                ' Edit panel shown and grid hidden; this is the mode used while creating or
                ' editing a task.
                PnlNewTask.Style.Add("display", "block")
                PnlNewTask.Style.Add("top", "55px")
                PnlNewTask.Style.Add("display", "block")
                gridToDoLists.Style.Add("display", "none")
                chkActiveOnly.Visible = False
                If Session("ToDoMode") = "New" Then
                    cmdClone.Visible = False
                    lnkClone.Visible = False
                ElseIf Session("ToDoMode") = "Edit" Then
                    cmdClone.Visible = True
                    lnkClone.Visible = True
                End If
                cmdUpdate.Visible = True
                lnkUpdate.Visible = True
                cmdClose.Visible = False
                lnkClose.Visible = False
                cmdReturn.Visible = True
                lnkReturn.Visible = True
            ' Hides only the Clone buttons. Callers use it after "Hide Edit Panel" whenever the
            ' grid is rebound.
            Case "First Load".Trim.ToUpper
                cmdClone.Visible = False
                lnkClone.Visible = False
        End Select
    End Sub

    Private Sub fp_UpdateTask()
        ''Validations
        If txtSubject.Text.Trim = "" Then  'If textbox has no text in it...
            Alert.Show("Description is a required field", "alert")
            txtSubject.Focus()
            Return
        ElseIf txtAssignedTo.Text.Trim = "" Then  'If textbox has no text in it...
            Alert.Show("Assigned To is a required field", "alert")
            txtAssignedTo.Focus()
            Return
        ElseIf cmbPriority.Text.Trim = "" Then  'If textbox has no text in it...
            Alert.Show("Priority is a required field", "alert")
            cmbPriority.Focus()
            Return
        ElseIf cmbStatus.Text.Trim = "" Then  'If textbox has no text in it...
            Alert.Show("Status is a required field", "alert")
            cmbStatus.Focus()
            Return
        End If

        ' Any provider value other than "SQL" selects the MS Access data type.
        If obj Is Nothing Then
            If Session("gs_DataProvider").ToString.ToUpper = "SQL" Then
                obj = New ToDoLists(Session("cnGlobal"), DataBaseType.SQL)
            Else
                obj = New ToDoLists(Session("cnGlobal"), DataBaseType.MSAccess)
            End If
        End If

        ' Entry type order: Session("EntryType") is set when the page was opened for a linked
        ' record, and EditEntryType is set when a grid row was selected. If neither is set, the
        ' type defaults to 17.
        If Not Session("EntryType") Is Nothing Then
            obj.EntryType = Session("EntryType")
        Else

            If Not Session("EditEntryType") Is Nothing Then
                obj.EntryType = Session("EditEntryType")
            Else
                'Set the EntryType to Gerneral from the case gridToDoLists_SelectedIndexChanged
                'As a deafult EntryType is set to Gerneral
                obj.EntryType = 17
            End If
        End If

        ' A task added from a record's list belongs to that record (the list shows its tasks by LinkedRecordID).
        If Request.QueryString("pParticularLinkedRecordID") <> "" Then obj.LinkedRecordID = Request.QueryString("pParticularLinkedRecordID")

        obj.Subject = txtSubject.Text

        ' An empty date box saves Nothing; otherwise CDate parses the text with the current
        ' culture, the same format the page publishes in currentDateString.
        If dtpStartDate.Text = "" Then
            obj.StartDate = Nothing
        Else
            obj.StartDate = CDate(dtpStartDate.Text)
        End If

        If dtpEndDate.Text = "" Then
            obj.EndDate = Nothing
        Else
            obj.EndDate = CDate(dtpEndDate.Text)
        End If


        obj.Priority = cmbPriority.SelectedValue
        obj.Status = cmbStatus.Text
        ' An empty percent box saves 0.
        obj.PercentComplete = IIf(txtCompletePercent.Text.Trim = "", 0, txtCompletePercent.Text)

        If dtpRemindOn.Text = "" Then
            obj.RemindOn = Nothing
        Else
            obj.RemindOn = CDate(dtpRemindOn.Text)
        End If


        obj.OwnerID = Session("gs_UserID").ToString

        obj.Notes = txtMemo.Text

        If dtpDateCompleted.Text = "" Then
            obj.DateCompleted = Nothing
        Else
            obj.DateCompleted = CDate(dtpDateCompleted.Text)
        End If


        obj.AssignedTo = txtAssignedTo.Text

        ' Last-updated time is the current UTC time in ISO form. For Access it is wrapped in # so
        ' it forms a date literal.
        If UCase(Session("gs_DataProvider")) = "SQL" Then
            obj.LastUpdated = gf_ConvertDateToISOFormat(TimeZone.CurrentTimeZone.ToUniversalTime(Now))
        Else
            obj.LastUpdated = "#" & gf_ConvertDateToISOFormat(TimeZone.CurrentTimeZone.ToUniversalTime(Now)) & "#"
        End If


        Dim lbAns As Boolean = True
        Dim lsAnstxt As String = ""

        ' A new task carries an empty GUID in the hidden field. When CheckExisting reports that
        ' GUID as not existing, a fresh GUID is generated and the task is inserted under it, so
        ' later saves in this session update the same row.
        If obj.CheckExisting(hdnIsExistingTaskGUID.Value) = False Then
            'If condition to create a new  guid when the task is a new one 
            hdnIsExistingTaskGUID.Value = System.Guid.NewGuid().ToString
            lbAns = obj.InsertNewEntry(hdnIsExistingTaskGUID.Value)
            If lbAns = False Then
                ' After a failed insert the GUID goes back to empty, so the next save tries an
                ' insert again instead of updating a row that does not exist.
                hdnIsExistingTaskGUID.Value = Guid.Empty.ToString()
            Else
                'To send Notifications and Emails
                fp_SendNotificationsAndEmails()

                lsAnstxt = "Entry saved successfully."

            End If
            ' The form now counts as editing, so the Clone buttons show when "Hide Grid" runs.
            Session("ToDoMode") = "Edit"
        Else
            lbAns = obj.SaveRecord(hdnIsExistingTaskGUID.Value)
            If lbAns = True Then
                lsAnstxt = "Entry updated successfully."
            End If
        End If

        If lbAns = True Then
            ' The confirmation script is registered only on success, with the message text placed
            ' inside a JavaScript string.
            Page.ClientScript.RegisterClientScriptBlock(GetType(ToDo_frmTasks), "Confirmation Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('" & lsAnstxt & "','MID'); </script>")
        End If

        HideControls("Hide Grid")

    End Sub

    ''' <summary>
    ''' Tells the assigned employee about a new task. Both steps depend on a per-user setting whose
    ''' key starts with the upper-cased user ID; for example, user "jsmith" reads
    ''' "JSMITH_NOTIFY_TODO_VIA_EMAIL".
    ''' </summary>
    Private Sub fp_SendNotificationsAndEmails()

        Dim lsSMTPOutEmailAdd As String
        lsSMTPOutEmailAdd = gf_GetSettings(Session("cnGlobal"), "smtpOutGoingEmailAdd", "", False)

        Dim lsEmpEmail As String
        Dim lbSendEmail As Object

        If gf_GetSettings(Session("cnGlobal"), Session("gs_UserID").Trim.ToUpper & "_NOTIFY_TODO_VIA_EMAIL") = True Then
            ' Looks up the assignee's address by the EmployeeID typed in Assigned To, with single
            ' quotes doubled.
            lsEmpEmail = gf_ExecuteQueryScalar("SELECT EmpEmail FROM Employee WHERE EmployeeID = '" & txtAssignedTo.Text.Trim.Replace("'", "''") & "';", Session("cnGlobal"))

            ' With no address on file, the email is skipped, but the internal message below can
            ' still be sent.
            If lsEmpEmail <> "" Then
                lbSendEmail = gf_SendEmail(lsEmpEmail, "", lsSMTPOutEmailAdd, Session("gs_UserID") & " has assigned a new ToDo task to you", Session("gs_UserID") & " has assigned " & txtSubject.Text.Trim & " task to you")
            End If

            ' This sits inside the email-setting branch, so the internal message is sent only when
            ' email notification is on and this second setting is not "1".
            If gf_GetSettings(Session("cnGlobal"), Session("gs_UserID").ToString.ToUpper.Trim + "_SEND_BQMESSAGES_FOR_NOTIFICATIONS") <> "1" Then
                gf_SendMessage(Session("gs_UserID") & " has assigned " & txtSubject.Text.Trim & " task to you", txtAssignedTo.Text.Trim.Trim, Session("gs_UserID"))
            End If
        End If

    End Sub

    ''' <summary>
    ''' Resets the edit form for a new task: both dates default to today, priority and status return
    ''' to Medium and Active, and the empty hidden GUID makes the next save an insert.
    ''' </summary>
    Private Sub fp_NewTask()
        ''Clear all fields
        txtSubject.Text = ""
        txtAssignedTo.Text = ""
        txtCompletePercent.Text = ""
        txtMemo.Text = ""

        dtpStartDate.Text = Now.Date
        dtpEndDate.Text = Now.Date
        dtpDateCompleted.Text = ""
        dtpRemindOn.Text = ""
        fp_PopulateCombos(1, "Active", False)
        'To set that current session is not working with an existing task
        hdnIsExistingTaskGUID.Value = Guid.Empty.ToString()

    End Sub

    ''' <summary>
    ''' Fills the priority and status lists and builds the assignee lookup data. The priority values
    ''' 0 High, 1 Medium and 2 Low match the mapping in gridToDoLists_ItemDataBound and the CASE
    ''' expression in fp_GetExistingTasks. Any exception is swallowed, which can leave the lists
    ''' partly filled.
    ''' </summary>
    Private Sub fp_PopulateCombos(Optional ByVal pPriority As Integer = 1, Optional ByVal pStatus As String = "Active", Optional ByVal pReadNone As Boolean = False)

        Try
            Dim lcDataTable As DataTable 'DataTable
            Dim lcDatarow As DataRow

            ''Priority
            lcDataTable = New DataTable 'DataTable
            lcDatarow = lcDataTable.NewRow()
            lcDataTable.Columns.Add("Name", GetType(String))
            lcDataTable.Columns.Add("Value", GetType(Double))

            lcDatarow.Item("Name") = "High"
            lcDatarow.Item("Value") = 0
            lcDataTable.Rows.Add(lcDatarow)

            lcDatarow = lcDataTable.NewRow()
            lcDatarow.Item("Name") = "Medium"
            lcDatarow.Item("Value") = 1
            lcDataTable.Rows.Add(lcDatarow)

            lcDatarow = lcDataTable.NewRow()
            lcDatarow.Item("Name") = "Low"
            lcDatarow.Item("Value") = 2
            lcDataTable.Rows.Add(lcDatarow)


            cmbPriority.DataSource = lcDataTable
            ViewState("priorityDataTable") = lcDataTable
            cmbPriority.DataBind()

            ' The integer is matched against the list values as text, so 1 selects "Medium".
            cmbPriority.SelectedValue = pPriority

            ''Status
            Dim StatusValues() As String = {"Active", "Inactive", "Hold", "Complete", "Incomplete"}

            cmbStatus.DataSource = StatusValues
            cmbStatus.DataBind()

            ' Setting a value that is not among the five statuses raises an exception, which the
            ' outer Catch swallows.
            cmbStatus.SelectedValue = pStatus

            Dim lcDTab As New DataTable 'DataTable
            Dim lsSQL As String = ""

            If UCase(Session("gs_DataProvider")) = "SQL" Then
                ' Builds "ID |. Last |. First |. MI |. Title" strings for the assignee
                ' autocomplete. On SQL Server, coalesce stops a null part from nulling the whole
                ' string. On Access, the & operator already treats Null as empty.
                lsSQL = "SELECT  EmployeeID + ' |. ' + coalesce(EmpLName,'') + ' |. '  + coalesce(EmpFName,'') + ' |. ' + coalesce(EmpMI,'') + ' |. ' +  coalesce(EmpTitle,'') as ID, IsSub FROM Employee WHERE  Status='Active' Order by EmployeeID;"
            Else
                lsSQL = "SELECT  EmployeeID & "" |. "" & EmpLName & "" |. ""  & EmpFName & "" |. "" & EmpMI & "" |. "" &  EmpTitle as ID, IsSub FROM Employee WHERE  Status='Active' Order by EmployeeID;"
            End If
            Dim lsTextBoxID As Int32 = 2 'Project
            Dim lsReturnValue As Int32 = 1 'Project
            lcDTab = gf_GetDataTable(Session("CnGlobal"), lsSQL, 1, 10, Session("MaximumRecords"), True)
            lcDatarow = lcDTab.NewRow()
            ' SUPERVISOR is inserted first so it can be assigned even though it has no Employee
            ' row.
            lcDatarow("ID") = "SUPERVISOR |. Built-In  |. Account |.  |. "
            lcDTab.Rows.InsertAt(lcDatarow, 0)

            ' The client-side autocomplete reads this table through the 'TasksTableAjax' key set
            ' on txtAssignedTo in Page_PreRender.
            Session("TasksTableAjax") = lcDTab

            ' Opens the employee list window, which writes the picked value back into
            ' txtAssignedTo.
            imgList.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=" & lsTextBoxID & "&ReqObj=" & lsReturnValue & "&reqtextbxName=txtAssignedTo&flts=True&ShowSupervisor=True','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();")


        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' When the page is opened for one record (pParticularLinkedRecordID in the query string),
    ''' stores that record's EntryType in Session for fp_UpdateTask, sets the title and shows only
    ''' that record's tasks; otherwise it shows all tasks. Errors are swallowed.
    ''' </summary>
    Private Sub fp_getDetailsInGrid()
        Try
            If Request.QueryString("pParticularLinkedRecordID") <> "" Then
                Dim pParticularLinkedRecordID As String = Request.QueryString("pParticularLinkedRecordID").ToString
                Dim pEntryType As String = Request.QueryString("EntryType").ToString
                Session("EntryType") = pEntryType
                fp_SetFormTitleCustomlabels(pEntryType)
                BindGrid(False, "", pEntryType, pParticularLinkedRecordID)
            Else
                BindGrid(False, , enTables.All, "")
            End If

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Builds the filtered query, sets the total row count the pager needs, then loads one 20-row
    ''' page into the grid. A schema-only call returns the columns with no rows.
    ''' </summary>
    Private Sub BindGrid(Optional ByVal pbSchemaOnly As Boolean = False, Optional ByVal pToDoID As String = "", Optional ByVal pModuleID As enTables = enTables.All, Optional ByVal pParticularLinkedRecordID As String = "", Optional ByVal pPageNumber As Int32 = 0)
        Try

            Dim lsSQL As String
            Dim losData As Object

            lsSQL = "SELECT * FROM ToDoTable "

            ''= Condition for filtering the data
            If pbSchemaOnly = False Then
                ' "1=1" lets every later filter start with AND.
                lsSQL = lsSQL & " WHERE 1=1 "

                If chkActiveOnly.Checked = True Then
                    lsSQL = lsSQL & " AND Status = 'Active' "
                End If

                ' Users without rights over all data see only tasks they own or are assigned.
                If Session("giToDo_AllowRUDForAllEmpData") = False Then
                    lsSQL = lsSQL & " AND (OwnerID = '" & Session("gs_UserID").ToString.Replace("'", "''") & "' OR AssignedTo = '" & Session("gs_UserID").ToString.Replace("'", "''") & "')"
                End If


                If pToDoID <> "" Then
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        ' GUID literal for SQL Server in quotes and braces; for Access, the {guid
                        ' {...}} form.
                        lsSQL = lsSQL & " AND ToDoID = '{" & pToDoID.Replace("'", "''") & "}'"
                    Else
                        lsSQL = lsSQL & " AND ToDoID = {guid {" & pToDoID & "}}"
                    End If
                Else
                    ' The linked-record filter applies only when no single task ID was given, and
                    ' the entry type is added only when it is not enTables.All.
                    If pParticularLinkedRecordID <> "" Then
                        lsSQL = lsSQL & " AND LinkedRecordID = '" & pParticularLinkedRecordID.Replace("'", "''") & "' "
                        If pModuleID <> enTables.All Then
                            lsSQL = lsSQL & " AND EntryType = " & pModuleID & " "
                        End If
                    End If

                End If
            Else
                ' "1=2" matches no rows but still returns the column layout.
                lsSQL = lsSQL & " WHERE 1=2 "
            End If

            lsSQL = lsSQL & ";"

            ''= Set Virtual item count. If the last item deleted in a page we again need 1 page before that
            losData = gf_ExecuteQueryScalar("SELECT COUNT(ToDoID)" & lsSQL.Substring("SELECT *".Length), Session("cnGlobal"))

            ' An empty scalar result counts as zero rows.
            If losData <> "" Then
                gridToDoLists.VirtualItemCount = losData
            Else
                gridToDoLists.VirtualItemCount = 0
            End If

            gridToDoLists.CurrentPageIndex = pPageNumber

            ' Page size is 20, with fs_MaxRecords as the record limit.
            f_TodoListDt = gf_GetDataTable(Session("cnGlobal"), lsSQL, pPageNumber, 20, fs_MaxRecords, False)
            Session("f_TodoListDt") = f_TodoListDt
            gridToDoLists.DataSource = f_TodoListDt
            gridToDoLists.DataBind()


            ' With no rows, the empty-list message is shown instead of the grid.
            If gridToDoLists.Items.Count <= 0 Then
                txtMsg.Style.Add("display", "block")

            Else
                txtMsg.Style.Add("display", "none")
            End If

        Catch ex As Exception
            txtMsg.Style.Add("display", "none")
            Alert.Show("Unable to load the task list.", "alert")
        Finally


            ' Runs on success and failure alike, hiding the grid whenever it has no rows.
            If gridToDoLists.Items.Count > 0 Then
                gridToDoLists.Visible = True
            Else
                gridToDoLists.Visible = False
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Wires client-side behaviour once on first load. The help and print handlers return false so
    ''' those buttons do not post back, and the existing-task box starts with gray hint text that
    ''' changeColor handles on click.
    ''' </summary>
    Private Sub fp_ControlAttributes()
        cmdHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/to_do_tasks.htm',false);return false;")
        lnkHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/to_do_tasks.htm',false);return false;")

        cmdPrint.Attributes.Add("onclick", "javascript:return false;")
        lnkPrint.Attributes.Add("onclick", "javascript:return false;")

        txtSubject.MaxLength = 255
        txtCompletePercent.MaxLength = 5

        txtCompletePercent.Attributes.Add("onkeyup", "javascript:PercentageValidation(this);")

        txtSelectExisting.Attributes.Add("onclick", "javascript:changeColor(this);")
        txtSelectExisting.Text = "Type an existing task name"
        txtSelectExisting.ForeColor = Color.LightGray
        imgList.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/ListGlow.gif')")
        imgList.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/List.gif')")

        cmdClose.Attributes.Add("onclick", "javascript:window.close()")
        lnkClose.Attributes.Add("onclick", "javascript:window.close()")
        txtMemo.Attributes.Add("onblur", "javascript:CleanStringMemoNotes(this)")

    End Sub

    ''' <summary>
    ''' With pDoFlood, loads task pID into the edit form and switches to the panel. With pExisting,
    ''' only subject, priority, status, notes and assignee are copied, so the task acts as a
    ''' template. Load errors reset the form to a blank new task.
    ''' </summary>
    Private Sub fp_PopulateFormFields(ByVal pDoReset As Boolean, Optional ByVal pDoFlood As Boolean = False, Optional ByVal pID As String = "", Optional ByVal pExisting As Boolean = False)

        Try

            If pDoReset Then

            End If

            If pDoFlood Then

                Dim cmd As OleDbCommand
                Dim dr As OleDbDataReader = Nothing

                cmd = Nothing
                Dim strSQL As String = String.Empty
                Dim pNotes As String = String.Empty

                If pID <> "" Then
                    If UCase(CType(Session("gs_DataProvider"), String)) = "SQL" Then
                        strSQL = "SELECT * FROM ToDoTable WHERE ToDoID = '" & pID.Replace("'", "''") & "';"
                    Else
                        strSQL = "SELECT * FROM ToDoTable WHERE ToDoID = {guid {" & pID.Replace("'", "''") & "}};"
                    End If
                    cmd = New OleDbCommand(strSQL, Session("cnGlobal"))

                    Try
                        dr = cmd.ExecuteReader()

                        ' With several matching rows, the last row's values remain.
                        While dr.Read
                            ' Appending "" turns DBNull into an empty string before assignment.
                            txtSubject.Text = dr("Subject") & ""

                            If pExisting Then
                                dtpStartDate.Text = ""
                                dtpEndDate.Text = ""
                            Else
                                dtpStartDate.Text = dr("StartDate") & ""
                                dtpEndDate.Text = dr("EndDate") & ""
                            End If

                            cmbPriority.SelectedValue = dr("Priority") & ""
                            cmbStatus.SelectedValue = dr("Status") & ""

                            If pExisting Then
                                txtCompletePercent.Text = ""

                            Else
                                txtCompletePercent.Text = dr("PercentComplete") & ""
                            End If

                            If pExisting Then
                                dtpRemindOn.Text = ""

                            Else
                                dtpRemindOn.Text = dr("RemindOn") & ""
                            End If

                            ' Notes pass through mdlGProc.CRTF2Text before display. Empty notes
                            ' leave the memo box as it was, without clearing it.
                            pNotes = dr("Notes") & ""
                            If pNotes.Length > 0 Then
                                txtMemo.Text = mdlGProc.CRTF2Text(pNotes)
                            End If

                            If pExisting Then
                                dtpDateCompleted.Text = ""

                            Else
                                dtpDateCompleted.Text = dr("DateCompleted") & ""
                            End If

                            txtAssignedTo.Text = dr("AssignedTo") & ""
                            '-----------------------------------------------------

                        End While

                        ' Rebuilding the lists clears their selections, so the values just loaded
                        ' are passed back in to be selected again.
                        fp_PopulateCombos(cmbPriority.SelectedValue, cmbStatus.SelectedValue, True) 'READONLY
                        HideControls("Hide Grid")

                    Catch ex As Exception
                        ' Any read failure resets the form to a blank new task and reports it.
                        fp_NewTask()
                        Alert.Show("Unable to load the selected task.", "alert")
                    Finally
                        cmd.Dispose()
                        cmd = Nothing

                        strSQL = Nothing
                        If dr IsNot Nothing Then
                            dr.Close()
                        End If
                        dr = Nothing

                        pNotes = Nothing

                    End Try
                End If

            End If

        Catch
        End Try

    End Sub

    ''' <summary>
    ''' Page method called from client script. It has no page instance, so it uses
    ''' HttpContext.Current and returns its rows by placing them in Session("TasksGetExisting"), not
    ''' as a return value. Each row's ID text is "guid |. subject | priority | owner | assignee".
    ''' </summary>
    <WebMethod()>
    Public Shared Sub fp_GetExistingTasks(ByVal args As String)

        Dim dr As DataRow = Nothing
        Dim dt As New DataTable 'DataTable
        Dim lsSql As String = ""
        Dim lsTextBoxID As Int32
        Dim lsReturnValue As Int32

        ' Without read access, the list is cleared and nothing is queried.
        If Current.Session("giToDo_AllowRead") = False Then
            Current.Session("TasksGetExisting") = Nothing
            Return
        End If

        If UCase(Current.Session("gs_DataProvider")) = "SQL" Then
            lsSql = "SELECT ToDoID, CONVERT(VARCHAR(40),ToDoTable.ToDoID) + ' |. '  + coalesce(Subject,'')  + ' | '  + CASE Priority WHEN 0 THEN 'High'  WHEN 1 THEN 'Medium' ELSE 'Low'  End  + ' | '  + coalesce(OwnerID,'')  + ' | '  + coalesce(AssignedTo,'') as ID FROM ToDoTable"

        Else
            lsSql = "SELECT ToDoID, ToDoID & ' |. ' & Subject & ' | ' & IIF(Priority = 0,'High', IIF(Priority = 1,'Medium', 'Low')) & ' | ' & OwnerID & ' | ' & AssignedTo as ID FROM ToDoTable"

        End If

        ' args picks the entry-type filter: GENERAL 17, EMPLOYEES 0, VENDORS 1, CLIENTS 2,
        ' PROJECTS 3. Any other value adds no filter and lists every type.
        Select Case args.ToUpper
            Case "GENERAL"
                lsSql = lsSql & " WHERE EntryType=17"
            Case "EMPLOYEES"
                lsSql = lsSql & " WHERE EntryType=0"
            Case "VENDORS"
                lsSql = lsSql & " WHERE EntryType=1"
            Case "CLIENTS"
                lsSql = lsSql & " WHERE EntryType=2"
            Case "PROJECTS"
                lsSql = lsSql & " WHERE EntryType=3"
        End Select
        If Current.Session("giToDo_AllowRUDForAllEmpData") = False Then
            ' Adds the ownership filter with AND when an entry-type WHERE is already present,
            ' otherwise with WHERE.
            lsSql = lsSql & IIf(lsSql.Contains(" WHERE "), " AND", " WHERE") & " (OwnerID = '" & Current.Session("gs_UserID").ToString.Replace("'", "''") & "' OR AssignedTo = '" & Current.Session("gs_UserID").ToString.Replace("'", "''") & "')"
        End If
        lsSql = lsSql + " Order by Priority;"
        lsTextBoxID = 2 'Project
        lsReturnValue = 1 'Project
        dt = gf_GetDataTable(Current.Session("CnGlobal"), lsSql, 1, 10, Current.Session("MaximumRecords"), True)
        ' Clears the row-based entry type, so a task saved from this pick falls back to
        ' Session("EntryType") or 17 in fp_UpdateTask.
        Current.Session("EditEntryType") = Nothing

        Current.Session("TasksGetExisting") = dt
    End Sub

    ''' <summary>
    ''' Re-adds the autocomplete handlers on every request. Typing "[" empties the box, each key
    ''' press queries the Session table named in the call, and leaving the box hides the match list.
    ''' </summary>
    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender

        txtAssignedTo.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItemsExistingTasks(this,event,'TasksTableAjax',true)")
        txtAssignedTo.Attributes.Add("autocomplete", "off")
        txtAssignedTo.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtAssignedTo')")

        txtSelectExisting.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItemsExistingTasks(this,event,'TasksGetExisting',true)")
        txtSelectExisting.Attributes.Add("autocomplete", "off")
        txtSelectExisting.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtSelectExisting')")

    End Sub

    ''' <summary>
    ''' Page method that deletes one task by its GUID string. It returns quietly when the user lacks
    ''' the delete right, or, when limited to their own data, when the task is neither owned by nor
    ''' assigned to them.
    ''' </summary>
    <WebMethod()>
    Public Shared Sub fp_DeleteTask(ByVal args As String)
        Dim obj As ToDoLists = Nothing

        If obj Is Nothing Then
            If Current.Session("gs_DataProvider").ToString.ToUpper = "SQL" Then
                obj = New ToDoLists(Current.Session("cnGlobal"), DataBaseType.SQL)
            Else
                obj = New ToDoLists(Current.Session("cnGlobal"), DataBaseType.MSAccess)
            End If
        End If

        If Current.Session("giToDo_AllowDelete") = False Then
            Return
        End If
        If Current.Session("giToDo_AllowRUDForAllEmpData") = False Then
            ' Val of the count result is 0 when no row matches the GUID and user, which ends the
            ' call without deleting.
            If Val(gf_ExecuteQueryScalar("SELECT COUNT(ToDoID) FROM ToDoTable WHERE ToDoID = " & IIf(UCase(CType(Current.Session("gs_DataProvider"), String)) = "SQL", "'" & args.Trim().Replace("'", "''") & "'", "{guid {" & args.Trim().Replace("'", "''") & "}}") & " AND (OwnerID = '" & Current.Session("gs_UserID").ToString.Replace("'", "''") & "' OR AssignedTo = '" & Current.Session("gs_UserID").ToString.Replace("'", "''") & "');", Current.Session("cnGlobal"))) = 0 Then
                Return
            End If
        End If

        Dim lb As Boolean = obj.DeleteEntry(args.Trim())
    End Sub

    Protected Sub gridToDoLists_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridToDoLists.ItemDataBound
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.EditItem Or e.Item.ItemType = ListItemType.SelectedItem Or e.Item.ItemType = ListItemType.AlternatingItem Then
            e.Item.Cells(10).Enabled = Session("giToDo_AllowDelete")

            ' Stored priority numbers shown as names, matching the values set in
            ' fp_PopulateCombos.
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

            Dim pEntryImagename As String = ""

            ' Entry-type numbers are replaced by icon markup. fp_DetermineEntryType maps these
            ' exact strings back to numbers, so the two must change together.
            pEntryImagename = e.Item.Cells(2).Text
            If pEntryImagename = "0" Then
                e.Item.Cells(2).Text = "<img src=../Images/profile.png border=0/>"
            End If
            If pEntryImagename = "1" Then
                e.Item.Cells(2).Text = "<img src=../Images/suppliers.png border=0/>"
            End If
            If pEntryImagename = "2" Then
                e.Item.Cells(2).Text = "<img src=../Images/clients.png border=0/>"
            End If
            If pEntryImagename = "3" Then
                e.Item.Cells(2).Text = "<img src=../Images/projects.png border=0/>"
            End If
            If pEntryImagename = "17" Then
                e.Item.Cells(2).Text = "<img src=../Images/general.png border=0/>"
            End If

        End If

        If e.Item.ItemType = ListItemType.Header Then

            e.Item.Cells(6).ToolTip = "Task Priority"
        End If

    End Sub

    ''' <summary>
    ''' Rebinds the requested page with only the active-only and ownership filters, then returns to
    ''' the grid view.
    ''' </summary>
    Protected Sub gridToDoLists_PageIndexChanged(ByVal source As Object, ByVal e As DataGridPageChangedEventArgs) Handles gridToDoLists.PageIndexChanged

        Try
            gridToDoLists.CurrentPageIndex = e.NewPageIndex
            BindGrid(False, , enTables.All, "", e.NewPageIndex)
            HideControls("Hide Edit Panel")
            HideControls("First Load")

        Catch
        End Try

    End Sub

    Protected Sub gridToDoLists_PreRender(ByVal sender As Object, ByVal e As EventArgs) Handles gridToDoLists.PreRender

        Dim dgFooter As DataGrid = gridToDoLists
        ' Adjusts the footer just before rendering, after any rebinding in this request.
        gp_SpanDataGridFooter(dgFooter)
        gridToDoLists = dgFooter

    End Sub

    ''' <summary>
    ''' Opens the selected row for editing. The GUID goes to the hidden field and view state, and
    ''' the entry type is read back from the icon markup in cell 2. Session("EntryType") is cleared
    ''' afterwards so fp_UpdateTask uses the row's type.
    ''' </summary>
    Protected Sub gridToDoLists_SelectedIndexChanged(sender As Object, e As EventArgs) Handles gridToDoLists.SelectedIndexChanged

        Session("ToDoMode") = "Edit"
        hdnIsExistingTaskGUID.Value = gridToDoLists.SelectedItem.Cells(1).Text
        Me.ViewState("ExistingTaskGuid") = gridToDoLists.SelectedItem.Cells(1).Text

        'To keep the record for Edit Entry type for further processing
        fp_DetermineEntryType(gridToDoLists.SelectedItem.Cells(2).Text)

        fp_PopulateFormFields(True, True, Me.ViewState("ExistingTaskGuid"))

        HideControls("Hide Grid")

        Session("EntryType") = Nothing
    End Sub

    'Determine the EntryType and set correct "Session"
    Private Sub fp_DetermineEntryType(Optional ByVal pEntryImagename As String = "")
        Select Case pEntryImagename
            Case "<img src=../Images/profile.png border=0/>"
                Session("EditEntryType") = 0
            Case "<img src=../Images/suppliers.png border=0/>"
                Session("EditEntryType") = 1
            Case "<img src=../Images/clients.png border=0/>"
                Session("EditEntryType") = 2
            Case "<img src=../Images/projects.png border=0/>"
                Session("EditEntryType") = 3
            Case "<img src=../Images/general.png border=0/>"
                Session("EditEntryType") = 17
        End Select

    End Sub
#End Region

#Region "Toolbar Events"
    ''' <summary>
    ''' Redirects to the same query string, so a fresh GET runs the first-load path again with the
    ''' linked-record filters; Response.Redirect ends the request.
    ''' </summary>
    Private Sub fp_Return()
        HideControls("Hide Edit Panel")
        Response.Redirect("Tasks.aspx" & Request.Url.Query)
    End Sub

    Protected Sub cmdReturn_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdReturn.Click
        fp_Return()
    End Sub

    Protected Sub lnkReturn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkReturn.Click
        fp_Return()
    End Sub

    ''' <summary>
    ''' The panel stays open after saving, or after a failed validation, so the user can keep
    ''' editing.
    ''' </summary>
    Protected Sub cmdUpdate_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdUpdate.Click
        fp_UpdateTask()
        HideControls("Hide Grid")
    End Sub

    Protected Sub lnkUpdate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkUpdate.Click
        fp_UpdateTask()
        HideControls("Hide Grid")
    End Sub

    Protected Sub cmdNew_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdNew.Click
        fp_New()

    End Sub

    Protected Sub lnkNew_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkNew.Click
        fp_New()

    End Sub

    ''' <summary>
    ''' Marks the form as new, which hides Clone, clears the fields and shows the edit panel.
    ''' </summary>
    Private Sub fp_New()
        Session("ToDoMode") = "New"
        fp_NewTask()
        HideControls("Hide Grid")
    End Sub

    ''' <summary>
    ''' Registers the client-side LogoutNavigator call. The Close buttons also carry a window.close
    ''' handler set in fp_ControlAttributes.
    ''' </summary>
    Private Sub fp_Close()
        Page.ClientScript.RegisterClientScriptBlock(GetType(ToDo_frmTasks), "Close Window", "<script language=Javascript> LogoutNavigator(); </script>")

    End Sub

    Protected Sub cmdClose_Click(sender As Object, e As ImageClickEventArgs) Handles cmdClose.Click
        fp_Close()
    End Sub

    Protected Sub lnkClose_Click(sender As Object, e As EventArgs) Handles lnkClose.Click
        fp_Close()
    End Sub

    ''' <summary>
    ''' Rebinds from the first page with the active-only filter as now checked.
    ''' </summary>
    Protected Sub chkActiveOnly_CheckedChanged(sender As Object, e As EventArgs) Handles chkActiveOnly.CheckedChanged
        BindGrid(False, , enTables.All, "")
        HideControls("Hide Edit Panel")
        HideControls("First Load")

    End Sub

    ''' <summary>
    ''' Sorts by the clicked column, toggling direction on repeated clicks. For example, clicking
    ''' Subject twice gives ASC then DESC, and a new column starts at ASC. The query is rebuilt with
    ''' the same filters as the grid, and the order is saved as a per-user setting.
    ''' </summary>
    Protected Sub gridToDoLists_SortCommand(source As Object, e As DataGridSortCommandEventArgs) Handles gridToDoLists.SortCommand

        Dim lcDataTable As New DataTable 'DataTable
        Dim lsOrderByString As String
        Try
            If Session("fs_LastSortField_TODO") = e.SortExpression.ToString Then
                If Session("fs_LastSortOrder_TODO") = "ASC" Then
                    lsOrderByString = e.SortExpression.ToString & " DESC"
                    Session("fs_LastSortOrder_TODO") = "DESC"
                Else
                    lsOrderByString = e.SortExpression.ToString & " ASC"
                    Session("fs_LastSortOrder_TODO") = "ASC"
                End If
            Else
                lsOrderByString = e.SortExpression.ToString & " ASC"
                Session("fs_LastSortOrder_TODO") = "ASC"
            End If
            Session("fs_LastSortField_TODO") = e.SortExpression.ToString
            Session("fs_OrderBy_TODO") = "ORDER BY " & lsOrderByString
            Dim pFilters As String = ""

            Session("fs_sSQL_TODO") = "SELECT * FROM ToDoTable WHERE 1=1 "


            If chkActiveOnly.Checked = True Then
                Session("fs_sSQL_TODO") += " AND Status = 'Active' "
            End If

            If Session("giToDo_AllowRUDForAllEmpData") = False Then
                Session("fs_sSQL_TODO") += " AND (OwnerID = '" & Session("gs_UserID").ToString.Replace("'", "''") & "' OR AssignedTo = '" & Session("gs_UserID").ToString.Replace("'", "''") & "')"
            End If

            ' For a linked record, the EntryType filter is skipped when the query value is "17",
            ' and Val turns non-numeric text into 0.
            If Request.QueryString("pParticularLinkedRecordID") <> "" Then
                Session("fs_sSQL_TODO") += " AND LinkedRecordID = '" & Request.QueryString("pParticularLinkedRecordID").Trim.Replace("'", "''") & "' "

                If Request.QueryString("EntryType").ToString <> "17" Then
                    Session("fs_sSQL_TODO") += " AND EntryType = " & Val(Request.QueryString("EntryType").Trim) & " "
                End If
            End If

            Session("fs_sSQL_TODO") += Session("fs_OrderBy_TODO") & ";"

            ' Loads the current page, 20 rows, using the Session MaximumRecords limit.
            lcDataTable = gf_GetDataTable(Session("cnGlobal"), Session("fs_sSQL_TODO"), gridToDoLists.CurrentPageIndex, 20, Session("MaximumRecords"), False)

            gridToDoLists.DataSource = lcDataTable
            gridToDoLists.DataBind()

            Session("fs_LastSortField_TODO") = e.SortExpression.ToString
            gridToDoLists.SelectedIndex = 0

            gf_WriteSettings(Session("cnGlobal"), "GRIDSORTFIELD_TODOTASKS", lsOrderByString, True, Session("gs_UserID").ToUpper)

        Catch
        End Try
        HideControls("Hide Edit Panel")
    End Sub

    ''' <summary>
    ''' These controls post back, so each handler shows the edit panel again to keep it visible
    ''' after the postback.
    ''' </summary>
    Protected Sub cmbEntryType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbEntryType.SelectedIndexChanged
        HideControls("Hide Grid")
    End Sub

    Protected Sub txtAssignedTo_TextChanged(sender As Object, e As EventArgs) Handles txtAssignedTo.TextChanged
        HideControls("Hide Grid")
    End Sub

    Protected Sub txtSelectExisting_TextChanged(sender As Object, e As EventArgs) Handles txtSelectExisting.TextChanged
        HideControls("Hide Grid")
    End Sub

    ''' <summary>
    ''' Opens the report, then restores whichever view was showing, based on the panel's display
    ''' style.
    ''' </summary>
    Protected Sub lnkPrintToDoEntrType_Click(sender As Object, e As EventArgs) Handles lnkPrintToDoEntrType.Click
        gp_OpenReport("To-Do Tasks By Entry Type", Session, Page, True)
        If PnlNewTask.Attributes.CssStyle("display") = "block" Then
            HideControls("Hide Grid")
        Else
            HideControls("Hide Edit Panel")
        End If
    End Sub

    ''' <summary>
    ''' Same as the entry-type report: opens the priority report and keeps the current view.
    ''' </summary>
    Protected Sub lnkPrintToDoPriority_Command(sender As Object, e As CommandEventArgs) Handles lnkPrintToDoPriority.Command
        gp_OpenReport("To-Do Tasks By Priority", Session, Page, True)
        If PnlNewTask.Attributes.CssStyle("display") = "block" Then
            HideControls("Hide Grid")
        Else
            HideControls("Hide Edit Panel")
        End If
    End Sub

#End Region

End Class
