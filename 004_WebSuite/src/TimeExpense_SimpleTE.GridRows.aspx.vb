' Renders and rebuilds the rows of the weekly time-entry grid. The RowDataBound handler wires
' client-side script onto each row's project, activity, description and seven day-hour boxes (H0
' to H6), decides per day whether that hour box is read-only, colours it by billing state, and
' accumulates row and column hour totals into the footers. fp_AddNewRow2 copies the grid's current
' contents into a clone of f_dtNew, appends one blank row, resets the shared fb_ColumnTotals array
' and rebinds, which fires the handler again for every row. Because the handler adds into
' fb_ColumnTotals, that array must be zeroed before each bind or totals double up.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Drawing

Partial Public Class TimeExpense_SimpleTE
    Inherits System.Web.UI.Page

    'Column Total array

    Private Sub gridTESimple_RowDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles gridTESimple.RowDataBound
        ' lps_RowTotal sums this row's hours across the week and is later reused for the grand
        ' total. lb_AllowEdit is used as a lock flag: True makes the current control read-only.
        ' lb_ProjectLocked remembers, across the seven days, that some day had bill status "L".
        Dim lps_RowTotal As Decimal
        Dim lb_AllowEdit As Boolean
        Dim lb_ProjectLocked As Boolean = False
        lb_AllowEdit = False

        ' Only rows that contain a txtProjectID box are processed; other rows pass through
        ' untouched.
        If Not e.Row.FindControl("txtProjectID") Is Nothing Then
            '1.4.1
            CType(e.Row.FindControl("txtProjectID"), TextBox).Attributes.Add("onkeyup", "javascript:GetItemsTE(this,'cmbViewBy',event);")
            CType(e.Row.FindControl("txtProjectID"), TextBox).Attributes.Add("autocomplete", "off")
            CType(e.Row.FindControl("txtProjectID"), TextBox).Attributes.Add("onblur", "javascript:hideListboxGen('lstMatch','',this)")
            CType(e.Row.FindControl("txtProjectID"), TextBox).Attributes.Add("onfocus", "javascript:SimpleTEOnFocus(this);")
            'If the client is chrome, dont add Onclick()
            If Request.UserAgent.Contains("Chrome") Then

            Else
                CType(e.Row.FindControl("txtProjectID"), TextBox).Attributes.Add("onclick", "javascript:HideListBoxOnClick(this)")
            End If
            '2.7.3
            If CBool(Session("GlobalShowWeekends")) = False OrElse chkShowWeekends.Checked = False Then
                CType(e.Row.FindControl("txtProjectID"), TextBox).Attributes.Add("style", "width:225px; overflow: hidden; text-align: left !important;")
                CType(e.Row.FindControl("txtProjectName"), TextBox).Attributes.Add("style", "width:225px; overflow: hidden; text-align: left !important;")
            End If
            'End 2.7.3

            '1.4.1
            CType(e.Row.FindControl("txtProjectName"), TextBox).Attributes.Add("onkeyup", "javascript:GetItemsTE(this,'cmbViewBy',event);")
            CType(e.Row.FindControl("txtProjectName"), TextBox).Attributes.Add("autocomplete", "off")
            CType(e.Row.FindControl("txtProjectName"), TextBox).Attributes.Add("onblur", "javascript:hideListboxGen('lstMatch','',this)")
            CType(e.Row.FindControl("txtProjectName"), TextBox).Attributes.Add("onfocus", "javascript:SimpleTEOnFocus(this);")
            'If the client is chrome, dont add Onclick()
            If Request.UserAgent.Contains("Chrome") Then

            Else
                CType(e.Row.FindControl("txtProjectName"), TextBox).Attributes.Add("onclick", "javascript:HideListBoxOnClick(this)")
            End If
            CType(e.Row.FindControl("txtActivityID"), TextBox).Attributes.Add("onkeyup", "javascript:GetItemsTE(this,'cmbViewBy',event,'false');")
            CType(e.Row.FindControl("txtActivityID"), TextBox).Attributes.Add("autocomplete", "off")
            CType(e.Row.FindControl("txtActivityID"), TextBox).Attributes.Add("onblur", "javascript:hideListboxGen('lstMatch','',this)")
            CType(e.Row.FindControl("txtActivityID"), TextBox).Attributes.Add("onfocus", "javascript:SimpleTEOnFocus(this);")
            'If the client is chrome, dont add Onclick()
            If Request.UserAgent.Contains("Chrome") Then

            Else
                CType(e.Row.FindControl("txtActivityID"), TextBox).Attributes.Add("onclick", "javascript:HideListBoxOnClick(this)")
            End If
            ' The description box is read-only when the session forbids description edits;
            ' otherwise it gets the focus and blur handlers instead.
            If Session("gi_TEAllowDescriptionEdit") = False Then
                CType(e.Row.FindControl("txtTEDescription"), TextBox).ReadOnly = True
            Else
                CType(e.Row.FindControl("txtTEDescription"), TextBox).ReadOnly = False
                CType(e.Row.FindControl("txtTEDescription"), TextBox).Attributes.Add("onfocus", "javascript:SimpleTEOnFocus(this);")
                CType(e.Row.FindControl("txtTEDescription"), TextBox).Attributes.Add("onblur", "javascript:BQOnBlur(this);CleanString(this);")
                'If the client is chrome, dont add Onclick()
                If Request.UserAgent.Contains("Chrome") Then
                Else
                    CType(e.Row.FindControl("txtTEDescription"), TextBox).Attributes.Add("onclick", "javascript:HideListBoxOnClick(this);")
                End If
            End If

            ' In DCAA or self-editing mode, a user viewing someone else's timesheet (txtEmpProj
            ' non-empty and different from the session user, compared case-insensitively) gets the
            ' row's text boxes locked. The page-level memo, checkboxes and attach controls are
            ' disabled in that case and re-enabled otherwise.
            If ViewState("DCAA_Compliant") = True OrElse Session("giTE_SelfEditingOnly") = True Then
                If Session("gs_UserID").ToString.ToUpper <> txtEmpProj.Text.Trim.ToUpper And txtEmpProj.Text.Trim.ToUpper <> "" Then
                    lb_AllowEdit = True
                Else
                    lb_AllowEdit = False
                End If
                If lb_AllowEdit = True Then
                    CType(e.Row.FindControl("txtProjectID"), TextBox).ReadOnly = True
                    CType(e.Row.FindControl("txtProjectName"), TextBox).ReadOnly = True
                    CType(e.Row.FindControl("txtActivityID"), TextBox).ReadOnly = True
                    CType(e.Row.FindControl("txtTEDescription"), TextBox).ReadOnly = True
                    txtMemo.Enabled = False
                    txtMemo.ReadOnly = True
                    chkBillable.Enabled = False
                    chkOT.Enabled = False
                    chkXtra.Enabled = False
                    cmdAttachFiles.Enabled = False
                    lnkAttachFiles.Enabled = False
                Else
                    txtMemo.Enabled = True
                    txtMemo.ReadOnly = False
                    chkBillable.Enabled = True
                    chkOT.Enabled = True
                    chkXtra.Enabled = True
                    cmdAttachFiles.Enabled = True
                    lnkAttachFiles.Enabled = True
                End If
                ' Cleared so the row-level decision does not carry into day 0's hour box.
                lb_AllowEdit = False 'reset
            End If
            Dim j As Integer
            Dim lps_BT As String
            Dim lps_TEPostFlag As String
            Dim lo_dvw As DataRowView
            Dim lo_dvwRTotal As DataRowView
            Dim li_Index As Integer

            lps_RowTotal = 0
            j = 0
            ' Handles days 0 to 6, one H box per day. The lock flag is rebuilt for each day and
            ' cleared at the bottom of the loop.
            Do While j <= 6
                'Update the control hours boxes is allowed
                If chkShowControlHours.Checked = True Then
                    ' getControlHoursSummary is only attached on blur when control hours are
                    ' shown.
                    CType(e.Row.FindControl("H" & j), TextBox).Attributes.Add("onblur", "javascript:SimpleTEOnBlur(this);getControlHoursSummary(this);")
                Else
                    CType(e.Row.FindControl("H" & j), TextBox).Attributes.Add("onblur", "javascript:SimpleTEOnBlur(this);")
                End If
                CType(e.Row.FindControl("H" & j), TextBox).Attributes.Add("onkeyup", "javascript:keyGridPressed('gridTESimple',this.id,event);SimpleTEHrsOnKeyUp(this,event)")
                '1.4.1
                CType(e.Row.FindControl("H" & j), TextBox).Attributes.Add("onkeypress", "javascript:return NumericOnly(event);")
                'If the client is chrome, dont add Onclick()
                If Request.UserAgent.Contains("Chrome") Then

                Else
                    CType(e.Row.FindControl("H" & j), TextBox).Attributes.Add("onclick", "javascript:HideListBoxOnClick(this)")
                End If

                If Not e.Row.DataItem Is Nothing Then
                    lo_dvw = CType(e.Row.DataItem, DataRowView)

                    ' With both delete and update rights, the check below is skipped, so days
                    ' already holding hours stay editable. Lacking either right locks every day
                    ' whose hours are non-empty.
                    If Session("giTEAllowDelete") = True AndAlso Session("giTEAllowUpdate") = True Then
                        GoTo ASDF
                    End If

                    If Session("giTEAllowDelete") = False Or Session("giTEAllowUpdate") = False Then

                        If lo_dvw.Row("H" & CStr(j)) & "" <> "" Then
                            lb_AllowEdit = True
                        End If

                    End If

ASDF:
                    ' Appending "" turns DBNull into an empty string, so blank days add nothing. A
                    ' filled day adds to this row's total and to the shared column total for day
                    ' j.
                    If lo_dvw.Row("H" & CStr(j)) & "" <> "" Then
                        lps_RowTotal = lps_RowTotal + CDec(lo_dvw.Row("H" & CStr(j)))
                        fb_ColumnTotals(j) += CDec(lo_dvw.Row("H" & CStr(j)))
                    End If

                    If Not IsDBNull(lo_dvw.Row("TEPosted" & CStr(j))) Then
                        lps_TEPostFlag = CStr(lo_dvw.Row("TEPosted" & CStr(j)) & "")
                        ' A posted entry (flag "-1") is locked unless the session allows editing
                        ' posted time.
                        If Session("gi_TEAllowPostedEdit") = False And lps_TEPostFlag = "-1" Then
                            lb_AllowEdit = True
                        End If
                    End If

                    lps_BT = ""
                    If Not IsDBNull(lo_dvw.Row("TEBillStatus" & CStr(j))) Then
                        lps_BT = CStr(lo_dvw.Row("TEBillStatus" & CStr(j)) & "")
                        ' Bill status "L" locks the day, tells the client script via the 'L' focus
                        ' argument, and makes the project ID and name read-only for the whole row.
                        ' lb_ProjectLocked keeps a later day's Else branch from reopening them.
                        If lps_BT = "L" Then
                            lb_AllowEdit = True
                            CType(e.Row.FindControl("H" & CStr(j)), TextBox).Attributes.Add("onfocus", "javascript:SimpleTEOnFocus(this,'L');")
                            CType(e.Row.FindControl("txtProjectID"), TextBox).ReadOnly = True
                            CType(e.Row.FindControl("txtProjectName"), TextBox).ReadOnly = True
                            lb_ProjectLocked = True
                        ElseIf Session("gi_TEAllowBilledEdit") = False And (lps_BT = "B" Or lps_BT = "P") Then
                            lb_AllowEdit = True
                            CType(e.Row.FindControl("H" & CStr(j)), TextBox).Attributes.Add("onfocus", "javascript:SimpleTEOnFocus(this,'P');")
                        ElseIf lo_dvw.Row("TEID" & CStr(j)) <> "" AndAlso Session("giTEAllowMemo") = False Then
                            CType(e.Row.FindControl("H" & CStr(j)), TextBox).Attributes.Add("onfocus", "javascript:SimpleTEOnFocus(this,'M');")
                        Else
                            ' A plain day reopens the project boxes unless DCAA or self-editing
                            ' mode applies or an earlier day already locked the project.
                            If ViewState("DCAA_Compliant") = False AndAlso Session("giTE_SelfEditingOnly") = False AndAlso Not lb_ProjectLocked Then
                                CType(e.Row.FindControl("txtProjectID"), TextBox).ReadOnly = False
                                CType(e.Row.FindControl("txtProjectName"), TextBox).ReadOnly = False
                            End If
                            CType(e.Row.FindControl("H" & CStr(j)), TextBox).Attributes.Add("onfocus", "javascript:SimpleTEOnFocus(this);")
                        End If
                    Else
                        CType(e.Row.FindControl("H" & CStr(j)), TextBox).Attributes.Add("onfocus", "javascript:SimpleTEOnFocus(this);")
                    End If

                    ' Colour precedence: a non-billable day ("0") uses the billed colour if status
                    ' is "P", else the non-billable colour. Billable days use the default colour
                    ' for "N" or blank, the locked colour for "L", and the billed colour for any
                    ' other status.
                    If Not IsDBNull(lo_dvw.Row("TEBill" & CStr(j))) AndAlso lo_dvw.Row("TEBill" & CStr(j)) = "0" Then 'If Not Billable
                        If lps_BT = "P" Then  'If Billed
                            CType(e.Row.FindControl("H" & CStr(j)), TextBox).ForeColor = gColor_BilledGridRowTextColor
                        Else
                            CType(e.Row.FindControl("H" & CStr(j)), TextBox).ForeColor = gColor_NonBillableGridRowTextColor
                        End If
                    ElseIf lps_BT = "N" OrElse lps_BT = "" Then
                        CType(e.Row.FindControl("H" & CStr(j)), TextBox).ForeColor = gColor_DefaultGridRowTextColor
                    ElseIf lps_BT = "L" Then
                        CType(e.Row.FindControl("H" & CStr(j)), TextBox).ForeColor = gColor_LockedGridRowTextColor
                    Else
                        CType(e.Row.FindControl("H" & CStr(j)), TextBox).ForeColor = gColor_BilledGridRowTextColor
                    End If

                    ' In DCAA or self-editing mode, the result here replaces this day's lock
                    ' decision made above. The Else branch clears it, except for a locked-status or
                    ' posted day.
                    If ViewState("DCAA_Compliant") = True OrElse Session("giTE_SelfEditingOnly") = True Then
                        If Session("gs_UserID").ToString.ToUpper <> txtEmpProj.Text.Trim.ToUpper And txtEmpProj.Text.Trim.ToUpper <> "" Then
                            lb_AllowEdit = True
                        ElseIf Session("gi_TEAllowBilledEdit") = False And (lps_BT = "B" Or lps_BT = "P") Then
                            lb_AllowEdit = True
                            ' These are page-level controls, not cells of this row.
                            cmdAttachFiles.Enabled = False
                            lnkAttachFiles.Enabled = False
                        Else
                            lb_AllowEdit = (lps_BT = "L") OrElse (Session("gi_TEAllowPostedEdit") = False AndAlso CStr(lo_dvw.Row("TEPosted" & CStr(j)) & "") = "-1")
                        End If
                    End If

                    If Not IsDBNull(lo_dvw.Row("TEID" & CStr(j))) Then

                        ' Hours present but no TEID marks an entry typed in but not yet saved,
                        ' shaded PapayaWhip.
                        If lo_dvw.Row("TEID" & CStr(j)) = "" AndAlso lo_dvw.Row("H" & CStr(j)) & "" <> "" Then
                            CType(e.Row.FindControl("H" & CStr(j)), TextBox).BackColor = System.Drawing.Color.PapayaWhip
                        End If
                        If lo_dvw.Row("TEID" & CStr(j)) <> "" Then
                            ' Each outcome list is tested independently, so if a TEID appears in
                            ' several lists, the last match in this order sets the border and
                            ' tooltip.
                            If fs_InsertedGUIDArray.Contains(lo_dvw.Row("TEID" & CStr(j)) & "") Then
                                CType(e.Row.FindControl("H" & CStr(j)), TextBox).BorderColor = System.Drawing.Color.Blue
                                CType(e.Row.FindControl("H" & CStr(j)), TextBox).ToolTip = "This Entry was Saved Successfully!"
                            End If
                            If fs_deletedGUIDArray.Contains(lo_dvw.Row("TEID" & CStr(j)) & "") Then
                                CType(e.Row.FindControl("H" & CStr(j)), TextBox).BorderColor = System.Drawing.Color.Red
                                CType(e.Row.FindControl("H" & CStr(j)), TextBox).ToolTip = "This Entry was deleted Successfully!"
                            End If
                            If fs_notdeletedGUIDArray.Contains(lo_dvw.Row("TEID" & CStr(j)) & "") Then
                                CType(e.Row.FindControl("H" & CStr(j)), TextBox).BorderColor = System.Drawing.Color.Red
                                CType(e.Row.FindControl("H" & CStr(j)), TextBox).ToolTip = "This Entry was not deleted!"
                            End If
                            If fs_updatedGUIDArray.Contains(lo_dvw.Row("TEID" & CStr(j)) & "") Then
                                CType(e.Row.FindControl("H" & CStr(j)), TextBox).BorderColor = System.Drawing.Color.Blue
                                CType(e.Row.FindControl("H" & CStr(j)), TextBox).ToolTip = "This Entry was Saved Successfully!"
                            End If
                            If fs_notupdatedGUIDArray.Contains(lo_dvw.Row("TEID" & CStr(j)) & "") Then
                                CType(e.Row.FindControl("H" & CStr(j)), TextBox).BorderColor = System.Drawing.Color.Red
                                CType(e.Row.FindControl("H" & CStr(j)), TextBox).ToolTip = "This Entry was not updated!"
                            End If
                        End If

                    End If

                Else
                    ' Rows without a data item get only the plain focus handler and no locks or
                    ' colouring.
                    CType(e.Row.FindControl("H" & CStr(j)), TextBox).Attributes.Add("onfocus", "javascript:SimpleTEOnFocus(this);")
                End If

                ' The lock only ever sets ReadOnly to True here; nothing in this loop sets an hour
                ' box back to editable.
                If lb_AllowEdit = True Then
                    CType(e.Row.FindControl("H" & CStr(j)), TextBox).ReadOnly = True
                End If
                lb_AllowEdit = False
                j = j + 1
            Loop

            ' Totals are written only for rows with a data item.
            If Not e.Row.DataItem Is Nothing Then

                lo_dvwRTotal = CType(e.Row.DataItem, DataRowView)
                ' Stores the week's sum on the underlying data row, formatted to two decimals:
                ' hours 8, 7.5 and blanks give "15.50".
                lo_dvwRTotal.Row("RowTotal") = FormatNumber(lps_RowTotal, 2)
                lps_RowTotal = 0

                ' Day j sits in grid column j+4, so footers 4 to 10 show the running column
                ' totals. They hold the full sums once the last row is bound: Monday values 8 and
                ' 4 on two rows give 12.00. lps_RowTotal is reused here to add those seven totals.
                For li_Index = 0 To 6
                    gridTESimple.Columns(li_Index + 4).FooterText = FormatNumber(fb_ColumnTotals(li_Index), 2)
                    'Sum across the week
                    lps_RowTotal = lps_RowTotal + CDec(fb_ColumnTotals(li_Index))
                Next

                'Update the Grand total (sum across week and down column
                gridTESimple.Columns(11).FooterText = FormatNumber(lps_RowTotal, 2)
            End If

        End If
    End Sub


    'Grid Methods
    Protected Sub fp_AddNewRow2()
        ' Clone copies the schema of f_dtNew, not its rows, so the new table starts empty.
        Dim t_dtNew As New System.Data.DataTable
        t_dtNew = f_dtNew.Clone
        Dim j As Integer
        Dim drNew As DataRow
        ' The loop runs one step past the last grid row. That extra pass (j = Rows.Count) builds
        ' the new blank row, with every position up to the grid's column count set to DBNull.
        For j = 0 To gridTESimple.Rows.Count
            drNew = t_dtNew.NewRow
            For k As Integer = 0 To gridTESimple.Columns.Count - 1
                If j = gridTESimple.Rows.Count Then
                    drNew.Item(k) = DBNull.Value
                Else
                    Dim fieldID As String
                    ' For k from 0 to 6, k doubles as the day index for the per-day hidden option
                    ' fields, whichever grid column k happens to be.
                    If k < 7 Then
                        Dim lps_TimeBoxMoreOptions As String = String.Empty
                        Dim lpsa_TBMOEmpty() As String = {"0", "0", "0", "N", "", "0", "0", "0", "0"}
                        Dim lpsa_TBMOFilled() As String
                        lps_TimeBoxMoreOptions = CType(gridTESimple.Rows(j).FindControl("hdnSTCMoreOptions" & k), HiddenField).Value
                        ' The hidden value is pipe-separated, and its pieces overwrite the
                        ' defaults from position 0 onward. For "1|0|0|P", TEBill=1, TEOT=0,
                        ' TEXtraWork=0 and TEBillStatus=P are set, while TEHours keeps the default
                        ' "".
                        lpsa_TBMOFilled = CType(gridTESimple.Rows(j).FindControl("hdnSTCMoreOptions" & k), HiddenField).Value.Split("|"c)
                        'If a day entry is a default (no options selected), so it will be empty, if it has options filled in it'll be valued; so use the empty array that sets
                        'defaults as "0", otherwise, som of the values will be empty strings "" if they didn't need to store anything in those value positions
                        For i As Integer = 0 To lpsa_TBMOFilled.Length - 1
                            lpsa_TBMOEmpty(i) = lpsa_TBMOFilled(i)
                        Next
                        drNew.Item("TEBill" & k) = lpsa_TBMOEmpty(0)
                        drNew.Item("TEOT" & k) = lpsa_TBMOEmpty(1)
                        drNew.Item("TEXtraWork" & k) = lpsa_TBMOEmpty(2)
                        drNew.Item("TEBillStatus" & k) = lpsa_TBMOEmpty(3)
                        drNew.Item("TEHours" & k) = lpsa_TBMOEmpty(4)
                    End If
                    ' The second control in each cell is taken as the cell's input. Its ID selects
                    ' the target column: the four named boxes map to fixed columns, and any other
                    ' ID, such as H3, is used as the column name itself.
                    fieldID = gridTESimple.Rows(j).Cells(k).Controls(1).ID
                    Select Case fieldID.ToLower
                        Case "txtprojectid"
                            drNew.Item("ProjectID") = CType(gridTESimple.Rows(j).FindControl(fieldID), TextBox).Text
                        Case "txtprojectname"
                            drNew.Item("ProjectName") = CType(gridTESimple.Rows(j).FindControl(fieldID), TextBox).Text
                        Case "txtactivityid"
                            drNew.Item("ActivityID") = CType(gridTESimple.Rows(j).FindControl(fieldID), TextBox).Text
                        Case "txttedescription"
                            drNew.Item("TEDescription") = CType(gridTESimple.Rows(j).FindControl(fieldID), TextBox).Text
                        Case Else
                            ' The value is read from a TextBox if the control is one, otherwise
                            ' from a Label.
                            If TypeOf gridTESimple.Rows(j).Cells(k).Controls(1) Is TextBox Then
                                drNew.Item(fieldID) = CType(gridTESimple.Rows(j).Cells(k).Controls(1), TextBox).Text
                            Else
                                drNew.Item(fieldID) = CType(gridTESimple.Rows(j).Cells(k).Controls(1), Label).Text
                            End If
                    End Select
                End If
            Next
            t_dtNew.Rows.Add(drNew)
        Next

        ' RowDataBound adds into fb_ColumnTotals, so they are zeroed before the rebind below, or
        ' the footers would include the previous bind's hours.
        For k As Integer = 0 To 6
            'Column Totals - initialize each col total to 0
            fb_ColumnTotals(k) = "0"
        Next

        ' DataBind raises RowDataBound for every row, so locks, colours and totals are all
        ' recomputed from the rebuilt table.
        gridTESimple.DataSource = t_dtNew
        gridTESimple.DataBind()

        ' With more than one row, the client ID of the new last row's project ID box is stored for
        ' focus, or its project name box when matching by name. It is set to empty when no
        ' employee is entered. With a single row, the session value is left unchanged.
        If gridTESimple.Rows.Count > 1 Then
            If txtEmpProj.Text <> "" AndAlso chkMatchByName.Checked = False Then
                Session("gs_STFocusID") = CType(gridTESimple.Rows(gridTESimple.Rows.Count - 1).FindControl("txtProjectID"), TextBox).ClientID
            ElseIf txtEmpProj.Text <> "" Then
                Session("gs_STFocusID") = CType(gridTESimple.Rows(gridTESimple.Rows.Count - 1).FindControl("txtProjectName"), TextBox).ClientID
            Else
                Session("gs_STFocusID") = ""
            End If
        End If

    End Sub


End Class
