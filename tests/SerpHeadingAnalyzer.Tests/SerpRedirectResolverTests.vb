''' <summary>
''' Checks SerpRedirectResolver.ResolveItemsAsync with a fake resolve delegate, so no network is
''' used. Direct links pass through, while redirect links go to the delegate. Destinations are then
''' filtered, deduplicated, renumbered from 1 and capped at the limit. A captcha or throttle answer
''' ends the run with the items gathered so far. Resolved destinations are cached across calls,
''' which the last test checks with unique URLs.
''' </summary>
Public Class SerpRedirectResolverTests
    Private Shared Function Item(url As String, Optional redirect As Boolean = False, Optional title As String = "") As ExtractedSerpUrl
        Return New ExtractedSerpUrl With {.Url = url, .IsGoogleRedirect = redirect, .Title = title}
    End Function

    ' A resolve delegate as the browser code supplies it, answering from a table and logging the calls.
    Private Shared Function Fake(table As Dictionary(Of String, RedirectResolveResult), calls As List(Of String)) As Func(Of String, CancellationToken, Task(Of RedirectResolveResult))
        Return Function(u, ct)
                   calls.Add(u)
                   Return Task.FromResult(table(u))
               End Function
    End Function

    ''' <summary>
    ''' Builds a result from a status and, for Resolved, its destination URL.
    ''' </summary>
    Private Shared Function R(s As RedirectResolveStatus, Optional url As String = "") As RedirectResolveResult
        Return RedirectResolveResult.FromStatus(s, url)
    End Function

    <Fact>
    Public Async Function ResolveItems_KeepsUniqueOrganicUrlsUpToTheLimit() As Task
        Dim g = "https://www.google.com/url?q=limit-"
        Dim table As New Dictionary(Of String, RedirectResolveResult) From {
            {g & 1, R(RedirectResolveStatus.Resolved, "https://www.google.com/maps")},
            {g & 2, R(RedirectResolveStatus.Resolved, "https://A.example/p/")},
            {g & 3, R(RedirectResolveStatus.Failed)},
            {g & 4, R(RedirectResolveStatus.Resolved, "https://b.example/q")}}
        Dim calls As New List(Of String), progress As New List(Of String)
        Dim items = {Item("https://a.example/p", title:="A"), Item(g & 1, True), Item(g & 2, True), Item("https://ad.doubleclick.net/x"),
                     Item(g & 3, True), Item("https://notdoubleclick.net/"), Item(g & 4, True, "B"), Item("ftp://c.example/"), Item("https://d.example/")}
        Dim o = Await SerpRedirectResolver.ResolveItemsAsync(items, 3, Fake(table, calls), Sub(a, b) progress.Add($"{a}/{b}"), CancellationToken.None)
        Assert.Equal({"https://a.example/p", "https://notdoubleclick.net/", "https://b.example/q"}, o.Items.Select(Function(i) i.Url))
        Assert.Equal({1, 2, 3}, o.Items.Select(Function(i) i.Rank))
        ' Titles come from the input items, so the untitled notdoubleclick item keeps "" and the
        ' g4 destination takes "B".
        Assert.Equal({"A", "", "B"}, o.Items.Select(Function(i) i.Title))
        Assert.False(o.Items.Any(Function(i) i.IsGoogleRedirect))
        Assert.Equal(1, o.UnresolvedCount)
        Assert.False(o.StoppedByCaptcha OrElse o.StoppedByThrottle)
        ' Four delegate calls, one for each redirect item reached before the limit.
        Assert.Equal(4, calls.Count)
        ' One progress report per resolve call, the last at 3 of 3.
        Assert.Equal({"2/3", "2/3", "2/3", "3/3"}, progress)
        ' A limit of 0 or a Nothing list gives no items without calling the delegate, as the
        ' unchanged call count shows.
        Assert.Empty((Await SerpRedirectResolver.ResolveItemsAsync(items, 0, Fake(table, calls), Nothing, CancellationToken.None)).Items)
        Assert.Empty((Await SerpRedirectResolver.ResolveItemsAsync(Nothing, 5, Fake(table, calls), Nothing, CancellationToken.None)).Items)
        Assert.Equal(4, calls.Count)
    End Function

    <Fact>
    Public Async Function ResolveItems_StopsOnCaptchaOrThrottleWithTheItemsSoFar() As Task
        Dim g = "https://www.google.com/url?q=stop"
        For Each s In {RedirectResolveStatus.Captcha, RedirectResolveStatus.Throttled}
            Dim calls As New List(Of String)
            ' The middle redirect gets a captcha or throttle answer; the direct item before it is
            ' kept, and the one after it is not reached.
            Dim o = Await SerpRedirectResolver.ResolveItemsAsync({Item("https://a.example/"), Item(g, True), Item("https://b.example/")}, 10,
                        Fake(New Dictionary(Of String, RedirectResolveResult) From {{g, R(s)}}, calls), Nothing, CancellationToken.None)
            Assert.Equal({"https://a.example/"}, o.Items.Select(Function(i) i.Url))
            Assert.Equal(s = RedirectResolveStatus.Captcha, o.StoppedByCaptcha)
            Assert.Equal(s = RedirectResolveStatus.Throttled, o.StoppedByThrottle)
        Next
        Using cts As New CancellationTokenSource()
            cts.Cancel()
            ' With a token that is already cancelled, the run throws before it needs the delegate,
            ' which is Nothing here.
            Await Assert.ThrowsAnyAsync(Of OperationCanceledException)(Function() SerpRedirectResolver.ResolveItemsAsync({Item("https://a.example/")}, 5, Nothing, Nothing, cts.Token))
        End Using
    End Function

    <Fact>
    Public Async Function ResolveItems_ReusesCachedDestinationsAndFiltersThemAgain() As Task
        ' A fresh Guid in the URLs keeps cache entries from other runs from answering these.
        Dim g = "https://www.google.com/url?q=cache-" & Guid.NewGuid().ToString("N")
        Dim table As New Dictionary(Of String, RedirectResolveResult) From {
            {g & 1, R(RedirectResolveStatus.Resolved, "https://e.example/")},
            {g & 2, R(RedirectResolveStatus.Resolved, "https://ad.googleadservices.com/x")}}
        Dim calls As New List(Of String)
        Dim items = {Item(g & 1, True), Item(g & 2, True)}
        For round = 1 To 2
            Dim o = Await SerpRedirectResolver.ResolveItemsAsync(items, 5, Fake(table, calls), Nothing, CancellationToken.None)
            Assert.Equal({"https://e.example/"}, o.Items.Select(Function(i) i.Url))
        Next
        ' Each URL reaches the delegate once over both rounds: the second round answers from the
        ' cache and still drops the ad destination.
        Assert.Equal({g & 1, g & 2}, calls)
    End Function
End Class
