' Prepares each row of gridELSimple as it binds. It attaches client-side script handlers to the
' project, expense and description boxes and to seven pairs of per-day boxes, H0–H6 and A0–A6. For
' each day it decides whether those boxes become read-only, using session permission flags, the
' DCAA_Compliant view-state flag, whether txtEmpProj names the signed-in user, and the row's
' per-day ELPosted, ELBilled, ELBillable and ELID columns. It also colours the day boxes by
' billing state and marks entries whose IDs appear in the page's fs_ GUID lists. Page-level
' controls such as txtMemo and the check boxes are also switched here on every bound row, so the
' last row processed sets their final state.
Imports System.Data.SqlClient
Imports System.Data
Imports System.Web.UI.WebControls

Partial Public Class TimeExpense_SimpleEL
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Runs once per grid row. l_Disable carries the lock decision for one day at a time, and
    ''' l_ProjectLocked carries a row-wide decision about the project fields.
    ''' </summary>
    Private Sub gridELSimple_RowDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles gridELSimple.RowDataBound
        Dim rowView As DataRowView
        Dim ls_ELBilled As String
        Dim ls_ELPostFlag As String

        Dim l_Disable As Boolean
        ' Never reset inside the day loop. Once any day of the row has ELBilled "L", a later day
        ' cannot make the project fields editable again in the final Else branch.
        Dim l_ProjectLocked As Boolean = False

        l_Disable = False


        ' Rows without a txtProjectID control are skipped entirely. Every FindControl cast below
        ' assumes the row also has the other named boxes and H/A boxes for indexes 0 to 6.
        If Not e.Row.FindControl("txtProjectID") Is Nothing Then

            ' Fixed widths for the expense ID and description boxes are applied only when weekend
            ' columns are hidden.
            If Not chkShowWeekends.Checked Then

                DirectCast(e.Row.FindControl("txtExpID"), TextBox).Attributes.Add("style", "width:150px; overflow: hidden; text-align: left !important; ")

                DirectCast(e.Row.FindControl("txtELDescription"), TextBox).Attributes.Add("style", "width:215px; overflow: hidden; text-align: left !important; ")

            End If

            ' The project ID, project name and expense ID boxes share the GetItemsTE lookup keyed
            ' on cmbViewBy. Turning off browser autocomplete keeps the browser's own suggestions
            ' from appearing, and the blur handler hides the lstMatch list.
            DirectCast(e.Row.FindControl("txtProjectID"), TextBox).Attributes.Add("onkeyup", "javascript:GetItemsTE(this,'cmbViewBy',event);")

            DirectCast(e.Row.FindControl("txtProjectID"), TextBox).Attributes.Add("autocomplete", "off")
            DirectCast(e.Row.FindControl("txtProjectID"), TextBox).Attributes.Add("onblur", "javascript:hideListboxGen('lstMatch','',this)")
            DirectCast(e.Row.FindControl("txtProjectID"), TextBox).Attributes.Add("onfocus", "javascript:SimpleELOnFocus(this);")

            DirectCast(e.Row.FindControl("txtProjectName"), TextBox).Attributes.Add("onkeyup", "javascript:GetItemsTE(this,'cmbViewBy',event);")

            DirectCast(e.Row.FindControl("txtProjectName"), TextBox).Attributes.Add("autocomplete", "off")
            DirectCast(e.Row.FindControl("txtProjectName"), TextBox).Attributes.Add("onblur", "javascript:hideListboxGen('lstMatch','',this)")
            DirectCast(e.Row.FindControl("txtProjectName"), TextBox).Attributes.Add("onfocus", "javascript:SimpleELOnFocus(this);")

            ' Unlike the project boxes, the expense ID box passes an extra 'false' argument to
            ' GetItemsTE.
            DirectCast(e.Row.FindControl("txtExpID"), TextBox).Attributes.Add("onkeyup", "javascript:GetItemsTE(this,'cmbViewBy',event,'false');")
            DirectCast(e.Row.FindControl("txtExpID"), TextBox).Attributes.Add("autocomplete", "off")
            DirectCast(e.Row.FindControl("txtExpID"), TextBox).Attributes.Add("onblur", "javascript:hideListboxGen('lstMatch','',this)")
            DirectCast(e.Row.FindControl("txtExpID"), TextBox).Attributes.Add("onfocus", "javascript:SimpleELOnFocus(this);")

            ' Under late binding a missing session value compares equal to False, so the
            ' description stays read-only unless the flag is actually set to True.
            If Session("gi_ELAllowDescriptionEdit") = False Then
                DirectCast(e.Row.FindControl("txtELDescription"), TextBox).ReadOnly = True
            Else
                DirectCast(e.Row.FindControl("txtELDescription"), TextBox).ReadOnly = False
                DirectCast(e.Row.FindControl("txtELDescription"), TextBox).Attributes.Add("onfocus", "javascript:SimpleELOnFocus(this)")
                DirectCast(e.Row.FindControl("txtELDescription"), TextBox).Attributes.Add("onblur", "javascript:BQOnBlur(this);CleanString(this);")
            End If

            ' In DCAA or self-editing mode, a non-empty txtEmpProj that differs from gs_UserID
            ' (case-insensitive) means another employee's entries are shown. That locks the row's
            ' text fields and disables the page-level controls. An empty txtEmpProj is treated as
            ' the user's own entries.
            If ViewState("DCAA_Compliant") = True OrElse Session("giEL_SelfEditingOnly") = True Then
                If (Not (Session("gs_UserID").ToString.ToUpper = txtEmpProj.Text.Trim.ToUpper)) And (Not (txtEmpProj.Text.Trim.ToUpper = "")) Then
                    l_Disable = True
                Else
                    l_Disable = False
                End If

                If l_Disable Then

                    DirectCast(e.Row.FindControl("txtProjectID"), TextBox).ReadOnly = True
                    DirectCast(e.Row.FindControl("txtProjectName"), TextBox).ReadOnly = True
                    DirectCast(e.Row.FindControl("txtExpID"), TextBox).ReadOnly = True
                    DirectCast(e.Row.FindControl("txtELDescription"), TextBox).ReadOnly = True
                    txtMemo.Enabled = False
                    txtMemo.ReadOnly = True
                    chkBillable.Enabled = False
                    ' In self-editing mode chkApproved stays enabled even for another employee's
                    ' entries; DCAA mode alone disables it.
                    If Session("giEL_SelfEditingOnly") = True Then
                        chkApproved.Enabled = True
                    Else
                        chkApproved.Enabled = False
                    End If
                    chkBillStatus.Enabled = False
                    chkReimb.Enabled = False
                    chkPaid.Enabled = False
                    chkELXtra.Enabled = False
                    cmdAttachFiles.Enabled = False
                    lnkAttachFiles.Enabled = False
                Else
                    txtMemo.Enabled = True
                    txtMemo.ReadOnly = False
                    chkBillable.Enabled = True
                    chkApproved.Enabled = True
                    chkBillStatus.Enabled = True
                    chkReimb.Enabled = True
                    chkPaid.Enabled = True
                    chkELXtra.Enabled = True
                    cmdAttachFiles.Enabled = True
                    lnkAttachFiles.Enabled = True
                End If
                ' Reset so the row-level result does not leak into the day loop, where each day is
                ' judged again.
                l_Disable = False

            End If

            ' Each pass handles one day. Day 3, for example, uses boxes H3 and A3 and columns
            ' ELPosted3, ELBilled3, ELBillable3, ELID3, H3 and A3.
            Dim i As Integer
            For i = 0 To 6

                ' With control units shown, leaving a day box also refreshes the control-units
                ' summary.
                If chkShowControlUnits.Checked Then
                    DirectCast(e.Row.FindControl("H" & i), TextBox).Attributes.Add("onblur", "javascript:SimpleELOnBlur(this);getControlUnitsSummary(this);")
                Else
                    DirectCast(e.Row.FindControl("H" & i), TextBox).Attributes.Add("onblur", "javascript:SimpleELOnBlur(this);")
                End If
                DirectCast(e.Row.FindControl("H" & i), TextBox).Attributes.Add("onkeyup", "javascript:keyGridPressed('gridELSimple',this.id,event);SimpleELUnitsOnKeyUp(this,event);")
                ' The keypress handler's return value is passed back, so NumericOnly can cancel a
                ' keystroke.
                DirectCast(e.Row.FindControl("H" & i), TextBox).Attributes.Add("onkeypress", "javascript:return NumericOnly(event);")

                If chkShowControlUnits.Checked Then
                    DirectCast(e.Row.FindControl("A" & i), TextBox).Attributes.Add("onblur", "javascript:SimpleELOnBlur(this);getControlUnitsSummary(this);")
                Else
                    DirectCast(e.Row.FindControl("A" & i), TextBox).Attributes.Add("onblur", "javascript:SimpleELOnBlur(this);")
                End If
                DirectCast(e.Row.FindControl("A" & i), TextBox).Attributes.Add("onkeyup", "javascript:keyGridPressed('gridELSimple',this.id,event);SimpleELUnitsOnKeyUp(this,event);")
                DirectCast(e.Row.FindControl("A" & i), TextBox).Attributes.Add("onkeypress", "javascript:return NumericOnly(event);")

                ' Without a data item the day gets the plain focus handler (Else branch further
                ' down) and no lock.
                If Not (e.Row.DataItem Is Nothing) Then

                    rowView = CType(e.Row.DataItem, DataRowView)

                    ' The empty Then branch means no lock when both delete and update are allowed.
                    ' Otherwise a day that already holds an H or A value is locked. Appending ""
                    ' turns DBNull into an empty string, so null cells count as empty and stay
                    ' editable.
                    If Session("giELAllowDelete") = True AndAlso Session("giELAllowUpdate") = True Then

                    Else
                        If (Session("giELAllowDelete") = False Or Session("giELAllowUpdate") = False) Then
                            If (rowView.Row(("H" & i)) & "") <> "" Then
                                l_Disable = True
                            End If
                            If (rowView.Row(("A" & i)) & "") <> "" Then
                                l_Disable = True
                            End If
                        End If
                    End If

                    ' A posted flag of "-1" locks the day unless posted entries may be edited.
                    If Not IsDBNull(rowView.Row(("ELPosted" & i))) Then
                        ls_ELPostFlag = CStr(rowView.Row(("ELPosted" & i)) & "")
                        If Session("gi_ELAllowPostedEdit") = False And ls_ELPostFlag = "-1" Then
                            l_Disable = True
                        End If
                    End If

                    ' Cleared for each day so a previous day's billing state cannot carry over
                    ' when this day's ELBilled is DBNull.
                    ls_ELBilled = ""

                    If Not IsDBNull(rowView.Row(("ELBilled" & i))) Then
                        ls_ELBilled = CStr(rowView.Row(("ELBilled" & i)) & "")
                        ' The focus handler receives a status letter. "L" locks the day and the
                        ' row's project fields. "B" or "P" lock the day when billed editing is off
                        ' ('P'). An existing entry without memo permission gets 'M' but is not
                        ' locked. Otherwise the plain handler is used and the project fields may
                        ' reopen.
                        If ls_ELBilled = "L" Then
                            l_Disable = True
                            DirectCast(e.Row.FindControl("H" & i), TextBox).Attributes.Add("onfocus", "javascript:SimpleELOnFocus(this,'L');")
                            DirectCast(e.Row.FindControl("A" & i), TextBox).Attributes.Add("onfocus", "javascript:SimpleELOnFocus(this,'L');")
                            DirectCast(e.Row.FindControl("txtProjectID"), TextBox).ReadOnly = True
                            DirectCast(e.Row.FindControl("txtProjectName"), TextBox).ReadOnly = True
                            l_ProjectLocked = True
                        ElseIf Session("gi_ELAllowBilledEdit") = False And (ls_ELBilled = "B" Or ls_ELBilled = "P") Then
                            l_Disable = True
                            DirectCast(e.Row.FindControl("H" & i), TextBox).Attributes.Add("onfocus", "javascript:SimpleELOnFocus(this,'P');")
                            DirectCast(e.Row.FindControl("A" & i), TextBox).Attributes.Add("onfocus", "javascript:SimpleELOnFocus(this,'P');")
                        ElseIf rowView.Row(("ELID" & i)) <> "" AndAlso Session("giELAllowMemo") = False Then
                            DirectCast(e.Row.FindControl("H" & i), TextBox).Attributes.Add("onfocus", "javascript:SimpleELOnFocus(this,'M');")
                            DirectCast(e.Row.FindControl("A" & i), TextBox).Attributes.Add("onfocus", "javascript:SimpleELOnFocus(this,'M');")
                        Else
                            ' In DCAA or self-editing mode, or once a day was "L", the project
                            ' fields keep whatever read-only state they already have.
                            If ViewState("DCAA_Compliant") = False AndAlso Session("giEL_SelfEditingOnly") = False AndAlso Not l_ProjectLocked Then
                                DirectCast(e.Row.FindControl("txtProjectID"), TextBox).ReadOnly = False
                                DirectCast(e.Row.FindControl("txtProjectName"), TextBox).ReadOnly = False
                            End If
                            DirectCast(e.Row.FindControl("H" & i), TextBox).Attributes.Add("onfocus", "javascript:SimpleELOnFocus(this);")
                            DirectCast(e.Row.FindControl("A" & i), TextBox).Attributes.Add("onfocus", "javascript:SimpleELOnFocus(this);")
                        End If

                    Else
                        DirectCast(e.Row.FindControl("H" & i), TextBox).Attributes.Add("onfocus", "javascript:SimpleELOnFocus(this);")
                        DirectCast(e.Row.FindControl("A" & i), TextBox).Attributes.Add("onfocus", "javascript:SimpleELOnFocus(this);")
                    End If

                    If Session("gi_ELAllowBilledEdit") = False And (ls_ELBilled = "B" Or ls_ELBilled = "P") Then
                        l_Disable = True
                    End If

                    ' Colour order: a non-billable day ("0") uses the billed colour only when
                    ' ELBilled is "P", otherwise the non-billable colour. Billable days use the
                    ' default colour for "N" or empty, the locked colour for "L", and the billed
                    ' colour for anything else. For example, ELBillable "1" with ELBilled "B"
                    ' gives the billed colour.
                    If Not IsDBNull(rowView.Row(("ELBillable" & i))) AndAlso rowView.Row(("ELBillable" & i)) = "0" Then

                        If ls_ELBilled = "P" Then
                            DirectCast(e.Row.FindControl("H" & i), TextBox).ForeColor = gColor_BilledGridRowTextColor
                            DirectCast(e.Row.FindControl("A" & i), TextBox).ForeColor = gColor_BilledGridRowTextColor
                        Else
                            DirectCast(e.Row.FindControl("H" & i), TextBox).ForeColor = gColor_NonBillableGridRowTextColor
                            DirectCast(e.Row.FindControl("A" & i), TextBox).ForeColor = gColor_NonBillableGridRowTextColor
                        End If

                    ElseIf ls_ELBilled = "N" OrElse ls_ELBilled = "" Then
                        DirectCast(e.Row.FindControl("H" & i), TextBox).ForeColor = gColor_DefaultGridRowTextColor
                        DirectCast(e.Row.FindControl("A" & i), TextBox).ForeColor = gColor_DefaultGridRowTextColor
                    ElseIf ls_ELBilled = "L" Then
                        DirectCast(e.Row.FindControl("H" & i), TextBox).ForeColor = gColor_LockedGridRowTextColor
                        DirectCast(e.Row.FindControl("A" & i), TextBox).ForeColor = gColor_LockedGridRowTextColor
                    Else
                        DirectCast(e.Row.FindControl("H" & i), TextBox).ForeColor = gColor_BilledGridRowTextColor
                        DirectCast(e.Row.FindControl("A" & i), TextBox).ForeColor = gColor_BilledGridRowTextColor
                    End If

                    ' In these modes the result here replaces the earlier lock decision for this
                    ' day. For the user's own entries that are not billed-locked, locked-status or
                    ' posted, the day ends up editable.
                    If ViewState("DCAA_Compliant") = True OrElse Session("giEL_SelfEditingOnly") = True Then
                        If (Not (Session("gs_UserID").ToString.ToUpper = txtEmpProj.Text.Trim.ToUpper)) And (Not (txtEmpProj.Text.Trim.ToUpper = "")) Then
                            l_Disable = True
                        ElseIf Session("gi_ELAllowBilledEdit") = False And (ls_ELBilled = "B" Or ls_ELBilled = "P") Then
                            l_Disable = True
                            ' The attachment controls are page-level, so one such billed day
                            ' disables them for the whole page until another row's pass re-enables
                            ' them.
                            cmdAttachFiles.Enabled = False
                            lnkAttachFiles.Enabled = False
                        Else
                            ' This can undo the permission lock set earlier. An own entry with
                            ' ELBilled "N" and ELPosted "0" ends up editable even if update
                            ' permission is missing. With ELPosted "-1" and posted editing off, it
                            ' stays locked.
                            l_Disable = (ls_ELBilled = "L") OrElse (Session("gi_ELAllowPostedEdit") = False AndAlso CStr(rowView.Row(("ELPosted" & i)) & "") = "-1")
                        End If
                    End If

                    ' The day's ELID is looked up as a string in each fs_ list. Blue borders mark
                    ' successful saves and red borders mark deletions or failures. If an ID sits
                    ' in several lists, the later checks overwrite the colour and tooltip, so the
                    ' update results win.
                    If Not IsDBNull(rowView.Row(("ELID" & i))) Then
                        If (rowView.Row(("ELID" & i))) <> "" Then
                            If fs_InsertedGUIDArray.Contains((rowView.Row(("ELID" & i)) & "")) Then
                                DirectCast(e.Row.FindControl("H" & i), TextBox).BorderColor = Drawing.Color.Blue
                                DirectCast(e.Row.FindControl("H" & i), TextBox).ToolTip = "This Expense Entry was saved successfully!"
                                DirectCast(e.Row.FindControl("A" & i), TextBox).BorderColor = Drawing.Color.Blue
                                DirectCast(e.Row.FindControl("A" & i), TextBox).ToolTip = "This Expense Entry was saved successfully!"
                            End If

                            If fs_deletedGUIDArray.Contains((rowView.Row(("ELID" & i)) & "")) Then
                                DirectCast(e.Row.FindControl("H" & i), TextBox).BorderColor = Drawing.Color.Red
                                DirectCast(e.Row.FindControl("H" & i), TextBox).ToolTip = "This Entry was deleted Successfully!"
                                DirectCast(e.Row.FindControl("A" & i), TextBox).BorderColor = Drawing.Color.Red
                                DirectCast(e.Row.FindControl("A" & i), TextBox).ToolTip = "This Entry was deleted Successfully!"
                            End If
                            If fs_notdeletedGUIDArray.Contains((rowView.Row(("ELID" & i)) & "")) Then
                                DirectCast(e.Row.FindControl("H" & i), TextBox).BorderColor = Drawing.Color.Red
                                DirectCast(e.Row.FindControl("H" & i), TextBox).ToolTip = "This Entry was not deleted!"
                                DirectCast(e.Row.FindControl("A" & i), TextBox).BorderColor = Drawing.Color.Red
                                DirectCast(e.Row.FindControl("A" & i), TextBox).ToolTip = "This Entry was not deleted!"
                            End If

                            If fs_updatedGUIDArray.Contains((rowView.Row(("ELID" & i)) & "")) Then
                                DirectCast(e.Row.FindControl("H" & i), TextBox).BorderColor = Drawing.Color.Blue
                                DirectCast(e.Row.FindControl("H" & i), TextBox).ToolTip = "This Entry was Saved Successfully!"
                                DirectCast(e.Row.FindControl("A" & i), TextBox).BorderColor = Drawing.Color.Blue
                                DirectCast(e.Row.FindControl("A" & i), TextBox).ToolTip = "This Entry was Saved Successfully!"
                            End If

                            If fs_notupdatedGUIDArray.Contains((rowView.Row(("ELID" & i)) & "")) Then
                                DirectCast(e.Row.FindControl("H" & i), TextBox).BorderColor = Drawing.Color.Red
                                DirectCast(e.Row.FindControl("H" & i), TextBox).ToolTip = "This Entry was not updated!"
                                DirectCast(e.Row.FindControl("A" & i), TextBox).BorderColor = Drawing.Color.Red
                                DirectCast(e.Row.FindControl("A" & i), TextBox).ToolTip = "This Entry was not updated!"
                            End If
                        End If
                    End If
                Else

                    ' Rows with no bound data get the plain focus handler and are never locked by
                    ' the checks above.
                    DirectCast(e.Row.FindControl("H" & i), TextBox).Attributes.Add("onfocus", "javascript:SimpleELOnFocus(this);")
                    DirectCast(e.Row.FindControl("A" & i), TextBox).Attributes.Add("onfocus", "javascript:SimpleELOnFocus(this);")

                End If

                ' Read-only is only ever switched on here, never off, so unlocked days keep
                ' whatever state the markup gives them. The reset below starts the next day
                ' unlocked.
                If l_Disable Then
                    DirectCast(e.Row.FindControl("H" & i), TextBox).ReadOnly = True
                    DirectCast(e.Row.FindControl("A" & i), TextBox).ReadOnly = True
                End If
                l_Disable = False

            Next
        End If

    End Sub
End Class
