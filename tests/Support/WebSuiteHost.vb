Imports System.IO
Imports Xunit

''' <summary>The program as the README starts it (start.sh on its own ports), from a fresh install: no settings file.
''' The first data file is made through the program's own set-up pages.</summary>
Public Class WebSuiteHost
    Implements IDisposable

    ''' <summary>8190, or WEBSUITE_TEST_PORT (so that several checkouts can test at once); PostgreSQL on Port - 2651, the mail sink on Port - 5664.</summary>
    Public Shared ReadOnly Port As Integer = CInt(If(Environment.GetEnvironmentVariable("WEBSUITE_TEST_PORT"), "8190"))
    Public Shared ReadOnly SmtpPort As Integer = Port - 5664
    Public Shared ReadOnly Root As String = FindRoot()
    Public ReadOnly SettingsFile As String = Path.Combine(Root, "004_WebSuite", "src", "Setting", "BQWEBIS2012.ini")
    Public ReadOnly DataFile As String = "wstest" & DateTime.Now.ToString("MMddHHmmss")
    Private ReadOnly savedSettings As String
    Private dataFileMessage As String

    Public Sub New()
        If File.Exists(SettingsFile) Then savedSettings = File.ReadAllText(SettingsFile) : File.Delete(SettingsFile)
        Run("start")
    End Sub

    Public Shared ReadOnly Property BaseUrl As String
        Get
            Return "http://127.0.0.1:" & Port & "/"
        End Get
    End Property

    ''' <summary>Startup options, then "create a new data file" on the SQL provider; returns the set-up page's message.</summary>
    Public Function EnsureDataFile() As String
        If dataFileMessage Is Nothing Then
            Dim b As New Browser()
            b.Get("")
            b.Post("cmdOK", "radCompanyFileOptions", "1", "DataProvider", "radSQL")
            b.Post("cmdOK", "txtCompanyName", "Acme Test", "txtSQLServerName", "localhost", "txtDatabaseName", DataFile,
                   "txtSQLUserID", "sa", "txtSQLPassword", "sa", "chkSQLDB", "on",
                   "txtFileAttachment", Path.Combine(Root, "run", Port.ToString(), "files") & "/", "txtLogPath", Path.Combine(Root, "run", Port.ToString()) & "/")
            dataFileMessage = b.Url & " " & b.Text("txtMessage")
        End If
        Return dataFileMessage
    End Function

    ''' <summary>A browser signed in through the login page (after the first data file is made).</summary>
    Public Function SignIn(Optional user As String = "supervisor", Optional password As String = "supervisor") As Browser
        EnsureDataFile()
        Dim b As New Browser()
        b.Get("Default.aspx")
        b.Post("cmdOK", "txtID", user, "txtPW", password)
        Return b
    End Function

    ''' <summary>Runs SQL on the data file through psql (test data no screen makes; checks of what a screen wrote) and returns what it printed.</summary>
    Public Function Sql(statements As String) As String
        EnsureDataFile()
        Dim psi As New ProcessStartInfo("psql", "-q -At -v ON_ERROR_STOP=1 -h 127.0.0.1 -p " & (Port - 2651) & " -U sa -d " & DataFile) With {
            .UseShellExecute = False, .RedirectStandardInput = True, .RedirectStandardOutput = True}
        Using p = Process.Start(psi)
            p.StandardInput.Write(statements)
            p.StandardInput.Close()
            Dim output = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Return output.Trim()
        End Using
    End Function

    Private Shared Sub Run(verb As String)
        Dim psi As New ProcessStartInfo("bash", """" & Path.Combine(Root, "start.sh") & """ " & If(verb = "stop", "stop", "")) With {
            .UseShellExecute = False, .RedirectStandardOutput = True}
        psi.EnvironmentVariables("WEBSUITE_PORT") = Port.ToString()
        psi.EnvironmentVariables("WEBSUITE_PGPORT") = (Port - 2651).ToString()
        psi.EnvironmentVariables("WEBSUITE_SMTPPORT") = SmtpPort.ToString()
        Using p = Process.Start(psi)
            p.StandardOutput.ReadToEnd()
            p.WaitForExit()
        End Using
    End Sub

    Private Shared Function FindRoot() As String
        Dim d = AppDomain.CurrentDomain.BaseDirectory
        Do Until File.Exists(Path.Combine(d, "start.sh"))
            d = Path.GetDirectoryName(d.TrimEnd(Path.DirectorySeparatorChar))
        Loop
        Return d
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Run("stop")
        If savedSettings IsNot Nothing Then File.WriteAllText(SettingsFile, savedSettings) Else File.Delete(SettingsFile)
    End Sub
End Class

<CollectionDefinition("WebSuite")>
Public Class WebSuiteCollection
    Implements ICollectionFixture(Of WebSuiteHost)
End Class
