' Code-behind for the expense code list page: it formats the expense grid's rows, handles toolbar,
' paging and record-to-record navigation clicks, and writes per-user display settings. Row
' highlighting and multi-select happen in client script, wired up as each grid item is bound. Grid
' selection (gridExp.SelectedIndex) is the state shared by the handlers: attaching files, stepping
' next or previous and the expense type toggle all read it, and refills or dialog confirmations
' reset it to -1. The mode in ViewState "Ec_mode" decides which toolbar buttons show after Add
' New.
Imports System.Data.OleDb
Imports System.Web.UI
Imports System.Web.UI.WebControls
Partial Public Class ExpenseCodes
    Inherits System.Web.UI.Page


    Protected Sub gridExp_ItemDataBound(sender As Object, e As DataGridItemEventArgs) Handles gridExp.ItemDataBound
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.EditItem Or e.Item.ItemType = ListItemType.SelectedItem Or e.Item.ItemType = ListItemType.AlternatingItem Then
            ' Only data rows get handlers, because the type check excludes header and footer.
            ' Click passes false and mouseover passes true as the last argument, along with the
            ' delete image's client ID and the JavaScript-encoded text of cell 1, the same value
            ' fp_AttachFiles sends as the record ID.
            e.Item.Attributes.Add("onclick", "javascript:SaveSelectedIds('" & CType(e.Item.FindControl("imgDeleteButton"), System.Web.UI.WebControls.Image).ClientID & "','" & System.Web.HttpUtility.JavaScriptStringEncode(e.Item.Cells(1).Text) & "',event,false);")
            e.Item.Attributes.Add("onmouseover", "javascript:SaveSelectedIds('" & CType(e.Item.FindControl("imgDeleteButton"), System.Web.UI.WebControls.Image).ClientID & "','" & System.Web.HttpUtility.JavaScriptStringEncode(e.Item.Cells(1).Text) & "',event,true);")
            e.Item.Style("cursor") = "hand"
            e.Item.ToolTip = "Click to select multiple rows or use CTRL+hover to select rows in a sequence"

            'clear out delete button if user cannot delete.
            e.Item.Cells(18).Enabled = CType(Session("AllowDelete_Exp"), Boolean)
        End If

        ' This runs for every item type, so any row whose cell 13 reads "Yes" is greyed and its
        ' tooltip replaced with "Inactive", overriding the selection tooltip set above.
        If e.Item.Cells(13).Text.Trim = "Yes" Then
            e.Item.ToolTip = "Inactive"
            e.Item.ForeColor = System.Drawing.Color.FromArgb(0, 128, 128, 128)
        End If
        ' Maps the stored type code in cell 15 to its display label; any value other than "0", "1"
        ' or "2" is shown unchanged.
        Select Case e.Item.Cells(15).Text
            Case "0" 'Other Charge Item
                e.Item.Cells(15).Text = "Other Charge Item"
            Case "1" 'Inventory
                e.Item.Cells(15).Text = "Inventory"
            Case "2" 'Non-Inventory
                e.Item.Cells(15).Text = "Non-Inventory"
        End Select
    End Sub


    Protected Sub chk_Status_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chk_Status.CheckedChanged

        ' The checkbox state is kept twice: in Session for this session's queries and as the
        ' per-user SHOW_ACTIVE_EXPENSE setting, so it survives the next login. The grid is then
        ' refilled from page 0 and the selection is cleared.
        If chk_Status.Checked = True Then
            Session("ExpenseStatus") = 0
            gf_WriteSettings(Session("cnGlobal"), "SHOW_ACTIVE_EXPENSE", "1", True, UCase(Session("gs_UserID")))
        Else
            Session("ExpenseStatus") = -1
            gf_WriteSettings(Session("cnGlobal"), "SHOW_ACTIVE_EXPENSE", "0", True, UCase(Session("gs_UserID")))
        End If

        fp_fillExpenseGrid(0, False)
        gridExp.SelectedIndex = -1

    End Sub

    Sub fp_UpdateEmployeeControlTable(ByVal pID As String, ByVal pTable As String, Optional ByVal pType As String = "", Optional ByVal DoAll As Boolean = False)
        Dim strCheck As String
        ' Blank IDs are allowed only when DoAll is set; a blank table name always returns without
        ' doing anything.
        If pID.Trim = "" And DoAll = False Then Exit Sub
        If pTable.Trim = "" Then Exit Sub
        Try
            Select Case pType
                ' The DELETE type currently does nothing.
                Case "DELETE"

                Case Else
                    Select Case pTable
                        Case "Expense"
                            ' Single quotes are doubled because both values are concatenated
                            ' straight into the SQL text.
                            Dim strUserID As String = Replace(CStr(Session("gs_UserID")), "'", "''")
                            Dim strID As String = Replace(pID, "'", "''")
                            strCheck = "SELECT COUNT(*) FROM EmployeeControl WHERE EmployeeID = '" & strUserID & "' AND ControlType =3 AND ControlID='" & strID & "';"
                            strCheck = gf_ExecuteQueryScalar(strCheck, Session("CnGlobal"))
                            ' Inserts only when no link exists for this user, control type 3 and
                            ' ID, so repeated calls never add duplicate rows; an empty scalar
                            ' result counts as none.
                            If strCheck = "0" Or strCheck = "" Then
                                strCheck = "INSERT INTO EmployeeControl(EmployeeControlID, EmployeeID, ControlType, ControlID, LastUpdated)"
                                ' SQL providers take the GUID and date as quoted strings; any
                                ' other provider gets the {guid {...}} literal and #date#
                                ' delimiters. The timestamp is the current time converted to UTC.
                                Select Case UCase(Session("gs_DataProvider"))
                                    Case "SQL"
                                        strCheck += " VALUES ('{" & System.Guid.NewGuid.ToString & "}','" & strUserID & "',3,'" & strID & "','" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "');"
                                    Case Else
                                        strCheck += " VALUES ({guid {" & System.Guid.NewGuid.ToString & "}},'" & strUserID & "',3,'" & strID & "',#" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "#);"
                                End Select
                                gf_ExecuteQuery(Session("CnGlobal"), strCheck)
                            End If
                    End Select
            End Select

        Catch ex As Exception
            ' Errors are rethrown unchanged, so callers must handle database failures.
            Throw
        End Try
    End Sub


    Protected Sub ddExpenseType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ddExpenseType.SelectedIndexChanged
        Try
            ' Choosing the item at index 1 forces the product box on. Otherwise it follows the
            ' selected row (checked unless cell 13 reads "No"), or is cleared when nothing is
            ' selected. Any exception is ignored and leaves the box as it was.
            If ddExpenseType.SelectedIndex = 1 Then
                chkExpProd.Checked = True
            ElseIf gridExp.Items.Count > 0 And gridExp.SelectedIndex <> -1 Then
                chkExpProd.Checked = IIf(gridExp.SelectedItem.Cells(13).Text.Trim = "No", 0, 1)
            Else
                chkExpProd.Checked = False
            End If
        Catch ex As Exception
        End Try
    End Sub

    Protected Sub cmdLinkFile_Click(sender As Object, e As EventArgs) Handles cmdLinkFile.Click
        fp_AttachFiles()
    End Sub

    Protected Sub lnkAttachFiles_Click(sender As Object, e As EventArgs) Handles lnkAttachFiles.Click
        fp_AttachFiles()
    End Sub

    Private Sub fp_AttachFiles()
        ' Without a selected row the user gets an alert instead; with a blank ID in cell 1 nothing
        ' is opened.
        If gridExp.SelectedIndex <> -1 Then
            Dim strHref As String = ""
            ' The popup URL carries the row's cell 1 text as ID and a fixed Type of 20.
            strHref = "<script language=Javascript> var Wnd=window.open('../FileAttach/FileAttach.aspx?ID=" & gridExp.SelectedItem.Cells(1).Text.Trim
            strHref = strHref & "&Type=" & 20 & "'"
            If gridExp.SelectedItem.Cells(1).Text.Trim <> "" Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(ExpenseCodes), "MyWin", strHref & ",'FileAttach','status=0,top=200,left=300,toolbar=0,height=430,scrollbars=1,resizable=1, width=630');Wnd.focus()</script>")
            End If
        Else
            Page.ClientScript.RegisterClientScriptBlock(GetType(ExpenseCodes), "Alert Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Please select an entry prior to linking file.'); </script>")
        End If

    End Sub

    Protected Sub cmdPrintEditPanel_Click(sender As Object, e As ImageClickEventArgs) Handles cmdPrintEditPanel.Click
        gp_OpenReport("Expense Codes", Session, Page, True, False)
    End Sub

    Protected Sub lnkPrintEditPanel_Click(sender As Object, e As EventArgs) Handles lnkPrintEditPanel.Click
        gp_OpenReport("Expense Codes", Session, Page, True, False)
    End Sub

    Protected Sub cmdAddNew_Click(sender As Object, e As ImageClickEventArgs) Handles cmdAddNew.Click

        ' The mode is set before fp_ClickNew runs. The visibility check below reads it afterwards,
        ' so it hides attach and navigation controls unless fp_ClickNew has switched the mode to
        ' "Edit".
        ViewState("Ec_mode") = "New"
        fp_ClickNew()
        cmdUpdate.Visible = False
        lnkUpdate.Visible = False
        cmdSave.Visible = True
        lnkSave.Visible = True
        If ViewState("Ec_mode") = "Edit" Then
            cmdLinkFile.Visible = True
            lnkAttachFiles.Visible = True
            cmdNext.Visible = True
            lnkNext.Visible = True
            cmdPrevious.Visible = True
            lnkPrevious.Visible = True
        Else
            cmdLinkFile.Visible = False
            lnkAttachFiles.Visible = False
            cmdNext.Visible = False
            lnkNext.Visible = False
            cmdPrevious.Visible = False
            lnkPrevious.Visible = False
        End If

    End Sub

    Protected Sub lnkAddNew_Click(sender As Object, e As EventArgs) Handles lnkAddNew.Click
        cmdNew_Click(Nothing, Nothing)
    End Sub

    Protected Sub cmdPnlOk_Click(sender As Object, e As EventArgs) Handles cmdPnlOk.Click
        ' CInt of a missing ViewState value yields 0, so the delete also runs when no count was
        ' stored.
        If CInt(ViewState("TEExpensesCount")) <= 0 Then
            fp_DeleteCP()
        End If

        PanelAlert.Visible = False
        pnlTB.Enabled = True
        gridExp.Enabled = True
        gridExp.SelectedIndex = -1
    End Sub

    ''' <summary>
    ''' Unlike OK, cancel keeps the current grid selection and deletes nothing.
    ''' </summary>
    Protected Sub cmdPnlCancel_Click(sender As Object, e As EventArgs) Handles cmdPnlCancel.Click
        PanelAlert.Visible = False
        pnlTB.Enabled = True
        gridExp.Enabled = True
    End Sub

    Protected Sub ddRows_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ddRows.SelectedIndexChanged
        ' The page index is reset before the size changes, so the grid never points past the last
        ' page of the new size. The setting stores the list index, not the row count.
        gridExp.CurrentPageIndex = 0
        gridExp.PageSize = CInt(ddRows.SelectedValue)
        'Store the page size.
        gf_WriteSettings(Session("cnGlobal"), "NUMBER_OF_ROWS_EXPENSE", CType(ddRows.SelectedIndex, String), True, UCase(Session("gs_UserID")))
        fp_fillExpenseGrid(0, False)
        gridExp.SelectedIndex = -1
    End Sub

    Protected Sub gridExp_PreRender(sender As Object, e As EventArgs) Handles gridExp.PreRender
        'Set the width and font-size of the datagrid footer.
        gp_SpanDataGridFooter(gridExp)
    End Sub

    Protected Sub lnkNext_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkNext.Click
        fp_MoveNext()
    End Sub

    Protected Sub cmdNext_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdNext.Click
        fp_MoveNext()
    End Sub

    Protected Sub lnkPrevious_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkPrevious.Click
        fp_MovePrevious()
    End Sub

    Protected Sub cmdPrevious_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdPrevious.Click
        fp_MovePrevious()
    End Sub

    Private Sub fp_MoveNext()
        Dim iRowCount As Integer

        cmdPrevious.Enabled = True
        lnkPrevious.Enabled = True

        iRowCount = gridExp.Items.Count

        ' Moving is limited to the current page. From -1 it selects row 0. At the last row it only
        ' disables Next; for example, with 10 rows and row 9 selected nothing moves.
        If iRowCount > 0 And gridExp.SelectedIndex < (iRowCount - 1) Then
            gridExp.SelectedIndex = gridExp.SelectedIndex + 1
            fp_DisplaySelectedRecord()

        Else
            cmdNext.Enabled = False
            lnkNext.Enabled = False

        End If

    End Sub


    Private Sub fp_MovePrevious()
        Dim iRowCount As Integer
        cmdNext.Enabled = True
        lnkNext.Enabled = True

        iRowCount = gridExp.Items.Count
        ' At row 0, or with no selection, Previous is disabled and the selection stays put.
        If iRowCount > 0 And gridExp.SelectedIndex > 0 Then
            gridExp.SelectedIndex = gridExp.SelectedIndex - 1
            fp_DisplaySelectedRecord()

        Else
            cmdPrevious.Enabled = False
            lnkPrevious.Enabled = False
        End If

    End Sub

    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        ' A grid with no Display style counts as shown. Custom fields are rebuilt and rendered
        ' only when the grid is explicitly hidden.
        If gridExp.Style("Display") = "block" Or IsNothing(gridExp.Style("Display")) Then
            Session("skipInitAttributes") = True
        Else
            Session("skipInitAttributes") = False
        End If

        If gridExp.Style("Display") = "none" Then
            objCustomUIExpense.CreateCustomList()
            objCustomUIExpense.RenderCustomFields("")
        End If
    End Sub

    Private Sub gridExp_ItemCreated(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridExp.ItemCreated
        ' put tooltips in
        If e.Item.ItemType = ListItemType.Header Then
            ' The ID column's header tooltip is prefixed with the label held in Session
            ' "EC_CustomLabel".
            e.Item.Cells(4).ToolTip = Session("EC_CustomLabel") & "ID"
            e.Item.Cells(5).ToolTip = "Description"
            e.Item.Cells(6).ToolTip = "Cost"
            e.Item.Cells(7).ToolTip = "Markup"
            e.Item.Cells(8).ToolTip = "Billable"
        End If
    End Sub

    Private Sub gridExp_Init(sender As Object, e As EventArgs) Handles gridExp.Init
        ' Applied at Init so column 6 is formatted as a "Rate" decimal before any binding takes
        ' place.
        Call gf_ApplyDecimalFormatterToGridColumn(New Object() {gridExp.Columns(6)}, New Object() {"Rate"}, False)
    End Sub

End Class
