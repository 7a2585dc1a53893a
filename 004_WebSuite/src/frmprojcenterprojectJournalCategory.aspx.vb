' Lists, adds, edits and deletes project journal categories held in the ProjectJournaltype table,
' in a paged, sortable DataGrid. On the first request, Page_Load checks the session and the page
' permission. It then calls fp_getUserSecurity to turn the user's security string into four
' Session flags, fp_ImplementSecurities to apply those flags to the controls, and
' fp_FillGridJournal to bind the first page. Each grid command handler (edit, cancel, update,
' delete, insert through ItemCommand, paging and sorting) writes to the database where needed and
' then rebinds through fp_FillGridJournal. That call also stores the sort in ViewState("OrderBy"),
' so later rebinds keep it. The connection, the data provider name and the permission flags are
' shared through Session; the sort state and the focus target are kept in ViewState.
#Region " Imports "

Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.OleDB
Imports System.Web.UI
Imports System.Web.UI.WebControls

#End Region


''' <summary>
''' project journal category 
''' </summary>
Partial Class ProjectCenter_frmprojcenterprojectJournalCategory
    Inherits System.Web.UI.Page


#Region " Procedures "




    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' A Session("ID") that differs from the current session id is treated as an expired
        ' session: the timeout message is written and Response.End stops the request before any
        ' grid work.
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            Call gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If

        ' This page-level gate runs on every request, postbacks included, unlike the finer add,
        ' update and delete checks, which are only computed on first load.
        If Session("MainSecurity_ProjectJournalCategory") = False Then
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If

        Call gp_AddGlobalClientVar(Me.Page)

      

        ' Permission flags and the first binding are set up only on first load; on a postback,
        ' each event handler rebinds the grid itself.
        If Page.IsPostBack = False Then

            ' Order matters: fp_ImplementSecurities reads the Session flags that
            ' fp_getUserSecurity has just set.
            Call fp_getUserSecurity()
            Call fp_ImplementSecurities()
            Call fp_FillGridJournal()
        End If

    End Sub

    ''' <summary>
    ''' fill grid of the project journal category
    ''' </summary>
    Private Sub fp_FillGridJournal(Optional ByVal PageNumber As Integer = 0, Optional ByVal pOrderBy As String = "JType")

        Dim dt As DataTable = Nothing
        Dim dr As DataRow = Nothing
        Dim objRecordCount As Object

        ' The page size is fixed at 15. pOrderBy is appended right after "order by", so it must be
        ' a column name, optionally followed by ASC or DESC, as the sort handler builds it; the
        ' default is "JType".
        dt = gf_GetDataTable(CType(Session("CnGlobal"), OleDbConnection), "Select * from ProjectJournaltype where IsSystemType <> -1 order by " & pOrderBy, PageNumber, 15, Session("MaximumRecords"), False)

        'code for pagination 
        objRecordCount = gf_ExecuteQueryScalar("SELECT count(JTypeID) FROM ProjectJournaltype where IsSystemType <> -1", Session("cnGlobal"))
        ' The count uses the same IsSystemType filter as the data query, so the grid's virtual
        ' total matches the rows being paged. An empty scalar result is taken as zero rows.
        If objRecordCount <> "" Then
            gridJournalCategory.VirtualItemCount = CInt(objRecordCount)  'total number of rows
        Else
            gridJournalCategory.VirtualItemCount = 0
        End If

        gridJournalCategory.DataSource = dt
        gridJournalCategory.DataBind()
        ' This remembered order is what the edit, delete, insert, update and paging handlers pass
        ' back in. The sort handler passes its new order here instead of writing
        ' ViewState("OrderBy") itself.
        ViewState("OrderBy") = pOrderBy
    End Sub

    ''' <summary>
    ''' Cancel editing in the data grid.
    ''' </summary>
    Protected Sub gridJournalCategory_CancelCommand(ByVal source As Object, ByVal e As DataGridCommandEventArgs) Handles gridJournalCategory.CancelCommand
        ' Setting the index to -1 takes every row out of edit mode.
        gridJournalCategory.EditItemIndex = -1
        ' The footer holds the insert row, so it is shown again only when the add permission flag
        ' is set.
        gridJournalCategory.ShowFooter = Session("giPJG_AllowAdd")
        ' No order is passed here, so the default "JType" order is used and ViewState("OrderBy")
        ' is reset to it.
        Call fp_FillGridJournal(gridJournalCategory.CurrentPageIndex)
    End Sub

    ''' <summary>
    ''' Delete record in the data grid
    ''' </summary>
    Protected Sub gridJournalCategory_DeleteCommand(ByVal source As Object, ByVal e As DataGridCommandEventArgs) Handles gridJournalCategory.DeleteCommand

        Try

            ' Reads the numeric JType from the row's "JType" label. The same variable is then
            ' reused to hold the count of ProjectJournal rows that reference that type.
            Dim lbJTypeID As Object = CInt(CType(e.Item.FindControl("JType"), Label).Text)
            lbJTypeID = gf_ExecuteQueryScalar("SELECT COUNT(*) FROM ProjectJournal WHERE JType = " & lbJTypeID & ";", Session("cnGlobal"))
            ' A category used by any journal entry is not deleted; the message points the user to
            ' the inactive flag instead.
            If lbJTypeID > 0 Then
                Alert.Show("Categories used in Journal cannot be deleted, you may make them inactive.", "alert")
                Exit Sub
            End If

            ' The delete itself is keyed by the GUID in lblJTypeID, not by the numeric JType. Text
            ' that does not parse as a GUID makes the handler return quietly, with no delete and
            ' no rebind.
            Dim ls_JTypeID = ""
            ls_JTypeID = CType(e.Item.FindControl("lblJTypeID"), Label).Text
            Dim lg_JTypeID As Guid
            If Not Guid.TryParse(ls_JTypeID, lg_JTypeID) Then
                Exit Sub
            End If
            gf_ExecuteQuery(Session("cnGlobal"), "DELETE FROM ProjectJournaltype WHERE JTypeID IN('" & ls_JTypeID & "')")

            Page.ClientScript.RegisterClientScriptBlock(GetType(Project_ProjectJournalCategory), "Conformation Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Entry deleted successfully.'); </script>")
            gridJournalCategory.EditItemIndex = -1
            gridJournalCategory.ShowFooter = Session("giPJG_AllowAdd")

            'Use to reset the record position
            If gridJournalCategory.Items.Count = 1 Then
                gridJournalCategory.CurrentPageIndex = 0
            End If
            WriteToEventLogFile(Session("gs_UserID").ToString(), "Journal Category List", "Delete", CType(e.Item.FindControl("lblJournalDescription"), Label).Text)
            Call fp_FillGridJournal(gridJournalCategory.CurrentPageIndex, ViewState("OrderBy"))
        Catch ex As Exception
            Alert.Show("The category could not be deleted.", "alert")
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Allow user to edit the data grid
    ''' </summary>
    Protected Sub gridJournalCategory_EditCommand(ByVal source As Object, ByVal e As DataGridCommandEventArgs) Handles gridJournalCategory.EditCommand
        ' The footer is hidden while a row is edited, so the insert row and an edit row are never
        ' open together.
        gridJournalCategory.ShowFooter = False
        ' EditItemIndex only takes effect when the grid is bound, which is why the grid is
        ' refilled straight after.
        gridJournalCategory.EditItemIndex = e.Item.ItemIndex
        Call fp_FillGridJournal(gridJournalCategory.CurrentPageIndex, ViewState("OrderBy"))
    End Sub

    ''' <summary>
    ''' Concat command name insert in footer template
    ''' </summary>
    Protected Sub gridJournalCategory_ItemCommand(ByVal source As Object, ByVal e As DataGridCommandEventArgs) Handles gridJournalCategory.ItemCommand
        ' ItemCommand fires for every grid command, Edit and Delete included; doInsert acts only
        ' on the CommandName "Insert".
        Call doInsert(source, e)
    End Sub


    ''' <summary>
    ''' This use to disable the delete link in data grid
    ''' </summary>
    Protected Sub gridJournalCategory_ItemDataBound(ByVal sender As System.Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridJournalCategory.ItemDataBound
        ' Only data rows (item, alternating and edit) carry these labels; header, footer and pager
        ' rows skip this block.
        If (e.Item.ItemType = ListItemType.Item) Or (e.Item.ItemType = ListItemType.EditItem) Or (e.Item.ItemType = ListItemType.AlternatingItem) Then
            ' Rows marked as system types with "-1" get cells 3, 5 and 6 disabled, and their
            ' built-in names are swapped for the labels held in Session.
            If CType(e.Item.FindControl("IsSystemType"), Label).Text = "-1" Then
                e.Item.Cells(3).Enabled = False
                e.Item.Cells(5).Enabled = False
                e.Item.Cells(6).Enabled = False

                If CType(e.Item.FindControl("lblJournalDescription"), Label).Text = "Time Entry" Then
                    CType(e.Item.FindControl("lblJournalDescription"), Label).Text = Session("TECustomLabel")
                End If
                If CType(e.Item.FindControl("lblJournalDescription"), Label).Text = "Expense Log" Then
                    CType(e.Item.FindControl("lblJournalDescription"), Label).Text = Session("ELCustomLabel")
                End If
                If CType(e.Item.FindControl("lblJournalDescription"), Label).Text = "Vendor Bill" Then
                    CType(e.Item.FindControl("lblJournalDescription"), Label).Text = Session("VNDRCustonLabel") & " Bill"
                End If
            Else
                ' A stored "0" means active; any other text, such as "-1" from a Boolean
                ' conversion, leaves the box checked.
                If CType(e.Item.FindControl("lblisInActive"), Label).Text = "0" Then
                    CType(e.Item.FindControl("chkInActive"), CheckBox).Checked = False
                Else
                    CType(e.Item.FindControl("chkInActive"), CheckBox).Checked = True
                End If


                ' If the confirm dialog returns false, the browser cancels the delete postback.
                CType(e.Item.FindControl("imgDeleteButton"), ImageButton).Attributes.Add("onclick", "javascript: return confirm('Are you sure you want to delete this record?');")
                ' For user rows, the delete cell follows the delete permission; system rows have
                ' it disabled above regardless of permission.
                e.Item.Cells(6).Enabled = Session("giPJG_AllowDelete")
            End If

        End If
        
        ' Stores the client id of the footer's new-description box under "PJCSetFocus"; the print
        ' handlers overwrite this key with "DoNotFocus".
        Select Case e.Item.ItemType
            Case ListItemType.Footer
                ViewState("PJCSetFocus") = CType(e.Item.FindControl("txtNewDescription"), TextBox).ClientID
        End Select

    End Sub

    ''' <summary>
    ''' Inserts a category from the footer controls in these steps: reject a blank description,
    ''' reject an exact duplicate, give the row a new GUID and the next JType number, then rebind,
    ''' log the change and show a success message.
    ''' </summary>
    Public Sub doInsert(ByVal sender As Object, ByVal e As DataGridCommandEventArgs)
        Dim rowCount As Object
        Dim LastRowID As Object

        If e.CommandName = "Insert" Then
            Dim ls_ProjectDescription As String = CType(e.Item.FindControl("txtNewDescription"), TextBox).Text
            Dim ls_Inactive = CType(e.Item.FindControl("chkNewInActive"), CheckBox).Checked
            Dim ls_JTypeID As String = System.Guid.NewGuid.ToString()
            Dim ls_SQLStr As String = ""

            ' A description that is empty or only whitespace triggers the "Please enter
            ' Description" alert instead of an insert.
            If ls_ProjectDescription.Trim <> "" Then
                Try
                    ' Apostrophes are doubled so the trimmed description works as a SQL literal. A
                    ' scalar of either "0" or "" counts as no existing match.
                    rowCount = gf_ExecuteQueryScalar("SELECT COUNT(JTypeID) FROM ProjectJournaltype WHERE Description='" & Trim(ls_ProjectDescription).Replace("'", "''") & "';", Session("cnGlobal"))
                    If (rowCount <> "0" And rowCount <> "") Then
                        Alert.Show(ls_ProjectDescription & " already exists.", "alert")
                        Exit Sub
                    End If

                    ' The next JType is MAX(JType) + 1; for example, a current maximum of 12 gives
                    ' the new row 13.
                    LastRowID = gf_ExecuteQueryScalar("SELECT MAX(JType) FROM ProjectJournaltype;", Session("cnGlobal"))

                    ls_SQLStr = "INSERT INTO ProjectJournaltype (JTypeID,JType,Description,isInActive,isSystemType,LastUpdated)"
                    ls_SQLStr = ls_SQLStr & " VALUES("

                    ''JTypeID
                    If UCase(Session("gs_DataProvider")) = "JET" Then
                        ls_SQLStr = ls_SQLStr & " {guid {" & ls_JTypeID & "}}, "
                    Else
                        ls_SQLStr = ls_SQLStr & " '{" & ls_JTypeID & "}', "
                    End If

                    ''JType
                    ls_SQLStr = ls_SQLStr & CInt(LastRowID) + 1 & ", '"
                    ''Description
                    ls_SQLStr = ls_SQLStr & gf_CleanString(ls_ProjectDescription) & "',"
                    ''isInActive
                    ls_SQLStr = ls_SQLStr & CType(ls_Inactive, Integer) & ","
                    ''isSystemType
                    ls_SQLStr = ls_SQLStr & "0,"
                    ''LastUpdate
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        ls_SQLStr = ls_SQLStr & "'" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "')"
                    Else
                        ls_SQLStr = ls_SQLStr & "#" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "#)"


                    End If



                    gf_ExecuteQuery(Session("cnGlobal"), ls_SQLStr)

                    ' ShowFooter is left unchanged, so the insert row stays open for the next
                    ' entry.
                    gridJournalCategory.EditItemIndex = -1
                    Call fp_FillGridJournal(gridJournalCategory.CurrentPageIndex, ViewState("OrderBy"))

                    WriteToEventLogFile(Session("gs_UserID").ToString(), "Journal Category List", "New", gf_CleanString(ls_ProjectDescription))

                    Page.ClientScript.RegisterClientScriptBlock(GetType(Project_ProjectJournalCategory), "Alert Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Entry saved successfully.','MID'); </script>")

                Catch ex As Exception
                    Alert.Show("The category could not be saved.", "alert")


                End Try

            Else
                Alert.Show("Please enter Description.", "alert")
            End If


        End If

    End Sub

    ''' <summary>
    ''' Occur when user added click on the page number to proceed to the next page.
    ''' </summary>
    Protected Sub gridJournalCategory_PageIndexChanged(ByVal source As Object, ByVal e As DataGridPageChangedEventArgs) Handles gridJournalCategory.PageIndexChanged

        Try
            ' CurrentPageIndex is set before the rebind so that later handlers, which read it,
            ' stay on the new page.
            gridJournalCategory.CurrentPageIndex = e.NewPageIndex
            'no need to create a new function for pagination just call the existing function to fill the grid
            Call fp_FillGridJournal(e.NewPageIndex, ViewState("OrderBy"))
            ' The selection is cleared because a selected index would otherwise point at a row of
            ' the previous page.
            gridJournalCategory.SelectedIndex = -1
        Catch ex As Exception
            Alert.Show("The page could not be loaded.", "alert")
        End Try
    End Sub

    ''' <summary>
    ''' Sort the data grid.
    ''' </summary>
    Protected Sub gridJournalCategory_SortCommand(ByVal source As Object, ByVal e As DataGridSortCommandEventArgs) Handles gridJournalCategory.SortCommand
        Dim pOrderBy As String = ""

        'Below code is used to check & reverse sort orders (ASC/DESC)
        If ViewState("fs_LastSortField_PJC") = e.SortExpression.ToString Then
            If ViewState("fs_LastSortOrder_PJC") = "ASC" Then
                pOrderBy = e.SortExpression.ToString + " DESC"
                ViewState("fs_LastSortOrder_PJC") = "DESC"
            Else
                pOrderBy = e.SortExpression.ToString + " ASC"
                ViewState("fs_LastSortOrder_PJC") = "ASC"
            End If
        Else
            pOrderBy = e.SortExpression.ToString + " ASC"
            ViewState("fs_LastSortField_PJC") = e.SortExpression.ToString
            ViewState("fs_LastSortOrder_PJC") = "ASC"
        End If

        ' The current page index is kept rather than reset, and fp_FillGridJournal saves pOrderBy
        ' as the new ViewState("OrderBy").
        Call fp_FillGridJournal(gridJournalCategory.CurrentPageIndex, pOrderBy)
    End Sub

    ''' <summary>
    ''' Updating record in the data grid.
    ''' </summary>
    Protected Sub gridJournalCategory_UpdateCommand(ByVal source As Object, ByVal e As DataGridCommandEventArgs) Handles gridJournalCategory.UpdateCommand
        Dim ls_ProjectDescription As String = CType(e.Item.FindControl("txtEditDescription"), TextBox).Text()
        Dim ls_Inactive = CType(e.Item.FindControl("chkInActive"), CheckBox).Checked()
        Dim ls_JTypeID As String = CType(e.Item.FindControl("lblJTypeID"), Label).Text
        Dim rowCount As Object
        Dim ls_Duplicate As String = ""


        Dim lg_JTypeID As Guid
        ' An id that is not a valid GUID ends the handler silently, and the row stays in edit
        ' mode.
        If Not Guid.TryParse(ls_JTypeID, lg_JTypeID) Then
            Exit Sub
        End If

        If ls_ProjectDescription.Trim <> "" Then
            Try

                ' The row's own id is excluded, so saving a row with its description unchanged is
                ' not reported as a duplicate.
                ls_Duplicate = "SELECT COUNT(JTypeID) FROM ProjectJournaltype WHERE Description='" & Trim(ls_ProjectDescription).Replace("'", "''") & "' and JTypeID <>"

                If UCase(Session("gs_DataProvider")) = "JET" Then
                    ls_Duplicate = ls_Duplicate & "{guid {" & ls_JTypeID & "}};"
                Else
                    ls_Duplicate = ls_Duplicate & "'{" & ls_JTypeID & "}';"
                End If
                rowCount = gf_ExecuteQueryScalar(ls_Duplicate, Session("cnGlobal"))
                If (rowCount <> "0" And rowCount <> "") Then
                    Alert.Show("You have entered a duplicate Description. Description must be a unique value.", "alert")
                    Exit Sub
                End If

                Dim ls_SQLStr As String
                ' The checkbox is converted with the same Boolean-to-Integer rule as on insert:
                ' checked gives -1, unchecked gives 0.
                ls_SQLStr = "UPDATE ProjectJournaltype SET Description='" & gf_CleanString(ls_ProjectDescription) & "', isInActive=" & CType(ls_Inactive, Integer)

                If UCase(Session("gs_DataProvider")) = "JET" Then
                    ls_SQLStr = ls_SQLStr & ", LastUpdated =#" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "#"
                    ls_SQLStr = ls_SQLStr & " WHERE (JTypeID = {guid {" & ls_JTypeID & "}})"
                Else
                    ls_SQLStr = ls_SQLStr & ", LastUpdated ='" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "'"
                    ls_SQLStr = ls_SQLStr & " WHERE (JTypeID = '{" & ls_JTypeID & "}')"

                End If
                gf_ExecuteQuery(Session("cnGlobal"), ls_SQLStr)

                ' Leaves edit mode and brings the insert footer back only when the add permission
                ' flag allows it.
                gridJournalCategory.EditItemIndex = -1
                gridJournalCategory.ShowFooter = Session("giPJG_AllowAdd")
                Call fp_FillGridJournal(gridJournalCategory.CurrentPageIndex, ViewState("OrderBy"))
                WriteToEventLogFile(Session("gs_UserID").ToString(), "Journal Category List", "Modify", gf_CleanString(ls_ProjectDescription))

                Page.ClientScript.RegisterClientScriptBlock(GetType(Project_ProjectJournalCategory), "Alert Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Data Updated successfully.'); </script>")

            Catch ex As Exception
                Alert.Show("The category could not be updated.", "alert")
            End Try
        Else
            Alert.Show("Please enter Description.", "alert")
        End If
    End Sub

    ''' <summary>
    ''' This is sub procedure use to add new found in data grid.
    ''' </summary>
    Protected Sub cmdNew_Click(ByVal Sender As Object, ByVal E As ImageClickEventArgs) Handles cmdNew.Click
        ' Same steps as lnkNew_Click: any open edit is cancelled and the insert footer is shown.
        gridJournalCategory.EditItemIndex = -1
        gridJournalCategory.ShowFooter = True
        Call fp_FillGridJournal(gridJournalCategory.CurrentPageIndex, ViewState("OrderBy"))
    End Sub

#Region " Server Side Routine "

    ''' <summary>
    ''' gather user securities.
    ''' </summary>
    Private Function fp_getUserSecurity() As Boolean

        ' Sets the four giPJG_ Session flags: all start as allowed, the security string is parsed
        ' into up to five numeric slots, and flags are cleared only when security is on and the
        ' user is not SUPERVISOR. No return value is assigned.
        Dim lynCounter As Short = 0
        Dim lynLoopCounter As Short = 0
        Dim arrSecurity(4) As Byte
        Dim lsSecurity As String


        Session("giPJG_AllowRead") = True
        Session("giPJG_AllowAdd") = True
        Session("giPJG_AllowUpdate") = True
        Session("giPJG_AllowDelete") = True

        For lynCounter = 0 To 4
            ' Every slot defaults to 1, so a position missing from the string counts as allowed.
            arrSecurity(lynCounter) = "1"
        Next

        'Get user level security setting for access control
        lsSecurity = gf_GetSecuritySettings(48, Session("gs_UserID"), Session("cnGlobal"), True, False)

        'Temp replacement - ignore | separators in security settings.
        lsSecurity = lsSecurity.Replace("||", "|1|")
        ' Each pass fills empty fields between separators with 1. Repeats are needed because one
        ' Replace skips overlapping matches: "|||" becomes "|1||" after one pass and "|1|1|" after
        ' the next.
        lsSecurity = lsSecurity.Replace("||", "|1|")
        lsSecurity = lsSecurity.Replace("||", "|1|")

        lynLoopCounter = 0
        ' Every other character is read, which assumes one-digit values with one-character
        ' separators; "1|0|1|1" gives 1, 0, 1, 1. A character that does not convert, or a sixth
        ' value, falls into the empty Catch and leaves the default in place.
        For lynCounter = 0 To CType(Len(Trim(lsSecurity)) - 1, Short) Step 2
            Try
                arrSecurity(lynLoopCounter) = CType(lsSecurity.Substring(lynCounter, 1), Byte)
            Catch
            End Try
            lynLoopCounter = lynLoopCounter + 1
        Next

        ' The user id is compared in upper case, so SUPERVISOR matches in any letter case.
        If Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
            If arrSecurity(0) = 0 Then
                Session("giPJG_AllowRead") = False
            End If

            If arrSecurity(1) = 0 Then
                Session("giPJG_AllowAdd") = False
            End If

            If arrSecurity(2) = 0 Then
                Session("giPJG_AllowUpdate") = False
            End If

            If arrSecurity(3) = 0 Then
                Session("giPJG_AllowDelete") = False
            End If
        End If
    End Function

    ''' <summary>
    ''' apply user group security
    ''' </summary>
    Private Sub fp_ImplementSecurities()
        ' Without read permission, the response ends with the same message as the page-level gate
        ' in Page_Load.
        If Session("giPJG_AllowRead") = False Then
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If

        'Implement user security
        If Session("giPJG_AllowAdd") = False Then
            cmdNew.Enabled = False
            lnkNew.Enabled = False
            gridJournalCategory.ShowFooter = False
        End If

        If Session("giPJG_AllowUpdate") = False Then
            ' Column 5 is hidden without update permission; ItemDataBound disables the same cell
            ' index on system rows.
            gridJournalCategory.Columns(5).Visible = False
        End If

    End Sub

    ''' <summary>
    ''' This sub procedure use to add new in the data grid
    ''' </summary>
    Protected Sub lnkNew_Click(sender As Object, e As System.EventArgs) Handles lnkNew.Click
        gridJournalCategory.EditItemIndex = -1
        gridJournalCategory.ShowFooter = True
        Call fp_FillGridJournal(gridJournalCategory.CurrentPageIndex, ViewState("OrderBy"))
    End Sub
    ''' <summary>
    ''' we write the client side code attached to the event
    ''' </summary>
    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As EventArgs) Handles Me.PreRender
        ' Both close controls move to the journal page in the browser; on cmdClose, return false
        ' stops the postback.
        cmdClose.Attributes.Add("onclick", "Javascript:window.location='frmprojcenterJournal.aspx';return false;")
        lnkClose.Attributes.Add("href", "Javascript:window.location='frmprojcenterJournal.aspx';")
    End Sub
    ''' <summary>
    ''' execute the report
    ''' </summary>
    Protected Sub cmdPrint_Click(sender As Object, e As System.Web.UI.ImageClickEventArgs) Handles cmdPrint.Click

        Call gp_OpenReport("Project Journal Category", Session, Me.Page, True, False)
        ' Replaces the footer focus target recorded during binding, so the focus is not moved
        ' after the report opens.
        ViewState("PJCSetFocus") = "DoNotFocus"

    End Sub
    ''' <summary>
    ''' execute the report
    ''' </summary>
    Protected Sub lnkPrint_Click(sender As System.Object, e As System.EventArgs) Handles lnkPrint.Click

        Call gp_OpenReport("Project Journal Category", Session, Me.Page, True, False)
        ViewState("PJCSetFocus") = "DoNotFocus"

    End Sub

#End Region

#End Region


End Class
