''' <summary>
''' Tests SummaryStatsService against hand-built pages. The summary figures use successful pages
''' only, while failed and Nothing entries still count as targets. The heading tree gives each site
''' a root node, and its headings nest under the latest H1 or H2.
''' </summary>
Public Class SummaryStatsServiceTests
    Private Shared Function Body(chars As Integer, ok As Boolean, ParamArray hs() As String) As SerpPageResult
        Dim p = Page(1, ok, "", hs)
        p.BodyCharCount = chars
        Return p
    End Function

    <Fact>
    Public Sub Calculate_AveragesSuccessfulPagesOnly()
        Dim a = Body(300, True, "2a", "2b", "3c"), b = Body(100, True, "2d"), c = Body(200, True)
        a.TitleCharCount = 30 : b.TitleCharCount = 20 : c.TitleCharCount = 25
        a.DescriptionCharCount = 100 : b.DescriptionCharCount = 81 : c.DescriptionCharCount = 90
        a.ImageCount = 3 : c.ImageCount = 2
        Dim s = SummaryStatsService.Calculate({a, Body(9999, False, "2x"), Nothing, b, c})
        Assert.Equal({5, 3, 2}, {s.TotalTargets, s.SuccessCount, s.FailedCount})
        ' From the three successful pages: bodies 100, 200 and 300 give a mean and median of 200;
        ' titles (30+20+25)/3 = 25; descriptions 271/3 = 90.3, shown as 90.
        Assert.Equal({200, 200, 100, 300}, {s.AverageBodyChars, s.MedianBodyChars, s.MinBodyChars, s.MaxBodyChars})
        Assert.Equal({25, 90}, {s.AverageTitleChars, s.AverageDescriptionChars})
        ' Images 5/3 = 1.7, H2 3/3 = 1.0 and H3 1/3 = 0.3, each rounded to one decimal.
        Assert.Equal({1.7, 1.0, 0.3}, {s.AverageImageCount, s.AverageH2Count, s.AverageH3Count})
        s = SummaryStatsService.Calculate({Body(500, False), Body(700, False)})
        Assert.Equal({2, 0, 2, 0, 0}, {s.TotalTargets, s.SuccessCount, s.FailedCount, s.AverageBodyChars, s.MaxBodyChars})
        Assert.Equal(0, SummaryStatsService.Calculate(Nothing).TotalTargets)
    End Sub

    <Fact>
    Public Sub Calculate_MedianOfAnEvenCountRoundsHalfToEven()
        ' (1+4)/2 = 2.5 becomes 2, and (3+4)/2 = 3.5 becomes 4.
        Assert.Equal(2, SummaryStatsService.Calculate({Body(4, True), Body(1, True)}).MedianBodyChars)
        Assert.Equal(4, SummaryStatsService.Calculate({Body(4, True), Body(3, True)}).MedianBodyChars)
        Assert.Equal(5, SummaryStatsService.Calculate({Body(9, True), Body(1, True), Body(5, True)}).MedianBodyChars)
    End Sub

    <Fact>
    Public Sub BuildHeadingTreeNodes_NestsHeadingsUnderTheLatestH1OrH2()
        Dim ok = Page(1, True, "", "3pre", "2a", "3a1", "1T", "2b", "4b1", "3b2")
        ok.BodyCharCount = 500
        Dim failed = Page(2, False, "", "2hidden")
        failed.StatusText = "HTTP 404"
        Dim nodes = SummaryStatsService.BuildHeadingTreeNodes({ok, Nothing, failed})
        Assert.Equal({1, 2, 3, 4, 5, 6, 7, 8, 9}, nodes.Select(Function(n) n.NodeId))
        ' 3pre and 2a have no H1 or H2 above them, so they sit under site node 1. 3a1 goes under
        ' 2a (node 3), 2b under the H1 (node 5), and 4b1 and 3b2 under 2b (node 6). The failed
        ' site is node 9 and has no children.
        Assert.Equal({0, 1, 1, 3, 1, 5, 6, 6, 0}, nodes.Select(Function(n) n.ParentId))
        Assert.Equal({"1位", "H3", "H2", "H3", "H1", "H2", "H4", "H3", "2位"}, nodes.Select(Function(n) n.TagLabel))
        Assert.Equal("Site1（本文 500文字 / 見出し 7件）", nodes(0).HeadingText)
        Assert.Equal("Site2（HTTP 404）", nodes(8).HeadingText)
        Assert.Equal({"a1", "2", "s1.example"}, {nodes(3).HeadingText, nodes(3).CharCount.ToString(), nodes(3).Domain})
        Assert.Empty(SummaryStatsService.BuildHeadingTreeNodes(Nothing))
    End Sub
End Class
