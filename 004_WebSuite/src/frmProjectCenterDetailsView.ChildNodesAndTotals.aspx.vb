' Collects a project and all of its descendant projects as a quoted, comma-separated ID list,
' loads the current project row into the shared f_dtProject table, and handles closing the details
' view and redrawing totals and the comparison chart. ff_GetAllChildNodes queries the connection
' held in Session("cnGlobal"), while fp_PopulateProjectDataTable opens its own adapter from the
' stored connection string.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data.OleDb
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Web
Imports CrystalDecisions.Shared
Imports System.Web
Imports System.Web.Services
Imports System.Data
Imports System.Text
Imports System.Web.UI.DataVisualization.Charting
Imports System.Web.UI.HtmlControls


Partial Public Class ProjectCenter_frmProjectCenterDetailsView
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Breadth-first walk: list_SelectedAccID is a queue and ncount is the 1-based position of the
    ''' next ID to expand, so children found by each query are expanded later and the loop ends once
    ''' every found ID has been queried. Example: root A with children B and C, and B with child D,
    ''' returns 'A','B','C','D'.
    ''' </summary>
    Public Function ff_GetAllChildNodes(ByVal pSelectedAccID As String) As String


        Dim strOutput As String = String.Empty
        Dim Reader As OleDbDataReader = Nothing
        Dim Command As OleDbCommand = New OleDbCommand


        Dim str_SelectedAccID As String = ""


        str_SelectedAccID = pSelectedAccID.Trim()


        Dim sb As New System.Text.StringBuilder()
        Dim ncount As Integer = 1

        Dim list_SelectedAccID As New ArrayList()
        list_SelectedAccID.Add(str_SelectedAccID)
        sb.Append("'" & str_SelectedAccID & "',")
        Try
            While list_SelectedAccID.Count >= ncount
                strOutput = "SELECT ProjectID from Project WHERE ParentProjectID = ?;"
                Command.CommandText = strOutput
                Command = New OleDbCommand(strOutput, Session("cnGlobal"))
                Command.Parameters.AddWithValue("?", Convert.ToString(list_SelectedAccID(ncount - 1)))
                Reader = Command.ExecuteReader
                While Reader.Read
                    list_SelectedAccID.Add(Reader("ProjectID"))
                    sb.Append("'" & Reader("ProjectID") & "',")
                End While
                ncount += 1
                Reader.Close()
            End While

            ' Drops the trailing comma; the root is always appended first, so the builder is never
            ' empty here.
            If sb.Length <> 0 Then sb = sb.Remove(sb.Length - 1, 1)

            Return (sb.ToString())

        Catch ex As Exception
            ' Rethrows with the original stack; the Finally block still closes an open reader.
            Throw
        Finally
            If Reader IsNot Nothing Then
                If Not Reader.IsClosed Then Reader.Close()
            End If

            Command = Nothing
        End Try
    End Function

    Private Sub fp_PopulateProjectDataTable(Optional ByVal FillTable As Boolean = False)

        ' To check whether datatable has required records
        If f_dtProject.Rows.Count < 1 Or FillTable = True Then

            Dim sSQlCmdText As String =
           "SELECT Project.* FROM Project WHERE ProjectID=?"

            dAdapterDest = New OleDbDataAdapter(sSQlCmdText, CStr(Session("gs_ConnectString")))
            dAdapterDest.SelectCommand.Parameters.AddWithValue("?", CStr(Session("ProjectID_projcenter")))
            dAdapterDest.Fill(f_dtProject)
        End If

    End Sub

    Protected Sub chkCumulativeData_CheckedChanged(sender As Object, e As EventArgs) Handles chkCumulativeData.CheckedChanged

        fp_RefreshProjectTotals()

    End Sub

    Protected Sub Lnkclose_Click(sender As Object, e As EventArgs) Handles Lnkclose.Click
        ' The close handler reads neither argument, so passing Nothing is harmless.
        Call cmdClose_Click(Nothing, Nothing)
    End Sub

    Private Sub cmdClose_Click(sender As Object, e As ImageClickEventArgs) Handles cmdClose.Click
        Session("ProjectID_projectcenter") = ""
        Session("ProjectName_projectcenter") = ""
        Session("ViewBYAssign") = ""
        Session("TempTableProjectID") = Nothing
        ' The stored row index is sent back one lower; an absent value converts to 0 and is sent
        ' as -1.
        Response.Redirect("frmProjectCenterListView.aspx?CurrentPageNo=" & Me.ViewState("CurrentPageNo") & "&rowIndex=" & CInt(Me.ViewState("RowIndexForSelection")) - 1)
    End Sub

    Private Sub fp_RefreshComparisonTotals()
        Dim lnTemp As Integer
        Dim lsPrevComparisonType As String = lblComparisonType.Text
        Try
            ' The label ends as "BUDGET COMPARISON" only if it already was that text, in any case;
            ' any other text becomes "CONTRACT COMPARISON".
            If lblComparisonType.Text.ToUpper = "BUDGET COMPARISON" Then
                lblComparisonType.Text = "BUDGET"
                lnTemp = 0
            Else
                lblComparisonType.Text = "CONTRACT"
                lnTemp = -1
            End If
            lblComparisonType.Text = lblComparisonType.Text & " " & "COMPARISON"
            Me.fp_OverviewComparionChart(True)
        Catch ex As Exception
            ' Restores the label so a failed chart redraw leaves the comparison type unchanged.
            lblComparisonType.Text = lsPrevComparisonType
            Throw
        End Try
    End Sub

End Class
