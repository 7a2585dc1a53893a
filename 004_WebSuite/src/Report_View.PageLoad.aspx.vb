' Serves a Crystal Reports viewer page. On first load it picks a report by the session key
' Report_Name and checks print permissions. It then binds a report kept in session or builds one
' through InitCrystalViewer, and records the document in the per-session ArrayList ReportObjects,
' writing its index to lblReportIndex. A later request that carries IsClosing and an ID uses that
' index to close the document and clear its slot. The page also wires client-side print, close,
' help and e-mail handlers, looks up a display name for the report, and exports it as PDF, Excel
' or Word. While reports load, the session data provider is switched from SQL to JET and switched
' back afterwards.
Imports System
Imports System.IO
Imports System.IO.File
Imports System.Collections
Imports System.ComponentModel
Imports System.Data.OleDb
Imports System.Drawing
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Net.Mail.SmtpClient
Imports System.Net.Mail
Imports System.Net.Mime.MediaTypeNames
Imports System.Net.Mime
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Web
Imports CrystalDecisions.Shared

Partial Public Class Report_View
    Inherits System.Web.UI.Page


    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' 10/25/2013 - Renewed a problem where we needed to go back to work days after clicking into a template and being unable to click back to work days.  We were in an infinite loop where were was trying to set the CalledFrom variable to Templates & Codes and it kept going back to work days.
        ' In order to fix this, we used a TempCalledFrom session variable to keep track of which path we wanted to follow.
        If Me.Page.IsPostBack = False AndAlso Session("TempCalledFrom") IsNot Nothing Then
            Session("CalledFrom") = "Billing\InvReview.aspx"
        End If


        ' A request with an IsClosing query value registers a script that closes the browser
        ' window and releases the report at index ID in ReportObjects. The slot is set to Nothing
        ' instead of being removed, so every other entry keeps its index; fp_AddSessionArray
        ' relies on this when it hands out Count as the next index. A missing or non-numeric ID,
        ' an absent list or an out-of-range index all fall to the Catch, which still disposes the
        ' viewer. Exit Sub skips the normal page setup.
        If Not Request.QueryString("IsClosing") Is Nothing Then
            Try
                Page.ClientScript.RegisterClientScriptBlock(GetType(Report_View), "ExpWinScript", "<script language=Javascript> window.close();</script>")
                Dim ID As String = Request("ID")
                Dim crLocalReportDocument As New ReportDocument
                Dim crReportObjects As ArrayList = New ArrayList()
                crReportObjects = Session("ReportObjects")
                crLocalReportDocument = crReportObjects(CType(ID, Int32))

                If Not crLocalReportDocument Is Nothing Then
                    crLocalReportDocument.Close()
                    crLocalReportDocument.Dispose()
                End If
                crReportObjects(CType(ID, Int32)) = Nothing
                Session("ReportObjects") = crReportObjects
                CrystalReportViewer1.Dispose()
            Catch
                CrystalReportViewer1.Dispose()
            End Try

            Exit Sub
        End If


        Label1.Visible = False

        ' Clearing all ten filter keys makes the filter helpers below treat every range as unset
        ' and return String.Empty.
        If Session("ReportFromNavigator") = True Then
            Session("DateFilter1a") = Nothing
            Session("DateFilter1b") = Nothing
            Session("DateFilter2a") = Nothing
            Session("DateFilter2b") = Nothing
            Session("OtherFilter1a") = Nothing
            Session("OtherFilter1b") = Nothing
            Session("OtherFilter2a") = Nothing
            Session("OtherFilter2b") = Nothing
            Session("OtherFilter3a") = Nothing
            Session("OtherFilter3b") = Nothing
        End If

        If Not Me.Page.IsPostBack Then

            LastPageNumber = 0
            Session("CalledFrom") = ""
            ' 10/25/2013 - Added code from search that was causing an infinite loop here
            If Session("TempCalledFrom") IsNot Nothing Then
                Session("CalledFrom") = "Billing\InvReview.aspx"
            End If

            ' A session report whose ReportSource is gone cannot be shown, so the user is alerted,
            ' the viewer is disposed and loading stops before any report-specific branch runs.
            If Not Session("currentReport") Is Nothing Then
                If CType(HttpContext.Current.Session.Item("currentReport"), ReportDocument).ReportSource Is Nothing Then
                    Dim msg As String = "This Page has lost the report connection.Please enable downloads in your browser\'s security settings and try again."
                    Page.ClientScript.RegisterClientScriptBlock(GetType(Report_View), "InfoAlert", "<script language=Javascript> alert('" & msg & "');</script>")
                    CrystalReportViewer1.Dispose()
                    Exit Sub
                End If
            End If

            ' The IR report needs a chosen invoice and print permission before ff_SetReportFile is
            ' called. An empty IR_ContractType means nothing was selected, so a message replaces
            ' the viewer.
            If Session("Report_Name") = "IR" Then

                If Not Session("AllowEmailInvoices_IR") Then
                    cmdEmail.Enabled = False
                End If

                Session("CalledFrom") = "Billing\InvReview.aspx"
                If ((Session("IR_ContractType") & "".Trim()) = "") Then
                    Label1.Visible = True
                    Label1.Text = "Please select an Invoice before printing"
                    CrystalReportViewer1.Visible = False
                    Exit Sub
                End If

                ' When Collection_AllowtoPrintPrevInvs_IR is set, it overrides
                ' AllowtoPrintPrevInvs_IR. A False value sends the user to default.aspx, and
                ' Response.End stops the rest of this request.
                If Not IsNothing(Session("Collection_AllowtoPrintPrevInvs_IR")) Then
                    Session("AllowtoPrintPrevInvs_IR") = Session("Collection_AllowtoPrintPrevInvs_IR")
                End If

                If Session("AllowtoPrintPrevInvs_IR") = False Then
                    MaintainScrollPositionOnPostBack = False
                    Response.Redirect("default.aspx")
                    Response.End()
                End If

                ' The provider is swapped around ff_SetReportFile and restored on both the failure
                ' path and the success path. For example, gs_DataProvider "SQL" becomes Original
                ' "SQL" and provider "JET", then provider "SQL" and Original "" again. If the
                ' provider was not SQL, Original stays "" and nothing is restored.
                Session("gs_DataProvider_Original") = ""
                If Session("gs_DataProvider") = "SQL" Then
                    Session("gs_DataProvider_Original") = "SQL"
                    Session("gs_DataProvider") = "JET"
                End If

                If Not (ff_SetReportFile()) Then
                    If Session("gs_DataProvider_Original") = "SQL" Then
                        Session("gs_DataProvider_Original") = ""
                        Session("gs_DataProvider") = "SQL"
                    End If
                    Exit Sub
                End If
                If Session("gs_DataProvider_Original") = "SQL" Then
                    Session("gs_DataProvider_Original") = ""
                    Session("gs_DataProvider") = "SQL"
                End If

            ElseIf Session("Report_Name") = "BR" Then
                ' The BR report needs only the AllowPrint_BR permission; it uses the same provider
                ' swap around ff_SetReportFile as the IR branch.
                Session("CalledFrom") = "Billing\BR.aspx"

                If Session("AllowPrint_BR") = False Then
                    MaintainScrollPositionOnPostBack = False
                    Response.Redirect("default.aspx")
                    Response.End()
                End If

                Session("gs_DataProvider_Original") = ""
                If Session("gs_DataProvider") = "SQL" Then
                    Session("gs_DataProvider_Original") = "SQL"
                    Session("gs_DataProvider") = "JET"
                End If

                If Not (ff_SetReportFile()) Then
                    If Session("gs_DataProvider_Original") = "SQL" Then
                        Session("gs_DataProvider_Original") = ""
                        Session("gs_DataProvider") = "SQL"
                    End If
                    Exit Sub
                End If
                If Session("gs_DataProvider_Original") = "SQL" Then
                    Session("gs_DataProvider_Original") = ""
                    Session("gs_DataProvider") = "SQL"
                End If
            End If

            ' The print link and the print button both run the client function PrintReport instead
            ' of posting back.
            lnkPrint.Attributes.Add("href", "javascript:PrintReport()")
            cmdPrint.Attributes.Add("onclick", "javascript:PrintReport()")

            ' A third provider swap covers binding the viewer and InitCrystalViewer. Each exit
            ' below restores SQL before leaving.
            Session("gs_DataProvider_Original") = ""
            If Session("gs_DataProvider") = "SQL" Then
                Session("gs_DataProvider_Original") = "SQL"
                Session("gs_DataProvider") = "JET"
            End If

            ' A report already in session is bound directly. If gp_CheckEmployeeControl rejects
            ' it, the viewer is torn down with the Access limit message and loading stops.
            If Not Session("currentReport") Is Nothing Then
                CrystalReportViewer1.ReportSource = CType(Session("currentReport"), ReportDocument)
                If Not gp_CheckEmployeeControl(CType(Session("currentReport"), ReportDocument)) Then
                    fp_HandleRASAPIFilterLimit_Access()
                    If Session("gs_DataProvider_Original") = "SQL" Then
                        Session("gs_DataProvider_Original") = ""
                        Session("gs_DataProvider") = "SQL"
                    End If
                    Exit Sub
                End If
            Else
                Dim blnSuccess As Boolean = InitCrystalViewer()
            End If

            ' Only one document is registered, and currentReport wins over crReportDocument when
            ' both are set.
            If Session("currentReport") IsNot Nothing Then
                fp_AddSessionArray("currentReport")
            ElseIf Session("crReportDocument") IsNot Nothing Then
                fp_AddSessionArray("crReportDocument")
            End If

            If Session("gs_DataProvider_Original") = "SQL" Then
                Session("gs_DataProvider_Original") = ""
                Session("gs_DataProvider") = "SQL"
            End If

            '07/28/05 save Path & FileName in session/variable to be used if page exits or printing
            Dim vFilePath As String = String.Empty

            ' Each session gets its own export folder under the application root, named by
            ' SessionID. The path is kept in Session("Path").
            vFilePath = Request.PhysicalApplicationPath & "ReportExports\" & Session.SessionID
            Session("Path") = vFilePath

            lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/Report_Center.htm','false')")
            lnkClose.Attributes.Add("href", "javascript:window.close();")
            cmdClose.Attributes.Add("onclick", "javascript:window.close();")

            'Field and variable for Email code
            Dim strDisplay As String = ""
            Dim strRptName As String = ""
            Dim strFileName As String = ""
            Dim strSQL As String

            'Since the call to create email has to have the report filename and there are many that have cross-tab names we need to check to see where 
            ' the report object actually came from.
            If crReportDocument.FileName <> "" Then
                strRptName = crReportDocument.FileName.Substring(crReportDocument.FileName.LastIndexOf("\") + 1)
                Session("RptInEmail") = crReportDocument

                ' 6/20/2011 - Changed to use HttpContext Session Objects instead of page Session as it was causing errors
            ElseIf Session("currentReport") IsNot Nothing Then
                strRptName = CType(HttpContext.Current.Session.Item("currentReport"), ReportDocument).FileName.Substring(CType(HttpContext.Current.Session.Item("currentReport"), ReportDocument).FileName.LastIndexOf("\") + 1)
                Session("RptInEmail") = CType(HttpContext.Current.Session.Item("currentReport"), ReportDocument)
            ElseIf Session("crReportDocument") IsNot Nothing Then
                ' A report opened from a list screen (gp_PrintReportNET) is shown from crReportDocument.
                strRptName = CType(Session("crReportDocument"), ReportDocument).FileName.Substring(CType(Session("crReportDocument"), ReportDocument).FileName.LastIndexOf("\") + 1)
                Session("RptInEmail") = Session("crReportDocument")
            End If


            ''''''''''''''''
            ' Added 3/27/09
            ' We query the report list to get the descriptive name for the report
            ''''''''''''''''''''
            strSQL = ""
            ' Single quotes are doubled so the name stays one SQL string literal. The scalar
            ' result from cnGlobal becomes the descriptive name strDisplay, while strFileName
            ' keeps the extension.
            strSQL = "SELECT ReportName FROM ReportList WHERE ReportFileName='" & strRptName.Replace("'", "''") & "';"
            strFileName = strRptName
            strDisplay = gf_ExecuteQueryScalar(strSQL, Session("cnGlobal"))


            If strRptName <> "" Then
                ' The extension is removed by replacing the text from the last dot onward, so
                ' Billing.rpt becomes Billing.
                strRptName = strRptName.Replace(strRptName.Substring(strRptName.LastIndexOf(".")), "")
            End If

            ' The formats the e-mail path exports (GlobalEmail's EmailType 0, 1, 2).
            cmbExportType.Items.Add(New ListItem("PDF", "0"))
            cmbExportType.Items.Add(New ListItem("Excel", "1"))
            cmbExportType.Items.Add(New ListItem("Word", "2"))
            ' Backslashes are escaped before quotes so each value stays one single-quoted
            ' JavaScript argument. In the other order, the backslash added in front of a quote
            ' would itself be doubled and end the string early.
            ListEmail.Attributes.Add("onchange", "JavaScript:OpenEmail('ListEmail','" & strDisplay.Replace("\", "\\").Replace("'", "\'") & "','" & strRptName.Replace("\", "\\").Replace("'", "\'") & "','" & strFileName.Replace("\", "\\").Replace("'", "\'") & "');")
            ListEmail.Attributes.Add("onblur", "JavaScript:HideObject('ListEmail');")
            ' Returning false stops the e-mail button from posting back; it only shows the
            ' ListEmail list.
            cmdEmail.Attributes.Add("onclick", "JavaScript:ShowObject('ListEmail');return false")

            cmbSort.Attributes.Add("onchange", "JavaScript:resetbuttons();return false")
        End If
    End Sub

    ''' <summary>
    ''' Appends the session document named by pSession to ReportObjects, creating the list when the
    ''' session has none. When exactly ten live entries exist, the five oldest live ones are
    ''' released first. Slots are never removed, so the list only grows. For example, 12 slots with
    ''' 10 live entries become 5 live entries, and the new document lands at index 12.
    ''' </summary>
    Private Sub fp_AddSessionArray(ByRef pSession As String)
        Dim crReportObjects As ArrayList
        If Not Session("ReportObjects") Is Nothing Then
            crReportObjects = Session("ReportObjects")
        Else
            crReportObjects = New ArrayList()
        End If

        Dim intNotNull As Integer
        ' Live entries are counted because slots released by the closing path stay in the list as
        ' Nothing.
        For i = 0 To crReportObjects.Count - 1
            If Not crReportObjects(i) Is Nothing Then
                intNotNull += 1
            End If
        Next

        If intNotNull = 10 Then
            fp_RemoveSessionArray(crReportObjects, 5)
        End If

        ' The index of the new entry equals Count before Add. That value is what lblReportIndex
        ' shows.
        Dim Page As Integer
        Page = crReportObjects.Count

        crReportObjects.Add(CType(Session(pSession), ReportDocument))
        lblReportIndex.Text = CStr(Page)
        Page = Page + 1
        Session("ReportObjects") = crReportObjects
        ' 7/14/2016 - Try added to flow through the error where the Session is inaccessible when PDF print button is clicked in ReportViewer
        Try
            ' The page title is the product name plus the report file name. Any failure to read
            ' the session document here is ignored and leaves the title as it was.
            Dim x As String = CType(Session(pSession), ReportDocument).FileName
            If x <> "" Then
                Me.Title = CStr(Session("gs_MyProductName") + " Reports - " + x.Substring(x.LastIndexOf("\") + 1))
            End If
            Exit Try
        Catch
            'Do nothing
        End Try
    End Sub


    ''' <summary>
    ''' Walks the list from index 0, closing, disposing and clearing non-null entries until pLimit
    ''' of them are released. Entries are appended at the end, so the lowest indexes are the oldest.
    ''' Empty slots do not count toward the limit.
    ''' </summary>
    Private Sub fp_RemoveSessionArray(ByRef sArray As ArrayList, ByRef pLimit As Integer)
        Dim crLocalReportDocument As ReportDocument
        For i = 0 To sArray.Count - 1
            If pLimit <> 0 Then
                crLocalReportDocument = New ReportDocument
                crLocalReportDocument = sArray(i)

                If Not crLocalReportDocument Is Nothing Then
                    crLocalReportDocument.Close()
                    crLocalReportDocument.Dispose()
                    sArray(i) = Nothing
                    pLimit = pLimit - 1
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Replaces the report with an explanatory message when the employee control set is too large
    ''' for an Access database. The viewer is disposed and its source cleared, so nothing is
    ''' rendered.
    ''' </summary>
    Sub fp_HandleRASAPIFilterLimit_Access()

        ' Dispose of the report component
        CrystalReportViewer1.Dispose()
        CrystalReportViewer1.ReportSource = Nothing

        ''Show error message on label
        Dim strMessage As String = Session("gs_Employee_CusLabels_0") & " Control set for the logged user exceeds the maximum number of 250 items on a MS Access database." & vbCrLf
        ' The wording uses the custom label in gs_Employee_CusLabels_0, so the message names that
        ' control the same way the rest of the product does.
        strMessage += "To view this report, either decrease the number of items assigned in " & Session("gs_Employee_CusLabels_0") & " Control or upsize to a MS SQL Server database." & vbCrLf & vbCrLf
        strMessage += "For futher information on how to upsize to a SQL Server database, please call (555) 010-0100 or send an email to support@helpdesk.example"
        Label1.Visible = True

        ' gf_BuildHTMLErrMsg turns the plain text into the markup shown in Label1; lblTotalRecords
        ' reports "No Data".
        Label1.Text = gf_BuildHTMLErrMsg(strMessage)
        lblTotalRecords.Text = "No Data"
    End Sub


    ''' <summary>
    ''' Adds a quoted range clause on the given field to the shared Selection_Formula when both
    ''' OtherFilter1 bounds are set, joining it with " and " to any earlier clause. It returns the
    ''' whole accumulated formula, not only the new clause. For example, field Project.ID with
    ''' bounds 100 and 200 gives {Project.ID} in '100' to '200'. When either bound is unset, it
    ''' returns String.Empty and leaves Selection_Formula unchanged.
    ''' </summary>
    Function filterProjectID(ByVal tblProject As String) As String

        If (Session("OtherFilter1a") <> Nothing) And (Session("OtherFilter1b") <> Nothing) Then
            If Selection_Formula = "" Then
                Selection_Formula = "{" + tblProject + "} in " + "'" & Session("OtherFilter1a") & "'" & " to " & "'" & Session("OtherFilter1b") & "'"

                filterProjectID = Selection_Formula
            Else
                Selection_Formula = Selection_Formula + " and " + "{" + tblProject + "} in " + "'" & Session("OtherFilter1a") & "'" & " to " & "'" & Session("OtherFilter1b") & "'"
                filterProjectID = Selection_Formula
            End If

        Else
            filterProjectID = String.Empty
        End If

    End Function

    ''' <summary>
    ''' Works like filterProjectID but uses the OtherFilter2 bounds. Because all the helpers share
    ''' Selection_Formula, the order of calls sets the order of the clauses.
    ''' </summary>
    Function filterClientID(ByVal tblClient As String) As String

        If (Session("OtherFilter2a") <> Nothing) And (Session("OtherFilter2b") <> Nothing) Then

            If Selection_Formula = "" Then
                Selection_Formula = "{" + tblClient + "} in " + "'" & Session("OtherFilter2a") & "'" & " to " & "'" & Session("OtherFilter2b") & "'"

                filterClientID = Selection_Formula
            Else
                Selection_Formula = Selection_Formula + " and " + "{" + tblClient + "} in " + "'" & Session("OtherFilter2a") & "'" & " to " & "'" & Session("OtherFilter2b") & "'"
                filterClientID = Selection_Formula
            End If

        Else
            filterClientID = String.Empty
        End If

    End Function

    ''' <summary>
    ''' Works like filterProjectID but uses the OtherFilter3 bounds.
    ''' </summary>
    Function filterEmployeeID(ByVal tblEmployeeID As String) As String

        If (Session("OtherFilter3a") <> Nothing) And (Session("OtherFilter3b") <> Nothing) Then

            If Selection_Formula = "" Then
                Selection_Formula = "{" + tblEmployeeID + "} in " + "'" & Session("OtherFilter3a") & "'" & " to " & "'" & Session("OtherFilter3b") & "'"
                filterEmployeeID = Selection_Formula
            Else
                Selection_Formula = Selection_Formula + " and " + "{" + tblEmployeeID + "} in " + "'" & Session("OtherFilter3a") & "'" & " to " & "'" & Session("OtherFilter3b") & "'"
                filterEmployeeID = Selection_Formula
            End If

        Else
            filterEmployeeID = String.Empty
        End If

    End Function

    ''' <summary>
    ''' The DateFilter1 session keys only decide whether a clause is added. The dates written come
    ''' from date1a and date1b, each wrapped in hash, so those members must already hold the values.
    ''' </summary>
    Function filterDate1(ByVal tblDate1 As String) As String

        If (Session("DateFilter1a") <> Nothing) And (Session("DateFilter1b") <> Nothing) Then
            If Selection_Formula = "" Then
                Selection_Formula = "{" + tblDate1 + "} in " + hash + date1a + hash + " to " + hash + date1b + hash
                filterDate1 = Selection_Formula
            Else
                Selection_Formula = Selection_Formula + " and " + "{" + tblDate1 + "} in " + hash + date1a + hash + " to " + hash + date1b + hash
                filterDate1 = Selection_Formula
            End If

        Else
            filterDate1 = String.Empty
        End If

    End Function

    ''' <summary>
    ''' Date counterpart for the second range: DateFilter2 keys gate the clause, and date2a and
    ''' date2b supply its bounds.
    ''' </summary>
    Function filterDate2(ByVal tblDate2 As String) As String


        If (Session("DateFilter2a") <> Nothing) And (Session("DateFilter2b") <> Nothing) Then

            If Selection_Formula = "" Then
                Selection_Formula = "{" + tblDate2 + "} in " + hash + date2a + hash + " to " + hash + date2b + hash
                filterDate2 = Selection_Formula
            Else
                Selection_Formula = Selection_Formula + " and " + "{" + tblDate2 + "} in " + hash + date2a + hash + " to " + hash + date2b + hash
                filterDate2 = Selection_Formula
            End If

        Else
            filterDate2 = String.Empty
        End If

    End Function

    ''' <summary>
    ''' Hides the viewer and its page-navigation links, leaving only the surrounding page.
    ''' </summary>
    Private Sub Hide_Controls()

        CrystalReportViewer1.Visible = False
        lnkfirst.Visible = False
        lnkfirst.Visible = False
        lnknext.Visible = False
        lnkprev.Visible = False
        lnklnklast.Visible = False
    End Sub

    ''' <summary>
    ''' Writes the not-authorized notice straight into the response ahead of the page markup.
    ''' </summary>
    Private Sub message_SecurityOn()
        Response.Write("<CENTER><br><br><br><br><br><br><br><br><br>" & _
        "<FONT Face= 'Verdana' Color ='Red'>You are not Authorized to view this Report...</B></FONT>" & _
        "<br>" & _
        "<P><P>" & _
        "<FONT Face= 'Verdana'  size='2'>Contact your administrator.<BR></FONT>" & _
        "</CENTER>")
    End Sub

    ''' <summary>Sends the report shown here as a file in the format chosen in cmbExportType.</summary>
    Protected Sub lnkExport_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkExport.Click
        ' fp_ReLinkReport runs before ReportSource is read; without a ReportDocument as the
        ' source, nothing is exported.
        fp_ReLinkReport()
        Dim rpt As ReportDocument = TryCast(CrystalReportViewer1.ReportSource, ReportDocument)
        If rpt Is Nothing Then Exit Sub
        ' With no selection, SelectedIndex is -1, which is clamped to 0 and so gives PDF.
        Dim li_Type As Integer = Math.Max(cmbExportType.SelectedIndex, 0)
        ' The index selects from two parallel arrays, the format here and the extension below, so
        ' entry 1 means Excel and ".xls".
        Dim lo_Format As ExportFormatType = {ExportFormatType.PortableDocFormat, ExportFormatType.Excel, ExportFormatType.WordForWindows}(li_Type)
        ' Backslashes are turned into slashes before the name is taken from the path. For example,
        ' a FileName ending in \Billing.rpt gives Billing.pdf for index 0.
        Dim ls_Name As String = System.IO.Path.GetFileNameWithoutExtension(rpt.FileName.Replace("\", "/")) & {".pdf", ".xls", ".doc"}(li_Type)
        Dim lo_File As System.IO.Stream = rpt.ExportToStream(lo_Format)
        Response.Clear()
        Response.ContentType = "application/octet-stream"
        Response.AddHeader("Content-Disposition", "attachment; filename=""" & ls_Name & """")
        lo_File.CopyTo(Response.OutputStream)
        ' Response.End stops the request so no page markup follows the exported file in the
        ' download.
        Response.End()
    End Sub
End Class
