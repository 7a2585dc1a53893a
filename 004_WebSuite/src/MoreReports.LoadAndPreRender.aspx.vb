' Handles page load and pre-render for a report selection page. Page_Load first checks the stored
' session ID and the MOREREPORTS permission flag, ending the response if either check fails. It
' then sets gs_ReportDir on every request. On the first request only, it prepares filter and date
' controls, client script hooks, ViewState sync settings and the report trees. Page_PreRender runs
' on every request after any postback event handlers. It reattaches the autocomplete handlers,
' sets Delete and legacy-view visibility from the tab number in txtpnl, and switches the
' memorize/favorite click handlers using fb_ReportNotInDB as it stands after those events.
Imports System
Imports System.Data.OleDb
Imports System.IO.StringWriter
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports CrystalDecisions
Imports CrystalDecisions.Shared
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Web

Partial Public Class MoreReports
    Inherits Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' If Session("ID") is missing, VB's late-bound comparison treats it as an empty string, so
        ' it never equals SessionID and the request is stopped the same way as a mismatched
        ' session.
        If Not Session("ID") = Session.SessionID Then
            'Stop further execution if page reloaded into browser with an invalid session
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessage)
            ' Response.End halts page processing, so nothing further in Page_Load or later page
            ' events runs for this request.
            Response.End()
        End If
        ' If the permission flag is missing, Nothing converts to False here, so the page is
        ' blocked unless the flag is explicitly True.
        If Session("MainSecurity_MOREREPORTS") = False Then
            'Stop further execution if security not allowed
            MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If

        ' The report folder is read on every request, not only the first, because the refresh
        ' postback below also needs it.
        gs_ReportDir = Session("ReportsPath")

        'Get Global Parameters. 
        Call gp_AddGlobalClientVar(Page)

        ' Attributes and styles set in this block are carried across postbacks by the controls'
        ' view state, so the block runs only on the first request.
        If Not Page.IsPostBack Then

            ' A missing Mode also compares equal to the empty string. Only the Basic flavor with
            ' no mode hides the eight NOT checkboxes and their labels, and it does so through CSS,
            ' so the controls are still rendered. This branch leaves ImgAdd and lnkAdd at their
            ' markup defaults.
            If Session("Mode") = "" AndAlso TimeLockRegLic.gs_ProdFlavorFullName = "Basic" Then
                chkNOT1.Style.Add("display", "none")
                LabelNot1.Style.Add("display", "none")
                chkNOT2.Style.Add("display", "none")
                LabelNot2.Style.Add("display", "none")
                chkNOT3.Style.Add("display", "none")
                LabelNot3.Style.Add("display", "none")
                chkNOT4.Style.Add("display", "none")
                LabelNot4.Style.Add("display", "none")
                chkNOT5.Style.Add("display", "none")
                LabelNot5.Style.Add("display", "none")
                chkNOT6.Style.Add("display", "none")
                LabelNot6.Style.Add("display", "none")
                chkNOT7.Style.Add("display", "none")
                LabelNot7.Style.Add("display", "none")
                chkNOT8.Style.Add("display", "none")
                LabelNot8.Style.Add("display", "none")
            ElseIf Session("Mode") = "HOST" Then
                ImgAdd.Visible = True
                lnkAdd.Visible = True
            Else
                ImgAdd.Visible = False
                lnkAdd.Visible = False
            End If
            fp_AddAttributes()
            ' Clears the selection and filter state kept in session from an earlier visit, so a
            ' fresh load starts with no report chosen.
            Session("LastSelectedReport") = Nothing
            fp_DisposeFilterSessions()
            lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/Report_Center.htm','false')")
            lnkMemorizeHelp.Attributes.Add("href", "javascript:DisplayHelp('/memorized_reports.htm','false')")
            cmdMemorizeHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/memorized_reports.htm','false');return false;")
            txtMemorizeReportName.Attributes.Add("onkeypress", "javascript:return AlphaNumericMemoOnly(event);")
            txtMemorizeReportName.Attributes.Add("onblur", "javascript:CleanString(this);")
            txtMemorizeReportGroupName.Attributes.Add("onkeypress", "javascript:return AlphaNumericMemoOnly(event);")
            txtMemorizeReportGroupName.Attributes.Add("onblur", "javascript:CleanString(this);")
            ' Each range's end date defaults to December 31 of the current year, and its range
            ' selector is set to Custom to match these explicit dropdown values.
            gp_FillDateDropdowns(Me.ddFromMonth1, Me.ddFromDay1, Me.ddFromYear1, True)

            gp_FillDateDropdowns(Me.ddToMonth1, Me.ddToDay1, Me.ddToYear1, True)
            Me.ddToMonth1.Text = 12
            Me.ddToDay1.Text = 31
            Me.ddToYear1.Text = Today.Year
            Me.cmbDate1.SelectedValue = "Custom"
            gp_FillDateDropdowns(Me.ddFromMonth2, Me.ddFromDay2, Me.ddFromYear2, True)
            gp_FillDateDropdowns(Me.ddToMonth2, Me.ddToDay2, Me.ddToYear2, True)
            Me.ddToMonth2.Text = 12
            Me.ddToDay2.Text = 31
            Me.ddToYear2.Text = Today.Year
            Me.cmbDate2.SelectedValue = "Custom"
            ' All three dropdowns of one date call the same client check with the same
            ' day/month/year ID triple, so a change to any part revalidates the whole date.
            ddFromDay1.Attributes.Add("onchange", "javascript:validateDates2('ddFromDay1','ddFromMonth1','ddFromYear1')")
            ddFromMonth1.Attributes.Add("onchange", "javascript:validateDates2('ddFromDay1','ddFromMonth1','ddFromYear1')")
            ddFromYear1.Attributes.Add("onchange", "javascript:validateDates2('ddFromDay1','ddFromMonth1','ddFromYear1')")
            ddToDay1.Attributes.Add("onchange", "javascript:validateDates2('ddToDay1','ddToMonth1','ddToYear1')")
            ddToMonth1.Attributes.Add("onchange", "javascript:validateDates2('ddToDay1','ddToMonth1','ddToYear1')")
            ddToYear1.Attributes.Add("onchange", "javascript:validateDates2('ddToDay1','ddToMonth1','ddToYear1')")

            ddFromDay2.Attributes.Add("onchange", "javascript:validateDates2('ddFromDay2','ddFromMonth2','ddFromYear2')")
            ddFromMonth2.Attributes.Add("onchange", "javascript:validateDates2('ddFromDay2','ddFromMonth2','ddFromYear2')")
            ddFromYear2.Attributes.Add("onchange", "javascript:validateDates2('ddFromDay2','ddFromMonth2','ddFromYear2')")
            ddToDay2.Attributes.Add("onchange", "javascript:validateDates2('ddToDay2','ddToMonth2','ddToYear2')")
            ddToMonth2.Attributes.Add("onchange", "javascript:validateDates2('ddToDay2','ddToMonth2','ddToYear2')")
            ddToYear2.Attributes.Add("onchange", "javascript:validateDates2('ddToDay2','ddToMonth2','ddToYear2')")
            ' The first non-empty path setting wins, checked in the order QuickBooks, MYOB,
            ' Peachtree. If none is set, both ViewState keys stay unset.
            If gf_GetSettings(Session("cnGlobal"), "GENERAL_QBDBPath", "", False, "") <> "" Then
                Me.ViewState("fsSyncSoftware") = "QuickBooks"
                Me.ViewState("fsSyncSoftware") = "QuickBooks"
                Me.ViewState("fsSyncFieldName") = "QBLinkID"
            Else
                If gf_GetSettings(Session("cnGlobal"), "MYOB_DBPath", "", False, "") <> "" Then
                    Me.ViewState("fsSyncSoftware") = "MYOB"
                    Me.ViewState("fsSyncFieldName") = "MYOBLinkID"
                Else
                    If gf_GetSettings(Session("cnGlobal"), "PEACHT_CompanyPath", "", False, "") <> "" Then
                        Me.ViewState("fsSyncSoftware") = "Peachtree"
                        Me.ViewState("fsSyncFieldName") = "PTLinkID"
                    End If

                End If
            End If
            gp_SetDDmonthDDdayLocation(Me.ddFromMonth1, Me.ddFromDay1)
            gp_SetDDmonthDDdayLocation(Me.ddToMonth1, Me.ddToDay1)

            gp_SetDDmonthDDdayLocation(Me.ddFromMonth2, Me.ddFromDay2)
            gp_SetDDmonthDDdayLocation(Me.ddToMonth2, Me.ddToDay2)
            gp_MessageAlert(2, Me.Page, False)
            fp_GetLastUserInfo()
            ' Checked is read after fp_GetLastUserInfo has run. When it is set, report groups come
            ' from the folder-based fill using gs_ReportDir; otherwise fp_FillReportTree_FromDB
            ' fills the tree.
            If Me.chkLegacyView.Checked Then
                Call fp_subFillReportGrps(gs_ReportDir)
            Else
                Call fp_FillReportTree_FromDB()
            End If
            Call fp_FillMemorizedReportTree()
            Call fp_FillFavoriteReportTree()
            Call fp_MoreReportSecurity(Session("gs_UserID"))
            'Set the saved filter data table in the viewstate at page load
            fp_SetSavedFiltersDataTable()
        Else
            ' Every postback sets this hidden field to 1; the first render leaves it untouched.
            postback.Value = 1
            ' The form field named by postEventSourceID identifies the posted event. Only the
            ' "cmdRefresh_Click" value refills the folder-based report groups on postback.
            If Me.Request.Form(postEventSourceID) = "cmdRefresh_Click" Then
                Call fp_subFillReportGrps(gs_ReportDir)
            End If
        End If


    End Sub

    ''' <summary>
    ''' Runs on every request, after Page_Load and any control event handlers, so values those
    ''' handlers change are already in place here.
    ''' </summary>
    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        ' Each From/To text box pair passes the lookup name that carries its row number, 1 through
        ' 6. Turning autocomplete off stops the browser's own suggestion list from competing with
        ' lstMatch.
        TxtFrom1.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'FilterComboTableAjax1',false)")
        TxtFrom1.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','TxtFrom1')")
        TxtFrom1.Attributes.Add("autocomplete", "off")
        TxtTo1.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'FilterComboTableAjax1',false)")
        TxtTo1.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','TxtTo1')")
        TxtTo1.Attributes.Add("autocomplete", "off")
        TxtFrom2.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'FilterComboTableAjax2',false)")
        TxtFrom2.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','TxtFrom2')")
        TxtFrom2.Attributes.Add("autocomplete", "off")
        TxtTo2.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'FilterComboTableAjax2',false)")
        TxtTo2.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','TxtTo2')")
        TxtTo2.Attributes.Add("autocomplete", "off")
        TxtFrom3.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'FilterComboTableAjax3',false)")
        TxtFrom3.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','TxtFrom3')")
        TxtFrom3.Attributes.Add("autocomplete", "off")
        TxtTo3.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'FilterComboTableAjax3',false)")
        TxtTo3.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','TxtTo3')")
        TxtTo3.Attributes.Add("autocomplete", "off")
        TxtFrom4.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'FilterComboTableAjax4',false)")
        TxtFrom4.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','TxtFrom4')")
        TxtFrom4.Attributes.Add("autocomplete", "off")
        TxtTo4.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'FilterComboTableAjax4',false)")
        TxtTo4.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','TxtTo4')")
        TxtTo4.Attributes.Add("autocomplete", "off")
        TxtFrom5.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'FilterComboTableAjax5',false)")
        TxtFrom5.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','TxtFrom5')")
        TxtFrom5.Attributes.Add("autocomplete", "off")
        TxtTo5.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'FilterComboTableAjax5',false)")
        TxtTo5.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','TxtTo5')")
        TxtTo5.Attributes.Add("autocomplete", "off")
        TxtFrom6.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'FilterComboTableAjax6',false)")
        TxtFrom6.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','TxtFrom6')")
        TxtFrom6.Attributes.Add("autocomplete", "off")
        TxtTo6.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'FilterComboTableAjax6',false)")
        TxtTo6.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','TxtTo6')")
        TxtTo6.Attributes.Add("autocomplete", "off")

        ' The report search box uses a separate lookup source and passes true as the last
        ' argument, whereas every filter box passes false.
        txtFind.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'ReportCenterReportListDT',true)")
        txtFind.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtFind')")
        txtFind.Attributes.Add("autocomplete", "off")

        ' txtpnl holds the tab number written by the tab click scripts below: 1 for standard, 2
        ' for memorized, 3 for favorites. Delete is shown only on tab 2, and only when the session
        ' allows it. A missing permission gives CBool(Nothing) = False, which hides it.
        If txtpnl.Value = 1 Then
            Me.cmdDelete.Visible = False
            Me.lnkDelete.Visible = False
            Me.divLegacyView.Style.Add("display", "block")
        ElseIf txtpnl.Value = 2 Then
            Me.cmdDelete.Visible = CBool(Session("AllowDelete_MoreReport"))
            Me.lnkDelete.Visible = CBool(Session("AllowDelete_MoreReport"))
            Me.divLegacyView.Style.Add("display", "none")
        Else
            Me.cmdDelete.Visible = False
            Me.lnkDelete.Visible = False
            Me.divLegacyView.Style.Add("display", "none")
        End If
        ' Each tab click switches panels and records its number in txtpnl entirely on the client;
        ' returning false prevents a postback. The number reaches the server with the next
        ' postback.
        pnlStandardTab.Attributes.Add("onclick", "javascript: showPanel('tv','pnlStandardTab');document.getElementById('txtpnl').value=1;return false;")
        pnlMemorizedTab.Attributes.Add("onclick", "javascript: showPanel('tvMemorized','pnlMemorizedTab');document.getElementById('txtpnl').value=2;return false;")
        pnlFavoritesTab.Attributes.Add("onclick", "javascript: showPanel('tvFavorites','pnlFavoritesTab');document.getElementById('txtpnl').value=3;return false;")
        ' When the flag is set, memorize and favorite clicks are cancelled on the client.
        ' Otherwise the handlers are removed first, because attributes persist in view state and a
        ' blocking handler from an earlier request would otherwise remain. Only lnkMemorize then
        ' gets a new handler.
        If fb_ReportNotInDB Then
            lnkMemorize.Attributes.Add("onclick", "javascript:return false;")
            lnkFavorite.Attributes.Add("onclick", "javascript:return false;")
            cmdMemorize.Attributes.Add("onclick", "javascript:return false;")
            cmdFavorite.Attributes.Add("onclick", "javascript:return false;")
        Else
            lnkMemorize.Attributes.Remove("onclick")
            lnkFavorite.Attributes.Remove("onclick")
            cmdFavorite.Attributes.Remove("onclick")
            cmdMemorize.Attributes.Remove("onclick")
            ' Each link checks at click time whether its paired button is disabled in the browser,
            ' and cancels the click if so.
            lnkMemorize.Attributes.Add("onclick", "javascript:if(document.getElementById('cmdMemorize').disabled==true){return false;}")
            lnkSave.Attributes.Add("onclick", "javascript:if(document.getElementById('cmdSave').disabled==true){return false;}")
            lnkSaveAs.Attributes.Add("onclick", "javascript:if(document.getElementById('cmdSaveAs').disabled==true){return false;}")
        End If
        ' Each select-items button loads the grid panel for its own numbered txtDiscrete box, 1
        ' through 6.
        btnSelectItems1.Attributes.Add("onclick", "javascript:Load(document.getElementById('txtDiscrete1'),'pnlgrid');")
        btnSelectItems2.Attributes.Add("onclick", "javascript:Load(document.getElementById('txtDiscrete2'),'pnlgrid');")
        btnSelectItems3.Attributes.Add("onclick", "javascript:Load(document.getElementById('txtDiscrete3'),'pnlgrid');")
        btnSelectItems4.Attributes.Add("onclick", "javascript:Load(document.getElementById('txtDiscrete4'),'pnlgrid');")
        btnSelectItems5.Attributes.Add("onclick", "javascript:Load(document.getElementById('txtDiscrete5'),'pnlgrid');")
        btnSelectItems6.Attributes.Add("onclick", "javascript:Load(document.getElementById('txtDiscrete6'),'pnlgrid');")
    End Sub

End Class
