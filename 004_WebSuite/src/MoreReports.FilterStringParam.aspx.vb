' Builds one clause of a Crystal Reports record selection formula for filter slots 3 to 6 of the
' MoreReports page. It reads that slot's field combo box, AND option, NOT check box and
' discrete-values text box. A slot with no field, or whose values box still shows "Select Items",
' is cleared through fp_RemoveDataTbl and yields an empty string. Otherwise gf_GetReportFieldName
' turns the chosen display name into a report field name, and ff_CheckFilterCrystalNET checks it
' against the report file. The field is then emitted as an IN test against the matching {?PARAMn}
' parameter, with an AND or OR prefix when firstfilled says an earlier clause exists.
Imports System.Web.Services
Imports System.Web.Script.Services
Imports System.Web.Script.Serialization
Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports CrystalDecisions
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Web
Imports System.Web

Imports System.Web.SessionState


Imports System.Drawing.Printing
Imports System.Web.Util

Imports Jayrock.Json

#Disable Warning BC42016
#Disable Warning BC42016
#Disable Warning BC42016

Partial Class MoreReports
    Inherits System.Web.UI.Page

#Region "INITIALIZE CONTROLS"
#End Region

#Region "INITIAL USER INTERFACE"

#End Region

#Region "UNIQUE UI CONTROLS"


    ''' <summary>
    ''' We prep the filter params so they are inserted in the correct order in the report.
    ''' This is very important for the Stored Procedure calls.
    ''' We have 6 possibilities of params but 1 and 2 are automatic...the other 4 can be in any order.
    ''' </summary>
    Private Function ff_CheckFilterStringParam(ByRef FilterNum As Int16, ByRef firstfilled As Int16, ByRef ReportFile As String) As String

        ' The Catch only rethrows, so any exception from reading the controls or from the lookups
        ' reaches the caller unchanged.
        Try
            Dim TextString As String = ""
            Dim isBoolean As Int16 = 0
            Dim isInteger As Int16 = 0
            Dim ReportfieldSCName As String = ""

            ''rev 3.0 
            Dim NOTString As String = ""
            Dim ORorAND As String = ""
            Dim LRnumbertmp As String = ""
            Dim LRRnumber As String = ""
            Dim LRstring1 As String = ""
            Dim LRstring2 As String = ""
            Dim LRstring3 As String = ""
            Dim LRstring4 As String = ""

            ' This is assigned from a Boolean below, so VB stores -1 for a checked option and 0
            ' for an unchecked one, and the Select that picks AND or OR relies on exactly those
            ' two values.
            Dim ANDorOR As Int16
            Dim TestVal As Boolean = False
            Dim ReturnString As String = ""
            Dim TextString1 As String
            Dim STRparam As String

            ' This is set to empty first so that every early exit and the Case Else
            ' return "" rather than a partial condition.
            ff_CheckFilterStringParam = ""
            ReturnString = ""

            Dim ReportFields() As String = {"Payment Method", "Activity Billable", "Exp Log Billable",
                                            "Exp Log Billed", "Time Entry Bill Status", "Time Entry Extra Work",
                                            "Time Entry Bill", "Time Entry OT", "Time Entry Posted", "Time Expense Overtime",
                                            "Time Expense Billable", "Time Expense is Vendor", "Time Expense Extra", "Time Expense Flag 1",
                                            "Time Expense Flag 2", "Time Expense Flag 3", "Time Expense Memo Exists", "Time Expense Reimbursable",
                                            "Expense Paid to Employee", "Expense is Product", "Time Expense Approved", "Time Expense Billable",
                                            "Time Expense Bill Status", "Time Expense Approved", "Time Expense Overtime", "Time Expense is Vendor",
                                            "Time Expense Extra", "Time Expense Flag 1", "Time Expense Flag 2", "Time Expense Flag 3",
                                            "Time Expense Approval Status", "Time Expense Memo Exists", "Time Expense Reimbursable",
                                            "Expense Paid to Employee", "Expense is Product", "Activity Is Inactive", "Expense Billable",
                                            "Expense Is Inactive", "Time Expense Item", "Exp Log Posted"}
            Array.Sort(ReportFields)

            ' Slot n uses the combo, option and NOT box numbered n, but the discrete text box and
            ' data table numbered n-2. For example, slot 5 reads txtDiscrete3 and removes table
            ' "3".
            Select Case FilterNum

                Case 3
                    TextString = Trim(cmbField3.SelectedItem.Text) & ""
                    ANDorOR = Opt3a.Checked
                    TestVal = chkNOT3.Checked   ''rev 3.0 
                    ' Or evaluates both sides here. A slot that has a field but still shows the
                    ' unselected "Select Items" text is dropped as well, after fp_RemoveDataTbl is
                    ' called with that values box's number.
                    If TextString = "" Or (txtDiscrete1.Text.Trim = "Select Items") = True Then
                        Call fp_RemoveDataTbl("1")
                        GoTo NextTry
                    End If
                Case 4
                    TextString = Trim(cmbField4.SelectedItem.Text) & ""
                    ANDorOR = Opt4a.Checked
                    TestVal = chkNOT4.Checked
                    If TextString = "" Or (txtDiscrete2.Text.Trim = "Select Items") = True Then
                        Call fp_RemoveDataTbl("2")
                        GoTo NextTry
                    End If
                Case 5
                    TextString = Trim(cmbField5.SelectedItem.Text) & ""
                    ANDorOR = Opt5a.Checked
                    TestVal = chkNOT5.Checked
                    If TextString = "" Or (txtDiscrete3.Text.Trim = "Select Items") = True Then
                        Call fp_RemoveDataTbl("3")
                        GoTo NextTry
                    End If
                Case 6
                    TextString = Trim(cmbField6.SelectedItem.Text) & ""
                    ANDorOR = Opt6a.Checked
                    TestVal = chkNOT6.Checked
                    If TextString = "" Or (txtDiscrete4.Text.Trim = "Select Items") = True Then
                        Call fp_RemoveDataTbl("4")
                        GoTo NextTry
                    End If
                ' Any slot number outside 3 to 6 jumps straight to the end and returns the empty
                ' string set above.
                Case Else
                    GoTo NextTry

            End Select

            TextString1 = ""
            ' TextString1 starts empty and is compared against "Boolean" and "Integer" right after
            ' this call, so the lookup is expected to fill it with the field's type name.
            ReportfieldSCName = gf_GetReportFieldName(TextString, TextString1)
            ' The parameter name carries the slot number, so slot 4 gives {?PARAM4} and the clause
            ' binds to the report parameter for that position.
            STRparam = "{?PARAM" & FilterNum.ToString & "}"
            If TextString1 = "Boolean" Then [isBoolean] = -1
            If TextString1 = "Integer" Then [isInteger] = -1

            ReturnString = "(" & ReportfieldSCName & " IN " & STRparam & ")"
            ' The NOT wraps the whole parenthesised test, giving for a field F in slot 3: NOT (F
            ' IN {?PARAM3}).
            If TestVal = True Then
                ReturnString = "NOT " & ReturnString
            End If

            ' Only a result of -1 keeps the clause, and any other value makes the function return
            ' an empty string.
            Dim FoundField As Int16 = ff_CheckFilterCrystalNET(ReportFile, ReportfieldSCName, TextString)
            If FoundField = -1 Then
                ' The connector is added only when firstfilled is -1. For example, slot 5 with NOT
                ' checked, Opt5a clear, firstfilled -1 and field F gives " OR NOT (F IN
                ' {?PARAM5})". With any other firstfilled value the clause comes back with no
                ' connector.
                If firstfilled = -1 And ReturnString <> "" Then
                    Select Case ANDorOR
                        Case -1
                            ReturnString = " AND " & ReturnString
                        Case 0
                            ReturnString = " OR " & ReturnString
                        Case Else
                            'nogo
                    End Select
                End If
            Else
                ReturnString = ""
            End If

            ' The spaces around AND and OR let this text be appended directly after an earlier
            ' clause.
            ff_CheckFilterStringParam = ReturnString
        Catch ex As Exception
            Throw
        End Try
NextTry:
    End Function


#End Region

#Region "UNIQUE REPORT PARAMETER CONTROLS"

#End Region

End Class
