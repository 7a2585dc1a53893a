' Renames an employee, vendor or employee-group ID across the database, or merges one ID into
' another, by running a long series of UPDATE and DELETE statements in a single transaction on the
' connection held in Session("cnGlobal"). fp_UpdateEmployeeID reads the old and new IDs from
' txtOldID and txtNewID, the merge choice from chkMerge, and the kind of record from fb_IsGroup
' and SelectIDtoChange. It stores the affected master table in sBQTableName and clears it on
' failure. Any statement that fails aborts the run, the work is rolled back, and the error goes to
' gp_ExceptionHandler. On success it shows a message through Alert.
Imports System.Data.OleDb
Imports System.Web.HttpContext
Imports System.Web.UI
Imports System.Web.UI.WebControls

Partial Class ChangeID
    Inherits System.Web.UI.Page

#Region " fp_UpdateEmployeeID() - Update IDs in all tables when just the EmployeeID is being changed"

    '*****************************************************************
    '*
    '*   PROCEDURE:  fp_UpdateEmployeeID
    '*    
    '*
    '*****************************************************************

    Private Sub fp_UpdateEmployeeID()
        ' Holds the statement being built. Each statement is assembled in it and then run, and its
        ' text becomes the ApplicationException message when gf_ExecuteQuery reports -1. The
        ' handler therefore receives the exact SQL that failed.
        Dim lsSql As String = ""
        ' Every failure, whether a -1 return turned into an exception or an error raised by a
        ' helper, ends in the Catch. The Catch issues ROLLBACK on the same session connection that
        ' received BEGIN TRANSACTION.
        Try
            ' The updates run in one transaction: a statement that fails throws, and the Catch rolls
            ' back the ones before it, so no table is left on the old or the new ID alone.
            gf_ExecuteQuery((CType(System.Web.HttpContext.Current.Session("cnGlobal"), System.Data.OleDb.OleDbConnection)), "BEGIN TRANSACTION;")
            '*
            '*  Budget Activity
            '*
            If fb_IsGroup = False Then
                ' Individual (non-group) branch. Each statement below follows one pattern: SET
                ' column = new ID WHERE column = old ID, with both IDs trimmed and passed through
                ' gf_CleanString before being placed between quotes. An old ID of " E1 " is
                ' therefore matched as 'E1'.
                lsSql = "UPDATE Budget "
                lsSql = lsSql & "SET EmployeeID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
                lsSql = lsSql & "WHERE EmployeeID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                ' gf_ExecuteQuery returning -1 is the failure signal. Throwing here skips every
                ' later statement and jumps to the rollback. Without the check, a failed UPDATE
                ' would be ignored and the commit would leave this table on the old ID while the
                ' others moved.
                If gf_ExecuteQuery((CType(System.Web.HttpContext.Current.Session("cnGlobal"), System.Data.OleDb.OleDbConnection)), lsSql) = -1 Then Throw New ApplicationException(lsSql)
                lsSql = "UPDATE BudgetActivity "
                lsSql = lsSql & "SET EmployeeID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
                lsSql = lsSql & "WHERE EmployeeID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                If gf_ExecuteQuery((CType(System.Web.HttpContext.Current.Session("cnGlobal"), System.Data.OleDb.OleDbConnection)), lsSql) = -1 Then Throw New ApplicationException(lsSql)
                lsSql = "UPDATE BudgetExpense "
                lsSql = lsSql & "SET EmployeeID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
                lsSql = lsSql & "WHERE (EmployeeID = '" & gf_CleanString(Trim(txtOldID.Text)) & "');"
                If gf_ExecuteQuery((CType(System.Web.HttpContext.Current.Session("cnGlobal"), System.Data.OleDb.OleDbConnection)), lsSql) = -1 Then Throw New ApplicationException(lsSql)

                ' With merge unchecked, the Employee row itself is renamed. With merge checked,
                ' that row keeps the old ID, all references are moved to the new ID, and the old
                ' Employee row is deleted further down.
                If chkMerge.Checked = False Then
                    lsSql = "UPDATE Employee "
                    lsSql = lsSql & "SET EmployeeID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
                    lsSql = lsSql & "WHERE EmployeeID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                    If gf_ExecuteQuery((CType(System.Web.HttpContext.Current.Session("cnGlobal"), System.Data.OleDb.OleDbConnection)), lsSql) = -1 Then Throw New ApplicationException(lsSql)
                    ' In the individual branch, sBQTableName is set only when renaming, not when
                    ' merging.
                    sBQTableName = "Employee"
                End If
                ' Runs in both modes. Any employee whose manager was the old ID now points at the
                ' new one, so merging does not leave orphaned manager links.
                lsSql = "UPDATE Employee "
                lsSql = lsSql & "SET EmpManager = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
                lsSql = lsSql & "WHERE (EmpManager = '" & gf_CleanString(Trim(txtOldID.Text)) & "');"
                If gf_ExecuteQuery((CType(System.Web.HttpContext.Current.Session("cnGlobal"), System.Data.OleDb.OleDbConnection)), lsSql) = -1 Then Throw New ApplicationException(lsSql)
                ' LoginID is touched only on a rename. A merge leaves the login of the surviving
                ' row as it is.
                If chkMerge.Checked = False Then

                    lsSql = "UPDATE Employee "
                    lsSql = lsSql & "SET LoginID = '" & gf_CleanString(gf_ValidateID("Employee",
                    "LoginID",
                    50,
                    Trim(Me.txtNewID.Text) & "",
                    CType(System.Web.HttpContext.Current.Session("cnGlobal"), System.Data.OleDb.OleDbConnection),
                    False,
                    "")) & "' "
                    ' Filters on the new EmployeeID because the Employee rename above has already
                    ' run, so this statement must stay after it. Example: E1 with LoginID E1
                    ' becomes EmployeeID E2 and still has LoginID E1. This matches and sets
                    ' LoginID to the gf_ValidateID result for E2. A row whose LoginID differs from
                    ' the old ID keeps its login.
                    lsSql = lsSql & "WHERE (EmployeeID = '" & gf_CleanString(Trim(Me.txtNewID.Text)) & "') " & "AND " & "(LoginID = '" & gf_CleanString(Trim(txtOldID.Text)) & "');"
                    If gf_ExecuteQuery((CType(System.Web.HttpContext.Current.Session("cnGlobal"), System.Data.OleDb.OleDbConnection)), lsSql) = -1 Then Throw New ApplicationException(lsSql)
                End If
                ' Group membership rows follow the individual to the new ID, so the person stays
                ' in the same groups.
                lsSql = "UPDATE EmployeeGroupDetail "
                lsSql = lsSql & "SET EmployeeID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
                lsSql = lsSql & "WHERE EmployeeID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                If gf_ExecuteQuery((CType(System.Web.HttpContext.Current.Session("cnGlobal"), System.Data.OleDb.OleDbConnection)), lsSql) = -1 Then Throw New ApplicationException(lsSql)
                lsSql = "UPDATE ExpenseLog "
                lsSql = lsSql & "SET EmployeeID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
                lsSql = lsSql & "WHERE EmployeeID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                If gf_ExecuteQuery((CType(System.Web.HttpContext.Current.Session("cnGlobal"), System.Data.OleDb.OleDbConnection)), lsSql) = -1 Then Throw New ApplicationException(lsSql)
                ' One table can carry the ID in more than one column. ExpenseLog has EmployeeID
                ' and ApprovedBy, so each column needs its own statement. The same holds for
                ' TimeEntry, MessageTable, PurchaseOrder, Payment, VendorBill and others below.
                lsSql = "UPDATE ExpenseLog "
                lsSql = lsSql & "SET ApprovedBy = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
                lsSql = lsSql & "WHERE (ApprovedBy = '" & gf_CleanString(Trim(txtOldID.Text)) & "');"
                If gf_ExecuteQuery((CType(System.Web.HttpContext.Current.Session("cnGlobal"), System.Data.OleDb.OleDbConnection)), lsSql) = -1 Then Throw New ApplicationException(lsSql)
                lsSql = "UPDATE FeeScheduleDetail "
                lsSql = lsSql & "SET EmployeeID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
                lsSql = lsSql & "WHERE EmployeeID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                If gf_ExecuteQuery((CType(System.Web.HttpContext.Current.Session("cnGlobal"), System.Data.OleDb.OleDbConnection)), lsSql) = -1 Then Throw New ApplicationException(lsSql)
                lsSql = "UPDATE FeeScheduleDetailExp "
                lsSql = lsSql & "SET EmployeeID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
                lsSql = lsSql & "WHERE EmployeeID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                If gf_ExecuteQuery((CType(System.Web.HttpContext.Current.Session("cnGlobal"), System.Data.OleDb.OleDbConnection)), lsSql) = -1 Then Throw New ApplicationException(lsSql)
                ' SecurityTable rows are renamed with the ID. When merging they are deleted
                ' instead.
                If chkMerge.Checked = False Then
                    lsSql = "UPDATE SecurityTable "
                    lsSql = lsSql & "SET EmployeeID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
                    lsSql = lsSql & "WHERE EmployeeID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                    If gf_ExecuteQuery((CType(System.Web.HttpContext.Current.Session("cnGlobal"), System.Data.OleDb.OleDbConnection)), lsSql) = -1 Then Throw New ApplicationException(lsSql)
                Else
                    ' On a merge the old ID's security rows are removed rather than moved onto the
                    ' new ID. The new ID then keeps only the rows it already had.
                    lsSql = "DELETE FROM SecurityTable "
                    lsSql = lsSql & "WHERE EmployeeID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                    If gf_ExecuteQuery((CType(System.Web.HttpContext.Current.Session("cnGlobal"), System.Data.OleDb.OleDbConnection)), lsSql) = -1 Then Throw New ApplicationException(lsSql)
                End If
                lsSql = "UPDATE Project "
                lsSql = lsSql & "SET EmployeeID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
                lsSql = lsSql & "WHERE EmployeeID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                If gf_ExecuteQuery((CType(System.Web.HttpContext.Current.Session("cnGlobal"), System.Data.OleDb.OleDbConnection)), lsSql) = -1 Then Throw New ApplicationException(lsSql)
                lsSql = "UPDATE TimeEntry "
                lsSql = lsSql & "SET EmployeeID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
                lsSql = lsSql & "WHERE EmployeeID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                If gf_ExecuteQuery((CType(System.Web.HttpContext.Current.Session("cnGlobal"), System.Data.OleDb.OleDbConnection)), lsSql) = -1 Then Throw New ApplicationException(lsSql)
                lsSql = "UPDATE TimeEntry "
                lsSql = lsSql & "SET ApprovedBy = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
                lsSql = lsSql & "WHERE ApprovedBy = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                If gf_ExecuteQuery((CType(System.Web.HttpContext.Current.Session("cnGlobal"), System.Data.OleDb.OleDbConnection)), lsSql) = -1 Then Throw New ApplicationException(lsSql)
                lsSql = "UPDATE QBPayroll "
                lsSql = lsSql & "SET EmployeeID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
                lsSql = lsSql & "WHERE EmployeeID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                If gf_ExecuteQuery((CType(System.Web.HttpContext.Current.Session("cnGlobal"), System.Data.OleDb.OleDbConnection)), lsSql) = -1 Then Throw New ApplicationException(lsSql)
                lsSql = "UPDATE MessageTable "
                lsSql = lsSql & "SET MessageTo = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
                lsSql = lsSql & "WHERE MessageTo = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                If gf_ExecuteQuery((CType(System.Web.HttpContext.Current.Session("cnGlobal"), System.Data.OleDb.OleDbConnection)), lsSql) = -1 Then Throw New ApplicationException(lsSql)
                lsSql = "UPDATE MessageTable "
                lsSql = lsSql & "SET MessageFrom = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
                lsSql = lsSql & "WHERE MessageFrom = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                If gf_ExecuteQuery((CType(System.Web.HttpContext.Current.Session("cnGlobal"), System.Data.OleDb.OleDbConnection)), lsSql) = -1 Then Throw New ApplicationException(lsSql)
                lsSql = "UPDATE AutoComplete "
                lsSql = lsSql & "SET EmployeeID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
                lsSql = lsSql & "WHERE EmployeeID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                If gf_ExecuteQuery((CType(System.Web.HttpContext.Current.Session("cnGlobal"), System.Data.OleDb.OleDbConnection)), lsSql) = -1 Then Throw New ApplicationException(lsSql)
                ' Only rows with ControlType = 1 are renamed in ProjectControl. Rows of other
                ' types that share the same ControlID text are left alone.
                lsSql = "UPDATE ProjectControl "
                lsSql = lsSql & "SET ControlID = '" & gf_CleanString(Trim(Me.txtNewID.Text)) & "' "
                lsSql = lsSql & "WHERE (ControlID = '" & gf_CleanString(Trim(Me.txtOldID.Text)) & "') AND (ControlType = 1);"
                If gf_ExecuteQuery((CType(System.Web.HttpContext.Current.Session("cnGlobal"), System.Data.OleDb.OleDbConnection)), lsSql) = -1 Then Throw New ApplicationException(lsSql)
                lsSql = "UPDATE ProjectJournal "
                lsSql = lsSql & "SET EmployeeID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
                lsSql = lsSql & "WHERE EmployeeID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                If gf_ExecuteQuery((CType(System.Web.HttpContext.Current.Session("cnGlobal"), System.Data.OleDb.OleDbConnection)), lsSql) = -1 Then Throw New ApplicationException(lsSql)
                lsSql = "UPDATE EmployeeProjectData "
                lsSql = lsSql & "SET EmployeeID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
                lsSql = lsSql & "WHERE EmployeeID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                If gf_ExecuteQuery((CType(System.Web.HttpContext.Current.Session("cnGlobal"), System.Data.OleDb.OleDbConnection)), lsSql) = -1 Then Throw New ApplicationException(lsSql)
                lsSql = "UPDATE WebUsers "
                lsSql = lsSql & "SET EmployeeID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
                lsSql = lsSql & "WHERE (EmployeeID = '" & gf_CleanString(Trim(Me.txtOldID.Text)) & "');"
                If gf_ExecuteQuery((CType(System.Web.HttpContext.Current.Session("cnGlobal"), System.Data.OleDb.OleDbConnection)), lsSql) = -1 Then Throw New ApplicationException(lsSql)

                lsSql = "UPDATE Client "
                lsSql = lsSql & "SET EmployeeID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
                lsSql = lsSql & "WHERE (EmployeeID = '" & gf_CleanString(Trim(Me.txtOldID.Text)) & "');"
                If gf_ExecuteQuery((CType(System.Web.HttpContext.Current.Session("cnGlobal"), System.Data.OleDb.OleDbConnection)), lsSql) = -1 Then Throw New ApplicationException(lsSql)

                lsSql = "UPDATE TransactionTable "
                lsSql = lsSql & "SET EmployeeID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
                lsSql = lsSql & "WHERE (EmployeeID = '" & gf_CleanString(Trim(Me.txtOldID.Text)) & "');"
                If gf_ExecuteQuery((CType(System.Web.HttpContext.Current.Session("cnGlobal"), System.Data.OleDb.OleDbConnection)), lsSql) = -1 Then Throw New ApplicationException(lsSql)

                lsSql = "UPDATE EmployeeControl "
                lsSql = lsSql & "SET EmployeeID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
                lsSql = lsSql & "WHERE EmployeeID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                If gf_ExecuteQuery((CType(System.Web.HttpContext.Current.Session("cnGlobal"), System.Data.OleDb.OleDbConnection)), lsSql) = -1 Then Throw New ApplicationException(lsSql)
                ' These vendor columns are updated in the individual branch whether
                ' SelectIDtoChange is Employee or Vendor. The selection changes only the EntryType
                ' filters and the success message.
                lsSql = "UPDATE VendorBill "
                lsSql = lsSql & "SET VendorID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
                lsSql = lsSql & "WHERE VendorID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                If gf_ExecuteQuery((CType(System.Web.HttpContext.Current.Session("cnGlobal"), System.Data.OleDb.OleDbConnection)), lsSql) = -1 Then Throw New ApplicationException(lsSql)
                lsSql = "UPDATE PurchaseOrder "
                lsSql = lsSql & "SET VendorID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
                lsSql = lsSql & "WHERE VendorID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                If gf_ExecuteQuery((CType(System.Web.HttpContext.Current.Session("cnGlobal"), System.Data.OleDb.OleDbConnection)), lsSql) = -1 Then Throw New ApplicationException(lsSql)
                lsSql = "UPDATE PurchaseOrder "
                lsSql = lsSql & "SET ApprovedBy = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
                lsSql = lsSql & "WHERE ApprovedBy = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                If gf_ExecuteQuery((CType(System.Web.HttpContext.Current.Session("cnGlobal"), System.Data.OleDb.OleDbConnection)), lsSql) = -1 Then Throw New ApplicationException(lsSql)
                lsSql = "UPDATE PurchaseOrder "
                lsSql = lsSql & "SET CreatedBy = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
                lsSql = lsSql & "WHERE CreatedBy = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                If gf_ExecuteQuery((CType(System.Web.HttpContext.Current.Session("cnGlobal"), System.Data.OleDb.OleDbConnection)), lsSql) = -1 Then Throw New ApplicationException(lsSql)
                lsSql = "UPDATE ReportControl "
                lsSql = lsSql & "SET EmployeeID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
                lsSql = lsSql & "WHERE EmployeeID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                If gf_ExecuteQuery((CType(System.Web.HttpContext.Current.Session("cnGlobal"), System.Data.OleDb.OleDbConnection)), lsSql) = -1 Then Throw New ApplicationException(lsSql)

                lsSql = "UPDATE RetainerHistory "
                lsSql = lsSql & "SET EmployeeID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
                lsSql = lsSql & "WHERE EmployeeID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                If gf_ExecuteQuery((CType(System.Web.HttpContext.Current.Session("cnGlobal"), System.Data.OleDb.OleDbConnection)), lsSql) = -1 Then Throw New ApplicationException(lsSql)

                lsSql = "UPDATE TransactionArchive "
                lsSql = lsSql & "SET EmployeeID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
                lsSql = lsSql & "WHERE (EmployeeID = '" & gf_CleanString(Trim(Me.txtOldID.Text)) & "');"
                If gf_ExecuteQuery((CType(System.Web.HttpContext.Current.Session("cnGlobal"), System.Data.OleDb.OleDbConnection)), lsSql) = -1 Then Throw New ApplicationException(lsSql)

                lsSql = "UPDATE PaymentArchive "
                lsSql = lsSql & "SET PayEnteredBy = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
                lsSql = lsSql & "WHERE (PayEnteredBy = '" & gf_CleanString(Trim(txtOldID.Text)) & "');"
                If gf_ExecuteQuery((CType(System.Web.HttpContext.Current.Session("cnGlobal"), System.Data.OleDb.OleDbConnection)), lsSql) = -1 Then Throw New ApplicationException(lsSql)
                lsSql = "UPDATE PaymentArchive "
                lsSql = lsSql & "SET PayModifiedBy = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
                lsSql = lsSql & "WHERE (PayModifiedBy = '" & gf_CleanString(Trim(txtOldID.Text)) & "');"
                If gf_ExecuteQuery((CType(System.Web.HttpContext.Current.Session("cnGlobal"), System.Data.OleDb.OleDbConnection)), lsSql) = -1 Then Throw New ApplicationException(lsSql)
                lsSql = "UPDATE Payment "
                lsSql = lsSql & "SET PayEnteredBy = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
                lsSql = lsSql & "WHERE (PayEnteredBy = '" & gf_CleanString(Trim(Me.txtOldID.Text)) & "');"
                If gf_ExecuteQuery((CType(System.Web.HttpContext.Current.Session("cnGlobal"), System.Data.OleDb.OleDbConnection)), lsSql) = -1 Then Throw New ApplicationException(lsSql)

                lsSql = "UPDATE Payment "
                lsSql = lsSql & "SET PayModifiedBy = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
                lsSql = lsSql & "WHERE (PayModifiedBy = '" & gf_CleanString(Trim(Me.txtOldID.Text)) & "');"
                If gf_ExecuteQuery((CType(System.Web.HttpContext.Current.Session("cnGlobal"), System.Data.OleDb.OleDbConnection)), lsSql) = -1 Then Throw New ApplicationException(lsSql)

                ' Linked file records are matched by LinkedRecordID plus an EntryType, so the same
                ' ID text under another entry type is not changed.
                lsSql = "UPDATE LinkedFiles "
                lsSql = lsSql & "SET LinkedRecordID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
                lsSql = lsSql & "WHERE (LinkedRecordID = '" & gf_CleanString(Trim(Me.txtOldID.Text)) & "') "
                ' A Vendor selection filters EntryType 5, and any other selection filters 6.
                If SelectIDtoChange.SelectedValue = "Vendor" Then
                    lsSql = lsSql & "AND (EntryType = " & 5 & ");"
                Else
                    lsSql = lsSql & "AND (EntryType = " & 6 & ");"
                End If

                If gf_ExecuteQuery((CType(System.Web.HttpContext.Current.Session("cnGlobal"), System.Data.OleDb.OleDbConnection)), lsSql) = -1 Then Throw New ApplicationException(lsSql)
                ' When merging, the old Employee row is deleted here, in the middle of the
                ' sequence. The statements that follow match on columns of other tables, so they
                ' still find the old ID.
                If chkMerge.Checked = True Then
                    lsSql = "DELETE FROM Employee "
                    lsSql = lsSql & "WHERE (EmployeeID = '" & gf_CleanString(Trim(txtOldID.Text)) & "');"
                    If gf_ExecuteQuery((CType(System.Web.HttpContext.Current.Session("cnGlobal"), System.Data.OleDb.OleDbConnection)), lsSql) = -1 Then Throw New ApplicationException(lsSql)
                End If
                ' PTO requests move both as the requester (EmployeeID) and as the approver
                ' (ApprovedBy).
                lsSql = "UPDATE PTORequests "
                lsSql = lsSql & "SET EmployeeID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
                lsSql = lsSql & "WHERE (EmployeeID = '" & gf_CleanString(Trim(txtOldID.Text)) & "');"
                If gf_ExecuteQuery((CType(System.Web.HttpContext.Current.Session("cnGlobal"), System.Data.OleDb.OleDbConnection)), lsSql) = -1 Then Throw New ApplicationException(lsSql)
                lsSql = "UPDATE PTORequests "
                lsSql = lsSql & "SET ApprovedBy = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
                lsSql = lsSql & "WHERE (ApprovedBy = '" & gf_CleanString(Trim(txtOldID.Text)) & "');"
                If gf_ExecuteQuery((CType(System.Web.HttpContext.Current.Session("cnGlobal"), System.Data.OleDb.OleDbConnection)), lsSql) = -1 Then Throw New ApplicationException(lsSql)
                lsSql = "UPDATE PTPayroll "
                lsSql = lsSql & "SET EmployeeID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
                lsSql = lsSql & "WHERE (EmployeeID = '" & gf_CleanString(Trim(txtOldID.Text)) & "');"
                If gf_ExecuteQuery((CType(System.Web.HttpContext.Current.Session("cnGlobal"), System.Data.OleDb.OleDbConnection)), lsSql) = -1 Then Throw New ApplicationException(lsSql)
                lsSql = "UPDATE VendorBill "
                lsSql = lsSql & "SET SubmittedBy = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
                lsSql = lsSql & "WHERE (SubmittedBy = '" & gf_CleanString(Trim(txtOldID.Text)) & "');"
                If gf_ExecuteQuery((CType(System.Web.HttpContext.Current.Session("cnGlobal"), System.Data.OleDb.OleDbConnection)), lsSql) = -1 Then Throw New ApplicationException(lsSql)
                lsSql = "UPDATE VendorBill "
                lsSql = lsSql & "SET ApprovedBy = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
                lsSql = lsSql & "WHERE (ApprovedBy = '" & gf_CleanString(Trim(txtOldID.Text)) & "');"
                If gf_ExecuteQuery((CType(System.Web.HttpContext.Current.Session("cnGlobal"), System.Data.OleDb.OleDbConnection)), lsSql) = -1 Then Throw New ApplicationException(lsSql)
                lsSql = "UPDATE TransactionTable "
                lsSql = lsSql & "SET SubmittedBy = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
                lsSql = lsSql & "WHERE (SubmittedBy = '" & gf_CleanString(Trim(txtOldID.Text)) & "');"
                If gf_ExecuteQuery((CType(System.Web.HttpContext.Current.Session("cnGlobal"), System.Data.OleDb.OleDbConnection)), lsSql) = -1 Then Throw New ApplicationException(lsSql)
                lsSql = "UPDATE TransactionTable "
                lsSql = lsSql & "SET ApprovedBy = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
                lsSql = lsSql & "WHERE (ApprovedBy = '" & gf_CleanString(Trim(txtOldID.Text)) & "');"
                If gf_ExecuteQuery((CType(System.Web.HttpContext.Current.Session("cnGlobal"), System.Data.OleDb.OleDbConnection)), lsSql) = -1 Then Throw New ApplicationException(lsSql)
                lsSql = "UPDATE PurchaseOrder "
                lsSql = lsSql & "SET SubmittedBy = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
                lsSql = lsSql & "WHERE (SubmittedBy = '" & gf_CleanString(Trim(txtOldID.Text)) & "');"
                If gf_ExecuteQuery((CType(System.Web.HttpContext.Current.Session("cnGlobal"), System.Data.OleDb.OleDbConnection)), lsSql) = -1 Then Throw New ApplicationException(lsSql)
                ' Per-user registry rows follow the ID so the user's saved settings remain
                ' attached.
                lsSql = "UPDATE UserRegistry "
                lsSql = lsSql & "SET EmployeeID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
                lsSql = lsSql & "WHERE (EmployeeID = '" & gf_CleanString(Trim(txtOldID.Text)) & "');"
                If gf_ExecuteQuery((CType(System.Web.HttpContext.Current.Session("cnGlobal"), System.Data.OleDb.OleDbConnection)), lsSql) = -1 Then Throw New ApplicationException(lsSql)
                ' Unlike the statement above that uses LinkedRecordID and EntryType, this one
                ' updates the EmployeeID column of LinkedFiles with no type filter.
                lsSql = "UPDATE LinkedFiles "
                lsSql = lsSql & "SET EmployeeID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
                lsSql = lsSql & "WHERE (EmployeeID = '" & gf_CleanString(Trim(Me.txtOldID.Text)) & "');"
                If gf_ExecuteQuery((CType(System.Web.HttpContext.Current.Session("cnGlobal"), System.Data.OleDb.OleDbConnection)), lsSql) = -1 Then Throw New ApplicationException(lsSql)
                lsSql = "UPDATE RecurringSchedules "
                lsSql = lsSql & "SET EmployeeID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
                lsSql = lsSql & "WHERE (EmployeeID = '" & gf_CleanString(Trim(Me.txtOldID.Text)) & "');"
                If gf_ExecuteQuery((CType(System.Web.HttpContext.Current.Session("cnGlobal"), System.Data.OleDb.OleDbConnection)), lsSql) = -1 Then Throw New ApplicationException(lsSql)
                lsSql = "UPDATE RecurringSchedules "
                lsSql = lsSql & "SET CreatedBy = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
                lsSql = lsSql & "WHERE (CreatedBy = '" & gf_CleanString(Trim(Me.txtOldID.Text)) & "');"
                If gf_ExecuteQuery((CType(System.Web.HttpContext.Current.Session("cnGlobal"), System.Data.OleDb.OleDbConnection)), lsSql) = -1 Then Throw New ApplicationException(lsSql)
                ' ReminderFor holds several IDs in one text field, each enclosed between Chr(254)
                ' characters. A whole-value match cannot be used, so the enclosed old ID is
                ' replaced inside the text.
                lsSql = "UPDATE Employee "
                ' The SQL text depends on the provider stored in Session("gs_DataProvider").
                ' "SQL", compared case-insensitively through UCase, uses the Replace function. Any
                ' other value uses LEFT/INSTR/MID with & concatenation.
                If UCase(Session("gs_DataProvider")) = "SQL" Then
                    ' Replace swaps every delimited occurrence of the old ID. The delimiters are
                    ' part of both the search and replacement strings, so the separators stay in
                    ' place.
                    lsSql = lsSql & "SET ReminderFor = Replace(ReminderFor,'" & Chr(254) & gf_CleanString(Trim(Me.txtOldID.Text)) & Chr(254) & "', " & "'" & Chr(254) & gf_CleanString(Trim(Me.txtNewID.Text)) & Chr(254) & "') "
                Else
                    ' Replaces the first occurrence only. With d for the delimiter, ReminderFor
                    ' "dA1dB2d", old B2 and new C3: INSTR finds "dB2d" at 4. LEFT(...,4) is
                    ' "dA1d". MID starts at 4+4-1 = 7 and returns "d". The result is "dA1dC3d".
                    lsSql = lsSql & " SET ReminderFor = LEFT(ReminderFor, INSTR(ReminderFor,'" & Chr(254) & gf_CleanString(Trim(Me.txtOldID.Text)) & Chr(254) & "')) & '" & gf_CleanString(Trim(Me.txtNewID.Text)) & "' &  " &
                        "MID(ReminderFor, INSTR(ReminderFor,'" & Chr(254) & gf_CleanString(Trim(Me.txtOldID.Text)) & Chr(254) & "') + LEN('" & Chr(254) & gf_CleanString(Trim(Me.txtOldID.Text)) & Chr(254) & "') - 1)"
                End If
                ' Only rows containing the old ID with a delimiter on both sides are changed. Old
                ' ID "A1" therefore matches "dA1d" but not "dA12d", and the Access expression
                ' above never runs on a row where INSTR would return 0.
                lsSql = lsSql & " WHERE ReminderFor Like '%" & Chr(254) & gf_CleanString(Trim(Me.txtOldID.Text)) & Chr(254) & "%';"
                If gf_ExecuteQuery((CType(System.Web.HttpContext.Current.Session("cnGlobal"), System.Data.OleDb.OleDbConnection)), lsSql) = -1 Then Throw New ApplicationException(lsSql)
                ' Workflow entries move in both roles, the one who acted (ActionBy) and the
                ' recipient (SentTo).
                lsSql = "UPDATE WorkFlow "
                lsSql = lsSql & "SET ActionBy = '" & gf_CleanString(Trim(Me.txtNewID.Text)) & "' "
                lsSql = lsSql & "WHERE ActionBy = '" & gf_CleanString(Trim(Me.txtOldID.Text)) & "';"
                If gf_ExecuteQuery((CType(System.Web.HttpContext.Current.Session("cnGlobal"), System.Data.OleDb.OleDbConnection)), lsSql) = -1 Then Throw New ApplicationException(lsSql)
                lsSql = "UPDATE WorkFlow "
                lsSql = lsSql & "SET SentTo = '" & gf_CleanString(Trim(Me.txtNewID.Text)) & "' "
                lsSql = lsSql & "WHERE SentTo = '" & gf_CleanString(Trim(Me.txtOldID.Text)) & "';"
                If gf_ExecuteQuery((CType(System.Web.HttpContext.Current.Session("cnGlobal"), System.Data.OleDb.OleDbConnection)), lsSql) = -1 Then Throw New ApplicationException(lsSql)
                lsSql = "UPDATE ToDoTable "
                lsSql = lsSql & "SET OwnerID = '" & gf_CleanString(Trim(Me.txtNewID.Text)) & "' "
                lsSql = lsSql & "WHERE OwnerID = '" & gf_CleanString(Trim(Me.txtOldID.Text)) & "';"
                If gf_ExecuteQuery((CType(System.Web.HttpContext.Current.Session("cnGlobal"), System.Data.OleDb.OleDbConnection)), lsSql) = -1 Then Throw New ApplicationException(lsSql)
                lsSql = "UPDATE ToDoTable "
                lsSql = lsSql & "SET AssignedTo = '" & gf_CleanString(Trim(Me.txtNewID.Text)) & "' "
                lsSql = lsSql & "WHERE AssignedTo = '" & gf_CleanString(Trim(Me.txtOldID.Text)) & "';"
                If gf_ExecuteQuery((CType(System.Web.HttpContext.Current.Session("cnGlobal"), System.Data.OleDb.OleDbConnection)), lsSql) = -1 Then Throw New ApplicationException(lsSql)
                ' To-do items linked to the record are matched by LinkedRecordID together with an
                ' EntryType from enTables. This keeps an item linked to a different kind of record
                ' with the same ID text unchanged.
                lsSql = "UPDATE ToDoTable "
                lsSql = lsSql & "SET LinkedRecordID = '" & gf_CleanString(Trim(Me.txtNewID.Text)) & "' "
                lsSql = lsSql & "WHERE LinkedRecordID = '" & gf_CleanString(Trim(Me.txtOldID.Text)) & "' "
                ' Vendor selections use enTables.Vendor, and all others use enTables.Employee.
                If SelectIDtoChange.SelectedValue = "Vendor" Then
                    lsSql = lsSql & " AND EntryType = " & enTables.Vendor & ";"
                Else
                    lsSql = lsSql & " AND EntryType = " & enTables.Employee & ";"
                End If
                If gf_ExecuteQuery((CType(System.Web.HttpContext.Current.Session("cnGlobal"), System.Data.OleDb.OleDbConnection)), lsSql) = -1 Then Throw New ApplicationException(lsSql)

            Else

                ' Group branch: the ID is an EGID of EmployeeGroup. sBQTableName is set here in
                ' both rename and merge modes, unlike the individual branch.
                sBQTableName = "EmployeeGroup"
                ' The EmployeeGroup row is renamed only when not merging. On a merge it is deleted
                ' after the references move.
                If chkMerge.Checked = False Then
                    lsSql = "UPDATE EmployeeGroup "
                    lsSql = lsSql & "SET EGID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
                    lsSql = lsSql & "WHERE EGID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                    If gf_ExecuteQuery((CType(System.Web.HttpContext.Current.Session("cnGlobal"), System.Data.OleDb.OleDbConnection)), lsSql) = -1 Then Throw New ApplicationException(lsSql)
                End If
                lsSql = "UPDATE BudgetActivity "
                lsSql = lsSql & "SET EGID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
                lsSql = lsSql & "WHERE EGID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                If gf_ExecuteQuery((CType(System.Web.HttpContext.Current.Session("cnGlobal"), System.Data.OleDb.OleDbConnection)), lsSql) = -1 Then Throw New ApplicationException(lsSql)
                lsSql = "UPDATE BudgetExpense "
                lsSql = lsSql & "SET EGID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
                lsSql = lsSql & "WHERE EGID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                If gf_ExecuteQuery((CType(System.Web.HttpContext.Current.Session("cnGlobal"), System.Data.OleDb.OleDbConnection)), lsSql) = -1 Then Throw New ApplicationException(lsSql)
                ' EmployeeProjectData holds group IDs in its EmployeeID column. Restricting to
                ' IsEmployeeGroup = -1 keeps an individual's row with the same ID text from being
                ' renamed.
                lsSql = "UPDATE EmployeeProjectData "
                lsSql = lsSql & "SET EmployeeID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
                lsSql = lsSql & "WHERE IsEmployeeGroup = -1 AND EmployeeID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                If gf_ExecuteQuery((CType(System.Web.HttpContext.Current.Session("cnGlobal"), System.Data.OleDb.OleDbConnection)), lsSql) = -1 Then Throw New ApplicationException(lsSql)
                lsSql = "UPDATE FeeScheduleDetail "
                lsSql = lsSql & "SET EGID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
                lsSql = lsSql & "WHERE EGID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                If gf_ExecuteQuery((CType(System.Web.HttpContext.Current.Session("cnGlobal"), System.Data.OleDb.OleDbConnection)), lsSql) = -1 Then Throw New ApplicationException(lsSql)
                lsSql = "UPDATE FeeScheduleDetailExp "
                lsSql = lsSql & "SET EGID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
                lsSql = lsSql & "WHERE EGID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                If gf_ExecuteQuery((CType(System.Web.HttpContext.Current.Session("cnGlobal"), System.Data.OleDb.OleDbConnection)), lsSql) = -1 Then Throw New ApplicationException(lsSql)
                ' Employees whose default group was the old group now default to the new one. This
                ' runs in both modes, so a merge does not leave dangling defaults.
                lsSql = "UPDATE Employee "
                lsSql = lsSql & "SET DefaultGroupID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
                lsSql = lsSql & "WHERE DefaultGroupID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                If gf_ExecuteQuery((CType(System.Web.HttpContext.Current.Session("cnGlobal"), System.Data.OleDb.OleDbConnection)), lsSql) = -1 Then Throw New ApplicationException(lsSql)
            End If
            ' Final merge step: removes the old master row, from Employee for an individual or
            ' from EmployeeGroup for a group. It runs after all references have been moved to the
            ' new ID.
            If chkMerge.Checked = True Then
                If fb_IsGroup = False Then
                    lsSql = "DELETE FROM Employee "
                    lsSql = lsSql & "WHERE (EmployeeID = '" & gf_CleanString(Trim(txtOldID.Text)) & "');"
                Else
                    lsSql = "DELETE FROM EmployeeGroup "
                    lsSql = lsSql & "WHERE (EGID = '" & gf_CleanString(Trim(txtOldID.Text)) & "');"
                End If
                If gf_ExecuteQuery((CType(System.Web.HttpContext.Current.Session("cnGlobal"), System.Data.OleDb.OleDbConnection)), lsSql) = -1 Then Throw New ApplicationException(lsSql)
            End If
            '*** update the report query tables (primary and join)
            If fb_IsGroup = False Then
                'report query
                fs_UpdateQueryTable("EmployeeID", gf_CleanString(Trim(txtOldID.Text)), Trim(txtNewID.Text))
            Else
                ' Report query tables are updated inside the open transaction, before COMMIT. An
                ' exception raised by fs_UpdateQueryTable still reaches the Catch and rolls back
                ' the table updates. The column name passed is EGID for groups and EmployeeID
                ' otherwise.
                fs_UpdateQueryTable("EGID", gf_CleanString(Trim(txtOldID.Text)), Trim(txtNewID.Text))
            End If
            ' Commits only after every statement, and the query table update, has run without
            ' throwing. Nothing is made permanent before that point.
            gf_ExecuteQuery((CType(System.Web.HttpContext.Current.Session("cnGlobal"), System.Data.OleDb.OleDbConnection)), "COMMIT TRANSACTION;")

            ' The success message uses the custom label stored in the session for the selected
            ' kind, with " Group" appended for groups. A selection other than Employee or Vendor
            ' commits without showing a message.
            If SelectIDtoChange.SelectedValue = "Employee" Then
                If fb_IsGroup = False Then
                    f_MsgTable = Session("gs_Employee_CusLabels_0")
                Else
                    f_MsgTable = Session("gs_Employee_CusLabels_0") & " Group"
                End If
                Call Alert.Show(f_MsgTable & " ID has been changed successfully.", "alert")
            End If
            If SelectIDtoChange.SelectedValue = "Vendor" Then
                If fb_IsGroup = False Then
                    f_MsgTable = Session("VNDRCustonLabel")
                Else
                    f_MsgTable = Session("VNDRCustonLabel") & " Group"
                End If
                Call Alert.Show(f_MsgTable & " ID has been changed successfully.", "alert")
            End If

        Catch ex As Exception
            ' Undoes every statement since BEGIN TRANSACTION, so a failure partway through leaves
            ' all tables on the old ID.
            gf_ExecuteQuery((CType(System.Web.HttpContext.Current.Session("cnGlobal"), System.Data.OleDb.OleDbConnection)), "ROLLBACK TRANSACTION;")
            ' Nothing changed, so the caller records no change of ID.
            sBQTableName = ""
            ' The exception is passed on with its message. For a -1 return, that message is the
            ' SQL statement that failed.
            gp_ExceptionHandler(ex)
        Finally
        End Try
    End Sub

#End Region

End Class
