' Supports the bottom expense-entry grid: it adds blank rows, checks entry dates against limits
' held in Session, looks up a fee-schedule classification and saves one expense entry. Adding a
' row rebuilds a DataTable from the values posted in the grid before rebinding, so typed values
' survive the postback. Saving reads Expense, Employee and Project rows into a
' BQExpenseLog.ExpenseEntry. It then runs the closing-date, date-range, sign and budget checks,
' sets billable, tax, cost, memo, account and classification properties, and calls
' InsertExpenseLog last. Session values such as the connection, date limits and permission flags
' are shared by every method here, and fs_InsertedGUIDArray collects the GUIDs of each inserted
' entry.
#Region "Imports"
Imports System.Data.OleDb
Imports System.Data
Imports System.Web.UI
Imports System.Web.UI.WebControls
#End Region

Partial Public Class TimeExpense_SimpleEL
    Inherits System.Web.UI.Page

#Region "Member Variables"

#End Region

#Region "Bottom Grid Procedures"
    ''' <summary>
    ''' Rebuilds the grid from what the user has typed and then appends one empty row. Reading the
    ''' posted controls must happen before DataBind, because binding replaces the row controls the
    ''' values are read from.
    ''' </summary>
    Protected Sub fp_AddNewRow2()
        Dim dtTemp As DataTable
        dtTemp = New DataTable
        ' Clone copies only the columns of dtNew, with no rows, so the new table starts empty but
        ' has every column name the cases below write to.
        dtTemp = dtNew.Clone

        Dim liIndex, liIndex2, liStartIndex As Integer
        Dim lrowTemp As DataRow
        Dim lsCntrlID As String

        liStartIndex = 0
        ' The loop runs one step past the last grid row. For example, with 3 grid rows, indexes 0
        ' to 2 copy posted values and index 3 becomes the new empty row, so the grid ends with 4
        ' rows.
        For liIndex = liStartIndex To gridELSimple.Rows.Count
            lrowTemp = dtTemp.NewRow
            For liIndex2 = 0 To gridELSimple.Columns.Count - 1

                ' On the extra index, every column is set to DBNull, giving the blank row the user
                ' fills in next.
                If (liIndex = gridELSimple.Rows.Count) Then
                    lrowTemp.Item(liIndex2) = DBNull.Value
                Else

                    ' Only the first seven columns have a hidden field named hdnELMoreOptions plus
                    ' the column index. Its value goes into the matching ELMoreOptions0 to
                    ' ELMoreOptions6 column.
                    If (liIndex2 < 7) Then
                        Dim lshdnMoreOptions As String = String.Empty
                        lshdnMoreOptions = CType(gridELSimple.Rows(liIndex).FindControl("hdnELMoreOptions" & liIndex2), HiddenField).Value
                        lrowTemp.Item("ELMoreOptions" & liIndex2) = lshdnMoreOptions
                    End If

                    ' The code assumes the data control is the second control in each cell, at
                    ' Controls(1). Its ID decides which table column receives the value.
                    lsCntrlID = gridELSimple.Rows(liIndex).Cells(liIndex2).Controls(1).ID
                    Select Case lsCntrlID.ToLower
                        Case "txtprojectid"
                            lrowTemp.Item("ProjectID") = CType(gridELSimple.Rows(liIndex).FindControl(lsCntrlID), TextBox).Text
                        Case "txtprojectname"
                            lrowTemp.Item("ProjectName") = CType(gridELSimple.Rows(liIndex).FindControl(lsCntrlID), TextBox).Text
                        Case "txtexpid"
                            lrowTemp.Item("ExpID") = CType(gridELSimple.Rows(liIndex).FindControl(lsCntrlID), TextBox).Text
                        Case "txteldescription"
                            lrowTemp.Item("ELDescription") = CType(gridELSimple.Rows(liIndex).FindControl(lsCntrlID), TextBox).Text
                        ' Any other control ID is used directly as the column name. That column
                        ' must exist in dtNew, and the control must be a TextBox or a Label, or
                        ' the cast fails.
                        Case Else
                            If TypeOf gridELSimple.Rows(liIndex).Cells(liIndex2).Controls(1) Is TextBox Then
                                lrowTemp.Item(lsCntrlID) = CType(gridELSimple.Rows(liIndex).Cells(liIndex2).Controls(1), TextBox).Text
                            Else
                                lrowTemp.Item(lsCntrlID) = CType(gridELSimple.Rows(liIndex).Cells(liIndex2).Controls(1), Label).Text
                            End If
                    End Select

                End If

            Next liIndex2

            ' Rows are added in grid order, so the existing entries keep their positions and the
            ' blank row always comes last.
            dtTemp.Rows.Add(lrowTemp)

        Next liIndex

        gridELSimple.DataSource = dtTemp
        gridELSimple.DataBind()

        ' The focus target is the last row, which is the row just added. It is stored in Session
        ' so the client can focus it after the postback, and it is set only when the grid has more
        ' than one row.
        If (gridELSimple.Rows.Count > 1) Then

            ' When an employee or project is entered and matching by name is checked, focus goes
            ' to the project name box. Otherwise it goes to the project ID box, or to nothing when
            ' the entry box is blank.
            If (Not txtEmpProj.Text = "" AndAlso chkMatchByName.Checked = True) Then
                Session("gs_STFocusID") = CType(gridELSimple.Rows(gridELSimple.Rows.Count - 1).FindControl("txtProjectName"), TextBox).ClientID
            ElseIf (Not txtEmpProj.Text = "") Then
                Session("gs_STFocusID") = CType(gridELSimple.Rows(gridELSimple.Rows.Count - 1).FindControl("txtProjectID"), TextBox).ClientID
            Else
                Session("gs_STFocusID") = ""
            End If

        End If


    End Sub

    '***************************************************
    '* Procedure:cmdNew_Click
    '***************************************************
    Protected Sub cmdNew_Click(ByVal sender As Object, ByVal e As ImageClickEventArgs) Handles cmdNew.Click
        ' The image button and the link both add a row the same way, through fp_AddNewRow2.
        fp_AddNewRow2()
    End Sub

    '***************************************************
    '* Procedure:lnkNew_Click
    '***************************************************
    Protected Sub lnkNew_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkNew.Click
        ' Same behaviour as cmdNew_Click, so the two controls stay interchangeable.
        fp_AddNewRow2()
    End Sub

    ''' <summary>
    ''' Appends a row straight to dtNew and binds it. Unlike fp_AddNewRow2, it does not copy values
    ''' typed in the grid into the table first.
    ''' </summary>
    Private Sub fp_AddNewRow()
        Dim lNewRow As DataRow = dtNew.NewRow
        dtNew.Rows.Add(lNewRow)

        gridELSimple.DataSource = dtNew
        gridELSimple.DataBind()
    End Sub

    '***************************************************
    '* Procedure:fp_ValidatebeforeSave
    '***************************************************
    Private Function fp_ValidatebeforeSave(ByVal pdate As String, ByVal pELUnits As String, ByVal pELAmount As String) As String
        Dim lsDateDiff As Integer

        ' A positive difference means pdate is in the future and a negative one means it is in the
        ' past. CDate runs before the Try, so a date string that cannot be parsed raises to the
        ' caller instead of returning "".
        lsDateDiff = DateDiff(DateInterval.Day, Now, CDate(pdate))
        Try
            ' These limits apply only when giELAdjustDateBeyondSystemSettings is True. Each check
            ' has its own Try, so a missing or non-numeric Session value skips that check only.
            If CBool(Session("giELAdjustDateBeyondSystemSettings")) = True Then
                Try
                    ' A limit of 0 turns that check off.
                    If Session("DATE_ENT_OLDER_EXP") <> 0 Then
                        ' For example, with pdate 10 days ago the difference is -10. With
                        ' DATE_ENT_OLDER_EXP at 7, 10 > 7, so the past-date message is returned.
                        If -lsDateDiff > CInt(Session("DATE_ENT_OLDER_EXP")) Then
                            Return "You are not allowed to record more than " & Session("DATE_ENT_OLDER_EXP") & " days past."
                        End If
                    End If
                Catch ex As Exception
                End Try
                Try
                    ' A limit of 0 turns the future check off. For example, 5 days ahead with a
                    ' limit of 3 gives 5 > 3, so the ahead message is returned.
                    If Session("DATE_ENT_GREATER_EXP") <> 0 Then
                        If lsDateDiff > CInt(Session("DATE_ENT_GREATER_EXP")) Then
                            Return "You are not allowed to record more than " & Session("DATE_ENT_GREATER_EXP") & " days ahead."
                        End If
                    End If
                Catch ex As Exception
                End Try
            End If
        Catch ex As Exception
            Return ""
        End Try

        Return ""
    End Function

    '***************************************************
    '* Procedure:fp_CheckEFSClassification
    '***************************************************
    Private Function fp_CheckEFSClassification(ByVal pProjectID As String, ByVal pExpenseID As String) As String
        Dim lsFSExpID, lrowID As String
        Dim lsQuery, lsProjectID As String

        lrowID = ""
        lsProjectID = ""

        ' The employee and project are used only when cmbViewBy is at index 0. For any other view
        ' both stay empty, so the FSExpID lookup searches for a blank ProjectID.
        If cmbViewBy.SelectedIndex = 0 Then
            lrowID = txtEmpProj.Text
            lsProjectID = pProjectID
        End If

        ' Single quotes are doubled so the IDs stay inside their SQL string literals. An empty
        ' FSExpID means the project has no expense fee schedule, and the method returns "".
        lsFSExpID = mdlGProc.gf_ExecuteQueryScalar("SELECT FSExpID FROM Project WHERE ProjectID='" & Replace(lsProjectID, "'", "''") & "';", Session("cnGlobal"))

        lsQuery = ""
        ' The query matches fee-schedule rows for the expense, either directly or through an
        ' expense group. It also matches the employee, either directly or through an employee
        ' group.
        If Not (lsFSExpID = "") Then
            lsQuery = "SELECT fsd.Classification"
            lsQuery = lsQuery & " FROM Employee RIGHT JOIN (((FeeScheduleDetailExp AS fsd LEFT JOIN ExpenseGroupDetail "
            lsQuery = lsQuery & "ON fsd.XGID = ExpenseGroupDetail.XGID) LEFT JOIN EmployeeGroupDetail ON "
            lsQuery = lsQuery & "fsd.EGID = EmployeeGroupDetail.EGID) LEFT JOIN Employee AS Employee_1 ON "
            lsQuery = lsQuery & "fsd.EmployeeID = Employee_1.EmployeeID) ON "
            lsQuery = lsQuery & "Employee.EmployeeID = EmployeeGroupDetail.EmployeeID "
            lsQuery = lsQuery & " WHERE ((FSExpID = '" & Replace(lsFSExpID, "'", "''") & "') "
            lsQuery = lsQuery & " AND ((fsd.ExpID = '" & Replace(pExpenseID, "'", "''") & "' OR "
            lsQuery = lsQuery & "ExpenseGroupDetail.ExpID = '" & Replace(pExpenseID, "'", "''") & "') AND "
            lsQuery = lsQuery & "(fsd.EmployeeID = '" & Replace(lrowID, "'", "''") & "' OR "
            ' Rows are sorted by PriorityNumber ascending, so the lowest number is listed first.
            ' The scalar helper's result is passed back as the classification, and "" makes the
            ' caller use gf_GetClassification.
            lsQuery = lsQuery & "EmployeeGroupDetail.EmployeeID = '" & Replace(lrowID, "'", "''") & "'))) ORDER BY PriorityNumber ASC;"

            lsQuery = mdlGProc.gf_ExecuteQueryScalar(lsQuery, Session("cnGlobal"))
            Return lsQuery
        Else
            Return ""
        End If

    End Function


#End Region


#Region "Save"
    ''' <summary>
    ''' Validates and inserts one expense entry. It returns False with rtnMessage set, or sometimes
    ''' unset, when a rule blocks the save. pELID and calcultedCost are returned by reference from
    ''' the inserted entry.
    ''' </summary>
    Private Function saveExpenseLog(ByVal pDate As String,
                                    ByVal pUnits As String,
                                    ByVal pCost As String,
                                    ByVal pExpense As String,
                                    ByVal pEmployee As String,
                                    ByVal pProject As String,
                                    ByVal pELDescription As String,
                                    ByRef rtnMessage As String,
                                    ByVal pMemo As String,
                                    ByVal pELMoreOptions As String,
                                    Optional ByRef pELID As String = "",
                                    Optional ByRef calcultedCost As String = "") As Boolean

        Dim lsDate As String = pDate
        Dim lbRetVal As Boolean
        Dim lCostDecimal As Boolean = mdlGProc.gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_ALLOW_ZEROHOUR_ENTRY", "1", False, "")

        ' Blank units or cost default to "1". Values that are given are converted from US number
        ' format to the server's decimal format before any comparison.
        If pUnits <> "" Then
            pUnits = mdlGProc.gf_ConvertUSNumToGlobalDecimal(pUnits)
        Else
            pUnits = "1"
        End If

        If pCost <> "" Then
            pCost = mdlGProc.gf_ConvertUSNumToGlobalDecimal(pCost)
        Else
            pCost = "1"
        End If

#Region "Other Validations"
        ' An entry dated on or before the closing date in Session is always rejected, before any
        ' other check runs.
        If CDate(lsDate) <= Session("gs_ClosingDate") Then
            rtnMessage = "Expense Entries with date prior to the closing date are not permitted."
            Return False
        End If

        Dim llDiff As Integer
        ' Using Now.ToShortDateString removes the time of day, so both dates are at midnight and
        ' the result is whole days. A positive result means the entry is in the past.
        llDiff = DateDiff(DateInterval.Day, CDate(lsDate), CDate(Now.ToShortDateString))
        ' The range limits apply only when giELAdjustDateBeyondSystemSettings is False, which is
        ' the opposite of the condition in fp_ValidatebeforeSave.
        If Session("giELAdjustDateBeyondSystemSettings") = False Then
            Dim ll_OlderRecords As Integer
            Dim ll_AdvanceRecords As Integer
            ll_OlderRecords = Session("DATE_ENT_OLDER_EXP")
            ll_AdvanceRecords = Session("DATE_ENT_GREATER_EXP")
            ' Today, a difference of 0, always passes.
            Select Case llDiff
                Case 0

                ' For example, an entry 5 days old with DATE_ENT_OLDER_EXP at 3 gives 5 > 3 and is
                ' rejected. At 3 days or fewer it passes.
                Case Is > 0
                    If llDiff <= ll_OlderRecords Then

                    Else
                        Dim lsMsg As String
                        lsMsg = "Your security settings restrict you from recording a expense entry \n"
                        lsMsg = lsMsg & "that is more than " & ll_OlderRecords & " days old."
                        rtnMessage = (lsMsg)
                        Return False
                    End If

                ' The difference is negative for future dates, so it is negated. For example, 4
                ' days ahead gives -4, which becomes 4 and is compared with DATE_ENT_GREATER_EXP.
                Case Is < 0
                    If -llDiff <= ll_AdvanceRecords Then

                    Else
                        Dim lsMsg As String
                        lsMsg = "Your security settings restrict you from recording a expense entry \n"
                        lsMsg = lsMsg & "that is more than " & ll_AdvanceRecords & " days in advance."
                        rtnMessage = (lsMsg)
                        Return False
                    End If
            End Select
        End If

        ' When AllowNegTE is False, negative units or cost stop the save, and rtnMessage is left
        ' as it was.
        If (Session("AllowNegTE") = False And ((pUnits < 0) Or (pCost < 0))) Then
            Return False
        End If

        ' rtnMessage is ByRef. Any text already in it, including text set by the caller before the
        ' call, stops the save here.
        If rtnMessage <> "" Then
            Return False
        End If
#End Region

        Dim lExpense As String
        lExpense = pExpense

        Dim loExpenseEntry As BQExpenseLog.ExpenseEntry
        ' A JET provider selects the Access database type. Every other provider is treated as SQL.
        If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
            loExpenseEntry = New BQExpenseLog.ExpenseEntry(Session("cnGlobal"), BQExpenseLog.DataBaseType.MSAccess)
        Else
            loExpenseEntry = New BQExpenseLog.ExpenseEntry(Session("cnGlobal"), BQExpenseLog.DataBaseType.SQL)
        End If

        With loExpenseEntry
            ' Loads the Expense row for the expense ID. The rest of the method reads billable,
            ' cost and account values from row 0 of this table.
            .ExpenseTable = mdlGProc.gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), "Select * FROM Expense WHERE ExpID='" & Replace(pExpense, "'", "''") & "'", 0, 10, 10, False)
            .PurchaseTaxFlag = Me.hdnCostIncludesPurchaseTax.Value
            ' An unknown expense ID stops the save before any employee, project or budget lookups
            ' run.
            If .ExpenseTable.Rows.Count = 0 Then
                rtnMessage = "The expense item does not exist in the system. Please enter the approporiate expense item value."
                Return False
            End If

            ' The Employee and Project tables are loaded only for view indexes 0 and 1.
            If cmbViewBy.SelectedIndex = 0 Or cmbViewBy.SelectedIndex = 1 Then

                .EmployeeTable = mdlGProc.gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), "Select * FROM Employee WHERE EmployeeID='" & Replace(pEmployee, "'", "''") & "'", 0, 10, 10, False)

                .ProjectTable = mdlGProc.gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), "Select * FROM Project WHERE ProjectID='" & Replace(pProject, "'", "''") & "'", 0, 10, 10, False)

            End If

            If ((cmbViewBy.SelectedIndex = "0") Or (cmbViewBy.SelectedIndex = "1")) Then
                Dim lsBudgetID As String = "" : Dim lsUse_EmpfromBudgetOnly As Int16 = 0
                If Not .ProjectTable Is Nothing And .ProjectTable.Rows.Count > 0 Then
                    lsBudgetID = .ProjectTable.Rows(0)("BudgetID") & ""
                    ' The project's budget ID and its employees-from-budget-only flag are read
                    ' from the project row. The "& """ turns a database null into an empty string
                    ' before the conversion.
                    lsUse_EmpfromBudgetOnly = CShort(.ProjectTable.Rows(0)("Use_EmpfromBudgetOnly") & "")
                End If

                ' The Short flag is compared with True, which VB converts to -1. So the
                ' restriction applies only when the flag is -1 and the project has a budget ID.
                If lsUse_EmpfromBudgetOnly = True And Not lsBudgetID = "" Then

                    ' First checks whether the employee is listed directly on the budget's expense
                    ' lines.
                    Dim lsBudgetSQL As String = "SELECT EmployeeID FROM BudgetExpense WHERE "
                    lsBudgetSQL = lsBudgetSQL & "BudgetID = '" & Replace(lsBudgetID, "'", "''") & "' AND "
                    lsBudgetSQL = lsBudgetSQL & "EmployeeID = '" & Replace(.EmployeeID, "'", "''") & "';"
                    Dim lcmd As New OleDbCommand(lsBudgetSQL, Session("cnGlobal"))
                    Dim lreader As OleDbDataReader = lcmd.ExecuteReader

                    If lreader.Read = False Then
                        lreader.Close()

                        ' If the employee is not listed directly, checks again through the
                        ' employee groups attached to the budget. The same command object is
                        ' reused after the first reader is closed.
                        lsBudgetSQL = "SELECT EmployeeGroupDetail.EmployeeID FROM BudgetExpense INNER JOIN EmployeeGroupDetail "
                        lsBudgetSQL = lsBudgetSQL & "ON BudgetExpense.EGID = EmployeeGroupDetail.EGID WHERE "
                        lsBudgetSQL = lsBudgetSQL & "((BudgetExpense.BudgetID = '" & Replace(lsBudgetID, "'", "''") & "') AND "
                        lsBudgetSQL = lsBudgetSQL & "(EmployeeGroupDetail.EmployeeID = '" & Replace(.EmployeeID, "'", "''") & "'));"
                        lcmd.CommandText = lsBudgetSQL
                        lreader = lcmd.ExecuteReader

                        If lreader.Read = False Then
                            If lreader.IsClosed = False Then
                                lreader.Close()
                            End If
                            lreader = Nothing
                            lcmd = Nothing

                            ' If neither query finds the employee, the save is refused. The
                            ' message is built from the custom labels for project, budget and
                            ' employee held in Session.
                            rtnMessage = "You are not allowed to record expenses against this " & Session("gs_Project_CusLabels_0") &
                            ". REASON: The " & Session("gs_Project_CusLabels_0") & " has a " &
                            Session("Budget_CustomLabel") & " associated to it. Also, the " &
                            Session("gs_Project_CusLabels_0") & " settings have been restricted to log expenses to the " &
                            Session("gs_Employee_CusLabels_0") & " who are listed in the budget. Your " &
                            Session("gs_Employee_CusLabels_0") & " id is not a part of that budget and hence restricted."
                            Return False
                        End If
                        lreader.Close()
                    End If

                    If lreader.IsClosed = False Then
                        lreader.Close()
                    End If
                    lreader = Nothing
                    lcmd = Nothing
                End If
            End If

            ' The description is applied only when description editing is allowed, and it is cut
            ' to its first 100 characters. Otherwise the entry keeps whatever description it
            ' already has.
            If Session("gi_ELAllowDescriptionEdit") = True Then       ' when user modify the description (set setting from sys pref.)
                If Not pELDescription = String.Empty AndAlso pELDescription.Length > 100 Then
                    pELDescription = pELDescription.Substring(0, 100)
                End If
                .Description = pELDescription
            End If

            ' The billable setting starts from the expense's ExpBillable default. The overrides
            ' below can replace it in order: first the AJAX table, then the employee or project
            ' control.
            .Billable = .ExpenseTable.Rows(0)("ExpBillable")


            ' A DataTable in Session can override billable per expense. Its matching row holds a
            ' value of the form "expID |. x |. NB", and the third piece decides the result.
            If Not Session("ExpenseTableAJAX") Is Nothing Then
                Dim dt As DataTable = CType(Session("ExpenseTableAJAX"), DataTable)
                If Not dt Is Nothing Then
                    ' The LIKE pattern selects rows whose ID starts with this expense ID followed
                    ' by " |. ". Only the first match is used.
                    Dim schanges() As DataRow = dt.Select("ID Like '" & Replace(.ExpenseID, "'", "''") & " |. %'")
                    If Not schanges Is Nothing Then
                        If schanges.Length > 0 Then
                            Dim arrvalues As Array
                            ' With two columns, the combined value is taken from the second
                            ' column. Otherwise it is taken from the first.
                            If schanges(0).ItemArray.Length = 2 Then
                                arrvalues = Split(schanges(0)(1), " |. ")  'pass expID|value Statement in order to edit the billable mode
                            Else
                                arrvalues = Split(schanges(0)(0), " |. ")  'pass expID|value Statement in order to edit the billable mode
                            End If

                            If arrvalues.Length > 0 Then
                                ' For example, "E1 |. x |. NB" splits into three pieces. The third
                                ' piece is "NB", so the entry becomes non-billable (0). Any other
                                ' third piece gives -1.
                                If arrvalues(2).ToString.Trim = "NB" Then
                                    .Billable = 0
                                Else
                                    .Billable = -1
                                End If
                            End If
                        End If
                    End If
                End If
            End If

            Dim lsSQL As String = ""
            Dim lscomID As String = ""
            ' Reads ProjectControlOff for the project. The value "-1" skips the project-level
            ' billable lookup.
            Dim lscontrolOff As String = .ProjectTable.Select("ProjectID='" & Replace(pProject, "'", "''") & "'")(0).Item("ProjectControlOff") & ""
            ' When employee control is not skipped, billable comes from the logged-in user's
            ' EmployeeControl row for this expense (ControlType 3), not from pEmployee. Project
            ' control is then not consulted at all.
            If Session("giEL_SkipEmployeeControl") = False Then
                lsSQL = "SELECT Billable FROM EmployeeControl WHERE ControlType=3 AND EmployeeID ='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "' AND ControlID = '" & Replace(pExpense, "'", "''") & "';"
                lscomID = mdlGProc.gf_ExecuteQueryScalar(lsSQL, Session("cnGlobal"))
            ElseIf lscontrolOff <> "-1" Then
                lsSQL = "SELECT Billable FROM ProjectControl WHERE ControlType=3 AND ProjectID ='" & Replace(pProject, "'", "''") & "' AND ControlID = '" & Replace(pExpense, "'", "''") & "';"
                lscomID = mdlGProc.gf_ExecuteQueryScalar(lsSQL, Session("cnGlobal"))
            End If

            ' The override applies only when a control row returned a value. "0" makes the entry
            ' non-billable, and anything else makes it billable (-1).
            If ((lscomID <> "")) Then       'Assign the value only if project control is there for expense else go by defaults
                If lscomID = "0" Then
                    .Billable = "0"
                Else
                    .Billable = "-1"
                End If
            End If

            '* Set Taxes
            '* Set Taxes
            .Tax1 = 0.0
            ' All three taxes start at zero, and nothing in this method sets them after that.
            .Tax2 = 0.0
            .Tax3 = 0.0

            ' And binds tighter than Or. So ELXtra is 0 when the entry is non-billable, or when it
            ' is billable and the project's ExpPartofContract is "-1". For example, a billable
            ' entry with ExpPartofContract "0" gets ELXtra -1.
            Dim lsExpPartOfContract As String = mdlGProc.gf_ExecuteQueryScalar("SELECT ExpPartofContract FROM Project WHERE ProjectID ='" & Replace(.ProjectID, "'", "''") & "';", Session("cnGlobal"))
            ' Also check expense part of contract
            If .Billable = 0 Or .Billable = -1 And lsExpPartOfContract = "-1" Then
                .ELXtra = 0
            Else
                .ELXtra = -1
            End If

            If pUnits <> "" Then
                .Units = CDbl(pUnits)
            Else
                .Units = 1
            End If

            If pCost <> "" Then
                .ELCost = CDbl(pCost)
            Else
                '* If multicurrency is turned off
                If (IsDBNull(.ExpenseTable.Rows(0).Item("ExpCost")) OrElse .ExpenseTable.Rows(0).Item("ExpCost") <= 0) And fp_CheckEfsCost(pEmployee, pProject, pExpense) < 0 Then
                    rtnMessage = "The highlighted items have zero cost value. Please enter the approporiate cost value by switching to amount mode"
                    Return False
                End If
                ' In this path the expense's default ExpCost is used. The check above refuses the
                ' save only when that default is missing or not positive and fp_CheckEfsCost is
                ' negative.
                .ELCost = CDbl(CDbl(.ExpenseTable.Rows(0).Item("ExpCost")))

            End If

            .ELDate = CDate("#" & pDate & "#")

            ' Defaults: the memo is hidden on the journal and shown on the invoice. When a memo is
            ' given, both flags follow the checkboxes instead.
            .ShowMemoOnJournal = False
            .ShowMemoOnInvoice = True
            .ApprovalStatus = 0

            If pMemo <> "" Then
                .Memo = pMemo
                If chkMemoOnJournal.Checked = False Then
                    .ShowMemoOnJournal = False
                Else
                    .ShowMemoOnJournal = True
                End If
                If chkMemoOnInvoice.Checked = False Then
                    .ShowMemoOnInvoice = False
                Else
                    .ShowMemoOnInvoice = True
                End If
            End If


            '*------------------Assign GL Accounts-------------------------
            '***********************************************************
            If Not .ExpenseTable Is Nothing AndAlso .ExpenseTable.Rows.Count > 0 Then
                ' The income account, expense account and Other1 to Other3 are copied from the
                ' expense row, with database nulls turned into empty strings.
                .ELIncomeAccountID = .ExpenseTable.Rows(0).Item("IncomeAccountID") & ""
                .ELExpenseAccountID = .ExpenseTable.Rows(0).Item("ExpenseAccountID") & ""
                .Other1 = .ExpenseTable.Rows(0).Item("Other1") & ""
                .Other2 = .ExpenseTable.Rows(0).Item("Other2") & ""
                .Other3 = .ExpenseTable.Rows(0).Item("Other3") & ""
            End If

            'Fetches Classification depending upon the following cases
            'If EfS is used, Cascade Employee and/or Expense Level Classification Option depending upon priority
            ' Get Classification - populate with both classification 

            .Classification = fp_CheckEFSClassification(pProject, pExpense)
            ' If no fee-schedule classification was found, gf_GetClassification supplies one from
            ' the project and employee.
            If .Classification = "" Then
                .Classification = mdlGProc.gf_GetClassification(.Classification, pProject, pEmployee)
            End If
            ' Passes the page's fb_EvaluateTEBillableOnly result to the entry before the insert.
            .EvaluateTEBillableOnly = fb_EvaluateTEBillableOnly

            ._ELNewEntry = True
            ' The entry is marked as new, and the unit or amount mode follows the optUnits radio
            ' button.
            If optUnits.Checked = True Then
                ._SELUnitMode = True
            Else
                ._SELUnitMode = False
            End If

            ' The insert runs only after every property above has been set. Its Boolean result is
            ' the value this function returns.
            lbRetVal = .InsertExpenseLog(pELMoreOptions)

            ' The entry's ID and computed charge amount are returned through the ByRef parameters.
            rtnMessage = .ReturnMessage
            pELID = .ELID.ToString
            calcultedCost = .ELChargrAmt.ToString

            ' GUIDs from each save are added to a comma-separated list, so several saves in one
            ' request build a single list.
            If fs_InsertedGUIDArray = "" Then
                fs_InsertedGUIDArray = .InsertedGUIDArray
            Else
                fs_InsertedGUIDArray = fs_InsertedGUIDArray & "," & .InsertedGUIDArray
            End If


            ' Success is detected by comparing the trimmed, upper-cased message with "DATA SAVED
            ' SUCCESSFULLY.". When TurnOffSaveUpdateMsgAlerts is -1, a success only updates the
            ' browser status bar.
            If .ReturnMessage.Trim.ToUpper = "DATA SAVED SUCCESSFULLY." And Session("TurnOffSaveUpdateMsgAlerts") = -1 Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(TimeExpense_SimpleEL), "Alert Message", "<script language=Javascript>window.status='" & .ReturnMessage & "' </script>")
            ' Any other message is shown in an alert, and a success without that setting uses
            ' gf_DisplayUpdateAddMessage. ASP.NET emits only one block for each type and key, so
            ' when several rows are saved in one postback, only the first message with that key
            ' reaches the page.
            ElseIf .ReturnMessage.Trim.ToUpper <> "DATA SAVED SUCCESSFULLY." Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(TimeExpense_SimpleEL), "Alert Message", "<script language=Javascript>alert('" & .ReturnMessage & "') </script>")
            Else
                Page.ClientScript.RegisterClientScriptBlock(GetType(TimeExpense_SimpleEL), "Confirmation Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('" & .ReturnMessage & "','TOP'); </script>")
            End If
        End With

        ' The result is the insert's result, even when the message text is not the success text.
        saveExpenseLog = lbRetVal

    End Function

    '***************************************************
    '* Procedure:cmdSave_Click
    '***************************************************
    Protected Sub cmdSave_Click(ByVal sender As Object, ByVal e As ImageClickEventArgs) Handles cmdSave.Click
        ' The save button hands all of its work to fp_Save.
        fp_Save()
    End Sub

#End Region


End Class
