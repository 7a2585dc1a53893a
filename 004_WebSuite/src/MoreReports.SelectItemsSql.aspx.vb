' Builds the SQL text for a report filter picklist chosen by its caption, pCombo, and returns that
' text with metadata about the list. fp_SetSQL matches pCombo against fixed captions and against
' captions built from Session labels, then assembles one query from the matching block. It returns
' a four-slot string array: the SQL, a list name, and two flags stored as text. The Session
' provider setting chooses between Access-style IIF and SWITCH text and standard CASE text. The
' Session security settings and user ID choose between restricted and unrestricted lists for
' activities, expenses and projects, and every query ends with the same Sel, ComboOrder,
' CustomValues and IsNumericValue columns.
Imports Microsoft.VisualBasic
Imports System
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.WebControls.WebControl
Imports System.Data.SqlClient
Imports System.Drawing.Color
Imports System.Math
Imports CrystalDecisions
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Web.HttpServerUtility
Partial Class MoreReports
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' pCombo does two jobs: it chooses the block, and for the TimeExpense approval-status list it
    ''' also becomes the header text. pComboOrder is pasted into every SELECT between the Sel column
    ''' and "as ComboOrder". If it is left at its default empty string, nothing stands between that
    ''' comma and the alias. The array this function returns is the only output, and callers read
    ''' slots 0 to 3 from it.
    ''' </summary>
    Private Function fp_SetSQL(ByVal pCombo As String, Optional ByVal pComboOrder As String = "") As String()


        ' Only slots 0 to 3 are filled before the array is returned.
        Dim lCriteria(4) As String
        ' Each block's first statement assigns lSQL outright, and its later lines append to that
        ' text. The order of the appends within a block is therefore the order of the clauses in
        ' the finished query.
        Dim lSQL As String = ""
        ' Only the Activity, Client, Employee, Expense and Project key blocks set this. Every
        ' other list returns an empty string in slot 1.
        Dim lsListName As String = ""
        ' Both flags start at 0 and keep that value for every block that does not set them. The
        ' final array therefore reports "0" for plain single-column lists.
        Dim m_index As Integer = 0
        Dim m_isNumericValue As Integer = 0
        Dim lsNull As String
        ' This is True only when the provider is JET. Each two-branch block reads it to choose its
        ' IIF, SWITCH and NOT ISNULL text. It never feeds the IsNumericValue column, which always
        ' comes from m_isNumericValue.
        Dim lb_isNumericValue As Boolean = False

        ' This line sits outside the Try. If gs_DataProvider is missing from Session, the
        ' NullReferenceException goes straight to the caller. The match on "JET" ignores case.
        ' When it matches, every coded list below uses the Access functions IIF, SWITCH and NOT
        ' ISNULL, and otherwise it uses CASE and IS NOT NULL, so the two branches of each block
        ' must be edited together.
        If Session("gs_DataProvider").ToString.ToUpper = "JET" Then lb_isNumericValue = True

        ' Any exception raised inside this Try is caught by the empty Catch. Execution then
        ' reaches End Function without a Return, so the function returns Nothing instead of the
        ' array. Callers must test for Nothing before reading lCriteria(0).
        Try

            ' Select Case tests the Case lists from top to bottom and takes the first one that
            ' matches. Many captions are built from Session labels, so if two labels make the same
            ' caption, the earlier block wins and the later one can never be reached for that
            ' caption. A Session label that is Nothing joins as an empty string, so a missing
            ' label turns a caption such as label & " ID" into " ID".
            Select Case pCombo


                ' This fixed caption does not depend on Session. The list keeps both flags at 0
                ' and sets no list name, even though its rows mix activity and expense IDs under
                ' one ID column.
                Case "Time Expense Item"
                    ' The restricted list applies only when employee control is not skipped,
                    ' security is on, and the user is not SUPERVISOR in any letter case. Every
                    ' other session gets the unrestricted list. The same three-part test guards
                    ' the activity, expense and project blocks below.
                    If Session("fb_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Not Session("gs_UserID").ToString.ToUpper = "SUPERVISOR" Then

                        ' Every query in this function ends with the same four constant columns.
                        ' Sel always starts at 0. ComboOrder is pComboOrder pasted in as it
                        ' stands. CustomValues and IsNumericValue copy m_index and
                        ' m_isNumericValue at the moment the string is built. pComboOrder must
                        ' therefore be a SQL expression; for example "3" gives "3 as ComboOrder".
                        lSQL = "SELECT DISTINCT TimeExpenseID.ActivityID AS ID ,TimeExpenseID.Description " & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "

                        ' Each joined row keeps its EmployeeControl employee and control type
                        ' under the names EctrID and EctrType. This lets the outer WHERE filter
                        ' the merged activity and expense rows in one place.
                        lSQL += " FROM (Select Activity.ActivityID AS ActivityID,ActivityDescription AS Description,Isinactive as InActive,EmployeeControl.EmployeeID AS EctrID,EmployeeControl.ControlType AS EctrType FROM Activity "
                        ' The join matches on ControlID alone, so each EmployeeControl row for an
                        ' activity adds one joined row, whatever its employee or type. The user
                        ' and control-type tests are left to the outer WHERE. The outer DISTINCT
                        ' then folds the repeated rows back to one per ID and description.
                        lSQL = lSQL & " INNER JOIN EmployeeControl ON Activity.ActivityID = EmployeeControl.ControlID "


                        ' UNION removes rows that are identical across both selects. An activity
                        ' and an expense that share an ID but differ in description both survive,
                        ' and the outer DISTINCT keeps both because Description differs.
                        lSQL = lSQL & " UNION Select ExpID as ActivityID,ExpDescription as Description,IsInactive as InActive,EmployeeControl.EmployeeID AS EctrID,EmployeeControl.ControlType AS EctrType FROM Expense "

                        ' The closing parenthesis ends the derived table opened in the FROM
                        ' fragment above. Its alias TimeExpenseID is supplied at the start of the
                        ' next fragment, so these two fragments must stay together and in this
                        ' order.
                        lSQL = lSQL & " INNER JOIN EmployeeControl ON Expense.ExpID = EmployeeControl.ControlID) "


                        ' Doubling each single quote keeps the user ID inside the SQL string
                        ' literal; for example AB'C is written as 'AB''C'. EctrType 2 is the
                        ' control type these blocks join to Activity and 3 the type they join to
                        ' Expense, so this keeps only rows granted through either table.
                        ' Inactive=0 also drops rows whose flag is NULL.
                        lSQL = lSQL & " TimeExpenseID WHERE Inactive=0 AND EctrID='" & Session("gs_UserID").ToString.Replace("'", "''") & "' AND (EctrType=2 OR EctrType=3 )"
                    Else
                        ' The unrestricted list merges all activities and expenses without a join.
                        ' Its FROM fragment depends on the trailing space left at the end of this
                        ' SELECT.
                        lSQL = "SELECT DISTINCT TimeExpenseID.ActivityID AS ID ,TimeExpenseID.Description" & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                        ' This derived table carries only the ID, the description and the inactive
                        ' flag, because the unrestricted list needs no EmployeeControl columns.
                        lSQL += "FROM (Select Activity.ActivityID AS ActivityID,ActivityDescription AS Description,Isinactive as InActive FROM Activity "
                        ' UNION drops rows that match in all three columns. The alias
                        ' TimeExpenseID after the closing parenthesis names the derived table for
                        ' the outer SELECT and its WHERE.
                        lSQL += "UNION Select ExpID as ActivityID,ExpDescription as Description,IsInactive as InActive FROM Expense) TimeExpenseID "
                        ' Neither branch of this block adds an ORDER BY, so the merged list is
                        ' returned unsorted by this query.
                        lSQL += "WHERE Inactive=0 "
                    End If
                ' Two captions select this block; the second one puts the TECustomLabel caption in
                ' front. Only this block sets the list name "Activity".
                Case CStr(Session("Activity_CustomLabel") & " ID"), Session("TECustomLabel") & " " & Session("Activity_CustomLabel") & " ID"
                    ' This SELECT is shared by both branches below. Each FROM fragment starts
                    ' right after the trailing space at the end of this text.
                    lSQL = "SELECT ActivityID AS [Activity ID], ActivityDescription AS [Activity Description]" & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                    ' The list name is set before the security test, so both branches return
                    ' "Activity" in slot 1.
                    lsListName = "Activity"

                    ' VB's And does not short-circuit, so all three parts run on every call.
                    ' gs_UserID is therefore read even when employee control is skipped, and a
                    ' missing gs_UserID throws inside the Try, which ends the call without the
                    ' array. The restricted branch needs all three conditions to hold; any other
                    ' combination falls to the Else branch.
                    If Session("fb_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Not Session("gs_UserID").ToString.ToUpper = "SUPERVISOR" Then


                        ' No space comes before FROM here. The fragment relies on the trailing
                        ' space left at the end of the shared SELECT text.
                        lSQL = lSQL & "FROM Activity "


                        ' Every EmployeeControl row whose ControlID equals the activity ID joins
                        ' here. The WHERE below narrows them to this user and control type 2.
                        lSQL = lSQL & " INNER JOIN EmployeeControl ON Activity.ActivityID = EmployeeControl.ControlID "


                        ' ControlType 2 is the value these blocks join to Activity. The user ID is
                        ' quote-doubled as in the other restricted queries.
                        lSQL = lSQL & " WHERE ((EmployeeControl.EmployeeID='" & Session("gs_UserID").ToString.Replace("'", "''") & "') AND (EmployeeControl.ControlType=2)) "


                        ' Here a NULL isInActive counts as active. The unrestricted branch below
                        ' requires isInActive=0, so accounts with a NULL flag appear only in this
                        ' restricted list.
                        lSQL = lSQL & " AND (isInActive = 0 OR isInActive IS NULL) "
                        ' Sorting by ActivityID matches the unrestricted branch, so both versions
                        ' of the list come back in the same order.
                        lSQL = lSQL & " ORDER BY ActivityID "
                    Else
                        ' The unrestricted list takes every Activity row whose isInActive is 0,
                        ' with no EmployeeControl join and no user filter.
                        lSQL = lSQL & "FROM Activity WHERE isInActive=0 ORDER BY ActivityID;"
                    End If

                ' The caption is the Activity label followed by " Billable". For example, a label
                ' of "Task" gives the caption "Task Billable".
                Case CStr(Session("Activity_CustomLabel") & " Billable")
                    ' Both flags must be set before the SELECT text is built, because their values
                    ' at that moment are written into the query. If they were set afterwards, the
                    ' query would still carry 0 while slots 2 and 3 of the returned array carried
                    ' -1. In this function m_index -1 goes with a list whose first column is a
                    ' display label and whose second column is the stored value. m_isNumericValue
                    ' -1 goes with a stored value that is numeric.
                    m_index = -1
                    m_isNumericValue = -1
                    ' Both branches produce the same two leading columns, the label and the stored
                    ' ActivityBillable value. The caller therefore sees one column shape whichever
                    ' provider is in use.
                    If lb_isNumericValue Then
                        ' Only a stored -1 reads as Yes. A 0, a 1 or a NULL all fall to the No
                        ' label. NULL rows are not filtered out here, so DISTINCT can return one
                        ' No row for 0 and another No row for NULL. Ascending order puts -1 (Yes)
                        ' before 0 (No).
                        lSQL = "SELECT DISTINCT IIF(ActivityBillable=-1,'Yes (Billable Activities Only)','No (Non-Billable Activities Only)') AS [Activity Is Billable],ActivityBillable" & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                        ' The isInActive=0 filter runs before DISTINCT, so only billable values
                        ' found on active activities are offered.
                        lSQL = lSQL & "FROM Activity WHERE isInActive=0 ORDER BY ActivityBillable;"
                    Else
                        ' The simple CASE compares ActivityBillable with -1 by equality. A NULL
                        ' never equals -1, so it falls to the ELSE and gets the No label, as it
                        ' does in the IIF branch.
                        lSQL = "SELECT DISTINCT CASE ActivityBillable WHEN -1 THEN 'Yes (Billable Activities Only)' ELSE 'No (Non-Billable Activities Only)' END AS [Activity Is Billable],ActivityBillable" & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                        ' This uses the same FROM, WHERE and ORDER BY as the JET branch, so both
                        ' dialects list the same rows in the same order.
                        lSQL = lSQL & "FROM Activity WHERE isInActive=0 ORDER BY ActivityBillable;"

                    End If

                ' The activity group list takes every ActivityGroup row. It has no inactive filter
                ' and no security branch.
                Case CStr(Session("Activity_CustomLabel") & " Group")
                    ' AGID is the value column and AGDesc is the description, and both flags stay
                    ' 0. Sorting is by AGID.
                    lSQL = "SELECT AGID AS [Activity Group ID], AGDesc AS Description" & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                    lSQL = lSQL & "FROM ActivityGroup ORDER BY AGID;"

                ' Two captions list budgets. No list name is set, so slot 1 stays an empty string.
                Case CStr(Session("Budget_CustomLabel") & " ID"), CStr(Session("gs_Project_CusLabels_0") & " " & Session("Budget_CustomLabel") & " ID")
                    ' Budget IDs are listed in full, ordered by ID, with BudgetGroupDesc as the
                    ' description and both flags at 0.
                    lSQL = "SELECT BudgetID AS [Budget ID], BudgetGroupDesc AS Description" & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                    lSQL = lSQL & "FROM Budget ORDER BY BudgetID;"

                ' Three captions share the client list; only these set the list name "Client".
                Case CStr(Session("Client_CustomLabel") & " ID"), CStr("Payment " & Session("Client_CustomLabel") & " ID"), Session("gs_Project_CusLabels_0") & " " & Session("Client_CustomLabel") & " ID"
                    ' The list name is assigned before the SQL here. The order does not matter,
                    ' because nothing in the query reads it.
                    lsListName = "Client"
                    ' ClientID is the value and ClientCompany the description. Every client row is
                    ' listed, with no status or inactive filter.
                    lSQL = "SELECT ClientID AS [Client ID], ClientCompany AS [Client Company]" & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                    lSQL = lSQL & "FROM Client ORDER BY ClientID;"
                ' Zip codes are read straight from Client. The list therefore has one value column
                ' and no description column.
                Case CStr(Session("Client_CustomLabel") & " Zip Code")
                    ' DISTINCT folds clients that share a zip code into a single row.
                    lSQL = "SELECT DISTINCT ClientZip AS [Client Zip Code]" & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                    ' Both NULL and empty zip codes are left out, so no blank choice appears.
                    lSQL = lSQL & " FROM Client WHERE ClientZip IS NOT NULL AND ClientZip <> '' ORDER BY ClientZip;"
                Case CStr(Session("Client_CustomLabel") & " Group")
                    ' Client groups list every ClientGroup row, sorted by CGID.
                    lSQL = "SELECT CGID AS [Client Group ID], CGName AS Name" & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                    lSQL = lSQL & "FROM ClientGroup ORDER BY CGID;"

                ' Every caption here names an employee-type key, including the client, project and
                ' employee manager fields. All of them list the same Employee rows under the list
                ' name "Employee".
                Case CStr(Session("gs_Employee_CusLabels_0") & " ID"), "Time Expense " & Session("gs_Employee_CusLabels_0") & " ID", Session("ELCustomLabel") & " " & Session("gs_Employee_CusLabels_0") & " ID", Session("gs_Project_CusLabels_0") & " Journal " & Session("gs_Employee_CusLabels_0") & " ID", Session("TECustomLabel") & " " & Session("gs_Employee_CusLabels_0") & " ID", Session("Client_CustomLabel") & " Manager", Session("gs_Project_CusLabels_0") & " Manager", Session("gs_Employee_CusLabels_0") & " Manager", "PL Cash " & Session("gs_Employee_CusLabels_0") & " ID", "PL Accrual " & Session("gs_Employee_CusLabels_0") & " ID"
                    ' All ten captions return the same list name. Slot 1 alone cannot tell a
                    ' caller which caption chose the list.
                    lsListName = "Employee"

                    ' EmpLName is the only name column, so the description shows last names only.
                    lSQL = "SELECT EmployeeID AS [Employee ID], EmpLName AS [Last Name]" & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                    ' Every Employee row is listed, vendors included, ordered by EmployeeID. The
                    ' vendor ID list further down keeps only rows with a nonzero IsSub.
                    lSQL = lSQL & "FROM Employee ORDER BY EmployeeID;"
                ' This single statement holds the whole query. Only NULL departments are excluded,
                ' so an empty-string department can still be offered.
                Case CStr(Session("gs_Employee_CusLabels_0") & " Department")
                    ' The hard-coded zeros give the same values as m_index and m_isNumericValue,
                    ' which are still 0 when this block runs.
                    lSQL = "SELECT DISTINCT EmpDepartment AS [Employee Department],0 As Sel, " & pComboOrder & " as ComboOrder, 0 as CustomValues, 0 as IsNumericValue FROM Employee WHERE EmpDepartment IS NOT NULL ORDER BY EmpDepartment;"

                Case CStr(Session("gs_Employee_CusLabels_0") & " Title")
                    ' Titles are listed with no list name and with both flags at 0. Only NULL
                    ' titles are left out.
                    lSQL = "SELECT DISTINCT EmpTitle AS [Employee Title]" & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                    lSQL = lSQL & " FROM Employee EmpTitle WHERE EmpTitle IS NOT NULL ORDER BY EmpTitle"
                ' Employee groups list every EmployeeGroup row. The vendor group block further
                ' down reads the same table but keeps only rows whose IsVendorGroup is nonzero.
                Case CStr(Session("gs_Employee_CusLabels_0") & " Group")
                    lSQL = "SELECT EGID AS [Employee Group ID], EGName AS Name" & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                    lSQL = lSQL & "FROM EmployeeGroup ORDER BY EGID;"
                ' The second caption joins the ELCustomLabel and EC_CustomLabel captions with a
                ' space, and both captions select this block.
                Case CStr(Session("EC_CustomLabel") & " ID"), Session("ELCustomLabel") & " " & Session("EC_CustomLabel") & " ID"


                    ' This is the same non-short-circuit three-part test as in the activity block,
                    ' so a missing gs_UserID throws here as well.
                    If Session("fb_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Not Session("gs_UserID").ToString.ToUpper = "SUPERVISOR" Then
                        ' In both branches, ExpID is the value column and ExpDescription the
                        ' description.
                        lSQL = "SELECT ExpID AS [Expense ID], ExpDescription As Description" & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                        lSQL = lSQL & " FROM Expense "


                        ' The join matches on ControlID only. The WHERE below keeps the rows for
                        ' this user with control type 3.
                        lSQL = lSQL & " INNER JOIN EmployeeControl ON Expense.ExpID = EmployeeControl.ControlID "


                        ' ControlType 3 is the value these blocks join to Expense.
                        lSQL = lSQL & " WHERE ((EmployeeControl.EmployeeID='" & Session("gs_UserID").ToString.Replace("'", "''") & "') AND (EmployeeControl.ControlType=3)) "
                        ' NULL isInActive counts as active here too.
                        lSQL = lSQL & " AND (isInActive = 0 OR isInActive IS NULL) "
                        ' The restricted list is ordered by ExpID, like the unrestricted one.
                        lSQL = lSQL & " ORDER BY ExpID "
                    Else
                        lSQL = "SELECT ExpID AS [Expense ID], ExpDescription AS Description" & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                        ' This branch has no isInActive filter, so inactive expenses are listed as
                        ' well.
                        lSQL = lSQL & " FROM Expense ORDER BY ExpID;"
                    End If

                ' Expense groups list every ExpenseGroup row, sorted by XGID.
                Case CStr(Session("EC_CustomLabel") & " Group")
                    lSQL = "SELECT XGID AS [Expense Group ID], XGName AS Name" & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                    lSQL = lSQL & "FROM ExpenseGroup ORDER BY XGID;"
                ' This reads ELBillable from ExpenseLog, so the choices reflect logged expenses.
                ' ExpBillable from the Expense table is offered under the EC_CustomLabel Billable
                ' caption further down.
                Case CStr(Session("ELCustomLabel") & " Billable")
                    m_index = -1
                    m_isNumericValue = -1
                    ' Neither branch filters out inactive expenses or NULL values. A NULL
                    ' ELBillable therefore gives a second No row beside 0.
                    If lb_isNumericValue Then
                        lSQL = "SELECT DISTINCT IIF(ELBillable=-1,'Yes (Billable Expenses Only)','No (Non-Billable Expenses Only)') AS [Expense Is Billable],ELBillable" & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                        ' With no WHERE, every ExpenseLog row contributes its ELBillable value to
                        ' the DISTINCT.
                        lSQL = lSQL & " FROM ExpenseLog ORDER BY ELBillable;"
                    Else
                        lSQL = "SELECT DISTINCT CASE ELBillable WHEN -1 THEN 'Yes (Billable Expenses Only)' ELSE 'No (Non-Billable Expenses Only)' END AS [Expense Is Billable],ELBillable" & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                        lSQL = lSQL & " FROM ExpenseLog ORDER BY ELBillable;"

                    End If

                ' The caption is the expense-log label followed by " Billed". ELBilled is compared
                ' with the text 'P', and any other non-NULL code is labelled un-billed.
                Case CStr(Session("ELCustomLabel") & " Billed")
                    ' Only m_index is raised here. ELBilled holds text codes such as 'P', so
                    ' IsNumericValue stays 0 even though the list is a label and value pair.
                    m_index = -1

                    If lb_isNumericValue Then
                        ' With m_isNumericValue left at 0, slot 3 returns "0" while slot 2 returns
                        ' "-1". The query's own CustomValues and IsNumericValue columns carry the
                        ' same -1 and 0.
                        lSQL = "SELECT DISTINCT IIF(ELBilled='P','Yes (Billed Expenses Only)','No (Un-billed Expenses Only)') AS [Expense Items Billed],ELBilled" & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                        ' DESC sorts the text codes from highest to lowest. NULL codes are
                        ' excluded in both branches.
                        lSQL = lSQL & " FROM ExpenseLog WHERE NOT ISNULL(ELBilled) ORDER BY ELBilled Desc;"
                    Else
                        ' DISTINCT works on the label and the raw code together. Two different
                        ' codes other than 'P' therefore give two separate rows that both carry
                        ' the un-billed label.
                        lSQL = "SELECT DISTINCT CASE ELBilled WHEN 'P' THEN 'Yes (Billed Expenses Only)' ELSE 'No (Un-billed Expenses Only)' END AS [Expense Items_Billed],ELBilled" & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                        ' Descending text order puts 'P' after any code that sorts above it and
                        ' before any code that sorts below it.
                        lSQL = lSQL & " FROM ExpenseLog WHERE ELBilled IS NOT NULL ORDER BY ELBilled Desc;"
                    End If

                Case CStr(Session("ELCustomLabel") & " ID")
                    lsListName = "Expense"
                    ' Only this expense caption sets the list name "Expense". The block matched by
                    ' the EC_CustomLabel ID caption leaves the list name as an empty string.
                    If Session("fb_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Not Session("gs_UserID").ToString.ToUpper = "SUPERVISOR" Then
                        ' Apart from the list name, this block builds the same restricted and
                        ' unrestricted expense queries as the EC_CustomLabel block. A change to
                        ' one list leaves the two out of step unless both are edited.
                        lSQL = "SELECT ExpID AS [Expense ID], ExpDescription AS Description" & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                        lSQL = lSQL & "FROM Expense "

                        lSQL = lSQL & " INNER JOIN EmployeeControl ON Expense.ExpID = EmployeeControl.ControlID "


                        lSQL = lSQL & " WHERE ((EmployeeControl.EmployeeID='" & Session("gs_UserID").ToString.Replace("'", "''") & "') AND (EmployeeControl.ControlType=3)) "
                        lSQL = lSQL & " AND (isInActive = 0 OR isInActive IS NULL) "
                        lSQL = lSQL & " ORDER BY ExpID "
                    Else
                        lSQL = "SELECT ExpID AS [Expense ID], ExpDescription AS Description" & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                        lSQL = lSQL & "FROM Expense ORDER BY ExpID;"
                    End If
                Case "Exp Log Flag 1"

                ' As for the time-entry flags, only -1 reads as checked and NULL rows are
                ' excluded.
                Case CStr(Session("ELCustomLabel") & " " & Session("ELCustomLabelFlag1"))
                    m_index = -1
                    m_isNumericValue = -1
                    ' Both branches exclude NULL flags with IS NOT NULL. The JET branch uses that
                    ' form here too, rather than NOT ISNULL.
                    If lb_isNumericValue Then
                        ' The caption comes from Session("ELCustomLabelFlag1"), but the header and
                        ' the labels keep the fixed words Flag1.
                        lSQL = "SELECT DISTINCT IIF(ELFlag1=-1,'Yes (Flag1 Checked)','No (Flag1 Unchecked)') AS [Flag1 Status],ELFlag1" & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                        lSQL = lSQL & " FROM ExpenseLog  WHERE ELFlag1 IS NOT NULL ORDER BY ELFlag1;"
                    Else
                        lSQL = "SELECT DISTINCT CASE ELFlag1 WHEN -1 THEN 'Yes (Flag1 Checked)' ELSE 'No (Flag1 Unchecked)' END AS [Flag1 Status],ELFlag1" & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                        lSQL = lSQL & " FROM ExpenseLog  WHERE ELFlag1 IS NOT NULL ORDER BY ELFlag1;"

                    End If

                ' This list has the same shape as the Flag1 list, reading ELFlag2 under the
                ' Session caption for flag 2.
                Case CStr(Session("ELCustomLabel") & " " & Session("ELCustomLabelFlag2"))
                    m_index = -1
                    m_isNumericValue = -1
                    If lb_isNumericValue Then
                        lSQL = "SELECT DISTINCT IIF(ELFlag2=-1,'Yes (Flag2 Checked)','No (Flag2 Unchecked)') AS [Flag2 Status],ELFlag2" & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                        lSQL = lSQL & " FROM ExpenseLog  WHERE ELFlag2 IS NOT NULL ORDER BY ELFlag2;"
                    Else
                        lSQL = "SELECT DISTINCT CASE ELFlag2 WHEN -1 THEN 'Yes (Flag2 Checked)' ELSE 'No (Flag2 Unchecked)' END AS [Flag2 Status],ELFlag2" & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                        lSQL = lSQL & " FROM ExpenseLog  WHERE ELFlag2 IS NOT NULL ORDER BY ELFlag2;"
                    End If

                ' This list has the same shape again, reading ELFlag3 under the Session caption
                ' for flag 3.
                Case CStr(Session("ELCustomLabel") & " " & Session("ELCustomLabelFlag3"))
                    m_index = -1
                    m_isNumericValue = -1
                    If lb_isNumericValue Then
                        lSQL = "SELECT DISTINCT IIF(ELFlag3=-1,'Yes (Flag3 Checked)','No (Flag3 Unchecked)') AS [Flag3 Status],ELFlag3" & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                        lSQL = lSQL & " FROM ExpenseLog  WHERE ELFlag3 IS NOT NULL ORDER BY ELFlag3;"
                    Else
                        lSQL = "SELECT DISTINCT CASE ELFlag3 WHEN -1 THEN 'Yes (Flag3 Checked)' ELSE 'No (Flag3 Unchecked)' END AS [Flag3 Status],ELFlag3" & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                        lSQL = lSQL & " FROM ExpenseLog WHERE ELFlag3 IS NOT NULL ORDER BY ELFlag3;"
                    End If

                ' The parentheses around the caption change nothing; it is compared in the same
                ' way as the other captions.
                Case (CStr(Session("ELCustomLabel") & " Approved"))
                    m_index = -1
                    m_isNumericValue = -1
                    If lb_isNumericValue Then
                        ' ELPosted is not filtered for NULL, so a NULL can give a second No row
                        ' beside 0.
                        lSQL = "SELECT DISTINCT IIF(ELPosted=-1,'Yes (Approved Expenses Only)','No (Unapproved Expenses Only)') AS [Expense Is Posted],ELPosted" & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                        lSQL = lSQL & " FROM ExpenseLog ORDER BY ELPosted;"
                    Else
                        ' The CASE branch also leaves NULL rows in, so under either provider a
                        ' NULL can appear as a second No row.
                        lSQL = "SELECT DISTINCT CASE ELPosted WHEN -1 THEN 'Yes (Approved Expenses Only)' ELSE 'No (Unapproved Expenses Only)' END AS [Expense Is Posted],ELPosted" & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                        lSQL = lSQL & " FROM ExpenseLog ORDER BY ELPosted;"

                    End If
                ' All of these captions name a project key and share one list, with the list name
                ' "Project".
                Case CStr(Session("ELCustomLabel") & " " & Session("gs_Project_CusLabels_0") & " ID"), Session("gs_Project_CusLabels_0") & " ID", Session("TECustomLabel") & " " & Session("gs_Project_CusLabels_0") & " ID", "Transaction " & Session("gs_Project_CusLabels_0") & " ID", Session("gs_Project_CusLabels_0") & " ID (PC)", "Time Expense " & Session("gs_Project_CusLabels_0") & " ID", Session("gs_Project_CusLabels_0") & " Journal " & Session("gs_Project_CusLabels_0") & " ID", Session("PurchaseOrder_CustomLabel") & " " & Session("gs_Project_CusLabels_0") & " ID", "PL Cash " & Session("gs_Project_CusLabels_0") & " ID", "PL Accrual " & Session("gs_Project_CusLabels_0") & " ID", "Budget " & Session("gs_Project_CusLabels_0") & " ID", "Budget_1 " & Session("gs_Project_CusLabels_0") & " ID", Session("PurchaseOrder_CustomLabel") & " Detail " & Session("gs_Project_CusLabels_0") & " ID"
                    ' Thirteen captions share this list. Each one ends with the project label and
                    ' " ID", except the one that ends in " ID (PC)".
                    lsListName = "Project"
                    ' This is the same three-part test as the other restricted lists, with control
                    ' type 1 applied in the WHERE.
                    If Session("fb_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Not Session("gs_UserID").ToString.ToUpper = "SUPERVISOR" Then
                        ' In both branches, ProjectID is the value column and ProjectName the
                        ' description.
                        lSQL = "SELECT ProjectID AS [Project ID], ProjectName AS [Project Name]" & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                        lSQL = lSQL & "FROM Project "


                        ' No space comes before this INNER JOIN, so it relies on the trailing
                        ' space after FROM Project.
                        lSQL = lSQL & "INNER JOIN EmployeeControl ON Project.ProjectID = EmployeeControl.ControlID "

                        ' ControlType 1 is the value these blocks join to Project. No inactive
                        ' filter is applied in either branch.
                        lSQL = lSQL & " WHERE (EmployeeControl.EmployeeID='" & Session("gs_UserID").ToString.Replace("'", "''") & "') AND (EmployeeControl.ControlType=1) "
                    Else
                        lSQL = "SELECT ProjectID AS [Project ID], ProjectName AS [Project Name]" & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                        ' The unrestricted list is every Project row, ordered by ProjectID.
                        lSQL = lSQL & " FROM Project ORDER BY ProjectID;"

                    End If
                ' The caption is "Parent " followed by the project label and " ID".
                Case CStr("Parent " & Session("gs_Project_CusLabels_0") & " ID")
                    ' The self-join on Project, aliased Q, fetches the parent's name. Because it
                    ' is an inner join, rows whose ParentProjectID matches no project are dropped.
                    ' DISTINCT collapses children that share a parent into one row.
                    lSQL = "Select DISTINCT ParentProjectID AS [Parent Project ID],Q.ProjectName AS Name" & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                    ' The WHERE tests the outer Project row, so only children that are not phases
                    ' contribute parents, and a NULL ProjectIsPhase counts as not a phase. The
                    ' outer row's ParentProjectID is the value column, and the parent's name comes
                    ' from Q.
                    lSQL = lSQL & " FROM Project INNER JOIN (Select ProjectID,ProjectName FROM Project ) AS Q ON Project.ParentProjectID=Q.ProjectID WHERE ProjectIsPhase IS NULL OR ProjectIsPhase = 0 ;"

                ' A fixed caption and a caption built from the project label both select this
                ' list.
                Case "Fee Schedule ID", (CStr(Session("gs_Project_CusLabels_0") & " Fee Schedule"))
                    ' FSID is the value column and FSName the description, sorted by FSID.
                    lSQL = "SELECT FSID AS [Fee Schedule ID], FSName AS Name" & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                    ' A NULL status counts as active, so schedules with no status are listed.
                    lSQL = lSQL & " FROM FeeSchedule  WHERE (status IS NULL OR status = 'Active') ORDER BY FSID;"
                ' This lists payment IDs with the client ID beside them. No alias is given, so the
                ' headers are the raw column names.
                Case "Payment ID"
                    lSQL = "SELECT PayID, ClientID" & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "

                    ' Every Payment row is listed, ordered by PayID, with both flags at 0.
                    lSQL = lSQL & " FROM Payment ORDER BY PayID;"



                ' This lists the distinct PayRetainer values, with Yes for -1 and No for any other
                ' value.
                Case "Payment Retainer"

                    m_index = -1
                    m_isNumericValue = -1
                    If lb_isNumericValue Then
                        ' The variable is written lSQl here. VB identifiers ignore letter case, so
                        ' this assigns the same lSQL that every other block uses.
                        lSQl = "SELECT DISTINCT IIF(PayRetainer=-1,'Yes (Retainer Payments Only)','No (Non-Retainer Payments Only)') AS [Payment Is Retainer],PayRetainer" & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                        ' Neither branch filters NULLs, so a NULL PayRetainer gets its own No row.
                        lSQL = lSQL & " FROM Payment ORDER BY PayRetainer;"
                    Else
                        lSQL = "SELECT DISTINCT CASE PayRetainer WHEN -1 THEN 'Yes (Retainer Payments Only)' ELSE 'No (Non-Retainer Payments Only)' END AS [Payment Is Retainer],PayRetainer" & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                        lSQL = lSQL & " FROM Payment ORDER BY PayRetainer;"

                    End If

                ' Contract types, and the statuses in the next block, are read straight from
                ' Project with only NULL excluded. An empty string can therefore still be offered.
                Case CStr(Session("gs_Project_CusLabels_0") & " Contract Type")
                    lSQL = "SELECT DISTINCT ProjectConType AS [Project Contract Type]" & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                    lSQL = lSQL & " FROM Project WHERE ProjectConType IS NOT NULL ORDER BY ProjectConType;"
                Case CStr(Session("gs_Project_CusLabels_0") & " Status")
                    lSQL = "SELECT DISTINCT ProjectStatus AS [Project Status]" & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                    lSQL = lSQL & " FROM Project WHERE ProjectStatus IS NOT NULL ORDER BY ProjectStatus;"
                ' Project groups list every ProjectGroup row, sorted by PGID.
                Case CStr(Session("gs_Project_CusLabels_0") & " Group")
                    lSQL = "SELECT PGID AS [Project Group ID], PGName AS Name" & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                    lSQL = lSQL & " FROM ProjectGroup ORDER BY PGID;"
                ' This fixed caption reads Reimbursable from ExpenseLog, where -1 reads as
                ' reimbursable.
                Case "Time Expense Reimbursable"

                    m_index = -1
                    m_isNumericValue = -1
                    If lb_isNumericValue Then
                        lSQl = "SELECT DISTINCT IIF(Reimbursable=-1,'Yes (Reimbursable Expenses Only)','No (Non-Reimbursable Expenses Only)') AS [Expense Is Reimbursable],Reimbursable" & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                        ' Neither branch filters NULLs, so a NULL Reimbursable becomes a second No
                        ' row.
                        lSQL = lSQL & " FROM ExpenseLog ORDER BY Reimbursable;"
                    Else
                        lSQL = "SELECT DISTINCT CASE Reimbursable WHEN -1 THEN 'Yes (Reimbursable Expenses Only)' ELSE 'No (Non-Reimbursable Expenses Only)' END AS [Expense Is Reimbursable],Reimbursable" & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                        lSQL = lSQL & " FROM ExpenseLog ORDER BY Reimbursable;"

                    End If

                ' TEBill is read from TimeEntry here. The "Time Expense Billable" block below
                ' reads a column of the same name from TimeExpense.
                Case CStr(Session("TECustomLabel") & " Bill")

                    m_index = -1
                    m_isNumericValue = -1
                    If lb_isNumericValue Then
                        ' Only -1 reads as billable. With no NULL filter, a NULL TEBill gets its
                        ' own No row.
                        lSQL = "SELECT DISTINCT IIF(TEBill=-1,'Yes (Billable Time Entries Only)','No (Non-Billable Time Entries Only)') AS [TimeEntries Billable],TEBill" & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                        lSQL = lSQL & " FROM TimeEntry ORDER BY TEBill;"
                    Else
                        lSQL = "SELECT DISTINCT CASE TEBill WHEN -1 THEN 'Yes (Billable Time Entries Only)' ELSE 'No (Non-Billable Time Entries Only)' END AS [TimeEntries Billable],TEBill" & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                        lSQL = lSQL & " FROM TimeEntry ORDER BY TEBill;"
                    End If

                ' This is the TimeExpense counterpart of the time-entry Bill list above. The same
                ' -1 rule applies.
                Case "Time Expense Billable"

                    m_index = -1
                    m_isNumericValue = -1
                    If lb_isNumericValue Then
                        ' The labels here say Time Expense and the header is [TimeExpense
                        ' Billable], which tells this list apart from the TimeEntry one.
                        lSQL = "SELECT DISTINCT IIF(TEBill=-1,'Yes (Billable Time Expense Only)','No (Non-Billable Time Expense Only)') AS [TimeExpense Billable],TEBill" & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                        lSQL = lSQL & " FROM TimeExpense ORDER BY TEBill;"
                    Else
                        lSQL = "SELECT DISTINCT CASE TEBill WHEN -1 THEN 'Yes (Billable Time Expense Only)' ELSE 'No (Non-Billable Time Expense Only)' END AS [TimeExpense Billable],TEBill" & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                        lSQL = lSQL & " FROM TimeExpense ORDER BY TEBill;"
                    End If

                ' The caption is the expense label followed by " Paid to Employee", and ELPaid is
                ' read from ExpenseLog.
                Case CStr(Session("EC_CustomLabel") & " Paid to Employee")

                    m_index = -1
                    m_isNumericValue = -1
                    ' -1 reads as Paid, and any other value, NULL included, reads as Not Paid. No
                    ' rows are filtered.
                    If lb_isNumericValue Then
                        lSQL = "SELECT DISTINCT IIF(ELPaid=-1,'Yes (Expenses Paid)','No (Expenses Not Paid)') AS [Expense Paid],ELPaid" & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                        lSQL = lSQL & " FROM ExpenseLog ORDER BY ELPaid;"
                    Else
                        lSQL = "SELECT DISTINCT CASE ELPaid WHEN -1 THEN 'Yes (Expenses Paid)' ELSE 'No (Expenses Not Paid)' END AS [Expense Paid],ELPaid" & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                        lSQL = lSQL & " FROM ExpenseLog ORDER BY ELPaid;"

                    End If

                ' The labels are plain Yes and No, and NULL IsProduct rows are excluded in both
                ' branches.
                Case CStr(Session("EC_CustomLabel") & " is Product")
                    m_index = -1
                    m_isNumericValue = -1
                    If lb_isNumericValue Then
                        lSQL = "SELECT DISTINCT IIF(IsProduct=-1,'Yes','No') AS [Expense Is Product],IsProduct" & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                        lSQL = lSQL & " FROM ExpenseLog WHERE NOT ISNULL(IsProduct) ORDER BY IsProduct"
                    Else
                        lSQL = "SELECT DISTINCT CASE IsProduct WHEN -1 THEN 'Yes' ELSE 'No' END AS [Expense Is Product],IsProduct" & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                        lSQL = lSQL & " FROM ExpenseLog WHERE IsProduct IS NOT NULL ORDER BY IsProduct"
                    End If

                ' The caption is the expense label followed by " Billable". This list reads
                ' ExpBillable from Expense, while the ELCustomLabel Billable list reads ELBillable
                ' from ExpenseLog.
                Case CStr(Session("EC_CustomLabel") & " Billable")

                    m_index = -1
                    m_isNumericValue = -1
                    If lb_isNumericValue Then
                        lSQL = "SELECT DISTINCT IIF(ExpBillable=-1,'Yes (Billable Expenses Only)','No (Non-Billable Expenses Only)') AS [Expense Is Billable],ExpBillable" & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                        ' Only expenses whose isInActive is 0 contribute values, so expenses with
                        ' a NULL flag are left out.
                        lSQL = lSQL & " FROM Expense WHERE isInActive=0 ORDER BY ExpBillable;"
                    Else
                        lSQL = "SELECT DISTINCT CASE ExpBillable WHEN -1 THEN 'Yes (Billable Expenses Only)' ELSE 'No (Non-Billable Expenses Only)' END AS [Expense Is Billable],ExpBillable" & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                        lSQL = lSQL & " FROM Expense WHERE isInActive=0 ORDER BY ExpBillable;"
                    End If

                ' TEBillStatus holds text codes, so only m_index is raised. A stored 'P' is the
                ' only value labelled Billed.
                Case CStr(Session("TECustomLabel") & " Bill Status")
                    m_index = -1
                    If lb_isNumericValue Then
                        ' Un-billed covers every non-NULL code other than 'P'. The labels in this
                        ' list carry no Yes or No prefix.
                        lSQL = "SELECT DISTINCT IIF(TEBillStatus='P','Billed Time Entries Only','Un-Billed Time Entries Only') AS [TimeEntries Bill Status],TEBillStatus" & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                        ' Descending order on the text code places 'P' ahead of any code that
                        ' sorts below it.
                        lSQL = lSQL & " FROM TimeEntry WHERE NOT ISNULL(TEBillStatus) ORDER BY TEBillStatus DESC;"
                    Else
                        lSQL = "SELECT DISTINCT CASE TEBillStatus WHEN 'P' THEN 'Billed Time Entries Only' ELSE 'Un-Billed Time Entries Only' END AS [TimeEntries Bill Status],TEBillStatus" & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                        lSQL = lSQL & " FROM TimeEntry WHERE TEBillStatus IS NOT NULL ORDER BY TEBillStatus DESC;"

                    End If

                ' The same text-code rule applies to TimeExpense: only 'P' reads as billed.
                Case "Time Expense Bill Status"
                    m_index = -1
                    If lb_isNumericValue Then
                        ' The & in 'Time&Expense' sits inside the SQL string literal, so it is
                        ' label text, not VB concatenation.
                        lSQL = "SELECT DISTINCT IIF(TEBillStatus='P','Billed Time&Expense Only','Un-Billed Time&Expense Only') AS [TimeExpense Bill Status],TEBillStatus" & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                        lSQL = lSQL & " FROM TimeExpense WHERE NOT ISNULL(TEBillStatus) ORDER BY TEBillStatus DESC;"
                    Else
                        lSQL = "SELECT DISTINCT CASE TEBillStatus WHEN 'P' THEN 'Billed Time&Expense Only' ELSE 'Un-Billed Time&Expense Only' END AS [TimeExpense Bill Status],TEBillStatus" & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                        lSQL = lSQL & " FROM TimeExpense WHERE TEBillStatus IS NOT NULL ORDER BY TEBillStatus DESC;"

                    End If
                ' The caption is the time-entry label followed by " Extra Work". TExtraWork is
                ' read from TimeEntry, and -1 reads as extra time.
                Case CStr(Session("TECustomLabel") & " Extra Work")
                    m_index = -1
                    m_isNumericValue = -1
                    If lb_isNumericValue Then
                        lSQL = "SELECT DISTINCT IIF(TEXtraWork=-1,'Yes (Time Entry Extra Time Only)','No (Time Entry Regular Time Only)') AS [Time Entry Type],TExtraWork" & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                        lSQL = lSQL & " FROM TimeEntry WHERE NOT ISNULL(TEXtraWork) ORDER BY TExtrawork;"
                    Else
                        lSQL = "SELECT DISTINCT CASE TEXtraWork WHEN -1 THEN 'Yes (Time Entry Extra Time Only)' ELSE 'No (Time Entry Regular Time Only)' END AS [Time Entry Type],TExtraWork" & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                        lSQL = lSQL & " FROM TimeEntry WHERE TEXtraWork IS NOT NULL ORDER BY TExtrawork;"
                    End If
                ' IsSub -1 marks vendor entries and any other non-NULL value marks employee
                ' entries.
                Case "Time Expense is Vendor"
                    m_index = -1
                    m_isNumericValue = -1
                    If lb_isNumericValue Then
                        lSQL = "SELECT DISTINCT IIF(IsSub=-1,'Yes (Vendor Entries Only)','No (Employee Entries Only)') AS [TimeExpense Type],IsSub" & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                        ' NULL IsSub rows are excluded before the label is computed, so only
                        ' non-NULL stored values appear.
                        lSQL = lSQL & " FROM TimeExpense WHERE NOT ISNULL(IsSub) ORDER BY IsSub;"
                    Else
                        lSQL = "SELECT DISTINCT CASE IsSub WHEN -1 THEN 'Yes (Vendor Entries Only)' ELSE 'No (Employee Entries Only)' END AS [TimeExpense Type],IsSub" & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                        lSQL = lSQL & " FROM TimeExpense WHERE IsSub IS NOT NULL ORDER BY IsSub;"
                    End If

                ' This fixed caption reads TExtraWork from TimeExpense. The TECustomLabel Extra
                ' Work list reads the same column name from TimeEntry.
                Case "Time Expense Extra"
                    m_index = -1
                    m_isNumericValue = -1
                    If lb_isNumericValue Then
                        lSQL = "SELECT DISTINCT IIF(TEXtraWork=-1,'Yes (Extra Time Only)','No (Regular Time Only)') AS [Time Expense Type],TExtraWork" & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                        lSQL = lSQL & " FROM TimeExpense WHERE NOT ISNULL(TEXtraWork) ORDER BY TExtrawork;"
                    Else
                        lSQL = "SELECT DISTINCT CASE TEXtraWork WHEN -1 THEN 'Yes (Extra Time Only)' ELSE 'No (Regular Time Only)' END AS [Time Expense Type],TExtraWork" & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                        lSQL = lSQL & " FROM TimeExpense WHERE TEXtraWork IS NOT NULL ORDER BY TExtrawork;"
                    End If


                ' This list reads TEMemoExists from TimeEntry, where -1 marks entries that have a
                ' memo.
                Case "Time Expense Memo Exists"
                    m_index = -1
                    m_isNumericValue = -1
                    If lb_isNumericValue Then
                        lSQL = "SELECT DISTINCT IIF(TEMemoExists=-1,'Yes (Entries with memo Only)','No (Entries without memo Only)') AS [TimeEntry Memo],TEMemoExists" & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                        lSQL = lSQL & " FROM TimeEntry WHERE NOT ISNULL(TEMemoExists) ORDER BY TEMemoExists;"
                    Else
                        lSQL = "SELECT DISTINCT CASE TEMemoExists WHEN -1 THEN 'Yes (Entries with memo Only)' ELSE 'No (Entries without memo Only)' END  AS [TimeEntry Memo],TEMemoExists" & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                        lSQL = lSQL & " FROM TimeEntry WHERE TEMemoExists IS NOT NULL ORDER BY TEMemoExists;"
                    End If

                ' The Yes and No labels follow the stored IsInActive value; NULL flags are
                ' excluded in both branches.
                Case CStr(Session("EC_CustomLabel") & " Is Inactive")
                    m_index = -1
                    m_isNumericValue = -1
                    If lb_isNumericValue Then
                        lSQL = "SELECT DISTINCT IIF(IsInActive=-1,'Yes (Inactive Expenses Only)','No (Active Expenses Only)') AS [Expense Status],IsInActive" & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                        ' The flag is listed with no other filter, so both active and inactive
                        ' expenses contribute values here.
                        lSQL = lSQL & " FROM Expense WHERE NOT ISNULL(IsInActive) ORDER BY IsInActive;"
                    Else
                        lSQL = "SELECT DISTINCT CASE IsInActive WHEN -1 THEN 'Yes (Inactive Expenses Only)' ELSE 'No (Active Expenses Only)' END AS [Expense Status],IsInActive" & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                        lSQL = lSQL & " FROM Expense WHERE IsInActive IS NOT NULL ORDER BY IsInActive;"

                    End If
                ' This is the same inactive-flag list, built for the Activity table.
                Case CStr(Session("Activity_CustomLabel") & " Is Inactive")
                    m_index = -1
                    m_isNumericValue = -1
                    If lb_isNumericValue Then
                        lSQL = "SELECT DISTINCT IIF(IsInActive=-1,'Yes (Inactive Activities Only)','No (Active Activities Only)') AS [Activity Status],IsInActive" & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                        lSQL = lSQL & " FROM Activity WHERE NOT ISNULL(IsInActive) ORDER BY IsInActive;"
                    Else
                        lSQL = "SELECT DISTINCT  CASE IsInActive WHEN -1 THEN 'Yes (Inactive Activities Only)' ELSE 'No (Active Activities Only)' END AS [Activity Status],IsInActive" & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                        lSQL = lSQL & " FROM Activity WHERE IsInActive IS NOT NULL ORDER BY IsInActive;"
                    End If

                ' The flag caption after the TECustomLabel caption comes from Session. Only -1
                ' reads as checked.
                Case CStr(Session("TECustomLabel") & " " & Session("TECustomLabelFlag1"))
                    m_index = -1
                    m_isNumericValue = -1
                    If lb_isNumericValue Then
                        ' The labels and the header use the fixed word Flag1; only the caption
                        ' comes from Session.
                        lSQL = "SELECT DISTINCT IIF(TEFlag1=-1,'Yes (Flag1 Checked)','No (Flag1 Unchecked)') AS [Flag1 Status],TEFlag1" & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                        lSQL = lSQL & " FROM TimeEntry  WHERE TEFlag1 IS NOT NULL ORDER BY TEFlag1;"
                    Else
                        lSQL = "SELECT DISTINCT CASE TEFlag1 WHEN -1 THEN 'Yes (Flag1 Checked)' ELSE 'No (Flag1 Unchecked)' END AS [Flag1 Status],TEFlag1" & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                        lSQL = lSQL & " FROM TimeEntry  WHERE TEFlag1 IS NOT NULL ORDER BY TEFlag1;"
                    End If

                ' This is flag 2 of TimeEntry, built the same way as flag 1.
                Case CStr(Session("TECustomLabel") & " " & Session("TECustomLabelFlag2"))
                    m_index = -1
                    m_isNumericValue = -1
                    If lb_isNumericValue Then
                        lSQL = "SELECT DISTINCT IIF(TEFlag2=-1,'Yes (Flag2 Checked)','No (Flag2 Unchecked)') AS [Flag2 Status],TEFlag2" & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                        lSQL = lSQL & " FROM TimeEntry  WHERE TEFlag2 IS NOT NULL ORDER BY TEFlag2;"
                    Else
                        lSQL = "SELECT DISTINCT CASE TEFlag2 WHEN -1 THEN 'Yes (Flag2 Checked)' ELSE 'No (Flag2 Unchecked)' END AS [Flag2 Status],TEFlag2" & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                        lSQL = lSQL & " FROM TimeEntry  WHERE TEFlag2 IS NOT NULL ORDER BY TEFlag2;"

                    End If
                ' This is flag 3 of TimeEntry, built the same way as flag 1.
                Case CStr(Session("TECustomLabel") & " " & Session("TECustomLabelFlag3"))
                    m_index = -1
                    m_isNumericValue = -1
                    If lb_isNumericValue Then
                        lSQL = "SELECT DISTINCT IIF(TEFlag3=-1,'Yes (Flag3 Checked)','No (Flag3 Unchecked)') AS [Flag3 Status],TEFlag3" & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                        lSQL = lSQL & " FROM TimeEntry  WHERE TEFlag3 IS NOT NULL ORDER BY TEFlag3;"
                    Else
                        lSQL = "SELECT DISTINCT CASE TEFlag3 WHEN -1 THEN 'Yes (Flag3 Checked)' ELSE 'No (Flag3 Unchecked)' END AS [Flag3 Status],TEFlag3" & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                        lSQL = lSQL & " FROM TimeEntry  WHERE TEFlag3 IS NOT NULL ORDER BY TEFlag3;"

                    End If
                ' Three fixed captions cover the TimeExpense flags. Each reads TEFlag1, TEFlag2 or
                ' TEFlag3 from TimeExpense, with NULLs excluded.
                Case "Time Expense Flag 1"
                    m_index = -1
                    m_isNumericValue = -1
                    If lb_isNumericValue Then
                        lSQL = "SELECT DISTINCT IIF(TEFlag1=-1,'Yes (Flag1 Checked)','No (Flag1 Unchecked)') AS [Flag1 Status],TEFlag1" & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                        lSQL = lSQL & " FROM TimeExpense  WHERE TEFlag1 IS NOT NULL ORDER BY TEFlag1;"
                    Else
                        lSQL = "SELECT DISTINCT CASE TEFlag1 WHEN -1 THEN 'Yes (Flag1 Checked)' ELSE 'No (Flag1 Unchecked)' END AS [Flag1 Status],TEFlag1" & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                        lSQL = lSQL & " FROM TimeExpense  WHERE TEFlag1 IS NOT NULL ORDER BY TEFlag1;"

                    End If

                Case "Time Expense Flag 2"
                    m_index = -1
                    m_isNumericValue = -1
                    If lb_isNumericValue Then
                        lSQL = "SELECT DISTINCT IIF(TEFlag2=-1,'Yes (Flag2 Checked)','No (Flag2 Unchecked)') AS [Flag2 Status],TEFlag2" & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                        lSQL = lSQL & " FROM TimeExpense  WHERE TEFlag2 IS NOT NULL ORDER BY TEFlag2;"
                    Else
                        lSQL = "SELECT DISTINCT CASE TEFlag2 WHEN -1 THEN 'Yes (Flag2 Checked)' ELSE 'No (Flag2 Unchecked)' END AS [Flag2 Status],TEFlag2" & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                        lSQL = lSQL & " FROM TimeExpense  WHERE TEFlag2 IS NOT NULL ORDER BY TEFlag2;"

                    End If
                Case "Time Expense Flag 3"
                    m_index = -1
                    m_isNumericValue = -1
                    If lb_isNumericValue Then
                        lSQL = "SELECT DISTINCT IIF(TEFlag3=-1,'Yes (Flag3 Checked)','No (Flag3 Unchecked)') AS [Flag3 Status],TEFlag3" & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                        lSQL = lSQL & " FROM TimeExpense  WHERE TEFlag3 IS NOT NULL ORDER BY TEFlag3;"
                    Else
                        lSQL = "SELECT DISTINCT CASE TEFlag3 WHEN -1 THEN 'Yes (Flag3 Checked)' ELSE 'No (Flag3 Unchecked)' END AS [Flag3 Status],TEFlag3" & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                        lSQL = lSQL & " FROM TimeExpense  WHERE TEFlag3 IS NOT NULL ORDER BY TEFlag3;"

                    End If
                ' Both flags are raised, so slots 2 and 3 return "-1" and the list pairs a status
                ' label with its stored number.
                Case "Time Expense Approval Status", CStr(Session("TECustomLabel") & " Approval Status"), CStr(Session("ELCustomLabel") & " Approval Status"), CStr(Session("VNDRCustonLabel") & " Bill Approval Status")
                    m_index = -1
                    m_isNumericValue = -1
                    If lb_isNumericValue Then
                        ' SWITCH returns Null when no condition matches, and so does a CASE with
                        ' no ELSE. A status outside 0 to 4 therefore shows with an empty label.
                        ' The caption in pCombo becomes the column header, so the header follows
                        ' whichever of the four captions was chosen. All four captions read
                        ' ApprovalStatus from TimeExpense.
                        lSQL = "SELECT DISTINCT Switch(ApprovalStatus=0,'No Status',ApprovalStatus=1,'Submitted',ApprovalStatus=2,'Approved',ApprovalStatus=3,'Forwarded',ApprovalStatus=4,'Rejected')"
                        lSQL = lSQL & " AS [" & pCombo & "],ApprovalStatus" & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                        lSQL = lSQL & " FROM TimeExpense WHERE (ApprovalStatus Is Not NULL) "
                        lSQL = lSQL & "ORDER BY ApprovalStatus;"

                    Else
                        ' The CASE text is built one WHEN per statement. Each fragment ends with a
                        ' space, so the next WHEN or END stays a separate word.
                        lSQL = "Select DISTINCT CASE ApprovalStatus "
                        lSQL = lSQL & "WHEN 0 THEN 'No Status' "
                        lSQL = lSQL & "WHEN 1 THEN 'Submitted' "
                        lSQL = lSQL & "WHEN 2 THEN 'Approved' "
                        lSQL = lSQL & "WHEN 3 THEN 'Forwarded' "
                        lSQL = lSQL & "WHEN 4 THEN 'Rejected' "
                        lSQL = lSQL & "END "
                        lSQL = lSQL & "AS [" & pCombo & "],ApprovalStatus" & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                        lSQL = lSQL & " FROM TimeExpense WHERE (ApprovalStatus Is Not NULL)"
                    End If
                ' Invoice approval statuses come from TransactionTable and use a fixed header
                ' rather than the caption.
                Case ("Invoice Approval Status")
                    m_index = -1
                    m_isNumericValue = -1
                    If lb_isNumericValue Then
                        ' Each status value satisfies only one condition, so listing 4 before 3 in
                        ' this SWITCH does not change any label.
                        lSQL = "SELECT DISTINCT Switch(ApprovalStatus=0,'No Status',ApprovalStatus=1,'Submitted',ApprovalStatus=2,'Approved',ApprovalStatus=4,'Rejected',ApprovalStatus=3,'Forwarded')"
                        lSQL = lSQL & " AS [Invoice Approval Status],ApprovalStatus" & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                        lSQL = lSQL & " FROM TransactionTable WHERE (ApprovalStatus Is Not NULL) "
                        lSQL = lSQL & "ORDER BY ApprovalStatus;"

                    Else
                        ' This uses the same five labels as the TimeExpense approval list, read
                        ' from TransactionTable.
                        lSQL = "Select DISTINCT CASE ApprovalStatus "
                        lSQL = lSQL & "WHEN 0 THEN 'No Status' "
                        lSQL = lSQL & "WHEN 1 THEN 'Submitted' "
                        lSQL = lSQL & "WHEN 2 THEN 'Approved' "
                        lSQL = lSQL & "WHEN 3 THEN 'Forwarded' "
                        lSQL = lSQL & "WHEN 4 THEN 'Rejected' "
                        lSQL = lSQL & "END "
                        lSQL = lSQL & "AS [Invoice Approval Status],ApprovalStatus" & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                        lSQL = lSQL & " FROM TransactionTable WHERE (ApprovalStatus Is Not NULL)"
                    End If
                ' TEOT -1 marks overtime; NULL rows are excluded before labelling.
                Case CStr(Session("TECustomLabel") & " OT")
                    m_index = -1
                    m_isNumericValue = -1
                    If lb_isNumericValue Then
                        lSQL = "SELECT DISTINCT IIF(TEOT=-1,'Yes (Over Time Only)','No (Regular Time Only)') AS [TimeEntry Type],TEOT" & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                        lSQL = lSQL & " FROM TimeEntry WHERE NOT ISNULL(TEOT) ORDER BY TEOT;"
                    Else
                        lSQL = "SELECT DISTINCT CASE TEOT WHEN -1 THEN 'Yes (Over Time Only)' ELSE 'No (Regular Time Only)' END AS [TimeEntry Type],TEOT" & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                        lSQL = lSQL & " FROM TimeEntry WHERE TEOT IS NOT NULL ORDER BY TEOT;"

                    End If


                ' This fixed caption lists TimeExpense overtime with the same -1 rule and NULL
                ' filter as the time-entry list. Its header, [TimeExpense Type], is also used by
                ' the Time Expense is Vendor list.
                Case "Time Expense Overtime"
                    m_index = -1
                    m_isNumericValue = -1
                    If lb_isNumericValue Then
                        lSQL = "SELECT DISTINCT IIF(TEOT=-1,'Yes (Over Time Only)','No (Regular Time Only)') AS [TimeExpense Type],TEOT" & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                        lSQL = lSQL & " FROM TimeExpense WHERE NOT ISNULL(TEOT) ORDER BY TEOT;"
                    Else
                        lSQL = "SELECT DISTINCT CASE TEOT WHEN -1 THEN 'Yes (Over Time Only)' ELSE 'No (Regular Time Only)' END AS [TimeExpense Type],TEOT" & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                        lSQL = lSQL & " FROM TimeExpense WHERE TEOT IS NOT NULL ORDER BY TEOT;"

                    End If

                ' This list reads TEPosted from TimeEntry. -1 reads as approved, and NULLs are
                ' excluded in both branches.
                Case (CStr(Session("TECustomLabel") & " Approved"))
                    m_index = -1
                    m_isNumericValue = -1
                    If lb_isNumericValue Then
                        ' Access SQL accepts IS NOT NULL as well as NOT ISNULL, so this JET branch
                        ' can use the same WHERE text as the CASE branch.
                        lSQL = "SELECT DISTINCT IIF(TEPosted=-1,'Yes (Approved Time Entries Only)','No (Unapproved Time Entries Only)') AS [Time Entries Posted Status],TEPosted" & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                        lSQL = lSQL & "  FROM TimeEntry WHERE TEPosted IS NOT NULL ORDER BY TEPOSTED;"
                    Else
                        lSQL = "SELECT DISTINCT CASE TEPosted WHEN -1 THEN 'Yes (Approved Time Entries Only)' ELSE 'No (Unapproved Time Entries Only)' END AS [Time Entries Approval Status],TEPosted" & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                        lSQL = lSQL & "  FROM TimeEntry WHERE TEPosted IS NOT NULL ORDER BY TEPOSTED;"

                    End If
                ' This fixed caption builds the same approved list, read from TimeExpense.
                Case "Time Expense Approved"
                    m_index = -1
                    m_isNumericValue = -1
                    If lb_isNumericValue Then
                        lSQL = "SELECT DISTINCT IIF(TEPosted=-1,'Yes (Approved Time & Expense Only)','No (Un-Approved Time & Expense Only)') AS [TimeExpense Approved Status],TEPosted" & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                        lSQL = lSQL & "  FROM TimeExpense WHERE TEPosted IS NOT NULL ORDER BY TEPOSTED;"
                    Else
                        lSQL = "SELECT DISTINCT CASE TEPosted WHEN -1 THEN 'Yes (Approved Time & Expense Only)' ELSE 'No (Un-Approved Time & Expense Only)' END AS [TimeExpense Approved Status],TEPosted" & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                        lSQL = lSQL & "  FROM TimeExpense WHERE TEPosted IS NOT NULL ORDER BY TEPOSTED;"
                    End If

                Case "Invoice Number"
                    ' NULL invoice numbers are excluded, so every row is a real invoice number.
                    lSQL = "SELECT DISTINCT TransactionInvNum AS [Invoice Number]" & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                    lSQL = lSQL & " FROM TransactionTable WHERE TransactionInvNum IS NOT NULL ORDER BY TransactionInvNum;"
                ' PayID is listed on its own, with no description column and both flags at 0.
                Case "Transaction Pay ID"
                    lSQL = "SELECT DISTINCT PayID" & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                    lSQL = lSQL & " FROM TransactionTable WHERE PayID IS NOT NULL ORDER BY PayID;"

                Case CStr(Session("gs_Employee_CusLabels_0") & " " & Session("gs_Employee_CusLabels_1")), CStr(Session("gs_Employee_CusLabels_0") & " " & Session("gs_Employee_CusLabels_2")), CStr(Session("gs_Employee_CusLabels_0") & " " & Session("gs_Employee_CusLabels_3")), CStr(Session("gs_Employee_CusLabels_0") & " " & Session("gs_Employee_CusLabels_4")), CStr(Session("gs_Employee_CusLabels_0") & " " & Session("gs_Employee_CusLabels_5"))
                    ' This inner Select repeats the captions of the enclosing Case to choose which
                    ' of EmpOther1 to EmpOther5 to list. The two lists must change together.
                    ' lsNull is assigned only in these custom-field blocks, and its value is
                    ' written into the query as a column name.
                    Select Case pCombo
                        ' The captions are tried in order, so if two employee custom labels are
                        ' equal, the first one wins and the later EmpOther column is never listed.
                        ' For example, equal labels 1 and 2 both give EmpOther1.
                        Case CStr(Session("gs_Employee_CusLabels_0") & " " & Session("gs_Employee_CusLabels_1"))
                            lsNull = "EmpOther1"
                        Case CStr(Session("gs_Employee_CusLabels_0") & " " & Session("gs_Employee_CusLabels_2"))
                            lsNull = "EmpOther2"
                        Case CStr(Session("gs_Employee_CusLabels_0") & " " & Session("gs_Employee_CusLabels_3"))
                            lsNull = "EmpOther3"
                        Case CStr(Session("gs_Employee_CusLabels_0") & " " & Session("gs_Employee_CusLabels_4"))
                            lsNull = "EmpOther4"
                        Case CStr(Session("gs_Employee_CusLabels_0") & " " & Session("gs_Employee_CusLabels_5"))
                            lsNull = "EmpOther5"
                    End Select
                    ' The selected column's own name serves as the header, because no alias is
                    ' given.
                    lSQL = "SELECT DISTINCT " & lsNull & " " & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                    ' No ORDER BY follows the WHERE, so the custom values are not sorted by this
                    ' query.
                    lSQL = lSQL & "FROM Employee "
                    ' NULL and empty-string values are both left out, so blank custom values never
                    ' appear as choices.
                    lSQL = lSQL & "WHERE (" & lsNull & " IS NOT NULL) "
                    lSQL = lSQL & "AND (" & lsNull & " <> '');"
                Case CStr(Session("Client_CustomLabel") & " " & Session("Client_CustomLabel_1")), CStr(Session("Client_CustomLabel") & " " & Session("Client_CustomLabel_2")), CStr(Session("Client_CustomLabel") & " " & Session("Client_CustomLabel_3")), CStr(Session("Client_CustomLabel") & " " & Session("Client_CustomLabel_4")), CStr(Session("Client_CustomLabel") & " " & Session("Client_CustomLabel_5"))
                    ' This follows the same pattern as the employee block: each client caption
                    ' maps to one of ClientOther1 to ClientOther5.
                    Select Case pCombo
                        ' The same first-match rule applies here: equal client labels resolve to
                        ' the lower-numbered ClientOther column.
                        Case CStr(Session("Client_CustomLabel") & " " & Session("Client_CustomLabel_1"))
                            lsNull = "ClientOther1"
                        Case CStr(Session("Client_CustomLabel") & " " & Session("Client_CustomLabel_2"))
                            lsNull = "ClientOther2"
                        Case CStr(Session("Client_CustomLabel") & " " & Session("Client_CustomLabel_3"))
                            lsNull = "ClientOther3"
                        Case CStr(Session("Client_CustomLabel") & " " & Session("Client_CustomLabel_4"))
                            lsNull = "ClientOther4"
                        Case CStr(Session("Client_CustomLabel") & " " & Session("Client_CustomLabel_5"))
                            lsNull = "ClientOther5"
                    End Select
                    lSQL = "SELECT DISTINCT " & lsNull & "" & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                    lSQL = lSQL & " FROM Client "
                    lSQL = lSQL & "WHERE (" & lsNull & " IS NOT NULL) "
                    ' Values that are NULL or empty are dropped. As in the employee list, the
                    ' result is not sorted.
                    lSQL = lSQL & "AND (" & lsNull & " <> '');"
                Case CStr(Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_1")), CStr(Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_2")), CStr(Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_3")), CStr(Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_4")), CStr(Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_5")), CStr(Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_6")), CStr(Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_7"))

                    ' This follows the same pattern for projects, with seven captions mapped to
                    ' ProjectOther1 to ProjectOther7.
                    Select Case pCombo
                        ' Seven project custom captions are matched from first to last, and equal
                        ' labels resolve to the lower-numbered ProjectOther column.
                        Case CStr(Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_1"))
                            lsNull = "ProjectOther1"
                        Case CStr(Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_2"))
                            lsNull = "ProjectOther2"
                        Case CStr(Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_3"))
                            lsNull = "ProjectOther3"
                        Case CStr(Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_4"))
                            lsNull = "ProjectOther4"
                        Case CStr(Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_5"))
                            lsNull = "ProjectOther5"
                        Case CStr(Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_6"))
                            lsNull = "ProjectOther6"
                        Case CStr(Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_7"))
                            lsNull = "ProjectOther7"
                    End Select
                    ' The SELECT is split over two statements here, but it gives the same text
                    ' shape as the employee and client custom-field lists.
                    lSQL = "SELECT DISTINCT " & lsNull & " "
                    lSQL = lSQL & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                    lSQL = lSQL & "FROM Project "
                    lSQL = lSQL & "WHERE (" & lsNull & " IS NOT NULL) "
                    lSQL = lSQL & "AND (" & lsNull & " <> '');"

                ' Only m_index is raised, so slot 3 returns "0" for this list of text codes.
                Case "Payment Method"
                    m_index = -1
                    If lb_isNumericValue Then
                        ' PayMethod holds text codes, so '1' and '11' are separate values. The
                        ' labels for '1' and '13' are built from Session("CMainCheck") when the
                        ' query is created. A code with no condition here, such as '10', gets a
                        ' Null label.
                        lSQL = "Select DISTINCT SWITCH(PayMethod='1','" & Session("CMainCheck") & "',PayMethod='2','Cash',PayMethod='3','Credit ',PayMethod='4','Write-Off',PayMethod='5','Other',"
                        ' '11' is tested last in the SWITCH, but PayMethod is compared as text.
                        ' '1' never matches '11', so the order of the conditions changes no label.
                        lSQL = lSQL + "PayMethod='6','Debit',PayMethod='7','Credit-Card',PayMethod='8','EFT',PayMethod='9','Money-Order',PayMethod='A','Used-Retainer',PayMethod='12','PayPal',PayMethod='13','E-" & Session("CMainCheck") & "',PayMethod='14','Wire Transfer',PayMethod='11','NSF') As  [Payment Method],PayMethod "
                        lSQL = lSQL & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                        ' Neither branch adds a WHERE or an ORDER BY. A NULL PayMethod therefore
                        ' gives a row with a NULL label and a NULL code.
                        lSQL = lSQL & "FROM Payment "
                    Else
                        ' This CASE has no ELSE, so a code not listed gets a NULL label beside its
                        ' raw PayMethod value.
                        lSQL = "Select DISTINCT CASE PayMethod "
                        lSQL = lSQL + "WHEN '1' THEN '" & Session("CMainCheck") & "' "
                        lSQL = lSQL + "WHEN '2' THEN 'Cash' "
                        lSQL = lSQL + "WHEN '3' THEN 'Credit' "
                        lSQL = lSQL + "WHEN '4' THEN 'Write-Off' "
                        lSQL = lSQL + "WHEN '5' THEN 'Other' "
                        lSQL = lSQL + "WHEN '6' THEN 'Debit' "
                        lSQL = lSQL + "WHEN '7' THEN 'Credit-Card' "
                        lSQL = lSQL + "WHEN '8' THEN 'EFT' "
                        lSQL = lSQL + "WHEN '9' THEN 'Money-Order' "
                        lSQL = lSQL + "WHEN 'A' THEN 'Used-Retainer' "
                        lSQL = lSQL + "WHEN '11' THEN 'NSF' "
                        lSQL = lSQL + "WHEN '12' THEN 'PayPal' "
                        lSQL = lSQL + "WHEN '13' THEN 'E-" & Session("CMainCheck") & "' "
                        lSQL = lSQL + "WHEN '14' THEN 'Wire Transfer' "
                        lSQL = lSQL + "END "
                        lSQL = lSQL + "As  [Payment Method],PayMethod "
                        lSQL = lSQL & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                        lSQL = lSQL & "FROM Payment"
                    End If
                Case "Time Expense Bill Rate"
                    ' The bill rate is a plain number shown as it is, with no separate label
                    ' column. So IsNumericValue is raised and CustomValues stays 0.
                    m_isNumericValue = -1
                    ' DISTINCT on the rate alone gives one row per distinct rate, sorted in
                    ' ascending order.
                    lSQL = "SELECT DISTINCT TEBillRate AS [Bill Rate] " & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                    lSQL = lSQL & "FROM TimeExpense WHERE TEBillRate IS NOT NULL ORDER BY TEBillRate;"

                Case "Time Expense Cost Rate"
                    ' This is the same as the bill rate list, for TECostRate; IsNumericValue is
                    ' raised and CustomValues stays 0.
                    m_isNumericValue = -1
                    lSQL = "SELECT DISTINCT TECostRate  AS [Cost Rate]" & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                    lSQL = lSQL & "FROM TimeExpense WHERE TECostRate IS NOT NULL ORDER BY TECostRate;"

                ' Fee schedule statuses are listed with no NULL filter, so a NULL status can
                ' appear as a row. The header is the column name Status.
                Case "Fee Schedule Status"
                    lSQL = "SELECT DISTINCT Status " & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                    lSQL = lSQL & "FROM FeeSchedule ORDER BY Status"
                ' This is the same status list, read from FeeScheduleExp.
                Case "Expense Fee Schedule Status"
                    lSQL = "SELECT DISTINCT Status " & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                    lSQL = lSQL & "FROM FeeScheduleExp ORDER BY Status"
                ' FSExpID is the value column and FSName the description.
                Case "Expense Fee Schedule ID"
                    lSQL = "SELECT FSExpID AS [Expense Fee Schedule ID], FSName AS Name" & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                    ' As for time fee schedules, a NULL status counts as active.
                    lSQL = lSQL & " FROM FeeScheduleExp  WHERE (status IS NULL OR status = 'Active') ORDER BY FSExpID;"


                ' Client statuses come from Client with NULLs excluded, and the header is the
                ' column name Status.
                Case CStr(Session("Client_CustomLabel") & " Status")
                    lSQL = "SELECT DISTINCT Status" & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                    lSQL = lSQL & " FROM Client WHERE Status IS NOT NULL ORDER BY Status"

                Case "Journal Type"
                    m_index = -1
                    m_isNumericValue = -1
                    ' JType goes beside the description as the stored value, and both flags are
                    ' raised, so the list is treated as a label and value pair.
                    lSQL = "SELECT DISTINCT Description AS [Journal Type],JType" & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                    ' The list is sorted by Description. If two JType values share a description,
                    ' DISTINCT keeps both rows, because the pairs differ.
                    lSQL = lSQL & "FROM  ProjectJournaltype ORDER BY Description"

                Case CStr(Session("gs_Employee_CusLabels_0") & " Status")

                    ' Employee statuses are listed with NULLs excluded, and both flags stay 0.
                    lSQL = "SELECT DISTINCT Status" & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                    lSQL = lSQL & " FROM Employee WHERE Status IS NOT NULL ORDER BY Status;"
                ' The caption is the vendor label followed by " Records".
                Case CStr(Session("VNDRCustonLabel") & " Records")
                    m_index = -1
                    m_isNumericValue = -1
                    If lb_isNumericValue Then
                        ' Both labels are taken from Session captions when the query is built: the
                        ' vendor caption for IsSub -1 and the employee caption otherwise. The
                        ' column header also carries the vendor caption.
                        lSQL = "SELECT DISTINCT IIF(IsSub=-1,'Yes (" & Session("VNDRCustonLabel") & " Records Only)','No (" & Session("gs_Employee_CusLabels_0") & " Records Only)') AS [" & Session("VNDRCustonLabel") & "Records],IsSub" & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                        ' IsSub is read from Employee here, whereas the Time Expense is Vendor
                        ' list reads it from TimeExpense.
                        lSQL = lSQL & "  FROM Employee WHERE IsSub IS NOT NULL ORDER BY IsSub;"
                    Else
                        lSQL = "SELECT DISTINCT CASE IsSub WHEN -1 THEN 'Yes (" & Session("VNDRCustonLabel") & " Records Only)' ELSE 'No (" & Session("gs_Employee_CusLabels_0") & " Records Only)' END AS [" & Session("VNDRCustonLabel") & "Records],IsSub" & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                        lSQL = lSQL & "  FROM Employee WHERE IsSub IS NOT NULL ORDER BY IsSub;"
                    End If
                ' Seven fixed captions share the account list. It has three columns, the ID, the
                ' name and the type name, while both flags stay 0.
                Case "Account ID", "Debit Account", "Credit Account", "Deposit To Account", "Deposit From Account", "PL Cash Account ID", "PL Accrual Account ID"

                    lSQL = "SELECT AccountID AS [Account ID],AccountName AS [Account Name],AccountTypeName AS [Type] " & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                    ' The ORDER BY text comes from mdlReports.gf_SetAccountOrderBy. The inner join
                    ' leaves out accounts whose AccountTypeID has no row in AccountTypeList.
                    lSQL = lSQL & "FROM AccountList INNER JOIN AccountTypeList ON AccountList.AccountTypeID=AccountTypeList.AccountTypeID ORDER BY " & mdlReports.gf_SetAccountOrderBy(False) & ";"
                ' Each account type name is paired with its AccountTypeID, which serves as the
                ' stored value.
                Case "Account Type"
                    m_index = -1
                    m_isNumericValue = -1

                    ' AccountTypeID is returned as the stored value behind each type name.
                    lSQL = "SELECT DISTINCT AccountTypeName AS [Account Type],AccountTypeID" & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                    ' The list is sorted by name, and DISTINCT keeps one row for each name and ID
                    ' pair.
                    lSQL = lSQL & "FROM  AccountTypeList ORDER BY AccountTypeName"
                ' This list reads IsInActive from AccountList. -1 reads as inactive, and NULLs are
                ' excluded in both branches.
                Case "Account Is Inactive"
                    m_index = -1
                    m_isNumericValue = -1
                    If lb_isNumericValue Then
                        lSQL = "SELECT DISTINCT IIF(IsInActive=-1,'Yes (Inactive Accounts Only)','No (Active Accounts Only)') AS [Account Status],IsInActive" & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                        lSQL = lSQL & " FROM AccountList WHERE NOT ISNULL(IsInActive) ORDER BY IsInActive;"
                    Else
                        lSQL = "SELECT DISTINCT  CASE IsInActive WHEN -1 THEN 'Yes (Inactive Accounts Only)' ELSE 'No (Active Accounts Only)' END AS [Account Status],IsInActive" & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                        lSQL = lSQL & " FROM AccountList WHERE IsInActive IS NOT NULL ORDER BY IsInActive;"

                    End If

                ' Purchase order numbers are listed distinct and without NULLs. The caption is the
                ' purchase order label followed by " Number".
                Case CStr(Session("PurchaseOrder_CustomLabel") & " Number")
                    lSQL = "SELECT DISTINCT PONumber AS [Purchase Order Number] " & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                    lSQL = lSQL & "FROM PurchaseOrder WHERE PONumber IS NOT NULL ORDER BY PONumber;"
                ' Two captions select the vendor list: the vendor label followed by " ID", and the
                ' same caption with the purchase order label in front.
                Case CStr(Session("VNDRCustonLabel") & " ID"), CStr(Session("PurchaseOrder_CustomLabel") & " " & Session("VNDRCustonLabel") & " ID")

                    ' Vendor IDs come from the Employee table, under the header Vendor ID.
                    lSQL = "SELECT EmployeeID AS [Vendor ID], EmpLName AS [Last Name]" & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                    ' Vendors are Employee rows whose IsSub is not zero. A NULL IsSub is left out,
                    ' because NULL <> 0 is not true.
                    lSQL = lSQL & "FROM Employee WHERE IsSub <> 0 ORDER BY EmployeeID;"
                ' Vendor bill numbers come from VendorBill, distinct and without NULLs.
                Case CStr(Session("VNDRCustonLabel") & " Bill Number")
                    lSQL = "SELECT DISTINCT BillNumber As [Vendor Bill Number]" & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                    lSQL = lSQL & "FROM VendorBill WHERE BillNumber IS NOT NULL ORDER BY BillNumber;"

                ' This list reads IsLateFeeInvoice from TransactionTable, where -1 marks late fee
                ' invoices.
                Case "Late Fee Invoices"
                    m_index = -1
                    m_isNumericValue = -1
                    If lb_isNumericValue Then
                        lSQL = "SELECT DISTINCT IIF(IsLateFeeInvoice=-1,'Yes (Late Fee Invoices Only)','No (Regular Invoices Only)') AS [Show Late Fee Invoices],isLateFeeInvoice" & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                        lSQL = lSQL & " FROM TransactionTable WHERE NOT ISNULL(IsLateFeeInvoice) ORDER BY IsLateFeeInvoice;"
                    Else
                        lSQL = "SELECT DISTINCT  CASE IsLateFeeInvoice WHEN -1 THEN 'Yes (Late Fee Invoices Only)' ELSE 'No (Regular Invoices Only)' END AS [Show Late Fee Invoices],isLateFeeInvoice" & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                        lSQL = lSQL & " FROM TransactionTable WHERE IsLateFeeInvoice IS NOT NULL ORDER BY IsLateFeeInvoice;"
                    End If
                Case CStr(Session("VNDRCustonLabel") & " Group")
                    ' The header stays [Employee Group ID] even though a vendor caption chose the
                    ' list.
                    lSQL = "SELECT EGID AS [Employee Group ID], EGName AS Name" & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                    ' Vendor groups come from EmployeeGroup and are chosen the same way, by a
                    ' nonzero IsVendorGroup. NULL is left out.
                    lSQL = lSQL & "FROM EmployeeGroup WHERE IsVendorGroup <> 0 ORDER BY EGID;"
                ' Retainer invoice numbers are read from RetainerHistory, not from
                ' TransactionTable.
                Case "Retainer Invoice Number"
                    lSQL = "SELECT DISTINCT TransactionInvNum AS [Retainer Invoice Number]" & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                    lSQL = lSQL & "FROM RetainerHistory WHERE TransactionInvNum IS NOT NULL ORDER BY TransactionInvNum;"
                Case "To Do Entry Type"
                    m_index = -1
                    m_isNumericValue = -1
                    If lb_isNumericValue Then
                        ' Only 0, 1, 2, 3 and 17 are mapped; any other EntryType gets a Null
                        ' label.
                        lSQL = "Select DISTINCT SWITCH(EntryType=0,'Employees',EntryType=1,'Vendors',EntryType=2,'Clients',EntryType=3,'Projects',"
                        lSQL = lSQL & "EntryType=17,'General') As [Entry Type],EntryType " & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                        lSQL = lSQL & "FROM ToDoTable "
                    Else
                        ' Each WHEN fragment ends in a space, so the following WHEN or END stays a
                        ' separate word.
                        lSQL = "Select DISTINCT CASE EntryType "
                        lSQL = lSQL & "WHEN  0 THEN 'Employees' "
                        lSQL = lSQL & "WHEN 1 THEN 'Vendors' "
                        lSQL = lSQL & "WHEN 2 THEN 'Clients' "
                        lSQL = lSQL & "WHEN 3 THEN 'Projects' "
                        lSQL = lSQL & "WHEN 17 THEN 'General' "
                        lSQL = lSQL & "END "
                        lSQL = lSQL & "As  [Entry Type],EntryType " & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                        lSQL = lSQL & "FROM ToDoTable"
                    End If

                Case "Priority"
                    m_index = -1
                    m_isNumericValue = -1
                    If lb_isNumericValue Then
                        ' In numeric order 0 is High and 2 is Low, so sorting by Priority
                        ' ascending runs from highest to lowest priority.
                        lSQL = "Select DISTINCT SWITCH(Priority=0,'High',Priority=1,'Medium',Priority=2,'Low') AS [Entry Priority],Priority"
                        lSQL = lSQL & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                        lSQL = lSQL & "FROM ToDoTable "

                    Else
                        lSQL = "Select DISTINCT CASE Priority "
                        lSQL = lSQL & "WHEN  0 THEN 'High' "
                        lSQL = lSQL & "WHEN 1 THEN 'Medium' "
                        lSQL = lSQL & "WHEN 2 THEN 'Low' "
                        lSQL = lSQL & "END "
                        lSQL = lSQL & "As [Entry Priority],Priority" & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                        lSQL = lSQL & "FROM ToDoTable"
                    End If
                ' This lists WorkFlow entry types, and neither branch filters NULLs.
                Case "Work Flow Entry Type"
                    m_index = -1
                    m_isNumericValue = -1
                    If lb_isNumericValue Then
                        ' Only entry types 7, 8, 9, 11, 15 and 16 are mapped; any other value gets
                        ' a Null label.
                        lSQL = "Select DISTINCT SWITCH("
                        ' Each fragment ends in a comma, so the next condition pair follows
                        ' directly. The last fragment closes the SWITCH with a parenthesis.
                        lSQL = lSQL & "EntryType=7,'ExpenseLog',EntryType=8,'TimeEntries',EntryType=9,'Invoices',"
                        lSQL = lSQL & "EntryType=11,'VendorBill',"
                        lSQL = lSQL & "EntryType=15,'Purchase Order',"
                        lSQL = lSQL & "EntryType=16,'PTO')"
                        lSQL = lSQL & " As [Entry Type],EntryType " & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                        lSQL = lSQL & "FROM WorkFlow "
                    Else
                        lSQL = "Select DISTINCT CASE EntryType "
                        lSQL = lSQL & "WHEN 7 THEN 'ExpenseLog' "
                        lSQL = lSQL & "WHEN 8 THEN 'TimeEntries' "
                        lSQL = lSQL & "WHEN 9 THEN 'Invoices' "
                        lSQL = lSQL & "WHEN 11 THEN 'VendorBill' "
                        lSQL = lSQL & "WHEN 15 THEN 'Purchase Order' "
                        lSQL = lSQL & "WHEN 16 THEN 'PTO' "
                        lSQL = lSQL & "END "
                        lSQL = lSQL & "As  [Entry Type],EntryType " & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                        lSQL = lSQL & "FROM WorkFlow"
                    End If
                ' WorkFlowAction values 0 to 5 map to action names, and the CASE branch maps the
                ' same six values.
                Case "Work Flow Action"
                    m_index = -1
                    m_isNumericValue = -1
                    If lb_isNumericValue Then
                        ' Actions 0 to 5 are mapped; NULL actions are excluded before labelling.
                        lSQL = "Select DISTINCT SWITCH(WorkFlowAction=0,'UnSubmit',WorkFlowAction=1,'Submit',WorkFlowAction=2,'Approve',"
                        lSQL = lSQL & "WorkFlowAction=3,'Forward',WorkFlowAction=4,'Reject',WorkFlowAction=5,'UnApprove') As [Work Flow Action],WorkFlowAction" & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                        lSQL = lSQL & "FROM WorkFlow WHERE WorkFlowAction IS NOT NULL "
                    Else
                        lSQL = "Select DISTINCT CASE WorkFlowAction "
                        lSQL = lSQL & "WHEN  0 THEN 'UnSubmit' "
                        lSQL = lSQL & "WHEN 1 THEN 'Submit' "
                        lSQL = lSQL & "WHEN 2 THEN 'Approve' "
                        lSQL = lSQL & "WHEN 3 THEN 'Forward' "
                        lSQL = lSQL & "WHEN 4 THEN 'Reject' "
                        lSQL = lSQL & "WHEN 5 THEN 'UnApprove' "
                        lSQL = lSQL & "END "
                        lSQL = lSQL & "AS [Work Flow Action],WorkFlowAction" & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                        lSQL = lSQL & "FROM WorkFlow WHERE WorkFlowAction IS NOT NULL "
                    End If
                ' Action-by values are listed as they are stored, distinct and without NULLs.
                Case "Work Flow Action By"
                    lSQL = "SELECT DISTINCT ActionBy AS [Work Flow Action By]" & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                    lSQL = lSQL & "FROM WorkFlow WHERE ActionBy IS NOT NULL ORDER BY ActionBy;"
                ' Work flow types are listed the same way, distinct and without NULLs.
                Case "Work Flow Type"
                    lSQL = "SELECT DISTINCT WorkFlowType AS [Work Flow Type]" & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                    lSQL = lSQL & "FROM WorkFlow WHERE WorkFlowType IS NOT NULL ORDER BY WorkFlowType;"
                ' AP transaction types come from APTransactionTable, with the type number as the
                ' stored value.
                Case "Transaction Type"
                    m_index = -1
                    m_isNumericValue = -1
                    If lb_isNumericValue Then
                        ' The IIF sends types 0 to 10 to the first SWITCH and every other value to
                        ' the second. For example, 12 fails the IIF and the second SWITCH gives
                        ' 'Invoice'. A value such as 20 matches neither SWITCH and gets a Null
                        ' label.
                        lSQL = "Select DISTINCT IIF(TransactionType=0 OR TransactionType=1 OR TransactionType=2 OR TransactionType=3 OR TransactionType=4 OR TransactionType=5 OR TransactionType=6 OR TransactionType=7 OR TransactionType=8 OR TransactionType=9 OR TransactionType=10,"
                        lSQL = lSQL & "SWITCH(TransactionType=0,'Check',TransactionType=1,'EFT',TransactionType=2,'Transfer',TransactionType=3,'Deposit',TransactionType=4,'BillPay',TransactionType=5,'GENJRNL',TransactionType=6,'Bill',TransactionType=7,'BillCredit',TransactionType=8,'CREDMEMO',TransactionType=9,'CCCHARGE',TransactionType=10,'CCCREDIT'),"
                        lSQL = lSQL & "SWITCH(TransactionType=11,'Discount',TransactionType=12,'Invoice',TransactionType=13,'ITEMRCPT',TransactionType=14,'LIABCHK',TransactionType=15,'PAYCHK',TransactionType=16,'Payment',TransactionType=17,'STMTCHG',TransactionType=18,'RCPT',TransactionType=19,'TAXPMT',TransactionType=21,'OTHER',TransactionType=22,'MNLINV')) "
                        lSQL = lSQL & "AS [Transaction Type],TransactionType" & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                        lSQL = lSQL & "FROM APTransactionTable WHERE TransactionType IS NOT NULL ORDER BY TransactionType"
                    Else
                        ' This CASE has no ELSE, so any TransactionType not listed gets a NULL
                        ' label while its raw value is still returned.
                        lSQL = "Select DISTINCT CASE TransactionType "
                        lSQL = lSQL & "WHEN 0 THEN 'Check' "
                        lSQL = lSQL & "WHEN 1 THEN 'EFT' "
                        lSQL = lSQL & "WHEN 2 THEN 'Transfer' "
                        lSQL = lSQL & "WHEN 3 THEN 'Deposit' "
                        ' Some fragments start with extra spaces. These only widen the gap between
                        ' keywords.
                        lSQL = lSQL & " WHEN 4 THEN 'BillPay' "
                        lSQL = lSQL & "WHEN 5 THEN 'GENJRNL' "
                        lSQL = lSQL & "WHEN 6 THEN 'Bill' "
                        lSQL = lSQL & " WHEN 7 THEN 'BillCredit' "
                        lSQL = lSQL & " WHEN  8 THEN 'CREDMEMO' "
                        lSQL = lSQL & "WHEN  9 THEN 'CCCHARGE' "
                        lSQL = lSQL & " WHEN  10 THEN 'CCCREDIT' "
                        lSQL = lSQL & "WHEN 11 THEN 'Discount' "
                        lSQL = lSQL & "WHEN 12 THEN   'Invoice' "
                        lSQL = lSQL & "WHEN 13 THEN 'ITEMRCPT' "
                        lSQL = lSQL & "WHEN 14 THEN 'LIABCHK' "
                        lSQL = lSQL & "WHEN 15 THEN   'PAYCHK' "
                        lSQL = lSQL & "WHEN 16 THEN  'Payment'  "
                        lSQL = lSQL & "  WHEN 17 THEN 'STMTCHG'  "
                        lSQL = lSQL & "WHEN 18 THEN  'RCPT'  "
                        lSQL = lSQL & "WHEN 19 THEN 'TAXPMT'  "
                        ' WHEN 22 comes before WHEN 21, but each value matches only one WHEN, so
                        ' the order changes no label.
                        lSQL = lSQL & "WHEN 22 THEN  'MNLINV' "
                        lSQL = lSQL & " WHEN  21 THEN  'OTHER' "
                        lSQL = lSQL & "END "
                        lSQL = lSQL & "AS [Transaction Type],TransactionType" & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                        lSQL = lSQL & "FROM APTransactionTable WHERE TransactionType IS NOT NULL ORDER BY TransactionType "
                    End If
                ' References come from APTransactionTable with NULLs excluded, so an empty Ref can
                ' still appear.
                Case "Reference"
                    lSQL = "SELECT DISTINCT Ref AS [Reference]" & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                    lSQL = lSQL & "FROM APTransactionTable WHERE Ref IS NOT NULL ORDER BY Ref;"
                Case "Payee"
                    lSQL = "SELECT DISTINCT PayeeID AS [Payee]" & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                    ' Empty PayeeID values are left out along with NULLs.
                    lSQL = lSQL & "FROM APTransactionTable WHERE PayeeID IS NOT NULL AND PayeeID  <> '' ORDER BY PayeeID;"
                ' Check numbers come from CheckDetails, with both NULL and empty values excluded.
                Case "Check Number"
                    lSQL = "SELECT DISTINCT CheckNumber AS [Check Number]" & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                    lSQL = lSQL & "FROM CheckDetails WHERE CheckNumber IS NOT NULL AND CheckNumber  <> '' ORDER BY CheckNumber;"

                ' PrintStatus is read from CheckDetails, with NULLs excluded in both branches.
                Case "To Print"
                    m_index = -1
                    m_isNumericValue = -1
                    If lb_isNumericValue Then
                        ' In this branch both -1 and 1 read as Yes and 0 as No. DESC puts 1 first,
                        ' then 0, then -1.
                        lSQL = "Select DISTINCT SWITCH(PrintStatus=-1 OR PrintStatus=1,'Yes',PrintStatus=0,'No') AS [To Print],PrintStatus" & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                        lSQL = lSQL & "FROM CheckDetails WHERE PrintStatus IS NOT NULL ORDER BY PrintStatus DESC "
                    Else
                        lSQL = "Select DISTINCT CASE PrintStatus "
                        ' Only -1 and 0 are mapped here; any other PrintStatus gets a NULL label.
                        lSQL = lSQL & "WHEN  -1 THEN 'Yes' "
                        lSQL = lSQL & "WHEN 0 THEN 'No' "
                        lSQL = lSQL & "END "
                        lSQL = lSQL & " AS [To Print],PrintStatus" & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                        lSQL = lSQL & "FROM CheckDetails  WHERE PrintStatus IS NOT NULL ORDER BY PrintStatus DESC"
                    End If
                ' Depositor IDs come from DepositDetails, with NULL and empty values excluded.
                Case "Depositor"
                    lSQL = "SELECT DISTINCT DepositorID AS [Depositor]" & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                    lSQL = lSQL & "FROM DepositDetails WHERE DepositorID IS NOT NULL AND DepositorID  <> '' ORDER BY DepositorID;"
                ' Any PayeeType other than 0, 1 or 2 gets a NULL label in both branches, and no
                ' ORDER BY is added.
                Case "Payee Type"
                    m_index = -1
                    m_isNumericValue = -1
                    If lb_isNumericValue Then
                        ' The three labels come from the vendor, employee and client captions in
                        ' Session: 0 is the vendor label, 1 the employee label and 2 the client
                        ' label.
                        lSQL = "Select DISTINCT SWITCH(PayeeType=0,'" & Session("VNDRCustonLabel") & "',PayeeType=1,'" & Session("gs_Employee_CusLabels_0") & "',PayeeType=2,'" & Session("Client_CustomLabel") & "') AS [Payee Type],PayeeType"
                        lSQL = lSQL & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                        lSQL = lSQL & "FROM APTransactionTable WHERE PayeeType IS NOT NULL  "
                    Else
                        lSQL = "Select DISTINCT CASE PayeeType "
                        lSQL = lSQL & "WHEN  0 THEN '" & Session("VNDRCustonLabel") & "' "
                        lSQL = lSQL & "WHEN 1 THEN '" & Session("gs_Employee_CusLabels_0") & "' "
                        lSQL = lSQL & "WHEN 2 THEN '" & Session("Client_CustomLabel") & "' "
                        lSQL = lSQL & "END "
                        lSQL = lSQL & " AS [Payee Type],PayeeType" & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                        lSQL = lSQL & "FROM APTransactionTable WHERE PayeeType IS NOT NULL "
                    End If
                ' This list reads DepositorType from DepositDetails, and any value other than 0, 1
                ' or 2 gets a NULL label.
                Case "Depositor Type"
                    m_index = -1
                    m_isNumericValue = -1
                    If lb_isNumericValue Then
                        ' This uses the same 0, 1 and 2 mapping as Payee Type, read from
                        ' DepositDetails.
                        lSQL = "Select DISTINCT SWITCH(DepositorType=0,'" & Session("VNDRCustonLabel") & "',DepositorType=1,'" & Session("gs_Employee_CusLabels_0") & "',DepositorType=2,'" & Session("Client_CustomLabel") & "') AS [Depositor Type],DepositorType"
                        lSQL = lSQL & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                        lSQL = lSQL & "FROM DepositDetails WHERE DepositorType IS NOT NULL "
                    Else
                        lSQL = "Select DISTINCT CASE DepositorType "
                        lSQL = lSQL & "WHEN  0 THEN '" & Session("VNDRCustonLabel") & "' "
                        lSQL = lSQL & "WHEN 1 THEN '" & Session("gs_Employee_CusLabels_0") & "' "
                        lSQL = lSQL & "WHEN 2 THEN '" & Session("Client_CustomLabel") & "' "
                        lSQL = lSQL & "END "
                        lSQL = lSQL & " AS [Depositor Type],DepositorType" & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                        lSQL = lSQL & "FROM DepositDetails WHERE DepositorType IS NOT NULL "
                    End If
                ' Reference numbers come from TransactionTable, with NULL and empty values
                ' excluded.
                Case "Reference Number"
                    lSQL = "SELECT DISTINCT ReferenceNum AS [Reference Number]" & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                    lSQL = lSQL & "FROM TransactionTable WHERE ReferenceNum IS NOT NULL AND ReferenceNum  <> '' ORDER BY ReferenceNum;"
                ' Referral numbers are listed the same way, from the RFNumber column.
                Case "Referral Number"
                    lSQL = "SELECT DISTINCT RFNumber AS [Referral Number]" & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                    lSQL = lSQL & "FROM TransactionTable WHERE RFNumber IS NOT NULL AND RFNumber  <> '' ORDER BY RFNumber;"
                ' To-do statuses are listed with NULL and empty values excluded, under the header
                ' [Status].
                Case "To Do Status"
                    lSQL = "SELECT DISTINCT Status AS [Status]" & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                    lSQL = lSQL & "FROM ToDoTable WHERE Status IS NOT NULL AND Status  <> '' ORDER BY Status;"
                ' Payment references come from Payment with NULL and empty values excluded, under
                ' the header [Pay Ref].
                Case "Payment Reference"
                    lSQL = "SELECT DISTINCT PayRef AS [Pay Ref]" & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & m_index & " as CustomValues, " & m_isNumericValue & " as IsNumericValue "
                    lSQL = lSQL & "FROM Payment WHERE PayRef IS NOT NULL AND PayRef  <> '' ORDER BY PayRef;"


            End Select

            ' A pCombo that matches no Case reaches this point with an empty SQL string, an empty
            ' list name and both flags as "0". CStr(-1) stores the flags as the text "-1".
            lCriteria(0) = lSQL
            ' Slot 1 holds the list name, which is empty for every list outside the five key
            ' blocks.
            lCriteria(1) = lsListName
            ' CStr turns m_index into "0" or "-1". Every block sets its flags before it builds the
            ' SQL, so this matches the CustomValues column in the query.
            lCriteria(2) = CStr(m_index)
            ' The same holds for m_isNumericValue. For the bill rate and cost rate lists this slot
            ' is "-1" while slot 2 stays "0".
            lCriteria(3) = CStr(m_isNumericValue)
            ' Returning from inside the Try hands back the filled array. Only the Catch path ends
            ' the function without a Return.
            Return lCriteria

        Catch

        End Try


    End Function

End Class
