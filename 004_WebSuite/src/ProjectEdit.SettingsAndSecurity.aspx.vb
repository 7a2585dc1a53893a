' Loads project-page settings and the current user's project access rights into session, then
' applies those rights to the page's buttons, tabs and amount fields. fp_GetProjectSecurity first
' resets every project flag to True. When security is on and the user is not SUPERVISOR, it then
' clears flags from a bar-separated code string. fp_ImplementProjectSecurity works from those
' session flags, so it must run after fp_GetProjectSecurity; fp_ControlAttributes and fp_CancelCP
' read the same flags.
Imports System.Drawing
Imports System.Data.OleDb
Imports System.Web.UI.WebControls
Imports System.Web.UI
Imports System.Math


Partial Public Class Project_ProjectEdit
    Inherits System.Web.UI.Page

#Region " Variable declarations "

#End Region

#Region "Function/Sub: fp_GetProjectSettings - Get project page settings "

    Private Sub fp_GetProjectSettings()
        Try
            ' Any exception in these three lookups is swallowed, so a failure in one leaves the
            ' settings after it unassigned.
            Session("chk_Auto_Inc_Proj_Code") = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "AUTO_PROJECTID", "", False, ""))
            Session("pfs_OrderBy") = " ORDER BY " & gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "PROJ_GRID_SORTFLD", "ProjectID", True, Session("gs_UserID").ToUpper)
            fs_MaxRecords = CInt(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "MAX_RECORDS", Session("MaximumRecords"), False, ""))

        Catch ex As Exception

        End Try
    End Sub
#End Region

#Region "Function/Sub: fp_GetProjectSecurity - Get project functional/access rights "
    Private Sub fp_GetProjectSecurity(ByVal UID As String)
        'this subprocedure gets the security settings for the current user and page combination

        Dim SecurityCode As String
        ' Holds 17 entries, indices 0 to 16, one per position in the security code; each starts at
        ' 1, meaning allowed.
        Dim strAccFlags(16) As Byte
        Dim j As Short

        'initialize values
        For j = 0 To strAccFlags.Length - 1
            strAccFlags(j) = CByte("1")
        Next
        ' Every flag starts True, so with security off, or for SUPERVISOR, all rights stay
        ' granted.
        Session("AllowToUse_Proj") = True
        Session("AllowUpdate_Proj") = True
        Session("AllowDelete_Proj") = True
        Session("AllowAddNew_Proj") = True
        Session("AllowReadUpdateDeleteAll_Proj") = True
        Session("AllowGroupToUse_Proj") = True
        Session("AllowGroupUpdate_Proj") = True
        Session("AllowGroupDelete_Proj") = True
        Session("AccessToAccTab_Proj") = True
        Session("AllowSetBillingInfo_Proj") = True
        Session("AccessToDetailTab_Proj") = True
        Session("Show_Proj_History") = True
        Session("giProject_SkipEmployeeControl") = True
        Session("Show_ContractAmount") = True
        Session("Show_CostRelatedInfo") = True

        Dim i As Short

        Try
            If Session("gb_SecurityOn") = True And Session("gs_UserID").ToString.ToUpper <> "SUPERVISOR" Then

                SecurityCode = gf_GetSecuritySettings(16, UID, Session("cnGlobal"), True, False)
                ' Replace does not reuse the bar it just wrote, so one pass turns "|0|||1" into
                ' "|0|1||1" and a second gives "|0|1|1|1"; each empty slot becomes 1.
                SecurityCode = SecurityCode.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")

                'Strip leading bar if any
                If Strings.Left(SecurityCode, 1) = "|" Then SecurityCode = Mid(SecurityCode, 2, SecurityCode.Length - 2)

                ' The Mid call above drops both the first and last character, so "|0|1|1|" becomes
                ' "0|1|1". Stepping by 2 reads only the digit positions into strAccFlags(i), where
                ' i starts at 0.
                For j = 0 To Strings.Len(Strings.Trim(SecurityCode)) - 1 Step 2
                    Try
                        strAccFlags(i) = CByte("1")
                    Catch
                    End Try
                    Try
                        ' A non-digit character, or an i past 16, throws and is caught, so that
                        ' entry keeps its default of 1.
                        strAccFlags(i) = CByte(SecurityCode.Substring(j, 1))
                    Catch ' Use default when array overruns
                    End Try
                    i += 1
                Next j

                If strAccFlags(0) = 0 Then Session("AllowToUse_Proj") = False
                If Session("AllowToUse_Proj") = False Then
                    Me.MaintainScrollPositionOnPostBack = False
                    Response.Write(gs_SecurityPermissionMessage)
                    ' Response.End stops the request by throwing. The Catch below then sets
                    ' giProject_SkipEmployeeControl False, and the flags after index 0 keep their
                    ' True defaults.
                    Response.End()
                End If
                If strAccFlags(1) = 0 Then Session("AllowUpdate_Proj") = False
                If strAccFlags(2) = 0 Then Session("AllowDelete_Proj") = False
                If strAccFlags(3) = 0 Then Session("AllowAddNew_Proj") = False
                If strAccFlags(4) = 0 Then Session("AllowReadUpdateDeleteAll_Proj") = False
                If strAccFlags(5) = 0 Then Session("AllowGroupToUse_Proj") = False
                If strAccFlags(6) = 0 Then Session("AllowGroupUpdate_Proj") = False
                If strAccFlags(7) = 0 Then Session("AllowGroupDelete_Proj") = False

                ' Positions 8 and 12 are not mapped to any session flag here.
                If strAccFlags(9) = 0 Then Session("AccessToAccTab_Proj") = False
                If strAccFlags(10) = 0 Then Session("AllowSetBillingInfo_Proj") = False
                If strAccFlags(11) = 0 Then Session("AccessToDetailTab_Proj") = False
                If strAccFlags(13) = 0 Then Session("Show_Proj_History") = False
                ' With fewer than 5 paid users, employee control is skipped whatever flag 14 says.
                If gvi_NumOfPaidUsers < 5 Then
                    Session("giProject_SkipEmployeeControl") = True
                Else
                    Session("giProject_SkipEmployeeControl") = (strAccFlags(14) <> 0)
                End If
                If strAccFlags(15) = 0 Then Session("Show_ContractAmount") = False
                If strAccFlags(16) = 0 Then Session("Show_CostRelatedInfo") = False
            End If
        Catch ex As Exception
            ' Any failure during parsing turns employee control on, while the other flags keep the
            ' values set before the failure.
            Session("giProject_SkipEmployeeControl") = False
        End Try
    End Sub
#End Region

#Region "Function/Sub: fp_ImplementProjectSecurity - Implement project functional/access rights"
    Private Sub fp_ImplementProjectSecurity()
        'All Security rights Logic here
        'cmdNew and lnkNew
        cmdNew.Enabled = CBool(Session("AllowAddNew_Proj"))
        lnkNew.Enabled = CBool(Session("AllowAddNew_Proj"))
        btnCreatePhase.Enabled = CBool(Session("AllowAddNew_Proj"))
        If Session("AllowAddNew_Proj") = False Then
            btnCreatePhase.Attributes.Remove("onclick")
        End If

        'cmdSave and lnkSave
        If Request.Params("ProjectID") <> Nothing Then
            ' VB compares a String with Nothing as with "", so an empty ProjectID also takes the
            ' new-project branch, and Save then follows the add-new right.
            cmdSave.Enabled = CBool(Session("AllowUpdate_Proj"))
            lnkSave.Enabled = CBool(Session("AllowUpdate_Proj"))
        Else
            cmdSave.Enabled = CBool(Session("AllowAddNew_Proj"))
            lnkSave.Enabled = CBool(Session("AllowAddNew_Proj"))
        End If

        'cmdClone  Clone
        cmdClone.Enabled = CBool(Session("AllowAddNew_Proj"))
        lnkClone.Enabled = CBool(Session("AllowAddNew_Proj"))
        'cmdGroup Group Action
        If Session("AllowGroupToUse_Proj") = True Then
            ' fp_CancelCP registers a startup script with the same type and key. Only the first
            ' registration in a request is emitted, so the call order decides the final cmdGroup
            ' state.
            Me.Page.ClientScript.RegisterStartupScript(GetType(Project_ProjectEdit), "Alert Message", "<script language=Javascript> document.getElementById('cmdGroup').disabled = false; </script>")
        Else
            Me.Page.ClientScript.RegisterStartupScript(GetType(Project_ProjectEdit), "Alert Message", "<script language=Javascript> document.getElementById('cmdGroup').disabled = true; </script>")
        End If
        cmdGroup.Enabled = CBool(Session("AllowGroupToUse_Proj"))
        lnkGroup.Enabled = CBool(Session("AllowGroupToUse_Proj"))

        btnBilling.Enabled = CBool(Session("AllowSetBillingInfo_Proj"))
        btnOptions.Enabled = CBool(Session("AccessToDetailTab_Proj"))
        ' New Client depends on a client-screen flag, not on the project flags set above.
        If Session("AllowAddNew_ClientProjScreen") = True Then
            cmdAddNewClient.Enabled = CBool(Session("AllowAddNew_ClientProjScreen"))
        Else
            cmdAddNewClient.Enabled = False
        End If

        'hide/show the contract amount textbox
        If Session("Show_ContractAmount") = True Then
            txtContractAmt.Visible = True
            txtContAmtHide.Visible = False
        ElseIf Session("Show_ContractAmount") = False Then
            ' The real box is hidden and a disabled box showing 0 takes its place, so the contract
            ' amount is not rendered.
            txtContractAmt.Visible = False
            txtContAmtHide.Visible = True
            txtContAmtHide.Enabled = False
            txtContAmtHide.Text = 0
        End If

        ' These placeholders are replaced with "Refresh" if fp_CancelCP runs later in the same
        ' request.
        If Session("Show_CostRelatedInfo") = False Then
            lblNetLaborCost.Text = "-"
            lblExtraLaborCost.Text = "-"
            lblTotLbrCostAmt.Text = "-"
            lblNonReimbExpCost.Text = "-"
            lblReimbExpCost.Text = "-"
            lblTotExpCostAmt.Text = "-"
            lblTotalCost.Text = "-"
        End If

    End Sub
#End Region

End Class
