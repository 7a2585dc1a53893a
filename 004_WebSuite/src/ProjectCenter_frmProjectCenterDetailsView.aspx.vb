' Shows one project's details in a project center page and lets the user step to the previous or
' next project in a list held in session. Each request first checks that the session is current
' and the user has project center permission, then (on first load only) reads the project ID and
' list position from the query string. fp_ProcessControlData loads the project row into the
' labels, memo and session keys, and also sets the hidden field hdnprojid. fp_ProjectIDForScript
' reads that hidden field when the client-side tab handlers are built, so the data load must come
' before the handlers are wired. Previous/next clicks move ViewState("rowIndex") through the
' DataTable in Session("TempTableProjectID") and repeat the same load, totals, attributes and
' chart sequence.
Option Explicit On

Imports System.Web.UI
Imports System.Web.UI.WebControls

Partial Class ProjectCenter_frmProjectCenterDetailsView
    Inherits System.Web.UI.Page

    Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        'Check Session, if expired end the response
        If Session("ID") <> Session.SessionID() Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()

            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If

        If Session("MainSecurity_ProjectCenter") = False Then
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If

        gp_AddGlobalClientVar(Me.Page)

        ' Only the first request reads the query string; postbacks rely on view state and on the
        ' values the navigation handlers set.
        If Not Page.IsPostBack() Then
            txtDecPlaces.Value = Session("No_Decimals")
            txtpnl.Style.Add("visibility", "hidden")
            txtTemp.Style.Add("visibility", "hidden")
            txtRulesPanelFlag.Style.Add("visibility", "hidden")
            txtpnl.Text = Request.Params("pnltoshow")
            ' Appending "" turns a missing ProjectID parameter (Nothing) into an empty string, so
            ' Trim has a value to work on.
            hdnprojid.Value = (Request.Params("ProjectID") & "").Trim
            Session("pfs_LastSortOrder") = "ASC"
            fp_ProcessControlData(True, True, (Request.Params("ProjectID") & "").Trim)
            fp_RefreshProjectTotals()
            ' This must follow fp_ProcessControlData, because the script URLs are built from
            ' hdnprojid, which that call has just set.
            fp_ControlAttributes()
            fp_GetProjectCustomLabel()
            ' Comparing a String with Nothing in VB treats Nothing as "", so both a missing and an
            ' empty ProjectID skip the row-position setup.
            If Not Request.Params("ProjectID") = Nothing Then
                If Not Request.Params("pRowindex") = Nothing Then
                    ' rowIndex is the position of the current project in the session table; the
                    ' previous/next handlers move it.
                    ViewState("rowIndex") = Integer.Parse(Request.Params("pRowindex"))
                    If Not Request.Params("RowIndexForSelection") Is Nothing Then
                        ViewState("RowIndexForSelection") = Integer.Parse(Request.Params("RowIndexForSelection"))
                    End If
                    ViewState("CurrentPageNo") = Request.Params("CurrentPageNo")
                End If
            End If
            fp_OverviewComparionChart(False)
            Dim Cumulate As Boolean
            Cumulate = fp_GetchildProjects()
            chkCumulateOverView.Visible = Cumulate
        End If

    End Sub

    ''' <summary>
    ''' The ID is URI-escaped first so it is safe inside a query string, then JavaScript-encoded so
    ''' it is safe inside a single-quoted script literal; for example "P 10/2" becomes "P%2010%2F2".
    ''' </summary>
    Private Function fp_ProjectIDForScript() As String
        Return System.Web.HttpUtility.JavaScriptStringEncode(Uri.EscapeDataString(hdnprojid.Value.Trim()))
    End Function

    ''' <summary>
    ''' Each tab button passes its own code ('1' to '8', shared with the PreRender links) to
    ''' setTextValue, so every handler must keep a distinct code.
    ''' </summary>
    Private Sub fp_ControlAttributes()
        btnOverview.Attributes.Add("onclick", "javascript: showPanel('pnlGeneralTab','btnOverview');setTextValue('1');return false;")
        btnTimeexpense.Attributes.Add("onclick", "javascript:openProjectcenter('frmprojCenterTimeExpense.aspx?projID=" & fp_ProjectIDForScript() & "','btnTimeexpense');setTextValue('2');return false;")

        btnJournal.Attributes.Add("onclick", "javascript:openProjectcenter('frmprojcenterJournal.aspx?projID=" & fp_ProjectIDForScript() & "','btnJournal');setTextValue('4');return false;")
        ' Without account-tab access any onclick added earlier is removed, so the button no longer
        ' opens the account panel on the client.
        If Session("AccessToAccTab_Proj") = True Then
            btnAccount.Attributes.Add("onclick", "javascript: showPanel('pnlAccountTab','btnAccount');setTextValue('3'); document.getElementById('Advancedmemo').style.display = 'block'; return false;")
        Else
            btnAccount.Attributes.Remove("onclick")
        End If
        btndocs_files.Attributes.Add("onclick", "javascript:openProjectcenter('frmprojcenterdocs_files.aspx?projID=" & fp_ProjectIDForScript() & "','btndocs_files');setTextValue('5');return false;")

        memoTimeStamp.Attributes.Add("onclick", "javascript:insertTimeStamp('txtMemo','" & Session("ShortDateTimePattern") & "');")

        ' Cost labels are masked with "-" only when security is on, the user is not SUPERVISOR,
        ' and the security setting check returns False.
        If Session("gb_SecurityOn") = True And Session("gs_UserID").ToString.ToUpper <> "SUPERVISOR" Then
            If gf_GetSingleSecuritySetting(16, 16, 16) = False Then
                lblNetLaborCost.Text = "-"
                lblExtraLaborCost.Text = "-"
                lblTotLbrCostAmt.Text = "-"
                lblNonReimbExpCost.Text = "-"
                lblReimbExpCost.Text = "-"
                lblTotExpCostAmt.Text = "-"
                lblTotalCost.Text = "-"

            End If
        End If

        txtMemo.Attributes.Add("onblur", "javascript:CleanStringMemoNotes(this)")

    End Sub

    Private Sub fp_NavigateToHome()
        On Error Resume Next
        dt = Nothing
        Me.MaintainScrollPositionOnPostBack = False
        Page.ClientScript.RegisterClientScriptBlock(GetType(Project_ProjectEdit), "Alert Message", "<script language=Javascript> LogoutNavigator(); </script>")
    End Sub


    ''' <summary>
    ''' pDoReset clears the memo, FSChildNodes and the project session keys; pDoFlood then reads the
    ''' project row with a parameterised query. If no row matches, or any error is raised, the
    ''' exception is swallowed and the page keeps the cleared values with ProjectMode left as "".
    ''' </summary>
    Private Sub fp_ProcessControlData(ByVal pDoReset As Boolean, Optional ByVal pDoFlood As Boolean = False, Optional ByVal pID As String = "")
        'Reset to defaults prior to processing both from New pressed or as part of processing (on edit mode via Flood)
        If pDoReset = True Then
            hdnprojid.Value = pID
            Try
                FSChildNodes.Clear()
                Session("ProjectMode") = ""
                Session("ProjectID") = ""
                Session("pClientID") = ""
                txtMemo.Text = ""
            Catch ex As Exception
            End Try
        End If

        'Fill all fields with data if edit mode
        If pDoFlood = True Then
            Dim oCmd As OleDb.OleDbCommand
            Dim odr As OleDb.OleDbDataReader = Nothing
            oCmd = Nothing
            Dim datDate As Date
            Dim strSQL, sMemo As String
            strSQL = String.Empty
            sMemo = String.Empty
            ' An empty ID skips the query entirely, leaving only the reset values.
            If Not pID = "" Then
                strSQL = "SELECT * FROM Project WHERE ProjectID = ?;"
                Try
                    ' Session("CnGlobal") must hold an open OleDbConnection, because ExecuteReader
                    ' needs an open connection.
                    oCmd = New OleDb.OleDbCommand(strSQL, Session("CnGlobal"))
                    oCmd.Parameters.AddWithValue("@ProjectID", pID)
                    odr = oCmd.ExecuteReader
                    While odr.Read
                        Session("ProjectMode") = "Edit"
                        Session("ProjectID_projcenter") = pID
                        Session("ProjectName_projcenter") = odr("ProjectName")
                        lbl_id.Text = Session("gs_Project_CusLabels_0") & " " & "ID:" & pID
                        lbl_name.Text = Session("gs_Project_CusLabels_0") & " " & "Name:" & Session("ProjectName_projcenter")
                        txtClientAjax.Value = CType(odr("ClientID") & "", String)
                        'Set yes ,if project is main project.yes will be displayed if project has child projects
                        If (odr("ProjectStatus") = "Main") Then
                            chkCumulativeData.Checked = True
                        Else
                            chkCumulativeData.Checked = False
                        End If

                        If Not IsDBNull(odr("ProjectStartDate")) Then
                            datDate = CType(odr("ProjectStartDate"), Date)
                            Try
                            Catch
                            End Try
                        End If

                        If Not IsDBNull(odr("DueDate")) Then
                            datDate = CType(odr("DueDate"), Date)
                            Try
                            Catch
                            End Try
                        End If

                        sMemo = CType(odr("ProjectMemo") & "", String)
                        ' The memo box is only overwritten when the stored memo is non-empty;
                        ' after a reset it is already blank.
                        If sMemo.Length > 0 Then txtMemo.Text = CRTF2Text(sMemo)

                        sMemo = CType(odr("MessageOnInvoice") & "", String)

                        ' FSChildNodes was cleared by the reset, so after the loop it holds only
                        ' the FSID values of the project just loaded.
                        If Not IsDBNull(odr("FSID")) Then
                            FSChildNodes.Add(odr("FSID"))
                        End If
                    End While
                    odr.Close()
                    odr = Nothing

                Catch ex As Exception
                Finally
                    ' On success odr is already Nothing here; this closes the reader only when an
                    ' exception skipped the close inside the Try.
                    If odr IsNot Nothing Then odr.Close()
                    oCmd.Dispose()
                    oCmd = Nothing
                    strSQL = Nothing
                    datDate = Nothing
                    sMemo = Nothing
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Moves one row back. From rowIndex 1 it goes to 0, loads row 0 and disables both previous
    ''' controls. From 0 it goes to -1, is clamped back to 0, and no project is reloaded.
    ''' </summary>
    Protected Sub lnkPrevious_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkPrevious.Click
        lnkNext.Enabled = True
        cmdNext.Enabled = True
        ViewState("rowIndex") = ViewState("rowIndex") - 1
        Try
            If Not Session("TempTableProjectID") Is Nothing Then
                If ViewState("rowIndex") >= 0 Then
                    ' Column 0 of each row in the session table is taken as the project ID. The
                    ' reset inside this call also updates hdnprojid, so the attributes rebuilt
                    ' below point at the new project.
                    fp_ProcessControlData(True, True, CType(Session("TempTableProjectID"), DataTable).Rows(ViewState("rowIndex"))(0).ToString())
                    ViewState("RowIndexForSelection") = CInt(ViewState("RowIndexForSelection")) - 1
                    If ViewState("rowIndex") = 0 Then
                        lnkPrevious.Enabled = False
                        cmdPrevious.Enabled = False
                    End If
                Else
                    lnkPrevious.Enabled = False
                    cmdPrevious.Enabled = False
                    ViewState("rowIndex") = 0
                End If
            End If
        Catch ex As Exception

        End Try
        fp_RefreshProjectTotals()
        fp_ControlAttributes()
        fp_OverviewComparionChart(False)

        Dim Cumulate As Boolean
        Cumulate = fp_GetchildProjects()
        chkCumulateOverView.Visible = Cumulate
        chkCumulativeData.Visible = Cumulate

    End Sub
    ''' <summary>
    ''' Moves one row forward. With 3 rows, going from 1 to 2 loads row 2 and disables next, because
    ''' 2 &gt;= 3 - 1. Going from 2 to 3 fails the bounds check, disables next and rolls rowIndex
    ''' back to 2.
    ''' </summary>
    Protected Sub lnkNext_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkNext.Click
        lnkPrevious.Enabled = True
        cmdPrevious.Enabled = True

        ViewState("rowIndex") = ViewState("rowIndex") + 1
        Try
            If Not Session("TempTableProjectID") Is Nothing Then
                If ViewState("rowIndex") < CType(Session("TempTableProjectID"), DataTable).Rows.Count Then
                    If Session("ProjectMode") = "New" Then
                        ' In "New" mode the user is sent to the edit page for the next project
                        ' instead. Response.Redirect ends the response by default, so the rest of
                        ' this handler does not run.
                        Response.Redirect("ProjectEdit.aspx?ProjectID=" & CType(Session("TempTableProjectID"), DataTable).Rows(ViewState("rowIndex"))(0).ToString() & "&ProjectLevel=" & "1" & " ")
                        Exit Sub
                    End If
                    fp_ProcessControlData(True, True, CType(Session("TempTableProjectID"), DataTable).Rows(ViewState("rowIndex"))(0).ToString())
                    ViewState("RowIndexForSelection") = CInt(ViewState("RowIndexForSelection")) + 1
                    If ViewState("rowIndex") >= CType(Session("TempTableProjectID"), DataTable).Rows.Count - 1 Then
                        lnkNext.Enabled = False
                        cmdNext.Enabled = False
                    End If
                Else
                    lnkNext.Enabled = False
                    cmdNext.Enabled = False
                    ViewState("rowIndex") = ViewState("rowIndex") - 1
                End If
            End If
        Catch ex As Exception

        End Try
        fp_RefreshProjectTotals()
        fp_ControlAttributes()
        fp_OverviewComparionChart(False)
        Dim Cumulate As Boolean
        Cumulate = fp_GetchildProjects()
        chkCumulateOverView.Visible = Cumulate
        chkCumulativeData.Visible = Cumulate
    End Sub
    ''' <summary>
    ''' The image buttons reuse the link handlers; Nothing is passed because those handlers never
    ''' read their arguments.
    ''' </summary>
    Protected Sub cmdPrevious_Click(ByVal sender As Object, ByVal e As ImageClickEventArgs) Handles cmdPrevious.Click
        lnkPrevious_Click(Nothing, Nothing)
    End Sub
    Protected Sub cmdNext_Click(ByVal sender As Object, ByVal e As ImageClickEventArgs) Handles cmdNext.Click
        lnkNext_Click(Nothing, Nothing)
    End Sub
    ''' <summary>
    ''' PreRender runs on every request after the click handlers, so these links use the project ID
    ''' left by any previous/next navigation. It also calls the chart method again, even on the
    ''' first load where Page_Load already called it.
    ''' </summary>
    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender

        ' When Session("lnk_assign") is False, the assign link is hidden and loses its handler
        ' instead of being merely disabled.
        If Session("lnk_assign") Then
            Lnk_assign.Attributes.Add("onclick", "Javascript:openProjectcenter('frmprojcenterProjectControl.aspx?projID=" & fp_ProjectIDForScript() & "','Lnk_assign'); setTextValue('8'); return false")
        Else
            Lnk_assign.Attributes.Remove("onclick")
            Lnk_assign.Visible = False
        End If

        If Session("Show_Proj_History") = True Then
            lnkProjHistory.Enabled = True
            lnkProjHistory.Attributes.Add("onclick", "javascript:openProjectcenter('frmProjCenterHistory.aspx','lnkProjHistory'); setTextValue('6'); return false;")
        Else
            lnkProjHistory.Enabled = False
            lnkProjHistory.Attributes.Remove("onclick")
        End If
        lnkAllocate.Attributes.Add("onclick", "Javascript:openProjectcenter('frmprojCenterAllocateHrsUnits.aspx?projID=" & fp_ProjectIDForScript() & "','lnkAllocate'); setTextValue('7'); return false")

        fp_OverviewComparionChart(False)

    End Sub

End Class
