' Handles the server-side postbacks that switch each numbered report filter between range mode and
' discrete mode, and resets the whole filter panel. The range and discrete handlers flip paired
' radio buttons and enable the controls that belong to the chosen mode. Each range handler also
' calls fp_RemoveDataTbl to drop that filter's picked-items table from the DataSet kept in
' Session("ds_Filters"). fp_ResetAll sets that session entry to Nothing, which turns any later
' fp_RemoveDataTbl call into a no-op until the DataSet is stored again.
Imports System.Data
Imports System.Drawing
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Web.Script.Serialization
Imports System.Math

Partial Class MoreReports

    Inherits System.Web.UI.Page
    Protected WithEvents btnSelectItems6 As System.Web.UI.WebControls.ImageButton
    ''' <summary>
    ''' Hidden and shown through its inline display style, not through Visible, so the panel is
    ''' still rendered to the page while it is hidden.
    ''' </summary>
    Protected WithEvents pnlgrid As System.Web.UI.WebControls.Panel
    Protected WithEvents gridSI As System.Web.UI.WebControls.DataGrid

    ''' <summary>
    ''' Discrete mode for filter 2 turns off the from/to text boxes and turns on the discrete text
    ''' box and its select-items button. Setting a Checked property in code does not raise
    ''' CheckedChanged in the same request, so the paired OptRange2 handler does not run from here.
    ''' </summary>
    Protected Sub OptDiscrete2_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles OptDiscrete2.CheckedChanged
        TxtFrom2.Enabled = Not OptDiscrete2.Checked
        TxtTo2.Enabled = Not OptDiscrete2.Checked
        ' The list image buttons are disabled whatever the new state is, so unchecking discrete
        ' here leaves them disabled; only OptRange2_CheckedChanged turns them back on.
        ImgListFrom2.Enabled = False
        ImgListTo2.Enabled = False
        ' Keeps the range and discrete options of filter 2 mutually exclusive.
        OptRange2.Checked = Not OptDiscrete2.Checked
        txtDiscrete2.Enabled = OptDiscrete2.Checked
        btnSelectItems2.Enabled = OptDiscrete2.Checked
    End Sub

    ''' <summary>
    ''' Same pattern as OptDiscrete2_CheckedChanged, applied to the controls numbered 3.
    ''' </summary>
    Protected Sub OptDiscrete3_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles OptDiscrete3.CheckedChanged
        TxtFrom3.Enabled = Not OptDiscrete3.Checked
        TxtTo3.Enabled = Not OptDiscrete3.Checked
        ImgListFrom3.Enabled = False
        ImgListTo3.Enabled = False
        OptRange3.Checked = Not OptDiscrete3.Checked
        txtDiscrete3.Enabled = OptDiscrete3.Checked
        btnSelectItems3.Enabled = OptDiscrete3.Checked
    End Sub
    ''' <summary>
    ''' Same pattern as OptDiscrete2_CheckedChanged, applied to the controls numbered 4.
    ''' </summary>
    Protected Sub OptDiscrete4_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles OptDiscrete4.CheckedChanged
        TxtFrom4.Enabled = Not OptDiscrete4.Checked
        TxtTo4.Enabled = Not OptDiscrete4.Checked
        ImgListFrom4.Enabled = False
        ImgListTo4.Enabled = False
        OptRange4.Checked = Not OptDiscrete4.Checked
        txtDiscrete4.Enabled = OptDiscrete4.Checked
        btnSelectItems4.Enabled = OptDiscrete4.Checked
    End Sub
    ''' <summary>
    ''' Range mode for filter 1 enables the from/to text boxes and list buttons, discards any items
    ''' already picked for discrete mode, and switches on the combo pair numbered 3. The checkbox
    ''' and combo index is always two higher than the filter index: 1→3, 2→4, 3→5, 4→6.
    ''' </summary>
    Protected Sub OptRange1_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles OptRange1.CheckedChanged
        TxtFrom1.Enabled = OptRange1.Checked
        TxtTo1.Enabled = OptRange1.Checked
        ImgListFrom1.Enabled = True
        ImgListTo1.Enabled = True
        OptDiscrete1.Checked = Not OptRange1.Checked
        ' Reads OptDiscrete1 after it has been set on the line above, so the discrete controls
        ' always end up in the opposite state to OptRange1.
        txtDiscrete1.Enabled = OptDiscrete1.Checked
        btnSelectItems1.Enabled = OptDiscrete1.Checked
        ' Drops the _SelectItem1 table so items picked in discrete mode cannot survive into range
        ' mode. This also hides the item grid.
        fp_RemoveDataTbl("1")
        ' Checks the related checkbox and enables both of its combos. Whether the combos are
        ' visible is not changed here, so after fp_ResetAll they stay hidden.
        chk3.Checked = True
        cmbFrom3.Enabled = True
        cmbTo3.Enabled = True
    End Sub
    ''' <summary>
    ''' Same as OptRange1_CheckedChanged for filter 2: it clears _SelectItem2 and switches on chk4,
    ''' cmbFrom4 and cmbTo4.
    ''' </summary>
    Protected Sub OptRange2_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles OptRange2.CheckedChanged
        TxtFrom2.Enabled = OptRange2.Checked
        TxtTo2.Enabled = OptRange2.Checked
        ImgListFrom2.Enabled = True
        ImgListTo2.Enabled = True
        OptDiscrete2.Checked = Not OptRange2.Checked
        txtDiscrete2.Enabled = OptDiscrete2.Checked
        btnSelectItems2.Enabled = OptDiscrete2.Checked
        fp_RemoveDataTbl("2")
        chk4.Checked = True
        cmbFrom4.Enabled = True
        cmbTo4.Enabled = True
    End Sub
    ''' <summary>
    ''' Same as OptRange1_CheckedChanged for filter 3: it clears _SelectItem3 and switches on chk5,
    ''' cmbFrom5 and cmbTo5.
    ''' </summary>
    Protected Sub OptRange3_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles OptRange3.CheckedChanged
        TxtFrom3.Enabled = OptRange3.Checked
        TxtTo3.Enabled = OptRange3.Checked
        ImgListFrom3.Enabled = True
        ImgListTo3.Enabled = True
        OptDiscrete3.Checked = Not OptRange3.Checked
        txtDiscrete3.Enabled = OptDiscrete3.Checked
        btnSelectItems3.Enabled = OptDiscrete3.Checked
        fp_RemoveDataTbl("3")
        chk5.Checked = True
        cmbFrom5.Enabled = True
        cmbTo5.Enabled = True
    End Sub
    ''' <summary>
    ''' Same as OptRange1_CheckedChanged for filter 4: it clears _SelectItem4 and switches on chk6,
    ''' cmbFrom6 and cmbTo6.
    ''' </summary>
    Protected Sub OptRange4_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles OptRange4.CheckedChanged
        TxtFrom4.Enabled = OptRange4.Checked
        TxtTo4.Enabled = OptRange4.Checked
        ImgListFrom4.Enabled = True
        ImgListTo4.Enabled = True
        OptDiscrete4.Checked = Not OptRange4.Checked
        txtDiscrete4.Enabled = OptDiscrete4.Checked
        btnSelectItems4.Enabled = OptDiscrete4.Checked
        fp_RemoveDataTbl("4")
        chk6.Checked = True
        cmbFrom6.Enabled = True
        cmbTo6.Enabled = True
    End Sub
    ''' <summary>
    ''' Removes the picked-items table for one filter index, given as "1" to "6", from the session
    ''' DataSet. The index is only read, even though it is passed ByRef. When there is no session
    ''' DataSet, nothing happens at all and the grid panel keeps its current display.
    ''' </summary>
    Public Sub fp_RemoveDataTbl(ByRef pTblId As String)
        If Session("ds_Filters") IsNot Nothing Then
            ' An index outside "1" to "6" matches no case, so no table is removed, but the grid
            ' panel is still hidden afterwards.
            Select Case pTblId
                Case "1"
                    If CType(Session("ds_Filters"), DataSet).Tables("_SelectItem1") IsNot Nothing Then
                        CType(Session("ds_Filters"), DataSet).Tables.Remove("_SelectItem1")
                        ' The label goes back to its placeholder only when a table was actually
                        ' removed. Calling this with no _SelectItem1 table leaves any existing
                        ' text in place.
                        txtDiscrete1.Text = "Select Items"
                    End If
                Case "2"
                    If CType(Session("ds_Filters"), DataSet).Tables("_SelectItem2") IsNot Nothing Then
                        CType(Session("ds_Filters"), DataSet).Tables.Remove("_SelectItem2")
                        txtDiscrete2.Text = "Select Items"
                    End If
                Case "3"
                    If CType(Session("ds_Filters"), DataSet).Tables("_SelectItem3") IsNot Nothing Then
                        CType(Session("ds_Filters"), DataSet).Tables.Remove("_SelectItem3")
                        txtDiscrete3.Text = "Select Items"
                    End If
                Case "4"
                    If CType(Session("ds_Filters"), DataSet).Tables("_SelectItem4") IsNot Nothing Then
                        CType(Session("ds_Filters"), DataSet).Tables.Remove("_SelectItem4")
                        txtDiscrete4.Text = "Select Items"
                    End If
                ' Index "5" clears two tables. For example, with both _SelectItem5 and
                ' _SelectItem10 present, both are removed. If only _SelectItem10 exists, it is
                ' removed and txtDiscrete5 keeps its text.
                Case "5"
                    If CType(Session("ds_Filters"), DataSet) IsNot Nothing Then
                        If CType(Session("ds_Filters"), DataSet).Tables("_SelectItem5") IsNot Nothing Then
                            CType(Session("ds_Filters"), DataSet).Tables.Remove("_SelectItem5")
                            txtDiscrete5.Text = "Select Items"
                        End If
                        If CType(Session("ds_Filters"), DataSet).Tables("_SelectItem10") IsNot Nothing Then
                            CType(Session("ds_Filters"), DataSet).Tables.Remove("_SelectItem10")
                        End If
                    End If
                ' Index "6" works like "5" but pairs _SelectItem6 with _SelectItem11.
                Case "6"
                    If CType(Session("ds_Filters"), DataSet) IsNot Nothing Then
                        If CType(Session("ds_Filters"), DataSet).Tables("_SelectItem6") IsNot Nothing Then
                            CType(Session("ds_Filters"), DataSet).Tables.Remove("_SelectItem6")
                            txtDiscrete6.Text = "Select Items"
                        End If
                        If CType(Session("ds_Filters"), DataSet).Tables("_SelectItem11") IsNot Nothing Then
                            CType(Session("ds_Filters"), DataSet).Tables.Remove("_SelectItem11")
                        End If
                    End If
            End Select
            ' Hides the picked-items grid after any removal attempt, even when no table matched.
            pnlgrid.Style.Add("display", "none")
        End If
    End Sub

    ''' <summary>
    ''' Puts every filter back to its initial state. That state is range mode selected but not
    ''' enabled, combos hidden, empty and disabled, all checkboxes and NOT flags cleared, and no
    ''' picked items held in session.
    ''' </summary>
    Public Sub fp_ResetAll()

        ' The selections are cleared before the items are removed further down, so no combo keeps
        ' a selected value.
        cmbFrom3.SelectedValue = Nothing
        cmbFrom4.SelectedValue = Nothing
        cmbFrom5.SelectedValue = Nothing
        cmbFrom6.SelectedValue = Nothing
        cmbTo3.SelectedValue = Nothing
        cmbTo4.SelectedValue = Nothing
        cmbTo5.SelectedValue = Nothing
        cmbTo6.SelectedValue = Nothing

        chk1.Checked = False
        chk2.Checked = False
        chk3.Checked = False
        chk4.Checked = False
        chk5.Checked = False
        chk6.Checked = False
        chk7.Checked = False
        chk8.Checked = False
        ' Both date pickers return to the "Custom" entry, which must exist in their item lists for
        ' this assignment to succeed.
        cmbDate1.SelectedValue = "Custom"
        cmbDate2.SelectedValue = "Custom"


        ' Discards every picked-items table at once instead of calling fp_RemoveDataTbl for each
        ' index. After this, fp_RemoveDataTbl finds no DataSet and does nothing.
        Session("ds_Filters") = Nothing


        cmbFrom3.Items.Clear()
        cmbFrom3.Enabled = False
        cmbFrom4.Items.Clear()
        cmbFrom4.Enabled = False
        cmbFrom5.Items.Clear()
        cmbFrom5.Enabled = False
        cmbFrom6.Items.Clear()
        cmbFrom6.Enabled = False

        cmbTo3.Items.Clear()
        cmbTo3.Enabled = False
        cmbTo4.Items.Clear()
        cmbTo4.Enabled = False
        cmbTo5.Items.Clear()
        cmbTo5.Enabled = False
        cmbTo6.Items.Clear()
        cmbTo6.Enabled = False


        ' Restores the placeholder text that fp_RemoveDataTbl also writes, so every discrete box
        ' shows the same prompt as after a single removal.
        txtDiscrete1.Text = "Select Items"
        txtDiscrete1.Enabled = False
        txtDiscrete2.Text = "Select Items"
        txtDiscrete2.Enabled = False
        txtDiscrete3.Text = "Select Items"
        txtDiscrete3.Enabled = False
        txtDiscrete4.Text = "Select Items"
        txtDiscrete4.Enabled = False
        txtDiscrete5.Text = "Select Items"
        txtDiscrete5.Enabled = False
        txtDiscrete6.Text = "Select Items"
        txtDiscrete6.Enabled = False

        btnSelectItems1.Enabled = False
        btnSelectItems2.Enabled = False
        btnSelectItems3.Enabled = False
        btnSelectItems4.Enabled = False
        btnSelectItems5.Enabled = False
        btnSelectItems6.Enabled = False

        ' These are set directly in code, so no CheckedChanged handler runs. That is why every
        ' dependent control is set explicitly in this method rather than left to the handlers.
        OptRange1.Checked = True
        OptRange2.Checked = True
        OptRange3.Checked = True
        OptRange4.Checked = True
        OptRange5.Checked = True
        OptRange6.Checked = True

        OptDiscrete1.Checked = False
        OptDiscrete2.Checked = False
        OptDiscrete3.Checked = False
        OptDiscrete4.Checked = False
        OptDiscrete5.Checked = False
        OptDiscrete6.Checked = False

        ' Only the grid's data source is dropped here; the grid becomes invisible to the user
        ' through the panel style set below.
        gridSI.DataSource = Nothing
        TxtFrom1.Text = Nothing
        TxtFrom2.Text = Nothing
        TxtFrom3.Text = Nothing
        TxtFrom4.Text = Nothing
        TxtFrom5.Text = Nothing
        TxtFrom6.Text = Nothing

        TxtTo1.Text = Nothing
        TxtTo2.Text = Nothing
        TxtTo3.Text = Nothing
        TxtTo4.Text = Nothing
        TxtTo5.Text = Nothing
        TxtTo6.Text = Nothing

        pnlgrid.Style.Add("display", "none")
        cmbFrom3.Visible = False
        cmbFrom4.Visible = False
        cmbFrom5.Visible = False
        cmbFrom6.Visible = False
        cmbTo3.Visible = False
        cmbTo4.Visible = False
        cmbTo5.Visible = False
        cmbTo6.Visible = False

        ' The text boxes and list buttons are made visible but are disabled further down, so the
        ' user must pick a mode again before entering a range.
        TxtFrom1.Visible = True
        TxtFrom2.Visible = True
        TxtFrom3.Visible = True
        TxtFrom4.Visible = True
        TxtFrom5.Visible = True
        TxtFrom6.Visible = True
        TxtTo1.Visible = True
        TxtTo2.Visible = True
        TxtTo3.Visible = True
        TxtTo4.Visible = True
        TxtTo5.Visible = True
        TxtTo6.Visible = True
        ImgListFrom1.Visible = True
        ImgListFrom2.Visible = True
        ImgListFrom3.Visible = True
        ImgListFrom4.Visible = True
        ImgListFrom5.Visible = True
        ImgListFrom6.Visible = True
        ImgListTo1.Visible = True
        ImgListTo2.Visible = True
        ImgListTo3.Visible = True
        ImgListTo4.Visible = True
        ImgListTo5.Visible = True
        ImgListTo6.Visible = True

        TxtFrom1.Enabled = False
        TxtFrom2.Enabled = False
        TxtFrom3.Enabled = False
        TxtFrom4.Enabled = False
        TxtFrom5.Enabled = False
        TxtFrom6.Enabled = False
        TxtTo1.Enabled = False
        TxtTo2.Enabled = False
        TxtTo3.Enabled = False
        TxtTo4.Enabled = False
        TxtTo5.Enabled = False
        TxtTo6.Enabled = False
        ImgListFrom1.Enabled = False
        ImgListFrom2.Enabled = False
        ImgListFrom3.Enabled = False
        ImgListFrom4.Enabled = False
        ImgListFrom5.Enabled = False
        ImgListFrom6.Enabled = False
        ImgListTo1.Enabled = False
        ImgListTo2.Enabled = False
        ImgListTo3.Enabled = False
        ImgListTo4.Enabled = False
        ImgListTo5.Enabled = False
        ImgListTo6.Enabled = False


        ' The NOT flags are cleared last; no other step in this method depends on them.
        chkNOT1.Checked = False
        chkNOT2.Checked = False
        chkNOT3.Checked = False
        chkNOT4.Checked = False
        chkNOT5.Checked = False
        chkNOT6.Checked = False
        chkNOT7.Checked = False
        chkNOT8.Checked = False


    End Sub
End Class
