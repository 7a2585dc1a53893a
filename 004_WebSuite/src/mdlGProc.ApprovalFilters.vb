' Helpers for a timesheet and expense approval screen: one cleans a numeric string, and two turn
' an approval-filter dropdown choice into an SQL fragment. Each fragment starts with AND, so the
' caller must append it after an existing WHERE condition.
Imports WebSuite.clsGlobarVars
Imports System.Data.SqlClient
Imports System.Math
Imports Microsoft.VisualBasic
Imports System.Web.UI.WebControls
Imports System.Text.RegularExpressions
Imports System.Web

Partial Public Module mdlGProc

    'Keeps only digits and the decimal character of the input string
    Function gf_ExtractNumberFromString(ByVal pInputExpr As String, ByVal pDecimalChar As String) As String
        Dim lResult As String

        If pInputExpr <> "" Then
            ' Splits on every character that is neither a digit nor the decimal character, then
            ' joins the pieces with no separator; for example "$1,234.50" with "." gives
            ' "1234.50".
            lResult = String.Join(Nothing, Regex.Split(pInputExpr, "[^" & pDecimalChar & "\d]"))
        Else
            ' Only an empty input yields "0"; a non-empty input with no digits yields an empty
            ' string.
            lResult = "0"
        End If

        Return lResult
    End Function

#Region "Overloading for Approval filters"

    'Gets the approval filters for timesheet approvals and returns Where clause to be appended
    Function gf_ApplyApprovalFilters(ByRef ddApplyFilter As DropDownList) As String
        Dim lDateCondition As String = ""
        ' Uppercasing makes the match against the filter names case-insensitive.
        Dim llstItemValue As String = ddApplyFilter.SelectedValue.ToUpper

        If llstItemValue = "SUBMITTED" Then 'Submitted
            ' Statuses 1 and 3 both count as submitted, but only while the entry is not yet
            ' posted.
            lDateCondition = "AND ((ApprovalStatus=1 OR TimeEntry.ApprovalStatus = 3)  AND TimeEntry.TEPosted=0) "
        ElseIf llstItemValue = "UN-SUBMITTED" Then 'Not submitted
            lDateCondition = " AND (TimeEntry.ApprovalStatus IS NULL OR TimeEntry.ApprovalStatus = 0) AND (TimeEntry.TEPosted = 0) "
        ElseIf llstItemValue = "APPROVED" Then 'Approved
            lDateCondition = " AND (TimeEntry.TEPosted = -1) "
        ElseIf llstItemValue = "UN-APPROVED" Then 'Not Approved
            ' Un-approved means not posted as -1, so it also covers submitted, unsubmitted and
            ' rejected entries.
            lDateCondition = " AND (TimeEntry.TEPosted <> -1) "
        ElseIf llstItemValue = "REJECTED" Then 'Rejected
            lDateCondition = " AND (TimeEntry.ApprovalStatus = 4) AND (TimeEntry.TEPosted = 0) "
        Else
            ' Any other dropdown value adds no condition, so all entries are returned.
            lDateCondition = ""
        End If

        Return lDateCondition
    End Function

    'Gets the approval filters for expense approvals and returns Where clause to be appended
    Function gf_ApplyApprovalFiltersEL(ByRef ddApplyFilter As DropDownList) As String
        Dim lDateCondition As String = ""
        Dim llstItemValue As String = ddApplyFilter.SelectedValue.ToUpper

        ' Same mapping as the timesheet version, but against ExpenseLog and its ELPosted flag.
        If llstItemValue = "SUBMITTED" Then 'Submitted
            lDateCondition = " AND ((ExpenseLog.ApprovalStatus=1 OR ExpenseLog.ApprovalStatus = 3)  AND ExpenseLog.ELPosted=0) "
        ElseIf llstItemValue = "UN-SUBMITTED" Then 'Not submitted
            lDateCondition = " AND (ExpenseLog.ApprovalStatus IS NULL OR ExpenseLog.ApprovalStatus = 0) AND (ExpenseLog.ELPosted = 0) "
        ElseIf llstItemValue = "APPROVED" Then 'Approved
            lDateCondition = " AND (ExpenseLog.ELPosted = -1) "
        ElseIf llstItemValue = "UN-APPROVED" Then 'Not Approved
            lDateCondition = " AND (ExpenseLog.ELPosted <> -1) "
        ElseIf llstItemValue = "REJECTED" Then 'Rejected
            lDateCondition = " AND (ExpenseLog.ApprovalStatus = 4) AND (ExpenseLog.ELPosted = 0) "
        Else
            lDateCondition = ""
        End If

        Return lDateCondition
    End Function

#End Region

End Module
