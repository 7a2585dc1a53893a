' Manages the journal categories stored in ProjectJournaltype through a paged DataGrid, covering
' listing, sorting, adding, editing, deleting and printing. On the first request the page checks
' that the session is valid and that the page is permitted. It then turns the user's security
' string into per-action session flags, applies those flags to the controls, and binds the grid.
' After that, each grid event builds SQL text, runs it against the session connection and rebinds
' through fp_FillGridJournal. That method stores the sort order in ViewState("OrderBy") so later
' rebinds keep it. Literal formats for GUIDs and dates switch on Session("gs_DataProvider").
Imports System.Data
Imports System.Data.OleDb
Imports System.Web
Imports System.Web.Mail
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports Microsoft.VisualBasic
Imports microsoft.VisualBasic.DateAndTime
Imports WebSuite.mdlGProc

#Disable Warning BC42105 ' Function doesn't return a value on all code paths
#Disable Warning BC42105 ' Function doesn't return a value on all code paths
Partial Class Project_ProjectJournalCategory
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' When the stored ID differs from the current session id, the expiry message is written
        ' and Response.End stops all further processing, so no handler runs.
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If
        ' This is the page-level permission, checked on every request including postbacks, unlike
        ' the per-action flags below.
        If Session("MainSecurity_ProjectJournalCategory") = False Then
            MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If

        ' fp_getUserSecurity must run first because it writes the giPJG session flags that
        ' fp_ImplementSecurities reads; on postbacks the event handlers do their own rebinding
        ' instead.
        If Not Page.IsPostBack Then
            fp_getUserSecurity()
            fp_ImplementSecurities()
            fp_FillGridJournal()
        End If
    End Sub
    ''' <summary>
    ''' Fetches one page of 15 rows through gf_GetDataTable with pOrderBy appended verbatim, so it
    ''' may carry an " ASC" or " DESC" suffix from the sort handler. A separate count query sets
    ''' VirtualItemCount, so the pager reflects the full total; for example, 32 rows at 15 per page
    ''' give 3 pages.
    ''' </summary>
    Private Sub fp_FillGridJournal(Optional ByVal PageNumber As Integer = 0, Optional ByVal pOrderBy As String = "JType")
        Dim dt As DataTable = Nothing
        Dim dr As DataRow = Nothing
        Dim Count As Object

        dt = gf_GetDataTable(CType(Session("CnGlobal"), OleDbConnection), "Select * from ProjectJournaltype where IsSystemType <> -1 order by " & pOrderBy, PageNumber, 15, Session("MaximumRecords"), False)
        '**************************************************************************
        '12/02/2014 - Get actual count of rows in the grid (/wo nested queries)
        '**************************************************************************
        Count = gf_ExecuteQueryScalar("SELECT count(JTypeID) FROM ProjectJournaltype where IsSystemType <> -1", CType(Session("cnGlobal"), OleDbConnection))
        ' The scalar comes back as an Object; an empty result is treated as zero rows.
        If Count <> "" Then
            gridJournalCategory.VirtualItemCount = CInt(Count)
        Else
            gridJournalCategory.VirtualItemCount = 0
        End If
        gridJournalCategory.DataSource = dt
        gridJournalCategory.DataBind()

        ' Later handlers pass this value back in, so edits, paging and inserts keep the current
        ' sort.
        ViewState("OrderBy") = pOrderBy
    End Sub

    ''' <summary>
    ''' Leaves edit mode and restores the add footer according to the add permission; the rebind
    ''' sorts by JType rather than by the stored order.
    ''' </summary>
    Protected Sub gridJournalCategory_CancelCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridJournalCategory.CancelCommand
        gridJournalCategory.EditItemIndex = -1
        gridJournalCategory.ShowFooter = CType(Session("giPJG_AllowAdd"), Boolean)
        fp_FillGridJournal(gridJournalCategory.CurrentPageIndex, "JType")
    End Sub

    Protected Sub gridJournalCategory_DeleteCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridJournalCategory.DeleteCommand
        '********
        '********Sub to delete a grid row based on the row chosen
        '********
        Try
            Dim vCount As Object
            Dim jTypeId As Object
            ' The numeric JType is what journal entries reference, so it drives the usage check,
            ' while the delete itself keys on the JTypeID label.
            jTypeId = CType(e.Item.FindControl("JType"), Label).Text
            vCount = gf_ExecuteQueryScalar("SELECT COUNT(*) FROM ProjectJournal WHERE JType = " & jTypeId & ";", CType(Session("cnGlobal"), OleDbConnection))
            ' A category with any journal rows is refused, and the user is told to mark it
            ' inactive instead.
            If vCount > 0 Then
                Alert.Show("Categories used in Journal cannot be deleted, you may make them inactive.", "alert")
            Else
                Dim NewID As String = ""

                NewID = CType(e.Item.FindControl("lblJTypeID"), Label).Text
                gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), "DELETE FROM ProjectJournaltype WHERE JTypeID IN('" & NewID & "')")
                Page.ClientScript.RegisterClientScriptBlock(GetType(Project_ProjectJournalCategory), "Conformation Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Entry deleted successfully.'); </script>")
                gridJournalCategory.EditItemIndex = -1
                gridJournalCategory.ShowFooter = CType(Session("giPJG_AllowAdd"), Boolean)
                ' A single remaining row means the page will be empty after the delete, so paging
                ' resets to the first page; deleting the only row on page 3, for example, returns
                ' to page 0.
                If gridJournalCategory.Items.Count = 1 Then
                    gridJournalCategory.CurrentPageIndex = 0
                End If
                ' The description is read from the row before the rebind replaces the grid items.
                WriteToEventLogFile(Session("gs_UserID").ToString, "Journal Category List", "Delete", CType(e.Item.FindControl("lblJournalDescription"), Label).Text)
                fp_FillGridJournal(gridJournalCategory.CurrentPageIndex, ViewState("OrderBy"))
            End If

        Catch ex As Exception
            ' Any failure in the usage count, the delete or the logging ends here with one generic
            ' alert.
            Alert.Show("The entry could not be deleted.", "alert")
        End Try
    End Sub

    ''' <summary>
    ''' The footer add row is hidden so that an add row and an edit row are never shown together;
    ''' the item index is relative to the current page.
    ''' </summary>
    Protected Sub gridJournalCategory_EditCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridJournalCategory.EditCommand
        gridJournalCategory.ShowFooter = False
        gridJournalCategory.EditItemIndex = e.Item.ItemIndex
        fp_FillGridJournal(gridJournalCategory.CurrentPageIndex, ViewState("OrderBy"))
    End Sub
    ''' <summary>
    ''' ItemCommand fires for every grid command, including edit, delete and update, but doInsert
    ''' acts only on "Insert".
    ''' </summary>
    Protected Sub gridJournalCategory_ItemCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridJournalCategory.ItemCommand
        doInsert(source, e)
    End Sub
    ''' <summary>
    ''' For data and edit rows, system types lose their type, edit and delete cells and get their
    ''' custom labels, while other rows get their inactive checkbox, delete confirmation and delete
    ''' permission. The footer records the id of its description box.
    ''' </summary>
    Protected Sub gridJournalCategory_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridJournalCategory.ItemDataBound
        If e.Item.ItemType = ListItemType.Item _
        Or e.Item.ItemType = ListItemType.EditItem _
        Or e.Item.ItemType = ListItemType.AlternatingItem Then

            If CType(e.Item.FindControl("IsSystemType"), Label).Text = "-1" Then
                e.Item.Cells(3).Enabled = False 'Control type field should not be clickable 
                e.Item.Cells(5).Enabled = False ' Edit Button should not be clickable 
                e.Item.Cells(6).Enabled = False 'Delete Button should not be clickable 
                ' Each check reads the current label text, so "Time Entry" becomes
                ' Session("TECustomLabel") and "Vendor Bill" becomes the vendor label plus "
                ' Bill".
                If CType(e.Item.FindControl("lblJournalDescription"), Label).Text = "Time Entry" Then
                    CType(e.Item.FindControl("lblJournalDescription"), Label).Text = CType(Session("TECustomLabel"), String)
                End If
                If CType(e.Item.FindControl("lblJournalDescription"), Label).Text = "Expense Log" Then
                    CType(e.Item.FindControl("lblJournalDescription"), Label).Text = CType(Session("ELCustomLabel"), String)
                End If
                If CType(e.Item.FindControl("lblJournalDescription"), Label).Text = "Vendor Bill" Then
                    CType(e.Item.FindControl("lblJournalDescription"), Label).Text = Session("VNDRCustonLabel") & " Bill"
                End If
            Else
                ' Only "0" means active; any other stored value, such as "-1" written by
                ' CInt(True), shows as checked.
                If CType(e.Item.FindControl("lblisInActive"), Label).Text = "0" Then
                    CType(e.Item.FindControl("chkInActive"), CheckBox).Checked = False
                Else
                    CType(e.Item.FindControl("chkInActive"), CheckBox).Checked = True
                End If

                ' When the confirm dialog is cancelled it returns false, which stops the postback,
                ' so the delete handler never runs.
                CType(e.Item.FindControl("imgDeleteButton"), ImageButton).Attributes.Add("onclick", "javascript: return confirm('Are you sure you want to delete this record?');")
                e.Item.Cells(6).Enabled = CType(Session("giPJG_AllowDelete"), Boolean)
            End If
        End If
        Select Case e.Item.ItemType
            Case ListItemType.Footer
                ' The print handlers later overwrite this with "DoNotFocus".
                ViewState("PJCSetFocus") = CType(e.Item.FindControl("txtNewDescription"), TextBox).ClientID
        End Select
    End Sub
    ''' <summary>
    ''' Inserts a category only for the "Insert" command with a non-blank description. It first
    ''' rejects a duplicate trimmed description, then gives the new row a new GUID, the next JType
    ''' number, the inactive flag, isSystemType 0 and a UTC LastUpdated.
    ''' </summary>
    Public Sub doInsert(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs)
        If e.CommandName = "Insert" Then
            Dim lsControlType As String
            Dim lsDescription As String = CType(e.Item.FindControl("txtNewDescription"), TextBox).Text
            Dim llInactive As Object = CType(e.Item.FindControl("chkNewInActive"), CheckBox).Checked
            Dim lsJTypeID As String
            lsJTypeID = System.Guid.NewGuid.ToString
            lsControlType = ""

            If lsDescription.Trim <> "" Then
                Try
                    Dim Count As Object
                    Count = gf_ExecuteQueryScalar("SELECT COUNT(JTypeID) FROM ProjectJournaltype WHERE Description='" & Replace(Trim(lsDescription), "'", "''") & "';", CType(Session("cnGlobal"), OleDbConnection))
                    ' A count other than "0" or empty means the description is already taken, and
                    ' the insert stops before any write.
                    If Count <> "0" And Count <> "" Then
                        Alert.Show(lsDescription & " already exists.", "alert")
                        Exit Sub
                    End If

                    Dim Count2 As Object

                    ' The new JType is one above the current maximum; for example, a maximum of 7
                    ' gives 8.
                    Count2 = gf_ExecuteQueryScalar("SELECT MAX(JType) FROM ProjectJournaltype;", CType(Session("cnGlobal"), OleDbConnection))
                    lsControlType = "INSERT INTO ProjectJournaltype (JTypeID,JType,Description,isInActive,isSystemType,LastUpdated)"
                    lsControlType = lsControlType & " VALUES("
                    ' JET takes a {guid {...}} literal; every other provider gets the braced GUID
                    ' as a quoted string.
                    If UCase(Session("gs_DataProvider")) = "JET" Then
                        lsControlType = lsControlType & " {guid {" & lsJTypeID & "}}, "
                    Else
                        lsControlType = lsControlType & " '{" & lsJTypeID & "}', "
                    End If
                    lsControlType = lsControlType & CStr(CInt(Count2) + 1) & ", '"
                    lsControlType = lsControlType & gf_CleanString(lsDescription) & "',"
                    ' CInt of a Boolean yields -1 for True and 0 for False, so a checked box
                    ' stores -1.
                    lsControlType = lsControlType & CInt(llInactive) & ","
                    lsControlType = lsControlType & "0,"

                    ' Only the "SQL" provider gets a quoted date; every other provider gets
                    ' #-delimited date syntax.
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        lsControlType = lsControlType & "'" & MakeUSDATE(CDate(TimeZone.CurrentTimeZone.ToUniversalTime(Now())), True) & "')"
                    Else
                        lsControlType = lsControlType & "#" & MakeUSDATE(CDate(TimeZone.CurrentTimeZone.ToUniversalTime(Now())), True) & "#)"
                    End If

                    ' A negative result from gf_ExecuteQuery is turned into an exception, so it
                    ' reaches the same alert as any other failure.
                    If gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), lsControlType) < 0 Then
                        Throw New ApplicationException("The entry could not be saved.")
                    End If

                    gridJournalCategory.EditItemIndex = -1
                    fp_FillGridJournal(gridJournalCategory.CurrentPageIndex, ViewState("OrderBy"))
                    WriteToEventLogFile(Session("gs_UserID").ToString, "Journal Category List", "New", gf_CleanString(lsDescription))
                    Page.ClientScript.RegisterClientScriptBlock(GetType(Project_ProjectJournalCategory), "Alert Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Entry saved successfully.','MID'); </script>")
                Catch ex As Exception
                    Alert.Show("The entry could not be saved.", "alert")

                End Try
            Else
                Alert.Show("Please enter Description.", "alert")
            End If
        End If
    End Sub
    ''' <summary>
    ''' CurrentPageIndex must be set before the rebind so that the fetched page and the pager agree;
    ''' the stored order is reused.
    ''' </summary>
    Protected Sub gridJournalCategory_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles gridJournalCategory.PageIndexChanged
        Try
            gridJournalCategory.CurrentPageIndex = e.NewPageIndex
            fp_FillGridJournal(e.NewPageIndex, ViewState("OrderBy"))
            gridJournalCategory.SelectedIndex = -1
        Catch ex As Exception
            Alert.Show("The page could not be loaded.", "alert")
        End Try
    End Sub
    ''' <summary>
    ''' Toggles direction when the same column is clicked again. Clicking Description gives
    ''' "Description ASC", clicking it again gives "Description DESC", and clicking another column
    ''' always restarts at ASC. The current page index is kept.
    ''' </summary>
    Protected Sub gridJournalCategory_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles gridJournalCategory.SortCommand
        Dim SortExpression As String = ""
        ' Handle sort change request by changing the SortExpression and rebinding
        ' the Datagrid Control to a DataView.
        ' 11/02/2005 - Added functionality for sorting to toggle ASC/DESC
        If ViewState("fs_LastSortField_PJC") = e.SortExpression.ToString Then
            If ViewState("fs_LastSortOrder_PJC") = "ASC" Then
                SortExpression = e.SortExpression.ToString & " DESC"
                ViewState("fs_LastSortOrder_PJC") = "DESC"
            Else
                SortExpression = e.SortExpression.ToString & " ASC"
                ViewState("fs_LastSortOrder_PJC") = "ASC"
            End If
        Else
            'Added below code to handle toggle problem.
            SortExpression = e.SortExpression.ToString & " ASC"
            ViewState("fs_LastSortField_PJC") = e.SortExpression.ToString
            ViewState("fs_LastSortOrder_PJC") = "ASC"
        End If
        'End 11/02/2005
        fp_FillGridJournal(gridJournalCategory.CurrentPageIndex, SortExpression)
    End Sub

    ''' <summary>
    ''' The duplicate check excludes the row's own JTypeID, so saving an unchanged description is
    ''' allowed. The update then writes the description, the inactive flag (-1 or 0) and a UTC
    ''' LastUpdated.
    ''' </summary>
    Protected Sub gridJournalCategory_UpdateCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridJournalCategory.UpdateCommand
        Dim lsControlType As String
        Dim llCount As Object

        Dim lsDescription As String = CType(e.Item.FindControl("txtEditDescription"), TextBox).Text
        Dim llInactive As Object = CType(e.Item.FindControl("chkInActive"), CheckBox).Checked
        Dim lsJTypeID As String = CType(e.Item.FindControl("lblJTypeID"), Label).Text
        lsControlType = ""
        If lsDescription.Trim <> "" Then
            Try
                lsControlType = "SELECT COUNT(JTypeID) FROM ProjectJournaltype WHERE Description='" & Replace(Trim(lsDescription), "'", "''") & "' and JTypeID <>"

                ' Here the JET setting alone decides both the GUID and the date literal formats.
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    lsControlType = lsControlType & "{guid {" & lsJTypeID & "}};"
                Else
                    lsControlType = lsControlType & "'{" & lsJTypeID & "}';"
                End If

                llCount = gf_ExecuteQueryScalar(lsControlType, CType(Session("cnGlobal"), OleDbConnection))
                If llCount <> "0" And llCount <> "" Then
                    Alert.Show("You have entered a duplicate Description. Description must be a unique value.", "alert")
                    Exit Sub
                End If

                lsControlType = "UPDATE ProjectJournaltype SET Description='" & gf_CleanString(lsDescription) & "', isInActive=" & CInt(llInactive)

                If UCase(Session("gs_DataProvider")) = "JET" Then
                    lsControlType = lsControlType & ", LastUpdated =#" & MakeUSDATE(CDate(TimeZone.CurrentTimeZone.ToUniversalTime(Now())), True) & "#"
                    lsControlType = lsControlType & " WHERE (JTypeID = {guid {" & lsJTypeID & "}})"
                Else
                    lsControlType = lsControlType & ", LastUpdated ='" & MakeUSDATE(CDate(TimeZone.CurrentTimeZone.ToUniversalTime(Now())), True) & "'"
                    lsControlType = lsControlType & " WHERE (JTypeID = '{" & lsJTypeID & "}')"
                End If

                If gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), lsControlType) < 0 Then
                    Throw New ApplicationException("The entry could not be updated.")
                End If


                ' Leaving edit mode brings back the footer only when adding is permitted.
                gridJournalCategory.EditItemIndex = -1
                gridJournalCategory.ShowFooter = CType(Session("giPJG_AllowAdd"), Boolean)

                fp_FillGridJournal(gridJournalCategory.CurrentPageIndex, ViewState("OrderBy"))
                WriteToEventLogFile(Session("gs_UserID").ToString, "Journal Category List", "Modify", gf_CleanString(lsDescription))
                Page.ClientScript.RegisterClientScriptBlock(GetType(Project_ProjectJournalCategory), "Alert Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Data Updated successfully.'); </script>")
            Catch ex As Exception
                Alert.Show("The entry could not be updated.", "alert")

            End Try
        Else
            Alert.Show("Please enter Description.", "alert")
        End If
    End Sub

    ''' <summary>
    ''' Shows the footer add row and cancels any edit in progress; lnkNew_Click does the same, and
    ''' both controls are disabled when adding is not permitted.
    ''' </summary>
    Protected Sub cmdNew_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdNew.Click
        gridJournalCategory.EditItemIndex = -1
        gridJournalCategory.ShowFooter = True
        fp_FillGridJournal(gridJournalCategory.CurrentPageIndex, ViewState("OrderBy"))
    End Sub

    ''' <summary>
    ''' Defaults all five flags to allowed, then reads one-character fields separated by "|". Empty
    ''' fields become "1"; Replace is repeated because adjacent matches do not overlap, so "0|||0"
    ''' becomes "0|1||0" and then "0|1|1|0". Every second character is read, so "1|0|1|1|0" gives
    ''' 1,0,1,1,0, which denies add and print.
    ''' </summary>
    Private Function fp_getUserSecurity() As Boolean
        Dim lyPermission(5) As Byte
        Dim liPos As Short
        Dim liArrayPos As Short
        For liPos = 0 To 5
            lyPermission(liPos) = CType("1", Byte)
        Next

        '******Read from module AND if not found there. Read from Table
        Session("giPJG_AllowRead") = True
        Session("giPJG_AllowAdd") = True
        Session("giPJG_AllowUpdate") = True
        Session("giPJG_AllowDelete") = True
        Session("giPJG_AllowPrint") = True
        Dim lsPermission As String
        lsPermission = gf_GetSecuritySettings(48, CStr(Session("gs_UserID")), CType(Session("cnGlobal"), OleDbConnection), True, False)

        lsPermission = lsPermission.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
        For liPos = 0 To CShort(Len(Trim(lsPermission)) - 1) Step 2
            Try
                ' A character that is not a digit keeps its default of 1, and any field past the
                ' sixth raises an index error that is swallowed here.
                lyPermission(liArrayPos) = CType(lsPermission.Substring(liPos, 1), Byte)
            Catch
            End Try
            liArrayPos += 1
        Next
        ' The parsed values are applied only when security is on and the user is not SUPERVISOR,
        ' compared without regard to case; otherwise every flag stays True.
        If Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
            If lyPermission(0) = 0 Then
                Session("giPJG_AllowRead") = False
            End If
            If lyPermission(1) = 0 Then
                Session("giPJG_AllowAdd") = False
            End If
            If lyPermission(2) = 0 Then
                Session("giPJG_AllowUpdate") = False
            End If
            If lyPermission(3) = 0 Then
                Session("giPJG_AllowDelete") = False
            End If
            If lyPermission(4) = 0 Then
                Session("giPJG_AllowPrint") = False
            End If
        End If
    End Function

    ''' <summary>
    ''' Denied read ends the response. Denied add disables both new controls and the footer, denied
    ''' update hides the edit column (index 5), and denied print disables printing. Delete is
    ''' limited row by row during data binding.
    ''' </summary>
    Private Sub fp_ImplementSecurities()
        ' Disable the rest control as per security setting
        If Session("giPJG_AllowRead") = False Then
            MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If

        If Session("giPJG_AllowAdd") = False Then
            cmdNew.Enabled = False
            lnkNew.Enabled = False
            gridJournalCategory.ShowFooter = False
        End If

        If Session("giPJG_AllowUpdate") = False Then
            gridJournalCategory.Columns(5).Visible = False
        End If
        If Session("giPJG_AllowPrint") = False Then
            cmdPrint.Enabled = False
            lnkPrint.Enabled = False
        End If
    End Sub

    Protected Sub lnkNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkNew.Click
        gridJournalCategory.EditItemIndex = -1
        gridJournalCategory.ShowFooter = True
        fp_FillGridJournal(gridJournalCategory.CurrentPageIndex, ViewState("OrderBy"))
    End Sub

    ''' <summary>
    ''' Both close controls navigate on the client to ProjectJournal.aspx, and the button's return
    ''' false prevents a postback.
    ''' </summary>
    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        cmdClose.Attributes.Add("onclick", "Javascript:window.location='ProjectJournal.aspx';return false;")
        lnkClose.Attributes.Add("href", "Javascript:window.location='ProjectJournal.aspx';")
    End Sub

    ''' <summary>
    ''' Opens the category report and sets the focus marker to "DoNotFocus"; lnkPrint_Click does the
    ''' same.
    ''' </summary>
    Protected Sub cmdPrint_Click(sender As Object, e As ImageClickEventArgs) Handles cmdPrint.Click
        gp_OpenReport("Project Journal Category", Session, Page, True, False)
        ViewState("PJCSetFocus") = "DoNotFocus"
    End Sub

    Protected Sub lnkPrint_Click(sender As Object, e As EventArgs) Handles lnkPrint.Click
        gp_OpenReport("Project Journal Category", Session, Page, True, False)
        ViewState("PJCSetFocus") = "DoNotFocus"
    End Sub
End Class
#Enable Warning BC42105 ' Function doesn't return a value on all code paths
#Enable Warning BC42105 ' Function doesn't return a value on all code paths
