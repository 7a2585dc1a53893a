' Loads and displays vendor bills and answers the lookups and grid events for this page. Most
' helpers run one scalar query on Session("cnGlobal"), doubling single quotes in the value spliced
' into the SQL. To show a bill, fp_GetVendorBillIDJetSql must run first: it puts the raw GUID in
' ViewState("VendorBillGuidID_AsString") and a provider-quoted copy in
' ViewState("VendorBillGuidID"). fp_VBDetails then splices the quoted copy into its SQL, while
' fp_fillGrid and grid paging take the raw copy. fp_SetPreviousMode switches the page to browse
' mode and chooses the bill from the query string, a session value or the selected grid row.
Imports Jayrock.Json
Imports System.Data.OleDb
Partial Public Class frmVendorBills
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Builds a flag string by appending markers, and the caller reads the markers from it. For
    ''' example, a tax-exempt project with bFSExists True and a changed project ID gives
    ''' "ExemptTaxReimbChrgAmnt". When bFSExists is False, only a changed item ID adds
    ''' "ReimbChrgAmnt", so a changed project alone adds nothing.
    ''' </summary>
    Private Function fp_CheckAllowUpdateTheseFileds(ByVal bFSExists As Boolean, _
    ByVal pProjectID As String, ByVal pItemExpACTID As String, _
    ByVal pgridProjectID As String, ByVal pgridItemExpACTID As String, _
    ByVal pbProjExemptTax As Boolean) As String
        Dim ls_return As String = ""
        If pbProjExemptTax Then
            ls_return = "ExemptTax"
        End If
        If bFSExists And ((pProjectID <> pgridProjectID) Or (pItemExpACTID <> pgridItemExpACTID)) Then
            ls_return = ls_return & "ReimbChrgAmnt"
        ElseIf bFSExists And (pItemExpACTID = pgridItemExpACTID And pItemExpACTID = pgridItemExpACTID) Then
            ls_return = ls_return & ""
        ElseIf bFSExists = False And pItemExpACTID <> pgridItemExpACTID Then
            ls_return = ls_return & "ReimbChrgAmnt"
        End If
        Return ls_return
    End Function
    ''' <summary>
    ''' Reduces the looked-up value to two outcomes. "0" is returned as is, and any other value,
    ''' such as "3", comes back as "-1". Exceptions are rethrown to the caller.
    ''' </summary>
    Private Function fp_getReimbStatus(ByVal returnField As String, ByVal tbl As String, ByVal pID As String, ByVal value As String) As String
        Try
            Dim ls_sql As String = ""
            ls_sql = "Select " & returnField & " from " & tbl & " where " & pID & "='" & Replace(value, "'", "''") & "'"
            fp_getReimbStatus = gf_ExecuteQueryScalar(ls_sql, Session("cnGlobal"))
            If fp_getReimbStatus <> "0" Then
                fp_getReimbStatus = -1
            End If
        Catch ex As Exception
            Throw

        End Try
    End Function

    ''' <summary>
    ''' Any nonzero NoTax value counts as exempt, so -1 and 1 both give True. Because the Catch is
    ''' empty, an exception leaves the function's default result of False.
    ''' </summary>
    Public Function ff_IsProjectTaxExempted(ByVal strProjectID As String) As Boolean
        Try
            Dim strSqlProj = "SELECT NoTax FROM Project WHERE ProjectID='" + Replace(strProjectID.Trim(), "'", "''") + "';"
            Dim blnNoTax As Double = gf_ExecuteQueryScalar(strSqlProj, Session("cnGlobal"))
            If blnNoTax = 0 Then
                ff_IsProjectTaxExempted = False
            Else
                ff_IsProjectTaxExempted = True
            End If
        Catch ex As Exception
        End Try
    End Function
    Private Function fp_getExpenseType(ByVal expID As String) As String
        Dim ls_sql As String = "select expType from expense where ExpID='" & Replace(expID, "'", "''") & "';"
        Dim obj As Object = gf_ExecuteQueryScalar(ls_sql, Session("cnGlobal"))
        ' An empty result is turned into "0", so callers always get a value they can compare.
        If obj = String.Empty Then
            fp_getExpenseType = 0
        Else : fp_getExpenseType = obj
        End If
    End Function
    ''' <summary>
    ''' A field name containing "Other" returns the raw value, even when it is empty. Any other
    ''' field returns "0" when the value is Nothing or only spaces, for example "  " becomes "0".
    ''' Errors are rethrown.
    ''' </summary>
    Private Function fp_getELMarkup(ByVal returnField As String, ByVal tbl As String, ByVal pID As String, ByVal value As String) As String
        Try
            Dim ls_sql As String = ""
            ls_sql = "Select " & returnField & " from " & tbl & " where " & pID & "='" & Replace(value, "'", "''") & "'"
            Dim obj As String = gf_ExecuteQueryScalar(ls_sql, Session("cnGlobal"))
            If returnField.Contains("Other") Then
                fp_getELMarkup = obj
                Exit Function
            End If
            If obj Is Nothing Then obj = 0
            If obj.Trim = "" Then obj = 0
            fp_getELMarkup = obj
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Follows the same rules as fp_getELMarkup, but the Catch is empty. After an exception nothing
    ''' has been assigned, so the function returns Nothing.
    ''' </summary>
    Private Function fp_getOtherFields(ByVal returnField As String, ByVal tbl As String, ByVal pID As String, ByVal value As String) As String
        Try
            Dim ls_sql As String = ""
            ls_sql = "Select " & returnField & " from " & tbl & " where " & pID & "='" & Replace(value, "'", "''") & "'"
            Dim obj As String = gf_ExecuteQueryScalar(ls_sql, Session("cnGlobal"))
            If returnField.Contains("Other") Then
                fp_getOtherFields = obj
                Exit Function
            End If
            If obj Is Nothing Then obj = 0
            If obj.Trim = "" Then obj = 0
            fp_getOtherFields = obj
        Catch ex As Exception
        End Try
    End Function
    ''' <summary>
    ''' Toolbar permissions are applied before the controls are cleared and the page is switched to
    ''' browse mode ("D"). The bill-number list is then refreshed before a bill is chosen to
    ''' display.
    ''' </summary>
    Private Sub fp_SetPreviousMode()
        txtVendorID.Enabled = False
        imgListVendorID.Visible = False
        cmdDelete.Enabled = Session("giVB_AllowDelete")
        lnkDelete.Enabled = Session("giVB_AllowDelete")
        cmdSubmit.Enabled = Session("giVB_AllowSubmit")
        lnkSubmit.Enabled = Session("giVB_AllowSubmit")

        cmdCancel.Enabled = False
        lnkCancel.Enabled = False
        cmdNew.Enabled = Session("giVB_AllowAddNew")
        lnkNew.Enabled = Session("giVB_AllowAddNew")
        cmdTD.Enabled = Session("giVB_AllowImport")
        lnkTD.Enabled = Session("giVB_AllowImport")
        fp_ClearControls()
        fp_isAddNewMode("D")
        Try
            fp_FillVendorBillNoAjaxDT()
            txtBillNo.Focus()
            lnkPrint.Enabled = Session("giVB_AllowPrint")
            cmdPrint.Enabled = Session("giVB_AllowPrint")
            cmdDelete.Enabled = Session("giVB_AllowDelete")
            lnkDelete.Enabled = Session("giVB_AllowDelete")
            cmdSubmit.Enabled = Session("giVB_AllowSubmit")
            lnkSubmit.Enabled = Session("giVB_AllowSubmit")
            If Session("giVB_AllowUpdate") Then
                Me.lnklistProjJournal.Enabled = True
                Me.imgJournal.Enabled = True
            Else
                Me.lnklistProjJournal.Enabled = False
                Me.imgJournal.Enabled = False
            End If
        Catch ex As Exception

        Finally

        End Try
        ' Session("CurrentVbID") is used only once and is blanked after it is read. Later calls
        ' fall back to the row selected in the bills grid.
        If Session("CurrentVbID") = "" Then
            If Not IsNothing(gridShowVendorBillsOnly.SelectedItem) Then
                txtBillNo.Text = DirectCast(gridShowVendorBillsOnly.SelectedItem.FindControl("LnkBillNumber"), System.Web.UI.WebControls.LinkButton).Text
            End If
        Else
            txtBillNo.Text = Session("CurrentVbID")
            Session("CurrentVbID") = ""
        End If
        ' A bill GUID passed in the query string takes priority over the grid selection and the
        ' submit GUID.
        If Request.QueryString("VendorBillIDFrmOtherScreen") <> Nothing Then

            Dim lg_VendorBillID As System.Guid
            If System.Guid.TryParse(Request.QueryString("VendorBillIDFrmOtherScreen"), lg_VendorBillID) Then
                Dim ls_sql As String = "SELECT BillNumber FROM VendorBill WHERE VendorBillID= "
                ' SQL Server gets a quoted, braced GUID string. Other providers get the {guid
                ' {...}} literal form. A value that is not a valid GUID leaves the bill number
                ' empty.
                If UCase(Session("gs_DataProvider")) = "SQL" Then
                    ls_sql = ls_sql & "'{" & lg_VendorBillID.ToString("D") & "}' "
                Else
                    ls_sql = ls_sql & "{guid {" & lg_VendorBillID.ToString("D") & "}} "
                End If
                txtBillNo.Text = gf_ExecuteQueryScalar(ls_sql, Session("cnGlobal"))
            Else
                txtBillNo.Text = ""
            End If
            fp_GetVendorBillIDJetSql(Request.QueryString("VendorBillIDFrmOtherScreen"))
            Me.ViewState("txtBillNo") = txtBillNo.Text
            fp_VBDetails(ViewState("VendorBillGuidID"))
            fp_fillGrid(Request.QueryString("VendorBillIDFrmOtherScreen"), 0)
            HideControls("Hide Edit Panel")

        ElseIf Not IsNothing(gridShowVendorBillsOnly.SelectedItem) OrElse Session("VendorBillGuidIDOnSubmit") <> "" Then
            Me.ViewState("txtBillNo") = txtBillNo.Text

            Dim VendorBillGuidID_AsString As String = ""

            If IsNothing(gridShowVendorBillsOnly.SelectedItem) Then
                ' Braces and quotes are stripped from the saved submit GUID, because
                ' fp_GetVendorBillIDJetSql adds its own quoting for the provider.
                fp_GetVendorBillIDJetSql(Session("VendorBillGuidIDOnSubmit").ToString().Replace("{", "").Replace("}", "").Replace("'", ""))
            Else
                ' Cells(1) of the selected row holds the bill's GUID, not its number.
                fp_GetVendorBillIDJetSql(gridShowVendorBillsOnly.SelectedItem.Cells(1).Text)
            End If
            fp_VBDetails(ViewState("VendorBillGuidID"))
            VendorBillGuidID_AsString = ViewState("VendorBillGuidID_AsString")
            fp_fillGrid(VendorBillGuidID_AsString, 0)
            HideControls("Hide Edit Panel")
        End If

        ' The pick lists are rebuilt last, because the project list depends on the txtVendorID
        ' value that fp_VBDetails has just loaded.
        fp_FillList()
        fp_FillActExpItems()
    End Sub

    ''' <summary>
    ''' Caches all bill numbers, ordered and aliased as ID, in Session("VendorBillsID"). Both
    ''' provider branches build the same select.
    ''' </summary>
    Private Sub fp_FillVendorBillNoAjaxDT()

        Dim qrystrJet As String
        Dim oDt_VendorBillsOnlyID As DataTable = Nothing


        If UCase(Session("gs_DataProvider")) = "SQL" Then
            qrystrJet = "SELECT BillNumber  as ID"
        Else
            qrystrJet = "SELECT BillNumber as ID"
        End If
        qrystrJet = qrystrJet & " FROM VendorBill  "
        qrystrJet = qrystrJet & " ORDER BY BillNumber;"
        oDt_VendorBillsOnlyID = gf_GetDataTable(Session("cnGlobal"), qrystrJet, 1, 10, 1000, True)
        Session("VendorBillsID") = oDt_VendorBillsOnlyID
    End Sub
    ''' <summary>
    ''' For example, "abc" is stored raw, then quoted as "'{abc}'" under JET or as "'abc'"
    ''' otherwise. An empty argument stores the all-zero Guid.Empty string, so no existing bill is
    ''' matched.
    ''' </summary>
    Private Sub fp_GetVendorBillIDJetSql(Optional ByVal pTempVBGuid As String = "")

        If pTempVBGuid <> "" Then
            ViewState("VendorBillGuidID") = pTempVBGuid
        Else
            ViewState("VendorBillGuidID") = ""

            Dim strVendorBillGuidID As String
            Dim gd As System.Guid
            gd = System.Guid.Empty
            strVendorBillGuidID = gd.ToString()
            If String.IsNullOrEmpty(ViewState("VendorBillGuidID")) Then

                ViewState("VendorBillGuidID") = strVendorBillGuidID
            End If
        End If
        ' The raw form is copied before quoting, because fp_fillGrid and grid paging need the
        ' unquoted GUID.
        Me.ViewState("VendorBillGuidID_AsString") = ViewState("VendorBillGuidID")

        If Session("gs_DataProvider") = "JET" Then
            ViewState("VendorBillGuidID") = "'{" & Replace((ViewState("VendorBillGuidID")).ToString, "'", "''") & "}'"
        Else
            ViewState("VendorBillGuidID") = "'" & Replace((ViewState("VendorBillGuidID")).ToString, "'", "''") & "'"
        End If
    End Sub

    ''' <summary>
    ''' Toggles between modes. When the link reads "View Previous Bills" (set by
    ''' fp_isAddNewMode("E")), the page goes back to browse mode. Otherwise it enters new-bill mode.
    ''' </summary>
    Protected Sub LnkBtnViewVB_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LnkBtnViewVB.Click

        If LnkBtnViewVB.Text = "View Previous Bills" Then
            ' Concatenating with "" turns a missing result into "". An empty VendorBill table
            ' therefore opens a new bill, since there is nothing to browse.
            If "" & gf_ExecuteQueryScalar("select top 1 BillNumber from VendorBill ", Session("cnGlobal")) & "" = "" Then
                cmdNew_Click(Nothing, Nothing)
                Exit Sub
            Else
                fp_SetPreviousMode()
                Exit Sub
            End If
        End If
        txtVendorID.Enabled = True
        imgListVendorID.Visible = True
        txtBillNo.Attributes.Remove("onkeyup")
        txtBillNo.Attributes.Remove("autocomplete")
        txtBillNo.Attributes.Remove("onblur")
        fp_isAddNewMode("E")

        fp_ClearControls()
        fp_ClickNew()
        cmdNew.Enabled = Session("giVB_AllowAddNew")
        lnkNew.Enabled = Session("giVB_AllowAddNew")
        cmdCancel.Enabled = True
        lnkCancel.Enabled = True
        HideControls("Hide Grid")
        lnkClose.Text = "Close"
        cmdClose.ImageUrl = "~/imagescss/icons_Small/cancel.png"
        'hide edit detail panel
        PanelAdEditSFSdetail.Style.Add("display", "none")
        LblDetails.Visible = False
        hrDetails.Style.Add("visibility", "hidden")
    End Sub
    ''' <summary>
    ''' "E" marks the page as entering a new bill and hides the bill-number and attachment controls.
    ''' "D" shows attachments again and leaves the link text unchanged.
    ''' </summary>
    Private Sub fp_isAddNewMode(ByVal sAction As String)
        Select Case sAction
            Case "E"
                LnkBtnViewVB.Text = "View Previous Bills"
                imgBillNo.Visible = False
                lnkAttachFiles.Visible = False
            Case "D"
                lnkAttachFiles.Visible = True
        End Select
    End Sub
    ''' <summary>
    ''' A blank entry restores the last loaded number. The bill is reloaded only when the text still
    ''' equals ViewState("txtBillNo") and a bills-grid row is selected. Its GUID is taken from that
    ''' row, not from the typed text.
    ''' </summary>
    Protected Sub txtBillNo_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtBillNo.TextChanged

        If txtBillNo.Text.Trim = "" Then
            txtBillNo.Text = Me.ViewState("txtBillNo")
            Exit Sub
        End If

        If txtBillNo.Text.Trim <> ViewState("txtBillNo") Then Exit Sub
        If gridShowVendorBillsOnly.SelectedItem Is Nothing Then
            Exit Sub
        End If
        Dim VendorBillGuidID_AsString As String = gridShowVendorBillsOnly.SelectedItem.Cells(1).Text
        fp_GetVendorBillIDJetSql(VendorBillGuidID_AsString)
        fp_VBDetails(ViewState("VendorBillGuidID"))
        fp_fillGrid(VendorBillGuidID_AsString, 0)
        fp_ClearLineItem()
        cmdDelete.Enabled = Session("giVB_AllowDelete")
        lnkDelete.Enabled = Session("giVB_AllowDelete")
        cmdSubmit.Enabled = Session("giVB_AllowSubmit")
        lnkSubmit.Enabled = Session("giVB_AllowSubmit")
        HideControls("Hide Edit Panel")
        txtChangeBillNo.Visible = False
        chkChangeBillNo.Visible = False
        chkChangeBillNo.Checked = False
        txtBillNo.Visible = True
        Me.ViewState("txtBillNo") = txtBillNo.Text

    End Sub
    ''' <summary>
    ''' False locks the header fields, the detail panel and Save, but leaves the Submit and Import
    ''' settings as they were. True re-enables them and reapplies the session permissions.
    ''' </summary>
    Private Sub fp_AllowApprovedEdit(ByVal Allow As Boolean)
        If Allow = False Then
            txtVendorID.ReadOnly = True
            ddday.Enabled = False : ddMonth.Enabled = False : ddYear.Enabled = False
            ddDueDay.Enabled = False : ddDuemonth.Enabled = False : ddDueYear.Enabled = False
            ImgCalendar.Disabled = True : Img1.Disabled = True
            txtReference.ReadOnly = True : txtMemo.ReadOnly = True
            lnkAttachFiles.Enabled = False
            PanelAdEditSFSdetail.Enabled = False
            cmdSave.Enabled = False : lnkSave.Enabled = False
            imgListPro.Visible = False
            ImgListActivity.Visible = False
            imgListVendorID.Visible = False
            Me.lnklistProjJournal.Enabled = False
            Me.imgJournal.Enabled = False
        ElseIf Allow = True Then
            txtVendorID.ReadOnly = False
            ddday.Enabled = True : ddMonth.Enabled = True : ddYear.Enabled = True
            ddDueDay.Enabled = True : ddDuemonth.Enabled = True : ddDueYear.Enabled = True
            ImgCalendar.Disabled = False : Img1.Disabled = False
            txtReference.ReadOnly = False : txtMemo.ReadOnly = False
            lnkAttachFiles.Enabled = True
            PanelAdEditSFSdetail.Enabled = True
            cmdSave.Enabled = True : lnkSave.Enabled = True

            cmdSubmit.Enabled = Session("giVB_AllowSubmit")
            lnkSubmit.Enabled = Session("giVB_AllowSubmit")
            cmdTD.Enabled = Session("giVB_AllowImport")
            lnkTD.Enabled = Session("giVB_AllowImport")
            ' When adding is not allowed and the page is in new-bill mode, import stays off even
            ' if the import permission is granted.
            If Session("giVB_AllowAddNew") = False Then
                If LnkBtnViewVB.Text.Trim = "View Previous Bills" Then
                    cmdTD.Enabled = False
                    lnkTD.Enabled = False
                End If
            End If

            imgListPro.Visible = True
            ImgListActivity.Visible = True
            imgListVendorID.Visible = True

        End If
    End Sub
    ''' <summary>
    ''' sBillNo must be the quoted GUID from ViewState("VendorBillGuidID"), because it is spliced
    ''' into the WHERE clause without further quoting.
    ''' </summary>
    Protected Sub fp_VBDetails(ByVal sBillNo As String)

        Dim sSqlJet As String = "SELECT * FROM VendorBill WHERE VendorBillID = " & sBillNo & ";"
        Dim objCmd = New Data.OleDb.OleDbCommand(sSqlJet, Session("CnGlobal"))
        Dim objDataRead As Data.OleDb.OleDbDataReader
        Dim strPrivateBillMemo As String

        Try
            objDataRead = objCmd.ExecuteReader()
            While objDataRead.Read()
                txtVendorID.Text = objDataRead("VendorID") & ""
                strPrivateBillMemo = objDataRead("BillMemo") & ""
                ' The memo is set only when the stored memo is non-empty. Otherwise the text box
                ' keeps whatever it already holds.
                If strPrivateBillMemo.Length > 0 Then
                    txtMemo.Text = CRTF2Text(strPrivateBillMemo)
                End If

                txtReference.Text = objDataRead("BillRef") & ""

                If Not IsDBNull(objDataRead("BillDate")) Then
                    Dim dt As DateTime = objDataRead("BillDate")
                    Session("ls_VBdate") = dt


                    ' SelectedValue gets month, day and year as numbers, such as 3, 15 and 2020
                    ' read as text. Each dropdown must contain that exact value.
                    ddMonth.SelectedValue = dt.Month

                    ddday.SelectedValue = dt.Day

                    ddYear.SelectedValue = dt.Year

                End If
                If Not IsDBNull(objDataRead("BillDueDate")) Then

                    Dim dtdue As DateTime = objDataRead("BillDueDate")

                    ddDuemonth.SelectedValue = dtdue.Month

                    ddDueDay.SelectedValue = dtdue.Day

                    ddDueYear.SelectedValue = dtdue.Year
                End If

                fp_BindShowSubmitImageForVB(objDataRead("ApprovalStatus") & "")
                Session("ApprovalStatusVB") = objDataRead("ApprovalStatus") & ""
                ' A bill with approval status "2" is locked for editing unless the user has the
                ' edit-approved permission.
                If Session("giVB_AllowEditApproved") = False And Session("ApprovalStatusVB") = "2" Then
                    fp_AllowApprovedEdit(False)
                Else
                    fp_AllowApprovedEdit(True)
                End If
            End While
            objDataRead.Close()
            ' Setting the reader to Nothing after a normal close means the Finally block closes it
            ' only when an exception interrupted the read.
            objDataRead = Nothing
        Catch ex As Exception
            Throw
        Finally
            If objDataRead IsNot Nothing AndAlso Not objDataRead.IsClosed Then
                objDataRead.Close()
            End If
        End Try

    End Sub

    Private Sub gridVendorBills_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridVendorBills.Init
        ' Columns 6, 7 and 9 are the units, rate and amount cells, matching the header tooltips
        ' below. Reordering grid columns requires changing these indexes.
        Dim DataGridColumn() As Object = {gridVendorBills.Columns(6), gridVendorBills.Columns(7), gridVendorBills.Columns(9)}
        Dim sDataMember() As Object = {"Unit", "Rate", "Amount"}
        gf_ApplyDecimalFormatterToGridColumn(DataGridColumn, sDataMember, False)
    End Sub
    ''' <summary>
    ''' Records the clicked row action in ViewState for later handlers. Any other command argument
    ''' leaves the previous action unchanged.
    ''' </summary>
    Protected Sub gridVendorBills_ItemCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridVendorBills.ItemCommand
        Dim ls_str As String
        ls_str = e.CommandArgument.ToString
        Select Case ls_str
            Case "SelectRow"
                Me.ViewState("action") = "Select"
            Case "DeleteRow"
                Me.ViewState("action") = "Delete"
        End Select
    End Sub

    ''' <summary>
    ''' Tooltips are set by cell position, so columns 1, 2 and 10 to 12 get none. The indexes must
    ''' follow the grid's column order.
    ''' </summary>
    Private Sub gridVendorBills_ItemCreated(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridVendorBills.ItemCreated
        If e.Item.ItemType = ListItemType.Header Then
            e.Item.Cells(0).ToolTip = "Type"
            e.Item.Cells(3).ToolTip = "Project ID"
            e.Item.Cells(4).ToolTip = "Item ID ( Service or Expense)"
            e.Item.Cells(5).ToolTip = "Item Description"
            e.Item.Cells(6).ToolTip = "Units / Hours "
            e.Item.Cells(7).ToolTip = "Cost Rate"
            e.Item.Cells(8).ToolTip = "Mark Up"
            e.Item.Cells(9).ToolTip = "Amount"
            e.Item.Cells(13).ToolTip = "Is Item Service or Expense"
            e.Item.Cells(14).ToolTip = "Xtra ( Time / Expense )"
            e.Item.Cells(15).ToolTip = "Is Item Billable"
            e.Item.Cells(16).ToolTip = "Units / Amount"
            e.Item.Cells(17).ToolTip = "Submit status"
        End If
    End Sub

    ''' <summary>
    ''' Rebinding uses the raw GUID from ViewState, because fp_fillGrid expects the unquoted form.
    ''' </summary>
    Protected Sub gridVendorBills_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles gridVendorBills.PageIndexChanged

        gridVendorBills.CurrentPageIndex = e.NewPageIndex
        Dim VendorBillGuidID_AsString As String = Me.ViewState("VendorBillGuidID_AsString")
        fp_fillGrid(VendorBillGuidID_AsString, gridVendorBills.CurrentPageIndex)
    End Sub
End Class
