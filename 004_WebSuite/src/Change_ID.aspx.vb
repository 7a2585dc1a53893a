Imports System.Data.SqlClient
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Partial Public Class ChangeID
    Inherits System.Web.UI.Page
    Dim ls_msg As String
    Dim fs_SQL As String
    Dim f_dsCommon As New DataSet
    Dim f_MsgTable As String = ""
    Dim fb_IsGroup As Boolean = False
    Dim f_lsLogTable As String = ""
#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub


#End Region

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If

        'Check if the user has permission to access this page,security item-utility option(chnages id)
        If Session("MainSecurity_UTILITIES") = False Or gf_GetSingleSecuritySetting(22, 4, 8) = False Then

            MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If
        ' This runs on every request, including postbacks, so the save prompt always follows the
        ' posted state of chkMerge.
        fp_setControlAttributes()
        If Not Page.IsPostBack Then
            ' Permissions and labels are applied only on the first load. The radio items' Enabled
            ' and Text values are then carried in view state across postbacks.
            fp_SetSecurity()
            lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/Change_ID.htm',false)")
            cmdHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/Change_ID.htm',false)")
            fp_SetCustomLabels()
            '' code  for merge option of client id
            If gf_GetSingleSecuritySetting(6, 1, 16) = True Then
                If Session("MainSecurity_CLIENT") = True Then
                    SelectIDtoChange_SelectedIndexChanged(Nothing, Nothing)
                    fp_FillSelectedID()
                End If
            End If

        End If
        ' This runs after the load logic so focus reflects the current field contents.
        fp_SetFocus()
    End Sub
    Private Sub fp_SetFocus()
        ' Focus moves to the next empty step. With merge and both IDs it goes to Save, with merge
        ' and only the old ID to the merge box, with no old ID to the old box, and otherwise to
        ' the new ID box.
        If txtOldID.Text <> "" And CmbMergeID.Text <> "" And chkMerge.Checked = True Then
            cmdSave.Focus()
        ElseIf chkMerge.Checked = True And txtOldID.Text <> "" Then
            CmbMergeID.Focus()
        ElseIf txtOldID.Text = "" Then
            txtOldID.Focus()
        ElseIf txtOldID.Text <> "" Then
            txtNewID.Focus()
        End If
    End Sub
    Private Sub fp_setControlAttributes()
        ' The new ID is passed through CleanString when the field loses focus.
        txtNewID.Attributes.Add("onblur", "javascript:CleanString(this)")
        If chkMerge.Checked = True Then
            ' The prompt appears only when both the old ID and the merge ID have a value.
            ' Cancelling it stops the postback.
            cmdSave.Attributes.Add("onclick", "javascript:if(document.getElementById('txtOldID').value && document.getElementById('CmbMergeID').value!='') {return confirm('Are you sure you want to merge this ID?Since this process involves major changes to the database, make sure all users log out. Also, close all Web Suite screens before proceeding.');return false;}")
            lnkSave.Attributes.Add("onclick", "javascript:if(document.getElementById('txtOldID').value && document.getElementById('CmbMergeID').value!='') {return confirm('Are you sure you want to merge this ID?Since this process involves major changes to the database, make sure all users log out. Also, close all Web Suite screens before proceeding.');return false;}")
        Else
            cmdSave.Attributes.Add("onclick", "javascript:if(document.getElementById('txtOldID').value && document.getElementById('txtNewID').value!='') {return confirm('Are you sure you want to change this ID? Since this process involves major changes to the database, make sure all users log out. Also, close all Web Suite screens before proceeding.');return false;}")
            lnkSave.Attributes.Add("onclick", "javascript:if(document.getElementById('txtOldID').value && document.getElementById('txtNewID').value!='') {return confirm('Are you sure you want to change this ID? Since this process involves major changes to the database, make sure all users log out. Also, close all Web Suite screens before proceeding.');return false;}")
        End If

    End Sub
    'Set the security permission
    Private Sub fp_SetSecurity()
        ' This counts the disabled radio items. Item indices are fixed: 0 client, 1 activity, 2
        ' employee, 3 SFS, 4 budget, 5 project, 6 expense category, 7 vendor, 8 EFS, 9 estimate.
        ' The markup order must match.
        Dim iCount As Integer = 0

        'Validate the Account security permission 
        If Session("MainSecurity_AC") = False Or (gf_GetSingleSecuritySetting(1, 1, 12) = False) Then
            SelectIDtoChange.Items(1).Enabled = False
            iCount += 1
        End If
        'validate the Client security permission 
        If Session("MainSecurity_CLIENT") = False Or (gf_GetSingleSecuritySetting(6, 1, 16) = False) Then
            SelectIDtoChange.Items(0).Enabled = False
            iCount += 1
        End If
        'Validate the Project security permission
        If Session("MainSecurity_PROJECT") = False Or (gf_GetSingleSecuritySetting(16, 1, 16) = False) Then
            SelectIDtoChange.Items(5).Enabled = False
            iCount += 1
        End If
        'Validate the Expense Category security permission
        If Session("MainSecurity_EC") = False Or (gf_GetSingleSecuritySetting(21, 1, 12) = False) Then
            SelectIDtoChange.Items(6).Enabled = False
            iCount += 1
        End If
        'Validating Employee permission
        If Session("MainSecurity_EMPLOYEE") = False Or (gf_GetSingleSecuritySetting(9, 1, 13) = False) Then
            SelectIDtoChange.Items(2).Enabled = False
            iCount += 1
        End If
        'Validating Vendor permission
        If Session("MainSecurity_Vendor") = False Or (gf_GetSingleSecuritySetting(29, 1, 15) = False) Then
            SelectIDtoChange.Items(7).Enabled = False
            iCount += 1
        End If
        'Validating Sponsor Fund Source permission
        If Session("MainSecurity_SFS") = False Or (gf_GetSingleSecuritySetting(11, 1, 8) = False) Then
            SelectIDtoChange.Items(3).Enabled = False
            iCount += 1
        End If
        'Validating Engineering Fund source permission
        If Session("MainSecurity_EFS") = False Or (gf_GetSingleSecuritySetting(12, 1, 8) = False) Then
            SelectIDtoChange.Items(8).Enabled = False
            iCount += 1
        End If
        'Validating BudgetID
        If Session("MainSecurity_BUDGET") = False Or (gf_GetSingleSecuritySetting(5, 1, 10) = False) Then
            SelectIDtoChange.Items(4).Enabled = False
            iCount += 1
        End If
        'Validate Estimate ID permission
        If Session("MainSecurity_ESTIMATE") = False Or (gf_GetSingleSecuritySetting(33, 1, 10) = False) Then
            SelectIDtoChange.Items(9).Enabled = False
            iCount += 1
        End If
        'Disply the error message if all the field are disabled
        If iCount = 10 Then
            MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If
    End Sub
    'Get all the custom labels and display it in Radiobutton List.
    Private Sub fp_SetCustomLabels()
        'Get Client Custom label
        If Not Session("Client_CustomLabel") Is Nothing Then
            ' The session value is trimmed through late binding, so it must be a string.
            If Session("Client_CustomLabel").Trim <> "" Then
                'Assign Custom label to the Radiobuttonlist 
                SelectIDtoChange.Items(0).Text = Session("Client_CustomLabel") & " ID"
            End If
        End If
        'Get Employee Custom label
        If Not Session("gs_Employee_CusLabels_0") Is Nothing Then
            If Session("gs_Employee_CusLabels_0").Trim <> "" Then
                'Assign Custom label to the Radiobuttonlist 
                SelectIDtoChange.Items(2).Text = Session("gs_Employee_CusLabels_0") & " ID"
            Else
                SelectIDtoChange.Items(2).Text = "Employee ID"
            End If
        End If
        'Get Vendor Custom label
        If Not Session("VNDRCustonLabel") Is Nothing Then
            If Session("VNDRCustonLabel").Trim <> "" Then
                'Assign  Custom label to the Radiobuttonlist 
                SelectIDtoChange.Items(7).Text = Session("VNDRCustonLabel") & " ID"
            Else
                SelectIDtoChange.Items(7).Text = "Vendor ID"
            End If
        End If
        'Get Project Custom label
        If Not Session("gs_Project_CusLabels_0") Is Nothing Then
            If Session("gs_Project_CusLabels_0").Trim <> "" Then
                'Assign Custom label to the Radiobuttonlist 
                SelectIDtoChange.Items(5).Text = Session("gs_Project_CusLabels_0") & " ID"
            End If
        End If
        'Get Budget Custom label
        If Not Session("Budget_CustomLabel") Is Nothing Then
            If Session("Budget_CustomLabel").Trim <> "" Then
                'Assign Custom label to the Radiobuttonlist 
                SelectIDtoChange.Items(4).Text = Session("Budget_CustomLabel") & " ID"
            Else
                SelectIDtoChange.Items(4).Text = "Budget ID"
            End If
        End If
        'Get Estimate Custom label
        If Not Session("Estimate_CustomLabel") Is Nothing Then
            If Session("Estimate_CustomLabel").Trim <> "" Then
                'Assign Custom label to the Radiobuttonlist 
                SelectIDtoChange.Items(9).Text = Session("Estimate_CustomLabel") & " ID"
            Else
                SelectIDtoChange.Items(9).Text = "Estimate ID"
            End If
        End If
        'Get Activity Custom label
        If Not Session("Activity_CustomLabel") Is Nothing Then
            If Session("Activity_CustomLabel").Trim <> "" Then
                'Assign Custom label to the Radiobuttonlist 
                SelectIDtoChange.Items(1).Text = Session("Activity_CustomLabel") & " ID"
            Else
                SelectIDtoChange.Items(1).Text = "Activity ID"
            End If
        End If
        'Get Expense Category Custom label
        If Not Session("EC_CustomLabel") Is Nothing Then
            If Session("EC_CustomLabel").Trim <> "" Then
                'Assign Custom label to the Radiobuttonlist 
                SelectIDtoChange.Items(6).Text = Session("EC_CustomLabel") & " ID"
            Else
                SelectIDtoChange.Items(6).Text = "Expense ID"
            End If
        End If
    End Sub
    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        ' Typing '[' empties the box, so bracketed text cannot be entered by hand.
        txtOldID.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'SelectedID',true)")
        txtOldID.Attributes.Add("autocomplete", "off")
        txtOldID.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtOldID')")
        ' This is set in PreRender, so it sees visibility after the event handlers have run. A
        ' hidden merge box gets no lookup script.
        If CmbMergeID.Visible = True Then
            CmbMergeID.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'SelectedID',true)")
            CmbMergeID.Attributes.Add("autocomplete", "off")
            CmbMergeID.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','CmbMergeID')")
        End If
    End Sub
End Class
