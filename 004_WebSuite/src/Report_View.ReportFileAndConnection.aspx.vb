' Prepares Crystal Reports documents for the report viewer page. It repoints each database
' connection of a loaded report at the session's SQL Server and catalog, and picks which invoice
' or review report file the session should open. It also provides helpers for formula lookup, file
' location and error display. ff_SetReportFile reads session flags set by the calling page and
' writes the chosen path into Session("Report_Name"); custom paths go through CheckFileExists,
' which falls back to GetCorrectPath to search the Reports and then the Invoices folder.
' Use_in_proc_RAS works through ReportClientDocument, so the ReportDocument must already have a
' report loaded.
Imports System.Text
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports CrystalDecisions.Web
Imports CrystalDecisions.ReportAppServer.DataDefModel

Partial Public Class Report_View
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Loops over the report's connections; for each one it snapshots the original, rewrites the
    ''' logon property bag and attributes from session values, then calls ReplaceConnection to swap
    ''' the snapshot for the edited item. The catalog is Session("gs_InitialCatalog"), with "ARK"
    ''' appended when fs_ArchiveConnectString is non-empty; for example, catalog "Acct" and archive
    ''' string "x" give "AcctARK" in both Initial Catalog and QE_DatabaseName.
    ''' </summary>
    Public Sub Use_in_proc_RAS(ByRef m_crNetDoc As ReportDocument, ByRef fs_ArchiveConnectString As String)
        'Changes - 
        'Replace In-Process Report Engine COM Automation Interfaces 
        'with in-process .Net objects

        Dim crConnectionInfos As CrystalDecisions.ReportAppServer.DataDefModel.ConnectionInfos
        Dim il_idx As Short
        Dim fields As New CrystalDecisions.ReportAppServer.DataDefModel.Fields
        Dim new_crConnectionInfos As New CrystalDecisions.ReportAppServer.DataDefModel.ConnectionInfos
        Dim new_crConnectionInfo As New CrystalDecisions.ReportAppServer.DataDefModel.ConnectionInfo
        Dim current_crConnectionInfo As New CrystalDecisions.ReportAppServer.DataDefModel.ConnectionInfo
        Dim pb As New CrystalDecisions.ReportAppServer.DataDefModel.PropertyBag

        Dim clientDoc As CrystalDecisions.ReportAppServer.ClientDoc.ISCDReportClientDocument
        clientDoc = m_crNetDoc.ReportClientDocument


        crConnectionInfos = clientDoc.DatabaseController.GetConnectionInfos(Nothing)

        ' With no connections, Count - 1 is -1 and the body never runs.
        For il_idx = 0 To (crConnectionInfos.Count - 1)
            new_crConnectionInfo = crConnectionInfos.Item(il_idx)

            ' The copy keeps the connection as it was before the edits below, so ReplaceConnection
            ' receives the unmodified original as the connection to find and replace.
            crConnectionInfos.Item(il_idx).CopyTo(current_crConnectionInfo, True)

            pb = new_crConnectionInfo.Attributes.Item("QE_LogonProperties")

            ' These give each key a "0" entry before the With block assigns the real values; every
            ' key added here is assigned again below.
            pb.Add("Connect Timeout", "0")
            pb.Add("General Timeout", "0")
            pb.Add("Initial Catalog", "0")
            pb.Add("Integrated Security", "0")
            pb.Add("Tag with column collation when possible", "0")
            pb.Add("Use Encryption for Data", "0")

            pb.Remove("Database Type")

            With pb
                ' The same session server name goes into QE_ServerDescription below, so both
                ' places name the same server.
                .Item("Data Source") = Session("gs_ServerName")
                .Item("Locale Identifier") = "1033"
                .Item("OLE DB Services") = "-5"
                .Item("Provider") = "SQLOLEDB"
                .Item("Connect Timeout") = "15"
                .Item("General Timeout") = "0"

                ' Only emptiness of fs_ArchiveConnectString matters; its text is not used. This
                ' test must stay matched with the one on QE_DatabaseName below.
                If fs_ArchiveConnectString = "" Then
                    .Item("Initial Catalog") = Session("gs_InitialCatalog")
                Else
                    .Item("Initial Catalog") = Session("gs_InitialCatalog") & "ARK"
                End If

                ' UseWinAuth 0 selects SQL logon, with the user name and password set further
                ' down; any other value turns Integrated Security on and leaves the stored
                ' credentials untouched.
                If Session("UseWinAuth") = 0 Then
                    .Item("Integrated Security") = "0"
                Else
                    .Item("Integrated Security") = "1"
                End If

                .Item("Tag with column collation when possible") = "0"
                .Item("Use Encryption for Data") = "0"

            End With

            With crConnectionInfos.Item(il_idx).Attributes
                If fs_ArchiveConnectString = "" Then
                    .Item("QE_DatabaseName") = Session("gs_InitialCatalog")
                Else
                    .Item("QE_DatabaseName") = Session("gs_InitialCatalog") & "ARK"
                End If

                .Item("QE_ServerDescription") = Session("gs_ServerName")
            End With

            If Session("UseWinAuth") = 0 Then
                crConnectionInfos.Item(il_idx).UserName = Session("gs_saUID")
                crConnectionInfos.Item(il_idx).Password = Session("gs_saPWD")
            End If

            ' Writes the edited bag back into the connection's attributes under the same key it
            ' was read from.
            new_crConnectionInfo.Attributes.Item("QE_LogonProperties") = pb

            new_crConnectionInfos.Add(new_crConnectionInfo)
            new_crConnectionInfos.Item(il_idx) = new_crConnectionInfo

            ' After this assignment the collection variable is the report's own collection, so
            ' new_crConnectionInfo becomes the edited item at il_idx, which is what
            ' ReplaceConnection receives as the replacement.
            new_crConnectionInfos = crConnectionInfos
            new_crConnectionInfo = new_crConnectionInfos.Item(il_idx)

            '============================================================
            ' New Code for handling only where the connection info differs
            fields = clientDoc.DataDefController.DataDefinition.ParameterFields
            ' Called once per connection inside the loop, passing the untouched copy as the old
            ' connection and the edited item as the new one, together with the report's current
            ' parameter fields.
            clientDoc.DatabaseController.ReplaceConnection(current_crConnectionInfo, new_crConnectionInfo, fields, 4)

            '============================================================
        Next

    End Sub

    ''' <summary>
    ''' Chooses the report template. Only when CalledFrom is "Billing\InvReview.aspx" is an invoice
    ''' template chosen by contract type; otherwise the Bill Review Details report under ReportsPath
    ''' is used. It returns True on every path that completes.
    ''' </summary>
    Private Function ff_SetReportFile() As Boolean
        Dim lo_Connection As OleDb.OleDbConnection
        Dim ls_Path As String
        lo_Connection = Session("cnGlobal")
        ' The cost-plus template's relative path comes from the REPORTS_COSTPLUSINV setting, with
        ' the given default. It is read on every call, but only the cost-plus branch uses it.
        ls_Path = gf_GetSettings(lo_Connection, "REPORTS_COSTPLUSINV", "Cost Plus Invoices\Cost Plus(by emp title).rpc", False, "")

        ' Because of ElseIf, joint wins over manual and manual wins over void. With none of the
        ' flags set, the contract type already in session is kept.
        If Session("CalledFrom") = "Billing\InvReview.aspx" Then
            If Session("IR_IsJointInv") = True Then
                Session("IR_ContractType") = "JOINT"
            ElseIf Session("IR_IsManualInv") = True Then
                Session("IR_ContractType") = "MANUAL"
            ElseIf Session("IsVoidInv") = True Then
                Session("IR_ContractType") = "VOID"
            End If

            ' These earlier branches compare IR_ContractType as stored, while the cost-plus and
            ' marketing branches compare the upper-cased value.
            If Session("IR_ContractType") = "Hourly" Or Session("IR_ContractType") = "Hourly Not to Exceed" Then
                If Session("IR_ProjectInvoiceType") = "Custom" Then
                    ' For a Custom invoice type, the project's own file is tried first; when
                    ' CheckFileExists finds it nowhere it returns "", and the standard template
                    ' below is used instead. Each later branch repeats this pattern.
                    Session("Report_Name") = CheckFileExists(Session("InvoicesPath") & "\" & Session("IR_ProjectInvoiceFile"))

                    If Session("Report_Name") = "" Then
                        Session("Report_Name") = Session("InvoicesPath") & "\Hourly Invoices\Hourly Invoice.rpc"
                    End If
                Else
                    Session("Report_Name") = Session("InvoicesPath") & "\Hourly Invoices\Hourly Invoice.rpc"
                End If

            ElseIf Session("IR_ContractType") = "Fixed" _
            Or Session("IR_ContractType") = "Recurring" _
            Or Session("IR_ContractType") = "Recurring With Cap" _
            Or Session("IR_ContractType") = "Recurring + Expense" Then

                If Session("IR_ProjectInvoiceType") = "Custom" Then
                    Session("Report_Name") = CheckFileExists(Session("InvoicesPath") & "\" & Session("IR_ProjectInvoiceFile"))

                    If Session("Report_Name") = "" Then
                        Session("Report_Name") = Session("InvoicesPath") & "\Fixed Invoices\Fixed Invoice.rpc"
                    End If
                Else
                    Session("Report_Name") = Session("InvoicesPath") & "\Fixed Invoices\Fixed Invoice.rpc"
                End If

            ElseIf Session("IR_ContractType") = "JOINT" Then
                If Session("IR_ProjectInvoiceType") = "Custom" Then
                    Session("Report_Name") = CheckFileExists(Session("InvoicesPath") & "\" & Session("IR_ProjectInvoiceFile"))

                    If Session("Report_Name") = "" Then
                        Session("Report_Name") = Session("InvoicesPath") & "\Joint Invoices\Joint Invoice.rpc"
                    End If
                Else
                    Session("Report_Name") = Session("InvoicesPath") & "\Joint Invoices\Joint Invoice.rpc"
                End If
            ElseIf Session("IR_ContractType") = "MANUAL" Then
                If Session("IR_ProjectInvoiceType") = "Custom" Then
                    Session("Report_Name") = CheckFileExists(Session("InvoicesPath") & "\" & Session("IR_ProjectInvoiceFile"))

                    If Session("Report_Name") = "" Then
                        Session("Report_Name") = Session("InvoicesPath") & "\Manual Invoices\Manual Invoice.rpc"
                    End If
                Else
                    Session("Report_Name") = Session("InvoicesPath") & "\Manual Invoices\Manual Invoice.rpc"

                End If
            ElseIf Session("IR_ContractType") = "VOID" Then
                If Session("IR_ProjectInvoiceType") = "Custom" Then
                    ' Both outcomes in the VOID branch give the Hourly Void Invoice path; the
                    ' project's custom file is not consulted here.
                    Session("Report_Name") = Session("InvoicesPath") & "\Hourly Invoices\Hourly Void Invoice.rpc"
                    If Not System.IO.File.Exists(Session("Report_Name")) Then
                        Session("Report_Name") = Session("InvoicesPath") & "\Hourly Invoices\Hourly Void Invoice.rpc"
                    End If


                Else
                    Session("Report_Name") = Session("InvoicesPath") & "\Hourly Invoices\Hourly Void Invoice.rpc"
                End If

            ElseIf Session("IR_ContractType").ToString.ToUpper = "COST + FIXED FEE" Or _
                Session("IR_ContractType").ToString.ToUpper = "COST + PERCENTAGE" Then

                If Session("IR_ProjectInvoiceType") = "Custom" Then
                    Session("Report_Name") = CheckFileExists(Session("InvoicesPath") & "\" & Session("IR_ProjectInvoiceFile"))

                    If Session("Report_Name") = "" Then
                        ' With the default setting, this gives InvoicesPath & "\Cost Plus
                        ' Invoices\Cost Plus(by emp title).rpc".
                        Session("Report_Name") = Session("InvoicesPath") & "\" & ls_Path
                    End If
                Else
                    Session("Report_Name") = Session("InvoicesPath") & "\" & ls_Path
                End If

            ElseIf Session("IR_ContractType").ToString.ToUpper = "MARKETING" Then

                If Session("IR_ProjectInvoiceType") = "Custom" Then
                    Session("Report_Name") = CheckFileExists(Session("InvoicesPath") & "\" & Session("IR_ProjectInvoiceFile"))

                    If Session("Report_Name") = "" Then
                        Session("Report_Name") = Session("InvoicesPath") & "\Hourly Invoices\Hourly Invoice(acc sum).rpc"
                    End If
                Else
                    Session("Report_Name") = Session("InvoicesPath") & "\Hourly Invoices\Hourly Invoice(acc sum).rpc"
                End If
            Else
                ' Any contract type not matched above ends up with the Manual Invoice template, or
                ' the custom file when one is found.
                If Session("IR_ProjectInvoiceType") = "Custom" Then
                    Session("Report_Name") = CheckFileExists(Session("InvoicesPath") & "\" & Session("IR_ProjectInvoiceFile"))

                    If Session("Report_Name") = "" Then
                        Session("Report_Name") = Session("InvoicesPath") & "\Manual Invoices\Manual Invoice.rpc"
                    End If
                Else
                    Session("Report_Name") = Session("InvoicesPath") & "\Manual Invoices\Manual Invoice.rpc"
                End If
            End If
        Else
            Session("Report_Name") = Session("ReportsPath") & "\Billing\Bill Review Details.rpl"
            ' s_FileName is set only on this non-invoice path; the invoice branches leave it
            ' unchanged.
            Session("s_FileName") = Session("Report_Name")
        End If
        Return (True)

    End Function

    ''' <summary>
    ''' Scans crReportDocument's formula fields in order and returns True at the first whose Name
    ''' equals FormulaName. It returns False when the report has no formulas or none match. A report
    ''' must already be loaded into crReportDocument.
    ''' </summary>
    Private Function ChkFieldinReport(ByVal FormulaName As String) As Boolean
        Dim fldname As String = String.Empty
        Dim flgfound As Boolean
        Dim crFormulaFieldDefinition As FormulaFieldDefinition

        For Each crFormulaFieldDefinition In crReportDocument.DataDefinition.FormulaFields
            fldname = crFormulaFieldDefinition.Name
            If fldname = FormulaName Then
                flgfound = True
                Exit For
            End If
        Next

        If flgfound = True Then
            Return (True)
        Else
            Return (False)
        End If

    End Function

    ''' <summary>
    ''' Searches only the immediate subfolders of RootDir, not RootDir itself or anything deeper.
    ''' FileName is appended directly to each subfolder path, so it must start with a backslash. For
    ''' example, RootDir "C:\App\Reports\", subfolder "C:\App\Reports\Billing" and FileName "\Fixed
    ''' Invoice.rpc" give "C:\App\Reports\Billing\Fixed Invoice.rpc". The first match in
    ''' GetDirectories order wins, and "" means the root is missing or the file was not found.
    ''' </summary>
    Private Function GetCorrectPath(ByVal RootDir As String, ByVal FileName As String) As String
        Dim SubDirectory As String
        Dim FileNm As String = ""
        Dim blnDirExist As Boolean = False
        If IO.Directory.Exists(RootDir) = True Then

            For Each SubDirectory In IO.Directory.GetDirectories(RootDir)
                FileNm = SubDirectory & FileName
                blnDirExist = IO.File.Exists(FileNm)
                If blnDirExist = True Then
                    Exit For
                End If

            Next
            ' The loop stops at the first hit, so a True flag here means FileNm holds that found
            ' path rather than the last one tried.
            If blnDirExist = True Then
                Return FileNm
            Else
                Return String.Empty
            End If
        Else
            Return String.Empty
        End If

    End Function


    ''' <summary>
    ''' Returns an empty string for empty input, and the path when the file exists as given or under
    ''' a Reports or Invoices subfolder. When the file is found nowhere, it returns an empty string.
    ''' </summary>
    Private Function CheckFileExists(ByVal pReportFileWithPath As String) As String

        If pReportFileWithPath = "" Then
            Return ("")
        Else
            Dim ls_ReportFileWithPath As String = ""

            ls_ReportFileWithPath = pReportFileWithPath


            If IO.File.Exists(ls_ReportFileWithPath) = False Then
                Dim sFoundFilePath As String
                ' Substring from the last backslash keeps the leading "\", which GetCorrectPath
                ' needs. The callers in ff_SetReportFile always build the path with a backslash.
                sFoundFilePath = GetCorrectPath(Request.PhysicalApplicationPath & "\Reports\", ls_ReportFileWithPath.Substring(ls_ReportFileWithPath.LastIndexOf("\")))

                If sFoundFilePath <> "" Then
                    ls_ReportFileWithPath = sFoundFilePath
                Else
                    ' Reports is searched before Invoices, so a file of the same name under
                    ' Reports takes precedence.
                    sFoundFilePath = GetCorrectPath(Request.PhysicalApplicationPath & "\Invoices\", ls_ReportFileWithPath.Substring(ls_ReportFileWithPath.LastIndexOf("\")))

                    If sFoundFilePath <> "" Then
                        ls_ReportFileWithPath = sFoundFilePath
                    Else
                        Return ("")

                    End If
                End If

            End If

            Return (ls_ReportFileWithPath)

        End If

    End Function

    ''' <summary>
    ''' Inserts "(SQL)" before the extension unless the file name already ends with it. For example,
    ''' "C:\R\Fixed Invoice.rpc" becomes "C:\R\Fixed Invoice(SQL).rpc", while "C:\R\Fixed
    ''' Invoice(SQL).rpc" is returned as is. Empty input, or any exception from the Path methods,
    ''' returns "".
    ''' </summary>
    Private Function AppendSQLToFile(ByVal pReportFileWithPath As String) As String

        If pReportFileWithPath = "" Then
            Return ("")
        Else
            Dim ls_Filename As String
            Try

                If System.IO.Path.GetFileNameWithoutExtension(pReportFileWithPath).EndsWith("(SQL)") = False Then
                    ls_Filename = System.IO.Path.GetDirectoryName(pReportFileWithPath) & "\" & System.IO.Path.GetFileNameWithoutExtension(pReportFileWithPath) & "(SQL)" & System.IO.Path.GetExtension(pReportFileWithPath)
                Else
                    ls_Filename = pReportFileWithPath
                End If

                Return (ls_Filename)
            Catch ex As Exception
                Return ("")
            End Try
        End If

    End Function


    ''' <summary>
    ''' Builds a self-contained HTML fragment: an embedded style block plus a table listing client
    ''' IP, user agent, page URL, time and details. The user agent, URL and message are
    ''' HTML-encoded; REMOTE_ADDR is inserted as received.
    ''' </summary>
    Public Function gf_BuildHTMLErrMsg(ByVal pErrMessage As String) As String

        Dim ls_message As New StringBuilder

        ls_message.Append("<style type=""text/css"">")
        ls_message.Append("<!--")
        ls_message.Append(".basix {")
        ls_message.Append("font-family: Verdana, Arial, Helvetica, sans-serif;")
        ls_message.Append("font-size: 12px;")
        ls_message.Append("}")
        ls_message.Append(".header1 {")
        ls_message.Append("font-family: Verdana, Arial, Helvetica, sans-serif;")
        ls_message.Append("font-size: 12px;")
        ls_message.Append("font-weight: bold;")
        ls_message.Append("color: #000099;")
        ls_message.Append("}")
        ls_message.Append(".tlbbkground1 {")
        ls_message.Append("background-color: #000099;")
        ls_message.Append("}")
        ls_message.Append("-->")
        ls_message.Append("</style>")
        ls_message.Append("<table width=""85%"" border=""0"" align=""center"" cellpadding=""5"" cellspacing=""1"" class=""tlbbkground1"">")
        ls_message.Append("<tr bgcolor=""#eeeeee"">")
        ls_message.Append("<td colspan=""2"" class=""header1"">Page Error</td>")
        ls_message.Append("</tr>")
        ls_message.Append("<tr>")
        ls_message.Append("<td width=""100"" align=""right"" bgcolor=""#eeeeee"" class=""header1"" nowrap>IP Address</td>")
        ls_message.Append("<td bgcolor=""#FFFFFF"" class=""basix"">" & Request.ServerVariables("REMOTE_ADDR") & "</td>")
        ls_message.Append("</tr>")
        ls_message.Append("<tr>")
        ls_message.Append("<td width=""100"" align=""right"" bgcolor=""#eeeeee"" class=""header1"" nowrap>User Agent</td>")
        ls_message.Append("<td bgcolor=""#FFFFFF"" class=""basix"">" & Server.HtmlEncode(Request.ServerVariables("HTTP_USER_AGENT")) & "</td>")
        ls_message.Append("</tr>")
        ls_message.Append("<tr>")
        ls_message.Append("<td width=""100"" align=""right"" bgcolor=""#eeeeee"" class=""header1"" nowrap>Page</td>")
        ls_message.Append("<td bgcolor=""#FFFFFF"" class=""basix"">" & Server.HtmlEncode(Request.Url.AbsoluteUri) & "</td>")
        ls_message.Append("</tr>")
        ls_message.Append("<tr>")
        ls_message.Append("<td width=""100"" align=""right"" bgcolor=""#eeeeee"" class=""header1"" nowrap>Time</td>")
        ' Date.Now is the server's local time; the "EST" label is fixed text and is added whatever
        ' the server's time zone.
        ls_message.Append("<td bgcolor=""#FFFFFF"" class=""basix"">" & Date.Now & " EST</td>")
        ls_message.Append("</tr>")
        ls_message.Append("<tr>")
        ls_message.Append("<td width=""100"" align=""right"" bgcolor=""#eeeeee"" class=""header1"" nowrap>Details</td>")
        ' Encoding the message makes any markup in the error text display literally instead of
        ' being rendered.
        ls_message.Append("<td bgcolor=""#FFFFFF"" class=""basix"">" & Server.HtmlEncode(pErrMessage) & "</td>")
        ls_message.Append("</tr>")
        ls_message.Append("</table>")

        Return (ls_message.ToString())

    End Function


End Class
