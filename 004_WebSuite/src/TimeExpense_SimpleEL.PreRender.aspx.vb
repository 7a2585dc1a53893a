' Prepares the simple expense-log screen just before it renders. It refreshes the project-control
' flag in session and locks the employee box to the logged-in user unless their rights allow
' otherwise. It picks the employee or vendor view from the employee record and wires client-side
' picker click handlers, whose query strings carry session rights and current values. It then
' positions and shows or hides the totals panel from the grid row count and browser, and copies
' the print button's enabled state onto the print links. Running at PreRender, it sees control
' values after postback event handlers have changed them.
Imports Microsoft.VisualBasic
Imports System.Web

Partial Public Class TimeExpense_SimpleEL
    Inherits System.Web.UI.Page

    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        Dim lsEmployee As String, lsProject As String, lsSQL As String, lsResult As String, lsGridHeigth As String, lsBrowser As String

        'UseProjectCtrl
        If Session("SEL_TempProjectID_PC") IsNot Nothing Then
            ' The flag is recomputed only while a temporary project ID is held; otherwise the
            ' earlier UseProjectCtrl value stays and feeds the PC parameter below.
            Session("UseProjectCtrl") = mdlGProc.gf_IsProjectControlON(Session("SEL_TempProjectID_PC").ToString.Trim, CType(Session("cnGlobal"), System.Data.OleDb.OleDbConnection))
        End If

        ' Applies to any non-empty user other than SUPERVISOR (compared case-insensitively) who
        ' lacks read-all rights. Managers keep an editable box; everyone else is forced to their
        ' own user ID.
        If Session("gs_UserID") <> "" AndAlso (Session("gs_UserID").ToString.ToUpper <> "SUPERVISOR") AndAlso Session("giELReadAllEmpData") = False Then
            If Session("gi_ELAllow_RUD_EmpMNGR") = True Then
                txtEmpProj.Enabled = True
            Else
                txtEmpProj.Text = Session("gs_UserID")
                txtEmpProj.ReadOnly = True
            End If
        End If

        lsEmployee = String.Empty : lsProject = String.Empty

        ' Encoded so the text can sit inside the single-quoted JavaScript strings of the onclick
        ' handlers below.
        lsEmployee = HttpUtility.JavaScriptStringEncode(txtEmpProj.Text)

        lsProject = ""
        ''LOGIN RESTRICTIONS
        If Session("gs_UserID") <> "" AndAlso (Session("gs_UserID").ToString.ToUpper <> "SUPERVISOR") Then
            ' Quotes are doubled so an apostrophe in the ID stays inside the SQL literal. An isSub
            ' of "0" selects the employee view and any other non-empty value the vendor view; an
            ' empty result leaves the current selection.
            lsSQL = "SELECT isSub FROM Employee WHERE EmployeeID='" & txtEmpProj.Text.Replace("'", "''") & "';"
            lsResult = mdlGProc.gf_ExecuteQueryScalar(lsSQL, Session("cnGlobal"))
            If lsResult <> "" Then
                If lsResult = "0" Then
                    cmbViewBy.SelectedIndex = 0
                Else
                    cmbViewBy.SelectedIndex = 1 'Vendors
                End If
            End If

        End If

        ' Handlers for the employee and project pickers are attached only for index 0 or 1.
        If cmbViewBy.SelectedIndex = 0 Then
            lblEmpProj.Text = Session("gs_Employee_CusLabels_0") & ":"

            lstcmbEmp1.Attributes.Add("onclick", "javascript:GetFullList('frm=st&txtBx=1&ReqObj=0&EmpMNGR=" & Session("gi_ELAllow_RUD_EmpMNGR") & "&TERUDNUrTEs=" & Session("giELReadAllEmpData") & "&cEID=" & lsEmployee & "&CRul=True" & "&cPID=" & lsProject & "&PC=" & Session("UseProjectCtrl") & "&reqtextbxName=txtEmpProj&flts=" & chkFilters.Checked & "','divFullList','txtEmpProj')")
            ' currentProjectCell is concatenated in the browser, so the target box is whichever
            ' project cell is current at click time. HiddenF1 is set to 1, and returning false
            ' cancels the link's default action.
            lstProject.Attributes.Add("onclick", "javascript:GetFullList('frm=st&txtBx=2&ReqObj=0&EmpMNGR=" & Session("gi_ELAllow_RUD_EmpMNGR") & "&TERUDNUrTEs=" & Session("giELReadAllEmpData") & "&cEID=" & lsEmployee & "&CRul=True" & "&cPID=" & lsProject & "&PC=" & Session("UseProjectCtrl") & "&reqtextbxName=' + currentProjectCell + '&flts=" & chkFilters.Checked & "&SkipEmployeeControl=" & Session("giEL_SkipEmployeeControl") & "','divFullList', currentProjectCell);document.getElementById('HiddenF1').value=1;return false;")
        ElseIf cmbViewBy.SelectedIndex = 1 Then
            lblEmpProj.Text = Session("VNDRCustonLabel") & ":"
            lstcmbEmp1.Attributes.Add("onclick", "javascript:GetFullList('frm=st&txtBx=1&ReqObj=2&EmpMNGR=" & Session("gi_ELAllow_RUD_EmpMNGR") & "&TERUDNUrTEs=" & Session("giELReadAllEmpData") & "&cEID=" & lsEmployee & "&CRul=True" & "&cPID=" & lsProject & "&PC=" & Session("UseProjectCtrl") & "&reqtextbxName=txtEmpProj&flts=" & chkFilters.Checked & "' ,'divFullList','txtEmpProj')")
            lstProject.Attributes.Add("onclick", "javascript:GetFullList('frm=st&txtBx=2&ReqObj=2&EmpMNGR=" & Session("gi_ELAllow_RUD_EmpMNGR") & "&TERUDNUrTEs=" & Session("giELReadAllEmpData") & "&cEID=" & lsEmployee & "&CRul=True" & "&cPID=" & lsProject & "&PC=" & Session("UseProjectCtrl") & "&reqtextbxName=' + currentProjectCell + '&flts=" & chkFilters.Checked & "&SkipEmployeeControl=" & Session("giEL_SkipEmployeeControl") & "','divFullList',currentProjectCell);document.getElementById('HiddenF1').value=1;return false;")
        End If

        ' ReqObj is the list's view code, 0 for the employee view and 2 for the vendor view (index
        ' 1), as the pickers above send it. The project comes from currentProjectValue when
        ' clicked, so one handler serves both views.
        lstExpense.Attributes.Add("onclick", "javascript:GetFullList('frm=st&txtBx=4&ReqObj=" & IIf(cmbViewBy.SelectedIndex = 1, 2, 0) & "&EmpMNGR=" & Session("gi_ELAllow_RUD_EmpMNGR") & "&TERUDNUrTEs=" & Session("giELReadAllEmpData") & "&cEID=" & lsEmployee & "&CRul=True" & "&cPID=' + currentProjectValue + '&PC=" & Session("UseProjectCtrl") & "&reqtextbxName=' + currentExpenseCell + '&flts=" & chkFilters.Checked & "&SkipEmployeeControl=" & Session("giEL_SkipEmployeeControl") & "&PConEcSecurity=" & Session("giEL_ApplyPConEC") & "','divFullList',currentExpenseCell);return false;")
        lsGridHeigth = ""
        ' Row height and base offset depend on the browser name. For example, 10 rows in Chrome
        ' give 10*27+220 = 490, so the panel top becomes 490px; the integer is converted
        ' implicitly to the string variable.
        lsBrowser = Request.Browser.Browser.ToString.ToUpper
        Select Case lsBrowser
            Case "IE", "FIREFOX"
                lsGridHeigth = (gridELSimple.Rows.Count * 25) + 215
            Case "APPLEMAC-SAFARI"
                lsGridHeigth = (gridELSimple.Rows.Count * 27) + 215
            Case "CHROME"
                lsGridHeigth = (gridELSimple.Rows.Count * 27) + 220
            Case Else
                lsGridHeigth = (gridELSimple.Rows.Count * 25) + 215
        End Select
        pnlTotal.Style("top") = lsGridHeigth & "px"

        'DoNotShowTotals.
        If Session("DoNotShowTotalsSys") IsNot Nothing Then
            If Session("DoNotShowTotalsSys") = True Then
                chkShowTotals.Enabled = False
                chkShowTotals.Checked = False
                pnlTotal.Style("visibility") = "hidden"
                pnlTotal.Style("display") = "none"
            Else
                If chkShowTotals.Checked = True Then
                    pnlTotal.Style("visibility") = "visible"
                    pnlTotal.Style("display") = "block"
                Else
                    pnlTotal.Style("display") = "none"
                End If
            End If
        Else
            If chkShowTotals.Checked = True Then
                pnlTotal.Style("visibility") = "visible"
                pnlTotal.Style("display") = "block"
            Else
                pnlTotal.Style("display") = "none"
            End If
        End If

        ' The print links mirror whatever enabled state cmdPrint was given earlier in the page
        ' cycle.
        lnkPrintEL1.Enabled = cmdPrint.Enabled
        lnkPrintEL2.Enabled = cmdPrint.Enabled
        lnkPrintEL3.Enabled = cmdPrint.Enabled
        lnkPrintEL4.Enabled = cmdPrint.Enabled
        lnkPrintEL5.Enabled = cmdPrint.Enabled

    End Sub

End Class
