Imports System.Reflection
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports Microsoft.Web.WebView2.Core
Imports Microsoft.Web.WebView2.WinForms

''' <summary>
''' The Google tab, run against the search stand-in (stubs/SearchStandIn, started on free ports),
''' with the browser sent to it by WEBVIEW2_ADDITIONAL_BROWSER_ARGUMENTS as a user starts the program.
''' </summary>
Public Class GoogleTabJobsTests
    ''' <summary>
    ''' The WebView2 runtime reads this variable when its browser starts. OpenAppAsync sets it only
    ''' while opening a window, so the mapping reaches that window's browser alone.
    ''' </summary>
    Private Const BrowserArgs = "WEBVIEW2_ADDITIONAL_BROWSER_ARGUMENTS"

    ''' <summary>The stand-in's process; Dispose (or Kill) ends it.</summary>
    Private NotInheritable Class StandIn
        Implements IDisposable
        Public Process As Process
        Public HttpsPort, HttpPort As Integer

        Public Shared Async Function StartAsync() As Task(Of StandIn)
            Dim s As New StandIn With {.HttpsPort = LocalHttpServer.FreePort(), .HttpPort = LocalHttpServer.FreePort()}
            s.Process = Process.Start(New ProcessStartInfo("mono",
                $"""{Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SearchStandIn.exe")}"" {s.HttpsPort} {s.HttpPort}") With {
                .UseShellExecute = False, .RedirectStandardOutput = True})
            ' Reads the first output line on a worker thread so the UI thread stays free. Tests go
            ' on only once the process reports "ready". If the process exits silently, ReadLine
            ' gives Nothing and the assertion fails.
            Assert.StartsWith("ready", Await Task.Run(Function() s.Process.StandardOutput.ReadLine()))
            Return s
        End Function

        ''' <summary>Opens the main window with its browser mapping www.google.co.jp to this stand-in.</summary>
        Public Async Function OpenAppAsync() As Task(Of AppWindow)
            Dim old = Environment.GetEnvironmentVariable(BrowserArgs)
            ' host-resolver-rules sends the Google host to the local HTTPS port, and
            ' ignore-certificate-errors lets the browser accept whatever certificate it presents.
            Environment.SetEnvironmentVariable(BrowserArgs, $"--host-resolver-rules=MAP www.google.co.jp 127.0.0.1:{HttpsPort} --ignore-certificate-errors")
            Try
                Return Await AppWindow.OpenAsync()
            Finally
                ' Restoring the old value, where Nothing deletes the variable, keeps windows
                ' opened later from inheriting the mapping.
                Environment.SetEnvironmentVariable(BrowserArgs, old)
            End Try
        End Function

        Public Sub Kill()
            ' Tests call Kill mid-run and Dispose calls it again, so an already-exited process is
            ' tolerated. WaitForExit makes the stop finish before the next step.
            If Not Process.HasExited Then Process.Kill()
            Process.WaitForExit()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Kill()
            Process.Dispose()
        End Sub
    End Class

    Private Shared Function Browser(app As AppWindow) As CoreWebView2
        ' CoreWebView2 is available only after the window's browser has initialised, which
        ' AppWindow.OpenAsync is awaited for.
        Return app.Get(Of WebView2)("_webView").CoreWebView2
    End Function

    ''' <summary>Does the user's action and waits until the browser's navigation has completed; gives the page's title.</summary>
    Private Shared Async Function NavigateAsync(app As AppWindow, action As Action) As Task(Of String)
        ' TrySetResult tolerates several completions, such as a redirect followed by the final
        ' page.
        Dim done As New TaskCompletionSource(Of Boolean)()
        ' The window's first page, about:blank, may complete after the window is open: only a later page counts.
        Dim handler As EventHandler(Of CoreWebView2NavigationCompletedEventArgs) =
            Sub(s, e) If Browser(app).Source <> "about:blank" Then done.TrySetResult(True)
        ' The handler is attached before the action so a fast navigation cannot finish unseen.
        ' Finally removes it so handlers do not pile up across calls.
        AddHandler Browser(app).NavigationCompleted, handler
        Try
            action()
            ' If the delay wins, no navigation completed within 30 seconds, and the test fails
            ' instead of hanging.
            Assert.Same(done.Task, Await Task.WhenAny(done.Task, Task.Delay(30000)))
        Finally
            RemoveHandler Browser(app).NavigationCompleted, handler
        End Try
        ' ExecuteScriptAsync returns JSON, so the title string arrives in double quotes, which
        ' Trim strips from the ends.
        Return (Await Browser(app).ExecuteScriptAsync("document.title")).Trim(""""c)
    End Function

    Private Shared Function UrlBarQuery(app As AppWindow) As String
        ' The URL bar follows the browser's address, and ExtractSearchQuery reads the search words
        ' back out of it.
        Dim url = CStr(app.Get(Of BarEditItem)("beiBrowserUrl").EditValue)
        Assert.StartsWith("https://www.google.co.jp/search?", url)
        Return SerpUrlExtractorScript.ExtractSearchQuery(url)
    End Function

    <Fact>
    Public Sub GoogleSearch_FromEnterButtonAndMenu_ShowsResults_WithUrlBarHistoryAndLoadFailure()
        UiThread.RunTask(Async Function()
                             Using site = Await StandIn.StartAsync(), app = Await site.OpenAppAsync()
                                 Dim keyword = app.Get(Of TextEdit)("txtKeyword")
                                 Dim button = app.Get(Of SimpleButton)("btnGoogleSearch")
                                 ' With an empty keyword, both search commands start disabled.
                                 Assert.False(button.Enabled)
                                 Assert.False(app.Get(Of BarItem)("bbiGoogleSearch").Enabled)

                                 keyword.Text = "コーヒー 淹れ方"
                                 Dim box = keyword.Controls.OfType(Of TextBox)().Single()
                                 ' Enter is delivered by invoking the protected Control.OnKeyDown
                                 ' through reflection on the TextEdit's inner TextBox, which
                                 ' raises its KeyDown handlers.
                                 Dim enter = GetType(Control).GetMethod("OnKeyDown", BindingFlags.Instance Or BindingFlags.NonPublic)
                                 Assert.Equal("コーヒー 淹れ方 - Google 検索", Await NavigateAsync(app, Sub() enter.Invoke(box, {New KeyEventArgs(Keys.Enter)})))
                                 Assert.Equal("コーヒー 淹れ方", UrlBarQuery(app))

                                 keyword.Text = "フレンチプレス"
                                 Assert.Equal("フレンチプレス - Google 検索", Await NavigateAsync(app, AddressOf button.PerformClick))
                                 keyword.Text = "紅茶"
                                 ' Enter, the button and the ribbon item are the three ways to
                                 ' start a search, each checked by the page title.
                                 Assert.Equal("紅茶 - Google 検索", Await NavigateAsync(app, Sub() app.Click("bbiGoogleSearch")))
                                 Assert.Equal("紅茶", UrlBarQuery(app))

                                 ' Back and Forward step through the three searches, and the URL
                                 ' bar must follow each one.
                                 Assert.Equal("フレンチプレス - Google 検索", Await NavigateAsync(app, Sub() app.Click("bbiBrowserBack")))
                                 Assert.Equal("フレンチプレス", UrlBarQuery(app))
                                 Assert.Equal("紅茶 - Google 検索", Await NavigateAsync(app, Sub() app.Click("bbiBrowserForward")))
                                 Assert.Equal("紅茶", UrlBarQuery(app))
                                 ' The marker vanishes after Reload only if a new document was
                                 ' loaded. typeof then yields the JSON string "undefined".
                                 Await Browser(app).ExecuteScriptAsync("window.seen = 1")
                                 Assert.Equal("紅茶 - Google 検索", Await NavigateAsync(app, Sub() app.Click("bbiBrowserReload")))
                                 Assert.Equal("""undefined""", Await Browser(app).ExecuteScriptAsync("typeof window.seen"))

                                 ' With the server gone, the next search fails to load, and the
                                 ' footer must report the failure.
                                 site.Kill()
                                 Await NavigateAsync(app, AddressOf button.PerformClick)
                                 Assert.StartsWith("ページの読み込みに失敗しました（オフラインまたは接続エラー）", app.Footer)
                                 ' A whitespace-only keyword counts as empty and disables the
                                 ' button again.
                                 keyword.Text = " "
                                 Assert.False(button.Enabled)
                             End Using
                         End Function)
    End Sub

    <Fact>
    Public Sub PreviewExtractedUrls_ListsOrganicResultsWithTitles_AndCountsExcludedDomains()
        UiThread.RunTask(Async Function()
                             Using site = Await StandIn.StartAsync(), app = Await site.OpenAppAsync()
                                 app.Get(Of TextEdit)("txtKeyword").Text = "コーヒー 淹れ方"
                                 Await NavigateAsync(app, AddressOf app.Get(Of SimpleButton)("btnGoogleSearch").PerformClick)

                                 ' ClickAndAnswerAsync clicks the item, closes the message box it
                                 ' opens, and gives back the box's text for the assertions.
                                 Dim message = Await app.ClickAndAnswerAsync("bbiPreviewExtractedUrls", AddressOf AppWindow.CloseMessageBox)
                                 ' The listed result links point at the same process's plain HTTP
                                 ' port.
                                 Dim root = $"http://127.0.0.1:{site.HttpPort}/"
                                 ' Six organic results are expected, and the ad must be excluded,
                                 ' so text from the ad's store name never appears.
                                 Assert.StartsWith("抽出URL確認（自然検索のみ）" & vbLf & "広告を除外して 6 件の自然検索URLを検出しました：", message)
                                 Assert.Contains($"1. ハンドドリップコーヒーの淹れ方｜初心者向け基本ガイド{Environment.NewLine}   {root}hand-drip-basics.html", message)
                                 ' The second result is linked through /url?q= on the page.
                                 Assert.Contains($"2. 自宅で作るアイスコーヒーの淹れ方｜急冷式と水出し{Environment.NewLine}   {root}iced-coffee.html", message)
                                 Assert.Contains($"6. コーヒー豆の保存方法｜鮮度を保つ容器と冷凍のコツ{Environment.NewLine}   {root}bean-storage.html", message)
                                 Assert.DoesNotContain("/url?", message)
                                 Assert.DoesNotContain("専門ストア", message)
                                 ' With no domains excluded yet, the exclusion note is absent.
                                 Assert.DoesNotContain("除外ドメイン", message)

                                 ' The sites' host goes in the settings' excluded domains, as a user types it there.
                                 Await app.ClickAndAnswerAsync("bbiSettings",
                                     Function(f)
                                         AppWindow.Member(Of MemoEdit)(f, "txtExcludedDomains").Text = "127.0.0.1"
                                         AppWindow.Member(Of SimpleButton)(f, "btnOk").PerformClick()
                                         Return ""
                                     End Function)
                                 ' The toolbar's preview item opens the same report, now with zero
                                 ' URLs and a note counting the six excluded.
                                 message = Await app.ClickAndAnswerAsync("bbiBarPreviewUrls", AddressOf AppWindow.CloseMessageBox)
                                 Assert.Contains("広告を除外して 0 件の自然検索URLを検出しました：" & Environment.NewLine & "（※詳細設定の除外ドメインにより 6 件を除外しています）", message)
                                 Assert.DoesNotContain(root, message)
                             End Using
                         End Function)
    End Sub

    <Fact>
    Public Sub AnalyzeSerp_TakesKeywordFromResultsPage_FillsAllResultTabs_AndRefusesOtherPages()
        UiThread.RunTask(Async Function()
                             Using site = Await StandIn.StartAsync(), app = Await site.OpenAppAsync()
                                 Dim keyword = app.Get(Of TextEdit)("txtKeyword")
                                 keyword.Text = "コーヒー 淹れ方"
                                 Await NavigateAsync(app, AddressOf app.Get(Of SimpleButton)("btnGoogleSearch").PerformClick)
                                 ' The box no longer holds the searched words: the page's q is the keyword.
                                 keyword.Text = "別の言葉"

                                 app.Click("bbiAnalyzeSerp")
                                 ' Analysis fetches all six result pages; the footer's completion
                                 ' text marks the end of the run.
                                 Await AppWindow.WaitUntilAsync(Function() app.Footer.StartsWith("解析完了"))
                                 Assert.StartsWith("解析完了：成功 6件 / 失敗 0件", app.Footer)
                                 ' Each comparison row's Tag holds its SerpPageResult, and the
                                 ' URLs must keep the search page's order.
                                 Dim rows = app.Inner(Of DataGridView)("gridComparison").Rows.Cast(Of DataGridViewRow)().
                                     Select(Function(r) CType(r.Tag, SerpPageResult).Url).ToList()
                                 Assert.Equal({"hand-drip-basics", "iced-coffee", "water-temperature", "french-press", "grind-size", "bean-storage"}.
                                                  Select(Function(n) $"http://127.0.0.1:{site.HttpPort}/{n}.html"), rows)
                                 ' One top-level node for each analysed page.
                                 Assert.Equal(6, app.Get(Of DevExpress.XtraTreeList.TreeList)("treeHeadings").Nodes.Count)
                                 Assert.Contains("コーヒー豆", app.Inner(Of DataGridView)("gridWordFreq").Rows.Cast(Of DataGridViewRow)().Select(Function(r) CType(r.Tag, WordFrequencyItem).Word))
                                 ' The outline title uses the keyword read from the page, not the
                                 ' changed box text.
                                 Assert.StartsWith("# 記事構成案たたき台：コーヒー 淹れ方", app.Get(Of MemoEdit)("txtOutlineDraft").Text)

                                 ' The search page fails to load while the stand-in is down: chromium's error page is no results page.
                                 site.Kill()
                                 ' NavigateAsync still returns, because a failed load also raises
                                 ' NavigationCompleted with a non-blank source.
                                 Await NavigateAsync(app, AddressOf app.Get(Of SimpleButton)("btnGoogleSearch").PerformClick)
                                 ' The analysis command refuses with an explanation instead of
                                 ' analysing the error page.
                                 Assert.StartsWith("検索結果ページではありません" & vbLf & "内蔵ブラウザに表示中のページは、Googleの検索結果ページではありません。",
                                                   Await app.ClickAndAnswerAsync("bbiRunActiveAnalysis", AddressOf AppWindow.CloseMessageBox))
                             End Using
                         End Function)
    End Sub
End Class
