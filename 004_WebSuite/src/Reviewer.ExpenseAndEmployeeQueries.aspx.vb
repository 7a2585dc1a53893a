' Builds the SQL query behind the reviewer grid for expense entries, and sets the grid's header
' tooltips and sort flag. ff_getELQuery writes the column list, then builds a WHERE clause from
' the date dropdowns, the status checkboxes, session permissions and the "view by" choice. For
' most view-by choices it calls ff_GetEmpQuery, which returns an employee or project subquery used
' in an IN (...) filter. The WHERE clause is stored in Session("ELRevSqlWhere") and is also
' appended to the returned query. The two grid handlers only record a sort choice in view state
' and label header cells; they never touch the query.
Imports System.Data.OleDb
Imports System.Web.UI.WebControls
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared

Partial Public Class Reviewer
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Builds the full expense SELECT from the page's filter controls. The WHERE part is also saved
    ''' to Session("ELRevSqlWhere"). Any exception goes on to the caller.
    ''' </summary>
    Private Function ff_getELQuery() As String
        Dim sReturn As String = String.Empty
        Dim sSQLRev As String
        Dim sFromDate As String
        Dim sToDate As String
        Try

            ' Columns get generic aliases (TYPE, ID, ItemID, dDate, BRate, ...), and the literal
            ' 'Expense' sets every row's TYPE. CRate and Units feed CAmount = ELCost*ELUnits, so 3
            ' units at a cost of 12.50 give CAmount 37.50.
            sSQLRev = "SELECT 'Expense' as TYPE, ExpenseLog.ELID as ID, ExpenseLog.EmployeeID as EmployeeID, " _
                & "ExpenseLog.ProjectID  as ProjectID, ExpenseLog.ExpID as ItemID, ExpenseLog.ELUnits  as Units, ExpenseLog.ELDescription as Description, " _
                & " ExpenseLog.ELDate as dDate, ExpenseLog.ELBillable as  Billed, ExpenseLog.ELCost as CRate," _
                & "ExpenseLog.ELChgAmt  as BRate, ExpenseLog.ApprovalStatus  as ApprovalStatus, ExpenseLog.ApprovedBy  as ApprovedBy, ExpenseLog.ELPosted as Approved, " _
                & " TransactionTable.TransactionInvNum as InvNum, ExpenseLog.ELBilled as BillStatus, ELMemoFlag as MemoExists, " _
                & "ShowMemoOnInvoice, ShowMemoOnJournal, ExpenseLog.VendorBillID as VendorBillID, CreatedOn,ELMemo AS Memo22,  " _
                & "ExpenseLog.Other1, ExpenseLog.Other2, ExpenseLog.Other3 "

            ' OT and CT are fixed at 0 and aHours repeats ELUnits, so expense rows still supply
            ' the overtime, comp-time and hours columns that the grid header labels.
            sSQLRev &= " ,ExpenseLog.ELMarkup as MU, ExpenseLog.ELChgAmt as ChgAmount, ExpenseLog.ELXtra as Xtra, 0 as OT, 0 as CT,  "
            sSQLRev &= " ExpenseLog.ELFlag1 as Flag1, ExpenseLog.ELFlag2 as Flag2, ExpenseLog.ELFlag3 as Flag3,ExpenseLog.ELCost*ExpenseLog.ELUnits as CAmount,ExpenseLog.HasLinkedFiles, ExpenseLog.Classification,ExpenseLog.ELUnits as aHours"

            ' The LEFT JOIN keeps expenses that have no TransactionTable row; for those rows
            ' InvNum comes back NULL.
            sSQLRev &= " FROM ExpenseLog " _
                & " LEFT JOIN TransactionTable ON ExpenseLog.TransactionID = " _
                & " TransactionTable.TransactionID "

            ' From here on sReturn holds only the WHERE clause. It starts with the date range, and
            ' every later filter is appended with AND.
            sReturn = " WHERE (ExpenseLog.ELDate BETWEEN "
            ' gf_ConvertDateToString combines the three dropdown values, and the result goes
            ' through MakeUSDATE before it is placed in the date literal.
            sFromDate = gf_ConvertDateToString(Me.ddFromDay.SelectedValue.Trim(), _
                                                Me.ddFromMonth.SelectedValue.Trim(), _
                                                Me.ddFromYear.SelectedValue.Trim())
            sToDate = gf_ConvertDateToString(Me.ddToDay.SelectedValue.Trim(), _
                                             Me.ddToMonth.SelectedValue.Trim(), _
                                             Me.ddToYear.SelectedValue.Trim())

            ' Any provider other than "SQL" (compared in upper case) gets #-delimited date
            ' literals, as Jet/Access SQL expects; the SQL provider gets quoted strings. BETWEEN
            ' includes both end dates.
            If UCase(Session("gs_DataProvider")) <> "SQL" Then
                sReturn = sReturn & "#" & MakeUSDATE(sFromDate, False) & "# AND " _
                        & "#" & MakeUSDATE(sToDate, False) & "#)"
            Else
                sReturn = sReturn & "'" & MakeUSDATE(sFromDate, False) & "' AND '" _
                        & MakeUSDATE(sToDate, False) & "')"
            End If

            ' The checkbox filters are independent and all joined with AND, so ticking both halves
            ' of a pair (billed-only and unbilled-only) gives a condition no row can meet. 'P'
            ' marks a billed entry; NULL or any other value counts as unbilled.
            If Me.chkBilledOnly.Checked = True Then
                sReturn &= " AND (ExpenseLog.ELBilled = 'P') "
            End If

            If Me.chkUnBilledOnly.Checked = True Then
                sReturn &= " AND (ExpenseLog.ELBilled IS NULL OR ExpenseLog.ELBilled <> 'P') "
            End If

            ' ELPosted uses -1 for true, so approved means -1. A NULL ELPosted matches neither
            ' this filter nor the unapproved one, because SQL comparisons with NULL are never
            ' true.
            If Me.chkApprovedOnly.Checked = True Then
                sReturn &= " AND (ExpenseLog.ELPosted = -1) "
            End If

            If Me.chkUnApprovedOnly.Checked = True Then
                sReturn &= " AND (ExpenseLog.ELPosted <> -1) "
            End If

            ' ApprovalStatus codes used in this file: 1 is submitted, 4 is rejected, 2 is the
            ' status shown by the "Approved By" view, and NULL or 0 is unsubmitted.
            If Me.chkSubmittedOnly.Checked = True Then
                sReturn &= " AND (ExpenseLog.ApprovalStatus = 1) "
            End If

            If Me.chkUnSubmittedOnly.Checked = True Then
                sReturn &= " AND ((ExpenseLog.ApprovalStatus IS NULL) OR (ExpenseLog.ApprovalStatus = 0)) "
            End If

            If Me.chkRejectedOnly.Checked = True Then
                sReturn &= " AND (ExpenseLog.ApprovalStatus = 4) "
            End If

            If Chck_ShowVendorBills.Checked = True Then
                sReturn &= " AND (ExpenseLog.VendorBillID is not null) "
            End If

            ' ELBillable is -1 for billable entries and 0 for non-billable ones.
            If Chck_ShowBillableOnly.Checked = True Then
                sReturn &= " AND (ExpenseLog.ELBillable=-1) "
            End If

            If Chck_ShowNonBillableOnly.Checked = True Then
                sReturn &= " AND (ExpenseLog.ELBillable=0) "
            End If

            ' Without the read-all-data right, rows are limited to the current user's own entries.
            ' When the manager right is set, entries of employees whose EmpManager is the user are
            ' included as well.
            If Session("giELReadAllEmpData") = False Then
                If Session("gi_ELAllow_RUD_EmpMNGR") = True Then
                    sReturn = sReturn & " AND ((ExpenseLog.EmployeeID = '" & Session("gs_UserID").ToString & "') " _
                            & "OR (ExpenseLog.EmployeeID in (Select EmployeeID from Employee where EmpManager='" & Session("gs_UserID").ToString & "'))) "
                Else
                    sReturn = sReturn & " AND (ExpenseLog.EmployeeID = '" & Session("gs_UserID").ToString & "') "
                End If
            End If

            ' The view-by choice decides what the ff_GetEmpQuery subquery restricts. Project
            ' labels ("<label>s" or "<label> Groups") filter ProjectID, "Approved By" skips the
            ' subquery, and every other choice filters EmployeeID. For example, with a project
            ' label of "Job", both "Jobs" and "Job Groups" take the project branch.
            If Me.cmbViewBy.Text = Session("gs_Project_CusLabels_0") & "s" Or Me.cmbViewBy.Text = Session("gs_Project_CusLabels_0") & " Groups" Then
                sReturn = sReturn & " AND ExpenseLog.ProjectID IN (" & Me.ff_GetEmpQuery & ")"
            ElseIf Me.cmbViewBy.Text = "Approved By" Then
                ' This view shows only status-2 entries. The ApprovedBy range applies only when
                ' both From and To are filled, and it is an inclusive string comparison with
                ' single quotes doubled.
                sReturn = sReturn & " AND ExpenseLog.ApprovalStatus=2 "
                If Me.txtFrom.Text <> "" And Me.txtTo.Text <> "" Then
                    sReturn = sReturn & " AND (ExpenseLog.ApprovedBy " _
                    & "Between '" & Replace(Me.txtFrom.Text, "'", "''") & "' and  '" & Replace(Me.txtTo.Text, "'", "''") & "')"

                End If
            Else
                sReturn = sReturn & " AND ExpenseLog.EmployeeID IN (" & Me.ff_GetEmpQuery & ")"
            End If

            ' When this view-state flag is set, rows are further limited to projects whose
            ' Project.EmployeeID is the current user, on top of all the filters above.
            If ViewState("giViewTEndExpForProjsImanage") = True Then
                sReturn = sReturn + " AND ( ExpenseLog.ProjectID IN (SELECT ProjectID FROM Project WHERE EmployeeID='" & Session("gs_UserID").ToString & "')) "
            End If
            ' The WHERE clause is stored before it is joined to the column list, so the session
            ' holds only the filters.
            Session("ELRevSqlWhere") = sReturn

            sSQLRev = sSQLRev & sReturn

            Return sSQLRev
        Catch ex As Exception
            ' Throw without an argument rethrows the exception with its original stack trace.
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Returns a one-column SELECT (EmployeeID or ProjectID) that ff_getELQuery embeds inside IN
    ''' (...). On any exception it returns an empty string.
    ''' </summary>
    Private Function ff_GetEmpQuery() As String
        Dim bFlag As Boolean
        Dim iCount As Int16
        Dim iLst As Int16
        Dim sSQLEmp As String
        Dim sViewBy As String
        ' Sixteen slots (0–15) are filled from security setting 16. Each slot defaults to 1, so a
        ' missing entry counts as allowed.
        Dim arrySecurity(15) As Byte
        Dim bolAllowUserAccess As Boolean
        Dim EmpSecured As String

        Try
            sViewBy = cmbViewBy.Text

            sSQLEmp = "SELECT EmployeeID FROM Employee"

            For iLst = 0 To arrySecurity.Length - 1
                ' The string "1" is converted to Byte 1 on assignment.
                arrySecurity(iLst) = "1"
            Next

            EmpSecured = gf_GetSecuritySettings(16, Session("gs_UserID"), Session("cnGlobal"), True, False)

            ' Empty fields between pipes become 1. Replace runs three times because one pass skips
            ' overlapping matches: "|0|||" becomes "|0|1||" after one pass and "|0|1|1|" after the
            ' second.
            EmpSecured = EmpSecured.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")


            ' Mid with length Len-2 drops both the leading and the final character, so "|0|1|1|"
            ' becomes "0|1|1".
            If Left(EmpSecured, 1) = "|" Then
                EmpSecured = Mid(EmpSecured, 2, EmpSecured.Length - 2)
            End If

            ' Stepping by 2 reads every other character, which assumes each field is a single
            ' character between single pipes; "0|1|1" fills slots 0, 1 and 2 with 0, 1 and 1. A
            ' character that cannot convert to Byte leaves its slot at 1, and fields beyond the
            ' sixteenth raise an index error that is swallowed.
            For iLst = 0 To CInt(Len(Trim(EmpSecured)) - 1) Step 2
                Try
                    arrySecurity(iCount) = "1"
                Catch
                End Try

                Try
                    arrySecurity(iCount) = EmpSecured.Substring(iLst, 1)
                Catch

                End Try
                iCount += 1
            Next

            bolAllowUserAccess = True
            ' Project access is unrestricted when the license has fewer than 5 paid users or when
            ' slot 14 is 1. Otherwise the EmployeeControl join in the project cases below can
            ' apply.
            If TimeLockRegLic.gvi_NumOfPaidUsers < 5 Then
                bolAllowUserAccess = True
            ElseIf arrySecurity(14) = 1 Then
                bolAllowUserAccess = True
            Else
                bolAllowUserAccess = False
            End If

            ' The case labels are built from session custom labels, so the text that matches
            ' depends on those settings. A choice that matches no case keeps the all-employees
            ' SELECT set earlier.
            Select Case cmbViewBy.SelectedItem.Text
                Case "All " & Session("gs_Employee_CusLabels_0") & "s and " & Session("VNDRCustonLabel") & "s"
                    ' If either range box is empty, there is no ID range. Otherwise BETWEEN does
                    ' an inclusive string comparison on EmployeeID, with quotes doubled.
                    If Me.txtFrom.Text = "" Or Me.txtTo.Text = "" Then
                        sSQLEmp = "SELECT EmployeeID " _
                        & " FROM Employee "

                    Else
                        sSQLEmp = "SELECT EmployeeID " _
                        & "FROM Employee where EmployeeID " _
                        & "Between '" & Replace(Me.txtFrom.Text, "'", "''") & "' AND '" & Replace(Me.txtTo.Text, "'", "''") _
                        & "'"
                    End If

                ' isSub=0 selects regular employees and isSub=-1 selects the vendor records. The
                ' vendor-group case below tests IsSub<>0 instead.
                Case Session("gs_Employee_CusLabels_0") & "s Only"
                    If Me.txtFrom.Text = "" Or Me.txtTo.Text = "" Then
                        sSQLEmp = "SELECT EmployeeID " _
                        & "FROM Employee where isSub=0"

                    Else
                        sSQLEmp = "SELECT EmployeeID " _
                        & " FROM Employee where EmployeeID " _
                        & "Between '" & Replace(Me.txtFrom.Text, "'", "''") & "' AND '" & Replace(Me.txtTo.Text, "'", "''") _
                        & "' AND isSub=0"
                    End If

                Case Session("VNDRCustonLabel") & "s Only"
                    If Me.txtFrom.Text = "" Or Me.txtTo.Text = "" Then
                        sSQLEmp = "SELECT EmployeeID " _
                        & "FROM Employee where isSub=-1"

                    Else
                        sSQLEmp = "SELECT EmployeeID " _
                        & "  FROM Employee where EmployeeID " _
                        & "Between '" & Replace(Me.txtFrom.Text, "'", "''") & "' AND '" & Replace(Me.txtTo.Text, "'", "''") _
                        & "' AND isSub=-1"
                    End If

                Case Session("gs_Employee_CusLabels_0") & " Groups"
                    If Me.cmbFrom.Text = "" Or Me.cmbTo.Text = "" Then
                        sSQLEmp = "SELECT EmployeeID " _
                        & " FROM Employee where isSub=0"

                    Else
                        ' The combo text is split on " |. " and the first part is used as the
                        ' group ID, so "G01 |. Field Staff" yields "G01". DISTINCT removes repeats
                        ' when an employee belongs to several groups in the range.
                        sSQLEmp = "SELECT Distinct Employee.EmployeeID FROM Employee " _
                                   & "LEFT JOIN employeeGroupDetail ON " _
                                   & " employeeGroupDetail.EmployeeID=Employee.EmployeeID " _
                                   & " WHERE EGID between '" & Replace(Split(Me.cmbFrom.Text, " |. ")(0), "'", "''") & "' AND '" _
                                   & Replace(Split(Me.cmbTo.Text, " |. ")(0), "'", "''") & "' AND Employee.IsSub=0"
                    End If

                Case Session("VNDRCustonLabel") & " Groups"
                    If Me.cmbFrom.Text = "" Or Me.cmbTo.Text = "" Then
                        sSQLEmp = "SELECT EmployeeID " _
                        & " FROM Employee where isSub=-1"

                    Else
                        sSQLEmp = "SELECT Distinct Employee.EmployeeID FROM Employee " _
                                   & "LEFT JOIN EmployeeGroupDetail ON " _
                                   & " EmployeeGroupDetail.EmployeeID=Employee.EmployeeID " _
                                   & " WHERE EGID between '" & Replace(Split(Me.cmbFrom.Text, " |. ")(0), "'", "''") & "' AND '" _
                                   & Replace(Split(Me.cmbTo.Text, " |. ")(0), "'", "''") & "' AND Employee.IsSub<>0"
                    End If

                Case Session("gs_Project_CusLabels_0") & "s"

                    bFlag = True


                    If Me.txtFrom.Text = "" Or Me.txtTo.Text = "" Then
                        sSQLEmp = "SELECT ProjectID "
                        sSQLEmp = sSQLEmp & "FROM Project "

                        ' This join limits projects to those with an EmployeeControl row of
                        ' ControlType 1 for the user. It applies only when access is not
                        ' unrestricted, security is on, and the user is not SUPERVISOR (compared
                        ' case-insensitively).
                        If bolAllowUserAccess = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                            sSQLEmp = sSQLEmp & "INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE ControlType = 1 AND EmployeeControl.EmployeeID = '" & Session("gs_UserID") & "') EC "
                            sSQLEmp = sSQLEmp & "ON Project.ProjectID = EC.ControlID "
                        End If

                    Else
                        sSQLEmp = "SELECT ProjectID  "
                        sSQLEmp = sSQLEmp & "FROM Project "

                        If bolAllowUserAccess = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                            sSQLEmp = sSQLEmp & "INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE ControlType = 1 AND EmployeeControl.EmployeeID = '" & Session("gs_UserID") & "') EC "
                            sSQLEmp = sSQLEmp & "ON Project.ProjectID = EC.ControlID "
                        End If


                        sSQLEmp = sSQLEmp & "WHERE ProjectID BETWEEN '" & Replace(Me.txtFrom.Text, "'", "''") & "' " _
                              & "AND '" & Replace(Me.txtTo.Text, "'", "''") & "' "
                    End If

                Case Session("gs_Project_CusLabels_0") & " Groups"

                    bFlag = True

                    If Me.cmbFrom.Text = "" Or Me.cmbTo.Text = "" Then
                        sSQLEmp = "SELECT ProjectID " _
                            & " FROM Project "

                        If bolAllowUserAccess = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                            sSQLEmp = sSQLEmp & "INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE ControlType = 1 AND EmployeeControl.EmployeeID = '" & Session("gs_UserID") & "') EC "
                            sSQLEmp = sSQLEmp & "ON Project.ProjectID = EC.ControlID "
                        End If
                    Else
                        ' The security join is placed after the LEFT JOIN and before WHERE so the
                        ' assembled statement stays in valid clause order.
                        sSQLEmp = "SELECT DISTINCT Project.ProjectID FROM Project "
                        sSQLEmp = sSQLEmp & "LEFT JOIN ProjectGroupDetail ON "
                        sSQLEmp = sSQLEmp & " ProjectGroupDetail.ProjectID=Project.ProjectID "

                        If bolAllowUserAccess = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                            sSQLEmp = sSQLEmp & "INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE ControlType = 1 AND EmployeeControl.EmployeeID = '" & Session("gs_UserID") & "') EC "
                            sSQLEmp = sSQLEmp & "ON Project.ProjectID = EC.ControlID "
                        End If


                        sSQLEmp = sSQLEmp & " WHERE PGID between "
                        sSQLEmp = sSQLEmp & "'" & Replace(Split(Me.cmbFrom.Text, " |. ")(0), "'", "''") & "' AND '" _
                                            & Replace(Split(Me.cmbTo.Text, " |. ")(0), "'", "''") & "' "
                    End If

            End Select

            Return sSQLEmp

        Catch ex As Exception
            Return String.Empty
        End Try
    End Function

    Protected Sub grdReviewer_ItemCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles grdReviewer.ItemCommand
        ' Only a Sort command with the argument SortApproved stores "Approved"; any other grid
        ' command clears the stored sort expression.
        If e.CommandName = "Sort" And e.CommandArgument = "SortApproved" Then
            ViewState("SortExpression") = "Approved"
        Else
            ViewState("SortExpression") = Nothing
        End If
    End Sub

    Private Sub grdReviewer_ItemCreated(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles grdReviewer.ItemCreated
        Dim item As DataGridItem = e.Item

        ' Header tooltips are set by fixed column position, so the grid needs at least 39 columns
        ' (0–38) or Cells indexing throws. Adding or moving a grid column means shifting these
        ' indexes to match.
        If item.ItemType = ListItemType.Header Then
            item.Cells(0).ToolTip = "click to select all"
            item.Cells(1).ToolTip = "Time / Expense Date"
            item.Cells(2).ToolTip = "Employee ID"
            item.Cells(3).ToolTip = "Project ID"
            item.Cells(4).ToolTip = "Service / Expense ID"
            item.Cells(5).ToolTip = "Description"
            item.Cells(6).ToolTip = "Hrs./ Units"
            item.Cells(7).ToolTip = "Cost Rate"
            item.Cells(8).ToolTip = "Bill Rate"
            item.Cells(9).ToolTip = "Invoice Number"
            item.Cells(10).ToolTip = "Amount"
            item.Cells(11).ToolTip = "Billable"
            item.Cells(12).ToolTip = "Memo Status"
            item.Cells(13).ToolTip = "Type (Time or Expense)"
            item.Cells(14).ToolTip = "Approval Status"
            item.Cells(15).ToolTip = "Bill Status"
            item.Cells(16).ToolTip = "TEEXPID"
            item.Cells(17).ToolTip = "Approved By"
            item.Cells(18).ToolTip = "Approved Entries"
            item.Cells(19).ToolTip = "Memo On Invoice"
            item.Cells(20).ToolTip = "Memo On Journal"
            item.Cells(21).ToolTip = "Vendor Bill"

            item.Cells(22).ToolTip = "Cost Amount"

            item.Cells(23).ToolTip = "Save your memo"

            item.Cells(24).ToolTip = "Other 1"
            item.Cells(25).ToolTip = "Other 2"
            item.Cells(26).ToolTip = "Other 3"

            item.Cells(27).ToolTip = "Mark Up / Write Up Write Down"
            item.Cells(28).ToolTip = "Xtra"
            item.Cells(29).ToolTip = "Over Time"
            item.Cells(30).ToolTip = "Comp Time"

            item.Cells(31).ToolTip = "Flag 1"
            item.Cells(32).ToolTip = "Flag 2"
            item.Cells(33).ToolTip = "Flag 3"

            item.Cells(34).ToolTip = "Created On Date"
            item.Cells(35).ToolTip = "Link File attached if any"
            item.Cells(36).ToolTip = "Classification"
            item.Cells(37).ToolTip = "aHours"
            item.Cells(38).ToolTip = "Click the Blue icon to view more details"

        End If
    End Sub

End Class
