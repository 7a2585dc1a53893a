' Wraps the numeric part of the last purchase order number in curly braces and keeps any text
' before or after it. The function finds where the first digit is and where the first non-digit
' printable character is. From those two positions it picks one of four cases: digits only, digits
' first, no digits, or a prefix before the digits. The braced part passes through Val, so its
' leading zeros drop out.
Partial Class PurchaseOrder_PurchaseOrder
    Inherits System.Web.UI.Page

    Friend Function ff_AddCurlyBrackets(ByVal pLastPONum As String, Optional ByVal lbUpdate As Boolean = True)
        Dim dr_PO_Settings As DataRow

        Try

            'bgn--->purpose is to add enclosing curly braces to last PO number. A function to be reuased in
            'various applications
            Dim lsCurrentChar As String, liLoop As Int16, liPosition_Curly_Brace_Open As Int16
            Dim liPOSITION_OF_FIRST_CURLY_BRACE As Int16, lsRight As String, lsLeft As String, liLastCurlyPosition As Int16


            ' A blank or all-space number starts the sequence at "{1000}".
            If Trim(pLastPONum) = "" Then
                ff_AddCurlyBrackets = "{" & "1000" & "}"
                Exit Function
            End If
            lsCurrentChar = Trim(pLastPONum)
            ' 9999 means "not found". InStr returns 0 for a miss, so the scans below skip zero
            ' results.
            liPOSITION_OF_FIRST_CURLY_BRACE = 9999
            'Look for digits
            For liLoop = 0 To 9
                ' The loop counter becomes its digit text, so this finds the first occurrence of
                ' each digit 0 to 9 and keeps the smallest position.
                liPosition_Curly_Brace_Open = InStr(1, lsCurrentChar, liLoop, vbBinaryCompare)
                If liPosition_Curly_Brace_Open < liPOSITION_OF_FIRST_CURLY_BRACE And liPosition_Curly_Brace_Open <> 0 Then
                    liPOSITION_OF_FIRST_CURLY_BRACE = liPosition_Curly_Brace_Open
                End If
            Next
            'Now look for punctuation characters (ASCII codes 33 - 47)
            liLastCurlyPosition = 9999
            ' These three scans cover printable non-digits but skip codes 58 to 64 and 91 to 96,
            ' so characters such as ":" or "_" are never split points.
            For liLoop = 33 To 47
                liPosition_Curly_Brace_Open = InStr(1, lsCurrentChar, Chr(liLoop), vbBinaryCompare)
                If liPosition_Curly_Brace_Open < liLastCurlyPosition And liPosition_Curly_Brace_Open <> 0 Then
                    liLastCurlyPosition = liPosition_Curly_Brace_Open
                End If
            Next

            'Look for capital letters
            For liLoop = 65 To 90
                liPosition_Curly_Brace_Open = InStr(1, lsCurrentChar, Chr(liLoop), vbBinaryCompare)
                If liPosition_Curly_Brace_Open < liLastCurlyPosition And liPosition_Curly_Brace_Open <> 0 Then
                    liLastCurlyPosition = liPosition_Curly_Brace_Open
                End If
            Next
            'now look for ASCII codes 97 - 126
            For liLoop = 97 To 126
                liPosition_Curly_Brace_Open = InStr(1, lsCurrentChar, Chr(liLoop), vbBinaryCompare)
                If liPosition_Curly_Brace_Open < liLastCurlyPosition And liPosition_Curly_Brace_Open <> 0 Then
                    liLastCurlyPosition = liPosition_Curly_Brace_Open
                End If
            Next
            ' A number with no split point is braced whole, so "00123" becomes "{123}".
            If liLastCurlyPosition = 9999 Then
                pLastPONum = "{" & Val(pLastPONum) & "}"
            Else
                Select Case liPOSITION_OF_FIRST_CURLY_BRACE
                    ' "123-A" splits at "-", which is at position 4, giving "{123}-A".
                    Case 1 'Number starts with a digit
                        lsRight = Right(lsCurrentChar, Len(Trim(pLastPONum)) - liLastCurlyPosition + 1)
                        lsLeft = Left(lsCurrentChar, liLastCurlyPosition - 1)
                        lsLeft = Val(lsLeft)
                        pLastPONum = "{" & lsLeft & "}" & lsRight
                    Case 9999
                        ' With no digit, a "0" is appended so there is a number to brace, and "PO"
                        ' becomes "PO{0}". pLastPONum is set first so the length below counts the
                        ' added "0".
                        lsCurrentChar = lsCurrentChar & "0"
                        pLastPONum = lsCurrentChar
                        liPOSITION_OF_FIRST_CURLY_BRACE = Len(lsCurrentChar)
                        lsLeft = Left(lsCurrentChar, liPOSITION_OF_FIRST_CURLY_BRACE - 1)
                        lsRight = Right(lsCurrentChar, Len(Trim(pLastPONum)) - liPOSITION_OF_FIRST_CURLY_BRACE + 1)
                        lsRight = Val(lsRight)
                        pLastPONum = lsLeft & "{" & lsRight & "}"
                    Case Else
                        lsLeft = Left(lsCurrentChar, liPOSITION_OF_FIRST_CURLY_BRACE - 1)
                        lsRight = Right(lsCurrentChar, Len(Trim(pLastPONum)) - liPOSITION_OF_FIRST_CURLY_BRACE + 1)
                        liLastCurlyPosition = 1
                        ' Counts the run of digits from the first digit, and AndAlso stops Mid
                        ' from reading past the end, so "PO0045A" gives "PO{45}A".
                        Do While liLastCurlyPosition <= Len(lsRight) AndAlso Mid(lsRight, liLastCurlyPosition, 1) Like "[0-9]"
                            liLastCurlyPosition += 1
                        Loop
                        pLastPONum = lsLeft & "{" & Val(Left(lsRight, liLastCurlyPosition - 1)) & "}" & Mid(lsRight, liLastCurlyPosition)
                End Select
            End If
            pLastPONum = Trim(pLastPONum) 'This will never be Nothing

            ' If any step throws, the Catch leaves the return value unassigned and the caller gets
            ' Nothing.
            ff_AddCurlyBrackets = pLastPONum

            Dim lsMsgDetails_AddCurlyBrackets As String
            lsMsgDetails_AddCurlyBrackets = String.Empty
        Catch ex As Exception

        Finally

            dr_PO_Settings = Nothing

        End Try
    End Function


End Class
