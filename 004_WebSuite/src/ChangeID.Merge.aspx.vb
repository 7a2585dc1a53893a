' Switches the ID-change page between renaming an ID and merging it into an existing one whenever
' the merge checkbox changes, swapping which input is shown and relabelling it to match.
Imports System.Data.OleDb

Partial Public Class ChangeID
    Inherits System.Web.UI.Page

    Protected Sub chkMerge_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkMerge.CheckedChanged
        ' For these ID types merging is not offered: the box is forced off and disabled, so the
        ' check below always falls into the rename branch for them.
        If Me.SelectIDtoChange.SelectedValue = "SFS" Or _
            Me.SelectIDtoChange.SelectedValue = "EFS" Or _
             Me.SelectIDtoChange.SelectedValue = "Budget" Or _
               Me.SelectIDtoChange.SelectedValue = "Estimate" Or _
                 Me.SelectIDtoChange.SelectedValue = "Client" Or _
                     Me.SelectIDtoChange.SelectedValue = "Employee" Or _
                      Me.SelectIDtoChange.SelectedValue = "Project" Or _
                         Me.SelectIDtoChange.SelectedValue = "Vendor" Then

            Me.chkMerge.Checked = False
            Me.chkMerge.Enabled = False
        End If
        If chkMerge.Checked = True Then

            Label3.Text = "Merge To:"
            Me.CmbMergeID.Visible = True
            Me.imglistNew.Visible = False
            Me.txtNewID.Visible = False
            ' The merge target list is filled only when merging is chosen, right after it is made
            ' visible.
            fp_FillSelectedID()

        Else

            Label3.Text = "New ID:"
            Me.CmbMergeID.Visible = False
            Me.imglistNew.Visible = False
            Me.txtNewID.Visible = True
        End If

    End Sub

End Class
