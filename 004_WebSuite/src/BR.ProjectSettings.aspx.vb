' Loads a project's pending billing-schedule rows into page-level arrays, tags unbilled expense
' and time entries with the session's billing-run GUID, works out the next invoice number not yet
' used, and turns edits in grid rows into row-total updates. The entry tagging is done through one
' reused OleDbCommand on the session connection, and the SQL is written differently for each data
' provider. The invoice number is built from the project's prefix, number and postfix. The number
' is raised until no transaction carries it in either padded or unpadded form. The two TextChanged
' handlers work out a row index from the control's client ID and pass it to fp_UpdateRowTotals.
Imports Microsoft.VisualBasic
Imports System.Data
Imports System.Data.OleDb
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System
Imports System.Math
Partial Public Class br
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' strFilter is a SQL condition on Project that is placed into the schedule query as it stands
    ''' and reused as a subquery filter when tagging entries. Any exception ends the method quietly,
    ''' and updates that already ran stay in place.
    ''' </summary>
    Private Sub fp_GetProjSettings(ByVal strFilter As String)
        ' One command is reused for all five UPDATE statements below; only its CommandText changes
        ' between executions.
        Dim dscmdInclUnBillable As New OleDb.OleDbCommand
        Dim dsTemp As New DataSet
        Dim dsmdGetSettings As OleDb.OleDbDataAdapter
        Dim strProjectID, strBSDAmount, strRetainerAddl As String
        Try
            'Get LL settings for the project
            Dim strLDate, strEDate As String
            With dscmdInclUnBillable
                .CommandType = CommandType.Text
                .Connection = Session("cnGlobal")
            End With
            ' Both dates go through CDate first, so text that is not a date throws here and the
            ' Catch ends the method before the schedule query or any update runs.
            strLDate = mdlGProc.MakeUSDATE(CDate(txtDateFrom.Text), False)
            strEDate = mdlGProc.MakeUSDATE(CDate(txtDateTo.Text), False)
            ' Rows come back ordered by BSDBillNum, so array slot order follows bill number.
            dsmdGetSettings = New OleDb.OleDbDataAdapter("SELECT BillingScheduleDetail.* " &
             " FROM Project INNER JOIN BillingScheduleDetail ON" &
             " Project.ProjectID = BillingScheduleDetail.ProjectID" &
             " WHERE (BillingScheduleDetail.BSDStatus Is Null) OR" &
             " (BillingScheduleDetail.BSDStatus ='N') OR" &
             " (BillingScheduleDetail.BSDStatus ='L') AND" &
             " (" & strFilter & ")" &
              " ORDER BY BillingScheduleDetail.BSDBillNum;", CType(Session("cnGlobal"), OleDb.OleDbConnection))
            dsmdGetSettings.Fill(dsTemp, "BillSched")
            fi_BillSchedCount = 0
            ' CShort limits the count to 32767 rows; a larger result throws and the Catch skips
            ' all the tagging below.
            fi_BillSchedCount = CShort(dsTemp.Tables("BillSched").Rows.Count)
            fs_BillSchedProjects = Nothing
            fs_bsRetainer = Nothing
            fs_BillSchedAmount = Nothing
            fs_BSDCounterReal = Nothing
            fi_BSDInclExp = Nothing
            fi_BSDInclExtra = Nothing
            fs_BSDNotes = Nothing
            ' ReDim with the row count as upper bound makes count+1 slots, so each array has one
            ' unused slot at the end; with zero rows each array has a single empty slot and the
            ' loop below does not run.
            ReDim fs_BillSchedProjects(fi_BillSchedCount)
            ReDim fs_bsRetainer(fi_BillSchedCount)
            ReDim fs_BillSchedAmount(fi_BillSchedCount)
            ReDim fs_BSDCounterReal(fi_BillSchedCount)
            ReDim fi_BSDInclExp(fi_BillSchedCount)
            ReDim fi_BSDInclExtra(fi_BillSchedCount)
            ReDim fs_BSDNotes(fi_BillSchedCount)

            Dim iROWCounter As Short = -1

            For iROWCounter = 0 To CShort(dsTemp.Tables("BillSched").Rows.Count - 1)

                With dsTemp.Tables("BillSched")
                    fs_BillSchedProjects(iROWCounter) = .Rows(iROWCounter).Item("ProjectID")
                    ' A null or empty amount is read as "0" so the CDbl subtraction below cannot
                    ' fail on DBNull.
                    strBSDAmount = CStr(IIf(.Rows(iROWCounter).Item("BSDAmount") & "" = "", "0", .Rows(iROWCounter).Item("BSDAmount")))
                    strRetainerAddl = CStr(IIf(.Rows(iROWCounter).Item("BSDRetainerAppliedAmt") & "" = "", "0", .Rows(iROWCounter).Item("BSDRetainerAppliedAmt")))
                    ' The stored amount is net of retainer, e.g. BSDAmount 500 and
                    ' BSDRetainerAppliedAmt 100 give "400" here and "100" in fs_bsRetainer.
                    strBSDAmount = CStr(CDbl(strBSDAmount) - CDbl(strRetainerAddl))
                    fs_bsRetainer(iROWCounter) = strRetainerAddl
                    fs_BillSchedAmount(iROWCounter) = strBSDAmount
                    fs_BSDCounterReal(iROWCounter) = .Rows(iROWCounter).Item("BSDCounter")
                    ' When BSDInclExp or BSDInclExtra is null, the slot keeps the default value
                    ' that the ReDim gave it.
                    If Not IsDBNull(.Rows(iROWCounter).Item("BSDInclExp")) Then
                        fi_BSDInclExp(iROWCounter) = .Rows(iROWCounter).Item("BSDInclExp")
                    End If

                    If Not IsDBNull(.Rows(iROWCounter).Item("BSDInclExtra")) Then
                        fi_BSDInclExtra(iROWCounter) = .Rows(iROWCounter).Item("BSDInclExtra")
                    End If
                    ' Notes are copied only when BSShowNotesonInv is set and true; otherwise the
                    ' slot stays Nothing, and a null note becomes "".
                    If Not IsDBNull(.Rows(iROWCounter).Item("BSShowNotesonInv")) Then
                        If CBool(.Rows(iROWCounter).Item("BSShowNotesonInv")) Then
                            fs_BSDNotes(iROWCounter) = .Rows(iROWCounter).Item("BSDNotes") & ""
                        End If
                    End If
                End With


            Next

            'Mark the Expense Logs

            With dscmdInclUnBillable

                ' The first command is setting the key
                .CommandText = "UPDATE ExpenseLog SET ELBilled = 'L' , BRID = "
                ' The SQL provider gets quoted string literals for the GUID and dates. Any other
                ' provider gets Jet syntax: a {guid {...}} literal and #-delimited dates.
                Select Case UCase(Session("gs_DataProvider"))
                    Case "SQL"
                        .CommandText &= " '{" & Session("BR_SessionGUID").ToString & "}'" &
                                   " WHERE (ELDate BETWEEN '" & strLDate & "'" & _
                                   " AND '" & strEDate & "')"
                    Case Else
                        .CommandText &= " {guid {" & Session("BR_SessionGUID").ToString & "}}" &
                               " WHERE (ELDate BETWEEN #" & strLDate & "#" & _
                               " AND #" & strEDate & "#)"
                End Select

                'And we do not want to grab LLs that are already posted to a transaction
                .CommandText &= " AND ((ElBilled = 'N') OR (ElBilled is Null) OR (ElBilled = '')) AND ((BRID is NULL)) "
                ' Only posted expense entries are tagged; BRID must still be null, so rows already
                ' held by another run are left alone.
                .CommandText &= " AND (ELPosted <> 0) "

                ' AND are for the Projects we want to Include Expense or Labor for
                Select Case cmbViewBy.Text
                    ' When the view-by choice equals the session's first project label, entries
                    ' are limited to ls_ProjectFromReminder, which is inserted as a ready-made IN
                    ' list. If that list is blank, the From/To ID boxes are used as a range, with
                    ' single quotes doubled.
                    Case Session("gs_Project_CusLabels_0")
                        If ls_ProjectFromReminder.Trim <> String.Empty Then
                            .CommandText += "AND (ProjectID IN(" & ls_ProjectFromReminder & "))"
                        Else
                            .CommandText += "AND (ProjectID BETWEEN '" & txtIDFrom.Text.Trim.Replace("'", "''") & "'" & _
                             " AND '" & txtIDTo.Text.Trim.Replace("'", "''") & "') "
                        End If
                    Case Else
                        ' Under any other view-by choice with an empty filter, no project
                        ' condition is added, so every project in the date range qualifies.
                        If strFilter <> "" Then
                            .CommandText &= " AND (ProjectID IN( SELECT ProjectID FROM Project Where " & strFilter & "))"
                        End If
                End Select
                .CommandText = .CommandText & ";"
                ' This first pass sets ELBilled to 'L' and stamps BRID on unbilled entries, so the
                ' second pass, which needs ELBilled='P', cannot pick the same rows again.
                .ExecuteNonQuery()

                ' The first command is setting the key
                .CommandText = "UPDATE ExpenseLog SET BRID = "
                Select Case UCase(Session("gs_DataProvider"))
                    Case "SQL"
                        .CommandText &= " '" & Session("BR_SessionGUID").ToString & "'" &
                                   " WHERE (ELDate BETWEEN '" & strLDate & "'" & _
                                   " AND '" & strEDate & "')"
                    Case Else
                        .CommandText &= " {guid {" & Session("BR_SessionGUID").ToString & "}}" &
                               " WHERE (ELDate BETWEEN #" & strLDate & "#" & _
                               " AND #" & strEDate & "#)"
                End Select

                'And we do not want to grab LLs that are already posted to a transaction
                .CommandText &= " AND (ElBilled='P' AND TransactionID IS NULL) AND (BRID is NULL) "
                .CommandText &= " AND (ELPosted <> 0)"

                ' AND are for the Projects we want to Include Expense or Labor for
                Select Case cmbViewBy.Text
                    Case Session("gs_Project_CusLabels_0")
                        If ls_ProjectFromReminder.Trim <> String.Empty Then
                            .CommandText += "AND (ProjectID IN(" & ls_ProjectFromReminder & "))"
                        Else
                            .CommandText += "AND (ProjectID BETWEEN '" & txtIDFrom.Text.Trim.Replace("'", "''") & "'" & _
                             " AND '" & txtIDTo.Text.Trim.Replace("'", "''") & "') "
                        End If
                    Case Else
                        If strFilter <> "" Then
                            .CommandText &= " AND (ProjectID IN( SELECT ProjectID FROM Project Where " & strFilter & "))"
                        End If
                End Select
                .CommandText = .CommandText & ";"
                ' The expense rows now carry the run GUID, and the time-entry passes below repeat
                ' the same two-step pattern against TimeEntry.
                .ExecuteNonQuery()
                '**********************************************************************
                'END MARK ALL ExpenseLogs
                '**********************************************************************
                '**********************************************************************
                'START MARK ALL TimeEntrys
                '**********************************************************************

                .CommandText = "UPDATE TimeEntry SET TEBillStatus = 'L', BRID = "
                Select Case UCase(Session("gs_DataProvider"))
                    Case "SQL"
                        .CommandText += " '" & Session("BR_SessionGUID").ToString & "'" &
                                   " WHERE (TEDate BETWEEN '" & strLDate & "'" & _
                                   " AND '" & strEDate & "')"
                    Case Else
                        .CommandText += " {guid {" & Session("BR_SessionGUID").ToString & "}}" &
                               " WHERE (TEDate BETWEEN #" & strLDate & "#" & _
                               " AND #" & strEDate & "#)"
                End Select

                'And we do not want to grab TEs that are already posted to a transaction
                .CommandText &= " AND ((TEBillStatus = 'N') OR (TEBillStatus is Null) OR (TEBillStatus = '')) AND ((BRID is NULL))"
                .CommandText &= " AND (TEPosted <> 0) "

                ' AND are for the Projects we want to Include Labor for
                Select Case cmbViewBy.Text
                    Case Session("gs_Project_CusLabels_0")
                        If ls_ProjectFromReminder.Trim <> String.Empty Then
                            .CommandText += "AND (ProjectID IN(" & ls_ProjectFromReminder & "))"
                        Else
                            .CommandText += "AND (ProjectID BETWEEN '" & txtIDFrom.Text.Trim.Replace("'", "''") & "'" & _
                             " AND '" & txtIDTo.Text.Trim.Replace("'", "''") & "') "
                        End If
                    Case Else
                        If strFilter <> "" Then
                            .CommandText &= " AND (ProjectID IN( SELECT ProjectID FROM Project Where " & strFilter & "))"
                        End If
                End Select
                .CommandText = .CommandText & ";"
                ' This must run before the work-unit step below, which selects rows by the 'L'
                ' status and BRID that this statement sets.
                .ExecuteNonQuery()

                ' Approved time entries ('P' with no TransactionID) only receive the run's BRID;
                ' their status stays 'P'.
                .CommandText = "UPDATE TimeEntry SET BRID = "
                Select Case UCase(Session("gs_DataProvider"))
                    Case "SQL"
                        .CommandText += " '" & Session("BR_SessionGUID").ToString & "'" &
                                   " WHERE (TEDate BETWEEN '" & strLDate & "'" & _
                                   " AND '" & strEDate & "')"
                    Case Else
                        .CommandText += " {guid {" & Session("BR_SessionGUID").ToString & "}}" &
                               " WHERE (TEDate BETWEEN #" & strLDate & "#" & _
                               " AND #" & strEDate & "#)"
                End Select

                'And we do want to grab APPROVED TEs that are already posted to a transaction
                .CommandText &= " AND (TEBillStatus='P' AND TransactionID IS NULL) AND ((BRID is NULL))"
                .CommandText &= " AND (TEPosted <> 0) "

                ' AND are for the Projects we want to Include Labor for
                Select Case cmbViewBy.Text
                    Case Session("gs_Project_CusLabels_0")
                        If ls_ProjectFromReminder.Trim <> String.Empty Then
                            .CommandText += "AND (ProjectID IN(" & ls_ProjectFromReminder & "))"
                        Else
                            .CommandText += "AND (ProjectID BETWEEN '" & txtIDFrom.Text.Trim.Replace("'", "''") & "'" & _
                             " AND '" & txtIDTo.Text.Trim.Replace("'", "''") & "') "
                        End If
                    Case Else
                        If strFilter <> "" Then
                            .CommandText &= " AND (ProjectID IN( SELECT ProjectID FROM Project Where " & strFilter & "))"
                        End If
                End Select
                .CommandText = .CommandText & ";"
                .ExecuteNonQuery()
                '**********************************************************************
                'END MARK ALL TimeEntrys
                '**********************************************************************
                'START PROTECT ALL TimeEntry WORK UNITS
                '**********************************************************************

                .CommandText = "UPDATE TimeEntry SET TimeEntry.WUD = 1 "
                .CommandText &= "WHERE (TimeEntry.WUD IS NULL) "
                .CommandText &= "AND (TimeEntry.TEBillStatus='L')"
                ' Here the branch tests for "JET" rather than "SQL", so every provider other than
                ' JET gets the quoted string form of the GUID.
                Select Case UCase(Session("gs_DataProvider"))
                    Case "JET"
                        .CommandText &= " AND (TimeEntry.BRID= {guid {" & Session("BR_SessionGUID").ToString & "}});"
                    Case Else
                        .CommandText &= " AND (TimeEntry.BRID= '{" & Session("BR_SessionGUID").ToString & "}');"
                End Select
                .ExecuteNonQuery()
                '**********************************************************************
                'END PROTECT ALL TimeEntry WORK UNITS
                '**********************************************************************
            End With
        Catch ex As Exception
        Finally
            ' The adapter is checked for Nothing because an exception before its construction
            ' leaves it unassigned.
            dsTemp.Dispose()
            If dsmdGetSettings IsNot Nothing Then
                dsmdGetSettings.Dispose()
            End If
            dscmdInclUnBillable.Dispose()
        End Try

    End Sub
    ''' <summary>
    ''' Returns the next free invoice number with the numeric part kept inside braces, e.g.
    ''' "INV-{0042}-A". If no project is given it returns "1000" with no braces. If parsing fails it
    ''' falls back to "{1000}".
    ''' </summary>
    Private Function fp_GetNextInvNo(Optional ByVal strProjID As String = "") As String
        fp_GetNextInvNo = ""
        Dim strDummyInv As String = "{1000}"
        If strProjID = "" Then

            fp_GetNextInvNo = "1000"
        Else

            Dim strSQL As String = "Select UseCustomInvNum, InvPrefix, InvNum, InvPostFix from Project where ProjectID = '" & strProjID.Replace("'", "''") & "'"

            ' Only the first returned row is used; it holds the project's invoice prefix, number,
            ' postfix and custom-number flag.
            Dim dr As DataRow = gf_GetDataTable(CType(Session("cnGlobal"), OleDb.OleDbConnection), strSQL, 1, 10, CInt(Session("MaximumRecords")), True).Rows(0)
            If dr IsNot Nothing Then

                ' Builds a pattern such as prefix "INV-", number "0041" and postfix "-A" giving
                ' "INV-{0041}-A". If InvNum already holds braces, the doubled braces are collapsed
                ' below.
                fp_GetNextInvNo = dr("InvPrefix") & "{" & dr("InvNum") & "}" & dr("InvPostfix")

                fp_GetNextInvNo = fp_GetNextInvNo.Replace("{{", "{")
                fp_GetNextInvNo = fp_GetNextInvNo.Replace("}}", "}")
                ' With prefix, number and postfix all empty the pattern is "{}", which becomes
                ' e.g. "P1-{1000}" for project P1.
                If fp_GetNextInvNo = "{}" Then
                    fp_GetNextInvNo = strProjID & "-{1000}"
                End If
            End If

            Try
                Dim strPrefix, strPostfix, strNupmber, strPadNum As String
                Dim pi1 As Integer
                Dim pi2 As Integer
                Dim iNumPlaces As Integer
                Dim bInvExists As Boolean

                ' The text before the first "{" becomes the prefix, the text between it and the
                ' next "}" the number, and the text after that the postfix.
                pi1 = fp_GetNextInvNo.IndexOf("{")
                If pi1 >= 0 Then
                    pi2 = fp_GetNextInvNo.IndexOf("}", pi1)
                    If pi2 > 0 And pi2 > pi1 Then
                        strPrefix = fp_GetNextInvNo.Substring(0, pi1)
                        strNupmber = CStr(fp_GetNextInvNo.Substring(pi1 + 1, pi2 - pi1 - 1))

                        strNupmber = Replace(strNupmber, "{", "")
                        strNupmber = Replace(strNupmber, "}", "")
                        strPostfix = CStr(fp_GetNextInvNo.Substring(pi2 + 1))
                        ' When UseCustomInvNum is -1, the raw stored prefix, number and postfix
                        ' replace the parsed parts.
                        If dr("UseCustomInvNum") = -1 Then
                            strPrefix = dr("InvPrefix") & ""
                            strNupmber = dr("InvNum")
                            strPostfix = dr("InvPostfix") & ""
                        End If
                        ' The width of the current number sets the zero padding, e.g. "0041" gives
                        ' 4 places. Convert.ToInt64 throws on a non-numeric number, and the result
                        ' then stays "{1000}".
                        iNumPlaces = strNupmber.Length
                        Do
                            strNupmber = (Convert.ToInt64(strNupmber) + 1).ToString
                            strPadNum = ""

                            ' Pads with zeros up to the original width, e.g. 42 gets two zeros to
                            ' give "0042". When the number grows past the width, e.g. "99" to
                            ' "100", no zeros are added.
                            For pi2 = 1 To iNumPlaces - strNupmber.Length
                                strPadNum &= "0"
                            Next
                            Dim sInvNum As String = strPrefix & strNupmber & strPostfix
                            Dim smallesInv As String = strPrefix & strPadNum & strNupmber & strPostfix
                            bInvExists = False

                            If Not bInvExists Then

                                ' Both the unpadded ("INV-42-A") and padded ("INV-0042-A") forms
                                ' are looked up, so a clash in either form moves on to the next
                                ' number. An empty result is taken as no match.
                                Dim sSearch As String = gf_ExecuteQueryScalar("SELECT TransactionInvNum FROM TransactionTable WHERE TransactionInvNum ='" & _
                                                                              sInvNum.Replace("'", "''") & "' OR TransactionInvNum ='" & smallesInv.Replace("'", "''") & "';", Session("cnGlobal"))

                                If sSearch = "" Then
                                    ' On the first free number the braced form is saved and the
                                    ' loop ends; a match instead sets bInvExists and the loop
                                    ' tries the next number.
                                    strDummyInv = strPrefix & "{" & strPadNum & strNupmber & "}" & strPostfix
                                Else
                                    bInvExists = True
                                End If
                            End If
                        Loop While bInvExists = True
                    End If


                End If
            Catch ex As Exception

            Finally

            End Try
            ' If no brace pair was found, strDummyInv keeps its starting value "{1000}".
            fp_GetNextInvNo = strDummyInv
        End If
    End Function
    Protected Sub txtRetainer_TextChanged(sender As Object, e As EventArgs)
        Dim idx As String
        Dim idxint As Integer
        ' The client ID is expected to look like "gridBR_ctl05_txtRetainer". Stripping the prefix
        ' and suffix leaves "05", and subtracting 2 gives row 3, so "ctl02" maps to row 0. An ID
        ' in any other form makes CInt throw.
        idx = sender.clientid
        idx = idx.Replace("gridBR_ctl", "")
        idx = idx.Replace("_txtRetainer", "")
        idxint = CInt(idx)
        idxint -= 2
        fp_UpdateRowTotals(idxint, "Retainer")
    End Sub
    Protected Sub txtAmtNextDue_TextChanged(sender As Object, e As EventArgs)

        Dim idx As String
        Dim idxint As Integer
        ' Uses the same client-ID arithmetic as the retainer handler, e.g.
        ' "gridBR_ctl04_txtAmtNextDue" gives row 2, and passes the "AmtNextDue" column name
        ' instead.
        idx = sender.clientid
        idx = idx.Replace("gridBR_ctl", "")
        idx = idx.Replace("_txtAmtNextDue", "")
        idxint = CInt(idx)
        idxint -= 2
        fp_UpdateRowTotals(idxint, "AmtNextDue")

    End Sub
End Class
