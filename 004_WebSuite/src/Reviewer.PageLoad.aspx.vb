' Loads the Reviewer page. Each request first restores session values from ViewState, then stops
' with a message if the session has expired or the user lacks reviewer permission. On the first
' load it fills the filter drop-downs, date pickers, custom labels and the reviewer grid, and
' turns permission flags into hidden fields for client script. fp_GetReviewerUserSecurity writes
' the giAllowAccessCustom flags to ViewState, and the hidden-field code later in Page_Load reads
' them, so it must run before that code. BindGrid binds one page of rows to a DataGrid, stepping
' back a page when the current one comes up empty.
#Region " Imports "

Imports System.Data.OleDb
Imports WebSuite.clsReviewer
Imports WebSuite.clsEmployees
Imports System.Drawing.Color
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Net.Mail

Imports System.Web.UI.WebControls
Imports System.Data
Imports System.Web
Imports System.Web.UI.HtmlControls

#End Region

Partial Class Reviewer
    Inherits System.Web.UI.Page

#Region " Controls "

#End Region

#Region " Page Load "

    ''' <summary>
    ''' Each gate that fails calls Response.End, so the rest of the handler and the page lifecycle
    ''' never run for that request.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load


        gp_HandleSessionTimeout(ViewState) ' store variables from viewstate back into session variables  7-1-12

        ' A new session left after a timeout carries an ID that does not match the stored one, so
        ' the user gets the expiry message instead of a page built from empty session values.
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If

        If Session("MainSecurity_Reviewer") = False Then
            MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If

        gp_AddGlobalClientVar(Page) ' places global variables to clientside

        If Not Page.IsPostBack Then
            gp_FillNumofGridRowsDropdown(ddRows)
            'Launch Panel
            pnlDetails.Style.Add("display", "none")
            'Security
            fp_GetTimeCardUserSecurity(Session("gs_UserID"))
            fp_GetExpenseLogUserSecurity(Session("gs_UserID"))
            fp_GetReviewerUserSecurity(Session("gs_UserID"))

            ' Approve starts from giAllowToApproveTEs. Without that right,
            ' gi_TEAllowApproveOwnTime can still enable it. The check after this block then
            ' disables it again when neither the TE approve right nor giELAllowPost is set.
            cmdApprove.Enabled = Session("giAllowToApproveTEs")
            lnkApprove.Enabled = Session("giAllowToApproveTEs")
            If cmdApprove.Enabled = False Then
                If Session("gi_TEAllowApproveOwnTime") = True Then
                    cmdApprove.Enabled = True
                    lnkApprove.Enabled = True
                Else
                    cmdApprove.Enabled = False
                    lnkApprove.Enabled = False
                End If
            End If

            'Disable Btn/Lnk if Emp/Supvr doesn't have right to post TE/EX 
            If (Session("giAllowToApproveTEs") = False) And (Session("giELAllowPost") = False) Then
                cmdApprove.Enabled = False
                lnkApprove.Enabled = False
            End If

            fp_FillCombos()
            gp_FillDateDropdowns(ddFromMonth, ddFromDay, ddFromYear, True)
            gp_SetDDmonthDDdayLocation(ddFromMonth, ddFromDay)
            gp_FillDateDropdowns(ddToMonth, ddToDay, ddToYear, True)
            gp_SetDDmonthDDdayLocation(ddToMonth, ddToDay)
            fp_SetDateToToday(ddFromMonth, ddFromDay, ddFromYear)
            fp_SetDateToToday(ddToMonth, ddToDay, ddToYear)

            fp_GetReviewerSettings()
            fp_GetLastUserInfo()

            fp_SetCustomLabelsViewBy()
            fp_SetCustomLabels()

            fp_FillFromToCombos()

            txtFrom.Text = Session("TERevEmpFrom")
            txtTo.Text = Session("TERevEmpTo")

            fp_PopulateTEReviewerGrid(grdReviewer.CurrentPageIndex, False)
            imgListFrom.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/ListGlow.gif')")
            imgListFrom.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/List.gif')")
            imgListTo.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/ListGlow.gif')")
            imgListTo.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/List.gif')")

            gp_MessageAlert(MessageEnum.UserReminder, Page, False)

            ' Builds three comma-separated entries, one per custom field. An entry is "False" when
            ' the reviewer flag denies that field, and otherwise the matching element of the
            ' stored access value. With custom 2 denied, the result is element 0, then "False",
            ' then element 2.
            HdnTEAcessToOther123.Value = IIf(ViewState("giAllowAccessCustom1") = False, "False", ViewState("gi_TEAllowAccessToOther1Other2Other3")(0)) & ","
            HdnTEAcessToOther123.Value += IIf(ViewState("giAllowAccessCustom2") = False, "False", ViewState("gi_TEAllowAccessToOther1Other2Other3")(1)) & ","
            HdnTEAcessToOther123.Value += IIf(ViewState("giAllowAccessCustom3") = False, "False", ViewState("gi_TEAllowAccessToOther1Other2Other3")(2))

            HdnELAcessToOther123.Value = IIf(ViewState("giAllowAccessCustom1") = False, "False", ViewState("gi_ELAllowAccessToOther1Other2Other3")(0)) & ","
            HdnELAcessToOther123.Value += IIf(ViewState("giAllowAccessCustom2") = False, "False", ViewState("gi_ELAllowAccessToOther1Other2Other3")(1)) & ","
            HdnELAcessToOther123.Value += IIf(ViewState("giAllowAccessCustom3") = False, "False", ViewState("gi_ELAllowAccessToOther1Other2Other3")(2))

            ' Only a False result writes to the hidden field, so its markup value stays in place
            ' when the setting is on.
            If gf_GetSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), "SHOW_A_HRS", "1", False, "") = False Then
                HdnChkScrity_ShowAHours.Value = "False"
            End If

        End If

        ' On a restored session, the security flags in ViewState and the From/To lists are rebuilt
        ' outside the first-load block.
        If Session("SessionExpired") = "True" Then 'Prompt in Replace mode
            fp_GetTimeCardUserSecurity(Session("gs_UserID"))
            fp_GetExpenseLogUserSecurity(Session("gs_UserID"))
            fp_GetReviewerUserSecurity(Session("gs_UserID"))
            fp_FillFromToCombos()
        End If
        ' Runs on every request and passes the session's MaximumRecords value along with the key.
        fs_MaxRecords = gf_GetSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), "MAX_RECORDS", Session("MaximumRecords"), False, "")
        ' These hidden fields are only ever moved to their restrictive value here, and this runs
        ' on postbacks too.
        If Session("gi_TEShowBill_CostRates") = "False" Then
            HdnChkScrity_ShowBillCostRate.Value = "False"
        End If
        If ViewState("gi_TEHideCostRates") = True Then
            HdnChkSecurity_HideCostRate.Value = "True"
        End If
        If ViewState("gi_ELShowCostAmount") = "False" Then
            HdnChkSecurity_ShowExpnsCostAmunt.Value = "False"
        End If

        ' Client script records which control was last used in HidenFocus. After txtFrom, focus
        ' moves to txtTo. After txtTo, it goes to whichever From date drop-down has the lower
        ' TabIndex. An empty value leaves focus alone.
        Select Case HidenFocus.Value
            Case "txtFrom"
                txtTo.Focus()
            Case "txtTo"
                If ddFromDay.TabIndex < ddFromMonth.TabIndex Then
                    ddFromDay.Focus()
                Else
                    ddFromMonth.Focus()
                End If
            Case ""
        End Select

    End Sub


    ''' <summary>
    ''' Clearing DataSource first makes the grid drop its old source before the new table is
    ''' assigned.
    ''' </summary>
    Private Sub BindGrid(ByRef grid As DataGrid, ByRef pTable As DataTable)
        grid.DataSource = Nothing
        grid.DataSource = pTable

        If grid IsNot Nothing Then
            ' Items still holds the previous binding because DataBind has not run yet, so the new
            ' table (the rows of the current page only) is checked. A page left with no rows steps
            ' back one page, but never below page 0.
            If pTable IsNot Nothing AndAlso grid.CurrentPageIndex > 0 AndAlso pTable.Rows.Count = 0 Then
                grid.CurrentPageIndex -= 1
            End If
        End If

        If Not pTable Is Nothing Then
            ' With a null table DataBind is skipped, so the grid keeps the items it already holds.
            grid.DataBind()
        End If
    End Sub

    ''' <summary>
    ''' Turns the reviewer security string (settings group 50) into ViewState flags. The
    ''' custom-field flags start as allowed, while the read, managed-only, project-view and
    ''' rate-update flags start as denied.
    ''' </summary>
    Private Function fp_GetReviewerUserSecurity(ByVal UID As String) As Boolean
        Dim gsSecureString As String
        Dim Counter As Int16
        Dim laUserPermissions(6) As Byte
        Dim iLoopCounter As Int16

        ViewState("giAllowAccessCustom1") = True
        ViewState("giAllowAccessCustom2") = True
        ViewState("giAllowAccessCustom3") = True

        ' The SUPERVISOR account only has the managed-only flag set. Its other flags keep whatever
        ' ViewState already held, and no permission check runs for it.
        If Session("gs_UserID").ToUpper = "SUPERVISOR" Then
            'Managed Employee Only
            ViewState("giAllowViewManagedOnlyRevwr") = False
        Else
            ViewState("giAllowViewManagedOnlyRevwr") = False
            ViewState("giAllowRead") = False
            ViewState("giViewTEndExpForProjsImanage") = False
            ViewState("giAllowUpdateRates") = False

            ' Every one of the seven slots (indexes 0 to 6) defaults to 1, granted, before
            ' parsing.
            For iLoopCounter = 0 To laUserPermissions.Length - 1
                laUserPermissions(iLoopCounter) = "1"
            Next
            gsSecureString = gf_GetSecuritySettings(50, UID, Session("cnGlobal"), True, False)
            ' An empty field between pipes becomes "1". One pass skips every second empty field in
            ' a run, so passes repeat. For example, "|||" becomes "|1||" and then "|1|1|".
            gsSecureString = gsSecureString.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
            ' Each permission is one character followed by a pipe, so every second character is
            ' read. "0|1|1|0|1|1|1" yields 0,1,1,0,1,1,1.
            For iLoopCounter = 0 To Len(Trim(gsSecureString)) - 1 Step 2
                Try
                    laUserPermissions(Counter) = "1"	'Set Default to 1 if not in string
                Catch ex As Exception
                End Try
                Try 'Try in case not long enough string
                    laUserPermissions(Counter) = gsSecureString.Substring(iLoopCounter, 1)
                Catch ex As Exception
                End Try

                ' Past slot 6 the array index fails, and the Try blocks swallow the error, so
                ' extra fields are ignored.
                Counter += 1
            Next
            ' Exit if something went wrong.
            If gsSecureString = "" Then Exit Function

            ' Slots map in order: 0 managed-only, 1 read, 2 view for managed projects, 3 update
            ' rates. A 0 in slots 4 to 6 revokes custom fields 1 to 3. With security off, every
            ' flag keeps its default.
            If Session("gb_SecurityOn") = True Then
                'Managed only Employee for approve/update.
                If laUserPermissions(0) = 1 Then
                    ViewState("giAllowViewManagedOnlyRevwr") = True
                End If
                'Allow view Reviewes Screen
                If laUserPermissions(1) = 1 Then
                    ViewState("giAllowRead") = True
                End If
                'Allow to view Timecard for projects managed
                If laUserPermissions(2) = 1 Then
                    ViewState("giViewTEndExpForProjsImanage") = True
                End If
                If laUserPermissions(3) = 1 Then
                    ViewState("giAllowUpdateRates") = True
                End If
                If laUserPermissions(4) = 0 Then
                    ViewState("giAllowAccessCustom1") = False
                End If
                If laUserPermissions(5) = 0 Then
                    ViewState("giAllowAccessCustom2") = False
                End If
                If laUserPermissions(6) = 0 Then
                    ViewState("giAllowAccessCustom3") = False
                End If

            End If

            ' An empty security string has already exited above, so this denial is reached only
            ' after a non-empty string is parsed.
            If ViewState("giAllowRead") = False And Session("gb_SecurityOn") = True Then
                MaintainScrollPositionOnPostBack = False
                Response.Write(gs_SecurityPermissionMessage)
                Response.End()
            End If

        End If

    End Function

    Private Sub fp_FillCombos()
        ' The eight options follow a fixed index order that fp_SetCustomLabelsViewBy relies on.
        ' With employee label "Worker", entry 1 reads "Workers Only".
        Dim sarrViewBy As String() = New String(7) {"All " & Session("gs_Employee_CusLabels_0") & "s and " & Session("VNDRCustonLabel") & "s", Session("gs_Employee_CusLabels_0") & "s Only", Session("VNDRCustonLabel") & "s Only", Session("gs_Employee_CusLabels_0") & " Groups", Session("VNDRCustonLabel") & " Groups", Session("gs_Project_CusLabels_0") & "s", Session("gs_Project_CusLabels_0") & " Groups", "Approved By"}
        cmbViewBy.DataSource = sarrViewBy
        cmbViewBy.DataBind()
    End Sub

    Private Sub fp_SetCustomLabelsViewBy()
        ' Employee-based views (0, 1, 3, 5, 6) and vendor-based views (2, 4) rename column 2.
        ' "Approved By" (7) matches neither case and leaves its header unchanged.
        Select Case cmbViewBy.SelectedIndex
            Case 0, 1, 3, 5, 6
                ' Concatenating "" turns a missing session value into an empty string, so the
                ' default header is kept.
                If Session("gs_Employee_CusLabels_0") & "" <> "" Then
                    grdReviewer.Columns(2).HeaderText = Session("gs_Employee_CusLabels_0") & " ID"
                End If
            Case 2, 4
                If Session("VNDRCustonLabel") & "" <> "" Then
                    grdReviewer.Columns(2).HeaderText = Session("VNDRCustonLabel") & " ID"
                End If

        End Select
        If Session("gs_Project_CusLabels_0") & "" <> "" Then
            grdReviewer.Columns(3).HeaderText = Session("gs_Project_CusLabels_0") & " ID"
        End If

    End Sub

#End Region

End Class
