Imports System.Net
Imports System.Text

''' <summary>
''' Runs PageAnalyzerService against local HTTP servers to check parsing, failure reporting, pacing
''' and cancellation; each test disposes its server and analyzer through Using.
''' </summary>
Public Class PageAnalyzerServiceTests

    ''' <summary>
    ''' Records every progress report; the lock guards the list because reports can come from
    ''' fetches running at the same time.
    ''' </summary>
    Private Class ProgressLog
        Implements IProgress(Of AnalysisProgressInfo)
        Public ReadOnly Items As New List(Of AnalysisProgressInfo)()
        Public Sub Report(value As AnalysisProgressInfo) Implements IProgress(Of AnalysisProgressInfo).Report
            SyncLock Items
                Items.Add(value)
            End SyncLock
        End Sub
    End Class

    ''' <summary>
    ''' Wraps the URLs as search results in the given order, with 1-based ranks and titles T1, T2
    ''' and so on.
    ''' </summary>
    Private Shared Function Targets(ParamArray urls As String()) As List(Of ExtractedSerpUrl)
        Return urls.Select(Function(u, i) New ExtractedSerpUrl() With {.Rank = i + 1, .Url = u, .Title = "T" & (i + 1)}).ToList()
    End Function

    Private Shared Async Function AnalyzeAsync(analyzer As PageAnalyzerService, ParamArray urls As String()) As Task(Of List(Of SerpPageResult))
        ' Runs without a progress sink and with a token that never cancels.
        Return Await analyzer.AnalyzeUrlsAsync(Targets(urls), Nothing, CancellationToken.None)
    End Function

    <Fact>
    Public Async Function ReadsTitleDescriptionVisibleBodyImagesAndHeadingsInAnyJapaneseEncoding() As Task
        ' One page that exercises entity decoding, script, style and noscript content, a heading
        ' split by a line break, and an H5 among the headings.
        Const page As String =
            "<html><head><title> 比較 &amp; 解説 </title><meta name=""Description"" content=""説明 &quot;文&quot;"">" &
            "<style>.a{}</style><script>var s = ""台本"";</script></head><body><h1>大見出し</h1>" &
            "<p>本文<b>一</b>です。<script>hidden()</script></p><noscript><img src=n.png><h2>隠れ</h2></noscript>" &
            "<img src=a.png><h2> 中の" & vbLf & " 見出し </h2><div><h3>小</h3><h5>五</h5><h4>四</h4><img src=b.png></div></body></html>"
        Dim sjis = Encoding.GetEncoding("shift_jis"), euc = Encoding.GetEncoding("euc-jp")
        Using server As New LocalHttpServer(
            Function(c)
                Select Case c.Request.Url.AbsolutePath
                    Case "/sjis" ' charset only in the meta tag
                        LocalHttpServer.Reply(c, 200, "text/html", sjis.GetBytes("<meta charset=""Shift_JIS""><h1>日本語の見出し</h1>"))
                    Case "/euc" ' charset only in the header
                        LocalHttpServer.Reply(c, 200, "text/html; charset=EUC-JP", euc.GetBytes("<h2>表示テスト</h2>"))
                    Case Else
                        LocalHttpServer.ReplyHtml(c, page)
                End Select
                Return Task.CompletedTask
            End Function)
            Using analyzer As New PageAnalyzerService()
                Dim results = Await AnalyzeAsync(analyzer, server.Url("/page"), server.Url("/sjis"), server.Url("/euc"))

                Dim r = results(0)
                Assert.True(r.IsSuccess)
                Assert.Equal(200, r.HttpStatusCode)
                Assert.Equal("127.0.0.1", r.Domain)
                Assert.Equal("T1", r.SerpTitle)
                Assert.Equal("比較 & 解説", r.PageTitle)
                ' "比較 & 解説" after decoding and trimming has 7 characters, the two spaces and the
                ' ampersand included.
                Assert.Equal(7, r.TitleCharCount)
                Assert.Equal("説明 ""文""", r.MetaDescription)
                ' Visible text only: script, style and noscript content is dropped, separate
                ' elements are joined by single spaces and the H2's line break collapses; the H5
                ' text stays in the body.
                Assert.Equal("大見出し 本文一です。 中の 見出し 小 五 四", r.BodyText)
                Assert.Equal(r.BodyText.Length, r.BodyCharCount)
                ' a.png and b.png count; the image inside noscript does not.
                Assert.Equal(2, r.ImageCount)
                ' Only H1 to H4 are kept: the H5 is skipped, so the H4 after it gets order 4, and
                ' the H2 inside noscript is absent.
                Assert.Equal({"1 1 大見出し", "2 2 中の 見出し", "3 3 小", "4 4 四"},
                             r.Headings.Select(Function(h) $"{h.Order} {h.Level} {h.Text}"))
                ' The Japanese text decodes whether the charset is declared only in a meta tag or
                ' only in the Content-Type header.
                Assert.Equal("日本語の見出し", results(1).Headings.Single().Text)
                Assert.Equal("表示テスト", results(2).Headings.Single().Text)
            End Using
        End Using
    End Function

    <Fact>
    Public Async Function KeepsFailedPagesWithTheirReasonAndFlagsOnlyUnreachableHostsAsOffline() As Task
        Using server As New LocalHttpServer(
            Async Function(c)
                Select Case c.Request.Url.AbsolutePath
                    Case "/missing"
                        LocalHttpServer.Reply(c, 404, "text/html", Encoding.UTF8.GetBytes("<h1>Not found</h1>"))
                    Case "/slow"
                        ' Sleeps longer than the 1-second timeout set below, so this request times
                        ' out.
                        Await Task.Delay(3000)
                        LocalHttpServer.ReplyHtml(c, "<h1>late</h1>")
                    Case Else
                        ' A 200 answer with a PDF content type is skipped rather than parsed.
                        LocalHttpServer.Reply(c, 200, "application/pdf", New Byte() {37, 80, 68, 70})
                End Select
            End Function)
            Using analyzer As New PageAnalyzerService() With {.RequestTimeoutSeconds = 1}
                ' The .invalid top-level domain never resolves.
                Dim unknownHost = "http://serp-test.invalid/"
                Dim results = Await AnalyzeAsync(analyzer, server.Url("/missing"), server.Url("/slow"), server.Url("/a.pdf"), unknownHost)

                ' Failed targets are still returned, in target order, with their ranks.
                Assert.Equal({1, 2, 3, 4}, results.Select(Function(r) r.Rank))
                Assert.All(results, Sub(r) Assert.False(r.IsSuccess))
                Assert.Equal(404, results(0).HttpStatusCode)
                Assert.Equal(ErrorMessageHelper.DescribeHttpStatus(404, Nothing), results(0).ErrorMessage)
                Assert.Equal("タイムアウト", results(1).StatusText)
                Assert.StartsWith("スキップ", results(2).StatusText)
                Assert.Equal(ErrorMessageHelper.ClassifyNetworkException(New WebException("x", WebExceptionStatus.NameResolutionFailure)).StatusText,
                             results(3).StatusText)
                ' Only the unresolvable host counts as offline; the 404, the timeout and the
                ' skipped PDF do not.
                Assert.Equal({False, False, False, True}, results.Select(Function(r) ErrorMessageHelper.IsOfflineError(r)))
            End Using
        End Using
    End Function

    <Fact>
    Public Async Function KeepsTargetOrderWithinMaxConcurrencyAndInterval() As Task
        Dim inFlight = 0, maxInFlight = 0
        Dim starts As New List(Of Long)()
        Dim clock = Stopwatch.StartNew()
        Using server As New LocalHttpServer(
            Async Function(c)
                ' Counts requests in flight at the server, to measure the highest concurrency the
                ' analyzer reaches.
                Dim running = Interlocked.Increment(inFlight)
                SyncLock starts
                    starts.Add(clock.ElapsedMilliseconds)
                    maxInFlight = Math.Max(maxInFlight, running)
                End SyncLock
                ' The first page answers last, so completion order differs from target order.
                Await Task.Delay(If(c.Request.Url.AbsolutePath = "/p0", 400, 100))
                Interlocked.Decrement(inFlight)
                LocalHttpServer.ReplyHtml(c, $"<h1>{c.Request.Url.AbsolutePath}</h1>")
            End Function)
            ' At most two fetches at once, with their starts spaced at least 60 ms apart.
            Using analyzer As New PageAnalyzerService() With {.MaxConcurrency = 2, .RequestIntervalMs = 60}
                ' A first run opens the connections, so the start times below are not skewed by setup.
                Await AnalyzeAsync(analyzer, server.Url("/w0"), server.Url("/w1"))
                ' Resets the measurements so that only the second run is judged.
                starts.Clear()
                maxInFlight = 0
                Dim log As New ProgressLog()
                Dim urls = Enumerable.Range(0, 6).Select(Function(i) server.Url($"/p{i}")).ToArray()
                Dim results = Await analyzer.AnalyzeUrlsAsync(Targets(urls), log, CancellationToken.None)

                ' /p0 finishes last but still comes first, as results keep target order.
                Assert.Equal({"/p0", "/p1", "/p2", "/p3", "/p4", "/p5"}, results.Select(Function(r) r.Headings(0).Text))
                Assert.Equal(2, maxInFlight)
                starts.Sort()
                ' Every gap between consecutive start times must be at least 50 ms, a little under
                ' the 60 ms interval to allow for timer jitter.
                Assert.All(starts.Zip(starts.Skip(1), Function(a, b) b - a), Sub(gap) Assert.InRange(gap, 50L, 10000L))
                ' Each completion is reported once, with counts 1 to 6 in whatever order the pages
                ' finish; the report at 6 of 6 carries 100 percent.
                Assert.Equal({1, 2, 3, 4, 5, 6}, log.Items.Select(Function(p) p.CompletedCount).OrderBy(Function(n) n))
                Assert.Equal(100, log.Items.Single(Function(p) p.CompletedCount = 6).Percent)
                ' Each report carries the result that just finished, so every URL appears exactly
                ' once.
                Assert.Equal(urls, log.Items.Select(Function(p) p.LatestResult.Url).OrderBy(Function(u) u))
            End Using
        End Using
    End Function

    <Fact>
    Public Async Function CancellingEndsTheRunWithOperationCanceled() As Task
        Using server As New LocalHttpServer(
            Async Function(c)
                Await Task.Delay(5000)
                LocalHttpServer.ReplyHtml(c, "<h1>late</h1>")
            End Function)
            ' The token cancels itself after 300 ms, while both requests are waiting out the
            ' server's 5-second delay.
            Using analyzer As New PageAnalyzerService(), cts As New CancellationTokenSource(300)
                Dim clock = Stopwatch.StartNew()
                Await Assert.ThrowsAnyAsync(Of OperationCanceledException)(
                    Function() analyzer.AnalyzeUrlsAsync(Targets(server.Url("/a"), server.Url("/b")), Nothing, cts.Token))
                ' Ending well under 5 s shows that requests in flight are abandoned rather than
                ' awaited.
                Assert.InRange(clock.ElapsedMilliseconds, 0L, 2500L)
            End Using
        End Using
    End Function

End Class
