' Builds two page elements: the caption lists for the Time Entry and Expense Log "Other" fields,
' stored in hidden fields, and the From/To selection controls that follow the View By choice.
' fp_SetCustomLabels reads three captions per module from mdlReports and packs each set into one
' delimited string in a hidden field. fp_FillFromToCombos chooses a data set for the selected View
' By text, then either binds that set to the From and To drop-downs or swaps in free-text boxes
' with list images. Both read shared page controls, and the combo method also reads values held in
' Session.
Imports System.Data.OleDb
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web
Imports System.Web.HttpServerUtility
Partial Public Class Reviewer
    Inherits System.Web.UI.Page

#Region " Page/Control Declarations "

#Region " Variable Declarations "

#End Region

#End Region

#Region " fpSetCustomLabels "

    ''' <summary>
    ''' Each hidden value ends up as three captions joined by Chr(254), in Other1, Other2, Other3
    ''' order. For example, captions "Rate", "", "Code" give "Rate :" &amp; Chr(254) &amp; "Custom
    ''' 2:" &amp; Chr(254) &amp; "Code :".
    ''' </summary>
    Private Sub fp_SetCustomLabels()
        Dim strLabelName As String = ""
        ' Both hidden fields are reset first because each later step appends with &=. Without the
        ' reset, repeated calls would pile up stale entries.
        hdnTEOtherCustomLabels.Value = ""
        hdnELOtherCustomLabels.Value = ""
        'Get Other Fields Custom Labels
        '1.Time Entry
        strLabelName = mdlReports.gf_GetSingleCustomLabelSetting("Time Entry", "Other1", "cFieldCaption", "")
        ' An empty setting falls back to "Custom n:". A stored caption gets " :" with a space
        ' before the colon, while the fallback has no space.
        If strLabelName <> "" Then
            hdnTEOtherCustomLabels.Value = strLabelName & " :"
        Else
            hdnTEOtherCustomLabels.Value = "Custom 1:"
        End If
        strLabelName = mdlReports.gf_GetSingleCustomLabelSetting("Time Entry", "Other2", "cFieldCaption", "")
        If strLabelName <> "" Then
            ' The Chr(254) goes before the second and third entries only, so splitting on it
            ' yields exactly three parts.
            hdnTEOtherCustomLabels.Value &= Chr(254) & strLabelName & " :"
        Else
            hdnTEOtherCustomLabels.Value &= Chr(254) & "Custom 2:"
        End If
        strLabelName = mdlReports.gf_GetSingleCustomLabelSetting("Time Entry", "Other3", "cFieldCaption", "")
        If strLabelName <> "" Then
            hdnTEOtherCustomLabels.Value &= Chr(254) & strLabelName & " :"
        Else
            hdnTEOtherCustomLabels.Value &= Chr(254) & "Custom 3:"
        End If

        'Get Other Fields Custom Labels
        '2.Expense Log
        strLabelName = ""
        ' The Expense Log set repeats the Time Entry pattern with the same fallbacks.
        strLabelName = mdlReports.gf_GetSingleCustomLabelSetting("Expense Log", "Other1", "cFieldCaption", "")
        If strLabelName <> "" Then
            hdnELOtherCustomLabels.Value = strLabelName & " :"
        Else
            hdnELOtherCustomLabels.Value = "Custom 1:"
        End If
        strLabelName = mdlReports.gf_GetSingleCustomLabelSetting("Expense Log", "Other2", "cFieldCaption", "")
        If strLabelName <> "" Then
            hdnELOtherCustomLabels.Value &= Chr(254) & strLabelName & " :"
        Else
            hdnELOtherCustomLabels.Value &= Chr(254) & "Custom 2:"
        End If
        strLabelName = mdlReports.gf_GetSingleCustomLabelSetting("Expense Log", "Other3", "cFieldCaption", "")
        If strLabelName <> "" Then
            hdnELOtherCustomLabels.Value &= Chr(254) & strLabelName & " :"
        Else
            hdnELOtherCustomLabels.Value &= Chr(254) & "Custom 3:"
        End If
    End Sub

#End Region

#Region " fpFillFromToCombos "

    ''' <summary>
    ''' Any exception in the lookup or binding is swallowed and shown to the user as a browser
    ''' alert.
    ''' </summary>
    Private Sub fp_FillFromToCombos()
        Try
            Dim dtFrom As New DataTable
            Dim dtTo As New DataTable
            ' SelectedItem.Text is read directly, so a View By list with no selected item throws
            ' here and goes to the alert.
            Dim strViewBy As String = cmbViewBy.SelectedItem.Text

            cmbFrom.DataValueField = "ID"
            cmbFrom.DataTextField = "ID"
            cmbTo.DataValueField = "ID"
            cmbTo.DataTextField = "ID"
            ' The checkbox state is stored in blnFilter. The group cases below ignore it and
            ' always pass True.
            blnFilter = chkFilters.Checked

            ' Cases are matched against the visible text, which is built at run time from the
            ' Session custom labels. If no case matches, dtFrom stays an empty table.
            Select Case strViewBy
                ' "Approved By" shares the employee-and-vendor data set.
                Case "All " & Session("gs_Employee_CusLabels_0") & "s and " & Session("VNDRCustonLabel") & "s", "Approved By"
                    dtFrom = ff_Build_ddTables("AllEmpAndVen", blnFilter, UCase(Session("gs_UserID")), Session("MaximumRecords"), UCase(Session("gs_DataProvider")), CType(Session("cnGlobal"), OleDbConnection))
                Case Session("gs_Employee_CusLabels_0") & "s Only"
                    dtFrom = ff_Build_ddTables("EmpOnly", blnFilter, UCase(Session("gs_UserID")), Session("MaximumRecords"), UCase(Session("gs_DataProvider")), CType(Session("cnGlobal"), OleDbConnection))
                Case Session("VNDRCustonLabel") & "s Only"
                    dtFrom = ff_Build_ddTables("VenOnly", blnFilter, UCase(Session("gs_UserID")), Session("MaximumRecords"), UCase(Session("gs_DataProvider")), CType(Session("cnGlobal"), OleDbConnection))
                Case Session("gs_Employee_CusLabels_0") & " Groups"
                    dtFrom = ff_Build_ddTables("EmpGroup", True, UCase(Session("gs_UserID")), Session("MaximumRecords"), UCase(Session("gs_DataProvider")), CType(Session("cnGlobal"), OleDbConnection))
                Case Session("VNDRCustonLabel") & " Groups"
                    dtFrom = ff_Build_ddTables("VenGroup", True, UCase(Session("gs_UserID")), Session("MaximumRecords"), UCase(Session("gs_DataProvider")), CType(Session("cnGlobal"), OleDbConnection))
                Case Session("gs_Project_CusLabels_0") & "s"
                    dtFrom = ff_Build_ddTables("Projects", blnFilter, UCase(Session("gs_UserID")), Session("MaximumRecords"), UCase(Session("gs_DataProvider")), CType(Session("cnGlobal"), OleDbConnection))
                Case Session("gs_Project_CusLabels_0") & " Groups"
                    dtFrom = ff_Build_ddTables("ProjectGroups", True, UCase(Session("gs_UserID")), Session("MaximumRecords"), UCase(Session("gs_DataProvider")), CType(Session("cnGlobal"), OleDbConnection))
            End Select

            ' Controls are only switched when Session reports "False" for expiry. Otherwise the
            ' combos keep their previous state.
            If Session("SessionExpired") = "False" Then
                ' This branch picks by list position, not by the text matched above, so reordering
                ' the View By items changes which choices get drop-downs.
                If cmbViewBy.SelectedIndex = 3 Or cmbViewBy.SelectedIndex = 4 Or cmbViewBy.SelectedIndex = 6 Then
                    cmbFrom.Visible = True
                    cmbTo.Visible = True
                    txtTo.Visible = False
                    txtFrom.Visible = False
                    imgListFrom.Visible = False
                    imgListTo.Visible = False
                    cmbFrom.DataSource = dtFrom
                    cmbFrom.DataBind()
                    ' Both combos bind to the same table, so From and To offer identical ID lists.
                    cmbTo.DataSource = dtFrom
                    cmbTo.DataBind()
                    cmbFrom.Focus()
                Else
                    txtTo.Visible = True
                    txtFrom.Visible = True
                    cmbFrom.Visible = False
                    cmbTo.Visible = False
                    imgListFrom.Visible = True
                    imgListTo.Visible = True
                    ' Clearing items and resetting SelectedIndex means no stale drop-down value
                    ' remains once the text boxes are shown.
                    cmbFrom.Items.Clear()
                    cmbTo.Items.Clear()
                    cmbFrom.SelectedIndex = -1
                    cmbTo.SelectedIndex = -1
                    txtFrom.Focus()
                End If
            End If
        Catch ex As Exception
            ' The fixed script key means at most one such alert is registered per page response.
            ClientScript.RegisterStartupScript(Me.GetType(), "FillFromToError", "alert('The From/To list could not be loaded.');", True)
        End Try
    End Sub

#End Region

End Class
