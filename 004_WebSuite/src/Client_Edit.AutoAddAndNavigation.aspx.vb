' Handles postback events of a client editing page. These events toggle automatic project creation
' for the client, pick an unused project code, step through a client list held in session, and
' open attachment, filter and task pages. They also save the show-active-client setting. The
' handlers share state through Session("cnGlobal"), the open OleDb connection used for queries,
' and Session("hashtblCliIDS"), a Hashtable keyed "CliID0", "CliID1" and so on.
' ViewState("rowIndex") holds the current position in that list. Most link and image buttons pass
' Nothing arguments to one shared handler or helper, so both controls follow the same path.
#Region " Imports "
Imports System.Data.OleDb
#End Region

Partial Public Class Client_Edit
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Sets the layout for the new checkbox state first, then checks permission, which can undo
    ''' that layout and uncheck the box before any project code is filled in.
    ''' </summary>
    Protected Sub chkAutoAdd_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkAutoAdd.CheckedChanged
        If chkAutoAdd.Checked = True Then
            chkAutoAdd.Style.Add("top", "19px")
            Me.pnlAddNewProj.Style.Add("top", "42px")
            Me.pnlAddNewProj.Visible = True
        Else
            chkAutoAdd.Style.Add("top", "61px")
            Me.pnlAddNewProj.Visible = False
        End If

        'Find whether Add New Project from Client is allowed or not 
        If Session("AllowAddNew_ProjthroClient") = False Then
            Page.ClientScript.RegisterStartupScript(GetType(Client_Edit), "Alert Message", "<script language=Javascript>alert('You do not have Permission to Add new project'); </script>")
            chkAutoAdd.Checked = False
            chkAutoAdd.Style.Add("top", "61px")
            Me.pnlAddNewProj.Visible = False
            Exit Sub
        End If

        ' Any error while proposing a project code is swallowed, leaving the text boxes as they
        ' are.
        Try
            'txtProjCode should contain the same code as txtcCLIID. Need to figureout whether this project really exist or not
            If chkAutoAdd.Checked = True Then
                If txtCliID.Text.Trim.Length > 0 Then
                    With txtProjCode
                        Dim strCLICODE As String
                        ' A code is proposed only when the project code box is empty, so a code
                        ' the user has typed is never replaced.
                        If .Text.Trim.Length = 0 Then
                            strCLICODE = txtCliID.Text.Trim
                            .Text = ""
                            ' The client ID is passed by reference and may come back with a
                            ' numeric suffix. For example, with client "ACME" and phase "P1", if
                            ' "ACME:P1" exists but "ACME1:P1" does not, the box receives "ACME1".
                            fp_CheckDuplicateProject(strCLICODE, txtProjPhase.Text.Trim)
                            .Text = strCLICODE
                        End If
                        .Focus()
                    End With
                Else
                    ' With no client ID there is nothing to base a project code on, so both
                    ' project fields are cleared and focus returns to the client ID.
                    txtProjCode.Text = ""
                    txtProjPhase.Text = ""
                    txtCliID.Focus()
                End If
            Else
                txtProjCode.Text = ""
                txtProjPhase.Text = ""
                If txtCliID.Text = "" Then
                    txtCliID.Focus()
                Else
                    chkAutoAdd.Focus()
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Finds the first project code that is not yet used with the given phase, and writes it back
    ''' through the ByRef argument. Project IDs are stored as code, colon, phase.
    ''' </summary>
    Private Sub fp_CheckDuplicateProject(ByRef strProjectCode As String, ByVal strProjPhase As String)
        '*******************************************************************************
        'PURPOSE:this function check for duplicate Project
        'PARAMETERS:Project code and Phase description, 
        'RETURNS: N/A
        '*******************************************************************************
        Try
            'check for duplicate Project
            Dim sSvrcmd As OleDbCommand
            Dim strNewCode As String
            Dim iDupNumb As Integer
            Dim iCount As Short
            ' Suffixes are always added to the original base code, so the candidates run "ACME",
            ' "ACME1", "ACME2" rather than "ACME12".
            strNewCode = strProjectCode
            Do
                sSvrcmd = New OleDbCommand("SELECT Count(ProjectID) FROM Project WHERE projectID=?", CType(Session("cnGlobal"), OleDb.OleDbConnection))
                sSvrcmd.Parameters.AddWithValue("@projectID", Trim(strNewCode & ":" & strProjPhase))
                ' The count returned by the query is converted implicitly to Short.
                iCount = sSvrcmd.ExecuteScalar()
                sSvrcmd = Nothing
                If iCount > 0 Then
                    iDupNumb += 1
                    strNewCode = strProjectCode & iDupNumb.ToString
                Else
                    Exit Do
                End If
            Loop
            ' Reached only when the loop exits normally; if a query fails, the caller's code is
            ' left unchanged.
            strProjectCode = strNewCode
        Catch ex As Exception
        End Try
    End Sub

    Protected Sub Linkbutton1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Linkbutton1.Click
        fp_PrintAccountTabReport()
    End Sub

    Protected Sub lnkUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkUpdate.Click
        cmdUpdate_Click(Nothing, Nothing)
    End Sub

    Protected Sub LnkContact_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LnkContact.Click
        Response.Redirect("ClientContact.aspx")
    End Sub

    ''' <summary>
    ''' Clears pending state through fp_CancelCP, then stores the checkbox as "1" or "0" under
    ''' SHOW_ACTIVE_CLIENT for the upper-cased current user.
    ''' </summary>
    Protected Sub chk_Status_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chk_Status.CheckedChanged
        fp_CancelCP()
        If chk_Status.Checked = True Then
            gf_WriteSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), "SHOW_ACTIVE_CLIENT", "1", True, UCase(Session("gs_UserID")))
        Else
            gf_WriteSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), "SHOW_ACTIVE_CLIENT", "0", True, UCase(Session("gs_UserID")))
        End If
    End Sub

    Protected Sub lnkAttachFiles_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkAttachFiles.Click
        fp_AttachFiles()
    End Sub

    Protected Sub cmdLinkFile_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdLinkFile.Click
        fp_AttachFiles()
    End Sub

    ''' <summary>
    ''' Opens the file attachment popup for the current client, with the fixed type value 4.
    ''' </summary>
    Private Sub fp_AttachFiles()
        Dim PassValue As String = txtCliID.Text.Trim
        ' The client ID is URL-encoded for the query string and then JavaScript-escaped, because
        ' it sits inside a single-quoted script literal.
        Dim scriptstring As String = "<script language=Javascript> var Wnd=window.open('../FileAttach/FileAttach.aspx?ID=" & System.Web.HttpUtility.JavaScriptStringEncode(Server.UrlEncode(PassValue))
        scriptstring += "&Type=" & 4 & "'"
        ' Without a client ID no script is registered, so the popup does not open.
        If PassValue <> "" Then
            ClientScript.RegisterClientScriptBlock(GetType(Client_Edit), "MyWin", scriptstring + ",'FileAttach','status=0,top=200,left=300,toolbar=0,height=430,scrollbars=1,resizable=1, width=630');Wnd.focus()" & Chr(60) & "/script>")
        End If
    End Sub

    Protected Sub FilterEmpVen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FilterEmpVen.Click
        ' Clears the return URL before opening the filter window, which fills the named text box.
        Session("ReturnURL") = ""
        gp_OpenFilterWindow("Employee", Me.Page, "txtMangr")

    End Sub

    Protected Sub FilterProject_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FilterProject.Click
        Session("ReturnURL") = ""

        gp_OpenFilterWindow("Project", Me.Page, "txtcProjectID")
    End Sub

    ''' <summary>
    ''' Moves to the next client in the session list and loads it through
    ''' gridClient_EitIndexChanged.
    ''' </summary>
    Protected Sub lnkNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkNext.Click
        lnkPrevious.Enabled = True
        cmdPrevious.Enabled = True
        ' The index is advanced before the bounds check and stepped back when it passes the end.
        ' For example, with three entries at index 1, it becomes 2, loads "CliID2", and the Next
        ' controls are disabled because 2 >= 3 - 1.
        ViewState("rowIndex") += 1

        Try
            ' A Hashtable in session gives a non-empty ToString, so only an empty-string value
            ' skips navigation; a missing value throws and is caught below.
            If Session("hashtblCliIDS").ToString <> "" Then
                If ViewState("rowIndex") < CType(Session("hashtblCliIDS"), Hashtable).Count Then
                    gridClient_EitIndexChanged(CType(Session("hashtblCliIDS"), Hashtable).Item("CliID" & ViewState("rowIndex")))

                    If ViewState("rowIndex") >= CType(Session("hashtblCliIDS"), Hashtable).Count - 1 Then
                        lnkNext.Enabled = False
                        cmdNext.Enabled = False
                    End If
                Else
                    lnkNext.Enabled = False
                    cmdNext.Enabled = False
                    ViewState("rowIndex") -= 1
                End If
            End If
            ' The selection index is kept in step with each Next click.
            ViewState("RowIndexForSelection") = CType(ViewState("RowIndexForSelection"), Integer) + 1

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Mirror of Next: steps back one entry, and disables the Previous controls and clamps the
    ''' index at 0 when the start is reached.
    ''' </summary>
    Protected Sub lnkPrevious_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkPrevious.Click
        lnkNext.Enabled = True
        cmdNext.Enabled = True
        ViewState("rowIndex") -= 1
        Try
            If Session("hashtblCliIDS").ToString <> "" Then
                If ViewState("rowIndex") >= 0 Then
                    gridClient_EitIndexChanged(CType(Session("hashtblCliIDS"), Hashtable).Item("CliID" & ViewState("rowIndex")))
                    If ViewState("rowIndex") = 0 Then
                        lnkPrevious.Enabled = False
                        cmdPrevious.Enabled = False
                    End If
                Else
                    lnkPrevious.Enabled = False
                    cmdPrevious.Enabled = False
                    ViewState("rowIndex") = 0
                End If
            End If
            ' Decrements the selection index to match the move back.
            ViewState("RowIndexForSelection") = CType(ViewState("RowIndexForSelection"), Integer) - 1
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' The image buttons reuse the link handlers; sender and e are not read there, so Nothing is
    ''' passed.
    ''' </summary>
    Protected Sub cmdNext_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdNext.Click
        lnkNext_Click(Nothing, Nothing)
    End Sub

    Protected Sub cmdPrevious_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdPrevious.Click
        lnkPrevious_Click(Nothing, Nothing)
    End Sub
    Protected Sub cmdViewTasks_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdViewTasks.Click
        fp_RedirecttoToDo()
    End Sub

    Protected Sub lnkViewTasks_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkViewTasks.Click
        fp_RedirecttoToDo()
    End Sub

    ''' <summary>
    ''' Opens the task list for this client record when the security check passes, passing the
    ''' client ID, the record ID and entry type 2 in the query string; otherwise shows an alert.
    ''' </summary>
    Private Sub fp_RedirecttoToDo()

        If gf_GetSingleSecuritySetting(55, 0, 5) Then
            Response.Redirect("../ToDo/Tasks.aspx?ClientID=" & Server.UrlEncode(Session("cClientID")) & "&pParticularLinkedRecordID=" & Server.UrlEncode(txtCliID.Text) & "&EntryType=" & 2)
        Else
            Alert.Show("You need a higher level of permissions to access this feature.", "alert")
        End If

    End Sub

    Protected Sub lnkTasks_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkTasks.Click
        cmdTasks_Click(Nothing, Nothing)
    End Sub
    ''' <summary>
    ''' Shows an alert and stops when the security check fails.
    ''' </summary>
    Protected Sub cmdTasks_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdTasks.Click

        If gf_GetSingleSecuritySetting(55, 1, 5) = False Then
            Alert.Show("You need a higher level of permissions to access this feature.", "alert")
            Exit Sub
        End If

    End Sub

End Class
