Imports System.Net

''' <summary>
''' Checks SerpLinkResolver through SerpRedirectResolver.ResolveItemsAsync against a local server
''' that plays the redirecting host with 302 answers.
''' </summary>
Public Class SerpLinkResolverTests

    ''' <summary>
    ''' Answers a 302 carrying the given Location and an empty body, so the resolver sees a hop and
    ''' no page.
    ''' </summary>
    Private Shared Function Redirect(context As HttpListenerContext, location As String) As Task
        context.Response.AddHeader("Location", location)
        LocalHttpServer.Reply(context, 302, Nothing, New Byte() {})
        Return Task.CompletedTask
    End Function

    Private Shared Function Links(ParamArray urls As String()) As List(Of ExtractedSerpUrl)
        ' Every link is marked as a redirect, so the resolver is asked to follow each one; ranks
        ' start at 1.
        Return urls.Select(Function(u, i) New ExtractedSerpUrl() With {.Rank = i + 1, .Url = u, .Title = "T", .IsGoogleRedirect = True}).ToList()
    End Function

    Private Shared Function ResolveAsync(resolver As SerpLinkResolver, items As List(Of ExtractedSerpUrl)) As Task(Of SerpResolveOutcome)
        ' Caps the results at 10, with no progress callback and no cancellation.
        Return SerpRedirectResolver.ResolveItemsAsync(items, 10, AddressOf resolver.ResolveAsync, Nothing, CancellationToken.None)
    End Function

    <Fact>
    Public Async Function FollowsGoogleHopsToTheFirstOutsidePageAtThePace() As Task
        Dim clock = Stopwatch.StartNew()
        Dim arrivals As New List(Of Long)()
        ' Set only after the server starts, because it needs the port; the handler reads the
        ' variable at request time.
        Dim outside As String = Nothing
        Using server As New LocalHttpServer(
            Function(c)
                SyncLock arrivals
                    arrivals.Add(clock.ElapsedMilliseconds)
                End SyncLock
                ' The link's own host counts as Google; localhost is outside and never requested.
                Select Case c.Request.Url.AbsolutePath
                    ' The chain goes from /url to a relative /hop1, then to an absolute /hop2 on
                    ' the same host, then out to localhost.
                    Case "/url" : Return Redirect(c, "/hop1?n=2")
                    Case "/hop1" : Return Redirect(c, c.Request.Url.GetLeftPart(UriPartial.Authority) & "/hop2")
                    Case Else : Return Redirect(c, outside)
                End Select
            End Function)
            outside = $"http://localhost:{server.Port}/article?id=7"
            Dim outcome = Await ResolveAsync(New SerpLinkResolver(), Links(server.Url("/url?q=x")))

            Assert.Equal(outside, outcome.Items.Single().Url)
            ' Three requests reach the server, /url, /hop1 and /hop2; the localhost destination is
            ' returned without being fetched.
            Assert.Equal(3, arrivals.Count)
            ' Consecutive requests keep the resolver's pace of one request every 0.8 s. The last gap
            ' is taken, as the first request's arrival is delayed by connection setup.
            Assert.InRange(arrivals(2) - arrivals(1), 720L, 5000L)
        End Using
    End Function

    <Fact>
    Public Async Function StopsAtTheRobotCheckAndAtThrottlingAfterOneAnnouncedRetry() As Task
        Dim sorryHits = 0, throttledHits = 0
        Using server As New LocalHttpServer(
            Function(c)
                Select Case c.Request.Url.AbsolutePath
                    Case "/captcha"
                        ' The redirect into /sorry/ is taken as the robot check from its Location
                        ' alone, and sorryHits stays 0 because that page is never requested.
                        Return Redirect(c, "/sorry/index?continue=x")
                    Case "/ok"
                        Return Redirect(c, "http://localhost/ok")
                    Case "/busy"
                        Interlocked.Increment(throttledHits)
                        ' A 429 with Retry-After of 1 s: the resolver announces the wait through
                        ' WaitNotifier, retries once, and stops when the retry is throttled too.
                        c.Response.AddHeader("Retry-After", "1")
                        LocalHttpServer.Reply(c, 429, "text/html", New Byte() {})
                    Case Else
                        Interlocked.Increment(sorryHits)
                        LocalHttpServer.ReplyHtml(c, "sorry")
                End Select
                Return Task.CompletedTask
            End Function)
            Dim waits As New List(Of Integer)()
            Dim resolver As New SerpLinkResolver() With {.WaitNotifier = Sub(seconds) waits.Add(seconds)}

            Dim captcha = Await ResolveAsync(resolver, Links(server.Url("/captcha")))
            Assert.True(captcha.StoppedByCaptcha)
            Assert.Empty(captcha.Items)
            Assert.Equal(0, sorryHits)

            Dim throttled = Await ResolveAsync(resolver, Links(server.Url("/ok"), server.Url("/busy")))
            Assert.True(throttled.StoppedByThrottle)
            ' The destination resolved before the throttle is kept in the outcome.
            Assert.Equal("http://localhost/ok", throttled.Items.Single().Url)
            Assert.Equal({1}, waits)
            ' Two hits on /busy: the first request and the one announced retry.
            Assert.Equal(2, throttledHits)
        End Using
    End Function

End Class
