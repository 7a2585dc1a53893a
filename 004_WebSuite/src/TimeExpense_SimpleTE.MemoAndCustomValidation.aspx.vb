' Decides, for each hour cell of the time-entry grid, whether a memo must be entered and whether
' the hour values break the zero-hour and negative-hour settings. Offending hour text boxes are
' painted yellow, and the highlight is cleared otherwise. Both functions find the row's text boxes
' in gridTESimple by control name: txtProjectID, txtActivityID, H plus the column number, and
' TEMemo plus the column number. The memo check compares each grid row with the row at the same
' index in f_dtNew, and grid rows past its end count as unsaved copied entries. Lookups use the
' OleDbConnection held in Session("cnGlobal").
Imports System.Data
Imports System.Data.OleDb
Imports System.Web.UI.WebControls

Partial Public Class TimeExpense_SimpleTE
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Returns True when the cell has hours but no memo, its project requires time-entry memos, and
    ''' its activity has no memo text; the hour box is then painted yellow.
    ''' </summary>
    Private Function fp_IsMemoRequired(ByVal pRowNumber As Integer, ByVal pColumnNumber As Integer, ByVal pUnsavedCopiedTimeEntry As Boolean) As Boolean
        'Parameters
        'P-1 -> Row Number
        'P-2 -> Column Number
        'P-3 -> Is Unsaved Copied Time Entry?
        Dim l_RowNumber As Integer
        l_RowNumber = pRowNumber
        Dim l_ColumnNumber As Integer
        l_ColumnNumber = pColumnNumber
        Dim l_IsMemoRequired As Boolean
        l_IsMemoRequired = False

        Dim l_strProjectIDTemp As String = ""
        Dim l_strProjectID As String = ""
        Dim l_strActivityID As String = ""
        l_strProjectID = CType(gridTESimple.Rows(l_RowNumber).FindControl("txtProjectID"), TextBox).Text
        l_strActivityID = CType(gridTESimple.Rows(l_RowNumber).FindControl("txtActivityID"), TextBox).Text
        Dim l_strOldProjectID As String = ""
        Dim l_strOldActivityID As String = ""
        Dim l_strOldTEDescription As String = ""
        ' Example: with three rows in f_dtNew (indices 0 to 2), grid row 3 has no saved
        ' counterpart, so the old values stay empty.
        If l_RowNumber > f_dtNew.Rows.Count - 1 Then 'when it is unsaved copied time entry
            l_strOldProjectID = ""
            l_strOldActivityID = ""
            l_strOldTEDescription = ""
        Else
            ' Appending "" turns a DBNull column into an empty string, so the comparisons below
            ' work on plain strings.
            l_strOldProjectID = f_dtNew.Rows(l_RowNumber).Item("ProjectID") & ""
            l_strOldActivityID = f_dtNew.Rows(l_RowNumber).Item("ActivityID") & ""
            l_strOldTEDescription = f_dtNew.Rows(l_RowNumber).Item("TEDescription") & ""
        End If

        Dim l_ActivityMemoFetched As Boolean = False

        Dim l_strActivityMemo As String = ""

        Dim l_strTEMemoRequired As String = "0"
        ' l_strProjectIDTemp is still empty here, so the lookup runs whenever a project ID is
        ' entered; with no project the flag stays "0".
        If l_strProjectID <> "" And l_strProjectID <> l_strProjectIDTemp Then
            ' Single quotes are doubled so the ID fits inside the SQL string literal.
            l_strTEMemoRequired = gf_ExecuteQueryScalar("SELECT TEMemoRequired FROM Project WHERE ProjectID = '" & Replace(l_strProjectID, "'", "''") & "';", CType(Session("cnGlobal"), OleDbConnection))
            ' An empty result, as for an unknown project, means not required, and it keeps CBool
            ' below from receiving an empty string, which it cannot convert.
            If l_strTEMemoRequired = "" Then l_strTEMemoRequired = "0"
            l_strProjectIDTemp = l_strProjectID
        End If
        ' Left unassigned, c holds Color.Empty, so assigning it to BackColor removes the yellow
        ' highlight.
        Dim c As System.Drawing.Color
        If CBool(l_strTEMemoRequired) = False Then
            l_IsMemoRequired = False
        Else
            Dim l_strMemo As String = ""
            l_strMemo = CType(gridTESimple.Rows(l_RowNumber).FindControl("TEMemo" & CStr(l_ColumnNumber)), TextBox).Text.Trim
            Dim l_strHours As String = ""
            l_strHours = CType(gridTESimple.Rows(l_RowNumber).FindControl("H" & CStr(l_ColumnNumber)), TextBox).Text
            Dim l_IsMemoRequiredLocal As Boolean = False
            ' Unsaved copied rows have no saved version to compare against, so they are checked
            ' whenever hours are present and the memo is empty.
            If l_RowNumber > f_dtNew.Rows.Count - 1 Then 'when it is unsaved copied time entry
                ' The activity memo check runs only when no memo is entered and hours are present.
                If (pUnsavedCopiedTimeEntry = True Or l_strTEMemoRequired <> "0") And l_strMemo = "" And l_strHours <> "" Then
                    If l_ActivityMemoFetched = False Then
                        l_strActivityMemo = gf_ExecuteQueryScalar("SELECT AC_Memo FROM Activity WHERE ActivityID = '" & Replace(l_strActivityID, "'", "''") & "';", CType(Session("cnGlobal"), OleDbConnection))
                        l_ActivityMemoFetched = True
                    End If
                    ' The activity memo is passed through CRTF2Text, and only an empty result
                    ' makes the cell's own memo required.
                    If CRTF2Text(l_strActivityMemo) = "" Then
                        l_IsMemoRequiredLocal = True
                        CType(gridTESimple.Rows(l_RowNumber).FindControl("H" & CStr(l_ColumnNumber)), TextBox).BackColor = Drawing.Color.Yellow
                    End If
                Else
                    CType(gridTESimple.Rows(l_RowNumber).FindControl("H" & CStr(l_ColumnNumber)), TextBox).BackColor = c
                    l_ActivityMemoFetched = False
                End If
            Else
                ' Saved rows are rechecked only when the copied flag is set or the project, hours
                ' or memo of this cell differ from f_dtNew, so untouched saved cells keep their
                ' colour.
                If pUnsavedCopiedTimeEntry = True Or l_strProjectID <> l_strOldProjectID Or (l_strHours <> f_dtNew.Rows(l_RowNumber).Item("H" & CStr(l_ColumnNumber)) & "") Or (l_strMemo <> f_dtNew.Rows(l_RowNumber).Item("TEMemo" & CStr(l_ColumnNumber)) & "") Then
                    ' Cells whose saved bill status is "P" are exempt from the memo requirement.
                    If (l_strTEMemoRequired <> "0" And l_strMemo = "" And l_strHours <> "") And f_dtNew.Rows(l_RowNumber).Item("TEBillStatus" & CStr(l_ColumnNumber)) & "" <> "P" Then
                        If l_ActivityMemoFetched = False Then
                            l_strActivityMemo = gf_ExecuteQueryScalar("SELECT AC_Memo FROM Activity WHERE ActivityID = '" & Replace(l_strActivityID, "'", "''") & "';", CType(Session("cnGlobal"), OleDbConnection))
                            l_ActivityMemoFetched = True
                        End If
                        If CRTF2Text(l_strActivityMemo) = "" Then
                            l_IsMemoRequiredLocal = True
                            CType(gridTESimple.Rows(l_RowNumber).FindControl("H" & CStr(l_ColumnNumber)), TextBox).BackColor = Drawing.Color.Yellow
                        End If
                    Else
                        CType(gridTESimple.Rows(l_RowNumber).FindControl("H" & CStr(l_ColumnNumber)), TextBox).BackColor = c
                        l_ActivityMemoFetched = False
                    End If
                End If
            End If

            If l_IsMemoRequiredLocal = True Then
                l_IsMemoRequired = True
            Else
                l_IsMemoRequired = False
            End If
        End If
        Return l_IsMemoRequired
    End Function
    ''' <summary>
    ''' Returns True when any hour cell fails the zero or negative hour settings, meaning validation
    ''' failed; when Session("UseCustomJSValidation") is not set it returns False without checking.
    ''' </summary>
    Private Function fp_Customvalidation() As Boolean
        Dim c As System.Drawing.Color
        If Session("UseCustomJSValidation") = True Then
            Dim l_blnAllowZeroHourEntry As Boolean
            ' Both settings default to "0", so zero and negative hours are rejected unless a
            ' setting enables them.
            l_blnAllowZeroHourEntry = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_ALLOW_ZEROHOUR_ENTRY", "0", False, ""))

            Dim l_blnAllowNegativeHourEntry As Boolean
            l_blnAllowNegativeHourEntry = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_ALLOW_NEGATIVE_ENTRY", "0", False, ""))
            Dim l_Error As Boolean
            l_Error = False

            Dim l_strValue As String = ""
            Dim i As Integer
            For i = 0 To gridTESimple.Rows.Count - 1
                ' Rows lacking a project or an activity are not validated, so their hour boxes
                ' keep whatever colour they had.
                If CType(gridTESimple.Rows(i).FindControl("txtProjectID"), TextBox).Text = "" Then Continue For
                If CType(gridTESimple.Rows(i).FindControl("txtActivityID"), TextBox).Text = "" Then Continue For

                Dim l_No As Integer
                ' Columns 0 to 6 map to the seven hour boxes H0 to H6 of each row.
                For l_No = 0 To 6
                    l_strValue = CType(gridTESimple.Rows(i).FindControl("H" & CStr(l_No)), TextBox).Text
                    If l_strValue <> "" Then
                        ' The text passes through gf_ConvertUSNumToGlobalDecimal before CDbl
                        ' parses it; for "-2" with negatives disallowed, the zero test fails and
                        ' the negative branch flags the cell.
                        l_strValue = gf_ConvertUSNumToGlobalDecimal(l_strValue)
                    Else
                        ' Empty cells jump to skip, leaving their colour unchanged and moving on
                        ' to the next column.
                        GoTo skip
                    End If
                    ' The zero test compares the converted value with zero and takes
                    ' precedence over the negative test, so a cell is flagged once at most.
                    If l_blnAllowZeroHourEntry = False And CDbl(l_strValue) = 0 Then
                        CType(gridTESimple.Rows(i).FindControl("H" & CStr(l_No)), TextBox).BackColor = Drawing.Color.Yellow
                        l_Error = True
                    ElseIf l_blnAllowNegativeHourEntry = False And CDbl(l_strValue) < 0 Then
                        CType(gridTESimple.Rows(i).FindControl("H" & CStr(l_No)), TextBox).BackColor = Drawing.Color.Yellow
                        l_Error = True
                    Else
                        CType(gridTESimple.Rows(i).FindControl("H" & CStr(l_No)), TextBox).BackColor = c

                    End If
skip:
                Next
            Next

            ' Every row is scanned before returning, so all bad cells are highlighted in one pass.
            If l_Error = True Then Return True
        End If

        Return False
    End Function
End Class
