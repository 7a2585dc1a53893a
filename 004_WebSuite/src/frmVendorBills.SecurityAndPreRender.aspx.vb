' Sets this screen's permissions and prepares the client-side behaviour of its controls before
' each render. fp_getUserSecurity_VB parses the user's security string into thirteen permission
' slots and stores the results as giVB_ session flags. Event handlers read those flags later:
' txtVendorID_TextChanged checks giVB_AllowAddNew, and cmdOk_Click checks giVB_AllowImport and
' giVB_AllowEditApproved. Page_PreRender wires the lookups, popups and input scripts, and passes
' two of the flags to the list popup. PreRender runs after the event handlers, so the Enabled and
' display state they leave decides which scripts and buttons are attached.
Imports System
Imports System.ComponentModel
Imports System.Data.OleDb
Imports System.Drawing
Imports System.Web
Imports System.Web.Mail
Imports System.Web.SessionState
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls

Partial Public Class frmVendorBills
    Inherits System.Web.UI.Page


    '**************************************************************************************************
    '* procedure name	:	fp_getUserSecurity_VB
    '* input			:	string
    '* output			:	boolean
    '* purpose			:	get users security settings for this screen.
    '**************************************************************************************************
    Private Function fp_getUserSecurity_VB(ByVal UID As String) As Boolean

        Dim s1 As String
        Dim lintCount As Short
        Dim lintInnerCount As Short

        ' Thirteen slots, indexed 0 to 12, one per field of the security string in order.
        Dim lbytPermission(12) As Byte

        ' Every flag starts as allowed. When security is off or the user is the supervisor, these
        ' defaults stand, because the parsing block below is skipped.
        Session("giVB_AllowRead") = True
        Session("giVB_AllowUpdate") = True
        Session("giVB_AllowAddNew") = True
        Session("giVB_AllowDelete") = True
        Session("giVB_AllowPrint") = True
        Session("giVB_AllowImport") = True
        Session("giVB_AllowSubmit") = True
        Session("giVB_AllowApprove") = True
        Session("giVB_AllowEditApproved") = True
        Session("giVB_AllowDelete") = True
        Session("giVB_AllowPrint") = True
        Session("giVB_SkipEmployeeControl") = True
        Session("giVB_AllowPConEC") = True

        Try
            ' Every slot is preset to 1, so a field the security string does not supply counts as
            ' allowed.
            For lintInnerCount = 0 To 12
                lbytPermission(lintInnerCount) = 1
            Next

            ' Apply the security settings only if login security is turned on and the user is not the supervisor
            If Session("gb_SecurityOn") = True And Session("gs_UserID").ToString().ToUpper() <> "SUPERVISOR" Then
                s1 = mdlGProc.gf_GetSecuritySettings(46, UID, Session("cnGlobal"), True, False)

                ' convert the default data if security returns empty string
                s1 = s1.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
                If Left(s1, 1) = "|" Then
                    ' Drops the first and last character, the outer separators. For example,
                    ' "|1|0|1|1|" becomes "1|0|1|1".
                    s1 = Mid(s1, 2, s1.Length - 2)
                End If
                ' Reads only the characters at even positions, which are the values between the
                ' separators. For example, "1|0|1|1" fills slots 0 to 3 with 1, 0, 1, 1.
                For lintInnerCount = 0 To Len(Trim(s1)) - 1 Step 2
                    Try
                        ' If a field has a character that cannot convert to Byte, the next
                        ' assignment fails and the slot stays 1. A field past slot 12 also fails,
                        ' and the empty Catch ignores it.
                        lbytPermission(lintCount) = 1
                    Catch
                    End Try
                    Try
                        ' Each digit becomes that number. Any nonzero digit counts as allowed,
                        ' because the checks below compare against False, which is 0.
                        lbytPermission(lintCount) = s1.Substring(lintInnerCount, 1)
                    Catch
                    End Try
                    lintCount = lintCount + 1
                Next

                ' If the Read permission is false then show the access denied message
                If lbytPermission(0) = False Then
                    Session("giVB_AllowRead") = False
                End If
                ' Without read permission, the denial message is written and Response.End stops
                ' the request, so the remaining flags are never set.
                If Session("giVB_AllowRead") = False Then
                    Me.MaintainScrollPositionOnPostBack = False
                    Response.Write(mdlGProc.gs_SecurityPermissionMessage)
                    Response.End()
                End If

                If lbytPermission(1) = False Then
                    Session("giVB_AllowUpdate") = False
                End If

                If lbytPermission(2) = False Then
                    Session("giVB_AllowAddNew") = False
                End If

                If lbytPermission(3) = False Then
                    Session("giVB_AllowDelete") = False
                End If

                If lbytPermission(4) = False Then
                    Session("giVB_AllowPrint") = False
                End If
                If lbytPermission(7) = False Then
                    Session("giVB_AllowImport") = False
                    ' cmdTD and lnkTD follow slot 7, the import permission, and are switched back
                    ' on when it is allowed.
                    cmdTD.Enabled = False
                    lnkTD.Enabled = False
                Else
                    cmdTD.Enabled = True
                    lnkTD.Enabled = True
                End If

                If lbytPermission(8) = False Then
                    Session("giVB_AllowSubmit") = False
                End If

                If lbytPermission(9) = False Then
                    Session("giVB_AllowApprove") = False
                End If

                If lbytPermission(10) = False Then
                    Session("giVB_AllowEditApproved") = False
                End If

                If lbytPermission(11) = False Then
                    Session("giVB_AllowPConEC") = False
                End If

                ' MITS # 7150, 7423
                If TimeLockRegLic.gvi_NumOfPaidUsers < 5 Then
                    ' Below 5 paid users, employee control is always skipped, whatever slot 5
                    ' holds.
                    Session("giVB_SkipEmployeeControl") = True
                Else
                    ' From 5 paid users up, skipping depends on slot 5 being nonzero.
                    Session("giVB_SkipEmployeeControl") = lbytPermission(5) <> 0
                End If

            End If
        Catch ex As System.Threading.ThreadAbortException
            ' Response.End inside the Try raises ThreadAbortException. Rethrowing it here keeps
            ' the generic handler below from writing the denial message a second time.
            Throw
        Catch ex As Exception
            ' Any other failure while security is on denies every permission and ends the request.
            ' With security off, the allow-all defaults remain.
            If Session("gb_SecurityOn") = True Then
                Session("giVB_AllowRead") = False
                Session("giVB_AllowUpdate") = False
                Session("giVB_AllowAddNew") = False
                Session("giVB_AllowDelete") = False
                Session("giVB_AllowPrint") = False
                Session("giVB_AllowImport") = False
                Session("giVB_AllowSubmit") = False
                Session("giVB_AllowApprove") = False
                Session("giVB_AllowEditApproved") = False
                Session("giVB_SkipEmployeeControl") = False
                Session("giVB_AllowPConEC") = False
                cmdTD.Enabled = False
                lnkTD.Enabled = False
                Me.MaintainScrollPositionOnPostBack = False
                Response.Write(mdlGProc.gs_SecurityPermissionMessage)
                Response.End()
            End If
        End Try

    End Function
    ''' <summary>
    ''' Runs on every request after the event handlers. The Enabled, Checked and display values read
    ''' here are therefore the final ones for this response.
    ''' </summary>
    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As EventArgs) Handles Me.PreRender



        ' GetItems drives the type-ahead list lstMatch. Turning the browser's own autocomplete off
        ' keeps its suggestions from covering that list.
        txtVendorID.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'VendorBillsVendor',true)")
        txtVendorID.Attributes.Add("autocomplete", "off")
        txtVendorID.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtVendorID')")

        txtProj.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'VendorBillsProject',true)")
        txtProj.Attributes.Add("autocomplete", "off")
        txtProj.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtProj')")

        txtActivity.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'VBActivityExpense',true)")

        txtActivity.Attributes.Add("autocomplete", "off")
        txtActivity.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtActivity')")

        imgListVendorID.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/ListGlow.gif')")
        imgListVendorID.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/List.gif')")

        If txtVendorID.Enabled = True Then
            ' The popup sets HiddenField1 to 1. The onfocus script on txtVendorID then resets it
            ' and posts back, so the vendor chosen in the popup reaches the server.
            imgListVendorID.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=1&ReqObj=2&reqtextbxName=txtVendorID&EmpMNGR=True&status=1&CRul=False&flts=" & chkFilters.Checked & "&pFromVB=1" & "','List_Form','status=1,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');document.getElementById('HiddenField1').value=1;Nwnd.focus();return false;")
        Else
            ' Once a bill's lines are imported, txtVendorID is disabled, so the vendor lookup
            ' loses its click here.
            imgListVendorID.Attributes.Remove("onclick")
        End If
        imgListPro.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/ListGlow.gif')")
        imgListPro.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/List.gif')")
        ' Project and vendor values are URL-encoded for the query string, then JavaScript-encoded
        ' so they sit safely inside the single-quoted window.open argument. Boolean values are
        ' concatenated as "True" or "False".
        imgListPro.Attributes.Add("onclick", "JavaScript:" & "var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=1&ReqObj=1&reqtextbxName=txtProj&EmpMNGR=True&status=1&CRul=False&flts=" & chkFilters.Checked & "&SkipEmployeeControl=" & Session("giVB_SkipEmployeeControl") & "&pProjectID=" & HttpUtility.JavaScriptStringEncode(HttpUtility.UrlEncode(txtProj.Text.Trim())) & "&pVendorID=" & HttpUtility.JavaScriptStringEncode(HttpUtility.UrlEncode(txtVendorID.Text.Trim())) & "&pfrmVendorBills=true" & "','List_Form','status=1,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();document.getElementById('HiddencDoPostBackProject').value=1;")

        ImgListActivity.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/ListGlow.gif')")
        ImgListActivity.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/List.gif')")
        ' Unlike the project list, this call also passes giVB_AllowPConEC, so the activity list
        ' can act on that permission.
        ImgListActivity.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=19&ReqObj=0&reqtextbxName=txtActivity" & "&flts=" & chkFilters.Checked & "&SkipEmployeeControl=" & Session("giVB_SkipEmployeeControl") & "&pProjectID=" & HttpUtility.JavaScriptStringEncode(HttpUtility.UrlEncode(txtProj.Text.Trim())) & "&pVendorID=" & HttpUtility.JavaScriptStringEncode(HttpUtility.UrlEncode(txtVendorID.Text.Trim())) & "&pgiVB_AllowPConEC=" & Session("giVB_AllowPConEC") & "&pfrmVendorBills=true" & "','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();document.getElementById('HiddnDoPostBkActivity').value=1;")

        txtUnits.Attributes.Add("onkeypress", "javascript:return NumericOnly(event);")
        txtrate.Attributes.Add("onkeypress", "javascript:return NumericOnly(event)")
        txtMarkUp.Attributes.Add("onkeypress", "javascript:return NumericOnly(event)")
        txtAmount.Attributes.Add("onkeypress", "javascript:return NumericOnly(event)")

        txtUnits.Attributes.Add("onblur", "javascript:CheckOverFlow(this);javascript:calcAmount('txtUnits');")
        txtrate.Attributes.Add("onblur", "javascript:CheckOverFlow(this);javascript:calcAmount('txtrate');")
        txtMarkUp.Attributes.Add("onblur", "javascript:CheckOverFlow(this);javascript:calcAmount('txtMarkUp');")

        ' Amount is not typed. calcAmount, run on blur of units, rate or markup, fills it in.
        txtAmount.ReadOnly = True

        ' vendor customer label
        cmdOk.Attributes.Add("onclick", "javascript:return chkUnbilledRI('" & Session("VNDRCustonLabel") & "')")
        ' The vendor label is passed so the client prompt can name it. Confirming the prompt
        ' continues to cmdOk_Click, which imports the received items.
        lnkOk.Attributes.Add("onclick", "javascript:return chkUnbilledRI('" & Session("VNDRCustonLabel") & "')")


        ' The client check for unbilled time and expense entries is attached only when grdFrmTE
        ' has rows.
        If grdFrmTE.Items.Count <> 0 Then
            btnOkTE.Attributes.Add("onclick", "javascript:return chkUnbilledTE()")
            lnkOkTE.Attributes.Add("onclick", "javascript:return chkUnbilledTE()")
        Else
            btnOkTE.Attributes.Remove("onclick")
            lnkOkTE.Attributes.Remove("onclick")
        End If
        ' Pairs with the vendor popup above. Resetting HiddenField1 before posting back stops
        ' later focus events from posting back again.
        txtVendorID.Attributes.Add("onfocus", "if(document.getElementById('HiddenField1').value==1){document.getElementById('HiddenField1').value=0;__doPostBack('txtVendorID','');}")

        txtBillNo.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        imgBillNo.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/ListGlow.gif')")
        imgBillNo.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/List.gif')")



        btnHelpTE.Attributes.Add("onclick", "javascript:DisplayHelp('/unbilled_time_and_expense_details.htm',false);")
        lnkHelpTE.Attributes.Add("href", "javascript:DisplayHelp('/unbilled_time_and_expense_details.htm',false);")
        lnkPORecvHelp.Attributes.Add("href", "javascript:DisplayHelp('/purchase_order.htm',false)")
        cmdPORecvHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/purchase_order.htm',false)")

        txtActivity.Attributes.Add("onfocus", "if(document.getElementById('HiddnDoPostBkActivity').value==1) __doPostBack('txtActivity','');")
        txtProj.Attributes.Add("onfocus", "if(document.getElementById('HiddencDoPostBackProject').value==1) __doPostBack('txtProj','');")
        ' Submit is offered only while the bills grid is displayed. In the other state, the
        ' journal image and link are hidden as well.
        If gridVendorBills.Style("display").ToString().ToLower() = "block" Then
            cmdSubmit.Visible = True
            lnkSubmit.Visible = True
        Else
            imgJournal.Visible = False
            lnklistProjJournal.Visible = imgJournal.Visible
            cmdSubmit.Visible = False
            lnkSubmit.Visible = False
        End If

        ' Each command's visibility follows its Enabled state, so commands the handlers disabled
        ' are hidden rather than shown greyed out.
        cmdCancel.Visible = cmdCancel.Enabled
        lnkCancel.Visible = lnkCancel.Enabled
        cmdSave.Visible = cmdSave.Enabled
        lnkSave.Visible = lnkSave.Enabled
        cmdDelete.Visible = cmdDelete.Enabled
        lnkDelete.Visible = lnkDelete.Enabled
        cmdPrint.Visible = cmdPrint.Enabled
        lnkPrint.Visible = lnkPrint.Enabled
        ' The checkbox state reaches the script as the text "True" or "False".
        chkBillable.Attributes.Add("onclick", "javascript:UnchkXtraForNonBillablItms('" & chkdServiceOrExp.Checked & "');")

        ' Attachments and the journal are available only while the detail panel is displayed and
        ' saving is possible.
        If PanelAdEditSFSdetail.Style("display").ToString().ToLower() = "block" And cmdSave.Visible = True Then
            lnkAttachFiles.Visible = lnkAttachFiles.Enabled
            lnklistProjJournal.Visible = lnklistProjJournal.Enabled
            imgJournal.Visible = imgJournal.Enabled
        Else
            lnkAttachFiles.Visible = False
            lnklistProjJournal.Visible = False
            imgJournal.Visible = False
        End If

        If Not txtVendorID.Enabled Then
            ' IIf evaluates both branches, so ViewState("VendorBillGuidID") must be set whenever
            ' the vendor box is disabled. For SQL only the quotes are removed; other providers
            ' also lose the braces. For example, "'{X}'" becomes "{X}" or "X".
            Dim lsTEID As String = IIf(UCase(Session("gs_DataProvider")) = "SQL", Me.ViewState("VendorBillGuidID").ToString().Replace("'", ""), Me.ViewState("VendorBillGuidID").ToString().Replace("'", "").Replace("{", "").Replace("}", ""))

            ' The workflow window opens only for a bill whose vendor is fixed. Otherwise the
            ' branch below removes both the link and the handler.
            lnkWorkFlow.Attributes.Add("href", "javascript:var Nwnd= window.open('../Workflow/frmWorkflow.aspx?pFromScreen=fromTEScreen&pTEID=" & lsTEID & "','Workflow','status=0,top=200,left=50,toolbar=0,width=955,height=740,scrollbars=1,resizable=0');Nwnd.focus();")
            cmdWorkFlow.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../Workflow/frmWorkflow.aspx?pFromScreen=fromTEScreen&pTEID=" & lsTEID & "','Workflow','status=0,top=200,left=50,toolbar=0,width=955,height=740,scrollbars=1,resizable=0');Nwnd.focus();")
        Else
            lnkWorkFlow.Attributes.Remove("href")
            cmdWorkFlow.Attributes.Remove("onclick")

        End If
    End Sub
End Class
