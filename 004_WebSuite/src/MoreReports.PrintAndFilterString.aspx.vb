' Turns the filter panel into a filter string and opens the selected report in a preview popup,
' and keeps the date controls in step when a date preset changes. fp_Print checks that a report is
' selected and sets gs_ReportDir. It resolves the report's full path through
' fp_CheckSelectedTreeview, builds the clause text with ff_FilterStringNET and appends any typed
' SQL. It then hands a trimmed copy of the session filter tables to gp_PrintReportNET and opens
' Report_View.aspx when no message comes back. The eight filter rows use the same numbered
' checkboxes, range options and discrete labels that the memorize code stores.
Imports System.Data.OleDb
Imports System.Web.UI.WebControls
Imports System.Windows
Imports System.Data.SqlClient
Imports System.Net.Mail
Imports System.Web.UI
Imports System.Web
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Web.Services
Imports System.Web.Configuration
Imports System.Web.Services.Protocols
Imports CrystalDecisions.CrystalReports
Imports System.Web.Script.Serialization
Imports System.Web.UI.DataVisualization.Charting
Imports System.Data
Imports System.Math
Imports System.Web.Mail
Imports System.Security.Cryptography.X509Certificates
Imports System.Net.Security
Imports System.Security.Cryptography
Imports WebChart
Partial Public Class MoreReports
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' One handler serves the field dropdowns of filter rows 3 to 6. The dropdown that fired is
    ''' passed on as sender, so fp_FillCombos receives the control itself rather than a row number.
    ''' </summary>
    Protected Sub cmbField3_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbField3.SelectedIndexChanged, cmbField4.SelectedIndexChanged, cmbField5.SelectedIndexChanged, cmbField6.SelectedIndexChanged
        If CType(sender, DropDownList).SelectedValue IsNot Nothing Then
            fp_FillCombos(sender)
        End If
    End Sub

    ''' <summary>
    ''' Fills the first date row from the preset chosen in cmbDate1. gp_selStaticDate gets the
    ''' preset text and two DateTime variables, and their month, day and year parts are then written
    ''' into the From and To dropdowns.
    ''' </summary>
    Protected Sub cmbDate1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbDate1.SelectedIndexChanged
        ' With On Error Resume Next, a failing line is skipped and the method goes on, so the
        ' enable and check steps below still run. Setting a dropdown's Text to a value it lacks is
        ' one such failing line.
        On Error Resume Next
        Dim ldt_FromStaticDate, ldt_ToStaticDate As DateTime
        gp_selStaticDate(cmbDate1.Text, ldt_FromStaticDate, ldt_ToStaticDate)
        ' Setting Text selects the item with that value. The parts are written as plain integers,
        ' so March becomes "3" with no leading zero.
        ddFromMonth1.Text = ldt_FromStaticDate.Month
        ddFromDay1.Text = ldt_FromStaticDate.Day
        ddFromYear1.Text = ldt_FromStaticDate.Year
        ddToMonth1.Text = ldt_ToStaticDate.Month
        ddToDay1.Text = ldt_ToStaticDate.Day
        ddToYear1.Text = ldt_ToStaticDate.Year

        ' All six parts are enabled first, so an earlier "As Of" or "All Dates" choice does not
        ' leave them disabled. Only the dropdowns are reset; this method never re-adds the image
        ' onclick handlers removed below.
        ddFromMonth1.Enabled = True
        ddFromDay1.Enabled = True
        ddFromYear1.Enabled = True
        ddToMonth1.Enabled = True
        ddToDay1.Enabled = True
        ddToYear1.Enabled = True

        ' "As Of" disables only the From parts and the From calendar image, so only the To date
        ' stays editable. The string "False" converts to the Boolean False.
        If cmbDate1.Text = "As Of" Then

            ddFromMonth1.Enabled = "False"
            ddFromDay1.Enabled = "False"
            ddFromYear1.Enabled = "False"
            Img1.Attributes.Remove("onclick")

        End If
        ' "All Dates" disables both ends and unchecks chk1, which keeps row 1 out of
        ' ff_FilterStringNET. Any other preset, "As Of" included, checks chk1 and so turns the
        ' date filter on.
        If cmbDate1.Text = "All Dates" Then
            chk1.Checked = False
            ddFromMonth1.Enabled = "False"
            ddFromDay1.Enabled = "False"
            ddFromYear1.Enabled = "False"
            Img1.Attributes.Remove("onclick")

            ddToMonth1.Enabled = "False"
            ddToDay1.Enabled = "False"
            ddToYear1.Enabled = "False"
            Img3.Attributes.Remove("onclick")
        Else
            chk1.Checked = True
        End If
    End Sub

    ''' <summary>
    ''' Same steps as cmbDate1 for the second date row, using chk2, Img2 and Img4.
    ''' </summary>
    Protected Sub cmbDate2_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbDate2.SelectedIndexChanged
        On Error Resume Next
        Dim ldt_FromStaticDate, ldt_ToStaticDate As DateTime
        gp_selStaticDate(cmbDate2.Text, ldt_FromStaticDate, ldt_ToStaticDate)
        ddFromMonth2.Text = ldt_FromStaticDate.Month
        ddFromDay2.Text = ldt_FromStaticDate.Day
        ddFromYear2.Text = ldt_FromStaticDate.Year
        ddToMonth2.Text = ldt_ToStaticDate.Month
        ddToDay2.Text = ldt_ToStaticDate.Day
        ddToYear2.Text = ldt_ToStaticDate.Year

        ddFromMonth2.Enabled = True
        ddFromDay2.Enabled = True
        ddFromYear2.Enabled = True
        ddToMonth2.Enabled = True
        ddToDay2.Enabled = True
        ddToYear2.Enabled = True

        If cmbDate2.Text = "As Of" Then

            ddFromMonth2.Enabled = "False"
            ddFromDay2.Enabled = "False"
            ddFromYear2.Enabled = "False"
            Img2.Attributes.Remove("onclick")
        End If
        If cmbDate2.Text = "All Dates" Then
            chk2.Checked = False
            ddFromMonth2.Enabled = "False"
            ddFromDay2.Enabled = "False"
            ddFromYear2.Enabled = "False"
            Img2.Attributes.Remove("onclick")

            ddToMonth2.Enabled = "False"
            ddToDay2.Enabled = "False"
            ddToYear2.Enabled = "False"
            Img4.Attributes.Remove("onclick")
        Else
            chk2.Checked = True
        End If
    End Sub

    ''' <summary>
    ''' Sets ls_ReportFile to either gs_ReportDir or the session's custom reports path, followed by
    ''' ls_ReportName. The custom path is used only in HOST mode, and only for a custom report: a
    ''' custom parent node for the main tree and favorites, or an isSystemReport of "0" for
    ''' memorized and searched reports. A tree case with no selected node leaves ls_ReportFile as
    ''' the caller passed it.
    ''' </summary>
    Private Sub fp_CheckSelectedTreeview(ByRef ls_ReportName As String, ByRef ls_ReportFile As String, Optional ByVal pSender As String = "")
        Select Case pSender
            Case "tv"
                If Not tv.SelectedNode Is Nothing Then
                    ' The selected node must have a parent. A selected root node has none, and
                    ' reading Parent.Value there throws.
                    If (tv.SelectedNode.Parent.Value = "Custom Reports") Or (tv.SelectedNode.Parent.Value = "Custom") Then
                        If Session("Mode") = "HOST" Then
                            If (tv.SelectedNode.Parent.Value = "Custom Reports") Or (tv.SelectedNode.Parent.Value = "Custom") Then
                                ls_ReportFile = Session("gs_CustomReportsPath") & ls_ReportName
                                ' Exit Select skips the report-directory assignment below. Outside
                                ' HOST mode, a custom report falls through to gs_ReportDir.
                                Exit Select
                            End If
                        End If

                        ls_ReportFile = gs_ReportDir & ls_ReportName
                    Else
                        ls_ReportFile = gs_ReportDir & ls_ReportName
                    End If
                End If

            Case "tvMemorized"
                If Not tvMemorized.SelectedNode Is Nothing Then
                    ' The memorized node value holds a QueryID before the first backslash. The
                    ' join finds the report behind that saved query and returns its isSystemReport
                    ' value.
                    Dim ls_rptType As String, larr_Type() As String = tvMemorized.SelectedNode.Value.Split("\")
                    ls_rptType = mdlGProc.gf_ExecuteQueryScalar("SELECT  isSystemReport  FROM  ReportList INNER JOIN Query ON ReportList.ReportID = Query.ReportID WHERE  QUERY.QueryID='" & Replace(larr_Type(0), "'", "''") & "'", Session("cnGlobal"))
                    ' An isSystemReport of "0" in HOST mode picks the custom path. An empty lookup
                    ' result or any other value uses gs_ReportDir.
                    If Session("Mode") = "HOST" AndAlso ls_rptType = "0" Then
                        ls_ReportFile = Session("gs_CustomReportsPath") & ls_ReportName
                    Else
                        ls_ReportFile = gs_ReportDir & ls_ReportName
                    End If
                End If

            Case "tvFavorites"
                If Not tvFavorites.SelectedNode Is Nothing Then
                    ' For favorites only a "Custom Reports" parent counts as custom, so a "Custom"
                    ' parent here still uses gs_ReportDir.
                    If Session("Mode") = "HOST" AndAlso tvFavorites.SelectedNode.Parent.Value = "Custom Reports" Then
                        ls_ReportFile = Session("gs_CustomReportsPath") & ls_ReportName
                    Else
                        ls_ReportFile = gs_ReportDir & ls_ReportName
                    End If
                End If

            Case "txtFind"
                Dim ls_rptType As String, ls_rptName As String = ""
                ' The file name comes from the fourth backslash part when there are more than
                ' three, and from the third otherwise. So "A\B\C.rpt" gives "C.rpt" and
                ' "A\B\C\D.rpt" gives "D.rpt". Fewer than three parts make the index throw.
                Dim larr_Name() As String = ls_ReportName.Split("\")
                If larr_Name.Length > 3 Then
                    ls_rptName = larr_Name(3)
                Else
                    ls_rptName = larr_Name(2)
                End If
                ls_rptType = mdlGProc.gf_ExecuteQueryScalar("SELECT  isSystemReport  FROM  ReportList  WHERE  ReportFileName='" & Replace(ls_rptName, "'", "''") & "'", Session("cnGlobal"))
                If Session("Mode") = "HOST" AndAlso ls_rptType = "0" Then
                    ls_ReportFile = Session("gs_CustomReportsPath") & ls_ReportName
                Else
                    ls_ReportFile = gs_ReportDir & ls_ReportName
                End If

            ' All four sources are checked in turn, and each match overwrites ls_ReportFile. A
            ' search text therefore wins over favorites, favorites over memorized, and memorized
            ' over the main tree.
            Case "ViewReports"
                If Not tv.SelectedNode Is Nothing Then
                    If (tv.SelectedNode.Parent.Value = "Custom Reports") Or (tv.SelectedNode.Parent.Value = "Custom") Then
                        If Session("Mode") = "HOST" AndAlso ((tv.SelectedNode.Parent.Value = "Custom Reports") Or (tv.SelectedNode.Parent.Value = "Custom")) Then
                            ls_ReportFile = Session("gs_CustomReportsPath") & ls_ReportName
                        Else
                            ls_ReportFile = gs_ReportDir & ls_ReportName
                        End If
                    Else
                        ls_ReportFile = gs_ReportDir & ls_ReportName
                    End If
                End If

                If Not tvMemorized.SelectedNode Is Nothing Then
                    Dim ls_rptTypeMem As String, larr_Type() As String = tvMemorized.SelectedNode.Value.Split("\")
                    ls_rptTypeMem = mdlGProc.gf_ExecuteQueryScalar("SELECT  isSystemReport  FROM  ReportList INNER JOIN Query ON ReportList.ReportID = Query.ReportID WHERE  QUERY.QueryID='" & Replace(larr_Type(0), "'", "''") & "'", Session("cnGlobal"))
                    If Session("Mode") = "HOST" AndAlso ls_rptTypeMem = "0" Then
                        ls_ReportFile = Session("gs_CustomReportsPath") & ls_ReportName
                    Else
                        ls_ReportFile = gs_ReportDir & ls_ReportName
                    End If
                End If

                If Not tvFavorites.SelectedNode Is Nothing Then
                    If Session("Mode") = "HOST" AndAlso tvFavorites.SelectedNode.Parent.Value = "Custom Reports" Then
                        ls_ReportFile = Session("gs_CustomReportsPath") & ls_ReportName
                    Else
                        ls_ReportFile = gs_ReportDir & ls_ReportName
                    End If
                End If

                ' A non-empty find box decides last, even when a tree node is also selected.
                If txtFind.Text <> "" Then
                    Dim ls_rptType As String, ls_rptName As String = ""
                    Dim larr_Name() As String = ls_ReportName.Split("\")
                    If larr_Name.Length > 3 Then
                        ls_rptName = larr_Name(3)
                    Else
                        ls_rptName = larr_Name(2)
                    End If
                    ls_rptType = mdlGProc.gf_ExecuteQueryScalar("SELECT  isSystemReport  FROM  ReportList  WHERE  ReportFileName='" & Replace(ls_rptName, "'", "''") & "'", Session("cnGlobal"))
                    If Session("Mode") = "HOST" AndAlso ls_rptType = "0" Then
                        ls_ReportFile = Session("gs_CustomReportsPath") & ls_ReportName
                    Else
                        ls_ReportFile = gs_ReportDir & ls_ReportName
                    End If
                End If

            ' Any other sender value uses the standard report directory.
            Case Else
                ls_ReportFile = gs_ReportDir & ls_ReportName

        End Select
    End Sub

    ''' <summary>
    ''' Previews the selected report in a popup window; the call below always passes "PV" as the
    ''' first argument to gp_PrintReportNET.
    ''' </summary>
    Private Sub fp_Print(ByRef PRorPV As String)
        Dim ls_FilterString, ls_ReportFile, ls_RptName As String : Dim li_Exp As Short, bExpFlag As Boolean = True
        ' A report is required, meaning a label containing ".RPT" in any case. This also
        ' guarantees a dot for the name cut at ls_RptName.
        If lblReportName.Text.ToUpper.IndexOf(".RPT") < 0 Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(MoreReports), "Alert Message", "<script language=Javascript> alert('Please select a report before previewing it.'); </script>")
            Exit Sub
        End If
        ' gs_ReportDir must be set from the session before fp_CheckSelectedTreeview runs, since
        ' every non-custom path is built from it.
        gs_ReportDir = Session("ReportsPath")

        Dim lb_Append = False
        Dim ls_Field() As String, ls_FieldName() As String
        Dim iDataType, ik As Integer

        Dim ls_ReportName As String = Trim(lblReportName.Text) & ""
        If ls_ReportName = "" Then
            Exit Sub
        End If
        ' "ViewReports" makes the resolver consider every source. If none is selected,
        ' ls_ReportFile stays Nothing.
        fp_CheckSelectedTreeview(ls_ReportName, ls_ReportFile, "ViewReports")

        If chkAppend.Checked Then
            lb_Append = True
        End If

        ' Builds the clause text from the eight filter rows; the result may be empty.
        ls_FilterString = ff_FilterStringNET(ls_ReportFile)

        Dim lsAddlSQL As String = Trim(txtQuery.Text) & ""
        ' Typed SQL is wrapped in parentheses and joined with AND when OptQSa is checked,
        ' otherwise with OR. A filter "F" and text "T" give "F AND (T)". With no filter the result
        ' is just "(T)".
        If lsAddlSQL <> "" Then
            If Len(Trim(ls_FilterString)) > 0 Then
                Select Case OptQSa.Checked
                    Case False
                        ls_FilterString = ls_FilterString & " or (" & lsAddlSQL & ")"
                    Case True
                        ls_FilterString = ls_FilterString & " AND (" & lsAddlSQL & ")"
                End Select
            Else
                ls_FilterString = "(" & lsAddlSQL & ")"
            End If
        End If

        ReDim ls_Field(0)
        ReDim ls_FieldName(0)

        ' Takes the text between the last backslash and the last dot, so "Sales\Month (A-B).rpt"
        ' gives "Month (A-B)". Without a backslash, LastIndexOf returns -1 and the cut starts at
        ' index 0.
        ls_RptName = ls_ReportName.Substring(ls_ReportName.LastIndexOf("\") + 1, ls_ReportName.LastIndexOf(".") - ls_ReportName.LastIndexOf("\") - 1)

        ' These removals turn that example into "MonthAB", which becomes the popup's window name
        ' below.
        ls_RptName = Replace(ls_RptName, " ", "")
        ls_RptName = Replace(ls_RptName, "(", "")
        ls_RptName = Replace(ls_RptName, ")", "")
        ls_RptName = Replace(ls_RptName, "-", "")
        ls_RptName = Replace(ls_RptName, ",", "")
        ls_RptName = Replace(ls_RptName, "-", "")
        ls_RptName = Replace(ls_RptName, "&", "")
        ls_RptName = Replace(ls_RptName, "+", "")


        ' This page is opened in the popup when the print call returns an empty message.
        Dim lsRef As String = "Report_View.aspx"
        ''''''''test filters'''''''''''''''''''''''
        Dim ldsFilters As DataSet
        ' The session filters are copied, so the trimming below leaves Session("ds_Filters") as it
        ' was. Without session filters, ldsFilters stays Nothing and is passed on that way.
        If Not Session("ds_Filters") Is Nothing Then
            ldsFilters = CType(Session("ds_Filters"), DataSet).Copy()
            ' Each _SelectItem table that exists is replaced in the copy by one holding only rows
            ' whose Sel is not 0, under the same table name.
            If CType(Session("ds_Filters"), DataSet).Tables("_SelectItem1") IsNot Nothing Then
                Dim dv1 As DataView = ldsFilters.Tables("_SelectItem1").DefaultView
                dv1.RowFilter = "Sel <> 0"
                ldsFilters.Tables.Remove("_SelectItem1")
                ldsFilters.Tables.Add(dv1.ToTable("_SelectItem1"))
            End If
            If CType(Session("ds_Filters"), DataSet).Tables("_SelectItem2") IsNot Nothing Then
                Dim dv2 As DataView = ldsFilters.Tables("_SelectItem2").DefaultView
                dv2.RowFilter = "Sel <> 0"
                ldsFilters.Tables.Remove("_SelectItem2")
                ldsFilters.Tables.Add(dv2.ToTable("_SelectItem2"))
            End If
            If CType(Session("ds_Filters"), DataSet).Tables("_SelectItem3") IsNot Nothing Then
                Dim dv2 As DataView = ldsFilters.Tables("_SelectItem3").DefaultView
                dv2.RowFilter = "Sel <> 0"
                ldsFilters.Tables.Remove("_SelectItem3")
                ldsFilters.Tables.Add(dv2.ToTable("_SelectItem3"))
            End If
            If CType(Session("ds_Filters"), DataSet).Tables("_SelectItem4") IsNot Nothing Then
                Dim dv4 As DataView = ldsFilters.Tables("_SelectItem4").DefaultView
                dv4.RowFilter = "Sel <> 0"
                ldsFilters.Tables.Remove("_SelectItem4")
                ldsFilters.Tables.Add(dv4.ToTable("_SelectItem4"))
            End If
            ' When _SelectItem10 exists, _SelectItem5 is dropped from the copy, so only the
            ' trimmed table 10 reaches the report. Table 11 does the same for table 6.
            If CType(Session("ds_Filters"), DataSet).Tables("_SelectItem10") IsNot Nothing Then
                Dim dv10 As DataView = ldsFilters.Tables("_SelectItem10").DefaultView
                dv10.RowFilter = "Sel <> 0"
                ldsFilters.Tables.Remove("_SelectItem10")
                ldsFilters.Tables.Add(dv10.ToTable("_SelectItem10"))
                If CType(Session("ds_Filters"), DataSet).Tables("_SelectItem5") IsNot Nothing Then
                    ldsFilters.Tables.Remove("_SelectItem5")
                End If
            End If
            If CType(Session("ds_Filters"), DataSet).Tables("_SelectItem11") IsNot Nothing Then
                Dim dv11 As DataView = ldsFilters.Tables("_SelectItem11").DefaultView
                dv11.RowFilter = "Sel <> 0"
                ldsFilters.Tables.Remove("_SelectItem11")
                ldsFilters.Tables.Add(dv11.ToTable("_SelectItem11"))
                If CType(Session("ds_Filters"), DataSet).Tables("_SelectItem6") IsNot Nothing Then
                    ldsFilters.Tables.Remove("_SelectItem6")
                End If
            End If
        End If
        ''''''''''''''''end test filters''''''''''''

        Dim ls_Msg As String = gp_PrintReportNET("PV", ls_ReportFile, ls_FilterString, 0, ls_Field, ls_FieldName, "", lb_Append, "", False, ldsFilters, "", False, False, "", Nothing, "", ViewState("fsSyncSoftware"))
        ' An empty message opens the popup. The text "False" shows nothing. Any other text appears
        ' in an alert, JavaScript-encoded so quotes in it cannot break the script.
        If ls_Msg <> "" Then
            If ls_Msg <> "False" Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(MoreReports), "Alert Message", "<script language=Javascript> alert('" & System.Web.HttpUtility.JavaScriptStringEncode(ls_Msg) & "' ); </script>")
            End If
        Else
            ' The window name comes from the cleaned report name, so previewing the same report
            ' again reuses its open window, and focus brings it to the front.
            Page.ClientScript.RegisterClientScriptBlock(GetType(MoreReports), "MyWin", "<script language=Javascript> var RptWnd=window.open('" & lsRef & "','" & System.Web.HttpUtility.JavaScriptStringEncode(ls_RptName) & "','status=0,top=20,left=70,toolbar=0,height=800,scrollbars=1,resizable=1, width=900');RptWnd.focus();</script>")
        End If

    End Sub

    ''' <summary>
    ''' Joins the clauses of all checked filter rows with single spaces, in row order 1 to 8, and
    ''' returns an empty string when no row yields one. li_Exp starts at 0 and becomes -1 once any
    ''' clause is added; each builder call receives its current value.
    ''' </summary>
    Private Function ff_FilterStringNET(ByRef ls_ReportFile As String) As String
        Dim ls_Field, ls_FilterString, ls_FilterBegin As String, li_Exp As Short
        ls_FilterString = ""
        ls_Field = ""
        ls_FilterBegin = ""
        ls_FilterString = ""
        ls_Field = ""
        'Build filter string from check marks and tree vie
        'Step 1: Build a string with all the fields and where clauses derived from the filters
        'disp lists and descriptions
        li_Exp = 0
        ' Rows 1 and 2 are the date rows and always use ff_CheckFilterStringNET. When they are
        ' unchecked, nothing is cleared for them.
        If chk1.Checked = True Then
            ls_FilterString = ff_CheckFilterStringNET(1, li_Exp, ls_ReportFile)
            If ls_FilterString <> "" Then
                ' An empty result adds nothing and leaves li_Exp as it was.
                If ls_Field <> "" Then
                    ls_Field = ls_Field & " " & ls_FilterString 'add vars for disp list/desc
                Else
                    ls_Field = ls_FilterString
                End If
                li_Exp = -1
            End If
        End If
        If chk2.Checked = True Then
            ls_FilterString = ff_CheckFilterStringNET(2, li_Exp, ls_ReportFile)
            If ls_FilterString <> "" Then
                If ls_Field <> "" Then
                    ls_Field = ls_Field & " " & ls_FilterString 'add vars for disp list/desc
                Else
                    ls_Field = ls_FilterString
                End If
                li_Exp = -1
            End If
        End If
        ' Rows 3 to 6 use ff_CheckFilterStringNET for a range and ff_CheckFilterStringParam for
        ' discrete items. The chk number minus 2 gives the matching OptRange, txtDiscrete and data
        ' table number, so chk3 pairs with OptRange1.
        If chk3.Checked = True Then
            If OptRange1.Checked = True Then
                ls_FilterString = ff_CheckFilterStringNET(3, li_Exp, ls_ReportFile)
                If ls_FilterString <> "" Then
                    If ls_Field <> "" Then
                        ls_Field = ls_Field & " " & ls_FilterString 'add vars for disp list/desc
                    Else
                        ls_Field = ls_FilterString
                    End If

                    li_Exp = -1
                End If
            Else
                ls_FilterString = ff_CheckFilterStringParam(3, li_Exp, ls_ReportFile)
                If ls_FilterString <> "" Then
                    If ls_Field <> "" Then
                        ls_Field = ls_Field & " " & ls_FilterString 'add vars for disp list/desc
                    Else
                        ls_Field = ls_FilterString
                    End If
                    li_Exp = -1
                End If
            End If
        Else
            ' An unchecked row drops its data table and resets its label to "Select Items".
            ' fp_savenew compares that label in upper case, so a cleared row is saved without a
            ' BRINOMEX prefix unless it has a From value.
            fp_RemoveDataTbl("1")
            txtDiscrete1.Text = "Select Items"
        End If

        If chk4.Checked = True Then
            If OptRange2.Checked = True Then
                ls_FilterString = ff_CheckFilterStringNET(4, li_Exp, ls_ReportFile)
                If ls_FilterString <> "" Then
                    If ls_Field <> "" Then
                        ls_Field = ls_Field & " " & ls_FilterString 'add vars for disp list/desc
                    Else
                        ls_Field = ls_FilterString
                    End If

                    li_Exp = -1
                End If
            Else
                ls_FilterString = ff_CheckFilterStringParam(4, li_Exp, ls_ReportFile)
                If ls_FilterString <> "" Then
                    If ls_Field <> "" Then
                        ls_Field = ls_Field & " " & ls_FilterString 'add vars for disp list/desc
                    Else
                        ls_Field = ls_FilterString
                    End If
                    li_Exp = -1
                End If
            End If
        Else
            fp_RemoveDataTbl("2")
            txtDiscrete2.Text = "Select Items"
        End If

        If chk5.Checked = True Then
            If OptRange3.Checked = True Then
                ls_FilterString = ff_CheckFilterStringNET(5, li_Exp, ls_ReportFile)
                If ls_FilterString <> "" Then
                    If ls_Field <> "" Then
                        ls_Field = ls_Field & " " & ls_FilterString 'add vars for disp list/desc
                    Else
                        ls_Field = ls_FilterString
                    End If

                    li_Exp = -1
                End If
            Else
                ls_FilterString = ff_CheckFilterStringParam(5, li_Exp, ls_ReportFile)
                If ls_FilterString <> "" Then
                    If ls_Field <> "" Then
                        ls_Field = ls_Field & " " & ls_FilterString 'add vars for disp list/desc
                    Else
                        ls_Field = ls_FilterString
                    End If
                    li_Exp = -1

                End If
            End If
        Else
            fp_RemoveDataTbl("3")
            txtDiscrete3.Text = "Select Items"
        End If

        If chk6.Checked = True Then
            If OptRange4.Checked = True Then
                ls_FilterString = ff_CheckFilterStringNET(6, li_Exp, ls_ReportFile)
                If ls_FilterString <> "" Then
                    If ls_Field <> "" Then
                        ls_Field = ls_Field & " " & ls_FilterString 'add vars for disp list/desc
                    Else
                        ls_Field = ls_FilterString
                    End If

                    li_Exp = -1
                End If
            Else
                ls_FilterString = ff_CheckFilterStringParam(6, li_Exp, ls_ReportFile)
                If ls_FilterString <> "" Then
                    If ls_Field <> "" Then
                        ls_Field = ls_Field & " " & ls_FilterString 'add vars for disp list/desc
                    Else
                        ls_Field = ls_FilterString
                    End If
                    li_Exp = -1
                End If
            End If
        Else
            fp_RemoveDataTbl("4")
            txtDiscrete4.Text = "Select Items"
        End If

        ' Rows 7 and 8 first build a group data table for the chosen mode. They then pass the same
        ' "Range" or "Discrete" word to ff_CheckFilterStringParam_GROUP, so the two calls must
        ' agree.
        If chk7.Checked = True Then
            If OptRange5.Checked = True Then
                fp_MakeGroupDiscreteDataTable("Range", 7)
                ls_FilterString = ff_CheckFilterStringParam_GROUP(7, li_Exp, ls_ReportFile, "Range")
                If ls_FilterString <> "" Then
                    If ls_Field <> "" Then
                        ls_Field = ls_Field & " " & ls_FilterString 'add vars for disp list/desc
                    Else
                        ls_Field = ls_FilterString
                    End If

                    li_Exp = -1
                End If
            Else
                fp_MakeGroupDiscreteDataTable("Discrete", 7)
                ls_FilterString = ff_CheckFilterStringParam_GROUP(7, li_Exp, ls_ReportFile, "Discrete")
                If ls_FilterString <> "" Then
                    If ls_Field <> "" Then
                        ls_Field = ls_Field & " " & ls_FilterString 'add vars for disp list/desc
                    Else
                        ls_Field = ls_FilterString
                    End If
                    li_Exp = -1
                End If
            End If
        Else
            ' Unchecking rows 7 and 8 clears data tables 5 and 6 and their labels.
            fp_RemoveDataTbl("5")
            txtDiscrete5.Text = "Select Items"
        End If

        If chk8.Checked = True Then
            If OptRange6.Checked = True Then
                fp_MakeGroupDiscreteDataTable("Range", 8)
                ls_FilterString = ff_CheckFilterStringParam_GROUP(8, li_Exp, ls_ReportFile, "Range")
                If ls_FilterString <> "" Then
                    If ls_Field <> "" Then
                        ls_Field = ls_Field & " " & ls_FilterString 'add vars for disp list/desc
                    Else
                        ls_Field = ls_FilterString
                    End If

                    li_Exp = -1
                End If
            Else
                fp_MakeGroupDiscreteDataTable("Discrete", 8)
                ls_FilterString = ff_CheckFilterStringParam_GROUP(8, li_Exp, ls_ReportFile, "Discrete")
                If ls_FilterString <> "" Then
                    If ls_Field <> "" Then
                        ls_Field = ls_Field & " " & ls_FilterString 'add vars for disp list/desc
                    Else
                        ls_Field = ls_FilterString
                    End If
                    li_Exp = -1
                End If
            End If
        Else
            fp_RemoveDataTbl("6")
            txtDiscrete6.Text = "Select Items"
        End If

        ' ls_FilterString holds only the last builder result; the combined text is in ls_Field.
        Return ls_Field
    End Function

End Class
