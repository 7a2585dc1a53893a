' This partial page class saves a report's current filter settings as a new row in the Query
' table, a step it calls memorizing. A memorize or save-as click goes to fp_MemorizeToolbarClick,
' which checks that a report is selected, shows the memorize panel over a full-page overlay,
' disables the other panels and records a save mode in ViewState("SaveMemorizedReport"). The
' panel's OK click checks that the name is non-empty and unused, then calls fp_savenew, which
' copies the filter controls into a new row and inserts it. mvb_SaveFailed tells the OK handler
' whether the insert failed, so the panel can stay open. fp_VerifyCrystalDB separately points a
' Crystal report's tables at the session database.
Imports System.Data.Odbc
Imports System.Data.OleDb
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.Security
Imports System.Web.UI.HtmlControls
Imports System.IO

Partial Public Class MoreReports
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Set to True only by fp_savenew when the insert throws. fp_MemorizePanelOKClick resets it
    ''' before each save, so it reflects only the latest attempt.
    ''' </summary>
    Private mvb_SaveFailed As Boolean = False

    ''' <summary>
    ''' For any provider other than "JET" this hands off to Use_in_proc_RAS. For JET it repoints
    ''' every table's logon at Session("DBName") and then verifies the report. Any exception is
    ''' caught with no action, so the caller gets no signal of success or failure.
    ''' </summary>
    Private Sub fp_VerifyCrystalDB(ByRef pRpt As ReportDocument, ByRef pArcStr As String)
        Try
            If Session("gs_DataProvider") <> "JET" Then
                Call Use_in_proc_RAS(pRpt, pArcStr)
            Else
                ' A single ConnectionInfo instance is built once and assigned to every table in
                ' the loop below.
                Dim ConnectionProperties As New ConnectionInfo()
                Dim TableLogOnInfo As New CrystalDecisions.Shared.TableLogOnInfo
                With ConnectionProperties
                    .ServerName = Session("DBName")
                    .Password = vbCr & Session("Password")
                End With
                Dim CRTable As CrystalDecisions.CrystalReports.Engine.Table
                For Each CRTable In pRpt.Database.Tables
                    ' The table's existing logon info is read, only its ConnectionInfo is
                    ' replaced, and the result is applied back to the table.
                    TableLogOnInfo = CRTable.LogOnInfo
                    TableLogOnInfo.ConnectionInfo = ConnectionProperties
                    CRTable.ApplyLogOnInfo(TableLogOnInfo)
                Next
                ' Verification runs after all tables have been repointed, so it checks against the
                ' new connection.
                pRpt.VerifyDatabase()
            End If

        Catch

        End Try
    End Sub


    ''' <summary>
    ''' Handles both OK controls. It rejects a blank name or a name already in Query, then saves.
    ''' Only a save that did not fail closes the panel and restores the page.
    ''' </summary>
    Private Sub fp_MemorizePanelOKClick()

        If txtMemorizeReportName.Text.Trim = "" Then
            Alert.Show("You must enter a report name before memorizing it.", "alert")
            txtMemorizeReportName.Focus()
            Exit Sub

        End If
        Dim tmpResult As Object
        ' The name is trimmed the same way fp_savenew trims it, so "  Sales " is checked as
        ' "Sales". It is also passed through gf_CleanString before being placed in the SQL.
        tmpResult = gf_ExecuteQueryScalar("SELECT COUNT(QueryName) FROM Query WHERE QueryName='" & gf_CleanString(txtMemorizeReportName.Text.Trim) & "';", CType(Session("cnGlobal"), OleDbConnection))

        ' A count of "0", or an empty result, lets the save go ahead. Any other count, for example
        ' "1", blocks the name.
        If tmpResult <> "0" And tmpResult <> "" Then
            Alert.Show("You have attempted to use an existing name. Please enter a different name.", "alert")
            txtMemorizeReportName.Focus()
            Exit Sub
        End If

        ' The flag must be cleared first, because fp_savenew only ever sets it to True.
        mvb_SaveFailed = False
        Call fp_savenew()
        If mvb_SaveFailed Then
            txtMemorizeReportName.Focus()
            Exit Sub
        End If
        ' These steps undo the page state set in fp_MemorizeToolbarClick and match the cancel
        ' handler.
        pnlMemorizeReport.Visible = False
        Panelmorereports.Enabled = True
        Panel3.Enabled = True
        ' The 0 converts to False, so the overlay is hidden.
        fp_overlayShowHide(0)

    End Sub


    ''' <summary>
    ''' pSender is the ID of the clicked control. Only "cmdSaveAs" or "lnkSaveAs" selects the SAVEAS
    ''' mode. A call with no argument falls through to the search, favorite or tree checks.
    ''' </summary>
    Private Sub fp_MemorizeToolbarClick(Optional ByVal pSender As String = Nothing)

        ' A report counts as selected only when the label contains ".RPT" in any case. For
        ' example, "Sales.rpt" passes and an empty label fails.
        If lblReportName.Text.ToUpper.IndexOf(".RPT") < 0 Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(MoreReports), "Alert Message", "<script language=Javascript> alert('Please select a report before memorizing it.'); </script>")
            Exit Sub

        End If
        ' txtpnl.Value names the active tree. 2 is the memorized tree and 3 is favorites, and
        ' fp_savenew also reads 1 as the main tree. With no selection in the active tree, the
        ' label is cleared so the next click also fails the .RPT check.
        If (txtpnl.Value = 2) Then
            If tvMemorized.SelectedNode Is Nothing Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(MoreReports), "Alert Message", "<script language=Javascript> alert('Please select a report before memorizing it.'); </script>")
                lblReportName.Text = ""
                Exit Sub
            End If
        ElseIf (txtpnl.Value = 3) Then
            If tvFavorites.SelectedNode Is Nothing Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(MoreReports), "Alert Message", "<script language=Javascript> alert('Please select a report before memorizing it.'); </script>")
                lblReportName.Text = ""
                Exit Sub
            End If
        End If


        ' The 1 converts to True. The overlay covers the page while the panel is open.
        fp_overlayShowHide(1)

        fp_FillGroupCombo()
        pnlMemorizeReport.Visible = True
        pnlMemorizeReport.Style.Add("top", "250px")
        Panelmorereports.Enabled = False
        Panel3.Enabled = False
        ' The mode chosen here decides how fp_savenew fills IsSystemFilter. Search text takes
        ' precedence over a favorites selection, which takes precedence over a main-tree
        ' selection. If none of these holds, the ViewState entry is left unchanged.
        If pSender = "cmdSaveAs" Or pSender = "lnkSaveAs" Then
            ViewState("SaveMemorizedReport") = "SAVEAS"
        Else

            If txtFind.Text <> "" Then
                ViewState("SaveMemorizedReport") = "MEMORIZE_SEARCHED"
            ElseIf tvFavorites.SelectedNode IsNot Nothing Then
                ViewState("SaveMemorizedReport") = "MEMORIZE_FAVORITE"
            ElseIf tv.SelectedNode IsNot Nothing Then
                ViewState("SaveMemorizedReport") = "MEMORIZE"
            End If
        End If
    End Sub
    ''' <summary>
    ''' Callers pass 1 or 0, which convert to True or False. Showing sets a fixed 934x1480 block at
    ''' the top-left corner. Hiding sets zero size and display none.
    ''' </summary>
    Protected Sub fp_overlayShowHide(ByVal pshow As Boolean)
        If pshow = True Then

            overlayDiv.Style.Add("width", "934px")
            overlayDiv.Style.Add("height", "1480px")
            overlayDiv.Style.Add("top", "0px")
            overlayDiv.Style.Add("left", "0px")
            overlayDiv.Style.Add("display", "block")

        Else
            overlayDiv.Style.Add("width", "0px")
            overlayDiv.Style.Add("height", "0px")
            overlayDiv.Style.Add("top", "0px")
            overlayDiv.Style.Add("left", "0px")
            overlayDiv.Style.Add("display", "none")
        End If
    End Sub

    ''' <summary>
    ''' Closes the panel without saving and restores the page panels. The save mode in ViewState is
    ''' not cleared here.
    ''' </summary>
    Protected Sub cmdMemorizeCancel_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdMemorizeCancel.Click
        pnlMemorizeReport.Visible = False
        Panelmorereports.Enabled = True
        Panel3.Enabled = True
        fp_overlayShowHide(0)


    End Sub
    ''' <summary>
    ''' Builds one new Query row from the filter controls and the save mode, then inserts it. On an
    ''' exception it sets mvb_SaveFailed. A blank name does nothing and leaves the flag unchanged.
    ''' </summary>
    Public Sub fp_savenew()

        Dim lsd_Data As New DataSet
        Dim lsd_Adapter As OleDbDataAdapter
        Dim lcb_Builder As OleDbCommandBuilder
        Dim lsql_SQLstring As String
        Dim ldr_Row As DataRow
        Dim lvs_ReportName As String = ""
        Dim lvs_ModuleCode As String
        Dim FieldOptionTableID As String = "-1"

        ' The condition 1 = 2 matches no rows, so Fill loads only the Query column schema into the
        ' "Qry" table as a template for the new row.
        lsql_SQLstring = "SELECT * FROM Query WHERE 1 = 2 ;"
        lsd_Adapter = New OleDbDataAdapter(lsql_SQLstring, CType(Session("cnGlobal"), OleDbConnection))
        ' The command builder generates SQL from the SELECT. OverwriteChanges makes generated
        ' update and delete commands match on the primary key only. Only the insert command is
        ' used here.
        lcb_Builder = New OleDbCommandBuilder(lsd_Adapter)
        lcb_Builder.ConflictOption = ConflictOption.OverwriteChanges
        lsd_Adapter.InsertCommand = lcb_Builder.GetInsertCommand
        lsd_Adapter.UpdateCommand = lcb_Builder.GetUpdateCommand
        lsd_Adapter.DeleteCommand = lcb_Builder.GetDeleteCommand
        lsd_Adapter.Fill(lsd_Data, "Qry")

        lvs_ReportName = Trim(txtMemorizeReportName.Text) & ""

        If lvs_ReportName <> "" Then
            ldr_Row = lsd_Data.Tables("Qry").NewRow
            ' Each memorized report gets a fresh GUID as its key.
            ldr_Row.Item("QueryID") = System.Guid.NewGuid()

            ldr_Row.Item("QueryName") = lvs_ReportName & ""
            ldr_Row.Item("QueryString") = Trim(txtQuery.Text) & ""
            ' CInt on a Boolean gives -1 for True and 0 for False, so every checkbox and option
            ' flag is stored as -1 or 0.
            ldr_Row.Item("QueryAppend") = CInt(chkAppend.Checked)
            ldr_Row.Item("Q1On") = CInt(chk1.Checked)
            ldr_Row.Item("Q1And") = CInt(opt1a.Checked)
            ' The "None" choice is stored as an empty string, and any other value is stored as is.
            ldr_Row.Item("Q1Field") = IIf(cmbField1.SelectedValue = "None", "", cmbField1.SelectedValue)
            ' The date dropdowns are passed in day, month, year order.
            ldr_Row.Item("Q1From") = gf_ConvertDateToString(ddFromDay1.SelectedValue, ddFromMonth1.SelectedValue, ddFromYear1.SelectedValue)
            ldr_Row.Item("Q1To") = gf_ConvertDateToString(ddToDay1.SelectedValue, ddToMonth1.SelectedValue, ddToYear1.SelectedValue)
            ldr_Row.Item("Q2On") = CInt(chk2.Checked)
            ldr_Row.Item("Q2And") = CInt(opt2a.Checked)
            ldr_Row.Item("Q2Field") = IIf(cmbField2.SelectedValue = "None", "", cmbField2.SelectedValue)
            ldr_Row.Item("Q2From") = gf_ConvertDateToString(ddFromDay2.SelectedValue, ddFromMonth2.SelectedValue, ddFromYear2.SelectedValue)
            ldr_Row.Item("Q2To") = gf_ConvertDateToString(ddToDay2.SelectedValue, ddToMonth2.SelectedValue, ddToYear2.SelectedValue)

            ldr_Row.Item("Q3On") = CInt(chk3.Checked)
            ldr_Row.Item("Q4On") = CInt(chk4.Checked)
            ldr_Row.Item("Q5On") = CInt(chk5.Checked)
            ldr_Row.Item("Q6On") = CInt(chk6.Checked)
            ldr_Row.Item("Q7On") = CInt(chk7.Checked)
            ldr_Row.Item("Q8On") = CInt(chk8.Checked)
            ldr_Row.Item("Q3And") = CInt(Opt3a.Checked)
            ldr_Row.Item("Q4And") = CInt(Opt4a.Checked)
            ldr_Row.Item("Q5And") = CInt(Opt5a.Checked)
            ldr_Row.Item("Q6And") = CInt(Opt6a.Checked)
            ldr_Row.Item("Q7And") = CInt(Opt7a.Checked)
            ldr_Row.Item("Q8And") = CInt(Opt8a.Checked)


            ldr_Row.Item("Q1Not") = CInt(chkNOT1.Checked)
            ldr_Row.Item("Q2Not") = CInt(chkNOT2.Checked)
            ldr_Row.Item("Q3Not") = CInt(chkNOT3.Checked)
            ldr_Row.Item("Q4Not") = CInt(chkNOT4.Checked)
            ldr_Row.Item("Q5Not") = CInt(chkNOT5.Checked)
            ldr_Row.Item("Q6Not") = CInt(chkNOT6.Checked)
            ldr_Row.Item("Q7Not") = CInt(chkNOT7.Checked)
            ldr_Row.Item("Q8Not") = CInt(chkNOT8.Checked)

            ldr_Row.Item("Q3Field") = IIf(cmbField3.SelectedValue = "None", "", cmbField3.SelectedValue)
            ldr_Row.Item("Q4Field") = IIf(cmbField4.SelectedValue = "None", "", cmbField4.SelectedValue)
            ldr_Row.Item("Q5Field") = IIf(cmbField5.SelectedValue = "None", "", cmbField5.SelectedValue)
            ldr_Row.Item("Q6Field") = IIf(cmbField6.SelectedValue = "None", "", cmbField6.SelectedValue)

            Dim tokens() As String
            Dim item As String = ""
            Dim DisplayTextString As String

            ' The Q7 and Q8 fields are kept only when the value contains "^". Replace swaps every
            ' occurrence of the second caret-separated token for gf_GetReportFieldName's result.
            ' For example, in "A^B^C" each "B" is replaced.
            If cmbField7.SelectedValue <> "None" Then

                If cmbField7.SelectedValue.Contains("^") Then
                    tokens = cmbField7.SelectedValue.Split("^")
                    DisplayTextString = cmbField7.SelectedValue.ToString()
                    'Logic for Enclosing the Table name after the field Name.Entering  only After getting a field Name  with ( [ ]) in it.
                    item = DisplayTextString.Replace(tokens(1), gf_GetReportFieldName(tokens(1), ""))
                    ldr_Row.Item("Q7Field") = item
                Else
                    ldr_Row.Item("Q7Field") = ""
                End If
            Else
                ldr_Row.Item("Q7Field") = ""
            End If

            If cmbField8.SelectedValue <> "None" Then
                If cmbField8.SelectedValue.Contains("^") Then
                    tokens = cmbField8.SelectedValue.Split("^")
                    DisplayTextString = cmbField8.SelectedValue.ToString()
                    'Logic for Enclosing the Table name after the field Name.Entering  only After getting a field Name  with ( [ ]) in it.
                    item = DisplayTextString.Replace(tokens(1), gf_GetReportFieldName(tokens(1), ""))
                    ldr_Row.Item("Q8Field") = item
                Else
                    ldr_Row.Item("Q8Field") = ""
                End If
            Else
                ldr_Row.Item("Q8Field") = ""
            End If

            ' Rows Q3 to Q6 take the visible combo's text, or else the matching text box, which is
            ' numbered two lower: Q3 uses TxtFrom1. Q7 and Q8 always use text boxes.
            If cmbFrom3.Visible Then
                ldr_Row.Item("Q3From") = cmbFrom3.SelectedItem.Text
            Else
                ldr_Row.Item("Q3From") = Trim(TxtFrom1.Text) & ""
            End If

            If cmbFrom4.Visible Then
                ldr_Row.Item("Q4From") = cmbFrom4.SelectedItem.Text
            Else
                ldr_Row.Item("Q4From") = Trim(TxtFrom2.Text) & ""
            End If

            If cmbFrom5.Visible Then
                ldr_Row.Item("Q5From") = cmbFrom5.SelectedItem.Text
            Else
                ldr_Row.Item("Q5From") = Trim(TxtFrom3.Text) & ""
            End If

            If cmbFrom6.Visible Then
                ldr_Row.Item("Q6From") = cmbFrom6.SelectedItem.Text
            Else
                ldr_Row.Item("Q6From") = Trim(TxtFrom4.Text) & ""
            End If

            ldr_Row.Item("Q7From") = Trim(TxtFrom5.Text) & ""
            ldr_Row.Item("Q8From") = Trim(TxtFrom6.Text) & ""

            ' The To values follow the same combo-or-textbox rule and the same index offset as the
            ' From values.
            If cmbTo3.Visible Then
                ldr_Row.Item("Q3To") = cmbTo3.SelectedItem.Text
            Else
                ldr_Row.Item("Q3To") = Trim(TxtTo1.Text) & ""
            End If

            If cmbTo4.Visible Then
                ldr_Row.Item("Q4To") = cmbTo4.SelectedItem.Text
            Else
                ldr_Row.Item("Q4To") = Trim(TxtTo2.Text) & ""

            End If

            If cmbTo5.Visible Then
                ldr_Row.Item("Q5To") = cmbTo5.SelectedItem.Text
            Else
                ldr_Row.Item("Q5To") = Trim(TxtTo3.Text) & ""
            End If

            If cmbTo6.Visible Then
                ldr_Row.Item("Q6To") = cmbTo6.SelectedItem.Text
            Else
                ldr_Row.Item("Q6To") = Trim(TxtTo4.Text) & ""
            End If

            ldr_Row.Item("Q7To") = Trim(TxtTo5.Text) & ""
            ldr_Row.Item("Q8To") = Trim(TxtTo6.Text) & ""
            ' A prefix is added when there is a From value or the discrete text is not "SELECT
            ' ITEMS" in any case. A range keeps the From value, so "100" becomes
            ' "BRINOMEX_RANGE^100". A discrete filter replaces the From value entirely. The
            ' argument to fp_MakeDiscreteFilterString is the Q index minus 2. To values never get
            ' a prefix.
            If ldr_Row.Item("Q3From") <> "" Or txtDiscrete1.Text.ToUpper <> "SELECT ITEMS" Then
                If OptRange1.Checked Then
                    ldr_Row.Item("Q3From") = "BRINOMEX_RANGE^" & ldr_Row.Item("Q3From")
                Else
                    ldr_Row.Item("Q3From") = "BRINOMEX_DISCRETE^" & fp_MakeDiscreteFilterString(1)
                End If
            End If
            If ldr_Row.Item("Q4From") <> "" Or txtDiscrete2.Text.ToUpper <> "SELECT ITEMS" Then
                If OptRange2.Checked Then
                    ldr_Row.Item("Q4From") = "BRINOMEX_RANGE^" & ldr_Row.Item("Q4From")
                Else
                    ldr_Row.Item("Q4From") = "BRINOMEX_DISCRETE^" & fp_MakeDiscreteFilterString(2)
                End If
            End If
            If ldr_Row.Item("Q5From") <> "" Or txtDiscrete3.Text.ToUpper <> "SELECT ITEMS" Then
                If OptRange3.Checked Then
                    ldr_Row.Item("Q5From") = "BRINOMEX_RANGE^" & ldr_Row.Item("Q5From")
                Else
                    ldr_Row.Item("Q5From") = "BRINOMEX_DISCRETE^" & fp_MakeDiscreteFilterString(3)
                End If
            End If
            If ldr_Row.Item("Q6From") <> "" Or txtDiscrete4.Text.ToUpper <> "SELECT ITEMS" Then
                If OptRange4.Checked Then
                    ldr_Row.Item("Q6From") = "BRINOMEX_RANGE^" & ldr_Row.Item("Q6From")
                Else
                    ldr_Row.Item("Q6From") = "BRINOMEX_DISCRETE^" & fp_MakeDiscreteFilterString(4)
                End If
            End If
            If ldr_Row.Item("Q7From") <> "" Or txtDiscrete5.Text.ToUpper <> "SELECT ITEMS" Then
                If OptRange5.Checked Then
                    ldr_Row.Item("Q7From") = "BRINOMEX_RANGE^" & ldr_Row.Item("Q7From")
                Else
                    ldr_Row.Item("Q7From") = "BRINOMEX_DISCRETE^" & fp_MakeDiscreteFilterString(5)
                End If
            End If
            If ldr_Row.Item("Q8From") <> "" Or txtDiscrete6.Text.ToUpper <> "SELECT ITEMS" Then
                If OptRange6.Checked Then
                    ldr_Row.Item("Q8From") = "BRINOMEX_RANGE^" & ldr_Row.Item("Q8From")
                Else
                    ldr_Row.Item("Q8From") = "BRINOMEX_DISCRETE^" & fp_MakeDiscreteFilterString(6)
                End If
            End If
            ' The search-combination options are stored as -1 or 0, the same as the checkboxes.
            ldr_Row.Item("QSand") = CInt(OptQSa.Checked)
            ldr_Row.Item("QSOn") = CInt(OptQSo.Checked)

            ' Both timestamps convert the server's local Now to UTC, each computed separately.
            ldr_Row.Item("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)
            ldr_Row.Item("Q1DateRange") = cmbDate1.SelectedValue
            ldr_Row.Item("Q2DateRange") = cmbDate2.SelectedValue

            ' ADDED THE BELOW INSTRUCTION FOR MULTI-FIRM
            ldr_Row.Item("IsLegacy") = 0

            ' Set the creation date for the record
            ldr_Row.Item("CreatedOn") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)

            ' In SAVEAS mode, IsSystemFilter is copied from an existing Query row. When the parent
            ' node's value is "Reports", the key is the selected node's value up to its last
            ' backslash, so "abc\Sales.rpt" gives "abc". This branch needs a selected memorized
            ' node that has a parent.
            If ViewState("SaveMemorizedReport") IsNot Nothing AndAlso ViewState("SaveMemorizedReport") = "SAVEAS" Then

                lvs_ModuleCode = tvMemorized.SelectedNode.Parent.Value
                If lvs_ModuleCode <> "Reports" Then
                    lvs_ModuleCode = tvMemorized.SelectedNode.Parent.Value
                Else
                    lvs_ModuleCode = tvMemorized.SelectedNode.Value.Remove(tvMemorized.SelectedNode.Value.LastIndexOf("\"))
                End If
                FieldOptionTableID = gf_ExecuteQueryScalar("SELECT  isSystemFilter  FROM  Query  WHERE  QueryID='" & Replace(lvs_ModuleCode, "'", "''") & "'", CType(Session("cnGlobal"), OleDbConnection))
                ldr_Row.Item("IsSystemFilter") = FieldOptionTableID


            ElseIf ViewState("SaveMemorizedReport") IsNot Nothing AndAlso ViewState("SaveMemorizedReport") = "MEMORIZE_SEARCHED" OrElse ViewState("SaveMemorizedReport") = "MEMORIZE_FAVORITE" Then
                ' AndAlso binds tighter than OrElse, so MEMORIZE_FAVORITE matches without the
                ' IsNot Nothing guard. Both searched and favorite saves get -1.
                ldr_Row.Item("IsSystemFilter") = -1

            Else
                ' The MEMORIZE mode, or no mode at all, reaches this branch. Only HOST mode with a
                ' main-tree node under "Custom Reports" or "Custom" stores 0. Every other case
                ' stores -1.
                If Session("Mode") = "HOST" Then
                    If tv.SelectedNode IsNot Nothing AndAlso (tv.SelectedNode.Parent.Value = "Custom Reports" OrElse tv.SelectedNode.Parent.Value = "Custom") Then

                        ldr_Row.Item("IsSystemFilter") = 0
                    Else ' memorizing the doc.
                        ldr_Row.Item("IsSystemFilter") = -1

                    End If
                Else
                    ldr_Row.Item("IsSystemFilter") = -1

                End If

            End If


            ' Assign the ID of the current user as the owner of the record
            ldr_Row.Item("EmployeeID") = Session("gs_UserID")

            'Report Group Selection if 'Memorize in a report group' option checked
            If chkMemorizeReportGroup.Checked = True Then
                ' A new group takes the typed name. Otherwise the dropdown value is used. If the
                ' group option is unchecked, MemorizedGroup is not assigned.
                If chkNewGroup.Checked Then
                    ldr_Row.Item("MemorizedGroup") = txtMemorizeReportGroupName.Text
                Else
                    If ddReportGroupList.SelectedValue IsNot Nothing Then
                        ldr_Row.Item("MemorizedGroup") = ddReportGroupList.SelectedValue
                    End If
                End If
            End If
            ' ReportID is set only when the lookup returns something other than "0" or an empty
            ' value. QueryReport always holds the report's file name, taken from the source that
            ' matches the active panel.
            If txtpnl.Value = 1 Then
                If tv.SelectedNode Is Nothing Then
                    ' With no main-tree selection, the report file name saved earlier in ViewState
                    ' is used both for the lookup and as QueryReport.
                    Dim tmpReportID = gf_ExecuteQueryScalar("SELECT ReportID FROM ReportList WHERE ReportFileName='" & Replace(CStr(ViewState("lvs_ReportName")), "'", "''") & "';", CType(Session("cnGlobal"), OleDbConnection))
                    If tmpReportID.ToString() <> "0" And tmpReportID.ToString() <> "" Then
                        ldr_Row.Item("ReportID") = tmpReportID
                    End If
                    Dim tmpFileName = ViewState("lvs_ReportName")
                    ldr_Row.Item("QueryReport") = tmpFileName
                Else
                    ' The lookup uses the node's full trimmed value, but only the file-name part
                    ' is stored. For example, "Reports\Sales.rpt" is looked up whole and
                    ' "Sales.rpt" is saved.
                    Dim tmpReportID = gf_ExecuteQueryScalar("SELECT ReportID FROM ReportList WHERE ReportFileName='" & Replace(tv.SelectedNode.Value.Trim, "'", "''") & "';", CType(Session("cnGlobal"), OleDbConnection))
                    If tmpReportID.ToString() <> "0" And tmpReportID.ToString() <> "" Then
                        ldr_Row.Item("ReportID") = tmpReportID
                    End If

                    Dim tmpFileName = System.IO.Path.GetFileName(tv.SelectedNode.Value.Trim)
                    ldr_Row.Item("QueryReport") = tmpFileName
                End If

            ElseIf txtpnl.Value = 2 Then

                ' A memorized node value is split on backslashes, and the second part is the
                ' report file name. For example, "X\Sales.rpt" gives "Sales.rpt".
                Dim tmpReportID = gf_ExecuteQueryScalar("SELECT ReportID FROM ReportList WHERE ReportFileName='" & Replace(tvMemorized.SelectedNode.Value.Split("\")(1), "'", "''") & "';", CType(Session("cnGlobal"), OleDbConnection))
                If tmpReportID.ToString() <> "0" And tmpReportID.ToString() <> "" Then
                    ldr_Row.Item("ReportID") = tmpReportID
                End If
                ldr_Row.Item("QueryReport") = tvMemorized.SelectedNode.Value.Split("\")(1)

            ElseIf txtpnl.Value = 3 Then
                ' A favorite node value carries the ReportID itself before the first backslash, so
                ' no database lookup is made.
                Dim tmpReportID = tvFavorites.SelectedNode.Value.Split("\")(0)
                If tmpReportID.ToString() <> "0" And tmpReportID.ToString() <> "" Then
                    ldr_Row.Item("ReportID") = tmpReportID
                End If

                ldr_Row.Item("QueryReport") = tvFavorites.SelectedNode.Value.Split("\")(1)
            End If

            ' Adding the row marks it Added, which makes HasChanges(Added) true and makes Update
            ' run the generated INSERT.
            lsd_Data.Tables("Qry").Rows.Add(ldr_Row)
            Try
                ' The memorized tree is refreshed only after a successful insert. On an exception
                ' the user is told and the caller keeps the panel open.
                If lsd_Data.HasChanges(DataRowState.Added) Then
                    lsd_Adapter.Update(lsd_Data.Tables("Qry"))
                    fp_FillMemorizedReportTree()
                End If
            Catch ex As Exception
                Alert.Show("The report could not be memorized. Please try again.", "alert")
                ' Exiting here skips clearing the mode below, so a retry from the still-open panel
                ' saves with the same mode.
                mvb_SaveFailed = True
                Exit Sub
            End Try
            ' The mode is cleared after every attempt with a non-empty name that did not fail.
            ViewState("SaveMemorizedReport") = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Passes no sender, so the save mode comes from the search text or the tree selections.
    ''' </summary>
    Protected Sub cmdMemorize_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdMemorize.Click
        fp_MemorizeToolbarClick()

    End Sub

    Protected Sub lnkMemorize_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkMemorize.Click
        fp_MemorizeToolbarClick()
    End Sub



    Protected Sub lnkSaveAs_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSaveAs.Click
        ' The link's ID, "lnkSaveAs", is what selects SAVEAS mode.
        Dim pSender As String = DirectCast(sender, System.Web.UI.WebControls.LinkButton).ID.ToString()

        fp_MemorizeToolbarClick(pSender)
    End Sub


    Protected Sub cmdSaveAs_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSaveAs.Click
        ' The image button's ID, "cmdSaveAs", is what selects SAVEAS mode.
        Dim pSender As String = DirectCast(sender, System.Web.UI.WebControls.ImageButton).ID.ToString()

        fp_MemorizeToolbarClick(pSender)
    End Sub


    ''' <summary>
    ''' The image and link OK controls share the same validation and save path.
    ''' </summary>
    Protected Sub cmdMemorizeOk_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdMemorizeOk.Click
        fp_MemorizePanelOKClick()

    End Sub


    Protected Sub lnkMemorizeOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkMemorizeOk.Click
        fp_MemorizePanelOKClick()
    End Sub

End Class
