' Runs the budget page's load sequence: it checks the session and the module permission, then sets
' up the page. On a first load, or when the session flag "SessionExpired" is "True", it builds the
' page state. It loads permissions into session flags through fp_BudgetSecurity, fills the combos,
' loads the selected budget and attaches client-side handlers. On an ordinary postback it only
' handles pending work left in session, namely a new estimate window to open or a newly created
' budget to select. Several steps are skipped when restoring an expired session, so that freshly
' reset control states do not overwrite restored ones.
Imports System.Web.UI.WebControls
Partial Public Class Budget
    Inherits System.Web.UI.Page

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        gp_HandleSessionTimeout(Me.ViewState)

        ' A session whose stored ID differs from the current SessionID is treated as timed out;
        ' Response.End stops the request, so nothing below runs.
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If

        ' Without budget module access the request ends here with the permission message.
        If Session("MainSecurity_BUDGET") = False Then
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If

        ' Refreshed on every request, postbacks included, from the session's decimal setting.
        txtDecPlaces.Value = Session("No_Decimals")

        Call gp_AddGlobalClientVar(Me.Page)

        ' Or (not OrElse) evaluates both sides; the block runs on first load and also on a
        ' postback that restores an expired session, where the "False" checks inside keep initial
        ' UI resets from running.
        If Not IsPostBack Or Session("SessionExpired") = "True" Then

            If Session("SessionExpired") = "False" Then
                GridExpense.Visible = False
                gridService.Visible = True
                cmdCancel.Enabled = False
                lnkCancel.Enabled = False
            End If
            ' Must run before the buttons below are configured, since it fills the session
            ' permission flags they read.
            Call fp_BudgetSecurity(Session("gs_UserID").ToString())
            Call fp_GetSecurityForAssignModule(52, "BUDGET", ViewState("AllowAssigntoProjects_Budget"))

            If Session("SessionExpired") = "False" Then
                cmdAssign.Enabled = ViewState("AllowAssigntoProjects_Budget")
                lnkAssign.Enabled = ViewState("AllowAssigntoProjects_Budget")
            End If

            Call fp_FillCombos()

            If Session("SessionExpired") = "False" Then
                Call HideControls("Hide Edit Panel", "Edit")
            End If

            ' Sort clauses are kept per user in session, defaulting to ExpID for expenses and
            ' ActivityID for services when no setting exists.
            Session("fs_BudgExpOrderBy") = "ORDER BY " & gf_GetSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), "BUDGEXP_GRID_SORTFLD", "ExpID", True, Session("gs_UserID").ToUpper)
            Session("fs_BudgServOrderBy") = "ORDER BY " & gf_GetSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), "BUDGSERV_GRID_SORTFLD", "ActivityID", True, Session("gs_UserID").ToUpper)
            If Session("SessionExpired") = "False" Then
                Call fp_SelectBudgetDetails()
                Call HideShowCombos()
            End If
            Call fp_BudgetCustomLabel()
            ' A pattern such as "M/d/yyyy" becomes "m/d/yyyy" here and "m/d/yy" after the next
            ' line.
            currentDateString.Value = Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.ToLower()

            currentDateString.Value = currentDateString.Value.Replace("yyyy", "yy")
            Call fp_JavascriptValadation()
            If Session("SessionExpired") = "False" Then
                Session("BudgetMode") = "New Activity"
            Else
                ' When restoring, the mode saved in ViewState is carried back into session instead
                ' of resetting to "New Activity".
                Session("BudgetMode") = ViewState("BudgetMode")
            End If

            ' Combos are refilled before SelectedValue is set so the budget just created from an
            ' estimate is present in the list.
            If Request.QueryString("NewBudgetIDCreatedFromEstimate") <> "" Then

                Call fp_FillCombos()
                ddBudgetId.SelectedValue = Request.QueryString("NewBudgetIDCreatedFromEstimate")
                Call fp_SelectBudgetDetails()
            End If


            If Session("SessionExpired") = "True" Then

                If Session("NewCreatdEstimateIDFrmBudget") <> "" Then
                    ' Opens the estimate page for the estimate created from this budget; clearing
                    ' the session key afterwards makes the window open once only.
                    Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Budget), "MyWin", "<script language=Javascript>try{window.opener.close();}catch(e){};var Nwnd= window.open('../Estimate/Estimate.aspx?NewEstimateIDCreatedFromBudget=" & Session("NewCreatdEstimateIDFrmBudget") & "&EstCalledFrm=Budget','CreateNewEstimateFromBudget','status=0,top=100,left=100,toolbar=0,height=700,scrollbars=1,resizable=0, width=1000');Nwnd.focus(); </script>")
                    Session("NewCreatdEstimateIDFrmBudget") = ""
                End If

                ' If any step throws before the key is cleared, NewBudgetID stays set and
                ' selection is tried again on the next load.
                If Session("NewBudgetID") <> "" Then
                    Try
                        ChkApprovedOnly.Checked = False
                        Call fp_FillCombos()
                        ddBudgetId.SelectedValue = Session("NewBudgetID")
                        Call fp_SelectBudgetDetails()
                        Session("NewBudgetID") = ""
                    Catch ex As Exception

                    End Try
                End If
            End If

        Else
            ' Same pending-estimate handling as the restore path, for ordinary postbacks.
            If Session("NewCreatdEstimateIDFrmBudget") <> "" Then
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Budget), "MyWin", "<script language=Javascript>try{window.opener.close();}catch(e){};var Nwnd= window.open('../Estimate/Estimate.aspx?NewEstimateIDCreatedFromBudget=" & Session("NewCreatdEstimateIDFrmBudget") & "&EstCalledFrm=Budget','CreateNewEstimateFromBudget','status=0,top=100,left=100,toolbar=0,height=700,scrollbars=1,resizable=0, width=1000');Nwnd.focus(); </script>")
                Session("NewCreatdEstimateIDFrmBudget") = ""
            End If

            If Session("NewBudgetID") <> "" Then
                Try
                    ChkApprovedOnly.Checked = False
                    Call fp_FillCombos()
                    ddBudgetId.SelectedValue = Session("NewBudgetID")
                    Call fp_SelectBudgetDetails()
                    Session("NewBudgetID") = ""
                Catch ex As Exception

                End Try
            End If
        End If

        ' Runs after fp_BudgetSecurity, so with no budgets in the list the add links stay disabled
        ' even when the user may update.
        If ddBudgetId.Items.Count < 1 Then
            lnkAddNewAct.Enabled = False
            lnkAddNewExp.Enabled = False
            imgaddAct.Enabled = False
            imgaddExp.Enabled = False
        End If


        ' In VB a string compared with Nothing is compared with the empty string, so both a
        ' missing and an empty field skip this block.
        If Request.Form("hid_f") <> Nothing Then
            If Request.Form("hid_f") = "1" Then
                gp_DeleteAttachedFiles(ViewState("budgIdSelItem"), "Budget", FileAttachmentEntryType.Budget)
                ' Leaving here skips DisableControlsOnNoBudget for this request.
                Exit Sub
            End If
        End If

        ' Passing True makes the toolbar and both panels visible.
        DisableControlsOnNoBudget(True)

        Exit Sub

    End Sub

    ''' <summary>
    ''' Sets the visibility of the toolbar, the main panel and Panel1 to the argument; True shows
    ''' them and False hides them.
    ''' </summary>
    Private Sub DisableControlsOnNoBudget(ByVal pBlnEnable As Boolean)
        toolbar.Visible = pBlnEnable
        pnlMain.Visible = pBlnEnable
        Panel1.Visible = pBlnEnable
    End Sub

    ''' <summary>
    ''' Applies fixed inline widths to the header and edit controls; the lnkCreateEst value is given
    ''' without a unit.
    ''' </summary>
    Private Sub fp_MacSettings()
        ' Controls left
        ddBudgetId.Style.Add("width", "190px")
        txtCreatedby.Style.Add("width", "185px")
        ddSFS.Style.Add("width", "190px")
        txtBudgetDesc.Style.Add("width", "200px")
        ddStatus.Style.Add("width", "200px")
        ddEFS.Style.Add("width", "200px")
        Label9.Style.Add("width", "134px")
        Label12.Style.Add("width", "134px")
        txtLabTotal.Style.Add("width", "96px")
        txtExpTotal.Style.Add("width", "96px")
        txtMiscAmt.Style.Add("width", "96px")
        txtTotal.Style.Add("width", "96px")
        lnkCreateEst.Style.Add("width", "38")

        ddEmpGroupId.Style.Add("width", "110px")
        txtact.Style.Add("width", "110px")
        ddAGID.Style.Add("width", "110px")
        txtDesc.Style.Add("width", "110px")
        txtDone.Style.Add("width", "110px")
        txtHrs.Style.Add("width", "110px")
        txtRate.Style.Add("width", "110px")
        txtMU.Style.Add("width", "110px")
        txtTax1.Style.Add("width", "110px")
        txtTax2.Style.Add("width", "110px")
        txtTax3.Style.Add("width", "110px")
        txtExp.Style.Add("width", "110px")
        ddXGID.Style.Add("width", "110px")
        txtUnit.Style.Add("width", "110px")
        txtCost.Style.Add("width", "110px")

    End Sub

    ''' <summary>
    ''' Wires browser events: onblur recalculates totals through amount() or totalcost(), and
    ''' onkeypress handlers return a value that lets the browser keep or cancel the keystroke.
    ''' </summary>
    Private Sub fp_JavascriptValadation()
        txtHrs.Attributes.Add("onblur", "javascript:amount()")
        txtRate.Attributes.Add("onblur", "javascript:amount()")
        txtRate.Attributes.Add("onkeypress", "javascript:return NumericOnly(event);")
        TxtCostRate.Attributes.Add("onblur", "javascript:amount()")
        TxtCostRate.Attributes.Add("onkeypress", "javascript:return NumericOnly(event);")
        txtUnit.Attributes.Add("onblur", "javascript:totalcost()")
        txtUnit.Attributes.Add("onkeypress", "javascript:return NumericOnly(event);")
        txtCost.Attributes.Add("onblur", "javascript:totalcost()")
        txtCost.Attributes.Add("onkeypress", "javascript:return NumericOnly(event);")
        txtMU.Attributes.Add("onblur", "javascript:totalcost()")
        txtDone.Attributes.Add("onkeypress", "javascript:return NumericOnly(event);")
        txtDesc.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txtBudgetDesc.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txtMiscAmt.Attributes.Add("onkeypress", "javascript:return NumericOnly(event);")
        txtBudget_ItemMemo.Attributes.Add("onblur", "javascript:CleanStringMemoNotes(this)")
    End Sub

    ''' <summary>
    ''' Builds the budget permission flags in session from the user's security string for module 5.
    ''' It starts fully permissive and clears a flag for each field that reads 0. It ends the
    ''' request when use is denied and, unless restoring an expired session, applies the flags to
    ''' the page buttons.
    ''' </summary>
    Private Sub fp_BudgetSecurity(ByVal UID As String)
        Dim lsSecuritySettings As String
        Dim lsSecurityString(9) As Byte
        Dim liCount As Short
        Dim i As Short

        ' set all to enable to use
        Session("AllowToUse_Budget") = True
        Session("AllowUpdate_Budget") = True
        Session("AllowDelete_Budget") = True
        Session("AllowAddNew_Budget") = True
        Session("DeleteRow_Budget") = True
        Session("AllowReadUpdateDelete_Budget") = True
        Session("AllowPrint_Budget") = True
        Session("AllowUpdateApproved_Budget") = True
        Session("giBudget_SkipEmployeeControl") = True

        For i = 0 To 9
            ' The string "1" is converted to the byte 1, so every field defaults to allowed.
            lsSecurityString(i) = "1"
        Next i

        If Session("gb_SecurityOn") = True Then
            lsSecuritySettings = gf_GetSecuritySettings(5, UID, Session("cnGlobal"), True, False)
            ' One pass over "|||" gives "|1||" because matches do not overlap, so repeated passes
            ' are needed to fill consecutive empty fields with 1.
            lsSecuritySettings = lsSecuritySettings.Replace("||", "|1|")
            lsSecuritySettings = lsSecuritySettings.Replace("||", "|1|")
            lsSecuritySettings = lsSecuritySettings.Replace("||", "|1|")
            If Left(lsSecuritySettings, 1) = "|" Then
                ' Drops the first and last characters, for example "|1|0|1|" (length 7) becomes
                ' Mid(s, 2, 5) = "1|0|1".
                lsSecuritySettings = Mid(lsSecuritySettings, 2, lsSecuritySettings.Length - 2)
            End If
            ' Reads the character at each even index, assuming one-character fields, so "1|0|1"
            ' yields 1, 0, 1 into positions 0 to 2.
            For i = 0 To Len(Trim(lsSecuritySettings)) - 1 Step 2
                ' Once liCount passes 9 the array writes throw and are ignored, so fields beyond
                ' the tenth have no effect.
                Try
                    lsSecurityString(liCount) = "1"
                Catch

                End Try

                Try
                    lsSecurityString(liCount) = lsSecuritySettings.Substring(i, 1)
                Catch

                End Try
                liCount = liCount + 1
            Next i
            'Allow to use
            If lsSecurityString(0) = 0 Then
                Session("AllowToUse_Budget") = False
            End If
            ' Denied use ends the response immediately, so none of the button setup below runs.
            If Session("AllowToUse_Budget") = False Then
                Me.MaintainScrollPositionOnPostBack = False
                Response.Write(gs_SecurityPermissionMessage)
                Response.End()
            End If
            'Update
            If lsSecurityString(1) = 0 Then
                Session("AllowUpdate_Budget") = False
            End If
            'Delete
            If lsSecurityString(2) = 0 Then
                Session("AllowDelete_Budget") = False
            End If
            'Add New
            If lsSecurityString(3) = 0 Then
                Session("AllowAddNew_Budget") = False
            End If
            'Delete Row
            If lsSecurityString(4) = 0 Then
                Session("DeleteRow_Budget") = False
            End If
            'Allow to Read / Update / Delete Only This User Record
            If lsSecurityString(5) = 0 Then
                Session("AllowReadUpdateDelete_Budget") = False
            End If
            'Allow to Print
            If lsSecurityString(6) = 0 Then
                Session("AllowPrint_Budget") = False
            End If
            'Allow to Update Approved
            If lsSecurityString(7) = 0 Then
                Session("AllowUpdateApproved_Budget") = False
            End If

            ' With fewer than five paid users, employee control is always skipped, whatever field
            ' 8 holds.
            If TimeLockRegLic.gvi_NumOfPaidUsers < 5 Then
                Session("giBudget_SkipEmployeeControl") = True
            Else
                Session("giBudget_SkipEmployeeControl") = Not (lsSecurityString(8) = 0)

            End If

        End If

        ' Button states are applied only outside the expired-session restore path, leaving
        ' restored states untouched.
        If Session("SessionExpired") = "False" Then
            'save
            cmdUpdate.Enabled = Session("AllowUpdate_Budget")
            lnkUpdate.Enabled = Session("AllowUpdate_Budget")
            'Delete
            cmdDeleteBudget.Enabled = Session("AllowDelete_Budget")
            lnkDeleteBudget.Enabled = Session("AllowDelete_Budget")
            'Add
            cmdNew.Enabled = Session("AllowAddNew_Budget")
            lnkNew.Enabled = Session("AllowAddNew_Budget")

            cmdSave.Enabled = Session("AllowUpdate_Budget")
            lnkSave.Enabled = Session("AllowUpdate_Budget")
            imgaddAct.Enabled = Session("AllowUpdate_Budget")
            ' The add-activity and add-expense controls follow the update permission, not the
            ' add-new permission.
            lnkAddNewAct.Enabled = Session("AllowUpdate_Budget")

            imgaddExp.Enabled = Session("AllowUpdate_Budget")
            lnkAddNewExp.Enabled = Session("AllowUpdate_Budget")

            'Delete 
            cmdDelete.Enabled = Session("DeleteRow_Budget")
            lnkDelete.Enabled = Session("DeleteRow_Budget")
            'Print
            cmdPrint.Enabled = Session("AllowPrint_Budget")
            lnkPrint.Enabled = Session("AllowPrint_Budget")

            cmdPrintPnlEdit.Enabled = Session("AllowPrint_Budget")
            lnkPrintPnlEdit.Enabled = Session("AllowPrint_Budget")
        End If

    End Sub

End Class
