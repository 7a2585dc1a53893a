' Prepares a reviewer page for time and expense entries. Page_Load ends the response if the
' session does not match or reviewer access is off. On first load it reads the user's permissions
' into Session and ViewState, enables the approve controls from them, fills the date and filter
' dropdowns and the reviewer grid, and writes permission and caption strings into hidden fields
' for client script. fp_GetReviewerUserSecurity must run before the hidden access fields are
' built, because it sets the giAllowAccessCustom flags they read.
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic
Imports System.Math

Partial Public Class ProjectCenter_frmprojCenterTimeExpense
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        gp_HandleSessionTimeout(ViewState)

        ' A stored Session("ID") that differs from the current SessionID counts as an expired
        ' session; Response.End stops all later processing of the request.
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If

        ' This check runs on every request, postbacks included, so losing reviewer permission
        ' mid-session blocks the next postback.
        If Session("MainSecurity_Reviewer") = False Then
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If

        '------------------------------------------------------------------------------
        ' Store client variables for Modal Popups
        '------------------------------------------------------------------------------
        gp_AddGlobalClientVar(Page)
        If Not Page.IsPostBack Then
            gp_FillNumofGridRowsDropdown(ddRows)
            pnlDetails.Style.Add("display", "none")

            fp_GetTimeCardUserSecurity(Session("gs_UserID"))
            fp_GetExpenseLogUserSecurity(Session("gs_UserID"))

            'Get Reviewer Security
            fp_GetReviewerUserSecurity(Session("gs_UserID"))

            ' Approval starts from giAllowToApproveTEs; when that is False,
            ' gi_TEAllowApproveOwnTime can still re-enable both approve controls.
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

            ' Final override, applied after the own-time rule: if giAllowToApproveTEs is False and
            ' giELAllowPost is False, approve stays disabled even when own-time approval
            ' re-enabled it. The And is not short-circuit, so both Session values are always read.
            If Session("giAllowToApproveTEs") = False And Session("giELAllowPost") = False Then
                cmdApprove.Enabled = False
                lnkApprove.Enabled = False
            End If

            fp_FillCombos()


            ' Both date ranges are filled and positioned before fp_SetDateToToday selects today's
            ' values in them.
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
            ' From and To default to the same project ID, so the first grid load covers one
            ' project.
            txtFrom.Text = Session("ProjectID_projcenter")
            txtTo.Text = Session("ProjectID_projcenter")

            'Fill Reviewer Grid
            fp_PopulateTEReviewerGrid(grdReviewer.CurrentPageIndex, False)


            'to run the images when user pass the mouse over it
            imgListFrom.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/ListGlow.gif')")
            imgListFrom.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/List.gif')")

            imgListTo.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/ListGlow.gif')")
            imgListTo.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/List.gif')")

            gp_MessageAlert(9, Page, False)

            ' Builds a comma-separated triple for client script. Each slot is "False" when that
            ' custom access is revoked; otherwise it holds the element at that index of the stored
            ' TE value. For example, with custom 2 revoked and elements A, B, C, the result is
            ' "A,False,C". IIf evaluates both branches, so the stored value must be indexable even
            ' when access is revoked.
            HdnTEAcessToOther123.Value = ((IIf(ViewState("giAllowAccessCustom1") = False, "False", ViewState("gi_TEAllowAccessToOther1Other2Other3")(0))) & ",")
            HdnTEAcessToOther123.Value += ((IIf(ViewState("giAllowAccessCustom2") = False, "False", ViewState("gi_TEAllowAccessToOther1Other2Other3")(1))) & ",")
            HdnTEAcessToOther123.Value += (IIf(ViewState("giAllowAccessCustom3") = False, "False", ViewState("gi_TEAllowAccessToOther1Other2Other3")(2)))
            ' Same triple built from the expense log setting, with the same custom access flags.
            HdnELAcessToOther123.Value = (IIf(ViewState("giAllowAccessCustom1") = False, "False", ViewState("gi_ELAllowAccessToOther1Other2Other3")(0))) & ","
            HdnELAcessToOther123.Value += (IIf(ViewState("giAllowAccessCustom2") = False, "False", ViewState("gi_ELAllowAccessToOther1Other2Other3")(1))) & ","
            HdnELAcessToOther123.Value += IIf(ViewState("giAllowAccessCustom3") = False, "False", ViewState("gi_ELAllowAccessToOther1Other2Other3")(2))

            ' When SHOW_A_HRS is off and a project ID exists, the view-by list is set to index 5.
            ' Its change handler is then called directly with Nothing arguments, so that handler
            ' must not rely on sender or e.
            If gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "SHOW_A_HRS", "1", False, "") = False Then

                HdnChkScrity_ShowAHours.Value = "False"
                If Not IsNothing((Session("ProjectID_projcenter"))) AndAlso Session("ProjectID_projcenter") <> "" Then
                    txtFrom.Text = Session("ProjectID_projcenter")
                    txtTo.Text = Session("ProjectID_projcenter")
                    cmbViewBy.SelectedIndex = 5
                    cmbViewBy_SelectedIndexChanged(Nothing, Nothing)
                End If

            End If

        End If
        ' Unlike the block above, this runs on postbacks too, reloading permissions and the
        ' From/To combos after a flagged session expiry.
        If Session("SessionExpired") = "True" Then
            fp_GetTimeCardUserSecurity(Session("gs_UserID"))
            fp_GetExpenseLogUserSecurity(Session("gs_UserID"))

            'Reload Reviewer Security
            fp_GetReviewerUserSecurity(Session("gs_UserID"))
            fp_FillFromToCombos()
        End If

        ' Read on every request; Session("MaximumRecords") is passed as the fallback value for the
        ' MAX_RECORDS setting.
        fs_MaxRecords = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "MAX_RECORDS", Session("MaximumRecords"), False, "")

        If Session("gi_TEShowBill_CostRatesPC") = "False" Then
            HdnChkScrity_ShowBillCostRate.Value = "False"
        End If

        If ViewState("gi_TEHideCostRates") = True Then
            HdnChkSecurity_HideCostRate.Value = "True"
        End If

        If ViewState("gi_ELShowCostAmount") = "False" Then
            HdnChkSecurity_ShowExpnsCostAmunt.Value = "False"
        End If

        ' HidenFocus names the control the user just left, and focus moves to the next one. After
        ' txtTo, focus goes to whichever of the From day or month dropdowns has the lower
        ' TabIndex.
        If HidenFocus.Value = "txtFrom" Then
            txtTo.Focus()
        ElseIf HidenFocus.Value = "txtTo" Then
            If ddFromDay.TabIndex < ddFromMonth.TabIndex Then
                ddFromDay.Focus()
            Else
                ddFromMonth.Focus()
            End If
        ElseIf HidenFocus.Value = "" Then

        End If
    End Sub
    ''' <summary>
    ''' All three custom-access flags start True and are revoked only by explicit 0 flags. Users
    ''' whose ID matches SUPERVISOR in any letter case skip the security string entirely. No return
    ''' value is assigned, so callers get False.
    ''' </summary>
    Private Function fp_GetReviewerUserSecurity(ByVal UID As String) As Boolean

        Dim iCount As Short
        Dim baUserSecurityFlags(6) As Byte, sSplitString As String
        Dim i As Short
        ViewState("giAllowAccessCustom1") = True
        ViewState("giAllowAccessCustom2") = True
        ViewState("giAllowAccessCustom3") = True

        If Session("gs_UserID").ToUpper = "SUPERVISOR" Then
            ViewState("giAllowViewManagedOnlyRevwr") = False
        Else
            ViewState("giAllowViewManagedOnlyRevwr") = False
            ViewState("giAllowRead") = False
            ViewState("giViewTEndExpForProjsImanage") = False
            ViewState("giAllowUpdateRates") = False

            'Default the permissions to 1 to support new permissions that will be
            'given the value of 1 when not present
            For iCount = 0 To baUserSecurityFlags.Length - 1
                ' Each of the seven flags (indexes 0 to 6) defaults to 1; the string "1" converts
                ' to the byte 1.
                baUserSecurityFlags(iCount) = "1"
            Next iCount


            'Get current permission settings for this form
            sSplitString = gf_GetSecuritySettings(50, UID, Session("cnGlobal"), True, False)

            ' Empty fields between pipes become "1". Replace does not re-scan its own output, so
            ' runs of empty fields need repeated passes. For example, "1|||0" becomes "1|1||0"
            ' after one pass and "1|1|1|0" after two.
            sSplitString = sSplitString.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")


            ' Reads one character at every even position, assuming one-character flags separated
            ' by "|". For example, "1|0|1" yields flags 1, 0, 1, and i counts the flags read.
            For iCount = 0 To Len(Trim(sSplitString)) - 1 Step 2

                'Assume a value of 1 for undefined flags to support
                'new flags that may be added later

                Try
                    ' Presets the flag to 1, so a non-numeric character leaves it at 1. Once i
                    ' passes 6 the array index fails, and the Try blocks swallow that, ignoring
                    ' extra flags.
                    baUserSecurityFlags(i) = CByte("1")
                Catch ex As Exception
                End Try

                Try
                    baUserSecurityFlags(i) = CByte(sSplitString.Substring(iCount, 1))
                Catch ex As Exception
                End Try

                i = i + 1

            Next iCount

            ' An empty string keeps the defaults: read, managed-only, managed projects and rate
            ' updates stay False, and custom access stays True. The response is not ended here.
            If sSplitString = "" Then
                'Back out and use default rights
                Exit Function
            Else

                ' Flags 0 to 3 grant a right when set to 1; flags 4 to 6 revoke custom access when
                ' set to 0. None apply unless gb_SecurityOn is True.
                If Session("gb_SecurityOn") = True Then
                    If baUserSecurityFlags(0) = 1 Then
                        ViewState("giAllowViewManagedOnlyRevwr") = True
                    End If
                    If baUserSecurityFlags(1) = 1 Then
                        ViewState("giAllowRead") = True
                    End If
                    If baUserSecurityFlags(2) = 1 Then
                        ViewState("giViewTEndExpForProjsImanage") = True
                    End If
                    If baUserSecurityFlags(3) = 1 Then
                        ViewState("giAllowUpdateRates") = True
                    End If
                    If baUserSecurityFlags(4) = 0 Then
                        ViewState("giAllowAccessCustom1") = False
                    End If
                    If baUserSecurityFlags(5) = 0 Then
                        ViewState("giAllowAccessCustom2") = False
                    End If
                    If baUserSecurityFlags(6) = 0 Then
                        ViewState("giAllowAccessCustom3") = False
                    End If

                End If

                ' With security on, a user without read permission gets the permission message and
                ' the request ends.
                If ViewState("giAllowRead") = False And Session("gb_SecurityOn") = True Then
                    Me.MaintainScrollPositionOnPostBack = False
                    Response.Write(gs_SecurityPermissionMessage)
                    Response.End()
                End If
            End If

        End If

    End Function

    ''' <summary>
    ''' The view-by list is bound to one item: the custom project label with "s" appended.
    ''' </summary>
    Private Sub fp_FillCombos()
        Dim ListItems As String()
        ReDim ListItems(0)
        ListItems(0) = Session("gs_Project_CusLabels_0") & "s"


        cmbViewBy.DataSource = ListItems
        cmbViewBy.DataBind()


    End Sub
    Private Sub fp_SetCustomLabelsViewBy()
        'Set custom labels
        If (Session("gs_Project_CusLabels_0") & "") <> "" Then


            ' Grid column 3 is relabelled only when a custom project label exists; otherwise its
            ' markup header stays.
            grdReviewer.Columns(3).HeaderText = Session("gs_Project_CusLabels_0") & " ID"
        End If


    End Sub

    ''' <summary>
    ''' Builds two strings of three captions each, separated by Chr(254), for client script. An
    ''' empty setting falls back to "Custom n:". For example, captions Phase, empty and Task give
    ''' "Phase :" &amp; Chr(254) &amp; "Custom 2:" &amp; Chr(254) &amp; "Task :". Custom captions
    ''' get a space before the colon; the fallbacks do not.
    ''' </summary>
    Private Sub fp_SetCustomLabels()

        Dim sTemp As String = ""
        hdnTEOtherCustomLabels.Value = ""
        hdnELOtherCustomLabels.Value = ""
        sTemp = gf_GetSingleCustomLabelSetting("Time Entry", "Other1", "cFieldCaption", "")
        If sTemp <> "" Then
            hdnTEOtherCustomLabels.Value = sTemp & " :"
        Else
            hdnTEOtherCustomLabels.Value = "Custom 1:"
        End If

        sTemp = gf_GetSingleCustomLabelSetting("Time Entry", "Other2", "cFieldCaption", "")
        If sTemp <> "" Then
            hdnTEOtherCustomLabels.Value &= Chr(254) & sTemp & " :"
        Else
            hdnTEOtherCustomLabels.Value &= Chr(254) & "Custom 2:"
        End If

        sTemp = gf_GetSingleCustomLabelSetting("Time Entry", "Other3", "cFieldCaption", "")
        If sTemp <> "" Then
            hdnTEOtherCustomLabels.Value &= Chr(254) & sTemp & " :"
        Else
            hdnTEOtherCustomLabels.Value &= Chr(254) & "Custom 3:"
        End If

        sTemp = ""
        ' Same three-caption build, for the expense log captions.
        sTemp = gf_GetSingleCustomLabelSetting("Expense Log", "Other1", "cFieldCaption", "")
        If sTemp <> "" Then
            hdnELOtherCustomLabels.Value = sTemp & " :"
        Else
            hdnELOtherCustomLabels.Value = "Custom 1:"
        End If

        sTemp = gf_GetSingleCustomLabelSetting("Expense Log", "Other2", "cFieldCaption", "")
        If sTemp <> "" Then
            hdnELOtherCustomLabels.Value &= Chr(254) & sTemp & " :"
        Else
            hdnELOtherCustomLabels.Value &= Chr(254) & "Custom 2:"
        End If

        sTemp = gf_GetSingleCustomLabelSetting("Expense Log", "Other3", "cFieldCaption", "")
        If sTemp <> "" Then
            hdnELOtherCustomLabels.Value &= Chr(254) & sTemp & " :"
        Else
            hdnELOtherCustomLabels.Value &= Chr(254) & "Custom 3:"
        End If

    End Sub
End Class
