' Builds Crystal Reports record-selection fragments from the filter rows on a custom report page,
' and checks that each filtered field still exists in the report file before its fragment is used.
' ff_CheckFilterStringNET reads one row's controls and maps the on-screen label to a braced report
' field reference through mdlReports.gf_GetReportFieldName. It then writes a date, text, integer
' or boolean range expression and asks ff_CheckFilterCrystalNET whether that table and field are
' in the report. If they are not, the fragment becomes empty. Both view buttons go through
' fp_ViewReport, which validates the date rows whose check boxes are ticked and then calls
' fp_Print with "PV".
Imports System
Imports System.Collections.ObjectModel
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Web
Imports System.Web.Mail
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.WebControls.WebControl
Imports System.Web.UI.HtmlControls
Imports System.Math
Imports CrystalDecisions
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Web
Imports CrystalDecisions.Shared
Imports Microsoft.VisualBasic

Partial Public Class MoreReports
    Inherits System.Web.UI.Page

#Region "Declares"

#End Region

    ''' <summary>
    ''' Yields an empty string when the row is incomplete, when rows 1 or 2 are set to "All Dates",
    ''' or when the field is not found in the report. Otherwise it yields the fragment, prefixed
    ''' with " AND " or " OR " only when firstfilled is -1, so several rows' results can be joined
    ''' in sequence.
    ''' </summary>
    Private Function ff_CheckFilterStringNET(ByRef FilterNum As Short, ByRef firstfilled As Short, ByRef ReportFile As String) As String
        'FUNCTION:          ff_CheckFilterStringNET()
        '
        'DESCRIPTION:       Verifies correct data combos on Filter. Returns "" if not
        '
        'PARAMETERS:        FilterNum - 1 to NumFilters
        '                   ReportFile - report the filter is checked against
        '
        'RETURNS:           String of good filter
        '                   Else ""
        '
        'CALLS TO:          ff_CheckFilterCrystalNET() - See if Filter still exists on ReportPath
        '                   mdlReports.gf_GetReportFieldName()
        '===============================================================================
        '
        Dim ls_FieldName As String = ""
        Dim ls_FromText As String = ""
        Dim ls_ToText As String = ""
        Dim ls_FilterData As String = ""
        ' These are later assigned True, which stores -1 in a Short; the branches below only
        ' compare them with 0.
        Dim li_BooleanField As Short = 0
        Dim li_IntegerField As Short = 0
        Dim ls_FilterString As String = ""
        Dim ls_From_Day As String
        Dim ls_From_Mon As String
        Dim ls_From_Year As String
        Dim ls_To_Day As String
        Dim ls_To_Mon As String
        Dim ls_To_Year As String
        ' Holds CShort of an option button's Checked value, so it is -1 when checked and 0 when
        ' not; the connector Select Case matches exactly those two values.
        Dim li_Incl As Short
        Dim li_Not As Boolean
        Dim li_Rtn As Short
        ls_From_Day = ""
        ls_From_Mon = ""
        ls_From_Year = ""
        ls_To_Day = ""
        ls_To_Mon = ""
        ls_To_Year = ""
        li_Incl = 0
        li_Not = False
        ' Every path that jumps straight to SkipIt therefore returns an empty string.
        ff_CheckFilterStringNET = ""
        Dim Temp_1, Temp_2, Temp_3, temp_4 As String
        Dim Temp_5 As DateTime
        Dim EasyNames() As String
        ' Labels whose From/To values come from the cmbFrom/cmbTo drop-downs rather than free-text
        ' boxes. Several entries are built from session labels, so the list can differ between
        ' sessions. Repeated labels such as "Time Expense Approved" at 20 and 23 do not affect the
        ' membership test.
        ReDim EasyNames(61)
        EasyNames(0) = "Payment Method"
        EasyNames(1) = Session.Item("Activity_CustomLabel") & " Billable"
        EasyNames(2) = Session.Item("ELCustomLabel") & " Billable"
        EasyNames(3) = Session.Item("ELCustomLabel") & " Billed"
        EasyNames(4) = Session.Item("TECustomLabel") & " Bill Status"
        EasyNames(5) = Session.Item("TECustomLabel") & " Extra Work"
        EasyNames(6) = Session.Item("TECustomLabel") & " Bill"
        EasyNames(7) = Session.Item("TECustomLabel") & " OT"
        EasyNames(8) = Session.Item("TECustomLabel") & " Approved"
        EasyNames(9) = "Time Expense Overtime"
        EasyNames(10) = "Time Expense Billable"
        EasyNames(11) = "Time Expense is Vendor"
        EasyNames(12) = "Time Expense Extra"
        EasyNames(13) = Session.Item("TECustomLabel") & " " & Session.Item("TECustomLabelFlag1")
        EasyNames(14) = Session.Item("TECustomLabel") & " " & Session.Item("TECustomLabelFlag2")
        EasyNames(15) = Session.Item("TECustomLabel") & " " & Session.Item("TECustomLabelFlag3")
        EasyNames(16) = "Time Expense Memo Exists"
        EasyNames(17) = "Time Expense Reimbursable"
        EasyNames(18) = Session.Item("EC_CustomLabel") & " Paid to Employee"
        EasyNames(19) = Session.Item("EC_CustomLabel") & " is Product"
        EasyNames(20) = "Time Expense Approved"
        EasyNames(21) = "Time Expense Billable"
        EasyNames(22) = "Time Expense Bill Status"
        EasyNames(23) = "Time Expense Approved"
        EasyNames(24) = "Time Expense Overtime"
        EasyNames(25) = "Time Expense is Vendor"
        EasyNames(26) = "Time Expense Extra"
        EasyNames(27) = "Time Expense Flag 1"
        EasyNames(28) = "Time Expense Flag 2"

        EasyNames(29) = Session.Item("TECustomLabel") & " Approval Status"
        EasyNames(30) = Session.Item("ELCustomLabel") & " Approval Status"
        EasyNames(31) = "Invoice Approval Status"
        EasyNames(32) = Session.Item("VNDRCustonLabel") & " Bill Approval Status"
        EasyNames(33) = "Time Expense Flag 3"
        EasyNames(34) = "Time Expense Approval Status"
        EasyNames(35) = "Time Expense Memo Exists"
        EasyNames(36) = "Time Expense Reimbursable"
        EasyNames(37) = Session.Item("EC_CustomLabel") & " Paid to Employee"
        EasyNames(38) = Session.Item("EC_CustomLabel") & " is Product"
        EasyNames(39) = Session.Item("Activity_CustomLabel") & " Is Inactive"
        EasyNames(40) = Session.Item("EC_CustomLabel") & " Billable"
        EasyNames(41) = Session.Item("EC_CustomLabel") & " Is Inactive"
        EasyNames(42) = "Time Expense Item"
        EasyNames(43) = Session.Item("ELCustomLabel") & " Approved"
        EasyNames(44) = "Payment Retainer"
        EasyNames(45) = Session.Item("ELCustomLabel") & " " & Session.Item("ELCustomLabelFlag1")
        EasyNames(46) = Session.Item("ELCustomLabel") & " " & Session.Item("ELCustomLabelFlag2")
        EasyNames(47) = Session.Item("ELCustomLabel") & " " & Session.Item("ELCustomLabelFlag3")
        EasyNames(48) = "Journal Type"
        EasyNames(49) = "Account Type"
        EasyNames(50) = "Account Is Inactive"
        EasyNames(51) = Session.Item("VNDRCustonLabel") & " Records"

        EasyNames(52) = "Late Fee Invoices"

        EasyNames(53) = "To Do Entry Type"
        EasyNames(54) = "Priority"
        EasyNames(55) = "Work Flow Entry Type"
        EasyNames(56) = "Work Flow Action"
        EasyNames(57) = "Work Flow Action By"
        EasyNames(58) = "Transaction Type"
        EasyNames(59) = "Payee Type"
        EasyNames(60) = "To Print"
        EasyNames(61) = "Depositor Type"

        ' //Must be sorted for binary search!!!!!!
        '
        Array.Sort(EasyNames)
        ' Rows 1 and 2 are date rows built from day/month/year drop-downs and go to Chk. Rows 3 to
        ' 6 go to Chk1. Any other FilterNum, or a row missing a field or either bound, falls
        ' through to SkipIt and returns "".
        Select Case FilterNum
            Case 1
                ls_FieldName = Trim(cmbField1.SelectedItem.Text) & ""
                ls_FromText = mdlGProc.gf_ConvertDateToString(ddFromDay1.SelectedValue, ddFromMonth1.SelectedValue, ddFromYear1.SelectedValue)
                ls_ToText = mdlGProc.gf_ConvertDateToString(ddToDay1.SelectedValue, ddToMonth1.SelectedValue, ddToYear1.SelectedValue)
                ' CShort(True) is -1, so a checked first option gives li_Incl = -1 (AND) and an
                ' unchecked one gives 0 (OR).
                li_Incl = CShort(opt1a.Checked)
                li_Not = chkNOT1.Checked
                ' All three values must be non-empty for the row to count; an empty field name or
                ' either empty date string leaves the row unused.
                If ls_FieldName <> "" And ls_FromText <> "" And ls_ToText <> "" Then GoTo Chk
            Case 2
                ls_FieldName = Trim(cmbField2.SelectedItem.Text) & ""
                ls_FromText = mdlGProc.gf_ConvertDateToString(ddFromDay2.SelectedValue, ddFromMonth2.SelectedValue, ddFromYear2.SelectedValue)
                ls_ToText = mdlGProc.gf_ConvertDateToString(ddToDay2.SelectedValue, ddToMonth2.SelectedValue, ddToYear2.SelectedValue)
                li_Incl = CShort(opt2a.Checked)
                li_Not = chkNOT2.Checked
                If ls_FieldName <> "" And ls_FromText <> "" And ls_ToText <> "" Then GoTo Chk
            Case 3
                ls_FieldName = Trim(cmbField3.SelectedItem.Text) & ""
                ' Array.Sort and BinarySearch both use the default string comparer, so the sorted
                ' order and the search agree. A negative result means the trimmed label is not in
                ' the list, and the free-text boxes are read instead of the drop-downs.
                If Array.BinarySearch(EasyNames, ls_FieldName) < 0 Then
                    ' The text boxes are numbered two lower than the row: row 3 uses
                    ' TxtFrom1/TxtTo1 and row 6 uses TxtFrom4/TxtTo4, while the drop-downs keep
                    ' the row number.
                    ls_FromText = Trim(TxtFrom1.Text) & ""
                    ls_ToText = Trim(TxtTo1.Text) & ""
                Else
                    ls_FromText = Trim(cmbFrom3.SelectedValue) & ""
                    ls_ToText = Trim(cmbTo3.SelectedValue) & ""
                End If
                li_Incl = CShort(Opt3a.Checked)
                li_Not = chkNOT3.Checked
                If ls_FieldName <> "" And ls_FromText <> "" And ls_ToText <> "" Then GoTo Chk1
            Case 4
                ls_FieldName = Trim(cmbField4.SelectedItem.Text) & ""
                If Array.BinarySearch(EasyNames, ls_FieldName) < 0 Then
                    ls_FromText = Trim(TxtFrom2.Text) & ""
                    ls_ToText = Trim(TxtTo2.Text) & ""
                Else
                    ls_FromText = Trim(cmbFrom4.SelectedValue) & ""
                    ls_ToText = Trim(cmbTo4.SelectedValue) & ""
                End If
                li_Incl = CShort(Opt4a.Checked)
                li_Not = chkNOT4.Checked
                If ls_FieldName <> "" And ls_FromText <> "" And ls_ToText <> "" Then GoTo Chk1
            Case 5
                ls_FieldName = Trim(cmbField5.SelectedItem.Text) & ""
                If Array.BinarySearch(EasyNames, ls_FieldName) < 0 Then
                    ls_FromText = Trim(TxtFrom3.Text) & ""
                    ls_ToText = Trim(TxtTo3.Text) & ""
                Else
                    ls_FromText = Trim(cmbFrom5.SelectedValue) & ""
                    ls_ToText = Trim(cmbTo5.SelectedValue) & ""
                End If
                li_Incl = CShort(Opt5a.Checked)
                li_Not = chkNOT5.Checked
                If ls_FieldName <> "" And ls_FromText <> "" And ls_ToText <> "" Then GoTo Chk1
            Case 6
                ls_FieldName = Trim(cmbField6.SelectedItem.Text) & ""
                If Array.BinarySearch(EasyNames, ls_FieldName) < 0 Then
                    ls_FromText = Trim(TxtFrom4.Text) & ""
                    ls_ToText = Trim(TxtTo4.Text) & ""
                Else
                    ls_FromText = Trim(cmbFrom6.SelectedValue) & ""
                    ls_ToText = Trim(cmbTo6.SelectedValue) & ""
                End If
                li_Incl = CShort(Opt6a.Checked)
                li_Not = chkNOT6.Checked
                If ls_FieldName <> "" And ls_FromText <> "" And ls_ToText <> "" Then GoTo Chk1
        End Select
        GoTo SkipIt
Chk:

        ' Choosing "All Dates" on a date row discards its range even when the day, month and year
        ' drop-downs are filled.
        If FilterNum = 1 Then
            If cmbDate1.SelectedValue = "All Dates" Then GoTo SkipIt
        Else
            If FilterNum = 2 Then
                If cmbDate2.SelectedValue = "All Dates" Then GoTo SkipIt
            End If
        End If

        '*****************************************************************************
        'DateTime Compare
        '*****************************************************************************

        Dim ls_DateCriteria As String = ""
        ' The returned reference has the braced {Table.Field} form, because
        ' ff_CheckFilterCrystalNET strips the first and last characters and splits the rest on the
        ' dot.
        ls_FilterData = mdlReports.gf_GetReportFieldName(ls_FieldName, ls_DateCriteria)
        ' A From later than To is swapped, so the generated range is never empty only because the
        ' user entered the bounds backwards.
        If CDate(ls_FromText) > CDate(ls_ToText) Then
            Temp_1 = ls_ToText
            Temp_2 = ls_FromText
            ls_FromText = Temp_1
            ls_ToText = Temp_2
        End If
        ' Year, month and day are pulled out separately to feed Crystal's Date(y, m, d) function,
        ' so the formula text does not depend on the server's date format. CDate itself parses by
        ' the current culture.
        Temp_5 = CDate(ls_FromText)
        ls_From_Year = CStr(Temp_5.Year)
        Temp_5 = CDate(ls_FromText)
        ls_From_Mon = CStr(Temp_5.Month)
        Temp_5 = CDate(ls_FromText)
        ls_From_Day = CStr(Temp_5.Day)
        Temp_5 = CDate(ls_ToText)
        ls_To_Year = CStr(Temp_5.Year)
        Temp_5 = CDate(ls_ToText)
        ls_To_Mon = CStr(Temp_5.Month)
        Temp_5 = CDate(ls_ToText)
        ls_To_Day = CStr(Temp_5.Day)
        'Build select statement
        'TransactionTable.InvoiceDate, Payment.PayDate
        If ls_FieldName = "Payment Date" OrElse ls_FieldName = "Invoice Date" Then

            ' //Add nulls
            ls_FilterString = "((ISNULL(" & ls_FilterData & ") OR " & ls_FilterData & "=DATE(0,0,0)) OR ("

            ' For Payment Date and Invoice Date, records whose date is null or DATE(0,0,0) always
            ' pass. The result has the shape ((ISNULL(f) OR f=DATE(0,0,0)) OR (f >= Date(y1, m1,
            ' d1) AND f <= Date(y2, m2, d2))).
            ls_FilterString = ls_FilterString & ls_FilterData & " >= Date(" & ls_From_Year & ", " & ls_From_Mon & ", " & ls_From_Day & ") "
            ls_FilterString = ls_FilterString & "AND " & ls_FilterData & " <= Date(" & ls_To_Year & ", " & ls_To_Mon & ", " & ls_To_Day & ")"
            ls_FilterString = ls_FilterString & "))"

        ElseIf ls_FieldName = "Invoice/Payment Date" Then
            ' //Add nulls
            ls_FilterData = "{TransactionTable.InvoiceDate}"

            ' The mapped reference is replaced by TransactionTable.InvoiceDate, so the existence
            ' check below looks only at that field. The formula ORs two null-tolerant ranges, one
            ' on InvoiceDate and one on Payment.PayDate, and a record passes when either date is
            ' null, zero or inside the range.
            ls_FilterString = "(((ISNULL({TransactionTable.InvoiceDate}) OR  {TransactionTable.InvoiceDate}=DATE(0,0,0)) OR ("
            ls_FilterString = ls_FilterString & "{TransactionTable.InvoiceDate} >= Date(" & ls_From_Year & ", " & ls_From_Mon & ", " & ls_From_Day & ") "
            ls_FilterString = ls_FilterString & "AND {TransactionTable.InvoiceDate} <= Date(" & ls_To_Year & ", " & ls_To_Mon & ", " & ls_To_Day & ")"
            ls_FilterString = ls_FilterString & "))"
            ls_FilterString = ls_FilterString & " OR "
            ls_FilterString = ls_FilterString & "((ISNULL({Payment.PayDate}) OR  {Payment.PayDate}=DATE(0,0,0)) OR ("
            ls_FilterString = ls_FilterString & "{Payment.PayDate} >= Date(" & ls_From_Year & ", " & ls_From_Mon & ", " & ls_From_Day & ") "
            ls_FilterString = ls_FilterString & "AND {Payment.PayDate} <= Date(" & ls_To_Year & ", " & ls_To_Mon & ", " & ls_To_Day & ")"
            ls_FilterString = ls_FilterString & ")))"
        Else
            ' Other date fields get a plain inclusive range with no null allowance, so records
            ' with a null date fall outside it.
            ls_FilterString = "("
            ls_FilterString = ls_FilterString & ls_FilterData & " >= Date(" & ls_From_Year & ", " & ls_From_Mon & ", " & ls_From_Day & ") "
            ls_FilterString = ls_FilterString & "AND " & ls_FilterData & " <= Date(" & ls_To_Year & ", " & ls_To_Mon & ", " & ls_To_Day & ")"
            ls_FilterString = ls_FilterString & ")"
        End If
        ' NOT is applied before the connector, giving for example " AND NOT (...)", and it negates
        ' the null allowance as well as the range.
        If li_Not Then ls_FilterString = "NOT " & ls_FilterString

        ' An empty reference compares equal to Nothing in VB, so the check returns False for it
        ' and the fragment is discarded.
        li_Rtn = ff_CheckFilterCrystalNET(ReportFile, ls_FilterData, ls_FieldName)
        If li_Rtn = True Then
            If firstfilled = -1 And (ls_FilterString <> "") Then
                ' Case True matches -1 from a checked option; Case 0 matches an unchecked one.
                Select Case li_Incl
                    Case True
                        ls_FilterString = " AND " & ls_FilterString
                    Case 0
                        ls_FilterString = " OR " & ls_FilterString
8050:
                End Select
            End If
        Else
            ls_FilterString = ""
        End If
        ff_CheckFilterStringNET = ls_FilterString
        GoTo SkipIt
Chk1:

        ls_DateCriteria = ""
        ls_FilterData = mdlReports.gf_GetReportFieldName(ls_FieldName, ls_DateCriteria)
        ' String.Compare orders the bounds as text, even for fields that turn out to be numeric.
        ' For example, From "9" and To "10" are swapped here because "10" sorts before "9"; the
        ' integer branch swaps them back.
        If String.Compare(ls_FromText, ls_ToText) > 0 Then
            Temp_3 = ls_ToText
            temp_4 = ls_FromText
            ls_FromText = Temp_3
            ls_ToText = temp_4
        End If
        ' Single quotes are doubled so the values can sit inside quoted Crystal string literals.
        ' This happens after the swap, so the ordering uses the raw text.
        ls_FromText = ls_FromText.Replace("'", "''")
        ls_ToText = ls_ToText.Replace("'", "''")

        ' ls_DateCriteria is reset just before the lookup and then tested here, so the field type
        ' comes from the gf_GetReportFieldName call.
        If ls_DateCriteria = "Boolean" Then li_BooleanField = True
        If ls_DateCriteria = "Integer" Then li_IntegerField = True
        'Build select statement
        If li_BooleanField = 0 Then
            '*****************************************************************************
            'Unlike IntegerFields - DateFields need double or single Quotes, 1/1/02, '1/1/02'
            '*****************************************************************************
            If li_IntegerField = 0 Then
                ' When both bounds are "N", nulls and empty strings are also accepted: (ISNULL(f))
                ' OR (f='') OR (f >= 'N' AND f <= 'N').
                If ls_FromText = "N" And ls_ToText = "N" Then
                    ls_FilterString = "("
                    ls_FilterString = ls_FilterString & "(ISNULL(" & ls_FilterData & ")) OR (" & ls_FilterData & "='') OR (" & ls_FilterData & " >= '" & ls_FromText & "' "
                    ls_FilterString = ls_FilterString & "AND " & ls_FilterData & " <= '" & ls_ToText & "'"
                    ls_FilterString = ls_FilterString & "))"
                Else
                    ' For employee and vendor ID fields, a bound of "CURRENT USER" in any letter
                    ' case is replaced by the session's gs_UserID.
                    If ls_FilterData.ToUpper.Contains(".EMPLOYEEID") _
                       OrElse ls_FilterData.ToUpper.Contains(".VENDORID") Then

                        If ls_FromText.ToUpper = "CURRENT USER" Then
                            ls_FromText = Session.Item("gs_UserID")
                        End If
                        If ls_ToText.ToUpper = "CURRENT USER" Then
                            ls_ToText = Session.Item("gs_UserID")
                        End If
                    End If

                    ' Plain quoted text range, compared inclusively at both ends.
                    ls_FilterString = "("
                    ls_FilterString = ls_FilterString & ls_FilterData & " >= '" & ls_FromText & "' "
                    ls_FilterString = ls_FilterString & "AND " & ls_FilterData & " <= '" & ls_ToText & "'"
                    ls_FilterString = ls_FilterString & ")"
                End If

            Else
                '*****************************************************************************
                'IntegerField
                '*****************************************************************************
                ls_FromText = Decimal.Parse(ls_FromText, NumberStyles.Number, CultureInfo.InvariantCulture).ToString(CultureInfo.InvariantCulture)
                ' Both bounds are parsed and rewritten in invariant form, so "1,250.50" becomes
                ' "1250.50" and a dot is always the decimal separator. Non-numeric text makes
                ' Decimal.Parse throw.
                ls_ToText = Decimal.Parse(ls_ToText, NumberStyles.Number, CultureInfo.InvariantCulture).ToString(CultureInfo.InvariantCulture)
                ' Numeric re-check of the order undoes the text ordering above: "10" and "9",
                ' swapped as text, come back to 9 through 10.
                If Decimal.Parse(ls_FromText, CultureInfo.InvariantCulture) > Decimal.Parse(ls_ToText, CultureInfo.InvariantCulture) Then
                    Temp_3 = ls_ToText
                    ls_ToText = ls_FromText
                    ls_FromText = Temp_3
                End If
                ' ls_FilterString is always empty at this point, so the fragment always opens with
                ' a bracket that the closing line matches.
                If ls_FilterString = "" Then ls_FilterString = ls_FilterString & "("
                ls_FilterString = ls_FilterString & ls_FilterData & " >= " & ls_FromText & " "
                ls_FilterString = ls_FilterString & "AND " & ls_FilterData & " <= " & ls_ToText & ""
                ls_FilterString = ls_FilterString & ")"

            End If
        Else
            '*****************************************************************************
            'BooleanFields
            '*****************************************************************************
            Dim tmpFrom, tmpTo As String
            ' Boolean bounds are compared as integers and written unquoted. From "1" and To "0"
            ' give (f >= 0 AND f <= 1). Non-numeric text makes CInt throw.
            If CInt(ls_FromText) <= CInt(ls_ToText) Then
                tmpFrom = ls_FromText
                tmpTo = ls_ToText
            Else
                tmpFrom = ls_ToText
                tmpTo = ls_FromText
            End If
            ls_FilterString = "("
            ls_FilterString = ls_FilterString & ls_FilterData & " >= " & CInt(tmpFrom) & " AND " & ls_FilterData & " <= " & CInt(tmpTo) & ")"

        End If

        ' Same negation and connector handling as the date path, applied to the text, integer or
        ' boolean fragment.
        If li_Not Then ls_FilterString = "NOT " & ls_FilterString

        ' A field missing from the report empties the fragment, so that row contributes nothing to
        ' the selection.
        li_Rtn = ff_CheckFilterCrystalNET(ReportFile, ls_FilterData, ls_FieldName)
        If li_Rtn = True Then
            If firstfilled = -1 And (ls_FilterString <> "") Then
                Select Case li_Incl
                    Case True
                        ls_FilterString = " AND " & ls_FilterString
                    Case 0
                        ls_FilterString = " OR " & ls_FilterString
8000:
                End Select
            End If
        Else
            ls_FilterString = ""
        End If
        ' Assigned only on this path; paths that jump to SkipIt keep the initial empty string.
        ff_CheckFilterStringNET = ls_FilterString
SkipIt:

    End Function


    ''' <summary>
    ''' Loads the report and splits "{Table.Field}" into a table alias and a field name. It finds
    ''' the table by alias, then the field by name in the English locale. On the first miss it calls
    ''' fp_VerifyCrystalDB once and repeats the lookup, returning True only when the field is found.
    ''' The loaded report is released in Finally.
    ''' </summary>
    Private Function ff_CheckFilterCrystalNET(ByRef ReportFile As String, ByRef FieldName As String, ByRef EasyName As String) As Boolean
        'FUNCTION:          ff_CheckFilterCrystalNET()
        '
        'DESCRIPTION:       When the user goes to print a report this function verifies
        '                   that the filter field actually exists on the crystal report
        '                   if they have removed or renamed it.
        '
        'PARAMETERS:        ReportFile - Location of report ie:"u:\reports\payments.rpt"
        '                   FieldName - ie: "{TransactionTable.ClientID}"
        '                   EasyName - ie: "Client ID"
        '
        'RETURNS:           False - Doesn't exist in Report
        '                   True - Exists else FALSE
        '
        'CALLED BY:         ff_CheckFilterStringNET()
        '===============================================================================
        '

        Dim crFields As CrystalDecisions.ReportAppServer.DataDefModel.Fields
        Dim lo_Tables As CrystalDecisions.ReportAppServer.DataDefModel.Tables
        Dim lo_Table As CrystalDecisions.ReportAppServer.DataDefModel.Table
        Dim lb_LoggedAlready As Boolean
        Dim lo_Report As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim lo_ReportClientDocument As CrystalDecisions.ReportAppServer.ClientDoc.ISCDReportClientDocument

        ' An empty or Nothing reference skips the lookup and returns the default False.
        If FieldName = Nothing Then GoTo SkipIt

        ' //Must be for Synced name switching
        '
        If Me.ViewState("fsSyncSoftware") <> "" AndAlso FieldName = "{." & Me.ViewState("fsSyncSoftware").ToUpper() & "_SYNCED}" Then

            ' The synced pseudo-field has an empty table part and is accepted without loading the
            ' report. The ViewState value is upper-cased, so the reference must match it in upper
            ' case.
            ff_CheckFilterCrystalNET = True
            Exit Function
        End If

        lo_Report = New CrystalDecisions.CrystalReports.Engine.ReportDocument
        Try
        ' Loading happens inside Try, so the Finally block releases the document even if loading
        ' or lookup fails.
        lo_Report.Load(ReportFile)

        lo_ReportClientDocument = lo_Report.ReportClientDocument

        Dim strTable As String = ""
        Dim strField As String = ""
        '*****************************************************************************
        'Strip Off Curly Brackets Ie: {Client.clientID}
        '*****************************************************************************

        FieldName = FieldName.Substring(1, FieldName.Length - 2)

        ' The reference must contain a dot. For example, "{Client.ClientID}" becomes
        ' "Client.ClientID", pos is 6, strTable is "Client" and strField is "ClientID". The split
        ' is at the first dot.
        Dim pos As Short = FieldName.IndexOf(".")
        strTable = FieldName.Substring(0, pos)
        strField = FieldName.Substring(pos + 1, FieldName.Length - pos - 1)

ReCheck:

        ' The tables are re-read at ReCheck, so the retry queries the collection again after
        ' fp_VerifyCrystalDB.
        lo_Tables = lo_ReportClientDocument.DatabaseController.Database.Tables

        Dim crCount As Short
        crCount = lo_Tables.FindByAlias(strTable)
        ' A missing table returns False at once without a retry; Finally still runs.
        If crCount = -1 Then Return False
        lo_Table = (lo_Tables(crCount))
        'at this point have to explicitly assign the fields collection to a fields object. unable to call the find method from DataFields
        crFields = lo_Table.DataFields
        ' Find returns the field's index, or -1 when no field with that name exists in the table.
        Dim L_len As Int16 = crFields.Find(strField, CrystalDecisions.ReportAppServer.DataDefModel.CrFieldDisplayNameTypeEnum.crFieldDisplayNameName, CrystalDecisions.ReportAppServer.DataDefModel.CeLocale.ceLocaleEnglish)
        ' lb_LoggedAlready starts False, so at most one verify-and-retry pass happens before
        ' NotFound.
        If L_len = -1 Then
            If lb_LoggedAlready Then
                GoTo NotFound
            Else
                fp_VerifyCrystalDB(lo_Report, "")
            End If
            lb_LoggedAlready = True
            GoTo ReCheck

NotFound:
            ff_CheckFilterCrystalNET = False
        Else
            ff_CheckFilterCrystalNET = True
        End If
        Finally
        ' Runs on every exit from the Try, including the early Return False.
        lo_Report.Dispose()
        lo_Report.Close()
        lo_Report = Nothing
        End Try

SkipIt:

    End Function

    ''' <summary>
    ''' Image button and link both go through fp_ViewReport, so they validate and print the same
    ''' way.
    ''' </summary>
    Protected Sub cmdViewReports_Click(ByVal sender As Object, ByVal e As ImageClickEventArgs) Handles cmdViewReports.Click

        fp_ViewReport()

    End Sub

    Protected Sub lnkViewReport_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkViewReport.Click

        fp_ViewReport()

    End Sub

    ''' <summary>
    ''' Only rows 1 and 2, and only when their check boxes are ticked, are validated here. If row 2
    ''' is checked, its dates overwrite row 1's local values, which are already validated by then.
    ''' </summary>
    Private Sub fp_ViewReport()

        Dim ls_FromText As String = ""
        Dim ls_ToText As String = ""

        If chk1.Checked = True Then
            ls_FromText = mdlGProc.gf_ConvertDateToString(ddFromDay1.SelectedValue, ddFromMonth1.SelectedValue, ddFromYear1.SelectedValue)
            ls_ToText = mdlGProc.gf_ConvertDateToString(ddToDay1.SelectedValue, ddToMonth1.SelectedValue, ddToYear1.SelectedValue)
            ' IsDate uses the current culture. Either invalid bound shows the alert and stops
            ' before printing.
            If IsDate(ls_FromText) = False Or IsDate(ls_ToText) = False Then
                ' The script block is registered under a fixed type and key, so the alert is added
                ' at most once per response.
                Page.ClientScript.RegisterClientScriptBlock(GetType(MoreReports), "Alert Message", "<script language=Javascript> alert('Please Enter Valid Date(s).');</script>")
                Exit Sub
            End If
        End If

        If chk2.Checked = True Then
            ls_FromText = mdlGProc.gf_ConvertDateToString(ddFromDay2.SelectedValue, ddFromMonth2.SelectedValue, ddFromYear2.SelectedValue)
            ls_ToText = mdlGProc.gf_ConvertDateToString(ddToDay2.SelectedValue, ddToMonth2.SelectedValue, ddToYear2.SelectedValue)
            If IsDate(ls_FromText) = False Or IsDate(ls_ToText) = False Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(MoreReports), "Alert Message", "<script language=Javascript> alert('Please Enter Valid Date(s).');</script>")
                Exit Sub
            End If
        End If
        ' Reached only when every ticked date row has valid dates.
        fp_Print("PV")
    End Sub

End Class
