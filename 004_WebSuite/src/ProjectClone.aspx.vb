' Lets a user copy an existing project into a new Project row whose ID is the entered code and
' phase joined by a colon. On first load the page stops if the session has expired, enables the
' inputs from the AllowAddNew_Proj flag, and stores the projects the user may pick in
' Session("ProjCloneData"). Either save button runs fp_CreateClone. It checks access and
' duplicates, then either copies the project and walks its phase tree (fp_CloneProjects_Recursion
' calling fp_ClonePhase) or makes a plain copy. When the hidden ProjectControlMesgStatus field is
' "1", fp_CloneProjectControl also copies ProjectControl lines. On success, client script closes
' the window and reloads its opener.
Imports System.Data.OleDb
Imports System.Data
Imports System.Web.UI
Imports System.Web.UI.Page
Imports System.Web.UI.WebControls
Imports WebSuite.mdlGProc

''' <summary>
''' The page keeps its working state in Session keys: ProjectID, cnGlobal, gs_DataProvider,
''' ProjCloneData and the security flags are shared between the load, the save handlers and the
''' clone helpers.
''' </summary>
Public Class ProjectClone
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Holds Project rows for Session("ProjectID") and is filled by fp_PopulateProjectDataTable.
    ''' </summary>
    Private f_dtProject As DataTable
    ''' <summary>
    ''' Adapter whose select text fp_PopulateProjectDataTable sets before it fills f_dtProject.
    ''' </summary>
    Dim OleDbDataAdapter1 As New OleDbDataAdapter

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'The following placeholder declaration is required by the Web Form Designer.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        ' CODEGEN: This method call is required by the Web Form Designer
        ' Do not modify it using the code editor.
        InitializeComponent()
    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Session("ID") is compared with the current session ID. A mismatch means the session that
        ' set it is gone, so the expiry message is written and Response.End stops the request
        ' before any code below runs.
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            mdlGProc.gp_DisplaySessionTimeOutMessage() ' Session Timed out message.
            Response.Write(gs_SessionExpireMessage)
            Response.End()

        End If
        ' Setup runs only on the first request. Postbacks keep the control states and attributes
        ' set here through view state.
        If Not Page.IsPostBack Then
            fp_ControlAttributes()

            ' The three text inputs and both save buttons all follow the same AllowAddNew_Proj
            ' flag, so a user without add rights sees the form but cannot enter or submit a clone.
            txtCloneCode.Enabled = CBool(System.Web.HttpContext.Current.Session("AllowAddNew_Proj"))
            txtClonePhase.Enabled = CBool(System.Web.HttpContext.Current.Session("AllowAddNew_Proj"))
            txtCloneDescrpt.Enabled = CBool(System.Web.HttpContext.Current.Session("AllowAddNew_Proj"))
            cmdSave.Enabled = CBool(System.Web.HttpContext.Current.Session("AllowAddNew_Proj"))
            lnkSave.Enabled = CBool(System.Web.HttpContext.Current.Session("AllowAddNew_Proj"))
            fp_MacSettings()

            fp_DisplayCustomLabels()
            ' The list is cached in the session so that fp_CloneProjects_Recursion can later test
            ' new phase IDs against it without querying again.
            fp_PopulateCloneCombo()

            ' The project currently open in the editor is preselected as the clone source; the
            ' user can change it through the list or autocomplete.
            txtProjClone.Text = CStr(Session("ProjectID"))
            txtCloneCode.Focus()
        End If
    End Sub

    Private Sub fp_DisplayCustomLabels()
        Try
            ' Session("gs_Project_CusLabels_0") holds the site's custom word for a project, so
            ' labels read, for example, "New Job" when that word is "Job".
            lblPrj.Text = "New " & Session("gs_Project_CusLabels_0")
            chkClonePhase.Text = "Also Clone " & Session("gs_Project_CusLabels_0") & " Phases."


        Catch objException As Exception
        End Try

    End Sub

    Private Sub fp_MacSettings()

    End Sub

    Private Sub fp_ControlAttributes()
        ' getValue and getValue2 run in the browser when the code or phase changes. CleanString
        ' runs on blur for all three text inputs, before the values are posted.
        txtCloneCode.Attributes.Add("onchange", "javascript:getValue();")
        txtClonePhase.Attributes.Add("onchange", "javascript:getValue2();")

        txtCloneCode.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtClonePhase.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtCloneDescrpt.Attributes.Add("onblur", "javascript:CleanString(this)")

    End Sub

    '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    '   NAME:       fp_PopulateCloneCombo
    ' ARGUMENTS:    None
    ' PURPOSE:      To load the list of projects that can be cloned
    ' CALLED FROM:  Page_Load
    ' ACTIONS:      Creates a datatable of the project ID's with their descriptions and stores
    '               it in Session("ProjCloneData")
    '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    Private Sub fp_PopulateCloneCombo()
        Dim DataTemp As DataTable
        Dim Ls_Sql As String

        ' The provider flag picks the concatenation syntax. SQL Server uses + with coalesce so
        ' that a null ProjectName does not null the whole column; other providers use &. For
        ' example, P1, Alpha, C1, E1 gives "P1 |. Alpha |. C1 |. E1". The same " |. " separator is
        ' handed to gf_HideListBox in Page_PreRender.
        Select Case UCase(Session("gs_DataProvider"))
            Case "SQL"
                Ls_Sql = "SELECT ProjectID, ProjectID + ' |. ' + coalesce(ProjectName,'') + ' |. ' +  ClientID + ' |. ' + EmployeeID as ID "
            Case Else
                Ls_Sql = "SELECT ProjectID, ProjectID & ' |. ' & ProjectName & ' |. ' &  ClientID & ' |. ' & EmployeeID as ID "
        End Select
        Ls_Sql = Ls_Sql & " FROM Project  "
        ' The list is limited to projects tied to the user by EmployeeControl rows of ControlType
        ' 1. This applies only when employee control is not skipped, security is on and the user
        ' is not SUPERVISOR; fp_CreateClone repeats the same three-part test.
        If Session("giProject_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
            Ls_Sql = Ls_Sql + " INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = '" & ff_EscapeSql(Session("gs_UserID")) & "') EC "
            Ls_Sql = Ls_Sql & " ON Project.ProjectID = EC.ControlID "
        End If
        Ls_Sql = Ls_Sql & " ORDER BY ProjectID;"

        ' The result goes into the session rather than a control, so later postbacks and the
        ' recursion can read it without running the query again.
        DataTemp = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), Ls_Sql, 0, 10, Session("MaximumRecords"), True)

        Session("ProjCloneData") = DataTemp

    End Sub

    Private Sub cmdSave_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSave.Click
        'call the procedure to create a clone
        fp_CreateClone()

        ' ProjectMode is cleared after fp_CreateClone returns, whether it succeeded, exited early
        ' on a validation message or caught an error.
        Session("ProjectMode") = ""

    End Sub
    ''' <summary>
    ''' Builds the new project in one of two ways. With chkClonePhase checked and the source found,
    ''' it copies the row with no phase and then clones its phase tree. Otherwise it copies the row
    ''' as a plain project with the entered phase, resetting status and dates. Both ways insert
    ''' through an OleDbCommandBuilder and can copy ProjectControl lines.
    ''' </summary>
    Private Sub fp_CreateClone()
        Dim Lda_AddNew As OleDbDataAdapter
        Dim Ldr_AddNew As DataRow
        Dim Ltable_AddNew As DataTable
        Dim l_str As String = String.Empty
        Dim Lcb As OleDbCommandBuilder
        Try

            ' The new ID is code and phase joined by a colon: code "ACME" and phase "01" give
            ' "ACME:01", and an empty phase gives "ACME:".
            txtCloneID.Text = txtCloneCode.Text & ":" & txtClonePhase.Text

            Dim Ls_ProjID As String = txtProjClone.Text
            ' The access check from the list query is repeated here because txtProjClone is free
            ' text and can name a project that was not offered in the list.
            If Session("giProject_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                If CInt(gf_ExecuteQueryScalar("SELECT COUNT(ControlID) FROM EmployeeControl WHERE ControlType = 1 AND EmployeeID = '" & ff_EscapeSql(Session("gs_UserID")) & "' AND ControlID = '" & ff_EscapeSql(Trim(Ls_ProjID)) & "'", Session("cnGlobal"))) <= 0 Then
                    Page.ClientScript.RegisterClientScriptBlock(GetType(ProjectClone), "Alert Message", "<script language=Javascript> alert('The selected project is not available.') </script>")
                    Exit Sub
                End If
            End If
            ' Session("ProjectID") is switched to the chosen source before validation, so it stays
            ' changed even when a check below exits early.
            Session("ProjectID") = Ls_ProjID
            'check if clone id is duplicate
            If Trim(txtCloneCode.Text) = "" Then
                ' RegisterClientScriptBlock with the fixed key "Alert Message" registers only one
                ' alert per request, so a later block under the same key would not replace this
                ' one.
                Page.ClientScript.RegisterClientScriptBlock(GetType(ProjectClone), "Alert Message", "<script language=Javascript> alert('Project code cannot be left blank.') </script>")
                Exit Sub
            ElseIf ff_IsDuplicateProjectID(txtCloneID.Text.Trim) Then
                Exit Sub
            End If

            Dim Ls_Sql As String
            ' The source row is read with SELECT * so that the command builder can generate an
            ' INSERT covering every Project column.
            Ls_Sql = "SELECT * FROM Project WHERE ProjectID='" & ff_EscapeSql(Trim(Session("ProjectID"))) & "' "

            Lda_AddNew = New OleDbDataAdapter(Ls_Sql, CType(Session("CnGlobal"), OleDbConnection))
            Ltable_AddNew = New DataTable
            ' The builder derives the adapter's INSERT from the select. It must exist before
            ' Update, which then writes only rows in the Added state.
            Lcb = New OleDbCommandBuilder(Lda_AddNew)

            Lda_AddNew.Fill(Ltable_AddNew)

            ' The phase branch runs only when the box is checked and the source row was found;
            ' every other case goes to the plain-clone branch.
            If chkClonePhase.Checked = True And Ltable_AddNew.Rows.Count > 0 Then

                ' Copying ItemArray duplicates every column of the source row; the lines below
                ' then overwrite only the columns that must differ.
                Ldr_AddNew = Ltable_AddNew.NewRow

                'loop thru and copy all fields
                Ldr_AddNew.ItemArray = Ltable_AddNew.Rows(0).ItemArray


                Ldr_AddNew.Item("ProjectID") = txtCloneID.Text.Trim

                Dim ls_ProjectId As String = txtCloneCode.Text

                Ldr_AddNew.Item("ProjectCode") = txtCloneCode.Text.Trim
                ' In this branch the new top project carries no phase. The entered phase text is
                ' used only as the phase part of its ID and as the parent ID handed to the
                ' recursion.
                Ldr_AddNew.Item("ProjectPhase") = System.DBNull.Value
                ' Here the status is kept from the source, unlike the plain branch, which sets it
                ' to "Active".
                Ldr_AddNew.Item("ProjectStatus") = Ltable_AddNew.Rows(0).Item("ProjectStatus")

                If txtCloneDescrpt.Text.Trim <> "" Then
                    Ldr_AddNew.Item("ProjectName") = txtCloneDescrpt.Text.Trim
                End If

                If chkSkipCopyingMemos.Checked Then
                    ' This branch blanks the memo to an empty string; the plain branch sets it to
                    ' DBNull instead.
                    Ldr_AddNew.Item("ProjectMemo") = ""
                End If


                ' The new top row is never a phase and has no parent, even when the source was
                ' itself a phase.
                Ldr_AddNew.Item("ProjectIsPhase") = 0
                Ldr_AddNew.Item("ParentProjectID") = System.DBNull.Value
                Ldr_AddNew.Item("QBLinkID") = System.DBNull.Value
                Ltable_AddNew.Rows.Add(Ldr_AddNew)


                ' The filled source row is unchanged, so Update sends only the INSERT for the new
                ' row.
                Lda_AddNew.Update(Ltable_AddNew)

                'update the Proj Table in other groups incase this is a group company
                Call gp_UpdateGroupTables(CType(Session("cnGlobal"), OleDbConnection), Me.txtCloneID.Text, "Project", Session("gs_DataProvider"), "")

                ' The hidden field value "1" asks for the source's ProjectControl lines to be
                ' copied to the new project.
                If ProjectControlMesgStatus.Value = "1" Then
                    fp_CloneProjectControl(Ls_ProjID, Me.txtCloneID.Text.Trim)
                End If
                Dim sProjID As String = Trim(Session("ProjectID").ToString)

                'phases wuth sub-phases gets cloned
                Dim ParentProjid As String = ""
                Dim intExistingChildrenCount As Integer = 0

                Dim strProjID = txtProjClone.Text.Trim

                ' Counts the direct children of the source that are marked as phases with
                ' ProjectIsPhase = -1.
                Dim sCount As String = "SELECT Count(ProjectID) FROM Project WHERE ParentProjectID = '" & ff_EscapeSql(strProjID) & "' AND ProjectIsPhase = -1;"
                ParentProjid = gf_ExecuteQueryScalar(sCount, Session("cnGlobal"))
                ' The scalar is compared as text, so both "" and "0" mean the source has no phases
                ' to copy.
                If (ParentProjid <> "" And ParentProjid <> "0") Then
                    If chkClonePhase.Checked = True Then
                        'call recursive function here to walk through phase node ancestry
                        Dim strNewProjCode As String = txtCloneCode.Text.Trim()
                        Dim strNewProjPhase As String = txtClonePhase.Text.Trim()
                        ' The empty parent argument makes the top call copy only the descendants,
                        ' because the top row was already written above. Each child is re-parented
                        ' to code:phase, which is txtCloneID.
                        Call fp_CloneProjects_Recursion(strProjID, strNewProjCode, strNewProjPhase, "", "", False)
                    End If
                End If
            Else
                ' Plain-clone branch: the table is emptied and refilled with the same source row
                ' through a fresh command builder, then copied into a new row.
                Ltable_AddNew.Clear()


                Ls_Sql = "SELECT Project.* FROM Project WHERE ProjectID='" & ff_EscapeSql(Trim(Session("ProjectID"))) & "'"
                Lda_AddNew.SelectCommand.CommandText = Ls_Sql
                Lcb = New OleDbCommandBuilder(Lda_AddNew)

                Lda_AddNew.Fill(Ltable_AddNew)

                Ldr_AddNew = Ltable_AddNew.NewRow

                'loop thru and copy all fields
                Ldr_AddNew.ItemArray = Ltable_AddNew.Rows(0).ItemArray

                'add new record into Project table
                Ldr_AddNew.Item("ProjectID") = txtCloneID.Text

                Ldr_AddNew.Item("ProjectCode") = txtCloneCode.Text.Trim
                If txtClonePhase.Text.Trim <> "" Then
                    Ldr_AddNew.Item("ProjectPhase") = txtClonePhase.Text.Trim
                Else
                    Ldr_AddNew.Item("ProjectPhase") = System.DBNull.Value
                End If

                ' A plain clone starts over: it is Active, starts now, has no due date, and is not
                ' a phase.
                Ldr_AddNew.Item("ProjectStatus") = "Active"
                Ldr_AddNew.Item("ProjectStartDate") = Now()
                Ldr_AddNew.Item("DueDate") = System.DBNull.Value
                Ldr_AddNew.Item("ProjectIsPhase") = 0
                Ldr_AddNew.Item("ParentProjectID") = System.DBNull.Value
                Ldr_AddNew.Item("QBLinkID") = System.DBNull.Value

                ' LastUpdated is stored in UTC, while ProjectStartDate above uses local time.
                Ldr_AddNew.Item("LastUpdated") = System.TimeZone.CurrentTimeZone.ToUniversalTime(Now)

                If txtCloneDescrpt.Text.Trim <> "" Then
                    Ldr_AddNew.Item("ProjectName") = txtCloneDescrpt.Text.Trim
                End If

                If chkSkipCopyingMemos.Checked Then
                    Ldr_AddNew.Item("ProjectMemo") = System.DBNull.Value
                End If

                Ltable_AddNew.Rows.Add(Ldr_AddNew)
                Lda_AddNew.Update(Ltable_AddNew)

                'update the Proj Table in other groups incase this is a group company
                Call gp_UpdateGroupTables(CType(Session("cnGlobal"), OleDbConnection), Me.txtCloneID.Text, "Project", Session("gs_DataProvider"), "")

                If ProjectControlMesgStatus.Value = "1" Then
                    fp_CloneProjectControl(Ls_ProjID, Me.txtCloneID.Text.Trim)
                End If

                ' Only the plain branch records the new ID in Session("NewPCloneID").
                Session("NewPCloneID") = Me.txtCloneID.Text.Trim
            End If

            ' The editor is loaded again, not posted back: the clone has reset ProjectMode and ProjectID, which its load sets.
            Page.ClientScript.RegisterClientScriptBlock(GetType(ProjectClone), "MyWin", "<script language=Javascript>window.close(); try{window.opener.location.href = window.opener.location.href}catch(e){window.close();};</script>")
            ' Logging has its own Try, so a failure to write the log does not reach the outer
            ' Catch and raise the cloning error alert.
            Try
                mdlGProc.WriteToEventLogFile(CStr(Session("gs_UserID").ToString), "Project", "Clone", CStr(Ldr_AddNew.Item("ProjectID")))
            Catch ex As Exception

            End Try
        Catch ex As Exception
            ' Any exception in the steps above, including one from Update, produces the same
            ' generic alert. Rows already inserted before the exception remain in the database.
            Page.ClientScript.RegisterClientScriptBlock(GetType(ProjectClone), "Alert Message", "<script language=Javascript> alert('Status: Error occurred while cloning') </script>")

        Finally

                ' The Finally clears the inputs after every outcome: success, an early Exit Sub or
                ' an error.
                txtCloneID.Text = ""
                txtCloneCode.Text = ""
                txtClonePhase.Text = ""
                txtCloneCode.Text = ""
                txtCloneDescrpt.Text = ""

            End Try


    End Sub

    ''' <summary>
    ''' Returns True when a Project row already has exactly this trimmed ID and registers an alert
    ''' explaining that code and phase must be unique.
    ''' </summary>
    Private Function ff_IsDuplicateProjectID(ByVal ProjID As String) As Boolean
        Dim cm_Temp As New OleDbCommand("SELECT Count(*) FROM Project " & _
                                       "WHERE ProjectID='" & ff_EscapeSql(Trim(ProjID)) & "'", _
                                        Session("cnGlobal"))
        Try
            ' ExecuteScalar returns the count as an Object, and the comparison with 0 relies on
            ' late-bound conversion.
            If cm_Temp.ExecuteScalar > 0 Then
                ' an entry already exists
                Page.ClientScript.RegisterClientScriptBlock(GetType(ProjectClone), "Alert Message", "<script language=Javascript> alert('You have entered a duplicate Project ID. Code and Phase combination must be unique.'); </script>")
                Return True
            End If
            Return False
        Catch ex As Exception
        Finally
            cm_Temp.Dispose()
        End Try
    End Function

    '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    '   NAME:  fp_PopulateProjectDataTable
    ' ARGUMENTS:    None
    ' PURPOSE:      To populate the ProjectDataTable
    '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    Private Sub fp_PopulateProjectDataTable(Optional ByVal FillTable As Boolean = False)
        ' Fills only when the table is empty, unless the caller passes FillTable = True to force a
        ' read.
        If f_dtProject.Rows.Count < 1 Or FillTable Then
            OleDbDataAdapter1.SelectCommand.CommandText = "SELECT Project.* FROM Project WHERE ProjectID='" & ff_EscapeSql(Session("ProjectID")) & "'"
            OleDbDataAdapter1.Fill(f_dtProject)
        End If
    End Sub

    Private Sub lnkSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        fp_CreateClone()

        Session("ProjectMode") = ""
    End Sub
    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.PreRender
        ' The list popup writes its choice back to txtProjClone through reqtextbxName. It also
        ' receives the skip-employee-control flag, so it can filter projects the same way as the
        ' list query.
        imgList.Attributes.Add("onClick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=1&ReqObj=1&CRul=True&reqtextbxName=txtProjClone&flts=False&SkipEmployeeControl=" & Session("giProject_SkipEmployeeControl") & "','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0')")
        ' Typing "[" empties the box; GetItemsProjClone drives the lstMatch suggestions, and
        ' onblur hides them using the same " |. " separator as the list's ID column.
        txtProjClone.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItemsProjClone(this,event)")
        txtProjClone.Attributes.Add("autocomplete", "off")
        txtProjClone.Attributes.Add("onblur", "javascript:gf_HideListBox('lstMatch',this.id,'ProjectClone.aspx',' |. ')")
        imgList.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/ListGlow.gif')")
        imgList.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/List.gif')")

        ' The save confirmation script is attached only for users who may add projects, which
        ' matches the buttons being disabled otherwise.
        If Session("AllowAddNew_Proj") = True Then
            lnkSave.Attributes.Add("onclick", "javascript:displayPCMessage();")
            cmdSave.Attributes.Add("onclick", "javascript:displayPCMessage();")
        End If

        ' Cancel only closes the popup in the browser; no server code runs for it.
        cmdCancel.Attributes.Add("onclick", "javascript:window.close()")
        lnkCancel.Attributes.Add("onclick", "javascript:window.close()")

    End Sub
    ''' <summary>
    ''' Walks ParentProjectID links breadth-first from the given ID and returns every descendant as
    ''' a quoted, comma-separated list for an IN clause. The starting ID is not included. For
    ''' example, if A has child B and B has child C, passing A returns "'B','C'".
    ''' </summary>
    Public Function ff_GetAllChildNodes(ByVal pSelectedAccID As String) As String
        Dim ln_DR As OleDbDataReader = Nothing
        Dim ln_DR_Child As OleDbDataReader = Nothing
        Dim cmd As New OleDbCommand
        Dim strsql As String = String.Empty
        Dim SelectedAcc As String = pSelectedAccID.Trim()
        Dim strClause As New System.Text.StringBuilder()
        Dim j As Integer = 1
        Dim drt As New ArrayList

        drt.Add(SelectedAcc)

        Try

            ' drt works as a queue of discovered IDs, and j is the 1-based position of the next
            ' one to expand. The loop ends once every discovered ID has been expanded, and the
            ' Contains checks keep a cycle from being queued twice.
            While drt.Count >= j
                strsql = "SELECT ProjectID from Project WHERE ParentProjectID = '" & ff_EscapeSql(drt.Item(j - 1)) & "';"
                cmd.CommandText = strsql
                cmd = New OleDbCommand(strsql, Session("cnGlobal"))

                ln_DR = cmd.ExecuteReader()
                While ln_DR.Read()

                    If Not drt.Contains(ln_DR.Item("ProjectID")) Then
                        drt.Add(ln_DR.Item("ProjectID"))
                        strClause.Append("'" & ff_EscapeSql(ln_DR.Item("ProjectID")) & "',")
                    End If

                    ' Grandchildren are also read here; because of the Contains check, each one is
                    ' added only once when its own parent is expanded later.
                    strsql = " SELECT ProjectID from Project WHERE ParentProjectID = '" & ff_EscapeSql(ln_DR.Item("ProjectID")) & "';"
                    cmd.CommandText = strsql

                    cmd = New OleDbCommand(strsql, Session("cnGlobal"))
                    ln_DR_Child = cmd.ExecuteReader()
                    If ln_DR_Child.HasRows Then

                        While ln_DR_Child.Read()
                            If Not drt.Contains(ln_DR_Child.Item("ProjectID")) Then
                                drt.Add(ln_DR_Child.Item("ProjectID"))
                                strClause.Append("'" & ff_EscapeSql(ln_DR_Child.Item("ProjectID")) & "',")
                            End If
                        End While
                    End If
                    ln_DR_Child.Close()

                End While
                j += 1
                ln_DR.Close()

            End While
            If strClause.Length <> 0 Then
                ' Removes the trailing comma. When no descendants are found, the result is an
                ' empty string.
                strClause = strClause.Remove(strClause.Length - 1, 1)
            End If


            ' The Catch swallows errors, so after an exception the function returns Nothing rather
            ' than a partial list.
            Return strClause.ToString

        Catch ex As Exception

        Finally
            If Not ln_DR Is Nothing Then
                If Not ln_DR.IsClosed Then
                    ln_DR.Close()
                End If
            End If
            If Not ln_DR_Child Is Nothing Then
                If Not ln_DR_Child.IsClosed Then
                    ln_DR_Child.Close()
                End If
            End If
            cmd = Nothing

        End Try

    End Function
    Protected Sub txtProjClone_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtProjClone.TextChanged

        txtCloneCode.Focus()
    End Sub

    ''' <summary>
    ''' For each phase child of strProjectID, it picks a free new phase name and then recurses with
    ''' that child as the source and the current new ID as the parent. After the children, a call
    ''' with a non-empty parent writes its own row through fp_ClonePhase. Descendants are therefore
    ''' written before their own phase row, and the top call writes nothing itself.
    ''' </summary>
    Private Sub fp_CloneProjects_Recursion(ByVal strProjectID As String, ByVal strNewCode As String, ByVal strNewPhase As String, ByVal Desc As String, ByVal strParentProjID As String, ByVal pcopyProjectControl As Boolean)
        Dim ld_GetsubNodes As OleDbDataAdapter

        ' Only children flagged as phases are followed; other children of the project are not
        ' cloned.
        Dim LSql As String = "SELECT ProjectID, ProjectPhase FROM Project WHERE ParentProjectID = '" & ff_EscapeSql(strProjectID) & "' AND ProjectIsPhase = -1;"

        ld_GetsubNodes = New OleDbDataAdapter(LSql, CType(Session("cnGlobal"), OleDbConnection))
        Dim ldt_subNodes As New DataTable
        ld_GetsubNodes.Fill(ldt_subNodes)
        ' The count is held as Int16, which limits one level to 32767 children.
        Dim li_Count As Int16 = ldt_subNodes.Rows.Count


        If li_Count > 0 Then
            For i As Int16 = 0 To li_Count - 1
                Dim LsPhase As String
                Dim LsNewCostNode As String

                ' The phase name comes from ProjectPhase; if that is null, it is the text after
                ' the last colon in the ID, cut to 10 characters. For example, "ACME:Design" gives
                ' "Design".
                If ldt_subNodes.Rows(i).Item("ProjectPhase") IsNot System.DBNull.Value Then
                    LsPhase = ldt_subNodes.Rows(i).Item("ProjectPhase")
                Else
                    LsPhase = ldt_subNodes.Rows(i).Item("ProjectID").ToString.Substring(ldt_subNodes.Rows(i).Item("ProjectID").ToString.LastIndexOf(":") + 1)
                    If (LsPhase.Length > 10) Then
                        LsPhase = LsPhase.Substring(0, 10)
                    End If


                End If

                ' The first candidate ID is the new code plus the old phase name, such as
                ' "NEW:Design".
                LsNewCostNode = strNewCode.Trim() & ":" & LsPhase
                Dim Li As Int16 = 1
                Do
                    'Check For duplicate
                    Dim Li_Proj As Integer = mdlGProc.gf_ExecuteQueryScalar("SELECT COUNT(ProjectID) FROM Project WHERE ProjectID='" & ff_EscapeSql(LsNewCostNode) & "'", Session("cnGlobal"))
                    If Li_Proj <= 0 Then
                        If (CType(Session("ProjCloneData"), DataTable).Select("ProjectID='" & ff_EscapeSql(LsNewCostNode) & "'").Length <= 0) Then
                            mdlGProc.gp_UpdateGroupTables(CType(Session("cnGlobal"), OleDbConnection), LsNewCostNode, "Project", Session("gs_DataProvider"), "")
                            Exit Do
                        End If

                    End If


                    ' On a collision, a trailing "-suffix" is stripped and the name is cut to 8
                    ' characters before a number is added. For example, "Phase-A" becomes
                    ' "NEW:Phase-1", then "NEW:Phase-2", and so on. Comparing with Nothing treats
                    ' an empty name as equal, so the strip is skipped for it.
                    If LsPhase <> Nothing AndAlso LsPhase.LastIndexOf("-") >= 0 Then

                        LsPhase = LsPhase.Remove(LsPhase.LastIndexOf("-"))
                    End If

                    If (LsPhase.Length > 8) Then
                        LsPhase = LsPhase.Substring(0, 8)
                    End If

                    LsNewCostNode = strNewCode.Trim() & ":" & LsPhase & "-" & Li.ToString
                    ' At most 32766 numbered candidates are tried. If all of them collide, the
                    ' last one is used. The recursive call then takes the phase part after the
                    ' first colon of the chosen candidate.
                    Li += 1

                Loop While Li < Short.MaxValue

                'call function to clone all sub nodes
                Call fp_CloneProjects_Recursion(CType(ldt_subNodes.Rows(i).Item("ProjectID"), String), strNewCode, LsNewCostNode.Substring(LsNewCostNode.IndexOf(":") + 1), Desc, strNewCode & ":" & strNewPhase, pcopyProjectControl)

            Next i

        End If

        'phase is added first then is phase only is cloned then project control lines are cloned.
        If strParentProjID <> "" Then
            ' This call writes the current node as a phase (ProjectIsPhase -1) under
            ' strParentProjID. fp_ClonePhase returns False only when its Catch swallowed an
            ' exception.
            If Not fp_ClonePhase(strProjectID, strNewCode, strNewPhase, Desc, -1, strParentProjID) Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(ProjectClone), "Alert Message", "<script language=Javascript> alert('Status: Error occurred while cloning') </script>")
            End If

            ' Control lines are copied from the source phase to the new code:phase ID after the
            ' phase row has been written.
            If ProjectControlMesgStatus.Value = "1" Then
                fp_CloneProjectControl(strProjectID, strNewCode + ":" + strNewPhase)
            End If
        End If

        ldt_subNodes.Dispose()
        ld_GetsubNodes.Dispose()

    End Sub


    ''' <summary>
    ''' Copies one Project row to cloneToCode:cloneToPhase. It sets the new parent, takes the
    ''' parent's client, zeroes the calc_ totals and ProjectCost, clears the four link IDs and
    ''' resets every status except "Main" to "Active". It then inserts the row and updates the group
    ''' tables, returning True, or the default False when the outer Catch swallows an exception.
    ''' </summary>
    Function fp_ClonePhase(ByVal cloneFrom As String, ByVal cloneToCode As String, ByVal cloneToPhase As String, ByVal newDesc As String, Optional ByVal li_ProjectIsPhase As Integer = 0, Optional ByVal ls_ParentProjectID As String = "") As Boolean
        Try
            Dim Lsql As String = ""
            Dim LDa_Project As New OleDbDataAdapter()
            Dim Lcb As OleDbCommandBuilder = Nothing
            Dim Ls_ProjID As String = cloneToCode & ":" & cloneToPhase
            Dim Ds_Project As New DataSet
            Lsql = "SELECT Project.*  FROM Project WHERE ProjectID = '" & ff_EscapeSql(cloneFrom) & "';"

            LDa_Project = New OleDbDataAdapter(Lsql, CType(Session("cnGlobal"), OleDbConnection))

            'Create command builder to update the database
            Lcb = New OleDbCommandBuilder(LDa_Project)

            If Ds_Project.Tables("TempClone") IsNot Nothing Then
                Ds_Project.Tables("TempClone").Clear()
            End If

            LDa_Project.Fill(Ds_Project, "TempClone")
            Dim Ls_ParentCleint As String

            Dim La_Row() As DataRow

            'Project Table
            If Ds_Project.Tables("TempClone").Rows.Count > 0 Then

                'Get the Main Project record which has to be cloned
                La_Row = Ds_Project.Tables("TempClone").Select("ProjectID='" & ff_EscapeSql(cloneFrom) & "'")

                If La_Row.Length > 0 Then
                    Dim Ldr_Temp As DataRow
                    Ldr_Temp = Ds_Project.Tables("TempClone").NewRow

                    'Copy the selected record to new data row
                    Ldr_Temp.ItemArray = La_Row(0).ItemArray
                    ' With no parent given, the copied ParentProjectID and ClientID are left as in
                    ' the source.
                    If ls_ParentProjectID = "" Then

                    Else
                        Ldr_Temp("ParentProjectID") = ls_ParentProjectID
                        ' The new phase takes its parent's ClientID. Within the recursion, deeper
                        ' phases run before their parent row is written, so this lookup can find
                        ' no row; when the result is empty, the copied ClientID stays.
                        Lsql = "SELECT ClientID FROM PROJECT WHERE ProjectID = '" & gf_CleanString(ls_ParentProjectID) & "';"
                        Ls_ParentCleint = gf_ExecuteQueryScalar(Lsql, Session("cnGlobal"))
                        If Ls_ParentCleint <> "" Then
                            Ldr_Temp("ClientID") = Ls_ParentCleint
                        End If
                    End If
                    Ldr_Temp("ProjectIsPhase") = li_ProjectIsPhase
                    'Only clear required fields
                    Ldr_Temp.Item("ProjectCode") = cloneToCode
                    Ldr_Temp.Item("ProjectPhase") = cloneToPhase
                    Ldr_Temp.Item("ProjectID") = Ls_ProjID

                    If newDesc <> "" Then
                        Ldr_Temp.Item("ProjectName") = newDesc
                    End If

                    ' Accumulated cost, billing and hour totals are zeroed so the new phase starts
                    ' without the source's history.
                    Ldr_Temp.Item("calc_TotLaborCostWOExtra") = 0
                    Ldr_Temp.Item("calc_TotLaborCostExtra") = 0
                    Ldr_Temp.Item("calc_TotalLaborCostAmt") = 0
                    Ldr_Temp.Item("calc_TotalLaborBillAmtWOExtra") = 0
                    Ldr_Temp.Item("calc_TotalExtraLaborBillAmt") = 0
                    Ldr_Temp.Item("calc_TotalLaborBillAmt") = 0
                    Ldr_Temp.Item("calc_TotNonReimbExpCost") = 0
                    Ldr_Temp.Item("calc_TotReimbExpCost") = 0
                    Ldr_Temp.Item("calc_TotalExpCostAmt") = 0
                    Ldr_Temp.Item("ProjectCost") = 0
                    Ldr_Temp.Item("calc_TotalExpBillAmt") = 0
                    Ldr_Temp.Item("calc_TotalAmtBillable") = 0
                    Ldr_Temp.Item("calc_TotalAmtBilled") = 0
                    Ldr_Temp.Item("calc_TotalAmtPaid") = 0
                    Ldr_Temp.Item("calc_TotalAmtOwed") = 0
                    Ldr_Temp.Item("calc_RetainerPaid") = 0
                    Ldr_Temp.Item("calc_Total_bHours") = 0
                    Ldr_Temp.Item("calc_Total_aHours") = 0

                    Ldr_Temp.Item("QBLinkID") = System.DBNull.Value
                    Ldr_Temp.Item("SBALinkID") = System.DBNull.Value
                    Ldr_Temp.Item("PTLinkID") = System.DBNull.Value
                    Ldr_Temp.Item("MYOBLinkID") = System.DBNull.Value
                    ' A "Main" status is kept; any other status becomes "Active".
                    If Ldr_Temp.Item("ProjectStatus") <> "Main" Then
                        Ldr_Temp.Item("ProjectStatus") = "Active"
                    End If

                    If chkSkipCopyingMemos.Checked Then
                        Ldr_Temp.Item("ProjectMemo") = ""
                    End If

                    'Add modified record to Project table
                    Ds_Project.Tables("TempClone").Rows.Add(Ldr_Temp)


                    ' The log entry records Session("ProjectID"), which is the top source project,
                    ' not the new phase ID.
                    WriteToEventLogFile(Session("gs_UserID").ToString, "Project", "New", Session("ProjectID") & " ")

                End If
            End If

            ' Update runs only when no row in the data set has errors.
            If Not Ds_Project.HasErrors Then
                'Update in the Database
                LDa_Project.Update(Ds_Project, "TempClone")
            End If

            Ds_Project.Tables("TempClone").Dispose()

            'update the Proj Table in other groups incase this is a group company
            Try
                ' The group update has its own Try, so a failure there does not change the True
                ' result.
                Call gp_UpdateGroupTables(CType(Session("cnGlobal"), OleDbConnection), Ls_ProjID, "Project", Session("gs_DataProvider"), "")
            Catch ex As Exception

            End Try

            Return True
        Catch ex As Exception

        End Try

    End Function

    ''' <summary>
    ''' Copies each ProjectControl line of pProjectFrom to pProjectTo as a separate INSERT. Each new
    ''' line gets a new GUID key and the current UTC time; null ControlType and Billable stay NULL.
    ''' An error shows the generic alert, and lines inserted before it remain.
    ''' </summary>
    Private Sub fp_CloneProjectControl(ByVal pProjectFrom As String, ByVal pProjectTo As String)
        Dim l_str As String = ""
        l_str = "SELECT ControlType, ControlID, Classification, Billable FROM ProjectControl CONTROL " &
                "WHERE ProjectID = '" & gf_CleanString(pProjectFrom) & "';"
        Dim l_dt As DataTable = Nothing
        Dim iCount As Integer
        Try
            l_dt = gf_GetDataTable2(CType(Session("cnGlobal"), OleDbConnection), l_str)

            If l_dt IsNot Nothing AndAlso l_dt.Rows.Count > 0 Then
                For iCount = 0 To l_dt.Rows.Count - 1
                    l_str = "INSERT INTO ProjectControl(ProjectControlID, ProjectID, ControlType,ControlID,LastUpdated,Classification,Billable) "
                    l_str += "VALUES ("
                    ' The GUID and the date are formatted for the session's provider, while the
                    ' other values use the "JET" format.
                    l_str += gf_AppendSQLInsertString(System.Guid.NewGuid.ToString(), "GUID", Session("gs_DataProvider")) & ","
                    l_str += gf_AppendSQLInsertString(pProjectTo, "String", "JET") & ","
                    If IsDBNull(l_dt.Rows(iCount).Item("ControlType")) Then
                        l_str += gf_AppendSQLInsertString("NULL", "", "JET") & ","
                    Else
                        l_str += gf_AppendSQLInsertString(CStr(l_dt.Rows(iCount).Item("ControlType")), "Number", "JET") & ","
                    End If

                    ' Appending "" turns a null ControlID or Classification into an empty string
                    ' instead of raising on CStr.
                    l_str += gf_AppendSQLInsertString(CStr(l_dt.Rows(iCount).Item("ControlID") & ""), "String", "JET") & ","

                    l_str += gf_AppendSQLInsertString(MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True), "Date", Session("gs_DataProvider")) & ","
                    l_str += gf_AppendSQLInsertString(CStr(l_dt.Rows(iCount).Item("Classification") & ""), "String", "JET") & ","
                    If IsDBNull(l_dt.Rows(iCount).Item("Billable")) Then
                        l_str += gf_AppendSQLInsertString("NULL", "", "JET") & ""
                    Else
                        l_str += gf_AppendSQLInsertString(CStr(l_dt.Rows(iCount).Item("Billable")), "Number", "JET") & ""
                    End If
                    l_str += ");"

                    ' Each row's insert runs on its own, so the copy is not atomic across rows.
                    gf_ExecuteQuery(Session("cnGlobal"), l_str)
                Next iCount
            End If
        Catch ex As Exception
            Page.ClientScript.RegisterClientScriptBlock(GetType(ProjectClone), "Alert Message", "<script language=Javascript> alert('Status: Error occurred while cloning') </script>")
        Finally
            l_dt = Nothing
            l_str = ""
        End Try
    End Sub

    'Doubles single quotes so that a value can be placed inside a quoted SQL or filter literal.
    Private Function ff_EscapeSql(ByVal pValue As Object) As String
        ' Appending "" turns Nothing or DBNull into an empty string first. For example, O'Neil
        ' becomes O''Neil.
        Return Replace(pValue & "", "'", "''")
    End Function

End Class
