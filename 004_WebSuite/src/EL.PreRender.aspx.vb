' Prepares the expense-log page just before it renders. It locks the two lookup text boxes to the
' signed-in user according to session permission flags, and it picks which box holds the employee
' or vendor and which holds the project from the cmbViewBy mode (0, 1 or 2). It then wires
' client-side handlers that open lookup lists and recalculate amounts, hides markup, cost and
' totals as the settings require, and refreshes Session("ExpPartofContract") from the project row.
' Last, it calls EnableControlsDCAA or DisableControlsDCAA to gate editing, and JsText encodes
' every typed value placed into script.
Imports System.Data.OleDb
Imports System.Web.Services
Imports System.Math

Partial Public Class EL1
    Inherits System.Web.UI.Page

    Protected Sub Page_PreRender(sender As Object, e As System.EventArgs) Handles Me.PreRender

        ' In mode 1 the first box holds the project, so the project-control flag is read again
        ' from that project. In other modes the flag already stored in the session is kept.
        If cmbViewBy.SelectedIndex = 1 AndAlso txtEmpProj.Text <> "" Then
            Session("UseProjectCtrl") = mdlGProc.gf_IsProjectControlON(txtEmpProj.Text.Trim, CType(Session("cnGlobal"), OleDbConnection))
        End If
        ' Restrictions apply only to a non-empty user ID other than SUPERVISOR, and the name is
        ' compared in any letter case.
        If Session("gs_UserID") <> "" AndAlso Not (Session("gs_UserID").ToString().ToUpper() = "SUPERVISOR") Then
            If Session("giELReadAllEmpData") = False Then
                If Session("gi_ELAllow_RUD_EmpMNGR") <> True Then
                    ' Modes 0 and 2 put the person in the first box. The user's own ID is kept
                    ' there only when it fits that box: mode 0 takes employees and mode 2 takes
                    ' vendors. Otherwise the box is emptied. Either way the box is made read-only.
                    If cmbViewBy.SelectedIndex = 0 Or cmbViewBy.SelectedIndex = 2 Then
                        txtEmpProj.Text = CType(Session("gs_UserID"), String)
                        If (cmbViewBy.SelectedIndex = 0) And (Session("gs_IsLoggedInUserVendor") = True) Then
                            txtEmpProj.Text = ""
                        ElseIf (cmbViewBy.SelectedIndex = 2) And (Session("gs_IsLoggedInUserVendor") = False) Then
                            txtEmpProj.Text = ""
                        End If
                        txtEmpProj.ReadOnly = True
                        txtEmpProj2.ReadOnly = False

                    Else
                        ' In mode 1 the person sits in the second box, so that box is filled with
                        ' the user's own ID and locked instead.
                        txtEmpProj2.Text = CType(Session("gs_UserID"), String)
                        txtEmpProj2.ReadOnly = True
                        txtEmpProj.ReadOnly = False
                    End If
                End If
            End If
            If Session("UseProjectCtrl") IsNot Nothing AndAlso Session("UseProjectCtrl") = True Then
                ' Calls the first box's text-changed handler directly so that project-controlled
                ' data follows any value forced above. Supervisors never reach this call.
                Me.txtEmpProj_TextChanged(txtEmpProj, Nothing)
            End If
        End If
        ' EmpProj always gets the person side and ProjValue the project side, whichever box shows
        ' them. For example, in mode 1 with txtEmpProj "P100" and txtEmpProj2 "E7", EmpProj is
        ' "E7" and ProjValue is "P100".
        Dim EmpProj As String = String.Empty
        Dim ProjValue As String = String.Empty 'variable to store project value based on the users selection of term either EC or Employee
        If cmbViewBy.SelectedIndex = 0 Or cmbViewBy.SelectedIndex = 2 Then
            EmpProj = txtEmpProj.Text
            ProjValue = txtEmpProj2.Text
        Else
            EmpProj = txtEmpProj2.Text
            ProjValue = txtEmpProj.Text
        End If

        If cmbViewBy.SelectedIndex = 0 Then
            lblEmpProj.Text = Session("gs_Employee_CusLabels_0") & ":"
            lblEmpProj2.Text = Session("gs_Project_CusLabels_0") & ":"
            ' Each lookup gets a query string holding the mode (ReqObj), the permission flags and
            ' both current values. Typed values go through JsText because they sit inside a
            ' single-quoted script literal. In every mode only the project-side list gets
            ' SkipEmployeeControl: box 2 in modes 0 and 2, and box 1 in mode 1.
            lstcmbEmp1.Attributes.Add("onclick", "javascript:GetFullList('frm=el&txtBx=1&ReqObj=" & cmbViewBy.SelectedIndex & "&EmpMNGR=" & Session("gi_ELAllow_RUD_EmpMNGR") & "&TERUDNUrTEs=" & Session("giELReadAllEmpData") & "&cEID=" & JsText(EmpProj) & "&CRul=True" & "&cPID=" & JsText(ProjValue) & "&PC=" & Session("UseProjectCtrl") & "&reqtextbxName=txtEmpProj&flts=" & chkFilters.Checked & "','divFullList','txtEmpProj')")
            lstcmbEmp2.Attributes.Add("onclick", "javascript:GetFullList('frm=el&txtBx=2&ReqObj=" & cmbViewBy.SelectedIndex & "&EmpMNGR=" & Session("gi_ELAllow_RUD_EmpMNGR") & "&TERUDNUrTEs=" & Session("giELReadAllEmpData") & "&cEID=" & JsText(EmpProj) & "&CRul=True" & "&cPID=" & JsText(ProjValue) & "&PC=" & Session("UseProjectCtrl") & "&reqtextbxName=txtEmpProj2&flts=" & chkFilters.Checked & "&SkipEmployeeControl=" & Session("giEL_SkipEmployeeControl") & "','divFullList','txtEmpProj2');")
        ElseIf cmbViewBy.SelectedIndex = 1 Then
            lblEmpProj.Text = Session("gs_Project_CusLabels_0") & ":"
            lblEmpProj2.Text = Session("gs_Employee_CusLabels_0") & "/" & Session("VNDRCustonLabel") & ":"

            lstcmbEmp1.Attributes.Add("onclick", "javascript:GetFullList('frm=el&txtBx=1&ReqObj=" & cmbViewBy.SelectedIndex & "&EmpMNGR=" & Session("gi_ELAllow_RUD_EmpMNGR") & "&TERUDNUrTEs=" & Session("giELReadAllEmpData") & "&cEID=" & JsText(EmpProj) & "&CRul=True" & "&cPID=" & JsText(ProjValue) & "&PC=" & Session("UseProjectCtrl") & "&reqtextbxName=txtEmpProj&flts=" & chkFilters.Checked & "&SkipEmployeeControl=" & Session("giEL_SkipEmployeeControl") & "','divFullList','txtEmpProj')")
            lstcmbEmp2.Attributes.Add("onclick", "javascript:GetFullList('frm=el&txtBx=2&ReqObj=" & cmbViewBy.SelectedIndex & "&EmpMNGR=" & Session("gi_ELAllow_RUD_EmpMNGR") & "&TERUDNUrTEs=" & Session("giELReadAllEmpData") & "&cEID=" & JsText(EmpProj) & "&CRul=True" & "&cPID=" & JsText(ProjValue) & "&PC=" & Session("UseProjectCtrl") & "&reqtextbxName=txtEmpProj2&flts=" & chkFilters.Checked & "','divFullList','txtEmpProj2');")
        ElseIf cmbViewBy.SelectedIndex = 2 Then
            lblEmpProj.Text = Session("VNDRCustonLabel") & ":"
            lblEmpProj2.Text = Session("gs_Project_CusLabels_0") & ":"
            lstcmbEmp1.Attributes.Add("onclick", "javascript:GetFullList('frm=el&txtBx=1&ReqObj=" & cmbViewBy.SelectedIndex & "&EmpMNGR=" & Session("gi_ELAllow_RUD_EmpMNGR") & "&TERUDNUrTEs=" & Session("giELReadAllEmpData") & "&cEID=" & JsText(EmpProj) & "&CRul=True" & "&cPID=" & JsText(ProjValue) & "&PC=" & Session("UseProjectCtrl") & "&reqtextbxName=txtEmpProj&flts=" & chkFilters.Checked & "','divFullList','txtEmpProj')")
            lstcmbEmp2.Attributes.Add("onclick", "javascript:GetFullList('frm=el&txtBx=2&ReqObj=" & cmbViewBy.SelectedIndex & "&EmpMNGR=" & Session("gi_ELAllow_RUD_EmpMNGR") & "&TERUDNUrTEs=" & Session("giELReadAllEmpData") & "&cEID=" & JsText(EmpProj) & "&CRul=True" & "&cPID=" & JsText(ProjValue) & "&PC=" & Session("UseProjectCtrl") & "&reqtextbxName=txtEmpProj2&flts=" & chkFilters.Checked & "&SkipEmployeeControl=" & Session("giEL_SkipEmployeeControl") & "','divFullList','txtEmpProj2');")
        End If

        ' The expense lookup carries the same context plus the PConEcSecurity flag, and it sets
        ' skipWarning before the list opens.
        lstExpense.Attributes.Add("onclick", "javascript:skipWarning=true;GetFullList('frm=el&txtBx=4&ReqObj=" & cmbViewBy.SelectedIndex & "&EmpMNGR=" & Session("gi_ELAllow_RUD_EmpMNGR") & "&TERUDNUrTEs=" & Session("giELReadAllEmpData") & "&cEID=" & JsText(EmpProj) & "&cPID=" & JsText(ProjValue) & "&PC=" & Session("UseProjectCtrl") & "&reqtextbxName=txtExpense&flts=" & chkFilters.Checked & "&SkipEmployeeControl=" & Session("giEL_SkipEmployeeControl") & "&PConEcSecurity=" & Session("giEL_ApplyPConEC") & "','divFullList','txtExpense');")
        ' The income and expense account lists use a fixed query with no employee or project
        ' context.
        lstIncomeAccount.Attributes.Add("onclick", "javascript:skipWarning=true;GetFullList('frm=el&txtBx=TEELIncomeExpenseAccountID&ReqObj=0&reqtextbxName=txtIncomeAccount&flts=false','divFullList','txtIncomeAccount');")
        lstExpenseAccount.Attributes.Add("onclick", "javascript:skipWarning=true;GetFullList('frm=el&txtBx=TEELIncomeExpenseAccountID&ReqObj=0&reqtextbxName=txtExpenseAccount&flts=false','divFullList','txtExpenseAccount');")
        If chkShowControlUnits.Checked Then
            ' The cost, markup, units and tax arguments are the server values at render time,
            ' baked into the script. The control-units summary is added only when
            ' chkShowControlUnits is checked.
            txtUnits.Attributes.Add("onblur", "javascript:fp_SaveActualValues(this);CheckOverFlow(this);EnforceNumberOfGlobalDecimals(this,'Units');calcAmount(this,'" & JsText(txtCost.Text) & "','" & JsText(txtMU.Text) & "','" & JsText(txtUnits.Text) & "','" & JsText(txtELPurchaseTaxRate.Text) & "');javascript:getControlUnitsSummary(this);CalculateELForeignAmount('False');")
        Else
            txtUnits.Attributes.Add("onblur", "javascript:fp_SaveActualValues(this);CheckOverFlow(this);javascript:EnforceNumberOfGlobalDecimals(this,'Units');calcAmount(this,'" & JsText(txtCost.Text) & "','" & JsText(txtMU.Text) & "','" & JsText(txtUnits.Text) & "','" & JsText(txtELPurchaseTaxRate.Text) & "');javascript:CalculateELForeignAmount('False');")
        End If
        ' The tab-out handlers chain focus from Units to ForeignCost to MU to txtchgAmt.
        txtUnits.Attributes.Add("onkeydown", "javascript:FocusOnTabOut('txtForeignCost',event);")

        txtForeignCost.Attributes.Add("onblur", "javascript:fp_SaveActualValues(this);CheckOverFlow(this);EnforceNumberOfGlobalDecimals(this,'Amount');javascript:calcAmount(this,'" & JsText(txtCost.Text) & "','" & JsText(txtMU.Text) & "','" & JsText(txtUnits.Text) & "','" & JsText(txtELPurchaseTaxRate.Text) & "');CalculateELForeignAmount('False');")
        txtForeignCost.Attributes.Add("onkeydown", "javascript:FocusOnTabOut('txtMU',event);")
        txtMU.Attributes.Add("onkeypress", "javascript:return NumericOnly(event)")
        txtMU.Attributes.Add("onblur", "javascript:fp_SaveActualValues(this);calcAmount(this,'" & JsText(txtCost.Text) & "','" & JsText(txtMU.Text) & "','" & JsText(txtUnits.Text) & "','" & JsText(txtELPurchaseTaxRate.Text) & "');")
        txtMU.Attributes.Add("onkeydown", "javascript:FocusOnTabOut('txtchgAmt',event);")

        txtELPurchaseTaxRate.Attributes.Add("onkeypress", "javascript:return NumericOnly(event);")
        txtELPurchaseTaxRate.Attributes.Add("onkeyup", "javascript:return ValidateForNumerical('txtELPurchaseTaxRate');")
        txtELPurchaseTaxRate.Attributes.Add("onfocus", "javascript:Focused(this);")
        txtELPurchaseTaxRate.Attributes.Add("onblur", "javascript:fp_SaveActualValues(this);CheckOverFlow(this);calcAmount(this,'" & JsText(txtCost.Text) & "','" & JsText(txtMU.Text) & "','" & JsText(txtUnits.Text) & "','" & JsText(txtELPurchaseTaxRate.Text) & "');CalculateELForeignAmount('False');")

        ' Here calcAmount is called with no arguments, unlike the other blur handlers.
        txtCurrencyMultiplier.Attributes.Add("onblur", "javascript:fp_SaveActualValues(this);calcAmount();CalculateELForeignAmount('False');")
        txtCurrencyMultiplier.Attributes.Add("onkeypress", "javascript:return NumericOnly(event);")
        ' Markup is hidden with both display and visibility so that it takes no layout space.
        If Session("gi_ELShowMarkup") = False Then
            lblmu.Visible = False
            txtMU.Style.Add("display", "none")
            txtMU.Style.Add("visibility", "hidden")
        Else
            lblmu.Visible = True
            txtMU.Style.Add("display", "block")
            txtMU.Style.Add("visibility", "visible")
        End If

        If Session("gi_ELShowCost") = False Then
            ' Column 9 is taken to be the cost column, so changing the grid's column order breaks
            ' this.
            gridEL.Columns(9).Visible = False
            lblCost.Visible = False
            txtCost.Style.Add("display", "none")
            txtCost.Style.Add("visibility", "hidden")
            txtForeignCost.Style.Add("display", "none")
            txtForeignCost.Style.Add("visibility", "hidden")
        Else
            gridEL.Columns(9).Visible = True
            lblCost.Visible = True
            txtForeignCost.Style.Add("display", "block")
            txtForeignCost.Style.Add("visibility", "visible")
        End If

        Dim iProjectID As String = ""

        ' The project ID comes from the project-side box, trimmed. An index outside 0 to 2 leaves
        ' it empty, and the lookup below is skipped.
        Select Case cmbViewBy.SelectedIndex
            Case 0
                iProjectID = txtEmpProj2.Text.Trim
            Case 1
                iProjectID = txtEmpProj.Text.Trim
            Case 2
                iProjectID = txtEmpProj2.Text.Trim
        End Select

        If iProjectID <> "" Then
            Dim sSQL As String
            Dim cmdELAssign As OleDbCommand
            Dim drELAssign As OleDbDataReader
            ' OleDb parameters are matched by position to the question mark, so the name given to
            ' AddWithValue does not matter.
            sSQL = "SELECT ExpPartofContract FROM Project WHERE ProjectID=?;"
            ' Runs on the shared session connection, which must already be open for ExecuteReader
            ' to work.
            cmdELAssign = New OleDbCommand(sSQL, Session("cnGlobal"))
            cmdELAssign.Parameters.AddWithValue("ProjectID", iProjectID)
            drELAssign = cmdELAssign.ExecuteReader()
            Try
                If drELAssign.Read Then
                    If Not (IsDBNull(drELAssign("ExpPartofContract"))) Then
                        ' A value of -1, which is VB's True, maps to True, and any other non-null
                        ' value maps to False. A missing row or a null value leaves the earlier
                        ' session value in place.
                        If drELAssign("ExpPartofContract") = -1 Then
                            Session("ExpPartofContract") = True
                        Else
                            Session("ExpPartofContract") = False
                        End If
                    End If
                End If
            Catch ex As Exception

            Finally
                cmdELAssign = Nothing
                ' Closing the reader in Finally frees the shared connection for later commands
                ' even when reading fails.
                drELAssign.Close()
                drELAssign = Nothing
            End Try
        End If

        ' When the system setting is True, totals are turned off regardless of chkShowTotals. When
        ' it is False or missing, the checkbox decides.
        If Session("DoNotShowTotalsSys") IsNot Nothing Then
            If (Session("DoNotShowTotalsSys") = True) Then
                chkShowTotals.Enabled = False
                chkShowTotals.Checked = False
                pnlTotal.Style("visibility") = "hidden"
                pnlTotal.Style("display") = "none"
            Else
                If (chkShowTotals.Checked = True) Then
                    pnlTotal.Style("visibility") = "visible"
                    pnlTotal.Style("display") = "block"
                Else
                    pnlTotal.Style("display") = "none"
                End If
            End If
        Else
            If (chkShowTotals.Checked = True) Then
                pnlTotal.Style("visibility") = "visible"
                pnlTotal.Style("display") = "block"
            Else
                pnlTotal.Style("display") = "none"
            End If
        End If

        ' A hidden grid always hides the totals panel, whatever was decided above.
        If gridEL.Visible = False Then
            pnlTotal.Style("visibility") = "hidden"
        End If

        ' The custom list is built before it is rendered, so both calls must keep this order.
        objCustomUIExpenseLog.CreateCustomList()
        objCustomUIExpenseLog.RenderCustomFields("")

        'print buttons enabling will be depended on whether print button is enabled or not
        lnkPrintEL1.Enabled = cmdPrint.Enabled
        ' Each print link mirrors cmdPrint. Code that enables or disables cmdPrint must run before
        ' this point to take effect.
        lnkPrintEL2.Enabled = cmdPrint.Enabled
        lnkPrintEL3.Enabled = cmdPrint.Enabled
        lnkPrintEL4.Enabled = cmdPrint.Enabled
        lnkPrintEL5.Enabled = cmdPrint.Enabled
        'workflow creator link href
        If txtELID.Text <> "" Then
            ' The workflow link and button appear only once an entry ID exists. Both open the same
            ' named window, so a second click reuses it.
            lnkWorkFlow.Attributes.Add(
            "href", "javascript:var Nwnd= window.open('../Workflow/frmWorkflow.aspx?pFromScreen=fromTEScreen&pTEID=" + JsText(txtELID.Text) + "','Workflow','status=0,top=200,left=50,toolbar=0,width=955,height=740,scrollbars=1,resizable=0');Nwnd.focus();")
            cmdWorkFlow.Attributes.Add(
            "onclick", "javascript:var Nwnd= window.open('../Workflow/frmWorkflow.aspx?pFromScreen=fromTEScreen&pTEID=" + JsText(txtELID.Text) + "','Workflow','status=0,top=200,left=50,toolbar=0,width=955,height=740,scrollbars=1,resizable=0');Nwnd.focus();")
        End If

        ' For example, in mode 0 with user E1 and EmpProj E2, the second branch disables editing.
        ' In mode 1 with an empty person box, editing is enabled. A mode 0 or 2 page with an empty
        ' box falls to the final Else and is disabled.
        If Me.ViewState("DCAA_Compliant") = True OrElse Session("giEL_SelfEditingOnly") = True Then
            If Session("gs_UserID") = EmpProj AndAlso CStr(EmpProj) <> "" Then
                EnableControlsDCAA()
            ElseIf cmbViewBy.SelectedIndex <> 1 AndAlso CStr(EmpProj) <> "" AndAlso Session("gs_UserID") <> EmpProj Then
                DisableControlsDCAA()
                If gridEL.Visible = True Then
                    ' Column 19 is hidden only in this branch. EnableControlsDCAA shows it again,
                    ' and DisableControlsDCAA does not touch it.
                    gridEL.Columns(19).Visible = False
                End If
            ElseIf cmbViewBy.SelectedIndex = 1 AndAlso CStr(EmpProj) = "" Then
                EnableControlsDCAA()
            Else
                DisableControlsDCAA()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Turns the edit panel, attachment controls, the memo timestamp and column 19 back on. It
    ''' leaves the delete controls and imgDatePaid as they were set elsewhere.
    ''' </summary>
    Protected Sub EnableControlsDCAA()
        pnlEdit.Enabled = True
        cmdAttachFiles.Enabled = True
        lnkAttachFiles.Enabled = True
        Img1.Disabled = False
        memoTimeStamp.Disabled = False
        If gridEL.Visible = True Then
            gridEL.Columns(19).Visible = True
        End If
    End Sub

    ''' <summary>
    ''' Runs after the lookup handlers are wired in Page_PreRender. Because Attributes.Add replaces
    ''' an existing key, these return-false handlers override those lookups.
    ''' </summary>
    Protected Sub DisableControlsDCAA()
        cmdDelete.Enabled = False
        lnkDelete.Enabled = False
        cmdAttachFiles.Enabled = False
        lnkAttachFiles.Enabled = False
        Img1.Disabled = True
        memoTimeStamp.Disabled = True
        imgDatePaid.Disabled = True
        lstcmbEmp2.Attributes.Add("onclick", "javascript:return false;")
        lstExpense.Attributes.Add("onclick", "javascript:return false;")
        lstClassification.Attributes.Add("onclick", "javascript:return false;")
        pnlEdit.Enabled = False
    End Sub

    ''' <summary>
    ''' Escapes quotes, backslashes and control characters so that a value can sit inside a script
    ''' string literal. It adds no surrounding quotes; every caller writes those itself.
    ''' </summary>
    Private Shared Function JsText(ByVal value As String) As String
        Return System.Web.HttpUtility.JavaScriptStringEncode(value)
    End Function

End Class
