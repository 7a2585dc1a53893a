' Popup page that collects bulk invoice change choices for date, template, memo, second memo and
' post status, and stores them in one session string. Page_Load ends the response when the session
' check fails. On first load it adds the client-side click handlers. OK packs every checkbox and
' value into Session("InvChangeParameters"), then closes the window and calls the opener's
' RefreshOpener.
Imports WebSuite.My.Resources
Imports WebSuite.BaseClass


Partial Public Class InvoiceChange
    Inherits System.Web.UI.Page
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' A mismatch between the stored ID and the current session ID is treated as an expired
        ' session, so the page writes the timeout message and stops rendering.
        If Session.Item("ID") <> Session.SessionID Then
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If
        If Not Page.IsPostBack Then
            fp_AttachAttributes()
        End If

    End Sub

    Protected Sub fp_AttachAttributes()

        ' The short date pattern is lowercased and its four-digit year is cut to two digits, so
        ' "M/d/yyyy" becomes "m/d/yy".
        currentDateString.Value = System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.ToLower()
        currentDateString.Value = currentDateString.Value.Replace("yyyy", "yy")

        ' Passing the textbox ClientID lets the template picker know which field to fill; "return
        ' false" stops the button from posting back.
        ImgBtnBrowseTemplate.Attributes.Add("onclick", "javascript:window.open('InvoiceTemplate.aspx?pTextBox=" & Me.txt_Template.ClientID & "', 'InvoiceTempalte1','width=1000px,height=795px,status=0,top=0,left=0,toolbar=0,scrollbars=1,resizable=1');return false;")
        memoTimeStamp.Attributes.Add("onclick", "javascript:insertTimeStamp('txtChangeMemoTo','" & Session("ShortDateTimePattern") & "')")
        memoTimeStamp2.Attributes.Add("onclick", "javascript:insertTimeStamp('txtChange2ndMemoTo','" & Session("ShortDateTimePattern") & "')")


    End Sub
    Protected Sub lnkClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkClose.Click
        ' The close script is registered under the same type and key as cmdClose's, so it is
        ' emitted once per request.
        Page.ClientScript.RegisterClientScriptBlock(GetType(InvoiceChange), "MyWin", "<script language=Javascript>window.close();</script>")

    End Sub


    Protected Sub cmdClose_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClose.Click
        Page.ClientScript.RegisterClientScriptBlock(GetType(InvoiceChange), "MyWin", "<script language=Javascript>window.close();</script>")

    End Sub

    Protected Sub cmdOk_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdOk.Click
        Dim lb_ChangeDateTo As Boolean = False
        Dim lb_ChangeMemoTo As Boolean = False
        Dim lb_changeTemplate As Boolean = False
        Dim lb_changepostStatus As Boolean = False
        Dim lb_Change2ndMemo As Boolean = False
        lb_changepostStatus = False
        lb_ChangeMemoTo = False
        lb_Change2ndMemo = False
        If chkChangeDateTo.Checked Then
            lb_ChangeDateTo = True
        End If
        If chkTemplateTo.Checked Then
            lb_changeTemplate = True
        End If
        If chkPostSatus.Checked Then
            lb_changepostStatus = True
        End If
        If chkChangMemo.Checked Then
            lb_ChangeMemoTo = True
        End If
        If chkChang2ndMemo.Checked Then
            lb_Change2ndMemo = True
        End If
        ' The layout is ten fields joined by Chr(254) with no trailing separator: five
        ' "True"/"False" flags, four texts, then the selected post status. Anything that splits
        ' this string depends on this exact order.
        Session("InvChangeParameters") = CStr(lb_ChangeDateTo) & "" & Chr(254) & ""
        Session("InvChangeParameters") += CStr(lb_changeTemplate) & "" & Chr(254) & ""
        Session("InvChangeParameters") += CStr(lb_ChangeMemoTo) & "" & Chr(254) & ""
        Session("InvChangeParameters") += CStr(lb_Change2ndMemo) & "" & Chr(254) & ""
        Session("InvChangeParameters") += CStr(lb_changepostStatus) & "" & Chr(254) & ""
        Session("InvChangeParameters") += CStr(txt_DateTo.Text) & "" & Chr(254) & ""
        Session("InvChangeParameters") += CStr(txt_Template.Text) & "" & Chr(254) & ""
        Session("InvChangeParameters") += CStr(txtChangeMemoTo.Text) & "" & Chr(254) & ""
        Session("InvChangeParameters") += CStr(txtChange2ndMemoTo.Text) & "" & Chr(254) & ""
        Session("InvChangeParameters") += CStr(rbtnPostSatus.SelectedValue)
        ' A failure calling RefreshOpener, such as a missing opener, is caught and just closes the
        ' window.
        Page.ClientScript.RegisterClientScriptBlock(GetType(Pastespecial), "MyWin", "<script language=Javascript>window.close(); try{window.opener.RefreshOpener()}catch(e){window.close();};</script>")

    End Sub

    Protected Sub lnkOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkOk.Click
        ' Passing Nothing is fine because cmdOk_Click never reads sender or e.
        cmdOk_Click(Nothing, Nothing)
    End Sub
End Class
