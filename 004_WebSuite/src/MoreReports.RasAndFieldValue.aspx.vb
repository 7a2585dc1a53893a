Imports System.Web.UI.WebControls
Imports CrystalDecisions.CrystalReports.Engine

Partial Public Class MoreReports
    Inherits System.Web.UI.Page

    ''' <summary>Points the report's connections at the session's database: Report_View holds the code.</summary>
    Private Sub Use_in_proc_RAS(ByRef pRpt As ReportDocument, ByRef pArcStr As String)
        Call New Report_View().Use_in_proc_RAS(pRpt, pArcStr)
    End Sub

    ''' <summary>
    ''' The value behind a saved range text (the item text of a from/to list) for report field
    ''' pFieldName: looked up in the from/to lists of the filter row that field is chosen in.
    ''' </summary>
    Private Function gf_GetFieldValue(ByVal pFieldName As String, ByVal pText As String) As String
        For li As Integer = 3 To 6
            Dim lo_Field = CType(FindControl("cmbField" & li), DropDownList)
            If Not lo_Field.SelectedValue.Contains("." & pFieldName & "}") Then Continue For
            For Each ls_List In {"cmbFrom", "cmbTo"}
                Dim lo_Item = CType(FindControl(ls_List & li), DropDownList).Items.FindByText(pText)
                If lo_Item IsNot Nothing Then Return lo_Item.Value
            Next
        Next
        Return pText
    End Function
End Class
