' Lists memorized invoice schedules from RecurringSchedules in a grid and edits one schedule at a
' time in a separate panel. On first load it checks the session and the user's rights, fills the
' date dropdowns and the employee lookup list, then either binds the grid or, when a CalledFrom
' query value is present, opens the edit panel prefilled from the query string. Selecting a grid
' row copies its cells into the edit controls. Save and update turn those controls back into an
' INSERT or UPDATE, so their encodings for recur option and value, transaction option and the
' delimited invoice number must match the decoding in the selection handler. Rights kept in
' ViewState gate the buttons and the per-row edit and delete icons, and every SQL statement is
' built one way for an SQL Server provider and another way for a Jet provider.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports Jayrock.Json.Conversion

Partial Class Billing_MemorizedInvoicesMain
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Runs on every request, postbacks included, so both gates below are checked each time.
    ''' Response.End stops the page right after the message is written, so nothing further runs for
    ''' an expired session or for a user without the memorized-invoice right.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' A session whose stored ID no longer equals the current session ID is treated as expired.
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If

        If Session("MainSecurity_MemorizedInvoice") = False Then
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If

        ' Security is loaded first, so a user denied read access is stopped inside
        ' fp_ImplementSecurities before any data is queried.
        If Not Page.IsPostBack Then

            fp_getUserSecurity()
            fp_ImplementSecurities()

            ' Both date triplets get the same lists and are then defaulted to today; the selection
            ' handler overwrites them when a row is chosen.
            gp_FillDateDropdowns(ddStartMonth, ddStartDay, ddStartYear, True)
            gp_FillDateDropdowns(ddEndMonth, ddEndDay, ddEndYear, True)

            gp_SetDDmonthDDdayLocation(ddStartMonth, ddStartDay)
            ddStartMonth.SelectedValue = Today.Month
            ddStartDay.SelectedValue = Today.Day
            ddStartYear.SelectedValue = Today.Year

            gp_SetDDmonthDDdayLocation(ddEndMonth, ddEndDay)
            ddEndMonth.SelectedValue = Today.Month
            ddEndDay.SelectedValue = Today.Day
            ddEndYear.SelectedValue = Today.Year

            ' The project and client columns take their captions from labels the user can
            ' customise, stored in session.
            gridMI.Columns(2).HeaderText = Session("gs_Project_CusLabels_0") & " ID"
            gridMI.Columns(3).HeaderText = Session("Client_CustomLabel") & " ID"

            ' Fills the session table that the employee text boxes search as the user types
            ' (PreRender wires GetItems to the same 'MemoInvoiceTableAjax' key), so it must run
            ' before the edit panel can be used.
            fp_FillEmployeeID()

            ' When another page opens this one with a CalledFrom value, the user lands straight in
            ' the edit panel; otherwise the grid is shown with the edit panel hidden.
            If Not Request.QueryString("CalledFrom") Is Nothing Then
                fp_fillEditPanel()
            Else

                fp_FillGrid()

                fp_HideShowControls("HIDE_EDIT_PANEL")
            End If

        End If

    End Sub

    ''' <summary>
    ''' Copies the selected grid row into the edit panel by fixed cell positions, undoing the
    ''' encodings that fp_SaveSchedule and fp_UpdateSchedule write. fp_fillEditPanel also calls it
    ''' directly with Nothing arguments, so it relies only on gridMI.SelectedItem, and a row must
    ''' already be selected.
    ''' </summary>
    Protected Sub gridMI_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridMI.SelectedIndexChanged
        ' Cell 19 is the record type that ItemDataBound also reads: 2 is a project schedule, which
        ' shows the project ID from cell 2 and allows processing as draft. Other types show the
        ' invoice number from cell 1 and use the notify settings instead.
        If gridMI.SelectedItem.Cells(19).Text = "2" Then
            txtInvoice.Text = gridMI.SelectedItem.Cells(2).Text
            lblInvoice.Text = Session("gs_Project_CusLabels_0") & " ID:"
            pnlNotifySettings.Enabled = False
            chkProcessAsDraft.Enabled = True
        Else
            txtInvoice.Text = gridMI.SelectedItem.Cells(1).Text
            lblInvoice.Text = "Invoice:"
            pnlNotifySettings.Enabled = True
            chkProcessAsDraft.Enabled = False
            chkReleaseTime.Enabled = True
            chkReleaseExpenses.Enabled = True
            ' Retainer schedules (type 1) cannot release time or expenses, so both boxes are
            ' locked.
            If gridMI.SelectedItem.Cells(19).Text = "1" Then
                chkReleaseTime.Enabled = False
                chkReleaseExpenses.Enabled = False
            End If
        End If

        txtName.Text = gridMI.SelectedItem.Cells(4).Text
        ddFrequency.SelectedValue = gridMI.SelectedItem.Cells(5).Text

        ' A DataGrid renders an empty cell as "&nbsp;", so both forms count as empty; the start
        ' date then falls back to today.
        If gridMI.SelectedItem.Cells(6).Text <> "" And gridMI.SelectedItem.Cells(6).Text <> "&nbsp;" Then
            Dim DTvalue As Date = gridMI.SelectedItem.Cells(6).Text
            ddStartMonth.SelectedValue = DTvalue.Month
            ddStartDay.SelectedValue = DTvalue.Day
            ddStartYear.SelectedValue = DTvalue.Year
        Else
            ddStartMonth.SelectedValue = Today.Month
            ddStartDay.SelectedValue = Today.Day
            ddStartYear.SelectedValue = Today.Year
        End If

        ' The inactive flag is read from the row's template checkbox rather than from a text cell.
        chkInactive.Checked = CType(gridMI.SelectedItem.FindControl("chkGridInactive"), CheckBox).Checked

        ' Alert type 1 means a named employee processes the invoice; any other value means it runs
        ' automatically and the employee in cell 12 is only informed. The unused box is cleared so
        ' fp_UpdateSchedule reads the right one.
        If gridMI.SelectedItem.Cells(22).Text = "1" Then
            optAutomaticallyProcess.Checked = False
            optProcessedBy.Checked = True
            txtProcessedByEmp.Text = gridMI.SelectedItem.Cells(12).Text
            txtInformToEmp.Text = ""
        Else
            optProcessedBy.Checked = False
            optAutomaticallyProcess.Checked = True
            txtInformToEmp.Text = gridMI.SelectedItem.Cells(12).Text
            txtProcessedByEmp.Text = ""
        End If

        ' Same "&nbsp;" rule as the start date, so an empty description shows as blank.
        txtDescription.Text = IIf(gridMI.SelectedItem.Cells(9).Text = "&nbsp;", "", gridMI.SelectedItem.Cells(9).Text)

        ' All three expiry options are cleared first so exactly one ends up checked.
        optRepeat.Checked = False
        optNeverExpires.Checked = False
        optEndDate.Checked = False

        ' Decodes RecurOption: 1 never expires, 2 ends on a date, and anything else is a repeat
        ' count. Cell 11 holds the matching RecurValue.
        If gridMI.SelectedItem.Cells(10).Text = "1" Then ' Never Expire
            optNeverExpires.Checked = True
        ElseIf gridMI.SelectedItem.Cells(10).Text = "2" Then
            optEndDate.Checked = True

            If gridMI.SelectedItem.Cells(11).Text <> "" And gridMI.SelectedItem.Cells(11).Text <> "&nbsp;" Then
                ' For option 2, RecurValue is the OLE Automation date number written with ToOADate
                ' on save, so FromOADate gives back the same calendar day.
                Dim DTvalue As Date = Date.FromOADate(CDbl(gridMI.SelectedItem.Cells(11).Text))
                ddEndMonth.SelectedValue = DTvalue.Month
                ddEndDay.SelectedValue = DTvalue.Day
                ddEndYear.SelectedValue = DTvalue.Year
            Else
                ddEndMonth.SelectedValue = Today.Month
                ddEndDay.SelectedValue = Today.Day
                ddEndYear.SelectedValue = Today.Year
            End If
        Else ' Repeat
            optRepeat.Checked = True

            ' For repeats, cell 11 holds a span in days counted from the start date. It is turned
            ' back into a count of periods using the start date just set from cell 6, so the
            ' start-date block must stay above this one.
            Dim EndDate1 As String = gridMI.SelectedItem.Cells(11).Text

            Dim StrtDate As Date = CDate(gf_ConvertDateToString(ddStartDay.SelectedItem.Text, ddStartMonth.SelectedItem.Text, ddStartYear.SelectedItem.Text))

            ' Example, monthly from 31 Jan with 89 stored days: 31 Jan plus 89 days is 30 Apr, and
            ' DateDiff counts 3 month boundaries, so the box shows 3.
            Select Case ddFrequency.SelectedValue.ToUpper
                Case "YEARLY"
                    EndDate1 = DateDiff(DateInterval.Year, StrtDate, StrtDate.AddDays(CInt(EndDate1)))
                Case "MONTHLY"
                    EndDate1 = DateDiff(DateInterval.Month, StrtDate, StrtDate.AddDays(CInt(EndDate1)))
                Case "QUARTERLY"
                    ' Quarterly counts months and divides by 3: 181 days from 1 Jan in a non-leap
                    ' year reach 1 Jul, which is 6 months, giving 2. Weekly divides days by 7, so
                    ' 28 days give 4.
                    EndDate1 = DateDiff(DateInterval.Month, StrtDate, StrtDate.AddDays(CInt(EndDate1))) / 3
                Case "WEEKLY"
                    EndDate1 = DateDiff(DateInterval.Day, StrtDate, StrtDate.AddDays(CInt(EndDate1))) / 7
            End Select

            txtRepeat.Text = EndDate1
        End If

        ' TransactionOption is built as 1 (next invoice number) or 2 (custom number), plus 3 to
        ' release time and plus 6 to release expenses. That gives 1, 4, 7 or 10 for the
        ' next-number base, and 11 means custom with both releases (2+3+6).
        If gridMI.SelectedItem.Cells(13).Text = "1" OrElse gridMI.SelectedItem.Cells(13).Text = "4" OrElse gridMI.SelectedItem.Cells(13).Text = "7" OrElse gridMI.SelectedItem.Cells(13).Text = "10" Then
            optCustomInvoiceNo.Checked = False
            optNextInvoiceNo.Checked = True
        Else
            optNextInvoiceNo.Checked = False
            optCustomInvoiceNo.Checked = True
        End If

        'Release Time on Next Invoice
        If gridMI.SelectedItem.Cells(13).Text = "4" OrElse gridMI.SelectedItem.Cells(13).Text = "5" OrElse gridMI.SelectedItem.Cells(13).Text = "10" OrElse gridMI.SelectedItem.Cells(13).Text = "11" Then
            ' Values carrying the +3 for released time are 4, 5, 10 and 11.
            chkReleaseTime.Checked = True
        Else
            chkReleaseTime.Checked = False
        End If

        'Released Expenses On Next Invoice
        If gridMI.SelectedItem.Cells(13).Text = "7" OrElse gridMI.SelectedItem.Cells(13).Text = "8" OrElse gridMI.SelectedItem.Cells(13).Text = "10" OrElse gridMI.SelectedItem.Cells(13).Text = "11" Then
            ' Values carrying the +6 for released expenses are 7, 8, 10 and 11.
            chkReleaseExpenses.Checked = True
        Else
            chkReleaseExpenses.Checked = False
        End If

        txtPrefix.Text = gridMI.SelectedItem.Cells(14).Text

        Dim arrInvNo(3) As String

        ' Cell 14 holds prefix, last number and suffix joined with Chr(254), as written by save
        ' and update. Splitting on that character restores the three boxes in that order.
        Dim gridstrarray As String = gridMI.SelectedItem.Cells(14).Text.ToString

        arrInvNo = gridstrarray.Split(Chr(254))

        txtPrefix.Text = arrInvNo(0)
        txtLastInvoiceNo.Text = arrInvNo(1)
        txtSuffix.Text = arrInvNo(2)

        ' The memo text is passed through CRTF2Text before display; when the cell is empty, the
        ' memo box is left as it was.
        If gridMI.SelectedItem.Cells(15).Text <> "&nbsp;" Then
            txtMemo.Text = CRTF2Text(gridMI.SelectedItem.Cells(15).Text)
        End If

        chkUseMemo.Checked = gridMI.SelectedItem.Cells(20).Text

        txtAmount.Text = Format(gridMI.SelectedItem.Cells(21).Text, "Currency")

        chkProcessAsDraft.Checked = gridMI.SelectedItem.Cells(25).Text

        ' Editing an existing row offers only update, so the Save buttons that HIDE_GRID just
        ' showed are hidden again.
        fp_HideShowControls("HIDE_GRID")

        cmdSave.Visible = False
        lnkSave.Visible = False
    End Sub

    ''' <summary>
    ''' Header, footer and pager rows are skipped; only data-bearing row types get the type icon and
    ''' the rights-based button states.
    ''' </summary>
    Protected Sub gridMI_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridMI.ItemDataBound

        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.EditItem Or
            e.Item.ItemType = ListItemType.AlternatingItem Or e.Item.ItemType = ListItemType.SelectedItem Then

            ' The icon follows the type code in cell 19: 0 manual, 1 retainer, anything else
            ' project. These match the BQTableID values fp_SaveSchedule writes.
            If e.Item.Cells(19).Text.Trim = "0" Then
                CType(e.Item.FindControl("imgType"), Image).ImageUrl = "../Images/Buttons/ManualInvoice.png"
                CType(e.Item.FindControl("imgType"), Image).ToolTip = "Manual Invoice"
            ElseIf e.Item.Cells(19).Text.Trim = "1" Then
                CType(e.Item.FindControl("imgType"), Image).ImageUrl = "../Images/Buttons/Retainer.png"
                CType(e.Item.FindControl("imgType"), Image).ToolTip = "Retainer Invoice"
            Else
                CType(e.Item.FindControl("imgType"), Image).ImageUrl = "../Images/Buttons/Project.png"
                CType(e.Item.FindControl("imgType"), Image).ToolTip = Session("gs_Project_CusLabels_0")
            End If

            ' The rights come from ViewState set by fp_getUserSecurity on first load, so later
            ' rebinds on postbacks keep the same enabled states.
            CType(e.Item.FindControl("imgEdit"), ImageButton).Enabled = ViewState("giMemInv_AllowUpdate")
            CType(e.Item.FindControl("imgDeleteButton"), ImageButton).Enabled = ViewState("giMemInv_AllowDelete")

            'IF THE USER IS COMING FROM PROJECT SO HIGHLIGHT THE GRID ROW
            If Not Request.QueryString("CalledFrom") Is Nothing Then
                ' Coming from a project, the row whose project ID cell equals TransactionInvNum
                ' becomes selected. fp_fillEditPanel depends on this when it calls the selection
                ' handler right after fp_FillGrid; if several rows match, the last one bound wins.
                If Request.QueryString("CalledFrom") = "Project" Then
                    If e.Item.Cells(2).Text.Trim = Request.QueryString("TransactionInvNum") Then
                        gridMI.SelectedIndex = e.Item.ItemIndex
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Cell 0 of the clicked row holds the RecurringID GUID.
    ''' </summary>
    Protected Sub gridMI_DeleteCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridMI.DeleteCommand
        Dim strSQL As String = ""

        Try

            ' Parsing through New Guid puts the ID into standard hyphenated form and throws on
            ' malformed text, which lands in the Catch.
            Dim sRecurringID As String = New Guid(e.Item.Cells(0).Text.Trim).ToString()

            ' SQL Server takes the GUID as a braced string, while the Jet provider needs the {guid
            ' {...}} literal form.
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                strSQL = "DELETE FROM RecurringSchedules WHERE RecurringID ='{" & sRecurringID & "}'"
            Else
                strSQL = "DELETE FROM RecurringSchedules WHERE RecurringID ={guid {" & sRecurringID & "}}"
            End If

            ' Only when a row was actually removed is the message shown and the grid rebound; zero
            ' affected rows leaves the page unchanged.
            If gf_ExecuteQuery(Session("cnGlobal"), strSQL) > 0 Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(Billing_MemorizedInvoicesMain), "Alert Message", "<script language=Javascript>gf_DisplayUpdateAddMessage('Data Deleted Successfully.','MID') ; </script>")
                fp_FillGrid()
            End If

        Catch ex As Exception
            ' Any failure, from GUID parsing or the query, ends in this alert only.
            Alert.Show("Unable to delete the record.", "alert")
        End Try

    End Sub

    ''' <summary>
    ''' Sends the user back to whichever page opened the editor, based on CalledFrom. A CalledFrom
    ''' value not listed here does nothing. Without CalledFrom, the grid is shown again and rebound
    ''' so edits appear.
    ''' </summary>
    Protected Sub cmdEditClose_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdEditClose.Click
        If Not Request.QueryString("CalledFrom") Is Nothing Then
            If Request.QueryString("CalledFrom") = "MI" Then 'Manual Invoice
                Response.Redirect("ManualInvoice.aspx")
            ElseIf Request.QueryString("CalledFrom") = "IR" Then 'Invoice Review
                Response.Redirect("InvReview.aspx")
            ElseIf Request.QueryString("CalledFrom") = "RH" Then 'Retainer History
                Response.Redirect("..\Billing\RetainerHistory.aspx")
            ElseIf Request.QueryString("CalledFrom") = "Project" Then 'Project
                ' In project mode txtInvoice holds the project ID (set from cell 2 or
                ' TransactionInvNum), so it identifies the project to reopen.
                Response.Redirect("../Project/ProjectEdit.aspx?ProjectID=" & Server.UrlEncode(txtInvoice.Text.Trim))
            End If
        Else
            fp_HideShowControls("HIDE_EDIT_PANEL")
            fp_FillGrid()
        End If
    End Sub

    ''' <summary>
    ''' Passes Nothing for both arguments, which works because the image-button handler does not
    ''' read them.
    ''' </summary>
    Protected Sub lnkEditClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkEditClose.Click
        cmdEditClose_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Closing is done client-side by LogoutNavigator; the server only registers the script.
    ''' </summary>
    Protected Sub cmdClose_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClose.Click
        Page.ClientScript.RegisterClientScriptBlock(GetType(Billing_MemorizedInvoicesMain), "Alert Message", "<script language=Javascript> LogoutNavigator(); </script>")
    End Sub

    Protected Sub lnkClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkClose.Click
        Page.ClientScript.RegisterClientScriptBlock(GetType(Billing_MemorizedInvoicesMain), "Alert Message", "<script language=Javascript> LogoutNavigator(); </script>")
    End Sub

    ''' <summary>
    ''' The image button and link share one routine, so both paths insert the same way.
    ''' </summary>
    Protected Sub cmdSave_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSave.Click
        'MEMORIZE BUTTON CLICKED
        fp_SaveSchedule()
    End Sub

    Protected Sub lnkSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        fp_SaveSchedule()
    End Sub

    Protected Sub cmdUpdate_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdUpdate.Click
        fp_UpdateSchedule()
    End Sub

    Protected Sub lnkUpdate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkUpdate.Click
        fp_UpdateSchedule()
    End Sub

    ''' <summary>
    ''' Client attributes are reattached on every render, so they hold after any postback or panel
    ''' switch.
    ''' </summary>
    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender

        ' Each picker opens the list page with reqtextbxName naming the text box that receives the
        ' chosen employee, and first marks the matching processing option through selectOptionBox.
        lstEmp1.Attributes.Add("onclick", "javascript:selectOptionBox(1);var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=2&ReqObj=1&reqtextbxName=txtProcessedByEmp&flts=True&SkipEmployeeControl=True&ShowSupervisor=True','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();")
        lstEmp2.Attributes.Add("onclick", "javascript:selectOptionBox(2);var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=2&ReqObj=1&reqtextbxName=txtInformToEmp&flts=True&SkipEmployeeControl=True&ShowSupervisor=True','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();")

        txtProcessedByEmp.Attributes.Add("onclick", "javascript:selectOptionBox(1);")
        ' Any text containing '[' is cleared before GetItems searches the session table that
        ' fp_FillEmployeeID stored under 'MemoInvoiceTableAjax'; autocomplete is turned off so the
        ' browser's own suggestions don't cover the match list.
        txtProcessedByEmp.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'MemoInvoiceTableAjax',true)")
        txtProcessedByEmp.Attributes.Add("autocomplete", "off")
        txtProcessedByEmp.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtProcessedByEmp')")

        txtInformToEmp.Attributes.Add("onclick", "javascript:selectOptionBox(2);")
        txtInformToEmp.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'MemoInvoiceTableAjax',true)")
        txtInformToEmp.Attributes.Add("autocomplete", "off")
        txtInformToEmp.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtInformToEmp')")

        ' This is a browser-side keystroke filter only; the server still converts txtRepeat with
        ' CInt when saving.
        txtRepeat.Attributes.Add("onkeypress", "javascript:return NumericOnly(event)")

        txtName.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtName.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")

        txtMemo.Attributes.Add("onblur", "javascript:CleanStringMemoNotes(this)")
        txtMemo.Attributes.Add("onkeypress", "javascript:return AlphaNumericMemoOnly(event)")

        txtDescription.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtDescription.Attributes.Add("onkeypress", "javascript:return AlphaNumericMemoOnly(event)")

        txtLastInvoiceNo.Attributes.Add("onkeypress", "javascript:return NumericOnly(event)")

        txtSuffix.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtSuffix.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")

        txtPrefix.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtPrefix.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")

        ' The invoice picker opens MemorizedInvoicesList in its own window, and the trailing
        ' return false keeps the image button from posting back.
        lnkInvoice.Attributes.Add("href", "javascript:var Nwnd= window.open('MemorizedInvoicesList.aspx','MemorizedInvoices','status=0,top=200,left=50,toolbar=0,width=700,height=600,scrollbars=1,resizable=0');Nwnd.focus();")
        cmdInvoice.Attributes.Add("onclick", "javascript:var Nwnd= window.open('MemorizedInvoicesList.aspx','MemorizedInvoices','status=0,top=200,left=50,toolbar=0,width=700,height=600,scrollbars=1,resizable=0');Nwnd.focus();return false;")

    End Sub

    Protected Sub lnkRefresh_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkRefresh.Click
        cmdRefresh_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Clearing the selection first keeps a stale row from staying highlighted after the rebind.
    ''' </summary>
    Protected Sub cmdRefresh_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdRefresh.Click
        gridMI.SelectedIndex = -1
        fp_FillGrid()
    End Sub

    ''' <summary>
    ''' The text-changed postback returns focus to the same employee box.
    ''' </summary>
    Protected Sub txtInformToEmp_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtInformToEmp.TextChanged
        txtInformToEmp.Focus()
    End Sub

    Protected Sub txtProcessedByEmp_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtProcessedByEmp.TextChanged
        txtProcessedByEmp.Focus()
    End Sub

    ''' <summary>
    ''' Builds the grid table in two passes. First it loads every schedule with empty placeholder
    ''' columns, then it fills those placeholders from a joined query on TransactionID, and finally
    ''' it overrides the amount and client from the Project table. The result is bound to gridMI.
    ''' </summary>
    Private Sub fp_FillGrid()

        Dim sSQL As String = ""
        Dim strColumnSnippet As String = ""
        Dim rsTemp As New DataTable
        Dim rsBillTable As DataTable
        Dim objRow As DataRow
        Dim objRow1 As DataRow
        Dim objRowBill As DataRow
        Dim objRowProject As DataRow
        Try
            ' The placeholder columns exist only so rsTemp has InvoiceNumber, ProjID, InvBillAmt
            ' and ClientID columns to write into later.
            sSQL = "SELECT RecurringSchedules.*, '' AS InvoiceNumber, ProjectID AS ProjID, '' AS InvBillAmt, '' AS ClientID" & " FROM RecurringSchedules"

            ' Each joined value takes the TransactionTable value when present and the
            ' RetainerHistory value otherwise. SQL Server uses CASE and Jet uses IIF for the same
            ' rule.
            If Session("gs_DataProvider").ToString.ToUpper = "SQL" Then
                strColumnSnippet = "(SELECT CASE WHEN(TransactionTable.ClientID IS NULL) THEN RetainerHistory.ClientID" & " ELSE TransactionTable.ClientID END) AS ClientID, "

                strColumnSnippet = strColumnSnippet & "(SELECT CASE WHEN(TransactionTable.TransactionInvNum IS NULL)" & " THEN RetainerHistory.TransactionInvNum ELSE TransactionTable.TransactionInvNum END) AS InvoiceNumber, "

                strColumnSnippet = strColumnSnippet & "(SELECT CASE WHEN(TransactionTable.ProjectID IS NULL)" & " THEN RetainerHistory.ProjectID ELSE TransactionTable.ProjectID END) AS ProjID, "

                strColumnSnippet = strColumnSnippet & "(SELECT CASE WHEN(TransactionTable.TransactionInvBillAmt IS NULL)" & " THEN RetainerHistory.TransactionInvBillAmt" & " ELSE TransactionTable.TransactionInvBillAmt END) AS InvBillAmt, "

                strColumnSnippet = strColumnSnippet & "(SELECT CASE WHEN(TransactionTable.TransactionID IS NULL)" & " THEN RetainerHistory.TransactionID" & " ELSE TransactionTable.TransactionID END) AS TID "

            Else
                strColumnSnippet = "IIF(TransactionTable.ClientID IS NULL, RetainerHistory.ClientID, TransactionTable.ClientID) AS ClientID, "

                strColumnSnippet = strColumnSnippet & "IIF(TransactionTable.TransactionInvNum IS NULL, RetainerHistory.TransactionInvNum," & " TransactionTable.TransactionInvNum) AS InvoiceNumber, "

                strColumnSnippet = strColumnSnippet & "IIF(TransactionTable.ProjectID IS NULL, RetainerHistory.ProjectID," & " TransactionTable.ProjectID) AS ProjID, "

                strColumnSnippet = strColumnSnippet & "IIF(TransactionTable.TransactionInvBillAmt IS NULL," & " RetainerHistory.TransactionInvBillAmt, TransactionTable.TransactionInvBillAmt) AS InvBillAmt, "

                strColumnSnippet = strColumnSnippet & "IIF(TransactionTable.TransactionID IS NULL, RetainerHistory.TransactionID," & " TransactionTable.TransactionID) AS TID "
            End If

            ' Left joins keep schedules that have no matching transaction. TID carries the
            ' TransactionID back, so results can be matched to rsTemp rows.
            strColumnSnippet = strColumnSnippet & "FROM (RecurringSchedules LEFT JOIN TransactionTable ON" & " RecurringSchedules.TransactionID = TransactionTable.TransactionID) "

            strColumnSnippet = strColumnSnippet & "LEFT JOIN RetainerHistory" & " ON RecurringSchedules.TransactionID = RetainerHistory.TransactionID;"

            rsTemp = gf_GetDataTable2(Session("cnGlobal"), sSQL)

            If Not strColumnSnippet.Trim = "" Then

                rsBillTable = gf_GetDataTable2(Session("cnGlobal"), "SELECT " & strColumnSnippet)

                ' Every rsTemp row with the same TransactionID receives the joined values. Rows
                ' matching no joined row keep the empty placeholders.
                For Each objRowBill In rsBillTable.Rows

                    For Each objRow1 In rsTemp.Select("TransactionID='" & objRowBill("TID").ToString & "'")

                        objRow1("InvoiceNumber") = objRowBill("InvoiceNumber")
                        objRow1("ProjID") = objRowBill("ProjID")
                        objRow1("InvBillAmt") = objRowBill("InvBillAmt")
                        objRow1("ClientID") = objRowBill("ClientID")
                    Next
                Next

                rsBillTable = Nothing
                ' This pass runs after the transaction pass, so a schedule whose ProjID matches a
                ' project shows that project's ProjectConAmt and ClientID, replacing any
                ' transaction values.
                rsBillTable = gf_GetDataTable2(Session("cnGlobal"), "SELECT ProjectID, ProjectConAmt, ClientID FROM Project;")

                For Each objRowProject In rsBillTable.Rows
                    ' Quotes are doubled because DataTable.Select parses the filter as an
                    ' expression with single-quoted strings.
                    For Each objRow In rsTemp.Select("ProjID='" & objRowProject("ProjectID").ToString.Replace("'", "''") & "'")

                        objRow("InvBillAmt") = objRowProject("ProjectConAmt")
                        objRow("ClientID") = objRowProject("ClientID")
                    Next
                Next
            End If

            ' Binding raises ItemDataBound for each row, which sets the icons, button states and
            ' project-row selection.
            gridMI.DataSource = rsTemp
            gridMI.DataBind()
        Catch ex As Exception
            Alert.Show("Unable to load the memorized invoices.", "alert")
        End Try
    End Sub

    ''' <summary>
    ''' Switches between the grid view and the edit view. Panels are hidden with CSS display rather
    ''' than Visible, so the hidden panel is still rendered and its control values survive the
    ''' switch. The toolbar buttons and help topic follow the mode, and an unrecognised mode changes
    ''' nothing.
    ''' </summary>
    Private Sub fp_HideShowControls(ByVal pMode As String)

        '#IF Hide Edit Panel and show Grid

        If pMode = "HIDE_EDIT_PANEL" Then

            ' Grid mode: only invoice picker, refresh and close are offered, and help points at
            ' the list topic.
            pnlEditPanel.Style.Add("display", "none")
            pnlMain.Style.Add("display", "block")

            cmdSave.Visible = False
            lnkSave.Visible = False

            cmdUpdate.Visible = False
            lnkUpdate.Visible = False

            cmdEditClose.Visible = False
            lnkEditClose.Visible = False

            cmdInvoice.Visible = True
            lnkInvoice.Visible = True

            cmdRefresh.Visible = True
            lnkRefresh.Visible = True

            cmdClose.Visible = True
            lnkClose.Visible = True

            cmdHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/Memorized_Invoices_List.htm',false); return false;")
            lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/Memorized_Invoices_List.htm',false)")


            ' Hide Grid and Show Edit Panel
        ElseIf pMode = "HIDE_GRID" Then

            ' Edit mode places the panel just below the toolbar and offers save, update and
            ' close-edit. Callers hide whichever of save or update does not apply.
            pnlEditPanel.Style.Add("display", "block")
            pnlEditPanel.Style.Add("top", "46px")
            pnlMain.Style.Add("display", "none")

            cmdSave.Visible = True
            lnkSave.Visible = True

            cmdUpdate.Visible = True
            lnkUpdate.Visible = True

            cmdEditClose.Visible = True
            lnkEditClose.Visible = True

            cmdInvoice.Visible = False
            lnkInvoice.Visible = False

            cmdRefresh.Visible = False
            lnkRefresh.Visible = False

            cmdClose.Visible = False
            lnkClose.Visible = False

            cmdHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/Automatic_Billing.htm',false);return false;")
            lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/Automatic_Billing.htm',false)")

        End If
    End Sub

    ''' <summary>
    ''' Rewrites the schedule behind the currently selected grid row, so it needs
    ''' gridMI.SelectedItem, which the DataGrid keeps across postbacks. Checks run in order; each
    ''' failure shows an alert, focuses the field and exits before anything is written. Values are
    ''' encoded the same way as in fp_SaveSchedule so the selection handler can decode them.
    ''' </summary>
    Private Sub fp_UpdateSchedule()

        Dim sSQL As String = ""

        Dim dtNextInvDate As String
        Dim iAlertType As Integer
        Dim strEndDate As String

        sSQL = "UPDATE RecurringSchedules SET "
        Try

            'CHECKING ALL THE NECESSARY FIELDS
            If txtName.Text.Trim = "" Then
                Alert.Show("Please enter memorized record name.", "alert")
                txtName.Focus()
                Exit Sub

            ElseIf Not txtName.Text.Trim.ToUpper = gridMI.SelectedItem.Cells(4).Text.ToUpper Then
                ' The duplicate-name check runs only when the name differs from the stored one
                ' ignoring case, so keeping the current name, or changing only its letter case,
                ' never counts as a clash with itself.
                If gf_ExecuteQueryScalar("SELECT Count(RecurringName) FROM RecurringSchedules WHERE " &
                       "RecurringName='" & txtName.Text.Trim.Replace("'", "''") & "'", Session("CnGlobal")) <> "0" Then

                    Alert.Show("The Record name you entered already exists, please chose different one.", "alert")
                    txtName.Focus()
                    Exit Sub
                End If
            End If

            ' Never-expires writes only RecurOption 1 and leaves the stored RecurValue as it is.
            If optNeverExpires.Checked Then
                sSQL = sSQL & "RecurOption = 1, "
            ElseIf optEndDate.Checked Then
                sSQL = sSQL & "RecurOption = 2, "
                strEndDate = gf_ConvertDateToString(ddEndDay.SelectedItem.Text, ddEndMonth.SelectedItem.Text, ddEndYear.SelectedItem.Text)
                ' An end date is stored as an OLE Automation date number, which the selection
                ' handler reads back with FromOADate.
                sSQL = sSQL & "RecurValue = " & CDate(strEndDate).ToOADate & ", "
            Else
                If txtRepeat.Text = "" Then
                    Alert.Show("Please enter the number of times to generate the invoice.", "alert")
                    txtRepeat.Focus()
                    Exit Sub
                End If

                sSQL = sSQL & "RecurOption = 3, "

                ' A repeat count is stored as a span in days from the start date. Example, monthly
                ' with 3 from 31 Jan in a non-leap year: AddMonths gives 30 Apr, which is 89 days.
                strEndDate = txtRepeat.Text

                Dim StrtDate As Date = CDate(gf_ConvertDateToString(ddStartDay.SelectedItem.Text, ddStartMonth.SelectedItem.Text, ddStartYear.SelectedItem.Text))
                Select Case ddFrequency.SelectedValue.ToUpper
                    Case "YEARLY"
                        ' Yearly and quarterly also add calendar months or years, so the day span
                        ' varies with leap years and month lengths; weekly is always 7 days per
                        ' repeat.
                        strEndDate = DateDiff(DateInterval.Day, StrtDate, StrtDate.AddYears(1 * CInt(strEndDate)))
                    Case "MONTHLY"
                        strEndDate = DateDiff(DateInterval.Day, StrtDate, StrtDate.AddMonths(CInt(strEndDate)))
                    Case "QUARTERLY"
                        strEndDate = DateDiff(DateInterval.Day, StrtDate, StrtDate.AddMonths(3 * CInt(strEndDate)))
                    Case "WEEKLY"
                        strEndDate = DateDiff(DateInterval.Day, StrtDate, StrtDate.AddDays((7 * CInt(strEndDate))))
                End Select

                sSQL = sSQL & "RecurValue = " & strEndDate & ", "
            End If

            ' AlertType 1 stores the processing employee and AlertType 2 the employee to inform,
            ' both in the same EmployeeID column.
            If optProcessedBy.Checked Then
                sSQL = sSQL & "AlertType = 1, "

                If txtProcessedByEmp.Text.Trim = "" Then
                    Alert.Show("Please specify to whom the invoice will be shown for processing.", "alert")
                    txtProcessedByEmp.Focus()
                    Exit Sub
                End If

                sSQL = sSQL & "EmployeeID = '" & txtProcessedByEmp.Text.Trim.Replace("'", "''") & "', "
            Else
                sSQL = sSQL & "AlertType = 2, "

                If txtInformToEmp.Text.Trim = "" Then
                    Alert.Show("Please specify to who will be notified about the processing of invoice.", "alert")
                    txtInformToEmp.Focus()
                    Exit Sub
                End If

                sSQL = sSQL & "EmployeeID = '" & txtInformToEmp.Text.Trim.Replace("'", "''") & "', "
            End If

            ' Base transaction option: 1 for the next invoice number, 2 for a custom number. The
            ' release flags add to it below.
            If optNextInvoiceNo.Checked Then
                iAlertType = 1
            Else
                iAlertType = 2
            End If

            If optCustomInvoiceNo.Checked Then
                If txtLastInvoiceNo.Text = "" Then
                    Alert.Show("You have selected to use custom invoice number, Please specify the one.", "alert")
                    txtLastInvoiceNo.Focus()
                    Exit Sub
                Else
                    ' The limit counts prefix, number and suffix together, not the two separators.
                    ' Focus goes to the suffix if filled, else the prefix, else the number.
                    If txtLastInvoiceNo.Text.Length + txtPrefix.Text.Length + txtSuffix.Text.Length > 93 Then
                        Alert.Show("The Custom Invoice Number length exceeds the maximum limit of 93 characters.", "alert")
                        If txtSuffix.Text <> "" Then
                            txtSuffix.Focus()
                        ElseIf txtPrefix.Text <> "" Then
                            txtPrefix.Focus()
                        Else
                            txtLastInvoiceNo.Focus()
                        End If
                        Exit Sub
                    End If
                End If
            End If

            'OTHER SETTINGS
            If chkReleaseTime.Checked = True Then
                ' Example: next number with expenses released only gives 1+6 = 7; custom with time
                ' released gives 2+3 = 5.
                iAlertType = iAlertType + 3
            End If

            If chkReleaseExpenses.Checked = True Then
                iAlertType = iAlertType + 6
            End If

            'TRANSACTION OPTION
            sSQL = sSQL & "TransactionOption = " & iAlertType & ", "

            'RECORD NAME
            sSQL = sSQL & "RecurringName = '" & txtName.Text.Trim.Replace("'", "''") & "', "

            ' An empty description is written as an empty string.
            If Not txtDescription.Text = "" Then
                sSQL = sSQL & "Description = '" & txtDescription.Text.Trim.Replace("'", "''") & "', "
            Else
                sSQL = sSQL & "Description = '', "
            End If

            'FREQUENCY
            sSQL = sSQL & "Frequency = '" & ddFrequency.SelectedValue.Replace("'", "''") & "', "

            'STARTDATE
            dtNextInvDate = gf_ConvertDateToString(ddStartDay.SelectedItem.Text, ddStartMonth.SelectedItem.Text, ddStartYear.SelectedItem.Text)
            ' Jet needs a #-delimited date literal while SQL Server takes a quoted string; both
            ' come from MakeUSDATE.
            If UCase(Session("gs_DataProvider")) = "JET" Then
                sSQL = sSQL & "StartDate = #" & MakeUSDATE(CDate(dtNextInvDate), False) & "#, "
            Else
                sSQL = sSQL & "StartDate = '" & MakeUSDATE(CDate(dtNextInvDate), False) & "', "
            End If

            'NEXT INVOICE NUMBER
            sSQL = sSQL & "NextInvNo = '" & txtPrefix.Text.Replace("'", "''") & Chr(254) & txtLastInvoiceNo.Text.Replace("'", "''") & Chr(254) & txtSuffix.Text.Replace("'", "''") & "', "

            'MEMO
            sSQL = sSQL & "RecMemo = '" & txtMemo.Text.Trim.Replace("'", "''") & "', "

            ' When a row that was inactive is switched back to active, ProcessCounter is raised to
            ' the days elapsed since the start date if it was lower. Example: start 10 days ago
            ' with counter 3 writes 10, while a counter of 12 is left alone.
            If CType(gridMI.SelectedItem.FindControl("chkGridInactive"), CheckBox).Checked = True Then
                If chkInactive.Checked = False Then

                    If CInt(gridMI.SelectedItem.Cells(18).Text) < DateDiff(DateInterval.Day, CDate(dtNextInvDate), Date.Now.Date) Then

                        sSQL = sSQL & "ProcessCounter = " & DateDiff(DateInterval.Day, CDate(dtNextInvDate), Date.Now.Date) & ", "
                    End If
                End If
            End If
            ' CInt of a Boolean in Visual Basic gives -1 for True and 0 for False, so isInActive
            ' is stored as -1 or 0; the same holds for the other checkbox columns.
            sSQL = sSQL & "isInActive = " & CInt(chkInactive.Checked) & ", "

            ' Updating also replaces CreatedBy with the current user.
            sSQL += "CreatedBy = '" & Replace(Session("gs_UserID"), "'", "''") & "', "

            sSQL = sSQL & "UseMemoOnInvoice = " & CInt(chkUseMemo.Checked) & ", "

            sSQL = sSQL & "ProcessAsDraft = " & CInt(chkProcessAsDraft.Checked) & ", "

            ' The selected row's ID is parsed into GUID form, and a malformed cell throws into the
            ' Catch.
            Dim sRecurringID As String = New Guid(gridMI.SelectedItem.Cells(0).Text.Trim).ToString()

            ' LastUpdated is stored as UTC and must stay the last SET item, because it has no
            ' trailing comma before the WHERE.
            If UCase(Session("gs_DataProvider")) = "JET" Then
                sSQL = sSQL & "LastUpdated = #" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "#"
                sSQL = sSQL & " WHERE RecurringID= {guid {" & sRecurringID & "}} "
            Else
                sSQL = sSQL & "LastUpdated = '" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                sSQL = sSQL & " WHERE RecurringID= '{" & sRecurringID & "}'"
            End If

            ' The success message is registered once the statement runs without an exception.
            gf_ExecuteQuery(Session("cnGlobal"), sSQL)

            Page.ClientScript.RegisterClientScriptBlock(GetType(Billing_MemorizedInvoicesMain), "Conformation Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Invoice updated successfully!'); </script>")


        Catch ex As Exception
            Alert.Show("Unable to update the invoice.", "alert")
        End Try

    End Sub

    ''' <summary>
    ''' Inserts a new schedule. FieldList and strSQLValues grow in step, each column appended
    ''' together with its value, so any new column must be added to both at the same point.
    ''' Validation matches fp_UpdateSchedule, except that the name must not exist on any row at all.
    ''' </summary>
    Private Sub fp_SaveSchedule()
        Dim StrSQL As String = ""
        Dim strSQLValues As String = ""
        Dim FieldList As String = ""
        Dim dtNextInvDate As String
        Dim iAlertType As Integer
        Dim strEndDate, NEWID As String


        Try
            'CHECKING ALL THE NECESSARY FIELDS
            If txtName.Text.Trim = "" Then
                Alert.Show("Please enter memorized record name.", "alert")
                txtName.Focus()
                Exit Sub

            ElseIf gf_ExecuteQueryScalar("SELECT Count(RecurringName) FROM RecurringSchedules WHERE " & _
                                         "RecurringName='" & txtName.Text.Trim.Replace("'", "''") & "'", Session("CnGlobal")) <> "0" Then

                Alert.Show("The Record name you entered already exists, please chose different one.", "alert")
                txtName.Focus()
                Exit Sub
            End If

            ' Never-expires writes RecurValue 0 alongside RecurOption 1.
            If optNeverExpires.Checked Then
                FieldList = "RecurOption, "
                strSQLValues = "1, "

                FieldList = FieldList & "RecurValue, "
                strSQLValues = strSQLValues & "0, "
            ElseIf optEndDate.Checked Then
                FieldList = "RecurOption, "
                strSQLValues = "2, "

                strEndDate = gf_ConvertDateToString(ddEndDay.SelectedItem.Text, ddEndMonth.SelectedItem.Text, ddEndYear.SelectedItem.Text)
                FieldList = FieldList & "RecurValue, "
                ' The end date is stored as an OLE Automation number, as in update.
                strSQLValues = strSQLValues & CDate(strEndDate).ToOADate & ", "
            Else
                If txtRepeat.Text = "" Then
                    Alert.Show("Please enter the number of times to generate the invoice.", "alert")
                    txtRepeat.Focus()
                    Exit Sub
                End If

                FieldList = "RecurOption, "
                strSQLValues = "3, "

                FieldList = FieldList & "RecurValue, "

                strEndDate = txtRepeat.Text

                ' The repeat count becomes a day span from the start date. Example, weekly with 4
                ' gives 28 days.
                Dim StrtDate As Date = CDate(gf_ConvertDateToString(ddStartDay.SelectedItem.Text, ddStartMonth.SelectedItem.Text, ddStartYear.SelectedItem.Text))
                Select Case ddFrequency.SelectedValue.ToUpper
                    Case "YEARLY"
                        strEndDate = DateDiff(DateInterval.Day, StrtDate, StrtDate.AddYears(1 * CInt(strEndDate)))
                    Case "MONTHLY"
                        strEndDate = DateDiff(DateInterval.Day, StrtDate, StrtDate.AddMonths(CInt(strEndDate)))
                    Case "QUARTERLY"
                        strEndDate = DateDiff(DateInterval.Day, StrtDate, StrtDate.AddMonths(3 * CInt(strEndDate)))
                    Case "WEEKLY"
                        strEndDate = DateDiff(DateInterval.Day, StrtDate, StrtDate.AddDays(CDbl(7 * CInt(strEndDate))))
                End Select

                strSQLValues = strSQLValues & strEndDate & ", "
            End If

            If optProcessedBy.Checked Then
                FieldList = FieldList & "AlertType,"
                strSQLValues = strSQLValues & "1, "

                If txtProcessedByEmp.Text.Trim = "" Then
                    Alert.Show("Please specify to whom the invoice will be shown for processing.", "alert")
                    txtProcessedByEmp.Focus()
                    Exit Sub
                End If

                FieldList = FieldList & "EmployeeID, "
                strSQLValues = strSQLValues & "'" & txtProcessedByEmp.Text.Trim.Replace("'", "''") & "', "
            Else
                FieldList = FieldList & "AlertType, "
                strSQLValues = strSQLValues & "2, "

                If txtInformToEmp.Text.Trim = "" Then
                    Alert.Show("Please specify to who will be notified about the processing of invoice.", "alert")
                    txtInformToEmp.Focus()
                    Exit Sub
                End If

                FieldList = FieldList & "EmployeeID, "
                strSQLValues = strSQLValues & "'" & txtInformToEmp.Text.Trim.Replace("'", "''") & "', "
            End If

            If optNextInvoiceNo.Checked Then
                iAlertType = 1
            Else
                iAlertType = 2
            End If

            If optCustomInvoiceNo.Checked Then
                If txtLastInvoiceNo.Text = "" Then
                    Alert.Show("You have selected to use custom invoice number, Please specify the one.", "alert")
                    txtLastInvoiceNo.Focus()
                    Exit Sub
                Else
                    If txtLastInvoiceNo.Text.Length + txtPrefix.Text.Length + txtSuffix.Text.Length > 93 Then
                        Alert.Show("The Custom Invoice Number length exceeds the maximum limit of 93 characters.", "alert")
                        If txtSuffix.Text <> "" Then
                            txtSuffix.Focus()
                        ElseIf txtPrefix.Text <> "" Then
                            txtPrefix.Focus()
                        Else
                            txtLastInvoiceNo.Focus()
                        End If
                        Exit Sub
                    End If
                End If
            End If

            'OTHER SETTINGS
            If chkReleaseTime.Checked = True Then
                iAlertType = iAlertType + 3
            End If

            If chkReleaseExpenses.Checked = True Then
                iAlertType = iAlertType + 6
            End If

            'TRANSACTION OPTION
            FieldList = FieldList & "TransactionOption, "
            ' TransactionOption uses the same sum as update: base 1 or 2, plus 3 and plus 6 for
            ' the release options.
            strSQLValues = strSQLValues & iAlertType & ", "

            'RECORD NAME
            FieldList = FieldList & "RecurringName, "
            strSQLValues = strSQLValues & "'" & txtName.Text.Trim.Replace("'", "''") & "', "

            FieldList = FieldList & "Description, "
            strSQLValues = strSQLValues & "'" & txtDescription.Text.Trim.Replace("'", "''") & "', "

            'FREQUENCY
            FieldList = FieldList & "Frequency, "
            strSQLValues = strSQLValues & "'" & ddFrequency.SelectedValue.Replace("'", "''") & "', "

            'STARTDATE
            dtNextInvDate = gf_ConvertDateToString(ddStartDay.SelectedItem.Text, ddStartMonth.SelectedItem.Text, ddStartYear.SelectedItem.Text)
            If UCase(Session("gs_DataProvider")) = "JET" Then
                FieldList = FieldList & "StartDate, "
                strSQLValues = strSQLValues & "#" & MakeUSDATE(CDate(dtNextInvDate), False) & "#, "
            Else
                FieldList = FieldList & "StartDate, "
                strSQLValues = strSQLValues & "'" & MakeUSDATE(CDate(dtNextInvDate), False) & "', "
            End If

            'NEXT INVOICE NUMBER
            FieldList = FieldList & "NextInvNo, "
            ' Prefix, number and suffix are joined with Chr(254); the selection handler splits on
            ' the same character.
            strSQLValues = strSQLValues & "'" & txtPrefix.Text.Replace("'", "''") & Chr(254) & txtLastInvoiceNo.Text.Replace("'", "''") & Chr(254) & txtSuffix.Text.Replace("'", "''") & "', "

            'MEMO
            FieldList = FieldList & "RecMemo, "
            strSQLValues = strSQLValues & "'" & txtMemo.Text.Trim.Replace("'", "''") & "', "

            FieldList = FieldList & "isInActive, "
            strSQLValues = strSQLValues & CInt(chkInactive.Checked) & ", "

            FieldList = FieldList & "CreatedBy, "
            strSQLValues += "'" & Replace(Session("gs_UserID"), "'", "''") & "', "

            FieldList = FieldList & "UseMemoOnInvoice, "
            strSQLValues = strSQLValues & CInt(chkUseMemo.Checked) & ", "

            FieldList = FieldList & "BQTableID, "
            ' BQTableID follows the calling page: 0 for manual invoice or invoice review, 2 for a
            ' project, and 1 for any other caller. Only project schedules also get ProjectID,
            ' taken from txtInvoice, and ProcessAsDraft.
            If Request.QueryString("CalledFrom") = "MI" Or Request.QueryString("CalledFrom") = "IR" Then
                strSQLValues = strSQLValues & "0, "
            ElseIf Request.QueryString("CalledFrom") = "Project" Then
                strSQLValues = strSQLValues & "2, "

                FieldList = FieldList & "ProjectID, "
                strSQLValues = strSQLValues & "'" & txtInvoice.Text.Trim.Replace("'", "''") & "', "

                FieldList = FieldList & "ProcessAsDraft, "
                strSQLValues = strSQLValues & CInt(chkProcessAsDraft.Checked) & ", "
            Else
                strSQLValues = strSQLValues & "1, "
            End If

            FieldList = FieldList & "ProcessCounter, "
            ' New schedules start with ProcessCounter 0.
            strSQLValues = strSQLValues & "0, "

            ' Each insert gets a fresh GUID as its RecurringID.
            NEWID = Guid.NewGuid.ToString()

            If UCase(Session("gs_DataProvider")) = "JET" Then
                FieldList = FieldList & "RecurringID, "
                strSQLValues = strSQLValues & "{guid {" & NEWID & "}} , "

                FieldList = FieldList & "TransactionID, "
                ' On Jet the TransactionID from the query string is parsed through New Guid, so a
                ' missing or malformed value throws into the Catch. The SQL Server path wraps the
                ' raw value in braces instead.
                strSQLValues = strSQLValues & "{guid {" & New Guid(Request.QueryString("TransactionID")).ToString() & "}} , "

                ' LastUpdated is the last column and value, with no trailing comma, so it must
                ' stay last.
                FieldList = FieldList & "LastUpdated "
                strSQLValues = strSQLValues & "#" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "#"
            Else
                FieldList = FieldList & "RecurringID, "
                strSQLValues = strSQLValues & "'{" & NEWID & "}' , "

                FieldList = FieldList & "TransactionID, "
                strSQLValues = strSQLValues & "'{" & Replace(Request.QueryString("TransactionID"), "'", "''") & "}' , "

                FieldList = FieldList & "LastUpdated "
                strSQLValues = strSQLValues & "'" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
            End If

            ' Both lists end without a trailing comma because the LastUpdated branch is appended
            ' last.
            StrSQL = "INSERT INTO RecurringSchedules(" & FieldList & ") VALUES(" & strSQLValues & ");"
            gf_ExecuteQuery(Session("cnGlobal"), StrSQL)

            Page.ClientScript.RegisterClientScriptBlock(GetType(Billing_MemorizedInvoicesMain), "Conformation Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Invoice memorized successfully!'); </script>")
            ' Save is disabled after a successful insert so a second click cannot add the same
            ' schedule twice; the name check would also reject it.
            cmdSave.Enabled = False
            lnkSave.Enabled = False
        Catch ex As Exception
            Alert.Show("Unable to memorize the invoice.", "alert")
        End Try
    End Sub

    ''' <summary>
    ''' Builds the employee lookup table for the autocomplete boxes from active employees. Column 0
    ''' is the EmployeeID and column 1 the ID followed by the first name, and the table is stored in
    ''' session.
    ''' </summary>
    Private Sub fp_FillEmployeeID()

        Dim rsTemp As DataTable
        Dim objRow As DataRow = Nothing
        Dim sSQL As String

        Try
            ' On SQL Server, coalesce keeps a missing first name from turning the whole label into
            ' null. Jet's & operator treats null as empty text.
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                sSQL = "SELECT  EmployeeID, EmployeeID + ' |. ' + coalesce(EmpFName,'')  as ID "
            Else
                sSQL = "SELECT EmployeeID, EmployeeID & "" |. "" & EmpFName  as ID "
            End If

            sSQL = sSQL & " FROM Employee WHERE Status = 'Active';"
            rsTemp = gf_GetDataTable(Session("CnGlobal"), sSQL, 1, 10, Session("MaximumRecords"), True)

            ' A SUPERVISOR entry is put at the top of the list in both columns.
            objRow = rsTemp.NewRow
            objRow(0) = "SUPERVISOR"
            objRow(1) = "SUPERVISOR"
            rsTemp.Rows.InsertAt(objRow, 0)

            ' GetItems on the client reads this key, as wired in PreRender.
            Session("MemoInvoiceTableAjax") = rsTemp

        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Opens the edit panel for a caller identified by CalledFrom, using the invoice number and
    ''' amount from the query string. It starts in add mode with Update hidden, and a project that
    ''' already has a schedule switches it to update mode.
    ''' </summary>
    Protected Sub fp_fillEditPanel()

        Dim TotalRows As String

        fp_HideShowControls("HIDE_GRID")

        txtInvoice.Text = Request.QueryString("TransactionInvNum")
        txtAmount.Text = Request.QueryString("TransactionInvBillAmt")

        cmdUpdate.Visible = False
        lnkUpdate.Visible = False

        ' The frequency dropdown starts on its third entry.
        ddFrequency.SelectedIndex = 2

        If Request.QueryString("CalledFrom") = "Project" Then
            Try
                ' Counts existing schedules for the project ID passed as TransactionInvNum.
                TotalRows = gf_ExecuteQueryScalar("SELECT COUNT(*) FROM RecurringSchedules WHERE " & _
                                                "ProjectId='" & Replace(Request.QueryString("TransactionInvNum"), "'", "''") & "';", System.Web.HttpContext.Current.Session("cnGlobal"))
                ' An empty scalar result is treated as zero.
                If TotalRows.Trim = "" Then
                    TotalRows = "0"
                End If
                ' With an existing schedule, binding the grid lets ItemDataBound select the
                ' matching row, and the selection handler then fills the form and hides Save, so
                ' only Update is offered. Without one, the form is prefilled with the project ID
                ' as the name and pName as the description.
                If CDbl(TotalRows) > 0 Then
                    fp_FillGrid()
                    gridMI_SelectedIndexChanged(Nothing, Nothing)
                    cmdUpdate.Visible = True
                    lnkUpdate.Visible = True
                Else
                    lblInvoice.Text = Session("gs_Project_CusLabels_0") & " ID:"
                    txtDescription.Text = Request.QueryString("pName")
                    txtName.Text = Request.QueryString("TransactionInvNum")
                    ddFrequency.SelectedIndex = 2
                End If
                ' Project schedules never use the notify settings; they may be processed as draft,
                ' and the charge amount is hidden.
                pnlNotifySettings.Enabled = False
                chkProcessAsDraft.Enabled = True
                txtAmount.Visible = False
                lblchgAmt.Visible = False
            Catch ex As Exception

            End Try

        ElseIf Request.QueryString("CalledFrom") = "RH" Then
            ' Retainer history callers cannot release time or expenses, matching the lock the
            ' selection handler applies to retainer rows.
            chkReleaseTime.Enabled = False
            chkReleaseExpenses.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Loads the four memorized-invoice rights into ViewState: read, add, update, delete.
    ''' Everything starts allowed, and a right is removed only when security is on, the user is not
    ''' SUPERVISOR and its flag parses as 0.
    ''' </summary>
    Private Function fp_getUserSecurity() As Boolean

        Dim sRights As String
        Dim icount As Short
        Dim i As Short
        Dim arr(4) As Byte

        ' Defaults are stored first, so any path that skips the checks below leaves full access.
        ViewState("giMemInv_AllowRead") = True
        ViewState("giMemInv_AllowAddNew") = True
        ViewState("giMemInv_AllowUpdate") = True
        ViewState("giMemInv_AllowDelete") = True

        ' Flags start at 1, so fields missing from the rights string count as allowed.
        For icount = 0 To 4
            arr(icount) = "1"
        Next

        'IF SITE POLICIES IS APPLIED THE APPLY SECURITY RIGHTS
        sRights = gf_GetSecuritySettings(53, Session("gs_UserID"), Session("cnGlobal"), True, False)

        ' Empty fields between pipes become 1. Replace does not reuse overlapping matches, so it
        ' runs three times: "|||" becomes "|1||" and then "|1|1|".
        sRights = sRights.Replace("||", "|1|")
        sRights = sRights.Replace("||", "|1|")
        sRights = sRights.Replace("||", "|1|")

        ' One character is read at every second position, so each flag must be a single digit
        ' followed by a single '|'. Example: "1|0|1|1" gives flags 1, 0, 1, 1, which removes only
        ' the add right. A character that does not parse keeps its default 1.
        For icount = 0 To Len(Trim(sRights)) - 1 Step 2
            Try
                arr(i) = CByte(sRights.Substring(icount, 1))
            Catch ex As Exception
            End Try
            i = i + 1
        Next

        ' The user ID comparison ignores case, so any casing of SUPERVISOR keeps every right.
        If Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
            If arr(0) = 0 Then
                ViewState("giMemInv_AllowRead") = False
            End If
            If arr(1) = 0 Then
                ViewState("giMemInv_AllowAddNew") = False
            End If
            If arr(2) = 0 Then
                ViewState("giMemInv_AllowUpdate") = False
            End If
            If arr(3) = 0 Then
                ViewState("giMemInv_AllowDelete") = False
            End If
        End If


    End Function

    ''' <summary>
    ''' Applies the stored rights. A user without read access is stopped right away. Update and add
    ''' turn into disabled buttons, and delete and edit are applied per row in ItemDataBound.
    ''' </summary>
    Private Sub fp_ImplementSecurities()

        If ViewState("giMemInv_AllowRead") = False Then
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If

        ' Enabled is used here while fp_HideShowControls only changes Visible, so these buttons
        ' stay disabled whenever a panel switch shows them again.
        If ViewState("giMemInv_AllowUpdate") = False Then
            cmdUpdate.Enabled = False
            lnkUpdate.Enabled = False
        End If

        If ViewState("giMemInv_AllowAddNew") = False Then
            cmdSave.Enabled = False
            lnkSave.Enabled = False
        End If

    End Sub

End Class
