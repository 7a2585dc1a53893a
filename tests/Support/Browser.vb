Imports System.Net
Imports System.Net.Http
Imports System.Text.RegularExpressions

''' <summary>Drives WebForms pages over HTTP as a person's browser would: keeps cookies, follows redirects,
''' and posts a form back with its hidden fields and current values.</summary>
Public Class Browser
    Private ReadOnly client As HttpClient
    Public Property Html As String = ""
    Public Property Url As String = ""

    Public Sub New()
        client = New HttpClient(New HttpClientHandler() With {.CookieContainer = New CookieContainer(), .AllowAutoRedirect = True}) With {
            .BaseAddress = New Uri(WebSuiteHost.BaseUrl), .Timeout = TimeSpan.FromMinutes(5)}
    End Sub

    Public Function [Get](path As String) As String
        Return Take(client.GetAsync(path).Result)
    End Function

    ''' <summary>Posts the current page's form, pressing the named submit button, with name/value pairs set.</summary>
    Public Function Post(button As String, ParamArray nameValues() As String) As String
        ' Encoded by hand: FormUrlEncodedContent refuses values past 64K characters (a large view state).
        Dim body = String.Join("&", FormFields(button, nameValues).Select(Function(f) WebUtility.UrlEncode(f.Key) & "=" & WebUtility.UrlEncode(f.Value)))
        Return Take(client.PostAsync(FormAction(), New StringContent(body, System.Text.Encoding.UTF8, "application/x-www-form-urlencoded")).Result)
    End Function

    ''' <summary>Posts the current page's form as multipart/form-data with a file in the upload box fileField.</summary>
    Public Function PostFile(button As String, fileField As String, fileName As String, content As Byte(), ParamArray nameValues() As String) As String
        Dim body As New MultipartFormDataContent()
        For Each f In FormFields(button, nameValues)
            body.Add(New StringContent(f.Value), f.Key)
        Next
        body.Add(New ByteArrayContent(content), fileField, fileName)
        Return Take(client.PostAsync(FormAction(), body).Result)
    End Function

    Private Function FormAction() As Uri
        Return New Uri(New Uri(Url), WebUtility.HtmlDecode(Regex.Match(Html, "<form[^>]*action=""([^""]*)""", RegexOptions.IgnoreCase).Groups(1).Value))
    End Function

    Private Function FormFields(button As String, nameValues() As String) As Dictionary(Of String, String)
        Dim fields As New Dictionary(Of String, String)
        For Each m As Match In Regex.Matches(Html, "<input([^>]*)>", RegexOptions.IgnoreCase)
            Dim a = m.Groups(1).Value
            Dim type = Attr(a, "type").ToLower(), name = Attr(a, "name")
            If name = "" OrElse type = "submit" OrElse type = "image" OrElse type = "button" Then Continue For
            If (type = "radio" OrElse type = "checkbox") AndAlso Not a.Contains("checked") Then Continue For
            fields(name) = WebUtility.HtmlDecode(Attr(a, "value"))
            ' A browser sends "on" for a ticked box that has no value attribute.
            If (type = "radio" OrElse type = "checkbox") AndAlso Not Regex.IsMatch(a, "\bvalue=""", RegexOptions.IgnoreCase) Then fields(name) = "on"
        Next
        For Each m As Match In Regex.Matches(Html, "<select[^>]*name=""([^""]+)""[^>]*>(.*?)</select>", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            Dim opt = Regex.Match(m.Groups(2).Value, "<option[^>]*selected[^>]*value=""([^""]*)""|<option[^>]*value=""([^""]*)""[^>]*selected", RegexOptions.IgnoreCase)
            If opt.Success Then fields(m.Groups(1).Value) = WebUtility.HtmlDecode(opt.Groups(1).Value & opt.Groups(2).Value)
        Next
        For Each m As Match In Regex.Matches(Html, "<textarea[^>]*name=""([^""]+)""[^>]*>(.*?)</textarea>", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            fields(m.Groups(1).Value) = WebUtility.HtmlDecode(m.Groups(2).Value)
        Next
        For i = 0 To nameValues.Length - 2 Step 2
            If nameValues(i + 1) Is Nothing Then fields.Remove(nameValues(i)) Else fields(nameValues(i)) = nameValues(i + 1)
        Next
        If button IsNot Nothing Then fields(button) = "x" : fields(button & ".x") = "1" : fields(button & ".y") = "1"
        Return fields
    End Function

    ''' <summary>The text of the element with the given id (a label, span or link).</summary>
    Public Function Text(id As String) As String
        Return WebUtility.HtmlDecode(Regex.Match(Html, "id=""" & id & """[^>]*>(.*?)</", RegexOptions.Singleline).Groups(1).Value).Trim()
    End Function

    Private Function Take(r As HttpResponseMessage) As String
        Url = r.RequestMessage.RequestUri.ToString()
        Html = r.Content.ReadAsStringAsync().Result
        Return Html
    End Function

    Private Shared Function Attr(tag As String, name As String) As String
        Return Regex.Match(tag, "\b" & name & "=""([^""]*)""", RegexOptions.IgnoreCase).Groups(1).Value
    End Function
End Class
