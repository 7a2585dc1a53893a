' Shows and saves the signed-in user's e-mail notification choices as per-user settings.
' fp_Settings is the single table both handlers walk. Page_Load reads each setting into its box on
' the first request, and lnkSave_Click writes each box back. Both build the key the same way, from
' the upper-cased session user ID plus the suffix, e.g. "JDOE" and "_NOTIFY_PO_VIA_EMAIL" give
' "JDOE_NOTIFY_PO_VIA_EMAIL". The session and permission checks end the response before any
' setting is read.
Imports System.Data.OleDb
Imports System.Web.UI.WebControls
''' <summary>
''' The signed-in user's preferences: which notifications reach them by e-mail. Each box is the setting
''' &lt;USER&gt;_NOTIFY_..._VIA_EMAIL that the screens sending that notification read through gf_GetSettings
''' ("1" on, "0" off).
''' </summary>
Public Class UserPreference
    Inherits System.Web.UI.Page

    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents chkNotifyToDo As CheckBox
    Protected WithEvents chkNotifyPTO As CheckBox
    Protected WithEvents chkNotifyPTOAppRej As CheckBox
    Protected WithEvents chkNotifyTNE As CheckBox
    Protected WithEvents chkNotifyTNEAppRej As CheckBox
    Protected WithEvents chkNotifyTNERej As CheckBox
    Protected WithEvents chkNotifyInv As CheckBox
    Protected WithEvents chkNotifyPO As CheckBox
    Protected WithEvents chkNotifyVB As CheckBox
    Protected WithEvents chkNotifyAllocate As CheckBox
    Protected WithEvents lnkSave As LinkButton
    Protected WithEvents lblStatus As Label

    ' Each box with its setting and the value its reader takes when none is stored
    ' (the invoice submission is sent unless turned off).
    Private Function fp_Settings() As Object()()
        ' Each row is {box, key suffix, default}, and both loops read them by these indexes, so
        ' adding a preference needs only a new row here.
        Return New Object()() {
            New Object() {chkNotifyToDo, "_NOTIFY_TODO_VIA_EMAIL", "0"},
            New Object() {chkNotifyPTO, "_NOTIFY_PTO_VIA_EMAIL", "0"},
            New Object() {chkNotifyPTOAppRej, "_NOTIFY_PTOAPPREJ_VIA_EMAIL", "0"},
            New Object() {chkNotifyTNE, "_NOTIFY_VIA_EMAIL", "0"},
            New Object() {chkNotifyTNEAppRej, "_NOTIFY_TNEAPPREJ_VIA_EMAIL", "0"},
            New Object() {chkNotifyTNERej, "_NOTIFY_TNEREJ_VIA_EMAIL", "0"},
            New Object() {chkNotifyInv, "_NOTIFY_INV_VIA_EMAIL", "-1"},
            New Object() {chkNotifyPO, "_NOTIFY_PO_VIA_EMAIL", "0"},
            New Object() {chkNotifyVB, "_NOTIFY_VB_VIA_EMAIL", "0"},
            New Object() {chkNotifyAllocate, "_NOTIFY_ALLOCATE_VIA_EMAIL", "0"}}
    End Function

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' A stored ID that differs from the current session ID counts as expired, and Response.End
        ' stops the request here.
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If
        If System.Web.HttpContext.Current.Session("MainSecurity_USER_SETTINGS") = False Then
            MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If

        ' Filled only on the first request, so on a postback the boxes keep the user's unsaved
        ' ticks for the save handler to read.
        If Not Page.IsPostBack Then
            For Each s As Object() In fp_Settings()
                Dim ls_Value As String = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), Session("gs_UserID").ToString.ToUpper & s(1), s(2), False, "")
                ' Any value other than empty or "0" ticks the box, so both "1" and the invoice
                ' default "-1" show as on.
                CType(s(0), CheckBox).Checked = (ls_Value <> "" And ls_Value <> "0")
            Next
        End If
    End Sub

    Protected Sub lnkSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        For Each s As Object() In fp_Settings()
            ' A write that throws stops the loop, so the later rows are not written and the status
            ' text is not set.
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), Session("gs_UserID").ToString.ToUpper & s(1), If(CType(s(0), CheckBox).Checked, "1", "0"), False, "")
        Next
        lblStatus.Text = "Preferences saved."
    End Sub
End Class
