' Wires up the client-side behaviour of the Budget page just before it renders, and switches the
' page between its grid view and its edit panel. Page_PreRender runs after the postback handlers
' in the same request, so it reads what they and HideControls left behind: enabled flags, the edit
' panel's CSS display value and Session("BudgetMode"). From that state it sets popup scripts,
' confirmations, numeric-only tax fields and which add/save/cancel controls are visible, then
' copies several Session values into ViewState. The two filter dropdown handlers reload the chosen
' employee's rates from the Employee table before refreshing codes. Several click handlers simply
' forward to other handlers, passing Nothing for sender and arguments.
#Region "Directives"
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Data.OleDb
Imports System.Math
Imports System.Web.mail
Imports System.Web.Security
Imports System.Web

#End Region


Partial Public Class Budget
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Runs after all event handlers of the request, so state they set here (enabled flags, panel
    ''' styles, BudgetMode) is what decides the attributes and visibility rendered below.
    ''' </summary>
    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        ' The four lookup textboxes share the single 'lstMatch' suggestion list; autocomplete is
        ' turned off so the browser's own suggestions do not cover it.
        txtEmp.Attributes.Add("onkeyup", "javascript:GetItemsBudget(this,'lstMatch',event)")
        txtEmp.Attributes.Add("autocomplete", "off")

        txtact.Attributes.Add("onkeyup", "javascript:GetItemsBudget(this,'lstMatch',event)")
        txtact.Attributes.Add("autocomplete", "off")

        txtExp.Attributes.Add("onkeyup", "javascript:GetItemsBudget(this,'lstMatch',event)")
        txtExp.Attributes.Add("autocomplete", "off")

        txtCreatedby.Attributes.Add("onkeyup", "javascript:GetItemsBudget(this,'lstMatch',event)")
        txtCreatedby.Attributes.Add("autocomplete", "off")
        ' txtCreatedby gets its onblur here; the other three lookup boxes get theirs further down
        ' after their onfocus handlers.
        txtCreatedby.Attributes.Add("onblur", "javascript:hideListboxBudg('lstMatch','txtCreatedby')")

        ' The vendor checkbox only changes the txtBx and ReqObj query values passed to the shared
        ' list popup. The link for txtEmp also sets Hidden2 to 1, which the onfocus handlers below
        ' turn into a postback; the lstEmp popup for txtCreatedby does not set it.
        If chkShowVendors.Checked = True Then
            lnkEmpList.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=2&ReqObj=1&reqtextbxName=txtEmp&flts=false','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();document.getElementById('Hidden2').value=1;")

            lstEmp.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=2&ReqObj=1&reqtextbxName=txtCreatedby&flts=false','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();")
        Else
            lnkEmpList.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=1&ReqObj=0&reqtextbxName=txtEmp&flts=false','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();document.getElementById('Hidden2').value=1;")

            lstEmp.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=1&ReqObj=0&reqtextbxName=txtCreatedby&flts=false','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();")
        End If

        ' The skip flag comes straight from Session and is concatenated into the URL; a missing
        ' session value concatenates as an empty string.
        lnkactList.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=3&ReqObj=&CRul=True&reqtextbxName=txtact&flts=false&SkipEmployeeControl=" & Session("giBudget_SkipEmployeeControl") & "','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();document.getElementById('Hidden2').value=1;")
        lnkExpList.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=4&ReqObj=&CRul=True&reqtextbxName=txtExp&flts=false&SkipEmployeeControl=" & Session("giBudget_SkipEmployeeControl") & "','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();document.getElementById('Hidden2').value=1;")

        ' When focus returns to a box after a list popup has set Hidden2 to 1, the page posts back
        ' with that box as the event target, so the server sees the value the popup wrote into it.
        txtact.Attributes.Add("onfocus", "if( document.getElementById('Hidden2').value==1) __doPostBack('txtact','');")
        txtExp.Attributes.Add("onfocus", "if( document.getElementById('Hidden2').value==1) __doPostBack('txtExp','');")
        txtEmp.Attributes.Add("onfocus", "if( document.getElementById('Hidden2').value==1) __doPostBack('txtEmp','');")
        txtEmp.Attributes.Add("onblur", "javascript:hideListboxBudg('lstMatch','txtEmp')")
        txtact.Attributes.Add("onblur", "javascript:hideListboxBudg('lstMatch','txtact')")
        txtExp.Attributes.Add("onblur", "javascript:hideListboxBudg('lstMatch','txtExp')")

        ' Without the add-new permission both the link's href and the button's onclick are
        ' removed, so neither opens the NewBudget window.
        If Session("AllowAddNew_Budget") = True Then
            ' fp_QueryValue percent-encodes the creator, and the href version also turns % into
            ' %25. A javascript: href is percent-decoded once by the browser before it runs, so
            ' "O'Neil" becomes O%2527Neil in the href and reaches window.open as O%27Neil,
            ' matching the onclick version.
            lnkNew.Attributes.Add("href", "JavaScript:var Nwnd= window.open('../Budget/NewBudget.aspx?CreatedBy=" & fp_QueryValue(txtCreatedby.Text).Replace("%", "%25") & "&SfsID=" & ddSFS.SelectedValue & "&EfsID=" & ddEFS.SelectedValue & "','AddNewBudget','status=0,top=300,left=250,toolbar=0,height=208,scrollbars=0,resizable=0,width=456');Nwnd.focus();")
            cmdNew.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../Budget/NewBudget.aspx?CreatedBy=" & fp_QueryValue(txtCreatedby.Text) & "&SfsID=" & ddSFS.SelectedValue & "&EfsID=" & ddEFS.SelectedValue & "','AddNewBudget','status=0,top=300,left=250,toolbar=0,height=208,scrollbars=0,resizable=0,width=456');Nwnd.focus();return false;")
        Else
            lnkNew.Attributes.Remove("href")
            cmdNew.Attributes.Remove("onclick")
        End If
        ' Invoicing and project assignment are offered only while the selected budget's status is
        ' exactly "Active" after trimming; any other status disables both and strips the link
        ' hrefs.
        If ddStatus.SelectedValue.Trim = "Active" Then

            lnkInvoice.Enabled = True
            cmdInvoice.Enabled = True

            ' The assign permission comes from ViewState and is converted implicitly to Boolean,
            ' so a missing entry leaves both assign controls disabled.
            cmdAssign.Enabled = ViewState("AllowAssigntoProjects_Budget")
            lnkAssign.Enabled = ViewState("AllowAssigntoProjects_Budget")

            lnkInvoice.Attributes.Add("href", "JavaScript:var Nwnd= window.open('../Billing/ManualInvoice.aspx?BudgetID=" & ddBudgetId.SelectedValue.Trim & "&BgtCalledFrm=Estimate','CreateInvoice','status=0,top=100,left=50,toolbar=0,scrollbars=1,resizable=1,width=900');Nwnd.focus();")
            cmdInvoice.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../Billing/ManualInvoice.aspx?BudgetID=" & ddBudgetId.SelectedValue.Trim & "&BgtCalledFrm=Estimate','CreateInvoice','status=0,top=100,left=50,toolbar=0,scrollbars=1,resizable=1,width=900');Nwnd.focus();return false;")

            cmdAssign.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../Project/Assign.aspx?VWBY=Budget&SchdlID=" & ddBudgetId.SelectedValue.Trim & "','Assign','status=0,top=100,left=50,toolbar=0,height=410,scrollbars=1,resizable=1,width=840');Nwnd.focus();return false;")
            ' The assign link only receives its href when assignment is allowed, so a disabled
            ' link has nothing to open.
            If cmdAssign.Enabled = True Then
                lnkAssign.Attributes.Add("href", "JavaScript:var Nwnd= window.open('../Project/Assign.aspx?VWBY=Budget&SchdlID=" & ddBudgetId.SelectedValue.Trim & "','Assign','status=0,top=100,left=50,toolbar=0,height=410,scrollbars=1,resizable=1,width=840');Nwnd.focus();")
            End If

        Else

            lnkInvoice.Enabled = False
            cmdInvoice.Enabled = False

            cmdAssign.Enabled = False
            lnkAssign.Enabled = False

            lnkInvoice.Attributes.Remove("href")
            lnkAssign.Attributes.Remove("href")

        End If

        ' The estimate link is set on every request regardless of status or selection.
        lnkbtnshowEst.Attributes.Add("href", "javascript:OpenPageFrmBudget('../Estimate/Estimate.aspx?EstCalledFrm=Budget','Estimate')")

        ' Confirmation is attached only when at least one budget exists. The script first checks
        ' whether cmdDeleteBudget is disabled, so the link is blocked whenever the button is, even
        ' though the link carries its own handler.
        If ddBudgetId.Items.Count > 0 Then
            cmdDeleteBudget.Attributes.Add("onclick", "javascript:if(document.getElementById('cmdDeleteBudget').disabled==true){return false;} else{ return confirm('Are you sure you want to delete this " & Session("Budget_CustomLabel") & "?');}")
            lnkDeleteBudget.Attributes.Add("onclick", "javascript:if(document.getElementById('cmdDeleteBudget').disabled==true){return false;} else{ return confirm('Are you sure you want to delete this " & Session("Budget_CustomLabel") & "?');}")
        Else
            cmdDeleteBudget.Attributes.Remove("onclick")
            lnkDeleteBudget.Attributes.Remove("onclick")
        End If

        ' In expense modes, leaving a tax box recalculates the total client-side; activity modes
        ' remove that handler. Any other mode leaves the attributes as they already were.
        If Session("BudgetMode") = "New Expense" Or Session("BudgetMode") = "Edit Expense" Then
            txtTax1.Attributes.Add("onblur", "javascript:totalcost()")
            txtTax2.Attributes.Add("onblur", "javascript:totalcost()")
            txtTax3.Attributes.Add("onblur", "javascript:totalcost()")
        ElseIf Session("BudgetMode") = "New Activity" Or Session("BudgetMode") = "Edit Activity" Then
            txtTax1.Attributes.Remove("onblur")
            txtTax2.Attributes.Remove("onblur")
            txtTax3.Attributes.Remove("onblur")
        End If

        txtTax1.Attributes.Add("onkeypress", "javascript:return NumericOnly(event);")
        txtTax2.Attributes.Add("onkeypress", "javascript:return NumericOnly(event);")
        txtTax3.Attributes.Add("onkeypress", "javascript:return NumericOnly(event);")

        ' With no budgets loaded, every add-activity and add-expense control is disabled; the
        ' visibility block below then hides them, because visibility is derived from these enabled
        ' flags.
        If ddBudgetId.Items.Count < 1 Then
            imgaddAct.Enabled = False
            lnkAddNewAct.Enabled = False
            imgaddExp.Enabled = False
            lnkAddNewExp.Enabled = False

            imgaddExpPnlEdit.Enabled = False
            lnkAddNewExpPnlEdit.Enabled = False
            imgaddActPnlEdit.Enabled = False
            lnkAddNewActPnlEdit.Enabled = False

        End If



        ' Save and Update are shown only when enabled, so disabled buttons disappear instead of
        ' showing greyed out.
        cmdSave.Visible = cmdSave.Enabled
        lnkSave.Visible = lnkSave.Enabled

        cmdUpdate.Visible = cmdUpdate.Enabled
        lnkUpdate.Visible = lnkUpdate.Enabled
        ' The display value read here is the one HideControls writes: "block" after "Hide Grid"
        ' (editing) and "none" after "Hide Edit Panel". While editing, every add-new control is
        ' hidden whatever its enabled state.
        If pnlEditPanel.Style("display").ToString().ToLower() = "block" Then
            lnkAddNewExp.Visible = False
            imgaddExp.Visible = False
            lnkAddNewAct.Visible = False
            imgaddAct.Visible = False

            imgaddExpPnlEdit.Visible = False
            lnkAddNewExpPnlEdit.Visible = False
            imgaddActPnlEdit.Visible = False
            lnkAddNewActPnlEdit.Visible = False
        Else
            lnkAddNewExp.Visible = lnkAddNewExp.Enabled
            imgaddExp.Visible = imgaddExp.Enabled
            lnkAddNewAct.Visible = lnkAddNewAct.Enabled
            imgaddAct.Visible = imgaddAct.Enabled

            ' The edit-panel copies take their visibility from the main imgaddExp/imgaddAct
            ' enabled flags, not from their own Enabled properties.
            imgaddExpPnlEdit.Visible = imgaddExp.Enabled
            lnkAddNewExpPnlEdit.Visible = imgaddExp.Enabled
            imgaddActPnlEdit.Visible = imgaddAct.Enabled
            lnkAddNewActPnlEdit.Visible = imgaddAct.Enabled
            ' Trace: btnExpense enabled and lnkAddNewAct enabled shows only the add-activity pair.
            ' Otherwise, btnService enabled and lnkAddNewExp enabled shows only the add-expense
            ' pair. If neither holds, the enabled-based visibility set just above stays in effect.
            If (btnExpense.Enabled And lnkAddNewAct.Enabled) Then
                lnkAddNewAct.Visible = True
                imgaddAct.Visible = True
                lnkAddNewExp.Visible = False
                imgaddExp.Visible = False
            Else
                If (btnService.Enabled And lnkAddNewExp.Enabled) Then
                    lnkAddNewAct.Visible = False
                    imgaddAct.Visible = False
                    lnkAddNewExp.Visible = True
                    imgaddExp.Visible = True
                End If
            End If
        End If

        ' Cancel and Update are shown alternately. When Update is hidden, the total summary panel
        ' is disabled here; this runs after HideControls re-enables that panel, so the disable
        ' wins for this render.
        If cmdUpdate.Visible = True Then
            cmdCancel.Visible = False
            lnkCancel.Visible = False
        Else
            cmdCancel.Visible = True
            lnkCancel.Visible = True
            pnlTotalSummary.Enabled = False
        End If

        ' The custom field list is built before it is rendered. Expense modes render the "Expense"
        ' set of fields; every other mode, including no mode, passes an empty string.
        objCustomUIBudget.CreateCustomList()
        If Session("BudgetMode") = "New Expense" Or Session("BudgetMode") = "Edit Expense" Then
            objCustomUIBudget.RenderCustomFields("Expense")
        Else
            objCustomUIBudget.RenderCustomFields("")
        End If

        'Saving the global variables in the view state
        ViewState("BudgetMode") = Session("BudgetMode")
        ' Done at the very end of PreRender, so ViewState captures the Session values after every
        ' handler in this request has changed them, and before ViewState is saved for the
        ' response.
        ViewState("ls_BudgServSql") = Session("ls_BudgServSql")
        ViewState("fs_BudgServOrderBy") = Session("fs_BudgServOrderBy")
        ViewState("BudgGridServ_LastSortField") = Session("BudgGridServ_LastSortField")
        ViewState("fs_BudgExpOrderBy") = Session("fs_BudgExpOrderBy")
        ViewState("ls_BudgExpSql") = Session("ls_BudgExpSql")
        ViewState("BudgGridExp_LastSortField") = Session("BudgGridExp_LastSortField")
        ViewState("chkApproveChkd") = Session("chkApproveChkd")

    End Sub

    ''' <summary>
    ''' Runs when the end filter changes. If an employee is typed, the employee group is cleared and
    ''' that employee's rates are reloaded; the group branch below then runs only when no employee
    ''' was entered and a group is selected.
    ''' </summary>
    Protected Sub ddEFS_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddEFS.SelectedIndexChanged
        If txtEmp.Text <> "" Then
            ' Employee and group are kept mutually exclusive: clearing the group here makes the
            ' group check after the Try false on this path.
            ddEmpGroupId.SelectedValue = ""

            Try
                If gridService.Visible = True Then
                    ' OleDb binds "?" placeholders by position, so the parameter name is not used
                    ' for matching. If several rows match, the last row's rates win; if none
                    ' match, the rate boxes keep their previous text. Appending "" turns a DBNull
                    ' rate into an empty string.
                    sSql = "Select * from Employee where EmployeeID = ?"
                    cmd = New OleDbCommand(sSql, Session("cnGlobal"))
                    cmd.Parameters.AddWithValue("@EmployeeID", txtEmp.Text.Trim)
                    dreader = cmd.ExecuteReader()
                    While dreader.Read()
                        txtRate.Text = dreader.Item("EmpBillRate") & ""
                        TxtCostRate.Text = dreader.Item("EmpCostRate") & ""
                    End While
                    txtHrs.Text = 0

                    ' The command and reader are released on success and set to Nothing, so the
                    ' Finally block below only releases them again when an exception cut the Try
                    ' short. cmd, dreader and sSql are declared outside these handlers and are
                    ' shared with them.
                    cmd.Dispose()
                    cmd = Nothing
                    dreader.Close()
                    dreader = Nothing
                    fp_ActivityCode()
                Else
                    fp_ExpenseCode()
                End If
            Catch ex As Exception
                ' Any failure during the lookup or the code refresh shows a single generic alert.
                ' The script key is fixed, so only one such block is emitted per request.
                Page.ClientScript.RegisterClientScriptBlock(GetType(Budget), "Employee Error", "<script language=Javascript>alert('Unable to load the employee details.'); </script>")
            Finally
                If Not (cmd Is Nothing) Then
                    cmd.Dispose()
                    cmd = Nothing
                End If
                If Not (dreader Is Nothing) Then
                    dreader.Close()
                    dreader = Nothing
                End If
            End Try

        End If
        If ddEmpGroupId.SelectedValue <> "" Then
            txtEmp.Text = ""
            fp_ExpenseCode()
        End If
        ' The EFS expense-group refresh runs last on every path, after any employee or group
        ' changes above.
        fp_EFSExpGrp()
    End Sub

    ''' <summary>
    ''' Runs when the start filter changes. It mirrors the end filter handler, but the group branch
    ''' also zeroes rate, cost rate and hours and refreshes activity codes rather than expense
    ''' codes.
    ''' </summary>
    Protected Sub ddSFS_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddSFS.SelectedIndexChanged
        If txtEmp.Text <> "" Then
            ddEmpGroupId.SelectedValue = ""

            Try
                If gridService.Visible = True Then
                    sSql = "Select * from Employee where EmployeeID = ?"
                    cmd = New OleDbCommand(sSql, Session("cnGlobal"))
                    cmd.Parameters.AddWithValue("@EmployeeID", txtEmp.Text.Trim)
                    dreader = cmd.ExecuteReader()
                    While dreader.Read()
                        txtRate.Text = dreader.Item("EmpBillRate") & ""
                        TxtCostRate.Text = dreader.Item("EmpCostRate") & ""
                    End While
                    txtHrs.Text = 0

                    cmd.Dispose()
                    cmd = Nothing
                    dreader.Close()
                    dreader = Nothing
                    fp_ActivityCode()
                Else
                    fp_ExpenseCode()
                End If

            Catch ex As Exception
                Page.ClientScript.RegisterClientScriptBlock(GetType(Budget), "Employee Error", "<script language=Javascript>alert('Unable to load the employee details.'); </script>")

            Finally
                If Not (cmd Is Nothing) Then
                    cmd.Dispose()
                    cmd = Nothing
                End If
                If Not (dreader Is Nothing) Then
                    dreader.Close()
                    dreader = Nothing
                End If
            End Try

        End If

        ' Group path: the employee is cleared and rate, cost rate and hours are reset to 0, so no
        ' figures from a previous employee carry over to the group.
        If ddEmpGroupId.SelectedValue <> "" Then
            txtEmp.Text = ""
            txtRate.Text = 0
            TxtCostRate.Text = 0
            txtHrs.Text = 0
            fp_ActivityCode()
        End If

        ' The SFS activity-group refresh runs last on every path.
        fp_SFS_ActGrp()
    End Sub
    ''' <summary>
    ''' Prepares a value for a single-quoted JavaScript string inside a URL. UrlEncode leaves
    ''' apostrophes unescaped, so they are replaced separately: "O'Neil Co" becomes "O%27Neil+Co".
    ''' </summary>
    Private Function fp_QueryValue(ByVal value As String) As String
        Return HttpUtility.UrlEncode(value).Replace("'", "%27")
    End Function

    Protected Sub chkGetRatesFromActivity_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkGetRatesFromActivity.CheckedChanged
        fp_ActivityCode()
    End Sub

    ''' <summary>
    ''' Combos are refilled before details are reloaded, so the details are selected against lists
    ''' rebuilt under the new approved-only setting.
    ''' </summary>
    Protected Sub ChkApprovedOnly_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChkApprovedOnly.CheckedChanged
        fp_FillCombos()
        fp_SelectBudgetDetails()
    End Sub
#Region "Collapsible Panels"
    ''' <summary>
    ''' Each collapsible section passes its toggle link, its panel and the captions for the closed
    ''' and open states to the shared helper.
    ''' </summary>
    Protected Sub lnkCancel0_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkCancel0.Click
        mdlGProc.gp_HandleCollapsible_Panel(lnkCancel0, Panel8, "(+) Memo", "(-) Memo")
    End Sub
    Protected Sub lnkShowCustomFields_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkShowCustomFields.Click
        mdlGProc.gp_HandleCollapsible_Panel(lnkShowCustomFields, PanelCustomFields22, "(+) Custom Fields", "(-) Custom Fields")
    End Sub
#End Region

    ''' <summary>
    ''' SelectedIndex -1 means nothing is selected. An empty item value is also skipped, so no popup
    ''' opens for a blank entry.
    ''' </summary>
    Protected Sub lnkAttachFiles_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkAttachFiles.Click

        If ddBudgetId.SelectedIndex <> -1 Then
            Dim id As String = ddBudgetId.SelectedItem.Value
            Dim strScript As String = "<script language=Javascript> var Wnd=window.open('../FileAttach/FileAttach.aspx?ID=" + id
            ' The fixed Type value is part of the query string sent to the attachment page
            ' together with the selected budget's ID.
            strScript = strScript + "&Type=" & 13 & "'"
            If id <> "" Then
                ClientScript.RegisterClientScriptBlock(GetType(Budget), "MyWin", strScript + ",'FileAttach','status=0,top=200,left=300,toolbar=0,height=430,scrollbars=1,resizable=1, width=630');Wnd.focus()</script>")
            End If
        End If

    End Sub

    ''' <summary>
    ''' Matches pMode after trimming and upper-casing, so the case of the caller's text does not
    ''' matter. An unmatched mode changes no layout and only re-enables the total summary panel. The
    ''' default mode opens the edit panel.
    ''' </summary>
    Public Sub HideControls(Optional ByVal pMode As String = "Hide Grid", Optional ByVal pAction As String = "Edit")
        Select Case pMode.Trim.ToUpper
            ' Returns to the grid view: grids and Panel1 are shown, the edit panel and its toolbar
            ' are hidden, the edit-only checkboxes are hidden, budget selection is allowed again,
            ' and help points to the general budget page.
            Case ("Hide Edit Panel".Trim.ToUpper)
                gridService.Style.Add("display", "block")
                gridService.Style.Add("top", "247px")
                GridExpense.Style.Add("display", "block")
                GridExpense.Style.Add("top", "247px")
                Panel1.Style.Add("display", "block")
                Panel1.Style.Add("top", "245px")
                pnlEditPanel.Style.Add("display", "none")
                pnlEditPanel.Style.Add("top", "235px")
                pnlToolBarNewEdit.Style.Add("display", "none")
                pnlBottom.Style.Add("display", "block")
                chkApprove.Visible = False
                chkShowVendors.Visible = False
                chkGetRatesFromActivity.Visible = False
                ddBudgetId.Enabled = True
                pnlMain.Style.Add("display", "block")
                pnlMain.Style.Add("top", "40px")
                lnkHelp.Attributes.Add("onclick", "javascript: DisplayHelp('/budget.htm','false');return false;")
                cmdHelp.Attributes.Add("onclick", "javascript: DisplayHelp('/budget.htm','false');return false;")
            ' Opens the edit panel. The help page follows BudgetMode; in any other mode the help
            ' handlers are left unchanged. The budget dropdown is locked so the budget cannot
            ' change while a line is being edited.
            Case ("Hide Grid".Trim.ToUpper)
                If (Session("BudgetMode") = "New Expense" Or Session("BudgetMode") = "Edit Expense") Then

                    lnkHelpPnlEdit.Attributes.Add("onclick", "javascript: DisplayHelp('/budget_expense.htm','false');return false;")
                    cmdHelpPnlEdit.Attributes.Add("onclick", "javascript: DisplayHelp('/budget_expense.htm','false');return false;")
                ElseIf (Session("BudgetMode") = "New Activity" Or Session("BudgetMode") = "Edit Activity") Then
                    lnkHelpPnlEdit.Attributes.Add("onclick", "javascript: DisplayHelp('/budget_service.htm','false');return false;")
                    cmdHelpPnlEdit.Attributes.Add("onclick", "javascript: DisplayHelp('/budget_service.htm','false');return false;")
                End If
                gridService.Style.Add("display", "none")
                gridService.Style.Add("top", "247px")
                GridExpense.Style.Add("display", "none")
                GridExpense.Style.Add("top", "247px")
                Panel1.Style.Add("display", "none")
                Panel1.Style.Add("top", "245px")
                pnlMain.Style.Add("display", "block")
                pnlMain.Style.Add("top", "40px")
                pnlEditPanel.Style.Add("display", "block")
                pnlEditPanel.Style.Add("top", "235px;")
                pnlBottom.Style.Add("display", "none")
                pnlToolBarNewEdit.Style.Add("display", "block")
                pnlToolBarNewEdit.Style.Add("top", "0px;")
                chkApprove.Visible = True
                chkShowVendors.Visible = True
                chkGetRatesFromActivity.Visible = True
                ddBudgetId.Enabled = False
        End Select

        ' Always re-enabled here, but Page_PreRender runs later and disables it again whenever
        ' Update is hidden.
        pnlTotalSummary.Enabled = True
    End Sub

    ''' <summary>
    ''' Cancel runs first, then the layout returns to the grid. cmdCancel_Click receives Nothing for
    ''' both arguments, so it must not depend on its sender or event args.
    ''' </summary>
    Protected Sub cmdNewClose_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdNewClose.Click
        cmdCancel_Click(Nothing, Nothing)
        HideControls("Hide Edit Panel", "Edit")
    End Sub
    Protected Sub lnkNewClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkNewClose.Click
        cmdCancel_Click(Nothing, Nothing)
        HideControls("Hide Edit Panel", "Edit")
    End Sub

    ''' <summary>
    ''' The edit-panel add controls forward to the main add handlers with Nothing arguments, so both
    ''' copies behave the same.
    ''' </summary>
    Protected Sub lnkAddNewActPnlEdit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkAddNewActPnlEdit.Click
        lnkAddNewAct_Click(Nothing, Nothing)
    End Sub
    Protected Sub imgaddActPnlEdit_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles imgaddActPnlEdit.Click
        lnkAddNewAct_Click(Nothing, Nothing)
    End Sub

    Protected Sub lnkAddNewExpPnlEdit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkAddNewExpPnlEdit.Click
        lnkAddNewExp_Click(Nothing, Nothing)
    End Sub
    Protected Sub imgaddExpPnlEdit_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles imgaddExpPnlEdit.Click
        lnkAddNewExp_Click(Nothing, Nothing)
    End Sub
    ''' <summary>
    ''' The edit-panel print controls forward to the main print handler with Nothing arguments.
    ''' </summary>
    Protected Sub lnkPrintPnlEdit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrintPnlEdit.Click
        lnkPrint_Click(Nothing, Nothing)
    End Sub
    Protected Sub cmdPrintPnlEdit_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdPrintPnlEdit.Click
        lnkPrint_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' After a postback caused by a change to the creator, focus moves on to the status dropdown.
    ''' </summary>
    Protected Sub txtCreatedby_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCreatedby.TextChanged
        ddStatus.Focus()
    End Sub
    ''' <summary>
    ''' The image button forwards to the link handler, which opens the attachment window only when a
    ''' budget is selected.
    ''' </summary>
    Protected Sub cmdAttachFiles_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdAttachFiles.Click
        lnkAttachFiles_Click(Nothing, Nothing)
    End Sub

End Class
