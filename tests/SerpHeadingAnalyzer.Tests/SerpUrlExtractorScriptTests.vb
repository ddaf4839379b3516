''' <summary>
''' Tests the static helpers of SerpUrlExtractorScript. A pasted URL list becomes ranked items plus
''' a count of rejected lines. The JSON a page script returns becomes a result with the page URL, a
''' captcha flag and cleaned items. Google search URLs are built from a query, read back and
''' recognised. Each case feeds edge input and checks both the kept values and the renumbered ranks.
''' </summary>
Public Class SerpUrlExtractorScriptTests
    <Fact>
    Public Sub ParseManualUrlList_KeepsHttpUrlsOnceAndCountsBadLines()
        Dim bad = 5
        Assert.Empty(SerpUrlExtractorScript.ParseManualUrlList("  ", bad))
        Assert.Equal(0, bad)
        ' Mixes CRLF, CR and LF breaks. The comment and blank lines are skipped without being
        ' counted. The ftp and plain-text lines are the two bad ones. The upper-case line with a
        ' trailing slash repeats the first URL and is dropped without being counted.
        Dim text = "https://a.example/x" & vbCrLf & "# note" & vbCr & "   " & vbLf & "ftp://b.example/" & vbLf &
                   "not a url" & vbLf & "HTTPS://A.example/x/" & vbLf & " http://c.example "
        Dim r = SerpUrlExtractorScript.ParseManualUrlList(text, bad)
        Assert.Equal({"https://a.example/x", "http://c.example/"}, r.Select(Function(i) i.Url))
        Assert.Equal({1, 2}, r.Select(Function(i) i.Rank))
        Assert.Equal(2, bad)
    End Sub

    <Fact>
    Public Sub ParseScriptResult_ReadsPlainOrWrappedJsonAndRenumbersKeptItems()
        ' The blank-URL item and the bare number 5 are dropped. The last item has no rank, title
        ' or redirect flag, yet it still gets rank 2, an empty title and False.
        Dim json = "{""currentUrl"":""https://www.google.co.jp/search?q=x"",""isCaptcha"":false,""items"":[" &
                   "{""rank"":1,""url"":"" "",""title"":""t0""},{""rank"":2,""url"":"" https://a.example/ "",""title"":"" A "",""redirect"":true},5,{""url"":""https://b.example/""}]}"
        ' The second form is the same JSON wrapped as a JSON string literal with its quotes
        ' escaped.
        For Each raw In {json, """" & json.Replace("""", "\""") & """"}
            Dim r = SerpUrlExtractorScript.ParseScriptResult(raw)
            Assert.Equal("https://www.google.co.jp/search?q=x", r.CurrentUrl)
            Assert.False(r.IsCaptcha)
            Assert.Equal({"https://a.example/", "https://b.example/"}, r.Items.Select(Function(i) i.Url))
            Assert.Equal({1, 2}, r.Items.Select(Function(i) i.Rank))
            Assert.Equal({"A", ""}, r.Items.Select(Function(i) i.Title))
            Assert.Equal({True, False}, r.Items.Select(Function(i) i.IsGoogleRedirect))
        Next
        Assert.True(SerpUrlExtractorScript.ParseScriptResult("{""isCaptcha"":true,""items"":[]}").IsCaptcha)
        ' Null, blank text, a JSON null, an array root and a non-array items value all give an
        ' empty, non-captcha result rather than an error.
        For Each empty In {Nothing, " ", "null", "[1,2]", "{""items"":{}}"}
            Dim r = SerpUrlExtractorScript.ParseScriptResult(empty)
            Assert.False(r.IsCaptcha)
            Assert.Empty(r.Items)
        Next
        Assert.ThrowsAny(Of Exception)(Function() SerpUrlExtractorScript.ParseScriptResult("{items:["))
    End Sub

    <Fact>
    Public Sub GoogleSearchUrls_AreBuiltRecognisedAndReadBack()
        Dim url = SerpUrlExtractorScript.BuildGoogleSearchUrl(" SEO 対策 ")
        ' The query is trimmed, spaces become plus signs, and other characters are UTF-8
        ' percent-encoded in lower-case hex; hl, gl and pws are fixed.
        Assert.Equal("https://www.google.co.jp/search?q=SEO+%e5%af%be%e7%ad%96&hl=ja&gl=jp&pws=0", url)
        Assert.Equal("https://www.google.co.jp/search?q=&hl=ja&gl=jp&pws=0", SerpUrlExtractorScript.BuildGoogleSearchUrl(Nothing))
        Assert.Equal("SEO 対策", SerpUrlExtractorScript.ExtractSearchQuery(url))
        Assert.Equal("a&b", SerpUrlExtractorScript.ExtractSearchQuery(SerpUrlExtractorScript.BuildGoogleSearchUrl("a&b")))
        For Each none In {Nothing, "not a url", "https://www.google.com/search?hl=ja"}
            Assert.Equal("", SerpUrlExtractorScript.ExtractSearchQuery(none))
        Next
        Assert.True(SerpUrlExtractorScript.IsGoogleSearchResultUrl(url))
        Assert.True(SerpUrlExtractorScript.IsGoogleSearchResultUrl("https://google.com/SEARCH?q=a"))
        For Each other In {Nothing, "", "/search?q=a", "https://www.google.com/url?q=a", "https://notgoogle.com/search", "https://example.com/search"}
            Assert.False(SerpUrlExtractorScript.IsGoogleSearchResultUrl(other))
        Next
    End Sub
End Class
