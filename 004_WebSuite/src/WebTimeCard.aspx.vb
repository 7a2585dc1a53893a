' Pastes copies of the time entries checked in gridTE back into the time-entry table, either
' unchanged or altered by paste-special options that an earlier step leaves in session.
' fp_PasteTEntries runs one of two passes. When the options ask for a copy to an employee group,
' it walks each member of that group and, for each member, the checked grid rows. Otherwise it
' walks the checked rows once. Each copy starts as a column-for-column duplicate of its source row
' in fdt_PasteTC, gets a new TEID, reset billing and link fields and an approval state, and must
' pass project, prevent-rule, closing-date, limit and memo tests before it is staged. All staged
' rows are saved by one fda_CopyPaste.Update, then the grid is refreshed and the session options
' are cleared.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Resources
Imports System.Data
Imports System.Data.OleDb
Imports System.Data.SqlClient

Partial Public Class TC1_AJAX
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Reports results and refusals through Alert.Show rather than through a return value. When
    ''' copy permission is refused, it returns before any data is read or written.
    ''' </summary>
    Private Sub fp_PasteTEntries(ByVal frm As Object)
        ' Chr(254) separates the fields of the paste-special string held in session. An option
        ' value that contained this character would shift every later field to the wrong position.
        Dim ls_Delim As Char = Chr(254)
        Dim ls_actCpObjIDs() As String
        Dim cpProjID() As String
        Dim l_ArrInd As Integer
        ' Filled from the FRMTIMECARD_ALLOW_ZEROHOUR_ENTRY setting. When it is False, rows with
        ' zero in grid column 7 or 8 are not copied.
        Dim lb_AllowZeroHours As Boolean

        Dim lb_CopyTEDate As Boolean = False
        Dim lb_isCopytoDifActivity As Boolean = False
        Dim lb_SkipSameEmp As Boolean
        Dim lb_CopyTEEmployee, lb_isCopytoMultiEmp, lb_MoveDateForward, lb_MoveDateBack As Boolean
        Dim ls_CopyDay, ls_CopyTEPRoject, ls_CopyEmployee, ls_CopyGroup, ls_DaysForward, ls_DaysBack, ls_CopyProjName, ls_CopyBillRate, ls_CopyCostRate As String
        lb_CopyTEEmployee = False : lb_isCopytoMultiEmp = False : lb_MoveDateForward = False : lb_MoveDateBack = False
        ls_CopyDay = "" : ls_CopyTEPRoject = "" : ls_CopyEmployee = "" : ls_CopyGroup = "" : ls_DaysForward = ""
        ls_DaysBack = "" : ls_CopyProjName = "" : ls_CopyBillRate = "" : ls_CopyCostRate = ""
        ' The options are positional: indexes 0 to 6 are flags read with CBool, and 7 to 15 are
        ' strings. An empty or absent value leaves every option at its False or empty default.
        ' This parsing sits before the Try, so a short or malformed string throws out of the
        ' method without running the cleanup in Finally.
        If Session("pastespecial_okdetails") <> "" Then
            ls_actCpObjIDs = Session("pastespecial_okdetails").ToString().Split(ls_Delim)
            ' CBool accepts "True" and "False" and numeric text such as "0" or "-1". Any other
            ' text throws.
            lb_CopyTEDate = CBool(ls_actCpObjIDs(0))
            lb_isCopytoDifActivity = CBool(ls_actCpObjIDs(1))
            lb_CopyTEEmployee = CBool(ls_actCpObjIDs(2))
            lb_isCopytoMultiEmp = CBool(ls_actCpObjIDs(3))
            lb_SkipSameEmp = CBool(ls_actCpObjIDs(4))
            lb_MoveDateForward = CBool(ls_actCpObjIDs(5))
            lb_MoveDateBack = CBool(ls_actCpObjIDs(6))

            ' These stay strings until they are used. ls_CopyDay becomes a date, the day counts
            ' become numbers inside AddDays, and the rates become Single.
            ls_CopyDay = ls_actCpObjIDs(7)
            ls_CopyTEPRoject = ls_actCpObjIDs(8)
            ls_CopyEmployee = ls_actCpObjIDs(9)
            ls_CopyGroup = ls_actCpObjIDs(10)
            ls_DaysForward = ls_actCpObjIDs(11)
            ls_DaysBack = ls_actCpObjIDs(12)
            ls_CopyProjName = ls_actCpObjIDs(13)
            ls_CopyBillRate = ls_actCpObjIDs(14)
            ls_CopyCostRate = ls_actCpObjIDs(15)
        End If
        ' i records that at least one row was dropped for falling on or before the closing date,
        ' for a single alert at the end. lb_isCopiedBoth marks that the group pass ran, so the
        ' single pass is skipped.
        Dim lb_isCopiedBoth, i As Boolean
        i = False
        ' The permission test comes first, so a refused user changes nothing and the session
        ' options are left in place.
        If Session("fbAllowCopyPate") = False Then
            Alert.Show("You do not have permission to copy time.", "alert")
            Return
        End If
        ' When fbAllowNegativeEntry is False, rows with a negative value in grid column 7 or 8 are
        ' skipped in both passes.
        fbAllowNegativeEntry = Session("AllowNegTE")
        ' "0" is passed as the default value. The Boolean result decides whether zero-valued rows
        ' may be copied.
        lb_AllowZeroHours = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_ALLOW_ZEROHOUR_ENTRY", "0", False, "")
        l_ArrInd = 0
        Try
            Dim lb_CusFieldCopy As Boolean = False
            ' Counts the rows actually staged across both passes. It drives the 30-row cap and the
            ' wording of the prevent-rule alert.
            Dim AllFld_CopiedCounter As Short = 0
            Dim lb_newRowadded As Boolean = False
            lb_isCopiedBoth = False
            ' Holds the last prevent-rule refusal message. Despite its name, only the
            ' PreventEntries tests set it.
            Dim ls_CopyHasNegativeentry As String = ""
            ' ProjAutoApprove and EmpAutoApprove hold -1 when auto-approval is on and 0 when it is
            ' off, because CBool True stored in a Short becomes -1.
            Dim ProjAutoApprove As Short = 0
            Dim EmpAutoApprove As Short = 0
            Dim AllowToApproveTEs As Boolean = True
            ' Collects new TEIDs as a comma-separated list for the single pass. The list is
            ' written to ViewState after each staged copy.
            Dim ls_PastedGuidIDs As String = ""
            Dim ls_ProjStatus As String = ""

            Dim CpFromRows() As DataRow
            Dim recd_Copy As DataRow
            Dim sqlstr As String
            Dim drCopy As OleDbDataReader
            Dim COpyEmpstaff_cmd As OleDbCommand
            Dim ls_strTEDate As String
            Dim ldt_TEDate As DateTime
            Dim ls_TEGUIDval As String
            Dim li As Short
            Dim lb_fromLoop As Boolean
            Dim ProjContpe As String
            Dim ls_EmpIDtoCopy, ls_ProjTobeCopied As String
            ' The loops look up each checked row's TEID in fdt_PasteTC, and the final Update
            ' writes that same table back. The table must therefore hold the source rows and be
            ' bound to fda_CopyPaste before the loops run.
            fp_FillDatasetWithToBeCopiedRows()

            fbGridFillInProgress = True
            ' These are the rates parsed from the paste-special text. They replace the source
            ' row's rates in the single pass only when lb_CusFieldCopy is set.
            Dim ldec_bRate, ldec_cRAte As Single
            ' Paste-special rates are used only when copying to another employee. A non-numeric
            ' rate throws into the Catch and ends the paste with an alert.
            If fbCopyAsIs = False Then

                ' For example, a bill-rate string of "125.5" becomes 125.5 here. lb_CusFieldCopy
                ' then makes the single pass overwrite TEBillRate, TECostRate and EmployeeID
                ' together.
                If lb_CopyTEEmployee Then
                    ldec_bRate = ls_CopyBillRate
                    ldec_cRAte = ls_CopyCostRate
                    lb_CusFieldCopy = True
                End If
            End If

            lb_newRowadded = False
            Dim empID As String = ""
            ' Group pass: it runs only in paste-special mode with the copy-to-multiple-employees
            ' flag. Every member of group ls_CopyGroup may receive a copy of each qualifying
            ' checked row.
            If fbCopyAsIs = False Then 'only for copy fill with
                If lb_isCopytoMultiEmp Then
                    ' With lb_SkipSameEmp set, a row that already belongs to the member being
                    ' processed is not copied to that member, so no one receives a duplicate of
                    ' their own entry.
                    lb_fromLoop = lb_SkipSameEmp
                    ' This is set before the query, so the single pass is skipped even when the
                    ' group has no members or no row qualifies.
                    lb_isCopiedBoth = True
                    ' Returns each member's bill rate and a cost rate already multiplied by
                    ' OverheadFactor; for example, a cost rate of 40 with a factor of 1.5 gives
                    ' the copy 60. The group ID is bound as a positional OLE DB parameter.
                    sqlstr = "SELECT Employee.EmployeeID, Employee.EmpBillRate, Employee.EmpCostRate*Employee.OverheadFactor AS EmpCostRate FROM Employee INNER JOIN (EmployeeGroup INNER JOIN EmployeeGroupDetail ON EmployeeGroup.EGID = EmployeeGroupDetail.EGID) ON Employee.EmployeeID = EmployeeGroupDetail.EmployeeID WHERE EmployeeGroup.EGID=?;"
                    COpyEmpstaff_cmd = New OleDbCommand(sqlstr, Session("cnGlobal"))
                    COpyEmpstaff_cmd.Parameters.AddWithValue("@EGID", ls_CopyGroup)
                    drCopy = COpyEmpstaff_cmd.ExecuteReader()
                    ' The Finally closes the reader and disposes the command whether the loop ends
                    ' normally, by Exit While, or by an exception.
                    Try
                    While drCopy.Read()
                        ' ls_CopyDay is converted to a date for each member when it is given. The
                        ' row date is replaced with it only later, when lb_CopyTEDate is set.
                        If ls_CopyDay <> "" Then
                            ldt_TEDate = ls_CopyDay
                        End If
                        empID = ""
                        ' For the current member, every grid row is tested in turn. A failed test
                        ' skips the row for this member only, except for the tests that use Exit
                        ' While.
                        For li = 0 To gridTE.Items.Count - 1
                            'Assignment 0007767, Dont paste entries to inactive project
                            ls_ProjStatus = gf_ExecuteQueryScalar("select ProjectStatus from project where projectid='" & gridTE.Items(li).Cells(5).Text.Trim.Replace("'", "''") & "'", Session("CnGlobal"))
                            ' Only checked rows whose source project, from grid column 5, has a
                            ' ProjectStatus of "active" in any letter case go on.
                            If CType(gridTE.Items(li).FindControl("chkSelected"), System.Web.UI.WebControls.CheckBox).Checked <> True Or ls_ProjStatus.ToLower <> "active" Then
                                Continue For
                            End If
                            If CType(gridTE.Items(li).FindControl("chkSelected"), System.Web.UI.WebControls.CheckBox).Checked <> True Then
                                Continue For
                            End If
                            If Not fbAllowNegativeEntry Then
                                ' The cell text is compared with 0 through late-bound conversion
                                ' to Double, so a non-numeric cell throws and the Catch ends the
                                ' whole paste.
                                If gridTE.Items(li).Cells(8).Text < 0 Or gridTE.Items(li).Cells(7).Text < 0 Then
                                    Continue For
                                End If
                            End If

                            If lb_AllowZeroHours = False Then
                                If gridTE.Items(li).Cells(8).Text = 0 Or gridTE.Items(li).Cells(7).Text = 0 Then
                                    Continue For
                                End If
                            End If
                            ' Grid column 4 holds the source employee ID. It is compared with the
                            ' trimmed member ID from the group query.
                            If lb_fromLoop And gridTE.Items(li).Cells(4).Text = Trim(CStr(drCopy("EmployeeID"))) Then
                                Continue For
                            End If
                            ' Under DCAA compliance or self-editing-only, a copy is allowed only
                            ' when the target member is the signed-in user. With neither flag, the
                            ' empty Then branch lets the row through.
                            If Not (ViewState("DCAA_Compliant") = True Or Session("giTE_SelfEditingOnly") = True) Then
                            ElseIf CBool(Session("gs_UserID") <> Trim(CStr(drCopy("EmployeeID")))) Then
                                Continue For
                            End If
                            ' For a copy to another project, a prevent rule on that target ends
                            ' the whole group pass with Exit While, since every row would fail the
                            ' same way. The memo test here reads the source row's project and the
                            ' txtTEMemo box, and an empty memo also ends the pass.
                            If lb_isCopytoDifActivity Then
                                If PreventEntries(ls_CopyTEPRoject) Then
                                    ls_CopyHasNegativeentry = "Cannot paste entries, because Prevent TE Rule is ON for the selected " & Session("gs_Project_CusLabels_0")
                                    Exit While
                                End If
                                Dim memorequired As String = gf_ExecuteQueryScalar("select MAX(TEMemoRequired) from project where ProjectID='" & gridTE.Items(li).Cells(5).Text.Trim.Replace("'", "''") & "'", Session("CnGlobal"))
                                If memorequired <> "0" Then
                                    If txtTEMemo.Text.Trim = "" Then
                                        Alert.Show("Memo is requried field., Incomplete Entry", "alert")
                                        Exit While
                                    End If
                                End If
                            Else
                                ' When the copy stays on the same project, a prevent rule on the
                                ' source project skips only this row and leaves a message for the
                                ' end.
                                If PreventEntries(gridTE.Items(li).Cells(5).Text) Then
                                    ls_CopyHasNegativeentry = "Cannot paste some entries, because Prevent TE Rule is ON"
                                    Continue For
                                End If
                                ' An empty txtTEMemo on a memo-required project raises an alert
                                ' and skips the row, so several rows can raise the same alert.
                                Dim memorequired As String = gf_ExecuteQueryScalar("select MAX(TEMemoRequired) from project where ProjectID='" & gridTE.Items(li).Cells(5).Text.Trim.Replace("'", "''") & "'", Session("CnGlobal"))
                                If memorequired <> "0" Then
                                    If txtTEMemo.Text.Trim = "" Then
                                        Alert.Show("Memo is requried field., Incomplete Entry", "alert")
                                        Continue For
                                    End If
                                End If
                            End If
                            ' Grid column 2 holds the TEID. Quotes are doubled so that the value
                            ' fits the Select filter literal, and a TEID not found in fdt_PasteTC
                            ' is quietly not copied.
                            ls_TEGUIDval = gridTE.Items(li).Cells(2).Text.Trim
                            CpFromRows = fdt_PasteTC.Select("TEID='" & ls_TEGUIDval.Replace("'", "''") & "'")
                            recd_Copy = fdt_PasteTC.NewRow

                            If CpFromRows.Length > 0 Then
                                ' Every column is copied first; the new GUID and the changes below
                                ' then overwrite single fields. The new row stays detached until
                                ' Rows.Add.
                                recd_Copy.ItemArray = CpFromRows(0).ItemArray
                                recd_Copy("TEID") = System.Guid.NewGuid()
                                ' Appends to whatever the ViewState list already holds, whereas
                                ' the single pass replaces that list with the one built in this
                                ' call.
                                ViewState("ls_PastedeGuidIDs") += recd_Copy("TEID").ToString & ","

                                'Set Values for Special Modes and add to dataset
                                recd_Copy.Item("TEBillStatus") = "N"
                                ' A copy starts unbilled, with status "N", and with no transaction
                                ' link.
                                recd_Copy("TransactionID") = DBNull.Value

                                ' Both timestamps are the current time converted to UTC through
                                ' the server's local time zone.
                                recd_Copy("LastUpdated") = System.TimeZone.CurrentTimeZone.ToUniversalTime(Now)
                                recd_Copy("CreatedOn") = System.TimeZone.CurrentTimeZone.ToUniversalTime(Now)
                                ' The member's rates from the group query replace the source row's
                                ' rates.
                                recd_Copy.Item("TEBillRate") = drCopy("EmpBillRate")
                                recd_Copy.Item("TECostRate") = drCopy("EmpCostRate")
                                Dim AutoApproveTE As String
                                AutoApproveTE = gf_ExecuteQueryScalar("select AutoApproveTE from project where projectid='" & gridTE.Items(li).Cells(5).Text.Trim.Replace("'", "''") & "'", Session("CnGlobal"))
                                ' An empty AutoApproveTE result leaves project auto-approval off;
                                ' "True" gives -1.
                                If AutoApproveTE <> "" Then
                                    ProjAutoApprove = CBool(AutoApproveTE)
                                Else
                                    ProjAutoApprove = 0
                                End If
                                ' The employee flag is read for txtEmpProj, not for the target
                                ' member, and only when that box has a value and cmbViewBy is on
                                ' its first entry. Neither changes during the loop, so the flag is
                                ' read for every row or stays 0.
                                If txtEmpProj.Text.Trim <> "" AndAlso cmbViewBy.SelectedIndex = 0 Then
                                    AutoApproveTE = gf_ExecuteQueryScalar("select MAX(AutoApproveTime) from employee where employeeid='" & txtEmpProj.Text.Trim.Replace("'", "''") & "'", Session("CnGlobal"))
                                    If AutoApproveTE <> "" Then
                                        EmpAutoApprove = CBool(AutoApproveTE)
                                    Else
                                        EmpAutoApprove = 0
                                    End If
                                End If
                                AllowToApproveTEs = Session("giAllowToApproveTEs")

                                ' For example, AutoApproveTE "True" gives -1. With
                                ' giAllowToApproveTEs True, the copy is saved posted (-1), with
                                ' ApprovalStatus 2 and the signed-in user as approver. Otherwise
                                ' it is unposted, with status 0 and no approver.
                                If (ProjAutoApprove = -1 Or EmpAutoApprove = -1) And AllowToApproveTEs = True Then
                                    recd_Copy("TEPosted") = -1
                                    recd_Copy("ApprovalStatus") = 2
                                    recd_Copy("ApprovedBy") = Session("gs_UserID")
                                Else
                                    recd_Copy("TEPosted") = 0
                                    recd_Copy("ApprovalStatus") = 0
                                    recd_Copy("ApprovedBy") = ""
                                End If

                                ' The date steps run in order: replace with ls_CopyDay, shift
                                ' forward, then shift back. Both shifts can apply, so forward "5"
                                ' with back "2" moves a row three days later.
                                If lb_CopyTEDate Then
                                    ldt_TEDate = ls_CopyDay
                                    recd_Copy.Item("TEDate") = ldt_TEDate
                                End If

                                If lb_MoveDateForward And ls_DaysForward <> "" Then
                                    ldt_TEDate = recd_Copy.Item("TEDate")
                                    ' The day count is a string converted to Double, so a
                                    ' non-numeric value throws and the Catch ends the whole paste
                                    ' with an alert.
                                    ldt_TEDate = ldt_TEDate.AddDays(ls_DaysForward)
                                    recd_Copy.Item("TEDate") = ldt_TEDate
                                End If

                                ' Multiplying the day string by -1 converts it to a Double, so "2"
                                ' becomes -2 days.
                                If lb_MoveDateBack And ls_DaysBack <> "" Then
                                    ldt_TEDate = recd_Copy.Item("TEDate")
                                    ldt_TEDate = ldt_TEDate.AddDays(-1 * ls_DaysBack)
                                    recd_Copy.Item("TEDate") = ldt_TEDate
                                End If

                                ' The closing-date test uses the final, shifted date, so a move
                                ' back can push a row into the closed period. Such rows are
                                ' dropped and flagged for one alert at the end.
                                If Session("gs_ClosingDate").ToString.Trim <> "" Then
                                    If CDate(recd_Copy("TEDate")).Date <= CDate(Session("gs_ClosingDate")) Then
                                        i = True
                                        Continue For
                                    End If
                                End If

                                ' The target project and its name come from the options. A
                                ' contract type of MARKETING or OVERHEAD, compared in upper case,
                                ' makes the copy non-billable.
                                If lb_isCopytoDifActivity Then
                                    recd_Copy.Item("ProjectID") = ls_CopyTEPRoject
                                    recd_Copy.Item("ProjectName") = ls_CopyProjName
                                    ProjContpe = UCase(ProjContractType(recd_Copy.Item("ProjectID")))
                                    If ProjContpe = "MARKETING" Or ProjContpe = "OVERHEAD" Then
                                        recd_Copy.Item("TEBill") = False
                                    End If
                                End If

                                ' Assigns the copy to the current group member.
                                recd_Copy.Item("EmployeeID") = drCopy("EmployeeID")
                                Dim sqlstring As String
                                Dim IsSub As String
                                ' The IsSub flag follows the member's own record, set to -1 or 0.
                                ' A failed lookup is ignored and leaves the value copied from the
                                ' source row.
                                Try
                                    sqlstring = "SELECT IsSub FROM Employee WHERE EmployeeID = '" & recd_Copy.Item("EmployeeID").ToString.Replace("'", "''") & "';"
                                    IsSub = gf_ExecuteQueryScalar(sqlstring, Session("CnGlobal"))
                                    If IsSub = "-1" Then
                                        recd_Copy.Item("IsSub") = -1
                                    Else
                                        recd_Copy.Item("IsSub") = 0
                                    End If
                                Catch ex As Exception
                                End Try

                                ' A rules object is built for each row against the row's target
                                ' project, for Jet (Access) or for SQL as the session's data
                                ' provider says. ff_ExceededToStopLimitPasteTE then decides from
                                ' it whether the row breaks a stop limit.
                                Dim clsTERules As BQWS_TimeEntry.TimeEntry
                                If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                                    clsTERules = New BQWS_TimeEntry.TimeEntry(Session("cnGlobal"), BQENUMS.BQWS_DataBaseType.MSAccess)
                                Else
                                    clsTERules = New BQWS_TimeEntry.TimeEntry(Session("cnGlobal"), BQENUMS.BQWS_DataBaseType.SQL)
                                End If

                                clsTERules.EvaluateTEBillableOnly = fb_EvaluateTEBillableOnly
                                clsTERules.EvaluateApplyToBHoursOnly = fb_ApplyToBHoursOnly
                                clsTERules.ProjectTable = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection) _
                                        , "SELECT * FROM Project WHERE ProjectID='" & recd_Copy.Item("ProjectID").ToString.Replace("'", "''") & "'", 0, 10, 10, False)
                                clsTERules.Tax1 = recd_Copy.Item("TeTax1")
                                clsTERules.Tax2 = recd_Copy.Item("TeTax2")
                                clsTERules.Tax3 = recd_Copy.Item("TeTax3")
                                clsTERules.BillRate = recd_Copy.Item("TEBillRate")
                                clsTERules.CostRate = recd_Copy.Item("TECostRate")
                                clsTERules.TEHours = recd_Copy.Item("TEHours")
                                Dim blnExceeded As Boolean 'Assign 0005123
                                ' A row over the stop limit is not staged. With cmbViewBy on its
                                ' second entry, the grid loop for this member ends instead of
                                ' moving on to the next row.
                                If ff_ExceededToStopLimitPasteTE(clsTERules) Then
                                    If cmbViewBy.SelectedIndex = 1 Then Exit For
                                Else
                                    Dim Ctrl_Hours As Double = 0
                                    Dim le_UnitsTobeEntered As Double = recd_Copy.Item("aHours")
                                    Dim Ctrl_HourAssigned As Double = 0
                                    ' The values this call leaves in Ctrl_Hours, Ctrl_HourAssigned
                                    ' and blnExceeded drive the control-hours test below. aHours
                                    ' is the amount being added.
                                    mdlGProc.gp_CheckControlHoursUnits(System.Web.HttpContext.Current.Session, recd_Copy.Item("ProjectID").ToString & "", recd_Copy.Item("EmployeeID").ToString & "", recd_Copy.Item("ActivityID").ToString & "", 0, Ctrl_Hours, Ctrl_HourAssigned, blnExceeded, recd_Copy.Item("TEID").ToString & "", recd_Copy.Item("TEDate").ToString & "")
                                    ' For example, 40 assigned, 38 already recorded and 4 being
                                    ' pasted give 40 - 42 = -2. If the project's StopatCtrlHrs is
                                    ' -1, the row is refused with a message saying it exceeds the
                                    ' assignment by 2 hours; otherwise it passes.
                                    If blnExceeded AndAlso Ctrl_HourAssigned > 0 AndAlso (Ctrl_HourAssigned - (Ctrl_Hours + le_UnitsTobeEntered)) < 0 Then
                                        Dim stopatCtrlHrs As String
                                        stopatCtrlHrs = gf_ExecuteQueryScalar("SELECT StopatCtrlHrs FROM Project WHERE ProjectID = '" & recd_Copy.Item("ProjectID").ToString.Replace("'", "''") & "';", Session("CnGlobal"))
                                        If stopatCtrlHrs = "-1" Then
                                            Dim sMessage As String
                                            sMessage = "By recording this time you have exceeded the assigned " + Ctrl_HourAssigned.ToString + " hours "
                                            ' Concatenation binds more loosely than arithmetic, so
                                            ' the excess is worked out before it is joined into
                                            ' the text.
                                            sMessage += ("by " & (Ctrl_Hours + le_UnitsTobeEntered) - Ctrl_HourAssigned & " hours.\n\n")
                                            sMessage += ("The settings for this " & Session("gs_Project_CusLabels_0") & " prevent you from recording time beyond the\n")
                                            sMessage += ("assigned hours. Please contact your supervisor.")
                                            Alert.Show(sMessage, "alert")
                                            Continue For
                                        End If
                                    End If

                                    ' Here the required-memo test checks the copied row's own
                                    ' TEmemo against its target project. A failing row gets an
                                    ' alert, is not added, and the loop moves on.
                                    Dim memorequired As String = gf_ExecuteQueryScalar("select MAX(TEMemoRequired) from project where ProjectID='" & recd_Copy.Item("ProjectID").ToString.Replace("'", "''") & "'", Session("CnGlobal"))
                                    If memorequired <> "0" AndAlso recd_Copy.Item("TEmemo") & "" = "" Then
                                        Alert.Show("Memo is requried field, Incomplete Entry", "alert")
                                    Else
                                        ' fp_AllowBeyondSysTime decides from the row's date
                                        ' whether the row may be added. A refused row is skipped
                                        ' with no message here.
                                        If Not fp_AllowBeyondSysTime(recd_Copy.Item("TEDate")) Then
                                            Continue For
                                        End If
                                        ' The copy gets no QBLinkID and no links or linked files,
                                        ' and WUD is set to 1.
                                        recd_Copy.Item("QBLinkID") = DBNull.Value
                                        recd_Copy.Item("WUD") = 1
                                        recd_Copy.Item("Linked") = 0
                                        recd_Copy.Item("HasLinkedFiles") = 0

                                        ' Adding the row to fdt_PasteTC only stages an insert.
                                        ' Nothing reaches the database until fda_CopyPaste.Update
                                        ' runs after both passes.
                                        fdt_PasteTC.Rows.Add(recd_Copy)

                                        If l_ArrInd > 0 Then
                                            If Array.BinarySearch(cpProjID, recd_Copy("ProjectID")) < 0 Then
                                                ReDim Preserve cpProjID(l_ArrInd)
                                                cpProjID(l_ArrInd) = recd_Copy("ProjectID")
                                                l_ArrInd = l_ArrInd + 1
                                            End If
                                        Else
                                            ReDim Preserve cpProjID(l_ArrInd)
                                            cpProjID(l_ArrInd) = recd_Copy("ProjectID")
                                            l_ArrInd = l_ArrInd + 1
                                        End If
                                        ' The cap is checked after the add, so the grid loop ends
                                        ' once the counter has passed 30.
                                        AllFld_CopiedCounter = AllFld_CopiedCounter + 1
                                        If cmbViewBy.SelectedIndex = 1 Or lb_isCopytoDifActivity Then
                                            If lb_newRowadded = True Then
                                                Exit For
                                            End If
                                        End If
                                        If AllFld_CopiedCounter > 30 Then Exit For
                                    End If
                                End If
                            End If
                        Next li
                        ' Ends the group pass as well once the cap is passed, so the remaining
                        ' members get nothing and the cap alert is shown.
                        If AllFld_CopiedCounter > 30 Then Exit While
                    End While
                    Finally
                    drCopy.Close()
                    COpyEmpstaff_cmd.Dispose()
                    End Try


                End If
            End If

            ' Single pass: it runs in copy-as-is mode, or whenever the paste-special value exists,
            ' but not after the group pass. Each checked row is copied at most once.
            If fbCopyAsIs Or Not IsNothing(Session("pastespecial_okdetails")) Then
                If lb_isCopiedBoth = False Then
                    For li = 0 To gridTE.Items.Count - 1
                        ' The active-status test reads the target project when copying to another
                        ' project, and the row's own project otherwise.
                        If lb_isCopytoDifActivity Then
                            ls_ProjStatus = gf_ExecuteQueryScalar("select ProjectStatus from project where projectid='" & ls_CopyTEPRoject.Replace("'", "''") & "'", Session("CnGlobal"))
                        Else
                            'Assignment 0007767, Dont paste entries to inactive project
                            ls_ProjStatus = gf_ExecuteQueryScalar("select ProjectStatus from project where projectid='" & gridTE.Items(li).Cells(5).Text.Trim.Replace("'", "''") & "'", Session("CnGlobal"))
                        End If

                        If CType(gridTE.Items(li).FindControl("chkSelected"), System.Web.UI.WebControls.CheckBox).Checked = True And ls_ProjStatus.ToLower = "active" Then

                            If Not fbAllowNegativeEntry Then
                                If gridTE.Items(li).Cells(8).Text < 0 Or gridTE.Items(li).Cells(7).Text < 0 Then
                                    Continue For
                                End If
                            End If
                            If lb_AllowZeroHours = False Then
                                If gridTE.Items(li).Cells(8).Text = 0 Or gridTE.Items(li).Cells(7).Text = 0 Then
                                    Continue For
                                End If
                            End If
                            ls_EmpIDtoCopy = gridTE.Items(li).Cells(4).Text.Trim
                            ls_ProjTobeCopied = gridTE.Items(li).Cells(5).Text.Trim
                            ' Paste-special mode: the target employee is ls_CopyEmployee when the
                            ' copy-to-employee flag is set, otherwise the row's own employee. The
                            ' DCAA or self-editing test then applies to that target.
                            If fbCopyAsIs = False Then
                                ls_ProjTobeCopied = gridTE.Items(li).Cells(5).Text.Trim
                                If lb_CopyTEEmployee Then
                                    ls_EmpIDtoCopy = ls_CopyEmployee
                                Else
                                    ls_EmpIDtoCopy = gridTE.Items(li).Cells(4).Text.Trim
                                End If
                                If Not (ViewState("DCAA_Compliant") = True Or Session("giTE_SelfEditingOnly") = True) Then
                                ElseIf CBool(Session("gs_UserID") <> ls_EmpIDtoCopy) Then
                                    Continue For
                                End If
                                ' A prevent rule on the target project ends the whole single pass
                                ' with Exit For. In the same-project case, a rule on the source
                                ' project skips only this row.
                                If lb_isCopytoDifActivity Then
                                    If PreventEntries(ls_CopyTEPRoject) Then
                                        ls_ProjTobeCopied = ls_CopyTEPRoject
                                        ls_CopyHasNegativeentry = "Cannot paste entries, because Prevent TE Rule is ON for the selected " & Session("gs_Project_CusLabels_0")
                                        Exit For
                                    End If
                                Else
                                    If PreventEntries(gridTE.Items(li).Cells(5).Text.Trim) Then
                                        ls_ProjTobeCopied = gridTE.Items(li).Cells(5).Text.Trim
                                        ls_CopyHasNegativeentry = "Cannot paste some entries, because Prevent TE Rule is ON"
                                        Continue For
                                    End If
                                End If
                                ' This source-project test runs in both cases, so a copy to
                                ' another project also needs the source project to allow entries.
                                If PreventEntries(gridTE.Items(li).Cells(5).Text.Trim) Then
                                    ls_ProjTobeCopied = gridTE.Items(li).Cells(5).Text.Trim
                                    ls_CopyHasNegativeentry = "Cannot paste some entries, because Prevent TE Rule is ON"
                                    Continue For
                                End If

                            Else
                                ' Copy as is: the DCAA or self-editing test reads the row's own
                                ' employee, and a prevent rule on the row's project skips the row.
                                If Not (ViewState("DCAA_Compliant") = True Or Session("giTE_SelfEditingOnly") = True) Then
                                ElseIf CBool(Session("gs_UserID") <> ls_EmpIDtoCopy) Then
                                    Continue For
                                End If
                                If PreventEntries(gridTE.Items(li).Cells(5).Text.Trim) Then
                                    ls_CopyHasNegativeentry = "Cannot paste some entries, because Prevent TE Rule is ON"
                                    Continue For
                                End If
                            End If 'pate As is
                            ' In copy-as-is mode the date never changes, so the closing-date test
                            ' reads grid column 3 before the row is built. Paste-special rows are
                            ' tested later, after their date shifts.
                            If fbCopyAsIs Then
                                If Session("gs_ClosingDate").ToString.Trim <> "" Then
                                    If CDate(gridTE.Items(li).Cells(3).Text.Trim) <= CDate(Session("gs_ClosingDate")) Then
                                        i = True
                                        Continue For
                                    End If
                                End If
                            End If

                            recd_Copy = fdt_PasteTC.NewRow
                            ls_TEGUIDval = gridTE.Items(li).Cells(2).Text.Trim
                            CpFromRows = fdt_PasteTC.Select("TEID='" & ls_TEGUIDval.Replace("'", "''") & "'")

                            If CpFromRows.Length > 0 Then
                                recd_Copy.ItemArray = CpFromRows(0).ItemArray
                                recd_Copy("TEID") = System.Guid.NewGuid()
                                ' Each staged copy's TEID is appended, and the whole list is
                                ' written back to ViewState, replacing any earlier value.
                                ls_PastedGuidIDs += recd_Copy("TEID").ToString & ","
                                ViewState("ls_PastedeGuidIDs") = ls_PastedGuidIDs

                                'Set Values for Special Modes and add to dataset
                                recd_Copy.Item("TEBillStatus") = "N"
                                recd_Copy("TransactionID") = DBNull.Value

                                recd_Copy("LastUpdated") = System.TimeZone.CurrentTimeZone.ToUniversalTime(Now)
                                recd_Copy("CreatedOn") = System.TimeZone.CurrentTimeZone.ToUniversalTime(Now)

                                ' The rates are overwritten before the rules object reads them, so
                                ' the stop-limit test sees the new rates.
                                If lb_CusFieldCopy = True Then
                                    recd_Copy.Item("TEBillRate") = ldec_bRate
                                    recd_Copy.Item("TECostRate") = ldec_cRAte
                                End If 'end Paste Special


                                'for approval
                                Dim AutoApprove As String
                                AutoApprove = gf_ExecuteQueryScalar("select AutoApproveTE from project where projectid='" & gridTE.Items(li).Cells(5).Text.Trim.Replace("'", "''") & "'", Session("CnGlobal"))
                                If AutoApprove <> "" Then
                                    ProjAutoApprove = CBool(AutoApprove)
                                Else
                                    ProjAutoApprove = 0
                                End If
                                If txtEmpProj.Text.Trim <> "" AndAlso cmbViewBy.SelectedIndex = 0 Then
                                    AutoApprove = gf_ExecuteQueryScalar("select MAX(AutoApproveTime) from employee where employeeid='" & txtEmpProj.Text.Trim.Replace("'", "''") & "'", Session("CnGlobal"))
                                    If AutoApprove <> "" Then
                                        EmpAutoApprove = CBool(AutoApprove)
                                    Else
                                        EmpAutoApprove = 0
                                    End If
                                End If
                                AllowToApproveTEs = Session("giAllowToApproveTEs")
                                If (ProjAutoApprove = -1 Or EmpAutoApprove = -1) And AllowToApproveTEs = True Then
                                    recd_Copy("TEPosted") = -1
                                    recd_Copy("ApprovalStatus") = 2
                                    recd_Copy("ApprovedBy") = Session("gs_UserID")
                                Else
                                    recd_Copy("TEPosted") = 0
                                    recd_Copy("ApprovalStatus") = 0
                                    recd_Copy("ApprovedBy") = ""
                                End If

                                ' The paste-special changes apply in the same order as in the
                                ' group pass: replace the date, shift forward, shift back, test
                                ' the closing date, then set the target project.
                                If fbCopyAsIs = False Then

                                    If lb_CopyTEDate Then
                                        ldt_TEDate = ls_CopyDay
                                        recd_Copy.Item("TEDate") = ldt_TEDate
                                    End If

                                    If lb_MoveDateForward And ls_DaysForward <> "" Then
                                        ldt_TEDate = recd_Copy.Item("TEDate")
                                        ldt_TEDate = ldt_TEDate.AddDays(ls_DaysForward)
                                        recd_Copy.Item("TEDate") = ldt_TEDate
                                    End If

                                    If lb_MoveDateBack And ls_DaysBack <> "" Then
                                        ldt_TEDate = recd_Copy.Item("TEDate")
                                        ldt_TEDate = ldt_TEDate.AddDays(-1 * ls_DaysBack)
                                        recd_Copy.Item("TEDate") = ldt_TEDate
                                    End If

                                    If Session("gs_ClosingDate").ToString.Trim <> "" Then
                                        If CDate(recd_Copy("TEDate")).Date <= CDate(Session("gs_ClosingDate")) Then
                                            i = True
                                            Continue For
                                        End If
                                    End If

                                    If lb_isCopytoDifActivity Then
                                        recd_Copy.Item("ProjectID") = ls_CopyTEPRoject
                                        recd_Copy.Item("ProjectName") = ls_CopyProjName

                                        ProjContpe = UCase(ProjContractType(recd_Copy.Item("ProjectID")))

                                        If ProjContpe = "MARKETING" Or ProjContpe = "OVERHEAD" Then
                                            recd_Copy.Item("TEBill") = False
                                        End If
                                    End If

                                    ' EmployeeID changes only under lb_CusFieldCopy, the same
                                    ' condition that set the parsed rates, so employee and rates
                                    ' always change together.
                                    If lb_CusFieldCopy Then
                                        recd_Copy.Item("EmployeeID") = ls_CopyEmployee
                                    End If
                                End If 'pate As is
                                Dim clsTERules_1 As BQWS_TimeEntry.TimeEntry
                                If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                                    clsTERules_1 = New BQWS_TimeEntry.TimeEntry(Session("cnGlobal"), BQENUMS.BQWS_DataBaseType.MSAccess)
                                Else
                                    clsTERules_1 = New BQWS_TimeEntry.TimeEntry(Session("cnGlobal"), BQENUMS.BQWS_DataBaseType.SQL)
                                End If

                                clsTERules_1.EvaluateTEBillableOnly = fb_EvaluateTEBillableOnly
                                clsTERules_1.EvaluateApplyToBHoursOnly = fb_ApplyToBHoursOnly
                                clsTERules_1.ProjectTable = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection) _
                                        , "SELECT * FROM Project WHERE ProjectID='" & recd_Copy.Item("ProjectID").ToString.Replace("'", "''") & "'", 0, 10, 10, False)
                                clsTERules_1.Tax1 = recd_Copy.Item("TeTax1")
                                clsTERules_1.Tax2 = recd_Copy.Item("TeTax2")
                                clsTERules_1.Tax3 = recd_Copy.Item("TeTax3")
                                clsTERules_1.BillRate = recd_Copy.Item("TEBillRate")
                                clsTERules_1.CostRate = recd_Copy.Item("TECostRate")
                                clsTERules_1.TEHours = recd_Copy.Item("TEHours")
                                Dim blnExceeded_1 As Boolean 'Assign 0005123
                                ' Applies the same stop-limit and control-hours rules as the group
                                ' pass, checked against the possibly changed project, employee and
                                ' date.
                                If ff_ExceededToStopLimitPasteTE(clsTERules_1) Then
                                    If cmbViewBy.SelectedIndex = 1 Then Exit For
                                Else
                                    Dim Ctrl_Hours_1 As Double = 0
                                    Dim le_UnitsTobeEntered_1 As Double = recd_Copy.Item("aHours")
                                    Dim Ctrl_HourAssigned_1 As Double = 0
                                    mdlGProc.gp_CheckControlHoursUnits(System.Web.HttpContext.Current.Session, recd_Copy.Item("ProjectID").ToString & "", recd_Copy.Item("EmployeeID").ToString & "", recd_Copy.Item("ActivityID").ToString & "", 0, Ctrl_Hours_1, Ctrl_HourAssigned_1, blnExceeded_1, recd_Copy.Item("TEID").ToString & "", recd_Copy.Item("TEDate").ToString & "")
                                    If blnExceeded_1 AndAlso Ctrl_HourAssigned_1 > 0 AndAlso (Ctrl_HourAssigned_1 - (Ctrl_Hours_1 + le_UnitsTobeEntered_1)) < 0 Then
                                        Dim stopatCtrlHrs_1 As String
                                        stopatCtrlHrs_1 = gf_ExecuteQueryScalar("SELECT StopatCtrlHrs FROM Project WHERE ProjectID = '" & recd_Copy.Item("ProjectID").ToString.Replace("'", "''") & "';", Session("CnGlobal"))
                                        If stopatCtrlHrs_1 = "-1" Then
                                            Dim sMessage_1 As String
                                            sMessage_1 = "By recording this time you have exceeded the assigned " + Ctrl_HourAssigned_1.ToString + " hours "
                                            sMessage_1 += ("by " & (Ctrl_Hours_1 + le_UnitsTobeEntered_1) - Ctrl_HourAssigned_1 & " hours.\n\n")
                                            sMessage_1 += ("The settings for this " & Session("gs_Project_CusLabels_0") & " prevent you from recording time beyond the\n")
                                            sMessage_1 += ("assigned hours. Please contact your supervisor.\n")
                                            Alert.Show(sMessage_1, "alert")
                                            Continue For
                                        End If
                                    End If

                                    ' A memo-required project with an empty TEmemo raises an alert
                                    ' and leaves the row out, and the loop goes on to the next
                                    ' row.
                                    Dim memorequired As String = gf_ExecuteQueryScalar("select MAX(TEMemoRequired) from project where ProjectID='" & recd_Copy.Item("ProjectID").ToString.Replace("'", "''") & "'", Session("CnGlobal"))
                                    If memorequired <> "0" AndAlso recd_Copy.Item("TEmemo") & "" = "" Then
                                        Alert.Show("Memo is requried field, Incomplete Entry", "alert")
                                    Else
                                        If Not fp_AllowBeyondSysTime(recd_Copy.Item("TEDate")) Then
                                            Continue For
                                        End If
                                        recd_Copy.Item("QBLinkID") = DBNull.Value
                                        recd_Copy.Item("WUD") = 1
                                        recd_Copy.Item("Linked") = 0
                                        recd_Copy.Item("HasLinkedFiles") = 0

                                        ' Staged only; it is saved with the rest by the Update
                                        ' after this pass.
                                        fdt_PasteTC.Rows.Add(recd_Copy)

                                        If l_ArrInd > 0 Then
                                            If Array.BinarySearch(cpProjID, recd_Copy("ProjectID")) < 0 Then
                                                ReDim Preserve cpProjID(l_ArrInd)
                                                cpProjID(l_ArrInd) = recd_Copy("ProjectID")
                                                l_ArrInd = l_ArrInd + 1
                                            End If
                                        Else
                                            ReDim Preserve cpProjID(l_ArrInd)
                                            cpProjID(l_ArrInd) = recd_Copy("ProjectID")
                                            l_ArrInd = l_ArrInd + 1
                                        End If
                                        AllFld_CopiedCounter = AllFld_CopiedCounter + 1
                                        If fbCopyAsIs = False Then
                                            If cmbViewBy.SelectedIndex = 1 Or lb_isCopytoDifActivity Then
                                                If lb_newRowadded = True Then
                                                    Exit For
                                                End If
                                            End If
                                        End If
                                        ' After more than 30 rows are added, the single pass stops
                                        ' and the cap alert is shown.
                                        If AllFld_CopiedCounter > 30 Then Exit For
                                    End If
                                End If
                            End If
                        End If
                    Next li
                End If
            End If
            ' One Update writes every staged copy. An exception before this point jumps to the
            ' Catch, so no copy from this call is saved.
            fda_CopyPaste.Update(fdt_PasteTC)
            If ls_CopyHasNegativeentry.Trim <> "" Then

                ' When a prevent rule blocked something and nothing at all was added, the message
                ' is replaced with a general one. When some rows were added, the specific message
                ' stays.
                If AllFld_CopiedCounter < 1 Then
                    ls_CopyHasNegativeentry = "Cannot paste, because Prevent TE Rule is ON"
                End If
                Alert.Show(ls_CopyHasNegativeentry, "alert")
            End If
            ' Shows one alert for all rows dropped by the closing date, however many there were.
            If i Then
                Alert.Show("Time entries with date prior to the closing date were not copied.", "alert")
            End If
            If AllFld_CopiedCounter > 30 Then
                Alert.Show("Only 30 items can be pasted at a time,other entries were skipped.", "alert")
            End If
            ' Clears the row styling on every grid row before the refresh.
            For li = 0 To gridTE.Items.Count - 1
                gridTE.Items(li).CssClass = ""
            Next
            ' Copies carry the newest LastUpdated, so under this order they sort to the top. The
            ' order is stored in session before fp_Refresh reloads the current page.
            Session("TCSV_OrderBy") = "ORDER BY LastUpdated DESC,CreatedOn ASC"
            Call fp_Refresh(gridTE.CurrentPageIndex)
            ' -1 leaves no grid row selected after the paste.
            gridTE.SelectedIndex = -1
        Catch ex As Exception
            ' Both paths of this test do nothing; any error ends the paste with an alert.
            If ex.Message = "Index was outside the bounds of the array." Then
            End If
            Alert.Show(ex.Message, "alert")
        Finally
            ' Always clears the paste-special options, so options from one paste never carry into
            ' the next call, and drops the table reference.
            Session("pastespecial_okdetails") = Nothing
            fdt_PasteTC = Nothing
        End Try
    End Sub
End Class
