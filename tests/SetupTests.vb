' Checks the set-up pages against the shared WebSuiteHost fixture. Each test first calls
' EnsureDataFile, which creates the data file once per fixture and then returns the cached
' message, so the three tests share one data file and can run in any order. Results are read from
' the pages a Browser reaches and from the settings file on disk.
Imports System.IO
Imports Xunit

''' <summary>Set-up (002): startup options, new and open data file, licence page.</summary>
<Collection("WebSuite")>
Public Class SetupTests
    Private ReadOnly host As WebSuiteHost

    Public Sub New(host As WebSuiteHost)
        Me.host = host
    End Sub

    <Fact>
    Public Sub FreshInstallCreatesDataFileAndStartsEvaluation()
        ' Holds the first creation's URL and message even when another test made the file, so the
        ' DBMode=NEW redirect is still visible here.
        Dim result = host.EnsureDataFile()
        Assert.Contains("default.aspx?DBMode=NEW", result, StringComparison.OrdinalIgnoreCase)
        Dim ini = File.ReadAllText(host.SettingsFile)
        Assert.Contains("BQAPPMODE=Exists", ini)
        Assert.Contains("InitialCatalog=" & host.DataFile, ini)
        Assert.Matches("DataMode=\S+", ini)
    End Sub

    <Fact>
    Public Sub OpenExistingDataFileRewritesSettings()
        host.EnsureDataFile()
        Dim b As New Browser()
        b.Get("Admin/frmStartupOptions.aspx?ReturnURL=" & WebSuiteHost.BaseUrl & "default.aspx&ReturnPath=" & Path.GetDirectoryName(host.SettingsFile) & "/../")
        ' Choice "0" is the open path; EnsureDataFile uses "1" for a new file.
        b.Post("cmdOK", "radCompanyFileOptions", "0", "DataProvider", "radSQL")
        b.Post("cmdOK", "txtSQLServerName", "localhost", "txtDatabaseName", host.DataFile, "txtSQLUserID", "sa", "txtSQLPassword", "sa", "chkSQLDB", "on")
        Assert.EndsWith("/default.aspx", b.Url, StringComparison.OrdinalIgnoreCase)
        Assert.Contains("InitialCatalog=" & host.DataFile, File.ReadAllText(host.SettingsFile))
    End Sub

    <Fact>
    Public Sub NewDataFileWithoutCompanyNameIsRefused()
        host.EnsureDataFile()
        Dim before = File.ReadAllText(host.SettingsFile)
        Dim b As New Browser()
        b.Get("Admin/frmStartupOptions.aspx?ReturnURL=" & WebSuiteHost.BaseUrl & "default.aspx&ReturnPath=" & Path.GetDirectoryName(host.SettingsFile) & "/../")
        b.Post("cmdOK", "radCompanyFileOptions", "1", "DataProvider", "radSQL")
        b.Post("cmdOK", "txtCompanyName", "", "txtSQLServerName", "localhost", "txtDatabaseName", "other", "txtSQLUserID", "sa", "txtSQLPassword", "sa", "chkSQLDB", "on")
        Assert.Contains("Company Name is required", b.Text("txtMessage"))
        ' The whole text is compared, so any rewrite of the settings fails the test.
        Assert.Equal(before, File.ReadAllText(host.SettingsFile))
    End Sub
End Class
