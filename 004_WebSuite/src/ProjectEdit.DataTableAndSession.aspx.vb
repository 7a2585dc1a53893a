' Loads the Project row whose ID is in Session into f_dtProject, using the Session connection
' string, and copies the page's cost, billing, hours and payment label texts into Session under
' each label's name.
Partial Public Class Project_ProjectEdit
    Inherits System.Web.UI.Page


    Private Sub fp_PopulateProjectDataTable(Optional ByVal FillTable As Boolean = False)
        ' Queries only when the table is empty or FillTable is True; Fill adds to the existing
        ' rows rather than clearing them.
        If f_dtProject.Rows.Count < 1 Or FillTable Then
            Dim lstrSQLSource As String

            lstrSQLSource = "SELECT Project.* FROM Project WHERE ProjectID=?"

            Dim lcmdSource As New OleDb.OleDbCommand(lstrSQLSource, New OleDb.OleDbConnection(CStr(Session("gs_ConnectString"))))
            ' OleDb binds ? markers by position, not by name; a missing ProjectID becomes an empty
            ' string.
            lcmdSource.Parameters.AddWithValue("@ProjectID", If(CStr(Session("ProjectID")), String.Empty))

            dAdapterDest = New OleDb.OleDbDataAdapter(lcmdSource)
            ' Fill opens and closes the connection itself; the adapter stays in dAdapterDest.
            dAdapterDest.Fill(f_dtProject)
        End If
    End Sub


    Private Sub fp_CopySessionVariables()
        ' Stores each label's display text, not a number.
        Session("lblNetLaborCost") = lblNetLaborCost.Text
        Session("lblExtraLaborCost") = lblExtraLaborCost.Text
        Session("lblTotLbrCostAmt") = lblTotLbrCostAmt.Text
        Session("lblNetLaborBillAmt") = lblNetLaborBillAmt.Text
        Session("lblExtraLaborAmt") = lblExtraLaborAmt.Text
        Session("lblTotLbrBillAmt") = lblTotLbrBillAmt.Text
        Session("lblNonReimbExpCost") = lblNonReimbExpCost.Text
        Session("lblReimbExpCost") = lblReimbExpCost.Text
        Session("lblTotExpCostAmt") = lblTotExpCostAmt.Text
        Session("lblTotalCost") = lblTotalCost.Text
        Session("lblTotExpBillAmt") = lblTotExpBillAmt.Text
        Session("lblTotAmtBillable") = lblTotAmtBillable.Text
        Session("lblTotAmtBilled") = lblTotAmtBilled.Text
        Session("LblTotalAHours") = LblTotalAHours.Text
        Session("LblTotalBHours") = LblTotalBHours.Text
        Session("lblTotAmtPaid") = lblTotAmtPaid.Text
        Session("lblRetainerPaid") = lblRetainerPaid.Text
        Session("lblTotalAmtOwed") = lblTotalAmtOwed.Text
    End Sub


End Class
