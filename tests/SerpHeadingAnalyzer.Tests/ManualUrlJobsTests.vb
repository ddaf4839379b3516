Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors

''' <summary>Editing the pasted URL list, and analysing it (progress, failures, excluded domains, cancel).</summary>
Public Class ManualUrlJobsTests
    ''' <summary>
    ''' Drives the pasted-URL box through its tool bar and its own context menu on one open window,
    ''' so each step starts from the text the previous step left.
    ''' </summary>
    <Fact>
    Public Sub PastedList_PasteCleanClear_AndItsContextMenu()
        UiThread.RunTask(Async Function()
                             Using app = Await AppWindow.OpenAsync()
                                 Dim memo = app.Get(Of MemoEdit)("txtManualUrls")
                                 ' The editor hosts a single inner TextBox; selections and
                                 ' right-clicks go to it, since the context menu under test is
                                 ' that TextBox's ContextMenuStrip.
                                 Dim box = memo.Controls.OfType(Of TextBox)().Single()
                                 memo.Text = "https://a.example/1"
                                 ' A long list (more lines than the box shows) with duplicates and two invalid lines.
                                 Dim pasted = "メモ" & vbCrLf & "ftp://b.example/" & vbCrLf & "https://b.example/2" & String.Concat(Enumerable.Repeat(vbCrLf & "https://a.example/1/", 60))
                                 Clipboard.SetText(pasted)
                                 app.Click("bbiPasteUrls")
                                 ' Paste appends rather than replaces: the existing line, a CRLF,
                                 ' then the clipboard text unchanged; nothing is cleaned until the
                                 ' separate Clean command.
                                 Assert.Equal("https://a.example/1" & vbCrLf & pasted, memo.Text)

                                 ' Right-click opens the list's own menu; copy the selected part, then select all and copy.
                                 Dim menu = box.ContextMenuStrip
                                 box.Select(0, 19)
                                 AppWindow.MouseClick(box, MouseButtons.Right, New Point(5, 5))
                                 Assert.True(menu.Visible)
                                 app.Click("bbiCtxManualCopySel")
                                 Assert.Equal("https://a.example/1", Clipboard.GetText())
                                 AppWindow.MouseClick(box, MouseButtons.Right, New Point(5, 5))
                                 ' Select All and Copy are clicked from one opening of the menu;
                                 ' the copy must then return the whole memo text, duplicates
                                 ' included.
                                 app.Click("bbiCtxManualSelectAll")
                                 app.Click("bbiCtxManualCopySel")
                                 Assert.Equal(memo.Text, Clipboard.GetText())

                                 app.Click("bbiCleanUrls")
                                 Assert.Equal("https://a.example/1" & vbCrLf & "https://b.example/2", memo.Text)
                                 ' The footer counts 2 valid URLs and 2 excluded lines; the 60
                                 ' removed duplicates are not counted as excluded.
                                 Assert.Equal("URLリストを整理しました（有効 2件 / 除外 2行）。", app.Footer)
                                 app.Click("bbiClearUrls")
                                 Assert.Equal("", memo.Text)
                                 ' Once the memo is empty, the Clean item is disabled.
                                 Assert.False(app.Get(Of BarItem)("bbiCleanUrls").Enabled)
                             End Using
                         End Function)
    End Sub

    ''' <summary>
    ''' Runs a pasted list in which one URL is excluded and one page is held back by a gate, then
    ''' checks the mid-run progress, the final counts and every result tab.
    ''' </summary>
    <Fact>
    Public Sub AnalysePastedList_FillsEveryTab_ShowsProgressAndFailures_SkipsExcludedDomains()
        UiThread.RunTask(Async Function()
                             ' The slow server's handler awaits this task, so its page is sent
                             ' only after the test calls SetResult.
                             Dim release As New TaskCompletionSource(Of Boolean)()
                             Using site = TestSite.Start(), slow = New LocalHttpServer(Async Function(c)
                                                                                            Await release.Task
                                                                                            LocalHttpServer.ReplyHtml(c, "<title>遅いページ</title><h2>コーヒー豆</h2>")
                                                                                        End Function),
                                   app = Await AppWindow.OpenAsync(WithSettings(New UserAppSettings With {.ExcludedDomains = New List(Of String) From {"localhost"}}))
                                 ' Index 1 is the source tab whose Run item analyses the pasted
                                 ' URL box.
                                 app.Get(Of DevExpress.XtraTab.XtraTabControl)("tabSource").SelectedTabPageIndex = 1
                                 ' An empty list cannot be analysed; a list of excluded domains only says so.
                                 Assert.False(app.Get(Of BarItem)("bbiRunActiveAnalysis").Enabled)
                                 Assert.False(app.Get(Of BarItem)("bbiAnalyzeManualUrls").Enabled)
                                 app.Get(Of MemoEdit)("txtManualUrls").Text = $"http://localhost:{site.Port}/c"
                                 ' The only URL uses the excluded host localhost, so no fetch
                                 ' starts and a message box reports zero targets;
                                 ' ClickAndAnswerAsync closes it and returns its text.
                                 Assert.StartsWith("解析対象が0件です" & vbLf & "入力されたすべてのURLが", Await app.ClickAndAnswerAsync("bbiRunActiveAnalysis", AddressOf AppWindow.CloseMessageBox))

                                 ' Five lines, with the second excluded by its localhost host; the
                                 ' four that remain keep this order as ranks 1 to 4.
                                 app.Get(Of MemoEdit)("txtManualUrls").Text = String.Join(vbCrLf, site.Url("/a"), $"http://localhost:{site.Port}/c", site.Url("/b"), site.Url("/gone"), slow.Url("/s"))
                                 app.Click("bbiRunActiveAnalysis")
                                 ' Three of the four pages left after the excluded domain answer at once; the fourth waits.
                                 Await AppWindow.WaitUntilAsync(Function() app.Footer.StartsWith("3 / 4 サイトを解析しました"))
                                 Dim progress = app.Get(Of BarEditItem)("beiStatusProgress")
                                 Assert.Equal(BarItemVisibility.Always, progress.Visibility)
                                 ' Three of four done shows as 75 percent, and the bar stays
                                 ' visible while the fourth page waits.
                                 Assert.Equal(75, CInt(progress.EditValue))
                                 ' Opening the gate lets the last page finish; the final footer
                                 ' counts 3 successes and 1 failure (the 404), and the bar is
                                 ' hidden afterwards.
                                 release.SetResult(True)
                                 Await AppWindow.WaitUntilAsync(Function() app.Footer.StartsWith("解析完了：成功 3件 / 失敗 1件"))
                                 Assert.Equal(BarItemVisibility.Never, progress.Visibility)

                                 Dim rows = Cells(app, "gridComparison", "状態", "URL")
                                 ' Rows follow target order, not completion order, and a failure
                                 ' stays in the grid with its status text, here HTTP 404 for
                                 ' /gone.
                                 Assert.Equal({"成功|" & site.Url("/a"), "成功|" & site.Url("/b"), "HTTP 404|" & site.Url("/gone"), "成功|" & slow.Url("/s")}, rows)
                                 Dim tree = app.Inner(Of TreeView)("treeHeadings")
                                 ' Nodes are named by rank; the failed third target keeps its node
                                 ' but has no heading children.
                                 Assert.Equal({"1位", "2位", "3位", "4位"}, tree.Nodes.Cast(Of TreeNode).Select(Function(n) n.Text))
                                 Assert.Contains(tree.Nodes(0).Nodes.Cast(Of TreeNode), Function(n) n.Text = "H1")
                                 Assert.Equal(0, tree.Nodes(2).Nodes.Count)
                                 ' Site counts are taken over the 3 successful pages only, so the
                                 ' first keyword row found on all of them reads 3 / 3.
                                 Assert.Equal("コーヒー|3 / 3 サイト", Cells(app, "gridWordFreq", "頻出キーワード（共起語候補）", "出現サイト数")(0))
                                 ' The outline draft is rebuilt from this run and states the
                                 ' successes over all 4 targets.
                                 Assert.Contains("**解析成功サイト数**：3 / 4 サイト", app.Get(Of MemoEdit)("txtOutlineDraft").Text)
                             End Using
                         End Function)
    End Sub

    <Fact>
    Public Sub Cancel_StopsASlowRun_KeepsTheEarlierResults_AndNoLateProgressOverwritesTheFooter()
        UiThread.RunTask(Async Function()
                             ' A large page (slow to parse) and four pages that answer only after 20 s, one more than the four fetched at once.
                             Dim bigSent As New TaskCompletionSource(Of Boolean)()
                             ' 40,000 repetitions make the page large enough that its parse is
                             ' still running when Cancel is clicked.
                             Dim big = "<title>長いページ</title>" & String.Concat(Enumerable.Repeat("<h2>豆</h2><p>お湯の<b>温度</b>。</p>", 40000))
                             Using site = TestSite.Start(), slow = New LocalHttpServer(Async Function(c)
                                                                                            ' Every path except /big sleeps 20 s, so the
                                                                                            ' cancelled footer can only appear in time if
                                                                                            ' pending fetches are abandoned rather than awaited.
                                                                                            If c.Request.Url.AbsolutePath <> "/big" Then Await Task.Delay(20000)
                                                                                            LocalHttpServer.ReplyHtml(c, big)
                                                                                            bigSent.TrySetResult(True)
                                                                                        End Function),
                                   app = Await AppWindow.OpenAsync()
                                 ' A finished earlier run fills the grid with /a and /b; the
                                 ' cancelled run must leave these results in place.
                                 Await app.AnalyzePastedAsync(site.Url("/a"), site.Url("/b"))
                                 app.Get(Of MemoEdit)("txtManualUrls").Text = String.Join(vbCrLf, {"/big", "/1", "/2", "/3", "/4"}.Select(AddressOf slow.Url))
                                 app.Click("bbiAnalyzeManualUrls")
                                 ' bigSent is set once the large page has been sent; the extra 100
                                 ' ms lets its parse start before the cancel.
                                 Await bigSent.Task
                                 Await Task.Delay(100)
                                 app.Click("bbiCancelAnalysis")
                                 Await AppWindow.WaitUntilAsync(Function() app.Footer = "解析をキャンセルしました。", 10)
                                 Assert.Equal({"成功|" & site.Url("/a"), "成功|" & site.Url("/b")}, Cells(app, "gridComparison", "状態", "URL"))
                                 ' After the cancel, Cancel is disabled and the Analyse item is
                                 ' enabled again for a new run.
                                 Assert.False(app.Get(Of BarItem)("bbiCancelAnalysis").Enabled)
                                 Assert.True(app.Get(Of BarItem)("bbiAnalyzeManualUrls").Enabled)
                                 ' The large page's parse ends after the cancel; its report must not replace the final status.
                                 Await Task.Delay(1500)
                                 Assert.Equal("解析をキャンセルしました。", app.Footer)
                             End Using
                         End Function)
    End Sub

    ''' <summary>A temporary LOCALAPPDATA holding the given settings.</summary>
    Private Shared Function WithSettings(settings As UserAppSettings) As String
        Dim dir = AppWindow.NewTempFolder()
        ' Sets the variable for the whole test process, so the settings saved next land in the
        ' fresh folder, which is then passed to AppWindow.OpenAsync.
        Environment.SetEnvironmentVariable("LOCALAPPDATA", dir)
        ' Fails the test at once if the settings file could not be written.
        Assert.True(UserSettingsService.TrySave(settings, Nothing))
        Return dir
    End Function

    ''' <summary>The texts of the given columns of a grid as the user sees them, one "a|b" string per row.</summary>
    Private Shared Function Cells(app As AppWindow, gridName As String, ParamArray headers As String()) As String()
        Dim grid = app.Inner(Of DataGridView)(gridName)
        ' Maps each header to its column index by header text; Single throws, and so fails the
        ' test, if a header is missing or appears twice.
        Dim columns = headers.Select(Function(h) grid.Columns.Cast(Of DataGridViewColumn).Single(Function(c) c.HeaderText = h).Index).ToList()
        ' FormattedValue is the text the grid displays, giving rows such as "成功|url" in the grid's
        ' row order.
        Return grid.Rows.Cast(Of DataGridViewRow).Select(Function(r) String.Join("|", columns.Select(Function(i) CStr(r.Cells(i).FormattedValue)))).ToArray()
    End Function
End Class
