Imports System.Data.OleDb
Imports System.Drawing
Imports System.IO
Imports System.Web
Imports System.Web.UI.WebControls

' Text, list, project-control, message and attachment helpers the screens share.
Partial Public Module mdlGProc

    ''' <summary>Grid text colours of time and expense lines by billing status.</summary>
    Public gColor_DefaultGridRowTextColor As Color = Color.Black
    Public gColor_BilledGridRowTextColor As Color = Color.Blue
    Public gColor_NonBillableGridRowTextColor As Color = Color.Gray
    Public gColor_LockedGridRowTextColor As Color = Color.Red

    ''' <summary>Number of custom fields of the screen being shown (each screen sets it).</summary>
    Public gi_CustomCount As Integer = 3

    ''' <summary>PanelToShow value of the panel with the date shortcuts (the employee screen sets the same "7").</summary>
    Public Const gc_StaticDate As String = "7"

    Public ReadOnly Property gs_SecurityPermissionMessageRoot As String
        Get
            Return "<script type='text/javascript'>alert('You do not have permission to use this screen.');window.location.href='Home.aspx';</script>"
        End Get
    End Property

    Public ReadOnly Property gs_NoRecordMessage As String
        Get
            Return "<script type='text/javascript'>alert('The record was not found.');window.history.back();</script>"
        End Get
    End Property

    ''' <summary>Phone, fax or zip text without its formatting characters.</summary>
    Public Function gf_CleanPhoneNumber(ByVal pNumber As String) As String
        Dim sb As New StringBuilder
        For Each c As Char In (pNumber & "").Trim
            If "()-. ".IndexOf(c) < 0 Then sb.Append(c)
        Next
        Return sb.ToString
    End Function

    ''' <summary>Stored digits shown as (999) 999-9999 or 999-9999; other text as it is.</summary>
    Public Function gf_FormatPhoneNumber(ByVal pNumber As String) As String
        Dim s As String = (pNumber & "").Trim
        If Not System.Text.RegularExpressions.Regex.IsMatch(s, "^\d+$") Then Return s
        Select Case s.Length
            Case 10 : Return "(" & s.Substring(0, 3) & ") " & s.Substring(3, 3) & "-" & s.Substring(6)
            Case 7 : Return s.Substring(0, 3) & "-" & s.Substring(3)
            Case Else : Return s
        End Select
    End Function

    ''' <summary>Trimmed text with quotes doubled (for fields written through gf_AppendSQLUpdateString).</summary>
    Public Function gf_CleanString2(ByVal sInput As String) As String
        Return gf_CleanString(sInput)
    End Function

    ''' <summary>Selects pValue in the list, adding it first when the list lacks it (e.g. an account since made inactive).</summary>
    Public Sub gf_HandleMissingComboItem(ByVal pCombo As ListControl, ByVal pValue As String)
        pValue = pValue & ""
        If pCombo.Items.FindByValue(pValue) Is Nothing Then pCombo.Items.Add(New ListItem(pValue, pValue))
        pCombo.SelectedValue = pValue
    End Sub

    ''' <summary>True when the project uses project control (Project.ProjectControlOff = 0).</summary>
    Public Function gf_IsProjectControlON(ByVal pProjectID As String, ByVal pCn As OleDbConnection) As Boolean
        If (pProjectID & "").Trim = "" Then Return False
        Using cmd As New OleDbCommand("SELECT ProjectControlOff FROM Project WHERE ProjectID = ?", pCn)
            cmd.Parameters.AddWithValue("@ProjectID", pProjectID.Trim)
            Return (cmd.ExecuteScalar & "") = "0"
        End Using
    End Function

    ''' <summary>Number of the project's control items of a type (1 employees, 2 activities, 3 expenses), as text; "" on error.</summary>
    Public Function gf_GetProjectCtrlItems(ByVal pControlType As Integer, ByVal pProjectID As String, ByVal pCn As OleDbConnection) As String
        Try
            Using cmd As New OleDbCommand("SELECT COUNT(*) FROM ProjectControl WHERE ControlType = ? AND ProjectID = ?", pCn)
                cmd.Parameters.AddWithValue("@ControlType", pControlType)
                cmd.Parameters.AddWithValue("@ProjectID", (pProjectID & "").Trim)
                Return cmd.ExecuteScalar & ""
            End Using
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>First and last day (short date text) of a date shortcut such as "This Month"; other names leave them as they are.</summary>
    Public Sub gp_selStaticDate(ByVal pShortCut As String, ByRef pFrom As String, ByRef pTo As String)
        Dim d As Date = Today
        Dim weekStart As Date = d.AddDays(-CInt(d.DayOfWeek))
        Dim monthStart As New Date(d.Year, d.Month, 1)
        Dim quarterStart As New Date(d.Year, ((d.Month - 1) \ 3) * 3 + 1, 1)
        Dim f As Date, t As Date
        Select Case (pShortCut & "").Trim.ToUpper
            Case "TODAY" : f = d : t = d
            Case "YESTERDAY" : f = d.AddDays(-1) : t = f
            Case "THIS WEEK" : f = weekStart : t = weekStart.AddDays(6)
            Case "LAST WEEK" : f = weekStart.AddDays(-7) : t = weekStart.AddDays(-1)
            Case "THIS MONTH" : f = monthStart : t = monthStart.AddMonths(1).AddDays(-1)
            Case "LAST MONTH" : f = monthStart.AddMonths(-1) : t = monthStart.AddDays(-1)
            Case "MONTH TO DATE" : f = monthStart : t = d
            Case "THIS QUARTER" : f = quarterStart : t = quarterStart.AddMonths(3).AddDays(-1)
            Case "LAST QUARTER" : f = quarterStart.AddMonths(-3) : t = quarterStart.AddDays(-1)
            Case "THIS YEAR" : f = New Date(d.Year, 1, 1) : t = New Date(d.Year, 12, 31)
            Case "LAST YEAR" : f = New Date(d.Year - 1, 1, 1) : t = New Date(d.Year - 1, 12, 31)
            Case "YEAR TO DATE" : f = New Date(d.Year, 1, 1) : t = d
            Case "ALL" : f = New Date(1900, 1, 1) : t = New Date(2099, 1, 1)
            Case Else : Exit Sub
        End Select
        pFrom = f.ToShortDateString
        pTo = t.ToShortDateString
    End Sub

    ''' <summary>Leaves an unread message from pFrom to pTo in the message table.</summary>
    Public Function gf_SendMessage(ByVal pMessage As String, ByVal pTo As String, ByVal pFrom As String) As Boolean
        Dim now As Date = TimeZone.CurrentTimeZone.ToUniversalTime(Date.Now)
        Try
            Using cmd As New OleDbCommand("INSERT INTO MessageTable (MessageID, MessageDate, LastUpdated, MessageFrom, MessageTo, MessageAction, MessageReaded, Message) VALUES (?, ?, ?, ?, ?, 1, 0, ?)",
                                          CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))
                cmd.Parameters.Add("@MessageID", OleDbType.Guid).Value = Guid.NewGuid()
                cmd.Parameters.Add("@MessageDate", OleDbType.Date).Value = now
                cmd.Parameters.Add("@LastUpdated", OleDbType.Date).Value = now
                cmd.Parameters.AddWithValue("@MessageFrom", pFrom & "")
                cmd.Parameters.AddWithValue("@MessageTo", pTo & "")
                cmd.Parameters.AddWithValue("@Message", pMessage & "")
                Return cmd.ExecuteNonQuery() > 0
            End Using
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Removes the files attached to a record (rows of LinkedFiles of that entry type, and the files
    ''' themselves when they lie in the attachment folder or its pFolder sub-folder).
    ''' </summary>
    Public Sub gp_DeleteAttachedFiles(ByVal pRecordID As String, ByVal pFolder As String, ByVal pEntryType As FileAttachmentEntryType)
        Dim cn As OleDbConnection = CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection)
        Dim id As Object = pRecordID & ""
        Dim g As Guid
        If Guid.TryParse(pRecordID & "", g) Then id = g
        Dim root As String = HttpContext.Current.Session("LinkedFilePath") & ""
        Try
            Using cmd As New OleDbCommand("SELECT FileUrl FROM LinkedFiles WHERE EntryType = ? AND LinkedRecordID = ?", cn)
                cmd.Parameters.AddWithValue("@EntryType", CInt(pEntryType))
                cmd.Parameters.AddWithValue("@LinkedRecordID", id)
                Dim files As New List(Of String)
                Using dr As OleDbDataReader = cmd.ExecuteReader()
                    While dr.Read()
                        files.Add(dr(0) & "")
                    End While
                End Using
                If root <> "" Then
                    For Each f As String In files
                        For Each p As String In {Path.Combine(root, Path.GetFileName(f)), Path.Combine(root, pFolder & "", Path.GetFileName(f))}
                            If Path.GetFileName(f) <> "" AndAlso File.Exists(p) Then File.Delete(p)
                        Next
                    Next
                End If
                cmd.CommandText = "DELETE FROM LinkedFiles WHERE EntryType = ? AND LinkedRecordID = ?"
                cmd.ExecuteNonQuery()
            End Using
        Catch ex As Exception
            WriteToEventLogFile(HttpContext.Current.Session("gs_UserID") & "", pFolder, "DeleteAttachedFiles", ex.Message)
        End Try
    End Sub

    Private ReadOnly gs_WebServerAccounts As String() = {"NETWORK SERVICE", Environment.MachineName & "\ASPNET", Environment.MachineName & "\IUSR", Environment.MachineName & "\IIS_IUSRS"}

    ''' <summary>Gives the web server's accounts full control of an uploaded file (where the file system has Windows ACLs; elsewhere nothing to do).</summary>
    Public Sub gp_ApplyFolderFilePermission(ByVal pstrFilePathAndName As String)
        For Each account As String In gs_WebServerAccounts
            Try
                Dim fSecurity As System.Security.AccessControl.FileSecurity = File.GetAccessControl(pstrFilePathAndName)
                fSecurity.AddAccessRule(New System.Security.AccessControl.FileSystemAccessRule(account, System.Security.AccessControl.FileSystemRights.FullControl, System.Security.AccessControl.AccessControlType.Allow))
                File.SetAccessControl(pstrFilePathAndName, fSecurity)
            Catch ex As Exception
            End Try
        Next
    End Sub

    ''' <summary>The same for a folder, inherited by what it holds.</summary>
    Public Sub gp_ApplyFolderPermission(ByVal pdInfo As DirectoryInfo)
        For Each account As String In gs_WebServerAccounts
            Try
                Dim fFolder As System.Security.AccessControl.DirectorySecurity = pdInfo.GetAccessControl
                fFolder.AddAccessRule(New System.Security.AccessControl.FileSystemAccessRule(account, System.Security.AccessControl.FileSystemRights.FullControl,
                    System.Security.AccessControl.InheritanceFlags.ContainerInherit Or System.Security.AccessControl.InheritanceFlags.ObjectInherit,
                    System.Security.AccessControl.PropagationFlags.None, System.Security.AccessControl.AccessControlType.Allow))
                pdInfo.SetAccessControl(fFolder)
            Catch ex As Exception
            End Try
        Next
    End Sub

    ''' <summary>Plain text of RTF text (memos are stored as RTF); text that is not RTF comes back as it is.</summary>
    Public Function CRTF2Text(ByVal sRTF As String) As String
        If sRTF = "" Then
            CRTF2Text = ""
            Exit Function
        End If

        Dim sChar As String = String.Empty
        Dim sText As String
        Dim i As Integer
        Dim nBraces As Short
        Dim nLimit As Integer
        Dim nChar As Integer
        Dim sNewText As String = String.Empty
        Dim bPush As Boolean

        nLimit = sRTF.Length
        For i = 1 To nLimit
            sChar = Mid$(sRTF, i, 1)
            If sChar = "}" Then
                nBraces = nBraces - 1
            ElseIf sChar = "{" Then
                nBraces = nBraces + 1
            ElseIf nBraces = 1 Then
                bPush = (Not sChar Like "[" & vbCr & vbLf & "]")
                If sChar = "\" Then
                    If Mid$(sRTF, i, 5) Like "\par[\ " & vbCr & "]" Then
                        sChar = vbCr
                        i = i + 3
                        If Mid$(sRTF, i, 1) <> "\" Then
                            i = i + 1
                        End If
                    ElseIf Mid$(sRTF, i, 2) Like "\'" Then
                        sChar = Mid$(sRTF, i + 2, 2)
                        nChar = Convert.ToInt32(sChar, 16)
                        sChar = Convert.ToChar(nChar)
                        i = i + 3
                    Else
                        i = i + 1
                        sChar = Mid$(sRTF, i, 1)
                        bPush = sChar Like "[\{}]"
                        If Not bPush Then
                            Do While Not (i = nLimit Or (sChar Like "[\{} " & vbCr & "]"))
                                i = i + 1
                                sChar = Mid$(sRTF, i, 1)
                            Loop
                        End If
                    End If
                End If
                If bPush Then
                    sNewText = sNewText & sChar
                ElseIf sChar Like "[\{}]" Then
                    i = i - 1
                End If
            End If
        Next
        If sNewText = "" Then
            sText = sRTF
        Else
            sText = sNewText.Trim
        End If
        Return sText
    End Function
End Module
