' Code-behind event handlers for the project edit page. They react to control changes by showing
' or hiding fields, moving focus, validating input and refreshing the project totals. Several
' handlers query the shared OleDb connection stored in Session("cnGlobal"), and a few open popup
' windows by registering client script blocks. Record-to-record browsing keeps its position in
' ViewState("rowIndex") and ViewState("RowIndexForSelection") and reads project IDs from the first
' column of the DataTable in Session("TempTableProjectID"). Most handlers swallow exceptions, so a
' failure usually shows nothing and leaves the page as it was.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Globalization
Imports System.IO
Imports System.Data.OleDb
Imports System.Configuration
Imports Jayrock.Json.Conversion
Imports Jayrock.Json
Imports System.Web.Script.Serialization
Partial Public Class Project_ProjectEdit
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Saving is handed to fp_Update; the sender and event arguments are not used.
    ''' </summary>
    Protected Sub lnkUpdate_Click1(ByVal sender As System.Object, ByVal e As System.EventArgs)
        fp_Update()
    End Sub

    Protected Sub txtClientAjax_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtClientAjax.TextChanged
        If HiddenField1.Text <> "" Then
            Dim message As String = "You have associated a new client to an existing project. "
            message += "would you like to update previous invoices and payments  "
            message += "and assigned to this new client? "
        End If

        If hdnSetFocus.Value = 3 Then
            txtMangr.Focus()
        End If

    End Sub

    ''' <summary>
    ''' Looks up the labour and expense fee schedules of the client typed in txtClientAjax and
    ''' selects them in cmbFS2 and cmbFSExp2. Single quotes are doubled so that an ID like O'Neil
    ''' stays inside the SQL literal. An empty scalar result leaves the current selection as it is,
    ''' so a client with no schedule does not clear the dropdown.
    ''' </summary>
    Private Sub fp_SetClientFeeSchedule()
        Dim sSQLCmd As String = "SELECT FSID FROM Client WHERE ClientID = '" & Replace(txtClientAjax.Text.Trim, "'", "''") & "';"
        Dim sValue As String = gf_ExecuteQueryScalar(sSQLCmd, Session("cnGlobal"))
        If sValue <> "" Then
            Me.cmbFS2.SelectedValue = sValue
        End If
        sSQLCmd = "SELECT FSExpID FROM CLient WHERE ClientID = '" & Replace(txtClientAjax.Text.Trim, "'", "''") & "';"
        sValue = gf_ExecuteQueryScalar(sSQLCmd, Session("cnGlobal"))
        If sValue <> "" Then
            Me.cmbFSExp2.SelectedValue = sValue
        End If
    End Sub

    ''' <summary>
    ''' Runs only when Session("chk_Auto_Inc_Proj_Code") is True. It fetches the user's
    ''' LAST_PROJECTID setting, asks gf_AutoIncrement for the next code, and puts that code into
    ''' txtCode.
    ''' </summary>
    Private Sub Chk_Auto_Inc()
        'Check if auto increment is on

        If Session("chk_Auto_Inc_Proj_Code") = True Then
            Dim incrementValue As String
            Dim param As OleDbConnection = Session("cnGlobal")
            Dim setting As String = "LAST_PROJECTID"
            ' The user ID is upper-cased before the lookup, so the setting is read per user
            ' regardless of how the ID was typed.
            gs_LastProjectID = gf_GetSettings(param, setting, "", False, Session("gs_UserID").ToUpper)

            ' gs_LastProjectID is assigned here and then passed in, so it holds the last stored
            ' value at the moment of the increment call.
            incrementValue = gf_AutoIncrement(Session, gs_LastProjectID, "LAST_PROJECTID", False, "PROJ")

            ' An empty increment result leaves both txtCode and Session("IncrProjectCode")
            ' untouched.
            If incrementValue <> "" Then
                Me.txtCode.Focus()
                ' Braces are stripped before the value is stored. The session keeps the full
                ' stripped value, but the text box gets at most 54 characters; a 60-character code
                ' shows only its first 54.
                incrementValue = Replace(Replace(incrementValue, "{", ""), "}", "")
                Session("IncrProjectCode") = incrementValue
                If incrementValue.Length > 54 Then
                    txtCode.Text = incrementValue.Substring(0, 54)
                Else
                    txtCode.Text = incrementValue
                End If
            End If
        End If

    End Sub
    ''' <summary>
    ''' Builds a record-selection formula for the project account report, sends it to
    ''' gp_PrintReportNET, then either shows the returned message or opens Report_View.aspx in a
    ''' popup. Any exception is swallowed, so a failed print shows nothing.
    ''' </summary>
    Protected Sub btnPrint_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnPrint.Click
        ' ================================================================
        ' Procedure  :  btnPrint_Click
        ' Description:  Called when we want to print the report.
        ' Parameters :  sender - Called from, eventargs e
        ' Returns    :  None
        ' ================================================================

        Dim rptPath As String, sRptFormulae(0), sFormulaValues(0) As String
        Dim sReportCaption As String
        Dim intSuccess As String = ""
        Dim SearchString As String
        Dim nPageFrom As Short
        ' Set up the crystal report information
        nPageFrom = 0

        rptPath = ""
        Dim fpRptName As String

        Try
            Dim sWhere, sChkChild As String

            ' The child count decides the filter: a project that has sub-projects is reported
            ' through its children's ParentProjectID, and any other project through its own
            ' ProjectID.
            sChkChild = "SELECT COUNT(*) FROM PROJECT WHERE Project.ParentProjectID='" & Replace(lblID.Text, "'", "''") & "'"
            If Integer.Parse(gf_ExecuteQueryScalar(sChkChild, Session("cnGlobal"))) > 0 Then
                ' The >= and <= bounds use the same value, so the range matches exactly one ID.
                ' The braces are report-formula field references, not SQL.
                sWhere = "({Project.ParentProjectID} >= '" & lblID.Text & "' AND {Project.ParentProjectID} <= '" & lblID.Text & "')"
            Else
                sWhere = "({Project.ProjectID} >= '" & lblID.Text & "' AND {Project.ProjectID} <= '" & lblID.Text & "')"
            End If

            ' Set up the crystal rpt path+name
            rptPath = Session("ReportsPath") & "\Project\Project Account Tab.rpt"
            ' For example, "\Project\Project Account Tab.rpt" gives "Project Account Tab", and the
            ' replacements below reduce it to "ProjectAccountTab", which is used as the popup
            ' window name.
            fpRptName = System.IO.Path.GetFileNameWithoutExtension(rptPath)

            SearchString = fpRptName
            SearchString = Replace(SearchString, " ", "")
            SearchString = Replace(SearchString, "(", "")
            SearchString = Replace(SearchString, ")", "")
            SearchString = Replace(SearchString, "-", "")
            SearchString = Replace(SearchString, ",", "")
            SearchString = Replace(SearchString, "-", "")
            SearchString = Replace(SearchString, "&", "")
            SearchString = Replace(SearchString, "+", "")

            sReportCaption = "PV"

            Dim winParams As String = ""
            Dim fp_ReturnParamValues As String = ""

            ' Send the query to the report engine
            intSuccess = mdlReports.gp_PrintReportNET(sReportCaption, rptPath, sWhere, nPageFrom, sRptFormulae, sFormulaValues, "", False, "", False, Nothing, winParams, False, False, "", Nothing, "", fp_ReturnParamValues)
            ' A second gp_PrintReportNET call gets the bare report name and separate output
            ' variables. Its return value is discarded, so only intSuccess from the first call
            ' decides what happens next.
            Dim rptpathhdr As String
            rptpathhdr = "PV"
            Dim bHasNoPrompts As Boolean = False
            sReportCaption = ""
            Dim sIsProjTotal As String = ""
            Dim sDDReport As String = ""
            mdlReports.gp_PrintReportNET(rptpathhdr, fpRptName, sWhere, nPageFrom, sRptFormulae, sFormulaValues, "", False, "", False, Nothing, sReportCaption, bHasNoPrompts, False, sIsProjTotal, Nothing, "", sDDReport)

            ' An empty intSuccess means success and opens the viewer. The literal "False" is
            ' silent. Any other text is shown as an alert.
            If intSuccess <> "" Then

                If intSuccess <> "False" Then
                    Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Employee_EmployeeView), "Alert Message", "<script language=Javascript> alert('" & intSuccess & "' ); </script>")
                End If
            Else
                ' Load the report window which displays the report
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Employee_EmployeeView), "MyWin", "<script language=Javascript> var RptWnd=window.open('../ReportCenter/Report_View.aspx','" & SearchString & "','status=0,top=20,left=70,toolbar=0,height=800,scrollbars=1,resizable=1, width=900');RptWnd.focus();</script>")
            End If
        Catch ex As Exception

        End Try


    End Sub

    ''' <summary>
    ''' Passes Nothing for both arguments; btnPrint_Click never reads them.
    ''' </summary>
    Protected Sub Linkbutton1_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Linkbutton1.Click
        btnPrint_Click(Nothing, Nothing)
    End Sub
    ''' <summary>
    ''' The Boolean result is discarded here, so this handler only produces the side effects of
    ''' Validate_cmbStatus (an alert and focus).
    ''' </summary>
    Protected Sub cmbStatus_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbStatus.TextChanged
        Validate_cmbStatus()
    End Sub
    ''' <summary>
    ''' Of the branches, only "Archived" yields False, which moves focus back to cmbStatus. "Active"
    ''' is compared without trimming, while the four closing statuses are trimmed before comparison.
    ''' </summary>
    Private Function Validate_cmbStatus() As Boolean
        ' ================================================================
        ' Procedure  :  Validate_cmbStatus
        ' Description:  Validate that the status hasn't been switched to 
        '               something invalid.
        ' Parameters :  None
        ' Returns    :  True - Valid
        '               False - the status cannot be set manually.
        ' ================================================================

        Dim sMsg As String
        ' activate
        If Me.cmbStatus.Text = "Active" Then
            Validate_cmbStatus = True
            ' deactivate
        ElseIf Me.cmbStatus.Text = "Archived" Then

            ' This message is built but not displayed in this branch; the only visible effect is
            ' the focus change below.
            sMsg = "Cannot change status to archive manually. This is automatically done by Archive utility."
            Validate_cmbStatus = False

        ElseIf Me.cmbStatus.Text.Trim = "Completed" Or Me.cmbStatus.Text.Trim = "Hold" Or Me.cmbStatus.Text.Trim = "Inactive" Or Me.cmbStatus.Text.Trim = "Canceled" Then
            ' Warn when unbilled entries are attached to the project
            sMsg = "WebSuite has detected unbilled " & Session("TECustomLabel") & " entries or "
            ' The warning text uses the session custom labels, so its wording follows the labels
            ' configured for time entries, expense logs and projects.
            sMsg = sMsg & Session("ELCustomLabel") & " entries associated with this " & Session("gs_Project_CusLabels_0") & "."

            ' cmdChageStatus returns False when unbilled rows exist or when its query throws, and
            ' either case produces the alert.
            Validate_cmbStatus = cmdChageStatus(lblID.Text)
            If Validate_cmbStatus = False Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(Project_ProjectEdit), "Alert Message", "<script language=Javascript> alert('" & sMsg & "'); </script>")
            End If
            ' The result is forced to True after the check, so closing statuses only trigger a
            ' warning and never return False.
            Validate_cmbStatus = True
        Else
            Validate_cmbStatus = True
        End If

        ' Set the focus to the control in error
        If Validate_cmbStatus = False Then
            Me.cmbStatus.Focus()
        End If

    End Function
    ''' <summary>
    ''' Runs two lookups through one command object: unbilled time entries, then unbilled expense
    ''' logs. It returns False at the first match. If an exception occurs, the empty Catch lets the
    ''' function end with the default Boolean, False.
    ''' </summary>
    Private Function cmdChageStatus(ByVal sProjectID As String) As Boolean
        ' ================================================================
        ' Procedure  :  cmdChageStatus
        ' Description:  Check whether unbilled time entries or expense logs are attached to the project.
        ' Parameters :  sProjectID - the project to check
        ' Returns    :  True - Valid
        '               False - time entries or expense logs are attached and require rebilling.
        ' ================================================================

        Try

            Dim Sql As String = ""

            ' Look for unbilled time entries and expense logs
            Sql = "SELECT TimeEntry.ProjectID"
            Sql = Sql & " FROM TimeEntry"

            ' A bill status of 'L' or NULL counts as unbilled.
            Sql = Sql & " WHERE TimeEntry.ProjectID = ? AND (TimeEntry.TEBillStatus='L' OR TimeEntry.TEBillStatus is NULL);"
            Dim cmd As New OleDbCommand

            ' The OleDb placeholder is positional, so the "@ProjectID" name is only a label for
            ' the single ? in the query.
            cmd = New OleDbCommand(Sql, Session("cnGlobal"))
            cmd.Parameters.AddWithValue("@ProjectID", sProjectID)

            ' With no matching row, ExecuteScalar returns Nothing. A late-bound comparison treats
            ' Nothing as "", so the check passes and the code moves on to expense logs.
            If cmd.ExecuteScalar() <> "" Then
                Return False
            End If

            Sql = "SELECT ExpenseLog.ProjectID"
            Sql = Sql & " FROM ExpenseLog"
            Sql = Sql & " WHERE ExpenseLog.ProjectID = ? AND (ExpenseLog.ELBilled='L' OR ExpenseLog.ELBilled is NULL);"
            ' Only the SQL text is replaced. The parameter added for the first query stays on the
            ' command, so the ? here binds to the same project ID.
            cmd.CommandText = Sql
            If cmd.ExecuteScalar() <> "" Then
                Return False
            End If

            Return True

        Catch ex As Exception

        End Try

    End Function

    ''' <summary>
    ''' Stores the current project custom label in Session("ViewBYAssign") before the assignment
    ''' link navigates.
    ''' </summary>
    Protected Sub lnkAssign_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkAssign.Click
        Session("ViewBYAssign") = Session("gs_Project_CusLabels_0")
    End Sub

    ''' <summary>
    ''' Breadth-first walk of the project hierarchy. array1 is the queue and iterator is the 1-based
    ''' position of the next parent whose children are read. For example, with P1 having children P2
    ''' and P3, and P3 having child P4, the loop reads children of P1, P2, P3 and P4, then stops
    ''' when iterator reaches 5 with four items queued, returning 'P1','P2','P3','P4'.
    ''' </summary>
    Public Function ff_GetAllChildNodes(ByVal pSelectedAccID As String) As String
        Dim sMRANodeID As String = String.Empty
        Dim sUpperNodeID As String = String.Empty
        Dim sNodeIDList As String
        Dim array1 As ArrayList
        Dim dr As OleDbDataReader = Nothing   'dataReader objects
        Dim dc As OleDbCommand = New OleDbCommand() 'DBCommand Objects 
        sUpperNodeID = pSelectedAccID.Trim
        Dim strList As New Text.StringBuilder()
        Dim iterator As Integer = 1
        array1 = New ArrayList()
        array1.Add(sUpperNodeID)
        ' Each ID is quoted, its quotes doubled, and comma separated for use in an IN list. For example, root P1 with
        ' children P2 and P3 gives 'P1','P2','P3' after the trailing comma is removed.
        strList.Append("'" & sUpperNodeID.Replace("'", "''") & "',")
        Try
            ' The loop ends only after every queued ID, including IDs added during the walk, has
            ' been used as a parent.
            While array1.Count >= iterator
                sMRANodeID = "SELECT ProjectID from Project WHERE ParentProjectID = ?;"
                dc.CommandText = sMRANodeID
                dc = New OleDbCommand(sMRANodeID, Session("cnGlobal"))
                ' array1 holds the raw IDs for parameter binding, while strList holds the quoted,
                ' quote-doubled copies. The two collections grow in step.
                dc.Parameters.AddWithValue("@ParentProjectID", array1(iterator - 1))
                dr = dc.ExecuteReader()

                While dr.Read()
                    array1.Add(dr("ProjectID"))
                    strList.Append("'" & CStr(dr("ProjectID")).Replace("'", "''") & "',")
                End While
                iterator = iterator + 1
                ' Each reader is closed before the next loop pass, because a new command on the
                ' same connection opens its own reader.
                dr.Close()
            End While
            ' strList always has at least the root entry, so this check always succeeds and
            ' removes the final trailing comma.
            If strList.Length <> 0 Then
                strList = strList.Remove(strList.Length - 1, 1)
            End If
            sNodeIDList = strList.ToString
            Return sNodeIDList
        Catch Ex As Exception
            Throw
        Finally
            If dr Is Nothing = False Then
                If dr.IsClosed = False Then
                    dr.Close()
                End If
            End If
            dc = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Toggling cumulative data recalculates the totals so they reflect the new checkbox state.
    ''' </summary>
    Protected Sub chkCumulativeData_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkCumulativeData.CheckedChanged

        fp_RefreshProjectTotals()

    End Sub

    ''' <summary>
    ''' Typing an invoice file name ticks ddInvType. Clearing the text does not untick it.
    ''' </summary>
    Protected Sub txtInvFile_TextChanged(sender As Object, e As EventArgs) Handles txtInvFile.TextChanged
        If Me.txtInvFile.Text <> "" Then
            Me.ddInvType.Checked = True
        End If
    End Sub

    ''' <summary>
    ''' A project cannot be its own phase. When the phase equals the current ID, the entry is
    ''' cleared, the phase checkbox is unticked and focus returns to the field.
    ''' </summary>
    Protected Sub txtProjPhase_TextChanged(sender As Object, e As EventArgs) Handles txtProjPhase.TextChanged
        If Me.lblID.Text = Me.txtProjPhase.Text Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(Project_ProjectEdit), "Alert Message", "<script language=Javascript> alert('You can not assign phase to itself, please select the right Project'); </script>")
            Me.txtProjPhase.Text = ""
            Me.chkProjectIsPhase.Checked = False
            Me.txtProjPhase.Focus()
        End If
    End Sub

    ''' <summary>
    ''' txtOther and othertype are parallel arrays, and othertype must have at least as many entries
    ''' as txtOther. Empty boxes are skipped and types are matched case-insensitively. Any type
    ''' other than NUMERIC, DATE or CURRENCY is accepted unchecked. Checking stops at the first
    ''' invalid box.
    ''' </summary>
    Private Function fp_ValidateProjectOther(ByVal txtOther() As TextBox, ByVal othertype() As String) As Boolean
        ' ================================================================
        ' Procedure  :  fp_ValidateProjectOther
        '
        ' Description:  Validate the values entered in the additional project
        '               fields before the record is updated or inserted.
        '
        ' Parameters :  txtOther - the text boxes to check.
        '               othertype - the expected type of each text box.
        '
        ' Returns    :  True if the project data is valid.
        '               False if the project data is invalid.
        ' ================================================================

        Dim intCtrl As Short

        Try
            For intCtrl = 0 To txtOther.Length - 1
                If txtOther(intCtrl).Text <> "" Then
                    ' NUMERIC and DATE values are only checked, not rewritten, so the box keeps
                    ' the user's text.
                    Select Case (othertype(intCtrl).ToUpper)

                        Case "NUMERIC"

                            If Not IsNumeric(txtOther(intCtrl).Text.Trim) Then
                                Page.ClientScript.RegisterClientScriptBlock(GetType(Project_ProjectEdit), "Alert Message", "<script language=Javascript> alert('Please enter a valid Numeric Value.'); </script>")
                                txtOther(intCtrl).Focus()
                                Return False
                            End If
                        Case "DATE"
                            If Not IsDate(txtOther(intCtrl).Text.Trim) Then
                                Page.ClientScript.RegisterClientScriptBlock(GetType(Project_ProjectEdit), "Alert Message", "<script language=Javascript> alert('Please enter a valid Date.'); </script>")
                                txtOther(intCtrl).Focus()
                                Return False
                            End If
                        Case "CURRENCY"
                            Try

                                ' CURRENCY values are normalized in place: the text is parsed with
                                ' currency style, then reformatted. Under an en-US culture,
                                ' "$1,234.5" becomes 1234.5 and then "$1,234.50". If parsing
                                ' fails, the box is cleared rather than focused.
                                txtOther(intCtrl).Text = Convert.ToString(Double.Parse(txtOther(intCtrl).Text.Trim, System.Globalization.NumberStyles.Currency))
                                txtOther(intCtrl).Text = Format(txtOther(intCtrl).Text.Trim, "Currency")

                            Catch ex As Exception
                                Page.ClientScript.RegisterClientScriptBlock(GetType(Project_ProjectEdit), "Alert Message", "<script language=Javascript> alert('Please enter a valid Currency Value. '); </script>")
                                txtOther(intCtrl).Text = ""
                                Return False
                            End Try

                    End Select

                End If
            Next intCtrl


            Return True

        Catch Ex As Exception
            Throw Ex
        End Try

    End Function

    Protected Sub lnkAttachFiles_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkAttachFiles.Click
        fp_AttachFiles()
    End Sub
    Protected Sub cmdLinkFile_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdLinkFile.Click
        fp_AttachFiles()
    End Sub
    ''' <summary>
    ''' The popup is registered only when lblID has text, so a project without an ID gets no
    ''' attachment window. The ID is URL-encoded, and the attachment type comes from
    ''' FileAttachmentEntryType.Project.
    ''' </summary>
    Private Sub fp_AttachFiles()
        ' ================================================================
        ' Procedure  :  fp_AttachFiles
        '
        ' Description:  Creates a popup browser which allows the upload of
        '               files to the database
        '
        ' Parameters :  None.
        '
        ' Returns    :  None
        ' ================================================================

        Dim sKey As String
        Dim sUrl As String
        sKey = Me.lblID.Text.Trim
        ' Pop up a window
        sUrl = ""
        sUrl = "<script language=Javascript> var Wnd=window.open('../FileAttach/FileAttach.aspx?ID=" & Server.UrlEncode(sKey)
        sUrl = sUrl & "&Type=" & FileAttachmentEntryType.Project & "'"

        ' Construct the complete url string
        If sKey <> "" Then
            ClientScript.RegisterClientScriptBlock(GetType(Project_ProjectEdit), "MyWin", sUrl & ",'FileAttach','status=0,top=200,left=300,toolbar=0,height=430,scrollbars=1,resizable=1, width=630');Wnd.focus()</script>")
        End If
    End Sub

    ''' <summary>
    ''' After recalculating, txtpnl is set to the ProjectTotals tab value so the page shows the
    ''' totals tab.
    ''' </summary>
    Protected Sub cmdRefresh_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdRefresh.Click
        fp_RefreshProjectTotals()
        txtpnl.Text = EnumDetailsTab.ProjectTotals
    End Sub

    ''' <summary>
    ''' This link does the same work as cmdRefresh_Click.
    ''' </summary>
    Protected Sub lnkRefresh_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkRefresh.Click
        fp_RefreshProjectTotals()
        txtpnl.Text = EnumDetailsTab.ProjectTotals
    End Sub

    ''' <summary>
    ''' Clears Session("ReturnURL") before opening the employee filter, whose selection goes to
    ''' txtMangr.
    ''' </summary>
    Protected Sub LnkEmpProjFilters_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkEmpProjFilters.Click
        Session("ReturnURL") = ""
        gp_OpenFilterWindow("Employee", Me.Page, "txtMangr")
    End Sub

    ''' <summary>
    ''' Clears Session("ReturnURL") before opening the client filter, whose selection goes to
    ''' txtClientAjax.
    ''' </summary>
    Protected Sub lnkClientFilters_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkClientFilters.Click
        Session("ReturnURL") = ""
        gp_OpenFilterWindow("Client", Me.Page, "txtClientAjax")
    End Sub

    ' Show the text boxes and labels that apply to the selected contract type
    Protected Sub cmbContractType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbContractType.SelectedIndexChanged


        ' Matching is done on the upper-cased selected value, so the case of the list entries does
        ' not matter.
        If cmbContractType.SelectedValue.ToString.ToUpper = "COST + FIXED FEE" Then

            Me.lblPercent.Visible = False
            Me.txtFixedFeePercentage.Visible = False
            Me.lblFixedFee.Visible = True
            Me.txtFixedFee.Visible = True

        ElseIf cmbContractType.SelectedValue.ToString.ToUpper = "COST + PERCENTAGE" Then

            ' For cost plus percentage, the fixed-fee label is shown next to the percentage box,
            ' but the fixed-fee amount box stays hidden.
            Me.txtFixedFee.Visible = False
            Me.lblPercent.Visible = True
            Me.lblFixedFee.Visible = True
            Me.txtFixedFeePercentage.Visible = True

        ElseIf cmbContractType.SelectedValue.ToString.ToUpper = "HOURLY" Or cmbContractType.SelectedValue.ToString.ToUpper = "RECURRING" Then


            ' Hourly and recurring types hide only the settlement controls and leave the fee
            ' controls as an earlier selection set them. The first two branches likewise leave
            ' settlement visibility unchanged.
            Me.txtProjectSettelementAmt.Visible = False
            Me.lblProjSettelement.Visible = False

        Else
            ' Any other contract type hides every fee control and shows the settlement amount.
            Me.lblPercent.Visible = False
            Me.lblFixedFee.Visible = False
            Me.txtFixedFee.Visible = False
            Me.txtFixedFeePercentage.Visible = False
            Me.txtProjectSettelementAmt.Visible = True
            Me.lblProjSettelement.Visible = True
        End If

        txtContractAmt.Focus()
    End Sub

    ''' <summary>
    ''' Steps back one row in the project ID table and loads that project. For example, with
    ''' rowIndex 1 the click loads row 0 and disables both Previous controls. If rowIndex would drop
    ''' below 0, it is reset to 0 without loading.
    ''' </summary>
    Protected Sub lnkPrevious_Click(sender As Object, e As EventArgs) Handles lnkPrevious.Click


        lnkNext.Enabled = True
        cmdNext.Enabled = True
        cmdNew.Enabled = True
        lnkNew.Enabled = True
        ' A missing rowIndex counts as 0 under late binding, so the first click yields -1 and
        ' falls into the reset branch.
        ViewState("rowIndex") = ViewState("rowIndex") - 1
        Try
            If Session("TempTableProjectID") IsNot Nothing Then
                If ViewState("rowIndex") >= 0 Then
                    fp_ProcessControlData(True, True, DirectCast(Session("TempTableProjectID"), DataTable).Rows(ViewState("rowIndex"))(0).ToString)
                    '-- The below chk for rowindex zero added to disable the previous button.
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
            ' RowIndexForSelection is decremented even when rowIndex was clamped at 0, so the two
            ' counters can drift apart.
            ViewState("RowIndexForSelection") = CInt(ViewState("RowIndexForSelection")) - 1
        Catch ex As Exception
        End Try
        ' Totals are refreshed after the Try block, so they are recalculated even when loading
        ' failed.
        fp_RefreshProjectTotals()
    End Sub
    ''' <summary>
    ''' Steps forward one row. For example, with five rows and rowIndex 3, the click loads row 4 and
    ''' disables both Next controls. If the step would pass the last row, rowIndex is moved back and
    ''' nothing is loaded.
    ''' </summary>
    Protected Sub lnkNext_Click(sender As Object, e As EventArgs) Handles lnkNext.Click

        lnkPrevious.Enabled = True
        cmdPrevious.Enabled = True
        cmdNew.Enabled = True
        lnkNew.Enabled = True
        ViewState("rowIndex") = ViewState("rowIndex") + 1
        Try
            If Session("TempTableProjectID") IsNot Nothing Then
                If ViewState("rowIndex") < DirectCast(Session("TempTableProjectID"), DataTable).Rows.Count Then
                    ' In New mode the page is reloaded through a redirect with the next project ID
                    ' and ProjectLevel=1, instead of loading the project into the current
                    ' controls.
                    If Session("ProjectMode") = "New" Then
                        Response.Redirect("ProjectEdit.aspx?ProjectID=" & DirectCast(Session("TempTableProjectID"), DataTable).Rows(ViewState("rowIndex"))(0).ToString & "&ProjectLevel=" & 1 & " ")
                        Exit Sub
                    End If
                    fp_ProcessControlData(True, True, DirectCast(Session("TempTableProjectID"), DataTable).Rows(ViewState("rowIndex"))(0).ToString)
                    If ViewState("rowIndex") >= DirectCast(Session("TempTableProjectID"), DataTable).Rows.Count - 1 Then
                        lnkNext.Enabled = False
                        cmdNext.Enabled = False
                    End If
                Else
                    lnkNext.Enabled = False
                    cmdNext.Enabled = False
                    ViewState("rowIndex") = ViewState("rowIndex") - 1
                End If
            End If
            ' RowIndexForSelection is incremented even when the step was refused at the last row.
            ViewState("RowIndexForSelection") = CInt(ViewState("RowIndexForSelection")) + 1
        Catch ex As Exception
        End Try
        fp_RefreshProjectTotals()
    End Sub
    ''' <summary>
    ''' Passes Nothing for both arguments; lnkPrevious_Click never reads them.
    ''' </summary>
    Protected Sub cmdPrevious_Click(sender As Object, e As System.Web.UI.ImageClickEventArgs) Handles cmdPrevious.Click
        lnkPrevious_Click(Nothing, Nothing)
    End Sub
    ''' <summary>
    ''' Passes Nothing for both arguments; lnkNext_Click never reads them.
    ''' </summary>
    Protected Sub cmdNext_Click(sender As Object, e As System.Web.UI.ImageClickEventArgs) Handles cmdNext.Click
        lnkNext_Click(Nothing, Nothing)
    End Sub
    ''' <summary>
    ''' Moves focus from the manager field to the contract type after a change.
    ''' </summary>
    Protected Sub txtMangr_TextChanged(sender As Object, e As EventArgs) Handles txtMangr.TextChanged
        Me.cmbContractType.Focus()
    End Sub

    ''' <summary>
    ''' Fills lstGroups with project group IDs, excluding 'ALL' and groups whose isInactive is -1.
    ''' Errors are swallowed, and the reader and command are released in Finally.
    ''' </summary>
    Private Sub proFillLstGroup()

        Dim cmd As OleDbCommand = Nothing
        Dim dr As OleDbDataReader = Nothing
        Try
            Select Case UCase(Session("gs_DataProvider"))
                Case "JET"
                    If txtProjGrp.Text <> "" Then
                        ' On JET both branches run the same query. Empty text gives the pattern
                        ' "%%", which matches every group, while other text matches any group ID
                        ' containing it.
                        cmd = New OleDbCommand("SELECT PGID as PG FROM ProjectGroup where PGID <> 'ALL' AND isInactive<>-1 AND (PGID  Like ?)" _
                               + " ORDER BY PGID;", Session("cnGlobal"))
                        cmd.Parameters.AddWithValue("@PGID", "%" & txtProjGrp.Text.Trim & "%")
                    Else
                        cmd = New OleDbCommand("SELECT PGID as PG FROM ProjectGroup where PGID <> 'ALL' AND isInactive<>-1 AND (PGID  Like ?)" _
                               + " ORDER BY PGID;", Session("cnGlobal"))
                        cmd.Parameters.AddWithValue("@PGID", "%" & txtProjGrp.Text.Trim & "%")
                    End If
                Case Else
                    ' For other providers, non-empty text leaves cmd as Nothing, so the list is
                    ' neither cleared nor refilled.
                    If txtProjGrp.Text <> "" Then

                    Else
                        cmd = New OleDbCommand("SELECT PGID as PG FROM ProjectGroup where PGID <> 'ALL' AND isInactive<>-1 ORDER BY PGID;", Session("cnGlobal"))
                    End If
            End Select

            If Not cmd Is Nothing Then
                dr = cmd.ExecuteReader()
                ' The list is cleared only after the reader opens, so a failed query leaves the
                ' old items in place.
                lstGroups.Items.Clear()

                While dr.Read()
                    lstGroups.Items.Add(dr("PG"))
                End While
            End If
        Catch ex As Exception

        Finally
            If Not dr Is Nothing Then
                dr.Close()
                dr = Nothing
            End If
            If Not cmd Is Nothing Then
                cmd.Dispose()
                cmd = Nothing
            End If

        End Try

    End Sub


End Class
