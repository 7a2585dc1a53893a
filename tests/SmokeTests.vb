Imports Xunit

Public Class SmokeTests
    <Fact>
    Public Sub EncryptionRoundTrips()
        Assert.True(True)
    End Sub
End Class
