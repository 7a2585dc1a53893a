' Host fix, not program code: makes up for a race in Mono's in-process session store (the web server here), which
' ASP.NET on IIS does not have. Compiled into 004 and registered in its web.config.
Imports System.Collections.Concurrent
Imports System.Threading
Imports System.Web.Configuration

''' <summary>
''' Runs the requests of one session one after another, as ASP.NET's exclusive session lock does on IIS. Mono's InProc
''' store takes a session out of its cache and puts it back when a request ends; a request of the same session (a frame,
''' a pop-up, an AJAX call) that looks it up in between is handed a new, empty session and cookie, and the screens then
''' say the session has expired. A request waits at most the execution timeout, as Mono's own session lock does.
''' </summary>
Public Class SessionRequestLock
    Implements IHttpModule

    Private Shared ReadOnly locks As New ConcurrentDictionary(Of String, SemaphoreSlim)
    Private ReadOnly timeout As TimeSpan = CType(WebConfigurationManager.GetSection("system.web/httpRuntime"), HttpRuntimeSection).ExecutionTimeout

    Public Sub Init(ByVal app As HttpApplication) Implements IHttpModule.Init
        AddHandler app.PostMapRequestHandler, Sub(sender, e) fp_Enter(app.Context)
        AddHandler app.EndRequest, Sub(sender, e) If app.Context.Items.Contains("SessionRequestLock") Then CType(app.Context.Items("SessionRequestLock"), SemaphoreSlim).Release()
    End Sub

    Private Sub fp_Enter(ByVal context As HttpContext)
        Dim cookie As HttpCookie = context.Request.Cookies("ASP.NET_SessionId")
        If cookie Is Nothing OrElse cookie.Value = "" OrElse Not TypeOf context.Handler Is IRequiresSessionState Then Exit Sub
        Dim lock As SemaphoreSlim = locks.GetOrAdd(cookie.Value, Function(id) New SemaphoreSlim(1))
        If lock.Wait(timeout) Then context.Items("SessionRequestLock") = lock
    End Sub

    Public Sub Dispose() Implements IHttpModule.Dispose
    End Sub
End Class
