' Renames or merges the ID of a record, or of a group, for the entity type picked in
' SelectIDtoChange. Update_ID runs the steps in a fixed order. It stops while other BQUsers rows
' exist, then checks the old, new or merge IDs. It uses the session table "SelectedDataDatable" to
' decide whether the old ID is a group. It then turns away reserved, duplicate, badly formed or
' overlong new IDs. Once the checks pass, it logs the change, calls the update routine for that
' type and refreshes the list through the selection handler. The fields fb_IsGroup, f_lsLogTable
' and sBQTableName, and the session values for the connection, user and data provider, link it to
' the rest of the page class. No update routine runs for input that fails a check.
Imports WebSuite.mdlGProc
Partial Public Class ChangeID
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Returns no value and reports each rejection through Alert.Show or a client script block, so
    ''' the only result a caller can see is the database change and the cleared text boxes.
    ''' </summary>
    Private Sub Update_ID()
        Try
            Dim ds As DataSet
            Dim lsTIDString As String
            Dim li_MaxChars As Integer
            Dim lsNewIdLabel As String
            Dim lsOldID As String
            Dim lsNewID As String
            Dim ClientSQLfields As String
            Dim lsBQTableName As String
            Dim DRarray() As DataRow
            Dim li_MaxCompStrLength As Integer
            Dim i_userCount As Integer

            Dim sSQL As String
            Dim sMsg As String
            Dim sMergeMsg As String
            Dim lsMergeLinkedSQL As String
            Dim lsMergeLinked As String
            Dim liNoOfChars As Integer
            Dim liPosition As Integer
            Dim lsTmp As String
            Dim lsCustomLabel As String
            Dim lsSelectedGroupID As String
            Dim lsGridBQID As String
            Dim lb_changeIDExists As Boolean
            ' Starts False so that SFS, EFS, Budget and Estimate, which never query the database
            ' here, are judged at the duplicate test by DRarray alone.
            lb_changeIDExists = False

            '--------------------
            sSQL = "SELECT COUNT(EmployeeID) FROM BQUsers WHERE EmployeeID NOT IN ( '" & Replace(CStr(Session("gs_UserID")), "'", "''") & "');"
            ' Counts BQUsers rows other than the current user. The change goes ahead only when that
            ' count is 0 and stops at 1 or more. Single quotes in the user ID are doubled to
            ' keep the SQL literal intact.
            i_userCount = gf_ExecuteQueryScalar(sSQL, CType(Session("cnGlobal"), OleDb.OleDbConnection))
            If i_userCount > 0 Then
                Alert.Show("Make sure all the users are logged off and then try again!", "alert")
                Exit Sub
            End If

            ' A merge of a record into itself ends silently with no alert, because the two IDs
            ' match once they are trimmed.
            If chkMerge.Checked = True AndAlso CmbMergeID.Text.Trim = txtOldID.Text.Trim Then
                Exit Sub
            End If
            If chkMerge.Checked = True Then
                ' The merge target is cleaned before the emptiness test, so a value that cleaning
                ' reduces to blanks is reported as missing.
                CmbMergeID.Text = gf_CleanString2(CmbMergeID.Text)
                If txtOldID.Text.Trim = "" Or CmbMergeID.Text.Trim = "" Then
                    Alert.Show("Both the Old ID and Merge ID must be entered before attempting to Merge.", "alert")
                    Exit Sub
                End If
                lsMergeLinkedSQL = ""
                sMergeMsg = ""
                ' Builds a query that returns 1 when any of the four accounting link columns is
                ' non-null and 0 otherwise. The Jet branch uses SWITCH because Jet SQL has no
                ' CASE, and other providers get the CASE form. Employee and Vendor both read the
                ' Employee table.
                If SelectIDtoChange.SelectedValue = "Client" Then
                    If Session("gs_DataProvider").ToUpper = "JET" Then
                        lsMergeLinkedSQL = "Select SWITCH(Not (QBLinkID Is Null AND ptlinkid Is Null AND  MYOBLinkID Is Null AND SBAlinkID Is Null),1, (QBLinkID Is Null AND ptlinkid Is Null AND  MYOBLinkID Is Null AND SBAlinkID Is Null),0) AS Linked From Client Where ClientID ='" & gf_CleanString(txtOldID.Text.Trim()) & "'"
                    Else
                        lsMergeLinkedSQL = "Select Linked = CASE WHEN Client.QBLinkID IS NULL AND ptlinkid Is Null AND  MYOBLinkID Is Null AND SBAlinkID Is Null THEN 0 ELSE 1 END From Client Where ClientID ='" & gf_CleanString(txtOldID.Text.Trim()) & "'"
                    End If
                    sMergeMsg = "The " & Session("Client_CustomLabel") & " record being merged is linked to Accounting Software. Are you sure you want to merge it with " & CmbMergeID.Text.Trim() & "?"
                    li_MaxCompStrLength = 65
                ElseIf SelectIDtoChange.SelectedValue = "Project" Then
                    If Session("gs_DataProvider").ToUpper = "JET" Then
                        lsMergeLinkedSQL = "Select SWITCH(Not (QBLinkID Is Null AND ptlinkid Is Null AND  MYOBLinkID Is Null AND SBAlinkID Is Null),1, (QBLinkID Is Null AND ptlinkid Is Null AND  MYOBLinkID Is Null AND SBAlinkID Is Null),0) AS Linked From Project Where ProjectID ='" & gf_CleanString(txtOldID.Text.Trim()) & "'"
                    Else
                        lsMergeLinkedSQL = "Select Linked = CASE WHEN Project.QBLinkID IS NULL AND ptlinkid Is Null AND  MYOBLinkID Is Null AND SBAlinkID Is Null THEN 0 ELSE 1 END From Project Where ProjectID ='" & gf_CleanString(txtOldID.Text.Trim()) & "'"
                    End If
                    sMergeMsg = "The " & Session("gs_Project_CusLabels_0") & " record being merged is linked to Accounting Software. Are you sure you want to merge it with " & CmbMergeID.Text.Trim() & "?"
                    li_MaxCompStrLength = 65
                ElseIf SelectIDtoChange.SelectedValue = "Activity" Then
                    If Session("gs_DataProvider").ToUpper = "JET" Then
                        lsMergeLinkedSQL = "Select SWITCH(Not (QBLinkID Is Null AND ptlinkid Is Null AND  MYOBLinkID Is Null AND SBAlinkID Is Null),1, (QBLinkID Is Null AND ptlinkid Is Null AND  MYOBLinkID Is Null AND SBAlinkID Is Null),0) AS Linked From Activity Where ActivityID ='" & gf_CleanString(txtOldID.Text.Trim()) & "'"
                    Else
                        lsMergeLinkedSQL = "Select Linked = CASE WHEN Activity.QBLinkID IS NULL AND ptlinkid Is Null AND  MYOBLinkID Is Null AND SBAlinkID Is Null THEN 0 ELSE 1 END From Activity Where ActivityID ='" & gf_CleanString(txtOldID.Text.Trim()) & "'"
                    End If
                    sMergeMsg = "The " & Session("Activity_CustomLabel") & " record being merged is linked to Accounting Software. Are you sure you want to merge it with " & CmbMergeID.Text.Trim() & "?"
                    li_MaxCompStrLength = 65
                ElseIf SelectIDtoChange.SelectedValue = "Expense" Then
                    If Session("gs_DataProvider").ToUpper = "JET" Then
                        lsMergeLinkedSQL = "Select SWITCH(Not (QBLinkID Is Null AND ptlinkid Is Null AND  MYOBLinkID Is Null AND SBAlinkID Is Null),1, (QBLinkID Is Null AND ptlinkid Is Null AND  MYOBLinkID Is Null AND SBAlinkID Is Null),0) AS Linked From Expense Where ExpID ='" & gf_CleanString(txtOldID.Text.Trim()) & "'"
                    Else
                        lsMergeLinkedSQL = "Select Linked = CASE WHEN Expense.QBLinkID IS NULL AND ptlinkid Is Null AND  MYOBLinkID Is Null AND SBAlinkID Is Null THEN 0 ELSE 1 END From Expense Where ExpID ='" & gf_CleanString(txtOldID.Text.Trim()) & "'"
                    End If
                    sMergeMsg = "The " & Session("EC_CustomLabel") & " record being merged is linked to Accounting Software. Are you sure you want to merge it with " & CmbMergeID.Text.Trim() & "?"
                    li_MaxCompStrLength = 65
                ElseIf SelectIDtoChange.SelectedValue = "Employee" Or SelectIDtoChange.SelectedValue = "Vendor" Then
                    If Session("gs_DataProvider").ToUpper = "JET" Then
                        lsMergeLinkedSQL = "Select SWITCH(Not (QBLinkID Is Null AND ptlinkid Is Null AND  MYOBLinkID Is Null AND SBAlinkID Is Null),1, (QBLinkID Is Null AND ptlinkid Is Null AND  MYOBLinkID Is Null AND SBAlinkID Is Null),0) AS Linked From Employee Where EmployeeID ='" & gf_CleanString(txtOldID.Text.Trim()) & "'"
                    Else
                        lsMergeLinkedSQL = "Select Linked = CASE WHEN Employee.QBLinkID IS NULL AND ptlinkid Is Null AND  MYOBLinkID Is Null AND SBAlinkID Is Null THEN 0 ELSE 1 END From Employee Where EmployeeID ='" & gf_CleanString(txtOldID.Text.Trim()) & "'"
                    End If
                    If SelectIDtoChange.SelectedValue = "Employee" Then
                        sMergeMsg = "The " & Session("gs_Employee_CusLabels_0") & " record being merged is linked to Accounting Software. Are you sure you want to merge it with " & CmbMergeID.Text.Trim() & "?"
                    Else
                        sMergeMsg = "The " & Session("gs_Employee_CusLabels_0") & " record being merged is linked to Accounting Software. Are you sure you want to merge it with " & CmbMergeID.Text.Trim() & "?"
                    End If
                End If
                ' The scalar result is compared as text against "0".
                lsMergeLinked = gf_ExecuteQueryScalar(lsMergeLinkedSQL, CType(Session("cnGlobal"), OleDb.OleDbConnection))
                If (lsMergeLinked <> "0") Then
                End If
                ' Sets 65 as the length cap for a merge. The type branches below can replace it,
                ' for example 31 for an Activity that is not a group.
                li_MaxCompStrLength = 65
            ElseIf txtOldID.Text.Trim = "" Or txtNewID.Text.Trim = "" Then
                Alert.Show("Both the Old ID and New ID must be entered before attempting to change.", "alert")
                Exit Sub
            End If

            ' Each filter picks the rows of the session table that have IsGroup = -1 and whose ID
            ' column equals the old ID. Quotes are doubled so the DataTable.Select expression
            ' stays valid, for example O'Neil becomes 'O''Neil'.
            lsSelectedGroupID = ""
            Select Case SelectIDtoChange.SelectedValue
                Case "Employee"
                    lsSelectedGroupID = "(IsGroup = -1) AND (EmployeeID='" & txtOldID.Text.Replace("'", "''") & "')"
                Case "Client"
                    lsSelectedGroupID = "(IsGroup = -1) AND (ClientID='" & txtOldID.Text.Replace("'", "''") & "')"
                Case "Vendor"
                    lsSelectedGroupID = "(IsGroup = -1) AND (EmployeeID='" & txtOldID.Text.Replace("'", "''") & "')"
                Case "Project"
                    lsSelectedGroupID = "(IsGroup = -1) AND (ProjectID='" & txtOldID.Text.Replace("'", "''") & "')"
                Case "Activity"
                    lsSelectedGroupID = "(IsGroup = -1) AND (ActivityID='" & txtOldID.Text.Replace("'", "''") & "')"
                Case "Expense"
                    lsSelectedGroupID = "(IsGroup = -1) AND (ExpID='" & txtOldID.Text.Replace("'", "''") & "')"
            End Select

            ' fb_IsGroup then decides which table the duplicate query uses, the length cap and the
            ' label written to the event log.
            DRarray = DirectCast(Session("SelectedDataDatable"), DataTable).Select(lsSelectedGroupID)
            If DRarray.Length > 0 Then
                fb_IsGroup = True
            Else
                fb_IsGroup = False
            End If

            If chkMerge.Checked = False Then
                If (txtNewID.Text.Trim() = "") Then Exit Sub
                ' The reserved text is compared exactly after trimming.
                If txtNewID.Text.Trim = "_Add New ..." Then
                    Alert.Show("Add New ... is a reserved word in Web Suite, So don't use it as ID", "alert")
                    Exit Sub
                End If
            Else
                ' In a merge the target takes the place of the new ID, so every later check, the
                ' log and the update routines read it from txtNewID.
                txtNewID.Text = CmbMergeID.Text.Trim
            End If
            If SelectIDtoChange.SelectedValue = "Client" Then
                ' A duplicate is looked for in both the session table and the database. Group IDs
                ' are checked against ClientGroup with a 15-character cap, and plain IDs against
                ' Client with a 65-character cap.
                DRarray = DirectCast(Session("SelectedDataDatable"), DataTable).Select("ClientID = '" & txtNewID.Text.Trim().Replace("'", "''") & "'")
                If Not fb_IsGroup Then
                    lb_changeIDExists = (gf_ExecuteQueryScalar("SELECT COUNT(ClientID) FROM Client WHERE ClientID ='" & txtNewID.Text.Trim().Replace("'", "''") & "';", CType(Session("cnGlobal"), OleDb.OleDbConnection)) <> "0")
                    li_MaxCompStrLength = 65
                Else
                    lb_changeIDExists = (gf_ExecuteQueryScalar("SELECT COUNT(CGID) FROM ClientGroup WHERE CGID ='" & txtNewID.Text.Trim().Replace("'", "''") & "';", CType(Session("cnGlobal"), OleDb.OleDbConnection)) <> "0")
                    li_MaxCompStrLength = 15
                End If
            End If

            If SelectIDtoChange.SelectedValue = "Employee" Or SelectIDtoChange.SelectedValue = "Vendor" Then
                ' SUPERVISOR matches after trimming and uppercasing. CURRENTUSER matches after
                ' every space is removed, so "Current User" is also rejected.
                If txtNewID.Text.Trim.ToUpper = "SUPERVISOR" Then
                    Alert.Show("SUPERVISOR is a reserved ID. Please use a different ID", "alert")
                    Exit Sub
                ElseIf txtNewID.Text.Replace(" ", "").ToUpper = "CURRENTUSER" Then
                    ' This case shows its alert through a registered client script block instead
                    ' of Alert.Show.
                    Page.ClientScript.RegisterClientScriptBlock(GetType(ChangeID), "Alert Message", "<script language=Javascript> alert('Current User is a reserved ID. Please use a different ID'); </script>")
                    Exit Sub
                End If
                ' Group IDs for Employee and Vendor are checked against EmployeeGroup with a
                ' 15-character cap, and plain IDs against Employee with a 65-character cap.
                DRarray = DirectCast(Session("SelectedDataDatable"), DataTable).Select("EmployeeID = '" & txtNewID.Text.Trim().Replace("'", "''") & "'")
                If Not fb_IsGroup Then
                    lb_changeIDExists = (gf_ExecuteQueryScalar("SELECT COUNT(EmployeeID) FROM Employee WHERE EmployeeID ='" & txtNewID.Text.Trim().Replace("'", "''") & "';", CType(Session("cnGlobal"), OleDb.OleDbConnection)) <> "0")
                    li_MaxCompStrLength = 65
                Else
                    lb_changeIDExists = (gf_ExecuteQueryScalar("SELECT COUNT(EGID) FROM EmployeeGroup WHERE EGID ='" & txtNewID.Text.Trim().Replace("'", "''") & "';", CType(Session("cnGlobal"), OleDb.OleDbConnection)) <> "0")
                    li_MaxCompStrLength = 15
                End If
            End If
            ' SFS and EFS are checked only against the session table, with a cap of 10 characters.
            If SelectIDtoChange.SelectedValue = "SFS" Then
                DRarray = DirectCast(Session("SelectedDataDatable"), DataTable).Select("FSID = '" & txtNewID.Text.Trim().Replace("'", "''") & "'")
                li_MaxCompStrLength = 10
            End If
            If SelectIDtoChange.SelectedValue = "EFS" Then
                DRarray = DirectCast(Session("SelectedDataDatable"), DataTable).Select("FSExpID = '" & txtNewID.Text.Trim().Replace("'", "''") & "'")
                li_MaxCompStrLength = 10
            End If

            ' Project, Activity and Expense IDs take the form code:phase, with at most one colon
            ' and never at the start. Project allows 10 characters after the colon, and Activity
            ' and Expense allow 15.
            If SelectIDtoChange.SelectedValue = "Project" Or SelectIDtoChange.SelectedValue = "Activity" Or SelectIDtoChange.SelectedValue = "Expense" Then
                lsTIDString = txtNewID.Text.Trim()

                ' InStr gives the colon's position counting from 1, or 0 when there is none.
                ' Substring counts from 0, so passing that same number starts the text just after
                ' the colon. For example, with Project "ABC:12345678901", InStr gives 4,
                ' Substring(4) is "12345678901", and its length of 11 is over 10, so it is
                ' rejected.
                liNoOfChars = InStr(1, lsTIDString, ":")
                If SelectIDtoChange.SelectedValue = "Project" Then
                    li_MaxChars = 10
                Else
                    li_MaxChars = 15
                End If
                ' With no colon, liNoOfChars is 0 and the condition is False, so the after-colon
                ' length test does not apply.
                If (lsTIDString.Substring(liNoOfChars).Trim.Length > li_MaxChars And liNoOfChars <> 0) Then
                    Alert.Show("Number of characters after colon can not be more than " & li_MaxChars & " characters...!", "alert")
                    txtNewID.Focus()
                    Exit Sub
                Else
                    If liNoOfChars > 0 Then
                        ' For example, ":X" gives position 1 and is rejected.
                        If liNoOfChars = 1 Then
                            Alert.Show("You cannot enter a colon at the begining", "alert")
                            txtNewID.Focus()
                            Exit Sub
                        End If
                        ' The search resumes just past the first colon. For "A:B:C" the first
                        ' colon is at 2, and a search from 3 finds a second one at 4, so the ID is
                        ' rejected.
                        liPosition = liNoOfChars + 1
                        liNoOfChars = InStr(liPosition, lsTIDString, ":")
                        If (liNoOfChars > 0) Then
                            Alert.Show("You can only use colon once, to separate Project code and phase", "alert")
                            txtNewID.Focus()
                            Exit Sub
                        End If
                    Else
                        ' An ID with no colon gets one added, so "ABC" becomes "ABC:". The
                        ' duplicate and length checks below test this form, so the added colon
                        ' counts toward the cap.
                        lsTmp = lsTIDString & ":"
                        txtNewID.Text = lsTmp
                    End If
                End If
                If SelectIDtoChange.SelectedValue = "Project" Then
                    ' Project IDs are capped at 65 characters whether or not they are groups, and
                    ' group IDs are checked against ProjectGroup.
                    DRarray = DirectCast(Session("SelectedDataDatable"), DataTable).Select("ProjectID = '" & txtNewID.Text.Trim().Replace("'", "''") & "'")
                    If Not fb_IsGroup Then
                        lb_changeIDExists = (gf_ExecuteQueryScalar("SELECT COUNT(ProjectID) FROM Project WHERE ProjectID ='" & txtNewID.Text.Trim().Replace("'", "''") & "';", CType(Session("cnGlobal"), OleDb.OleDbConnection)) <> "0")
                        li_MaxCompStrLength = 65
                    Else
                        lb_changeIDExists = (gf_ExecuteQueryScalar("SELECT COUNT(PGID) FROM ProjectGroup WHERE PGID ='" & txtNewID.Text.Trim().Replace("'", "''") & "';", CType(Session("cnGlobal"), OleDb.OleDbConnection)) <> "0")
                        li_MaxCompStrLength = 65
                    End If
                End If
                If SelectIDtoChange.SelectedValue = "Activity" Then
                    ' Activity IDs are capped at 31 characters, or at 15 for a group checked
                    ' against ActivityGroup.
                    DRarray = DirectCast(Session("SelectedDataDatable"), DataTable).Select("ActivityID = '" & txtNewID.Text.Trim().Replace("'", "''") & "'")
                    If Not fb_IsGroup Then
                        lb_changeIDExists = (gf_ExecuteQueryScalar("SELECT COUNT(ActivityID) FROM Activity WHERE ActivityID ='" & txtNewID.Text.Trim().Replace("'", "''") & "';", CType(Session("cnGlobal"), OleDb.OleDbConnection)) <> "0")
                        li_MaxCompStrLength = 31
                    Else
                        lb_changeIDExists = (gf_ExecuteQueryScalar("SELECT COUNT(AGID) FROM ActivityGroup WHERE AGID ='" & txtNewID.Text.Trim().Replace("'", "''") & "';", CType(Session("cnGlobal"), OleDb.OleDbConnection)) <> "0")
                        li_MaxCompStrLength = 15
                    End If

                End If
                If SelectIDtoChange.SelectedValue = "Expense" Then
                    ' Expense IDs are capped at 31 characters, or at 15 for a group checked
                    ' against ExpenseGroup.
                    DRarray = DirectCast(Session("SelectedDataDatable"), DataTable).Select("ExpID = '" & txtNewID.Text.Trim().Replace("'", "''") & "'")
                    If Not fb_IsGroup Then
                        lb_changeIDExists = (gf_ExecuteQueryScalar("SELECT COUNT(ExpID) FROM Expense WHERE ExpID ='" & txtNewID.Text.Trim().Replace("'", "''") & "';", CType(Session("cnGlobal"), OleDb.OleDbConnection)) <> "0")
                        li_MaxCompStrLength = 31
                    Else
                        lb_changeIDExists = (gf_ExecuteQueryScalar("SELECT COUNT(XGID) FROM ExpenseGroup WHERE XGID ='" & txtNewID.Text.Trim().Replace("'", "''") & "';", CType(Session("cnGlobal"), OleDb.OleDbConnection)) <> "0")
                        li_MaxCompStrLength = 15
                    End If
                End If
            End If

            ' Budget and Estimate both search the BudgetID column of the session table, with a cap
            ' of 21 characters.
            If SelectIDtoChange.SelectedValue = "Budget" Then
                DRarray = DirectCast(Session("SelectedDataDatable"), DataTable).Select("BudgetID = '" & txtNewID.Text.Trim().Replace("'", "''") & "'")
                li_MaxCompStrLength = 21
            End If
            If SelectIDtoChange.SelectedValue = "Estimate" Then
                DRarray = DirectCast(Session("SelectedDataDatable"), DataTable).Select("BudgetID = '" & txtNewID.Text.Trim().Replace("'", "''") & "'")
                li_MaxCompStrLength = 21
            End If

            ' A merge skips both existence tests. Otherwise a match in the session table or in the
            ' database stops the change.
            If Not chkMerge.Checked AndAlso (DRarray.Length > 0 Or lb_changeIDExists) Then
                Alert.Show("The new ID you entered already exists.", "alert")
                Exit Sub
            ElseIf Not chkMerge.Checked AndAlso (SelectIDtoChange.SelectedValue = "Employee" Or SelectIDtoChange.SelectedValue = "Vendor") AndAlso gf_ExecuteQueryScalar("SELECT COUNT(EmployeeID) FROM EMPLOYEE WHERE EmployeeID ='" & txtNewID.Text.Trim().Replace("'", "''") & "';", CType(Session("cnGlobal"), OleDb.OleDbConnection)) <> "0" Then
                Alert.Show("The new ID you entered already exists.", "alert")
                Exit Sub
            End If
            ' The length is checked after the colon is added. For example, a 31-character Activity
            ' ID with no colon becomes 32 characters and is rejected.
            If txtNewID.Text.Trim.Length > li_MaxCompStrLength Then
                Alert.Show("The new ID cannot be greater than " & li_MaxCompStrLength.ToString & " characters", "alert")
                Exit Sub
            End If
            ' Reset before the updates. A change-history record is written at the end only when
            ' this value is not empty.
            sBQTableName = ""

            ' Captures the trimmed IDs before the boxes are cleared, for use in the history
            ' record.
            lsOldID = txtOldID.Text.Trim()
            lsNewID = txtNewID.Text.Trim()
            If SelectIDtoChange.SelectedValue = "Client" Then
                If Not fb_IsGroup Then
                    f_lsLogTable = "Client"
                Else
                    f_lsLogTable = "Client Group"
                End If

                ' The log entry is written before the update, so it remains even if the update
                ' throws and the exception is caught below.
                mdlGProc.WriteToEventLogFile(Session("gs_UserID").ToString, "Client", "Update", f_lsLogTable & "  ~Old ID :" & txtOldID.Text.Trim() & "  | New ID :" & txtNewID.Text.Trim())

                ' The update routines take no arguments. They run while txtOldID and txtNewID
                ' still hold the IDs, because the boxes are cleared only at the end.
                fp_UpdateClientID()

                ' Refreshes the page by calling the selection handler directly, passing the list
                ' item paired with this type as the sender.
                SelectIDtoChange_SelectedIndexChanged(SelectIDtoChange.Items(0), System.EventArgs.Empty)
            End If
            If SelectIDtoChange.SelectedValue = "Employee" Or SelectIDtoChange.SelectedValue = "Vendor" Then
                If SelectIDtoChange.SelectedValue = "Employee" Then
                    If Not fb_IsGroup Then
                        f_lsLogTable = "Employee"
                    Else
                        f_lsLogTable = "Employee Group"
                    End If

                    mdlGProc.WriteToEventLogFile(Session("gs_UserID").ToString, "Employee", "Update", f_lsLogTable & "  ~Old ID :" & txtOldID.Text.Trim() & "  | New ID :" & txtNewID.Text.Trim())
                End If
                If SelectIDtoChange.SelectedValue = "Vendor" Then
                    If Not fb_IsGroup Then
                        f_lsLogTable = "Vendor"
                    Else
                        f_lsLogTable = "Vendor Group"
                    End If

                    mdlGProc.WriteToEventLogFile(Session("gs_UserID").ToString, "Vendor", "Update", f_lsLogTable & "  ~Old ID :" & txtOldID.Text.Trim() & "  | New ID :" & txtNewID.Text.Trim())
                End If
                fp_UpdateEmployeeID()
                ' Employee and Vendor share fp_UpdateEmployeeID. The refresh then passes item 2
                ' for Employee and item 7 for Vendor.
                SelectIDtoChange_SelectedIndexChanged(SelectIDtoChange.Items(2), System.EventArgs.Empty)
                If SelectIDtoChange.SelectedValue = "Employee" Then
                    SelectIDtoChange_SelectedIndexChanged(SelectIDtoChange.Items(2), System.EventArgs.Empty)
                ElseIf SelectIDtoChange.SelectedValue = "Vendor" Then
                    SelectIDtoChange_SelectedIndexChanged(SelectIDtoChange.Items(7), System.EventArgs.Empty)
                End If
            End If
            If SelectIDtoChange.SelectedValue = "Budget" Or SelectIDtoChange.SelectedValue = "Estimate" Then
                If SelectIDtoChange.SelectedValue = "Budget" Then
                    mdlGProc.WriteToEventLogFile(Session("gs_UserID").ToString, "Budget", "Update", f_lsLogTable & "  ~Old ID :" & txtOldID.Text.Trim() & "  | New ID :" & txtNewID.Text.Trim())
                    ' One routine serves both types: True is passed for Budget and False for
                    ' Estimate.
                    fp_UpdateBudgetID(True)
                End If
                If SelectIDtoChange.SelectedValue = "Estimate" Then
                    mdlGProc.WriteToEventLogFile(Session("gs_UserID").ToString, "Estimate", "Update", f_lsLogTable & "  ~Old ID :" & txtOldID.Text.Trim() & "  | New ID :" & txtNewID.Text.Trim())
                    fp_UpdateBudgetID(False)
                End If
                If SelectIDtoChange.SelectedValue = "Budget" Then
                    SelectIDtoChange_SelectedIndexChanged(SelectIDtoChange.Items(4), System.EventArgs.Empty)
                End If
                If SelectIDtoChange.SelectedValue = "Estimate" Then
                    SelectIDtoChange_SelectedIndexChanged(SelectIDtoChange.Items(9), System.EventArgs.Empty)
                End If
            End If
            If SelectIDtoChange.SelectedValue = "Project" Then
                If Not fb_IsGroup Then
                    f_lsLogTable = "Project"
                Else
                    f_lsLogTable = "Project Group"
                End If

                mdlGProc.WriteToEventLogFile(Session("gs_UserID").ToString, "Project", "Update", f_lsLogTable & "  ~Old ID :" & txtOldID.Text.Trim() & "  | New ID :" & txtNewID.Text.Trim())

                fp_UpdateProjectID()
                SelectIDtoChange_SelectedIndexChanged(SelectIDtoChange.Items(5), System.EventArgs.Empty)
            End If
            If SelectIDtoChange.SelectedValue = "Activity" Then
                ' The reserved activity IDs are compared with the old ID in upper case, so they
                ' match only if they are stored in upper case in the session. A match shows an
                ' alert and skips the log and the update without exiting, so the boxes are still
                ' cleared below.
                If txtOldID.Text.Trim.ToUpper = Session("gs_DefaultGENVAC") Or txtOldID.Text.Trim.ToUpper = Session("gs_DefaultGENSICK") Or txtOldID.Text.Trim.ToUpper = Session("gs_DefaultGENHOL") Or txtOldID.Text.Trim.ToUpper = Session("gs_DefaultGENCOMP") Then
                    Alert.Show(txtOldID.Text.Trim.ToUpper & " is reserved ActivityID. You cannot change it.", "alert")
                Else
                    If Not fb_IsGroup Then
                        f_lsLogTable = "Activity"
                    Else
                        f_lsLogTable = "Activity Group"
                    End If

                    mdlGProc.WriteToEventLogFile(Session("gs_UserID").ToString, "Activity", "Update", f_lsLogTable & "  ~Old ID :" & txtOldID.Text.Trim() & "  | New ID :" & txtNewID.Text.Trim())

                    fp_UpdateActivityID()

                    SelectIDtoChange_SelectedIndexChanged(SelectIDtoChange.Items(1), System.EventArgs.Empty)
                End If
            End If

            If SelectIDtoChange.SelectedValue = "Expense" Then
                If Not fb_IsGroup Then
                    f_lsLogTable = "Expense"
                Else
                    f_lsLogTable = "Expense Group"
                End If

                mdlGProc.WriteToEventLogFile(Session("gs_UserID").ToString, "Expense", "Update", f_lsLogTable & "  ~Old ID :" & txtOldID.Text.Trim() & "  | New ID :" & txtNewID.Text.Trim())

                fp_UpdateExpenseID()

                SelectIDtoChange_SelectedIndexChanged(SelectIDtoChange.Items(6), System.EventArgs.Empty)
            End If

            If SelectIDtoChange.SelectedValue = "SFS" Then
                ' SFS and EFS have no group distinction, so no table label is chosen before
                ' logging.
                mdlGProc.WriteToEventLogFile(Session("gs_UserID").ToString, "SFS", "Update", f_lsLogTable & "  ~Old ID :" & txtOldID.Text.Trim() & "  | New ID :" & txtNewID.Text.Trim())

                fp_UpdateSFS()
                SelectIDtoChange_SelectedIndexChanged(SelectIDtoChange.Items(3), System.EventArgs.Empty)
            End If
            If SelectIDtoChange.SelectedValue = "EFS" Then
                mdlGProc.WriteToEventLogFile(Session("gs_UserID").ToString, "EFS", "Update", f_lsLogTable & "  ~Old ID :" & txtOldID.Text.Trim() & "  | New ID :" & txtNewID.Text.Trim())

                fp_UpdateEFS()
                SelectIDtoChange_SelectedIndexChanged(SelectIDtoChange.Items(8), System.EventArgs.Empty)
            End If
            ' The entered IDs are saved in ViewState before the boxes are cleared, so they carry
            ' across the postback.
            ViewState("txtOldID") = txtOldID.Text
            ViewState("txtNewID") = txtNewID.Text
            If sBQTableName <> "" Then
                ' The history record receives 0, the trimmed table name, the trimmed old and new
                ' IDs and the current user.
                gp_ChangeIDHistoryAddRecord(0, sBQTableName.Trim, lsOldID, lsNewID, Session("gs_UserID"))
            End If

            ' Clears the inputs so the next change starts empty. This also happens after the
            ' reserved-activity alert.
            txtNewID.Text = ""
            txtOldID.Text = ""
            CmbMergeID.Text = ""
        Catch ex As Exception
            ' Any exception in the method goes to gp_ExceptionHandler. Nothing here undoes updates
            ' that ran before the throw.
            gp_ExceptionHandler(ex)
        End Try
    End Sub


End Class
