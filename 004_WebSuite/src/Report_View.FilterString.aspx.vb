' Turns a Crystal Reports record-selection formula into a short readable summary of its filters,
' one entry per field condition, joined with "^". fp_MakeFilterString works on the formula text in
' stages. It upper-cases and respaces keywords, puts each field's condition in its own parentheses
' and blanks call parentheses. It then cuts out each parenthesized part and reads the table, the
' field and the bound values at fixed offsets after the operators. Each stage relies on the
' spacing the one before produced, so the order of the Replace calls and loops matters.
#Region "Namespace"

Imports CrystalDecisions.Web
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Web
Imports System.Web.UI.WebControls
Imports System.Web.UI
Imports System.Web.UI.WebControls.WebControl
Imports System.Web.HttpContext
Imports System
Imports System.Data.SqlClient
Imports System.Drawing
Imports System.Data.SqlTypes
Imports System.Web.UI.Page
Imports CrystalDecisions.Shared

#End Region

Partial Public Class Report_View
    Inherits System.Web.UI.Page

#Region "Function fp_MakeFilterString"

    ''' <summary>
    ''' Returns entries of the form "Name:   From  to  To" joined with "^", or String.Empty when the
    ''' formula is Nothing, when no part is kept, or when any step throws. Example: "{T.A} &gt;= 5
    ''' AND {T.A} &lt;= 9 AND {T.B} = x" yields two entries: T.A with bounds 5 and 9, and T.B with x
    ''' as both bounds, before the name and value conversions further down.
    ''' </summary>
    Public Function fp_MakeFilterString(ByVal Sel_Formula As String) As String
        Try
            Dim Formula_Parts() As String
            Dim Field_Value() As String
            Dim Filter_Param() As String
            Dim Field_Name() As String
            Dim FromVal() As String
            Dim ToVal() As String
            Dim sFilter As String
            Dim y As Integer = 0
            Dim x As Integer = 0
            Dim sCFilter1 As String = ""
            Dim DT_FromDate1 As Date
            Dim DT_ToDate1 As Date
            Dim sCFilter2 As String = ""

            ' Moving NOT inside the parenthesis keeps the group starting with "(" so the part
            ' splitter below catches it, and lets the "NOT {" check near the end mark the entry as
            ' negated.
            Sel_Formula = Sel_Formula.Replace("NOT ({", "(NOT {")

            ' A non-empty formula gets one outer pair of parentheses so that even a single
            ' condition forms a part; a Nothing formula has already thrown on the Replace above
            ' and ends in the Catch.
            If (Sel_Formula <> "") Then
                Sel_Formula = Sel_Formula.Trim
                If Not (Sel_Formula.StartsWith("(")) Then Sel_Formula = "(" + Sel_Formula + ")"
            End If
            ' Quotes are stripped so string constants come out as bare values in the summary.
            Sel_Formula = Sel_Formula.Replace("'", "")

            ' Only the listed spellings are upper-cased, and every later Contains and IndexOf
            ' looks for the upper-case tokens with single spaces around them, so another spelling
            ' such as "aNd" is not recognized.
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
            Sel_Formula = Sel_Formula.Replace("Date(", " DATE(")
            Sel_Formula = Sel_Formula.Replace(" to ", " TO ")
            Sel_Formula = Sel_Formula.Replace(" To ", " TO ")
            Sel_Formula = Sel_Formula.Replace(")to ", ") AND ")
            Sel_Formula = Sel_Formula.Replace(")To ", ") AND ")
            Sel_Formula = Sel_Formula.Replace("   AND  ", " AND ")
            Sel_Formula = Sel_Formula.Replace("  AND ", " AND ")
            Sel_Formula = Sel_Formula.Replace("  AND  ", " AND ")
            Sel_Formula = Sel_Formula.Replace("  AND ", " AND ")
            Sel_Formula = Sel_Formula.Replace(" AND  ", " AND ")
            Sel_Formula = Sel_Formula.Replace(")AND ", ") AND ")

            ' For each " AND " not already written as ") AND (", this compares the field named
            ' before it with the next field after it. When they differ, the operator becomes " )
            ' AND (", giving each field its own group. An AND joining two bounds of one field
            ' stays inside one group. In the example above only the second AND is rewritten.
            If (Sel_Formula.Contains(" AND ")) Then
                For x = 0 To Sel_Formula.Length - 1
                    ' The guard keeps the seven-character Substring inside the string; x points at
                    ' the character just before the operator's leading space.
                    If (x + 7 <= Sel_Formula.Length - 1) Then
                        If (Sel_Formula.Substring(x + 1, 5) = " AND ") Then
                            If (Sel_Formula.Substring(x, 7) <> ") AND (") Then
                                Dim Cfilter1_Pos As Integer
                                Dim Cfilter2_Pos As Integer
                                Cfilter1_Pos = x
                                ' Walks left from x to the nearest "{" and takes the whole
                                ' "{table.field}" reference; with no "{" to the left, Substring
                                ' gets a negative index and the Catch returns String.Empty.
                                While True
                                    If (Sel_Formula.Substring(Cfilter1_Pos, 1) = "{") Then
                                        sCFilter1 = Sel_Formula.Substring(Cfilter1_Pos, (Sel_Formula.IndexOf("}", Cfilter1_Pos)) - (Sel_Formula.IndexOf("{", Cfilter1_Pos)) + 1)
                                        Exit While
                                    Else
                                        Cfilter1_Pos = Cfilter1_Pos - 1
                                    End If
                                End While

                                Cfilter2_Pos = x
                                ' Walks right from x to the next "{", the field the AND leads
                                ' into; running past the end throws and also lands in the Catch.
                                While True
                                    If (Sel_Formula.Substring(Cfilter2_Pos, 1) = "{") Then
                                        sCFilter2 = Sel_Formula.Substring(Cfilter2_Pos, (Sel_Formula.IndexOf("}", Cfilter2_Pos)) - (Sel_Formula.IndexOf("{", Cfilter2_Pos)) + 1)
                                        Exit While
                                    Else
                                        Cfilter2_Pos += 1
                                    End If
                                End While
                                ' Replacing five characters with eight shifts the rest of the
                                ' string right by three, while the For loop's end value was fixed
                                ' when the loop began.
                                If (sCFilter1 <> sCFilter2) Then
                                    Sel_Formula = Sel_Formula.Remove(x + 1, 5)
                                    Sel_Formula = Sel_Formula.Insert(x + 1, " ) AND (")
                                End If
                            End If
                        End If
                    End If
                Next
            End If

            sCFilter1 = ""
            sCFilter2 = ""

            x = 0
            y = 0

            ' Every OR between two conditions gets its own group whatever the fields, since OR
            ' never forms a range; ") OR (" is left as it is so an already grouped formula is not
            ' split again.
            If (Sel_Formula.Contains(" OR ")) Then
                For x = 0 To Sel_Formula.Length - 1
                    If (x + 6 <= Sel_Formula.Length - 1) Then

                        If (Sel_Formula.Substring(x + 1, 4) = " OR ") Then
                            If (Sel_Formula.Substring(x, 6) <> ") OR (") Then
                                Sel_Formula = Sel_Formula.Remove(x + 1, 4)
                                Sel_Formula = Sel_Formula.Insert(x + 1, " ) OR (")
                            End If
                        End If
                    End If
                Next
            End If

            ' Each "(" not at position 0 and not preceded by a space, such as the one in " DATE(",
            ' becomes a space. Swapping one character for one keeps the length fixed, so the loop
            ' bound stays valid.
            For x = 0 To Sel_Formula.Length - 1
                If (Sel_Formula.Substring(x, 1) = "(" And x <> 0) Then
                    If (Sel_Formula.Substring(x - 1, 1) <> " ") Then
                        Sel_Formula = Sel_Formula.Remove(x, 1)
                        Sel_Formula = Sel_Formula.Insert(x, " ")
                    End If
                End If

                ' A ")" with at least six characters after it becomes a space unless " AND " or "
                ' OR " follows it. It is kept only when that operator is not followed by a "{"
                ' field reference, so only group brackets survive.
                If (Sel_Formula.Substring(x, 1) = ")" And x <> Sel_Formula.Length - 1) Then
                    If (x + 6 <= Sel_Formula.Length - 1) Then
                        If (Sel_Formula.Substring(x + 1, 5) <> " AND " And Sel_Formula.Substring(x + 1, 4) <> " OR ") Then
                            Sel_Formula = Sel_Formula.Remove(x, 1)
                            Sel_Formula = Sel_Formula.Insert(x, " ")
                        ElseIf (Sel_Formula.Substring(x + 1, 6) = " AND {" Or Sel_Formula.Substring(x + 1, 5) = " OR {") Then
                            Sel_Formula = Sel_Formula.Remove(x, 1)
                            Sel_Formula = Sel_Formula.Insert(x, " ")
                        End If
                    End If
                End If
            Next

            ' Collapses the doubled spaces the substitutions above leave around keywords and
            ' comparison operators. The value extraction below reads at fixed offsets, such as
            ' ">=" plus 3 and " DATE " plus 6.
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


            ' Gives ">=" and "<=" a space on each side, again for the fixed offsets below; after
            ' inserting the leading space, x is advanced so it still points at the operator.
            x = 0
            While (x < Sel_Formula.Length - 1)
                If Sel_Formula.Substring(x, 2) = ">=" Or Sel_Formula.Substring(x, 2) = "<=" Then
                    If (Sel_Formula.Substring(x - 1, 1)) <> " " Then
                        Sel_Formula = Sel_Formula.Insert(x, " ")
                        x = x + 1
                    End If
                    If (Sel_Formula.Substring((x + 2), 1)) <> " " Then Sel_Formula = Sel_Formula.Insert((x + 2), " ")
                End If
                x = x + 1
            End While
            x = 0

            ' Cuts the text from each "(" to the first ")" after it into Formula_Parts. x counts
            ' kept parts, and a dropped part leaves x unchanged, so the next part overwrites its
            ' slot.
            For y = 0 To Sel_Formula.Length - 1
                If Sel_Formula.Substring(y, 1) = "(" Then
                    ReDim Preserve Formula_Parts(x)
                    ' The length is IndexOf(")") - 1 - y, the text strictly between the brackets;
                    ' with no ")" after y the length is negative and the Catch returns
                    ' String.Empty.
                    Formula_Parts(x) = Sel_Formula.Substring(y + 1, ((Sel_Formula.IndexOf(")", y) - 1) - y))
                    ' Parts with formula fields, not-equal tests, null checks, LIKE patterns or
                    ' the three named ID fields are not summarized. The array shrinks back to the
                    ' kept parts, or becomes Nothing if none were kept yet.
                    If Formula_Parts(x).Contains("{@") Or Formula_Parts(x).Contains("<>") Or Formula_Parts(x).ToUpper.Contains("ISNULL") _
                       Or Formula_Parts(x).ToUpper.Contains(" LIKE ") Or Formula_Parts(x).ToUpper.Contains("PAYMENT.PAYID") _
                        Or Formula_Parts(x).ToUpper.Contains("TRANSACTIONTABLE.TRANSACTIONID") Or Formula_Parts(x).ToUpper.Contains("VENDORBILL.VENDORBILLID") Then
                        If x <> 0 Then
                            ReDim Preserve Formula_Parts(x - 1)
                        Else
                            Formula_Parts = Nothing
                        End If
                    Else
                        x = x + 1
                    End If
                End If
            Next
            y = 0
            x = 0

            ' Builds one entry per kept part. x rises on every pass, so x equals y throughout and
            ' mixed uses of the two indexes address the same slot. With no kept part,
            ' Formula_Parts is Nothing, reading Length throws, and the method returns
            ' String.Empty.
            For y = 0 To Formula_Parts.Length - 1
                ReDim Preserve Field_Value(x)
                ReDim Preserve Filter_Param(x)
                ReDim Preserve Field_Name(x)
                ReDim Preserve FromVal(x)
                ReDim Preserve ToVal(x)
                ' A bound the part does not state is shown as three spaces.
                FromVal(x) = "   "
                ToVal(x) = "   "
                ' The table is the text between "{" and the first ".", the field the text between
                ' that "." and "}"; "{T.A} >= 5" gives "T" and "A".
                Filter_Param(x) = Formula_Parts(y).Substring(Formula_Parts(y).IndexOf("{") + 1, (Formula_Parts(y).IndexOf(".") - Formula_Parts(y).IndexOf("{")) - 1)
                Field_Name(x) = Formula_Parts(y).Substring(Formula_Parts(y).IndexOf(".") + 1, (Formula_Parts(y).IndexOf("}") - Formula_Parts(y).IndexOf(".")) - 1)

                If Formula_Parts(y).Contains(">=") Then
                    ' The from date is the text after " DATE " up to " AND ", and the to date is
                    ' the text after " <= DATE " to the end. Each converts to Date implicitly, and
                    ' text that does not convert throws into the Catch.
                    If Formula_Parts(y).Contains(" DATE ") Then
                        If ((Formula_Parts(y).IndexOf(" AND ") - Formula_Parts(y).IndexOf(" DATE ") - 6) > 0) Then
                            Dim DT_FromDate As Date = Formula_Parts(y).Substring(Formula_Parts(y).IndexOf(" DATE ") + 6, ((Formula_Parts(y).IndexOf(" AND ") - Formula_Parts(y).IndexOf(" DATE ") - 6)))
                            DT_FromDate1 = DT_FromDate
                        End If
                        If Formula_Parts(y).Contains(" <= DATE ") AndAlso (Formula_Parts(y).Length - Formula_Parts(y).IndexOf(" <= DATE ") - 9) <> 0 Then
                            Dim DT_ToDate As Date = Formula_Parts(y).Substring(Formula_Parts(y).IndexOf(" <= DATE ") + 9, ((Formula_Parts(y).Length - Formula_Parts(y).IndexOf(" <= DATE ") - 9)))
                            DT_ToDate1 = DT_ToDate
                        End If
                        ' DT_FromDate1 and DT_ToDate1 live outside the loop, so a bound this part
                        ' lacks keeps the date an earlier part set, or Date's default value if
                        ' none did.
                        FromVal(x) = DT_FromDate1
                        ToVal(x) = DT_ToDate1
                    Else
                        ' For "{T.A} >= 5 AND {T.A} <= 9", ">=" is at 6 and " AND " at 10, so
                        ' FromVal takes 10 - 6 - 3 = 1 character from index 9, giving "5". "<=" is
                        ' at 21, so ToVal takes the rest from 24, giving "9".
                        If (Formula_Parts(y).IndexOf(" AND ") - Formula_Parts(y).IndexOf(">=") - 3) > 0 Then FromVal(x) = Formula_Parts(y).Substring(Formula_Parts(y).IndexOf(">=") + 3, (Formula_Parts(y).IndexOf(" AND ") - Formula_Parts(y).IndexOf(">=") - 3))
                        ' Without AND, the part is a one-sided ">=" test and FromVal is everything
                        ' after the operator and its space.
                        If Not Formula_Parts(y).Contains(" AND ") AndAlso (Formula_Parts(y).Length - Formula_Parts(y).IndexOf(">=") - 3) > 0 Then FromVal(x) = Formula_Parts(y).Substring(Formula_Parts(y).IndexOf(">=") + 3)
                        If Formula_Parts(y).Contains("<=") AndAlso (Formula_Parts(y).Length - Formula_Parts(y).IndexOf("<=") - 3) > 0 Then ToVal(x) = Formula_Parts(y).Substring(Formula_Parts(y).IndexOf("<=") + 3, ((Formula_Parts(y).Length - Formula_Parts(y).IndexOf("<=") - 3)))
                    End If
                ElseIf (Formula_Parts(y).Contains("<")) Then
                    ' A less-than test on dates has no lower bound, so the from date is fixed at
                    ' 1/1/1900 and the to date is the text after " DATE ".
                    If (Formula_Parts(y).Contains(" DATE ")) Then
                        If ((Formula_Parts(y).Length - Formula_Parts(y).IndexOf(" DATE ") - 6) > 0) Then
                            DT_FromDate1 = #1/1/1900#
                            Dim DT_ToDate As Date = Formula_Parts(y).Substring(Formula_Parts(y).IndexOf(" DATE ") + 6, (((Formula_Parts(y).Length) - Formula_Parts(y).IndexOf(" DATE ")) - 6))
                            DT_ToDate1 = DT_ToDate
                        End If
                        FromVal(x) = DT_FromDate1
                        ToVal(x) = DT_ToDate1
                    Else : If ((Formula_Parts(y).Length - Formula_Parts(y).IndexOf("<") - If(Formula_Parts(y).Contains("<="), 3, 2)) > 0) Then
                            FromVal(x) = " --- "
                            ToVal(x) = Formula_Parts(y).Substring(Formula_Parts(y).IndexOf("<") + If(Formula_Parts(y).Contains("<="), 3, 2), ((Formula_Parts(y).Length) - Formula_Parts(y).IndexOf("<")) - If(Formula_Parts(y).Contains("<="), 3, 2))
                        End If
                    End If
                ElseIf (Formula_Parts(y).Contains("=")) Then
                    ' Because x equals y, the second Replace reads the already changed part, so
                    ' "{T.B} = x" becomes "{T.B}=x" before the value is read.
                    Formula_Parts(x) = Formula_Parts(y).Replace("= ", "=")
                    Formula_Parts(x) = Formula_Parts(y).Replace(" =", "=")
                    ' An equality has one value, so it serves as both bounds: "{T.B}=x" gives From
                    ' and To "x".
                    If ((Formula_Parts(y).Length - Formula_Parts(y).IndexOf("=")) - 1) > 0 Then
                        FromVal(x) = Formula_Parts(y).Substring(Formula_Parts(y).IndexOf("=") + 1, (((Formula_Parts(y).Length - Formula_Parts(y).IndexOf("=")) - 1)))
                        ToVal(x) = FromVal(x)
                    End If
                ElseIf (Formula_Parts(y).Contains(" IN ")) Then
                    ' For "IN DATE a TO DATE b", the from date lies between " DATE " and " TO "
                    ' and the to date follows " TO DATE ", using the same carried-over date
                    ' variables.
                    If (Formula_Parts(y).Contains(" IN DATE ")) Then
                        If ((Formula_Parts(y).IndexOf(" TO ") - Formula_Parts(y).IndexOf(" DATE ") - 6) > 0) Then
                            Dim DT_FromDate As Date = Formula_Parts(y).Substring(Formula_Parts(y).IndexOf(" DATE ") + 6, ((Formula_Parts(y).IndexOf(" TO ") - Formula_Parts(y).IndexOf(" DATE ") - 6)))
                            DT_FromDate1 = DT_FromDate
                        End If
                        If ((Formula_Parts(y).Length - Formula_Parts(y).IndexOf(" TO DATE ") - 9) > 0) Then
                            Dim DT_ToDate As Date = Formula_Parts(y).Substring(Formula_Parts(y).IndexOf(" TO DATE ") + 9, ((Formula_Parts(y).Length - Formula_Parts(y).IndexOf(" TO DATE ") - 9)))
                            DT_ToDate1 = DT_ToDate
                        End If
                        FromVal(x) = DT_FromDate1
                        ToVal(x) = DT_ToDate1
                    Else
                        ' For "IN a TO b" the bounds are a and b; a part without " TO " takes
                        ' everything after " IN " as the from value and leaves the to value blank.
                        If ((Formula_Parts(y).IndexOf(" TO ")) - (Formula_Parts(y).IndexOf(" IN ")) - 4) > 0 Then FromVal(x) = Formula_Parts(y).Substring(Formula_Parts(y).IndexOf(" IN ") + 4, (((Formula_Parts(y).IndexOf(" TO ")) - (Formula_Parts(y).IndexOf(" IN ")) - 4)))
                        If Not Formula_Parts(y).Contains(" TO ") AndAlso (Formula_Parts(y).Length - Formula_Parts(y).IndexOf(" IN ") - 4) > 0 Then FromVal(x) = Formula_Parts(y).Substring(Formula_Parts(y).IndexOf(" IN ") + 4)
                        If Formula_Parts(y).Contains(" TO ") AndAlso ((Formula_Parts(y).Length - Formula_Parts(y).IndexOf(" TO ") - 4)) > 0 Then ToVal(x) = Formula_Parts(y).Substring(Formula_Parts(y).IndexOf(" TO ") + 4, ((Formula_Parts(y).Length - Formula_Parts(y).IndexOf(" TO ")) - 4))
                    End If
                End If
                ' Parts containing " {?PARAM" keep their raw values. Other bounds go through
                ' fp_MakeEasyFieldValue with the field name, which is read from the slot before
                ' the next line overwrites it with the readable name, so that order must hold.
                If Not (Formula_Parts(y).Contains(" {?PARAM")) Then
                    FromVal(x) = fp_MakeEasyFieldValue(Field_Name(y), FromVal(x))
                    ToVal(x) = fp_MakeEasyFieldValue(Field_Name(y), ToVal(x))
                    Field_Name(x) = gf_GetReportFieldEasyName("{" & Filter_Param(y) & "." & Field_Name(y) & "}", "")
                Else
                    Field_Name(x) = gf_GetReportFieldEasyName("{" & Filter_Param(y) & "." & Field_Name(y) & "}", "")
                End If

                If Field_Name(x).Length > 14 Then
                    Field_Value(x) = Field_Name(x) & ": " & vbTab & FromVal(x) & "  to  " & ToVal(x)
                Else
                    Field_Value(x) = Field_Name(x) & ": " & vbTab & vbTab & FromVal(x) & "  to  " & ToVal(x)
                End If

                ' The entry kept is "Name:   From  to  To". With a readable name "Amount" and
                ' values 5 and 9 passed through unchanged, it is "Amount:   5  to  9".
                Field_Name(x) = Field_Name(x) & ": "
                Field_Value(x) = Field_Name(x) & "   " & FromVal(x) & "  to  " & ToVal(x)
                ' Groups rewritten from "NOT ({" at the top keep "NOT {", so negated conditions
                ' get a "!= " prefix.
                If Formula_Parts(y).Contains("NOT {") Then Field_Value(x) = "!= " & Field_Value(x)

                x = x + 1
            Next
            y = 0
            ' Entries are joined with "^" and no trailing separator; sFilter starts as Nothing,
            ' which VB string concatenation treats as empty.
            For y = 0 To Field_Value.Length - 1
                If y <> Field_Value.Length - 1 Then
                    sFilter = sFilter & Field_Value(y) & "^"
                Else
                    sFilter = sFilter & Field_Value(y)
                End If
            Next
            Return sFilter
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function

#End Region


End Class
