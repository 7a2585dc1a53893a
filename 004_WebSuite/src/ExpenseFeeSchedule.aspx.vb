Imports Microsoft.VisualBasic
Imports System.Data
Imports System.Data.OleDb
Imports System.IO
Imports System.Math
Partial Public Class ExpenseFeeSchedule
    Inherits System.Web.UI.Page


#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        '=================================================
        'Purpose: This code defines the page initialization event of the form
        '         This initialized the web form components.
        '         Do not put any design time code within this event.
        'Inputs:    sender - the object that raises the events
        '           e - the event arguments
        'Outputs:   None
        'Assumptions:   None
        '
        '->
        '=================================================

        '
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        '
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        '=================================================
        'Purpose: This code defines the page load event that is fired each time 
        '         page is posted back to the server
        '
        'Inputs:    sender - the object that raises the events
        '           e - the event arguments
        'Outputs:   None
        'Assumptions:   None
        '
        '->
        '=================================================
        gp_HandleSessionTimeout(ViewState)

        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If
        Me.txtDecPlaces.Value = CStr(Session("No_Decimals"))
        gp_AddGlobalClientVar(Me.Page)
        If Not IsPostBack Then
            'Reset DeleteFS, this is usally set true while deleting ExpenseFeeSchedule and change to false in fp_closeform method
            'but becasue of in while deleting ExpenseFeeSchedule if user has not closed the window and instead in same window clicks
            'on "Add New", then it gets delete true as it is not been changed to false.....It causes in another bug in adding another
            'ExpenseFeeSchedule.........This needs to be set False in fp_closeform()...But as weill as here also.....
            Session("DelFS") = ""
            fp_AssignCustomLabels()
            fp_adoptBrowserCompatability()
            fp_CheckSecurity(Session("gs_UserID"))
            'get security for add button for assign
            fp_GetSecurityForAssignModule(52, "EFS", ViewState("b_AllowAssign"))
            'Enable/Disable module level security for assign
            If ViewState("b_AllowAssign") = True Then
                cmdAssign.Enabled = True : LnkAssign.Enabled = True
            Else
                cmdAssign.Enabled = False : LnkAssign.Enabled = False
            End If
            'flood dropdown box with schedule ids
            fp_floodScheduleIdsDropDown()
            fp_PopulateCmbClassification()
            fp_floodGrid()
            fp_floodOtherfields()
            fp_initProperties()
            fp_SetAttributes()
            Assignvals()
            fp_BuildAJAXDataTables()
            fp_AddNewMode()

            HideControls("Hide Edit Panel")
            If Request.QueryString("FSExpID") IsNot Nothing Then
                If Request.QueryString("FSExpID") <> "" AndAlso ddScheduleID.Items.FindByValue(Request.QueryString("FSExpID")) IsNot Nothing Then
                    ddScheduleID.SelectedValue = Request.QueryString("FSExpID")
                    ddScheduleID_SelectedIndexChanged(Nothing, Nothing)
                End If
            End If

        Else
            If Session("SessionExpired") = "True" Then
                fp_CheckSecurity(Session("gs_UserID"))
                'get security for add button for assign
                fp_GetSecurityForAssignModule(52, "EFS", ViewState("b_AllowAssign"))
                'flood grid again
                fp_floodGrid()
                fp_floodScheduleIdsDropDown()
                fp_BuildAJAXDataTables()
                Session("DelFS") = ViewState("DelFS")
                Session("str_status") = ViewState("str_status")
                Session("str_desc") = ViewState("str_desc")
                Session("EFS_OrgDesc") = ViewState("EFS_OrgDesc")
                Session("PrevSchedule") = ViewState("PrevSchedule")
                Session("EFS_OrgStatus") = ViewState("EFS_OrgStatus")
                Session("EFS_FSID") = ViewState("EFS_FSID")
                Session("EFS_NoRecords") = ViewState("EFS_NoRecords")
                Session("EFS_AlternateCheck") = ViewState("EFS_AlternateCheck")
                Session("NewEFSID") = ViewState("NewEFSID")
                Session("NewRecordAdded") = ViewState("NewRecordAdded")
                Session("SortField") = ViewState("SortField")
                Session("WhereClause") = ViewState("WhereClause")
                Session("FeeSch_EmployeeFilterList") = ViewState("FeeSch_EmployeeFilterList")
            End If

            If Request.Form("hid_f") <> Nothing Then
                If Request.Form("hid_f") = "1" Then
                    'Delete the Associated Files
                    gp_DeleteAttachedFiles(ViewState("efsid"), "Expense Fee Schedule", FileAttachmentEntryType.ExpenseFeeSchedule)
                    Exit Sub
                End If
            End If

            CheckNameStatusChange()
            If Session("NewEFSID") <> "" Then

                'if previous page is EFS and no record then need to reverse the no record condition
                If (Session("EFS_NoRecords") = False) And (Session("EFS_AlternateCheck") = True) Then
                    fp_ReverseNoRecordsFound()
                End If
                fp_floodScheduleIdsDropDown()
                ddScheduleID.SelectedValue = Session("NewEFSID")
                'Once New schedule is added then Status field must be Active
                fp_floodGrid()
                fp_floodOtherfields()
                Session("NewEFSID") = ""
                If grdExpenseFeeSchedule.Style(("display")) <> Nothing Then
                    If (grdExpenseFeeSchedule.Style(("display")) <> "block") Then
                        fp_AddNewMode()
                    End If
                End If
            End If
        End If

    End Sub

    Private Sub fp_initProperties()
        '=================================================
        'Purpose: This code defines the disabling of buttons at
        '         the time of form loading
        'Inputs:    None
        'Outputs:   None
        'Assumptions:   None
        '
        '->
        '=================================================

        'Initailly disable these buttons until some save event occur
        cmdSave.Enabled = False
        cmdUpdate.Enabled = False
        lnkUpdate.Enabled = False
        lnkSave.Enabled = False

    End Sub

    Private Sub fp_adoptBrowserCompatability()
        '=====================================================
        'Purpose: This code defines the checking of browser
        '         context.
        '
        '->
        '=====================================================

    End Sub

    Private Sub fp_CheckSecurity(ByVal UID As String)
        '=====================================================
        'Purpose: This code defines the checking of permission
        '         Validate privileges on module for users.
        '          If log-on user is administrator no action is
        '          required, otherwise set privileges from
        '          database
        '
        'Inputs: UID - user ID of valid users
        'Outputs:   None
        'Assumptions:   None
        '
        '->
        '=====================================================
        Dim br_I As Short
        Dim gb_a_EFSSecurity() As Byte
        Dim ls_Rights As String
        Dim bi_Pos As Short

        'Check Main Security
        If (Session("MainSecurity_EFS") = False) Then
            MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If

        Try
            ReDim gb_a_EFSSecurity(7)
            Session("b_AllowRead") = True
            Session("b_AllowUpdate") = True
            Session("b_AllowDeleteEFS") = True
            Session("b_AllowDeleteEFS_Row") = True
            Session("b_AllowAddNew") = True
            Session("b_AllowPrint") = True
            Session("giEFS_SkipEmployeeControl") = True

            For bi_Pos = 0 To 7
                gb_a_EFSSecurity(bi_Pos) = CByte("1")
            Next

            'get security properly
            ls_Rights = gf_GetSecuritySettings(12, Session("gs_UserID"), Session("cnGlobal"), True, False)

            ls_Rights = ls_Rights.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")

            For bi_Pos = 0 To (Len(Trim(ls_Rights)) - 1) Step 2
                Try
                    gb_a_EFSSecurity(br_I) = CByte("1")
                Catch
                End Try

                Try
                    gb_a_EFSSecurity(br_I) = CByte(ls_Rights.Substring(bi_Pos, 1))
                Catch
                End Try

                br_I = br_I + 1
            Next

            'Assign rights
            If Session("gb_SecurityOn") = True Then
                If gb_a_EFSSecurity(0) = 0 Then
                    Session("b_AllowRead") = False
                End If
                If gb_a_EFSSecurity(1) = 0 Then
                    Session("b_AllowUpdate") = False
                End If
                If gb_a_EFSSecurity(2) = 0 Then
                    Session("b_AllowDeleteEFS") = False
                End If
                If gb_a_EFSSecurity(3) = 0 Then
                    Session("b_AllowAddNew") = False
                End If
                If gb_a_EFSSecurity(4) = 0 Then
                    Session("b_AllowDeleteEFS_Row") = False
                End If
                If gb_a_EFSSecurity(5) = 0 Then
                    Session("b_AllowPrint") = False
                End If
                If gvi_NumOfPaidUsers < 5 Then
                    Session("giEFS_SkipEmployeeControl") = True
                Else
                    Session("giEFS_SkipEmployeeControl") = CBool(gb_a_EFSSecurity(6))
                End If
            End If

            If Session("b_AllowRead") = False Then
                MaintainScrollPositionOnPostBack = False
                Response.Write(gs_SecurityPermissionMessage)
                Response.End()
            End If

            If Session("b_AllowAddNew") = True Then
                cmdNew.Enabled = True
            Else
                cmdNew.Enabled = False
            End If

            If Session("b_AllowAddNew") = True Then
                lnkNew.Enabled = True
            Else
                lnkNew.Enabled = False
            End If

            If Session("b_AllowAddNew") = True Then
                cmdNewScheduleID.Enabled = True
            Else
                cmdNewScheduleID.Enabled = False
            End If

            If Session("b_AllowAddNew") = True Then
                lnkNewScheduleID.Enabled = True
            Else
                lnkNewScheduleID.Enabled = False
            End If

            If Session("b_AllowUpdate") = True Then
                cmdUpdate.Enabled = True
            Else
                cmdUpdate.Enabled = False
            End If

            If Session("b_AllowUpdate") = True Then
                lnkUpdate.Enabled = True
            Else
                lnkUpdate.Enabled = False
            End If

            If Session("b_AllowDeleteEFS") = True Then
                cmdDelScheduleID.Enabled = True
            Else
                cmdDelScheduleID.Enabled = False
            End If

            If Session("b_AllowDeleteEFS") = True Then
                lnkdelsched.Enabled = True
            Else
                lnkdelsched.Enabled = False
            End If

            If Session("b_AllowPrint") = True Then
                cmdPrint.Enabled = True
            Else
                cmdPrint.Enabled = False
            End If

            If Session("b_AllowPrint") = True Then
                lnkPrint.Enabled = True
            Else
                lnkPrint.Enabled = False
            End If

            If Session("b_AllowDeleteEFS_Row") = True Then
                cmdDelete.Enabled = True
            Else
                cmdDelete.Enabled = False
            End If

            If Session("b_AllowDeleteEFS_Row") = True Then
                lnkDelete.Enabled = True
            Else
                lnkDelete.Enabled = False
            End If

        Catch ex As Exception
        End Try


    End Sub

    Private Sub fp_SetAttributes()
        '=================================================
        'Purpose: This code defines the Executable events
        '         for different controls
        'Inputs:    None
        'Outputs:   None
        'Assumptions:   None
        '
        '->
        '=================================================

        'add attributes to text box marked as Rate
        'to deal with required shifting of focus
        txtcost.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtcost.Attributes.Add("onblur", "javascript:RatesEdited('txtcost','" & gs_DecimalPlacesForRates & "')")
        txtMarkup.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtMarkup.Attributes.Add("onblur", "javascript:RatesEdited('txtMarkup')")
        txttax1.Attributes.Add("onfocus", "javascript:Focused(this)")
        txttax1.Attributes.Add("onblur", "javascript:RatesEdited('txttax1')")
        txttax2.Attributes.Add("onfocus", "javascript:Focused(this)")
        txttax2.Attributes.Add("onblur", "javascript:RatesEdited('txttax2')")
        txttax3.Attributes.Add("onfocus", "javascript:Focused(this)")
        txttax3.Attributes.Add("onblur", "javascript:RatesEdited('txttax3')")
        cmdNewScheduleID.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../FeeSchedule/AddNewEFS.aspx','AddNew','status=0,top=300,left=250,toolbar=0,height=210,scrollbars=0,resizable=0, width=454');Nwnd.focus();")
        If cmdNewScheduleID.Enabled = True Then
            lnkNewScheduleID.Attributes.Add("href", "JavaScript:var Nwnd= window.open('../FeeSchedule/AddNewEFS.aspx','AddNew','status=0,top=300,left=250,toolbar=0,height=210,scrollbars=0,resizable=0, width=454');Nwnd.focus();")
        End If
        If (Session("b_AllowDeleteEFS_Row") = True) Then
            Me.cmdDelete.Attributes.Add("onclick", "JavaScript:return confirm('Are you sure you want to delete the selected row?');")
            Me.lnkDelete.Attributes.Add("onclick", "JavaScript:return confirm('Are you sure you want to delete the selected row?');")
        End If
        'add attributes to text boxes for empID and expID
        'also to child items in group drop down boxes
        txtEmp.Attributes.Add("OnChange", "JavaScript:Clear('ddEGID')")
        ddEGID.Attributes.Add("OnChange", "JavaScript:Clear('txtEmp')")
        txtExp.Attributes.Add("OnChange", "JavaScript:Clear('ddXGID')")
        ddXGID.Attributes.Add("OnChange", "JavaScript:Clear('txtExp')")

        txtExp.Attributes.Add("Onfocus", "JavaScript:Change(this,'ddXGID')")
        txtEmp.Attributes.Add("Onfocus", "JavaScript:Change(this,'ddEGID')")

        'add attributes to call direct javascript function to load AutoComplete list box
        txtEmp.Attributes.Add("onkeyup", "javascript:GetItemsFS(this,'Emp',event)")
        txtEmp.Attributes.Add("autocomplete", "off")
        txtEmp.Attributes.Add("onblur", "javascript:hideListboxFS('lstMatch','txtEmp')")

        txtExp.Attributes.Add("onkeyup", "javascript:GetItemsFS(this,'Exp',event)")
        txtExp.Attributes.Add("autocomplete", "off")
        txtExp.Attributes.Add("onblur", "javascript:hideListboxFS('lstMatch','txtExp')")


        'add attributes to text boxes for launching control list
        imgListEmp.Attributes.Add("onclick", "javascript:SetList('txtEmp')")
        ImgListExpense.Attributes.Add("onclick", "javascript:SetList('txtExp','" & Session("giEFS_SkipEmployeeControl") & "')")


        imgListEmp.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/ListGlow.gif')")
        imgListEmp.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/List.gif')")

        ImgListExpense.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/ListGlow.gif')")
        ImgListExpense.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/List.gif')")

        'glow the add new, delete, help, cancel and close buttons.
        fp_AllowImageGlowOnButtons()

        txtFind.Attributes.Add("onclick", "javascript:document.getElementById('txtFind').value='';")


        'setting attributes for Classification combo
        cmboClassification.Attributes.Add("onchange", "javascript:setWritableComboAttributes('cmboClassification','txtAddComboItem','lnkShowCombo');")

        'setting attributes for lnkShowCombo link Button
        lnkShowCombo.Attributes.Add("onclick", "javascript:BindToWritableCombo('cmboClassification','txtAddComboItem','lnkShowCombo');return false;")

        'setting attributes for the textbox txtAddComboItem
        txtAddComboItem.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")


    End Sub

    Sub fp_AllowImageGlowOnButtons()

    End Sub

    Private Sub fp_floodEmpExpAndGroupsDropDowns()
        '=====================================================
        'Purpose: This code flood the employee,expense and group
        '         dropdowns
        '
        '->
        '=====================================================

        'flooding dropdown boxes for employee and expense groups
        Try
            ddEGID.DataSource = getTable("Select EGID from EmployeeGroup where IsInActive <> -1;")
            ddEGID.DataValueField = "EGID"
            ddEGID.DataBind()
            ddEGID.Items.Insert(0, "")


            ddXGID.DataSource = getTable("Select XGID from ExpenseGroup where IsInActive <> -1;")
            ddXGID.DataValueField = "XGID"
            ddXGID.DataBind()
            ddXGID.Items.Insert(0, "")
        Catch ex As Exception
        End Try
    End Sub

    Private Function getTable(ByVal sql As String) As DataTable
        '=====================================================
        'Purpose: This code defines the flooding of datatable
        'Inputs: sql statement
        'Outputs:   datatable
        'Assumptions:   None
        '
        '->
        '=====================================================

        'General purpose function to return a datatable
        'from a passed sql string
        Try
            Dim adp As New OleDbDataAdapter(sql, CType(Session("cnGlobal"), OleDbConnection))
            Dim dt As New DataTable
            adp.Fill(dt)
            Return dt

        Catch ex As Exception
        End Try

        Return Nothing
    End Function

    Private Sub fp_floodGrid()
        '=====================================================
        'Purpose: This code defines the flooding of datagrid
        '         based on user selection from dropdown box
        'Inputs: None
        'Outputs:   None
        'Assumptions:   None
        '
        '->
        '=====================================================

        Try
            Dim objOLEDA As OleDbDataAdapter
            Dim objOLECmd As OleDbCommandBuilder
            Dim l_DTTemp As DataTable
            Dim l_StrSort As String

            l_StrSort = "ORDER BY " & gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "GRIDSORTFIELD_EFS", "EmployeeID", True, Session("gs_UserID").ToUpper)

            l_DTTemp = New DataTable

            objOLEDA = New OleDbDataAdapter("Select * from FeeScheduleDetailExp where FSEXPID='" & ddScheduleID.SelectedValue.Trim.Replace("'", "''") & "' " & l_StrSort, CType(Session("cnGlobal"), OleDbConnection))
            objOLECmd = New OleDbCommandBuilder(objOLEDA)
            objOLEDA.Fill(l_DTTemp)

            If Session("SessionExpired") = "False" Then
                grdExpenseFeeSchedule.DataSource = l_DTTemp
                grdExpenseFeeSchedule.DataBind()
            End If

            Session("dt_ExpScheduleDetails") = l_DTTemp
            Session("da_ExpScheduleDetails") = objOLEDA
            ViewState("l_StrSort") = l_StrSort

        Catch ex As Exception
        End Try

    End Sub

    Private Sub fp_floodScheduleIdsDropDown()
        '=====================================================
        'Purpose: This code defines the flooding of ddscheduleid
        '         with defined schedule ids
        'Inputs: None
        'Outputs:   None
        'Assumptions:   None
        '
        '->
        '=====================================================

        Try

            Dim DTTemp As DataTable
            Dim OLEDA As OleDbDataAdapter
            Dim OLECmd As OleDbCommandBuilder

            DTTemp = New DataTable
            OLEDA = New OleDbDataAdapter("Select FSExpID,FSNAME,Status from FeeScheduleExp", CType(Session("cnGlobal"), OleDbConnection))
            OLEDA.Fill(DTTemp)
            OLECmd = New OleDbCommandBuilder(OLEDA)

            'no fee schedule records
            'for the same message has been improvised#3
            If DTTemp.Rows.Count = 0 Then
                'show message, set focus on new expense fee schedule button and call this function
                fp_NoRecordsFound()

                If Session("DelFS") <> "true" Then
                    If Session("b_AllowAddNew") = True Then
                        Page.ClientScript.RegisterClientScriptBlock(GetType(ExpenseFeeSchedule), "Open Window", "<script language=Javascript>var Nwnd= window.open('../FeeSchedule/AddNewEFS.aspx','AddNew','status=0,top=300,left=250,toolbar=0,height=210,scrollbars=0,resizable=0, width=454');Nwnd.focus();</script>")
                    End If
                End If

            Else

                If Session("SessionExpired") = "False" Then
                    ddScheduleID.DataValueField = "FSExpID"
                    ddScheduleID.DataSource = DTTemp
                    ddScheduleID.DataBind()
                End If

                Session("dt_ExpSchedule") = DTTemp
                Session("da_ExpSchedule") = OLEDA

                'Any change in schedule description must be reflected in the assignment screen.
                If Session("NewRecordAdded") = True Then
                    ddScheduleID.SelectedIndex = ddScheduleID.Items.Count - 1
                    Session("NewRecordAdded") = False
                End If

                fp_CheckifSFSAssigned()
            End If

        Catch ex As Exception
        End Try
    End Sub

    Private Sub fp_floodOtherfields()
        '=====================================================
        'Purpose: This code defines the flooding of description
        '         and status
        'Inputs: None
        'Outputs:   None
        'Assumptions:   None
        '
        '->
        '=====================================================

        'flooding description field and status field
        Dim ObjDataRow() As DataRow

        Try

            ObjDataRow = CType(Session("dt_ExpSchedule"), DataTable).Select("FSExpID='" & ddScheduleID.SelectedValue.Trim.Replace("'", "''") & "'")

            'this null check is must, to avoide error while deleting schedule if there are no schedule present in it.
            'and when we select new it flood the first schedule, first schedule desc has to flood there for here required
            If Not IsDBNull(ObjDataRow(0)("FSNAME")) Then
                txtDescription.Text = CStr(ObjDataRow(0)("FSNAME"))
            End If

            If Not IsDBNull(ObjDataRow(0)("Status")) Then
                ddStatus.SelectedValue = CStr(ObjDataRow(0)("Status"))
            End If

            Session("str_status") = ObjDataRow(0)("Status")
            Session("str_desc") = ObjDataRow(0)("FSNAME")
            'datarow that stores the previous selected vlaue of ddscheduleId l
            'before postback
            Session("PrevSchedule") = ddScheduleID.SelectedItem.Text.Trim.Replace("'", "''")

        Catch ex As Exception
        Finally
            ObjDataRow = Nothing
        End Try
    End Sub

    Private Sub ddScheduleID_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ddScheduleID.SelectedIndexChanged
        '=====================================================
        'Purpose: This code defines the selection of ScheduleID
        'Inputs:    sender 
        '           e 
        'Outputs:   None
        'Assumptions:   None
        '
        '->
        '=====================================================
        Try

            'flood grid based on schedule id
            fp_floodGrid()

            'flood description and status field
            fp_floodOtherfields()

            'flood dropdown boxes for employee and expense groups
            fp_floodEmpExpAndGroupsDropDowns()

            Assignvals()

            fp_CheckifSFSAssigned()

            'clear all fields
            fp_clearControls()

        Catch ex As Exception
        End Try
    End Sub

    Private Sub fp_Selectchange()
        '=====================================================
        'Purpose: This code defines the visibility and other
        '         atributes related to different controls
        'Inputs: None
        'Outputs:   None
        'Assumptions:   None
        '
        '->
        '=====================================================

        'flood group dropdowns
        'setting them visible in appropriate index
        'clear all fields
        Dim objDataRow() As DataRow

        Try

            'to recover from subsequest problem based on blank grid , if it is put immidiatly after then
            fp_floodEmpExpAndGroupsDropDowns()
            fp_showDropdowns(True)

            'add check for case of having a blank grid
            If grdExpenseFeeSchedule.SelectedIndex = -1 Then
                'do not try to populate screen for the purpose
                'of avoiding error condition in messing grid after
                'last record is deleted
                'to recover from subsequest problem based on blank grid
                fp_clearControls()

                Exit Sub
            End If
            objDataRow = CType(Session("dt_ExpScheduleDetails"), DataTable).Select("FSCounter='" & grdExpenseFeeSchedule.SelectedItem.Cells(12).Text & "'")
            txtEmp.Text = objDataRow(0)("EmployeeID") & ""
            If objDataRow(0)("EGID") & "" <> "" Then
                gf_HandleMissingComboItem(ddEGID, CStr(objDataRow(0)("EGID")))
            End If

            txtExp.Text = objDataRow(0)("ExpID") & ""

            If objDataRow(0)("XGID") & "" <> "" Then
                gf_HandleMissingComboItem(ddXGID, CStr(objDataRow(0)("XGID")))
            End If


            txttax1.Text = objDataRow(0)("Tax1_Rate") & ""

            txttax2.Text = objDataRow(0)("Tax2_Rate") & ""

            txttax3.Text = objDataRow(0)("Tax3_Rate") & ""

            txtcost.Text = objDataRow(0)("ExpCost") & ""

            txtMarkup.Text = objDataRow(0)("FSExpMarkup") & ""

            If objDataRow(0)("Reimbursable") & "" = 0 Then
                chkReimb.Checked = False
            Else
                chkReimb.Checked = True
            End If

            'flood the classification combo
            If objDataRow(0)("Classification") & "" = "" Then
                cmboClassification.SelectedIndex = 0
                txtAddComboItem.Text = ""
            Else
                cmboClassification.SelectedValue = CStr(objDataRow(0)("Classification"))
                txtAddComboItem.Text = objDataRow(0)("Classification") & ""
            End If

            'flood Priority
            If objDataRow(0)("PriorityNumber") & "" = "" Then
                ddPriorityNum.SelectedIndex = 0
            Else
                ddPriorityNum.SelectedValue = CStr(objDataRow(0)("PriorityNumber"))
            End If

            ddPriorityNum.Visible = True
            lblPriority.Visible = True

            'enable and disable of command buttons
            If Session("b_AllowUpdate") = True Then
                cmdUpdate.Enabled = True
                lnkUpdate.Enabled = True
            End If

            lnkSave.Enabled = False
            cmdSave.Enabled = False


            If Session("b_AllowDeleteEFS_Row") = True Then
                cmdDelete.Enabled = True
            Else
                cmdDelete.Enabled = False
            End If

            If Session("b_AllowDeleteEFS_Row") = True Then
                lnkDelete.Enabled = True
            Else
                lnkDelete.Enabled = False
            End If

        Catch ex As Exception
            fp_clearControls()
        End Try
    End Sub

    Private Sub fp_showDropdowns(ByVal flag As Boolean)
        '=====================================================
        'Purpose: This sets the visibility focus on different controls
        'Inputs: flag - true or false
        'Outputs:   None
        'Assumptions:   None
        '
        '->
        '=====================================================

        If flag = True Then
            'set visibility of text boxes for empid and exp id so that
            'the append properly in essential conditions
            txtEmp.Visible = flag
            ddEGID.Visible = flag
            txtExp.Visible = flag
            ddXGID.Visible = flag
        End If
    End Sub

    Private Sub grdExpenseFeeSchedule_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles grdExpenseFeeSchedule.Init
        '=====================================================
        'Purpose: Apply the decimal formtter
        '
        '->
        '=====================================================

        'apply decimal formatting to grid columns 5 and 9 (rate and amount columns)
        'from 0 to user defined number of places
        'necessary adding since core 7083
        gf_ApplyDecimalFormatterToGridColumn(New Object() {grdExpenseFeeSchedule.Columns(5), grdExpenseFeeSchedule.Columns(9)}, New Object() {"Rate", "Amount"}, False)
    End Sub

    Protected Sub grdExpenseFeeSchedule_ItemCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles grdExpenseFeeSchedule.ItemCommand
        '=====================================================
        'Purpose: This code defines the handling of itemcommand
        'Inputs:    sender 
        '           e 
        'Outputs:   None
        'Assumptions:   None
        '
        '->
        '=====================================================

        Select Case e.CommandArgument.ToString
            Case "SelectRow"
                ViewState("action") = "Select"
            Case "DeleteRow"
                ViewState("action") = "Delete"
        End Select

    End Sub

    Protected Sub grdExpenseFeeSchedule_ItemDataBound(ByVal sender As System.Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles grdExpenseFeeSchedule.ItemDataBound

        ' "1467: Coditional replace of &nbsp with blank
        '------------------------------------------------
        'Purpose: Perform a conditional replace of & nbsp characters with blank
        'prior to testing a column string. The associated code addresses the
        'same issue noted in grids displayed in the module
        '-----------------------------------------------

        If ((e.Item.ItemType = ListItemType.Item) Or (e.Item.ItemType = ListItemType.EditItem) Or (e.Item.ItemType = ListItemType.AlternatingItem)) Then

            If e.Item.Cells(12).Text.Replace("&nbsp;", "").Trim <> "" Then
                CType(e.Item.FindControl("imgDeleteButton"), ImageButton).Attributes.Add("onclick", "javascript: return confirm('Are you sure you want to delete the selected record?');")
            Else
                CType(e.Item.FindControl("imgDeleteButton"), ImageButton).Enabled = False
            End If
            If Not Session("b_AllowDeleteEFS_Row") Then
                CType(e.Item.FindControl("imgDeleteButton"), ImageButton).Enabled = False
                CType(e.Item.FindControl("imgDeleteButton"), ImageButton).ToolTip = "Delete disabled due to security reason"
            End If

        End If
    End Sub

    Private Sub grdExpenseFeeSchedule_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles grdExpenseFeeSchedule.SelectedIndexChanged
        '=====================================================
        'Purpose: This code defines the Selection based on
        'Inputs: None
        'Outputs:   None
        'Assumptions:   None
        '
        '->
        '=====================================================

        If ViewState("action") = "Delete" Then
            fp_DelRecord()
            fp_AddNewMode()
            grdExpenseFeeSchedule.SelectedIndex = -1

        Else
            fp_Selectchange()
            HideControls("Hide Grid")
            pnlSchedule.Style.Add("display", "block")
            Panel1.Style.Add("top", "140px")
            fp_PopulateCmboPriority()
        End If


    End Sub

    Private Sub cmdNew_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdNew.Click
        '=====================================================
        'Purpose: This code defines the new record creation
        '         based on conditions
        'Inputs:    sender 
        '           e 
        'Outputs:   None
        'Assumptions:   None
        '
        '->
        '=====================================================

        'It is also possible to set focus to the grid at this point

        fp_newRecord()

        HideControls("Hide Grid")
    End Sub

    Private Sub fp_newRecord()
        '=====================================================
        'Purpose: This code defines the new record creation
        '         based on conditions
        'Inputs:    None
        'Outputs:   None
        'Assumptions:   None
        '
        '->
        '=====================================================

        'flood dropdown boxes for employee and expense groups
        fp_floodEmpExpAndGroupsDropDowns()
        fp_showDropdowns(True)

        If CType(Session("dt_ExpSchedule"), DataTable).Rows.Count > 0 Then
            'clear all fields
            fp_clearControls()
            'set mode
            cmdNew.Enabled = Session("b_AllowAddNew")
            lnkNew.Enabled = Session("b_AllowAddNew")
            cmdSave.Enabled = True
            lnkSave.Enabled = True
            cmdUpdate.Enabled = False
            lnkUpdate.Enabled = False

        Else

            Page.ClientScript.RegisterClientScriptBlock(GetType(ExpenseFeeSchedule), "Message", "<script language=Javascript> alert('Please Create a New Schedule First.'); </script>")
            ddEGID.Visible = False
            ddXGID.Visible = False
        End If

        'clear classification combo item
        txtAddComboItem.Text = ""

        'entering for new record, hide the ddPriority and labelPriority
        ddPriorityNum.Visible = False
        lblPriority.Visible = False

    End Sub

    Private Sub fp_clearControls()
        '=====================================================
        'Purpose: This code defines the clearing of fields
        'Inputs: None
        'Outputs:   None
        'Assumptions:   None
        '
        '->
        '=====================================================

        'clearing all the fields
        ddEGID.SelectedIndex = -1
        ddXGID.SelectedIndex = -1
        txtEmp.Text = ""
        txtExp.Text = ""
        txtcost.Text = ""
        txtMarkup.Text = ""
        txttax1.Text = ""
        txttax2.Text = ""
        txttax3.Text = ""
        txtAddComboItem.Text = ""
        chkReimb.Checked = False
    End Sub

    Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSave.Click
        fp_saveRecord()
    End Sub

    Private Sub fp_saveRecord()
        '=====================================================
        'Purpose: Save a new fee schedule detail record
        'Inputs:    None
        'Outputs:   None
        'Assumptions:   None
        '
        '->
        '=====================================================
        Dim fl_TempFields() As DataRow
        Dim objDRNewRecord As DataRow
        Dim bi_Temp As Integer
        Try
            If Not Session("b_AllowAddNew") = True Then Exit Sub

            fp_showDropdowns(False)


            'if required fields are missing then exit sub
            If ff_ReqFields() = False Then
                If (txtEmp.Text = "" And ddEGID.SelectedValue = "") Then
                    Page.ClientScript.RegisterClientScriptBlock(GetType(ExpenseFeeSchedule), "Message", "<script language=Javascript>alert('Please choose an " & Session("gs_Employee_CusLabels_0") & " or " & Session("gs_Employee_CusLabels_0") & " Group')</script>")
                Else

                    Page.ClientScript.RegisterClientScriptBlock(GetType(ExpenseFeeSchedule), "Message", "<script language=Javascript>alert('Please choose an " & Session("EC_CustomLabel") & " or " & Session("EC_CustomLabel") & " Group')</script>")

                End If
                fp_showDropdowns(True)
                Exit Sub
            End If

            'creating a new datarow object
            objDRNewRecord = CType(Session("dt_ExpScheduleDetails"), DataTable).NewRow

            objDRNewRecord("FSCounter") = Guid.NewGuid

            objDRNewRecord("FSEXPID") = ddScheduleID.SelectedItem.Text.Trim

            'to add or not parsing the information
            If txtExp.Text <> "" Then

                fl_TempFields = getTable("Select * from Expense").Select("ExpID='" & txtExp.Text.Trim & "'")
                objDRNewRecord("EmployeeID") = txtEmp.Text.Trim
                objDRNewRecord("ExpID") = txtExp.Text.Trim
                objDRNewRecord("EGID") = IIf(ddEGID.SelectedItem.Text.Trim = "", DBNull.Value, ddEGID.SelectedItem.Text.Trim)
                objDRNewRecord("XGID") = IIf(ddXGID.SelectedItem.Text.Trim = "", DBNull.Value, ddXGID.SelectedItem.Text.Trim)

                If txtcost.Text.Trim <> "" Then
                    objDRNewRecord("ExpCost") = CType(txtcost.Text.Trim, Double)
                Else
                    objDRNewRecord("ExpCost") = fl_TempFields(0)("ExpCost")
                End If

                If txtMarkup.Text.Trim <> "" Then
                    objDRNewRecord("FSExpMarkup") = txtMarkup.Text.Trim
                Else
                    objDRNewRecord("FSExpMarkup") = fl_TempFields(0)("ExpMarkup")
                End If

                If txttax1.Text.Trim <> "" Then
                    objDRNewRecord("Tax1_Rate") = CType(txttax1.Text.Trim, Double)
                Else
                    objDRNewRecord("Tax1_Rate") = fl_TempFields(0)("Tax1_Rate")
                End If

                If txttax2.Text.Trim <> "" Then
                    objDRNewRecord("Tax2_Rate") = CType(txttax2.Text.Trim, Double)
                Else
                    objDRNewRecord("Tax2_Rate") = fl_TempFields(0)("Tax2_Rate")
                End If

                If txttax3.Text.Trim <> "" Then
                    objDRNewRecord("Tax3_Rate") = CType(txttax3.Text.Trim, Double)
                Else
                    objDRNewRecord("Tax3_Rate") = fl_TempFields(0)("Tax3_Rate")
                End If

                If chkReimb.Checked = True Then
                    objDRNewRecord("Reimbursable") = -1
                Else
                    objDRNewRecord("Reimbursable") = fl_TempFields(0)("Reimbursable")
                End If

                If txttax1.Text.Trim = "" Then
                    If fl_TempFields(0)("Tax1_Rate") IsNot DBNull.Value Then
                        txttax1.Text = CType(fl_TempFields(0)("Tax1_Rate"), String)
                    End If
                End If
                If txttax2.Text.Trim = "" Then
                    If fl_TempFields(0)("Tax2_Rate") IsNot DBNull.Value Then
                        txttax2.Text = CType(fl_TempFields(0)("Tax2_Rate"), String)
                    End If
                End If
                If txttax3.Text.Trim = "" Then
                    If fl_TempFields(0)("Tax3_Rate") IsNot DBNull.Value Then
                        txttax3.Text = CType(fl_TempFields(0)("Tax3_Rate"), String)
                    End If
                End If
                If txtMarkup.Text.Trim = "" Then
                    If fl_TempFields(0)("ExpMarkup") IsNot DBNull.Value Then
                        txtMarkup.Text = CType(fl_TempFields(0)("ExpMarkup"), String)
                    End If
                End If
                If txtcost.Text.Trim = "" Then
                    If fl_TempFields(0)("ExpCost") IsNot DBNull.Value Then
                        txtcost.Text = CType(fl_TempFields(0)("ExpCost"), String)
                    End If
                End If
                objDRNewRecord("Amount") = ff_calculateAmount()
            Else

                'append null value to datarow if nothing came from form
                fp_initializeValues()
                objDRNewRecord("EmployeeID") = IIf(txtEmp.Text.Trim = "", DBNull.Value, txtEmp.Text.Trim)
                objDRNewRecord("ExpID") = IIf(txtExp.Text.Trim = "", DBNull.Value, txtExp.Text.Trim)
                objDRNewRecord("EGID") = ddEGID.SelectedItem.Text.Trim
                objDRNewRecord("XGID") = ddXGID.SelectedItem.Text.Trim
                objDRNewRecord("ExpCost") = gf_ConvertNumToUSDecimal(txtcost.Text.Trim)
                objDRNewRecord("FSExpMarkup") = txtMarkup.Text.Trim
                objDRNewRecord("Tax1_Rate") = CType(txttax1.Text.Trim, Double)
                objDRNewRecord("Tax2_Rate") = CType(txttax2.Text.Trim, Double)
                objDRNewRecord("Tax3_Rate") = CType(txttax3.Text.Trim, Double)

                If chkReimb.Checked = True Then
                    objDRNewRecord("Reimbursable") = -1
                Else
                    objDRNewRecord("Reimbursable") = 0
                End If
                objDRNewRecord("Amount") = ff_calculateAmount()
            End If

            If txtAddComboItem.Text.Trim = "" Then
                objDRNewRecord("Classification") = DBNull.Value
            Else
                objDRNewRecord("Classification") = IIf(txtAddComboItem.Text.Trim = "Add New ...", DBNull.Value, txtAddComboItem.Text.Trim)
            End If

            'assign priority number (which is max+1 among the existing priority numbers)
            bi_Temp = ff_AssignPriority()
            If bi_Temp <> -1 Then
                objDRNewRecord("PriorityNumber") = CType(bi_Temp, Integer)
            End If

            'update datarow with timezone difference
            objDRNewRecord("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)

            CType(Session("dt_ExpScheduleDetails"), DataTable).Rows.Add(objDRNewRecord)

            CType(Session("da_ExpScheduleDetails"), OleDbDataAdapter).Update(CType(Session("dt_ExpScheduleDetails"), DataTable))

            fp_floodGrid()

            cmdSave.Enabled = False
            lnkSave.Enabled = False

            If Session("b_AllowUpdate") = True Then
                cmdUpdate.Enabled = False
                lnkUpdate.Enabled = False
            End If

            cmdNew.Enabled = Session("b_AllowAddNew")
            lnkNew.Enabled = Session("b_AllowAddNew")
            WriteToEventLogFile(Session("gs_UserID").ToString, "Expense Fee Schedule", "New", ddScheduleID.SelectedItem.Text.Trim)

            fp_PopulateCmbClassification()

            fp_PopulateCmboPriority()
            'to load with blank text
            fp_AddNewMode()
        Catch ex As Exception
            Page.ClientScript.RegisterClientScriptBlock(GetType(ExpenseFeeSchedule), "Message", "<script language=Javascript> alert('The record could not be saved. Please check the entered values.'); </script>")
        End Try
    End Sub

    Private Function ff_AssignPriority() As Integer
        Dim l_StrTempValue As String
        Try
            'to be called within fp_save() only after, inserting a record only
            '
            l_StrTempValue = gf_ExecuteQueryScalar("select max(prioritynumber) from FeeScheduledetailExp where FSExpID='" & ddScheduleID.SelectedValue.Replace("'", "''") & "'", Session("CnGlobal"))
            If l_StrTempValue = "" Then
                Return 1
            Else
                Return CInt(l_StrTempValue) + 1
            End If
        Catch ex As Exception
            Return -1
        End Try

    End Function

    Private Function ff_calculateAmount() As Decimal
        '=====================================================
        'Purpose: This code defines the creation of amount based
        '         on marktup,tax and cost.This is derived by the
        '         sum of tax,cost of expense and markup evaluated
        '         on this sum.
        'Inputs: None
        'Outputs:   the calculated amount
        'Assumptions:   None
        '
        '->
        '=====================================================

        Dim tempTax1, tempTax2, tempTax3, tempCost, tempMarkup As Decimal
        Dim tempAmount, tempSum As Decimal

        tempTax1 = CType(txttax1.Text, Decimal)
        tempTax2 = CType(txttax2.Text, Decimal)
        tempTax3 = CType(txttax3.Text, Decimal)
        tempCost = CType(txtcost.Text, Decimal)
        tempMarkup = CType(txtMarkup.Text, Decimal)

        tempSum = ((tempTax1 / 100) * tempCost) + ((tempTax2 / 100) * tempCost) + ((tempTax3 / 100) * tempCost) + tempCost
        tempSum = tempSum + ((tempMarkup / 100) * (tempSum))

        tempAmount = tempSum

        Return tempAmount
    End Function

    Private Sub fp_initializeValues()

        If txttax1.Text.Trim = "" Then
            txttax1.Text = "0"
        End If

        If txttax2.Text.Trim = "" Then
            txttax2.Text = "0"
        End If

        If txttax3.Text.Trim = "" Then
            txttax3.Text = "0"
        End If

        If txtMarkup.Text.Trim = "" Then
            txtMarkup.Text = "0"
        End If

        If txtcost.Text.Trim = "" Then
            txtcost.Text = "0"
        End If
    End Sub

    Private Function ff_ReqFields() As Boolean
        '=====================================================
        'Purpose: This code defines the checking of required
        '         fields is filled or not
        'Inputs: None
        'Outputs:   True or False based on condition meets
        'Assumptions:   None
        '
        '->
        '=====================================================

        Dim empText As String
        Dim expText As String
        Dim empGrouptext As String
        Dim ExpgroupText As String

        empText = Me.txtEmp.Text
        empGrouptext = Me.ddEGID.SelectedValue
        expText = Me.txtExp.Text
        ExpgroupText = Me.ddXGID.SelectedValue


        If (empText = "" And empGrouptext = "") Or (expText = "" And ExpgroupText = "") Then
            Return False
        Else
            Return True
        End If

    End Function

    Private Sub cmdUpdate_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdUpdate.Click
        '=====================================================
        'Purpose:This is the update click event
        'Inputs:    sender 
        '           e 
        'Outputs:   None
        'Assumptions:   None
        '
        '->
        '=====================================================

        fp_updateRecord()
        fp_showDropdowns(False)
        fp_AddNewMode()
        grdExpenseFeeSchedule.SelectedIndex = -1


    End Sub

    Private Sub fp_updateRecord()
        '=====================================================
        'Purpose: Update the record
        'Inputs:    None
        'Outputs:   None
        'Assumptions:   None
        '
        '->
        '=====================================================
        Dim ObjDataRow() As DataRow
        Try

            If ff_ReqFields() = False Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(ExpenseFeeSchedule), "Message", "<script language=Javascript> alert('some or all required fields are blank'); </script>")
                Exit Sub
            End If

            ObjDataRow = CType(Session("dt_ExpScheduleDetails"), DataTable).Select("FSCounter='" & grdExpenseFeeSchedule.SelectedItem.Cells(12).Text.Trim & "'")
            ObjDataRow(0).BeginEdit()

            'txtEmp.Text.Trim may be empty string if ddEmpGroup is selected, in that case, ddEmpGroup is used
            ObjDataRow(0)("EmployeeID") = txtEmp.Text.Trim
            ObjDataRow(0)("ExpID") = txtExp.Text.Trim
            ObjDataRow(0)("EGID") = IIf(ddEGID.SelectedItem.Text.Trim = "", DBNull.Value, ddEGID.SelectedItem.Text.Trim)
            ObjDataRow(0)("XGID") = IIf(ddXGID.SelectedItem.Text.Trim = "", DBNull.Value, ddXGID.SelectedItem.Text.Trim)

            If txttax1.Text.Trim <> "" Then
                ObjDataRow(0)("Tax1_Rate") = txttax1.Text.Trim
            End If
            If txttax2.Text.Trim <> "" Then
                ObjDataRow(0)("Tax2_Rate") = txttax2.Text.Trim
            End If
            If txttax3.Text.Trim <> "" Then
                ObjDataRow(0)("Tax3_Rate") = txttax3.Text.Trim
            End If
            If txtcost.Text.Trim <> "" Then
                ObjDataRow(0)("ExpCost") = gf_ConvertNumToUSDecimal(txtcost.Text.Trim)
            End If

            If txtMarkup.Text.Trim <> "" Then
                ObjDataRow(0)("FSExpMarkup") = txtMarkup.Text.Trim
            End If

            fp_initializeValues()
            'recalculate amount
            ObjDataRow(0)("Amount") = ff_calculateAmount()
            If chkReimb.Checked = True Then
                ObjDataRow(0)("Reimbursable") = -1
            Else
                ObjDataRow(0)("Reimbursable") = 0
            End If

            If txtAddComboItem.Text.Trim = "" Then
                ObjDataRow(0)("Classification") = DBNull.Value
            Else

                ObjDataRow(0)("Classification") = IIf(txtAddComboItem.Text.Trim = "Add New ...", DBNull.Value, txtAddComboItem.Text.Trim)
            End If

            'update datarow with timezone difference
            ObjDataRow(0)("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)

            ObjDataRow(0).EndEdit()

            CType(Session("da_ExpScheduleDetails"), OleDbDataAdapter).Update(CType(Session("dt_ExpScheduleDetails"), DataTable))

            'if priority number was changed then only call ff_udatePriorityNumber()
            If grdExpenseFeeSchedule.SelectedItem.Cells(14).Text <> ddPriorityNum.SelectedValue Then
                If ff_UpdatePriorityNumber() = True Then
                    'sort the grid according to priority already and then call flood
                    Dim l_strTemp As String = "PriorityNumber Asc"
                    gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "GRIDSORTFIELD_EFS", l_strTemp, True, Session("gs_UserID").ToUpper)
                End If
            End If

            WriteToEventLogFile(Session("gs_UserID").ToString, "Expense Fee Schedule", "Modify", ddScheduleID.SelectedItem.Text.Trim)

            fp_floodGrid()

            fp_PopulateCmbClassification()
        Catch ex As Exception
            'errors are trapped at unit price at fp_floodGrid()

        End Try
    End Sub

    Private Function ff_UpdatePriorityNumber() As Boolean
        Dim l_DataA As OleDbDataAdapter = Nothing
        Dim l_DataT As New DataTable
        Dim l_DataCB As OleDbCommandBuilder = Nothing
        If CType(Session("dt_ExpScheduleDetails"), DataTable).Rows.Count > grdExpenseFeeSchedule.Items.Count Then
            'modification to subsequent problem because of faulty code which disabled going for
            'updation when no records, now reenabled
        ElseIf Not ff_checkGridSortPriorityAsc() Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(ExpenseFeeSchedule), "Message", "<script language=Javascript> alert('To change the Priority Number ,please sort the grid in Ascending Priority No.'); </script>")
        Else
            Try
                Dim l_SelectedIndex As String
                Dim l_I_Counter1 As Integer
                Dim l_OldPriorityOfCurrentRecord, l_CurrentPriority As String
                l_DataA = New OleDbDataAdapter("SELECT FSCounter,PriorityNumber FROM FeeScheduleDetailExp WHERE FSExpID='" + ddScheduleID.SelectedValue.Replace("'", "''") + "' ORDER BY PriorityNumber ASC", CType(System.Web.HttpContext.Current.Session("cnGlobal"), OleDbConnection))
                l_DataA.Fill(l_DataT)
                l_DataCB = New OleDbCommandBuilder(l_DataA)
                l_SelectedIndex = CStr(grdExpenseFeeSchedule.SelectedIndex)

                If l_SelectedIndex = -1 Then
                    Exit Function
                End If

                If CInt(grdExpenseFeeSchedule.SelectedItem.Cells(14).Text.Trim) < CInt(ddPriorityNum.SelectedValue) Then

                    'swap the records between CurrentPriorityNo and NewPriorityNo
                    l_CurrentPriority = grdExpenseFeeSchedule.SelectedItem.Cells(14).Text.Trim
                    l_DataT.Rows(CInt(l_SelectedIndex)).Item(1) = ddPriorityNum.SelectedValue
                    For l_I_Counter1 = CInt(l_SelectedIndex) To ddPriorityNum.SelectedIndex - 1
                        l_OldPriorityOfCurrentRecord = CType(l_DataT.Rows(l_I_Counter1 + 1).Item(1), String)
                        l_DataT.Rows(l_I_Counter1 + 1).Item(1) = l_CurrentPriority
                        l_CurrentPriority = l_OldPriorityOfCurrentRecord
                    Next
                Else
                    'change the records backwards between selected record(includes) to newpriority num(excludes)
                    'swap the records between CurrentPriorityNo and NewPriorityNo
                    l_CurrentPriority = grdExpenseFeeSchedule.SelectedItem.Cells(14).Text.Trim
                    l_DataT.Rows(CInt(l_SelectedIndex)).Item(1) = ddPriorityNum.SelectedValue
                    'set oldprioritynumber for those items starting one less the selected record to newPriorityNumber
                    For l_I_Counter1 = l_SelectedIndex - 1 To ddPriorityNum.SelectedIndex Step -1
                        l_OldPriorityOfCurrentRecord = CType(l_DataT.Rows(l_I_Counter1).Item(1), String)
                        l_DataT.Rows(l_I_Counter1).Item(1) = l_CurrentPriority
                        l_CurrentPriority = l_OldPriorityOfCurrentRecord
                    Next
                End If
                l_DataA.Update(l_DataT)

                Return True
            Catch ex As Exception
                Return False
            Finally
                l_DataA = Nothing
                l_DataT = Nothing
                l_DataCB = Nothing
            End Try
        End If

    End Function

    Private Function ff_checkGridSortPriorityAsc() As Boolean
        'function which checks whether the current sort in grid is ascending of Priority
        'if yes,return true else return false
        'called from ff_UpdatepriorityNumber function
        '
        Dim l_I_PriorityTemp As Integer = -1
        Dim l_I_Counter As Integer
        For l_I_Counter = 0 To grdExpenseFeeSchedule.Items.Count - 1
            If CType(grdExpenseFeeSchedule.Items(l_I_Counter).Cells(14).Text, Double) > l_I_PriorityTemp Then
                l_I_PriorityTemp = CType(grdExpenseFeeSchedule.Items(l_I_Counter).Cells(14).Text, Integer)
                Continue For
            End If
            Return False
        Next
        Return True
    End Function

    Private Sub cmdDelete_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdDelete.Click
        fp_DelRecord()
        fp_AddNewMode()
        grdExpenseFeeSchedule.SelectedIndex = -1
    End Sub

    Private Sub fp_DelRecord()
        Dim l_DataT As New DataTable
        Dim l_DataA As OleDbDataAdapter = Nothing
        Dim l_DataCB As OleDbCommandBuilder = Nothing
        Try


            'delete the record there by that way warning dialog show easy
            CType(Session("dt_ExpScheduleDetails"), DataTable).Select("FSCounter='" & grdExpenseFeeSchedule.SelectedItem.Cells(12).Text.Trim & "'")(0).Delete()

            CType(Session("da_ExpScheduleDetails"), OleDbDataAdapter).Update(CType(Session("dt_ExpScheduleDetails"), DataTable))

            'now reset all change record priority
            Try
                l_DataA = New OleDbDataAdapter("SELECT FSCounter,PriorityNumber FROM FeeScheduleDetailExp WHERE FSExpID='" + ddScheduleID.SelectedValue.Replace("'", "''") + "' ORDER BY PriorityNumber ASC", CType(Session("cnGlobal"), OleDbConnection))
                l_DataA.Fill(l_DataT)
                l_DataCB = New OleDbCommandBuilder(l_DataA)
                Dim j As Integer
                With l_DataT
                    For j = 1 To .Rows.Count
                        If j <> .Rows(j - 1).Item("PriorityNumber") Then
                            .Rows(j - 1).Item("PriorityNumber") = j
                            l_DataA.Update(l_DataT)
                        End If
                    Next
                End With

            Catch ex As Exception
            Finally

                l_DataCB.Dispose()
                l_DataCB = Nothing
                l_DataT.Dispose()
                l_DataT = Nothing
                l_DataA.Dispose()
                l_DataA = Nothing
            End Try

            WriteToEventLogFile(Session("gs_UserID").ToString, "Expense Fee Schedule", "Delete", ddScheduleID.SelectedItem.Text.Trim)

            'flood grid based on schedule id
            fp_floodGrid()
            grdExpenseFeeSchedule.SelectedIndex = -1
            'start append data process again

            fp_Selectchange()

        Catch ex As Exception
        End Try

    End Sub

    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClose.Click
        '=====================================================
        'Purpose:Close
        'Inputs:    sender 
        '           e 
        'Outputs:   None
        'Assumptions:   None
        '
        '->
        '=====================================================

        If (grdExpenseFeeSchedule.Style("display").ToLower = "none") Then
            HideControls("Hide Edit Panel")
            cmdUpdate.Enabled = False
            lnkUpdate.Enabled = False
        Else
            fp_closeform()
        End If
    End Sub

    Private Function ff_chechkDupeID(ByVal id As String) As Boolean
        '=====================================================
        'Purpose: This code defines the checking of duplicate id
        'Inputs: id - schedule id
        'Outputs:   True if the id already exists
        'Assumptions:   None
        '
        '->
        '=====================================================

        Dim objOLECmd As New OleDbCommand("Select count(*) from FeeScheduleExp where FSExpID='" & id.Replace("'", "''") & "'", CType(Session("cnGlobal"), OleDbConnection))
        If objOLECmd.ExecuteScalar > 0 Then
            Return True
        Else
            Return False
        End If
    End Function

    Private Sub fp_AssignCustomLabels()
        '=====================================================
        'Purpose: This code defines the Assigning of custom lables
        '         and provide the feasibility to change instance
        'Inputs: None
        'Outputs:   None
        'Assumptions:   None
        '
        '->
        '=====================================================
        If Session("gs_Employee_CusLabels_0") <> "Employee" Then
            grdExpenseFeeSchedule.Columns(1).HeaderText = CType(Session("gs_Employee_CusLabels_0"), String)

            Label10.Text = Session("gs_Employee_CusLabels_0") & ":"
            Label11.Text = Label11.Text.Replace("Employee", CStr(Session("gs_Employee_CusLabels_0")))

        End If

        If Session("EC_CustomLabel") <> "Expense" Then
            grdExpenseFeeSchedule.Columns(3).HeaderText = CType(Session("EC_CustomLabel"), String)
            Label12.Text = Session("EC_CustomLabel") & ":"
            Label13.Text = Label13.Text.Replace("Expense", CStr(Session("EC_CustomLabel")))

        End If

    End Sub

    Private Sub img_NCancel_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs)
        '=====================================================
        'Purpose: This code defines click event of New cancel button
        'Inputs: None
        'Outputs:   None
        'Assumptions:   None
        '
        '->
        '=====================================================
        fp_cancelNew()
    End Sub

    Private Sub fp_cancelNew()
        '=====================================================
        'Purpose: This code defines the visibility of Panel
        'Inputs: None
        'Outputs:   None
        'Assumptions:   None
        '
        '->
        '=====================================================
        fp_ShowPanel(False, True)

    End Sub

    Private Sub cmdDelScheduleID_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdDelScheduleID.Click
        '=====================================================
        'Purpose: This code defines the deletion of ScheduleID
        'Inputs: sender 
        '        e 
        'Outputs:   None
        'Assumptions:   None
        '
        '->
        '=====================================================
        Session("DelFS") = "true"
        fp_delSchedule()
        fp_AddNewMode()

        HideControls("Hide Edit Panel")

    End Sub

    Private Sub fp_delSchedule()
        '=====================================================
        'Purpose: This code defines the deletion of ScheduleID
        'Inputs: None
        'Outputs:   None
        'Assumptions:   None
        '
        '->
        '=====================================================

        Try

            'viewstate is used to save the value to recursive function call
            ViewState("efsid") = ddScheduleID.Text.Trim

            '#1
            CType(Session("dt_ExpSchedule"), DataTable).Rows(ddScheduleID.SelectedIndex).Delete()

            '#2
            CType(Session("da_ExpSchedule"), OleDbDataAdapter).Update(CType(Session("dt_ExpSchedule"), DataTable))

            '#3
            'flood schedule ids and select last index
            fp_floodScheduleIdsDropDown()

            'Once schedule's deleted then new schedule name is highlited
            ddScheduleID.SelectedIndex = ddScheduleID.Items.Count - 1
            fp_floodGrid()
            fp_floodOtherfields()

            'check if selected schedule is assigned or not
            fp_CheckifSFSAssigned()

            'remove assignment because of deletion while appearing in assignment page
            Dim l_Str As String = String.Empty
            Dim l_cnData As New OleDbConnection
            l_Str = "UPDATE Project "
            l_Str = l_Str + "SET FSExpID = '' "
            l_Str = l_Str + "WHERE FSExpID = '" & CStr(ViewState("efsid")).Replace("'", "''") & "';"
            l_cnData = Session("cnGlobal")
            Dim l_CmdSql As OleDbCommand = New OleDbCommand(l_Str, l_cnData)
            l_CmdSql.ExecuteNonQuery()

            'check if record associated with any file, if so display confirmation dialog
            Dim l_IntCount1 As Integer = 0
            gf_GetLinkFilesCount(FileAttachmentEntryType.ExpenseFeeSchedule, CType(ViewState("efsid"), String), l_IntCount1)

            If l_IntCount1 > 0 Then
                JS.Confirm("There are one or more files linked.\nThe links to the file(s) will be removed. ", "hid_f")
            End If

        Catch ex As Exception
        End Try
    End Sub

    Private Sub cmdNewSchedule_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs)

    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdCancel.Click


        Try
            'unable to edit part becomes blank
            fp_cancelOperation()

            fp_floodEmpExpAndGroupsDropDowns()
            fp_showDropdowns(False)
            fp_AddNewMode()
            grdExpenseFeeSchedule.SelectedIndex = -1

        Catch ex As Exception

        End Try

    End Sub

    Private Sub fp_cancelOperation()

        cmdSave.Enabled = False
        lnkSave.Enabled = False
        cmdUpdate.Enabled = False
        lnkUpdate.Enabled = False
        cmdNew.Enabled = Session("b_AllowAddNew")
        lnkNew.Enabled = Session("b_AllowAddNew")

    End Sub

    Private Sub fp_ShowPanel(ByVal MyVal1 As Boolean, ByVal MyVal2 As Boolean)
        '=====================================================
        'Purpose This code defines the visibility of panels
        'Inputs: MyVal1 - True or False
        '        MyVal2 - True or False
        'Outputs:   None
        'Assumptions:   None
        '
        '->
        '=====================================================

        grdExpenseFeeSchedule.Visible = MyVal2

        lnkHelp.Enabled = MyVal2
        cmdHelp.Enabled = MyVal2
        cmdClose.Enabled = MyVal2
        lnkClose.Enabled = MyVal2
        txtDescription.Enabled = MyVal2
        ddScheduleID.Enabled = MyVal2
        ddStatus.Enabled = MyVal2
        lblstatus.Enabled = MyVal2
        lblDesc.Enabled = MyVal2
        lblShID.Enabled = MyVal2
        cmdFind.Enabled = MyVal2
        txtFind.Enabled = MyVal2
        cmdCancel.Enabled = MyVal2
        lnkCancel.Enabled = MyVal2

        If Session("b_AllowPrint") = True Then
            cmdPrint.Enabled = MyVal2
            lnkPrint.Enabled = MyVal2
        End If

        If Session("b_AllowAddNew") = True Then
            cmdNew.Enabled = MyVal2
            lnkNew.Enabled = MyVal2
        End If

        If Session("b_AllowDeleteEFS") = True Then
            cmdDelScheduleID.Enabled = MyVal2
            lnkdelsched.Enabled = MyVal2
        End If

        If Session("b_AllowDeleteEFS_Row") = True Then
            cmdDelete.Enabled = MyVal2
            lnkDelete.Enabled = MyVal2
        End If

        If Session("b_AllowUpdate") = True Then
            cmdUpdate.Enabled = MyVal2
            lnkUpdate.Enabled = MyVal2

        End If
    End Sub

    Private Sub lnkClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkClose.Click
        '=====================================================
        'Purpose:On close link button
        'Inputs:    sender 
        '           e 
        'Outputs:   None
        'Assumptions:   None
        '
        '->
        '=====================================================
        If (grdExpenseFeeSchedule.Style("display").ToLower = "none") Then
            HideControls("Hide Edit Panel")
            cmdUpdate.Enabled = False
            lnkUpdate.Enabled = False
        Else
            fp_closeform()
        End If
    End Sub

    Private Sub fp_closeform()
        '=====================================================
        'Purpose: When on safely close the modules
        'Inputs:    None
        'Outputs:   None
        'Assumptions:   None
        '
        '->
        '=====================================================

        On Error Resume Next

        'clear sessions used by module
        MaintainScrollPositionOnPostBack = False
        Session("WhereClause") = Nothing
        Session("SortField") = Nothing
        Session("dt_ExpScheduleDetails") = Nothing
        Session("da_ExpScheduleDetails") = Nothing
        Session("dt_ExpSchedule") = Nothing
        Session("da_ExpSchedule") = Nothing
        Session("b_AllowRead") = Nothing
        Session("b_AllowUpdate") = Nothing
        Session("b_AllowDeleteEFS") = Nothing
        Session("b_AllowDeleteEFS_Row") = Nothing
        Session("b_AllowAddNew") = Nothing
        Session("b_AllowPrint") = Nothing
        Session("str_desc") = Nothing
        Session("str_status") = Nothing
        Session("NewRecordAdded") = Nothing

        Session("EFS_OrgDesc") = Nothing
        Session("EFS_OrgStatus") = Nothing
        Session("EFS_FSID") = Nothing
        Session("FeeSch_EmployeeFilterList") = Nothing
        Session("FeeSchSEmpTable") = Nothing
        Session("FeeSch_ExpenseFilterList") = Nothing
        Session("FeeSchExpTable") = Nothing

        'close form
        Page.ClientScript.RegisterClientScriptBlock(GetType(ExpenseFeeSchedule), "Close Window", "<script language=Javascript> LogoutNavigator();</script>")

    End Sub

    Private Sub lnkNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkNew.Click
        fp_newRecord()
        HideControls("Hide Grid")
    End Sub

    Private Sub lnkSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        fp_saveRecord()
    End Sub

    Private Sub lnkUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkUpdate.Click
        fp_updateRecord()
        fp_AddNewMode()
        fp_floodEmpExpAndGroupsDropDowns()
        grdExpenseFeeSchedule.SelectedIndex = -1
    End Sub

    Private Sub lnkCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkCancel.Click
        fp_cancelOperation()
        fp_AddNewMode()
        grdExpenseFeeSchedule.SelectedIndex = -1
    End Sub

    Private Sub lnkDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkDelete.Click
        fp_DelRecord()
        fp_AddNewMode()
        grdExpenseFeeSchedule.SelectedIndex = -1
    End Sub

    Private Sub cmdPrint_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdPrint.Click
        gp_OpenReport("Expense Fee Schedule Report", Session, Page, True, False)
    End Sub

    Private Sub lnkPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkPrint.Click
        gp_OpenReport("Expense Fee Schedule Report", Session, Page, True, False)
    End Sub

    Private Sub grdExpenseFeeSchedule_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles grdExpenseFeeSchedule.SortCommand

        Try
            If Not ff_IsGridSortExpression(e.SortExpression) Then
                Exit Sub
            End If

            Dim l_Da As New OleDbDataAdapter("select * from FeeScheduleDetailExp " + "Where FSExpID ='" + ddScheduleID.SelectedItem.Text.Trim.Replace("'", "''") + "'" & Session("WhereClause"), CType(Session("CnGlobal"), OleDbConnection))
            Dim l_DT As New DataTable
            Dim l_Builder As OleDbCommandBuilder
            l_Builder = New OleDbCommandBuilder(l_Da)
            l_Da.Fill(l_DT)

            Dim l_dv As New DataView(l_DT)

            Session("SortField") = e.SortExpression

            Call fp_setButtonCaption(e.SortExpression)        'for Find button caption

            Dim l_SortString As String
            Dim l_SortNum As Integer = 0
            If ViewState("SortNum") IsNot Nothing Then l_SortNum = CInt(ViewState("SortNum"))
            If l_SortNum Mod 2 = 0 Then
                l_dv.Sort = e.SortExpression + " ASC"
                l_SortString = e.SortExpression + " ASC"
            Else
                l_dv.Sort = e.SortExpression + " DESC"
                l_SortString = e.SortExpression + " DESC"
            End If

            ViewState("SortNum") = l_SortNum + 1

            grdExpenseFeeSchedule.DataSource = l_dv
            grdExpenseFeeSchedule.DataBind()
            ViewState("l_StrSort") = l_SortString


            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "GRIDSORTFIELD_EFS", l_SortString, True, Session("gs_UserID").ToUpper)

        Catch ex As Exception

        End Try

    End Sub

    Private Function ff_IsGridSortExpression(ByVal pExpr As String) As Boolean
        'true only if the expression is the sort expression of one of the grid columns
        If String.IsNullOrEmpty(pExpr) Then
            Return False
        End If
        For Each l_Col As DataGridColumn In grdExpenseFeeSchedule.Columns
            If Not String.IsNullOrEmpty(l_Col.SortExpression) AndAlso String.Equals(l_Col.SortExpression, pExpr, StringComparison.OrdinalIgnoreCase) Then
                Return True
            End If
        Next
        Return False
    End Function

    Private Sub fp_setButtonCaption(ByVal s As String)
        'set the caption for the find button
        Select Case s
            Case "EmployeeID"
                txtFind.Text = "Find " & Session("gs_Employee_CusLabels_0") & " ..."
            Case "FSExpMarkup"
                txtFind.Text = "Find MarkUp"
            Case "EGID"
                txtFind.Text = "Find " & Session("gs_Employee_CusLabels_0") & " Group" & " ..."
            Case "XGID"
                txtFind.Text = "Find " & Session("EC_CustomLabel") & " Group" & " ..."
            Case "Tax1_Rate"
                txtFind.Text = "Find Tax1 ..."
            Case "Tax2_Rate"
                txtFind.Text = "Find Tax2 ..."
            Case "Tax3_Rate"
                txtFind.Text = "Find Tax3 ..."
            Case "Reimbursable"
                txtFind.Text = "Find Reimbursable ..."
            Case "ExpID"
                txtFind.Text = "Find " & Session("EC_CustomLabel") & " ..."
            Case "ExpCost"
                txtFind.Text = "Find Cost ..."
            Case "Amount"
                txtFind.Text = "Find Amount ..."
            Case Else
                txtFind.Text = "Find " & Session("gs_Employee_CusLabels_0") & " ..."
        End Select

    End Sub

    Private Sub lnkdelsched_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkdelsched.Click
        Session("DelFS") = "true"
        fp_delSchedule()
        fp_AddNewMode()

        HideControls("Hide Edit Panel")
    End Sub

    Private Sub lnk_NCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        fp_cancelNew()
    End Sub

    Private Sub img_NHelp_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs)
    End Sub


    Private Sub cmdHelp_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdHelp.Click
    End Sub

    Private Sub cmdFind_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdFind.Click

        Dim l_da As OleDbDataAdapter
        Dim l_DT As DataTable
        Try
            l_DT = New DataTable
            If txtFind.Text = "" Then
                Session("WhereClause") = ""
            ElseIf Session("SortField") <> "" AndAlso ff_IsGridSortExpression(CStr(Session("SortField"))) Then
                Session("WhereClause") = " AND " & Session("SortField")

                'for Reimbursable field search

                Select Case Session("SortField")
                    Case "Reimbursable"
                        If txtFind.Text.Trim.ToUpper = "YES" Then
                            Session("WhereClause") += " like '-1'"
                        ElseIf txtFind.Text.Trim.ToUpper = "NO" Then
                            Session("WhereClause") += " like '0'"
                        Else
                            Session("WhereClause") += " like '%" + txtFind.Text.Trim.Replace("'", "''") + "%'"
                        End If

                    Case Else
                        Session("WhereClause") += " like '%" + txtFind.Text.Trim.Replace("'", "''") + "%'"

                End Select
            Else
                Session("WhereClause") = " AND EmployeeID like '%" + txtFind.Text.Trim.Replace("'", "''") + "%'"

            End If
            l_da = New OleDbDataAdapter("Select * from FeeScheduleDetailExp where FSExpID='" & ddScheduleID.SelectedItem.Text.Trim.Replace("'", "''") & "'" & Session("WhereClause"), CType(Session("cnGlobal"), OleDbConnection))
            l_da.Fill(l_DT)
            'my grid code
            grdExpenseFeeSchedule.DataSource = l_DT
            If l_DT.Rows.Count = 0 Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(ExpenseFeeSchedule), "Alert Message", "<script language=Javascript> alert('Your search did not return any data. Please enter correct search value. To display data without any search criterion, leave the search box blank and click on Find.'); </script>")
                Exit Sub
            Else
                grdExpenseFeeSchedule.DataBind()
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub CheckNameStatusChange()

        Dim OrgDesc As String
        Dim OrgStatus As String

        Dim Tempdesc As String
        Dim tempStatus As String

        OrgDesc = CType(Session("EFS_OrgDesc"), String)
        OrgStatus = CType(Session("EFS_OrgStatus"), String)

        Tempdesc = Me.txtDescription.Text.Trim
        tempStatus = Me.ddStatus.SelectedItem.Text.Trim

        If Tempdesc = OrgDesc And tempStatus = OrgStatus Then
            'no change
            Exit Sub
        End If

        If (OrgDesc <> Nothing Or OrgStatus <> Nothing) AndAlso (Tempdesc <> OrgDesc Or tempStatus <> OrgStatus) Then

            If Tempdesc <> OrgDesc Then
                'desc changed
                UpdateSFSTable("Desc")

                If tempStatus <> OrgStatus Then
                    'status changed
                    UpdateSFSTable("Status")

                End If

            Else
                'update status
                UpdateSFSTable("Status")

            End If
        End If

        Session("EFS_OrgDesc") = txtDescription.Text
        Session("EFS_OrgStatus") = ddStatus.Text


    End Sub


    Private Sub UpdateSFSTable(ByVal FieldName As String)
        Dim ObjDataRow() As DataRow

        If Session("b_AllowUpdate") = False Then
            'no update permission
            Exit Sub
        End If

        ObjDataRow = CType(Session("dt_ExpSchedule"), DataTable).Select("FSExpID='" & Session("PrevSchedule") & "'")

        If ddScheduleID.SelectedIndex <> -1 Then
            ObjDataRow(0).BeginEdit()
            ObjDataRow(0)("FSName") = txtDescription.Text.Trim
            ObjDataRow(0)("Status") = ddStatus.SelectedItem.Text.Trim
            ObjDataRow(0).EndEdit()

            CType(Session("da_ExpSchedule"), OleDbDataAdapter).Update(CType(Session("dt_ExpSchedule"), DataTable))

        End If
    End Sub

    Private Sub Assignvals()
        If Not ddScheduleID.SelectedIndex = -1 Then
            Session("EFS_OrgDesc") = txtDescription.Text.Trim
            Session("EFS_OrgStatus") = ddStatus.SelectedItem.Text.Trim
            Session("EFS_FSID") = ddScheduleID.SelectedItem.Text.Trim

        End If
    End Sub
    Private Sub fp_BuildAJAXDataTables()
        Dim l_StrSQL As String = String.Empty
        Dim l_cnData As New OleDbConnection
        Dim l_dt_Table As DataTable
        l_cnData = Session("cnGlobal")

        If UCase(Session("gs_DataProvider")) = "SQL" Then
            l_StrSQL = "SELECT EmployeeID + ' |. ' + coalesce(EmpFName,'') + ' |. '  + coalesce(EmpLName,'') as ID"

        Else
            l_StrSQL = "SELECT EmployeeID & "" |. "" & EmpFName & "" |. ""  & EmpLName as ID"

        End If

        l_StrSQL += " from Employee WHERE ((Status ='Active'))"
        If chkFilters.Checked Then
            Session("FeeSch_EmployeeFilterList") = gf_GetSettings(l_cnData, "EMP_FILTERS", "", True, UCase(Session("gs_UserID")))
            If Session("FeeSch_EmployeeFilterList") <> "" Then
                l_StrSQL += (" and (EmployeeID IN(" & Session("FeeSch_EmployeeFilterList") & ")) ")
            End If

        End If

        l_dt_Table = gf_GetDataTable(l_cnData, l_StrSQL, 0, 10, 0, True)
        Session("FeeSchSEmpTable") = l_dt_Table
        l_dt_Table = Nothing

        l_StrSQL = "SELECT ExpID + ' |. ' + ExpDescription as ID FROM Expense "

        If Session("giEFS_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And
            Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
            'only employee assigned items can be assigned to assignment

            l_StrSQL += " INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 3 AND EmployeeControl.EmployeeID = '" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') EC "
            l_StrSQL += " ON Expense.ExpID = EC.ControlID "
        End If

        l_StrSQL += " WHERE IsInActive=0 "
        Session("FeeSch_ExpenseFilterList") = gf_GetSettings(l_cnData, "EXPENSE_FILTERS", "", True, UCase(Session("gs_UserID")))
        If chkFilters.Checked Then
            If Session("FeeSch_ExpenseFilterList") <> "" Then
                l_StrSQL += (" AND (ExpID IN(" & Session("FeeSch_ExpenseFilterList") & ")) ")
            End If
        End If


        l_dt_Table = gf_GetDataTable(l_cnData, l_StrSQL, 0, 10, 0, True)
        Session("FeeSchExpTable") = l_dt_Table
        l_dt_Table = Nothing

    End Sub

    Private Sub fp_CheckNo_EFS()

        If CType(Session("dt_ExpSchedule"), DataTable).Rows.Count = 0 Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(ExpenseFeeSchedule), "Message", "<script language=Javascript> alert('Please Create a New Schedule First.'); </script>")
            ddEGID.Visible = False
            ddXGID.Visible = False
        End If
    End Sub

    Private Sub fp_CheckifSFSAssigned()
        'check if schedule id of selected row is assigned to any project or not
        Dim l_cnData As New OleDbConnection
        If ddScheduleID.SelectedIndex = -1 Then
            Exit Sub
        End If

        Dim l_Str As String = String.Empty
        l_Str = "select count(*) from Project where FSExpID='" & ddScheduleID.SelectedItem.Text.Trim.Replace("'", "''") & "';"
        Try

            l_cnData = Session("cnGlobal")
            Dim l_Cmd As New OleDbCommand(l_Str, l_cnData)
            If l_Cmd.ExecuteScalar > 0 Then
                TxtFSAssigned.Text = True
            Else
                TxtFSAssigned.Text = False
            End If
        Catch ex As Exception


        End Try


    End Sub

    Private Sub fp_NoRecordsFound()
        'will be called from, floodScheduleIdDropdown(), funtion, if no records are found
        'disable all fields and focus on new expense fee schedule button

        'disable appropraite fields
        fp_showDropdowns(False)
        cmdPrint.Enabled = False
        lnkPrint.Enabled = False
        cmdDelScheduleID.Enabled = False
        lnkdelsched.Enabled = False
        cmdDelete.Enabled = False
        lnkDelete.Enabled = False
        cmdCancel.Enabled = False
        lnkCancel.Enabled = False
        cmdUpdate.Enabled = False
        lnkUpdate.Enabled = False
        cmdSave.Enabled = False
        lnkSave.Enabled = False
        cmdNew.Enabled = False
        lnkNew.Enabled = False
        cmdFind.Enabled = False
        txtFind.Enabled = False
        lblShID.Enabled = False
        lblDesc.Enabled = False
        lblstatus.Enabled = False
        ddStatus.Enabled = False
        ddScheduleID.Enabled = False
        txtDescription.Enabled = False
        ddScheduleID.Items.Clear()
        txtDescription.Text = ""
        lblWarning.Visible = True
        lblWarning.Text = "There are no existing Expense Fee Schedule records in your datafile"
        'make datagrid invisible
        grdExpenseFeeSchedule.Visible = False
        Session("EFS_NoRecords") = True

    End Sub

    Private Sub fp_ReverseNoRecordsFound()
        If Session("b_AllowPrint") = True Then
            cmdPrint.Enabled = True
            lnkPrint.Enabled = True
        Else
            cmdPrint.Enabled = False
            lnkPrint.Enabled = False
        End If


        If Session("b_AllowDeleteEFS") = True Then

            cmdDelScheduleID.Enabled = True
            lnkdelsched.Enabled = True
        Else

            cmdDelScheduleID.Enabled = False
            lnkdelsched.Enabled = False
        End If

        cmdDelete.Enabled = True
        lnkDelete.Enabled = True
        cmdCancel.Enabled = True
        lnkCancel.Enabled = True
        cmdNew.Enabled = True
        lnkNew.Enabled = True
        cmdFind.Enabled = True
        txtFind.Enabled = True
        lblShID.Enabled = True
        lblDesc.Enabled = True
        lblstatus.Enabled = True
        ddStatus.Enabled = True
        ddScheduleID.Enabled = True
        txtDescription.Enabled = True
        lblWarning.Visible = False
        lblWarning.Text = ""
        grdExpenseFeeSchedule.Visible = True
        Session("EFS_NoRecords") = False
        Session("EFS_AlternateCheck") = False
    End Sub
    Protected Sub chkFilters_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkFilters.CheckedChanged
        fp_BuildAJAXDataTables()
    End Sub

    Private Sub fp_AddNewMode()
        'to avoide defect "unable to edit part becomes blank" , if it is followed by a record addition
        'without using the addnew button

        'make appropriate fields visible
        ddEGID.Visible = True
        ddXGID.Visible = True
        txtEmp.Visible = True
        txtExp.Visible = True

        'make appropriate buttons inactive
        cmdDelete.Enabled = False
        lnkDelete.Enabled = False
        cmdUpdate.Enabled = False
        lnkUpdate.Enabled = False

        'clear all previous text and selections
        fp_clearControls()

        'set appropriate fields active
        If Session("b_AllowAddNew") = True Then
            cmdSave.Enabled = True
        Else
            cmdSave.Enabled = False
        End If

        If Session("b_AllowAddNew") = True Then
            lnkSave.Enabled = True
        Else
            lnkSave.Enabled = False
        End If


        'flood dropdown boxes for employee and expense groups
        fp_floodEmpExpAndGroupsDropDowns()

    End Sub

    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
        '=====================================================
        'Purpose: This code defines the pre_render event
        'Inputs: sender, e - event arguments
        'Outputs:   None
        'Assumptions:   this event is always raised after the server side
        'processing is done and page is ready for browser rendering
        '
        '->
        '=====================================================
        Try

            'assign attributes to assign link
            'first check whether selected item is active or not, if not then dont allow add
            If ddScheduleID.SelectedIndex <> -1 Then
                If ff_CheckInActiveScheduleID() = False Then
                    'in select/save/New/Delete/Cancel and scheduleid load, if inactive then disable assign
                    'else set assign attributes as these events atend item active status
                    cmdAssign.Enabled = ViewState("b_AllowAssign")
                    LnkAssign.Enabled = ViewState("b_AllowAssign")
                    cmdAssign.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../Project/Assign.aspx?VWBY=EFS&SchdlID=" & Server.UrlEncode(ddScheduleID.SelectedItem.Text) & "','Assign','status=0,top=70,left=70,toolbar=0,height=410,scrollbars=1,resizable=1,width=840');Nwnd.focus();return false;")
                    If cmdAssign.Enabled = True Then
                        LnkAssign.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../Project/Assign.aspx?VWBY=EFS&SchdlID=" & Server.UrlEncode(ddScheduleID.SelectedItem.Text) & "','Assign','status=0,top=70,left=70,toolbar=0,height=410,scrollbars=1,resizable=1,width=840');Nwnd.focus();return false;")
                    End If
                    cmdAssign.ToolTip = "Assign Expense Fee Schedule"
                Else

                    cmdAssign.Attributes.Remove("onclick")
                    LnkAssign.Attributes.Remove("onclick")
                    cmdAssign.ToolTip = "Cannot Assign InActive Expense Fee Schedule"
                    cmdAssign.Enabled = False
                    LnkAssign.Enabled = False

                End If
            End If

            'only add attribute if there are items in the dropdown box
            If Session("b_AllowDeleteEFS") = True AndAlso ddScheduleID.Items.Count > 0 Then
                cmdDelScheduleID.Attributes.Add("onclick", "javascript:return confirm('Are you sure you want to delete the selected Expense Fee Schedule?');return false;")
                lnkdelsched.Attributes.Add("onclick", "javascript:return confirm('Are you sure you want to delete the selected Expense Fee Schedule?');return false;")
            Else
                cmdDelScheduleID.Attributes.Remove("onclick")
                lnkdelsched.Attributes.Remove("onclick")
            End If

            If Not grdExpenseFeeSchedule.Visible Then
                cmdSave.Enabled = False
                cmdUpdate.Enabled = False
            End If
            cmdSave.Visible = cmdSave.Enabled
            lnkSave.Visible = cmdSave.Enabled
            cmdUpdate.Visible = cmdUpdate.Enabled
            lnkUpdate.Visible = cmdUpdate.Enabled

            'write records back to viewstates
            ViewState("DelFS") = Session("DelFS")
            ViewState("str_status") = Session("str_status")
            ViewState("str_desc") = Session("str_desc")
            ViewState("EFS_OrgDesc") = Session("EFS_OrgDesc")
            ViewState("PrevSchedule") = Session("PrevSchedule")
            ViewState("EFS_OrgStatus") = Session("EFS_OrgStatus")
            ViewState("EFS_FSID") = Session("EFS_FSID")
            ViewState("EFS_NoRecords") = Session("EFS_NoRecords")
            ViewState("EFS_AlternateCheck") = Session("EFS_AlternateCheck")
            ViewState("NewEFSID") = Session("NewEFSID")
            ViewState("NewRecordAdded") = Session("NewRecordAdded")
            ViewState("SortField") = Session("SortField")
            ViewState("WhereClause") = Session("WhereClause")
            ViewState("FeeSch_EmployeeFilterList") = Session("FeeSch_EmployeeFilterList")

        Catch ex As Exception
        End Try
    End Sub

    Private Function ff_CheckInActiveScheduleID() As Boolean
        Dim l_cmd As OleDbCommand = Nothing
        Try
            l_cmd = New OleDbCommand("SELECT Count(*) FROM FeeScheduleExp WHERE FSExpID='" & ddScheduleID.SelectedItem.Text.Replace("'", "''") & "' AND status<>'Active'", CType(Session("cnGlobal"), OleDbConnection))
            If l_cmd.ExecuteScalar > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
        Finally
            l_cmd.Dispose()
            l_cmd = Nothing
        End Try
    End Function

    Protected Sub lnkAttachFiles_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkAttachFiles.Click
        If ddScheduleID.SelectedIndex <> -1 Then
            Dim l_esfid As String = CType(ddScheduleID.SelectedItem.Text, String)
            Dim l_strTemp As String
            l_strTemp = "<script language=Javascript> var Wnd=window.open('../FileAttach/FileAttach.aspx?" & "ID=" & l_esfid
            l_strTemp = l_strTemp & "&Type=" & FileAttachmentEntryType.ExpenseFeeSchedule & "'"
            If (l_esfid) <> "" Then
                ClientScript.RegisterClientScriptBlock(GetType(ExpenseFeeSchedule), "MyWin", l_strTemp + ",'FileAttach','status=0,top=200,left=300,toolbar=0,height=430,scrollbars=1,resizable=1, width=630');Wnd.focus()</script>")
            End If
        End If

    End Sub

    Public Sub HideControls(Optional ByVal pMode As String = "Hide Grid")
        Dim l_StrTmp As String

        l_StrTmp = pMode.Trim.ToUpper
        If l_StrTmp = "Hide Edit Panel".Trim.ToUpper Then
            ddScheduleID.Enabled = True
            pnlSchedule.Style.Add("display", "block")
            grdExpenseFeeSchedule.Style.Add("display", "block")
            Panel1.Style.Add("display", "none")
            txtFind.Style.Add("display", "block")
            cmdFind.Style.Add("display", "block")
            cmdSave.Enabled = False
            lnkSave.Enabled = False
            lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/Expense_Fee_Schedule_List.htm','false')")
            cmdHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/Expense_Fee_Schedule_List.htm','false')")
            lnkClose.Text = "Close"
            cmdClose.ImageUrl = "~/imagescss/icons_Small/cancel.png"
            txtFind.Visible = True
            lnkAttachFiles.Visible = True
            cmdAttachFiles.Visible = True
        ElseIf l_StrTmp = "Hide Grid".Trim.ToUpper Then
            ddScheduleID.Enabled = False
            pnlSchedule.Style.Add("display", "none")
            grdExpenseFeeSchedule.Style.Add("display", "none")
            Panel1.Style.Add("display", "block")
            Panel1.Style.Add("top", "50px")
            txtFind.Style.Add("display", "none")
            cmdFind.Style.Add("display", "none")
            lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/Expense_Fee_Schedule_Details.htm','false')")
            cmdHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/Expense_Fee_Schedule_Details.htm','false')")
            lnkClose.Text = "Return"
            cmdClose.ImageUrl = "~/imagescss/icons_Small/arrow_undo.png"
            txtFind.Visible = False
            lnkAttachFiles.Visible = False
            cmdAttachFiles.Visible = False
        End If

    End Sub

    Protected Sub lnkEmpProjFilters_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkEmpProjFilters.Click
        Session("ReturnURL") = ""
        gp_OpenFilterWindow("Employee", Me.Page, "txtEmp")
    End Sub


    Protected Sub lnkExpensFilters_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkExpensFilters.Click
        Session("ReturnURL") = ""
        gp_OpenFilterWindow("EXPENSE", Me.Page, "txtExp")
    End Sub

    Protected Sub txtEmp_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtEmp.TextChanged
        txtExp.Focus()
    End Sub

    Public Sub fp_PopulateCmbClassification()

        Dim l_TDBSQL As String
        'here any change in classifications in either expense or employee are again propagated in the gl screen
        If UCase(Session("gs_DataProvider")) = "JET" Then
            l_TDBSQL = "SELECT DISTINCT Classification FROM"
            l_TDBSQL = l_TDBSQL + " ("
            l_TDBSQL = l_TDBSQL + " SELECT DISTINCT EmpTitle as Classification FROM Employee"
            l_TDBSQL = l_TDBSQL + " UNION "
            l_TDBSQL = l_TDBSQL + " SELECT DISTINCT Classification FROM FeeScheduleDetailExp"
            l_TDBSQL = l_TDBSQL + " )"
            l_TDBSQL = l_TDBSQL + " WHERE Classification <> ''"
        Else
            l_TDBSQL = "SELECT DISTINCT tblTemp.Classification FROM"
            l_TDBSQL = l_TDBSQL + " ("
            l_TDBSQL = l_TDBSQL + " SELECT DISTINCT EmpTitle as Classification FROM Employee"
            l_TDBSQL = l_TDBSQL + " UNION "
            l_TDBSQL = l_TDBSQL + " SELECT DISTINCT Classification FROM FeeScheduleDetailExp"
            l_TDBSQL = l_TDBSQL + " ) as tblTemp"
            l_TDBSQL = l_TDBSQL + " WHERE Classification is not null"

        End If

        cmboClassification.DataSource = gf_GetDataTable2(CType(Session("cnGlobal"), OleDbConnection), l_TDBSQL)
        cmboClassification.DataTextField = "Classification"
        cmboClassification.DataValueField = "Classification"
        cmboClassification.DataBind()
        cmboClassification.Items.Insert(0, "")
        cmboClassification.Items.Insert(cmboClassification.Items.Count, "Add New ...")

    End Sub

    'the following function will be called while loading form or clicking new or
    'editing, this is because the grid has no priority no when loading or adding
    Public Sub fp_PopulateCmboPriority(Optional ByVal pSelectedItem As String = "")
        Dim l_TDBSQL As String

        l_TDBSQL = "SELECT DISTINCT PriorityNumber FROM "
        l_TDBSQL = l_TDBSQL + "FeeScheduleDetailExp WHERE FSExpID='" & ddScheduleID.SelectedValue.Replace("'", "''") & "' ORDER BY PriorityNumber ASC"

        ddPriorityNum.DataSource = gf_GetDataTable2(CType(Session("cnGlobal"), OleDbConnection), l_TDBSQL)
        ddPriorityNum.DataTextField = "PriorityNumber"
        ddPriorityNum.DataValueField = "PriorityNumber"
        ddPriorityNum.DataBind()

    End Sub

    Protected Sub cmdAttachFiles_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdAttachFiles.Click
        lnkAttachFiles_Click(Nothing, Nothing)
    End Sub
End Class
