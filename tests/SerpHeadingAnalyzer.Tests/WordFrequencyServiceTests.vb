''' <summary>
''' Runs WordFrequencyService.AnalyzeFrequencies on small fixed pages, each built by Page from a
''' rank, a success flag, body text and optional headings. Failed and Nothing pages are left out,
''' and words must clear a site threshold unless too few do. Ties fall through sites, headings,
''' total, length and text, and exclusions match across case and width.
''' </summary>
Public Class WordFrequencyServiceTests
    Private Shared ReadOnly A As SerpPageResult = Page(1, True, "ラーメン ギョーザ チャーハン チャーハン", "1ラーメン")
    Private Shared ReadOnly B As SerpPageResult = Page(2, True, "ラーメン ギョーザ")
    Private Shared ReadOnly C As SerpPageResult = Page(3, True, "スープ")
    Private Shared ReadOnly Failed As SerpPageResult = Page(4, False, "スープ スープ スープ チャーハン")

    Private Shared Function Words(items As List(Of WordFrequencyItem)) As String
        Return String.Join(" ", items.Select(Function(i) i.Word))
    End Function

    <Fact>
    Public Sub Analyze_AppliesTheSiteThresholdAndFallsBackWhenFewWordsPass()
        Dim svc As New WordFrequencyService()
        Dim top = svc.AnalyzeFrequencies({A, B, C, Failed})
        ' Fewer than Min(15, topN) words are on two of the three sites, so single-site words come back.
        Assert.Equal("ラーメン ギョーザ チャーハン", Words(top))
        ' ラーメン is in the bodies of A and B and in A's heading: two sites, three occurrences, one
        ' of them in a heading. Failed is not among the three successful sites.
        Assert.Equal({1, 2, 3, 3, 1}, {top(0).Rank, top(0).SiteCount, top(0).TotalSuccessSites, top(0).TotalOccurrences, top(0).HeadingOccurrences})
        Assert.Equal("カタカナ", top(0).Category)
        ' With 15 more words on both sites no fallback is needed: three sites ask for two, two sites for one.
        Dim more = " " & String.Join(" ", Enumerable.Range(&H30A2, 15).Select(Function(k) ChrW(k) & "ーム"))
        Dim a2 = Page(1, True, A.BodyText & more), b2 = Page(2, True, B.BodyText & more)
        ' With three sites, the 15 added words plus ラーメン and ギョーザ are on two sites each. That
        ' makes 17, at least Min(15, 20), so チャーハン and スープ stay out.
        Assert.Equal(17, svc.AnalyzeFrequencies({a2, b2, C}, 20).Count)
        Dim two = svc.AnalyzeFrequencies({a2, b2}, 20)
        ' Two sites need only one, so all 18 words pass and single-site チャーハン sorts last.
        Assert.Equal({18, 1}, {two.Count, two.Last().SiteCount})
        Assert.Equal("チャーハン", two.Last().Word)
        Assert.Empty(svc.AnalyzeFrequencies({Failed, Nothing}))
    End Sub

    <Fact>
    Public Sub Analyze_OrdersBySitesHeadingsTotalLengthThenTextAndHonoursExclusions()
        Dim x = Page(1, True, "メンマ モヤシ モヤシ ノリ ノリ ノリ Python python Python チャーシュー チャーシュー ゴマ ゴマ ネギ ネギ", "2ナルト")
        Dim y = Page(2, True, "ナルト メンマ モヤシ https://example.com/ラーメン/ラーメン")
        Dim svc As New WordFrequencyService()
        Assert.Equal("ナルト モヤシ メンマ Python ノリ チャーシュー ゴマ ネギ", Words(svc.AnalyzeFrequencies({x, y})))
        ' Both names in the query are dropped, ﾉﾘ and PYTHON remove ノリ and Python, and the blank
        ' entry removes nothing.
        Dim kept = svc.AnalyzeFrequencies({x, y}, 50, "ナルト・メンマ", {"ﾉﾘ", " ", "PYTHON"})
        Assert.Equal("モヤシ チャーシュー ゴマ ネギ", Words(kept))
        Assert.Equal({1, 2, 3, 4}, kept.Select(Function(i) i.Rank))
    End Sub
End Class
