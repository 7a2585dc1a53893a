' Runs the estimate page's line-entry workflow: switching between the services and expenses tabs,
' filling the entry fields from an activity or expense code, opening pop-up windows for budget
' conversion, invoicing, assignment and new estimates, and settling every toolbar button's state
' just before rendering. Permission flags and the current entry mode live in Session, and
' fp_CancelEst resets that mode before each tab switch. The code lookups run on the connection
' held in Session("cnGlobal") through the shared cmd and dreader variables, and release them in
' Finally. Page_PreRender runs after every event handler, so its enable and visibility rules
' override whatever the handlers set.
Imports system.Data.OleDb
Imports System.Web.UI

Partial Public Class Estimate
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Custom-field builder used at the end of Page_PreRender; it is called there without a Nothing
    ''' check, so it must be assigned before PreRender runs.
    ''' </summary>
    Private objCustomUIEstimate As clsCustomFields

    Protected WithEvents toolbar As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    ''' <summary>
    ''' The delete-confirm script built in Page_PreRender looks this button up by the client id
    ''' 'cmdDeletEstimate', so that id must not change.
    ''' </summary>
    Protected WithEvents cmdDeletEstimate As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkDeleteEstimate As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdNew As Global.System.Web.UI.WebControls.ImageButton


    ''' <summary>
    ''' Ends any line entry in progress: it turns off Save and Cancel, clears both grid selections
    ''' and re-enables the Add buttons for the mode being abandoned. It then clears EstimateMode.
    ''' </summary>
    Public Sub fp_CancelEst()

        cmdSave.Enabled = False
        lnkSave.Enabled = False
        ' CBool turns a missing session flag into False, so New stays disabled until the
        ' permission is set.
        cmdNew.Enabled = CBool(Session("AllowAddNew_Estimate"))
        lnkNew.Enabled = CBool(Session("AllowAddNew_Estimate"))
        cmdCancel.Enabled = False
        lnkCancel.Enabled = False
        gridService.SelectedIndex = -1
        GridExpense.SelectedIndex = -1

        ' Add buttons come back only on an unapproved estimate, and only for the mode that was
        ' active. For example, mode "New Expense" re-enables imgaddExp and lnkAddNewExp from
        ' AllowUpdate_Estimate.
        If chkApprove.Checked = False Then
            If Session("EstimateMode") = "New Expense" Then
                imgaddExp.Enabled = Session("AllowUpdate_Estimate")
                lnkAddNewExp.Enabled = Session("AllowUpdate_Estimate")
            ElseIf Session("EstimateMode") = "New Activity" Then
                lnkAddNewAct.Enabled = Session("AllowUpdate_Estimate")
                imgaddAct.Enabled = Session("AllowUpdate_Estimate")
            End If
        Else
            If CBool(chkApprove.Checked = True And Session("AllowUpdateApproved_Estimate") = False) Then
            End If
        End If
        ' Cleared last because the checks above read the old mode.
        Session("EstimateMode") = ""

    End Sub


    ''' <summary>
    ''' Switches to the services tab. Panel4's image URL also serves as the tab marker that
    ''' Page_PreRender compares to choose which Add buttons show.
    ''' </summary>
    Protected Sub lnkservices_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkservices.Click

        fp_CancelEst()
        fp_AddActivity()
        Panel3.BackImageUrl = "../Images/skins/tabSelected.gif"
        Panel4.BackImageUrl = "../Images/skins/normalhoover.gif"

    End Sub

    ''' <summary>
    ''' Expense-tab counterpart of lnkservices_Click; Panel4 gets the selected image that
    ''' Page_PreRender looks for.
    ''' </summary>
    Protected Sub lnkExpenses_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkExpenses.Click

        fp_CancelEst()
        fp_AddExpense()
        Panel4.BackImageUrl = "../Images/skins/tabSelected.gif"
        Panel3.BackImageUrl = "../Images/skins/normalhoover.gif"
        Panel3.CssClass = "BQTabElementInside"

    End Sub

    ''' <summary>
    ''' Same tab switch as lnkservices_Click, then hides the grid so only the entry area is shown.
    ''' </summary>
    Protected Sub imgaddAct_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs)

        fp_CancelEst()
        fp_AddActivity()
        Panel3.BackImageUrl = "../Images/skins/tabSelected.gif"
        Panel4.BackImageUrl = "../Images/skins/normalhoover.gif"
        HideControls("Hide Grid")

    End Sub

    ''' <summary>
    ''' Same tab switch as lnkExpenses_Click, then hides the grid for a new expense line.
    ''' </summary>
    Protected Sub imgaddExp_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs)

        fp_CancelEst()
        fp_AddExpense()
        Panel4.BackImageUrl = "../Images/skins/tabSelected.gif"
        Panel3.BackImageUrl = "../Images/skins/normalhoover.gif"
        Panel3.CssClass = "BQTabElementInside"
        HideControls("Hide Grid")

    End Sub

    ''' <summary>
    ''' Posts back when a code is typed or picked, and fills description, hours, rate and memo from
    ''' the Activity row. If several rows match, the last one wins. If none match, the fields keep
    ''' their old text.
    ''' </summary>
    Protected Sub txtact_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtact.TextChanged
        If txtact.Text.Trim = "" Then Exit Sub
        Try
            sSql = "Select * from Activity where ActivityID = ?"
            cmd = New OleDbCommand(sSql, Session("cnGlobal"))
            cmd.Parameters.AddWithValue("@ActivityID", txtact.Text.Trim)
            dreader = cmd.ExecuteReader
            While dreader.Read
                txtDesc.Text = dreader.Item("ActivityDescription") & ""
                txtHrs.Text = dreader.Item("AC_MinHours") & ""
                txtRate.Text = dreader.Item("AC_BillRate") & ""
                txtEstimateItemMemo.Text = CRTF2Text(dreader.Item("AC_Memo") & "")
            End While
            ' Blank hours or rate fall back to 0 so later arithmetic gets a number.
            If txtHrs.Text = "" Then
                txtHrs.Text = 0
            End If

            If txtRate.Text = "" Then
                txtRate.Text = 0
            End If
            txtDone.Text = ""
            ' Copies the code's Other1 to Other3 values and types into the custom fields. Quotes
            ' are doubled for the inline SQL, so a code of A'1 becomes 'A''1'.
            gp_HandleInheritedCustomValuesAndTypes("SELECT Activity.Other1,Activity.Other2,Activity.Other3 FROM Activity WHERE ActivityID = '" & txtact.Text.Trim.Replace("'", "''") & "';", TxtOther1, ViewState("Other1TypeEstimateActivity"), TxtOther2, ViewState("Other2TypeEstimateActivity"), TxtOther3, ViewState("Other3TypeEstimateActivity"), "Activity Code")
            txtHrs.Focus()
        Catch ex As Exception
            ' Any failure in the lookup or the custom-field copy ends here and shows a single
            ' alert in the browser.
            Page.ClientScript.RegisterClientScriptBlock(GetType(Estimate), "Activity Lookup Error", "<script language=Javascript>alert('Unable to load the activity code.'); </script>")
        Finally
            ' Only the reader and the command are released; the session connection stays open for
            ' later lookups. Resetting the variables to Nothing keeps a later handler from reusing
            ' a closed reader.
            If Not dreader Is Nothing Then
                dreader.Close()
                dreader = Nothing
            End If
            cmd.Dispose()
            cmd = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Fills description, cost, markup, three tax rates and memo from the Expense row. Units are
    ''' reset to 1 so the new line starts as a single unit.
    ''' </summary>
    Protected Sub txtExp_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtExp.TextChanged
        If txtExp.Text.Trim = "" Then Exit Sub
        Try
            sSql = "Select * from Expense where ExpID = ?"
            cmd = New OleDbCommand(sSql, Session("cnGlobal"))
            cmd.Parameters.AddWithValue("@ExpID", txtExp.Text.Trim)
            dreader = cmd.ExecuteReader
            While dreader.Read
                txtDesc.Text = dreader.Item("ExpDescription") & ""
                txtCost.Text = dreader.Item("ExpCost") & ""
                txtMU.Text = dreader.Item("ExpMarkup") & ""
                txtTax1.Text = dreader.Item("Tax1_Rate") & ""
                txtTax2.Text = dreader.Item("Tax2_Rate") & ""
                txtTax3.Text = dreader.Item("Tax3_Rate") & ""
                txtEstimateItemMemo.Text = CRTF2Text(dreader.Item("Exp_Memo") & "")
            End While
            txtUnit.Text = 1
            txtDone.Text = ""

            If txtCost.Text = "" Then
                txtCost.Text = 0
            End If

            Dim dMU As Double
            Dim dt1 As Double
            Dim dt2 As Double
            Dim dt3 As Double

            ' Percent fields become fractions: a markup of 15 gives 0.15, and a blank gives 0. The
            ' text is converted implicitly, so non-numeric text throws and the Catch swallows it
            ' without a message.
            If txtMU.Text <> "" Then
                dMU = txtMU.Text / 100
            Else
                dMU = 0
            End If

            If txtTax1.Text <> "" Then
                dt1 = txtTax1.Text / 100
            Else
                dt1 = 0
            End If

            If txtTax2.Text <> "" Then
                dt2 = txtTax2.Text / 100
            Else
                dt2 = 0
            End If
            If txtTax3.Text <> "" Then
                dt3 = txtTax3.Text / 100
            Else
                dt3 = 0
            End If
            ' Same inherited custom-field copy as the activity lookup, using the expense-specific
            ' type slots in ViewState.
            gp_HandleInheritedCustomValuesAndTypes("SELECT Expense.Other1,Expense.Other2,Expense.Other3 FROM Expense WHERE ExpID = '" & txtExp.Text.Trim.Replace("'", "''") & "';", TxtOther1, ViewState("Other1TypeEstimateExpense"), TxtOther2, ViewState("Other2TypeEstimateExpense"), TxtOther3, ViewState("Other3TypeEstimateExpense"), "Expense Code")
            txtUnit.Focus()
        Catch ex As Exception
        Finally
            If Not dreader Is Nothing Then
                dreader.Close()
                dreader = Nothing
            End If
            ' cmd is checked for Nothing, so a failure before the command is built still gets
            ' through Finally cleanly.
            If Not cmd Is Nothing Then
                cmd.Dispose()
                cmd = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Opens the convert-to-budget pop-up for the selected estimate, with its id URL-encoded, or
    ''' alerts when no estimate is selected.
    ''' </summary>
    Protected Sub cmdConbudget_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs)

        If ddEstimateId.SelectedValue <> "" Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(Estimate), "Alert Message", "<script language=Javascript> var Nwnd= window.open('../Estimate/ConvertEstimateToBudget.aspx?Estimateid=" & Server.UrlEncode(ddEstimateId.SelectedValue) & "','NewEstimateFrmBdgt','status=0,top=300,left=250,toolbar=0,height=275,scrollbars=0,resizable=0, width=405');Nwnd.focus(); </script>")
        Else
            Page.ClientScript.RegisterClientScriptBlock(GetType(Estimate), "Alert Message", "<script language=Javascript>alert('No Estimate to convert'); </script>")
        End If

    End Sub

    ''' <summary>
    ''' Link version of cmdConbudget_Click. Both register under the key "Alert Message", and ASP.NET
    ''' emits only the first script registered under a given type and key in a request.
    ''' </summary>
    Protected Sub lnkCreatebudget_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        If ddEstimateId.SelectedValue <> "" Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(Estimate), "Alert Message", "<script language=Javascript> var Nwnd=window.open('../Estimate/ConvertEstimateToBudget.aspx?Estimateid=" & Server.UrlEncode(ddEstimateId.SelectedValue) & "','NewEstimateFrmBdgt','status=0,top=300,left=250,toolbar=0,height=275,scrollbars=0,resizable=0, width=405');Nwnd.focus(); </script>")
        Else
            Page.ClientScript.RegisterClientScriptBlock(GetType(Estimate), "Alert Message", "<script language=Javascript>alert('No Estimate to convert'); </script>")
        End If


    End Sub

    Protected Sub txtCost_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCost.TextChanged
    End Sub

    ''' <summary>
    ''' Final pass over the page state. The button rules below run in sequence: Save decides Update,
    ''' Update decides Cancel and the misc-amount field, and Enabled decides Visible. Reordering
    ''' them changes what the user sees.
    ''' </summary>
    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender

        lnkbtnshowbudget.Attributes.Add("href", "javascript:OpenPageFrmEstimate('../Budget/Budget.aspx?BgtCalledFrm=Estimate','Budget')")
        ' Opens the code picker for activities (txtBx=3) with txtact as the target box. It also
        ' sets Hidden2 to 1 so that when focus returns to txtact, its onfocus script posts back
        ' and runs txtact_TextChanged.
        lstact.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=3&ReqObj=&CRul=True&reqtextbxName=txtact&flts=false&SkipEmployeeControl=" & Session("giEstimate_SkipEmployeeControl") & "','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();document.getElementById('Hidden2').value=1;")
        lstexp.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=4&ReqObj=&CRul=True&reqtextbxName=txtExp&flts=false&SkipEmployeeControl=" & Session("giEstimate_SkipEmployeeControl") & "','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();document.getElementById('Hidden2').value=1;")
        lstEmp.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=1&ReqObj=0&CRul=True&reqtextbxName=txtcreatedby&flts=false','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();")
        ' The postback only happens when the picker flag is set, so plain tabbing into the box
        ' does not reload the page.
        txtact.Attributes.Add("onfocus", "if( document.getElementById('Hidden2').value==1) __doPostBack('txtact','');")
        txtExp.Attributes.Add("onfocus", "if( document.getElementById('Hidden2').value==1) __doPostBack('txtExp','');")
        ' Typing fills the shared lstMatch suggestion list, and leaving the box hides it. Browser
        ' autocomplete is turned off so its own list does not cover lstMatch.
        txtact.Attributes.Add("onblur", "javascript:hideListboxEstimate('lstMatch','txtact')")
        txtact.Attributes.Add("onkeyup", "javascript:GetItemsEstimate(this,'lstMatch',event)")
        txtact.Attributes.Add("autocomplete", "off")
        txtExp.Attributes.Add("onblur", "javascript:hideListboxEstimate('lstMatch','txtExp')")
        txtExp.Attributes.Add("onkeyup", "javascript:GetItemsEstimate(this,'lstMatch',event)")
        txtExp.Attributes.Add("autocomplete", "off")
        txtcreatedby.Attributes.Add("onkeyup", "javascript:GetItemsEstimate(this,'lstMatch',event)")
        txtcreatedby.Attributes.Add("autocomplete", "off")
        txtcreatedby.Attributes.Add("onblur", "javascript:hideListboxEstimate('lstMatch','txtcreatedby')")

        ' Invoicing and assignment are offered only for an Active estimate, and assignment also
        ' needs the AllowAssigntoProjects_Estimate permission. Image-button scripts end in return
        ' false so the click opens the pop-up without posting back.
        If ddStatus.SelectedValue.Trim = "Active" Then
            lnkInvoice.Enabled = True
            cmdInvoice.Enabled = True
            cmdAssign.Enabled = ViewState("AllowAssigntoProjects_Estimate")
            lnkAssign.Enabled = ViewState("AllowAssigntoProjects_Estimate")
            lnkInvoice.Attributes.Add("href", "JavaScript:var Nwnd= window.open('../Billing/ManualInvoice.aspx?EstimateID=" & Server.UrlEncode(ddEstimateId.SelectedValue.Trim) & "&BgtCalledFrm=Estimate','CreateInvoice','status=0,top=100,left=50,toolbar=0,scrollbars=1,resizable=1,width=900');Nwnd.focus();")
            cmdInvoice.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../Billing/ManualInvoice.aspx?EstimateID=" & Server.UrlEncode(ddEstimateId.SelectedValue.Trim) & "&BgtCalledFrm=Estimate','CreateInvoice','status=0,top=100,left=50,toolbar=0,scrollbars=1,resizable=1,width=900');Nwnd.focus();return false;")
            cmdAssign.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../Project/Assign.aspx?VWBY=Estimate&SchdlID=" & Server.UrlEncode(ddEstimateId.SelectedValue.Trim) & "','Assign','status=0,top=100,left=50,toolbar=0,height=410,scrollbars=1,resizable=1,width=840');Nwnd.focus();return false;")
            If cmdAssign.Enabled = True Then
                lnkAssign.Attributes.Add("href", "JavaScript:var Nwnd= window.open('../Project/Assign.aspx?VWBY=Estimate&SchdlID=" & Server.UrlEncode(ddEstimateId.SelectedValue.Trim) & "','Assign','status=0,top=100,left=50,toolbar=0,height=410,scrollbars=1,resizable=1,width=840');Nwnd.focus();")
            End If
        Else
            lnkInvoice.Enabled = False
            cmdInvoice.Enabled = False
            cmdAssign.Enabled = False
            lnkAssign.Enabled = False
        End If

        ' The delete confirmation is attached only when an estimate exists and LnkFileCount is 0.
        ' The script also cancels the click if the button is disabled on the client.
        If ddEstimateId.Items.Count > 0 Then
            If ViewState("LnkFileCount") = 0 Then
                cmdDeletEstimate.Attributes.Add("onclick", "javascript:if(document.getElementById('cmdDeletEstimate').disabled==true){return false;} else{ return confirm('Are you sure you want to delete this " & Session("Estimate_CustomLabel") & "?');}")
                lnkDeleteEstimate.Attributes.Add("onclick", "javascript:if(document.getElementById('cmdDeletEstimate').disabled==true){return false;} else{ return confirm('Are you sure you want to delete this " & Session("Estimate_CustomLabel") & "?');}")
            End If
        Else
            cmdDeletEstimate.Attributes.Remove("onclick")
            lnkDeleteEstimate.Attributes.Remove("onclick")
        End If

        ' The New-estimate pop-up gets the current creator name, URL-encoded, so the new estimate
        ' can start with the same creator.
        If Session("AllowAddNew_Estimate") = True Then
            lnkNew.Attributes.Add("href", "JavaScript:var Nwnd= window.open('../Estimate/NewEstimate.aspx?CreatedBy=" & Server.UrlEncode(txtcreatedby.Text.Trim) & "','AddNewEstimate','status=0,top=300,left=250,toolbar=0,height=208,scrollbars=0,resizable=0, width=456');Nwnd.focus();")
            cmdNew.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../Estimate/NewEstimate.aspx?CreatedBy=" & Server.UrlEncode(txtcreatedby.Text.Trim) & "','AddNewEstimate','status=0,top=300,left=250,toolbar=0,height=208,scrollbars=0,resizable=0, width=456');Nwnd.focus();return false;")
        Else
            lnkNew.Attributes.Remove("href")
            cmdNew.Attributes.Remove("onclick")
        End If

        ' Update is offered only outside Save mode, and not on an approved estimate unless the
        ' user has AllowUpdateApproved_Estimate.
        If cmdSave.Enabled = True Then
            cmdUpdate.Enabled = False
            lnkUpdate.Enabled = False
        ElseIf CBool(chkApprove.Checked = True And Session("AllowUpdateApproved_Estimate") = False) Then
            cmdUpdate.Enabled = False
            lnkUpdate.Enabled = False
        Else
            cmdUpdate.Enabled = Session("AllowUpdate_Estimate")
            lnkUpdate.Enabled = Session("AllowUpdate_Estimate")
        End If

        ' Visibility follows Enabled, so Save and Update are hidden rather than greyed out when
        ' they don't apply.
        cmdSave.Visible = cmdSave.Enabled
        lnkSave.Visible = cmdSave.Enabled
        cmdUpdate.Visible = cmdUpdate.Enabled
        lnkUpdate.Visible = cmdUpdate.Enabled

        ' With no estimate loaded, there is nothing to attach lines to, so every Add button is
        ' disabled.
        If ddEstimateId.Items.Count < 1 Then
            imgaddAct.Enabled = False
            lnkAddNewAct.Enabled = False
            imgaddExp.Enabled = False
            lnkAddNewExp.Enabled = False
            cmdAddNewExpenseEditTB.Enabled = False
            lnkAddNewExpenseEditTB.Enabled = False
            cmdAddNewActivityEditTB.Enabled = False
            lnkAddNewActivityEditTB.Enabled = False
        End If

        ' While the edit panel is displayed, every Add button is hidden so a second line cannot be
        ' started.
        If pnlEditPanel.Style("display").ToString.ToLower = "block" Then
            lnkAddNewExp.Visible = False
            imgaddExp.Visible = False
            lnkAddNewAct.Visible = False
            imgaddAct.Visible = False
            cmdAddNewExpenseEditTB.Visible = False
            lnkAddNewExpenseEditTB.Visible = False
            cmdAddNewActivityEditTB.Visible = False
            lnkAddNewActivityEditTB.Visible = False
        Else
            imgaddAct.Visible = imgaddAct.Enabled
            imgaddExp.Visible = imgaddExp.Enabled
            lnkAddNewAct.Visible = lnkAddNewAct.Enabled
            lnkAddNewExp.Visible = lnkAddNewExp.Enabled
            cmdAddNewExpenseEditTB.Visible = cmdAddNewExpenseEditTB.Enabled
            lnkAddNewExpenseEditTB.Visible = lnkAddNewExpenseEditTB.Enabled
            cmdAddNewActivityEditTB.Visible = cmdAddNewActivityEditTB.Enabled
            lnkAddNewActivityEditTB.Visible = lnkAddNewActivityEditTB.Enabled
            ' Only one Add pair shows at a time. On the expenses tab with expense add enabled, the
            ' expense pair shows. Otherwise the activity pair shows if it is enabled. If it is
            ' not, both keep their Enabled-based visibility.
            If Panel4.BackImageUrl = "../Images/skins/tabSelected.gif" And lnkAddNewExp.Enabled = True Then
                lnkAddNewAct.Visible = False
                imgaddAct.Visible = False
                lnkAddNewExp.Visible = True
                imgaddExp.Visible = True
            Else
                If lnkAddNewAct.Enabled Then

                    lnkAddNewAct.Visible = True
                    imgaddAct.Visible = True
                    lnkAddNewExp.Visible = False
                    imgaddExp.Visible = False
                End If
            End If
        End If

        ' Cancel and Update are shown as alternatives: Cancel appears exactly when Update is
        ' hidden.
        If cmdUpdate.Visible = True Then
            cmdCancel.Visible = False
            lnkCancel.Visible = False
        Else
            cmdCancel.Visible = True
            lnkCancel.Visible = True
        End If


        ' The misc amount can be edited only when the edit panel is open and Update is offered.
        ' Grey text marks the read-only state.
        If pnlEditPanel.Style("display").ToString.ToLower = "block" Then

            If cmdUpdate.Visible = True Then
                txtMiscAmt.ReadOnly = False
                txtMiscAmt.ForeColor = Drawing.Color.Black
            Else
                txtMiscAmt.ReadOnly = True
                txtMiscAmt.ForeColor = Drawing.Color.Gray
            End If
        Else
            txtMiscAmt.ForeColor = Drawing.Color.Gray
            txtMiscAmt.ReadOnly = True
        End If

        ' The line-delete buttons are hidden on every render.
        cmdDelete.Visible = False
        lnkDelete.Visible = False

        objCustomUIEstimate.CreateCustomList()

        ' Expense modes render the expense set of custom fields; every other mode, including an
        ' empty one, renders the default set.
        If (Session("EstimateMode") = "New Expense") Or (Session("EstimateMode") = "Edit Expense") Then
            objCustomUIEstimate.RenderCustomFields("Expense")
        Else
            objCustomUIEstimate.RenderCustomFields("")
        End If

        ' Copied during PreRender, before ASP.NET saves view state, so these session values are
        ' stored with the rendered page.
        ViewState("EstimateMode") = Session("EstimateMode")
        ViewState("chkApproveEstimateChkd") = Session("chkApproveEstimateChkd")
        ViewState("ls_EstServSql") = Session("ls_EstServSql")
        ViewState("fs_EstServOrderBy") = Session("fs_EstServOrderBy")
        ViewState("fs_EstExpOrderBy") = Session("fs_EstExpOrderBy")
        ViewState("ls_EstExpSql") = Session("ls_EstExpSql")
        ViewState("EstGridExp_LastSortOrder") = Session("EstGridExp_LastSortOrder")
        ViewState("EstGridServ_LastSortField") = Session("EstGridServ_LastSortField")
    End Sub

    Protected Sub txtHrs_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtHrs.TextChanged
    End Sub

    Protected Sub lnkExpandMemo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkExpandMemo.Click
        ' Toggles the memo panel and swaps the link text between the collapsed and expanded
        ' labels.
        gp_HandleCollapsible_Panel(lnkExpandMemo, PanelMemo, "(+) Memo", "(--) Memo")
    End Sub

    Protected Sub lnkShowCustomFields_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkShowCustomFields.Click
        ' Same toggle for the custom-field panel.
        gp_HandleCollapsible_Panel(lnkShowCustomFields, PanelCustomFields22, "(+) Custom Fields", "(--) Custom Fields")
    End Sub

    Protected Sub cmdEmail_Click(ByVal sender As Object, ByVal e As ImageClickEventArgs) Handles cmdEmail.Click
        If InitCrystalViewer2() Then
        End If
    End Sub

End Class
