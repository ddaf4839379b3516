''' <summary>The program starts, and closing it saves the window's state for the next start.</summary>
Public Class ProgramStartTests
    <Fact>
    Public Sub MainWindow_StartsWithItsBrowser_AndClosingSavesItsState()
        UiThread.RunTask(Async Function()
                             Using app = Await AppWindow.OpenAsync()
                                 ' Once OpenAsync returns, the footer shows the ready status and
                                 ' the form is visible.
                                 Assert.StartsWith("準備完了", app.Footer)
                                 Assert.True(app.Form.Visible)
                                 app.Form.Bounds = New Rectangle(40, 30, 1100, 780)
                                 app.Get(Of DevExpress.XtraTab.XtraTabControl)("tabSource").SelectedTabPageIndex = 1
                                 ' Closing the form writes the bounds, the source tab index and
                                 ' the splitter ratio to the settings file that Load reads back
                                 ' below.
                                 app.Form.Close()

                                 Assert.NotNull(app.SettingsFile)
                                 Dim saved = UserSettingsService.Load(Nothing)
                                 Assert.True(saved.HasWindowBounds)
                                 Assert.Equal(New Rectangle(40, 30, 1100, 780), New Rectangle(saved.WindowX, saved.WindowY, saved.WindowWidth, saved.WindowHeight))
                                 Assert.Equal(1, saved.LastSourceTabIndex)
                                 ' The splitter ratio is only required to lie between 0.25 and
                                 ' 0.7.
                                 Assert.InRange(saved.SplitterRatio, 0.25, 0.7)
                             End Using
                         End Function)
    End Sub
End Class
