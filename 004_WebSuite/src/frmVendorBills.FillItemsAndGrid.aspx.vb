' Builds the activity and expense pick list and the line-item grid for a vendor bill.
' fp_FillActExpItems composes a UNION query of activities and expenses, each returned as one
' delimited text column, and stores the resulting table in Session("VBActivityExpense").
' fp_fillGrid queries the expense-log and time-entry lines tied to one vendor bill, sets the
' grid's virtual paging, totals Units*Cost over every line into Session("VBTotAmt"), binds one
' page and then calls fp_BindSubmitImages and fp_ColorCoding. Those two read the freshly bound
' grid items, so they must run after DataBind. Both query builders switch SQL syntax on
' Session("gs_DataProvider").
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Partial Public Class frmVendorBills
    Inherits System.Web.UI.Page

#Region "Page Variables"

#End Region

#Region "Functions/Procedures"


    ''' <summary>
    ''' Each result row has a single column, ID, shaped as code |. description |. Service or Expense
    ''' |. cost, with a null cost shown as 0. For example, activity A1 "Design" with no rate gives
    ''' "A1 |. Design |. Service |. 0". The activity and expense halves follow the same filtering
    ''' rules, using control type 2 for activities and 3 for expenses.
    ''' </summary>
    Private Sub fp_FillActExpItems()
        Dim dtb As New DataTable
        Dim dcn As OleDb.OleDbConnection
        Dim sSelect, sFilterSQL As String


        'Begin building the SQL String. This sql string is common to all selections

        If UCase(Session("gs_DataProvider")) = "JET" Then
            ' Jet joins text with & and uses iif/isnull, while the other branch joins with + and
            ' converts the numeric rate to VARCHAR so that + concatenates text instead of adding
            ' numbers.
            sSelect = "SELECT Activity.ActivityID & ' |. ' & Activity.ActivityDescription & ' |. ' & 'Service'  & ' |. ' & iif(isnull(Activity.AC_CostRate),'0',Activity.AC_CostRate) as ID FROM Activity "
        Else
            sSelect = "SELECT Activity.ActivityID + ' |. ' + Activity.ActivityDescription + ' |. ' + 'Service' + ' |. ' + CONVERT(VARCHAR(40),ISNULL(Activity.AC_CostRate,0)) as ID FROM Activity  "
        End If

        ' Employee-level restriction applies only when employee control is not skipped, security
        ' is on and the user is not SUPERVISOR. Otherwise only the project's control list, if
        ' there is one, narrows the activities.
        If Session("giVB_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then

            Dim sTempFP As String
            sTempFP = gf_GetProjectCtrlItems(2, txtProj.Text.Trim, Session("cnGlobal"))

            ' Without the allow flag, or when the project returns no controlled items, the user's
            ' EmployeeControl rows alone decide. Otherwise an activity must be assigned both to
            ' the user and to the project typed in txtProj.
            If Session("giVB_AllowPConEC") = False Or sTempFP = "" Then
                sSelect &= " INNER JOIN EmployeeControl ON Activity.ActivityID= EmployeeControl.ControlID "
                sSelect += " WHERE (EmployeeControl.EmployeeID='" & Session("gs_UserID") & "') AND (EmployeeControl.ControlType=2) "

                '**ONLY SHOW NON INACTIVE ITEMS *********************************************************
                sSelect &= "AND (Activity.IsInActive<>-1)"
            Else
                sSelect &= " INNER JOIN EmployeeControl ON Activity.ActivityID = EmployeeControl.ControlID "
                sSelect &= " INNER JOIN ProjectControl ON Activity.ActivityID = ProjectControl.ControlID "
                sSelect += " WHERE (EmployeeControl.EmployeeID='" & Session("gs_UserID") & "') AND (EmployeeControl.ControlType=2) "
                sSelect &= " AND (Activity.IsInActive<>-1) "
                ' Quotes in the project code are doubled so the literal stays valid SQL.
                sSelect = sSelect & " AND (ProjectControl.Controltype=2 AND ProjectControl.ProjectID='" & txtProj.Text.Trim.Replace("'", "''") & "') "

            End If

        Else

            Dim sTempFP As String
            sTempFP = gf_GetProjectCtrlItems(2, txtProj.Text.Trim, Session("cnGlobal"))
            ' An empty result or "0" both count as no project list, so every active activity is
            ' offered.
            If sTempFP <> "" And sTempFP <> "0" Then
                sSelect = sSelect & " WHERE (Activity.IsInActive <> -1) AND ActivityID IN(SELECT ControlID FROM ProjectControl WHERE ProjectControl.ProjectID='" & txtProj.Text.Trim.Replace("'", "''") & "' AND ProjectControl.ControlType=2) "

            Else
                sSelect = sSelect & " WHERE (Activity.IsInActive <> -1) "

            End If


        End If

        'Check to see if activity filter is present or not
        sFilterSQL = gf_GetSettings(Session("cnGlobal"), "ACTIVITY_FILTERS", "", True, UCase(Session("gs_UserID")))

        ' The stored filter text is inserted as it stands inside an IN list. This happens only
        ' when the Filters box is checked and a setting exists for the upper-cased user ID.
        If chkFilters.Checked = True AndAlso sFilterSQL <> "" Then sSelect = sSelect & " AND Activity.ActivityID IN (" & sFilterSQL & ") "
        ' UNION rather than UNION ALL drops duplicate strings across the two halves, and both
        ' halves must keep exactly one column so they line up.
        sSelect = sSelect & " UNION "

        'Expense
        If UCase(Session("gs_DataProvider")) = "JET" Then
            ' Same shape as the activity half, tagged Expense, with ExpCost as the cost.
            sSelect = sSelect & "SELECT Expense.ExpID & ' |. ' & Expense.ExpDescription & ' |. ' & 'Expense' & ' |. ' & iif(isnull(Expense.ExpCost),'0',Expense.ExpCost) AS ID FROM Expense "
        Else
            sSelect = sSelect & "SELECT Expense.ExpID + ' |. ' + Expense.ExpDescription + ' |. ' + 'Expense' + ' |. ' + CONVERT(VARCHAR(40),ISNULL(Expense.ExpCost,0)) AS ID FROM Expense "
        End If


        If Session("giVB_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then

            Dim sTempFP As String
            sTempFP = gf_GetProjectCtrlItems(3, txtProj.Text.Trim, Session("cnGlobal"))

            ' Same decision as for activities, using control type 3.
            If Session("giVB_AllowPConEC") = False Or sTempFP = "" Then

                sSelect = sSelect & " INNER JOIN EmployeeControl ON Expense.ExpID= EmployeeControl.ControlID "

                sSelect += " WHERE (EmployeeControl.EmployeeID='" & Session("gs_UserID") & "') AND (EmployeeControl.ControlType=3) "

                '**ONLY SHOW NON INACTIVE ITEMS *********************************************************
                sSelect = sSelect & "AND  (Expense.IsInActive<>-1) "
            Else
                sSelect = sSelect & " INNER JOIN EmployeeControl ON Expense.ExpID= EmployeeControl.ControlID "
                sSelect = sSelect & " INNER JOIN ProjectControl ON Expense.ExpID = ProjectControl.ControlID "
                sSelect += " WHERE (EmployeeControl.EmployeeID='" & Session("gs_UserID") & "') AND (EmployeeControl.ControlType=3) "
                sSelect = sSelect & " AND (Expense.IsInActive<>-1) "
                sSelect = sSelect & " AND (ProjectControl.Controltype=3 AND ProjectControl.ProjectID='" & txtProj.Text.Trim.Replace("'", "''") & "') "

            End If
        Else

            Dim sTempFP As String
            sTempFP = gf_GetProjectCtrlItems(3, txtProj.Text.Trim, Session("cnGlobal"))

            If sTempFP <> "" And sTempFP <> "0" Then
                sSelect = sSelect & " WHERE ((Expense.IsInActive <> -1) AND ExpID IN(SELECT ControlID FROM ProjectControl WHERE ProjectControl.ProjectID='" & txtProj.Text.Trim.Replace("'", "''") & "' AND ProjectControl.ControlType=3)) "
            Else
                sSelect = sSelect & " WHERE (Expense.IsInActive <> -1) "

            End If

        End If

        'Check to see if expense filter is present or not
        sFilterSQL = gf_GetSettings(Session("cnGlobal"), "EXPENSE_FILTERS", "", True, UCase(Session("gs_UserID")))

        ' This filter reaches only the expense half, because the activity filter was appended
        ' before the UNION.
        If chkFilters.Checked = True AndAlso sFilterSQL <> "" Then sSelect = sSelect & " AND Expense.ExpID IN (" & sFilterSQL & ") "

        dcn = Session("CnGlobal")
        dtb = gf_GetDataTable(dcn, sSelect)

        ' The table replaces any earlier one in session; nothing is bound to a control here.
        Session("VBActivityExpense") = dtb

    End Sub

    '******************************************************************
    ' Name:         fp_fillGrid
    ' What it Does: Fills the grid with appropriate items
    ' Parameters:   sVendorBillID, PageNumber
    ' Returns:      N/A
    '******************************************************************
    Private Sub fp_fillGrid(ByVal sVendorBillID As String, Optional ByVal PageNumber As Integer = 0)
        ' Cleared first so the running total below starts from Nothing, since VB treats Nothing
        ' plus a number as that number.
        Session.Item("VBTotAmt") = Nothing
        Dim cnn As OleDb.OleDbConnection
        Dim dtb As DataTable
        Dim sSelect As String
        Dim dc As DataColumn
        Dim sExp As String
        Dim i As Integer
        Dim sBillGuid As String = String.Empty
        Dim gBill As Guid
        ' An ID that does not parse as a GUID leaves sBillGuid empty. Both halves then get WHERE
        ' 1=2, which returns no rows but keeps the full column layout.
        If Guid.TryParse(sVendorBillID, gBill) Then sBillGuid = gBill.ToString("D")
        sSelect = String.Empty

        'Expense
        If UCase(Session("gs_DataProvider")) = "JET" Then
            ' Both halves of the UNION ALL must list the same columns in the same order. Expense
            ' rows tag ItemID with Expense, set IsService and Type to '0' and supply ELMarkUp.
            ' Time rows use '1', hours as Units and 0 as MarkUp.
            sSelect = "SELECT ExpenseLog.ELID as gID, " _
            & "ExpenseLog.ExpID & ' |. '& 'Expense' as ItemID,'0' as IsService, " _
            & "ExpenseLog.ProjectID as ProjectID, "


            'Added new field
            sSelect = sSelect & "ExpenseLog.ELDescription as Description, ExpenseLog.ELCost as Cost, " _
            & "ExpenseLog.ELDate as dDate, ExpenseLog.ELUnits as Units, ExpenseLog.ELBilled AS BillStatus,  " _
            & "ExpenseLog.VendorBillID as VendorBillID, ExpenseLog.ELMemo as bMemo,'0' AS Type, ExpenseLog.ELBillable as Billable,ExpenseLog.ELXtra AS Xtra,ApprovedBy,ApprovalStatus, ELPosted as Approved, EmployeeID , Classification,ELMarkUp as MarkUp "
            sSelect = sSelect & ",IncomeAccountID,ExpenseAccountID "
            sSelect = sSelect & "FROM ExpenseLog "
        Else
            sSelect = "SELECT ExpenseLog.ELID as gID, " _
            & "ExpenseLog.ExpID + ' |. '+ 'Expense' as ItemID,'0' as IsService, " _
            & "ExpenseLog.ProjectID as ProjectID, "


            'Added new field
            sSelect = sSelect & "ExpenseLog.ELDescription as Description, ExpenseLog.ELCost as Cost, " _
            & "ExpenseLog.ELDate as dDate, ExpenseLog.ELUnits as Units, ExpenseLog.ELBilled AS BillStatus,  " _
            & "ExpenseLog.VendorBillID as VendorBillID, ExpenseLog.ELMemo as bMemo,'0' AS Type,ExpenseLog.ELBillable as Billable, ExpenseLog.ELXtra AS Xtra, ApprovedBy,ApprovalStatus, ELPosted as Approved, EmployeeID , Classification, ELMarkUp as MarkUp "
            sSelect = sSelect & ",IncomeAccountID,ExpenseAccountID "
            sSelect = sSelect & "FROM ExpenseLog "
        End If

        If sBillGuid = "" Then
            sSelect = sSelect & "WHERE 1=2 "
        Else
            sSelect = sSelect & "WHERE ExpenseLog.VendorBillID ="
            ' Only the provider "SQL" gets a quoted, braced GUID literal. Any other provider gets
            ' the ODBC {guid {...}} escape.
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                sSelect = sSelect & "'{" & sBillGuid & "}' "
            Else
                sSelect = sSelect & "{guid {" & sBillGuid & "}} "
            End If

        End If

        'Time Sheet
        If UCase(Session("gs_DataProvider")) = "JET" Then
            ' UNION ALL keeps every line, so an expense row and a time row with identical values
            ' are both listed.
            sSelect = sSelect & "UNION ALL "
            sSelect = sSelect & "SELECT TimeEntry.TEID as gID, " _
            & "TimeEntry.ActivityID & ' |. '& 'Service' as ItemID,'1' as IsService,TimeEntry.ProjectID as " _
            & "ProjectID, " _
            & "TimeEntry.TEDescription as Description,  " _
            & "TimeEntry.TECostRate as Cost, TimeEntry.TEDate as dDate, " _
            & "TimeEntry.TEHours as Units, TimeEntry.TEBillStatus AS BillStatus, " _
            & "TimeEntry.VendorBillID as  VendorBillID, TimeEntry.TEMemo as bMemo, '1' AS Type, TimeEntry.TEBill as Billable,TimeEntry.TEXtraWork AS Xtra,ApprovedBy, ApprovalStatus, TEPosted as Approved,EmployeeID,Classification,0 as MarkUp"
            sSelect = sSelect & ",IncomeAccountID,ExpenseAccountID FROM "
            sSelect = sSelect & "TimeEntry "
        Else
            sSelect = sSelect & "UNION ALL "
            sSelect = sSelect & "SELECT TimeEntry.TEID as gID, " _
            & "TimeEntry.ActivityID + ' |. '+ 'Service' as ItemID,'1' as IsService,TimeEntry.ProjectID as " _
            & "ProjectID, " _
            & "TimeEntry.TEDescription as Description,  " _
            & "TimeEntry.TECostRate as Cost, TimeEntry.TEDate as dDate, " _
            & "TimeEntry.TEHours as Units, TimeEntry.TEBillStatus AS BillStatus, " _
            & "TimeEntry.VendorBillID as  VendorBillID, TimeEntry.TEMemo as bMemo, '1' AS Type, TimeEntry.TEBill as Billable,TimeEntry.TEXtraWork AS Xtra,ApprovedBy, ApprovalStatus, TEPosted as Approved,EmployeeID,Classification,0 as MarkUp"
            sSelect = sSelect & ",IncomeAccountID,ExpenseAccountID FROM "
            sSelect = sSelect & "TimeEntry "
        End If

        If sBillGuid = "" Then
            sSelect = sSelect & "WHERE 1=2;"
        Else
            sSelect = sSelect & "WHERE TimeEntry.VendorBillID ="
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                sSelect = sSelect & "'{" & sBillGuid & "}' "
            Else
                sSelect = sSelect & "{guid {" & sBillGuid & "}};"
            End If
        End If

        dtb = New DataTable

        If PageNumber = 0 Then
            gridVendorBills.CurrentPageIndex = 0
        Else
            gridVendorBills.CurrentPageIndex = PageNumber
        End If


        ' The page size of 10 matches the size passed to gf_GetDataTable below.
        gridVendorBills.PageSize = 10


        'Get only the rows needed instead of the entire table
        cnn = Session("cnGlobal")
        ' The unpaged result is fetched here for two uses: counting rows for VirtualItemCount and
        ' summing amounts over every line of the bill.
        Dim dtbCount As DataTable = gf_GetDataTable2(cnn, sSelect)
        Dim count As Integer
        count = dtbCount.Rows.Count
        Dim cItems As Integer
        If Not IsNothing(count) Or count < 1 Then
            cItems = count
        Else
            cItems = 1
        End If

        ' VirtualItemCount gives the pager the total row count, while the bound table holds only
        ' the current page.
        gridVendorBills.VirtualItemCount = cItems

        cnn = Session("cnGlobal")
        ' The same query is run again, this time with the page index, a page size of 10 and
        ' Session("MaximumRecords").
        dtb = gf_GetDataTable(cnn, sSelect, CShort(PageNumber), 10, Session.Item("MaximumRecords"), False)

        If Not dtb Is Nothing Then

            'Add a column to the datatable which contains the amount (Units * Cost)
            sExp = ""
            sExp = "Units*Cost"
            ' An expression column computes Units*Cost for each row, so 2.5 units at a cost of 40
            ' gives 100. The same column is added to the unpaged table so the total can be taken
            ' from it.
            dc = New DataColumn("Amount", System.Type.GetType("System.Double"), sExp)
            dtb.Columns.Add(dc)
            dtbCount.Columns.Add(New DataColumn("Amount", System.Type.GetType("System.Double"), sExp))

            'Sum of Amount
            For i = 0 To dtbCount.Rows.Count - 1
                ' The rows of every page are summed, so the total covers all lines of the bill.
                Session("VBTotAmt") = Session("VBTotAmt") + dtbCount.Rows(i).Item("Amount")
            Next

            ' Format with "C" renders the total in the current culture's currency style.
            lblTotAmt.Text = "Total Amount: " & Format(Session("VBTotAmt"), "C")

            gridVendorBills.DataSource = dtb
            gridVendorBills.DataBind()
            ' fp_BindSubmitImages receives the paged table, whose row order matches the grid items
            ' for this page.
            fp_BindSubmitImages(dtb)
            fp_ColorCoding()

            fp_GetVendorBillIDJetSql(sVendorBillID)
        End If

    End Sub

    '******************************************************************
    ' Name:         fp_ColorCoding()
    ' What it Does: Color coding of the lines based on billable status
    ' Parameters:   N/A
    ' Returns:      N/A

    Private Sub fp_ColorCoding()
        Dim i As Short
        Dim bChecked As Boolean
        Dim sBilledStatus As String

        Dim nCount As Integer

        nCount = gridVendorBills.Items.Count

        For i = 0 To nCount - 1
            ' Rows whose Billable box is unchecked take the non-billable colour whatever their
            ' bill status. The cast expects every item to hold a chkBillable CheckBox.
            bChecked = CType(gridVendorBills.Items(i).FindControl("chkBillable"), CheckBox).Checked

            If bChecked = False Then
                gridVendorBills.Items(i).ForeColor = gColor_NonBillableGridRowTextColor
            Else
                ' Cell 19 is assumed to hold the bill status, so reordering the grid columns
                ' breaks this. An empty cell renders as "&nbsp;" and counts as unbilled, as do "N"
                ' and "L".
                sBilledStatus = gridVendorBills.Items(i).Cells(19).Text
                If sBilledStatus = "N" Or sBilledStatus = "L" Or sBilledStatus = "&nbsp;" Then
                    gridVendorBills.Items(i).ForeColor = gColor_DefaultGridRowTextColor
                Else
                    ' Any status other than N, L or an empty cell gets the billed colour and a
                    ' tooltip.
                    gridVendorBills.Items(i).ForeColor = gColor_BilledGridRowTextColor
                    gridVendorBills.Items(i).ToolTip = "Billed Entry"
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Shows or hides the bill-level submit image for a given approval status.
    ''' </summary>
    Private Sub fp_BindShowSubmitImageForVB(ByVal pApprovalStatus As String)
        ' Appending "" turns a Nothing status into an empty string, which falls to Case Else and
        ' hides the image. Statuses 1 to 4 load the button image named after the digit, so 2 loads
        ' ~/images/Buttons/2.png.
        Dim ApprovalStatus As String = pApprovalStatus & ""
        Select Case ApprovalStatus
            Case "1", "2", "3", "4" 'submit, approved , forwarded   
                imgSubmitVB.ImageUrl = "~/images/Buttons/" & pApprovalStatus & ".png"
                imgSubmitVB.Visible = True
            Case Else
                imgSubmitVB.Visible = False
        End Select
    End Sub

    ''' <summary>
    ''' Walks the table rows and the grid items in step and stops once the grid has no item for the
    ''' next row, so row N of dt must correspond to grid item N.
    ''' </summary>
    Private Sub fp_BindSubmitImages(ByRef dt As DataTable)
        Dim Row As Integer
        Dim objImage As Image
        Dim NewText As String = ""
        For Row = 0 To dt.Rows.Count - 1
            If gridVendorBills.Items.Count = Row Then Exit For
            objImage = CType(gridVendorBills.Items(Row).FindControl("imgSubmit"), Image)
            ' Concatenating "" turns a DBNull status into a string, so it falls to Case Else.
            ' Statuses 1 to 4 load the image named after the digit and set a matching tooltip.
            Select Case dt.Rows(Row).Item("ApprovalStatus") & ""
                Case "1", "2", "3", "4" 'submit, approved , forwarded   
                    If objImage IsNot Nothing Then
                        objImage.ImageUrl = "../images/Buttons/" & dt.Rows(Row).Item("ApprovalStatus") & "" & ".png"
                        ' The field value is compared with integers here, relying on VB's loose
                        ' conversion whether the status comes back as text or as a number.
                        Select Case dt.Rows(Row).Item("ApprovalStatus")
                            Case 1
                                objImage.ToolTip = "Submitted Line Item"
                            Case 2
                                objImage.ToolTip = "Approved Line Item"
                            Case 3
                                objImage.ToolTip = "Forwarded Line Item"
                            Case 4
                                objImage.ToolTip = "Rejected Line Item"
                        End Select
                    End If
                Case Else
                    ' Any other status, null included, hides the image for that line.
                    If objImage IsNot Nothing Then CType(gridVendorBills.Items(Row).FindControl("imgSubmit"), Image).Visible = False ' hide if 1 is in null status
            End Select
        Next
    End Sub

#End Region


End Class
