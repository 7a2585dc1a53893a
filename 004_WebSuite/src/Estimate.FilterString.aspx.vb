' Turns a report selection formula that uses {Table.Field} references into a readable summary of
' its filters: one "Field: from to to" entry per condition group, joined by "^".
' fp_MakeFilterString rewrites the text in a fixed pipeline. It upper-cases and respaces the
' keywords, splits conditions on different fields into their own parenthesized groups, and blanks
' the remaining stray parentheses. It then parses each surviving group for its table, field and
' bounds, and passes names and values through fp_MakeEasyFieldName and fp_MakeEasyFieldValue. Any
' exception along the way, including empty input or a formula with no usable group, makes the
' function return String.Empty.
Imports System.Web
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports CrystalDecisions.Web
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System
Imports System.Web.UI.WebControls
Imports System.Web.UI
Imports System.Data.SqlClient
Imports System.Math
Imports Microsoft.VisualBasic
Imports Microsoft.VisualBasic.DateAndTime
Imports System.Web.Mail
Imports System.Web.HttpContext
Imports System.Net.Mail
Imports Jayrock.Json
Imports System.Web.Script.Serialization
Imports Jayrock.Json.Conversion
Imports System.Web.Security
Imports System.Web.UI.WebControls.Expressions




Partial Public Class Estimate
    Inherits System.Web.UI.Page


    ''' <summary>
    ''' Each pass rewrites Sel_Formula in place, and later passes rely on the spacing that earlier
    ''' ones produce, such as a space after "&gt;=" and "&lt;=" and " AND " between two range
    ''' bounds. Reordering the passes changes what the parsers further down find.
    ''' </summary>
    Function fp_MakeFilterString(ByVal Sel_Formula As String) As String
        Try
            Dim I, K As Integer
            Dim D_From As Date
            Dim D_To As Date
            Dim Q_TableNames() As String
            Dim Q_FieldNames() As String
            Dim DeptFilter() As String
            Dim DeptFilter1() As String
            Dim DeptFilter2() As String
            Dim DeptFilter3() As String
            Dim EasyKey As String
            Dim FirstKey As String
            Dim SecKey As String

            I = 0 : K = 0

            ' A Nothing argument compares equal to "" in Visual Basic, so it skips this block and
            ' then throws at the first Replace, which also ends in the Catch.
            If Sel_Formula <> "" Then
                Sel_Formula = Sel_Formula.Trim()
                ' The group extraction below treats a leading "(" as the start of the first group,
                ' so the text is wrapped when it does not already begin with one.
                If Not Sel_Formula.StartsWith("(") Then Sel_Formula = "(" & Sel_Formula & ")"
            End If

            ' Quotes around text values are dropped, so 'ABC' is later read as ABC.
            Sel_Formula = Sel_Formula.Replace("'", "")
            ' Replace is case-sensitive, so only the listed spellings are normalized, and the
            ' split and parse steps below search only for the upper-case forms.
            Sel_Formula = Sel_Formula.Replace(" and ", " AND ")
            Sel_Formula = Sel_Formula.Replace(" And ", " AND ")
            Sel_Formula = Sel_Formula.Replace(")and ", ") AND ")
            Sel_Formula = Sel_Formula.Replace(")And ", ") AND ")
            Sel_Formula = Sel_Formula.Replace(" or ", " OR ")
            Sel_Formula = Sel_Formula.Replace(" Or ", " OR ")
            Sel_Formula = Sel_Formula.Replace(")or ", ") OR ")
            Sel_Formula = Sel_Formula.Replace(")Or ", ") OR ")
            Sel_Formula = Sel_Formula.Replace(" in ", " IN ")
            Sel_Formula = Sel_Formula.Replace(" In ", " IN ")
            Sel_Formula = Sel_Formula.Replace(")in ", " IN ")
            Sel_Formula = Sel_Formula.Replace(")In ", " IN ")
            Sel_Formula = Sel_Formula.Replace("}in ", "} IN ")
            Sel_Formula = Sel_Formula.Replace(" date ", " DATE ")
            Sel_Formula = Sel_Formula.Replace(" Date ", " DATE ")
            ' The parenthesis pass further down turns this call's own parentheses into spaces,
            ' which leaves the date text right after " DATE ".
            Sel_Formula = Sel_Formula.Replace("Date(", " DATE(")
            Sel_Formula = Sel_Formula.Replace(" to ", " TO ")
            Sel_Formula = Sel_Formula.Replace(" To ", " TO ")
            Sel_Formula = Sel_Formula.Replace(")to ", ") AND ")
            Sel_Formula = Sel_Formula.Replace(")To ", ") AND ")

            ' These collapse the doubled spaces left by the keyword replacements, so the AND split
            ' below can match " AND " exactly.
            Sel_Formula = Sel_Formula.Replace("   AND  ", " AND ")
            Sel_Formula = Sel_Formula.Replace("  AND ", " AND ")
            Sel_Formula = Sel_Formula.Replace("  AND  ", " AND ")
            Sel_Formula = Sel_Formula.Replace("  AND ", " AND ")
            Sel_Formula = Sel_Formula.Replace(" AND  ", " AND ")
            Sel_Formula = Sel_Formula.Replace(")AND ", ") AND ")
            ' A range on one field stays in one group, because both sides of its AND name the same
            ' {Table.Field}. An AND between different fields becomes " ) AND (", giving each field
            ' its own group: ({A.X} = 1 AND {B.Y} = 2) becomes ({A.X} = 1 ) AND ({B.Y} = 2).
            If Sel_Formula.Contains(" AND ") Then
                ' The For limit is evaluated once, so it stays at the length before any insertion,
                ' while each split shifts the later text three characters to the right.
                For I = 0 To (Sel_Formula.Length - 1)
                    If I + 7 <= Sel_Formula.Length - 1 Then
                        If Sel_Formula.Substring(I + 1, 5) = " AND " Then
                            If Sel_Formula.Substring(I, 7) <> ") AND (" Then
                                K = I
                                ' This scans back to the nearest "{" to get the field left of the
                                ' AND. If there is none, K goes below zero, Substring throws and
                                ' the function returns String.Empty.
                                Do
                                    If Sel_Formula.Substring(K, 1) = "{" Then
                                        FirstKey = Sel_Formula.Substring(K, Sel_Formula.IndexOf("}", K) - Sel_Formula.IndexOf("{", K) + 1)
                                        Exit Do
                                    End If
                                    K = K - 1
                                Loop
                                K = I
                                ' This scans forward to the first field after the AND. If there is
                                ' none, Substring runs past the end and the same Catch applies.
                                Do
                                    If Sel_Formula.Substring(K, 1) = "{" Then
                                        SecKey = Sel_Formula.Substring(K, Sel_Formula.IndexOf("}", K) - Sel_Formula.IndexOf("{", K) + 1)
                                        Exit Do
                                    End If
                                    K = K + 1
                                Loop

                                If FirstKey <> SecKey Then
                                    ' " AND " is five characters and " ) AND (" is eight, so the
                                    ' group bounds sit right around the keyword.
                                    Sel_Formula = Sel_Formula.Remove(I + 1, 5)
                                    Sel_Formula = Sel_Formula.Insert(I + 1, " ) AND (")
                                End If
                            End If
                        End If
                    End If
                Next I
            End If

            FirstKey = "" : SecKey = "" : I = 0 : K = 0
            ' Unlike AND, every OR is split whatever its fields, so alternatives on one field
            ' become separate groups and separate output entries.
            If Sel_Formula.Contains(" OR ") Then
                For I = 0 To (Sel_Formula.Length - 1)
                    If I + 6 <= Sel_Formula.Length - 1 Then
                        If Sel_Formula.Substring(I + 1, 4) = " OR " Then
                            If Sel_Formula.Substring(I, 6) <> ") OR (" Then
                                Sel_Formula = Sel_Formula.Remove(I + 1, 4)
                                Sel_Formula = Sel_Formula.Insert(I + 1, " ) OR (")
                            End If
                        End If
                    End If
                Next I
            End If

            ' After this pass, "(" survives only at index 0 or after a space. ")" survives only
            ' before " AND (" or " OR (", or within the last six characters. Every other
            ' parenthesis becomes a space, so the length never changes and the remaining pairs
            ' mark the group bounds.
            For I = 0 To (Sel_Formula.Length - 1)
                If Sel_Formula.Substring(I, 1) = "(" And I <> 0 Then
                    If Sel_Formula.Substring(I - 1, 1) <> " " Then
                        Sel_Formula = Sel_Formula.Remove(I, 1)
                        Sel_Formula = Sel_Formula.Insert(I, " ")
                    End If
                End If
                If Sel_Formula.Substring(I, 1) = ")" And I <> Sel_Formula.Length - 1 Then
                    If I + 6 <= Sel_Formula.Length - 1 Then
                        If Sel_Formula.Substring(I + 1, 5) <> " AND " And Sel_Formula.Substring(I + 1, 4) <> " OR " Then
                            Sel_Formula = Sel_Formula.Remove(I, 1)
                            Sel_Formula = Sel_Formula.Insert(I, " ")
                        ElseIf Sel_Formula.Substring(I + 1, 6) = " AND {" Or Sel_Formula.Substring(I + 1, 5) = " OR {" Then
                            Sel_Formula = Sel_Formula.Remove(I, 1)
                            Sel_Formula = Sel_Formula.Insert(I, " ")
                        End If
                    End If
                End If
            Next I

            ' Splitting and blanking leave runs of spaces around the keywords and operators; these
            ' collapse them so the later IndexOf searches match single-spaced forms.
            Sel_Formula = Sel_Formula.Replace("   AND  ", " AND ")
            Sel_Formula = Sel_Formula.Replace("  AND  ", " AND ")
            Sel_Formula = Sel_Formula.Replace("  AND ", " AND ")
            Sel_Formula = Sel_Formula.Replace(" AND  ", " AND ")
            Sel_Formula = Sel_Formula.Replace("   OR  ", " OR ")
            Sel_Formula = Sel_Formula.Replace("  OR  ", " OR ")
            Sel_Formula = Sel_Formula.Replace("  OR ", " OR ")
            Sel_Formula = Sel_Formula.Replace(" OR  ", " OR ")
            Sel_Formula = Sel_Formula.Replace("   IN  ", " IN ")
            Sel_Formula = Sel_Formula.Replace("  IN  ", " IN ")
            Sel_Formula = Sel_Formula.Replace("  IN ", " IN ")
            Sel_Formula = Sel_Formula.Replace(" IN  ", " IN ")
            Sel_Formula = Sel_Formula.Replace("}IN ", "} IN ")
            Sel_Formula = Sel_Formula.Replace("   DATE ", " DATE ")
            Sel_Formula = Sel_Formula.Replace("  DATE  ", " DATE ")
            Sel_Formula = Sel_Formula.Replace("  DATE ", " DATE ")
            Sel_Formula = Sel_Formula.Replace(" DATE  ", " DATE ")
            Sel_Formula = Sel_Formula.Replace("   TO ", " TO ")
            Sel_Formula = Sel_Formula.Replace("  TO  ", " TO ")
            Sel_Formula = Sel_Formula.Replace("  TO ", " TO ")
            Sel_Formula = Sel_Formula.Replace(" TO  ", " TO ")
            Sel_Formula = Sel_Formula.Replace("   >= ", " >= ")
            Sel_Formula = Sel_Formula.Replace("  >=  ", " >= ")
            Sel_Formula = Sel_Formula.Replace("  >= ", " >= ")
            Sel_Formula = Sel_Formula.Replace(" >=  ", " >= ")
            Sel_Formula = Sel_Formula.Replace("   >= ", " >= ")
            Sel_Formula = Sel_Formula.Replace("  >=  ", " >= ")
            Sel_Formula = Sel_Formula.Replace("  >= ", " >= ")
            Sel_Formula = Sel_Formula.Replace(" >=  ", " >= ")
            Sel_Formula = Sel_Formula.Replace("   <= ", " <= ")
            Sel_Formula = Sel_Formula.Replace("  <=  ", " <= ")
            Sel_Formula = Sel_Formula.Replace("  <= ", " <= ")
            Sel_Formula = Sel_Formula.Replace(" <=  ", " <= ")


            ' This adds a space on each side of ">=" and "<=" where one is missing, because the
            ' parsers skip the operator plus one space (offset 3); {T.F}>=5 becomes {T.F} >= 5.
            K = 0
            Do While K < Sel_Formula.Length - 1
                If Sel_Formula.Substring(K, 2) = ">=" Or Sel_Formula.Substring(K, 2) = "<=" Then
                    ' K is at least 1 here, because the text starts with "(".
                    If Sel_Formula.Substring(K - 1, 1) <> " " Then
                        Sel_Formula = Sel_Formula.Insert(K, " ")
                        ' This steps past the inserted space so that K points at the operator
                        ' again.
                        K = K + 1
                    End If
                    If Sel_Formula.Substring(K + 2, 1) <> " " Then
                        Sel_Formula = Sel_Formula.Insert(K + 2, " ")
                    End If
                End If
                K = K + 1
            Loop

            ' Each "(" opens a group that runs to the next ")". Groups that use formula fields
            ' ({@), <>, ISNULL or LIKE, or that reference the three listed ID fields, are dropped.
            ' The array shrinks back by one, or is reset to Nothing when this was its only entry,
            ' and K is not advanced, so the next kept group takes that slot.
            K = 0
            For I = 0 To (Sel_Formula.Length - 1)
                If Sel_Formula.Substring(I, 1) = "(" Then
                    ReDim Preserve DeptFilter(K)
                    DeptFilter(K) = Sel_Formula.Substring(I + 1, Sel_Formula.IndexOf(")", I) - 1 - I)
                    If DeptFilter(K).Contains("{@") Or DeptFilter(K).Contains("<>") Or DeptFilter(K).ToUpper.Contains("ISNULL") _
                        Or DeptFilter(K).ToUpper.Contains(" LIKE ") Or DeptFilter(K).ToUpper.Contains("PAYMENT.PAYID") Or DeptFilter(K).ToUpper.Contains("TRANSACTIONTABLE.TRANSACTIONID") _
                        Or DeptFilter(K).ToUpper.Contains("VENDORBILL.VENDORBILLID") Then
                        If K <> 0 Then
                            ReDim Preserve DeptFilter(K - 1)
                        Else
                            DeptFilter = Nothing
                        End If
                    Else
                        K = K + 1
                    End If
                End If
            Next

            I = 0
            K = 0
            For I = 0 To (DeptFilter.Length - 1)
                ReDim Preserve DeptFilter3(K)
                ReDim Preserve Q_TableNames(K)
                ReDim Preserve Q_FieldNames(K)
                ReDim Preserve DeptFilter1(K)
                ReDim Preserve DeptFilter2(K)
                ' Three spaces are what the entry shows when a bound is not found.
                DeptFilter1(K) = "   "
                DeptFilter2(K) = "   "
                ' Only the first {Table.Field} in a group is read: the table is the text between
                ' "{" and ".", and the field is the text between "." and "}".
                Q_TableNames(K) = DeptFilter(I).Substring((DeptFilter(I).IndexOf("{") + 1), (DeptFilter(I).IndexOf(".") - DeptFilter(I).IndexOf("{") - 1))
                Q_FieldNames(K) = (DeptFilter(I).Substring(DeptFilter(I).IndexOf(".") + 1, DeptFilter(I).IndexOf("}") - DeptFilter(I).IndexOf(".") - 1))
                ' {Job.Amount} >= 100 AND {Job.Amount} <= 500 gives a from value of 100, the text
                ' between ">= " and " AND ", and a to value of 500, the text after "<= ".
                If DeptFilter(I).Contains(">=") Then
                    ' D_From and D_To live for the whole function, so a bound absent from this
                    ' group keeps the date parsed for an earlier group, or the default Date for
                    ' the first one.
                    If DeptFilter(I).Contains(" DATE ") Then
                        If DeptFilter(I).IndexOf(" AND ") - DeptFilter(I).IndexOf(" DATE ") - 6 > 0 Then
                            D_From = CDate(DeptFilter(I).Substring(DeptFilter(I).IndexOf(" DATE ") + 6, DeptFilter(I).IndexOf(" AND ") - DeptFilter(I).IndexOf(" DATE ") - 6))
                        End If
                        If DeptFilter(I).IndexOf(" <= DATE ") >= 0 AndAlso DeptFilter(I).Length - DeptFilter(I).IndexOf(" <= DATE ") - 9 <> 0 Then
                            D_To = CDate(DeptFilter(I).Substring(DeptFilter(I).IndexOf(" <= DATE ") + 9, DeptFilter(I).Length - DeptFilter(I).IndexOf(" <= DATE ") - 9))
                        End If
                        DeptFilter1(K) = CStr(D_From)
                        DeptFilter2(K) = CStr(D_To)
                    Else
                        If DeptFilter(I).IndexOf(" AND ") - DeptFilter(I).IndexOf(">=") - 3 > 0 Then
                            DeptFilter1(K) = DeptFilter(I).Substring(DeptFilter(I).IndexOf(">=") + 3, DeptFilter(I).IndexOf(" AND ") - DeptFilter(I).IndexOf(">=") - 3)
                        ElseIf DeptFilter(I).IndexOf(" AND ") < 0 AndAlso DeptFilter(I).Length - DeptFilter(I).IndexOf(">=") - 3 > 0 Then
                            DeptFilter1(K) = DeptFilter(I).Substring(DeptFilter(I).IndexOf(">=") + 3)
                        End If
                        If DeptFilter(I).IndexOf("<=") >= 0 AndAlso DeptFilter(I).Length - DeptFilter(I).IndexOf("<=") - 3 > 0 Then
                            DeptFilter2(K) = DeptFilter(I).Substring(DeptFilter(I).IndexOf("<=") + 3, DeptFilter(I).Length - DeptFilter(I).IndexOf("<=") - 3)
                        End If
                    End If
                ElseIf DeptFilter(I).Contains("<") Then
                    ' A group with "<" but no ">=" has only an upper bound. For dates, the lower
                    ' bound is fixed at 1 January 1900.
                    If DeptFilter(I).Contains(" DATE ") Then
                        If DeptFilter(I).Length - DeptFilter(I).IndexOf(" DATE ") - 6 > 0 Then
                            D_From = New Date(1900, 1, 1)
                            D_To = CDate(DeptFilter(I).Substring(DeptFilter(I).IndexOf(" DATE ") + 6, DeptFilter(I).Length - DeptFilter(I).IndexOf(" DATE ") - 6))
                        End If
                        DeptFilter1(K) = CStr(D_From)
                        DeptFilter2(K) = CStr(D_To)
                    Else
                        ' "<=" plus a space is 3 characters, a lone "<" plus a space is 2.
                        Dim li_Op As Integer = If(DeptFilter(I).Contains("<="), 3, 2)
                        If DeptFilter(I).Length - DeptFilter(I).IndexOf("<") - li_Op > 0 Then
                            ' For a non-date bound with only an upper limit, the from value shows
                            ' " --- ".
                            DeptFilter1(K) = " --- "
                            DeptFilter2(K) = DeptFilter(I).Substring(DeptFilter(I).IndexOf("<") + li_Op, DeptFilter(I).Length - DeptFilter(I).IndexOf("<") - li_Op)
                        End If
                    End If
                ElseIf DeptFilter(I).Contains("=") Then
                    ' Because K equals I, this writes the slot that the next line reads, so both
                    ' replacements apply. {T.F} = 5 becomes {T.F}=5, and 5 is used as both the
                    ' from and the to value.
                    DeptFilter(K) = DeptFilter(I).Replace("= ", "=")
                    DeptFilter(K) = DeptFilter(I).Replace(" =", "=")
                    If DeptFilter(I).Length - DeptFilter(I).IndexOf("=") - 1 > 0 Then
                        DeptFilter1(K) = DeptFilter(I).Substring(DeptFilter(I).IndexOf("=") + 1, DeptFilter(I).Length - DeptFilter(I).IndexOf("=") - 1)
                        DeptFilter2(K) = DeptFilter1(K)
                    End If
                ElseIf DeptFilter(I).Contains(" IN ") Then
                    ' For "IN DATE a TO DATE b", a is read between " DATE " and " TO ", and b is
                    ' read after " TO DATE ".
                    If DeptFilter(I).Contains(" IN DATE ") Then
                        If DeptFilter(I).IndexOf(" TO ") - DeptFilter(I).IndexOf(" DATE ") - 6 > 0 Then
                            D_From = CDate(DeptFilter(I).Substring(DeptFilter(I).IndexOf(" DATE ") + 6, DeptFilter(I).IndexOf(" TO ") - DeptFilter(I).IndexOf(" DATE ") - 6))
                        End If
                        If DeptFilter(I).Length - DeptFilter(I).IndexOf(" TO DATE ") - 9 > 0 Then
                            D_To = CDate(DeptFilter(I).Substring(DeptFilter(I).IndexOf(" TO DATE ") + 9, DeptFilter(I).Length - DeptFilter(I).IndexOf(" TO DATE ") - 9))
                        End If
                        DeptFilter1(K) = CStr(D_From)
                        DeptFilter2(K) = CStr(D_To)
                    Else
                        ' Without dates, the from value is the text between " IN " and " TO ", or
                        ' everything after " IN " when there is no TO. The to value is the text
                        ' after " TO ".
                        If DeptFilter(I).IndexOf(" TO ") - DeptFilter(I).IndexOf(" IN ") - 4 > 0 Then
                            DeptFilter1(K) = DeptFilter(I).Substring(DeptFilter(I).IndexOf(" IN ") + 4, DeptFilter(I).IndexOf(" TO ") - DeptFilter(I).IndexOf(" IN ") - 4)
                        ElseIf DeptFilter(I).IndexOf(" TO ") < 0 AndAlso DeptFilter(I).Length - DeptFilter(I).IndexOf(" IN ") - 4 > 0 Then
                            DeptFilter1(K) = DeptFilter(I).Substring(DeptFilter(I).IndexOf(" IN ") + 4)
                        End If
                        If DeptFilter(I).IndexOf(" TO ") >= 0 AndAlso DeptFilter(I).Length - DeptFilter(I).IndexOf(" TO ") - 4 > 0 Then
                            DeptFilter2(K) = DeptFilter(I).Substring(DeptFilter(I).IndexOf(" TO ") + 4, DeptFilter(I).Length - DeptFilter(I).IndexOf(" TO ") - 4)
                        End If
                    End If
                End If
                ' The values are converted with the raw field name before Q_FieldNames is
                ' overwritten with the display name below, so these two calls must stay first.
                DeptFilter1(K) = fp_MakeEasyFieldValue(Q_FieldNames(I), DeptFilter1(K))
                DeptFilter2(K) = fp_MakeEasyFieldValue(Q_FieldNames(I), DeptFilter2(K))
                Q_FieldNames(K) = fp_MakeEasyFieldName(Q_FieldNames(I), Q_TableNames(I))
                If Q_FieldNames(K).Length > 14 Then
                    DeptFilter3(K) = Q_FieldNames(K) & ": " & vbTab & DeptFilter1(K) & "  to  " & DeptFilter2(K)
                Else
                    DeptFilter3(K) = Q_FieldNames(K) & ": " & vbTab & vbTab & DeptFilter1(K) & "  to  " & DeptFilter2(K)
                End If
                Q_FieldNames(K) &= ": "
                ' The entry reads name, colon, three spaces, from value, "  to  ", to value. An
                ' example is "Amount:    100  to  500" when the helpers return the name and values
                ' unchanged.
                DeptFilter3(K) = Q_FieldNames(K) & "   " & DeptFilter1(K) & "  to  " & DeptFilter2(K)
                K += 1
            Next I

            I = 0
            ' Entries are joined with "^" and no trailing separator. EasyKey starts as Nothing,
            ' which concatenation treats as an empty string.
            For I = 0 To (DeptFilter3.Length - 1)
                If I <> DeptFilter3.Length - 1 Then
                    EasyKey = EasyKey & DeptFilter3(I) & "^"
                Else
                    EasyKey = EasyKey & DeptFilter3(I)
                End If
            Next I

            Return EasyKey

        Catch ex As Exception
            ' Every failure, including the index errors, null references and failed CDate
            ' conversions above, collapses to String.Empty rather than a partial summary.
            fp_MakeFilterString = String.Empty
        End Try
    End Function


End Class
