Public Class ExportServiceTests
    <Fact>
    Public Sub Placeholder()
        Dim ctx As String = Nothing
        UiThread.RunTask(Async Function()
                             Using f As New Form()
                                 f.Show()
                                 Await Task.Delay(50)
                                 ctx = SynchronizationContext.Current?.GetType().Name & "/" & f.Visible
                             End Using
                         End Function)
        Assert.Equal("WindowsFormsSynchronizationContext/True", ctx)
    End Sub
End Class
