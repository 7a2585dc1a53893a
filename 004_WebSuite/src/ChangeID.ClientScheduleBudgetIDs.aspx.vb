' Renames client, client group, service fee schedule, expense fee schedule and budget or estimate
' IDs by running one SQL UPDATE per table that stores the ID. Each UPDATE matches the trimmed old
' value from txtOldID and writes the trimmed value from txtNewID. Each method sends its statements
' in sequence through gf_ExecuteQuery on the connection in Session("cnGlobal"), then calls
' fs_UpdateQueryTable with the key field name and both IDs, and shows a success alert. Client and
' budget handling read chkMerge: a plain rename also updates the master row, while a merge leaves
' that row, repoints references and deletes the old master row. Errors go to gp_ExceptionHandler,
' which skips the remaining statements and the alert.
Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Data.OleDb
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared

Partial Public Class ChangeID
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Works as a rename when chkMerge is clear and as a merge when it is set; the same reference
    ''' updates run in both cases, so only the handling of the Client row differs.
    ''' </summary>
    Private Sub fp_UpdateClientID()
        'First update all the tables with the new id
        Dim sSQL As String = ""

        Try
            If Not fb_IsGroup Then
                If Not chkMerge.Checked Then
                    ' In rename mode the Client row gets the new key first; with merge, the row
                    ' under the new ID is not modified and the old row is removed at the end.
                    sSQL = "UPDATE Client "
                    sSQL = sSQL & "SET ClientID = '" & gf_CleanString(txtNewID.Text.Trim) & "' "
                    sSQL = sSQL & "WHERE ClientID = '" & gf_CleanString(txtOldID.Text.Trim) & "';"
                    Call gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), OleDb.OleDbConnection), sSQL)
                    sBQTableName = "Client"
                End If

                ' Each of these tables stores ClientID directly, so a plain key match moves its
                ' rows, archive and history tables included.
                sSQL = "UPDATE ClientContact "
                sSQL = sSQL & "SET ClientID = '" & gf_CleanString(txtNewID.Text.Trim) & "' "
                sSQL = sSQL & "WHERE ClientID = '" & gf_CleanString(txtOldID.Text.Trim) & "';"
                Call gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), OleDb.OleDbConnection), sSQL)

                'Merging client ids in ClientGroupDetail table as well
                sSQL = "UPDATE ClientGroupDetail "
                sSQL = sSQL & "SET ClientID = '" & gf_CleanString(txtNewID.Text.Trim) & "' "
                sSQL = sSQL & "WHERE ClientID = '" & gf_CleanString(txtOldID.Text.Trim) & "';"
                Call gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), OleDb.OleDbConnection), sSQL)

                sSQL = "UPDATE Payment "
                sSQL = sSQL & "SET ClientID = '" & gf_CleanString(txtNewID.Text.Trim) & "' "
                sSQL = sSQL & "WHERE ClientID = '" & gf_CleanString(txtOldID.Text.Trim) & "';"
                Call gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), OleDb.OleDbConnection), sSQL)

                sSQL = "UPDATE TransactionTable "
                sSQL = sSQL & "SET ClientID = '" & gf_CleanString(txtNewID.Text.Trim) & "' "
                sSQL = sSQL & "WHERE ClientID = '" & gf_CleanString(txtOldID.Text.Trim) & "';"
                Call gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), OleDb.OleDbConnection), sSQL)

                sSQL = "UPDATE Project "
                sSQL = sSQL & "SET ClientID = '" & gf_CleanString(txtNewID.Text.Trim) & "' "
                sSQL = sSQL & "WHERE ClientID = '" & gf_CleanString(txtOldID.Text.Trim) & "';"
                Call gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), OleDb.OleDbConnection), sSQL)

                sSQL = "UPDATE PurchaseOrder "
                sSQL = sSQL & "SET ClientID = '" & gf_CleanString(txtNewID.Text.Trim) & "' "
                sSQL = sSQL & "WHERE ClientID = '" & gf_CleanString(txtOldID.Text.Trim) & "';"
                Call gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), OleDb.OleDbConnection), sSQL)

                sSQL = "UPDATE PurchaseOrderDetail "
                sSQL = sSQL & "SET ClientID = '" & gf_CleanString(txtNewID.Text.Trim) & "' "
                sSQL = sSQL & "WHERE ClientID = '" & gf_CleanString(txtOldID.Text.Trim) & "';"
                Call gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), OleDb.OleDbConnection), sSQL)

                sSQL = "UPDATE TransactionArchive "
                sSQL = sSQL & "SET ClientID = '" & gf_CleanString(txtNewID.Text.Trim) & "' "
                sSQL = sSQL & "WHERE ClientID = '" & gf_CleanString(txtOldID.Text.Trim) & "';"
                Call gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), OleDb.OleDbConnection), sSQL)

                sSQL = "UPDATE RetainerHistory "
                sSQL = sSQL & "SET ClientID = '" & gf_CleanString(txtNewID.Text.Trim) & "' "
                sSQL = sSQL & "WHERE ClientID = '" & gf_CleanString(txtOldID.Text.Trim) & "';"
                Call gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), OleDb.OleDbConnection), sSQL)

                sSQL = "UPDATE PaymentArchive "
                sSQL = sSQL & "SET ClientID = '" & gf_CleanString(txtNewID.Text.Trim) & "' "
                sSQL = sSQL & "WHERE ClientID = '" & gf_CleanString(txtOldID.Text.Trim) & "';"
                Call gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), OleDb.OleDbConnection), sSQL)

                sSQL = "UPDATE LinkedFiles "
                sSQL = sSQL & "SET LinkedRecordID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
                sSQL = sSQL & "WHERE (LinkedRecordID = '" & gf_CleanString(Trim(txtOldID.Text)) & "') "
                sSQL = sSQL & "AND (EntryType = " & FileAttachmentEntryType.Client & ");"
                Call gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), OleDb.OleDbConnection), sSQL)

                sSQL = "UPDATE ToDoTable "
                sSQL = sSQL & "SET LinkedRecordID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
                sSQL = sSQL & "WHERE LinkedRecordID = '" & gf_CleanString(Trim(txtOldID.Text)) & "' "
                sSQL = sSQL & " AND EntryType = " & enTables.Client & ";"
                Call gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), OleDb.OleDbConnection), sSQL)
                '20110908: Should Not be allowed to ADD "Client" OR "Group" to the next part
                'so used OLDID and NEWID
                'Part to Process...END
            Else
                'Do the Group dataTable`s ID change.
                sBQTableName = "ClientGroup"
                ' Group mode renames the ClientGroup key, then repoints clients whose
                ' DefaultGroupID is the old group.
                sSQL = "UPDATE ClientGroup "
                sSQL = sSQL & "SET CGID = '" & gf_CleanString(txtNewID.Text.Trim) & "' "
                sSQL = sSQL & "WHERE CGID = '" & gf_CleanString(txtOldID.Text.Trim) & "';"
                Call gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), OleDb.OleDbConnection), sSQL)
                sSQL = "UPDATE Client "
                sSQL = sSQL & "SET DefaultGroupID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
                sSQL = sSQL & "WHERE DefaultGroupID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                Call gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), OleDb.OleDbConnection), sSQL)
            End If

            'Delete the OldID here if Merge clicked.
            If chkMerge.Checked Then
                ' The merge delete is not gated by fb_IsGroup, so with the box checked it also
                ' runs in group mode and targets Client by ClientID.
                sSQL = "DELETE FROM Client "
                sSQL = sSQL & "WHERE ClientID = '" & gf_CleanString(txtOldID.Text.Trim) & "';"
                Call gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), OleDb.OleDbConnection), sSQL)
            End If

            ' fs_UpdateQueryTable receives ClientID or CGID as the key field, with both IDs passed
            ' through gf_CleanString.
            If Not fb_IsGroup Then
                fs_UpdateQueryTable("ClientID", gf_CleanString(Trim(txtOldID.Text)), gf_CleanString(Trim(txtNewID.Text)))
            Else
                fs_UpdateQueryTable("CGID", gf_CleanString(Trim(txtOldID.Text)), gf_CleanString(Trim(txtNewID.Text)))
            End If

            ' The alert uses the site's label for clients, with " Group" added in group mode.
            If fb_IsGroup = False Then
                f_MsgTable = Session("Client_CustomLabel")
            Else
                f_MsgTable = Session("Client_CustomLabel") & " Group"
            End If
            Alert.Show(f_MsgTable & " ID has been changed successfully." _
                , "alert")

        Catch ex As Exception
            ' A failure skips the remaining statements and the success alert; statements already
            ' run stay applied, because nothing in this method undoes them.
            Call gp_ExceptionHandler(ex)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Service fee schedules have no merge or group handling: the FeeSchedule row and each
    ''' reference are renamed unconditionally, and chkMerge and fb_IsGroup are not read.
    ''' </summary>
    Private Sub fp_UpdateSFS()
        Dim sSQL As String = ""

        Try
            '20110908: Should Not be allowed to ADD "Client" OR "Group" to the next part
            'so used OLDID and NEWID
            'Part to Process...START
            sSQL = "UPDATE FeeSchedule "
            sSQL = sSQL & "SET FSID= '" & gf_CleanString(txtNewID.Text.Trim) & "' "
            sSQL = sSQL & "WHERE FSID = '" & gf_CleanString(txtOldID.Text.Trim) & "';"
            Call gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), OleDb.OleDbConnection), sSQL)

            sBQTableName = "FeeSchedule"

            ' Detail lines, budgets and projects carry FSID as a reference, so each is moved to
            ' the new ID by matching the old one.
            sSQL = "UPDATE FeeScheduleDetail "
            sSQL = sSQL & "SET FSID = '" & gf_CleanString(txtNewID.Text.Trim) & "' "
            sSQL = sSQL & "WHERE fsid = '" & gf_CleanString(txtOldID.Text.Trim) & "';"
            Call gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), OleDb.OleDbConnection), sSQL)

            sSQL = "UPDATE Budget "
            sSQL = sSQL & "SET FSID = '" & gf_CleanString(txtNewID.Text.Trim) & "' "
            sSQL = sSQL & "WHERE FSID = '" & gf_CleanString(txtOldID.Text.Trim) & "';"
            Call gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), OleDb.OleDbConnection), sSQL)

            sSQL = "UPDATE Project "
            sSQL = sSQL & "SET FSID = '" & gf_CleanString(txtNewID.Text.Trim) & "' "
            sSQL = sSQL & "WHERE FSID = '" & gf_CleanString(txtOldID.Text.Trim) & "';"
            Call gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), OleDb.OleDbConnection), sSQL)

            '20110908: Should Not be allowed to ADD "Client" OR "Group" to the next part
            'so used OLDID and NEWID
            'Part to Process...END
            fs_UpdateQueryTable("FSID", gf_CleanString(Trim(txtOldID.Text)), gf_CleanString(Trim(txtNewID.Text)))
            ' The message text here is fixed rather than taken from a session label.
            Alert.Show("Service Fee Schedule ID has been changed successfully." _
                , "alert")
        Catch ex As Exception
            Call gp_ExceptionHandler(ex)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Expense fee schedule counterpart of fp_UpdateSFS, keyed on FSExpID across FeeScheduleExp,
    ''' its detail lines, Budget and Project, also with no merge or group handling.
    ''' </summary>
    Private Sub fp_UpdateEFS()
        Dim sSQL As String = ""

        Try
            sSQL = "UPDATE FeeScheduleExp "
            sSQL = sSQL & "SET FSExpID= '" & gf_CleanString(txtNewID.Text.Trim) & "'"
            sSQL = sSQL & "WHERE FSExpID = '" & gf_CleanString(txtOldID.Text.Trim) & "';"
            Call gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), OleDb.OleDbConnection), sSQL)

            sBQTableName = "FeeScheduleExp"

            sSQL = "UPDATE FeeScheduleDetailExp "
            sSQL = sSQL & "SET FSExpID= '" & gf_CleanString(txtNewID.Text.Trim) & "' "
            sSQL = sSQL & "WHERE FSExpID = '" & gf_CleanString(txtOldID.Text.Trim) & "';"
            Call gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), OleDb.OleDbConnection), sSQL)

            sSQL = "UPDATE Budget "
            sSQL = sSQL & "SET FSExpID = '" & gf_CleanString(txtNewID.Text.Trim) & "' "
            sSQL = sSQL & "WHERE FSExpID = '" & gf_CleanString(txtOldID.Text.Trim) & "';"
            Call gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), OleDb.OleDbConnection), sSQL)

            sSQL = "UPDATE Project "
            sSQL = sSQL & "SET FSExpID = '" & gf_CleanString(txtNewID.Text.Trim) & "' "
            sSQL = sSQL & "WHERE FSExpID= '" & gf_CleanString(txtOldID.Text.Trim) & "';"
            Call gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), OleDb.OleDbConnection), sSQL)
            ' Reached only after every table update succeeded, so the query table is left
            ' unchanged if any statement throws.
            fs_UpdateQueryTable("FSExpID", gf_CleanString(Trim(txtOldID.Text)), gf_CleanString(Trim(txtNewID.Text)))
            Alert.Show("Expense Fee Schedule ID has been changed successfully." _
                , "alert")
        Catch ex As Exception
            Call gp_ExceptionHandler(ex)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' blnBudget tells whether the ID is a budget or an estimate. Both kinds are updated in the
    ''' Budget table here, and the flag decides whether Project.BudgetID is changed and which label
    ''' the alert uses.
    ''' </summary>
    Private Sub fp_UpdateBudgetID(ByVal blnBudget As Boolean)
        Dim sSQL As String = ""

        Try
            ' In rename mode the Budget row gets the new key; with merge it is left unchanged, and
            ' the old row is deleted after its lines have moved.
            If Not chkMerge.Checked Then
                sSQL = "UPDATE Budget "
                sSQL = sSQL & "SET BudgetID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
                sSQL = sSQL & "WHERE BudgetID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                Call gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), OleDb.OleDbConnection), sSQL)
                sBQTableName = "Budget"
            End If

            ' Projects are repointed only for budgets; with blnBudget False, Project rows keep the
            ' old BudgetID.
            If blnBudget Then
                sSQL = "UPDATE Project "
                sSQL = sSQL & "SET BudgetID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
                sSQL = sSQL & "WHERE BudgetID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                Call gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), OleDb.OleDbConnection), sSQL)
            End If

            '20110908: Should Not be allowed to ADD "Client" OR "Group" to the next part
            'so used OLDID and NEWID
            'Part to Process...START
            sSQL = "UPDATE BudgetActivity "
            ' Activity and expense budget lines move in every case, for budgets and estimates
            ' alike.
            sSQL = sSQL & "SET BudgetID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
            sSQL = sSQL & "WHERE BudgetID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
            Call gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), OleDb.OleDbConnection), sSQL)

            sSQL = "UPDATE BudgetExpense "
            sSQL = sSQL & "SET BudgetID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
            sSQL = sSQL & "WHERE BudgetID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
            Call gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), OleDb.OleDbConnection), sSQL)

            '20110908: Should Not be allowed to ADD "Client" OR "Group" to the next part
            'so used OLDID and NEWID
            'Part to Process...END

            If chkMerge.Checked Then
                'Delete the OldID Record if Merge -is-checked.
                sSQL = "DELETE FROM Budget "
                ' Runs after BudgetActivity and BudgetExpense were moved, so the deleted row no
                ' longer has lines under its ID.
                sSQL = sSQL & "WHERE BudgetID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                Call gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), OleDb.OleDbConnection), sSQL)
            End If

            ' The key name reported is BudgetID for both budgets and estimates.
            fs_UpdateQueryTable("BudgetID", gf_CleanString(Trim(txtOldID.Text)), gf_CleanString(Trim(txtNewID.Text)))

            ' Budget_CustomLabel and Estimate_CustomLabel hold the displayed names for the two
            ' kinds.
            If blnBudget Then
                Alert.Show(Session("Budget_CustomLabel") & " ID has been changed successfully." _
                    , "alert")
            Else
                Alert.Show(Session("Estimate_CustomLabel") & " ID has been changed successfully." _
                    , "alert")
            End If
        Catch ex As Exception
            Call gp_ExceptionHandler(ex)
        Finally
        End Try
    End Sub


End Class
