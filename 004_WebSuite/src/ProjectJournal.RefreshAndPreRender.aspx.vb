' Resets and saves the project journal page's grid and note editor, and attaches client-side
' behaviour just before rendering. fp_refresh reloads the grid, clears the selection and note, and
' resets the fb_isNew and fb_isNewUpdate flags. lnkSave_Click reads those same flags, together
' with the grid selection, to choose how fp_SaveRecord is called. Page_PreRender runs after the
' click handlers, so the Enabled state those handlers leave on Save and Delete decides whether the
' buttons are shown at all. Permissions come from session values, and outcomes are reported
' through window.status script blocks.
Imports System.Data.SqlClient
Imports System.Drawing.Color

Partial Public Class ProjectJournal
    Inherits System.Web.UI.Page

#Region " Variable Declaration "

#End Region

    ''' <summary>
    ''' Returns the page to its browse state; any exception is caught and only reported in the
    ''' status bar, so the steps after the failing one are skipped.
    ''' </summary>
    Private Sub fp_refresh(Optional ByVal target As String = "")
        Try
            fp_PopulateProjectJournalGrid(0, False)
            grdProjectJournal.SelectedIndex = -1
            pnlNewProjJoornal.Visible = False
            txtJournalNotes.Text = ""
            ' The original top offsets are kept in the custom attributes pnlInitialTop and
            ' grdInitialTop; if an attribute is empty, the current position is left unchanged.
            If Not String.IsNullOrEmpty(pnlBottom.Attributes("pnlInitialTop")) Then
                pnlBottom.Style("top") = pnlBottom.Attributes("pnlInitialTop")
            End If
            If Not String.IsNullOrEmpty(grdProjectJournal.Attributes("grdInitialTop")) Then
                grdProjectJournal.Style("top") = grdProjectJournal.Attributes("grdInitialTop")
            End If
            lstReporttypes.Visible = False
            fb_isNew = False
            fb_isNewUpdate = False
            ' The session value is converted implicitly to Boolean, so a missing entry (Nothing)
            ' becomes False and disables New.
            cmdNew.Enabled = Session("AllowAddNew_ProjectJournal")
            lnkNew.Enabled = Session("AllowAddNew_ProjectJournal")
            ' Save and Delete start disabled; Page_PreRender then hides them because their Enabled
            ' is False.
            cmdDelete.Enabled = False
            lnkDelete.Enabled = False
            cmdSave.Enabled = False
            lnkSave.Enabled = False
            ' The From/To date panel is only shown for the "Custom" period; Trim allows padded
            ' values.
            If ddPeriod.SelectedValue.Trim = "Custom" Then
                pnlFromTo.Visible = True
            Else
                pnlFromTo.Visible = False
            End If

            '''Prepare Default Display Settings
            If target <> "" Then
                fp_SaveDisplaySettings()
            End If


            cmdLinkFile.ToolTip = ""
            lnkLinkFile.ToolTip = ""
        Catch ex As Exception
            ' Every handler registers under the same type and key "Alert Message", and
            ' ClientScript emits a type/key pair only once per request, so only the first such
            ' script registered in a request reaches the browser.
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ProjectJournal), "Alert Message", "<script language=Javascript>window.status='Error Occurred!';</script>")
        End Try
    End Sub

    Protected Sub lnkSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        Try
            ' A note that is empty or only whitespace stops the save before any flag is checked.
            If txtJournalNotes.Text.Trim = "" Then
                Call Alert.Show("Journal Note is required field", "alert")
                Exit Sub
            End If
            ' In edit mode a record is saved only when a grid row is selected; the selection is
            ' then cleared and the grid reloaded.
            If fb_isNew = False Then
                If grdProjectJournal.SelectedIndex <> -1 Then   'To Save 
                    fp_SaveRecord(True)
                    grdProjectJournal.SelectedIndex = -1
                    fp_PopulateProjectJournalGrid(0, False)
                End If
            Else
                ' In new mode, fb_isNewUpdate picks the argument: True after re-enabling Save
                ' according to the update permission, otherwise False.
                If fb_isNewUpdate = True Then
                    cmdSave.Enabled = Session("AllowUpdate_ProjectJournal")
                    lnkSave.Enabled = Session("AllowUpdate_ProjectJournal")
                    fp_SaveRecord(True)
                Else
                    fp_SaveRecord(False)
                End If
            End If
            ' Reached only when no exception was raised, so at most one of the two status messages
            ' is registered.
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ProjectJournal), "Alert Message", "<script language=Javascript>window.status='Data saved Successfully';</script>")
        Catch ex As Exception
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ProjectJournal), "Alert Message", "<script language=Javascript>window.status='Error Occurred while trying to save data';</script>")
        End Try
    End Sub
    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        ' The confirm result is returned from onclick, so choosing Cancel stops the postback.
        If Session("AllowDelete_ProjectJournal") Then
            lnkDelete.Attributes.Add("onclick", "Javascript:return confirm('Are you sure you want to delete this record?');")
            cmdDelete.Attributes.Add("onclick", "Javascript:return confirm('Are you sure you want to delete this record?');")
        Else
            cmdDelete.Attributes.Remove("onclick")
        End If
        ' When opened with calledfrom=CS, closing calls the parent window's showHideoverlay, and
        ' its return value decides whether the close posts back.
        If Not Request.QueryString("calledfrom") Is Nothing Then
            If Request.QueryString("calledfrom") = "CS" Then
                lnkNewJournalClose.Attributes.Add("onclick", "javascript:return parent.showHideoverlay('','false');")
                cmdNewJournalClose.Attributes.Add("onclick", "javascript:return parent.showHideoverlay('','false');")
            End If
        End If

        ' Typing a '[' clears the box before GetItems looks up matches; browser autocomplete is
        ' turned off so it does not cover the lstMatch list, which onblur hides again.
        txtProjectID.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'ProjectJournalTableAjax',true)")
        txtProjectID.Attributes.Add("autocomplete", "off")
        txtProjectID.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtProjectID')")
        txtProjID.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'NewProjectJournalTableAjax',true)")
        txtProjID.Attributes.Add("autocomplete", "off")
        txtProjID.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtProjID')")
        cmdAddJournalCategory.Attributes.Add("onclick", "Javascript:window.location='ProjectJournalCategory.aspx';return false;")
        lnkAddJournalCategory.Attributes.Add("href", "Javascript:window.location='ProjectJournalCategory.aspx';")
        ' When the hidden field Hidden2 holds 1, focusing the project box posts the page back.
        txtProjectID.Attributes.Add("onfocus", "if( document.getElementById('Hidden2').value==1) __doPostBack('txtProjectID','');")
        lstProjID.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/ListGlow.gif')")
        lstProjID.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/List.gif')")
        cmdHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/project_journal.htm',false)")
        lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/project_journal.htm',false)")
        cmdNewJournalHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/new_project_journal.htm',false)")
        lnkNewJournalHelp.Attributes.Add("href", "javascript:DisplayHelp('/new_project_journal.htm',false)")

        txtJournalNotes.Attributes.Add("onblur", "javascript:CleanStringMemoNotes(this)")
        txtJournalNotes.Attributes.Add("onkeypress", "javascript:return AlphaNumericMemoOnly(event)")
        txtNewJournalNote.Attributes.Add("onblur", "javascript:CleanStringMemoNotes(this)")
        txtNewJournalNote.Attributes.Add("onkeypress", "javascript:return AlphaNumericMemoOnly(event)")

        ' Each group of day, month and year lists checks its own three controls whenever any one
        ' of them changes.
        ddFromDay.Attributes.Add("onchange", "javascript:validateDates2('ddFromDay','ddFromMonth','ddFromYear')")
        ddFromMonth.Attributes.Add("onchange", "javascript:validateDates2('ddFromDay','ddFromMonth','ddFromYear')")
        ddFromYear.Attributes.Add("onchange", "javascript:validateDates2('ddFromDay','ddFromMonth','ddFromYear')")

        ddToDay.Attributes.Add("onchange", "javascript:validateDates2('ddToDay','ddToMonth','ddToYear')")
        ddToMonth.Attributes.Add("onchange", "javascript:validateDates2('ddToDay','ddToMonth','ddToYear')")
        ddToYear.Attributes.Add("onchange", "javascript:validateDates2('ddToDay','ddToMonth','ddToYear')")

        cmbDay.Attributes.Add("onchange", "javascript:validateDates2('cmbDay','cmbMonth','cmbYear')")
        cmbMonth.Attributes.Add("onchange", "javascript:validateDates2('cmbDay','cmbMonth','cmbYear')")
        cmbYear.Attributes.Add("onchange", "javascript:validateDates2('cmbDay','cmbMonth','cmbYear')")

        ' Visibility follows Enabled, so a disabled Save or Delete is not rendered at all rather
        ' than shown greyed.
        If cmdSave.Enabled = False Then
            cmdSave.Visible = False
            lnkSave.Visible = False
        Else
            cmdSave.Visible = True
            lnkSave.Visible = True
        End If
        If cmdDelete.Enabled = False Then
            cmdDelete.Visible = False
            lnkDelete.Visible = False
        Else
            cmdDelete.Visible = True
            lnkDelete.Visible = True
        End If

    End Sub
    ''' <summary>
    ''' For each bound row, sets the foreground colour when its chkActive box is unchecked, then
    ''' swaps the source type in column 5 for a session-defined label.
    ''' </summary>
    Protected Sub grdProjectJournal_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles grdProjectJournal.ItemDataBound
        Dim chkInactive As System.Web.UI.WebControls.CheckBox
        ' Header and footer items have no chkActive, so FindControl returns Nothing and the colour
        ' step is skipped.
        If Not e.Item.FindControl("chkActive") Is Nothing Then
            chkInactive = e.Item.FindControl("chkActive")
            If chkInactive.Checked = False Then
                e.Item.ForeColor = FromArgb(0, 128, 128, 128)
            End If
        End If
        ' Matching is case-insensitive through ToUpper: a cell "Time Entry" becomes "TIME ENTRY",
        ' hits the first case and is replaced by Session("TECustomLabel"). A vendor bill gets its
        ' label plus " Bill". Any other text is left as bound.
        Select Case e.Item.Cells(5).Text.ToUpper

            Case "TIME ENTRY"
                e.Item.Cells(5).Text = Session("TECustomLabel")
            Case "EXPENSE LOG"
                e.Item.Cells(5).Text = Session("ELCustomLabel")
            Case "VENDOR BILL"
                e.Item.Cells(5).Text = Session("VNDRCustonLabel") & " Bill"
            Case "PURCHASE ORDER"
                e.Item.Cells(5).Text = Session("PurchaseOrder_CustomLabel")
        End Select
    End Sub

    Protected Sub cmdNewJournalClose_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdNewJournalClose.Click
        ' When a JType query value is present, closing runs LogoutNavigator(true) on the client
        ' instead of returning to the grid.
        If Not Request.QueryString("JType") Is Nothing Then
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ProjectJournal), "Alert Message", "<script language=Javascript> LogoutNavigator(true); </script>")
        Else
            pnlNewProjJoornal.Visible = False
            grdProjectJournal.Visible = True
            pnlProjJournal1.Visible = True
            pnlProjJournal1.Style("left") = "8px"
            pnlProjJournal1.Style("top") = "5px"
            ' This handler clears the grid selection before reloading; the link version below
            ' reloads without clearing it.
            grdProjectJournal.SelectedIndex = -1
            fp_PopulateProjectJournalGrid(0, False)
            cmdNew.Enabled = Session("AllowAddNew_ProjectJournal")
            lnkNew.Enabled = Session("AllowAddNew_ProjectJournal")
        End If
    End Sub

    Protected Sub lnkNewJournalClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkNewJournalClose.Click
        If Not Request.QueryString("JType") Is Nothing Then
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ProjectJournal), "Alert Message", "<script language=Javascript> LogoutNavigator(true); </script>")
        Else
            pnlNewProjJoornal.Visible = False
            grdProjectJournal.Visible = True
            pnlProjJournal1.Visible = True
            pnlProjJournal1.Style("left") = "8px"
            pnlProjJournal1.Style("top") = "5px"
            fp_PopulateProjectJournalGrid(0, False)
            cmdNew.Enabled = Session("AllowAddNew_ProjectJournal")
            lnkNew.Enabled = Session("AllowAddNew_ProjectJournal")
        End If
    End Sub


End Class
