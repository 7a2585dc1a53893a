' Renames a project ID, or a project group ID, across the database, and can merge one project into
' another. fp_UpdateProjectID reads the old and new IDs from txtOldID and txtNewID. It runs a
' series of UPDATE statements through gf_ExecuteQuery on the session connection "cnGlobal". When
' merging, it deletes the old Project row. Last, it calls fs_UpdateQueryTable, which rewrites
' saved query criteria in the Q3 to Q6 slots of the Query table. ff_ReturnID supplies the label
' used to find those criteria rows.
Imports System.Data.OleDb
Imports System.Web.HttpContext
Imports System.Web.UI
Imports System.Web.UI.WebControls


Partial Public Class ChangeID
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Set to "Project" in fp_UpdateProjectID when a single project, not a group, is renamed
    ''' without merging.
    ''' </summary>
    Private sBQTableName As String

    ''' <summary>
    ''' Maps a field name to the label that can end a Q*Field value in the Query table, for example
    ''' "EmployeeID" to "Employee ID". Any name not listed, such as "ProjectGroup", comes back as
    ''' ".ProjectGroup}". That makes the caller's second LIKE pattern the same as its first.
    ''' </summary>
    Private Function ff_ReturnID(ByVal ls_Filed As String) As String
        If ls_Filed = "ClientID" Then
            ff_ReturnID = "Clinet ID"
        ElseIf ls_Filed = "FSID" Then
            ff_ReturnID = "Fee Schedule ID"
        ElseIf ls_Filed = "FSExpID" Then
            ff_ReturnID = "FSExpID"
        ElseIf ls_Filed = "BudgetID" Then
            ff_ReturnID = "Budget ID"
        ElseIf ls_Filed = "EmployeeID" Then
            ff_ReturnID = "Employee ID"
        ElseIf ls_Filed = "ProjectID" Then
            ff_ReturnID = "Project ID"
        ElseIf ls_Filed = "ActivityID" Then
            ff_ReturnID = "Activity ID"
        ElseIf ls_Filed = "ExpID" Then
            ff_ReturnID = "Expense ID"
        Else
            ff_ReturnID = "." & ls_Filed & "}"
        End If
    End Function
    'Update Query Table
    Public Sub fs_UpdateQueryTable(ByVal ls_Filed As String, ByVal ls_OldID As String, ByVal ls_NewID As String)
        ' The command builder attaches to the adapter so that each lda_Tbl.Update call can
        ' generate UPDATE statements for the rows edited in the loops below.
        Dim lcmd_Tbl As OleDbCommandBuilder
        Dim lda_Tbl As OleDbDataAdapter
        Dim lds_DataSet As DataSet
        Dim lvd_RowContent As DataRow
        Dim ls_Spec As String
        Dim ls_SQL As String
        Dim le_Exception As Exception
        Try
            ls_SQL = ""
            ' "1=2" builds the adapter with a select that returns no rows. Its CommandText is
            ' replaced before every Fill, so this text never supplies data.
            ls_SQL = "SELECT QueryID, Q3Field as qField, Q3From as qFrom, Q3To as qTo FROM Query Where 1=2"
            lda_Tbl = New OleDbDataAdapter(ls_SQL, CType(Session("cnGlobal"), OleDbConnection))
            lds_DataSet = New DataSet
            ' The starting separator is replaced per row in every loop, based on IsLegacy.
            ls_Spec = Chr(254)
            ' Finds the rows whose third criteria slot targets the field. The match is on either
            ' the ".Field}" suffix or the human label, for example "%.ProjectID}" or "%Project
            ' ID". Each slot's columns are aliased to qField/qFrom/qTo, so all four loops can
            ' share the same body.
            ls_SQL = "SELECT QueryID, Q3Field as qField, Q3From as qFrom, Q3To as qTo, IsLegacy FROM Query Where Q3Field Like '%." & ls_Filed & "}' OR Q3Field Like '%" & ff_ReturnID(ls_Filed) & "'"
            lda_Tbl.SelectCommand.CommandText = ls_SQL
            lda_Tbl.Fill(lds_DataSet, "Query")
            ' The builder is created again after each change of select text, so the update it
            ' generates follows the current slot's columns.
            lcmd_Tbl = New OleDbCommandBuilder(lda_Tbl)
            For Each lvd_RowContent In lds_DataSet.Tables("Query").Rows
                ' Rows with IsLegacy "0" separate their qFrom list items with Chr(254). All other
                ' rows use commas.
                If lvd_RowContent("IsLegacy") = "0" Then
                    ls_Spec = Chr(254)
                Else
                    ls_Spec = ","
                End If
                ' A separator is appended first, so that the last item, like the middle ones, is
                ' followed by a separator and can match a whole-item pattern. The extra character
                ' is removed again further down.
                lvd_RowContent("qFrom") &= ls_Spec
                ' Replaces the old ID where it is the first item, marked by the leading "^".
                ' Example with commas, old A and new Z: "^A,B,A" becomes "^A,B,A," and then
                ' "^Z,B,A,".
                lvd_RowContent("qFrom") = lvd_RowContent("qFrom").ToString.Replace("^" & ls_OldID & ls_Spec, "^" & ls_NewID & ls_Spec)
                ' Replaces the old ID where a separator sits on both sides. Continuing the
                ' example, "^Z,B,A," becomes "^Z,B,Z,". An item such as "AB" is never touched,
                ' because only whole items bounded by separators match.
                lvd_RowContent("qFrom") = lvd_RowContent("qFrom").ToString.Replace(ls_Spec & ls_OldID & ls_Spec, ls_Spec & ls_NewID & ls_Spec)
                ' LSet cuts the string to one character less, which drops the separator appended
                ' above. The example ends as "^Z,B,Z". An empty qFrom becomes a lone separator and
                ' then empty again.
                lvd_RowContent("qFrom") = LSet(lvd_RowContent("qFrom").ToString, Len(lvd_RowContent("qFrom").ToString) - 1)
                ' qTo is replaced only when it equals the old ID exactly.
                If lvd_RowContent("qTo").ToString = ls_OldID Then lvd_RowContent("qTo") = ls_NewID

            Next
            ' Writes back only the rows changed above, using the builder's generated UPDATE.
            lda_Tbl.Update(lds_DataSet.Tables("Query"))
            ' The table is cleared so the next Fill into "Query" does not mix the previous slot's
            ' rows with the next slot's rows.
            lds_DataSet.Tables("Query").Clear()

            ' Same rewrite for the fourth criteria slot, Q4.
            ls_SQL = "SELECT QueryID, Q4Field as qField, Q4From as qFrom, Q4To as qTo, IsLegacy FROM Query Where Q4Field Like '%." & ls_Filed & "}' OR Q4Field Like '%" & ff_ReturnID(ls_Filed) & "'"
            lda_Tbl.SelectCommand.CommandText = ls_SQL
            lda_Tbl.Fill(lds_DataSet, "Query")
            lcmd_Tbl = New OleDbCommandBuilder(lda_Tbl)
            For Each lvd_RowContent In lds_DataSet.Tables("Query").Rows
                If lvd_RowContent("IsLegacy") = "0" Then
                    ls_Spec = Chr(254)
                Else
                    ls_Spec = ","
                End If
                lvd_RowContent("qFrom") &= ls_Spec
                lvd_RowContent("qFrom") = lvd_RowContent("qFrom").ToString.Replace("^" & ls_OldID & ls_Spec, "^" & ls_NewID & ls_Spec)
                lvd_RowContent("qFrom") = lvd_RowContent("qFrom").ToString.Replace(ls_Spec & ls_OldID & ls_Spec, ls_Spec & ls_NewID & ls_Spec)
                lvd_RowContent("qFrom") = LSet(lvd_RowContent("qFrom").ToString, Len(lvd_RowContent("qFrom").ToString) - 1)
                If lvd_RowContent("qTo").ToString = ls_OldID Then lvd_RowContent("qTo") = ls_NewID

            Next
            lda_Tbl.Update(lds_DataSet.Tables("Query"))
            lds_DataSet.Tables("Query").Clear()

            ' Same rewrite for the fifth criteria slot, Q5.
            ls_SQL = "SELECT QueryID, Q5Field as qField, Q5From as qFrom, Q5To as qTo, IsLegacy FROM Query Where Q5Field Like '%." & ls_Filed & "}' OR Q5Field Like '%" & ff_ReturnID(ls_Filed) & "'"
            lda_Tbl.SelectCommand.CommandText = ls_SQL
            lda_Tbl.Fill(lds_DataSet, "Query")
            lcmd_Tbl = New OleDbCommandBuilder(lda_Tbl)
            For Each lvd_RowContent In lds_DataSet.Tables("Query").Rows
                If lvd_RowContent("IsLegacy") = "0" Then
                    ls_Spec = Chr(254)
                Else
                    ls_Spec = ","
                End If
                lvd_RowContent("qFrom") &= ls_Spec
                lvd_RowContent("qFrom") = lvd_RowContent("qFrom").ToString.Replace("^" & ls_OldID & ls_Spec, "^" & ls_NewID & ls_Spec)
                lvd_RowContent("qFrom") = lvd_RowContent("qFrom").ToString.Replace(ls_Spec & ls_OldID & ls_Spec, ls_Spec & ls_NewID & ls_Spec)
                lvd_RowContent("qFrom") = LSet(lvd_RowContent("qFrom").ToString, Len(lvd_RowContent("qFrom").ToString) - 1)
                If lvd_RowContent("qTo").ToString = ls_OldID Then lvd_RowContent("qTo") = ls_NewID

            Next
            lda_Tbl.Update(lds_DataSet.Tables("Query"))
            lds_DataSet.Tables("Query").Clear()

            ' Same rewrite for the sixth criteria slot, Q6. No Clear follows, because this is the
            ' last Fill.
            ls_SQL = "SELECT QueryID, Q6Field as qField, Q6From as qFrom, Q6To as qTo, IsLegacy FROM Query Where Q6Field Like '%." & ls_Filed & "}' OR Q6Field Like '%" & ff_ReturnID(ls_Filed) & "'"
            lda_Tbl.SelectCommand.CommandText = ls_SQL
            lda_Tbl.Fill(lds_DataSet, "Query")
            lcmd_Tbl = New OleDbCommandBuilder(lda_Tbl)
            For Each lvd_RowContent In lds_DataSet.Tables("Query").Rows
                If lvd_RowContent("IsLegacy") = "0" Then
                    ls_Spec = Chr(254)
                Else
                    ls_Spec = ","
                End If
                lvd_RowContent("qFrom") &= ls_Spec
                lvd_RowContent("qFrom") = lvd_RowContent("qFrom").ToString.Replace("^" & ls_OldID & ls_Spec, "^" & ls_NewID & ls_Spec)
                lvd_RowContent("qFrom") = lvd_RowContent("qFrom").ToString.Replace(ls_Spec & ls_OldID & ls_Spec, ls_Spec & ls_NewID & ls_Spec)
                lvd_RowContent("qFrom") = LSet(lvd_RowContent("qFrom").ToString, Len(lvd_RowContent("qFrom").ToString) - 1)
                If lvd_RowContent("qTo").ToString = ls_OldID Then lvd_RowContent("qTo") = ls_NewID

            Next
            lda_Tbl.Update(lds_DataSet.Tables("Query"))

        Catch le_Exception
            ' Rethrows the exception unchanged, so fp_UpdateProjectID's handler reports it. Slots
            ' already written by Update stay written.
            Throw
        End Try

    End Sub
    ''' <summary>
    ''' Applies the ID change from txtOldID to txtNewID. Each statement runs separately, with no
    ''' transaction in this method, so a failure partway leaves the earlier updates in place. Every
    ''' value inserted into SQL passes through gf_CleanString first.
    ''' </summary>
    Private Sub fp_UpdateProjectID()
        Dim ln_Len As Integer
        Dim ln_Pos As Integer
        Dim ls_Left As String
        Dim ls_Right As String
        Dim ls_SQL As String = ""
        Try
            ' Group mode renames only ProjectGroup and Project.DefaultGroupID. Project mode
            ' updates the project row and every table that holds the project ID.
            If Not fb_IsGroup Then
                ' When merging, the project row for the new ID is expected to exist already. The
                ' Project row is not renamed here; the old row is deleted further down instead.
                If chkMerge.Checked = False Then
                    Dim ls_FieldValue As String = txtNewID.Text.Trim()
                    ln_Len = ls_FieldValue.Length
                    ' InStr is 1-based and returns 0 when there is no colon. The colon splits the
                    ' new ID into ProjectCode and ProjectPhase.
                    ln_Pos = InStr(1, ls_FieldValue, ":")

                    ' The colon is present and is not the last character. Example "ABC:01": length
                    ' 6 and position 4 give left "ABC" and right "01".
                    If Not ln_Pos = 0 And Not ln_Pos = ln_Len Then
                        ls_Left = Left(ls_FieldValue, ln_Pos - 1) + ""
                        ls_Right = Right(ls_FieldValue, ln_Len - ln_Pos) + ""

                        ' Both the 54-character checks exit before any statement has run, so the
                        ' database is left unchanged.
                        If ls_Left.Length > 54 Then
                            Alert.Show("Text to the left of the colon cannot be more than 54 characters", "alert")
                            txtNewID.Focus()
                            Exit Sub
                        End If

                        If ls_Right.Length > 54 Then
                            Alert.Show("Text to the right of the colon cannot be more than 54 characters", "alert")
                            txtNewID.Focus()
                            Exit Sub
                        End If

                        ' Code and phase are set by the old ID. This must happen before the
                        ' ProjectID rename below, which would otherwise leave this WHERE matching
                        ' nothing.
                        ls_SQL = "UPDATE Project "
                        ls_SQL = ls_SQL & "SET ProjectCode = '" & gf_CleanString(ls_Left) & "', "
                        ls_SQL = ls_SQL & "ProjectPhase = '" & gf_CleanString(ls_Right) & "' "
                        ls_SQL = ls_SQL & "WHERE ProjectID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                        gf_ExecuteQuery(CType(Context.Current.Session("cnGlobal"), OleDbConnection), ls_SQL)
                    End If

                    ' The colon is the last character. Example "ABC:": position 4 equals length 4,
                    ' so the code becomes "ABC" and the phase is set to Null. With no colon,
                    ' neither branch runs and the code and phase stay as they were.
                    If Not ln_Pos = 0 And ln_Pos = ln_Len Then
                        ls_Left = Left(ls_FieldValue, ln_Pos - 1)
                        ls_Right = Right(ls_FieldValue, ln_Len - ln_Pos)

                        If Len(ls_Left) > 54 Then
                            Alert.Show("Text to the left of the colon cannot be more than 54 letter", "alert")
                            txtNewID.Focus()
                            Exit Sub
                        End If

                        ls_SQL = "UPDATE Project "
                        ls_SQL = ls_SQL & "SET ProjectCode = '" & gf_CleanString(ls_Left) & "', "
                        ls_SQL = ls_SQL & "ProjectPhase = Null "
                        ls_SQL = ls_SQL & "WHERE ProjectID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                        gf_ExecuteQuery(CType(Context.Current.Session("cnGlobal"), OleDbConnection), ls_SQL)
                    End If

                    ' Renames the project row's key to the full trimmed new ID, colon included.
                    ls_SQL = "UPDATE Project "
                    ls_SQL = ls_SQL & "SET ProjectID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
                    ls_SQL = ls_SQL & "WHERE ProjectID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                    gf_ExecuteQuery(CType(Context.Current.Session("cnGlobal"), OleDbConnection), ls_SQL)
                    'include sub project
                    sBQTableName = "Project"
                    ' Moves sub projects whose parent was the old ID onto the new ID.
                    ls_SQL = "UPDATE Project "
                    ls_SQL = ls_SQL & "SET ParentProjectID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
                    ls_SQL = ls_SQL & "WHERE ParentProjectID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                    gf_ExecuteQuery(CType(Context.Current.Session("cnGlobal"), OleDbConnection), ls_SQL)

                End If

                ' The tables from here on are updated in both the rename and the merge case. In a
                ' merge, the old project's records move under the existing target project.
                ls_SQL = "UPDATE billingscheduledetail "
                ls_SQL = ls_SQL & "SET ProjectID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
                ls_SQL = ls_SQL & "WHERE ProjectID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                gf_ExecuteQuery(CType(Context.Current.Session("cnGlobal"), OleDbConnection), ls_SQL)

                ls_SQL = "UPDATE expenselog "
                ls_SQL = ls_SQL & "SET ProjectID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
                ls_SQL = ls_SQL & "WHERE ProjectID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                gf_ExecuteQuery(CType(Context.Current.Session("cnGlobal"), OleDbConnection), ls_SQL)

                ls_SQL = "UPDATE ProjectGroupDetail "
                ls_SQL = ls_SQL & "SET ProjectID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
                ls_SQL = ls_SQL & "WHERE ProjectID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                gf_ExecuteQuery(CType(Context.Current.Session("cnGlobal"), OleDbConnection), ls_SQL)

                ls_SQL = "UPDATE TimeEntry "
                ls_SQL = ls_SQL & "SET ProjectID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
                ls_SQL = ls_SQL & "WHERE ProjectID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                gf_ExecuteQuery(CType(Context.Current.Session("cnGlobal"), OleDbConnection), ls_SQL)

                ls_SQL = "UPDATE TransactionTable "
                ls_SQL = ls_SQL & "SET ProjectID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
                ls_SQL = ls_SQL & "WHERE ProjectID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                gf_ExecuteQuery(CType(Context.Current.Session("cnGlobal"), OleDbConnection), ls_SQL)

                ls_SQL = "UPDATE ProjectControl "
                ls_SQL = ls_SQL & "SET ProjectID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
                ls_SQL = ls_SQL & "WHERE ProjectID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                gf_ExecuteQuery(CType(Context.Current.Session("cnGlobal"), OleDbConnection), ls_SQL)

                ls_SQL = "UPDATE ProjectJournal "
                ls_SQL = ls_SQL & "SET ProjectID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
                ls_SQL = ls_SQL & "WHERE ProjectID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                gf_ExecuteQuery(CType(Context.Current.Session("cnGlobal"), OleDbConnection), ls_SQL)

                ls_SQL = "UPDATE EmployeeProjectData "
                ls_SQL = ls_SQL & "SET ProjectID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
                ls_SQL = ls_SQL & "WHERE ProjectID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                gf_ExecuteQuery(CType(Context.Current.Session("cnGlobal"), OleDbConnection), ls_SQL)

                ' ControlType 1 limits the change to controls whose ControlID is a project ID.
                ls_SQL = "UPDATE EmployeeControl "
                ls_SQL = ls_SQL & "SET ControlID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
                ls_SQL = ls_SQL & "WHERE ControlID = '" & gf_CleanString(Trim(txtOldID.Text)) & "' "
                ls_SQL = ls_SQL & "AND (ControlType = 1);"
                gf_ExecuteQuery(CType(Context.Current.Session("cnGlobal"), OleDbConnection), ls_SQL)

                ls_SQL = "UPDATE PurchaseOrder "
                ls_SQL = ls_SQL & "SET ProjectID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
                ls_SQL = ls_SQL & "WHERE ProjectID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                gf_ExecuteQuery(CType(Context.Current.Session("cnGlobal"), OleDbConnection), ls_SQL)

                ls_SQL = "UPDATE PurchaseOrderDetail "
                ls_SQL = ls_SQL & "SET ProjectID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
                ls_SQL = ls_SQL & "WHERE ProjectID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                gf_ExecuteQuery(CType(Context.Current.Session("cnGlobal"), OleDbConnection), ls_SQL)

                ls_SQL = "UPDATE RetainerHistory "
                ls_SQL = ls_SQL & "SET ProjectID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
                ls_SQL = ls_SQL & "WHERE ProjectID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                gf_ExecuteQuery(CType(Context.Current.Session("cnGlobal"), OleDbConnection), ls_SQL)

                ls_SQL = "UPDATE TransactionArchive "
                ls_SQL = ls_SQL & "SET ProjectID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
                ls_SQL = ls_SQL & "WHERE ProjectID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                gf_ExecuteQuery(CType(Context.Current.Session("cnGlobal"), OleDbConnection), ls_SQL)


                ls_SQL = "UPDATE QBProjectAccounts "
                ls_SQL = ls_SQL & "SET ProjectID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
                ls_SQL = ls_SQL & "WHERE ProjectID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                gf_ExecuteQuery(CType(Context.Current.Session("cnGlobal"), OleDbConnection), ls_SQL)

                ' The EntryType filter keeps attachments that belong to other kinds of record,
                ' with the same ID text, unchanged.
                ls_SQL = "UPDATE LinkedFiles "
                ls_SQL = ls_SQL & "SET LinkedRecordID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
                ls_SQL = ls_SQL & "WHERE (LinkedRecordID = '" & gf_CleanString(Trim(txtOldID.Text)) & "') "
                ls_SQL = ls_SQL & "AND (EntryType = " & FileAttachmentEntryType.Project & ");"
                gf_ExecuteQuery(CType(Context.Current.Session("cnGlobal"), OleDbConnection), ls_SQL)

                ' To-do items linked to the project are moved with the same EntryType filter as
                ' the attachments above.
                ls_SQL = "UPDATE ToDoTable "
                ls_SQL = ls_SQL & "SET LinkedRecordID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
                ls_SQL = ls_SQL & "WHERE LinkedRecordID = '" & gf_CleanString(Trim(txtOldID.Text)) & "' "
                ls_SQL = ls_SQL & " AND EntryType = " & FileAttachmentEntryType.Project & ";"
                gf_ExecuteQuery(CType(Context.Current.Session("cnGlobal"), OleDbConnection), ls_SQL)
            Else
                ' Renames the group key, then repoints the projects that use the old group as
                ' their default.
                ls_SQL = "UPDATE ProjectGroup "
                ls_SQL = ls_SQL & "SET PGID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
                ls_SQL = ls_SQL & "WHERE PGID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                gf_ExecuteQuery(CType(Context.Current.Session("cnGlobal"), OleDbConnection), ls_SQL)

                ls_SQL = "UPDATE Project "
                ls_SQL = ls_SQL & "SET DefaultGroupID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
                ls_SQL = ls_SQL & "WHERE DefaultGroupID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                gf_ExecuteQuery(CType(Context.Current.Session("cnGlobal"), OleDbConnection), ls_SQL)
            End If

            ' The old row is deleted only after all child rows have been moved. This check does
            ' not test fb_IsGroup, so it runs in group mode as well.
            If chkMerge.Checked = True Then
                ls_SQL = "DELETE FROM Project "
                ls_SQL = ls_SQL & "WHERE ProjectID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                gf_ExecuteQuery(CType(Context.Current.Session("cnGlobal"), OleDbConnection), ls_SQL)

            End If
            'Update Project ID in the Query table
            If Not fb_IsGroup Then
                ' The old ID is passed after gf_CleanString and the new ID only trimmed. Both are
                ' used for string replacement inside the Query rows, and only the old ID is also
                ' placed in the SQL text.
                fs_UpdateQueryTable("ProjectID", gf_CleanString(Trim(txtOldID.Text)), Trim(txtNewID.Text))
            Else
                ' "ProjectGroup" has no label in ff_ReturnID, so only criteria ending in
                ' ".ProjectGroup}" are matched.
                fs_UpdateQueryTable("ProjectGroup", gf_CleanString(Trim(txtOldID.Text)), Trim(txtNewID.Text))
            End If

            If Not fb_IsGroup Then
                ' The success message uses the session's custom label for projects, with " Group"
                ' appended in group mode.
                f_MsgTable = CType(Session("gs_Project_CusLabels_0"), String)
            Else
                f_MsgTable = Session("gs_Project_CusLabels_0") & " Group"
            End If

            ' Shown only when every statement and the Query table rewrite have finished without an
            ' exception.
            Alert.Show(f_MsgTable & " ID has been changed successfully.", "alert")
        Catch ex As Exception
            'Display Error Message
            gp_ExceptionHandler(ex)
        Finally

        End Try
    End Sub


End Class
