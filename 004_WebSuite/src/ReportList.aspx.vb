' Maintains the list of non-system report entries in the ReportList table, through a sortable grid
' that pages ten rows at a time and through text boxes with paired image and link buttons for new,
' save, update, cancel, delete and close. State that must survive postbacks lives in Session: the
' shared OleDb connection under "cnGlobal", the base SELECT, the current ORDER BY, the last sort
' field and direction, a WHERE fragment, and a mode flag. Page_Load first checks that the session
' is still valid, and on the first request it sets up client script, binds the grid and enters
' new-entry mode. Selecting a row loads its fields from the database and switches the buttons to
' update mode. Save inserts a row with a fresh GUID and Update rewrites the selected row, and both
' first check that a file name is present and not already in use. Each image button and its link
' twin call the same private routine.
Imports Microsoft.VisualBasic
Imports System.Configuration.ConfigurationManager
Imports System.Data.OleDb
Imports System.IO
Imports System.Web
Imports System.Web.UI.WebControls


Public Class ReportList
    Inherits System.Web.UI.Page

    Protected WithEvents Head1 As Global.System.Web.UI.HtmlControls.HtmlHead
    Protected WithEvents Title As Global.System.Web.UI.HtmlControls.HtmlTitle
    Protected WithEvents Form1 As Global.System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents imgCover As Global.System.Web.UI.WebControls.Image
    ''' <summary>
    ''' The code reads cell 1 of the selected grid item as the row's ReportID in the select, update
    ''' and delete paths, so that column's position must not change.
    ''' </summary>
    Protected WithEvents gridReportList As Global.System.Web.UI.WebControls.DataGrid
    Protected WithEvents pnlOther As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents txtReportName As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Label5 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents Label1 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtGroupName As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtReportFile As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Label4 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents Label3 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents cmdBrowse As Global.System.Web.UI.WebControls.Button
    ''' <summary>
    ''' Filled by the Resources.aspx popup that cmdBrowse opens with reqtextbxName=TextBox1. When it
    ''' holds text, its value takes precedence over txtReportFile as the file name in the duplicate
    ''' check, the insert and the update.
    ''' </summary>
    Protected WithEvents Textbox1 As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents FileUpload1 As Global.System.Web.UI.WebControls.FileUpload
    Protected WithEvents Label2 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents pnlTB As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents lnkClose As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkCancel As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkHelp As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkPrint As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkDelete As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdClose As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents cmdCancel As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents cmdPrint As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents cmdDelete As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkNew As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdNew As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkSave As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdSave As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents cmdUpdate As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkUpdate As Global.System.Web.UI.WebControls.LinkButton
    ''' <summary>
    ''' Reassigned from Session "No_Decimals" on every request, postbacks included, so the client
    ''' always sees the current setting.
    ''' </summary>
    Protected WithEvents txtDecPlaces As Global.System.Web.UI.WebControls.HiddenField

    ''' <summary>
    ''' Holds the page that fp_fillReportListGrid and the sort handler bind. fp_SaveRecord declares
    ''' its own local table and does not touch this one.
    ''' </summary>
    Private dt As New DataTable
    ''' <summary>
    ''' Assigned only in the first-request branch of Page_Load and passed as the record limit to
    ''' gf_GetDataTable.
    ''' </summary>
    Dim fs_MaxRecords As Integer

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' Runs on every request, before any button or grid event handler fires.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        'Handle Postbacks for Expired Sessions

        If Session.Item("ID") <> Session.SessionID() Then

            ' The session's ID differs from the value stored under Session "ID" (which is also the
            ' case when that value is missing). Response.End ends the request after the message is
            ' written, so no postback handler runs.
            MaintainScrollPositionOnPostBack = False

            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessage)
            Response.End()

        End If

        txtDecPlaces.Value = Session("No_Decimals")


        If Me.Page.IsPostBack = False Then

            ' The popup is opened in the browser. Because the script does not return false, the
            ' button still posts back, to the empty cmdBrowse_Click.
            cmdBrowse.Attributes.Add("onclick", "javascript:var Nwnd= window.open('Resources.aspx?reqtextbxName=TextBox1','TestRepFile','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();")
            ' On focus, every "::" in the box is replaced by a space (global regex), so "a::b"
            ' becomes "a b".
            Textbox1.Attributes.Add("onfocus", "javascript:var regEx = new RegExp ('::', 'gi');this.value=this.value.replace(regEx,' ');")
            fp_ControlAttributes()

            ' Passes the shared connection, the key MAX_RECORDS and Session "MaximumRecords" to
            ' gf_GetSettings.
            fs_MaxRecords = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "MAX_RECORDS", Session("MaximumRecords"), False, "")

            ' Seeds the direction so that the first sort of the current field toggles to DESC.
            Session("fs_ReportListLastSortOrder") = "ASC"

            ' Nothing is selected yet, so Update and Cancel start disabled.
            fp_HideShowControls()

            Session("fs_ReportListLastSortOrder") = "ASC"

            ' CurrentPageIndex is 0 on a first request, so the first page is bound.
            fp_fillReportListGrid(gridReportList.CurrentPageIndex)

            'new button as default
            fp_ClickNew()

        End If

    End Sub

    Private Sub fp_GetExpenseSecurity(ByVal UID As String)


    End Sub

    Private Sub fp_ImplementExpenseSecurity()


    End Sub


    Private Sub fp_MacSettings()

        txtReportName.Style.Add("width", "96")
        txtReportFile.Style.Add("width", "96")
        txtGroupName.Style.Add("width", "289")

    End Sub

    ''' <summary>
    ''' Only the Update and Cancel pairs are touched here, while Save, Delete and Print keep their
    ''' current state.
    ''' </summary>
    Private Sub fp_HideShowControls()

        cmdUpdate.Enabled = False
        lnkUpdate.Enabled = False
        cmdCancel.Enabled = False
        lnkCancel.Enabled = False

    End Sub

    ''' <summary>
    ''' Each keypress handler returns AlphaNumericOnly's result, so a false result cancels that
    ''' keystroke in the browser.
    ''' </summary>
    Private Sub fp_ControlAttributes()

        txtReportName.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtReportFile.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtGroupName.Attributes.Add("onblur", "javascript:CleanString(this)")

        txtReportName.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txtReportFile.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txtGroupName.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")

    End Sub

    ''' <summary>
    ''' Counts non-system rows to decide grid visibility, then builds the SELECT with the stored or
    ''' default ORDER BY, keeps it in Session, loads page PageNumber with 10 rows, and binds it.
    ''' IsUpdate True keeps the current selection, which the update path needs.
    ''' </summary>
    Private Sub fp_fillReportListGrid(Optional ByVal PageNumber As Integer = 0, Optional ByVal IsUpdate As Boolean = False)

        Try
            Dim count As Integer
            Dim OrderBy As String
            Dim ss As String
            Dim str As String

            str = "SELECT COUNT(*) FROM ReportList WHERE isSystemReport=0 "

            Dim cmd As New System.Data.OleDb.OleDbCommand(str, Session("cnGlobal"))
            ' A DBNull count is treated as 1, which keeps the grid visible.
            If Not IsDBNull(cmd.ExecuteScalar()) Then
                count = cmd.ExecuteScalar()
            Else
                count = 1
            End If
            cmd.Dispose()
            cmd = Nothing
            If count > 0 Then
                gridReportList.Visible = True
            Else
                gridReportList.Visible = False
            End If

            ss = "SELECT ReportID,ReportName,ReportFileName,ReportGroup FROM ReportList WHERE isSystemReport=0"
            ' Stored so that the sort handler can rebuild the statement with its own WHERE and
            ' ORDER BY parts.
            Session("fs_ReportSelect") = ss

            ' The stored value already includes the keyword and a leading space, for example "
            ' ORDER BY ReportName DESC". A missing Session value compares equal to "" in VB, so
            ' the newest-first default is used.
            If Session.Item("fs_ReportListOrderBy") <> "" Then
                OrderBy = (Session.Item("fs_ReportListOrderBy"))
            Else
                OrderBy = " ORDER BY LastUpdated DESC"
            End If

            ' For example "SELECT ReportID,ReportName,ReportFileName,ReportGroup FROM ReportList
            ' WHERE isSystemReport=0 ORDER BY LastUpdated DESC;". Session "fs_ReportListWhere" is
            ' not added here, although the sort handler does add it.
            Session.Item("fs_ReportListSQL") = ss & OrderBy & ";"

            dt = gf_GetDataTable(CType(Session.Item("cnGlobal"), OleDbConnection), Session.Item("fs_ReportListSQL"), PageNumber, 10, fs_MaxRecords, True)


            If IsUpdate = True Then
                BindGrid(gridReportList, dt, True)
            Else
                BindGrid(gridReportList, dt)
            End If

        Catch ex As Exception
            'display the error
            Label3.Text = ex.Message.ToString()
        End Try


    End Sub

    ''' <summary>
    ''' Clearing DataSource before assigning the new table makes DataBind work from the fresh rows
    ''' only. Unless IsUpdate is True, the selection is reset to -1 so that no row stays highlighted
    ''' after a reload.
    ''' </summary>
    Sub BindGrid(ByRef grid As DataGrid, ByRef pTable As DataTable, Optional ByVal IsUpdate As Boolean = False)
        Try
            grid.DataSource = Nothing
            grid.DataSource = pTable
            grid.DataBind()
            If IsUpdate = False Then
                grid.SelectedIndex = -1
            End If

        Catch ex As Exception

            'display the error
            Label3.Text = ex.Message.ToString()

        End Try
    End Sub


    ''' <summary>
    ''' Raised when a row's select command is clicked, after the grid has set SelectedIndex.
    ''' </summary>
    Private Sub gridExp_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridReportList.SelectedIndexChanged

        'fill the textboxes with the selected record's details
        fp_DisplaySelectedRecord()

    End Sub

    ''' <summary>
    ''' Switches the toolbar to edit mode, loads the selected row into the text boxes, and arms the
    ''' delete confirmation. The buttons are toggled before the row is read. If no item is selected,
    ''' the failure is swallowed by the empty Catch with those toggles already applied.
    ''' </summary>
    Private Sub fp_DisplaySelectedRecord()

        Try

            cmdUpdate.Enabled = True
            lnkUpdate.Enabled = True
            ' The Session value is converted to Boolean implicitly, and a missing value becomes
            ' False.
            cmdPrint.Enabled = Session("AllowPrint_Exp")
            lnkPrint.Enabled = Session("AllowPrint_Exp")

            cmdSave.Enabled = False
            lnkSave.Enabled = False
            cmdCancel.Enabled = True
            lnkCancel.Enabled = True

            txtGroupName.Focus()

            'Get the selected record's ID
            Dim ID As String = gridReportList.SelectedItem.Cells(1).Text

            'Pass each field into its corresponding textbox for editing
            fp_ProcessSessionVariables(True, True, ID)

            'Prevent accidental deletes: triggers an "are you sure" message
            cmdDelete.Attributes.Remove("onclick")
            ' Removing before adding leaves exactly one confirm handler however often rows are
            ' selected.
            lnkDelete.Attributes.Remove("onclick")
            ' When the user answers Cancel, the script returns false and the postback, and with it
            ' fp_DeleteCP, does not happen.
            cmdDelete.Attributes.Add("onclick", "javascript: return confirm('Are you sure you want to delete the selected row?');")
            lnkDelete.Attributes.Add("onclick", "javascript: return confirm('Are you sure you want to delete the selected row?');")

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Only the pDoFlood path does work, and only when pID is non-empty, because the reset branch
    ''' is empty. The reader loop leaves the text boxes holding the last row returned. Appending ""
    ''' turns a DBNull column into an empty string. All errors end in the empty Catch blocks,
    ''' leaving the boxes unchanged.
    ''' </summary>
    Private Sub fp_ProcessSessionVariables(ByVal pDoReset As Boolean, _
                                             Optional ByVal pDoFlood As Boolean = False, Optional ByVal pID As String = "")

        Dim cmd As OleDbCommand
        Dim dr As OleDbDataReader = Nothing
        cmd = Nothing
        Dim TitleID As String

        Try
            'RESET SESSION VARIABLES
            If pDoReset = True Then

            End If
            Dim SQLStatement As String = String.Empty
            TitleID = ""
            If pDoFlood = True Then

                'fill the textboxes with the selected report
                If pID <> "" Then
                    SQLStatement = "SELECT * FROM ReportList WHERE ReportID = '" & pID & "';"

                    cmd = New OleDbCommand(SQLStatement, Session("CnGlobal"))
                    Try
                        dr = cmd.ExecuteReader()

                        While dr.Read()
                            txtReportName.Text = dr("ReportName") & ""
                            txtReportFile.Text = dr("ReportFileName") & ""
                            txtGroupName.Text = dr("ReportGroup") & ""
                        End While

                    Catch ex As Exception

                    Finally
                        cmd.Dispose()
                        cmd = Nothing
                        SQLStatement = Nothing
                        dr.Close()
                        dr = Nothing
                        TitleID = Nothing
                    End Try
                End If
            End If
        Catch
        End Try

    End Sub

    ''' <summary>
    ''' Registers a script that closes the browser window when the response loads. On Error Resume
    ''' Next ignores any failure in doing so.
    ''' </summary>
    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClose.Click
        On Error Resume Next
        MaintainScrollPositionOnPostBack = False
        Me.Page.ClientScript.RegisterClientScriptBlock(Me.GetType, "Alert Message", "<script language=Javascript> window.close(); </script>")

    End Sub

    Private Sub lnkClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkClose.Click
        On Error Resume Next
        MaintainScrollPositionOnPostBack = False
        Me.Page.ClientScript.RegisterClientScriptBlock(Me.GetType, "Alert Message", "<script language=Javascript> window.close(); </script>")

    End Sub


    ''' <summary>
    ''' Clears the mode flag before entering new-entry mode.
    ''' </summary>
    Private Sub cmdNew_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdNew.Click
        Session("ReportListMode") = ""
        fp_ClickNew()
    End Sub

    Private Sub lnkNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkNew.Click

        Session("ReportListMode") = ""
        fp_ClickNew()

    End Sub

    ''' <summary>
    ''' Enables the entry boxes and Save, disables Update and keeps Cancel available. It also clears
    ''' the grid selection and removes the delete confirmation, so a later delete with nothing
    ''' selected reaches the "Select a record" alert.
    ''' </summary>
    Private Sub fp_ClickNew()

        Try
            txtReportFile.Enabled = True
            txtReportName.Enabled = True
            txtReportName.Focus()
            cmdSave.Enabled = True
            lnkSave.Enabled = True
            cmdUpdate.Enabled = False
            lnkUpdate.Enabled = False
            cmdCancel.Enabled = True
            lnkCancel.Enabled = True

            ' With pDoFlood False this call reads nothing from the database.
            fp_ProcessSessionVariables(True, False, "")

            'unselect any row selected in the grid
            gridReportList.SelectedIndex = -1

            cmdDelete.Attributes.Remove("onclick")
            lnkDelete.Attributes.Remove("onclick")

            fp_ClearControls()

        Catch ex As Exception
        End Try


    End Sub

    ''' <summary>
    ''' Textbox1 is not cleared here, so a file name picked earlier through the browse popup still
    ''' takes precedence on the next save.
    ''' </summary>
    Sub fp_ClearControls()


        txtGroupName.Text = ""
        txtReportFile.Text = ""
        txtReportName.Text = ""


    End Sub

    ''' <summary>
    ''' Called by fp_DeleteCP when no row was deleted. It reloads the grid and selects its first row
    ''' through SetGridEditMode.
    ''' </summary>
    Public Sub fp_CancelCP()

        Try

            cmdUpdate.Enabled = False
            lnkUpdate.Enabled = False

            'switch the grid back to edit mode
            SetGridEditMode(True)


        Catch ex As Exception
        End Try


    End Sub

    ''' <summary>
    ''' flag False skips the reload, for callers that have just bound the grid themselves. On an
    ''' empty grid, selecting index 0 yields no item, and the display routine's own Catch absorbs
    ''' that.
    ''' </summary>
    Private Sub SetGridEditMode(Optional ByVal flag As Boolean = True)

        Try

            If flag = True Then
                fp_fillReportListGrid()
            End If
            gridReportList.SelectedIndex = 0
            fp_DisplaySelectedRecord()

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Reloads the grid and returns to new-entry mode. It then disables Cancel, which fp_ClickNew
    ''' had just enabled, and clears the WHERE fragment used by sorting.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdCancel.Click

        Session("ReportListMode") = ""
        fp_fillReportListGrid()
        fp_ClickNew()
        Session("fs_ReportListWhere") = ""
        cmdCancel.Enabled = False
        lnkCancel.Enabled = False
    End Sub

    ''' <summary>
    ''' Same steps as cmdCancel_Click, except that Session "ReportListMode" is left as it is.
    ''' </summary>
    Private Sub lnkCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkCancel.Click

        fp_fillReportListGrid()
        fp_ClickNew()
        Session("fs_ReportListWhere") = ""
        cmdCancel.Enabled = False
        lnkCancel.Enabled = False
    End Sub

    Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSave.Click

        fp_SaveRecord()

    End Sub

    Private Sub lnkSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkSave.Click

        fp_SaveRecord()

    End Sub

    ''' <summary>
    ''' Only the file name is required, and it counts as present when either Textbox1 or
    ''' txtReportFile has text. Name and group may be empty.
    ''' </summary>
    Private Function ff_GeneralRequiredFieldsExists() As Boolean

        If Textbox1.Text = "" And txtReportFile.Text = "" Then

            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ReportList), "Alert Message", "<script language=Javascript> alert('ReportFile Name is a required field'); </script>")

            txtReportFile.Focus()

            Return False
        Else
            Return True
        End If

    End Function


    ''' <summary>
    ''' Checks for a clash only when Textbox1 has text. A name typed only in txtReportFile returns
    ''' False at once, and a Textbox1 value that trims to empty falls through and returns the
    ''' default False. pExceptID excludes that row, so an update that keeps its own file name counts
    ''' 0. A pExceptID that is not GUID text throws in New Guid, is caught, and yields False.
    ''' </summary>
    Private Function ff_IsDuplicate(Optional ByVal pExceptID As String = "") As Boolean
        Try
            Dim fileName As String
            If Textbox1.Text <> "" Then
                fileName = Textbox1.Text.Trim()
            Else
                fileName = txtReportFile.Text.Trim()
                Return False
            End If
            If (fileName = String.Empty) Then
            Else

                ' Single quotes are doubled for the SQL literal, so O'Neil.rpt becomes
                ' 'O''Neil.rpt'.
                Dim ss As String = "SELECT COUNT(*) FROM ReportList WHERE ReportFileName='" & fileName.Replace("'", "''") & "'"

                Dim count As String
                If pExceptID = "" Then
                    count = gf_ExecuteQueryScalar(ss, CType(Session("cnGlobal"), OleDbConnection))
                Else
                    'an update does not count the record itself
                    Using cmd As New OleDbCommand(ss & " AND ReportID <> ?", CType(Session("cnGlobal"), OleDbConnection))
                        ' OleDb binds the ? placeholder by position, so this single parameter
                        ' fills it whatever its name.
                        cmd.Parameters.Add("@ReportID", OleDbType.Guid).Value = New Guid(pExceptID)
                        count = CStr(cmd.ExecuteScalar())
                    End Using
                End If

                ' The count is compared as text: "0" means no other row uses the name, and for
                ' example "2" raises the alert and blocks the save.
                If count <> "0" Then
                    Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ReportList), "Alert", "<script language=Javascript> alert('Either the Uploaded file Alraedy exists or\n" & _
                                                                   " Cannot Upload " & HttpUtility.JavaScriptStringEncode(Textbox1.Text) & "');</script>")

                    Return True
                Else
                    Return False
                End If
            End If
        Catch ex As Exception
        Finally
        End Try

    End Function


    ''' <summary>
    ''' Validates first, then loads an empty table with the ReportList schema by using the
    ''' always-false filter 1 = 2. It adds one new row and lets the command builder supply the
    ''' INSERT that da.Update runs for an added row. On success it reloads the grid and returns to
    ''' new-entry mode. On failure the message goes to Label3 and the typed values stay in the
    ''' boxes.
    ''' </summary>
    Private Sub fp_SaveRecord()


        Dim fs_RecID As String = String.Empty

        If ff_GeneralRequiredFieldsExists() = False Then
            Exit Sub
        End If

        If ff_IsDuplicate() Then
            Exit Sub
        End If

        Dim ss As String
        ss = "SELECT * FROM ReportList WHERE 1 = 2 ;"

        Dim da As OleDbDataAdapter
        da = New OleDbDataAdapter(ss, CType(Session("CnGlobal"), OleDbConnection))
        Dim dt As DataTable
        dt = New DataTable
        Dim cb As OleDbCommandBuilder
        cb = New OleDbCommandBuilder(da)
        Try

            da.Fill(dt)
            Dim dr As DataRow
            dr = dt.NewRow

            ' Each new entry gets a fresh GUID key.
            dr("ReportID") = Guid.NewGuid()
            dr("ReportName") = gf_CleanString(txtReportName.Text.Trim)
            ' IIf evaluates both branches. Textbox1's value is trimmed when used, while the
            ' txtReportFile value is passed untrimmed.
            dr("ReportFileName") = gf_CleanString(IIf(Textbox1.Text = "", txtReportFile.Text, Textbox1.Text.Trim))
            dr("ReportGroup") = gf_CleanString(txtGroupName.Text.Trim)
            ' Marked as non-system, so the grid's isSystemReport=0 filter includes it.
            dr("isSystemReport") = 0
            ' Stored as UTC, which the default newest-first ORDER BY LastUpdated DESC relies on
            ' for ordering.
            dr("LastUpdated") = DateTime.UtcNow

            dt.Rows.Add(dr)
            da.UpdateCommand = cb.GetUpdateCommand
            da.Update(dt)

            Try
            Catch ex As Exception
            End Try

            fp_HideShowControls()

            fp_fillReportListGrid()
            'new button remains as default
            fp_ClickNew()

        Catch ex As Exception
            'display the error
            Label3.Text = ex.Message.ToString()
        Finally
            da.Dispose()
            da = Nothing
            dt.Dispose()
            dt = Nothing
            cb.Dispose()
            cb = Nothing
            ss = Nothing
        End Try


    End Sub

    Private Function ff_IsDuplicateClientID(ByVal NewExptID As String) As Boolean


    End Function

    ''' <summary>
    ''' Records update mode in Session before running the update.
    ''' </summary>
    Private Sub cmdUpdate_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdUpdate.Click

        Session("ReportListMode") = "update"
        fp_ReportListUpdate()

    End Sub

    Private Sub lnkUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkUpdate.Click

        Session("ReportListMode") = "update"

        fp_ReportListUpdate()
    End Sub


    ''' <summary>
    ''' Passes the selected row's ID to the duplicate check so that the row does not clash with
    ''' itself. With no selected row, "" is passed instead, and building the WHERE clause then fails
    ''' on the missing item, putting the error text in Label3.
    ''' </summary>
    Private Sub fp_ReportListUpdate()


        If ff_GeneralRequiredFieldsExists() = False Then
            Exit Sub
        End If

        If ff_IsDuplicate(If(gridReportList.SelectedIndex >= 0, gridReportList.SelectedItem.Cells(1).Text, "")) Then
            Exit Sub
        End If

        'can do an update now.
        Dim ss As String
        Dim cmd As System.Data.OleDb.OleDbCommand = Nothing
        Try

            ss = "UPDATE ReportList SET "

            ' The ? placeholders are positional, so the three parameters below must be added in
            ' this order: name, file name, group.
            ss = ss & "ReportName = ?, "
            ss = ss & "ReportFileName = ? ,"
            ss = ss & "ReportGroup = ? ,"
            ' LastUpdated is written into the SQL text as the string from MakeUSDATE rather than
            ' bound as a parameter.
            ss = ss & "LastUpdated= '" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
            ' Cell 1's text is placed inside {guid {...}}. fp_DeleteCP likewise wraps it in
            ' braces.
            ss = ss & " WHERE ReportID =  {guid {" & gridReportList.SelectedItem.Cells(1).Text & "}};"

            cmd = New System.Data.OleDb.OleDbCommand(ss, Session("cnGlobal"))
            cmd.Parameters.AddWithValue("@ReportName", gf_CleanString(txtReportName.Text))
            cmd.Parameters.AddWithValue("@ReportFileName", gf_CleanString(IIf(Textbox1.Text = "", txtReportFile.Text, Textbox1.Text.Trim)))
            cmd.Parameters.AddWithValue("@ReportGroup", gf_CleanString(txtGroupName.Text))
            Dim NoofUp As Integer = cmd.ExecuteNonQuery()
            If NoofUp > 0 Then
            End If

            Try
            Catch ex As Exception
            End Try

            ' IsUpdate True rebinds the grid without clearing the selection, so the edited row
            ' stays selected.
            fp_fillReportListGrid(, True)

        Catch ex As Exception
            'display the error
            Label3.Text = ex.Message.ToString()
        Finally
            If cmd IsNot Nothing Then cmd.Dispose()
            ss = Nothing
        End Try


    End Sub

    Private Sub cmdDelete_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdDelete.Click

        fp_DeleteCP()

    End Sub

    Private Sub lnkDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkDelete.Click

        fp_DeleteCP()

    End Sub


    ''' <summary>
    ''' Requires a selected row and otherwise only shows an alert. It passes the braced ID, key
    ''' column, table name, Session "gs_DataProvider" and the shared connection to gf_DeleteRecord.
    ''' Only a result of 0 rows leads to fp_CancelCP, which reloads the grid and selects its first
    ''' row. Exceptions are swallowed.
    ''' </summary>
    Private Sub fp_DeleteCP()

        Dim rows_affected As Short = 0
        Dim deleteID As String = String.Empty

        'make sure a record is selected
        If gridReportList.SelectedIndex < 0 Then
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ReportList), "Alert Message", "<script language=Javascript> alert('Select a record to delete'); </script>")
            Exit Sub
        End If

        Try

            rows_affected = gf_DeleteRecord("{" & gridReportList.SelectedItem.Cells(1).Text & "}", "ReportID", "ReportList", _
                                            Session("gs_DataProvider"), CType(Session("cnGlobal"), OleDbConnection))

            If rows_affected = 0 Then
                fp_CancelCP()

            End If

        Catch ex As Exception

        Finally
            rows_affected = 0

        End Try

    End Sub


    ''' <summary>
    ''' Toggles the direction when the same column is clicked again and uses ASC for a new one. For
    ''' example, clicking ReportName gives ReportName ASC, clicking it again gives DESC, and then
    ''' clicking ReportGroup gives ASC. The stored ORDER BY is reused by later refreshes in
    ''' fp_fillReportListGrid. This handler passes Session "MaximumRecords" as the limit directly.
    ''' </summary>
    Private Sub gridExp_SortCommand(ByVal source As System.Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles gridReportList.SortCommand
        Try

            Dim OrderBy As String

            If Session.Item("fs_ReportListSortField") = e.SortExpression.ToString() Then
                If Session.Item("fs_ReportListLastSortOrder") = "ASC" Then
                    OrderBy = e.SortExpression.ToString() & " DESC"
                    Session.Item("fs_ReportListLastSortOrder") = "DESC"
                Else
                    OrderBy = e.SortExpression.ToString() & " ASC"
                    Session.Item("fs_ReportListLastSortOrder") = "ASC"
                End If
            Else
                OrderBy = e.SortExpression.ToString() & " ASC"
                Session.Item("fs_ReportListLastSortOrder") = "ASC"
            End If

            Session.Item("fs_ReportListOrderBy") = " ORDER BY " & OrderBy
            ' Combines the base SELECT, the WHERE fragment (cleared by Cancel) and the new ORDER
            ' BY.
            Session.Item("fs_ReportListSQL") = Session.Item("fs_ReportSelect") & Session.Item("fs_ReportListWhere") & Session.Item("fs_ReportListOrderBy") & ";"
            dt = gf_GetDataTable(CType(Session.Item("cnGlobal"), OleDbConnection), Session.Item("fs_ReportListSQL"), gridReportList.CurrentPageIndex, 10, Session.Item("MaximumRecords"), True)

            BindGrid(gridReportList, dt)

            ' Saved after binding, so the next click is compared against this column.
            Session.Item("fs_ReportListSortField") = e.SortExpression.ToString()

            fp_ProcessSessionVariables(True)


            ' SetGridEditMode below selects the first row and, through fp_DisplaySelectedRecord,
            ' enables Update again.
            cmdUpdate.Enabled = False
            lnkUpdate.Enabled = False


            'Set the grid to edit mode
            SetGridEditMode(False)

        Catch
        End Try

    End Sub

    ''' <summary>
    ''' Empty: the browse work happens in the onclick script set in Page_Load, and this postback
    ''' only re-renders the page.
    ''' </summary>
    Protected Sub cmdBrowse_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdBrowse.Click
    End Sub

End Class
