' Builds and sends a notification email for a Personal Time off request. On first load it looks up
' the recipient's address from the Employee table using the "to" query value, and it assembles the
' body from the from, hours, dateFrom and dateTo query values. Both send controls call
' fp_SetSendValues, which picks a sender address and mails the body. The close controls and a send
' attempt all end by emitting the LogoutNavigator(true) client script.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Data.OleDb

Partial Class PTO_PTOEmail
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Page.IsPostBack = False Then
            If Not Request.QueryString("to") Is Nothing Then
                ' "$$" in the query value is turned back into "&", and single quotes are doubled
                ' so the ID fits inside the quoted SQL literal; for example, to=A$$B looks up
                ' EmployeeID 'A&B'.
                Dim TOSend As String = gf_ExecuteQueryScalar("SELECT EmpEmail FROM Employee WHERE EmployeeID = '" & Request.QueryString("to").Replace("$$", "&").Trim.Replace("'", "''") & "';", Session("cnGlobal"))
                txtTo.Text = TOSend
            End If
            ' Each sentence fragment is appended only when both keys of its pair are present, so
            ' the closing line is always added even if both pairs are missing.
            If Not Request.QueryString("from") Is Nothing And Not Request.QueryString("hours") Is Nothing Then
                With txtAreaBody
                    .Value &= Request.QueryString("from").Replace("$$", "&") & " has requested Personal Time off for " & Request.QueryString("hours") & " hours, starting on "
                End With
            End If
            If Not Request.QueryString("dateFrom") Is Nothing And Not Request.QueryString("dateTo") Is Nothing Then
                With txtAreaBody
                    .Value &= Request.QueryString("dateFrom") & " and ending on " & Request.QueryString("dateTo") & "." & Environment.NewLine
                End With
            End If
            With txtAreaBody
                .Value &= "Please go to the PTO Review screen to approve or reject the request."
            End With
        End If
    End Sub

    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        ' Client-side format validation runs when the To box loses focus; the server side checks
        ' only for emptiness.
        Me.txtTo.Attributes.Add("onblur", "javascript:validateEmail(this,true,false)")
    End Sub

    Protected Sub cmdSend_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSend.Click
        Call fp_SetSendValues()
    End Sub

    Protected Sub lnkSend_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSend.Click
        Call fp_SetSendValues()
    End Sub

    Protected Sub cmdClose_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClose.Click
        Page.ClientScript.RegisterClientScriptBlock(GetType(PTO_PTOEmail), "Alert Message", "<script language=Javascript>  LogoutNavigator(true); </script>")
        Exit Sub
    End Sub

    Protected Sub fp_SetSendValues()
        If txtTo.Text = "" Then
            Alert.Show("The E-mail address you entered seems incorrect!", "alert")
        Else
            Dim cnGlobal As System.Data.OleDb.OleDbConnection
            Dim ResultFROM As String = gf_ExecuteQueryScalar("SELECT EmpEmail FROM Employee WHERE EmployeeID = '" & Session("gs_UserID").ToString.Replace("'", "''") & "';", Session("cnGlobal"))
            ' When the signed-in user has no address on file, the sender falls back to the
            ' smtpOutGoingEmailAdd setting.
            If ResultFROM = "" Then
                cnGlobal = Session("cnGlobal")
                ResultFROM = gf_GetSettings(cnGlobal, "smtpOutGoingEmailAdd", "", False, "")
            End If
            ' The subject names the approver from the "to" query value with "$$" restored, or is
            ' left blank there when the key is absent.
            Dim res As String = gf_SendEmail(txtTo.Text, "", ResultFROM, "Approver:- " & If(Request.QueryString("to"), "").Replace("$$", "&") & " has a Personal Time off request waiting for approval", txtAreaBody.Value)
            Page.ClientScript.RegisterClientScriptBlock(GetType(PTO_PTOEmail), "Alert Message", "<script language=Javascript>  LogoutNavigator(true); </script>")
            Exit Sub
        End If
    End Sub

    Protected Sub lnkClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkClose.Click
        Page.ClientScript.RegisterClientScriptBlock(GetType(PTO_PTOEmail), "Alert Message", "<script language=Javascript>  LogoutNavigator(true); </script>")
        Exit Sub
    End Sub
End Class
