' Maintains named custom lists and their items: the drop-down holds every row of CustomddList, and
' the grid shows the CustomddListDetail rows whose ListID matches the drop-down's selected value.
' fp_SetNewMode switches between browsing (drop-down, grid, New and Delete shown) and typing a new
' list name (text box, Save and Cancel shown, grid disabled), and its browsing branch reloads the
' grid. The Cancel, New, Save, Close and Delete links forward to their image-button twins with
' Nothing arguments. The grid's edit, update, cancel, delete and footer Insert commands each write
' through the connection kept in session, then rebuild the grid from the current selection, and
' each write is followed by WriteToEventLogFile for the session user.
#Region " Imports "

Imports System.Web.UI.WebControls
Imports System.Data
Imports System.Data.OleDb

#End Region

Public Class CustomLabel_CustomList
    Inherits System.Web.UI.Page

    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents Panel2 As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents cmdHelp As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkHelp As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdDelete As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkDelete As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdSave As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkSave As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdNew As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkNew As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdCancel As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkCancel As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdClose As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkClose As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents plnMain As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents lblListName As Global.System.Web.UI.WebControls.Label
    Protected WithEvents ddItemList As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents txtItemName As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents gridList As Global.System.Web.UI.WebControls.DataGrid

#Region "Page Load"
    ''' <summary>
    ''' The session check runs on every request, postbacks included; when Session("ID") no longer
    ''' matches the current SessionID, the timeout message is written and Response.End stops the
    ''' request before any control is touched. On first load fp_SetNewMode(False) already fills the
    ''' grid, but the drop-down is still empty at that point, so the later fp_FillGridList call is
    ''' the one that shows the first list's items.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Session("ID") <> Session.SessionID Then
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If
        If Not IsPostBack Then
            fp_SetNewMode(False)
            fp_FillList()
            fp_FillGridList()
            '----Help Button----
            cmdHelp.Attributes.Add("onclick", "javascript:DisplayHelp('" + "/custom_list.htm" + "',false);return false;")
            lnkHelp.Attributes.Add("onclick", "javascript:DisplayHelp('" + "/custom_list.htm" + "',false);return false;")
        End If
    End Sub
#End Region

#Region "Others"

    ''' <summary>
    ''' pFlag defaults to True, so a bare call as in cmdNew_Click enters new-list mode. True hides
    ''' New, Delete and the drop-down, disables the grid and shows an emptied text box with Save and
    ''' Cancel. False reverses each of those settings and reloads the grid for the current
    ''' selection, but leaves the old text in the now hidden box.
    ''' </summary>
    Protected Sub fp_SetNewMode(Optional ByVal pFlag As Boolean = True)
        If pFlag Then
            cmdNew.Visible = False
            lnkNew.Visible = False
            cmdDelete.Visible = False
            lnkDelete.Visible = False
            gridList.Enabled = False
            ddItemList.Visible = False
            txtItemName.Visible = True
            txtItemName.Text = ""
            cmdSave.Visible = True
            lnkSave.Visible = True
            cmdCancel.Visible = True
            lnkCancel.Visible = True
            lblListName.Text = "New List:"
        Else
            cmdNew.Visible = True
            lnkNew.Visible = True
            cmdDelete.Visible = True
            lnkDelete.Visible = True
            gridList.Enabled = True
            ddItemList.Visible = True
            txtItemName.Visible = False
            cmdSave.Visible = False
            lnkSave.Visible = False
            cmdCancel.Visible = False
            lnkCancel.Visible = False
            lblListName.Text = "List Name:"
            fp_FillGridList()
        End If
    End Sub

    ''' <summary>
    ''' The selected ListID is turned into a GUID literal for the session's data provider by
    ''' gf_AppendSQLInsertString before querying. Callers set EditItemIndex and ShowFooter before
    ''' calling, because those settings only show up when DataBind runs here.
    ''' </summary>
    Private Sub fp_FillGridList()
        Dim adp_Table As DataTable = Nothing
        adp_Table = gf_GetDataTable2(CType(Session("CnGlobal"), OleDbConnection), "SELECT * FROM CustomddListDetail WHERE ListID = " & gf_AppendSQLInsertString(ddItemList.SelectedValue.ToString, "GUID", Session("gs_DataProvider")))
        gridList.DataSource = adp_Table
        gridList.DataBind()
    End Sub

#End Region

#Region "Form Fill"

    ''' <summary>
    ''' Binding replaces every item, so a caller that needs a given list selected, such as
    ''' cmdSave_Click, sets SelectedValue after this call.
    ''' </summary>
    Private Sub fp_FillList()
        Dim adp_Table As DataTable = Nothing
        adp_Table = gf_GetDataTable2(CType(Session("CnGlobal"), OleDbConnection), "SELECT * FROM CustomddList;")
        ddItemList.DataTextField = "ListName"
        ddItemList.DataValueField = "ListID"
        ddItemList.DataSource = adp_Table
        ddItemList.DataBind()
    End Sub

#End Region

#Region "Menu Button and Link - Cancel, New, Save, Delete"

    ''' <summary>
    ''' Leaves new-list mode without writing anything; the hidden text box is only cleared the next
    ''' time New is chosen.
    ''' </summary>
    Protected Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdCancel.Click
        fp_SetNewMode(False)
    End Sub

    ''' <summary>
    ''' Passing Nothing works because the image-button handlers never read sender or e.
    ''' </summary>
    Protected Sub lnkCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkCancel.Click
        cmdCancel_Click(Nothing, Nothing)
    End Sub

    Protected Sub cmdNew_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdNew.Click
        fp_SetNewMode()
    End Sub

    Protected Sub lnkNew_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkNew.Click
        cmdNew_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' The new ListID is generated before validation, so a rejected save just drops it. The name is
    ''' trimmed and single quotes are doubled for both the duplicate check and the insert, e.g. Size
    ''' 'L' becomes Size ''L'' in the SQL text.
    ''' </summary>
    Protected Sub cmdSave_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSave.Click
        Dim pl_ID As String = System.Guid.NewGuid.ToString
        Dim ls_sql As String
        Dim vCheckValue As Object

        If txtItemName.Text.Trim <> "" Then
            'Check if same list name already exists then display msg
            vCheckValue = gf_ExecuteQueryScalar("SELECT COUNT(*) FROM CustomddList WHERE ListName='" & Replace(txtItemName.Text.Trim, "'", "''") & "';", CType(Session("cnGlobal"), OleDbConnection))
            ' The scalar is compared as text: a count of "0" or an empty result means no
            ' duplicate, and anything else blocks the save and keeps new-list mode.
            If vCheckValue <> "0" And vCheckValue <> "" Then
                Alert.Show("You have entered a duplicate list name. List name must be a unique value.", "alert")
            Else
                ls_sql = "INSERT INTO CustomddList (ListID,ListName,LastUpdated) VALUES("
                ls_sql = ls_sql & gf_AppendSQLInsertString(pl_ID, "GUID", Session("gs_DataProvider")) & ",'" & Replace(txtItemName.Text.Trim, "'", "''") & "',"
                ' LastUpdated is the current time converted to UTC, formatted by MakeUSDATE and
                ' wrapped as a date literal for the provider.
                ls_sql = ls_sql & gf_AppendSQLInsertString(MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True), "date", Session("gs_DataProvider")) & ");"

                gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), ls_sql)
                WriteToEventLogFile(Session("gs_UserID").ToString, "Custom List", "New", txtItemName.Text.Trim)
                ' Refill first so the new row exists in the drop-down, then select it by its
                ' generated ID; fp_SetNewMode(False) then reloads the grid for that new list.
                fp_FillList()
                ddItemList.SelectedValue = pl_ID
                fp_SetNewMode(False)
            End If
        Else
            ' A blank name keeps new-list mode and returns focus to the text box.
            Alert.Show("List Name cannot be blank. Please enter List Name.", "alert")
            txtItemName.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Leaving edit mode also restores the footer that EditCommand hid, so the Insert row comes
    ''' back.
    ''' </summary>
    Protected Sub gridList_CancelCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridList.CancelCommand

        gridList.EditItemIndex = -1
        gridList.ShowFooter = True
        fp_FillGridList()

    End Sub

    ''' <summary>
    ''' Item deletion uses the same guard as list deletion: while any CustomLabel row refers to the
    ''' selected list, none of its items can be removed. vlng_ListID first holds the selected ID and
    ''' is then reused for the count.
    ''' </summary>
    Protected Sub gridList_DeleteCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridList.DeleteCommand
        Try
            Dim vlng_ListID As Object
            vlng_ListID = ddItemList.SelectedValue
            vlng_ListID = gf_ExecuteQueryScalar("SELECT COUNT(ListID) FROM CustomLabel WHERE ListID = " & gf_AppendSQLInsertString(vlng_ListID.ToString, "GUID", Session("gs_DataProvider")) & ";", CType(Session("cnGlobal"), OleDbConnection))
            If vlng_ListID > 0 Then
                Alert.Show("List used in Custom Label cannot be deleted.", "alert")
            Else
                Dim str_SelInstID As String = ""
                ' Parsing the row's hidden ID through System.Guid normalises it and throws on
                ' malformed text, which the Catch shows as an alert before any DELETE runs.
                str_SelInstID = New System.Guid(CType(e.Item.FindControl("lblListDetailID"), System.Web.UI.WebControls.Label).Text.Trim).ToString

                gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), "DELETE FROM CustomddListDetail WHERE ListDetailID IN('" & str_SelInstID & "')")

                WriteToEventLogFile(Session("gs_UserID").ToString, "Custom List", "Modify", ddItemList.SelectedItem.Text)
                gridList.EditItemIndex = -1
                gridList.ShowFooter = True
                fp_FillGridList()
            End If
        Catch ex As Exception
            Alert.Show(ex.Message, "alert")
        End Try
    End Sub

    ''' <summary>
    ''' Hiding the footer while a row is being edited keeps the Insert row away until Update or
    ''' Cancel brings it back.
    ''' </summary>
    Protected Sub gridList_EditCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridList.EditCommand
        gridList.ShowFooter = False
        gridList.EditItemIndex = e.Item.ItemIndex
        fp_FillGridList()
    End Sub

    ''' <summary>
    ''' DataGrid raises ItemCommand for every command, edit and delete included, so only the
    ''' footer's "Insert" command name is acted on here. The duplicate check has no ListID filter,
    ''' so a description already used in any list is rejected. The check doubles quotes, while the
    ''' stored text goes through gf_CleanString.
    ''' </summary>
    Protected Sub gridList_ItemCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridList.ItemCommand
        Dim ls_NewDescription, ls_SelListID, ls_strSQL, ls_NewListDetailID As String
        If e.CommandName = "Insert" Then
            ls_NewDescription = (CType(e.Item.FindControl("txtNewDescription"), TextBox).Text)
            ls_SelListID = ddItemList.SelectedValue.ToString
            ls_NewListDetailID = System.Guid.NewGuid.ToString
            Dim vCheckValue As Object
            ls_strSQL = ""

            If ls_NewDescription.Trim <> "" Then
                Try
                    vCheckValue = gf_ExecuteQueryScalar("SELECT COUNT(*) FROM CustomddListDetail WHERE Description='" & Replace(Trim(ls_NewDescription), "'", "''") & "';", CType(Session("cnGlobal"), OleDbConnection))
                    If vCheckValue <> "0" And vCheckValue <> "" Then
                        Alert.Show(ls_NewDescription & " already exists.", "alert")
                        Exit Sub
                    End If
                    ls_strSQL = "INSERT INTO CustomddListDetail (ListDetailID,ListID,Description,LastUpdated)"
                    ls_strSQL = ls_strSQL & " VALUES("
                    ls_strSQL = ls_strSQL & gf_AppendSQLInsertString(ls_NewListDetailID, "GUID", Session("gs_DataProvider")) & ", "
                    ls_strSQL = ls_strSQL & gf_AppendSQLInsertString(ls_SelListID, "GUID", Session("gs_DataProvider")) & ", "
                    ls_strSQL = ls_strSQL & "'" & gf_CleanString(ls_NewDescription) & "', "
                    ls_strSQL = ls_strSQL & gf_AppendSQLInsertString(MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True), "DATE", Session("gs_DataProvider")) & ");"

                    gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), ls_strSQL)
                    ' ShowFooter is left alone because the footer had to be visible for Insert to
                    ' be issued.
                    gridList.EditItemIndex = -1
                    fp_FillGridList()
                    WriteToEventLogFile(Session("gs_UserID").ToString, "Custom List", "Modify", ddItemList.SelectedItem.Text)
                Catch ex As Exception
                    Alert.Show(ex.Message, "alert")
                End Try
            Else
                Alert.Show("Please enter Description.", "alert")
                CType(e.Item.FindControl("txtNewDescription"), TextBox).Focus()
                Exit Sub
            End If
        End If
    End Sub

    Protected Sub lnkSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        cmdSave_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Changing the selected list only reloads the grid; the drop-down items stay as they are.
    ''' </summary>
    Protected Sub ddItemList_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddItemList.SelectedIndexChanged
        fp_FillGridList()
    End Sub

    ''' <summary>
    ''' The edited row's ID comes from its hidden label and is normalised through System.Guid, so
    ''' malformed text ends in the Catch alert. The duplicate check leaves out the row being edited,
    ''' so saving an unchanged description passes.
    ''' </summary>
    Protected Sub gridList_UpdateCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridList.UpdateCommand
        Dim ls_Description, ls_ListDetailID, ls_strSQL As String
        Dim vCheckValue As Object
        ls_Description = CType(e.Item.FindControl("txtEditDescription"), TextBox).Text
        ls_ListDetailID = CType(e.Item.FindControl("lblListDetailID"), Label).Text
        ls_strSQL = ""
        If ls_Description.Trim <> "" Then
            Try
                ls_ListDetailID = New System.Guid(ls_ListDetailID.Trim).ToString
                '---Check for duplicate Name---
                ls_strSQL = "SELECT COUNT(*) FROM CustomddListDetail WHERE Description='" & Replace(Trim(ls_Description), "'", "''") & "' and ListDetailID <>"
                ' JET takes a {guid {...}} literal, while other providers get the braced ID as a
                ' quoted string, e.g. '{...}' with the lowercase hyphenated form Guid.ToString
                ' returns.
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    ls_strSQL = ls_strSQL & "{guid {" & ls_ListDetailID & "}};"
                Else
                    ls_strSQL = ls_strSQL & "'{" & ls_ListDetailID & "}';"
                End If
                vCheckValue = gf_ExecuteQueryScalar(ls_strSQL, CType(Session("cnGlobal"), OleDbConnection))
                If vCheckValue <> "0" And vCheckValue <> "" Then
                    Alert.Show("You have entered a duplicate Description. Description must be a unique value.", "alert")
                    Exit Sub
                End If
                ls_strSQL = "UPDATE CustomddListDetail SET Description='" & gf_CleanString(ls_Description) & "' "
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    ' JET date literals are delimited by #, while other providers get the same UTC
                    ' MakeUSDATE text in single quotes.
                    ls_strSQL = ls_strSQL & ", LastUpdated =#" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "#"
                    ls_strSQL = ls_strSQL & " WHERE (ListDetailID = {guid {" & ls_ListDetailID & "}})"
                Else

                    ls_strSQL = ls_strSQL & ", LastUpdated ='" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "'"
                    ls_strSQL = ls_strSQL & " WHERE (ListDetailID = '{" & ls_ListDetailID & "}')"
                End If
                gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), ls_strSQL)
                ' Success clears edit mode and brings the footer back before the rebind, the same
                ' as Cancel.
                gridList.EditItemIndex = -1
                gridList.ShowFooter = True
                fp_FillGridList()
                WriteToEventLogFile(Session("gs_UserID").ToString, "Custom List", "Modify", ddItemList.SelectedItem.Text)
            Catch ex As Exception
                Alert.Show(ex.Message, "alert")
            End Try
        Else
            Alert.Show("Please enter Description.", "alert")
            CType(e.Item.FindControl("txtEditDescription"), TextBox).Focus()
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Closing happens in the browser: the script tries to focus the opener's cmdHelp element and
    ''' then closes, and if there is no opener or focusing throws, the catch still closes the
    ''' window.
    ''' </summary>
    Protected Sub cmdClose_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClose.Click
        Page.ClientScript.RegisterClientScriptBlock(GetType(CustomLabel_CustomList), "MyWin", "<script language=Javascript>try{opener.document.getElementById('cmdHelp').focus();window.close(); }catch(e){window.close();};</script>")
    End Sub

    Protected Sub lnkClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkClose.Click
        cmdClose_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' A count of "0" or an empty result allows the delete; any other count shows the in-use alert.
    ''' Detail rows are deleted first, and only when the provider is "SQL"; for other providers only
    ''' the CustomddList row is deleted here.
    ''' </summary>
    Protected Sub cmdDelete_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdDelete.Click
        Try
            Dim vlng_ListID As Object
            vlng_ListID = ddItemList.SelectedValue
            vlng_ListID = gf_ExecuteQueryScalar("SELECT COUNT(ListID) FROM CustomLabel WHERE ListID = " & gf_AppendSQLInsertString(vlng_ListID.ToString, "GUID", Session("gs_DataProvider")) & ";", CType(Session("cnGlobal"), OleDbConnection))
            If vlng_ListID = "0" Or vlng_ListID = "" Then
                'Delete List Detail First
                If Session("gs_DataProvider").ToString.ToUpper = "SQL" Then
                    gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), "DELETE FROM CustomddListDetail WHERE ListID =" & gf_AppendSQLInsertString(ddItemList.SelectedValue.ToString, "GUID", Session("gs_DataProvider")) & ";")
                End If

                'Delete list master
                gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), "DELETE FROM CustomddList WHERE ListID =" & gf_AppendSQLInsertString(ddItemList.SelectedValue.ToString, "GUID", Session("gs_DataProvider")) & ";")
                WriteToEventLogFile(Session("gs_UserID").ToString, "Custom List", "Delete", ddItemList.SelectedItem.Text)
                ' Refill the drop-down so the deleted list disappears, then reload the grid for
                ' whichever list the refilled drop-down now selects.
                fp_FillList()
                fp_FillGridList()
            Else
                Alert.Show("List used in Custom Label cannot be deleted.", "alert")
            End If
        Catch ex As Exception
            Alert.Show(ex.Message, "alert")
        End Try

    End Sub

    ''' <summary>
    ''' Forwards to cmdDelete_Click, so the link and the image share one in-use check and one delete
    ''' order.
    ''' </summary>
    Protected Sub lnkDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkDelete.Click
        cmdDelete_Click(Nothing, Nothing)
    End Sub

#End Region


End Class
