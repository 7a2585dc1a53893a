' Host fix, not program code: IIS finds a requested file whatever the case of its URL, while Mono on Linux (the web
' server here) looks the path up as spelled: MONO_IOMAP no longer folds case since Mono 6. Compiled into 004 and
' registered in its web.config.
Imports System.IO

''' <summary>
''' Serves a URL that differs in case from its file, as IIS does: when the requested file or folder does not exist as
''' spelled, the request is rewritten to the one whose path matches without regard to case (the code opens e.g.
''' Filters/filterpageemployee.aspx, the file is Filters/FilterPageEmployee.aspx). Mono's BuildManager otherwise answers
''' 404 ("does not exist") until the folder's pages have been compiled under their own spelling.
''' </summary>
Public Class CaseInsensitivePaths
    Implements IHttpModule

    Public Sub Init(ByVal app As HttpApplication) Implements IHttpModule.Init
        AddHandler app.BeginRequest, Sub(sender, e) fp_Resolve(app.Context)
    End Sub

    Private Sub fp_Resolve(ByVal context As HttpContext)
        Dim request As HttpRequest = context.Request
        If File.Exists(request.PhysicalPath) OrElse Directory.Exists(request.PhysicalPath) Then Exit Sub
        Dim found As String = request.PhysicalApplicationPath
        For Each part As String In request.AppRelativeCurrentExecutionFilePath.Substring(2).Split("/"c)
            If Not Directory.Exists(found) Then Exit Sub
            found = Directory.GetFileSystemEntries(found).FirstOrDefault(Function(entry) String.Equals(Path.GetFileName(entry), part, StringComparison.OrdinalIgnoreCase))
            If found Is Nothing Then Exit Sub
        Next
        context.RewritePath("~/" & found.Substring(request.PhysicalApplicationPath.Length).TrimStart("/"c))
    End Sub

    Public Sub Dispose() Implements IHttpModule.Dispose
    End Sub
End Class
