' Runs the server side of the invoice review page. Page_Load first checks the session. On a first
' request, or when the session-expired flag is "True", it loads settings, pre-sets the filters,
' may retrieve invoices and formats the grid. On an ordinary postback it only rebuilds the posted
' pick lists and the late-fee labels. On every request that passes the session check, it then
' rebuilds the list pop-up scripts, applies the column-chooser settings and runs
' fp_ImplementSecurity, so button state follows the current session permission flags. The toolbar
' and grid handlers reuse fp_RetrieveInvoices, the session DataTable "dtIR" and the shared
' column-fill and color-code helpers.
#Region "Namespaces"
Imports System.IO
#End Region
Partial Public Class InvReview
    Inherits System.Web.UI.Page

#Region "Security"

    'Implement Page Level Security
    Private Sub fp_ImplementSecurity()

        ' Without update permission, every update-type button and link is disabled. The statements
        ' after this If still override some of them: the late-fee link and the mark-printed pair
        ' get their final state below.
        If Session("AllowUpdate_IR") = False Then
            cmdUpdateInvNo.Enabled = False
            lnkUpdateInvNo.Enabled = False
            cmdMarkPrinted.Enabled = False
            lnkMarkPrinted.Enabled = False
            cmdMemo.Enabled = False
            lnkMemo.Enabled = False
            cmdReverse.Enabled = False
            lnkReverse.Enabled = False
            lnkCalLateFee.Enabled = False
        Else
            ' With update permission, each image button and its matching link take the same
            ' session flag, so the pair is always enabled or disabled together.
            cmdUpdateInvNo.Enabled = Session("AllowChangeInvNum_IR")
            lnkUpdateInvNo.Enabled = Session("AllowChangeInvNum_IR")
            cmdMarkPrinted.Enabled = Session("AllowToBill_BR")
            lnkMarkPrinted.Enabled = Session("AllowToBill_BR")
            cmdMemo.Enabled = Session("AllowEditMemo_IR")
            lnkMemo.Enabled = Session("AllowEditMemo_IR")
            cmdReverse.Enabled = Session("AllowtoReverseInvs_IR")
            lnkReverse.Enabled = Session("AllowtoReverseInvs_IR")
        End If

        ' These assignments run in both branches, so lnkCalLateFee ends up depending only on
        ' AllowCreateLateFeeInvoices_IR, whatever was set above.
        cmdPrint.Enabled = Session("AllowtoPrintPrevInvs_IR")
        lnkPrint.Enabled = Session("AllowtoPrintPrevInvs_IR")
        lnkCalLateFee.Enabled = Session("AllowCreateLateFeeInvoices_IR")
        ' Mark-printed ends up enabled only when both AllowToBill_BR and AllowToPostInvoices_IR
        ' are true. For example, AllowUpdate_IR False, AllowToBill_BR True and
        ' AllowToPostInvoices_IR True still enables it.
        If Session("AllowToBill_BR") Then
            lnkMarkPrinted.Enabled = Session("AllowToPostInvoices_IR")
            cmdMarkPrinted.Enabled = Session("AllowToPostInvoices_IR")
        Else
            lnkMarkPrinted.Enabled = False
            cmdMarkPrinted.Enabled = False
        End If
        ' Approve is set outside the update check, so it depends only on AllowApprove_IR.
        cmdApprove.Enabled = Session("AllowApprove_IR")
        lnkApprove.Enabled = Session("AllowApprove_IR")
    End Sub

#End Region

#Region "Form Events"

    ''' <summary>
    ''' Order matters here. The session check can end the response, initialization depends on the
    ''' postback and expired-session state, and security runs last so it overrides any Enabled
    ''' values set earlier in this handler.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        'Handle "Session Time Out" error - commom code for all pages in util file
        gp_HandleSessionTimeout(ViewState)
        ' A mismatch between the stored ID and the current SessionID writes the expiry message.
        ' Response.End then stops the request, so nothing below runs.
        If Session("ID") <> Session.SessionID Then
            MyBase.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If
        gp_AddGlobalClientVar(Page)
        ' Full initialization runs on the first request and also when the session-expired flag
        ' holds the string "True". The later checks compare against "False", so a value that is
        ' neither string skips those inner blocks.
        If Not Page.IsPostBack Or Session("SessionExpired") = "True" Then
            gp_FillNumofGridRowsDropdown(ddRows)
            'Get Security for list
            fp_GetIRSecurity(Session("gs_UserID").ToString)
            ' Company label, return URL, draft flag, date pattern, help link and button hover
            ' images are set only while the session is marked not expired.
            If Session("SessionExpired") = "False" Then
                lblCompany.Text = Session("gs_CoName")
                Session("ReturnURL") = "Billing/InvReview.aspx"
                Session("IsDraft") = False
                ' The culture's short date pattern is lower-cased and the year shortened. For
                ' example, "M/d/yyyy" becomes "m/d/yyyy" and then "m/d/yy".
                currentDateString.Value = System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.ToLower
                ' The ToLower works on the local client system, but yyyy can also appear as 'YYYY'.
                ' We don't need to include the time portion of the date.
                currentDateString.Value = currentDateString.Value.Replace("yyyy", "yy")
                lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/invoice_review.htm',false)")
                lstproj.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/ListGlow.gif')")
                lstproj.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/List.gif')")
                lstemp.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/ListGlow.gif')")
                lstemp.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/List.gif')")
                lstclient.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/ListGlow.gif')")
                lstclient.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/List.gif')")
                ' A truthy FRMINVREV_VOIDINVOICES setting (default "0") relabels Reverse as Void
                ' and shows the show-void checkbox. The confirm text below picks up whichever
                ' wording was chosen.
                If gf_GetSettings(CType(Session("cnGlobal"), System.Data.OleDb.OleDbConnection), "FRMINVREV_VOIDINVOICES", "0", False, "") Then
                    lnkReverse.Text = "Void"
                    lnkReverse.ToolTip = "Void Selected Invoice"
                    cmdReverse.ToolTip = "Void Selected Invoice"
                    chkShowVoidInvoices.Visible = True
                Else
                    'Visible is Set FALSE in the aspx page to avoid flickering effect in Slow connection
                    chkShowVoidInvoices.Visible = False
                End If
                ' The confirm prompt is attached only if cmdReverse is enabled at this point,
                ' which is before fp_ImplementSecurity runs at the end of this handler.
                If cmdReverse.Enabled Then
                    cmdReverse.Attributes.Add("onclick", "javascript:return confirm('Do you want to " + lnkReverse.Text + " the selected invoice(s)?');")
                End If
                If cmdReverse.Enabled Then
                    lnkReverse.Attributes.Add("onclick", "javascript:return confirm('Do you want to " + lnkReverse.Text + " the selected invoice(s)?');")
                End If
            End If
            ' Sorting is reset to an empty field and descending order on each full initialization.
            Session("IR_LastSortField") = ""
            Session("IR_LastSortOrder") = "DESC"
            ' Sizes, grid table, settings and the last user info load before the ShowSubmitted
            ' pre-set below, so the pre-set filter values are the ones in place when invoices are
            ' retrieved.
            fp_SetControlSizes()
            fp_CreateGridTable()
            fp_GetOtherSettings()
            fp_GetIRSettings()
            fp_GetLastUserInfo()
            If Session("SessionExpired") = "False" Then
                fp_ToggleDraftInv()
                ' Page size comes from the rows dropdown that gp_FillNumofGridRowsDropdown filled
                ' above, and CInt needs its value to be numeric.
                gridIR.PageSize = CInt(ddRows.SelectedValue)
                ' If we are coming from the CE_Billing page after a separate batch, then the screen must be pre-set with
                ' the custom selection for the batch and the invoice we want.  We will handle this in two parts here.
                ' First we set the filter values in the inputs.  Then after we RetreiveInvoices, we check for the ShowSubmittedInvNum
                ' presence again to scroll to the one we want in the middle or top of the page.
                If Session("ShowSubmitted") = True Then
                    ' The query-string invoice number replaces the session value only when present
                    ' and non-empty; otherwise any earlier session value is kept.
                    If Request.QueryString("ShowSubmittedInvNum") IsNot Nothing AndAlso Request.QueryString("ShowSubmittedInvNum") <> "" Then
                        Session("ShowSubmittedInvNum") = Request.QueryString("ShowSubmittedInvNum")
                    End If
                    If Session("ShowDraftOnly") = True Then 'draft invoices
                        If Session("ShowDraftOnly") = True Then
                            chkDraftInv.Checked = True
                            txtInvNo.Text = Session("ShowSubmittedInvNum")
                        End If
                    ElseIf (Session("ShowSubmittedInvNum") & "").ToString.Length > 0 Then
                        chkInv.Checked = True
                        txtInvNo.Text = Session("ShowSubmittedInvNum")
                        ' An invoice number containing "LF-" also ticks the late-fee filter.
                        If Session("ShowSubmittedInvNum").ToString.Contains("LF-") Then
                            chkShowLateFeeInv.Checked = True
                        End If
                        If Session("ShowDraftOnly") = True Then
                            chkDraftInv.Checked = True
                        End If
                    End If
                    ' Stores a filter clause text comparing ApprovedBy with the current user ID.
                    Session("ApprovedBy") = " (ApprovedBy='" & Session("gs_UserID") & "') "
                    ' ShowDraftOnly is reset so the draft pre-set applies only to this one load.
                    Session("ShowDraftOnly") = False
                End If
            End If
            gp_GetDefaultInvoiceNames()
            'Get Refresh only if a filter button is checked
            If (chkInv.Checked Or chkProj.Checked Or chkClient.Checked) Then
                ' Invoices are queried on first load only when the invoice, project or client
                ' filter is checked; otherwise the grid stays empty until a refresh.
                fp_RetrieveInvoices(False)
            End If
            fp_GetCustomLabels()
            fp_ImplementCustomLabels()
            ' Column fill and color coding run after retrieval so they act on the rows just bound.
            fp_FillInvNoGridColumn()
            fp_ApplyColorCode()
            ' Each search box sends its key presses to GetItemsIR with the id of the suggestion
            ' list it fills. Those lists start hidden just below.
            txtProj.Attributes.Add("onkeyup", "javascript:GetItemsIR(this,'lstMatch',event)")
            txtPM.Attributes.Add("onkeyup", "javascript:GetItemsIR(this,'lbPM',event)")
            txtClient.Attributes.Add("onkeyup", "javascript:GetItemsIR(this,'lbClient',event)")
            txtInvNo.Attributes.Add("onkeyup", "javascript:GetItemsIR(this,'lbInvNo',event)")
            txtPG.Attributes.Add("onkeyup", "javascript:GetItemsIR(this,'lbPG',event)")
            txtCG.Attributes.Add("onkeyup", "javascript:GetItemsIR(this,'lbCG',event)")
            If Session("SessionExpired") = "False" Then
                ' The late-fee date defaults to today's short date only for a non-expired session.
                txtLateFeeDate.Text = Date.Now.ToShortDateString
            End If
            lbPM.Style("visibility") = "hidden"
            lbCG.Style("visibility") = "hidden"
            lbPG.Style("visibility") = "hidden"
            lbInvNo.Style("visibility") = "hidden"
            lstMatch.Style("visibility") = "hidden"
            lbClient.Style("visibility") = "hidden"
            ' Columns 11 through 16 start hidden on initial load. The column-chooser settings are
            ' applied afterward on every request.
            gridIR.Columns(11).Visible = False
            gridIR.Columns(12).Visible = False
            gridIR.Columns(13).Visible = False
            gridIR.Columns(14).Visible = False
            gridIR.Columns(15).Visible = False
            gridIR.Columns(16).Visible = False
            'Alert message box if there is any saved message
            gp_MessageAlert(0, Page, False)

            ' After a session expiry the postback state still has to be restored, so this repeats
            ' the list rebuild and label substitution from the postback branch.
            If Session("SessionExpired") = "True" Then

                fp_keepListsAlive("lstMatch")
                fp_keepListsAlive("lbPM")
                fp_keepListsAlive("lbClient")
                fp_keepListsAlive("lbInvNo")

                '"Custom Label Project for Late Fee" set display of Late Fee based on custom label value stored in viestate. 
                lblLateFeeUpTo.Text = lblLateFeeUpTo.Text.Replace("Late Fee", ViewState("Company_CL_LateFee"))
                lnkCalLateFee.Text = lnkCalLateFee.Text.Replace("Late Fee", ViewState("Company_CL_LateFee"))
                lnkCalLateFee.ToolTip = lnkCalLateFee.ToolTip.Replace("Late Fee", ViewState("Company_CL_LateFee"))
                chkShowLateFeeInv.Text = chkShowLateFeeInv.Text.Replace("Late Fee", ViewState("Company_CL_LateFee"))
            End If
        Else
            ' On ordinary postbacks the filter list boxes are rebuilt from posted data before any
            ' event handler reads them.
            fp_keepListsAlive("lstMatch")
            fp_keepListsAlive("lbPM")
            fp_keepListsAlive("lbClient")
            fp_keepListsAlive("lbInvNo")
            '"Custom Label Project for Late Fee" set display of Late Fee based on custom label value stored in viestate. 
            lblLateFeeUpTo.Text = lblLateFeeUpTo.Text.Replace("Late Fee", ViewState("Company_CL_LateFee"))
            lnkCalLateFee.Text = lnkCalLateFee.Text.Replace("Late Fee", ViewState("Company_CL_LateFee"))
            lnkCalLateFee.ToolTip = lnkCalLateFee.ToolTip.Replace("Late Fee", ViewState("Company_CL_LateFee"))
            chkShowLateFeeInv.Text = chkShowLateFeeInv.Text.Replace("Late Fee", ViewState("Company_CL_LateFee"))
            ' Set to 1 only in the postback branch.
            Hdn_postback.Value = 1
        End If

        'Get lists
        lstemp.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=1&ReqObj=0&CRul=True&reqtextbxName=txtPM&flts=" & chkFilters.Checked & "','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0')")
        lstproj.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=1&ReqObj=1&CRul=True&reqtextbxName=txtProj&flts=" & chkFilters.Checked & _
        "&SkipEmployeeControl=" & Session("giIR_SkipEmployeeControl") & "','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0')")
        lstclient.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=5&ReqObj=&CRul=True&reqtextbxName=txtClient&flts=" & chkFilters.Checked & _
        "&SkipEmployeeControl=" & Session("giIR_SkipEmployeeControl") & "','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0')")

        'Show/Hide colomns based on settings
        gp_SetColumnChooserSettings(gridIR, Session, "IR")

        'implement page level security
        fp_ImplementSecurity()

        ' When change parameters are waiting in the session, fp_change runs once and the value is
        ' cleared, so it does not run again on the next request.
        If (Session("InvChangeParameters") <> "") Or (NOT IsNothing(Session("InvChangeParameters"))) Then
            fp_change()
            Session("InvChangeParameters") = Nothing
        End If

        ' Cleared at the end of every load, so this value never carries over from one request to
        ' the next.
        ViewState("IR_SelectionFormulaMultipeInv") = ""

    End Sub

    ''' <summary>
    ''' Rebuilds one filter list box, chosen by lstName, with every entry selected. Only pieces
    ''' containing the " |. " separator are kept, except for lbInvNo, which keeps every posted
    ''' piece.
    ''' </summary>
    Private Sub fp_keepListsAlive(ByVal lstName As String)
        Select Case lstName
            Case "lstMatch"
                ' For some reason, all of a sudden, any selected projects are not in the control posted to the server any longer.  We picked up 
                ' the current text, and added a 4-length text separator in the pick-list loop as a fix.
                If chkProj.Checked And txtProj.Text.Trim <> "" And InStr(txtProj.Text.Trim, "Items Selected") < 1 Then
                    getProjectIds = Split(txtProj.Text.Trim & " |. ", ",")
                    lstMatch.Items.Clear()
                    If getProjectIds.Length > 0 Then
                        For i As Integer = 0 To getProjectIds.Length - 1
                            ' Pieces without the " |. " separator are discarded.
                            If InStr(getProjectIds(i), " |. ") > 0 Then
                                lstMatch.Items.Add(getProjectIds(i))
                            End If

                        Next

                        ' Every rebuilt item is selected so the whole list counts as the chosen
                        ' filter.
                        For i As Integer = 0 To lstMatch.Items.Count - 1
                            lstMatch.Items(i).Selected = True
                        Next
                    End If
                Else
                    ' Otherwise the list is rebuilt from the posted form value, where several
                    ' selected values arrive joined by commas. Without a posted value the list is
                    ' left untouched.
                    If Not Request.Form(lstName) Is Nothing Then
                        getProjectIds = Split(Request.Form(lstName), ",")
                        lstMatch.Items.Clear()
                        If getProjectIds.Length > 0 Then

                            For i As Integer = 0 To getProjectIds.Length - 1
                                If InStr(getProjectIds(i), " |. ") > 0 Then
                                    lstMatch.Items.Add(getProjectIds(i))
                                End If
                            Next

                            For i As Integer = 0 To lstMatch.Items.Count - 1
                                lstMatch.Items(i).Selected = True
                            Next
                        End If
                    End If
                End If
            Case "lbPM"
                ' Same typed-text-then-posted-values logic as the project list, applied to the PM
                ' box and lbPM.
                If chkPM.Checked And txtPM.Text.Trim <> "" And InStr(txtPM.Text.Trim, "Items Selected") < 1 Then
                    getEmplyeeIds = Split(txtPM.Text.Trim & " |. ", ",")
                    lbPM.Items.Clear()
                    If getEmplyeeIds.Length > 0 Then
                        For i As Integer = 0 To getEmplyeeIds.Length - 1
                            If InStr(getEmplyeeIds(i), " |. ") > 0 Then
                                lbPM.Items.Add(getEmplyeeIds(i))
                            End If
                        Next

                        For i As Integer = 0 To lbPM.Items.Count - 1
                            lbPM.Items(i).Selected = True
                        Next
                    End If
                Else
                    If Not Request.Form(lstName) Is Nothing Then
                        getEmplyeeIds = Split(Request.Form(lstName), ",")
                        lbPM.Items.Clear()
                        If getEmplyeeIds.Length > 0 Then
                            For i As Integer = 0 To getEmplyeeIds.Length - 1
                                If InStr(getEmplyeeIds(i), " |. ") > 0 Then
                                    lbPM.Items.Add(getEmplyeeIds(i))
                                End If
                            Next
                            For i As Integer = 0 To lbPM.Items.Count - 1
                                lbPM.Items(i).Selected = True
                            Next
                        End If
                    End If
                End If
            Case "lbClient"
                ' Same logic again for the client filter, using txtClient and lbClient.
                If chkClient.Checked And txtClient.Text.Trim <> "" And InStr(txtClient.Text.Trim, "Items Selected") < 1 Then
                    getClientIds = Split(txtClient.Text.Trim & " |. ", ",")
                    lbClient.Items.Clear()
                    If getClientIds.Length > 0 Then
                        For i As Integer = 0 To getClientIds.Length - 1
                            If InStr(getClientIds(i), " |. ") > 0 Then
                                lbClient.Items.Add(getClientIds(i))
                            End If
                        Next

                        For i As Integer = 0 To lbClient.Items.Count - 1
                            lbClient.Items(i).Selected = True
                        Next
                    End If
                Else
                    If Not Request.Form(lstName) Is Nothing Then
                        getClientIds = Split(Request.Form(lstName), ",")
                        lbClient.Items.Clear()
                        If getClientIds.Length > 0 Then
                            For i As Integer = 0 To getClientIds.Length - 1
                                If InStr(getClientIds(i), " |. ") > 0 Then
                                    lbClient.Items.Add(getClientIds(i))
                                End If
                            Next

                            For i As Integer = 0 To lbClient.Items.Count - 1
                                lbClient.Items(i).Selected = True
                            Next
                        End If
                    End If
                End If

            Case "lbInvNo"
                ' Invoice numbers use only posted values, with no text-box path and no separator
                ' check.
                If Not Request.Form(lstName) Is Nothing Then
                    getInvNums = Split(Request.Form(lstName), ",")
                    lbInvNo.Items.Clear()
                    If getInvNums.Length > 0 Then
                        For i As Integer = 0 To getInvNums.Length - 1
                            lbInvNo.Items.Add(getInvNums(i))
                        Next

                        For i As Integer = 0 To lbInvNo.Items.Count - 1
                            lbInvNo.Items(i).Selected = True
                        Next
                    End If
                End If
            ' Project group and client group lists rebuild only from posted values, keeping pieces
            ' that contain the separator.
            Case "lbPG"
                If Not Request.Form(lstName) Is Nothing Then
                    getPGIds = Split(Request.Form(lstName), ",")
                    lbPG.Items.Clear()
                    If getPGIds.Length > 0 Then
                        For i As Integer = 0 To getPGIds.Length - 1
                            If InStr(getPGIds(i), " |. ") > 0 Then
                                lbPG.Items.Add(getPGIds(i))
                            End If
                        Next

                        For i As Integer = 0 To lbPG.Items.Count - 1
                            lbPG.Items(i).Selected = True
                        Next
                    End If
                End If
            Case "lbCG"
                If Not Request.Form(lstName) Is Nothing Then
                    getCGIds = Split(Request.Form(lstName), ",")
                    lbCG.Items.Clear()
                    If getCGIds.Length > 0 Then
                        For i As Integer = 0 To getCGIds.Length - 1
                            If InStr(getCGIds(i), " |. ") > 0 Then
                                lbCG.Items.Add(getCGIds(i))
                            End If
                        Next
                        For i As Integer = 0 To lbCG.Items.Count - 1
                            lbCG.Items(i).Selected = True
                        Next
                    End If
                End If
        End Select
    End Sub

#End Region

#Region "Toolbar Events"

    ''' <summary>
    ''' The image button and the text link of each toolbar action share one helper, so both behave
    ''' the same.
    ''' </summary>
    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClose.Click
        fp_NavigateToHome()
    End Sub

    Private Sub lnkClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkClose.Click
        fp_NavigateToHome()
    End Sub

    Private Sub cmdRefresh_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdRefresh.Click
        fp_Refresh()
    End Sub

    Private Sub lnkRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkRefresh.Click
        fp_Refresh()
    End Sub

    ''' <summary>
    ''' Re-queries the invoices, then grows the grid container by 3 pixels per displayed row, capped
    ''' at 1000.
    ''' </summary>
    Private Sub fp_Refresh()
        fp_RetrieveInvoices(False)
        Try
            Dim gridHeight As String
            Dim strgridHeight As String = ""
            gridHeight = Divgrid.Style("height")
            ' A height style that is unset (Nothing compares equal to "" in VB), empty or "0"
            ' falls back to "1000px".
            If gridHeight = "" OrElse gridHeight = "0" Then
                gridHeight = "1000px"
            End If
            gridHeight = gridHeight.Replace("px", "")
            ' For example, "400px" with 50 rows gives 400 + 150 = 550, which becomes "550px"; with
            ' 250 rows it gives 1150, which is capped to 1000.
            strgridHeight = CInt(gridHeight) + (gridIR.Items.Count * 3)
            If strgridHeight > 1000 Then
                strgridHeight = "1000"
            End If
            ' A height that is not numeric once "px" is removed, such as "50%", makes CInt throw.
            ' The empty Catch then leaves the container height as it was.
            Divgrid.Style.Add("height", strgridHeight + "px")
        Catch ex As Exception
        End Try

    End Sub

#End Region

#Region "Datagrid Events"

    Private Sub ddRows_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ddRows.SelectedIndexChanged
        ' Going back to page 0 keeps the current page index within range when the page size grows.
        gridIR.CurrentPageIndex = 0
        gridIR.PageSize = CInt(ddRows.SelectedValue)
        ' The dropdown's index, not its value, is saved under NUMBER_OF_ROWS_IR for the
        ' upper-cased user ID.
        gf_WriteSettings(CType(Session("cnGlobal"), System.Data.OleDb.OleDbConnection), "NUMBER_OF_ROWS_IR", ddRows.SelectedIndex, True, UCase(Session("gs_UserID")))
        gridIR.SelectedIndex = -1
        ' Rebinds from the DataTable cached in the session, so changing page size does not
        ' re-query. Column fill and color coding are applied again to the newly bound rows.
        BindGrid(gridIR, CType(Session("dtIR"), System.Data.DataTable))
        fp_FillInvNoGridColumn()
        fp_ApplyColorCode()
    End Sub

    Private Sub gridIR_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridIR.Init
        ' The six amount columns (7, 8, 9, 20, 21, 22) are paired by position with the six
        ' "Amount" format names. This is set up at grid Init, before any binding.
        gf_ApplyDecimalFormatterToGridColumn(New Object() {gridIR.Columns(7), gridIR.Columns(8), gridIR.Columns(9), gridIR.Columns(20), gridIR.Columns(21), gridIR.Columns(22)}, _
                                                              New Object() {"Amount", "Amount", "Amount", "Amount", "Amount", "Amount"}, False)
    End Sub

#End Region

End Class
