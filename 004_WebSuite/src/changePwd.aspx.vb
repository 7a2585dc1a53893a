' Lets the signed-in user change their password. Page_Load rejects a request whose session ID
' check fails or that lacks a security permission, ending the response, and on first load shows
' the user's login ID. Either save control runs the old-password check, then the new-password
' check, and rewrites the stored settings row only if both pass. The close controls register a
' script call to LogoutNavigator(false). State passes through Session: the user ID, the stored
' password and the shared OleDb connection.
Imports System.Data.OleDb
Imports System.Drawing
Public Class changePwd
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Session("ID") must match the current SessionID; otherwise the timeout message is written
        ' and Response.End stops the rest of the page.
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If

        If gf_GetSingleSecuritySetting(28, 5, 6) = False Then
            MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If

        If Page.IsPostBack = False Then
            ' Doubling single quotes keeps the user ID inside the SQL string literal. When no
            ' login ID is found, the user ID itself is shown.
            txtID.Text = gf_ExecuteQueryScalar("SELECT LoginID FROM Employee WHERE EmployeeID ='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "';", CType(Session("cnGlobal"), OleDbConnection))
            If txtID.Text = "" Then
                txtID.Text = CStr(Session("gs_UserID"))
            End If
            lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/Password.htm',false)")
        End If

    End Sub

    Private Function fp_validatePassword() As Boolean
        ' When this setting reads "0", the old password is compared case-insensitively by
        ' upper-casing both sides; any other value requires an exact match.
        If gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "GENERAL_MPCS", "0", False, "") = "0" Then
            If txtPW.Text.ToUpper <> Session("gs_UserPassword").ToString().ToUpper Then
                lblStatus.Text = "You have entered incorrect 'Old Password'. Please try again."
                lblStatus.ForeColor = Color.Red
                txtPW.Focus()
                Return False
            End If
        Else
            If txtPW.Text <> Session("gs_UserPassword").ToString() Then
                lblStatus.Text = "You have entered incorrect 'Old Password'. Please try again."
                lblStatus.ForeColor = Color.Red
                txtPW.Focus()
                Return False
            End If
        End If
        Return True
    End Function


    Private Function fp_ValidateNewPassword() As Boolean

        ' Trim is used only to reject blank entries; the untrimmed text is what gets saved. A
        ' mismatch clears both boxes so the user retypes them.
        If txtNewPwd.Text.Trim = "" Then
            lblStatus.Text = "Password cannot be blank. Please enter a valid password."
            lblStatus.ForeColor = Color.Red
            txtNewPwd.Focus()
            Return False

        ElseIf txtNewPwd.Text <> txtConfirmPwd.Text Then
            lblStatus.Text = "The 'New Password' and 'Confirm New Password' values are not matching."
            lblStatus.ForeColor = Color.Red
            txtNewPwd.Text = ""
            txtConfirmPwd.Text = ""
            txtNewPwd.Focus()
            Return False

        Else
            Return True

        End If

    End Function


    Private Sub lp_ChangePassword()
        Dim lEncryptString As String
        Dim lSettingStr As String = ""
        Dim lNewSettings As String

        Dim lUserId As String = CStr(Session("gs_UserID"))


        Try
            lSettingStr = gf_GetSecuritySettings(0, lUserId, CType(Session("cnGlobal"), OleDbConnection), False, False)

            Dim indexOfPipe As Integer
            ' Everything from the first pipe onward is kept, and only the part before it is
            ' replaced. Example: ABC|1|0 has its pipe at index 3, so resultCount is 7 - 3 = 4 and
            ' lNewSettings is |1|0; the row then becomes DoEncrypt(new password) followed by |1|0.
            ' With no pipe or an empty string, only the encrypted password is stored.
            If lSettingStr.Trim <> "" Then
                indexOfPipe = lSettingStr.IndexOf("|")
                If indexOfPipe <> -1 Then
                    Dim resultCount As Integer = lSettingStr.Length - indexOfPipe
                    lNewSettings = lSettingStr.Substring(indexOfPipe, resultCount)
                Else
                    lNewSettings = ""
                End If
            Else
                lNewSettings = ""
            End If
            lEncryptString = DoEncrypt(txtNewPwd.Text)
            lSettingStr = lEncryptString & lNewSettings

            Dim lUpdateQuery As String = ("UPDATE SecurityTable SET Settings='" & Replace(lSettingStr, "'", "''") & "' WHERE ModuleID=0 AND EmployeeID='" & Replace(lUserId, "'", "''") & "';")
            gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), lUpdateQuery)
            ' Updated after the query so that the next old-password check compares against the new
            ' value; if the update throws, the session keeps the old password.
            Session("gs_UserPassword") = txtNewPwd.Text
            lblStatus.Text = "Password changed successfully."
            lblStatus.ForeColor = Color.Blue
            WriteToEventLogFile(Session("gs_UserID").ToString(), "Settings", "Modify", "Password Change")
        Catch Ex As Exception
            lblStatus.Text = "Password could not be changed. Please try again."
            lblStatus.ForeColor = Color.Red
        End Try
    End Sub

    Protected Sub cmdSave_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSave.Click
        ' AndAlso skips the new-password check, and its messages, when the old password is wrong.
        If CBool(fp_validatePassword()) AndAlso CBool(fp_ValidateNewPassword()) Then
            lp_ChangePassword()
        End If
    End Sub

    Protected Sub lnkSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSave.Click

        If CBool(fp_validatePassword()) AndAlso CBool(fp_ValidateNewPassword()) Then
            lp_ChangePassword()
        End If
    End Sub

    Protected Sub cmdClose_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClose.Click
        ' Both close handlers use the same key, so the script is added at most once per request.
        Page.ClientScript.RegisterClientScriptBlock(GetType(changePwd), "Alert Message", "<script language=Javascript>  LogoutNavigator(false); </script>")
    End Sub

    Protected Sub lnkClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkClose.Click
        Page.ClientScript.RegisterClientScriptBlock(GetType(changePwd), "Alert Message", "<script language=Javascript>  LogoutNavigator(false); </script>")
    End Sub
End Class
