' Validates cells in the expense-entry grid of a time and expense page, using the saved rows in
' dtNew and the shared connection in Session("cnGlobal"). One function decides whether a cell
' still needs a memo. It reads the project's memo-required setting, compares the grid row with its
' saved copy, checks the memo stored for the expense ID, and paints the units and amount boxes
' yellow when none exists. The other function tests an entry date against the session's limits on
' how far back or ahead an expense may be recorded.
Imports System.Data.OleDb
Imports System.Drawing
Imports System.Web.UI.WebControls

Partial Public Class TimeExpense_SimpleEL
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Returns True only when the project requires a memo and neither the cell nor the expense's
    ''' stored memo supplies one. As a side effect, it sets the yellow highlight on the row's H and
    ''' A boxes or clears it.
    ''' </summary>
    Private Function fp_IsMemoRequired(ByVal pRowNumber As Integer, ByVal pColumnNumber As Integer, ByVal pUnsavedCopiedExpenseEntry As Boolean) As Boolean
        Dim lRowNumber As Integer = pRowNumber
        Dim lColumnNumber As Integer = pColumnNumber
        Dim lMemoAlert As Boolean = False

        Dim lMemoValuePresent As Boolean = False
        Dim lELMemoRequired As String
        Dim lProjectID As String
        Dim lExpID As String
        Dim lELDescription As String
        Dim lOldProject As String
        Dim lExpMemo As String
        Dim lNewProject As String = ""
        Dim lNewExpID As String = ""
        Dim lNewELDescription As String = ""

        ' lOldProject starts blank on every call, so any non-blank project ID triggers the project
        ' query below.
        lOldProject = ""
        lExpMemo = ""
        lELMemoRequired = "0"
        lProjectID = CType(gridELSimple.Rows(lRowNumber).FindControl("txtProjectID"), TextBox).Text
        lExpID = CType(gridELSimple.Rows(lRowNumber).FindControl("txtExpID"), TextBox).Text

        ' Rows at an index past the end of dtNew have no saved counterpart. For example, with 3
        ' saved rows, row 3 is new and the lNew values stay "".
        If lRowNumber <= (dtNew.Rows.Count - 1) Then
            lNewProject = dtNew.Rows(lRowNumber)("ProjectID") & ""
            lNewExpID = dtNew.Rows(lRowNumber)("ExpID") & ""
            lNewELDescription = dtNew.Rows(lRowNumber)("ELDescription") & ""
        End If

        Dim lExpMemoFetched As Boolean = False
        Dim lTempExpMemo As String = ""
        If lProjectID <> "" And lProjectID <> lOldProject Then
            lELMemoRequired = gf_ExecuteQueryScalar("SELECT ELMemoRequired FROM Project WHERE ProjectID = '" & lProjectID.Replace("'", "''") & "';", Session("cnGlobal"))
            lOldProject = lProjectID
        End If
        ' A blank query result, as for an unknown project, is treated as "not required".
        If lELMemoRequired = "" Then lELMemoRequired = "0"

        Dim lTempColor As Color
        ' The string setting is converted to Boolean, so "0" exits here with False. A blank
        ' project ID keeps the initial "0", and a project ID not in the table reads as "0".
        If lELMemoRequired = False Then
            Exit Function
        End If

        ' Fetch ELMemo Information from the grid cell
        Dim lELMemo As String = ""
        lELMemo = CType(gridELSimple.Rows(lRowNumber).FindControl("ELMemo" & lColumnNumber), TextBox).Text.Trim
        Dim lELNumber As String = ""
        ' Builds the name of the active value box from the option buttons. For example, units with
        ' column 3 gives "H3" and amount gives "A3".
        If optUnits.Checked Then
            lELNumber = "H"
        ElseIf optAmount.Checked Then
            lELNumber = "A"
        End If
        Dim lNewELAmtQty As String = ""
        lNewELAmtQty = CType(gridELSimple.Rows(lRowNumber).FindControl(lELNumber & lColumnNumber), TextBox).Text

        ' Check for Blank Memo by coparison it with the one available at the database and against the entered value in Expense AMT/QTY Field
        If lRowNumber > (dtNew.Rows.Count - 1) Then ' While entering ELMemo for the currently entered Quantity/Units value
            ' For a new row, the check runs for a copied unsaved entry or when a value was typed
            ' with a blank memo.
            If pUnsavedCopiedExpenseEntry = True Or (lELMemoRequired <> "0" And lELMemo = "" And lNewELAmtQty <> "") Then
                ' lExpMemoFetched is always False here, so the Exp_Memo query runs once per check.
                If Not lExpMemoFetched Then
                    lExpMemo = gf_ExecuteQueryScalar("SELECT Exp_Memo FROM Expense WHERE ExpID = '" & lExpID.Replace("'", "''") & "';", Session("cnGlobal"))
                    lExpMemoFetched = True
                End If
                ' The cell is flagged only when the expense's stored memo is also empty after
                ' CRTF2Text. Both H and A are highlighted, whichever one is active.
                If CRTF2Text(lExpMemo) = "" Then
                    lMemoAlert = True
                    CType(gridELSimple.Rows(lRowNumber).FindControl("H" & lColumnNumber), TextBox).BackColor = Color.Yellow
                    CType(gridELSimple.Rows(lRowNumber).FindControl("A" & lColumnNumber), TextBox).BackColor = Color.Yellow
                End If
            Else
                ' lTempColor is never assigned, so it holds Color.Empty, which returns the boxes
                ' to their default background.
                CType(gridELSimple.Rows(lRowNumber).FindControl("H" & lColumnNumber), TextBox).BackColor = lTempColor
                CType(gridELSimple.Rows(lRowNumber).FindControl("A" & lColumnNumber), TextBox).BackColor = lTempColor
                lExpMemoFetched = False
            End If
        ElseIf (pUnsavedCopiedExpenseEntry = True Or lProjectID <> lNewProject Or lNewELAmtQty <> dtNew.Rows(lRowNumber)(lELNumber & lColumnNumber) & "" Or lELMemo <> dtNew.Rows(lRowNumber)("ELMemo" & lColumnNumber) & "") Then
            ' Cells whose saved ELBilled value is "P" are never flagged.
            If lELMemoRequired <> "0" And lELMemo = "" And lNewELAmtQty <> "" And dtNew.Rows(lRowNumber)("ELBilled" & lColumnNumber) & "" <> "P" Then
                If Not lExpMemoFetched Then
                    lExpMemo = gf_ExecuteQueryScalar("SELECT Exp_Memo FROM Expense WHERE ExpID = '" & lExpID.Replace("'", "''") & "';", Session("cnGlobal"))
                    lExpMemoFetched = True
                End If
                If CRTF2Text(lExpMemo) = "" Then
                    lMemoAlert = True
                    CType(gridELSimple.Rows(lRowNumber).FindControl("H" & lColumnNumber), TextBox).BackColor = Color.Yellow
                    CType(gridELSimple.Rows(lRowNumber).FindControl("A" & lColumnNumber), TextBox).BackColor = Color.Yellow
                End If
            Else
                CType(gridELSimple.Rows(lRowNumber).FindControl("H" & lColumnNumber), TextBox).BackColor = lTempColor
                CType(gridELSimple.Rows(lRowNumber).FindControl("A" & lColumnNumber), TextBox).BackColor = lTempColor
                lExpMemoFetched = False
            End If

        End If
        If lMemoAlert Then
            Return True
        Else
            Return False
        End If

    End Function
    ' Capability to prevent the information enter bexond the limit set in the security settings
    Private Function ff_AdjustDateBeyondSystemSettings(ByVal pELEntrydate As String) As Boolean
        Dim lMessage As String = ""
        ' A positive difference means a past date. Today minus 3 days gives 3, and today plus 2
        ' days gives -2. CDate throws if the string is not a date.
        Dim lDateDifference As Integer = DateDiff(DateInterval.Day, CDate(pELEntrydate), CDate(Now.ToShortDateString()))
        ' When this session flag is True, no date limit applies and the function returns True.
        If Session("giTEAdjustDateBeyondSystemSettings") = False Then
            Dim lNumberOfDaysOlderExp As Integer = Session("DATE_ENT_OLDER_EXP")
            Dim lNumberOfDaysGreaterExp As Integer = Session("DATE_ENT_GREATER_EXP")
            Select Case lDateDifference
                Case 0
                Case Is > 0
                    ' With a limit of 30, an entry 30 days old passes and one 31 days old returns
                    ' False.
                    If lDateDifference > lNumberOfDaysOlderExp Then
                        lMessage = "Your security settings restrict you from recording a expense entry \n" & "that is more than " & lNumberOfDaysOlderExp & " days old."
                        Return False
                    End If
                Case Is < 0
                    ' The future limit is compared as a negative number. With a limit of 5, -6 <
                    ' -5 fails and -5 passes.
                    If lDateDifference < (lNumberOfDaysGreaterExp * (-1)) Then
                        lMessage = "Your security settings restrict you from recording a expense entry \n" & "that is more than " & lNumberOfDaysGreaterExp & " days in advance."
                        Return False
                    End If
            End Select
        End If
        Return True
    End Function
End Class
