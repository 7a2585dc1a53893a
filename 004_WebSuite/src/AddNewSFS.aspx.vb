' Serves a popup form that creates a new fee schedule and can copy the detail rows of an existing
' schedule under the new ID. Page_Load checks the session, then on first load binds the
' base-schedule dropdown from the DataTable kept in Session("FSTable"). Both save handlers
' validate the ID, reject duplicates through CheckDuplicateSFS, insert the header row through a
' command builder, and call IsertSFSDetail when the based-on box is ticked. All database work uses
' the OleDb connection stored in Session under cnGlobal; the spellings cnGlobal and CnGlobal reach
' the same entry because ASP.NET session keys are case-insensitive. On success the page closes its
' window, asks the opener to refresh and leaves the new ID in Session for it.
Partial Public Class AddNewSFS
    Inherits System.Web.UI.Page
#Region " Controls Definitions "
    ''' <summary>
    ''' Set from Session("cnGlobal") on first load only; the other methods read the session
    ''' connection directly rather than this field.
    ''' </summary>
    Dim con As New OleDb.OleDbConnection

#End Region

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

#Region " Form Events "
    Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '---Check for the Expiry of Session---
        If Session("ID") <> Me.Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If
        ' AlternateCheck mirrors NoRecords on every request; the save handlers set NoRecords to
        ' False once a schedule exists.
        If Session("NoRecords") = True Then
            Session("AlternateCheck") = True
        Else
            Session("AlternateCheck") = False
        End If
        If Not Page.IsPostBack Then
            Dim lbtfsdata As DataTable
            con = Session("cnGlobal")
            lbtfsdata = Session("FSTable")
            cboSchBasedOn.DataValueField = "FSID"
            cboSchBasedOn.DataSource = lbtfsdata
            cboSchBasedOn.DataBind()
            ' The blank first entry keeps any real schedule from being preselected, so a base
            ' schedule must be chosen explicitly.
            cboSchBasedOn.Items.Insert(0, "")
            cboSchBasedOn.SelectedIndex = 0
            lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/new_sfs.htm','false')")
            cmdHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/new_sfs.htm','false');return false;")
        End If
    End Sub
#End Region

    Private Sub ImgAddFeeSch_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles ImgAddFeeSch.Click
        ' Rejects an ID that is blank, starts with a space, or contains a comma or single quote;
        ' for example " A1" fails even though it trims to "A1", while trailing spaces pass and are
        ' trimmed before saving.
        If txtSFSID.Text.Trim = "" Or txtSFSID.Text.StartsWith(" ") Or txtSFSID.Text.IndexOf(",") >= 0 Or txtSFSID.Text.IndexOf("'") >= 0 Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(AddNewSFS), "Alert Message", "<script language=Javascript> var Msg='Please enter a valid SFS ID\n';Msg+='Try removing leading spaces and comma/single quotes from Fee Schedule ID';alert(Msg); </script>")
            Exit Sub
        End If
        If CheckDuplicateSFS(txtSFSID.Text.Trim) = True Then
            Exit Sub
        End If
        Try
            Dim mstrWhOrNo, strquery As String
            Dim cbmfeesch As OleDb.OleDbCommandBuilder
            Dim dafeesch As OleDb.OleDbDataAdapter
            Dim dtrfeesch As DataRow
            Dim dtbfeesch As DataTable
            mstrWhOrNo = Nothing

            ' The 1=2 filter returns no rows but still loads the FeeSchedule columns, giving
            ' NewRow its schema and letting the command builder derive the INSERT used by Update.
            strquery = "Select * from FeeSchedule where 1=2 ;"

            dafeesch = New OleDb.OleDbDataAdapter(strquery, CType(Session("CnGlobal"), OleDb.OleDbConnection))
            dtbfeesch = New DataTable
            cbmfeesch = New OleDb.OleDbCommandBuilder(dafeesch)
            dafeesch.Fill(dtbfeesch)
            dtrfeesch = dtbfeesch.NewRow

            dtrfeesch("FSID") = txtSFSID.Text.Trim
            dtrfeesch("FSName") = txtSFSDesc.Text

            If SFSBasedOn.Checked Then
                mstrWhOrNo = gf_ExecuteQueryScalar("Select status from FeeSchedule where FSID='" & cboSchBasedOn.SelectedValue.Trim.Replace("'", "''") & "'", Session("CnGlobal"))
                ' An empty status from the base schedule, including when the blank dropdown entry
                ' is selected, falls back to "Active".
                If mstrWhOrNo = "" Then
                    mstrWhOrNo = "Active"
                End If

            Else
                mstrWhOrNo = "Active"
            End If
            dtrfeesch("Status") = mstrWhOrNo
            ' Stored as UTC by converting the server's local Now.
            dtrfeesch("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)

            dtbfeesch.Rows.Add(dtrfeesch)
            ' The table holds only the one Added row, so Update issues exactly one INSERT.
            dafeesch.Update(dtbfeesch)
            If SFSBasedOn.Checked Then
                ' Runs only after the header row is saved; any error it rethrows lands in the
                ' Catch below and shows the generic save alert.
                IsertSFSDetail()
            End If

            ' If the opener lacks RefreshOpener or is gone, the catch just closes the window.
            Page.ClientScript.RegisterClientScriptBlock(GetType(AddNewSFS), "MyWin", "<script language=Javascript>window.close(); try{window.opener.RefreshOpener()}catch(e){window.close();};</script>")
            ' These session values are left for the opener page after it refreshes.
            Session("NewSFSID") = txtSFSID.Text.Trim
            Session("ShowNewInfo") = True
            Session("NoRecords") = False
        Catch ex As Exception
            Page.ClientScript.RegisterClientScriptBlock(GetType(AddNewSFS), "Alert Message", "<script language=Javascript> alert('Error! Ocurred while saving data.' ); </script>")
        End Try
    End Sub

    Private Function CheckDuplicateSFS(ByVal NewSFSID As String) As Boolean
        Dim con As OleDb.OleDbConnection
        con = Session("cnGlobal")
        Dim cmdCheckDuplicate As New OleDb.OleDbCommand("SELECT Count(*) FROM FeeSchedule WHERE FSID=?", con)
        cmdCheckDuplicate.Parameters.AddWithValue("@FSID", Trim(NewSFSID))
        Try
            ' Check if at least one record exists
            If cmdCheckDuplicate.ExecuteScalar() > 0 Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(AddNewSFS), "Alert Message", "<script language=Javascript> alert('You have entered a duplicate SFS ID.The SFS ID you enter must be unique.'); </script>")
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
        Finally
            cmdCheckDuplicate.Dispose()
        End Try
    End Function


    ''' <summary>
    ''' Copies the detail rows of the selected base schedule under the new FSID; rethrowing lets the
    ''' calling save handler report the failure.
    ''' </summary>
    Private Sub IsertSFSDetail()
        Dim cmb As OleDb.OleDbCommandBuilder
        Dim da As OleDb.OleDbDataAdapter
        Dim dtr As DataRow
        Dim dt As DataTable
        Dim i As Integer
        Try
            dt = New DataTable
            da = New OleDb.OleDbDataAdapter("Select * from FeeScheduleDetail where FSID=?", CType(Session("CnGlobal"), OleDb.OleDbConnection))
            ' Filters on the selected item's text, whereas the status lookup uses SelectedValue.
            da.SelectCommand.Parameters.AddWithValue("@FSID", cboSchBasedOn.SelectedItem.Text.Trim)
            cmb = New OleDb.OleDbCommandBuilder(da)
            da.Fill(dt)
            ' The upper bound is evaluated once, so only the originally filled rows are copied;
            ' with 3 source rows the loop runs for i = 0 to 2, the table grows to 6 rows, and
            ' Update inserts just the 3 Added copies while the Unchanged originals are left alone.
            For i = 0 To dt.Rows.Count - 1
                dtr = dt.NewRow
                ' ItemArray copies every column value first; the key, timestamp and FSID are then
                ' overwritten.
                dtr.ItemArray = dt.Rows(i).ItemArray
                ' A fresh GUID per copy keeps the copied rows from reusing the source rows'
                ' FSCounter values.
                dtr("FSCounter") = System.Guid.NewGuid
                dtr("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)
                dtr("FSID") = txtSFSID.Text.Trim
                dt.Rows.Add(dtr)
            Next
            da.Update(dt)
        Catch ex As Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Performs the same validation, insert and detail copy as ImgAddFeeSch_Click, so changes to
    ''' the save logic must be made in both handlers.
    ''' </summary>
    Private Sub lnkSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        Dim mstrWhOrNo, strquery As String
        If txtSFSID.Text.Trim = "" Or txtSFSID.Text.StartsWith(" ") Or txtSFSID.Text.IndexOf(",") >= 0 Or txtSFSID.Text.IndexOf("'") >= 0 Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(AddNewSFS), "Alert Message", "<script language=Javascript> var Msg='Please enter a valid SFS ID\n';Msg+='Try removing leading spaces and comma/single quotes from Fee Schedule ID';alert(Msg); </script>")
            Exit Sub
        End If
        If CheckDuplicateSFS(txtSFSID.Text.Trim) = True Then
            Exit Sub
        End If
        Try
            Dim cbmfeesch As OleDb.OleDbCommandBuilder
            Dim dafeesch As OleDb.OleDbDataAdapter
            Dim dtrfeesch As DataRow
            Dim dtbfeesch As DataTable
            mstrWhOrNo = Nothing
            strquery = "Select * from FeeSchedule where 1=2 ;"
            dafeesch = New OleDb.OleDbDataAdapter(strquery, CType(Session("CnGlobal"), OleDb.OleDbConnection))
            dtbfeesch = New DataTable
            cbmfeesch = New OleDb.OleDbCommandBuilder(dafeesch)
            dafeesch.Fill(dtbfeesch)
            dtrfeesch = dtbfeesch.NewRow

            dtrfeesch("FSID") = txtSFSID.Text.Trim
            dtrfeesch("FSName") = txtSFSDesc.Text

            If SFSBasedOn.Checked Then
                mstrWhOrNo = gf_ExecuteQueryScalar("Select status from FeeSchedule where FSID='" & cboSchBasedOn.SelectedValue.Trim.Replace("'", "''") & "'", Session("CnGlobal"))
                If mstrWhOrNo = "" Then
                    mstrWhOrNo = "Active"
                End If

            Else
                mstrWhOrNo = "Active"
            End If
            dtrfeesch("Status") = mstrWhOrNo
            dtrfeesch("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)

            dtbfeesch.Rows.Add(dtrfeesch)
            dafeesch.Update(dtbfeesch)
            If SFSBasedOn.Checked Then
                IsertSFSDetail()
            End If
            Page.ClientScript.RegisterClientScriptBlock(GetType(AddNewSFS), "MyWin", "<script language=Javascript>window.close(); try{window.opener.RefreshOpener()}catch(e){window.close();};</script>")
            Session("NewSFSID") = txtSFSID.Text.Trim
            Session("ShowNewInfo") = True
            Session("NoRecords") = False
        Catch ex As Exception
            Page.ClientScript.RegisterClientScriptBlock(GetType(AddNewSFS), "Alert Message", "<script language=Javascript> alert('Error! Ocurred while saving data.' ); </script>")
        End Try
    End Sub

    ''' <summary>
    ''' Closing happens on the client, so this only emits script that closes the popup window.
    ''' </summary>
    Private Sub LnlClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LnlClose.Click
        Page.ClientScript.RegisterClientScriptBlock(GetType(AddNewSFS), "Close Window", "<script language=Javascript> window.close(); </script>")
    End Sub
    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClose.Click
        Page.ClientScript.RegisterClientScriptBlock(GetType(AddNewSFS), "Close Window", "<script language=Javascript> window.close(); </script>")
    End Sub
    ''' <summary>
    ''' Sets both text boxes to an inline width of 266.
    ''' </summary>
    Private Sub fp_HardCodeControlwidth()
        txtSFSID.Style.Add("Width", "266")
        txtSFSDesc.Style.Add("Width", "266")
    End Sub
End Class
