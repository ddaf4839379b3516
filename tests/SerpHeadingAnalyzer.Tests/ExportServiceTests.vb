Public Class ExportServiceTests
    <Fact>
    Public Sub Placeholder()
        Assert.True(True)
    End Sub
End Class
