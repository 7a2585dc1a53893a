' Code-behind for the purchase order page that switches the form between entering a new PO ("E")
' and showing an existing one ("D"), hands out new PO numbers, and fills the payment term, ship-to
' and vendor lookup sources. The mode is kept in LnkBtnViewPO.Text, whose value "Create New PO"
' means an existing PO is shown. Page_PreRender reads that text to pick which textbox holds the PO
' number. Page_PreRender runs last in each request, so it turns the Enabled state set by earlier
' handlers into Visible, and it wires every client-side popup, autocomplete and postback script.
' Popups set a hidden-field flag to 1, and the onfocus scripts added here post back when that flag
' is 1.
Imports System.Data
Imports System.Data.OleDb
Imports System.Web.UI.WebControls

Partial Class PurchaseOrder_PurchaseOrder
    Inherits System.Web.UI.Page


    ''' <summary>
    ''' Only "E" and "D" are handled; any other action leaves the form as it is. "E" clears the
    ''' header and line items for a new PO. "D" keeps the header but resets the line-item entry
    ''' fields and swaps which PO number box is shown.
    ''' </summary>
    Private Sub fp_isAddNewMode(ByVal sAction As String)
        Select Case sAction
            Case "E"

                ' The chkValidation field is reset to 0 whenever a new PO entry starts.
                chkValidation = 0
                TxtAjxVendor.Focus()

                ' This text is the mode marker that Page_PreRender compares against "Create New
                ' PO".
                LnkBtnViewPO.Text = "View Previous POs"

                lnkAttachFiles.Visible = False
                cmdLinkFile.Visible = False
                LnkBttnPOhistory.Visible = False

                TxtAjxVendor.ReadOnly = False
                TxtAjxVendor.Text = ""
                txtShipToAjx.Text = ""

                txtShipAddress.Text = ""
                ' Index 0 in cmbPaymenterm is the blank item that funFillTerms inserts ahead of
                ' the loaded terms.
                cmbPaymenterm.SelectedIndex = 0
                cmbShipTo.SelectedIndex = 0
                ' Day, month and year are separate combos, so each one is set from today's date on
                ' its own, for example 5, 3 and the current year.
                cmbDay.SelectedValue = Today.Day
                cmbMonth.SelectedValue = Today.Month
                cmbYear.SelectedValue = Today.Year
                TxtMemmo.Text = ""
                ChkIsActive.Checked = True
                imgSubmit.Visible = False
                ' These Enabled flags are turned into visibility in Page_PreRender, so a button
                ' disabled here is also hidden on the rendered page.
                CmdClone.Enabled = False
                LnkClone.Enabled = False
                cmdSubmit.Enabled = False
                lnkSubmit.Enabled = False
                cmdRI.Enabled = False
                LinkBtnRI.Enabled = False

                'Reset Line Item Fields
                GridPODetail.DataSource = ""
                ' Binding to an empty string leaves the grid with no rows, which clears any line
                ' items from a PO shown earlier.
                GridPODetail.DataBind()
                TxtPONOAjx.Visible = True
                txtProjectIDajxForPoDet.Text = ""
                txtItemIDajxForPoDet.Text = ""
                chkdServiceOrExp.Checked = False
                TxtDescription.Text = ""
                TxtLineItemMemo.Text = ""
                txtItemIDajxForPoDet.Text = ""
                txtUnits.Text = "1"
                txtrate.Text = "0"
                txtAmount.Text = ""
                ChkIsActive.Enabled = True
                ' Save and Print follow the permission values kept in Session, so a user without
                ' add rights sees no Save button on a new PO.
                cmdSave.Enabled = Session("giPurchaseOrder_AllowAddNew")
                LnkSave.Enabled = Session("giPurchaseOrder_AllowAddNew")

                cmdUpdate.Enabled = False
                lnkUpdate.Enabled = False
                cmdCancel.Enabled = False
                lnkCancel.Enabled = False
                cmdDelete.Enabled = False
                lnkDelete.Enabled = False
                cmdPrint.Enabled = Session("giPurchaseOrder_AllowPrint")
                lnkPrint.Enabled = Session("giPurchaseOrder_AllowPrint")
            Case "D"

                LnkBtnViewPO.Text = "Create New PO"

                lnkAttachFiles.Visible = True
                cmdLinkFile.Visible = True
                LnkBttnPOhistory.Visible = True

                ' In display mode the PO number comes from TxtBxAjxListPON, which is why the entry
                ' box is hidden here.
                TxtPONOAjx.Visible = False
                txtProjectIDajxForPoDet.Text = ""
                txtItemIDajxForPoDet.Text = ""
                chkdServiceOrExp.Checked = False
                TxtDescription.Text = ""
                TxtLineItemMemo.Text = ""
                txtItemIDajxForPoDet.Text = ""
                txtUnits.Text = "1"
                txtrate.Text = "0"

        End Select

    End Sub


    'purpose of this function is to generate a new number when saving
    Private Function ff_getPONum() As String
        Dim cnTemp As OleDbConnection = Session("cnGlobal")
        Dim sqlStr As String
        ' OldPNum is a field, so the number worked out here stays on the page instance after the
        ' call.
        OldPNum = gf_GetSettings(cnTemp, "LASTPONUM", " ", False, "")

        ' On the first call no last number is stored yet. The code seeds 1000, saves it as
        ' LASTPONUM and hands out 1001.
        If OldPNum Is String.Empty Then
            OldPNum = 1000

            '' CODE TO INSERT OLD NUMBER INTO THE GLOBAL TABLE
            cnTemp = Session("cnGlobal")
            gf_WriteSettings(cnTemp, "LASTPONUM", OldPNum, False, "")

            OldPNum = OldPNum + 1
        Else

            ' When a stored value exists, the next candidate is that value plus one; for example,
            ' a LASTPONUM of 1005 gives 1006.
            OldPNum = CInt(OldPNum) + 1

        End If

        ''To make sure that the number is unique
        Do
            ''Sets The SQL Statement
            sqlStr = "Select Count(*) from PurchaseOrder where PONumber='" & OldPNum.ToString() & "'"
            ' Each pass counts the purchase orders that already use the candidate number. The loop
            ' keeps going up by one until the count comes back "0" or empty. For example, with
            ' LASTPONUM 1005 and POs 1006 and 1007 already on file, the result is 1008.
            Dim strCount As Object = gf_ExecuteQueryScalar(sqlStr, Session("cnGlobal"))

            ''Decides whether to exit the loop or not
            If Not strCount.ToString = "" And Not strCount.ToString = "0" Then
                OldPNum = CInt(OldPNum) + 1
            Else
                Exit Do
            End If

        Loop

        ff_getPONum = OldPNum

    End Function


    ''' <summary>
    ''' First URL-encodes the value so it fits in a query string; for example, "PO 1&amp;2" becomes
    ''' "PO+1%262". Then it escapes the result for JavaScript, so quotes or backslashes cannot end
    ''' the single-quoted literal inside the onclick script.
    ''' </summary>
    Private Shared Function fs_JsUrlValue(ByVal sValue As String) As String
        Return System.Web.HttpUtility.JavaScriptStringEncode(System.Web.HttpUtility.UrlEncode(sValue))
    End Function

    ''' <summary>
    ''' The ship-to choices are fixed rows with values 0 to 3. Their labels come from the custom
    ''' names kept in Session. Page_PreRender relies on this order: 0 client, 1 vendor, 2 project, 3
    ''' custom address.
    ''' </summary>
    Private Sub fp_fillCombos()

        Dim arr(3) As String
        Dim cmbShipToTable As New DataTable
        cmbShipToTable.Columns.Add("ShipTo", System.Type.GetType("System.String"))
        cmbShipToTable.Columns.Add("Val", System.Type.GetType("System.Int16"))

        Dim Newrow As DataRow

        Newrow = cmbShipToTable.NewRow
        Newrow("Val") = 0
        Newrow("ShipTo") = Session("Client_CustomLabel") & " Address"
        cmbShipToTable.Rows.Add(Newrow)
        Newrow = cmbShipToTable.NewRow
        Newrow("Val") = 1
        Newrow("ShipTo") = Session("ClientCon_CustomLabel") & " Address"
        cmbShipToTable.Rows.Add(Newrow)
        Newrow = cmbShipToTable.NewRow
        Newrow("Val") = 2
        Newrow("ShipTo") = Session("gs_Project_CusLabels_0") & " Address"
        cmbShipToTable.Rows.Add(Newrow)
        Newrow = cmbShipToTable.NewRow
        Newrow("Val") = 3
        Newrow("ShipTo") = "Custom Address"
        cmbShipToTable.Rows.Add(Newrow)

        cmbShipTo.DataValueField = "Val"
        cmbShipTo.DataSource = cmbShipToTable
        cmbShipTo.DataBind()

    End Sub
    ''' <summary>
    ''' Wires client-side number filtering and amount calculation on the line-item fields. Units,
    ''' rate and amount recalculate when the user leaves the field, and rate and amount pass their
    ''' own name to calcAmount.
    ''' </summary>
    Public Sub fp_attribs()
        txtUnits.Attributes.Add("onkeypress", "javascript:return NumericOnly(event);")
        txtrate.Attributes.Add("onkeypress", "javascript:return NumericOnly(event)")
        txtUnits.Attributes.Add("onblur", "javascript:CheckOverFlow(this);calcAmount();")
        txtrate.Attributes.Add("onblur", "javascript:CheckOverFlow(this);calcAmount('txtrate');")
        txtrate.Attributes.Add("onkeydown", "javascript:catchTab(event)")
        txtAmount.Attributes.Add("onkeypress", "javascript:return NumericOnly(event);")
        ' Adding an attribute key a second time replaces the earlier value. So txtAmount ends with
        ' the handler without a semicolon on keypress and calcAmount('txtAmount') on blur.
        txtAmount.Attributes.Add("onkeypress", "javascript:return NumericOnly(event)")
        txtAmount.Attributes.Add("onblur", "javascript:calcAmount();")
        txtAmount.Attributes.Add("onblur", "javascript:calcAmount('txtAmount');")
        ' Opens the PO list popup and sets HiddnDoPostBkPONO to 1. Page_PreRender's onfocus script
        ' on TxtBxAjxListPON then posts back when focus comes back after a pick.
        ImgListPONOS.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=20&ReqObj=0&reqtextbxName=TxtBxAjxListPON&flts=false','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();document.getElementById('HiddnDoPostBkPONO').value=1;")
        ' A single click posts back only when "Close List" is selected, while a double click posts
        ' back whichever report type is chosen.
        lstReporttypes.Attributes.Add("onClick", "if (document.getElementById('lstReporttypes').value=='Close List'){__doPostBack('lstReporttypes',this.value);}")
        lstReporttypes.Attributes.Add("ondblclick", "__doPostBack('lstReporttypes',this.value);")
    End Sub

    '' For Terms Filters
    Function funFillTerms() As Boolean
        Dim dap As OleDbDataAdapter
        Dim blnReturn = True
        Dim newRow As DataRow
        Dim dst As New DataTable
        Try
            Dim strQry As String

            Try
                strQry = "SELECT TermID, Name, GraceDays FROM TermsTable;"

                dap = New OleDbDataAdapter(strQry, CType(Session("cnGlobal"), OleDbConnection))


                ' Clearing the rows lets a refill replace the terms instead of adding to them.
                If Not dst Is Nothing Then dst.Rows.Clear()
                dap.Fill(dst)

                newRow = dst.NewRow
                newRow("TermID") = Guid.NewGuid

                With cmbPaymenterm
                    .DataTextField = "Name"
                    .DataValueField = "TermID"
                    .DataSource = Nothing
                    .DataSource = dst
                    .DataBind()
                    .Enabled = True
                End With
                ' Inserting the blank item after binding puts it at index 0, which is the "no
                ' term" choice that fp_isAddNewMode selects.
                cmbPaymenterm.Items.Insert(0, "")

            Catch ex As Exception
                blnReturn = False

            End Try
        Finally
            dap.Dispose()
        End Try
        Return blnReturn
    End Function


    ''' <summary>
    ''' Builds the vendor autocomplete source and stores it in Session("VendorIDsTableAjax"). The
    ''' TxtAjxVendor onkeyup script added in Page_PreRender passes that same session key to
    ''' GetItems. Any error is swallowed, so Session keeps whatever table it held before.
    ''' </summary>
    Private Sub fp_FillAjaxControls()

        Try
            Dim tempQry As String
            If UCase(Session("gs_DataProvider")) = "SQL" Then

                ' SQL-Way of Concatenating Strings without Place-holders char (Not used for Oracle OR MS Access).
                tempQry = "SELECT EmployeeID + ' |. ' + coalesce(EmpFName,'') + ' |. '  + coalesce(EmpLName,'') as ID"

            Else
                ' Non-SQL providers join the text with & and double-quoted literals. Each row
                ' becomes "ID |. First |. Last", the same shape as the SQL branch.
                tempQry = "SELECT EmployeeID & "" |. "" & EmpFName & "" |. ""  & EmpLName as ID"

            End If

            ' Only rows with IsSub = -1 and a Status that is empty or 'Active' are offered as
            ' vendors.
            tempQry &= " FROM Employee WHERE ( IsSub = -1 AND (Status IS NULL OR Status='Active')) "

            '' for vendor filter
            Dim strFilteredVendorSet As String
            strFilteredVendorSet = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "EMP_FILTERS", "", True, UCase(Session("gs_UserID")))

            If chkFilters.Checked = True Then
                ' The per-user EMP_FILTERS setting is inserted as a ready-made IN list, and only
                ' while the filter checkbox is ticked. An empty setting leaves the vendor list
                ' unfiltered.
                If strFilteredVendorSet <> "" Then tempQry &= " AND EmployeeID IN (" & strFilteredVendorSet & ") "
            End If
            tempQry &= " ORDER BY EmployeeID;"

            Dim tblTemp As DataTable = gf_GetDataTable(CType(Session("CnGlobal"), OleDbConnection), tempQry, 1, 10, 1000, True)
            Session("VendorIDsTableAjax") = tblTemp


        Catch ex As Exception

        Finally


        End Try

    End Sub

    ''' <summary>
    ''' Runs after all postback handlers, so the scripts and visibility it sets match the final
    ''' state of the request. The Hidden2, Hidden3 and HiddencDoPostBackActivity flags are set by
    ''' the popups wired here and read by the onfocus scripts further down.
    ''' </summary>
    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        If TxtBxAjxListPON.Visible = True Then
            TxtBxAjxListPON.Attributes.Add("onfocus", "if(document.getElementById('HiddnDoPostBkPONO').value==1) __doPostBack('TxtBxAjxListPON','');")
            ImgListPONOS.Visible = True
        Else
            ImgListPONOS.Visible = False
        End If

        TxtAjxVendor.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'VendorIDsTableAjax',true)")
        TxtAjxVendor.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','TxtAjxVendor')")
        TxtAjxVendor.Attributes.Add("autocomplete", "off")

        If Session("SetShipToAddrs_AjxAttribs") = True Then
            fp_SetAjaxAttributes()
        End If

        If chkFilters.Checked Then

            ' The ship-to index decides which list the address popup opens and which filter panel
            ' shows. Client uses txtBx=5, vendor uses txtBx=12, and project uses txtBx=1 with
            ' ReqObj=1. Custom address (3) adds no popup script.
            Select Case cmbShipTo.SelectedIndex
                Case 0 'Client
                    ImgListShipToAddress.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=5&ReqObj=0&reqtextbxName=txtShipToAjx&flts=True&SkipEmployeeControl=" & Session("giPO_SkipEmployeeControl") & "','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();document.getElementById('Hidden3').value=1;")
                    FilterClient.Visible = True
                    FilterProjAddrs.Visible = False
                Case 1 ' Vendor
                    ImgListShipToAddress.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=12&ReqObj=0&reqtextbxName=txtShipToAjx&flts=True&SkipEmployeeControl=" & Session("giPO_SkipEmployeeControl") & "','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();document.getElementById('Hidden3').value=1;")
                    FilterClient.Visible = False
                    FilterProjAddrs.Visible = False
                Case 2 'Project
                    FilterClient.Visible = False
                    FilterProjAddrs.Visible = True
                    ImgListShipToAddress.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=1&ReqObj=1&reqtextbxName=txtShipToAjx&flts=True&SkipEmployeeControl=" & Session("giPO_SkipEmployeeControl") & "','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();document.getElementById('Hidden3').value=1;")
                Case 3
                    FilterClient.Visible = False
                    FilterProjAddrs.Visible = False
            End Select

            ImgListItemForPoDet.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=19&ReqObj=0&reqtextbxName=txtItemIDajxForPoDet&flts=True&SkipEmployeeControl=" & Session("giPO_SkipEmployeeControl") & "','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();document.getElementById('HiddencDoPostBackActivity').value=1;")
            imgListVendorID.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=1&ReqObj=2&reqtextbxName=TxtAjxVendor&EmpMNGR=True&status=1&CRul=False&flts=True','List_Form','status=1,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();document.getElementById('Hidden2').value=1")

        Else

            ' This branch is the same as the filtered one above, except that each popup URL passes
            ' flts=False.
            Select Case cmbShipTo.SelectedIndex
                Case 0 'Client
                    ImgListShipToAddress.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=5&ReqObj=0&reqtextbxName=txtShipToAjx&flts=False&SkipEmployeeControl=" & Session("giPO_SkipEmployeeControl") & "','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();document.getElementById('Hidden3').value=1;")
                    FilterClient.Visible = True
                    FilterProjAddrs.Visible = False
                Case 1 ' Vendor
                    ImgListShipToAddress.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=12&ReqObj=0&reqtextbxName=txtShipToAjx&flts=False&SkipEmployeeControl=" & Session("giPO_SkipEmployeeControl") & "','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();document.getElementById('Hidden3').value=1;")
                    FilterClient.Visible = False
                    FilterProjAddrs.Visible = False
                Case 2 'Project
                    ImgListShipToAddress.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=1&ReqObj=1&reqtextbxName=txtShipToAjx&flts=False&SkipEmployeeControl=" & Session("giPO_SkipEmployeeControl") & "','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();document.getElementById('Hidden3').value=1;")
                    FilterClient.Visible = False
                    FilterProjAddrs.Visible = True
                Case 3
                    FilterClient.Visible = False
                    FilterProjAddrs.Visible = False
            End Select

            ImgListItemForPoDet.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=19&ReqObj=0&reqtextbxName=txtItemIDajxForPoDet&flts=false&SkipEmployeeControl=" & Session("giPO_SkipEmployeeControl") & "','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();document.getElementById('HiddencDoPostBackActivity').value=1;")
            imgListVendorID.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=1&ReqObj=2&reqtextbxName=TxtAjxVendor&EmpMNGR=True&status=1&CRul=False&flts=false','List_Form','status=1,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();document.getElementById('Hidden2').value=1")

        End If

        ' Each onfocus posts back only when its popup flag is 1, so the server can load the value
        ' the popup wrote into the textbox.
        txtItemIDajxForPoDet.Attributes.Add("onfocus", "if(document.getElementById('HiddencDoPostBackActivity').value==1) __doPostBack('txtItemIDajxForPoDet','');")
        txtShipToAjx.Attributes.Add("onfocus", "if(document.getElementById('Hidden3').value==1) __doPostBack('txtShipToAjx','');")
        txtProjectIDajxForPoDet.Attributes.Add("onfocus", "if(document.getElementById('HiddencDoPostBackProject').value==1) __doPostBack('txtProjectIDajxForPoDet','');")

        txtItemIDajxForPoDet.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'ActivityExpenseTableAjx',true)")
        txtItemIDajxForPoDet.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtItemIDajxForPoDet')")
        txtItemIDajxForPoDet.Attributes.Add("autocomplete", "off")
        'For AutoComplete Text Box
        txtProjectIDajxForPoDet.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'cProjectTableAjaxForPoDetails',true)")
        txtProjectIDajxForPoDet.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtProjectIDajxForPoDet')")
        txtProjectIDajxForPoDet.Attributes.Add("autocomplete", "off")

        ' The blur call names TxtBxAjxPON rather than this box's ID; that string is passed to
        ' hideListbox as it stands.
        TxtBxAjxListPON.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'POIDTableAjax',true)")
        TxtBxAjxListPON.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','TxtBxAjxPON')")
        TxtBxAjxListPON.Attributes.Add("autocomplete", "off")
        TxtAjxVendor.Attributes.Add("onfocus", "if( document.getElementById('Hidden2').value==1) __doPostBack('TxtAjxVendor','');")

        'Clone functionality
        CmdClone.Attributes.Remove("onclick")
        LnkClone.Attributes.Remove("href")
        If CmdClone.Enabled Then
            ' The PO to clone comes from the display-mode box when the link text says "Create New
            ' PO", and from the entry box otherwise. The button's script ends with return false,
            ' so clicking it opens the popup without posting back. The link's script has no such
            ' return.
            CmdClone.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../PurchaseOrder/POClone.aspx?PONumberToBeCloned=" & fs_JsUrlValue(Convert.ToString(IIf(LnkBtnViewPO.Text = "Create New PO", TxtBxAjxListPON.Text, TxtPONOAjx.Text))) & "','POClone','status=0,top=300,left=250,toolbar=0,height=470,scrollbars=0,resizable=0, width=450'); Nwnd.focus();return false;")
            LnkClone.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../PurchaseOrder/POClone.aspx?PONumberToBeCloned=" & fs_JsUrlValue(Convert.ToString(IIf(LnkBtnViewPO.Text = "Create New PO", TxtBxAjxListPON.Text, TxtPONOAjx.Text))) & "','POClone','status=0,top=300,left=250,toolbar=0,height=470,scrollbars=0,resizable=0, width=450'); Nwnd.focus();")
        Else
            CmdClone.Attributes.Remove("onclick")
            LnkClone.Attributes.Remove("href")
        End If

        If ChkIsActive.Checked = True Then
            ' Runs only for active POs; an inactive PO gets no inactivation scripts.
            fp_AttributesForInactivatingPO()
        End If

        'Remove onclick attributes
        cmdDelete.Attributes.Remove("onclick")
        lnkDelete.Attributes.Remove("onclick")

        'Workflow attributes

        Dim sPoNumber As String = IIf(LnkBtnViewPO.Text = "Create New PO", TxtBxAjxListPON.Text, TxtPONOAjx.Text)

        If ViewState("giPO_AllowViewHistory") = True Then
            ' The show-all flag is written from the Boolean True, so the URL carries "True". The
            ' permission is read from ViewState, so it has to be stored there earlier in the
            ' page's life.
            LnkBttnPOhistory.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../PurchaseOrder/POTransHistory.aspx?ParamPONumber=" & fs_JsUrlValue(sPoNumber) & " &ParamchkShowAll=" & True & "','ReceiveItems','status=0,top=200,left=50,toolbar=0,width=930,height=500,scrollbars=1,resizable=0');Nwnd.focus();")
        Else
            LnkBttnPOhistory.ToolTip = "Cannot view history due to Security Setting,please contact system administrator."
            LnkBttnPOhistory.Attributes.Remove("onclick")
        End If

        ' Appending "" makes a missing ViewState entry count as empty. The stored ID is cleared
        ' after use, so a later render without a newly set guidPOID removes the workflow scripts.
        If ViewState("guidPOID") & "" <> "" Then
            lnkWorkFlow.Attributes.Add("href", "javascript:var Nwnd= window.open('../Workflow/frmWorkflow.aspx?pFromScreen=fromTEScreen&pTEID=" & ViewState("guidPOID") & "','Workflow','status=0,top=200,left=50,toolbar=0,width=955,height=740,scrollbars=1,resizable=0');Nwnd.focus();")
            cmdWorkFlow.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../Workflow/frmWorkflow.aspx?pFromScreen=fromTEScreen&pTEID=" & ViewState("guidPOID") & "','Workflow','status=0,top=200,left=50,toolbar=0,width=955,height=740,scrollbars=1,resizable=0');Nwnd.focus();")
            ViewState("guidPOID") = ""
        Else
            lnkWorkFlow.Attributes.Remove("href")
            cmdWorkFlow.Attributes.Remove("onclick")
        End If

        'Change Visible Property instead of LinkButton.Enable
        cmdSave.Visible = cmdSave.Enabled
        ' Each link follows its command button's Enabled flag. lnkDelete is the one exception and
        ' follows its own flag.
        LnkSave.Visible = cmdSave.Enabled
        cmdUpdate.Visible = cmdUpdate.Enabled
        lnkUpdate.Visible = cmdUpdate.Enabled
        cmdRI.Visible = cmdRI.Enabled
        LinkBtnRI.Visible = cmdRI.Enabled
        cmdSubmit.Visible = cmdSubmit.Enabled
        lnkSubmit.Visible = cmdSubmit.Enabled
        cmdDelete.Visible = cmdDelete.Enabled
        lnkDelete.Visible = lnkDelete.Enabled
        CmdClone.Visible = CmdClone.Enabled
        LnkClone.Visible = CmdClone.Enabled
        cmdCancel.Visible = cmdCancel.Enabled
        lnkCancel.Visible = cmdCancel.Enabled
        ' The grid's inline display style is the signal that PO details are on screen. When it is
        ' anything other than "block", the action buttons and Print are hidden whatever their
        ' Enabled flags say.
        If GridPODetail.Style.Item("display").ToString.ToLower <> "block" Then
            cmdRI.Visible = False
            LinkBtnRI.Visible = False
            cmdSubmit.Visible = False
            lnkSubmit.Visible = False
            cmdCancel.Visible = False
            lnkCancel.Visible = False
            CmdClone.Visible = False
            LnkClone.Visible = False
            cmdDelete.Visible = False
            lnkDelete.Visible = False
            cmdPrint.Visible = False
            lnkPrint.Visible = False
        Else
            cmdPrint.Visible = True
            lnkPrint.Visible = True
        End If
        ' The report type list is only useful together with Print, so it is hidden whenever Print
        ' is hidden.
        If cmdPrint.Visible = False Then
            lstReporttypes.Visible = False
        End If
    End Sub

End Class
