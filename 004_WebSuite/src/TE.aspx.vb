' The page's PreRender handler settles how the time and expense entry screen is set up for the
' current user just before it renders. It decides from session flags whether the employee box can
' be edited. An Employee lookup sets whether lists are viewed by employee or by vendor. It then
' wires client-side onclick handlers on the employee, project and activity list buttons; each
' calls GetFullList with a query string built from session values and control state. It also
' places and shows or hides the totals panel, and copies the print button's enabled state to the
' print links.
Imports System.Drawing
Imports System.Web.UI
Imports Microsoft.VisualBasic
Imports System
Imports System.Data.OleDb
Imports WebSuiteDALC
Partial Public Class TimeExpense_SimpleTE
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' cmdPrint's Enabled value, set elsewhere, is what the ten lnkPrintSV links take on at the end
    ''' of PreRender.
    ''' </summary>
    Protected WithEvents cmdPrint As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents chkFilters As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkShowTotals As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents cmbViewBy As Global.System.Web.UI.WebControls.DropDownList


#Region " Page Events "
    ''' <summary>
    ''' PreRender runs after postback event handlers, so control values changed by those handlers
    ''' are already visible here.
    ''' </summary>
    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender

        ' UseProjectCtrl is only recomputed when a temporary project ID is in session; otherwise
        ' the earlier session value, if any, goes out as the PC parameter below.
        If Not (Session("STC_TempProjectID_PC") Is Nothing) Then
            Session("UseProjectCtrl") = mdlGProc.gf_IsProjectControlON(Session("STC_TempProjectID_PC").ToString.Trim, CType(Session("cnGlobal"), OleDbConnection))
        End If

        ' AndAlso keeps ToString from running on a missing user ID, and a supervisor account skips
        ' the restrictions below.
        If Session("gs_UserID") <> "" AndAlso Not Session("gs_UserID").ToString().ToUpper() = "SUPERVISOR" Then
            ' The employee box is only changed when giTERUDNUrTEs is False. Managers get an
            ' editable box and a visible list button; anyone else is fixed to their own user ID as
            ' read-only text.
            If Session("giTERUDNUrTEs") = False Then
                If Session("gi_TEAllow_RUD_EmpMNGR") = True Then
                    txtEmpProj.Enabled = True
                    lstcmbEmp1.Visible = True
                Else
                    txtEmpProj.Text = Session("gs_UserID")
                    txtEmpProj.ReadOnly = True
                End If
            End If
        End If

        Dim STR_EmpID As String = String.Empty
        Dim STR_ProjID As String = String.Empty

        ' The ID is JavaScript-encoded because it lands inside a single-quoted string in the
        ' onclick script; the project ID is left empty, so cPID goes out blank for the employee
        ' and project lists.
        STR_EmpID = System.Web.HttpUtility.JavaScriptStringEncode(txtEmpProj.Text)
        STR_ProjID = ""

        If Session("gs_UserID") <> "" AndAlso Not Session("gs_UserID").ToString().ToUpper() = "SUPERVISOR" Then

            ' Single quotes are doubled so the typed ID stays inside the SQL literal.
            Dim strSqlSUBORNOT As String = "SELECT isSub FROM Employee WHERE EmployeeID='" & txtEmpProj.Text.Replace("'", "''") & "';"
            Dim strSUBORNOT As String = gf_ExecuteQueryScalar(strSqlSUBORNOT, Session("cnGlobal"))
            ' isSub "0" selects the employee view (index 0), and any other non-empty value selects
            ' the vendor view (index 1). An empty result leaves the dropdown as it was. For
            ' example, isSub "1" gives index 1, and the lists below send ReqObj=2.
            If strSUBORNOT <> "" Then
                If strSUBORNOT = "0" Then
                    cmbViewBy.SelectedIndex = 0
                Else
                    cmbViewBy.SelectedIndex = 1
                End If
            End If

        End If


        ' Only indexes 0 and 1 attach handlers to lstcmbEmp1 and lstProject; any other index
        ' leaves them without an onclick.
        If cmbViewBy.SelectedIndex = 0 Then

            lblEmpProj.Text = (Session("gs_Employee_CusLabels_0") & ":")


            ' txtBx=1 aims the list at txtEmpProj, and flts carries the checkbox as the text True
            ' or False.
            lstcmbEmp1.Attributes.Add("onclick", "javascript:GetFullList('frm=st&txtBx=1&ReqObj=0" & _
                              "&EmpMNGR=" & Session("gi_TEAllow_RUD_EmpMNGR") & _
                              "&TERUDNUrTEs=" & Session("giTERUDNUrTEs") & _
                              "&cEID=" & STR_EmpID & "&CRul=True" & "&cPID=" & STR_ProjID & _
                              "&PC=" & Session("UseProjectCtrl") & _
                              "&reqtextbxName=txtEmpProj" & _
                              "&flts=" & chkFilters.Checked & "', 'divFullList','txtEmpProj')")


            ' The query string briefly closes the JavaScript literal to insert the client variable
            ' currentProjectCell. After the call, HiddenF1 is set to 1, and return false stops the
            ' button from posting back.
            lstProject.Attributes.Add("onclick", "javascript:GetFullList('frm=st&txtBx=2&ReqObj=0" & _
                              "&EmpMNGR=" & Session("gi_TEAllow_RUD_EmpMNGR") & _
                              "&TERUDNUrTEs=" & Session("giTERUDNUrTEs") & _
                              "&cEID=" & STR_EmpID & "&CRul=True" & "&cPID=" & STR_ProjID & _
                              "&PC=" & Session("UseProjectCtrl") & _
                              "&reqtextbxName=' + currentProjectCell + '" & _
                              "&flts=" & chkFilters.Checked & _
                              "&SkipEmployeeControl=" & Session("giTE_SkipEmployeeControl") & _
                              "','divFullList', currentProjectCell);document.getElementById('HiddenF1').value=1;return false;")

        ElseIf cmbViewBy.SelectedIndex = 1 Then   ' Vendor


            lblEmpProj.Text = (Session("VNDRCustonLabel") & ":")


            lstcmbEmp1.Attributes.Add("onclick", "javascript:GetFullList('frm=st&txtBx=1&ReqObj=2" & _
                                "&EmpMNGR=" & Session("gi_TEAllow_RUD_EmpMNGR") & _
                                "&TERUDNUrTEs=" & Session("giTERUDNUrTEs") & _
                                "&cEID=" & STR_EmpID & "&CRul=True" & "&cPID=" & STR_ProjID & _
                                "&PC=" & Session("UseProjectCtrl") & _
                                "&reqtextbxName=txtEmpProj" & _
                                "&flts=" & chkFilters.Checked & "' ,'divFullList','txtEmpProj')")


            lstProject.Attributes.Add("onclick", "javascript:GetFullList('frm=st&txtBx=2&ReqObj=2" & _
                                    "&EmpMNGR=" & Session("gi_TEAllow_RUD_EmpMNGR") & _
                                    "&TERUDNUrTEs=" & Session("giTERUDNUrTEs") & _
                                    "&cEID=" & STR_EmpID & "&CRul=True" & "&cPID=" & STR_ProjID & _
                                    "&PC=" & Session("UseProjectCtrl") & _
                                    "&reqtextbxName=' + currentProjectCell + '" & _
                                    "&flts=" & chkFilters.Checked & _
                                    "&SkipEmployeeControl=" & Session("giTE_SkipEmployeeControl") & _
                                    "','divFullList',currentProjectCell);document.getElementById('HiddenF1').value=1;return false;")


        End If

        ' ReqObj is the raw SelectedIndex here, so the vendor view sends 1 for activities while
        ' the other two lists send 2. cPID comes from the client variable currentProjectValue
        ' instead of the server.
        lstActivity.Attributes.Add("onclick", "javascript:GetFullList('frm=st&txtBx=3&ReqObj=" & cmbViewBy.SelectedIndex & _
                                    "&EmpMNGR=" & Session("gi_TEAllow_RUD_EmpMNGR") & _
                                    "&TERUDNUrTEs=" & Session("giTERUDNUrTEs") & _
                                         "&cEID=" & STR_EmpID & "&CRul=True" & "&cPID=' + currentProjectValue + '" & _
                                         "&PC=" & Session("UseProjectCtrl") & _
                                         "&reqtextbxName=' + currentActivityCell + '" & _
                                         "&flts=" & chkFilters.Checked & _
                                         "&SkipEmployeeControl=" & Session("giTE_SkipEmployeeControl") & _
                                         "&PConEcSecurity=" & Session("giTE_ApplyPConEC") & _
                                         "','divFullList',currentActivityCell);return false;")
        ' The integer sum is turned into text for the CSS top value. For example, Chrome with 4
        ' grid rows gives 220 + 4 × 27 = 328, so the panel sits at 328px; unknown browsers use the
        ' IE/Firefox formula.
        Dim strHeight As String = ""
        Dim focusBrowser As String = Request.Browser.Browser.ToString.ToUpper()
        Select Case focusBrowser
            Case "IE", "FIREFOX"
                strHeight = 215 + (gridTESimple.Rows.Count * 25)
            Case "APPLEMAC-SAFARI"
                strHeight = 215 + (gridTESimple.Rows.Count * 27)
            Case "CHROME"
                strHeight = 220 + (gridTESimple.Rows.Count * 27)
            Case Else '" (IE, FIREFOX) "
                strHeight = 215 + (gridTESimple.Rows.Count * 25)
        End Select

        pnlTotal.Style.Item("top") = strHeight & "px"

        ' When DoNotShowTotalsSys is True, the checkbox is forced off and disabled and the panel
        ' is both hidden and removed from layout. Otherwise the checkbox decides, and unchecking
        ' only sets display to none.
        If Not Session("DoNotShowTotalsSys") Is Nothing Then
            If Session("DoNotShowTotalsSys") = True Then
                chkShowTotals.Enabled = False
                chkShowTotals.Checked = False
                pnlTotal.Style.Item("visibility") = "hidden"
                pnlTotal.Style("display") = "none"
            Else
                If chkShowTotals.Checked = True Then
                    pnlTotal.Style.Item("visibility") = "visible"
                    pnlTotal.Style("display") = "block"
                Else
                    pnlTotal.Style("display") = "none"
                End If
            End If
        Else
            If chkShowTotals.Checked = True Then
                pnlTotal.Style.Item("visibility") = "visible"
                pnlTotal.Style("display") = "block"
            Else
                pnlTotal.Style("display") = "none"
            End If
        End If

        ' The print links follow cmdPrint so they can't be used while the print button is
        ' disabled.
        lnkPrintSV1.Enabled = cmdPrint.Enabled
        lnkPrintSV2.Enabled = cmdPrint.Enabled
        lnkPrintSV3.Enabled = cmdPrint.Enabled
        lnkPrintSV4.Enabled = cmdPrint.Enabled
        lnkPrintSV5.Enabled = cmdPrint.Enabled
        lnkPrintSV6.Enabled = cmdPrint.Enabled
        lnkPrintSV7.Enabled = cmdPrint.Enabled
        lnkPrintSV8.Enabled = cmdPrint.Enabled
        lnkPrintSV9.Enabled = cmdPrint.Enabled
        lnkPrintSV10.Enabled = cmdPrint.Enabled

    End Sub

#End Region


End Class
