' Builds the vendor edit page on each request: it first stops any request whose session is stale
' or lacks vendor access, then on first load loads permissions, fills lookup lists and date
' dropdowns, and opens either the vendor named in the query string or a blank new vendor.
' Permission flags are read from the security table into Session keys by fp_GetVendorSecurity, and
' the other methods turn them into enabled or hidden controls, so they must be read first. Every
' request then reapplies the edit-mode locks, decimal places, the list and the return URL that
' points back to this vendor.
Imports System.Data.SqlClient
Imports System.Data.OleDb

Partial Public Class Vendor_VendorEdit
    Inherits System.Web.UI.Page


    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' A session whose stored ID differs from the live session ID is treated as expired;
        ' Response.End stops the request here, so nothing below runs.
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If

        If Session("MainSecurity_Vendor") = False Then
            MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If

        ' Runs on every request, including postbacks, so the client always has the current decimal
        ' setting.
        txtDecPlaces.Value = Session("No_Decimals")
        gp_AddGlobalClientVar(Me.Page)

        ' Re-hidden on every request, so any panel shown earlier starts hidden again after a
        ' postback.
        PanelToShow.Style.Add("visibility", "hidden")


        If Not Page.IsPostBack Then


            If System.Web.HttpContext.Current.Session("Mode") = "HOST" Then
                chkWebUser.Style.Add("display", "none")
            End If

            fp_FillEmpSecurity()

            ' Gives client script a lower-case date mask with a two-digit year, e.g. "M/d/yyyy"
            ' becomes "m/d/yyyy" and then "m/d/yy".
            currentDateString.Value = System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.ToLower
            currentDateString.Value = currentDateString.Value.Replace("yyyy", "yy")
            Session("EmpMode") = ""
            lblEmpDep.Text = Session("CompanyCustomLabel").ToString & ":"
            fp_GetEmployeeSecurity(Session("gs_UserID").ToString)
            fp_FillEmpSecurity()
            ' Must come before fp_ImplementVendorSecurity, which only reads the Session flags
            ' filled here.
            fp_GetVendorSecurity(Session("gs_UserID").ToString)
            fp_ImplementVendorSecurity()
            Session("fs_EmpLastSortOrder") = "ASC"
            fp_RefreshVendorTotals()
            fp_GetVendorCustomLabel()
            If Session("VNDRCustonLabel") & "" <> "" Then
            End If
            fp_GetEmployeeSettings()
            fp_SetDefaultCulture()

            gp_FillDateDropdowns(ddHireMonth, ddHireDay, ddHireYear, False)
            gp_FillDateDropdowns(ddReleaseMonth, ddReleaseDay, ddReleaseYear, False)
            gp_FillDateDropdowns(ddRemindMonth, ddRemindDay, ddRemindYear, False)
            gp_FillDateDropdowns(ddNxtRemindMonth, ddNxtRemindDay, ddNxtRemindYear, False)

            fp_FillDropdownLists()
            fp_FillReminderForDD()
            fp_FillCurrencyDD()
            fp_GetVendorGroups()
            fp_BuildRemindersFor_DataTable()

            ' The start and end dates worked out from the selected shortcut are copied into the
            ' two date boxes.
            gp_selStaticDate(cmbDateShortCuts.SelectedItem.Text, fs_StartDate, fs_EndDate)
            txtStartDate.Text = fs_StartDate
            txtEndDate.Text = fs_EndDate


            ' Opens an existing vendor only when an ID is given and it is not just a pair of
            ' single quotes, which is what an empty ID looks like inside the quotes that ReturnURL
            ' adds.
            If Not Request.Params("EmployeeID") = Nothing AndAlso Not Request.Params("EmployeeID") = "''" Then
                If Not Request.Params("pRowindex") = Nothing Then
                    ' When pRowindex is sent, RowIndexForSelection must also be a valid integer,
                    ' or Integer.Parse throws.
                    ViewState("rowIndex") = Integer.Parse(Request.Params("pRowindex"))
                    ViewState("RowIndexForSelection") = Integer.Parse(Request.Params("RowIndexForSelection"))
                    ViewState("CurrentPageNo") = Request.Params("CurrentPageNo")
                End If

                fp_ProcessSessionVariables(True, True, Request.Params("EmployeeID").ToString.Trim)
                txtEmpCR.Attributes.Add("onblur", "javascript:getFeeScheduleDetail();")

                hdnVenEditFocus.Value = 3
            Else
                ' With no usable ID the page starts a new record, so the New buttons are turned
                ' off and rate edits use a different blur handler.
                fp_ClickNew()
                txtEmpCR.Attributes.Add("onblur", "javascript:RatesEdited('txtEmpCR')")
                cmdNew.Enabled = False
                lnkNew.Enabled = False
            End If

            fp_HideShowControls()

            fp_ControlAttributes()
            ' Reads txtEmpID.Enabled, so it has to run after the load-or-new branch has set up the
            ' record.
            fp_EnableDisableControls()


            gp_SetDDmonthDDdayLocation(ddHireMonth, ddHireDay)
            gp_SetDDmonthDDdayLocation(ddReleaseMonth, ddReleaseDay)
            gp_SetDDmonthDDdayLocation(ddRemindMonth, ddRemindDay)
            gp_SetDDmonthDDdayLocation(ddNxtRemindMonth, ddNxtRemindDay)

            'Attach files 
            Dim fs_LinkFilesCount As String
            Dim fs_TaskCount As String


            'Attach files 
            fs_LinkFilesCount = gf_GetLinkFilesCount(FileAttachmentEntryType.Vendor, txtEmpID.Text.Trim, 0)
            cmdLinkFile.ToolTip = fs_LinkFilesCount
            lnkAttachFiles.ToolTip = fs_LinkFilesCount
            'Task
            fs_TaskCount = gf_GetTodoListsCount(enTables.Employee, txtEmpID.Text.Trim, 0)
            cmdViewTasks.ToolTip = fs_TaskCount
            lnkViewTasks.ToolTip = fs_TaskCount

        Else
            ' On postback any pending clone ID is cleared so it applies only to the first load
            ' after cloning.
            If Session("NewECloneID") <> "" Then
                Session("NewECloneID") = ""
            End If
        End If


        ' The ID box is locked here and opened again below unless the page is in Edit mode, so
        ' only a record that is not being edited can take a new ID.
        txtEmpID.Enabled = False
        If Session("EmpMode") = "Edit" Then
            ' In Edit mode saving depends on the update right, and the tooltip counts are fetched
            ' again on each request.
            cmdSave.Enabled = Session("AllowUpdate_Vendor")
            lnkSave.Enabled = Session("AllowUpdate_Vendor")
            'Attach files 
            Dim fs_LinkFilesCount As String
            Dim fs_TaskCount As String
            'Attach files 
            fs_LinkFilesCount = gf_GetLinkFilesCount(FileAttachmentEntryType.Vendor, txtEmpID.Text.Trim, 0)
            cmdLinkFile.ToolTip = fs_LinkFilesCount
            lnkAttachFiles.ToolTip = fs_LinkFilesCount
            'Task
            fs_TaskCount = gf_GetTodoListsCount(enTables.Employee, txtEmpID.Text.Trim, 0)
            cmdViewTasks.ToolTip = fs_TaskCount
            lnkViewTasks.ToolTip = fs_TaskCount
        End If
        If Session("EmpMode") = "Edit" Then
            txtEmpID.Enabled = False
        Else
            txtEmpID.Enabled = True
        End If

        Dim iRetVal As Short
        ' A configured value of 0 decimal places is kept. Only a negative result falls back to 2.
        iRetVal = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "MODULE_MISC_DECIMAL_PLACES", "2", False, "")
        If iRetVal >= 0 Then
            ' Kept in Decimal_Places, a separate Session key from the No_Decimals value sent to
            ' the client above.
            Session("Decimal_Places") = iRetVal
        Else
            Session("Decimal_Places") = 2
        End If

        fp_FillList()

        ' SUPERVISOR is skipped, so that user's security dropdown keeps whatever state it already
        ' has.
        If Not (Session("gs_UserID").ToString = "SUPERVISOR") Then
            If Session("MainSecurity_SECURITY") Then
                ' With security rights the dropdown follows one specific stored setting; without
                ' them the false flag disables it.
                ddEmpSecurity.Enabled = gf_GetSingleSecuritySetting(28, 1, 6)
            Else
                ddEmpSecurity.Enabled = Session("MainSecurity_SECURITY")
            End If
        End If


        ' The ID is wrapped in single quotes, e.g. V100 gives
        ' "Vendor\VendorEdit.aspx?EmployeeID='V100' ", which is the form the check on EmployeeID
        ' expects.
        Session("ReturnURL") = "Vendor\VendorEdit.aspx?EmployeeID='" & txtEmpID.Text.Trim & "' "
    End Sub

    Private Sub fp_FillDropdownLists()
        Dim dt As New DataTable
        ' Upper bound 3 means four slots, matching the 0 To 3 loop; each role's value is its
        ' index.
        Dim ra_VendorRole(3) As String
        Dim dr As DataRow
        Dim iCount As Short

        ra_VendorRole(0) = "Default"
        ra_VendorRole(1) = "Principal/Management"
        ra_VendorRole(2) = "Billing"
        ra_VendorRole(3) = "Time and Expense"


        dt.TableName = "VenRoleTable"
        dt.Columns.Add("VenRole")
        dt.Columns("VenRole").AllowDBNull = True
        dt.Columns.Add("VenRoleIndex")
        dt.Columns("VenRoleIndex").AllowDBNull = False

        For iCount = 0 To 3
            dr = dt.NewRow
            dr.Item("VenRoleIndex") = iCount
            dr.Item("VenRole") = ra_VendorRole(iCount)
            dt.Rows.Add(dr)
        Next

        ddEmpRole.DataSource = dt
        ddEmpRole.DataTextField = "VenRole"
        ddEmpRole.DataValueField = "VenRoleIndex"
        ddEmpRole.DataBind()
        dt = Nothing
    End Sub

    Private Sub fp_EnableDisableControls()

        ' Task buttons are enabled only while the ID is locked, i.e. for a record already saved; a
        ' record with an editable ID has nothing to attach tasks to.
        If txtEmpID.Enabled = False Then
            cmdTasks.Enabled = True
            lnkTasks.Enabled = True
            cmdViewTasks.Enabled = True
            lnkViewTasks.Enabled = True
        Else
            cmdTasks.Enabled = False
            lnkTasks.Enabled = False
            cmdViewTasks.Enabled = False
            lnkViewTasks.Enabled = False
        End If

    End Sub
    Private Sub fp_GetVendorGroups()
        Dim Str As String = String.Empty

        ' Both queries build ID as "EGID |. name |. inactive flag", e.g. "G1 |. Sales |. -1"; the
        ' SQL form turns a null name into '' and any inactive value other than '-1' into '0'.
        If UCase(Session("gs_DataProvider")) = "SQL" Then

            Str = "SELECT  EGID + ' |. ' +coalesce(EGName,'') + ' |. ' + (CASE WHEN EmployeeGroup.IsInActive= '-1' THEN '-1' ELSE '0' END) AS ID, EGName AS NAME from EmployeeGroup where IsVendorGroup=-1;"
        Else
            Str = "SELECT  EGID & "" |. ""  & EGName& "" |. ""  & IsInActive AS ID, EGName AS NAME from EmployeeGroup where IsVendorGroup=-1;"
        End If

        Try
            ' Errors are swallowed, so a failed query leaves Session("VendorGroupDataTable") as it
            ' was.
            dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), Str, 0, 100, Session("MaximumRecords"), False)
            Session("VendorGroupDataTable") = dt

        Catch ex As Exception
        Finally
        End Try

    End Sub
    Private Sub fp_GetVendorSecurity(ByVal UID As String)
        'To get the Vendor Permissions from the UserSecurity table in db.

        Dim ra_GetSecurityRow() As Byte
        Dim sSecurity As String
        Dim i, k As Short

        ReDim ra_GetSecurityRow(15)

        ' Every right starts granted, so with security off, or with a slot the stored string does
        ' not cover, the user keeps full access.
        Session("AllowRead_Vendor") = True
        Session("AllowUpdate_Vendor") = True
        Session("AllowDelete_Vendor") = True
        Session("AllowAddNew_Vendor") = True
        Session("AllowReadUpdateDel_For_Emp") = True
        Session("AllowUpdateVendorGroup") = True
        Session("AllowShowReminder") = True
        Session("AllowReadRate") = True
        Session("AllowToReadHistoryVendor") = True
        Session("AllowToReadDetailTab") = True
        Session("showCostOnAccountTabven") = True


        For i = 0 To ra_GetSecurityRow.Length - 1
            ra_GetSecurityRow(i) = "1"
        Next

        If Session("gb_SecurityOn") = True Then

            sSecurity = gf_GetSecuritySettings(29, UID, Session("cnGlobal"), True, False)
            ' Each pass fills the empty slots it finds, but the filled text can form a new "||";
            ' e.g. "|0||||1|" becomes "|0|1||1|1|" after one pass and "|0|1|1|1|1|" after the
            ' second.
            sSecurity = sSecurity.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
            If Left(sSecurity, 1) = "|" Then
                ' Drops both the leading and the trailing bar, e.g. "|0|1|1|" gives "0|1|1", so
                ' the flags sit at even positions.
                sSecurity = Mid(sSecurity, 2, sSecurity.Length - 2)
            End If

            Try
                ' Reads one character every two positions, so each flag must be a single
                ' character; k counts the slots filled.
                For i = 0 To Len(Trim(sSecurity)) - 1 Step 2

                    Try
                        ' The slot is reset to 1 before parsing, so a character that does not
                        ' convert to a Byte leaves that right granted, and slots past 15 are
                        ' skipped by the empty Catch.
                        ra_GetSecurityRow(k) = "1"
                    Catch

                    End Try
                    Try
                        ra_GetSecurityRow(k) = sSecurity.Substring(i, 1)
                    Catch

                    End Try

                    k += 1
                Next

            Catch ex As Exception
            End Try


            ' Slot 0 is read access; without it the request ends with the permission message.
            If ra_GetSecurityRow(0) = 0 Then
                Session("AllowRead_Vendor") = False
            End If
            If Session("AllowRead_Vendor") = False Then
                MaintainScrollPositionOnPostBack = False
                Response.Write(gs_SecurityPermissionMessage)
                Response.End()
            End If

            ' Slots 1 to 4, 6 and 10 to 14 map to the flags below; the other slots are never read.
            If ra_GetSecurityRow(1) = 0 Then
                Session("AllowUpdate_Vendor") = False

            End If
            If ra_GetSecurityRow(2) = 0 Then
                Session("AllowDelete_Vendor") = False

            End If
            If ra_GetSecurityRow(3) = 0 Then
                Session("AllowAddNew_Vendor") = False

            End If
            If ra_GetSecurityRow(4) = 0 Then

                Session("AllowReadUpdateDel_For_Emp") = False
            End If
            If ra_GetSecurityRow(6) = 0 Then

                Session("AllowUpdateVendorGroup") = False
            End If

            ' These flags are set back to true before their slots are checked, so only the stored
            ' string can turn them off.
            Session("AllowShowReminder") = True
            Session("AllowReadRate") = True

            Session("AllowToReadHistorytab") = True
            Session("AllowToReadDetailTab") = True
            If ra_GetSecurityRow(10) = 0 Then

                Session("AllowShowReminder") = False
            End If
            If ra_GetSecurityRow(11) = 0 Then

                Session("AllowReadRate") = False
            End If
            If ra_GetSecurityRow(12) = 0 Then

                Session("AllowToReadHistoryVendor") = False
            End If
            If ra_GetSecurityRow(13) = 0 Then

                Session("AllowToReadDetailTab") = False

            End If

            If ra_GetSecurityRow(14) = 0 Then

                Session("showCostOnAccountTabven") = False

            End If

        End If
    End Sub

    Private Sub fp_ImplementVendorSecurity()
        'Implement the given permissions to the form controls.

        cmdNew.Enabled = Session("AllowAddNew_Vendor")
        lnkNew.Enabled = Session("AllowAddNew_Vendor")
        cmdClone.Enabled = Session("AllowAddNew_Vendor")
        lnkClone.Enabled = Session("AllowAddNew_Vendor")
        ' An editable ID marks a new record, so saving follows the add-new right; otherwise it
        ' follows the update right.
        If txtEmpID.Enabled = True Then
            cmdSave.Enabled = Session("AllowAddNew_Vendor")
            lnkSave.Enabled = Session("AllowAddNew_Vendor")
        Else
            cmdSave.Enabled = Session("AllowUpdate_Vendor")
            lnkSave.Enabled = Session("AllowUpdate_Vendor")
        End If

        ' If the flag was never set, the group controls keep their current state.
        If Not Session("AllowUpdateVendorGroup") Is Nothing Then


            If Session("AllowUpdateVendorGroup") = True Then
                txtVendorDefaultGroup.Enabled = True
                imgLstDefaultGroup.Enabled = True
            Else
                txtVendorDefaultGroup.Enabled = False
                imgLstDefaultGroup.Enabled = False
                ' Removing onclick also stops the picker image from running its client script.
                imgLstDefaultGroup.Attributes.Remove("onclick")
            End If
        End If

        ' Without the cost right the cost labels are hidden, their header cells are collapsed to
        ' zero width and both tables are narrowed and shifted to fill the gap.
        If Not Session("showCostOnAccountTabven") Then

            Label51.Visible = Session("showCostOnAccountTabven")
            lblUnBilledAmt_Cost.Visible = Session("showCostOnAccountTabven")
            Label2.Visible = Session("showCostOnAccountTabven")
            lblBilledCost.Visible = Session("showCostOnAccountTabven")
            thc_CostofBilled.Style.Add("width", "0")
            Table2.Style.Add("border-left", "1px solid #808080")
            Table3.Style.Add("border-left", "1px solid #808080")
            thc_Unbilledcost.Style.Add("width", "0")
            Table2.Style.Add("width", "70%")
            Table3.Style.Add("width", "70%")
            Table2.Style.Add("left", "50px")
            Table3.Style.Add("left", "50px")

        End If
    End Sub

    Private Sub fp_GetEmployeeSettings()
        ' The per-user sort field defaults to EmployeeID, giving "ORDER BY EmployeeID", and is
        ' looked up with the user ID in upper case.
        Session("fs_EmpOrderBy") = "ORDER BY " & gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "EMP_GRID_SORTFLD", "EmployeeID", True, Session("gs_UserID").ToUpper)
        fs_MaxRecords = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "MAX_RECORDS", Session("MaximumRecords"), False, "")
    End Sub


End Class
