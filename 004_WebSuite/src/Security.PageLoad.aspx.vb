Imports System.Web.UI.WebControls

Partial Public Class Security
    Inherits System.Web.UI.Page

    ' Rows of the right grid: module ID, module name, caption, on/off (see fp_CreateAccessSettings).
    Dim f_DtAccessName As New DataTable

    Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If
        fp_GetSecurity(Session("gs_UserID").ToString)
        fp_SetModuleList()
        f_DtAccessName.Columns.Add("MODID")
        f_DtAccessName.Columns.Add("MODNAME")
        f_DtAccessName.Columns.Add("ACCESSNAME")
        f_DtAccessName.Columns.Add("Rights", GetType(Boolean))
        If Not IsPostBack Then
            txtEmployee.Text = IIf(Request.QueryString("EmpID") & "" = "", Session("gs_UserID"), Request.QueryString("EmpID"))
            txtEmployee_TextChanged(Nothing, Nothing)
        Else
            fp_LoadSettings()
        End If
        ' The profile window (NSS) works on this employee or profile.
        Session("SUser") = txtEmployee.Text.Trim
    End Sub

    ''' <summary>
    ''' Module IDs and names of the left grid. Module N is flag N of the module 0 string (see the MAIN_
    ''' constants and gp_GetMainSecurity), 1 to 73 as in EmployeeView's fp_AssignSecurityDefaults; its
    ''' name is the one fp_CreateAccessSettings takes for it, whose Cases run in module order.
    ''' </summary>
    Private Sub fp_SetModuleList()
        Dim laNames() As String = {Session("Activity_CustomLabel"), "Billing Schedule", "Archive", "Billing", Session("Budget_CustomLabel"),
            Session("Client_CustomLabel"), Session("CompanyCustomLabel"), Session("TECustomLabel"), Session("gs_Employee_CusLabels_0"),
            Session("ELCustomLabel"), "Service Fee Schedule", "Expense Fee Schedule", "Invoice Review", "Payment", "User Preferences",
            Session("gs_Project_CusLabels_0"), "Standard Reports", "Custom Reports", "Report Center", "Global Settings",
            Session("EC_CustomLabel"), "Utilities Menu", "Timer", "Import", "Export", "Reminder", "Find", "Security",
            Session("VNDRCustonLabel"), "Custom Labels", Session("gs_Project_CusLabels_0") & "/" & Session("gs_Employee_CusLabels_0") & " Control",
            "Integration", Session("Estimate_CustomLabel"), "Document Management", "Log Viewer", "Currency Manager", "Message", "Terms",
            "Retainer History", "Auto Complete", "Credit Memo", Session("gs_Project_CusLabels_0") & " Journal", "Navigators",
            Session("PurchaseOrder_CustomLabel"), "Chart of Accounts", Session("VNDRCustonLabel") & " Bill", "Dashboard",
            Session("gs_Project_CusLabels_0") & " Journal Category", "Personal Time Off", "Reviewer", "Attachments", "Assign",
            "Memorized Invoices", "Allocate Hours and Units", "To-Do-List", "Workflow", "Deposits", "Pay " & Session("VNDRCustonLabel") & " Bills",
            "Write Checks", "Transfer Funds", "General Journal", "Accounts Payable", "Accounts Receivable", "Account Journal",
            "Bank Account Journal", "Credit Card", "Credit Card Payment", "Enter Credit", "Print Checks", "Reconcile",
            Session("gs_Project_CusLabels_0") & " Center", "Collections", "Overtime Calculator"}
        GS_SEC_MODULE_IDS = ""
        For liID As Integer = 1 To laNames.Length
            GS_SEC_MODULE_IDS &= liID & "|"
        Next
        GS_SEC_MODULE_NAMES = String.Join("|", Array.ConvertAll(laNames, Function(o) (o & "").Trim))
    End Sub

    ''' <summary>
    ''' Reads the module 0 string of the employee (or profile) in txtEmployee, password|security bit|one
    ''' flag per module, into fs_Pwd, fs_SecurityBitPattern and fs_Settings, and builds the module list.
    ''' </summary>
    Private Sub fp_LoadSettings()
        Dim lsAll As String = gf_GetSecuritySettings(0, txtEmployee.Text.Trim, Session("cnGlobal"), False, ddShowList.SelectedValue = "Security Profiles")
        Dim laFields() As String = (lsAll & "||").Split("|"c)
        fs_Pwd = laFields(0)
        fs_SecurityBitPattern = laFields(1)
        fs_Settings = lsAll.Substring(Math.Min(lsAll.Length, laFields(0).Length + laFields(1).Length + 2))
        fp_CreateleftGrid(GS_SEC_MODULE_IDS, GS_SEC_MODULE_NAMES, fs_Settings)
    End Sub

    ''' <summary>f_DtModule (and its view f_DV): MODID, MODNAME, Rights, one row per module; module N's right is flag N of pSettings (missing = on).</summary>
    Private Sub fp_CreateleftGrid(ByVal pIDs As String, ByVal pNames As String, ByVal pSettings As String)
        Dim laIDs() As String = pIDs.TrimEnd("|"c).Split("|"c)
        Dim laNames() As String = pNames.Split("|"c)
        Dim laFlags() As String = pSettings.Split("|"c)
        f_DtModule = New DataTable
        f_DtModule.Columns.Add("MODID")
        f_DtModule.Columns.Add("MODNAME")
        f_DtModule.Columns.Add("Rights", GetType(Boolean))
        For liRow As Integer = 0 To laIDs.Length - 1
            Dim liFlag As Integer = CInt(laIDs(liRow)) - 1
            f_DtModule.Rows.Add(laIDs(liRow), laNames(liRow), liFlag >= laFlags.Length OrElse laFlags(liFlag).Trim <> "0")
        Next
        f_DV = New DataView(f_DtModule)
    End Sub

    ''' <summary>Shows the employee or profile typed in txtEmployee: its modules on the left, the first module's rights on the right.</summary>
    Protected Sub txtEmployee_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtEmployee.TextChanged
        fp_LoadSettings()
        chkSecurity.Checked = fs_SecurityBitPattern <> "0"
        GrdModule.DataSource = f_DV
        GrdModule.DataBind()
        GrdModule.SelectedIndex = 0
        GrdModule_SelectedIndexChanged(Nothing, Nothing)
    End Sub

    ''' <summary>Right grid: the rights of the selected module, from its own settings string.</summary>
    Private Sub GrdModule_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles GrdModule.SelectedIndexChanged
        Dim lsModID As String = GrdModule.SelectedItem.Cells(1).Text
        Dim lsName As String = f_DtModule.Select("MODID='" & lsModID & "'")(0)("MODNAME")
        fp_CreateAccessSettings(lsModID, lsName, gf_GetSecuritySettings(CInt(lsModID), txtEmployee.Text.Trim, Session("cnGlobal"), True, ddShowList.SelectedValue = "Security Profiles"))
    End Sub

    Private Sub btnSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSave.Click, lnkSave.Click
        If ddShowList.SelectedValue = "Security Profiles" Then
            fp_SaveUpdateTemplate()
        Else
            fp_Save(False)
        End If
    End Sub

    Private Sub btnReset_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnReset.Click, lnkReset.Click
        fp_ReSet()
        txtEmployee_TextChanged(Nothing, Nothing)
    End Sub

End Class
