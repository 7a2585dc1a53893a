' Code-behind for the Estimate page's edit toolbar, attachment pop-up and Crystal Report
' connection setup. Use_in_proc_RAS retargets every connection of a report's Report Application
' Server document to the server and catalog held in Session. HideControls switches the page
' between the grid view and the edit-panel view. Each toolbar action has a link handler and an
' image-button handler that do the same work. The add handlers call fp_CancelEst, then
' fp_AddActivity or fp_AddExpense, set the tab images, and finally call HideControls, whose help
' links depend on Session("EstimateMode").
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports CrystalDecisions.Web
Imports WebSuite.mdlGProc

Partial Public Class Estimate
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Panel and help controls that HideControls shows, hides and wires to the help page in the
    ''' grid view.
    ''' </summary>
    Protected WithEvents pnlBottom As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents cmdHelp As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkHelp As Global.System.Web.UI.WebControls.LinkButton

    ''' <summary>
    ''' Points the connections of the Crystal Report at the server and database of the current session.
    ''' </summary>
    Public Sub Use_in_proc_RAS(ByRef m_crNetDoc As CrystalDecisions.CrystalReports.Engine.ReportDocument, ByRef fs_ArchiveConnectString As String)
        Dim m_RASDoc As CrystalDecisions.ReportAppServer.ClientDoc.ISCDReportClientDocument
        Dim m_oSCConnectionInfos As CrystalDecisions.ReportAppServer.DataDefModel.ConnectionInfos
        Dim m_ParamFields As New CrystalDecisions.ReportAppServer.DataDefModel.Fields
        Dim m_oSCConnectionInfos1 As New CrystalDecisions.ReportAppServer.DataDefModel.ConnectionInfos
        Dim m_oSCConnectionInfo As New CrystalDecisions.ReportAppServer.DataDefModel.ConnectionInfo, m_oSCConnectionInfo1 As New CrystalDecisions.ReportAppServer.DataDefModel.ConnectionInfo
        Dim m_oSCpb As New CrystalDecisions.ReportAppServer.DataDefModel.PropertyBag
        Dim m_i As Int16

        ' The RAS client document behind the ReportDocument; every connection change below is made
        ' through its DatabaseController.
        m_RASDoc = m_crNetDoc.ReportClientDocument
        m_oSCConnectionInfos = m_RASDoc.DatabaseController.GetConnectionInfos(Nothing)
        ' One pass per connection in the report; a report with no connections leaves the loop body
        ' unrun.
        For m_i = 0 To m_oSCConnectionInfos.Count - 1
            m_oSCConnectionInfo = m_oSCConnectionInfos.Item(m_i)
            ' Keeps a copy of the connection as it was before the edits below, because
            ' ReplaceConnection needs the original to find the connection it replaces.
            m_oSCConnectionInfos.Item(m_i).CopyTo(m_oSCConnectionInfo1, True)
            ' The logon property bag is edited in place and written back at the end of the
            ' iteration.
            m_oSCpb = CType(m_oSCConnectionInfo.Attributes.ObjectValue("QE_LogonProperties"), CrystalDecisions.ReportAppServer.DataDefModel.PropertyBag)
            ' These keys are added with placeholder values so they exist before the With block
            ' assigns their real values through Item.
            m_oSCpb.Add("Connect Timeout", "0")
            m_oSCpb.Add("General Timeout", "0")
            m_oSCpb.Add("Initial Catalog", "0")
            m_oSCpb.Add("Integrated Security", "0")
            m_oSCpb.Add("Tag with column collation when possible", "0")
            m_oSCpb.Add("Use Encryption for Data", "0")
            m_oSCpb.Remove("Database Type")
            With m_oSCpb
                .Item("Data Source") = Session("gs_ServerName")
                .Item("Locale Identifier") = "1033"
                .Item("OLE DB Services") = "-5"
                .Item("Provider") = "SQLOLEDB"
                .Item("Connect Timeout") = "15"
                .Item("General Timeout") = "0"
                ' Only an empty versus non-empty archive string matters here; its text is never
                ' used. For example, catalog "Sales" with a non-empty archive string gives
                ' "SalesARK".
                If fs_ArchiveConnectString = "" Then
                    .Item("Initial Catalog") = Session("gs_InitialCatalog")
                Else
                    .Item("Initial Catalog") = Session("gs_InitialCatalog") & "ARK"
                End If
                ' When UseWinAuth is 0, SQL login is used and the session user name and password
                ' are set further down; any other value turns on integrated security and sets no
                ' credentials.
                If Session("UseWinAuth") = 0 Then
                    .Item("Integrated Security") = "0"
                Else
                    .Item("Integrated Security") = "1"
                End If
                .Item("Tag with column collation when possible") = "0"
                .Item("Use Encryption for Data") = "0"
            End With
            ' The connection attributes get the same database name and server as the logon
            ' properties, so both stay consistent with the archive choice.
            With m_oSCConnectionInfos.Item(m_i).Attributes
                If fs_ArchiveConnectString = "" Then
                    .Item("QE_DatabaseName") = Session("gs_InitialCatalog")
                Else
                    .Item("QE_DatabaseName") = Session("gs_InitialCatalog") & "ARK"
                End If
                .Item("QE_ServerDescription") = Session("gs_ServerName")
            End With
            ' Credentials are set only for SQL login; with Windows authentication the connection
            ' keeps whatever user name and password it already had.
            If Session("UseWinAuth") = 0 Then
                m_oSCConnectionInfos.Item(m_i).UserName = Session("gs_saUID")
                m_oSCConnectionInfos.Item(m_i).Password = Session("gs_saPWD")
            End If
            ' Writes the edited bag back into the connection's attributes so the replacement
            ' carries the new server, catalog and security settings.
            m_oSCConnectionInfo.Attributes.ObjectValue("QE_LogonProperties") = m_oSCpb
            m_oSCConnectionInfos1.Add(m_oSCConnectionInfo)
            m_oSCConnectionInfos1.Item(m_i) = m_oSCConnectionInfo
            m_oSCConnectionInfos1 = m_oSCConnectionInfos
            ' Re-reads the connection at index m_i from the report's own collection, which is the
            ' object edited above; it becomes the new connection.
            m_oSCConnectionInfo = m_oSCConnectionInfos1.Item(m_i)
            ' The report's parameter fields are passed to ReplaceConnection together with the old
            ' copy and the edited connection.
            m_ParamFields = m_RASDoc.DataDefController.DataDefinition.ParameterFields
            m_RASDoc.DatabaseController.ReplaceConnection(m_oSCConnectionInfo1, m_oSCConnectionInfo, m_ParamFields, 4)
        Next
    End Sub

    ''' <summary>
    ''' Opens the file-attachment page in a pop-up for the selected estimate, with Type 14. For
    ''' value "E100" the URL is ../FileAttach/FileAttach.aspx?ID=E100&amp;Type=14. The script is
    ''' registered under key "MyWin", so one request emits it at most once. Nothing happens when no
    ''' estimate is selected or its value is empty.
    ''' </summary>
    Protected Sub lnkAttachFiles_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        If ddEstimateId.SelectedIndex <> -1 Then
            Dim lv_WindowName As String
            Dim lv_FileUploadPath As String
            lv_WindowName = ddEstimateId.SelectedItem.Value
            lv_FileUploadPath = "<script language=Javascript> var Wnd=window.open('../FileAttach/FileAttach.aspx?ID=" & lv_WindowName
            lv_FileUploadPath = lv_FileUploadPath & "&Type=" & 14 & "'"

            If lv_WindowName <> "" Then
                ClientScript.RegisterClientScriptBlock(GetType(Estimate), _
                                             "MyWin", _
                                             lv_FileUploadPath & ",'FileAttach','status=0,top=200,left=300,toolbar=0,height=430,scrollbars=1,resizable=1, width=630');Wnd.focus()</script>")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Calls InitCrystalViewer2 for its side effects only; its True/False result leads to no
    ''' further action.
    ''' </summary>
    Protected Sub lnkEmail_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkEmail.Click
        If InitCrystalViewer2() = True Then
        End If
    End Sub

    ''<summary>Assign display css related to different mode</Summary>
    Public Sub HideControls(Optional ByVal pMode As String = "Hide Grid")
        Dim lv_Mode As String
        lv_Mode = pMode.Trim.ToUpper

        Select Case lv_Mode

            ' The case labels are normalised in the same way as lv_Mode so the comparison matches.
            ' This branch shows the grids and bottom panel, hides the edit panel and toolbar, and
            ' re-enables the estimate list.
            Case "Hide Edit Panel".Trim.ToUpper
                pnlEditPanel.Style.Add("display", "none")
                pnlEditPanel.Style.Add("top", "160px")

                gridService.Style.Add("display", "block")
                GridExpense.Style.Add("display", "block")
                pnlBottom.Style.Add("display", "block")
                pnlBottom.Style.Add("top", "0px")
                pnlEditTB.Style.Add("display", "none")
                pnlEditTB.Style.Add("top", "0px")
                ddEstimateId.Enabled = True
                cmdHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/estimate.htm',false)")
                lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/estimate.htm',false)")
            ' Edit view: the help topic follows Session("EstimateMode"). For any mode other than
            ' the four named ones, the help links keep their previous targets.
            Case "Hide Grid".Trim.ToUpper
                If Session("EstimateMode") = "New Activity" Or Session("EstimateMode") = "Edit Activity" Then
                    cmdHelpEditTB.Attributes.Add("onclick", "javascript:DisplayHelp('/estimate_service.htm',false)")
                    lnkHelpEditTB.Attributes.Add("href", "javascript:DisplayHelp('/estimate_service.htm',false)")
                ElseIf Session("EstimateMode") = "New Expense" Or Session("EstimateMode") = "Edit Expense" Then
                    cmdHelpEditTB.Attributes.Add("onclick", "javascript:DisplayHelp('/estimate_expense.htm',false)")
                    lnkHelpEditTB.Attributes.Add("href", "javascript:DisplayHelp('/estimate_expense.htm',false)")
                End If
                ' The estimate list is disabled while editing, so the selected estimate cannot
                ' change under the edit panel.
                ddEstimateId.Enabled = False
                pnlEditPanel.Style.Add("display", "block")
                pnlEditPanel.Style.Add("top", "225px")
                gridService.Style.Add("display", "none")
                GridExpense.Style.Add("display", "none")
                pnlBottom.Style.Add("display", "none")
                pnlBottom.Style.Add("top", "0px")
                pnlEditTB.Style.Add("display", "block")
                pnlEditTB.Style.Add("top", "0px")

        End Select
    End Sub

    ''' <summary>
    ''' Returns from the edit panel to the grid view; cmdReturnEditTB_Click does the same.
    ''' </summary>
    Protected Sub lnkReturnEditTB_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkReturnEditTB.Click
        HideControls("Hide Edit Panel")
    End Sub

    Protected Sub cmdReturnEditTB_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdReturnEditTB.Click
        HideControls("Hide Edit Panel")
    End Sub

    ''' <summary>
    ''' HideControls runs last, so the help topic it picks reflects Session("EstimateMode") after
    ''' fp_CancelEst and fp_AddActivity have run. Panel3 is marked as the selected tab.
    ''' </summary>
    Protected Sub lnkAddNewActivityEditTB_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkAddNewActivityEditTB.Click
        fp_CancelEst()
        fp_AddActivity()
        Panel3.BackImageUrl = "../Images/skins/tabSelected.gif"
        Panel4.BackImageUrl = "../Images/skins/normalhoover.gif"
        HideControls("Hide Grid")
    End Sub

    Protected Sub cmdAddNewActivityEditTB_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdAddNewActivityEditTB.Click
        fp_CancelEst()
        fp_AddActivity()
        Panel3.BackImageUrl = "../Images/skins/tabSelected.gif"
        Panel4.BackImageUrl = "../Images/skins/normalhoover.gif"
        HideControls("Hide Grid")
    End Sub

    ''' <summary>
    ''' Same sequence as adding an activity, but Panel4 is the selected tab and Panel3 also gets the
    ''' BQTabElementInside class.
    ''' </summary>
    Protected Sub lnkAddNewExpenseEditTB_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkAddNewExpenseEditTB.Click
        fp_CancelEst()
        fp_AddExpense()
        Panel4.BackImageUrl = "../Images/skins/tabSelected.gif"
        Panel3.BackImageUrl = "../Images/skins/normalhoover.gif"
        Panel3.CssClass = "BQTabElementInside"
        HideControls("Hide Grid")
    End Sub

    Protected Sub cmdAddNewExpenseEditTB_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdAddNewExpenseEditTB.Click
        fp_CancelEst()
        fp_AddExpense()
        Panel4.BackImageUrl = "../Images/skins/tabSelected.gif"
        Panel3.BackImageUrl = "../Images/skins/normalhoover.gif"
        Panel3.CssClass = "BQTabElementInside"
        HideControls("Hide Grid")
    End Sub

    Protected Sub lnkPrintEditTB_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrintEditTB.Click
        ' The print of the chosen estimate (its selection), as cmdPrintEditTB_Click.
        lnkPrint_Click(sender, e)
    End Sub

    ''' <summary>
    ''' The image-button print delegates to cmdPrint_Click, just as the link version delegates to
    ''' lnkPrint_Click.
    ''' </summary>
    Protected Sub cmdPrintEditTB_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdPrintEditTB.Click
        cmdPrint_Click(sender, e)
    End Sub

    ''' <summary>
    ''' After the created-by text changes on postback, focus moves to the approval checkbox.
    ''' </summary>
    Protected Sub txtcreatedby_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtcreatedby.TextChanged
        chkApprove.Focus()
    End Sub

    ''' <summary>
    ''' Passes Nothing for both arguments, which is harmless because lnkAttachFiles_Click reads
    ''' neither.
    ''' </summary>
    Protected Sub cmdAttachFiles_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs)
        lnkAttachFiles_Click(Nothing, Nothing)
    End Sub
End Class
