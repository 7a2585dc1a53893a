' Builds the employee and project pick lists for the vendor bills page and handles the Close,
' Cancel and New toolbar actions. fp_FillList writes SQL in one of two dialects, chosen by the
' session data provider, and stores the resulting DataTables in the Session keys VendorBillsVendor
' and VendorBillsProject. Per-user ID filter settings are turned into SQL literals by
' fp_QuoteIdList before they go into IN clauses. Cancel and New reset the toolbar from the session
' permission flags and then call fp_FillList and fp_FillActExpItems, so the lists match the
' current filter checkbox. Each link button just calls its image-button handler.
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports CrystalDecisions.CrystalReports.Engine

Partial Public Class frmVendorBills
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Both queries return a single column, ID, that joins the fields with " |. ". The SQL Server
    ''' form uses + and coalesce so that one null part does not null the whole string. Exceptions
    ''' are swallowed, so after a failure the Session entries may keep older values, or only the
    ''' employee list may be updated.
    ''' </summary>
    Private Sub fp_FillList()
        Dim ld_Rst As DataTable = Nothing
        Dim ls_SQL As String = ""
        Dim ls_EmpList As String
        Dim ls_ProjList As String
        Dim lb_Project As Boolean

        Try
            ' UCase makes the provider match case-insensitive; any value other than SQL uses the
            ' ampersand form with double-quoted literals.
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                ls_SQL = "SELECT EmployeeID + ' |. ' + coalesce(EmpLName,'') + ' |. '  + coalesce(EmpFName,'') + ' |. ' + coalesce(EmpMI,'') + ' |. ' +  coalesce(EmpTitle,'') + ' |. ' + coalesce(EmpCompany,'')  as ID"
            Else
                ls_SQL = "SELECT EmployeeID & "" |. "" & EmpLName & "" |. ""  & EmpFName & "" |. "" & EmpMI & "" |. "" &  EmpTitle  & "" |. "" &  EmpCompany as ID"
            End If
            ' Only employees with IsSub = -1 are listed, and a null Status counts as active.
            ls_SQL &= " FROM Employee WHERE ( IsSub = -1 AND (Status IS NULL OR Status='Active')) "

            ' The user's EMP_FILTERS setting is read by upper-cased user ID and trimmed of one
            ' trailing comma before quoting.
            ls_EmpList = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "EMP_FILTERS", , , UCase(Session("gs_UserID")))
            If ls_EmpList.EndsWith(",") Then ls_EmpList = ls_EmpList.Substring(0, ls_EmpList.Length - 1)
            ls_EmpList = fp_QuoteIdList(ls_EmpList)

            ' The filter is applied only when the checkbox is ticked and the quoted list is
            ' non-empty, which keeps an empty IN () out of the SQL.
            If chkFilters.Checked AndAlso ls_EmpList <> "" Then
                ls_SQL &= " AND EmployeeID IN (" & ls_EmpList & ") "
            End If

            ls_SQL &= " ORDER BY EmployeeID;"

            ld_Rst = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), ls_SQL, 1, 10, CInt(Session("MaximumRecords")))

            Session("VendorBillsVendor") = ld_Rst

            ' Vendor Bills Project
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                ls_SQL = "SELECT ProjectID + ' |. ' + coalesce(ProjectName,'') AS ID FROM Project "
            Else
                ls_SQL = "SELECT ProjectID & "" |. ""  & ProjectName AS ID FROM Project "
            End If

            ' The project query has three shapes: the employee-control join here, the plain active
            ' list when UseProjectCtrl is False, and the vendor-based project control query when a
            ' vendor ID is present.
            If Session("giVB_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper() <> "SUPERVISOR" Then
                ' Single quotes in the user ID are doubled. The inner join keeps only projects
                ' named by ControlType = 1 rows for the current user.
                ls_SQL += " INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = '" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') EC "
                ls_SQL &= " ON Project.ProjectID = EC.ControlID "
                ls_SQL &= " WHERE (ProjectStatus IS NULL OR ProjectStatus='Active') "

                ls_ProjList = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "PROJ_FILTERS", , , UCase(Session("gs_UserID")))
                If ls_ProjList.EndsWith(",") Then ls_ProjList = ls_ProjList.Substring(0, ls_ProjList.Length - 1)
                ls_ProjList = fp_QuoteIdList(ls_ProjList)

                If chkFilters.Checked AndAlso ls_ProjList <> "" Then
                    ls_SQL &= "AND ProjectID IN(" & ls_ProjList & ") "
                End If

                ls_SQL &= "  ORDER BY ProjectID;"
            Else
                Dim strProject As String = String.Empty
                ' A missing UseProjectCtrl value fails the IsNothing test and falls through to the
                ' vendor-based branch.
                If Not IsNothing(Session("UseProjectCtrl")) AndAlso Session("UseProjectCtrl") = False Then
                    ' Not include project control

                    ls_SQL &= " WHERE (ProjectStatus IS NULL OR ProjectStatus='Active') "

                    strProject = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "PROJ_FILTERS", , , UCase(Session("gs_UserID")))
                    If strProject.EndsWith(",") Then strProject = strProject.Substring(0, strProject.Length - 1)
                    strProject = fp_QuoteIdList(strProject)

                    If chkFilters.Checked AndAlso strProject <> "" Then
                        ls_SQL &= "AND ProjectID IN(" & strProject & ") "
                    End If

                    ls_SQL &= "  ORDER BY ProjectID;"
                Else
                    If txtVendorID.Text.Trim <> "" Then
                        'check if this vendor has control, then only show controled projects else show all projects
                        If UCase(Session("gs_DataProvider")) = "SQL" Then
                            ls_SQL = "SELECT ProjectID + ' |. ' + coalesce(ProjectName,'') AS ID  "
                        Else
                            ls_SQL = "SELECT ProjectID & "" |. ""  & ProjectName AS ID "
                        End If
                        ' The derived table myProj unions projects with ControlType = 1 control
                        ' rows naming this vendor with projects that have no ControlType = 1 rows
                        ' at all. The IS NOT NULL test further down makes the LEFT JOIN behave
                        ' like an inner join. Both parts require ProjectControlOff = 0 and Status
                        ' exactly 'Active'.
                        ls_SQL &= "FROM (SELECT Project.ProjectID, Project.ProjectName "
                        ls_SQL &= "FROM Project "
                        ls_SQL &= "LEFT JOIN ProjectControl ON Project.ProjectID = ProjectControl.ProjectID "
                        ls_SQL &= "WHERE (ProjectStatus = 'Active') AND ProjectControlOff = 0 "

                        strProject = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "PROJ_FILTERS", , , UCase(Session("gs_UserID")))
                        If strProject.EndsWith(",") Then strProject = strProject.Substring(0, strProject.Length - 1)
                        strProject = fp_QuoteIdList(strProject)

                        If chkFilters.Checked AndAlso strProject <> "" Then
                            ls_SQL &= "AND Project.ProjectID IN(" & strProject & ") "
                            ' lb_Project records that the filter was applied, so the same IN list
                            ' is repeated in the later union parts; otherwise those parts would
                            ' ignore the user's filter.
                            lb_Project = True
                        End If

                        ls_SQL &= " AND (ProjectControl.ProjectID IS NOT NULL) AND (ProjectControl.ControlType=1) "
                        ls_SQL &= " AND (ProjectControl.ControlID='" & Replace(txtVendorID.Text.Trim, "'", "''") & "') "

                        ls_SQL &= " UNION ALL  SELECT Project.ProjectID, Project.ProjectName "
                        ls_SQL &= " FROM Project"
                        ls_SQL &= " Left Join"
                        ls_SQL &= " ("
                        ls_SQL &= " SELECT ProjectControl.ProjectID FROM ProjectControl  WHERE ControlType=1) "
                        ls_SQL &= " dProjectControl ON Project.ProjectID = dProjectControl.ProjectID  "
                        ls_SQL &= " WHERE (ProjectStatus = 'Active') AND (((dProjectControl.ProjectID) Is  Null)) AND ProjectControlOff = 0 "

                        If lb_Project = True Then
                            ls_SQL &= "AND Project.ProjectID IN(" & strProject & ") "
                        End If

                        ls_SQL &= ") as myProj "

                        ' The third part adds every active project with ProjectControlOff = -1,
                        ' whatever its control rows. For example, A controlled by vendor V, B
                        ' controlled only by vendor W, C with no control rows, and D with
                        ' ProjectControlOff = -1 give A, C and D for vendor V. This query has no
                        ' ORDER BY.
                        ls_SQL &= "UNION ALL "

                        If UCase(Session("gs_DataProvider")) = "SQL" Then
                            ls_SQL &= "SELECT ProjectID + ' |. ' + coalesce(ProjectName,'') AS ID  "
                        Else
                            ls_SQL &= "SELECT ProjectID & "" |. ""  & ProjectName AS ID "
                        End If

                        ls_SQL &= "FROM Project WHERE ((ProjectStatus = 'Active') AND ProjectControlOff = -1) "

                        If lb_Project = True Then
                            ls_SQL &= "AND Project.ProjectID IN(" & strProject & ") "
                        End If
                    Else
                        ' If employee control is set up only (show projects not controled or controled by this employee)
                        ' If employee control is not set up (show all projects)
                        ls_SQL &= " WHERE (ProjectStatus IS NULL OR ProjectStatus='Active') "

                        strProject = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "PROJ_FILTERS", , , UCase(Session("gs_UserID")))
                        If strProject.EndsWith(",") Then strProject = strProject.Substring(0, strProject.Length - 1)
                        strProject = fp_QuoteIdList(strProject)

                        If chkFilters.Checked AndAlso strProject <> "" Then
                            ls_SQL &= "AND ProjectID IN(" & strProject & ") "
                        End If

                        ls_SQL &= "  ORDER BY ProjectID;"
                    End If
                End If
            End If

            ' The same fetch call serves every project branch; the result replaces
            ' VendorBillsProject.
            ld_Rst = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), ls_SQL, 1, 10, CInt(Session("MaximumRecords")))

            Session("VendorBillsProject") = ld_Rst
        Catch ex As Exception

        Finally

        End Try

    End Sub


    ''' <summary>
    ''' Parses a comma-separated ID list into quoted SQL literals joined by commas. Whitespace
    ''' outside quotes is dropped, even inside an ID ("E 2" becomes E2). Single-quoted text keeps
    ''' commas and spaces, and two quotes inside it give one. Empty items are skipped. For example,
    ''' "E1, 'O''Neil', ,E 2" traces to E1, then O'Neil, then an empty item that is skipped, then
    ''' E2, and returns 'E1','O''Neil','E2'. An unclosed quote takes the rest of the text literally.
    ''' </summary>
    Private Function fp_QuoteIdList(ByVal as_List As String) As String
        Dim lo_Items As New System.Collections.Generic.List(Of String)
        Dim lo_Item As New System.Text.StringBuilder()
        Dim lb_InQuote As Boolean = False
        Dim li_Pos As Integer = 0

        ' Nothing returns an empty string, so callers leave out their IN clause.
        If as_List Is Nothing Then Return ""

        While li_Pos < as_List.Length
            Dim lc_Char As Char = as_List(li_Pos)
            If lb_InQuote Then
                If lc_Char = "'"c Then
                    If li_Pos + 1 < as_List.Length AndAlso as_List(li_Pos + 1) = "'"c Then
                        lo_Item.Append("'"c)
                        li_Pos += 1
                    Else
                        lb_InQuote = False
                    End If
                Else
                    lo_Item.Append(lc_Char)
                End If
            ElseIf lc_Char = "'"c Then
                lb_InQuote = True
            ElseIf lc_Char = ","c Then
                ' Quotes inside the item are doubled again so that the SQL literal stays well
                ' formed.
                If lo_Item.Length > 0 Then lo_Items.Add("'" & Replace(lo_Item.ToString(), "'", "''") & "'")
                lo_Item.Length = 0
            ElseIf Not Char.IsWhiteSpace(lc_Char) Then
                lo_Item.Append(lc_Char)
            End If
            li_Pos += 1
        End While
        ' Flushes the last item, since the text need not end with a comma.
        If lo_Item.Length > 0 Then lo_Items.Add("'" & Replace(lo_Item.ToString(), "'", "''") & "'")

        Return String.Join(",", lo_Items.ToArray())
    End Function

    ''' <summary>
    ''' When the link reads "Return", the edit panel is open: the handler goes back to the list
    ''' view, restores the Close label and icon, and hides the bill-number change controls.
    ''' Otherwise it registers a LogoutNavigator call, passing true when VBcaldFrm is POHistry or
    ''' TEEL. The fixed "Alert Message" key lets only one such block register per request.
    ''' </summary>
    Protected Sub cmdClose_Click(sender As Object, e As System.Web.UI.ImageClickEventArgs) Handles cmdClose.Click
        Me.MaintainScrollPositionOnPostBack = False
        If lnkClose.Text = "Return" Then
            HideControls("Hide Edit Panel")
            lnkClose.Text = "Close"
            cmdClose.ImageUrl = "~/imagescss/icons_Small/cancel.png"
            chkChangeBillNo.Checked = False
            txtChangeBillNo.Visible = False
            chkChangeBillNo.Visible = False
            txtBillNo.Visible = True
        ElseIf Request.Params("VBcaldFrm") <> Nothing AndAlso (Request.Params("VBcaldFrm") = "POHistry" Or Request.Params("VBcaldFrm") = "TEEL") Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(frmVendorBills), "Alert Message", "<script language=Javascript> LogoutNavigator(true); </script>")
        Else
            Page.ClientScript.RegisterClientScriptBlock(GetType(frmVendorBills), "Alert Message", "<script language=Javascript> LogoutNavigator(); </script>")
        End If

    End Sub

    ''' <summary>
    ''' Repeats the cmdClose_Click logic rather than calling it, so any change must be made in both
    ''' handlers.
    ''' </summary>
    Protected Sub lnkClose_Click(sender As Object, e As System.EventArgs) Handles lnkClose.Click
        Me.MaintainScrollPositionOnPostBack = False
        If lnkClose.Text = "Return" Then
            HideControls("Hide Edit Panel")
            lnkClose.Text = "Close"
            cmdClose.ImageUrl = "~/imagescss/icons_Small/cancel.png"
            chkChangeBillNo.Checked = False
            chkChangeBillNo.Visible = False
            txtChangeBillNo.Visible = False
            txtBillNo.Visible = True
        ElseIf Request.Params("VBcaldFrm") <> Nothing AndAlso (Request.Params("VBcaldFrm") = "POHistry" Or Request.Params("VBcaldFrm") = "TEEL") Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(frmVendorBills), "Alert Message", "<script language=Javascript> LogoutNavigator(true); </script>")
        Else
            Page.ClientScript.RegisterClientScriptBlock(GetType(frmVendorBills), "Alert Message", "<script language=Javascript> LogoutNavigator(); </script>")
        End If

    End Sub

    ''' <summary>
    ''' Restores the browse-mode toolbar: Delete, Submit and New follow the session permission
    ''' flags, Cancel is disabled, and Save stays enabled.
    ''' </summary>
    Public Sub fp_CancelVB()
        cmdDelete.Enabled = Session("giVB_AllowDelete")
        lnkDelete.Enabled = Session("giVB_AllowDelete")
        cmdSubmit.Enabled = Session("giVB_AllowSubmit")
        lnkSubmit.Enabled = Session("giVB_AllowSubmit")
        cmdCancel.Enabled = False
        lnkCancel.Enabled = False
        cmdNew.Enabled = Session("giVB_AllowAddNew")
        lnkNew.Enabled = Session("giVB_AllowAddNew")
        lnkSave.Enabled = True
        cmdSave.Enabled = True
    End Sub

    ''' <summary>
    ''' Resets the toolbar, clears the fields and then reloads the bill with the lowest
    ''' VendorBillID, its details and its grid.
    ''' </summary>
    Protected Sub cmdCancel_Click(sender As Object, e As System.Web.UI.ImageClickEventArgs) Handles cmdCancel.Click
        Dim li_Index As String
        Dim ls_VBID As String

        fp_CancelVB()

        fp_ClearControls()
        ' Reloads the bill with the lowest VendorBillID as the current one.
        txtBillNo.Text = Convert.ToString(gf_ExecuteQueryScalar("select top 1 BillNumber from VendorBill ORDER BY VendorBillID ", CType(Session("cnGlobal"), OleDbConnection)))
        Me.ViewState("txtBillNo") = txtBillNo.Text()
        ' This query uses the same ORDER BY as the bill-number query, so both read the same row
        ' unless the table changes between the two calls.
        ls_VBID = gf_ExecuteQueryScalar("select top 1 VendorBillID from VendorBill ORDER BY VendorBillID ", CType(Session("cnGlobal"), OleDbConnection))
        fp_GetVendorBillIDJetSql(ls_VBID)
        ' fp_VBDetails receives the VendorBillGuidID ViewState value read after
        ' fp_GetVendorBillIDJetSql has run with this ID.
        fp_VBDetails(ViewState("VendorBillGuidID"))
        li_Index = ls_VBID
        fp_fillGrid(li_Index, 0)
        txtVendorID.Enabled = False
        HideControls("Hide Edit Panel")

        ' The pick lists are rebuilt after the reset so that they reflect the current filter
        ' checkbox.
        fp_FillList()
        fp_FillActExpItems()
    End Sub

    ''' <summary>
    ''' Passes Nothing for both arguments; cmdCancel_Click does not read them.
    ''' </summary>
    Protected Sub lnkCancel_Click(sender As Object, e As System.EventArgs) Handles lnkCancel.Click
        cmdCancel_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Puts the form into add mode. Save and Cancel are enabled; Delete, Submit and Print are
    ''' disabled. The bill number and both dates are defaulted, the grid selection and its Session
    ''' keys are cleared, and fp_GetVendorBillIDJetSql is called with an empty ID.
    ''' </summary>
    Private Sub fp_ClickNew()
        Me.ViewState("CheckPreviousTab_IsClickedFirstTime") = 0

        gridVendorBills.CurrentPageIndex = 0
        gridShowVendorBillsOnly.SelectedIndex = -1

        txtVendorID.Enabled = True
        imgListVendorID.Visible = True

        cmdSave.Enabled = True
        lnkSave.Enabled = True
        cmdCancel.Enabled = True
        lnkCancel.Enabled = True
        cmdDelete.Enabled = False
        lnkDelete.Enabled = False

        cmdSubmit.Enabled = False
        lnkSubmit.Enabled = False
        imgSubmitVB.Visible = False
        lnkAttachFiles.Visible = False

        cmdPrint.Enabled = False
        lnkPrint.Enabled = False

        txtVendorID.Focus()
        ' Import (cmdTD) is enabled only when both AllowAddNew and AllowImport are set.
        If Session("giVB_AllowAddNew") = False Then
            cmdTD.Enabled = False
            lnkTD.Enabled = False
        Else
            cmdTD.Enabled = Session("giVB_AllowImport")
            lnkTD.Enabled = Session("giVB_AllowImport")
        End If
        ' The new bill number comes from ff_getVBNum, given fs_VBInvNumFull.
        txtBillNo.Text = ff_getVBNum(fs_VBInvNumFull)

        ' Today's day, month and year must exist as item values in these dropdowns, or setting
        ' SelectedValue fails.
        ddday.SelectedValue = Today().Day
        ddMonth.SelectedValue = Today().Month
        ddYear.SelectedValue = Today().Year
        ddDueDay.SelectedValue = Today().Day
        ddDuemonth.SelectedValue = Today().Month
        ddDueYear.SelectedValue = Today().Year

        lnklistProjJournal.Enabled = False
        imgJournal.Enabled = False

        gridVendorBills.SelectedIndex = -1
        ' Clearing both grid keys stops a previously selected bill from carrying over into the new
        ' one.
        Session("ls_GridGuid") = Nothing
        Session("ls_GridVBGuid") = Nothing
        fp_AllowApprovedEdit(True)
        HideControls("Hide Grid")
        lnkClose.Text = "Close"
        cmdClose.ImageUrl = "~/imagescss/icons_Small/cancel.png"
        PanelAdEditSFSdetail.Style.Add("display", "none")
        LblDetails.Visible = False
        hrDetails.Style.Add("visibility", "hidden")
        txtChangeBillNo.Visible = False
        chkChangeBillNo.Visible = False
        chkChangeBillNo.Checked = False
        txtBillNo.Visible = True
        fp_GetVendorBillIDJetSql("")

    End Sub

    ''' <summary>
    ''' fp_ClearControls runs before fp_ClickNew so that the defaults it sets are not wiped. The
    ''' onkeyup, autocomplete and onblur attributes are removed from txtBillNo while adding.
    ''' Afterwards New is re-enabled from AllowAddNew and the pick lists are rebuilt.
    ''' </summary>
    Protected Sub cmdNew_Click(sender As Object, e As System.Web.UI.ImageClickEventArgs) Handles cmdNew.Click
        fp_ClearControls()
        fp_ClickNew()
        txtBillNo.Attributes.Remove("onkeyup")
        txtBillNo.Attributes.Remove("autocomplete")
        txtBillNo.Attributes.Remove("onblur")
        txtVendorID.Enabled = True
        imgListVendorID.Visible = True
        fp_isAddNewMode("E")
        cmdNew.Enabled = Session("giVB_AllowAddNew")
        lnkNew.Enabled = Session("giVB_AllowAddNew")
        fp_FillList()
        fp_FillActExpItems()
    End Sub

    ''' <summary>
    ''' Passes Nothing for both arguments; cmdNew_Click does not read them.
    ''' </summary>
    Protected Sub lnkNew_Click(sender As Object, e As System.EventArgs) Handles lnkNew.Click
        cmdNew_Click(Nothing, Nothing)
    End Sub


End Class
