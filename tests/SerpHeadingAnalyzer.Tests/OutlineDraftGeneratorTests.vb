''' <summary>
''' Checks OutlineDraftGenerator.Generate over four pages, three successful and one failed, whose
''' heading strings start with their level digit, as "3スープ" appears as H3 スープ. The Markdown case
''' clusters similar H2s across pages and lists their merged H3s once. The plain-text case caps the
''' clusters ahead of the fixed FAQ and summary sections and fills in placeholders for a missing
''' keyword or word list. With no successful page, only a notice is returned.
''' </summary>
Public Class OutlineDraftGeneratorTests
    Private Shared ReadOnly Pages As SerpPageResult() = {
        Page(1, True, "", "2ラーメン 基本 手順 道具", "3スープ", "3麺", "1Title"),
        Page(2, True, "", "3前置き", "2ラーメン 基本 材料 歴史 費用", "3スープ", "3タレ", "2おすすめ店舗"),
        Page(3, True, "", "2ラーメン 歴史", "2おすすめ店舗"),
        Page(4, False, "", "2失敗ページ")}

    <Fact>
    Public Sub Generate_Markdown_ClustersSimilarH2sAcrossPages()
        Dim stats As New SerpSummaryStats With {.SuccessCount = 3, .TotalTargets = 4, .AverageBodyChars = 4200, .MedianBodyChars = 3600}
        Dim md = OutlineDraftGenerator.Generate(" ラーメン ", Pages, stats, {New WordFrequencyItem With {.Word = "スープ", .SiteCount = 2}}, True)
        Assert.StartsWith("# 記事構成案たたき台：ラーメン" & Environment.NewLine, md)
        ' The two H2s starting "ラーメン 基本" merge under page 1's wording, with the H3s of both pages;
        ' an H2 without H3s gets a generic H3; the body range runs from the median 3,600 to the
        ' average 4,200.
        For Each line In {"- **解析成功サイト数**：3 / 4 サイト", "約 3,600〜4,200 文字", "`スープ`(2サイト)",
                          "### H2-1. ラーメン 基本 手順 道具  _(上位2サイトで言及)_", "  - **H3**：スープ", "  - **H3**：麺", "  - **H3**：タレ",
                          "### H2-2. おすすめ店舗  _(上位2サイトで言及)_", "  - **H3**：具体例・手順・比較ポイント",
                          "### H2-3. ラーメン 歴史  _(上位1サイトで言及)_", "### H2-4. よくある質問（FAQ）・注意点",
                          "### H2-5. まとめ：ラーメンのポイント総整理", "### 1位：Site1（0文字）", "  - [H1] Title", "  - [H2] ラーメン 基本 材料 歴史 費用"}
            Assert.Contains(line, md)
        Next
        Assert.Equal(1, md.Split({"**H3**：スープ"}, StringSplitOptions.None).Length - 1)
        ' An H3 before any H2 and every heading of the failed page are left out, and the second
        ' wording of the merged H2 appears only in the per-site list.
        For Each absent In {"前置き", "失敗ページ", "ラーメン 基本 材料 歴史 費用  _"}
            Assert.DoesNotContain(absent, md)
        Next
    End Sub

    <Fact>
    Public Sub Generate_PlainText_CapsClustersAndFallsBackWithoutData()
        Dim stats As New SerpSummaryStats With {.AverageBodyChars = 300, .MedianBodyChars = 500, .AverageH2Count = 2}
        Dim txt = OutlineDraftGenerator.Generate("", Pages.Take(1).Append(Page(5, True, "", "2Alpha", "2Bravo", "2Charlie", "2Delta")).ToList(), stats, Nothing, False)
        ' The clusters stop at four, so Delta gets no cluster, FAQ becomes H2-5 and the summary
        ' H2-6, while Delta still appears in the per-site list.
        For Each line In {" 記事構成案たたき台：指定URL群の競合テーマ", "約 1,000〜1,500 文字", "（集計データなし）",
                          "[H2-1] ラーメン 基本 手順 道具（上位1サイトで言及）", "  ├─ [H3] スープ", "[H2-2] Alpha（上位1サイトで言及）",
                          "  ├─ [H3] 具体例・手順・比較ポイント", "[H2-5] よくある質問（FAQ）・注意点",
                          "[H2-6] まとめ：指定URL群の競合テーマのポイント総整理", "■ 5位：Site5（0文字）", "  [H2] Delta"}
            Assert.Contains(line, txt)
        Next
        Assert.DoesNotContain("[H2-5] Delta", txt)
        Const none = "解析成功サイトがまだありません。先に検索結果またはURLリストを解析してください。"
        Assert.Equal(none, OutlineDraftGenerator.Generate("k", Pages.Skip(3).ToList(), stats, Nothing, True))
        Assert.Equal(none, OutlineDraftGenerator.Generate("k", Nothing, stats, Nothing, False))
    End Sub
End Class
