' Builds client-side JavaScript on the server and attaches it to a page: two confirm prompts, a
' centred modal or popup window, and a scroll-to-control helper. Confirm and
' ConfirmWithactionScript pass the message through RemoveSingleQuotes, then escape double quotes
' and line breaks so it fits inside a double-quoted script literal. Each registration uses a fixed
' key, so only the first call of a kind in one page request takes effect and later calls with that
' key are ignored. All methods except ScrollElementIntoView take the page from
' HttpContext.Current.CurrentHandler, so they need a Page to be handling the current request.
Imports Microsoft.VisualBasic
Imports System
Public Class JS

    ''' <summary>
    ''' Emits a hidden input starting at '0' plus a script that shows the prompt when the browser
    ''' reaches it. On OK the script sets the field to '1' and submits the first form, so the server
    ''' can read the field by hiddenField_name on the next postback. Cancel leaves '0' and does not
    ''' submit.
    ''' </summary>
    Public Shared Function Confirm(ByVal pMessage As String, ByVal hiddenField_name As String) As Boolean
        Dim lMsg As String = RemoveSingleQuotes(pMessage)
        ' Reason - hidden variable for confirm dialog created in at the top of the page
        '          hidden variable would hold the answer to confim , if yes then button clicked code is executed
        Dim scriptStr As New System.Text.StringBuilder
        Dim page As System.Web.UI.Page

        scriptStr.Append("<INPUT type=hidden value='0' name='" + hiddenField_name + "'>")
        scriptStr.Append("<script language=javascript>")
        ' Backslash-escaping double quotes and turning CR and LF into \r and \n keeps a multi-line
        ' message inside one JavaScript string literal; for example, Say "hi" becomes Say \"hi\".
        scriptStr.Append(" if(confirm( """ & lMsg.Replace("""", "\""").Replace(vbCr, "\r").Replace(vbLf, "\n") & """ ))")
        scriptStr.Append(" { ")
        scriptStr.Append("document.forms[0]." + hiddenField_name + ".value='1';document.forms[0].submit(); }")
        scriptStr.Append(" else { ")
        scriptStr.Append("document.forms[0]." + hiddenField_name + ".value='0'; }")
        scriptStr.Append("</script>")
        page = CType(System.Web.HttpContext.Current.CurrentHandler, System.Web.UI.Page)
        ' Registered as a client script block, so it is emitted near the top of the form and runs
        ' as soon as the browser reaches it.
        If ((page Is Nothing) = False) And Not (page.ClientScript.IsClientScriptBlockRegistered("Confirm")) Then
            page.ClientScript.RegisterClientScriptBlock(GetType(JS), "Confirm", scriptStr.ToString())
        End If


    End Function
    ''' <summary>
    ''' Shows the same prompt as Confirm, but with no hidden field: the caller's actionScript text
    ''' is inserted unchanged and runs only when the user clicks OK, and Cancel runs nothing.
    ''' </summary>
    Public Shared Function ConfirmWithactionScript(ByVal pMessage As String, ByVal actionScript As String) As Boolean
        Dim lMsg As String = RemoveSingleQuotes(pMessage)
        Dim scriptStr As New System.Text.StringBuilder
        Dim page As System.Web.UI.Page

        scriptStr.Append("<script language=javascript>")
        scriptStr.Append(" if(confirm( """ & lMsg.Replace("""", "\""").Replace(vbCr, "\r").Replace(vbLf, "\n") & """ ))")
        scriptStr.Append(" { ")
        scriptStr.Append(actionScript + "; }")
        scriptStr.Append(" else { ")
        scriptStr.Append(" }")
        scriptStr.Append("</script>")
        page = CType(System.Web.HttpContext.Current.CurrentHandler, System.Web.UI.Page)
        If ((page Is Nothing) = False) And Not (page.ClientScript.IsClientScriptBlockRegistered("ConfirmWithActionScript")) Then

            page.ClientScript.RegisterClientScriptBlock(GetType(JS), "ConfirmWithActionScript", scriptStr.ToString())
        End If

    End Function

    ''' <summary>
    ''' Despite the name, quotes are not removed. A quote that follows a word character, whitespace,
    ''' one of the listed symbols or another quote, and is itself followed by a non-quote character,
    ''' gets a backslash in front of it.
    ''' </summary>
    Public Shared Function RemoveSingleQuotes(ByVal pStringWithQuotes As String) As String
        Dim re As System.Text.RegularExpressions.Regex = New System.Text.RegularExpressions.Regex("(\w'|\s'|!'|@'|#'|\$'|%'|\^'|&'|\*'|\('|\)'|\-'|\+'|='|:'|;'|""'|,'|<'|\.'|>'|/'|\?'|\['|\]'|\{'|\}'|'')[^\']")
        Dim i As Integer
        Dim col As System.Text.RegularExpressions.MatchCollection = re.Matches(pStringWithQuotes)

        For i = 0 To col.Count - 1
            ' String.Replace changes every occurrence of the matched text, not only the matched
            ' position. Example: in don't the match is n't, which becomes n\'t, giving don\'t.
            pStringWithQuotes = pStringWithQuotes.Replace(col(i).Value, col(i).Value.Replace("'", "\'"))
        Next i

        Return pStringWithQuotes
    End Function


    Public Shared Sub OpenModalWindow(ByVal pPage As String, ByVal pWidth As String, ByVal pHeight As String)
        Dim theScript As New System.Text.StringBuilder
        Dim page As System.Web.UI.Page
        Dim theModal As String
        theModal = ""
        theModal = "dialogHeight:" + pHeight + "px;"
        theModal = theModal & "dialogWidth:" + pWidth + "px;"
        ' The ' + calcTop + ' pieces close and reopen the single-quoted literal this string is
        ' later placed in, so the browser splices in the position the script computes at run time.
        theModal = theModal & "dialogTop:' + calcTop + 'px;"
        theModal = theModal & "dialogLeft:' + calcLeft + 'px;"

        Dim otherBrowsers As String
        otherBrowsers = ""
        otherBrowsers = "dialogHeight:" + pHeight + "px;"
        ' line modified on 29/02/2016 to cope dialog width for firefox and chrome
        otherBrowsers = otherBrowsers & "dialogWidth:" & (CDbl(pWidth) + 50).ToString & "px;"
        otherBrowsers = otherBrowsers + "dialogTop:' + calcTop + ';"
        otherBrowsers = otherBrowsers + "dialogLeft:' + calcLeft + ';"

        Dim theIeWindow As String
        theIeWindow = ""
        theIeWindow = "height=" + pHeight + "px,"
        theIeWindow = theIeWindow & "width=" + pWidth + "px,"
        theIeWindow = theIeWindow & "top=' + calcTop + ',"
        theIeWindow = theIeWindow & "left=' + calcLeft + ',"
        theIeWindow = theIeWindow & "toolbar=no,"
        theIeWindow = theIeWindow & "directories=no,"
        theIeWindow = theIeWindow & "status=no,"
        theIeWindow = theIeWindow & "menubar=no,"
        theIeWindow = theIeWindow & "scrollbars=no,"
        theIeWindow = theIeWindow & "modal=yes"

        theScript.Append("<script type=""text/javascript"" language=""javascript"">" & vbCrLf)

        ' Find out size of the window

        theScript.Append("var pWidth  = " + pWidth + ";" & vbCrLf)
        theScript.Append("var pHeight = " + pHeight + ";" & vbCrLf)
        theScript.Append("var theWidth;" & vbCrLf)
        theScript.Append("var theHeight;" & vbCrLf)
        theScript.Append("//Client Width" & vbCrLf)
        theScript.Append("if (window.innerWidth) " & vbCrLf)
        theScript.Append("theWidth = window.innerWidth;" & vbCrLf)
        theScript.Append("else if (document.documentElement && document.documentElement.clientWidth)" & vbCrLf)
        theScript.Append("theWidth = document.documentElement.clientWidth;" & vbCrLf)
        theScript.Append("else if (document.body) " & vbCrLf)
        theScript.Append("theWidth = document.body.clientWidth;" & vbCrLf)
        theScript.Append("//Client Height" & vbCrLf)

        theScript.Append("if (window.innerHeight) " & vbCrLf)
        theScript.Append("theHeight = window.innerHeight;" & vbCrLf)
        theScript.Append("else if (document.documentElement && document.documentElement.clientHeight)" & vbCrLf)
        theScript.Append("theHeight = document.documentElement.clientHeight;" & vbCrLf)
        theScript.Append("else if (document.body) " & vbCrLf)
        theScript.Append("theHeight = document.body.clientHeight;" & vbCrLf)

        ' The window's screen origin comes from screenX and screenY plus the size of the window
        ' frame where innerHeight exists; otherwise it comes from screenLeft and screenTop.
        theScript.Append("var originX, originY;" & vbCrLf)
        theScript.Append("if (window.innerHeight) {" & vbCrLf)
        theScript.Append("originX = screenX + (window.outerWidth - window.innerWidth);" & vbCrLf)
        theScript.Append("originY = screenY + (window.outerHeight - window.innerHeight);" & vbCrLf)
        theScript.Append("}" & vbCrLf)
        theScript.Append("else {" & vbCrLf)
        theScript.Append("originX = screenLeft;" & vbCrLf)
        theScript.Append("originY = screenTop;" & vbCrLf)
        theScript.Append(" }" & vbCrLf)
        theScript.Append("var X = theWidth / 2;" & vbCrLf)
        theScript.Append("var Y = theHeight / 2;" & vbCrLf)
        ' Centres the dialog in the client area: with an 800px client height, originY of 100 and
        ' pHeight of 300, Y is 400 and calcTop is 100 + (400 - 150) = 350.
        theScript.Append("var calcTop= parseInt(originY + (Y - (pHeight / 2)));" & vbCrLf)
        theScript.Append("var calcLeft= parseInt(originX + (X - (pWidth / 2)));" & vbCrLf)

        ' showModalDialog is used only where the browser provides it and the user agent matches
        ' one of the three checks; every other case falls back to window.open with the popup
        ' features string.
        theScript.Append("if (window.showModalDialog) " & vbCrLf)
        theScript.Append("{" & vbCrLf)
        theScript.Append("if (navigator.userAgent.indexOf('MSIE') != -1) " & vbCrLf)
        theScript.Append("{" & vbCrLf)
        theScript.Append("window.showModalDialog('" + pPage + "',"""", '" + theModal + "')" & vbCrLf)
        theScript.Append("}" & vbCrLf)
        theScript.Append("else if (navigator.userAgent.indexOf('firefox') != -1) " & vbCrLf)
        theScript.Append("{" & vbCrLf)
        theScript.Append("window.showModalDialog('" + pPage + "',"""", '" + otherBrowsers + "')" & vbCrLf)
        theScript.Append("}" & vbCrLf)
        theScript.Append("else if (navigator.userAgent.toLowerCase().indexOf('chrome') > -1) " & vbCrLf)
        theScript.Append("{" & vbCrLf)
        theScript.Append("window.showModalDialog('" + pPage + "',"""", '" + otherBrowsers + "')" & vbCrLf)
        theScript.Append("}" & vbCrLf)
        theScript.Append("else" & vbCrLf)
        theScript.Append("{" & vbCrLf)
        theScript.Append("window.open('" + pPage + "',""""," + "'" + theIeWindow + "')" & vbCrLf)
        theScript.Append("}" & vbCrLf)
        theScript.Append("}" & vbCrLf)
        theScript.Append("else" & vbCrLf)
        theScript.Append("{" & vbCrLf)
        theScript.Append("window.open('" + pPage + "',""""," + "'" + theIeWindow + "')" & vbCrLf)
        theScript.Append("}" & vbCrLf)
        theScript.Append("</script>" & vbCrLf)

        page = CType(System.Web.HttpContext.Current.CurrentHandler, System.Web.UI.Page)
        ' A startup script is emitted at the end of the form, after the page markup, and the fixed
        ' key limits it to one window per request.
        If ((page Is Nothing) = False) And Not (page.ClientScript.IsStartupScriptRegistered("ModalWindow")) Then
            page.ClientScript.RegisterStartupScript(GetType(JS), "ModalWindow", theScript.ToString)
        End If

    End Sub

    ''' <summary>
    ''' Uses the page passed in rather than the current handler. Assigning window.onload replaces
    ''' any handler set the same way earlier, and the null check skips a missing element.
    ''' </summary>
    Public Shared Sub ScrollElementIntoView(ByVal pClientID As String, ByVal pPage As System.Web.UI.Page)
        ' All the controls validated can be scrolled on viewport for user attention
        pPage.RegisterClientScriptBlock("CtrlFocus", "<script> " & vbCrLf & vbCrLf & _
                                       " function ScrollView()" & vbCrLf & vbCrLf & _
                                       " {" & vbCrLf & _
                                       " var el = document.getElementById('" & pClientID & "')" & vbCrLf & _
                                       " if (el != null)" & vbCrLf & _
                                       " { " & vbCrLf & _
                                       " el.scrollIntoView();" & vbCrLf & _
                                       " el.focus();" & vbCrLf & _
                                       " }" & vbCrLf & _
                                       " }" & vbCrLf & vbCrLf & _
                                       " window.onload = ScrollView;" & vbCrLf & vbCrLf & _
                                       " </script>")
    End Sub

End Class
