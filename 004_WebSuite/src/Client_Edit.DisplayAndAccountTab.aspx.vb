' Sets up the client edit page's general and account tabs. It relabels captions from custom terms
' held in session, enables Save or Update from the session's client mode and permissions, and
' attaches browser script to inputs and buttons. The attribute routine counts the client's
' projects that are not 'InActive' over the session connection. That count and the auto-add
' checkbox decide whether Update and Save clicks ask to inactivate linked projects, with the
' answer written into hidden fields. Refresh recalculates totals and reselects panel 4. Print
' builds a Crystal selection formula for the current client ID, then opens the report viewer or
' shows an alert.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports system.Web.UI.DataVisualization.Charting
Imports System.Data.OleDb
Imports CrystalDecisions.Web
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine

Partial Class Client_Edit
    Inherits System.Web.UI.Page

#Region "Display Procedures"

    ''' <summary>
    ''' Appending "" turns a missing session value into an empty string, so an absent custom term
    ''' keeps the designer's caption. Any exception is swallowed, so a failure part way leaves the
    ''' remaining captions as they were.
    ''' </summary>
    Private Sub fp_DisplayCustomLabelsClientGeneral()
        Try
            If Session("Client_CustomLabel") & "" <> "" Then lblClient.Text = Session("Client_CustomLabel") & " ID:"
            If Session("CompanyCustomLabel") & "" <> "" Then lblCompany.Text = Session("CompanyCustomLabel") & ":"
            If Session("Client_CustomLabel") & "" <> "" Then Label17.Text = Session("Client_CustomLabel") & " Manager:"
            If Session("Client_CustomLabel") & "" <> "" Then Label6.Text = Session("Client_CustomLabel") & " Since:"

            ' The auto-add checkbox caption uses the project term (CusLabels_0), not the client
            ' term.
            If Session("gs_Project_CusLabels_0") & "" <> "" Then chkAutoAdd.Text = "Auto Add New " & Session("gs_Project_CusLabels_0")

            If Session("Client_CustomLabel_1") & "" <> "" Then lblClientOther1.Text = Session("Client_CustomLabel_1") & ":"
            ' These checks use Trim, so a term made only of spaces is treated as blank and the
            ' default caption stays.
            If Trim(Session("Client_CustomLabel_2") & "") <> "" Then lblClientOther2.Text = Session("Client_CustomLabel_2") & ":"
            If Trim(Session("Client_CustomLabel_6") & "") <> "" Then lblClientState.Text = Session("Client_CustomLabel_6") & ":"
            If Trim(Session("Client_CustomLabel_7") & "") <> "" Then lblClientZip.Text = Session("Client_CustomLabel_7") & ":"
            If Trim(Session("Client_CustomLabel_10") & "") <> "" Then lblClientFedID.Text = Session("Client_CustomLabel_10") & ":"

            ' Tooltips for both the image button and the link version of Clone and Group use the
            ' client term.
            If Session("Client_CustomLabel") & "" <> "" Then
                cmdClone.ToolTip = "Clone Current " & Session("Client_CustomLabel")
                lnkClone.ToolTip = "Clone Current " & Session("Client_CustomLabel")
                cmdGroup.ToolTip = Session("Client_CustomLabel") & " Groups"
                lnkGroup.ToolTip = Session("Client_CustomLabel") & " Groups"
            End If
        Catch

        End Try
    End Sub
    ''' <summary>
    ''' Only the "Edit" and "New" modes change buttons; any other mode leaves Save and Update as
    ''' they were.
    ''' </summary>
    Private Sub fp_HideShowControlsClientGeneral()
        Try
            If Session("ClientMode") & "" = "Edit" Or Session("ClientMode") & "" = "New" Then
                ' An existing client can only be updated, never saved as new, so Save is disabled
                ' and Update follows the AllowUpdate_Client permission. In New mode the reverse
                ' holds.
                If Session("ClientMode") & "" = "Edit" Then
                    cmdSave.Enabled = False : lnkSave.Enabled = False
                    cmdUpdate.Enabled = Session("AllowUpdate_Client") : lnkUpdate.Enabled = Session("AllowUpdate_Client")
                Else
                    cmdSave.Enabled = Session("AllowAddNew_Client") : lnkSave.Enabled = Session("AllowAddNew_Client")
                    cmdUpdate.Enabled = False : lnkUpdate.Enabled = False
                End If
            End If
        Catch

        End Try
    End Sub

#End Region

#Region "ControlAttributes"

    Private Sub fp_ControlAttributesClientGeneral()
        '*********************************************************************************************************
        'Procedure   : fp_ControlAttributesClientGeneral()
        'Description : Add attributes to client tab controls
        'Modified    :
        '8/12/2010   :  Added a prompt to inactivate projects when the client is inactive
        '12/01/2010  :  Check for the existence of the autoadd field.
        '7/19/2011   :  Adds the ability to auto-add ALL new hours or costs records in projects setup with Client Defaults ALWAYS add new auto add records.
        '*********************************************************************************************************
        Dim intProjsLinkedToClient As Integer
        ' Counts this client's projects whose status is anything but 'InActive'. OleDb binds the
        ' single ? by position to the session client ID. The command runs on the shared session
        ' connection, which must already be open.
        Dim wOlecmd As New OleDbCommand("Select COUNT(ProjectID) FROM Project where ( ProjectStatus <> 'InActive') AND  ClientID=?;", Session("cnGlobal"))
        wOlecmd.Parameters.AddWithValue("?", Session("cClientID") & "")
        Try
            ' If the query throws, the empty Catch leaves the count at 0, so the code below acts
            ' as if no projects are linked.
            If Not (IsDBNull(wOlecmd.ExecuteScalar)) Then
                intProjsLinkedToClient = wOlecmd.ExecuteScalar
            End If
        Catch
        Finally
            wOlecmd.Dispose()
        End Try
        ' With 3 linked projects, Update always prompts when the status list is at index 1. With 0
        ' projects but auto-add checked, it prompts only if txtProjCode is not empty. With
        ' neither, the onclick is removed and no prompt appears.
        If intProjsLinkedToClient > 0 Or chkAutoAdd.Checked = True Then
            ' Clearing first removes any handler set on an earlier pass, so the branch below sets
            ' the only one.
            cmdUpdate.Attributes.Remove("onclick")
            lnkUpdate.Attributes.Remove("onclick")

            If intProjsLinkedToClient > 0 Then
                ' The confirm result (true or false) goes into Hidden1, where the postback handler
                ' can read whether the user agreed to inactivate the linked projects.
                cmdUpdate.Attributes.Add("onclick", "javascript:" + "if (document.getElementById('cmbClientStatus').selectedIndex==1)document.getElementById('Hidden1').value=confirm('Click OK To Inactivate The " _
                      & Session("gs_Project_CusLabels_0") & "(s) Linked To This " & Session("Client_CustomLabel") & "');")
                lnkUpdate.Attributes.Add("onclick", "javascript:" + "if (document.getElementById('cmbClientStatus').selectedIndex==1)document.getElementById('Hidden1').value=confirm('Click OK To Inactivate The " _
                            & Session("gs_Project_CusLabels_0") & "(s) Linked To This " & Session("Client_CustomLabel") & "');")
            Else 'Still prompt if no projects are on the client, but they have entered an auto add cost code on the client level
                ' With no linked projects, the prompt only matters if an auto-add project code has
                ' been entered, hence the extra txtProjCode test.
                cmdUpdate.Attributes.Add("onclick", "javascript:" + "if ((document.getElementById('cmbClientStatus').selectedIndex==1) && (document.getElementById('txtProjCode').value!=''))document.getElementById('Hidden1').value=confirm('Click OK To Inactivate The " _
                          & Session("gs_Project_CusLabels_0") & "(s) Linked To This " & Session("Client_CustomLabel") & "');")
                lnkUpdate.Attributes.Add("onclick", "javascript:" + "if ((document.getElementById('cmbClientStatus').selectedIndex==1) && (document.getElementById('txtProjCode').value!=''))document.getElementById('Hidden1').value=confirm('Click OK To Inactivate The " _
                        & Session("gs_Project_CusLabels_0") & "(s) Linked To This " & Session("Client_CustomLabel") & "');")
            End If

        Else
            cmdUpdate.Attributes.Remove("onclick")
            lnkUpdate.Attributes.Remove("onclick")
        End If
        'Added ability to auto-add new cost or hours code ALWAYS, Vs. auto add the code only if it has been entered before which is what the checkbox does
        If chkAutoAdd.Checked = True Then
            ' Save writes its answer into Hidden2 rather than Hidden1, keeping the new-client
            ' answer apart from the update answer.
            cmdSave.Attributes.Add("onclick", "javascript:" + "if ((document.getElementById('cmbClientStatus').selectedIndex==1) && (document.getElementById('txtProjCode').value!=''))document.getElementById('Hidden2').value=confirm('Click OK To Inactivate The " _
                     & Session("gs_Project_CusLabels_0") & "(s) Linked To This " & Session("Client_CustomLabel") & "');")
            lnkSave.Attributes.Add("onclick", "javascript:" + "if ((document.getElementById('cmbClientStatus').selectedIndex==1) && (document.getElementById('txtProjCode').value!=''))document.getElementById('Hidden2').value=confirm('Click OK To Inactivate The " _
                    & Session("gs_Project_CusLabels_0") & "(s) Linked To This " & Session("Client_CustomLabel") & "');")
        Else
            ' Without auto-add, Save gets no prompt at all, whatever the status list shows.
            cmdSave.Attributes.Remove("onclick")
            lnkSave.Attributes.Remove("onclick")
        End If


        ' All three date lists call the same validator with all three IDs, so changing any part
        ' rechecks the whole day/month/year combination.
        cmbDay.Attributes.Add("onchange", "javascript:validateDates2('cmbDay', 'cmbMonth', 'cmbYear')")
        cmbMonth.Attributes.Add("onchange", "javascript:validateDates2('cmbDay', 'cmbMonth', 'cmbYear')")
        cmbYear.Attributes.Add("onchange", "javascript:validateDates2('cmbDay', 'cmbMonth', 'cmbYear')")

        ' The phone mask format is kept in session for use elsewhere. If gf_SetMaskAttributes
        ' returns False, the keypress filter checkPhoneFax is attached instead. Fax, FedID and Zip
        ' below follow the same pattern.
        Session("ClientDetPhonFrmt") = gf_chkMask("Client", "Phone")
        If gf_SetMaskAttributes(txtCliPhone, Session("ClientDetPhonFrmt")) = False Then
            txtCliPhone.Attributes.Add("onkeypress", "javascript:return checkPhoneFax(event)")
        End If

        'Main Contact Fax
        Session("ClientMainFaxFrmt") = gf_chkMask("Client", "Main Contact Fax")
        If gf_SetMaskAttributes(txtCliFax, Session("ClientMainFaxFrmt")) = False Then
            txtCliFax.Attributes.Add("onkeypress", "javascript:return checkPhoneFax(event)")
        End If
        Session("ClientFedIdFrmt") = gf_chkMask("Client", "FedID")
        If gf_SetMaskAttributes(txtCliFedId, Session("ClientFedIdFrmt")) = False Then
            txtCliFedId.Attributes.Add("onkeypress", "javascript:return checkPhoneFax(event)")
        End If
        Session("ClientZipFrmt") = gf_chkMask("Client", "Zip")
        If gf_SetMaskAttributes(txtCliZip, Session("ClientZipFrmt")) = False Then
            txtCliZip.Attributes.Add("onkeypress", "javascript:return checkPhoneFax(event)")
        End If

        ' Free-text fields are cleaned on blur. The ID also accepts only alphanumeric keys, and
        ' the memo uses its own cleaner.
        txtCliID.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtCliID.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txtCliCo.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtCliSt.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtStreet2.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtCliCity.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtCliState.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtCliCountry.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtOther1.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtOther2.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtCliMemo.Attributes.Add("onblur", "javascript:CleanStringMemoNotes(this)")

        txtProjCode.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtProjCode.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txtProjPhase.Attributes.Add("onblur", "javascript:CleanString(this)")
        ' Double-click passes true and blur passes false as the second argument to the URL and
        ' email validators, so the two events are handled differently by the same script.
        txtCliWeb.Attributes.Add("ondblclick", "javascript:ValidateUrl(this,true)")
        txtCliEmail.Attributes.Add("ondblclick", "javascript:validateEmail(this,true)")
        txtCliEmail.Attributes.Add("onblur", "javascript:validateEmail(this,true,false)")
        txtCliWeb.Attributes.Add("onblur", "javascript:ValidateUrl(this,false)")

        ' Keypresses in email and web fields go to scripts that can open the mail client or URL.
        ' Hovering shows a hand cursor to signal that.
        txtCliEmail.Attributes.Add("onkeypress", "javascript:return OpenDefaultEmailClient(this,event)")
        txtCliWeb.Attributes.Add("onkeypress", "javascript:return OpenURL(this,event)")
        txtCliWeb.Attributes.Add("onmouseover", "this.style.cursor='hand'")
        txtCliEmail.Attributes.Add("onmouseover", "this.style.cursor='hand'")
        txtCliWeb.Attributes.Add("onmouseout", "this.style.cursor='default'")
        txtCliEmail.Attributes.Add("onmouseout", "this.style.cursor='default'")

        ' Any text containing '[' is cleared before the lookup runs. Autocomplete is off so
        ' browser suggestions do not cover the lstMatch list, and blur hides that list.
        txtcProjectID.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItemsClient(this,event)")
        txtcProjectID.Attributes.Add("autocomplete", "off")
        txtcProjectID.Attributes.Add("onblur", "javascript:hideListboxClient('lstMatch','txtcProjectID')")
        ' Besides the shared lookup, the manager field sets skipWarning and stores 2 in
        ' hdnClientViewFocus. The default group below stores 5.
        txtcClientManager.Attributes.Add("onkeyup", "javascript:skipWarning='true';if(this.value.indexOf('[')>=0)this.value='';GetItemsClient(this,event);document.getElementById('hdnClientViewFocus').value=2;")
        txtcClientManager.Attributes.Add("autocomplete", "off")
        txtcClientManager.Attributes.Add("onblur", "javascript:hideListboxClient('lstMatch','txtcClientManager')")

        txtClientDefaultGroup.Attributes.Add("onkeyup", "javascript:skipWarning='true';if(this.value.indexOf('[')>=0)this.value='';GetItemsClient(this,event);document.getElementById('hdnClientViewFocus').value=5;")
        txtClientDefaultGroup.Attributes.Add("autocomplete", "off")
        txtClientDefaultGroup.Attributes.Add("onblur", "javascript:hideListboxClient('lstMatch','txtClientDefaultGroup')")
        ' The default-group picker always opens the list form with flts=True, unlike the two
        ' pickers below, which follow chkFilters.
        imgLstDefaultGroup.Attributes.Add("OnClick", "javascript:" & _
        "var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=10&ReqObj=0&reqtextbxName=txtClientDefaultGroup&flts=True','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');" & _
        "Nwnd.focus();")

        txtMsgOnInvoice.Attributes.Add("onblur", "javascript:CleanString(this)")


        ' The Filters checkbox sets the flts flag passed to the list form. The project picker also
        ' forwards the session SkipEmployeeControl value.
        If chkFilters.Checked = True Then
            ImgListCliProj.Attributes.Add("onclick", "javascript:" & _
            "var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=1&ReqObj=1&reqtextbxName=txtcProjectID&flts=True&SkipEmployeeControl=" & Session("giClient_SkipEmployeeControl") & "','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');" & _
            "Nwnd.focus();")
            imgListCli.Attributes.Add("onclick", "javascript:" & _
            "var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=2&ReqObj=1&reqtextbxName=txtcClientManager&flts=True','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');" & _
            "Nwnd.focus();")
        Else
            ImgListCliProj.Attributes.Add("onclick", "javascript:" & _
            "var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=1&ReqObj=1&reqtextbxName=txtcProjectID&flts=false&SkipEmployeeControl=" & Session("giClient_SkipEmployeeControl") & "','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');" & _
            "Nwnd.focus();")
            imgListCli.Attributes.Add("onclick", "javascript:" & _
            "var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=2&ReqObj=1&reqtextbxName=txtcClientManager&flts=false','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');" & _
            "Nwnd.focus();")
        End If

        ' The list icons swap to a glow image on hover and back on leave.
        ImgListCliProj.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/ListGlow.gif')")
        ImgListCliProj.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/List.gif')")
        imgListCli.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/ListGlow.gif')")
        imgListCli.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/List.gif')")

    End Sub

#End Region

#Region "Account Tab Functions"

    ''' <summary>
    ''' Account-tab settings are applied only on the first load, not on postbacks.
    ''' </summary>
    Private Sub fp_ClientAccountsLoad()
        If Not Page.IsPostBack Then
            fp_MacSettingsClientAccount()
        End If
    End Sub
    Private Sub fp_MacSettingsClientAccount()

    End Sub


#End Region


#Region " Other Procedures "

    ''' <summary>
    ''' Copies each account total label's text into a session key of the same name. An exception
    ''' stops copying at that point without any message.
    ''' </summary>
    Private Sub fp_CopySessionVariables()
        Try
            Session("lblNetLaborCost") = lblNetLaborCost.Text
            Session("lblExtraLaborCost") = lblExtraLaborCost.Text
            Session("lblTotLbrCostAmt") = lblTotLbrCostAmt.Text
            Session("lblNetLaborBillAmt") = lblNetLaborBillAmt.Text
            Session("lblExtraLaborAmt") = lblExtraLaborAmt.Text
            Session("lblTotLbrBillAmt") = lblTotLbrBillAmt.Text
            Session("lblNonReimbExpCost") = lblNonReimbExpCost.Text
            Session("lblReimbExpCost") = lblReimbExpCost.Text
            Session("lblTotExpCostAmt") = lblTotExpCostAmt.Text
            Session("lblTotalCost") = lblTotalCost.Text
            Session("lblTotExpBillAmt") = lblTotExpBillAmt.Text
            Session("lblTotAmtBillable") = lblTotAmtBillable.Text
            Session("lblTotAmtBilled") = lblTotAmtBilled.Text
            Session("lblaHours") = lblaHours.Text
            Session("lblTEHours") = lblTEHours.Text
            Session("lblTotAmtPaid") = lblTotAmtPaid.Text
            Session("lblRetainerPaid") = lblRetainerPaid.Text
            Session("lblTotalAmtOwed") = lblTotalAmtOwed.Text
            Session("lblRetainerAvail") = lblRetainerAvail.Text


        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Recalculates the client totals, then sets PanelToShow to 4 so the page comes back on that
    ''' panel. Errors are swallowed.
    ''' </summary>
    Private Sub fp_Refresh()
        Try
            fp_CalcClientTotals()
            PanelToShow.Value = 4
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' The image button and the link both route to the same refresh.
    ''' </summary>
    Private Sub btnRefresh_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnRefresh.Click
        fp_Refresh()
    End Sub
    Private Sub lnkRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkRefresh.Click
        fp_Refresh()
    End Sub


#End Region

#Region " Print "

    ''' <summary>
    ''' Prints the account tab report for the client shown.
    ''' </summary>
    Private Sub btnPrint_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnPrint.Click
        fp_PrintAccountTabReport()
    End Sub
    ''' <summary>
    ''' Passes the report file, a selection formula and print options to gp_PrintReportNET. Its
    ''' returned text decides whether to open the viewer window or alert the user.
    ''' </summary>
    Private Sub fp_PrintAccountTabReport()
        Dim wRptSection As Short
        Dim wStrProcessMsg As String = "" 'Holds the error message
        Dim pvFormula(0) As String
        Dim pvValue(0) As String
        Dim wStrPrintFormula As String = ""
        Dim wstrReportNameNoExt As String
        Dim wstrRptPath As String

        ' Section 0 is passed because this report has only details.
        wRptSection = 0 'This report  has Details only - so there are two sections Header 
        ' Single quotes are doubled so the ID stays inside the string literal. For example, ID
        ' AB'C gives ({Client.ClientID} = 'AB''C').
        wStrPrintFormula = "({Client.ClientID} = '" & Replace(txtCliID.Text.Trim, "'", "''") & "')" 'get the current Client
        Try
            'Build the report path and file name
            wstrRptPath = Session("ReportsPath") & "Client\Client Account Tab.rpt"
            wstrReportNameNoExt = System.IO.Path.GetFileNameWithoutExtension(wstrRptPath)

            'Now change the file name 
            Dim wstrTemp As String
            ' Strips spaces, brackets, commas, dashes, '&' and '+' from the report name to make a
            ' window name. "Client Account Tab" becomes "ClientAccountTab", so repeated prints
            ' target the same named window.
            wstrTemp = wstrReportNameNoExt 'Save the name
            wstrTemp = Replace(wstrTemp, " ", "")
            wstrTemp = Replace(wstrTemp, "(", "")
            wstrTemp = Replace(wstrTemp, ")", "")
            wstrTemp = Replace(wstrTemp, "-", "")
            wstrTemp = Replace(wstrTemp, ",", "")
            wstrTemp = Replace(wstrTemp, "-", "")
            wstrTemp = Replace(wstrTemp, "&", "")
            wstrTemp = Replace(wstrTemp, "+", "")

            'Cleaned up the report tool so it is easier to add params and get defaults into the process 
            Dim strDestination As String 'PV / BatchPrint /  
            Dim strPrinterName As String = "" 'if batch print or print dialog selected  
            Dim bUseDefaultPrinter As Boolean = True 'Indicates to use the default printer or print dialog 
            Dim strSelectionFormula As String = "" 'if used builds  SQL where clause 
            Dim bShowCrystalParamForm As Boolean = False 'If we need to determine which crystal reports to present to the form 
            Dim strMessageToDisplay As String = "" 'If exception onccured during print then capture the message 
            Dim bHasRecords As Boolean = False 'passed between print and processing to check if there are NO records
            Dim strReportPath As String = ""
            Dim strSummaryOrDetail As String = ""
            Dim strPanelToShow As String = ""
            Dim bShowUserIdentity As Boolean = False

            ' "PV" sends the report to the viewer page rather than to a printer.
            strDestination = "PV" 'PV / BatchPrint /  
            ' pvFormula and pvValue are one-element arrays left empty, and the selection comes
            ' from wStrPrintFormula.
            wStrProcessMsg = mdlReports.gp_PrintReportNET(strDestination, wstrRptPath, wStrPrintFormula, wRptSection, pvFormula, pvValue, strSelectionFormula, bUseDefaultPrinter, strPrinterName, bShowCrystalParamForm, Nothing, strMessageToDisplay, bHasRecords, bShowUserIdentity, strReportPath, Nothing, strSummaryOrDetail, strPanelToShow)


            ' An empty result opens Report_View.aspx. The text "False" shows nothing. Any other
            ' text is shown as an alert, encoded so quotes in the message cannot break the script
            ' literal.
            If wStrProcessMsg <> "" Then
                If wStrProcessMsg <> "False" Then
                    Page.ClientScript.RegisterClientScriptBlock(GetType(Employee_EmployeeView), "Alert Message", "<script language=Javascript> alert('" & System.Web.HttpUtility.JavaScriptStringEncode(wStrProcessMsg) & "' ); </script>")
                End If
            Else
                '2. We want to open the crystal control on a tab
                Page.ClientScript.RegisterClientScriptBlock(GetType(Employee_EmployeeView), "MyWin", "<script language=Javascript> var RptWnd=window.open('../ReportCenter/Report_View.aspx','" & wstrTemp & "','status=0,top=20,left=70,toolbar=0,height=800,scrollbars=1,resizable=1, width=900');RptWnd.focus();</script>")
            End If
        Catch ex As Exception
            ' Exceptions from building or printing the report go to gp_ExceptionHandler instead of
            ' being swallowed like the other routines here.
            gp_ExceptionHandler(ex)
        Finally

        End Try
    End Sub

#End Region


End Class
