' Adds a new fee schedule to FeeScheduleExp from a popup page, optionally copying the detail rows
' of an existing schedule. On first load the page fills the based-on dropdown and keeps that
' DataTable and its adapter in session, and the save handlers later add the new row through them.
' A save validates the ID, rejects duplicates, inserts the header row, then copies detail rows
' when requested. Finally it closes the popup and asks the opener window to refresh.
Imports System
Imports System.Web.UI.WebControls
Imports System.Data
Imports System.Data.OleDb

Public Class AddNewEFS
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' A session whose stored ID differs from the current SessionID is treated as expired: the
        ' message is written and the response ends before any other work.
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If


        ' EFS_AlternateCheck is re-derived from EFS_NoRecords on every request, postbacks
        ' included.
        If Session("EFS_NoRecords") = True Then
            Session("EFS_AlternateCheck") = True
        Else
            Session("EFS_AlternateCheck") = False
        End If
        ' Binding happens only on the first request, so the session table and adapter stay the
        ' ones the save path appends to.
        If Not IsPostBack Then

            fp_floodScheduleIdsDropDown()
            fp_setAttributes()

        End If

    End Sub

    Private Sub fp_setAttributes()
        lnk_NHelp.Attributes.Add("href", "javascript:DisplayHelp('/new_efs.htm','false')")
        img_NHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/new_efs.htm','false');return false;")
        img_NCancel.Attributes.Add("onclick", "javascript:window.close()")
        lnk_NCancel.Attributes.Add("onclick", "javascript:window.close()")
    End Sub

    Private Sub fp_getBrowsercompatability()
        txtNewScheduleID.Style.Add("width", "266")
        txtNewScheduleDesc.Style.Add("width", "266")

    End Sub

    Private Sub fp_floodScheduleIdsDropDown()
        Dim da_get As System.Data.OleDb.OleDbDataAdapter
        Dim dt_get As DataTable

        Try
            dt_get = New DataTable
            ' The query reads every schedule row, so the same table serves both as the dropdown
            ' source and as the target for the new row.
            da_get = New OleDbDataAdapter("Select FSExpID,FSNAME,Status,LastUpDated from FeeScheduleExp", CType(Session("cnGlobal"), OleDbConnection))
            da_get.Fill(dt_get)
            Dim cmd As OleDbCommandBuilder
            ' The command builder attaches to the adapter and generates the INSERT that the Update
            ' call in fp_saveNewScheduleID relies on.
            cmd = New OleDbCommandBuilder(da_get)
            ddbasedOn.DataValueField = "FSExpID"
            ddbasedOn.DataSource = dt_get
            ddbasedOn.DataBind()
            ddbasedOn.DataValueField = "FSExpID"
            ddbasedOn.DataSource = dt_get
            ddbasedOn.DataBind()
            ' Table and adapter are stored as a pair; later code pulls both from session to add a
            ' row and push it to the database.
            Session("dt_ExpSchedule") = dt_get
            Session("da_ExpSchedule") = da_get
        Catch ex As Exception
            Throw
        End Try

    End Sub


    Private Sub img_Nsave_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles img_Nsave.Click
        fp_saveNewScheduleID()
    End Sub

    Private Sub fp_saveNewScheduleID()

        ' IDs that are blank, start with a space, or contain a comma or single quote are refused
        ' with a client-side alert and nothing is saved.
        If txtNewScheduleID.Text.Trim = "" Or txtNewScheduleID.Text.StartsWith(" ") Or txtNewScheduleID.Text.IndexOf(",") >= 0 Or txtNewScheduleID.Text.IndexOf("'") >= 0 Then
            Dim s_Message As String
            s_Message = "<script language=Javascript> var Msg='Please enter a valid EFS ID\n';"
            s_Message += "Msg+='Try removing leading spaces and comma/single quotes from Fee Schedule ID';"
            s_Message += "alert(Msg); </script>"
            Page.ClientScript.RegisterClientScriptBlock(GetType(AddNewEFS), "Alert Message", s_Message)
            Exit Sub
        End If


        Dim s As String = Nothing
        Dim dr_new As DataRow

        If txtNewScheduleID.Text.Trim = "" Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(AddNewEFS), "Message", "<script language=Javascript> alert('ScheduleID is Required.'); </script>")
            Exit Sub
        Else

            ' Duplicates are checked against the database with the trimmed ID, not against the
            ' cached table.
            If ff_chechkDupeID(Me.txtNewScheduleID.Text.Trim) = True Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(AddNewEFS), "Message", "<script language=Javascript> alert('Duplicate Schedule ID.'); </script>")
                Exit Sub
            End If

            dr_new = CType(Session("dt_ExpSchedule"), DataTable).NewRow()
            dr_new("FSExpID") = Me.txtNewScheduleID.Text.Trim
            dr_new("FSName") = Me.txtNewScheduleDesc.Text.Trim
            If chkBasedOn.Checked = True Then
                ' A based-on schedule passes its status to the new one, e.g. a base marked
                ' "Inactive" yields an "Inactive" new row; an empty result falls back to "Active".
                s = gf_ExecuteQueryScalar("Select status from FeeScheduleExp where FSExpID='" & Me.ddbasedOn.SelectedValue.Trim.Replace("'", "''") & "'", CType(Session("CnGlobal"), OleDbConnection))
                If s = "" Then
                    s = "Active"
                End If
            Else : s = "Active"
            End If
            dr_new("Status") = s

            dr_new("LastUpdated") = System.TimeZone.CurrentTimeZone.ToUniversalTime(Now)
            CType(Session("dt_ExpSchedule"), DataTable).Rows.Add(dr_new)
            ' The new row is in the Added state, so Update sends it through the builder's INSERT.
            CType(Session("da_ExpSchedule"), OleDbDataAdapter).Update(CType(Session("dt_ExpSchedule"), DataTable))

            ' Details are copied only when the checkbox is ticked and an item is selected;
            ' rebinding afterwards refreshes the dropdown and replaces the session table and
            ' adapter.
            If chkBasedOn.Checked = True And ddbasedOn.SelectedItem Is Nothing = False Then
                fp_FillDetails()
                fp_floodScheduleIdsDropDown()
            End If

            Session("NewRecordAdded") = True
            Session("EFS_NoRecords") = False
            ' The popup closes itself and calls RefreshOpener on the parent; if that call throws,
            ' it just closes.
            Dim myscript As String = "<script language=Javascript>window.close(); try{window.opener.RefreshOpener()}catch(e){window.close();};</script>"
            Page.ClientScript.RegisterClientScriptBlock(GetType(AddNewEFS), "MyWin", myscript)

            ' The trimmed new ID is left in session after the form fields are cleared.
            Session("NewEFSID") = txtNewScheduleID.Text.Trim

            txtNewScheduleID.Text = ""
            txtNewScheduleDesc.Text = ""
            chkBasedOn.Checked = False
        End If


    End Sub

    Private Sub fp_FillDetails()
        Dim da_ScheduleDetailExp As OleDbDataAdapter
        Dim Cmd As OleDbCommandBuilder
        Dim i As Integer
        Dim dr_newRow As DataRow
        Dim dt_SheduldeDetailExp As DataTable
        Try
            ' Source detail rows are selected by the chosen schedule's text, with quotes doubled.
            da_ScheduleDetailExp = New OleDbDataAdapter("select * from FeeScheduleDetailExp where FSExpID='" & Me.ddbasedOn.SelectedItem.Text.Trim.Replace("'", "''") & "'", CType(Session("CnGlobal"), OleDbConnection))
            dt_SheduldeDetailExp = New DataTable
            Cmd = New OleDbCommandBuilder(da_ScheduleDetailExp)
            da_ScheduleDetailExp.Fill(dt_SheduldeDetailExp)

            ' Each copied row keeps the source values but gets a fresh GUID FSCounter, a UTC
            ' timestamp and the new schedule's ID. The ItemArray copy assumes the session details
            ' table has the same column order as FeeScheduleDetailExp.
            For i = 0 To dt_SheduldeDetailExp.Rows.Count - 1
                ' The session must already hold dt_ExpScheduleDetails and da_ExpScheduleDetails.
                dr_newRow = CType(Session("dt_ExpScheduleDetails"), DataTable).NewRow
                dr_newRow.ItemArray = dt_SheduldeDetailExp.Rows(i).ItemArray
                dr_newRow("FSCounter") = System.Guid.NewGuid
                dr_newRow("LastUpdated") = System.TimeZone.CurrentTimeZone.ToUniversalTime(Now)
                dr_newRow("FSExpID") = Me.txtNewScheduleID.Text.Trim
                CType(Session("dt_ExpScheduleDetails"), DataTable).Rows.Add(dr_newRow)
            Next
            CType(Session("da_ExpScheduleDetails"), OleDbDataAdapter).Update(CType(Session("dt_ExpScheduleDetails"), DataTable))
        Catch ex As Exception
            Throw
        End Try

    End Sub

    Private Function ff_chechkDupeID(ByVal id As String) As Boolean
        Dim cmd_check As New OleDbCommand("Select count(*) from FeeScheduleExp where FSExpID='" & id.Replace("'", "''") & "'", CType(Session("cnGlobal"), OleDbConnection))
        ' The count from ExecuteScalar is compared late-bound; any count above zero means the ID
        ' already exists.
        If cmd_check.ExecuteScalar > 0 Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' The link and the image save button both run the same save routine.
    ''' </summary>
    Private Sub lnk_Nsave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnk_Nsave.Click
        fp_saveNewScheduleID()
    End Sub
End Class
