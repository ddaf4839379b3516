''' <summary>
''' Exercises ExportService's CSV, TSV and Markdown output against two pages. The first is a
''' successful page whose title, error field and word entries begin with =, -, @ or +, and the
''' second is a failed page with an HTTP status. Saved runs a save into a fresh nested temp folder,
''' so the service must create missing folders. It checks the UTF-8 byte order mark and returns the
''' text after it, and it deletes the folder even when an assertion fails.
''' </summary>
Public Class ExportServiceTests
    Private Shared Function Rows() As SerpPageResult()
        ' Per the expected rows, page 1 has one H1 (T), one H2 (a) and one H3 (b), and page 2 has
        ' a single H2 that no heading export may show.
        Dim ok = Page(1, True, "", "1T", "2a", "3b")
        ok.PageTitle = "=A1,""hi"""
        ok.MetaDescription = "line1" & vbCrLf & "line2" & vbTab & "x"
        ok.ErrorMessage = "-1"
        ok.BodyCharCount = 1234
        ok.StatusText = "OK"
        Dim bad = Page(2, False, "", "2hidden")
        bad.StatusText = "HTTP 404"
        bad.ErrorMessage = "Not Found"
        bad.PageTitle = "@home"
        Return {ok, bad}
    End Function

    Private Shared Function Saved(save As Action(Of String)) As String
        ' The unique folder plus "sub" is deleted two directory levels above the file.
        Dim file = Path.Combine(Path.GetTempPath(), "sha-" & Guid.NewGuid().ToString("N"), "sub", "out.csv")
        Try
            save(file)
            Dim bytes = IO.File.ReadAllBytes(file)
            Assert.Equal({&HEF, &HBB, &HBF}, bytes.Take(3).Select(Function(b) CInt(b)))
            Return Text.Encoding.UTF8.GetString(bytes, 3, bytes.Length - 3)
        Finally
            Directory.Delete(Path.GetDirectoryName(Path.GetDirectoryName(file)), True)
        End Try
    End Function

    <Fact>
    Public Sub ComparisonCsvAndTsv_QuoteOrFlattenFieldsAndNeutraliseFormulas()
        Dim csv = Saved(Sub(f) ExportService.SaveComparisonCsv(f, Rows()))
        Dim nl = Environment.NewLine
        Assert.StartsWith("順位,状態,タイトル,タイトル文字数,メタディスクリプション,説明文字数,本文文字数,画像枚数,H1数,H2数,H3数,ドメイン,URL,エラー詳細" & nl, csv)
        ' The title holds a comma and quotes, so after the apostrophe prefix it is quoted with
        ' doubled quotes. The description keeps its CR LF and tab inside quotes, and -1 is
        ' prefixed too.
        Assert.Contains(nl & "1,OK,""'=A1,""""hi"""""",0,""line1" & vbCrLf & "line2" & vbTab & "x"",0,1234,0,1,1,1,s1.example,https://s1.example/,'-1" & nl, csv)
        ' @home is prefixed but needs no quotes.
        Assert.EndsWith(nl & "2,HTTP 404,'@home,0,,0,0,0,0,1,0,s2.example,https://s2.example/,Not Found" & nl, csv)
        ' Header, two rows and the empty piece after the final newline make four parts.
        Dim tsv = ExportService.BuildComparisonTsv(Rows()).Split({nl}, StringSplitOptions.None)
        Assert.Equal(4, tsv.Length)
        ' TSV cannot quote, so CR LF and tab become single spaces while the title keeps its comma
        ' and quotes.
        Assert.Equal(String.Join(vbTab, {"1", "OK", "'=A1,""hi""", "0", "line1 line2 x", "0", "1234", "0", "1", "1", "1", "s1.example", "https://s1.example/", "'-1"}), tsv(1))
        ' Nothing gives only the 14-column header.
        Assert.Equal(14, ExportService.BuildComparisonTsv(Nothing).Split(vbTab).Length)
    End Sub

    <Fact>
    Public Sub HeadingsAndWordExports_SkipFailedPagesAndIndentMarkdown()
        Dim nl = Environment.NewLine
        Dim csv = Saved(Sub(f) ExportService.SaveHeadingsCsv(f, Rows()))
        ' RemoveEmptyEntries drops the trailing piece, leaving the header plus page 1's three
        ' headings.
        Assert.Equal(4, csv.Split({nl}, StringSplitOptions.RemoveEmptyEntries).Length)
        Assert.Contains(nl & "1,""'=A1,""""hi"""""",H3,b,1,s1.example,https://s1.example/" & nl, csv)
        Assert.DoesNotContain("hidden", csv)
        Dim md = ExportService.BuildHeadingsMarkdown(Rows())
        ' The Markdown title has no apostrophe prefix, and the body count is formatted with N0.
        ' Headings indent two spaces per level, a failed page shows its status, and each section
        ' ends with a blank line.
        Assert.Equal(String.Join(nl, {$"## 1位：=A1,""hi""（{1234:N0}文字）", "- URL: https://s1.example/", "- [H1] T", "  - [H2] a", "    - [H3] b", "",
                                      "## 2位：@home（0文字）", "- URL: https://s2.example/", "- 状態: HTTP 404 Not Found", "", ""}), md)
        Assert.Equal("", ExportService.BuildHeadingsMarkdown(Nothing))
        Assert.Equal("", ExportService.BuildSingleSiteHeadingsMarkdown(Nothing))
        Assert.StartsWith("## 2位：@home", ExportService.BuildSingleSiteHeadingsMarkdown(Rows()(1)))
        Dim w As New WordFrequencyItem With {.Rank = 1, .Word = "+SEO", .Category = "英数字", .SiteCount = 2, .TotalSuccessSites = 3, .TotalOccurrences = 5, .HeadingOccurrences = 1}
        ' The share is SiteCount over TotalSuccessSites, so 2 / 3 gives 66.7 with one decimal.
        Assert.Equal($"1{vbTab}'+SEO{vbTab}英数字{vbTab}2{vbTab}3{vbTab}{66.7:F1}{vbTab}5{vbTab}1", ExportService.BuildWordFrequencyTsv({w}).Split({nl}, StringSplitOptions.None)(1))
        Assert.Contains(nl & "1,'+SEO,英数字,2,3,", Saved(Sub(f) ExportService.SaveWordFrequencyCsv(f, {w})))
        ' Even an empty document must carry the BOM that Saved checks.
        Assert.Equal("", Saved(Sub(f) ExportService.SaveTextDocument(f, Nothing)))
    End Sub
End Class
