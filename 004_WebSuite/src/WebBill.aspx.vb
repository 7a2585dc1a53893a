' Imports a vendor's unbilled, posted expense-log and time entries into a vendor bill.
' fp_fillTEGrid lists the candidate entries in grdFrmTE with the first one checked. The OK button
' or link collects the checked rows' IDs into a provider-specific quoted list and passes it to
' fp_fillItemReceivedFrmUnbilledTE. That method reloads those rows, calls fp_AddinVendorBillTable,
' which can stop the import through its flag, then sets each row's VendorBillID to the bill GUID
' held in ViewState and refreshes the detail grid. Both handlers check session permissions first
' and re-enable the page panels after a denial or an import.
Imports System.Data.OleDb
Imports System.Convert
Imports Jayrock.Json
Imports Jayrock.Json.Conversion
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.Page
Imports System.Math
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Web
Imports CrystalDecisions.Shared
Imports System.Web.UI.HtmlControls

Partial Public Class frmVendorBills
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Checked right after fp_AddinVendorBillTable runs; when True, none of the selected entries
    ''' are linked to the bill and the grid is not refreshed.
    ''' </summary>
    Private blnIsClosed As Boolean

    Protected WithEvents pnlBottom As Panel
    Protected WithEvents pnlfrmTE As Panel
    ''' <summary>
    ''' Only the value "True" lets the OK handlers gather checked rows and import them; any other
    ''' value just closes the import panel.
    ''' </summary>
    Protected WithEvents HiddenFieldUnbilledTE As HiddenField
    Protected WithEvents grdFrmTE As DataGrid

    Protected Sub btnOkTE_Click(sender As Object, e As System.Web.UI.ImageClickEventArgs) Handles btnOkTE.Click

        ' Blocks the import when importing is not allowed, or when the bill's approval status is
        ' "2" and editing approved bills is not allowed; VB's Or/And evaluate every operand here.
        If (Session("giVB_AllowImport") = False Or (Session("giVB_AllowEditApproved") = False And Session("ApprovalStatusVB") = "2")) Then
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(frmVendorBills), "Alert Message", "<script language=Javascript> alert('You do not have permission to Import or Updating an Approved Vendor Bill  , Please contact your System Administrator.'); </script>")
            pnlfrmTE.Visible = False
            Panel1.Enabled = True
            PanelAdEditSFSdetail.Enabled = True
            pnlBottom.Enabled = True
        Else

            Dim i As Int16
            Dim GuIDSSelected As String = ""

            If HiddenFieldUnbilledTE.Value = "True" Then
                Try
                    ' The loop variable is Int16, so the grid must hold fewer than 32768 rows.
                    For i = 0 To grdFrmTE.Items.Count - 1
                        If DirectCast(grdFrmTE.Items(i).Cells(0).FindControl("chkSel"), CheckBox).Checked Then
                            If UCase(Session("gs_DataProvider")) = "SQL" Then
                                ' The SQL provider needs each GUID as a quoted, braced literal, so
                                ' two checked rows with IDs A and B build '{A}','{B}', before the
                                ' trailing comma is dropped; other providers get {A},{B}.
                                GuIDSSelected = GuIDSSelected & "'{" & grdFrmTE.Items(i).Cells(6).Text & "}',"
                            Else
                                GuIDSSelected = GuIDSSelected & "{" & grdFrmTE.Items(i).Cells(6).Text & "},"
                            End If
                        End If
                    Next i
                    ' Drops the trailing comma only when at least one row was checked, so an empty
                    ' selection skips the import.
                    If (GuIDSSelected.Trim() <> "") Or (GuIDSSelected.Length <> 0) Then
                        GuIDSSelected = GuIDSSelected.Remove(GuIDSSelected.Length - 1, 1)
                        fp_fillItemReceivedFrmUnbilledTE(GuIDSSelected)
                    End If
                Catch ex As Exception
                End Try
            End If

            pnlfrmTE.Visible = False
            Panel1.Enabled = True
            PanelAdEditSFSdetail.Enabled = True
            pnlBottom.Enabled = True
            ' Runs the add handler with no sender or arguments after the import, and then hides
            ' the edit panel.
            btnAdd_Click(Nothing, Nothing)
            HideControls("Hide Edit Panel")
        End If
    End Sub

    ''' <summary>
    ''' Same import as btnOkTE_Click, except that an empty grid simply closes the panel through
    ''' lnkCloseTE_Click.
    ''' </summary>
    Protected Sub lnkOkTE_Click(sender As Object, e As System.EventArgs) Handles lnkOkTE.Click

        If grdFrmTE.Items.Count = 0 Then
            lnkCloseTE_Click(Nothing, Nothing)
        ElseIf (Session("giVB_AllowImport") = False Or (Session("giVB_AllowEditApproved") = False And Session("ApprovalStatusVB") = "2")) Then
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(frmVendorBills), "Alert Message", "<script language=Javascript> alert('You do not have permission to Import or Updating an Approved Vendor Bill, Please contact your System Administrator.'); </script>")
            pnlfrmTE.Visible = False
            Panel1.Enabled = True
            PanelAdEditSFSdetail.Enabled = True
            pnlBottom.Enabled = True
        Else

            Dim i As Int16
            Dim GuIDSSelected As String = ""

            If HiddenFieldUnbilledTE.Value = "True" Then
                Try
                    For i = 0 To grdFrmTE.Items.Count - 1
                        If DirectCast(grdFrmTE.Items(i).Cells(0).FindControl("chkSel"), CheckBox).Checked Then
                            If UCase(Session("gs_DataProvider")) = "SQL" Then
                                GuIDSSelected = GuIDSSelected & "'{" & grdFrmTE.Items(i).Cells(6).Text & "}',"
                            Else
                                GuIDSSelected = GuIDSSelected & "{" & grdFrmTE.Items(i).Cells(6).Text & "},"
                            End If
                        End If
                    Next i
                    ' With nothing checked the string is empty, so Remove raises an exception; the
                    ' empty Catch then skips the fill, and the panels are still restored below.
                    GuIDSSelected = GuIDSSelected.Remove(GuIDSSelected.Length - 1, 1)
                    fp_fillItemReceivedFrmUnbilledTE(GuIDSSelected)
                Catch ex As Exception
                End Try
            End If

            pnlfrmTE.Visible = False
            Panel1.Enabled = True
            PanelAdEditSFSdetail.Enabled = True
            pnlBottom.Enabled = True
            btnAdd_Click(Nothing, Nothing)
            HideControls("Hide Edit Panel")
        End If
    End Sub

    ''' <summary>
    ''' Lists a vendor's entries that are not yet billed: posted, with no VendorBillID, and with a
    ''' bill status of null, empty or 'N'. It combines expense-log rows (Type '0') and time entries
    ''' (Type '1') into one grid.
    ''' </summary>
    Private Sub fp_fillTEGrid()
        Dim TESQL As String
        Try
            TESQL = "SELECT ExpenseLog.ELID as gID, ExpenseLog.ExpID as ItemID, ExpenseLog.ProjectID as ProjectID, "
            TESQL = TESQL & "ExpenseLog.ELDescription as Description, ExpenseLog.ELCost as Cost, "
            TESQL = TESQL & "ExpenseLog.ELDate as dDate, ExpenseLog.ELUnits as Units, ExpenseLog.ELBilled AS BillStatus,  "
            TESQL = TESQL & "'0' AS Type,ExpenseLog.ELXtra as Xtra "
            TESQL = TESQL & "FROM ExpenseLog "
            ' Matches EmployeeID against the vendor ID text box; single quotes are doubled so a
            ' quote in the ID stays inside the literal.
            TESQL = TESQL & "WHERE ExpenseLog.EmployeeID ='" & Replace(txtVendorID.Text, "'", "''") & "' AND  (ExpenseLog.ELBilled is null OR ExpenseLog.ELBilled='' OR ExpenseLog.ELBilled='N') AND ExpenseLog.ELPosted<>0 AND ExpenseLog.VendorBillID is null "
            TESQL = TESQL & "UNION ALL "
            TESQL = TESQL & "SELECT TimeEntry.TEID as gID, TimeEntry.ActivityID as ItemID,TimeEntry.ProjectID as "
            TESQL = TESQL & "ProjectID, TimeEntry.TEDescription as Description,  "
            TESQL = TESQL & "TimeEntry.TECostRate as Cost, TimeEntry.TEDate as dDate, "
            TESQL = TESQL & "TimeEntry.TEHours as Units, TimeEntry.TEBillStatus AS BillStatus, "
            TESQL = TESQL & " '1' AS Type,TimeEntry.TEXtraWork as Xtra FROM  "
            TESQL = TESQL & "TimeEntry "
            TESQL = TESQL & "WHERE TimeEntry.EmployeeID ='" & Replace(txtVendorID.Text, "'", "''") & "' AND (TimeEntry.TEBillStatus is null OR TimeEntry.TEBillStatus='' OR TimeEntry.TEBillStatus='N') AND TimeEntry.TEPosted<>0  AND TimeEntry.VendorBillID is null"
            Dim tmpDataTable As DataTable = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), TESQL, 0, 10, Session("MaximumRecords"), True)

            ' Appending "" turns a missing session value into an empty string, so the default
            ' column header stays unless a custom project label exists.
            If Session("gs_Project_CusLabels_0") & "" <> "" Then
                grdFrmTE.Columns(1).HeaderText = Session("gs_Project_CusLabels_0")
            End If

            grdFrmTE.DataSource = tmpDataTable
            grdFrmTE.DataBind()
            ' Pre-selects and checks the first row, so pressing OK right away imports at least
            ' that entry.
            If grdFrmTE.Items.Count > 0 Then
                grdFrmTE.SelectedIndex = 0
                DirectCast(grdFrmTE.Items(0).FindControl("chkSel"), CheckBox).Checked = True
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' GuIDsSelected must already be a comma-separated, provider-quoted ID list as built by the OK
    ''' handlers; it is inserted into both IN clauses as given.
    ''' </summary>
    Private Sub fp_fillItemReceivedFrmUnbilledTE(ByVal GuIDsSelected As String)
        Dim iLoop As Int32
        Dim dc As DataColumn
        Dim tmpDataTable2 As DataTable
        Dim VendorBillGuidID_AsString As String
        Dim sSQL As String
        Dim sCog As String
        Try
            VendorBillGuidID_AsString = ""
            sSQL = ""
            If GuIDsSelected = "" Then Exit Sub

            ' IsService marks where each row came from ('0' for ExpenseLog, '1' for TimeEntry);
            ' the update loop uses it to choose the table to update.
            sSQL = "SELECT ExpenseLog.ELID as gID, ExpenseLog.ExpID as ItemID,'0' as IsService, ExpenseLog.ProjectID as ProjectID, "
            sSQL = sSQL & "ExpenseLog.ELDescription as Description, ExpenseLog.ELCost as Cost, "
            sSQL = sSQL & "ExpenseLog.ELDate as dDate, ExpenseLog.ELUnits as Units, ExpenseLog.ELBilled AS BillStatus,  "
            sSQL = sSQL & "ExpenseLog.VendorBillID as VendorBillID, ExpenseLog.ELMemo as bMemo,'0' AS Type,ExpenseLog.ELXtra AS Xtra, ApprovedBy, ApprovalStatus, ELPosted as Approved,EmployeeID , Classification  "
            sSQL = sSQL & ",IncomeAccountID,ExpenseAccountID FROM ExpenseLog "
            sSQL = sSQL & "WHERE ExpenseLog.ELID  in (" & GuIDsSelected & ")"
            sSQL = sSQL & "UNION ALL "
            sSQL = sSQL & "SELECT TimeEntry.TEID as gID, TimeEntry.ActivityID as ItemID,'1' as IsService,TimeEntry.ProjectID as "
            sSQL = sSQL & "ProjectID, TimeEntry.TEDescription as Description,  "
            sSQL = sSQL & "TimeEntry.TECostRate as Cost, TimeEntry.TEDate as dDate, "
            sSQL = sSQL & "TimeEntry.TEHours as Units, TimeEntry.TEBillStatus AS BillStatus, "
            sSQL = sSQL & "TimeEntry.VendorBillID as  VendorBillID, TimeEntry.TEMemo as bMemo, '1' AS Type, TimeEntry.TEXtraWork AS Xtra, ApprovedBy, ApprovalStatus, TEPosted as Approved,EmployeeID,Classification "
            sSQL = sSQL & ",IncomeAccountID,ExpenseAccountID from TimeEntry "
            sSQL = sSQL & "WHERE TimeEntry.TEID  in (" & GuIDsSelected & ");"

            tmpDataTable2 = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), sSQL, 1, 10, Session("MaximumRecords"), True)
            sCog = ""
            sCog = "Units*Cost"
            ' Expression column computed by the DataTable itself: for example, Units 3 and Cost 25
            ' give Amount 75.
            dc = New DataColumn("Amount", Type.GetType("System.Double"), sCog)
            tmpDataTable2.Columns.Add(dc)

            Dim bCantInsert As Boolean = False
            ' bCantInsert is passed ByRef so that fp_AddinVendorBillTable can cancel the import;
            ' the bill GUID is read from ViewState only after this call.
            fp_AddinVendorBillTable(bCantInsert)
            If blnIsClosed Or bCantInsert Then Exit Sub
            VendorBillGuidID_AsString = Me.ViewState("VendorBillGuidID_AsString")

            For iLoop = 0 To tmpDataTable2.Rows.Count - 1
                ' Converts the '0'/'1' text from the query into an integer; rows with any other
                ' value are left unchanged.
                Dim lintAppliesTo As Integer = tmpDataTable2.Rows(iLoop).Item("IsService")
                tmpDataTable2.Rows(iLoop).Item("IsService") = lintAppliesTo
                If lintAppliesTo = 0 Then
                    ' JET compares GUID columns against a braced literal such as '{id}', while
                    ' other providers receive the bare GUID text.
                    If UCase(Session("gs_DataProvider")) = "JET" Then
                        sSQL = "UPDATE ExpenseLog SET "
                        sSQL = sSQL & "VendorBillID = '{" & VendorBillGuidID_AsString & "}' "
                        sSQL = sSQL & " WHERE ELID ='{" & tmpDataTable2.Rows(iLoop).Item("gID").ToString() & "}';"
                    Else
                        sSQL = "UPDATE ExpenseLog SET "
                        sSQL = sSQL & "VendorBillID = '" & VendorBillGuidID_AsString & "' "
                        sSQL = sSQL & " WHERE ELID ='" & tmpDataTable2.Rows(iLoop).Item("gID").ToString() & "';"
                    End If
                    Try
                        ' Exit Sub leaves the whole method, not just this row, so without update
                        ' permission no row is linked and fp_fillGrid is skipped.
                        If Session("giVB_AllowUpdate") = False Then Exit Sub
                        Call gf_ExecuteQuery(Session("cnGlobal"), sSQL)
                    Catch ex As Exception
                    End Try
                ElseIf lintAppliesTo = 1 Then
                    If UCase(Session("gs_DataProvider")) = "JET" Then
                        sSQL = "UPDATE TimeEntry SET "
                        sSQL = sSQL & "VendorBillID = '{" & VendorBillGuidID_AsString & "}' "
                        sSQL = sSQL & " WHERE TEID ='{" & tmpDataTable2.Rows(iLoop).Item("gID").ToString() & "}';"
                    Else
                        sSQL = "UPDATE TimeEntry SET "
                        sSQL = sSQL & "VendorBillID = '" & VendorBillGuidID_AsString & "' "
                        sSQL = sSQL & " WHERE TEID ='" & tmpDataTable2.Rows(iLoop).Item("gID").ToString() & "';"
                    End If
                    Try
                        If Session("giVB_AllowUpdate") = False Then Exit Sub
                        Call gf_ExecuteQuery(Session("cnGlobal"), sSQL)
                    Catch ex As Exception
                    End Try
                End If
            Next iLoop

            ' Refreshes the bill's detail grid only after every selected row has been processed.
            fp_fillGrid(VendorBillGuidID_AsString, 0)
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Links each row of dt to the bill whose BillNumber matches txtBillNo. The bill's VendorBillID
    ''' is looked up again for each row through a scalar query.
    ''' </summary>
    Private Sub fp_SaveAndAppendToGridUnbilledTEndEX(ByRef dt As DataTable)
        Dim iLoop As Integer
        Dim ltyp As Integer
        Dim sSQL As String
        Dim sqltm As String = ""
        sSQL = ""
        For iLoop = 0 To dt.Rows.Count - 1
            ' fp_ExpenseOrService classifies the row by its ItemID; rows returning anything other
            ' than 0 or 1 are not updated.
            ltyp = fp_ExpenseOrService(dt.Rows(iLoop).Item("ItemID").ToString())
            If ltyp = 0 Then ' Expense log 
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    sSQL = "UPDATE ExpenseLog SET "
                    sSQL = sSQL & "VendorBillID = '{" & gf_ExecuteQueryScalar("SELECT VendorBillID FROM VendorBill WHERE BillNumber='" & Replace(txtBillNo.Text, "'", "''") & "';", Session("cnGlobal")) & "}' "
                    sSQL = sSQL & " WHERE ELID ='{" & dt.Rows(iLoop).Item("gID").ToString() & "}';"
                Else
                    sSQL = "UPDATE ExpenseLog SET "
                    ' Both provider branches build the same braced statement, so the provider
                    ' setting has no effect on this update.
                    sSQL = sSQL & "VendorBillID = '{" & gf_ExecuteQueryScalar("SELECT VendorBillID FROM VendorBill WHERE BillNumber='" & Replace(txtBillNo.Text, "'", "''") & "';", Session("cnGlobal")) & "}' "
                    sSQL = sSQL & " WHERE ELID ='{" & dt.Rows(iLoop).Item("gID").ToString() & "}';"
                End If
                ' Each update has its own Try, so a failure on one row does not stop the rows
                ' after it.
                Try
                    Call gf_ExecuteQuery(Session("cnGlobal"), sSQL)
                Catch ex As Exception
                End Try
            ElseIf ltyp = 1 Then ' time entry 
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    sSQL = "UPDATE TimeEntry SET "
                    sSQL = sSQL & "VendorBillID = '{" & gf_ExecuteQueryScalar("SELECT VendorBillID FROM VendorBill WHERE BillNumber='" & Replace(txtBillNo.Text, "'", "''") & "';", Session("cnGlobal")) & "}' "
                    sSQL = sSQL & " WHERE TEID ='{" & dt.Rows(iLoop).Item("gID").ToString() & "}';"
                Else
                    sSQL = "UPDATE TimeEntry SET "
                    sSQL = sSQL & "VendorBillID = '{" & gf_ExecuteQueryScalar("SELECT VendorBillID FROM VendorBill WHERE BillNumber='" & Replace(txtBillNo.Text, "'", "''") & "';", Session("cnGlobal")) & "}' "
                    sSQL = sSQL & " WHERE TEID ='{" & dt.Rows(iLoop).Item("gID").ToString() & "}';"
                End If
                Try
                    Call gf_ExecuteQuery(Session("cnGlobal"), sSQL)
                Catch ex As Exception
                End Try
            End If
        Next iLoop
    End Sub

End Class
