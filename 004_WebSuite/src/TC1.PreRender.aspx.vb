' Finishes the time-entry page's state just before it renders. From the view selection it decides
' which textbox holds the employee ID and which holds the project ID, and when session rights
' require it, it writes the current user's ID into one of them. It then rebuilds the client-side
' onclick scripts of the list icons from those IDs and shows or hides controls according to
' session flags. After a cancel it clears the entry fields, renders the custom fields, and locks
' or unlocks editing through EnableControlsDCAA and DisableControlsDCAA. fp_Bind_VendorBillImage
' works separately: it walks the table dt in step with the grid rows to set a vendor-bill icon on
' each row.
Imports System.Web.HttpUtility
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.Shared
Imports WebSuite.BusinessLayer.BLTimeExpense

Partial Class TC1_AJAX
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Declared without an instance; PreRender calls CreateCustomList and RenderCustomFields on it,
    ''' so it has to be assigned earlier in the page lifecycle or those calls throw.
    ''' </summary>
    Dim objCustomUITimeEntry As clsCustomFields

    ''' <summary>
    ''' PreRender runs after the postback event handlers, so the scripts and visibility set here
    ''' reflect any values those handlers changed.
    ''' </summary>
    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        ' In view 1 txtEmpProj holds the project, so the project-control flag is re-read from it
        ' on each render; if the box is empty, the previous session value stays in force.
        If cmbViewBy.SelectedIndex = 1 Then
            If Not txtEmpProj.Text = "" Then
                Session("UseProjectCtrl") = gf_IsProjectControlON(txtEmpProj.Text.Trim, CType(Session("cnGlobal"), OleDb.OleDbConnection))
            End If
            chkMatchByName.Visible = False
        Else
            chkMatchByName.Visible = True
        End If

        ' A missing user ID compares equal to "" under late binding, so this block is skipped; the
        ' SUPERVISOR check ignores case.
        If Session("gs_UserID") <> "" AndAlso Not Session("gs_UserID").ToString.ToUpper = "SUPERVISOR" Then
            ' Only when both flags are false is the user's own ID forced into the employee-side
            ' box and made read-only.
            If Session("giTERUDNUrTEs") = False Then
                ' This branch is empty, so when gi_TEAllow_RUD_EmpMNGR is true both boxes are left
                ' as the user set them.
                If Session("gi_TEAllow_RUD_EmpMNGR") = True Then
                Else
                    If cmbViewBy.SelectedIndex = 0 Or cmbViewBy.SelectedIndex = 2 Then
                        txtEmpProj.Text = Session("gs_UserID")

                        ' The forced ID is blanked when the user's vendor status does not fit the
                        ' view: a vendor user in view 0, or a non-vendor user in view 2. A vendor
                        ' user in view 2 keeps their own ID.
                        If cmbViewBy.SelectedIndex = 0 And Session("gs_IsLoggedInUserVendor") = True Then
                            txtEmpProj.Text = ""
                        ElseIf cmbViewBy.SelectedIndex = 2 And Session("gs_IsLoggedInUserVendor") = False Then
                            txtEmpProj.Text = ""
                        End If

                        txtEmpProj.ReadOnly = True
                        txtEmpProj2.ReadOnly = False
                    Else
                        ' In view 1 the employee is the second box, so the lock is swapped.
                        txtEmpProj2.Text = Session("gs_UserID")
                        txtEmpProj2.ReadOnly = True
                        txtEmpProj.ReadOnly = False
                    End If
                End If
            End If

            If Session("UseProjectCtrl") IsNot Nothing AndAlso Session("UseProjectCtrl") = True Then
                ' Reruns the text-changed handler with Nothing as the event args, so that handler
                ' must not depend on e.
                txtEmpProj_TextChanged(txtEmpProj, Nothing)
            End If
        End If

        Dim strEmpID As String = String.Empty
        Dim strProjectID As String = String.Empty


        ' Views 0 and 2 put the employee in the first box; view 1 reverses this. Example: in view
        ' 1, with txtEmpProj "P100" and txtEmpProj2 "E7", strProjectID becomes "P100" and strEmpID
        ' becomes "E7".
        If cmbViewBy.SelectedIndex = 0 Or cmbViewBy.SelectedIndex = 2 Then
            strEmpID = txtEmpProj.Text
            strProjectID = txtEmpProj2.Text
        Else
            strEmpID = txtEmpProj2.Text
            strProjectID = txtEmpProj.Text
        End If

        ' Each script passes the view as ReqObj and the box as txtBx. Only the two IDs are
        ' JavaScript-encoded; the session flags and chkFilters.Checked are concatenated as they
        ' are, so booleans appear as True or False. SkipEmployeeControl is appended only to the
        ' icon of the box that holds the project in each view.
        If cmbViewBy.SelectedIndex = 0 Then
            lblEmpProj.Text = Session("gs_Employee_CusLabels_0")
            lblEmpProj2.Text = Session("gs_Project_CusLabels_0") & ":"
            lstcmbEmp1.Attributes.Add("onclick", "javascript:GetFullList('frm=tc1&txtBx=1&ReqObj=0&EmpMNGR=" & Session("gi_TEAllow_RUD_EmpMNGR") & "&TERUDNUrTEs=" & Session("giTERUDNUrTEs") & "&cEID=" & JavaScriptStringEncode(strEmpID) & "&CRul=True" & "&cPID=" & JavaScriptStringEncode(strProjectID) & "&PC=" & Session("UseProjectCtrl") & "&reqtextbxName=txtEmpProj&flts=" & chkFilters.Checked & "','divFullList','txtEmpProj')")
            lstcmbEmp2.Attributes.Add("onclick", "javascript:GetFullList('frm=tc1&txtBx=2&ReqObj=0&EmpMNGR=" & Session("gi_TEAllow_RUD_EmpMNGR") & "&TERUDNUrTEs=" & Session("giTERUDNUrTEs") & "&cEID=" & JavaScriptStringEncode(strEmpID) & "&CRul=True" & "&cPID=" & JavaScriptStringEncode(strProjectID) & "&PC=" & Session("UseProjectCtrl") & "&reqtextbxName=txtEmpProj2&flts=" & chkFilters.Checked & "&SkipEmployeeControl=" & Session("giTE_SkipEmployeeControl") & "','divFullList','txtEmpProj2')")

        ElseIf cmbViewBy.SelectedIndex = 1 Then
            lblEmpProj.Text = Session("gs_Project_CusLabels_0")
            ' The second box in view 1 can hold either an employee or a vendor, so its label joins
            ' both custom labels.
            lblEmpProj2.Text = Session("gs_Employee_CusLabels_0") & "/" & Session("VNDRCustonLabel") & ":"
            lstcmbEmp1.Attributes.Add("onclick", "javascript:GetFullList('frm=tc1&txtBx=1&ReqObj=1&EmpMNGR=" & Session("gi_TEAllow_RUD_EmpMNGR") & "&TERUDNUrTEs=" & Session("giTERUDNUrTEs") & "&cEID=" & JavaScriptStringEncode(strEmpID) & "&CRul=True" & "&cPID=" & JavaScriptStringEncode(strProjectID) & "&PC=" & Session("UseProjectCtrl") & "&reqtextbxName=txtEmpProj&flts=" & chkFilters.Checked & "&SkipEmployeeControl=" & Session("giTE_SkipEmployeeControl") & "','divFullList','txtEmpProj')")
            lstcmbEmp2.Attributes.Add("onclick", "javascript:GetFullList('frm=tc1&txtBx=2&ReqObj=1&EmpMNGR=" & Session("gi_TEAllow_RUD_EmpMNGR") & "&TERUDNUrTEs=" & Session("giTERUDNUrTEs") & "&cEID=" & JavaScriptStringEncode(strEmpID) & "&CRul=True" & "&cPID=" & JavaScriptStringEncode(strProjectID) & "&PC=" & Session("UseProjectCtrl") & "&reqtextbxName=txtEmpProj2&flts=" & chkFilters.Checked & "','divFullList','txtEmpProj2')")
        ElseIf cmbViewBy.SelectedIndex = 2 Then
            lblEmpProj.Text = Session("VNDRCustonLabel")
            lblEmpProj2.Text = Session("gs_Project_CusLabels_0") & ":"
            lstcmbEmp1.Attributes.Add("onclick", "javascript:GetFullList('frm=tc1&txtBx=1&ReqObj=2&EmpMNGR=" & Session("gi_TEAllow_RUD_EmpMNGR") & "&TERUDNUrTEs=" & Session("giTERUDNUrTEs") & "&cEID=" & JavaScriptStringEncode(strEmpID) & "&CRul=True" & "&cPID=" & JavaScriptStringEncode(strProjectID) & "&PC=" & Session("UseProjectCtrl") & "&reqtextbxName=txtEmpProj&flts=" & chkFilters.Checked & "' ,'divFullList','txtEmpProj')")
            lstcmbEmp2.Attributes.Add("onclick", "javascript:GetFullList('frm=tc1&txtBx=2&ReqObj=2&EmpMNGR=" & Session("gi_TEAllow_RUD_EmpMNGR") & "&TERUDNUrTEs=" & Session("giTERUDNUrTEs") & "&cEID=" & JavaScriptStringEncode(strEmpID) & "&CRul=True" & "&cPID=" & JavaScriptStringEncode(strProjectID) & "&PC=" & Session("UseProjectCtrl") & "&reqtextbxName=txtEmpProj2&flts=" & chkFilters.Checked & "&SkipEmployeeControl=" & Session("giTE_SkipEmployeeControl") & "','divFullList','txtEmpProj2')")

        End If

        'java script for Activity list icon
        lstActivity.Attributes.Add("onclick", "javascript:skipWarning=true;GetFullList('frm=tc1&txtBx=3&ReqObj=" & cmbViewBy.SelectedIndex & "&EmpMNGR=" & Session("gi_TEAllow_RUD_EmpMNGR") & "&TERUDNUrTEs=" & Session("giTERUDNUrTEs") & "&cEID=" & JavaScriptStringEncode(strEmpID) & "&CRul=True" & "&cPID=" & JavaScriptStringEncode(strProjectID) & "&PC=" & Session("UseProjectCtrl") & "&reqtextbxName=txtActivity&flts=" & chkFilters.Checked & "&SkipEmployeeControl=" & Session("giTE_SkipEmployeeControl") & "&PConEcSecurity=" & Session("giTE_ApplyPConEC") & "','divFullList','txtActivity');")
        ' The account lists use fixed parameters and do not depend on the view or on the IDs.
        lstIncomeAccount.Attributes.Add("onclick", "javascript:GetFullList('frm=tc1&txtBx=TEELIncomeExpenseAccountID&ReqObj=0&reqtextbxName=txtIncomeAccount&flts=false','divFullList','txtIncomeAccount');")
        lstExpenseAccount.Attributes.Add("onclick", "javascript:GetFullList('frm=tc1&txtBx=TEELIncomeExpenseAccountID&ReqObj=0&reqtextbxName=txtExpenseAccount&flts=false','divFullList','txtExpenseAccount');")

        'determine if Start Time and Stop Time Dropdowns should be visible
        If Session("SHOW_START_STOP") = True Then
            ddStartTime.Visible = True
            ddStopTime.Visible = True
            Label1.Visible = True
            Label2.Visible = True
        Else
            ddStartTime.Visible = False
            ddStopTime.Visible = False
            Label1.Visible = False
            Label2.Visible = False
        End If

        ' The markup leaves these visible, so this pair only matters when the flag is False.
        If Session("ShowAHrs") = False Then 'Ahrs is shown always is visiblity property set to true at asp.net , visible property set to false depends on others setting
            txtaHours.Visible = False
            lblaHours.Visible = False
        Else
            txtaHours.Visible = True
            lblaHours.Visible = True
        End If

        If Session("ShowBHrs") = False Then 'BHrs shown always is visiblity property set to true at asp.net , visible property set to false depends on others setting
            txtTEHours.Visible = False
            lblTEHours.Visible = False
        Else
            txtTEHours.Visible = True
            lblTEHours.Visible = True
        End If

        ' This runs after the start/stop block so that an open popup hides Label1 and Label2
        ' whatever SHOW_START_STOP says.
        If ImgCover.Visible Then 'if popup was called
            Label1.Visible = False
            Label2.Visible = False
        End If


        If _RequestingControl IsNot Nothing Then
            ' Control IDs are compared in upper case, so the cancel-all button and the cancel-all
            ' link behave the same.
            If (_RequestingControl.ID.ToString().ToUpper() = "CMDCANCELALL" Or _RequestingControl.ID.ToString().ToUpper() = "LNKCANCELALL") Then
                Label1.Visible = False
                Label2.Visible = False
                Session("NewEntry") = False
                ' Both branches clear txtEmpProj2, and views 0 and 2 also clear the project name;
                ' txtEmpProj is kept in every view, so the selected first-box ID survives a
                ' cancel.
                If cmbViewBy.SelectedIndex = 0 Or cmbViewBy.SelectedIndex = 2 Then
                    txtProjectName.Text = String.Empty
                    txtEmpProj2.Text = String.Empty
                Else
                    txtEmpProj2.Text = String.Empty
                End If


                txtTEBillRate.Text = String.Empty
                txtTECostRate.Text = String.Empty
                txtTEDescription.Text = String.Empty
                txtTEMemo.Text = String.Empty
                txtTETax1.Text = String.Empty
                txtTETax2.Text = String.Empty
                txtTETax3.Text = String.Empty
                txtActivity.Text = String.Empty
            End If
        End If

        ' Visibility follows Enabled, so any earlier code that disables update or save also hides
        ' the button and its matching link.
        If Not cmdUpdate.Enabled Then
            cmdUpdate.Visible = False
            lnkUpdate.Visible = False

        Else
            cmdUpdate.Visible = True
            lnkUpdate.Visible = True
        End If

        If Not cmdSave.Enabled Then
            cmdSave.Visible = False
            lnkSave.Visible = False

        Else
            cmdSave.Visible = True
            lnkSave.Visible = True
        End If


        ' The custom fields are rebuilt on every render rather than kept from an earlier pass.
        objCustomUITimeEntry.CreateCustomList()
        objCustomUITimeEntry.RenderCustomFields("")
        ' The ten print links mirror whatever Enabled state cmdPrint has at this point.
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

        ' This runs after the onclick scripts are built, so DisableControlsDCAA replaces the
        ' scripts on lstcmbEmp2 and lstActivity. Cases: the user's own ID enables editing. Another
        ' employee in views 0 or 2 disables editing and hides grid column 19. View 1 with no
        ' employee enables editing. Everything else disables it. Example: in view 1 with strEmpID
        ' "E7" and user "U1", the Else branch disables editing.
        If ViewState("DCAA_Compliant") = True OrElse Session("giTE_SelfEditingOnly") = True Then
            If Session("gs_UserID") = strEmpID AndAlso strEmpID <> "" Then
                EnableControlsDCAA()
            ElseIf cmbViewBy.SelectedIndex <> 1 AndAlso strEmpID <> "" AndAlso Session("gs_UserID") <> strEmpID Then
                DisableControlsDCAA()
                If gridTE.Visible Then
                    gridTE.Columns(19).Visible = False
                End If
            ElseIf cmbViewBy.SelectedIndex = 1 AndAlso strEmpID = "" Then
                EnableControlsDCAA()
            Else
                DisableControlsDCAA()
            End If
        End If

        ' When paste special is disabled its popup script is removed; otherwise the popup URL
        ' carries the current filter setting.
        If Not cmdPasteSpecial.Enabled Then
            cmdPasteSpecial.Attributes.Remove("Onclick")
            LnkPasteSpecial.Attributes.Remove("Onclick")
        Else

            cmdPasteSpecial.Attributes.Add("OnClick", "javascript:var Nwnd= window.open('../TimeExpense/Pastespecial.aspx?flts=" & chkFilters.Checked & "','PastespecialDailogue','status=0,top=20,left=70,toolbar=0,width=630,height=400,scrollbars=1,resizable=0');Nwnd.focus();return false;")
            LnkPasteSpecial.Attributes.Add("OnClick", "javascript:var Nwnd= window.open('../TimeExpense/Pastespecial.aspx?flts=" & chkFilters.Checked & "','PastespecialDailogue','status=0,top=20,left=70,toolbar=0,width=630,height=400,scrollbars=1,resizable=0');Nwnd.focus();return false;")
        End If



    End Sub

    ''' <summary>
    ''' Reverses most of DisableControlsDCAA but does not touch the delete buttons or the list-icon
    ''' scripts; those keep whatever state earlier code gave them.
    ''' </summary>
    Protected Sub EnableControlsDCAA()
        pnlMain.Enabled = True
        cmdAttachFiles.Enabled = True
        lnkAttachFiles.Enabled = True
        Img1.Disabled = False
        memoTimeStamp.Disabled = False
        If gridTE.Visible Then
            gridTE.Columns(19).Visible = True
        End If
    End Sub

    ''' <summary>
    ''' Setting the list icons' onclick to return false stops their popups from opening while the
    ''' panel is disabled.
    ''' </summary>
    Protected Sub DisableControlsDCAA()
        cmdDelete.Enabled = False
        lnkDelete.Enabled = False
        cmdAttachFiles.Enabled = False
        lnkAttachFiles.Enabled = False
        Img1.Disabled = True
        memoTimeStamp.Disabled = True
        lstcmbEmp2.Attributes.Add("onclick", "javascript:return false;")
        lstActivity.Attributes.Add("onclick", "javascript:return false;")
        lstClassification.Attributes.Add("onclick", "javascript:return false;")
        pnlMain.Enabled = False
    End Sub

    ''' <summary>
    ''' Pairs row i of dt with grid item i, so both must be in the same order; does nothing when dt
    ''' is Nothing.
    ''' </summary>
    Public Sub fp_Bind_VendorBillImage()
        If dt Is Nothing Then
            Exit Sub
        End If

        Dim imgVendorbill As System.Web.UI.WebControls.Image
        Dim VBtTp As String = ""

        ' The loop ends early once the grid has fewer items than the table.
        For i = 0 To dt.Rows.Count - 1
            If gridTE.Items.Count = i Then
                Exit For 'the table may hold a newly saved record that the grid does not show yet
            End If

            imgVendorbill = gridTE.Items(i).FindControl("imgVendorBill")

            ' A non-null VendorBillID shows the link icon, and its double-click opens the bill
            ' with that ID in the query string. A null VendorBillID hides the icon and drops the
            ' handler, so a reused row keeps no stale link.
            If Not IsDBNull(dt.Rows(i).Item("VendorBillID")) Then
                If Not imgVendorbill Is Nothing Then
                    imgVendorbill.ImageUrl = ("~/images/VendorLink_14x14.png")
                    imgVendorbill.ToolTip = "Linked to a " & Session("gs_VendorCusLabels_0") & " Bill"
                    'double-click to get details of the vendor bill
                    imgVendorbill.Attributes.Add("ondblclick", "javascript:var Nwnd= window.open('../VendorBills/frmVendorBills.aspx?VendorBillIDFrmOtherScreen=" & dt.Rows(i).Item("VendorBillID").ToString() & "&VBcaldFrm=TEEL');" + "Nwnd.focus();")
                End If
            Else
                If Not imgVendorbill Is Nothing Then
                    CType(gridTE.Items(i).FindControl("imgVendorBill"), System.Web.UI.WebControls.Image).Visible = False
                    imgVendorbill.Attributes.Remove("ondblclick")
                End If
            End If

        Next
    End Sub

End Class
