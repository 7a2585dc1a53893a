' Reconfigures one of six report filter rows after the user picks a field in that row's field
' list, using the picked item's display text to decide what values the row should offer. A long
' If/ElseIf chain matches the text against fixed names and labels built from Session values. Each
' match either builds a small fixed table of text/value pairs or sets a SELECT statement, and
' records the column names to bind. The combo's ID then selects the row's from/to lists, text
' boxes, list buttons, radio buttons and checkbox, which are reset. A fixed table is bound to the
' from/to lists. A query result is stored in a per-row Session slot, and the list buttons are
' wired to open a popup picker. Any runtime error jumps to an empty handler, which ends the
' routine quietly.
#Region "Imports"
Imports System.Data.OleDb
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports CrystalDecisions
Imports CrystalDecisions.Web
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports WebSuite.ProjectAccounting
#End Region

Partial Public Class MoreReports
    Inherits System.Web.UI.Page

    'TPAdd Begin
    Private Sub fp_FillCombos(ByRef comboname As DropDownList)

        ' On a DropDownList, Text returns the selected value, not the shown text, so a blank or
        ' whitespace value means no field is chosen. The row is then left exactly as it was,
        ' because nothing has been reset yet.
        If comboname.Text.Trim = "" Then
            Exit Sub
        End If
        If comboname.SelectedValue Is Nothing Then
            Exit Sub
        End If

        ' From here on, any runtime error jumps to ErrHandler at the end, which ends the sub
        ' without a message. Examples are a missing Session entry, an unmatched control ID or a
        ' failed query. Control changes made before the failing line stay in place.
        On Error GoTo ErrHandler

        ' These locals are pointed at the controls of a single filter row by the Select Case
        ' further down. They are set to Nothing first, so an unrecognised combo ID leaves them
        ' unset.
        Dim cmbFrom, cmbTo As DropDownList
        Dim ImgListFrom, ImgListTo As Image
        Dim TxtFrom, TxtTo As TextBox
        Dim OptDiscrete, OptRange As RadioButton
        Dim txtDiscrete As TextBox
        Dim btnSelectItems As ImageButton
        Dim chk As CheckBox

        'Returns True if Combo is Multi
        Dim IsMulti As Boolean
        Dim ExtraRowNum, lExtraRowNumField As Short
        ' ValueField and TextField become DataValueField and DataTextField only when a fixed table
        ' is bound. For the query branches they are not applied to any control, because those
        ' results take the text-box path. ValueField equal to "EmployeeID" also triggers the extra
        ' "Current User" entry near the end.
        Dim ValueField As String = ""
        Dim TextField As String = ""
        Dim ValueFieldSO As String = "" 'TPTaskManagerChanges
        Dim TextFieldSO As String = "" 'TPTaskManagerChanges
        ' SQL stays empty for branches that build a fixed table. Query branches put their
        ' statement here, and it is run once or twice below, depending on which path the row
        ' takes.
        Dim SQL As String = ""


        ' dtAllCombos and dtBool hold the hand-built value lists. Whichever one ends up with rows
        ' sends the row down the drop-down path, and dtAllCombos is checked first.
        Dim dtAllCombos As New DataTable
        Dim drAllCombos As DataRow

        Dim dtBool As New DataTable
        Dim drBool As DataRow

        ' drPayMethod is used for the Payment Method rows and is reused later to append the
        ' "Current User" row to the query result.
        Dim drPayMethod As DataRow

        ' Filled from Session("cnGlobal") just before each gf_GetDataTable call. It is not opened
        ' or closed in this routine.
        Dim ocnGlobal As OleDbConnection

        'variables used for Employee Logged in Records
        Dim EmployeeName As String

        'variables used for Client Logged in Records
        Dim ClientIDText As String

        'variables used for Project Logged in Records
        Dim ComboText As String
        Dim ProjectName As String

        ' Every branch compares this display text, not the item's value. Many branch conditions
        ' are built from Session custom labels, so a renamed label still matches its branch. The
        ' branches are tested top to bottom and the first match wins. A label that equals names in
        ' two branches, such as EC_CustomLabel & " Billable", is always handled by the earlier
        ' branch. If no item is selected, SelectedItem is Nothing and the handler ends the sub.
        Dim CurCusLabel As String = comboname.SelectedItem.Text ' This variable is to be set before custom labels

        ' Offers activities and expenses in one combined list. Each entry is the key and the
        ' description joined by " |. ", for example "A100 |. Design".
        If CurCusLabel = "Time Expense Item" Then

            'TPPortal@Start
            If Session("fb_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                ' This restricted query runs only when employee control is not skipped, security
                ' is on and the user ID is not SUPERVISOR in any letter case. The inner join keeps
                ' only activities that EmployeeControl ties to the current user, with ControlType
                ' 2 used for activities. The user ID has each single quote doubled before it is
                ' placed in the literal, so O'Neil becomes O''Neil.
                SQL = "SELECT ActivityID + ' |. ' + ActivityDescription AS ID FROM Activity "
                SQL &= " INNER JOIN EmployeeControl ON " _
                & "Activity.ActivityID = EmployeeControl.ControlID "

                'Activity should be Unique, So we need to filter it.
                SQL += " WHERE ((EmployeeControl.EmployeeID='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') AND (EmployeeControl.ControlType=2)) "
                ' Rows with a NULL isInActive flag count as active here, as well as rows where it
                ' is 0.
                SQL &= " AND (isInActive = 0 OR isInActive IS NULL) "
                ' UNION merges the activity and expense strings and drops exact duplicates. The
                ' ORDER BY at the end of the expense half sorts the combined result by the joined
                ' ID text.
                SQL &= " UNION "
                ' The expense half uses the same user filter, but with ControlType 3, which this
                ' code pairs with the Expense table.
                SQL &= "SELECT ExpID + ' |. ' +  ExpDescription AS ID FROM Expense "
                SQL &= " INNER JOIN EmployeeControl ON " _
                & "Expense.ExpID = EmployeeControl.ControlID "

                'Expense should be Unique, So we need to filter
                SQL += " WHERE ((EmployeeControl.EmployeeID='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') AND (EmployeeControl.ControlType=3)) "
                SQL &= " AND (isInActive = 0 OR isInActive IS NULL) ORDER BY ID;"

            Else
                ' The unrestricted form filters with isInActive=0 only, so rows whose flag is NULL
                ' do not appear in this version of the list.
                SQL = "SELECT ActivityID +' |. ' +  ActivityDescription as ID FROM Activity WHERE isInActive=0 "
                SQL &= "UNION "
                SQL &= "SELECT ExpID +' |. ' + ExpDescription as ID FROM Expense WHERE isInActive=0 ORDER BY ID;"
            End If
            'TPPortal@End

            ValueField = "ID" 'TPTaskManagerChanges
            TextField = "Description" 'TPTaskManagerChanges

            ValueFieldSO = "ID"
            TextFieldSO = "Description"
            ExtraRowNum = -1

        ElseIf CurCusLabel = Session("Activity_CustomLabel") & " ID" OrElse CurCusLabel = Session("TECustomLabel") & " " & Session("Activity_CustomLabel") & " " & "ID" Then

            'TPPortal@Start
            If Session("fb_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                'Modified Query
                SQL = "SELECT ActivityID +' |. ' + ActivityDescription AS ID FROM Activity "
                ' Same user restriction as the combined list, with ControlType 2, but activities
                ' only and ordered by the ActivityID column rather than by the joined text.
                SQL &= " INNER JOIN EmployeeControl ON " _
                & "Activity.ActivityID = EmployeeControl.ControlID "

                'Filter ActivityID
                SQL += " WHERE ((EmployeeControl.EmployeeID='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') AND (EmployeeControl.ControlType=2)) "
                'End Filter
                SQL &= " AND (isInActive = 0 OR isInActive IS NULL) "
                SQL &= " ORDER BY ActivityID "
            Else
                ' Used when the user-based restriction does not apply. It lists every activity
                ' whose isInActive is 0.
                SQL = "SELECT ActivityID +' |. ' + ActivityDescription AS ID FROM Activity WHERE isInActive=0 ORDER BY ActivityID;"
            End If
            'TPPortal@End

            ValueField = "ActivityID" 'TPTaskManagerChanges
            TextField = "ActivityDescription" 'TPTaskManagerChanges
            ValueFieldSO = "Activity ID"
            TextFieldSO = "Activity Description"
            ExtraRowNum = -1
        ElseIf CurCusLabel = Session("Activity_CustomLabel") & " Billable" Then
            ' Billable has no table to query, so a two-row Yes/No table is built in memory. Its -1
            ' and 0 values stand for true and false.
            ValueField = "BoolDBvalue" 'TPTaskManagerChanges
            TextField = "BoolText" 'TPTaskManagerChanges

            ValueFieldSO = "Billable"
            'TPMultiComp@Changes in Checkbox list.
            dtBool.Columns.Add("BoolText")
            dtBool.Columns.Add("BoolDBvalue")
            drBool = dtBool.NewRow
            drBool("BoolText") = "Yes"
            drBool("BoolDBvalue") = "-1"
            dtBool.Rows.Add(drBool)
            drBool = dtBool.NewRow
            drBool("BoolText") = "No"
            drBool("BoolDBvalue") = "0"
            dtBool.Rows.Add(drBool)

            lExtraRowNumField = 0
            ExtraRowNum = 0
        ElseIf CurCusLabel = Session("Activity_CustomLabel") & " Group" Then
            ' The provider name picks the NULL-handling syntax. Jet needs IIF(ISNULL(x),'',x),
            ' while other providers use ISNULL(x,''). Concatenating with + yields NULL when either
            ' side is NULL. Without the fallback, a group with no description would produce a NULL
            ' entry instead of "G1 |. ".
            If UCase(Session("gs_DataProvider")) = "JET" Then
                SQL = "SELECT AGID +' |. ' + IIF(ISNULL(AGDesc),'',AGDesc) AS ID FROM ActivityGroup ORDER BY AGID;"
            Else
                SQL = "SELECT AGID +' |. ' + ISNULL(AGDesc,'') AS ID FROM ActivityGroup ORDER BY AGID;"
            End If

            ValueField = "AGID" 'TPTaskManagerChanges
            TextField = "AGDesc" 'TPTaskManagerChanges

            ValueFieldSO = "ID"
            TextFieldSO = "Name"
            ExtraRowNum = -1
        ElseIf CurCusLabel = Session("Budget_CustomLabel") & " ID" OrElse CurCusLabel = Session("gs_Project_CusLabels_0") & " " & Session("Budget_CustomLabel") & " ID" Then
            'TPMultiComp@To use new BudgetGroupDesc field,and it is used for display purpose.
            SQL = "SELECT BudgetID +' |. ' + BudgetGroupDesc AS ID FROM Budget ORDER BY BudgetID;"
            ValueField = "BudgetID" 'TPTaskManagerChanges
            TextField = "BudgetGroupDesc" 'TPTaskManagerChanges

            ValueFieldSO = "ID"
            TextFieldSO = "Desc"
            ExtraRowNum = -1
        ElseIf CurCusLabel = Session("Client_CustomLabel") & " ID" OrElse CurCusLabel = "Payment " & Session("Client_CustomLabel") & " ID" OrElse CurCusLabel = Session("gs_Project_CusLabels_0") & " " & Session("Client_CustomLabel") & " ID" Then
            ' Three labels share this client list: the client ID, the payment client ID and the
            ' project client ID. Each entry is the client ID plus company, with a missing company
            ' shown as an empty string.
            If UCase(Session("gs_DataProvider")) = "JET" Then
                SQL = "SELECT ClientID + ' |. ' +  IIF(ISNULL(ClientCompany),'',ClientCompany) AS ID FROM Client ORDER BY ClientID;"
            Else
                SQL = "SELECT ClientID + ' |. ' +  ISNULL(ClientCompany,'') AS ID FROM Client ORDER BY ClientID;"
            End If
            ValueField = "ClientID" 'TPTaskManagerChanges
            TextField = "ClientCompany" 'TPTaskManagerChanges

            ValueFieldSO = "ID"
            TextFieldSO = "Company"
            ExtraRowNum = -1
        ElseIf CurCusLabel = Session("Client_CustomLabel") & " Zip Code" Then
            ' Lists only the distinct zip values themselves, with no key/description pair. NULL
            ' and empty zips are skipped.
            SQL = "SELECT DISTINCT ClientZip AS ID FROM Client WHERE ClientZip IS NOT NULL AND ClientZip <> '' ORDER BY ClientZip;"

            ValueField = "ClientZip" 'TPTaskManagerChanges

            ValueFieldSO = "Zip Code"
            lExtraRowNumField = 0
            ExtraRowNum = 0
        ElseIf CurCusLabel = Session("Client_CustomLabel") & " Group" Then
            If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                SQL = "SELECT CGID + ' |. ' +  IIF(ISNULL(CGName),'',CGName) AS ID FROM ClientGroup ORDER BY CGID;"
            Else
                SQL = "SELECT CGID + ' |. ' +  ISNULL(CGName,'') AS ID FROM ClientGroup ORDER BY CGID;"
            End If

            ValueField = "CGID" 'TPTaskManagerChanges
            TextField = "CGName" 'TPTaskManagerChanges

            ValueFieldSO = "ID"
            TextFieldSO = "Name"
            ExtraRowNum = -1
        ElseIf CurCusLabel = Session("gs_Employee_CusLabels_0") & " ID" OrElse CurCusLabel = Session("ELCustomLabel") & " " & Session("gs_Employee_CusLabels_0") & " ID" OrElse CurCusLabel = Session("gs_Project_CusLabels_0") & " Manager" OrElse CurCusLabel = Session("TECustomLabel") & " " & Session("gs_Employee_CusLabels_0") & " ID" OrElse CurCusLabel = "Time Expense " & Session("gs_Employee_CusLabels_0") & " ID" OrElse CurCusLabel = Session("Client_CustomLabel") & " Manager" OrElse CurCusLabel = Session("gs_Project_CusLabels_0") & " Journal " & Session("gs_Employee_CusLabels_0") & " ID" OrElse CurCusLabel = Session("gs_Employee_CusLabels_0") & " Manager" OrElse CurCusLabel = "PL Cash " & Session("gs_Employee_CusLabels_0") & " ID" OrElse CurCusLabel = "PL Accrual " & Session("gs_Employee_CusLabels_0") & " ID" Then
            ' About ten employee-related labels share this list, including managers, journal,
            ' time-entry and PL employee fields. Setting ValueField to "EmployeeID" later adds a
            ' "Current User" entry for any user other than SUPERVISOR.
            If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                SQL = "SELECT EmployeeID + ' |. ' +  IIF(ISNULL(EmpLName),'',EmpLName) AS ID FROM Employee ORDER BY EmployeeID;"
            Else
                SQL = "SELECT EmployeeID + ' |. ' +  ISNULL(EmpLName,'') AS ID FROM Employee ORDER BY EmployeeID;"
            End If

            ValueField = "EmployeeID" 'TPTaskManagerChanges
            TextField = "EmpLName" 'TPTaskManagerChanges

            ValueFieldSO = "ID"
            TextFieldSO = "Last Name"
            ExtraRowNum = -1
        ElseIf CurCusLabel = Session("gs_Employee_CusLabels_0") & " Department" Then
            ' Distinct department names with NULLs removed. Empty strings are not filtered here,
            ' unlike the zip list.
            SQL = "SELECT DISTINCT EmpDepartment AS ID FROM Employee WHERE EmpDepartment IS NOT NULL ORDER BY EmpDepartment;"
            ValueField = "EmpDepartment" 'TPTaskManagerChanges

            ValueFieldSO = "Department"
            lExtraRowNumField = 0
            ExtraRowNum = 0
        ElseIf CurCusLabel = Session("gs_Employee_CusLabels_0") & " Title" Then
            ' The Employee table carries the alias EmpTitle, which is also the column name. The
            ' query still returns distinct non-NULL titles under the alias ID.
            SQL = "SELECT DISTINCT EmpTitle AS ID FROM Employee EmpTitle WHERE EmpTitle IS NOT NULL ORDER BY EmpTitle"
            ValueField = "EmpTitle" 'TPTaskManagerChanges

            ValueFieldSO = "Title"
            lExtraRowNumField = 0
            ExtraRowNum = 0
        ElseIf CurCusLabel = Session("gs_Employee_CusLabels_0") & " Group" Then
            If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                ' Employee groups use the same provider switch as the other group lists, so a
                ' group without a name still shows its ID.
                SQL = "SELECT EGID + ' |. ' + IIF(ISNULL(EGName),'',EGName) AS ID FROM EmployeeGroup ORDER BY EGID;"
            Else
                SQL = "SELECT EGID + ' |. ' + ISNULL(EGName,'') AS ID FROM EmployeeGroup ORDER BY EGID;"
            End If
            ValueField = "EGID" 'TPTaskManagerChanges
            TextField = "EGName" 'TPTaskManagerChanges

            ValueFieldSO = "ID"
            TextFieldSO = "Name"
            ExtraRowNum = -1
        ElseIf CurCusLabel = Session("EC_CustomLabel") & " ID" OrElse CurCusLabel = Session("ELCustomLabel") & " " & Session("EC_CustomLabel") & " ID" Then
            'TPPortal@Start

            If Session("fb_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                'Modified Query
                SQL = "SELECT ExpID + ' |. ' + ExpDescription AS ID FROM Expense "
                ' The expense list is restricted to the current user through EmployeeControl rows
                ' with ControlType 3. The same condition as the activity lists decides whether
                ' this restricted form is used.
                SQL &= " INNER JOIN EmployeeControl ON " _
                & "Expense.ExpID = EmployeeControl.ControlID "

                'Filter ExpenseID
                SQL += " WHERE ((EmployeeControl.EmployeeID='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') AND (EmployeeControl.ControlType=3)) "
                SQL &= " ORDER BY ExpID "

            Else
                ' Without the restriction, every expense is listed, ordered by ExpID, with no
                ' inactive filter.
                SQL = "SELECT ExpID + ' |. ' + ExpDescription AS ID FROM Expense ORDER BY ExpID;"

            End If
            'TPPortal@End

            ValueField = "ExpID" 'TPTaskManagerChanges
            TextField = "ExpDescription" 'TPTaskManagerChanges

            ValueFieldSO = "ID"
            TextFieldSO = "Description"
            ExtraRowNum = -1
        ElseIf CurCusLabel = Session("EC_CustomLabel") & " Group" Then

            If UCase(Session("gs_DataProvider")) = "JET" Then
                ' Expense groups use the same provider-specific NULL handling on XGName.
                SQL = "SELECT XGID + ' |. ' + IIF(ISNULL(XGName),'',XGName) AS ID FROM ExpenseGroup ORDER BY XGID;"
            Else
                SQL = "SELECT XGID + ' |. ' + ISNULL(XGName,'') AS ID FROM ExpenseGroup ORDER BY XGID;"
            End If
            ValueField = "XGID" 'TPTaskManagerChanges
            TextField = "XGName" 'TPTaskManagerChanges

            ValueFieldSO = "ID"
            TextFieldSO = "Name"
            ExtraRowNum = -1
        ElseIf CurCusLabel = Session("ELCustomLabel") & " Billable" Then
            'TPMultiComp@Changes in Checkbox list.
            dtBool.Columns.Add("BoolText")
            ' Same in-memory Yes/No table as the activity Billable field, with "-1" and "0" as the
            ' values.
            dtBool.Columns.Add("BoolDBvalue")
            drBool = dtBool.NewRow
            drBool("BoolText") = "Yes"
            drBool("BoolDBvalue") = "-1"
            dtBool.Rows.Add(drBool)
            drBool = dtBool.NewRow
            drBool("BoolText") = "No"
            drBool("BoolDBvalue") = "0"
            dtBool.Rows.Add(drBool)

            ValueField = "BoolDBvalue" 'TPTaskManagerChanges
            TextField = "BoolText" 'TPTaskManagerChanges

            ValueFieldSO = "Billable"
            lExtraRowNumField = 0
            ExtraRowNum = 0
        ElseIf CurCusLabel = Session("ELCustomLabel") & " Billed" Then
            'TPMultiComp@Changes in Checkbox list.
            dtBool.Columns.Add("BoolText")
            ' Billed uses the codes "P" and "N" rather than -1/0. The Bill Status branch further
            ' down offers the same two codes under the texts Billed and Un-billed.
            dtBool.Columns.Add("BoolDBvalue")
            drBool = dtBool.NewRow
            drBool("BoolText") = "Yes"
            drBool("BoolDBvalue") = "P"
            dtBool.Rows.Add(drBool)
            drBool = dtBool.NewRow
            drBool("BoolText") = "No"
            drBool("BoolDBvalue") = "N"
            dtBool.Rows.Add(drBool)

            ValueField = "BoolDBvalue" 'TPTaskManagerChanges
            TextField = "BoolText" 'TPTaskManagerChanges

            ValueFieldSO = "Billed"
            lExtraRowNumField = 0
            ExtraRowNum = 0
        ElseIf CurCusLabel = Session("ELCustomLabel") & " ID" Then
            'TPPortal@Start
            SQL = "SELECT ExpID + ' |. ' +  ExpDescription AS ID FROM Expense ORDER BY ExpID;"
            'TPPortal@End

            ValueField = "ExpID" 'TPTaskManagerChanges
            TextField = "ExpDescription" 'TPTaskManagerChanges

            ValueFieldSO = "ID"
            TextFieldSO = "Description"
            ExtraRowNum = -1
        ElseIf CurCusLabel = Session("ELCustomLabel") & " " & Session("ELCustomLabelFlag1") Then
            'TPMultiComp@Changes in Checkbox list.
            dtBool.Columns.Add("BoolText")
            ' The three flag branches build their label from ELCustomLabel plus the configured
            ' flag name in Session. If two flag names were configured the same, only the first of
            ' these branches could ever match.
            dtBool.Columns.Add("BoolDBvalue")
            drBool = dtBool.NewRow
            drBool("BoolText") = "Yes"
            drBool("BoolDBvalue") = "-1"
            dtBool.Rows.Add(drBool)
            drBool = dtBool.NewRow
            drBool("BoolText") = "No"
            drBool("BoolDBvalue") = "0"
            dtBool.Rows.Add(drBool)

            ValueField = "BoolDBvalue" 'TPTaskManagerChanges
            TextField = "BoolText" 'TPTaskManagerChanges

            ValueFieldSO = "Flag"
            lExtraRowNumField = 0
            ExtraRowNum = 0
        ElseIf CurCusLabel = Session("ELCustomLabel") & " " & Session("ELCustomLabelFlag2") Then
            'TPMultiComp@Changes in Checkbox list.
            dtBool.Columns.Add("BoolText")
            dtBool.Columns.Add("BoolDBvalue")
            drBool = dtBool.NewRow
            drBool("BoolText") = "Yes"
            drBool("BoolDBvalue") = "-1"
            dtBool.Rows.Add(drBool)
            drBool = dtBool.NewRow
            drBool("BoolText") = "No"
            drBool("BoolDBvalue") = "0"
            dtBool.Rows.Add(drBool)

            ValueField = "BoolDBvalue" 'TPTaskManagerChanges
            TextField = "BoolText" 'TPTaskManagerChanges

            ValueFieldSO = "Flag"
            lExtraRowNumField = 0
            ExtraRowNum = 0
        ElseIf CurCusLabel = Session("ELCustomLabel") & " " & Session("ELCustomLabelFlag3") Then
            'TPMultiComp@Changes in Checkbox list.
            dtBool.Columns.Add("BoolText")
            dtBool.Columns.Add("BoolDBvalue")
            drBool = dtBool.NewRow
            drBool("BoolText") = "Yes"
            drBool("BoolDBvalue") = "-1"
            dtBool.Rows.Add(drBool)
            drBool = dtBool.NewRow
            drBool("BoolText") = "No"
            drBool("BoolDBvalue") = "0"
            dtBool.Rows.Add(drBool)

            ValueField = "BoolDBvalue" 'TPTaskManagerChanges
            TextField = "BoolText" 'TPTaskManagerChanges

            ValueFieldSO = "Flag"
            lExtraRowNumField = 0
            ExtraRowNum = 0
        ElseIf CurCusLabel = Session("ELCustomLabel") & " Approved" Then
            'TPMultiComp@Changes in Checkbox list.
            dtBool.Columns.Add("BoolText")
            ' Approved is offered as Yes (-1) or No (0), like the other two-state fields.
            dtBool.Columns.Add("BoolDBvalue")
            drBool = dtBool.NewRow
            drBool("BoolText") = "Yes"
            drBool("BoolDBvalue") = "-1"
            dtBool.Rows.Add(drBool)
            drBool = dtBool.NewRow
            drBool("BoolText") = "No"
            drBool("BoolDBvalue") = "0"
            dtBool.Rows.Add(drBool)

            ValueField = "BoolDBvalue" 'TPTaskManagerChanges
            TextField = "BoolText" 'TPTaskManagerChanges

            ValueFieldSO = "Posted"
            lExtraRowNumField = 0
            ExtraRowNum = 0
        ElseIf CurCusLabel = Session("ELCustomLabel") & " " & Session("gs_Project_CusLabels_0") & " ID" OrElse CurCusLabel = Session("gs_Project_CusLabels_0") & " ID" OrElse CurCusLabel = Session("TECustomLabel") & " " & Session("gs_Project_CusLabels_0") & " ID" OrElse CurCusLabel = "Transaction " & Session("gs_Project_CusLabels_0") & " ID" OrElse CurCusLabel = Session("gs_Project_CusLabels_0") & " ID (PC)" OrElse CurCusLabel = "Time Expense " & Session("gs_Project_CusLabels_0") & " ID" OrElse CurCusLabel = Session("gs_Project_CusLabels_0") & " Journal " & Session("gs_Project_CusLabels_0") & " ID" OrElse CurCusLabel = Session("PurchaseOrder_CustomLabel") & " " & Session("gs_Project_CusLabels_0") & " ID" OrElse CurCusLabel = "PL Cash " & Session("gs_Project_CusLabels_0") & " ID" OrElse CurCusLabel = "PL Accrual " & Session("gs_Project_CusLabels_0") & " ID" OrElse CurCusLabel = "Budget " & Session("gs_Project_CusLabels_0") & " ID" OrElse CurCusLabel = "Budget_1 " & Session("gs_Project_CusLabels_0") & " ID" OrElse CurCusLabel = Session("PurchaseOrder_CustomLabel") & " Detail " & Session("gs_Project_CusLabels_0") & " ID" Then
            ' About a dozen project-related labels share one project list. When the user-based
            ' restriction applies, only projects tied to the user through EmployeeControl rows
            ' with ControlType 1 are returned.
            If Session("fb_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                'TPPortal@Start
                SQL = "SELECT ProjectID " & " + ' |. ' + ProjectName AS ID "
                ' The restricted project query joins Project to EmployeeControl on the ID. This
                ' restricted form has no ORDER BY, so row order is whatever the database returns.
                SQL &= "FROM Project INNER JOIN EmployeeControl ON " _
                & "Project.ProjectID = EmployeeControl.ControlID "

                SQL += " WHERE (EmployeeControl.EmployeeID='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') AND (EmployeeControl.ControlType=1) "
                'TPPortal@End
            Else
                ' The unrestricted form lists every project, sorted by ProjectID.
                SQL = "SELECT ProjectID + ' |. ' + ProjectName AS ID FROM Project ORDER BY ProjectID;"
            End If
            ValueField = "ProjectID" 'TPTaskManagerChanges
            TextField = "ProjectName" 'TPTaskManagerChanges

            ValueFieldSO = "ID"
            TextFieldSO = "Name"
            ExtraRowNum = -1
        ElseIf CurCusLabel = "Parent " & Session("gs_Project_CusLabels_0") & " ID" Then
            ' Joins Project to a copy of itself (Q) so that each parent project ID can be shown
            ' with the parent's own name. Only rows that are not phases are used, and a NULL
            ' ProjectIsPhase counts as not a phase. DISTINCT lists a parent once, however many
            ' children point to it.
            SQL = "Select DISTINCT ParentProjectID + ' |. ' + Q.ProjectName AS ID "
            SQL &= " FROM Project INNER JOIN (Select ProjectID,ProjectName FROM Project ) AS Q ON " & _
            "Project.ParentProjectID=Q.ProjectID WHERE ProjectIsPhase IS NULL OR ProjectIsPhase = 0 ;"
            ValueField = "ParentProjectID" 'TPTaskManagerChanges
            TextField = "ProjectName" 'TPTaskManagerChanges

            ValueFieldSO = "ID"
            TextFieldSO = "Name"
            ExtraRowNum = -1
        ElseIf CurCusLabel = "Fee Schedule ID" OrElse CurCusLabel = Session("gs_Project_CusLabels_0") & " Fee Schedule" Then
            'TPReceivingQty@Adding Status field where clause to remove Inactive Fee Schedule from Display list,
            'TPReceivingQty@if users changing from NonServ to TEMPUS with MRA.As if status is NULL means 
            'TPReceivingQty@Invalid clause.
            If UCase(Session("gs_DataProvider")) = "JET" Then
                ' A NULL status is accepted alongside 'Active', so fee schedules that were never
                ' given a status still appear. Inactive ones are left out.
                SQL = "SELECT FSID + ' |. ' + IIF(ISNULL(FSName),'',FSName) AS ID FROM FeeSchedule WHERE (status IS NULL OR status = 'Active') ORDER BY FSID;"
            Else
                SQL = "SELECT FSID + ' |. ' + ISNULL(FSName,'') AS ID FROM FeeSchedule WHERE (status IS NULL OR status = 'Active') ORDER BY FSID"
            End If
            'End
            ValueField = "FSID" 'TPTaskManagerChanges
            TextField = "FSName" 'TPTaskManagerChanges

            ValueFieldSO = "ID"
            TextFieldSO = "Name"
            ExtraRowNum = -1
        ElseIf CurCusLabel = "Payment ID" Then
            ' Payment entries pair the payment ID with its client ID, for example "P10 |. C200".
            SQL = "SELECT PayID + ' |. ' + ClientID AS ID FROM Payment ORDER BY PayID;"
            ValueField = "PayID" 'TPTaskManagerChanges
            TextField = "ClientID" 'TPTaskManagerChanges

            ValueFieldSO = "ID"
            TextFieldSO = "Client ID"
            ExtraRowNum = -1
        ElseIf CurCusLabel = "Payment Retainer" Then
            'TPMultiComp@Changes in Checkbox list.
            dtBool.Columns.Add("BoolText")
            dtBool.Columns.Add("BoolDBvalue")
            ' Retainer is a two-state Yes/No field built in memory.
            drBool = dtBool.NewRow
            drBool("BoolText") = "Yes"
            drBool("BoolDBvalue") = "-1"
            dtBool.Rows.Add(drBool)
            drBool = dtBool.NewRow
            drBool("BoolText") = "No"
            drBool("BoolDBvalue") = "0"
            dtBool.Rows.Add(drBool)

            ValueField = "BoolDBvalue" 'TPTaskManagerChanges
            TextField = "BoolText" 'TPTaskManagerChanges

            ValueFieldSO = "Payment Is Retainer"
            lExtraRowNumField = 0
            ExtraRowNum = 0
        ElseIf CurCusLabel = Session("gs_Project_CusLabels_0") & " Contract Type" Then
            ' Distinct non-NULL contract types, listed as plain values.
            SQL = "SELECT DISTINCT ProjectConType AS ID FROM Project WHERE ProjectConType IS NOT NULL ORDER BY ProjectConType;"
            ValueField = "ProjectConType" 'TPTaskManagerChanges

            ValueFieldSO = "Contract Type"
            lExtraRowNumField = 0
            ExtraRowNum = 0
        ElseIf CurCusLabel = Session("gs_Project_CusLabels_0") & " Status" Then
            ' Distinct non-NULL project status values, listed as plain values.
            SQL = "SELECT DISTINCT ProjectStatus AS ID FROM Project WHERE ProjectStatus IS NOT NULL ORDER BY ProjectStatus;"

            ValueField = "ProjectStatus" 'TPTaskManagerChanges 

            ValueFieldSO = "Status"
            lExtraRowNumField = 0
            ExtraRowNum = 0
        ElseIf CurCusLabel = Session("gs_Project_CusLabels_0") & " Group" Then
            If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                ' Project groups use the same provider switch, so a group without a name still
                ' shows its ID.
                SQL = "SELECT PGID + ' |. ' + IIF(ISNULL(PGName),'',PGName) AS ID FROM ProjectGroup ORDER BY PGID;"
            Else
                SQL = "SELECT PGID + ' |. ' + ISNULL(PGName,'') AS ID FROM ProjectGroup ORDER BY PGID;"
            End If

            ValueField = "PGID" 'TPTaskManagerChanges
            TextField = "PGName" 'TPTaskManagerChanges

            ValueFieldSO = "ID"
            TextFieldSO = "Name"
            ExtraRowNum = -1

        ElseIf CurCusLabel = "Time Expense Reimbursable" Then
            'TPMultiComp@Changes in Checkbox list.
            dtBool.Columns.Add("BoolText")
            ' Reimbursable is offered as Yes (-1) or No (0).
            dtBool.Columns.Add("BoolDBvalue")
            drBool = dtBool.NewRow
            drBool("BoolText") = "Yes"
            drBool("BoolDBvalue") = "-1"
            dtBool.Rows.Add(drBool)
            drBool = dtBool.NewRow
            drBool("BoolText") = "No"
            drBool("BoolDBvalue") = "0"
            dtBool.Rows.Add(drBool)

            ValueField = "BoolDBvalue" 'TPTaskManagerChanges
            TextField = "BoolText" 'TPTaskManagerChanges

            ValueFieldSO = "Reimbursable"
            lExtraRowNumField = 0
            ExtraRowNum = 0

        ElseIf CurCusLabel = Session("TECustomLabel") & " Bill" OrElse CurCusLabel = "Time Expense Billable" OrElse CurCusLabel = Session("EC_CustomLabel") & " Paid to Employee" OrElse CurCusLabel = Session("EC_CustomLabel") & " is Product" OrElse CurCusLabel = Session("EC_CustomLabel") & " Billable" Then
            'TPMultiComp@Changes in Checkbox list.
            dtBool.Columns.Add("BoolText")
            ' Several billing and expense-flag labels share this Yes/No list. EC_CustomLabel & "
            ' Billable" also appears in the Extra Work branch below, but it is always caught here
            ' first.
            dtBool.Columns.Add("BoolDBvalue")
            drBool = dtBool.NewRow
            drBool("BoolText") = "Yes"
            drBool("BoolDBvalue") = "-1"
            dtBool.Rows.Add(drBool)
            drBool = dtBool.NewRow
            drBool("BoolText") = "No"
            drBool("BoolDBvalue") = "0"
            dtBool.Rows.Add(drBool)

            ValueField = "BoolDBvalue" 'TPTaskManagerChanges
            TextField = "BoolText" 'TPTaskManagerChanges

            ValueFieldSO = "Billable"
            lExtraRowNumField = 0
            ExtraRowNum = 0

        ElseIf CurCusLabel = Session("TECustomLabel") & " Bill Status" OrElse CurCusLabel = "Time Expense Bill Status" Then
            'TPMultiComp@Changes in Checkbox list
            dtBool.Columns.Add("BoolText")
            dtBool.Columns.Add("BoolDBvalue")
            drBool = dtBool.NewRow
            ' Bill status uses the "P"/"N" codes, shown as Billed and Un-billed.
            drBool("BoolText") = "Billed"
            drBool("BoolDBvalue") = "P"
            dtBool.Rows.Add(drBool)
            drBool = dtBool.NewRow
            drBool("BoolText") = "Un-billed"
            drBool("BoolDBvalue") = "N"
            dtBool.Rows.Add(drBool)

            ValueField = "BoolDBvalue" 'TPTaskManagerChanges
            TextField = "BoolText" 'TPTaskManagerChanges

            ValueFieldSO = "Status"
            lExtraRowNumField = 0
            ExtraRowNum = 0

        ElseIf CurCusLabel = Session("TECustomLabel") & " Extra Work" OrElse CurCusLabel = "Time Expense is Vendor" OrElse CurCusLabel = "Time Expense Extra" OrElse CurCusLabel = "Time Expense Memo Exists" OrElse CurCusLabel = Session("Activity_CustomLabel") & " Is Inactive" OrElse CurCusLabel = Session("EC_CustomLabel") & " Is Inactive" OrElse CurCusLabel = Session("EC_CustomLabel") & " Billable" Then
            'TPMultiComp@Changes in Checkbox list.
            dtBool.Columns.Add("BoolText")
            ' Covers extra work, vendor, memo and both "Is Inactive" labels with one Yes/No table.
            ' All of them set ValueFieldSO to "Extra Work".
            dtBool.Columns.Add("BoolDBvalue")
            drBool = dtBool.NewRow
            drBool("BoolText") = "Yes"
            drBool("BoolDBvalue") = "-1"
            dtBool.Rows.Add(drBool)
            drBool = dtBool.NewRow
            drBool("BoolText") = "No"
            drBool("BoolDBvalue") = "0"
            dtBool.Rows.Add(drBool)

            ValueField = "BoolDBvalue" 'TPTaskManagerChanges
            TextField = "BoolText" 'TPTaskManagerChanges

            ValueFieldSO = "Extra Work"
            lExtraRowNumField = 0
            ExtraRowNum = 0

        ElseIf CurCusLabel = Session("TECustomLabel") & " " & Session("TECustomLabelFlag1") OrElse CurCusLabel = "Time Expense Flag 1" Then
            'TPMultiComp@Changes in Checkbox list.
            dtBool.Columns.Add("BoolText")
            ' Flag 1 matches either the configured flag name after TECustomLabel or the fixed text
            ' "Time Expense Flag 1". Flags 2 and 3 below follow the same pattern.
            dtBool.Columns.Add("BoolDBvalue")
            drBool = dtBool.NewRow
            drBool("BoolText") = "Yes"
            drBool("BoolDBvalue") = "-1"
            dtBool.Rows.Add(drBool)
            drBool = dtBool.NewRow
            drBool("BoolText") = "No"
            drBool("BoolDBvalue") = "0"
            dtBool.Rows.Add(drBool)

            ValueField = "BoolDBvalue" 'TPTaskManagerChanges
            TextField = "BoolText" 'TPTaskManagerChanges

            ValueFieldSO = "Flag"
            lExtraRowNumField = 0
            ExtraRowNum = 0

        ElseIf CurCusLabel = Session("TECustomLabel") & " " & Session("TECustomLabelFlag2") OrElse CurCusLabel = "Time Expense Flag 2" Then
            'TPMultiComp@Changes in Checkbox list.
            dtBool.Columns.Add("BoolText")
            dtBool.Columns.Add("BoolDBvalue")
            drBool = dtBool.NewRow
            drBool("BoolText") = "Yes"
            drBool("BoolDBvalue") = "-1"
            dtBool.Rows.Add(drBool)
            drBool = dtBool.NewRow
            drBool("BoolText") = "No"
            drBool("BoolDBvalue") = "0"
            dtBool.Rows.Add(drBool)

            ValueField = "BoolDBvalue" 'TPTaskManagerChanges
            TextField = "BoolText" 'TPTaskManagerChanges

            ValueFieldSO = "Flag"
            lExtraRowNumField = 0
            ExtraRowNum = 0
        ElseIf CurCusLabel = Session("TECustomLabel") & " " & Session("TECustomLabelFlag3") OrElse CurCusLabel = "Time Expense Flag 3" Then
            'TPMultiComp@Changes in Checkbox list.
            dtBool.Columns.Add("BoolText")
            dtBool.Columns.Add("BoolDBvalue")
            drBool = dtBool.NewRow
            drBool("BoolText") = "Yes"
            drBool("BoolDBvalue") = "-1"
            dtBool.Rows.Add(drBool)
            drBool = dtBool.NewRow
            drBool("BoolText") = "No"
            drBool("BoolDBvalue") = "0"
            dtBool.Rows.Add(drBool)

            ValueField = "BoolDBvalue" 'TPTaskManagerChanges
            TextField = "BoolText" 'TPTaskManagerChanges

            ValueFieldSO = "Flag"
            lExtraRowNumField = 0
            ExtraRowNum = 0

        ElseIf CurCusLabel = "Time Expense Approval Status" OrElse CurCusLabel = Session("TECustomLabel") & " Approval Status" OrElse CurCusLabel = Session("ELCustomLabel") & " Approval Status" OrElse CurCusLabel = Session("VNDRCustonLabel") & " Bill Approval Status" Then
            'TPMultiComp@Changes in Checkbox list.
            dtBool.Columns.Add("BoolText")
            ' Approval status has five states with the numbers 0 to 4, from No Status to Rejected.
            ' They are assigned as integers but go into a String column, so they bind as "0" to
            ' "4".
            dtBool.Columns.Add("BoolDBvalue")
            drBool = dtBool.NewRow
            drBool("BoolText") = "No Status"
            drBool("BoolDBvalue") = 0
            dtBool.Rows.Add(drBool)
            drBool = dtBool.NewRow
            drBool("BoolText") = "Submitted"
            drBool("BoolDBvalue") = 1
            dtBool.Rows.Add(drBool)
            drBool = dtBool.NewRow
            drBool("BoolText") = "Approved"
            drBool("BoolDBvalue") = 2
            dtBool.Rows.Add(drBool)
            drBool = dtBool.NewRow
            drBool("BoolText") = "Forwarded"
            drBool("BoolDBvalue") = 3
            dtBool.Rows.Add(drBool)
            drBool = dtBool.NewRow
            drBool("BoolText") = "Rejected"
            drBool("BoolDBvalue") = 4
            dtBool.Rows.Add(drBool)

            ValueField = "BoolDBvalue" 'TPTaskManagerChanges
            TextField = "BoolText" 'TPTaskManagerChanges

            ValueFieldSO = "Approval Status"
            lExtraRowNumField = 0
            ExtraRowNum = 0
        ElseIf CurCusLabel = "Invoice Approval Status" Then
            'TPMultiComp@Changes in Checkbox list.
            dtBool.Columns.Add("BoolText")
            ' Invoice approval status uses the same five states and numbers as the time and
            ' expense approval list above.
            dtBool.Columns.Add("BoolDBvalue")
            drBool = dtBool.NewRow
            drBool("BoolText") = "No Status"
            drBool("BoolDBvalue") = 0
            dtBool.Rows.Add(drBool)
            drBool = dtBool.NewRow
            drBool("BoolText") = "Submitted"
            drBool("BoolDBvalue") = 1
            dtBool.Rows.Add(drBool)
            drBool = dtBool.NewRow
            drBool("BoolText") = "Approved"
            drBool("BoolDBvalue") = 2
            dtBool.Rows.Add(drBool)
            drBool = dtBool.NewRow
            drBool("BoolText") = "Forwarded"
            drBool("BoolDBvalue") = 3
            dtBool.Rows.Add(drBool)
            drBool = dtBool.NewRow
            drBool("BoolText") = "Rejected"
            drBool("BoolDBvalue") = 4
            dtBool.Rows.Add(drBool)

            ValueField = "BoolDBvalue" 'TPTaskManagerChanges
            TextField = "BoolText" 'TPTaskManagerChanges

            ValueFieldSO = "Approval Status"
            lExtraRowNumField = 0
            ExtraRowNum = 0

        ElseIf CurCusLabel = Session("TECustomLabel") & " OT" OrElse CurCusLabel = "Time Expense Overtime" Then
            'TPMultiComp@Changes in Checkbox list.
            dtBool.Columns.Add("BoolText")
            ' Overtime is offered as Yes (-1) or No (0).
            dtBool.Columns.Add("BoolDBvalue")
            drBool = dtBool.NewRow
            drBool("BoolText") = "Yes"
            drBool("BoolDBvalue") = "-1"
            dtBool.Rows.Add(drBool)
            drBool = dtBool.NewRow
            drBool("BoolText") = "No"
            drBool("BoolDBvalue") = "0"
            dtBool.Rows.Add(drBool)

            ValueField = "BoolDBvalue" 'TPTaskManagerChanges
            TextField = "BoolText" 'TPTaskManagerChanges

            ValueFieldSO = "Over Time"
            lExtraRowNumField = 0
            ExtraRowNum = 0
        ElseIf CurCusLabel = Session("TECustomLabel") & " Approved" OrElse CurCusLabel = "Time Expense Approved" Then
            'TPMultiComp@Changes in Checkbox list.
            dtBool.Columns.Add("BoolText")
            ' Approved for time entries is offered as Yes (-1) or No (0).
            dtBool.Columns.Add("BoolDBvalue")
            drBool = dtBool.NewRow
            drBool("BoolText") = "Yes"
            drBool("BoolDBvalue") = "-1"
            dtBool.Rows.Add(drBool)
            drBool = dtBool.NewRow
            drBool("BoolText") = "No"
            drBool("BoolDBvalue") = "0"
            dtBool.Rows.Add(drBool)

            ValueField = "BoolDBvalue" 'TPTaskManagerChanges
            TextField = "BoolText" 'TPTaskManagerChanges

            ValueFieldSO = "Approved"
            lExtraRowNumField = 0
            ExtraRowNum = 0
        ElseIf CurCusLabel = "Invoice Number" Then
            ' Distinct invoice numbers from TransactionTable. NULLs are skipped, but empty strings
            ' are not.
            SQL = "SELECT DISTINCT TransactionInvNum AS ID FROM TransactionTable WHERE TransactionInvNum IS NOT NULL ORDER BY TransactionInvNum;"
            ValueField = "TransactionInvNum" 'TPTaskManagerChanges

            ValueFieldSO = "Invoice Number"
            lExtraRowNumField = 0
            ExtraRowNum = 0
        ElseIf CurCusLabel = "Transaction Pay ID" Then
            ' Distinct payment IDs that appear on transactions, NULLs excluded.
            SQL = "SELECT DISTINCT PayID AS ID FROM TransactionTable WHERE PayID IS NOT NULL ORDER BY PayID;"
            ValueField = "PayID" 'TPTaskManagerChanges

            ValueFieldSO = "ID"
            lExtraRowNumField = 0
            ExtraRowNum = 0
        ElseIf CurCusLabel = Session("gs_Employee_CusLabels_0") & " " & Session("gs_Employee_CusLabels_1") OrElse CurCusLabel = Session("gs_Employee_CusLabels_0") & " " & Session("gs_Employee_CusLabels_2") OrElse CurCusLabel = Session("gs_Employee_CusLabels_0") & " " & Session("gs_Employee_CusLabels_3") OrElse CurCusLabel = Session("gs_Employee_CusLabels_0") & " " & Session("gs_Employee_CusLabels_4") OrElse CurCusLabel = Session("gs_Employee_CusLabels_0") & " " & Session("gs_Employee_CusLabels_5") Then
            ' The branch condition only says the label is one of the five employee "other" fields.
            ' The text is compared again here to find out which one. The first equal label picks
            ' the column, so identical custom labels always resolve to the lower-numbered column.
            EmployeeName = comboname.SelectedItem.Text 'This is to be set as custom labels are not unique.
            If EmployeeName = Session("gs_Employee_CusLabels_0") & " " & Session("gs_Employee_CusLabels_1") Then
                ComboText = "EmpOther1"
            ElseIf EmployeeName = Session("gs_Employee_CusLabels_0") & " " & Session("gs_Employee_CusLabels_2") Then
                ComboText = "EmpOther2"
            ElseIf EmployeeName = Session("gs_Employee_CusLabels_0") & " " & Session("gs_Employee_CusLabels_3") Then
                ComboText = "EmpOther3"
            ElseIf EmployeeName = Session("gs_Employee_CusLabels_0") & " " & Session("gs_Employee_CusLabels_4") Then
                ComboText = "EmpOther4"
            ElseIf EmployeeName = Session("gs_Employee_CusLabels_0") & " " & Session("gs_Employee_CusLabels_5") Then
                ComboText = "EmpOther5"
            End If
            'TPMultiComp@Changes for displaying Values from EmployeeOtherTable.And in Combo ID is displayed.
            ' They are not displayed in Grid and in ps datareport.
            SQL = "SELECT DISTINCT " & ComboText & " AS ID FROM Employee "
            SQL += "WHERE (" & ComboText & " IS NOT NULL) "
            SQL += "AND (" & ComboText & " <> '');"

            ' ValueField holds the column name, for example "EmpOther2", not a fixed field name.
            ValueField = ComboText 'TPTaskManagerChanges

            ValueFieldSO = "Value"
            lExtraRowNumField = 0
            ExtraRowNum = 0
        ElseIf CurCusLabel = Session("Client_CustomLabel") & " " & Session("Client_CustomLabel_1") OrElse CurCusLabel = Session("Client_CustomLabel") & " " & Session("Client_CustomLabel_2") OrElse CurCusLabel = Session("Client_CustomLabel") & " " & Session("Client_CustomLabel_3") OrElse CurCusLabel = Session("Client_CustomLabel") & " " & Session("Client_CustomLabel_4") OrElse CurCusLabel = Session("Client_CustomLabel") & " " & Session("Client_CustomLabel_5") Then
            ' The same column selection as for employees, here among ClientOther1 to ClientOther5.
            ClientIDText = comboname.SelectedItem.Text ' This is to be set as custom labels are not unique.
            If ClientIDText = Session("Client_CustomLabel") & " " & Session("Client_CustomLabel_1") Then
                ComboText = "ClientOther1"
            ElseIf ClientIDText = Session("Client_CustomLabel") & " " & Session("Client_CustomLabel_2") Then
                ComboText = "ClientOther2"
            ElseIf ClientIDText = Session("Client_CustomLabel") & " " & Session("Client_CustomLabel_3") Then
                ComboText = "ClientOther3"
            ElseIf ClientIDText = Session("Client_CustomLabel") & " " & Session("Client_CustomLabel_4") Then
                ComboText = "ClientOther4"
            ElseIf ClientIDText = Session("Client_CustomLabel") & " " & Session("Client_CustomLabel_5") Then
                ComboText = "ClientOther5"
            End If
            'TPMultiComp@Changes for displaying Values from ClientOtherTable.And in Combo ID is displayed.
            ' They are not displayed in Grid and in ps datareport.

            SQL = "SELECT DISTINCT " & ComboText & " AS ID FROM Client "
            SQL += "WHERE (" & ComboText & " IS NOT NULL) "
            SQL += "AND (" & ComboText & " <> '');"

            ValueField = ComboText 'TPTaskManagerChanges

            ValueFieldSO = "Value"
            lExtraRowNumField = 0
            ExtraRowNum = 0
        ElseIf CurCusLabel = Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_1") OrElse CurCusLabel = Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_2") OrElse CurCusLabel = Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_3") OrElse CurCusLabel = Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_4") OrElse CurCusLabel = Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_5") OrElse CurCusLabel = Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_6") OrElse CurCusLabel = Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_7") Then
            ' Projects have seven custom "other" fields, Projectother1 to Projectother7, chosen by
            ' the same first-match comparison.
            ProjectName = comboname.SelectedItem.Text 'This has to be set as custom labels are not unique.
            If ProjectName = Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_1") Then
                ComboText = "Projectother1"
            ElseIf ProjectName = Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_2") Then
                ComboText = "Projectother2"
            ElseIf ProjectName = Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_3") Then
                ComboText = "Projectother3"
            ElseIf ProjectName = Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_4") Then
                ComboText = "Projectother4"
            ElseIf ProjectName = Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_5") Then
                ComboText = "Projectother5"
            ElseIf ProjectName = Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_6") Then
                ComboText = "Projectother6"
            ElseIf ProjectName = Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_7") Then
                ComboText = "Projectother7"
            End If
            'TPMultiComp@Changes for displaying Values from ProjectOtherTable.And in Combo ID is displayed.
            ' They are not displayed in Grid and in ps datareport.

            SQL = "SELECT DISTINCT " & ComboText & " AS ID FROM Project "
            SQL += "WHERE (" & ComboText & " IS NOT NULL) "
            SQL += "AND (" & ComboText & " <> '');"

            ValueField = ComboText 'TPTaskManagerChanges

            ValueFieldSO = "Value"
            lExtraRowNumField = 0
            ExtraRowNum = 0
        ElseIf CurCusLabel = "Payment Method" Then
            'TPMultiComp@Changes in Checkbox list.
            dtAllCombos.Columns.Add("PayMethodText")
            dtAllCombos.Columns.Add("PayMethodValue")
            drPayMethod = dtAllCombos.NewRow
            ' The first method's text comes from Session("CMainCheck"). The same text, prefixed
            ' with "E-", names method 13 further down.
            drPayMethod("PayMethodText") = Session("CMainCheck")
            drPayMethod("PayMethodValue") = "1"
            dtAllCombos.Rows.Add(drPayMethod)
            drPayMethod = dtAllCombos.NewRow
            drPayMethod("PayMethodText") = "Cash"
            drPayMethod("PayMethodValue") = "2"
            dtAllCombos.Rows.Add(drPayMethod)
            drPayMethod = dtAllCombos.NewRow
            drPayMethod("PayMethodText") = "Credit"
            drPayMethod("PayMethodValue") = "3"
            dtAllCombos.Rows.Add(drPayMethod)
            drPayMethod = dtAllCombos.NewRow
            drPayMethod("PayMethodText") = "Write Off"
            drPayMethod("PayMethodValue") = "4"
            dtAllCombos.Rows.Add(drPayMethod)
            drPayMethod = dtAllCombos.NewRow
            drPayMethod("PayMethodText") = "Other"
            drPayMethod("PayMethodValue") = "5"
            dtAllCombos.Rows.Add(drPayMethod)
            drPayMethod = dtAllCombos.NewRow
            drPayMethod("PayMethodText") = "Debit"
            drPayMethod("PayMethodValue") = "6"
            dtAllCombos.Rows.Add(drPayMethod)
            drPayMethod = dtAllCombos.NewRow
            drPayMethod("PayMethodText") = "Credit Card"
            drPayMethod("PayMethodValue") = "7"
            dtAllCombos.Rows.Add(drPayMethod)
            drPayMethod = dtAllCombos.NewRow
            drPayMethod("PayMethodText") = "EFT"
            drPayMethod("PayMethodValue") = "8"
            dtAllCombos.Rows.Add(drPayMethod)
            drPayMethod = dtAllCombos.NewRow
            drPayMethod("PayMethodText") = "Money Order"
            drPayMethod("PayMethodValue") = "9"
            dtAllCombos.Rows.Add(drPayMethod)
            drPayMethod = dtAllCombos.NewRow
            drPayMethod("PayMethodText") = "User Retainer"
            'TPMultiComp@For this display value was C and set in DB somewhere else was "A".
            Const CASCAUSE_RETAINER_AS_A As String = "A" 'TPMultiComp
            ' User Retainer is the only non-numeric value in the list, "A", held in a local
            ' constant. The other values run from "1" to "9" and "11" to "14".
            drPayMethod("PayMethodValue") = CASCAUSE_RETAINER_AS_A
            dtAllCombos.Rows.Add(drPayMethod)
            drPayMethod = dtAllCombos.NewRow
            drPayMethod("PayMethodText") = "NSF"
            drPayMethod("PayMethodValue") = "11"
            dtAllCombos.Rows.Add(drPayMethod)
            drPayMethod = dtAllCombos.NewRow
            drPayMethod("PayMethodText") = "PayPal"
            drPayMethod("PayMethodValue") = "12"
            dtAllCombos.Rows.Add(drPayMethod)
            drPayMethod = dtAllCombos.NewRow
            drPayMethod("PayMethodText") = "E-" & Session("CMainCheck")
            drPayMethod("PayMethodValue") = "13"
            dtAllCombos.Rows.Add(drPayMethod)
            drPayMethod = dtAllCombos.NewRow
            drPayMethod("PayMethodText") = "Wire Transfer"
            drPayMethod("PayMethodValue") = "14"
            dtAllCombos.Rows.Add(drPayMethod)

            ValueField = "PayMethodValue"
            TextField = "PayMethodText"

            ValueFieldSO = "Payment Method"
            lExtraRowNumField = 0
            ExtraRowNum = 0

        ElseIf CurCusLabel = "Time Expense Bill Rate" Then

            If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                ' The rate is converted to text, with Cstr on Jet and CAST AS Varchar elsewhere,
                ' before DISTINCT and ORDER BY. Sorting is therefore by text, so 100 sorts before
                ' 25.
                SQL = "SELECT DISTINCT Cstr(TEBillRate) AS ID FROM TimeExpense WHERE TEBillRate IS NOT NULL ORDER BY Cstr(TEBillRate);"
            Else
                SQL = "SELECT DISTINCT CAST(TEBillRate AS Varchar) AS ID FROM TimeExpense WHERE TEBillRate IS NOT NULL ORDER BY CAST(TEBillRate AS Varchar);"
            End If

            ValueField = "TEBillRate"
            ValueFieldSO = "TimeExpenseBillRate"
            lExtraRowNumField = 0
            ExtraRowNum = 0

        ElseIf CurCusLabel = "Time Expense Cost Rate" Then

            If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                ' Cost rates are converted and sorted as text in the same way as bill rates.
                SQL = "SELECT DISTINCT Cstr(TECostRate) AS ID  FROM TimeExpense WHERE TECostRate IS NOT NULL ORDER BY Cstr(TECostRate);"
            Else
                SQL = "SELECT DISTINCT CAST(TECostRate AS Varchar) AS ID FROM TimeExpense WHERE TECostRate IS NOT NULL ORDER BY CAST(TECostRate AS Varchar);"
            End If
            ValueField = "TECostRate"
            ValueFieldSO = "TimeExpenseCostRate"
            lExtraRowNumField = 0
            ExtraRowNum = 0

        ElseIf CurCusLabel = Session("VNDRCustonLabel") & " Group" Then
            'Vendor groups are stored in the EmployeeGroup table.
            SQL = "SELECT EGID + ' |. ' + EGName AS ID FROM EmployeeGroup WHERE IsVendorGroup <> 0 ORDER BY EGID;"

            ValueField = "CGID"
            TextField = "CGName"

            ValueFieldSO = "ID"
            TextFieldSO = "Name"
            ExtraRowNum = -1

        ElseIf CurCusLabel = "Fee Schedule Status" Then
            ' Every distinct fee schedule status is listed, with no NULL filter.
            SQL = "SELECT DISTINCT Status AS ID FROM FeeSchedule ORDER BY Status"
            ValueField = "Status"

            ValueFieldSO = "Status"
            ExtraRowNum = 0
        ElseIf CurCusLabel = "Expense Fee Schedule Status" Then
            ' Expense fee schedules offer their distinct statuses in the same way, also with no
            ' NULL filter.
            SQL = "SELECT DISTINCT Status AS ID FROM FeeScheduleExp ORDER BY Status"
            ValueField = "Status"

            ValueFieldSO = "Status"
            ExtraRowNum = 0
        ElseIf CurCusLabel = "Expense Fee Schedule ID" Then
            If UCase(Session("gs_DataProvider")) = "JET" Then
                ' Expense fee schedules hide inactive rows in the same way as time fee schedules:
                ' a NULL or 'Active' status is kept.
                SQL = "SELECT FSExpID + ' |. ' + IIF(ISNULL(FSName),'',FSName) AS ID FROM FeeScheduleExp WHERE (status IS NULL OR status = 'Active') ORDER BY FSExpID;"
            Else
                SQL = "SELECT FSExpID + ' |. ' + ISNULL(FSName,'') AS ID FROM FeeScheduleExp WHERE (status IS NULL OR status = 'Active') ORDER BY FSExpID"
            End If
            ValueField = "FSExpID" 'TPTaskManagerChanges
            TextField = "FSName" 'TPTaskManagerChanges

            ValueFieldSO = "ID"
            TextFieldSO = "Name"
            ExtraRowNum = -1
        ElseIf CurCusLabel = Session("Client_CustomLabel") & " Status" Then
            ' Distinct non-NULL client status values.
            SQL = "SELECT DISTINCT Status AS ID FROM Client WHERE Status IS NOT NULL ORDER BY Status;"
            ValueField = "Status"

            ValueFieldSO = "Status"
            lExtraRowNumField = 0
            ExtraRowNum = 0
        ElseIf CurCusLabel = "Journal Type" Then

            ' Journal types need both a code and a description, so this query returns two named
            ' columns instead of the single ID alias.
            SQL = "SELECT DISTINCT Description,JType "
            SQL &= "FROM  ProjectJournaltype ORDER BY Description"

            ocnGlobal = Session("cnGlobal")
            ' The result is stored in dtBool. If the query returns rows, it takes the drop-down
            ' path like a hand-built list, bound with JType as the value and Description as the
            ' text.
            dtBool = gf_GetDataTable(ocnGlobal, SQL, 1, 50, Session("MaximumRecords"), True)

            ValueField = "JType"
            TextField = "Description"

            ValueFieldSO = "Journal Type"
            lExtraRowNumField = 0
            ExtraRowNum = 0

        ElseIf CurCusLabel = Session("gs_Employee_CusLabels_0") & " Status" Then
            ' Distinct non-NULL employee status values.
            SQL = "SELECT DISTINCT Status AS ID FROM Employee WHERE Status IS NOT NULL ORDER BY Status;"
            ValueField = "Status"

            ValueFieldSO = "Status"
            lExtraRowNumField = 0
            ExtraRowNum = 0
        ElseIf CurCusLabel = Session("VNDRCustonLabel") & " Records" Then

            ' The vendor Records field is offered as Yes (-1) or No (0).
            dtBool.Columns.Add("BoolText")
            dtBool.Columns.Add("BoolDBvalue")
            drBool = dtBool.NewRow
            drBool("BoolText") = "Yes"
            drBool("BoolDBvalue") = "-1"
            dtBool.Rows.Add(drBool)
            drBool = dtBool.NewRow
            drBool("BoolText") = "No"
            drBool("BoolDBvalue") = "0"
            dtBool.Rows.Add(drBool)

            ValueField = "BoolDBvalue"
            TextField = "BoolText"

            ValueFieldSO = Session("VNDRCustonLabel") & " Records"
            lExtraRowNumField = 0
            ExtraRowNum = 0

        ElseIf CurCusLabel = "Account ID" OrElse CurCusLabel = "Debit Account" OrElse CurCusLabel = "Credit Account" OrElse CurCusLabel = "Deposit To Account" OrElse CurCusLabel = "Deposit From Account" OrElse CurCusLabel = "PL Cash Account ID" OrElse CurCusLabel = "PL Accrual Account ID" Then

            ' Each account entry joins ID, name and type name with " |. ", for example "1000 |.
            ' Cash |. Bank". The ORDER BY clause is whatever text gf_SetAccountOrderBy(False)
            ' returns, so this statement depends on that helper.
            SQL = "SELECT AccountID + ' |. ' + AccountName + ' |. ' + AccountTypeName AS ID FROM AccountList INNER JOIN AccountTypeList " & _
                        "ON AccountList.AccountTypeID=AccountTypeList.AccountTypeID" & _
                        " ORDER BY " & gf_SetAccountOrderBy(False) & ";"


            ValueField = "Account ID" 'TPTaskManagerChanges

            TextField = "AccountName" 'TPTaskManagerChanges

            ValueFieldSO = "Account ID"
            TextFieldSO = "Account Name"
            lExtraRowNumField = 0
            ExtraRowNum = -1

        ElseIf CurCusLabel = "Account Type" Then
            ' Account types are loaded like journal types, through gf_GetDataTable into dtBool.
            ' When rows come back, the list binds AccountTypeID as the value and AccountTypeName
            ' as the text.
            SQL = "SELECT DISTINCT AccountTypeName,AccountTypeID  "
            SQL &= "FROM  AccountTypeList ORDER BY AccountTypeName"

            ocnGlobal = Session("cnGlobal")
            dtBool = gf_GetDataTable(ocnGlobal, SQL, 1, 50, Session("MaximumRecords"), True)

            ValueField = "AccountTypeID"
            TextField = "AccountTypeName"

            ValueFieldSO = "Account Type"
            lExtraRowNumField = 0
            ExtraRowNum = 0
        ElseIf CurCusLabel = "Account Is Inactive" Then

            ' Account Is Inactive is offered as Yes (-1) or No (0).
            dtBool.Columns.Add("BoolText")
            dtBool.Columns.Add("BoolDBvalue")
            drBool = dtBool.NewRow
            drBool("BoolText") = "Yes"
            drBool("BoolDBvalue") = "-1"
            dtBool.Rows.Add(drBool)
            drBool = dtBool.NewRow
            drBool("BoolText") = "No"
            drBool("BoolDBvalue") = "0"
            dtBool.Rows.Add(drBool)

            ValueField = "BoolDBvalue"
            TextField = "BoolText"

            ValueFieldSO = "Account Is Inactive"
            lExtraRowNumField = 0
            ExtraRowNum = 0

        ElseIf CurCusLabel = Session("PurchaseOrder_CustomLabel") & " Number" Then
            'TPMultiComp@Purchase Order related changes.
            SQL = "SELECT DISTINCT PONumber AS ID FROM PurchaseOrder WHERE PONumber IS NOT NULL ORDER BY PONumber;"
            ' Distinct non-NULL purchase order numbers.
            ValueField = "PONumber"
            ValueFieldSO = Session("PurchaseOrder_CustomLabel") & " Number"

            lExtraRowNumField = 0
            ExtraRowNum = 0
        ElseIf CurCusLabel = Session("VNDRCustonLabel") & " ID" OrElse CurCusLabel = Session("PurchaseOrder_CustomLabel") & " " & Session("VNDRCustonLabel") & " ID" Then

            If UCase(Session("gs_DataProvider")) = "JET" Then
                ' Vendors are read from the Employee table, keeping only rows where IsSub is
                ' non-zero. Because ValueField becomes "EmployeeID", a "Current User" entry is
                ' added for these lists too.
                SQL = "SELECT EmployeeID + ' |. ' +  IIF(ISNULL(EmpLName),'',EmpLName) AS ID FROM Employee WHERE IsSub <> 0 ORDER BY EmployeeID;"
            Else
                SQL = "SELECT EmployeeID + ' |. ' +  ISNULL(EmpLName,'') AS ID FROM Employee WHERE IsSub <> 0 ORDER BY EmployeeID;"
            End If

            ValueField = "EmployeeID" 'TPTaskManagerChanges
            TextField = "EmpLName" 'TPTaskManagerChanges

            ValueFieldSO = Session("VNDRCustonLabel") & " ID"
            TextFieldSO = "Last Name"
            ExtraRowNum = -1
        ElseIf CurCusLabel = Session("VNDRCustonLabel") & " Bill Number" Then
            ' Distinct non-NULL vendor bill numbers.
            SQL = "SELECT DISTINCT BillNumber AS ID FROM VendorBill WHERE BillNumber IS NOT NULL ORDER BY BillNumber;"

            ValueField = "BillNumber"

            ValueFieldSO = Session("VNDRCustonLabel") & " Bill Number"

            lExtraRowNumField = 0
            ExtraRowNum = 0
        ElseIf CurCusLabel = "Late Fee Invoices" Then
            'TPMultiComp@Changes in Checkbox list.
            dtBool.Columns.Add("BoolText")
            ' Late Fee Invoices is offered as Yes (-1) or No (0).
            dtBool.Columns.Add("BoolDBvalue")
            drBool = dtBool.NewRow
            drBool("BoolText") = "Yes"
            drBool("BoolDBvalue") = "-1"
            dtBool.Rows.Add(drBool)
            drBool = dtBool.NewRow
            drBool("BoolText") = "No"
            drBool("BoolDBvalue") = "0"
            dtBool.Rows.Add(drBool)

            ValueField = "BoolDBvalue" 'TPTaskManagerChanges
            TextField = "BoolText" 'TPTaskManagerChanges

            ValueFieldSO = "Show Late Fee Invoices"
            lExtraRowNumField = 0
            ExtraRowNum = 0
        ElseIf CurCusLabel = "Retainer Invoice Number" Then
            ' Distinct non-NULL invoice numbers taken from RetainerHistory rather than
            ' TransactionTable.
            SQL = "SELECT DISTINCT TransactionInvNum AS ID FROM RetainerHistory WHERE TransactionInvNum IS NOT NULL ORDER BY TransactionInvNum;"
            ValueField = "TransactionInvNum" 'TPTaskManagerChanges

            ValueFieldSO = "Retainer Invoice Number"
            lExtraRowNumField = 0
            ExtraRowNum = 0
        ElseIf CurCusLabel = "To Do Entry Type" Then

            ' To Do entry types are a fixed list: Employees 0, Vendors 1, Clients 2, Projects 3
            ' and General 17.
            dtAllCombos.Columns.Add("EntryTypeText")
            dtAllCombos.Columns.Add("EntryTypeValue")

            drAllCombos = dtAllCombos.NewRow()
            drAllCombos("EntryTypeText") = "Employees"
            drAllCombos("EntryTypeValue") = "0"
            dtAllCombos.Rows.Add(drAllCombos)

            drAllCombos = dtAllCombos.NewRow()
            drAllCombos("EntryTypeText") = "Vendors"
            drAllCombos("EntryTypeValue") = "1"
            dtAllCombos.Rows.Add(drAllCombos)

            drAllCombos = dtAllCombos.NewRow()
            drAllCombos("EntryTypeText") = "Clients"
            drAllCombos("EntryTypeValue") = "2"
            dtAllCombos.Rows.Add(drAllCombos)

            drAllCombos = dtAllCombos.NewRow()
            drAllCombos("EntryTypeText") = "Projects"
            drAllCombos("EntryTypeValue") = "3"
            dtAllCombos.Rows.Add(drAllCombos)

            drAllCombos = dtAllCombos.NewRow()
            drAllCombos("EntryTypeText") = "General"
            drAllCombos("EntryTypeValue") = "17"
            dtAllCombos.Rows.Add(drAllCombos)

            ValueField = "EntryTypeValue" 'TPTaskManagerChanges
            TextField = "EntryTypeText" 'TPTaskManagerChanges

            ValueFieldSO = "To Do Entry Type"
            lExtraRowNumField = 0
            ExtraRowNum = 0
        ElseIf CurCusLabel = "Priority" Then

            ' Priority maps High to 0, Medium to 1 and Low to 2, so a smaller value means a higher
            ' priority.
            dtAllCombos.Columns.Add("PriorityText")
            dtAllCombos.Columns.Add("PriorityValue")

            drAllCombos = dtAllCombos.NewRow()
            drAllCombos("PriorityText") = "High"
            drAllCombos("PriorityValue") = "0"
            dtAllCombos.Rows.Add(drAllCombos)

            drAllCombos = dtAllCombos.NewRow()
            drAllCombos("PriorityText") = "Medium"
            drAllCombos("PriorityValue") = "1"
            dtAllCombos.Rows.Add(drAllCombos)

            drAllCombos = dtAllCombos.NewRow()
            drAllCombos("PriorityText") = "Low"
            drAllCombos("PriorityValue") = "2"
            dtAllCombos.Rows.Add(drAllCombos)

            ValueField = "PriorityValue" 'TPTaskManagerChanges
            TextField = "PriorityText" 'TPTaskManagerChanges

            ValueFieldSO = "Priority"
            lExtraRowNumField = 0
            ExtraRowNum = 0

        ElseIf CurCusLabel = "Work Flow Entry Type" Then

            ' Work flow entry types use the codes 7, 8, 9, 11, 15 and 16. Rows appear in the order
            ' they are added.
            dtAllCombos.Columns.Add("EntryTypeText")
            dtAllCombos.Columns.Add("EntryTypeValue")

            drAllCombos = dtAllCombos.NewRow()
            drAllCombos("EntryTypeText") = "Expense Log"
            drAllCombos("EntryTypeValue") = "7"
            dtAllCombos.Rows.Add(drAllCombos)

            drAllCombos = dtAllCombos.NewRow()
            drAllCombos("EntryTypeText") = "Time Entries"
            drAllCombos("EntryTypeValue") = "8"
            dtAllCombos.Rows.Add(drAllCombos)

            drAllCombos = dtAllCombos.NewRow()
            drAllCombos("EntryTypeText") = "Invoices"
            drAllCombos("EntryTypeValue") = "9"
            dtAllCombos.Rows.Add(drAllCombos)

            drAllCombos = dtAllCombos.NewRow()
            drAllCombos("EntryTypeText") = "VendorBill"
            drAllCombos("EntryTypeValue") = "11"
            dtAllCombos.Rows.Add(drAllCombos)

            drAllCombos = dtAllCombos.NewRow()
            drAllCombos("EntryTypeText") = "Purchase Order"
            drAllCombos("EntryTypeValue") = "15"
            dtAllCombos.Rows.Add(drAllCombos)

            drAllCombos = dtAllCombos.NewRow()
            drAllCombos("EntryTypeText") = "PTO"
            drAllCombos("EntryTypeValue") = "16"
            dtAllCombos.Rows.Add(drAllCombos)

            ValueField = "EntryTypeValue" 'TPTaskManagerChanges
            TextField = "EntryTypeText" 'TPTaskManagerChanges

            ValueFieldSO = "Work Flow Entry Type"
            lExtraRowNumField = 0
            ExtraRowNum = 0


        ElseIf CurCusLabel = "Work Flow Action" Then

            ' Work flow actions are numbered from UnSubmit 0 to UnApprove 5.
            dtAllCombos.Columns.Add("WFText")
            dtAllCombos.Columns.Add("WFValue")

            drAllCombos = dtAllCombos.NewRow()
            drAllCombos("WFText") = "UnSubmit"
            drAllCombos("WFValue") = "0"
            dtAllCombos.Rows.Add(drAllCombos)

            drAllCombos = dtAllCombos.NewRow()
            drAllCombos("WFText") = "Submit"
            drAllCombos("WFValue") = "1"
            dtAllCombos.Rows.Add(drAllCombos)

            drAllCombos = dtAllCombos.NewRow()
            drAllCombos("WFText") = "Approve"
            drAllCombos("WFValue") = "2"
            dtAllCombos.Rows.Add(drAllCombos)

            drAllCombos = dtAllCombos.NewRow()
            drAllCombos("WFText") = "Forward"
            drAllCombos("WFValue") = "3"
            dtAllCombos.Rows.Add(drAllCombos)

            drAllCombos = dtAllCombos.NewRow()
            drAllCombos("WFText") = "Reject"
            drAllCombos("WFValue") = "4"
            dtAllCombos.Rows.Add(drAllCombos)

            drAllCombos = dtAllCombos.NewRow()
            drAllCombos("WFText") = "UnApprove"
            drAllCombos("WFValue") = "5"
            dtAllCombos.Rows.Add(drAllCombos)

            ValueField = "WFValue" 'TPTaskManagerChanges
            TextField = "WFText" 'TPTaskManagerChanges

            ValueFieldSO = "Work Flow Action"
            lExtraRowNumField = 0
            ExtraRowNum = 0

        ElseIf CurCusLabel = "Work Flow Action By" Then

            ' Distinct non-NULL values of who acted on a work flow item.
            SQL = "SELECT DISTINCT ActionBy AS ID FROM WorkFlow WHERE ActionBy IS NOT NULL ORDER BY ActionBy;"

            ValueField = "ActionBy" 'TPTaskManagerChanges

            ValueFieldSO = "Work Flow Action By"
            lExtraRowNumField = 0
            ExtraRowNum = 0

        ElseIf CurCusLabel = "Work Flow Type" Then

            ' Distinct non-NULL work flow type values.
            SQL = "SELECT DISTINCT WorkFlowType AS ID FROM WorkFlow WHERE WorkFlowType IS NOT NULL ORDER BY WorkFlowType;"

            ValueField = "WorkFlowType" 'TPTaskManagerChanges

            ValueFieldSO = "Work Flow Type"
            lExtraRowNumField = 0
            ExtraRowNum = 0

        ElseIf CurCusLabel = "Transaction Type" Then

            ' Transaction types are a fixed list of 21 entries. The first entry's text comes from
            ' Session("CMainCheck").
            dtBool.Columns.Add("BoolText")
            dtBool.Columns.Add("BoolDBvalue")

            drBool = dtBool.NewRow
            drBool("BoolText") = Session("CMainCheck")
            drBool("BoolDBvalue") = "0"
            dtBool.Rows.Add(drBool)

            drBool = dtBool.NewRow
            drBool("BoolText") = "EFT"
            drBool("BoolDBvalue") = "1"
            dtBool.Rows.Add(drBool)

            drBool = dtBool.NewRow
            drBool("BoolText") = "Transfer"
            drBool("BoolDBvalue") = "2"
            dtBool.Rows.Add(drBool)

            drBool = dtBool.NewRow
            drBool("BoolText") = "Deposit"
            drBool("BoolDBvalue") = "3"
            dtBool.Rows.Add(drBool)

            drBool = dtBool.NewRow
            drBool("BoolText") = "BillPay"
            drBool("BoolDBvalue") = "4"
            dtBool.Rows.Add(drBool)

            drBool = dtBool.NewRow
            drBool("BoolText") = "GENJRNL"
            drBool("BoolDBvalue") = "5"
            dtBool.Rows.Add(drBool)

            drBool = dtBool.NewRow
            drBool("BoolText") = "Bill"
            drBool("BoolDBvalue") = "6"
            dtBool.Rows.Add(drBool)

            drBool = dtBool.NewRow
            drBool("BoolText") = "BillCredit"
            drBool("BoolDBvalue") = "7"
            dtBool.Rows.Add(drBool)

            drBool = dtBool.NewRow
            drBool("BoolText") = "CREDMEMO"
            drBool("BoolDBvalue") = "8"
            dtBool.Rows.Add(drBool)

            drBool = dtBool.NewRow
            drBool("BoolText") = "CCCHARGE"
            drBool("BoolDBvalue") = "9"
            dtBool.Rows.Add(drBool)

            drBool = dtBool.NewRow
            drBool("BoolText") = "CCCREDIT"
            drBool("BoolDBvalue") = "10"
            dtBool.Rows.Add(drBool)

            drBool = dtBool.NewRow
            drBool("BoolText") = "Discount"
            drBool("BoolDBvalue") = "11"
            dtBool.Rows.Add(drBool)

            drBool = dtBool.NewRow
            drBool("BoolText") = "Invoice"
            drBool("BoolDBvalue") = "12"
            dtBool.Rows.Add(drBool)

            drBool = dtBool.NewRow
            drBool("BoolText") = "ITEMRCPT"
            drBool("BoolDBvalue") = "13"
            dtBool.Rows.Add(drBool)

            drBool = dtBool.NewRow
            drBool("BoolText") = "LIABCHK"
            drBool("BoolDBvalue") = "14"
            dtBool.Rows.Add(drBool)

            drBool = dtBool.NewRow
            drBool("BoolText") = "PAYCHK"
            drBool("BoolDBvalue") = "15"
            dtBool.Rows.Add(drBool)

            drBool = dtBool.NewRow
            drBool("BoolText") = "Payment"
            drBool("BoolDBvalue") = "16"
            dtBool.Rows.Add(drBool)

            drBool = dtBool.NewRow
            drBool("BoolText") = "STMTCHG"
            drBool("BoolDBvalue") = "17"
            dtBool.Rows.Add(drBool)

            drBool = dtBool.NewRow
            drBool("BoolText") = "RCPT"
            drBool("BoolDBvalue") = "18"
            dtBool.Rows.Add(drBool)

            drBool = dtBool.NewRow
            drBool("BoolText") = "TAXPMT"
            drBool("BoolDBvalue") = "19"
            dtBool.Rows.Add(drBool)

            drBool = dtBool.NewRow
            ' Rows are shown in the order added, so MNLINV (22) appears before OTHER (21). Nothing
            ' here uses the value 20.
            drBool("BoolText") = "MNLINV"
            drBool("BoolDBvalue") = "22"
            dtBool.Rows.Add(drBool)

            drBool = dtBool.NewRow
            drBool("BoolText") = "OTHER"
            drBool("BoolDBvalue") = "21"
            dtBool.Rows.Add(drBool)

            ValueField = "BoolDBvalue" 'TPTaskManagerChanges
            TextField = "BoolText" 'TPTaskManagerChanges

            ValueFieldSO = "Transaction Type"
            lExtraRowNumField = 0
            ExtraRowNum = 0

        ElseIf CurCusLabel = "Reference" Then

            ' Distinct non-NULL reference values from APTransactionTable.
            SQL = "SELECT DISTINCT Ref AS ID FROM APTransactionTable WHERE Ref IS NOT NULL ORDER BY Ref;"

            ValueField = "Ref" 'TPTaskManagerChanges

            ValueFieldSO = "Reference"
            lExtraRowNumField = 0
            ExtraRowNum = 0

        ElseIf CurCusLabel = "Payee" Then

            ' Distinct payee IDs, skipping both NULL and empty strings.
            SQL = "SELECT DISTINCT PayeeID AS ID FROM APTransactionTable WHERE PayeeID IS NOT NULL AND PayeeID  <> '' ORDER BY PayeeID;"

            ValueField = "PayeeID" 'TPTaskManagerChanges

            ValueFieldSO = "Payee"
            lExtraRowNumField = 0
            ExtraRowNum = 0

        ElseIf CurCusLabel = "Check Number" Then

            ' Distinct non-NULL check numbers from CheckDetails.
            SQL = "SELECT DISTINCT CheckNumber AS ID FROM CheckDetails WHERE CheckNumber IS NOT NULL ORDER BY CheckNumber;"

            ValueField = "CheckNumber" 'TPTaskManagerChanges

            ValueFieldSO = "Check Number"
            lExtraRowNumField = 0
            ExtraRowNum = 0

        ElseIf CurCusLabel = "To Print" Then

            ' To Print is offered as Yes (-1) or No (0).
            dtBool.Columns.Add("BoolText")
            dtBool.Columns.Add("BoolDBvalue")
            drBool = dtBool.NewRow
            drBool("BoolText") = "Yes"
            drBool("BoolDBvalue") = "-1"
            dtBool.Rows.Add(drBool)
            drBool = dtBool.NewRow
            drBool("BoolText") = "No"
            drBool("BoolDBvalue") = "0"
            dtBool.Rows.Add(drBool)

            ValueField = "BoolDBvalue" 'TPTaskManagerChanges
            TextField = "BoolText" 'TPTaskManagerChanges

            ValueFieldSO = "To Print"
            lExtraRowNumField = 0
            ExtraRowNum = 0

        ElseIf CurCusLabel = "Depositor" Then

            ' Distinct non-NULL depositor IDs from DepositDetails.
            SQL = "SELECT DISTINCT DepositorID AS ID FROM DepositDetails WHERE DepositorID IS NOT NULL ORDER BY DepositorID;"

            ValueField = "DepositorID" 'TPTaskManagerChanges

            ValueFieldSO = "Depositor"
            lExtraRowNumField = 0
            ExtraRowNum = 0

        ElseIf CurCusLabel = "Depositor Type" OrElse CurCusLabel = "Payee Type" Then

            ' Depositor and payee types are shown under the current custom labels: vendor label =
            ' 0, employee label = 1, client label = 2.
            dtBool.Columns.Add("BoolText")
            dtBool.Columns.Add("BoolDBvalue")
            drBool = dtBool.NewRow
            drBool("BoolText") = Session("VNDRCustonLabel")
            drBool("BoolDBvalue") = "0"
            dtBool.Rows.Add(drBool)
            drBool = dtBool.NewRow
            drBool("BoolText") = Session("gs_Employee_CusLabels_0")
            drBool("BoolDBvalue") = "1"
            dtBool.Rows.Add(drBool)
            drBool = dtBool.NewRow
            drBool("BoolText") = Session("Client_CustomLabel")
            drBool("BoolDBvalue") = "2"
            dtBool.Rows.Add(drBool)

            ValueField = "BoolDBvalue" 'TPTaskManagerChanges
            TextField = "BoolText" 'TPTaskManagerChanges

            ' Unlike the other branches, ValueFieldSO takes the combo's selected value (Text), not
            ' a fixed caption.
            ValueFieldSO = comboname.Text
            lExtraRowNumField = 0
            ExtraRowNum = 0

        ElseIf CurCusLabel = "Reference Number" Then

            ' Distinct reference numbers, skipping NULL and empty values.
            SQL = "SELECT DISTINCT ReferenceNum AS ID FROM TransactionTable WHERE ReferenceNum IS NOT NULL AND ReferenceNum <> '' ORDER BY ReferenceNum;"

            ValueField = "ReferenceNum" 'TPTaskManagerChanges

            ValueFieldSO = "Reference Number"
            lExtraRowNumField = 0
            ExtraRowNum = 0

        ElseIf CurCusLabel = "Referral Number" Then

            ' Distinct referral numbers, skipping NULL and empty values.
            SQL = "SELECT DISTINCT RFNumber AS ID FROM TransactionTable WHERE RFNumber IS NOT NULL AND RFNumber <> '' ORDER BY RFNumber;"

            ValueField = "RFNumber" 'TPTaskManagerChanges

            ValueFieldSO = "Referral Number"
            lExtraRowNumField = 0
            ExtraRowNum = 0

        ElseIf CurCusLabel = ViewState("fsSyncSoftware") & " " & "Synced" Then

            ' The synced label is built from ViewState("fsSyncSoftware"), so it matches only after
            ' the page has stored that name. With no name stored, the expected text is just "
            ' Synced".
            dtBool.Columns.Add("BoolText")
            dtBool.Columns.Add("BoolDBvalue")
            drBool = dtBool.NewRow
            drBool("BoolText") = "Yes"
            drBool("BoolDBvalue") = "-1"
            dtBool.Rows.Add(drBool)
            drBool = dtBool.NewRow
            drBool("BoolText") = "No"
            drBool("BoolDBvalue") = "0"
            dtBool.Rows.Add(drBool)

            ValueField = "BoolDBvalue"
            TextField = "BoolText"

            ValueFieldSO = ViewState("fsSyncSoftware") & " " & "Synced"
            lExtraRowNumField = 0
            ExtraRowNum = 0

        ElseIf CurCusLabel = "To Do Status" Then

            ' Distinct To Do statuses, skipping NULL and empty strings.
            SQL = "SELECT DISTINCT Status AS ID "
            SQL &= "FROM ToDoTable WHERE Status IS NOT NULL AND Status  <> '' ORDER BY Status;"
            ValueField = "Status"
            ValueFieldSO = "Status"

            lExtraRowNumField = 0
            ExtraRowNum = 0

        ElseIf CurCusLabel = "Payment Reference" Then

            ' Distinct payment references, skipping NULL and empty values.
            SQL = "SELECT DISTINCT PayRef AS ID "
            SQL &= "FROM Payment WHERE PayRef IS NOT NULL AND PayRef  <> '' ORDER BY PayRef;"
            ValueField = "PayRef"
            ValueFieldSO = "Pay Ref"

            lExtraRowNumField = 0
            ExtraRowNum = 0

        End If

        ' The row controls are cleared again before the Select Case assigns them.
        cmbFrom = Nothing
        cmbTo = Nothing
        OptRange = Nothing
        OptDiscrete = Nothing
        ImgListFrom = Nothing
        ImgListTo = Nothing
        TxtFrom = Nothing
        TxtTo = Nothing
        txtDiscrete = Nothing
        btnSelectItems = Nothing
        chk = Nothing
        Select Case comboname.ID.ToUpper()

            Case "CMBFIELD3"
                ' Row 1's from/to lists, radio buttons, discrete box, select button and checkbox
                ' belong together. Each case assigns one complete set, so the resets below touch a
                ' single row.
                cmbFrom = cmbFrom3
                cmbTo = cmbTo3
                OptRange = OptRange1
                OptDiscrete = OptDiscrete1
                txtDiscrete = txtDiscrete1
                btnSelectItems = btnSelectItems1
                chk = chk3
                'TPMultiCurr-Billing@Remove Currency combo data in RemoveDatatbl
                'otherwise when click on New button,it get cleared.
                fp_RemoveDataTbl("1")
                TxtFrom = TxtFrom1
                TxtTo = TxtTo1
                ImgListFrom = ImgListFrom1
                ImgListTo = ImgListTo1

            Case "CMBFIELD4"
                cmbFrom = cmbFrom4
                cmbTo = cmbTo4
                OptRange = OptRange2
                OptDiscrete = OptDiscrete2
                txtDiscrete = txtDiscrete2
                btnSelectItems = btnSelectItems2
                chk = chk4
                'TPMultiCurr-Billing@Remove Currency combo data in RemoveDatatbl
                'otherwise when click on New button,it get cleared.
                fp_RemoveDataTbl("2")
                TxtFrom = TxtFrom2
                TxtTo = TxtTo2
                ImgListFrom = ImgListFrom2
                ImgListTo = ImgListTo2

            Case "CMBFIELD5"
                cmbFrom = cmbFrom5
                cmbTo = cmbTo5
                OptRange = OptRange3
                OptDiscrete = OptDiscrete3
                txtDiscrete = txtDiscrete3
                btnSelectItems = btnSelectItems3
                chk = chk5
                'TPMultiCurr-Billing@Remove Currency combo data in RemoveDatatbl
                'otherwise when click on New button,it get cleared.
                fp_RemoveDataTbl("3")
                TxtFrom = TxtFrom3
                TxtTo = TxtTo3
                ImgListFrom = ImgListFrom3
                ImgListTo = ImgListTo3

            'TPMultiCurr-Billing@Changes for Currency field display
            Case "CMBFIELD6"
                cmbFrom = cmbFrom6
                cmbTo = cmbTo6
                OptRange = OptRange4
                OptDiscrete = OptDiscrete4
                txtDiscrete = txtDiscrete4
                btnSelectItems = btnSelectItems4
                chk = chk6
                'TPMultiCurr-Billing@Remove Currency combo data in RemoveDatatbl
                'otherwise when click on New button,it get cleared.
                fp_RemoveDataTbl("4")
                TxtFrom = TxtFrom4
                TxtTo = TxtTo4
                ImgListFrom = ImgListFrom4
                ImgListTo = ImgListTo4

            Case "CMBFIELD7"
                ' Rows 7 and 8 have only text boxes on the page: these lists are never shown.
                cmbFrom = New DropDownList
                ' These are fresh instances that are not added to the page. Setting Enabled,
                ' Visible or a data source on them below runs without error and affects nothing
                ' that is rendered.
                cmbTo = New DropDownList
                OptRange = OptRange5
                OptDiscrete = OptDiscrete5
                txtDiscrete = txtDiscrete5
                btnSelectItems = btnSelectItems5
                chk = chk7
                'TPMultiCurr-Billing@Remove Currency combo data in RemoveDatatbl
                'otherwise when click on New button,it get cleared.
                fp_RemoveDataTbl("5")
                TxtFrom = TxtFrom5
                TxtTo = TxtTo5
                ImgListFrom = ImgListFrom5
                ImgListTo = ImgListTo5

            Case "CMBFIELD8"
                cmbFrom = New DropDownList
                cmbTo = New DropDownList
                OptRange = OptRange6
                OptDiscrete = OptDiscrete6
                txtDiscrete = txtDiscrete6
                btnSelectItems = btnSelectItems6
                chk = chk8
                'TPMultiCurr-Billing@Remove Currency combo data in RemoveDatatbl
                'otherwise when click on New button,it get cleared.
                fp_RemoveDataTbl("6")
                TxtFrom = TxtFrom6
                TxtTo = TxtTo6
                ImgListFrom = ImgListFrom6
                ImgListTo = ImgListTo6
            'TPMultiCurr-Billing@End
        End Select


        ' Each field change returns the row to range mode. The lists are enabled, Range is
        ' checked, Discrete is cleared, the discrete box shows the "Select Items" placeholder and
        ' is disabled, and the selection button is off. Earlier choices for the row are discarded.
        cmbFrom.Enabled = True
        cmbTo.Enabled = True
        OptRange.Checked = True
        OptDiscrete.Checked = False
        txtDiscrete.Text = "Select Items"
        txtDiscrete.Enabled = False
        btnSelectItems.Enabled = False
        ' The row's checkbox is always ticked when a new field is chosen.
        chk.Checked = True
        ' Both bound text boxes are emptied, so a value typed for the previous field is not kept
        ' for the new one.
        TxtFrom.Text = Nothing 'Billing'TPMarked
        TxtTo.Text = Nothing 'Billing'TPMarked
        ' The grid panel is hidden with an inline display:none style, so it is still part of the
        ' page output.
        pnlgrid.Style.Add("display", "none")
        Dim dt As New DataTable
        ' The data source is picked in a fixed order: dtAllCombos, then dtBool, then the SQL. For
        ' example, Payment Method gives 14 rows from dtAllCombos, Billable gives 2 rows from
        ' dtBool, and a client ID field runs its query.
        If dtAllCombos.Rows.Count > 0 Then
            dt = dtAllCombos
        ElseIf dtBool.Rows.Count > 0 Then
            dt = dtBool
        Else
            ' The query runs on the Session connection. If no branch matched, SQL is empty, the
            ' fill raises an error, and the handler ends the sub with the row already reset. For
            ' query fields the same SQL runs again through gf_GetDataTable further down.
            Dim da As OleDbDataAdapter = New OleDbDataAdapter(SQL, CType(Session("cnGlobal"), OleDbConnection))
            da.Fill(dt)
            da.Dispose()
        End If


        ' The old data source is dropped before the lists are rebound for the new field.
        cmbFrom.DataSource = Nothing
        cmbTo.DataSource = Nothing

        ' A Nothing SelectedValue clears the current selection, so rebinding does not try to keep
        ' a value from the previous field's list.
        cmbFrom.SelectedValue = Nothing
        cmbTo.SelectedValue = Nothing

        'TPMultiComp@For checkboxlists also filling them with dt
        If dtAllCombos.Rows.Count > 0 Or dtBool.Rows.Count > 0 Then
            ' Only the fixed-table path uses the recorded column names. For Journal Type and
            ' Account Type these are real columns of the query, and for the hand-built tables they
            ' are the names given in Columns.Add.
            cmbFrom.DataTextField = TextField
            cmbFrom.DataValueField = ValueField

            cmbTo.DataTextField = TextField
            cmbTo.DataValueField = ValueField

            ' In list mode the text boxes and popup buttons are hidden and the from/to lists are
            ' shown. IsMulti records this choice for the binding step.
            TxtFrom.Visible = False 'Billing'TPMarked
            TxtTo.Visible = False 'Billing
            cmbFrom.Visible = True
            cmbTo.Visible = True
            ImgListFrom.Visible = False 'Billing
            ImgListTo.Visible = False 'Billing
            IsMulti = True

        Else
            ' In text mode the from/to lists are hidden. The text boxes and list buttons are shown
            ' and enabled, and the popup supplies the values.
            cmbFrom.Visible = False
            cmbTo.Visible = False
            'TPMarked@Start
            TxtFrom.Visible = True
            TxtTo.Visible = True
            ImgListFrom.Visible = True
            ImgListTo.Visible = True
            'TPMarked@End
            IsMulti = False
            ImgListFrom.Enabled = True
            ImgListTo.Enabled = True
            TxtFrom.Enabled = True
            TxtTo.Enabled = True

        End If

        'TPMultiComp@Booleons combo and  EmployeeID combo display CURRENT USER item.
        If ValueField = "EmployeeID" AndAlso Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
            ' Appends a "Current User" entry in the first column of the table for the employee and
            ' vendor ID lists, unless the user is SUPERVISOR. Those lists come from a query, so dt
            ' here is the adapter result.
            drPayMethod = dt.NewRow()
            drPayMethod(0) = "Current User"
            dt.Rows.Add(drPayMethod)
        End If
        'TPMultiComp@End

        If IsMulti Then
            ' Both lists are bound to the same table, so From and To offer identical entries.
            cmbFrom.DataSource = dt
            cmbFrom.DataBind()
            cmbTo.DataSource = dt
            cmbTo.DataBind()
        End If

        If Not IsMulti Then

            Dim CounterStr As String
            ' The last character of the combo ID is the field number, for example "5" from
            ' "cmbField5".
            CounterStr = comboname.ID.Substring(comboname.ID.Length - 1, 1)
            ' Subtracting 2 turns the field number into the row number by implicit conversion. "5"
            ' - 2 gives 3, which is stored back as the string "3", so cmbField3 to cmbField8
            ' become 1 to 6.
            CounterStr = CounterStr - 2

            'Billing@ Adding this condition because this was taking last table (Already filled tablecount)
            'from session if you delete a combo field and try to populate that with
            ' datasource.So in GetReports function upto 7 tables are getting retained in session.
            Session("FilterComboTableAjax" & CounterStr) = Nothing

            Dim dtAll As DataTable 'Billing

            'TPMultiCompChanges@Custom function which takes SQL as a input.
            ocnGlobal = Session("CnGlobal")
            ' The query result is loaded again through gf_GetDataTable. This table, not the
            ' adapter result, is what gets stored for the popup list.
            dtAll = gf_GetDataTable(ocnGlobal, SQL, 1, 50, Session("MaximumRecords"), True)

            'TPMultiComp@Booleons combo and  EmployeeID combo display CURRENT USER item.
            If ValueField = "EmployeeID" AndAlso Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                ' The same "Current User" row is added to the stored table as well, so it is
                ' offered for employee and vendor ID fields.
                Dim dr As DataRow
                dr = dtAll.NewRow()
                dr(0) = "Current User"
                dtAll.Rows.Add(dr)
            End If

            ' The table is stored under a key that ends with the row number, for example
            ' FilterComboTableAjax3 for cmbField5.
            Session("FilterComboTableAjax" & CounterStr) = dtAll 'Billing'TPMarked

            Dim sRepFieldAjax As String
            ' For rows 7 and 8 the selected value holds several parts separated by "^". Only the
            ' first part is passed on as the report field name, so "X^Y" gives "X".
            If comboname.ID = "cmbField7" OrElse comboname.ID = "cmbField8" Then
                Dim Arr() As String
                Dim lRepField As String
                Arr = comboname.Text.Split("^"c)
                lRepField = Arr(0)
                ' gf_GetReportFieldAjaxName turns the field into the name sent as ReqObj to the
                ' popup.
                sRepFieldAjax = gf_GetReportFieldAjaxName(lRepField)
            Else
                sRepFieldAjax = gf_GetReportFieldAjaxName(comboname.Text)
            End If

            ' Clicking From opens frmList.aspx in a window named List_Form. The URL carries the
            ' field name (ReqObj), the skip-employee-control flag and the ID of the text box to
            ' receive the choice (reqtextbxName). Focusing the window brings it forward.
            ImgListFrom.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=Reports&SkipEmployeeControl=" & Session("fb_SkipEmployeeControl") & "&ReqObj=" & sRepFieldAjax & "&reqtextbxName=" & TxtFrom.ID & "&flts=false','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();")
            ' The To button builds the same URL but passes TxtTo's ID. Because it uses the same
            ' window name, both buttons reuse one popup window.
            ImgListTo.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=Reports&SkipEmployeeControl=" & Session("fb_SkipEmployeeControl") & "&ReqObj=" & sRepFieldAjax & "&reqtextbxName=" & TxtTo.ID & "&flts=false','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();")
            ' Hover handlers swap each list button between List.gif and ListGlow.gif through
            ' btn_onmouseover and btn_onmouseout.
            ImgListFrom.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/ListGlow.gif')")
            ImgListFrom.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/List.gif')")
            ImgListTo.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/ListGlow.gif')")
            ImgListTo.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/List.gif')")

        End If

        ' Leaves before the label, so the normal path does not run into the error handler.
        Exit Sub
' The handler contains no statements. An error anywhere after On Error ends the sub silently, with
' any control changes already made still in place.
ErrHandler:
    End Sub
    'TPAdd End

End Class
