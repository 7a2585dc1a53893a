' Handles the update and delete paths for expense-log entries on this page. updateExpenseLog
' checks the entry date against session-held date limits and the negative-value rule. It then
' loads the existing entry through ExpenseEntry, refreshes its employee, project and expense
' lookup tables, and applies the posted values and option flags. It writes the entry only when its
' date falls after the session closing date. fp_Delete checks delete permission, the closing date
' and any linked vendor bill before deleting, removing workflow links and recording change
' history; each outcome is appended as "ELID,message" to fs_deletedGUIDArray or
' fs_notdeletedGUIDArray, page-level strings the caller reads afterwards. Both rely on session
' values such as cnGlobal, gs_DataProvider and gs_ClosingDate being set beforehand.
Imports System.Data.OleDb

Partial Public Class TimeExpense_SimpleEL
    Inherits System.Web.UI.Page

#Region " Private functions "

    '************************************************************************************************
    'Name:		updateExpenseLog()
    'Parms:		pDate, pUnits, pCost, pExpense, pEmployee, pProject, pELDescription, pELID, rtnMessage
    'Returns:	rtnMessage
    '************************************************************************************************
    Private Function updateExpenseLog(ByVal pDate As String, _
                                        ByVal pUnits As String, _
                                        ByVal pCost As String, _
                                        ByVal pExpense As String, _
                                        ByVal pEmployee As String, _
                                        ByVal pProject As String, _
                                        ByVal pELDescription As String, _
                                        ByVal pELID As String, _
                                        ByRef rtnMessage As String, _
                                        ByVal pMemoUpdated As Boolean, _
                                        ByVal pMemo As String, _
                                        ByVal pMoreOptionsVal As String) As Boolean

        Dim lsql As String
        Dim lds As DataSet
        Dim lcCurr As Double
        Dim liCtr As Integer
        Dim pExpenseTable As DataTable
        Dim li_days, ll_oldest, ll_greatest As Integer
        Dim lCLsMessage As String
        Dim strDBString As String
        Dim el As WebSuite.BQExpenseLog.ExpenseEntry
        Dim lsKey As String
        Dim strExpense As String

        'Added for incorporating the user defined date range
        Dim liDays_ As Integer

        Dim lVal As Boolean

        Dim lCA As System.Data.DataTable
        Dim lrA As System.Data.DataRow()
        Dim aryVal As System.Array
        Dim lsVal As String
        Dim lszVal As String
        Dim typeVal As String()
        Dim AE As Boolean

        ' Every query and the ExpenseEntry object below share this session-held connection.
        Dim cnGlobal As System.Data.OleDb.OleDbConnection = Session("cnGlobal")

        lsKey = "FRMTIMECARD_ALLOW_ZEROHOUR_ENTRY"

        ' Reads the zero-hour setting, with "1" as its default.
        AE = mdlGProc.gf_GetSettings(cnGlobal, lsKey, "1", False, "")

        'Set a default value if new record is being added.
        If pUnits <> "" Then
            ' Blank units become 1, so the later CDbl calls and the Units assignment always get a
            ' number; non-blank input is converted from US number format to the global decimal
            ' format.
            pUnits = mdlGProc.gf_ConvertUSNumToGlobalDecimal(pUnits)
        Else
            pUnits = "1"
        End If

        ' Blank cost stays blank on purpose: further down it means "take the catalog cost from the
        ' expense table".
        If pCost <> "" Then
            pCost = mdlGProc.gf_ConvertUSNumToGlobalDecimal(pCost)
        Else
            pCost = ""
        End If

        ' Positive means the entry lies in the past, negative means in the future; an entry dated
        ' three days ago gives 3, one dated tomorrow gives -1.
        liDays_ = DateDiff(DateInterval.Day, CDate(pDate), CDate(Now.ToShortDateString))
        '****************************************************************************************
        'Added for incorporating the user defined date range
        '****************************************************************************************
        If (Session("giTEAdjustDateBeyondSystemSettings") = False) Then
            ll_oldest = Session.Item("DATE_ENT_OLDER_EXP")
            ll_greatest = Session.Item("DATE_ENT_GREATER_EXP")
            Select Case liDays_
                ' A same-day entry always passes.
                Case 0
                Case Is > 0
                    ' With DATE_ENT_OLDER_EXP at 30, an entry 30 days old passes and one 31 days
                    ' old is rejected with a message.
                    If (liDays_ <= ll_oldest) Then
                        'Evaluate the date entered for goodness
                    Else
                        lsVal = "Your security settings restrict you from recording a expense entry \n"
                        lsVal = lsVal & "that is more than " & ll_oldest & " days old."
                        rtnMessage = lsVal
                        Return False
                    End If
                Case Is < 0
                    ' The day count is negated so it can be compared with the positive future
                    ' limit; with a limit of 7, -7 passes and -8 is rejected.
                    If (-liDays_) <= ll_greatest Then
                    Else
                        lszVal = "Your security settings restrict you from recording a expense entry \n"
                        lszVal = lszVal & "that is more than " & ll_greatest & " days in advance."
                        rtnMessage = lszVal
                        Return False
                    End If
            End Select

        End If

        '****************************************************************************************

        If Session("AllowNegTE") = False And (CDbl(pUnits) < 0 Or (pCost <> "" AndAlso CDbl(pCost) < 0)) Then
            Return False
        ElseIf rtnMessage <> "" Then
            Return False

        End If

        strExpense = pExpense

        ' A "JET" provider selects the Access flavour of ExpenseEntry; any other provider selects
        ' SQL.
        If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
            el = New WebSuite.BQExpenseLog.ExpenseEntry(Session("cnGlobal"), WebSuite.BQExpenseLog.DataBaseType.MSAccess)
        Else
            el = New WebSuite.BQExpenseLog.ExpenseEntry(Session("cnGlobal"), WebSuite.BQExpenseLog.DataBaseType.SQL)
        End If

        el.ELID = pELID

        ' ELID must be set before this call, because Units, ExpenseID, ELCost, ELPosted and
        ' PurchaseTaxRate are read from el after it.
        el.GetExpenseEntryDetails("")

        ' Apostrophes are doubled so the IDs stay inside their quoted SQL literals.
        el.EmployeeTable = mdlGProc.gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), "SELECT * FROM Employee WHERE EmployeeID='" & Replace(pEmployee, "'", "''") & "'", 0, 10, 10, False)
        el.ProjectTable = mdlGProc.gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), "SELECT * FROM Project WHERE ProjectID='" & Replace(pProject, "'", "''") & "'", 0, 10, 10, False)

        lcCurr = el.Units

        ' Both branches load the same expense row, but only a changed expense type copies tax
        ' rates, billable flag, accounts and purchase tax from the catalog, so an unchanged entry
        ' keeps its stored values.
        If el.ExpenseID = pExpense Then
            el.ExpenseTable = mdlGProc.gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), "Select * FROM Expense WHERE ExpID='" & Replace(pExpense, "'", "''") & "'", 0, 10, 10, False)
        Else
            el.ExpenseTable = mdlGProc.gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), "Select * FROM Expense WHERE ExpID='" & Replace(pExpense, "'", "''") & "'", 0, 10, 10, False)

            If (el.ExpenseTable IsNot Nothing) AndAlso (el.ExpenseTable.Rows.Count > 0) Then
                If Not IsDBNull(el.ExpenseTable.Rows(0)("Tax1_Rate")) Then
                    el.Tax1 = el.ExpenseTable.Rows(0)("Tax1_Rate")
                Else : el.Tax1 = 0.0
                End If
                If Not IsDBNull(el.ExpenseTable.Rows(0)("Tax2_Rate")) Then
                    el.Tax2 = el.ExpenseTable.Rows(0)("Tax2_Rate")
                Else : el.Tax2 = 0.0
                End If
                If Not IsDBNull(el.ExpenseTable.Rows(0)("Tax3_Rate")) Then
                    el.Tax3 = el.ExpenseTable.Rows(0)("Tax3_Rate")
                Else : el.Tax3 = 0.0
                End If
                el.Billable = el.ExpenseTable.Rows(0)("ExpBillable")

                If Not IsDBNull(el.ExpenseTable.Rows(0)("IncomeAccountID")) Then
                    el.ELIncomeAccountID = el.ExpenseTable.Rows(0)("IncomeAccountID")
                Else : el.ELIncomeAccountID = ""
                End If
                If Not IsDBNull(el.ExpenseTable.Rows(0)("ExpenseAccountID")) Then
                    el.ELExpenseAccountID = el.ExpenseTable.Rows(0)("ExpenseAccountID")
                Else : el.ELExpenseAccountID = ""
                End If
                ' The catalog purchase tax rate is used only when the entry's own rate is zero in
                ' either sign; a nonzero rate is kept.
                Dim dValue As Double
                dValue = el.PurchaseTaxRate
                dValue = Math.Abs(dValue)
                If dValue = 0 Then
                    If Not IsDBNull(el.ExpenseTable.Rows(0)("PurchaseTaxRate")) Then
                        el.PurchaseTaxRate = el.ExpenseTable.Rows(0)("PurchaseTaxRate")
                    Else : el.PurchaseTaxRate = 0.0
                    End If
                End If

                ' The session cache holds rows whose ID begins with the expense ID followed by "
                ' |. "; the value is split on that separator and a third segment of "NB" marks the
                ' entry non-billable (0), anything else billable (-1).
                If Not Session("ExpenseTableAJAX") Is Nothing Then
                    lCA = Session("ExpenseTableAJAX")
                    If Not lCA Is Nothing Then
                        ''search
                        Dim lsCols As String
                        lsCols = "ID Like '" & el.ExpenseID & " |. %'"
                        lrA = lCA.Select(lsCols)
                        If Not lrA Is Nothing Then
                            If lrA.Length > 0 Then
                                ' Two-column rows carry the delimited value in the second column,
                                ' other rows in the first.
                                If lrA(0).ItemArray.Length = 2 Then
                                    aryVal = Split(lrA(0)(1), " |. ")
                                Else
                                    aryVal = Split(lrA(0)(0), " |. ")
                                End If

                                If aryVal.Length > 0 Then
                                    If aryVal(2).ToString().Trim() = "NB" Then
                                        el.Billable = 0
                                    Else
                                        el.Billable = -1
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If

            End If
        End If

        ' The user's description is kept only when description editing is allowed; otherwise it is
        ' reset to the catalog description.
        If Session("gi_ELAllowDescriptionEdit") = True Then
            el.Description = pELDescription
        Else
            If (el.ExpenseTable IsNot Nothing) AndAlso (el.ExpenseTable.Rows.Count > 0) Then
                el.Description = el.ExpenseTable.Rows(0)("ExpDescription")
            End If
        End If

        If pUnits <> "" Then
            el.Units = CDbl(pUnits)
        Else
            el.Units = 1
        End If
        If pCost <> "" Then
            If IsNumeric((pCost)) Then

                ' The posted cost replaces the stored one only when it differs from the stored
                ' cost rounded to No_Decimals; with 10.256 stored and two decimals, a posted
                ' "10.26" keeps 10.256.
                If pCost <> CStr(Math.Round(CDbl(el.ELCost), Session("No_Decimals"))) Then
                    el.ELCost = CDbl(pCost)
                End If
            End If

        Else
            ' A blank cost falls back to the catalog cost; a null or zero catalog cost stops the
            ' update with a message telling the user to switch to amount mode.
            If (IsDBNull(el.ExpenseTable.Rows(0)("ExpCost")) OrElse el.ExpenseTable.Rows(0)("ExpCost") = 0) Then
                rtnMessage = "The highlighted items have zero cost value. Please enter the approporiate cost value by switching to amount mode"
                Return False
            Else

                el.ELCost = el.ExpenseTable.Rows(0)("ExpCost")
            End If
        End If

        ' A posted entry is left untouched unless posted edits are allowed; leaving here returns
        ' the Boolean default, False.
        If (el.ELPosted <> 0) AndAlso (Session("gi_ELAllowPostedEdit") = False) Then
            Exit Function
        End If

        ' The date text is wrapped in "#" and parsed by CDate as a date literal.
        el.ELDate = CDate("#" & pDate & "#")
        el._ELNewEntry = False
        ' Unit mode follows the page's units radio button.
        If optUnits.Checked = True Then
            el._SELUnitMode = True
        Else
            el._SELUnitMode = False
        End If

        ' The memo is overwritten only when the client flagged it as changed, so an untouched memo
        ' is preserved.
        If pMemoUpdated = True Then
            el.Memo = pMemo
        End If

        el.EvaluateTEBillableOnly = fb_EvaluateTEBillableOnly

        ' Pipe-separated option values by position: 0 reimbursable, 1 paid, 2 extra, 3 approval
        ' status, 4 billable, 6 purchase tax flag; position 5 is not read. Blank or "undefined"
        ' becomes 0, and the billable value here overrides the one set from the catalog or cache.
        If pMoreOptionsVal <> "" Then
            Dim MoreOptionsValueArray() As String = pMoreOptionsVal.Split("|")
            el.Reimbursable = IIf(MoreOptionsValueArray(0) = "" Or MoreOptionsValueArray(0) = "undefined", 0, MoreOptionsValueArray(0))
            el.ELPaid = IIf(MoreOptionsValueArray(1) = "" Or MoreOptionsValueArray(1) = "undefined", 0, MoreOptionsValueArray(1))
            el.ELXtra = IIf(MoreOptionsValueArray(2) = "" Or MoreOptionsValueArray(2) = "undefined", 0, MoreOptionsValueArray(2))
            el.ApprovalStatus = IIf(MoreOptionsValueArray(3) = "" Or MoreOptionsValueArray(3) = "undefined", 0, MoreOptionsValueArray(3))
            el.Billable = IIf(MoreOptionsValueArray(4) = "" Or MoreOptionsValueArray(4) = "undefined", 0, MoreOptionsValueArray(4))
            ' Approval status 2 marks the entry posted (-1); any other status clears the flag.
            If el.ApprovalStatus = 2 Then
                el.ELPosted = -1
            Else : el.ELPosted = 0

            End If
            el.PurchaseTaxFlag = IIf(MoreOptionsValueArray(6) = "" Or MoreOptionsValueArray(6) = "undefined", 0, MoreOptionsValueArray(6))
        End If

        ' A paid flag of -1 stamps the entry date as the paid date.
        If el.ELPaid = -1 Then
            el.DatePaid = CDate("#" & pDate & "#")
        End If

        ' The EFS classification is tried first, and the general classification lookup is used
        ' only when it comes back empty.
        el.Classification = fp_CheckEFSClassification(pProject, pExpense)
        If el.Classification = "" Then el.Classification = gf_GetClassification(el.Classification, pProject, pEmployee)

        ' Only dates strictly after the closing date are written; otherwise an alert script is
        ' registered and the function returns False.
        If CDate(pDate) > Session("gs_ClosingDate") Then
            Dim br As Boolean

            br = el.UpdateExpenseEntry()

            updateExpenseLog = br

        Else
            Page.ClientScript.RegisterClientScriptBlock(GetType(Page), _
                                    "Alert Message", _
                                    "<script language=Javascript> " & _
                                    "alert('Expense Entry with date prior to the closing date cannot be updated.'); " & _
                                    "</script>")
        End If

    End Function

    ''' <summary>
    ''' Handles one entry per call and appends exactly one "ELID,message" to either the deleted or
    ''' the not-deleted list, whichever branch it takes.
    ''' </summary>
    Private Sub fp_Delete(ByVal pELID As String)
        Dim lsSQL, lsExistingDate As String
        Dim strMsg As String
        Dim lsVBChkSQL, lsVBID As String

        If Session.Item("giELAllowDelete") = True Then

            lsSQL = ""
            lsSQL = "SELECT ELDate FROM ExpenseLog WHERE "
            ' SQL providers get a quoted, braced GUID; others get the braced guid literal form.
            If Session.Item("gs_DataProvider") = "SQL" Then
                lsSQL = lsSQL & "ELID = '{" & Replace(pELID, "'", "''") & "}';"
            Else
                lsSQL = lsSQL & "ELID = {guid {" & Replace(pELID, "'", "''") & "}};"
            End If

            lsExistingDate = mdlGProc.gf_ExecuteQueryScalar(lsSQL, Session("cnGlobal"))
            ' When no date comes back, 01/01/1900 is used, so with any later closing date set the
            ' entry is reported as not deletable.
            If lsExistingDate = "" Then lsExistingDate = "01/01/1900"
            'If the GL is posted
            If Not Session("gs_ClosingDate") Is Nothing Then
                If Session("gs_ClosingDate").ToString.Trim <> "" Then
                    ' Entries dated on or before the closing date are refused and the method
                    ' returns at once.
                    If CDate(lsExistingDate) <= CDate(Session("gs_ClosingDate")) Then
                        strMsg = pELID & "," + "This entry can not be deleted due to company closing date."
                        If fs_notdeletedGUIDArray = "" Then
                            fs_notdeletedGUIDArray = strMsg
                        Else
                            fs_notdeletedGUIDArray = fs_notdeletedGUIDArray + "," + strMsg
                        End If
                        Exit Sub
                    End If
                End If
            End If
            'If Record associated with Vendor Bill the Vendor bill cannot be updated.
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                lsVBChkSQL = "SELECT VendorBillID FROM ExpenseLog WHERE ELID =  '{" + Replace(pELID, "'", "''") + "}';"
            Else
                lsVBChkSQL = "SELECT VendorBillID FROM ExpenseLog WHERE ELID = {guid {" + Replace(pELID, "'", "''") + "}};"
            End If

            lsVBID = ""
            lsVBID = mdlGProc.gf_ExecuteQueryScalar(lsVBChkSQL, Session("cnGlobal"))
            ' Any vendor bill ID on the entry blocks the delete.
            If lsVBID <> "" Then
                strMsg = pELID & "," + "This entry can not be deleted due to vendor bill."
                If fs_notdeletedGUIDArray = "" Then
                    fs_notdeletedGUIDArray = strMsg
                Else
                    fs_notdeletedGUIDArray = fs_notdeletedGUIDArray + "," + strMsg
                End If
            Else
                Dim el As WebSuite.BQExpenseLog.ExpenseEntry

                If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                    el = New WebSuite.BQExpenseLog.ExpenseEntry(Session("cnGlobal"), WebSuite.BQExpenseLog.DataBaseType.MSAccess)
                Else
                    el = New WebSuite.BQExpenseLog.ExpenseEntry(Session("cnGlobal"), WebSuite.BQExpenseLog.DataBaseType.SQL)
                End If

                ' The entry's project totals are backed out through ProjectTable.
                If el.GetExpenseEntryDetails(pELID) Then
                    ' OleDb binds "?" placeholders by position, so the parameter name is only a
                    ' label; ProjectTable is replaced only when the project row is found.
                    Dim da_Project As New OleDbDataAdapter("SELECT * FROM Project WHERE ProjectID = ?", CType(Session("cnGlobal"), OleDbConnection))
                    Dim dt_Project As New DataTable
                    da_Project.SelectCommand.Parameters.AddWithValue("@ProjectID", el.ProjectID)
                    da_Project.Fill(dt_Project)
                    If dt_Project.Rows.Count > 0 Then el.ProjectTable = dt_Project
                End If
                ' The delete runs even when the entry details could not be loaded, in which case
                ' ProjectTable is left as it was.
                el.DeleteExpenseEntry(pELID)

                '**************************************************************
                ' Delete the official doc if it is directly linked.
                mdlGProc.gf_DeleteFromWorkFlow(pELID, True, Nothing, 7)   '7 is the expense ID in the DB. 


                'change history
                mdlGProc.gp_ChangeIDHistoryAddRecord(1, "ExpenseLog", pELID, pELID, Session("gs_UserID"))
                ' The success message is added to the deleted list only after the delete, the
                ' workflow removal and the history record have run.
                strMsg = pELID & "," + "This entry was deleted sucessfully."
                If fs_deletedGUIDArray = "" Then
                    fs_deletedGUIDArray = strMsg
                Else
                    fs_deletedGUIDArray = fs_deletedGUIDArray + "," + strMsg
                End If
            End If
        Else
            ' Without delete permission, nothing is queried and only the refusal message is
            ' recorded.
            strMsg = pELID & "," + "This entry can not be deleted due to security permissions."
            If fs_notdeletedGUIDArray = "" Then
                fs_notdeletedGUIDArray = strMsg
            Else
                fs_notdeletedGUIDArray = fs_notdeletedGUIDArray + "," + strMsg
            End If
        End If

    End Sub

#End Region
End Class
