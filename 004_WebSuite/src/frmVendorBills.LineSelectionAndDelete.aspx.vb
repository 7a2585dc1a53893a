' Manages line items and whole bills on the vendor bill page: selecting a grid row, setting which
' controls the user may use, and deleting. Selecting a row copies its cells into the line-item
' fields, sets delete, submit, print and journal controls from session permission flags, and
' stores the row's line-item and bill GUIDs in Session("ls_GridGuid") and
' Session("ls_GridVBGuid"). fp_deleteLineItem deletes by those session values, so a row must be
' selected before it runs. cmdDelete_Click only opens the confirm panel and sets
' ViewState("blnDeleteWholeVB"). fp_DeleteWholeVB calls fp_DeleteVb and goes on only if
' ViewState("VBNumberDeletd") was set, which fp_DeleteVb does only after it reaches the end of its
' delete steps.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Partial Public Class frmVendorBills
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Cells are read by fixed column position, so reordering the grid's columns changes which
    ''' value lands in each field. "&amp;nbsp;" is stripped because an empty grid cell renders as
    ''' that text. The chkService checkbox sets chkdServiceOrExp, and fp_deleteLineItem later uses
    ''' that checkbox to choose between TimeEntry and ExpenseLog.
    ''' </summary>
    Protected Sub gridVendorBills_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridVendorBills.SelectedIndexChanged

        ' Re-enabled on selection; fp_deleteLineItem and btnAdd_Click disable it again after
        ' clearing the line item.
        txtBillNo.Enabled = True

4:      txtProj.Text = gridVendorBills.SelectedItem.Cells(3).Text
5:      txtActivity.Text = gridVendorBills.SelectedItem.Cells(4).Text

6:      If CType(gridVendorBills.SelectedItem.FindControl("chkService"), CheckBox).Checked = True Then

7:          txtMarkUp.Text = CStr(0)
8:          txtMarkUp.ReadOnly = True
9:          chkdServiceOrExp.Checked = True
10:         chkXtra.Enabled = True

        Else
11:         txtMarkUp.Text = gridVendorBills.SelectedItem.Cells(8).Text.Replace("&nbsp;", "")

            ' l is 1 when column 19 is "P" and security setting (10, 14, 28) is false, or when
            ' column 17 is "2" and setting (10, 15, 28) is false; otherwise it is 0. Appending ""
            ' turns a Nothing cell text into an empty string before the comparison. Example:
            ' column 19 = "P" with that setting false gives l = 1.
            Dim l As Integer = If(((gridVendorBills.SelectedItem.Cells(19).Text & "") = "P" AndAlso (Not mdlGProc.gf_GetSingleSecuritySetting(10, 14, 28))) OrElse ((gridVendorBills.SelectedItem.Cells(17).Text & "") = "2" AndAlso (Not mdlGProc.gf_GetSingleSecuritySetting(10, 15, 28))), 1, 0)

            ' Markup is locked only if l is 1, security is switched on, and the trimmed,
            ' upper-cased user ID is not SUPERVISOR. For example, SUPERVISOR with l = 1 can still
            ' edit it.
            If (l = 1 AndAlso Session("gb_SecurityOn") = True) And Session("gs_UserID").Trim.ToUpper <> "SUPERVISOR" Then
                txtMarkUp.ReadOnly = True
            Else
                txtMarkUp.ReadOnly = False
            End If

            chkXtra.Enabled = True
            ' Unchecked means the line counts as an expense, so a later line delete targets
            ' ExpenseLog instead of TimeEntry.
            chkdServiceOrExp.Checked = False

        End If

28:     TxtDescription.Text = gridVendorBills.SelectedItem.Cells(5).Text.Replace("&nbsp;", "")
29:     txtUnits.Text = gridVendorBills.SelectedItem.Cells(6).Text
30:     txtrate.Text = gridVendorBills.SelectedItem.Cells(7).Text
31:     txtAmount.Text = gridVendorBills.SelectedItem.Cells(9).Text
32:     txtNewMemo.Text = IIf(gridVendorBills.SelectedItem.Cells(10).Text = "&nbsp;", "", gridVendorBills.SelectedItem.Cells(10).Text)
33:     txtClassification.Text = gridVendorBills.SelectedItem.Cells(20).Text.Replace("&nbsp;", "")
34:     If CType(gridVendorBills.SelectedItem.Cells(14).FindControl("chkXtrag"), CheckBox).Checked = "True" Then
35:         chkXtra.Checked = True
        ElseIf CType(gridVendorBills.SelectedItem.Cells(14).FindControl("chkXtrag"), CheckBox).Checked = "False" Then
37:         chkXtra.Checked = False
        End If

38:     cmdDelete.Enabled = Session("giVB_AllowDelete")
39:     lnkDelete.Enabled = Session("giVB_AllowDelete")

40:     cmdSubmit.Enabled = Session("giVB_AllowSubmit")
41:     lnkSubmit.Enabled = Session("giVB_AllowSubmit")

42:     Session("ls_GridGuid") = gridVendorBills.SelectedItem.Cells(11).Text
43:     Session("ls_GridVBGuid") = gridVendorBills.SelectedItem.Cells(12).Text

44:     lnkPrint.Enabled = Session("giVB_AllowPrint")
45:     cmdPrint.Enabled = Session("giVB_AllowPrint")

46:     lnklistProjJournal.Enabled = True
47:     imgJournal.Enabled = True

48:     If Session("giVB_AllowUpdate") = False Then
49:         lnklistProjJournal.Enabled = False
50:         imgJournal.Enabled = False
        Else
51:         lnklistProjJournal.Enabled = True
52:         imgJournal.Enabled = True

        End If

53:     If CType(gridVendorBills.SelectedItem.Cells(13).FindControl("chkService"), CheckBox).Checked = "True" Then
54:         Session("fs_isService") = True
        ElseIf CType(gridVendorBills.SelectedItem.Cells(13).FindControl("chkService"), CheckBox).Checked = "False" Then
56:         Session("fs_isService") = False
        End If
57:     CType(gridVendorBills.SelectedItem.FindControl("btnDel"), ImageButton).Enabled = True
58:     If Session("VNDRCustonLabel") & "" <> "" Then
59:         CType(gridVendorBills.SelectedItem.FindControl("btnDel"), ImageButton).OnClientClick = "return confirm('" & "Are you sure you want to delete the existing " & Session("VNDRCustonLabel") & " Bill Time or Expense data linked to this bill ');"
        Else
            ' With no custom label in session, the browser confirm uses the fixed word Vendor.
            CType(gridVendorBills.SelectedItem.FindControl("btnDel"), ImageButton).OnClientClick = "return confirm('" & "Are you sure you want to delete the existing " & "Vendor Bill Time or Expense data linked to this bill ');"
        End If
61:     If Session("giVB_AllowEditApproved") = False And Session("ApprovalStatusVB") = "2" Then
62:         lnklistProjJournal.Enabled = False
63:         lnklistProjJournal.Attributes.Remove("onClick")
64:         imgJournal.Attributes.Remove("onClick")
        End If

65:     If CType(gridVendorBills.SelectedItem.Cells(15).FindControl("chkBillable"), CheckBox).Checked = "True" Then
66:         chkBillable.Checked = True
        ElseIf CType(gridVendorBills.SelectedItem.Cells(15).FindControl("chkBillable"), CheckBox).Checked = "False" Then
68:         chkBillable.Checked = False
        End If

69:     If ViewState("action") = "Delete" AndAlso Not txtBillNo.Text = "" Then
70:         lblAlertTextDesc.Text = "Are you sure you want to delete "
71:         lblAlertTextDesc.Text += "the existing " & Session("VNDRCustonLabel") & " Bill "

72:         PanelAlert.Visible = True
73:         If gridVendorBills.Items.Count = 1 AndAlso gridVendorBills.PageCount <= 1 Then
74:             lblAlertTextDesc.Text += "?."
75:             chk_DeleteTEndEXP_OnVendorBillDelelete.Visible = True
            Else
                ' A line-item delete never reads the time/expense checkbox, so it is hidden here.
                ' Only the single-row, single-page case deletes the whole bill and shows it.
                lblAlertTextDesc.Text += "Line Item?."
                chk_DeleteTEndEXP_OnVendorBillDelelete.Visible = False
            End If

76:         Panel1.Enabled = False
77:         pnlBottom.Enabled = False
78:         gridVendorBills.Enabled = False
        End If
79:     If ViewState("action") = "Select" Then
80:         HideControls("Hide Grid")
81:         lnkClose.Text = "Return"
            cmdClose.ImageUrl = "~/imagescss/icons_Small/arrow_undo.png"
        End If
82:     fp_FillList()
83:     fp_FillActExpItems()
    End Sub

    ''' <summary>
    ''' Runs only over Items, which holds the rows on the current grid page. It disables btnDel2
    ''' when update permission is off and never re-enables it.
    ''' </summary>
    Private Sub fp_DisableDeleteImages()
        Dim row As Integer
        Dim sSQLcmd As String = ""

        For i = 0 To gridVendorBills.Items.Count - 1
            row = i
1:          If Session("giVB_AllowUpdate") = False Then
2:              CType(gridVendorBills.Items(row).FindControl("btnDel2"), ImageButton).Enabled = False
            End If
        Next

    End Sub

    ''' <summary>
    ''' Deletes nothing itself. It checks the bill, opens the confirm panel and sets
    ''' ViewState("blnDeleteWholeVB"). The bill date from VBill_Date has quotes and commas removed
    ''' before CDate, and a date on or before the closing date is refused.
    ''' </summary>
    Protected Sub cmdDelete_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdDelete.Click
1:      If txtBillNo.Text = "" Or txtVendorID.Text = "" Then
            Exit Sub
        End If
2:      If CDate(VBill_Date().Replace("'", "").Replace(",", "")) <= Session("gs_ClosingDate") Then
3:          Page.ClientScript.RegisterStartupScript(GetType(frmVendorBills), _
                       "Alert Message", _
                       "<script language=Javascript> alert('" + _
                       "Vendor Bill with date prior to the closing date cannot be deleted.." + _
                       "'); </script>")
            ' Returning here leaves the confirm panel hidden, so the delete cannot be confirmed.
            Exit Sub
        End If

4:      lblAlertTextDesc.Text = "Are you sure you want to delete "
5:      lblAlertTextDesc.Text += "the existing " & Session("VNDRCustonLabel") & " Bill?."

6:      PanelAlert.Visible = True
7:      chk_DeleteTEndEXP_OnVendorBillDelelete.Visible = True

8:      Panel1.Enabled = False
9:      pnlBottom.Enabled = False
10:     gridVendorBills.Enabled = False
11:     ViewState("blnDeleteWholeVB") = True

    End Sub
    ''' <summary>
    ''' Deletes the current bill, logs it, clears the form, reloads the bill-number list, and
    ''' switches the view based on whether any bills remain.
    ''' </summary>
    Private Sub fp_DeleteWholeVB()
        Dim mDTa As DataTable
        Dim sSQLcmd As String = ""
        ' Cleared first so that a value left from an earlier postback cannot look like success.
        ViewState("VBNumberDeletd") = Nothing
1:      fp_DeleteVb()
        ' fp_DeleteVb leaves this Nothing on an unparsable GUID, on a billed bill for a
        ' non-supervisor, or on any exception before its last steps.
        If ViewState("VBNumberDeletd") Is Nothing Then
            Exit Sub
        End If
        ' Logged before fp_ClearControls and the next line blank the bill number.
        mdlGProc.WriteToEventLogFile(Session("gs_UserID").ToString, "Vendor Bills", "Delete", txtBillNo.Text)
2:      fp_ClearControls()
3:      txtBillNo.Text = ""
        ' Reloads the bill numbers into Session("VendorBillsID"); the two provider branches build
        ' the same query.
        Try
4:          If UCase(Session("gs_DataProvider")) = "SQL" Then
5:              sSQLcmd = "SELECT BillNumber  as ID"
            Else
6:              sSQLcmd = "SELECT BillNumber as ID"
            End If
7:          sSQLcmd += " FROM VendorBill  "
8:          sSQLcmd += " ORDER BY BillNumber;"
9:          mDTa = gf_GetDataTable(CType(Session("cnGlobal"), OleDb.OleDbConnection), sSQLcmd, 1, 10, 1000, True)
10:         Session("VendorBillsID") = mDTa
        Catch ex As Exception
            ' Rethrowing means the row count below never runs on an unassigned table.
            Throw
        End Try
11:     If mDTa.Rows.Count > 0 Then
12:         LnkBtnViewVB.Text = "View Previous Bills"
13:         LnkBtnViewVB_Click(Nothing, Nothing)
        Else
14:         LnkBtnViewVB.Text = "Create New Bill"
            ' Both branches call LnkBtnViewVB_Click; only the link text differs, chosen by whether
            ' any bill numbers remain.
            LnkBtnViewVB_Click(Nothing, Nothing)
        End If

    End Sub

    ''' <summary>
    ''' Takes the bill GUID from ViewState. It must parse in .NET "D" form (hyphenated, no braces),
    ''' because braces are added when the SQL is built. The SQL provider gets a quoted '{...}'
    ''' string, and any other provider gets a {guid {...}} literal.
    ''' </summary>
    Protected Sub fp_DeleteVb()
        Dim sLBGuID As String
        Dim sSQLcmd As String
        Dim sMsg As String
        Dim val As String
        Dim iCount As Integer

        Try
            sLBGuID = ViewState("VendorBillGuidID_AsString")
            Dim gVendorBill As Guid
            If Not Guid.TryParseExact(sLBGuID, "D", gVendorBill) Then
                Exit Sub
            End If
            ' Counts linked TimeExpense rows that already have a TransactionID. A nonzero count
            ' blocks every user except the exact, case-sensitive ID SUPERVISOR. Example: a count
            ' of "3" for any other user shows the alert, and nothing is changed.
            sSQLcmd = "SELECT COUNT(*) FROM TimeExpense "
            sSQLcmd += "WHERE VendorBillID = "

1:          If Session("gs_DataProvider") = "SQL" Then
2:              sSQLcmd = sSQLcmd + "'{" & sLBGuID & "}' "
            Else
3:              sSQLcmd = sSQLcmd + "{guid {" & sLBGuID & "}} "
            End If

4:          sSQLcmd = sSQLcmd + "AND (TransactionID IS NOT NULL);"
5:          val = gf_ExecuteQueryScalar(sSQLcmd, Session("CnGlobal"))
6:          If val.Trim <> "" Then
7:              If val <> "0" Then
8:                  If Session("gs_UserID") <> "SUPERVISOR" Then
9:                      sMsg = "You can not delete this  Bill because some of the items on \n"
10:                     sMsg += "this bill have already been billed."
11:                     Page.ClientScript.RegisterClientScriptBlock(GetType(frmVendorBills), "Alert Message", "<script language=Javascript> alert('" & sMsg & "'); </script>")
                        ' Leaving before any change keeps VBNumberDeletd as Nothing, so callers
                        ' stop too.
                        Exit Sub
                    End If
                End If
            End If

12:         Dim sa_Delstat_TimeEntryNonSupervisor As Boolean
13:         Dim sa_Delstat_ExpenseLogNonSupervisor As Boolean
14:         Try
15:             sa_Delstat_TimeEntryNonSupervisor = gf_GetSingleSecuritySetting(8, 2, 27)
16:             sa_Delstat_ExpenseLogNonSupervisor = gf_GetSingleSecuritySetting(10, 2, 27)
            Catch ex As Exception

            End Try

18:         If Session("gs_DataProvider") = "SQL" Then
19:             If chk_DeleteTEndEXP_OnVendorBillDelelete.Checked Then
20:                 If sa_Delstat_TimeEntryNonSupervisor = True Then
21:                     sSQLcmd = "DELETE FROM TimeEntry "
                        ' With the checkbox ticked, each security setting decides per table: true
                        ' deletes the linked rows, false only sets their VendorBillID to NULL. If
                        ' reading the settings threw, both stay False and the rows are only
                        ' detached. With the checkbox unticked, both tables are only detached
                        ' whatever the settings say.
                        sSQLcmd += "WHERE VendorBillID = "
                        sSQLcmd = sSQLcmd + "'{" & sLBGuID & "}' "
                        gf_ExecuteQuery(Session("cnGlobal"), sSQLcmd)
                    Else
22:                     sSQLcmd = "UPDATE TimeEntry"
23:                     sSQLcmd += " SET VendorBillID=NULL"
24:                     sSQLcmd += " WHERE VendorBillID ='{" & sLBGuID & "}';"
25:                     gf_ExecuteQuery(Session("cnGlobal"), sSQLcmd)
                    End If

26:                 If sa_Delstat_ExpenseLogNonSupervisor = True Then
27:                     sSQLcmd = "DELETE FROM ExpenseLog "
                        sSQLcmd += "WHERE VendorBillID = "
                        sSQLcmd = sSQLcmd + "'{" & sLBGuID & "}' "
                        ' Time and expense rows are handled before the VendorBill row. Only the
                        ' bill delete's affected-row count is checked, and workflow removal and
                        ' the ID-history record happen only when at least one bill row was
                        ' removed.
                        gf_ExecuteQuery(Session("cnGlobal"), sSQLcmd)
                    Else
28:                     sSQLcmd = "UPDATE ExpenseLog"
29:                     sSQLcmd += " SET VendorBillID=NULL"
30:                     sSQLcmd += " WHERE VendorBillID ='{" & sLBGuID & "}';"
31:                     gf_ExecuteQuery(Session("cnGlobal"), sSQLcmd)
                    End If
                Else
32:                 sSQLcmd = "UPDATE TimeEntry"
33:                 sSQLcmd += " SET VendorBillID=NULL"
34:                 sSQLcmd += " WHERE VendorBillID ='{" & sLBGuID & "}';"
35:                 gf_ExecuteQuery(Session("cnGlobal"), sSQLcmd)

36:                 sSQLcmd = "UPDATE ExpenseLog"
37:                 sSQLcmd += " SET VendorBillID=NULL"
38:                 sSQLcmd += " WHERE VendorBillID ='{" & sLBGuID & "}';"
39:                 gf_ExecuteQuery(Session("cnGlobal"), sSQLcmd)
                End If
40:             sSQLcmd = "DELETE FROM VendorBill "
41:             sSQLcmd += "WHERE VendorBillID = "
42:             sSQLcmd = sSQLcmd + "'{" & sLBGuID & "}' "
43:             If gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), sSQLcmd) > 0 Then
44:                 gf_DeleteFromWorkFlow(sLBGuID, True, Nothing, 11)
45:                 gp_ChangeIDHistoryAddRecord(1, "VendorBill", sLBGuID, sLBGuID, Session("gs_UserID").ToString)
                End If
            Else
46:             If chk_DeleteTEndEXP_OnVendorBillDelelete.Checked Then
47:                 If sa_Delstat_TimeEntryNonSupervisor = True Then
48:                     sSQLcmd = "DELETE FROM TimeEntry "
                        sSQLcmd += "WHERE VendorBillID = "
                        ' Same steps as the SQL branch, but each GUID goes into a {guid {...}}
                        ' literal instead of a quoted string.
                        sSQLcmd = sSQLcmd + "{guid {" & sLBGuID & "}} "
                        gf_ExecuteQuery(Session("cnGlobal"), sSQLcmd)
                    Else
49:                     sSQLcmd = "UPDATE TimeEntry"
50:                     sSQLcmd += " SET VendorBillID=NULL"
51:                     sSQLcmd += " WHERE VendorBillID = {guid {" & sLBGuID & "}};"
52:                     gf_ExecuteQuery(Session("cnGlobal"), sSQLcmd)
                    End If

53:                 If sa_Delstat_ExpenseLogNonSupervisor = True Then
54:                     sSQLcmd = "DELETE FROM ExpenseLog "
                        sSQLcmd += "WHERE VendorBillID = "
                        sSQLcmd = sSQLcmd + "{guid {" & sLBGuID & "}} "
                        gf_ExecuteQuery(Session("cnGlobal"), sSQLcmd)
                    Else
55:                     sSQLcmd = "UPDATE ExpenseLog"
56:                     sSQLcmd += " SET VendorBillID=NULL"
57:                     sSQLcmd += " WHERE VendorBillID ={guid {" & sLBGuID & "}};"
58:                     gf_ExecuteQuery(Session("cnGlobal"), sSQLcmd)
                    End If
                Else
59:                 sSQLcmd = "UPDATE TimeEntry"
60:                 sSQLcmd += " SET VendorBillID=NULL"
61:                 sSQLcmd += " WHERE VendorBillID = {guid {" & sLBGuID & "}};"
62:                 gf_ExecuteQuery(Session("cnGlobal"), sSQLcmd)

63:                 sSQLcmd = "UPDATE ExpenseLog"
64:                 sSQLcmd += " SET VendorBillID=NULL"
65:                 sSQLcmd += " WHERE VendorBillID ={guid {" & sLBGuID & "}};"
66:                 gf_ExecuteQuery(Session("cnGlobal"), sSQLcmd)
                End If
67:             sSQLcmd = "DELETE FROM VendorBill "
68:             sSQLcmd += "WHERE VendorBillID = "
69:             sSQLcmd = sSQLcmd + "{guid {" & sLBGuID & "}} "
70:             If gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), sSQLcmd) > 0 Then
71:                 gf_DeleteFromWorkFlow(sLBGuID, True, Nothing, 11)
72:                 gp_ChangeIDHistoryAddRecord(1, "VendorBill", sLBGuID, sLBGuID, Session("gs_UserID").ToString)
                End If
            End If
73:         ViewState("VBNumberDeletd") = txtBillNo.Text
74:         gf_GetLinkFilesCount(7, ViewState("VBNumberDeletd"), iCount)

75:         If iCount > 0 Then
76:             JS.Confirm("There are one or more files linked.\nThe links to the file(s) will be removed. ", "hid_f")
            End If

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Chooses the view after a bill-number delete. If any VendorBill row remains it enters
    ''' previous mode, otherwise new-bill mode. Appending "" makes an empty table give an empty
    ''' string, which leads to cmdNew_Click.
    ''' </summary>
    Private Sub fp_setPreviousOrNewModeOnBillNODelete()

        Dim s As String = gf_ExecuteQueryScalar("select top 1 BillNumber from VendorBill ", Session("cnGlobal")) & ""
        If (Not s = "") Then
            fp_SetPreviousMode()
        Else
            cmdNew_Click(Nothing, Nothing)
        End If

    End Sub

    ''' <summary>
    ''' On an approved bill (ApprovalStatusVB "2"), deleting needs edit-approved permission, and
    ''' after that update permission. Both refusals show the same alert.
    ''' </summary>
    Protected Sub btnDel_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs)
1:      If Session("giVB_AllowEditApproved") = False And Session("ApprovalStatusVB") = "2" Then
2:          Page.ClientScript.RegisterClientScriptBlock(GetType(frmVendorBills), "Alert Message", "<script language=Javascript> alert('" & "You do not have permission to delete items, please contact your Administrator" & "'); </script>")
            Exit Sub
        End If
3:      If Session("giVB_AllowUpdate") = True Then
4:          fp_deleteLineItem()
        Else
5:          Page.ClientScript.RegisterClientScriptBlock(GetType(frmVendorBills), "Alert Message", "<script language=Javascript> alert('" & "You do not have permission to delete items, please contact your Administrator" & "'); </script>")
            Exit Sub

        End If

    End Sub

    ''' <summary>
    ''' If the grid has one page showing a single row, deleting it removes the whole bill through fp_DeleteVb. That
    ''' path is subject to the bill's closing date and giVB_AllowDelete. Items counts only the rows
    ''' on the current grid page.
    ''' </summary>
    Protected Sub fp_deleteLineItem()
        Try
            Dim sGuID As String
            Dim sSQLcmd As String = ""

            ' Without a selected row there is no line-item GUID to delete by.
            If Session("ls_GridGuid") Is Nothing Then
                Exit Sub
            End If
1:          If gridVendorBills.Items.Count = 1 AndAlso gridVendorBills.PageCount <= 1 Then
2:              If CDate(Session("ls_VbDate")) <= Session("gs_ClosingDate") Then
3:                  Page.ClientScript.RegisterStartupScript(GetType(frmVendorBills), _
                            "Alert Message", _
                            "<script language=Javascript> alert('" + _
                            "Vendor Bill with date prior to the closing date cannot be deleted.." + _
                            "'); </script>")
                    ' The whole-bill path checks the bill date in Session("ls_VbDate"), while the
                    ' line-item path below checks the row's column 18.
                    Exit Sub
                End If
4:              If Session("giVB_AllowDelete") = False Then
                    ' Stops without any message when delete permission is off.
                    Exit Sub
                End If
                ' Cleared so that only a fp_DeleteVb run that reaches its end lets the grid
                ' refresh and form clearing go ahead.
                ViewState("VBNumberDeletd") = Nothing
5:              fp_DeleteVb()
                If ViewState("VBNumberDeletd") Is Nothing Then
                    Exit Sub
                End If
6:              Dim guid = CStr(ViewState("VendorBillGuidID_AsString"))
7:              fp_fillGrid(guid, gridVendorBills.CurrentPageIndex)
8:              fp_ClearLineItem()

9:              txtBillNo.Text = ""
10:             txtVendorID.Text = ""
11:             txtMemo.Text = ""
12:             txtReference.Text = ""
13:             txtBillNo.Enabled = False

14:             Exit Sub

            End If
15:         If CDate(gridVendorBills.SelectedItem.Cells(18).Text.Trim) <= Session("gs_ClosingDate") Then
16:             Page.ClientScript.RegisterStartupScript(GetType(frmVendorBills), _
                        "Alert Message", _
                        "<script language=Javascript> alert('" + _
                        "Line item with date prior to the closing date cannot be deleted.." + _
                        "'); </script>")
                ' CDate throws on a column-18 value that is not a date. The outer Catch then ends
                ' the method with nothing deleted.
                Exit Sub
            End If

            ' An exception while reading column 19 is caught here, and the method goes on to the
            ' delete.
            Try
17:             Dim blnBilled As Boolean = False

18:             If Session("gs_UserID") <> "SUPERVISOR" Then
19:                 If gridVendorBills.SelectedItem.Cells(19).Text.Trim <> "" Then
20:                     If gridVendorBills.SelectedItem.Cells(19).Text.Trim = "P" Or _
                            gridVendorBills.SelectedItem.Cells(19).Text.Trim = "L" Then
21:                         blnBilled = True

                        End If
                    End If

22:                 If blnBilled = True Then
23:                     Dim st_Msg = "You cannot delete billed Line Item,Please! contact administrator."
24:                     Page.ClientScript.RegisterClientScriptBlock(GetType(frmVendorBills), "Alert Message", "<script language=Javascript> alert('" & st_Msg & "'); </script>")
                        ' Column 19 values "P" or "L" mark the line as billed. The exact ID
                        ' SUPERVISOR skips this check entirely.
                        Exit Sub

                    End If
                End If
            Catch ex As Exception

            End Try
            Dim gLineItem As Guid
            ' The line-item GUID must parse in "D" form before it is put into SQL text.
            If Not Guid.TryParseExact(Session("ls_GridGuid").ToString, "D", gLineItem) Then
                ' chkdServiceOrExp, set during row selection, picks TimeEntry or ExpenseLog. JET
                ' gets the GUID inside braces and other providers get it plain. The grid is then
                ' refilled for the bill in Session("ls_GridVBGuid") at the same page index.
                Exit Sub
            End If
25:         If chkdServiceOrExp.Checked Then
26:             If Session("gs_DataProvider") = "JET" Then
27:                 sSQLcmd = "Delete from TimeEntry where TEID='{" & Session("ls_GridGuid").ToString & "}'"
                Else
28:                 sSQLcmd = "Delete from TimeEntry where TEID='" & Session("ls_GridGuid").ToString & "'"
                End If
            ElseIf chkdServiceOrExp.Checked = False Then
30:             If Session("gs_DataProvider") = "JET" Then
31:                 sSQLcmd = "Delete from ExpenseLog where ELID='{" & Session("ls_GridGuid").ToString & "}'"
                Else
32:                 sSQLcmd = "Delete from ExpenseLog where ELID='" & Session("ls_GridGuid").ToString & "'"
                End If
            End If
33:         gf_ExecuteQueryScalar(sSQLcmd, Session("CnGlobal"))

34:         sGuID = Session("ls_GridVBGuid")
35:         fp_fillGrid(sGuID, gridVendorBills.CurrentPageIndex)

36:         fp_ClearLineItem()
37:         txtBillNo.Enabled = False
            ' Logged with the bill number still in the textbox, after the line has been removed
            ' and the grid refilled.
            mdlGProc.WriteToEventLogFile(Session("gs_UserID").ToString, "Vendor Bills", "Delete", txtBillNo.Text)

        Catch ex As Exception


        End Try
    End Sub
    ''' <summary>
    ''' Prepares a blank line item with the grid hidden. It clears the bill GUID and the service
    ''' flag in session so that stale values from a selected row are not kept.
    ''' </summary>
    Protected Sub btnAdd_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs)

2:      Session("fs_isService") = ""
3:      txtProj.Focus()
4:      fp_ClearLineItem()
5:      Session("ls_GridVBGuid") = ""
6:      HideControls("Hide Grid")
7:      txtBillNo.Enabled = False

    End Sub

    ''' <summary>
    ''' When the link reads "View Previous Bills" the report gets an empty bill number; otherwise it
    ''' gets ff_GetCorrectBillNumber's result.
    ''' </summary>
    Protected Sub cmdPrint_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdPrint.Click
1:      If Not LnkBtnViewVB.Text = "View Previous Bills" Then
2:          Session("BillNumber") = ff_GetCorrectBillNumber()
        Else
3:          Session("BillNumber") = ""
        End If
4:      gp_OpenReport("VendorBills", Session, Page, True, False)

    End Sub
    ''' <summary>
    ''' Units reset to "1" instead of blank. chkdServiceOrExp is unchecked, so a cleared line counts
    ''' as an expense until a row is selected again.
    ''' </summary>
    Protected Sub fp_ClearLineItem()
1:      txtProj.Text = ""
2:      txtActivity.Text = ""
3:      TxtDescription.Text = ""
4:      txtUnits.Text = "1"
5:      txtrate.Text = ""
6:      txtAmount.Text = ""
7:      txtNewMemo.Text = ""
8:      txtClassification.Text = ""
9:      chkdServiceOrExp.Checked = False
10:     chkXtra.Checked = False
11:     chkBillable.Checked = False
    End Sub


    Protected Sub txtVendorID_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtVendorID.Load


    End Sub

End Class
