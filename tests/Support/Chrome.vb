Imports System.IO
Imports System.Net
Imports System.Net.Http
Imports System.Net.Sockets
Imports System.Web.Script.Serialization

''' <summary>Headless Chromium driven through chromedriver's WebDriver protocol (JSON over HTTP): pages run their
''' own script, as in a person's browser. Elements are named by CSS selector.</summary>
Public Class Chrome
    Implements IDisposable
    Private Shared ReadOnly Json As New JavaScriptSerializer() With {.MaxJsonLength = Integer.MaxValue}
    Private ReadOnly driver As Process
    Private ReadOnly client As HttpClient
    Private ReadOnly profile As String = Path.Combine(Path.GetTempPath(), "chrome-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly session As String

    Public Sub New()
        Dim free As New TcpListener(IPAddress.Loopback, 0)
        free.Start()
        Dim port = CType(free.LocalEndpoint, IPEndPoint).Port
        free.Stop()
        driver = Process.Start(New ProcessStartInfo("/usr/bin/chromedriver", "--port=" & port & " --silent") With {.UseShellExecute = False})
        client = New HttpClient() With {.BaseAddress = New Uri("http://127.0.0.1:" & port & "/"), .Timeout = TimeSpan.FromMinutes(5)}
        Directory.CreateDirectory(profile)
        Dim args = {"--headless", "--no-sandbox", "--disable-gpu", "--disable-quic", "--no-first-run", "--disable-background-networking",
                    "--disable-component-update", "--disable-sync", "--user-data-dir=" & profile}
        ' A prompt no test expects (the frame's "You have new messages" question, left by other tests' messages) is dismissed.
        Dim caps = New Dictionary(Of String, Object) From {{"browserName", "chrome"}, {"unhandledPromptBehavior", "dismiss"}, {"goog:loggingPrefs", New Dictionary(Of String, String) From {{"browser", "ALL"}}},
                   {"goog:chromeOptions", New Dictionary(Of String, Object) From {{"binary", "/usr/bin/chromium"}, {"args", args}}}}
        For i = 1 To 100
            Try
                session = "session/" & Send("POST", "session", New With {.capabilities = New With {.alwaysMatch = caps}})("sessionId")
                Exit For
            Catch ex As AggregateException When i < 100
                Threading.Thread.Sleep(100)
            End Try
        Next
    End Sub

    ''' <summary>Signs in from the login page (after the first data file is made).</summary>
    Public Shared Function SignIn(host As WebSuiteHost, Optional user As String = "supervisor", Optional password As String = "supervisor") As Chrome
        host.EnsureDataFile()
        Dim c As New Chrome()
        c.Open("Default.aspx")
        c.Type("#txtID", user)
        c.Type("#txtPW", password)
        c.Click("#cmdOK")
        ' The main page opens its first screen in a frame; Home posts itself back once a session (the memorized-invoice
        ' check). Done when that screen has settled, so that no request of the sign-in is still running.
        c.WaitFor("var f = document.getElementById('f1'), d = f && f.contentDocument; return location.pathname.toLowerCase().indexOf('wbfrmmain.aspx') >= 0 &&
                   document.readyState == 'complete' && d != null && d.readyState == 'complete' && d.documentElement.innerHTML.indexOf('fCheckMemorizedInvoices()\'') < 0")
        Return c
    End Function

    ''' <summary>One WebDriver command; returns its "value".</summary>
    Public Function Send(method As String, path As String, Optional body As Object = Nothing) As Object
        Dim request As New HttpRequestMessage(New HttpMethod(method), path)
        If method = "POST" Then request.Content = New StringContent(If(body Is Nothing, "{}", Json.Serialize(body)), Text.Encoding.UTF8, "application/json")
        Dim answer = Json.DeserializeObject(client.SendAsync(request).Result.Content.ReadAsStringAsync().Result)("value")
        If TypeOf answer Is Dictionary(Of String, Object) AndAlso CType(answer, Dictionary(Of String, Object)).ContainsKey("error") Then
            ' The prompt was dismissed (unhandledPromptBehavior): the command is sent again.
            If CStr(answer("error")) = "unexpected alert open" Then Return Send(method, path, body)
            Throw New InvalidOperationException(path & ": " & answer("message"))
        End If
        Return answer
    End Function

    ''' <summary>Opens a page of the program (path under its root).</summary>
    Public Sub Open(path As String)
        Send("POST", session & "/url", New With {.url = WebSuiteHost.BaseUrl & path})
    End Sub

    Public ReadOnly Property Url As String
        Get
            Return Send("GET", session & "/url")
        End Get
    End Property

    ''' <summary>The element's id for the protocol; waits up to 10 s for it to appear.</summary>
    Public Function Find(css As String) As String
        WaitFor("return document.querySelector(arguments[0]) != null", css)
        Return CType(Send("POST", session & "/element", New With {.[using] = "css selector", .value = css}), Dictionary(Of String, Object)).Values.First()
    End Function

    ''' <summary>Clicks the element; one with no size (a picture button whose image is not in the repository, a bare tab
    ''' holder) is clicked through the page, as the protocol refuses it.</summary>
    Public Sub Click(css As String)
        Try
            Send("POST", session & "/element/" & Find(css) & "/click")
        Catch ex As InvalidOperationException When ex.Message.Contains("not interactable")
            Run("document.querySelector(arguments[0]).click()", css)
        End Try
    End Sub

    ''' <summary>Clicks an element that posts the page back, and waits for the new page.</summary>
    Public Sub ClickAndWait(css As String)
        Run("window.leftPage = true")
        Click(css)
        WaitFor("return !window.leftPage && document.readyState == 'complete'")
    End Sub

    Public Sub Type(css As String, text As String)
        Send("POST", session & "/element/" & Find(css) & "/value", New With {.text = text})
    End Sub

    ''' <summary>Runs script in the page (arguments[0]…) and returns what it returns.</summary>
    Public Function Run(script As String, ParamArray args() As Object) As Object
        Return Send("POST", session & "/execute/sync", New With {.script = script, .args = args})
    End Function

    ''' <summary>Waits up to 10 s for the script to return true; fails with the script, the page's address and its text otherwise.</summary>
    Public Sub WaitFor(script As String, ParamArray args() As Object)
        For i = 1 To 100
            If Equals(Run(script, args), True) Then Return
            Threading.Thread.Sleep(100)
        Next
        Throw New TimeoutException(script & " - at " & Url & ": " & Left(CStr(Run("return document.body ? document.body.innerText : ''")), 400))
    End Sub

    ''' <summary>Goes to the newest other window (a popup the page opened), returning the one left, or to the given window.</summary>
    Public Function SwitchWindow(Optional handle As String = Nothing) As String
        Dim current As String = Nothing
        If handle Is Nothing Then current = Send("GET", session & "/window")
        For i = 1 To 100
            If handle IsNot Nothing Then Exit For
            handle = CType(Send("GET", session & "/window/handles"), Object()).Cast(Of String)().LastOrDefault(Function(h) h <> current)
            Threading.Thread.Sleep(100)
        Next
        Send("POST", session & "/window", New With {.handle = handle})
        Return current
    End Function

    ''' <summary>Goes into the frame the selector names in the current page, or back to the top page when none is named.</summary>
    Public Sub SwitchFrame(Optional css As String = Nothing)
        Send("POST", session & "/frame", New With {.id = If(css Is Nothing, Nothing, New Dictionary(Of String, Object) From {{"element-6066-11e4-a52e-4f735466cecf", Find(css)}})})
    End Sub

    ''' <summary>Answers OK to the prompt the page shows (one its load asks, which no script of a test can answer beforehand).</summary>
    Public Sub AcceptPrompt()
        Send("POST", session & "/alert/accept")
    End Sub

    ''' <summary>Script errors the browser logged since the last call.</summary>
    Public Function Errors() As String()
        Return CType(Send("POST", session & "/se/log", New With {.type = "browser"}), Object()).Cast(Of Dictionary(Of String, Object)) _
            .Where(Function(e) e("level") = "SEVERE" AndAlso e("source") = "javascript").Select(Function(e) CStr(e("message"))).ToArray()
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            Send("DELETE", session)
        Finally
            driver.Kill()
            driver.WaitForExit()
            Directory.Delete(profile, True)
        End Try
    End Sub
End Class
