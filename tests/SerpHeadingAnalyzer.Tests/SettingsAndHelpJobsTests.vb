Imports System.Reflection
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Grid

''' <summary>The settings dialog from the main window; the about dialog and the help links.</summary>
Public Class SettingsAndHelpJobsTests
    ''' <summary>
    ''' Reaches the protected instance members of Control (OnMouseMove and WndProc), which the tests
    ''' call through reflection to feed input without a real pointer or keyboard.
    ''' </summary>
    Private Const Members As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic

    ''' <summary>
    ''' Reads rows from the named GridView by row index until GetRow returns Nothing, looking at no
    ''' more than 100 rows. Cast throws if a row is not of type T.
    ''' </summary>
    Private Shared Function Rows(Of T)(app As AppWindow, view As String) As List(Of T)
        Dim v = app.Get(Of GridView)(view)
        Return Enumerable.Range(0, 100).Select(Function(i) v.GetRow(i)).TakeWhile(Function(r) r IsNot Nothing).Cast(Of T)().ToList()
    End Function

    Private Shared Function Words(app As AppWindow) As List(Of String)
        Return Rows(Of WordFrequencyItem)(app, "viewWordFreq").Select(Function(w) w.Word).ToList()
    End Function

    ''' <summary>Moves the mouse along a link label until the hand cursor shows, then clicks there.</summary>
    Private Shared Sub ClickLink(label As Control)
        ' Calling OnMouseMove through reflection lets the label set its cursor for a point without
        ' any real pointer movement. The scan runs at half the height, every 2 pixels, and Return
        ' ends it after the single click.
        Dim move = GetType(Control).GetMethod("OnMouseMove", Members)
        For x = 0 To label.Width Step 2
            Dim at As New Point(x, label.Height \ 2)
            move.Invoke(label, {New MouseEventArgs(MouseButtons.None, 0, at.X, at.Y, 0)})
            If label.Cursor.Equals(Cursors.Hand) Then AppWindow.MouseClick(label, MouseButtons.Left, at) : Return
        Next
        Assert.Fail(label.Name & " shows no link.")
    End Sub

    <Fact>
    Public Sub Settings_OkSavesAndAppliesToScreenAndNextRun_CancelChangesNothing()
        ' Arrival time of each request to the slow server, filled in from its handler threads.
        Dim starts As New Concurrent.ConcurrentQueue(Of DateTime)()
        ' active counts requests in progress through Interlocked, and peak keeps the largest count
        ' seen.
        Dim active = 0, peak = 0
        UiThread.RunTask(Async Function()
                             Using site = TestSite.Start(), app = Await AppWindow.OpenAsync(),
                                   slow As New LocalHttpServer(Async Function(c)
                                                                   starts.Enqueue(DateTime.UtcNow)
                                                                   peak = Math.Max(peak, Interlocked.Increment(active))
                                                                   Await Task.Delay(300)
                                                                   Interlocked.Decrement(active)
                                                                   LocalHttpServer.ReplyHtml(c, "<html><head><title>t</title></head><body><h1>見出し</h1></body></html>")
                                                               End Function)
                                 ' Four pasted URLs, each getting a row in the comparison grid;
                                 ' the localhost port 1 address is the row the domain exclusion
                                 ' removes later.
                                 Await app.AnalyzePastedAsync(site.Url("/a"), site.Url("/b"), site.Url("/c"), "http://localhost:1/x")
                                 Assert.Equal(4, Rows(Of SerpPageResult)(app, "viewComparison").Count)
                                 ' The word must be present before the settings change so that its
                                 ' absence afterwards proves the exclusion.
                                 Assert.Contains("ドリップ", Words(app))

                                 ' ClickAndAnswerAsync clicks the bar item, runs the function on
                                 ' the window it opens and returns what the function returns, here
                                 ' the dialog's caption.
                                 Assert.Equal("詳細設定", Await app.ClickAndAnswerAsync("bbiSettings", Function(dlg)
                                                                                                       ' Index 0 of the top-count box is the top-5 choice,
                                                                                                       ' as the footer and caption below show.
                                                                                                       AppWindow.Member(Of ComboBoxEdit)(dlg, "cboTopCount").SelectedIndex = 0
                                                                                                       AppWindow.Member(Of SpinEdit)(dlg, "spnTimeoutSec").EditValue = 20
                                                                                                       AppWindow.Member(Of SpinEdit)(dlg, "spnMaxConcurrency").EditValue = 1
                                                                                                       AppWindow.Member(Of SpinEdit)(dlg, "spnRequestIntervalMs").EditValue = 400
                                                                                                       AppWindow.Member(Of MemoEdit)(dlg, "txtExcludedDomains").Text = "localhost"
                                                                                                       AppWindow.Member(Of MemoEdit)(dlg, "txtExcludedWords").Text = "ドリップ"
                                                                                                       AppWindow.Member(Of SimpleButton)(dlg, "btnOk").PerformClick()
                                                                                                       Return dlg.Text
                                                                                                   End Function))

                                 ' Applied at once: the caption, the excluded domain's row and the excluded word are gone.
                                 Assert.Equal("詳細設定を保存しました（上限：上位5件／最大待ち時間：20秒／同時読み込み：1件）。", app.Footer)
                                 Assert.Equal("表示中の上位5サイトを一括解析", app.Get(Of BarItem)("bbiAnalyzeSerp").Caption)
                                 Assert.Equal(3, Rows(Of SerpPageResult)(app, "viewComparison").Count)
                                 Assert.DoesNotContain("ドリップ", Words(app))
                                 Assert.Contains("コーヒー", Words(app))
                                 ' Load with Nothing reads the settings file the program itself
                                 ' uses, so these values come from what OK wrote to disk.
                                 Dim saved = UserSettingsService.Load(Nothing)
                                 Assert.Equal({0, 20, 1, 400}, {saved.LastTopCountIndex, saved.RequestTimeoutSeconds, saved.MaxConcurrency, saved.RequestIntervalMs})
                                 Assert.Equal({"localhost"}, saved.ExcludedDomains)
                                 Assert.Equal({"ドリップ"}, saved.CustomExcludedWords)

                                 ' キャンセル leaves the file and the screen as they were.
                                 Dim before = File.ReadAllText(app.SettingsFile)
                                 Await app.ClickAndAnswerAsync("bbiSettings", Function(dlg)
                                                                                  AppWindow.Member(Of ComboBoxEdit)(dlg, "cboTopCount").SelectedIndex = 1
                                                                                  AppWindow.Member(Of MemoEdit)(dlg, "txtExcludedDomains").Text = ""
                                                                                  AppWindow.Member(Of MemoEdit)(dlg, "txtExcludedWords").Text = ""
                                                                                  AppWindow.Member(Of SimpleButton)(dlg, "btnCancel").PerformClick()
                                                                                  Return ""
                                                                              End Function)
                                 Assert.Equal(before, File.ReadAllText(app.SettingsFile))
                                 Assert.Equal("表示中の上位5サイトを一括解析", app.Get(Of BarItem)("bbiAnalyzeSerp").Caption)
                                 Assert.Equal(3, Rows(Of SerpPageResult)(app, "viewComparison").Count)
                                 Assert.DoesNotContain("ドリップ", Words(app))

                                 ' The next run fetches one page at a time, 400 ms apart.
                                 Await app.AnalyzePastedAsync(slow.Url("/1"), slow.Url("/2"), slow.Url("/3"))
                                 Dim t = starts.ToArray()
                                 Assert.Equal(3, t.Length)
                                 ' A peak of 1 means no two requests to the slow server ever
                                 ' overlapped.
                                 Assert.Equal(1, peak)
                                 ' Each start must come 650 ms to 5 s after the previous one. 650
                                 ' is just under the 300 ms reply plus the 400 ms interval, so the
                                 ' next fetch has to wait for the previous reply and then for the
                                 ' interval.
                                 Assert.All({1, 2}, Sub(i) Assert.InRange((t(i) - t(i - 1)).TotalMilliseconds, 650, 5000))
                             End Using
                         End Function)
    End Sub

    <Fact>
    Public Sub Settings_ANumberTypedOverTheSelectedText_IsTheOneSavedOnOk()
        ' WndProc is called through reflection so the text box handles the key messages as if they
        ' came from the keyboard.
        Dim wndProc = GetType(Control).GetMethod("WndProc", Members)
        UiThread.RunTask(Async Function()
                             Using app = Await AppWindow.OpenAsync()
                                 Await app.ClickAndAnswerAsync("bbiSettings", Function(dlg)
                                                                                  ' Ctrl+A, then 2 typed as the keyboard sends it: key down, character, key up.
                                                                                  Dim box = AppWindow.FindControl(Of TextBox)(AppWindow.Member(Of SpinEdit)(dlg, "spnMaxConcurrency"), Function(t) True)
                                                                                  box.Focus()
                                                                                  box.SelectAll()
                                                                                  ' WM_KEYDOWN, WM_CHAR and WM_KEYUP, each carrying
                                                                                  ' the code of the character 2, which is also the
                                                                                  ' virtual-key code of the 2 key.
                                                                                  For Each msg In {&H100, &H102, &H101}
                                                                                      wndProc.Invoke(box, {Message.Create(box.Handle, msg, New IntPtr(AscW("2"c)), IntPtr.Zero)})
                                                                                  Next
                                                                                  ' The typed character has replaced the whole
                                                                                  ' selection rather than being added to the old
                                                                                  ' value.
                                                                                  Assert.Equal("2", box.Text)
                                                                                  AppWindow.Member(Of SimpleButton)(dlg, "btnOk").PerformClick()
                                                                                  Return ""
                                                                              End Function)
                                 ' The saved value is the typed 2, so OK took the edit box's new
                                 ' text and not the value from before the typing.
                                 Assert.Equal(2, UserSettingsService.Load(Nothing).MaxConcurrency)
                             End Using
                         End Function)
    End Sub

    <Fact>
    Public Sub HelpAndAboutLinks_HandTheUrlToTheOpener_OrShowTheProgramsMessageWithoutOne()
        UiThread.RunTask(Async Function()
                             Using app = Await AppWindow.OpenAsync()
                                 Dim about As Task(Of String) = Nothing
                                 ' UrlsOpenedBy runs the action and collects the URLs handed to
                                 ' the opener; 6 is the count passed for the four menu items plus
                                 ' the two about-dialog links.
                                 Dim opened = AppWindow.UrlsOpenedBy(Sub()
                                                                         For Each item In {"bbiOpenManual", "bbiCheckLatestVersion", "bbiOpenOfficialSite", "bbiCreditLink"}
                                                                             app.Click(item)
                                                                         Next
                                                                         ' The handler for the about window is set up before
                                                                         ' bbiAbout is clicked, so it is waiting when the
                                                                         ' window opens; it clicks both links and then closes
                                                                         ' the window.
                                                                         about = AppWindow.AnswerNextWindow(Function(f)
                                                                                                                ClickLink(AppWindow.Member(Of Control)(f, "hlLatestVersion"))
                                                                                                                ClickLink(AppWindow.Member(Of Control)(f, "hlOfficialSite"))
                                                                                                                AppWindow.Member(Of SimpleButton)(f, "btnClose").PerformClick()
                                                                                                                Return f.Text
                                                                                                            End Function)
                                                                         app.Click("bbiAbout")
                                                                     End Sub, 6)
                                 ' Awaiting the about task makes sure its link clicks have
                                 ' happened before the collected URLs are compared.
                                 Await about
                                 Dim expected = {"https://tools-vendor.example/help/serp-heading-analyzer.html", "https://tools-vendor.example/freesoft/",
                                                 "https://tools-vendor.example/", "https://tools-vendor.example/",
                                                 "https://weldalia-web.example/freesoft/", "https://weldalia-web.example/"}
                                 ' Both lists are sorted, so the order of opening does not matter,
                                 ' but each URL must occur exactly as often as expected; one root
                                 ' URL occurs twice.
                                 Assert.Equal(expected.OrderBy(Function(u) u), opened.OrderBy(Function(u) u))

                                 ' Without an opener on PATH the program says so in its own message.
                                 Dim box = AppWindow.AnswerNextWindow(AddressOf AppWindow.CloseMessageBox)
                                 AppWindow.UrlsOpenedBy(Sub() app.Click("bbiOpenManual"), 0)
                                 ' The text starts with the error title followed by vbLf. The
                                 ' message's two lines are joined by vbCrLf and end with the URL
                                 ' that could not be opened.
                                 Assert.Equal("ブラウザ起動エラー" & vbLf & "既定のWebブラウザを開けませんでした。" & vbCrLf &
                                              "URL：https://tools-vendor.example/help/serp-heading-analyzer.html", Await box)
                             End Using
                         End Function)
    End Sub
End Class
