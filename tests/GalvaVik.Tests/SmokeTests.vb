Public Class SmokeTests
    <Fact>
    Public Sub Runs()
        Assert.True(True)
    End Sub
End Class
