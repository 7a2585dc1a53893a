' Copies and pastes checked time-entry rows through a single link that switches modes. While the
' link reads "Copy", a click highlights the checked grid rows, or checks the first row if none are
' checked, and switches the link to "Paste". While it reads "Paste", a click sets fbCopyAsIs and
' calls fp_PasteTEntries, then resets the link to "Copy". The link text and
' ViewState("CopyEntriesClicked") hold the current mode between postbacks.
' fp_FillDatasetWithToBeCopiedRows reads the checked rows' TEIDs from ff_getSelectedTEID and loads
' those TimeEntry rows into fdt_PasteTC through fda_CopyPaste.
Imports System.Data.SqlTypes
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Web.UI.WebControls
Imports eWorld.UI
Imports System.Math
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Web
Imports CrystalDecisions.Shared
Imports System.Web.Mail
Imports System.Web.UI


Imports System.Web.Services
Imports System.Web.Script.Services
Imports Jayrock.JsonRpc
Imports Jayrock.Json



Partial Public Class TC1_AJAX
    Inherits System.Web.UI.Page


    ''' <summary>
    ''' Holds the TimeEntry rows selected for copying, as loaded by
    ''' fp_FillDatasetWithToBeCopiedRows.
    ''' </summary>
    Dim fdt_PasteTC As DataTable
    ''' <summary>
    ''' Adapter built on the session connection; a command builder is attached to it so it can write
    ''' changes back to TimeEntry.
    ''' </summary>
    Private fda_CopyPaste As OleDb.OleDbDataAdapter

    ''' <summary>
    ''' Builds one SELECT over TimeEntry limited to the checked TEIDs and fills a new fdt_PasteTC,
    ''' replacing any earlier contents.
    ''' </summary>
    Private Sub fp_FillDatasetWithToBeCopiedRows()
        '12-24-07
        Dim lsFields(4) As String
        Dim lsTables(4) As String
        Dim lsConditions(4) As String
        Dim lsGroupBy(4) As String
        Dim lsOthers(4) As String
        Dim lsSelect As String
        Dim lcbCurrency As System.Data.OleDb.OleDbCommandBuilder

        lsFields(0) = "SELECT TimeEntry.TEDate, TimeEntry.ProjectID, " & _
               "TimeEntry.EmployeeID, TimeEntry.ActivityID, TimeEntry.StartTime, " & _
               "TimeEntry.StopTime, TimeEntry.TEHours, TimeEntry.aHours, " & _
               "TimeEntry.TEDescription, TimeEntry.ProjectName, " & _
               "TimeEntry.TEBill, TimeEntry.TEMemoExists, " & _
               "TimeEntry.TEPosted, TimeEntry.isSub, " & _
               "TimeEntry.LastUpdated, TimeEntry.QBLinkID, TimeEntry.TEBillRate, " & _
               "TimeEntry.TEBillStatus, TimeEntry.TECompTime, TimeEntry.TECostRate, " & _
               "TimeEntry.TEFlag1, TimeEntry.TEFlag2, " & _
               "TimeEntry.TEFlag3, TimeEntry.TEID, TimeEntry.TEMemo, " & _
               "TimeEntry.TEOT, TimeEntry.TETax1, TimeEntry.TETax2, " & _
               "TimeEntry.TETax3, TimeEntry.TETaxFlag, TimeEntry.TEXtraWork, " & _
               "TimeEntry.TransactionID, TimeEntry.TransNumOld, " & _
               "TimeEntry.ApprovedBy, TimeEntry.ApprovalStatus, TimeEntry.WUD,TimeEntry.Classification "

        lsFields(0) &= ",ShowMemoOnInvoice,ShowMemoOnJournal,VendorBillID,Other1,Other2,Other3,CreatedOn,LineNumber "

        ' Access (JET) has no CASE expression, so the computed Linked column uses SWITCH there and
        ' CASE on other providers; both give 1 when any of the four link IDs is non-null and 0
        ' otherwise.
        If UCase(Session("gs_DataProvider")) = "JET" Then
            lsFields(0) &= ",SWITCH(Not (QBLinkID Is Null AND ptlinkid Is Null AND  MYOBLinkID Is Null AND SBAlinkID Is Null),1, (QBLinkID Is Null AND ptlinkid Is Null AND  MYOBLinkID Is Null AND SBAlinkID Is Null),0) AS Linked "
        Else
            lsFields(0) &= ",Linked = CASE WHEN TimeEntry.QBLinkID IS NULL AND ptlinkid Is Null AND  MYOBLinkID Is Null AND SBAlinkID Is Null THEN 0 ELSE 1 END "
        End If

        lsFields(0) &= ",HasLinkedFiles "

        lsTables(0) = " FROM TimeEntry"
        ' The IN list comes already formatted for the current provider, so its literals must match
        ' the provider check made here.
        lsConditions(0) = " WHERE TEID in ( " & ff_getSelectedTEID() & " )"
        lsOthers(0) = ""

        lsSelect = lsFields(0) & _
                            lsTables(0) & _
                            lsConditions(0) & _
                            lsOthers(0)

        fda_CopyPaste = New System.Data.OleDb.OleDbDataAdapter(lsSelect, CType(Session("cnGlobal"), System.Data.OleDb.OleDbConnection))
        ' The command builder derives insert, update and delete commands from this single-table
        ' SELECT, which includes the TEID key.
        lcbCurrency = New System.Data.OleDb.OleDbCommandBuilder(Me.fda_CopyPaste)

        fda_CopyPaste.SelectCommand.CommandText = lsSelect
        fdt_PasteTC = New DataTable

        fda_CopyPaste.Fill(fdt_PasteTC)
    End Sub

    ''' <summary>
    ''' Returns a comma-separated list of GUID literals for the checked rows, for use inside an IN
    ''' clause.
    ''' </summary>
    Protected Function ff_getSelectedTEID()
        Dim lsTEIDSelected As String
        Dim loChk As CheckBox
        Dim liInd As Integer
        Dim lgTEID As Guid

        For liInd = 0 To gridTE.Items.Count - 1
            loChk = gridTE.Items(liInd).FindControl("chkSelected")
            If Not loChk Is Nothing Then
                If loChk.Checked Then
                    ' Cells(2) holds the TEID, and rows whose text does not parse as a GUID are
                    ' skipped. For example, on JET two checked rows a and b give "{guid {a}},{guid
                    ' {b}},".
                    If Guid.TryParse(gridTE.Items(liInd).Cells(2).Text, lgTEID) Then
                        If UCase(Session("gs_DataProvider")) = "JET" Then
                            lsTEIDSelected &= "{guid {" & gridTE.Items(liInd).Cells(2).Text & "}},"
                        Else
                            lsTEIDSelected &= "'{" & gridTE.Items(liInd).Cells(2).Text & "}',"
                        End If
                    End If
                End If
            End If
        Next
        ' Removes the trailing comma, so the example becomes "{guid {a}},{guid {b}}". At least one
        ' checked row with a valid GUID is required, because otherwise the string stays Nothing
        ' and this call throws.
        lsTEIDSelected = lsTEIDSelected.Substring(0, lsTEIDSelected.LastIndexOf(","))
        ff_getSelectedTEID = lsTEIDSelected
    End Function



    Protected Sub LnkPaste_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LnkPaste.Click

        Try

            ' Or evaluates all three tests without short-circuiting. An empty or hidden grid, or a
            ' session without add-new rights, leaves the mode unchanged and only sets the tooltip.
            If gridTE.Items.Count = 0 Or gridTE.Visible = False Or Session("giTEAllowAddNew") = False Then
                LnkPaste.ToolTip = "Either you have not selected any record or your security settings restrict you from copying record(s)"
                Exit Sub
            End If

            cmdPasteSpecial.Enabled = True
            LnkPasteSpecial.Enabled = True

            ' The link's text is the mode flag: "Paste" means rows were already marked by an
            ' earlier click.
            If LnkPaste.Text = "Paste" Then
                fbCopyAsIs = True
                Call fp_PasteTEntries(Nothing)
                cmdPasteSpecial.Enabled = False
                LnkPasteSpecial.Enabled = False
                LnkPaste.Text = "Copy"
                cmdPaste.ImageUrl = "~/imagescss/icons_Small/page_copy.png"
                ViewState("CopyEntriesClicked") = "False"
            Else
                Dim liInd As Integer = -1
                Dim lbIsAllUnselected As Boolean = True
                For liInd = 0 To gridTE.Items.Count - 1
                    If CType(gridTE.Items(liInd).FindControl("chkSelected"), CheckBox).Checked Then
                        gridTE.Items(liInd).CssClass = "BQGridNewSelectedRow"
                        lbIsAllUnselected = False
                    Else
                        gridTE.Items(liInd).CssClass = ""
                    End If
                Next liInd
                'if no row is selected select the first row
                If lbIsAllUnselected Then
                    ' The grid is known to have rows here because of the first check, so the first
                    ' row can be checked safely.
                    gridTE.SelectedIndex = 0
                    CType(gridTE.Items(0).FindControl("chkSelected"), CheckBox).Checked = True
                    gridTE.Items(0).CssClass = "BQGridNewSelectedRow"
                End If

                LnkPaste.Text = "Paste"
                cmdPaste.ImageUrl = "~/imagescss/icons_Small/page_paste.png"
                ViewState("CopyEntriesClicked") = "True"
            End If

        Catch ex As Exception
            ' Any failure in either mode returns the control to "Copy" mode, so the next click
            ' starts a fresh copy.
            ViewState("CopyEntriesClicked") = "False"
            LnkPaste.Text = "Copy"
            cmdPaste.ImageUrl = "~/imagescss/icons_Small/page_copy.png"
            LnkPaste.ToolTip = "The selected record(s) could not be copied: " & ex.Message
        End Try

    End Sub

    Private Sub cmdPaste_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdPaste.Click
        ' The image button shares the link's handler, and the handler does not use sender or e, so
        ' Nothing is passed for both.
        LnkPaste_Click(Nothing, Nothing)
    End Sub

End Class
