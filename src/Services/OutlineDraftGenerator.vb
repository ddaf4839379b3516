' Turns analyzed search-result pages into a Japanese article-outline draft, either as Markdown or
' as plain text. Generate keeps only successful pages and derives a target body length and H2
' count from the summary stats. It then groups similar H2 headings across pages by shared tokens
' and passes everything to one of two builders. Both builders write the same four sections:
' research summary, keywords, proposed outline and reference headings. All members are Shared and
' each call builds its result from scratch, so no state carries over between calls.
Imports SerpHeadingAnalyzer.Models
Imports System.Text
Imports System.Text.RegularExpressions

Namespace Services

    Public NotInheritable Class OutlineDraftGenerator

        ''' <summary>
        ''' One group of similar H2 headings. RepresentativeText is the text of the heading that
        ''' founded the group, SourceRanks holds the distinct page ranks whose H2s joined it, and
        ''' ChildH3Samples keeps up to six distinct H3 texts seen under those H2s.
        ''' </summary>
        Private Class HeadingCluster
            Public Property RepresentativeText As String = String.Empty
            ''' <summary>
            ''' A set, so a page with two matching H2s is counted once; its size is the "mentioned
            ''' by N sites" figure and the main sort key.
            ''' </summary>
            Public ReadOnly Property SourceRanks As New HashSet(Of Integer)()
            ''' <summary>
            ''' Filled only when the cluster is created, so later headings are always compared with
            ''' the founding heading's tokens, never with a widened set.
            ''' </summary>
            Public ReadOnly Property Tokens As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
            Public ReadOnly Property ChildH3Samples As New List(Of String)()
        End Class

        ''' <summary>
        ''' Three alternatives: runs of 2–6 CJK ideographs (plus 々 and ヶ), runs of 2–10 katakana
        ''' including the long-vowel mark, and Latin words of 2–13 characters that start with a
        ''' letter and may hold digits, + or #. Hiragana and single characters never become tokens,
        ''' and a greedy match cuts a long run into chunks, e.g. 8 ideographs give a 6-token and a
        ''' 2-token.
        ''' </summary>
        Private Shared ReadOnly TokenExtractRegex As New Regex("[\u4E00-\u9FFF々ヶ]{2,6}|[\u30A1-\u30FA\u30FC]{2,10}|[A-Za-z][A-Za-z0-9\+\#]{1,12}", RegexOptions.Compiled)

        Private Sub New()
        End Sub

        Public Shared Function Generate(keyword As String, results As IReadOnlyList(Of SerpPageResult), stats As SerpSummaryStats, topWords As IReadOnlyList(Of WordFrequencyItem), asMarkdown As Boolean) As String
            ' A null list is treated as empty, and null entries and failed pages are dropped
            ' before any statistics or clustering use them.
            Dim succeeded = If(results, New List(Of SerpPageResult)()).Where(Function(r) r IsNot Nothing AndAlso r.IsSuccess).ToList()
            If succeeded.Count = 0 Then
                ' Callers always get a string back; with nothing usable it is this notice instead
                ' of a draft.
                Return "解析成功サイトがまだありません。先に検索結果またはURLリストを解析してください。"
            End If

            ' A blank keyword falls back to a generic label, which is then used in the title, H1
            ' and summary headings.
            Dim topicLabel = If(String.IsNullOrWhiteSpace(keyword), "指定URL群の競合テーマ", keyword.Trim())
            ' Example: average 3200, median 2800 gives min = max(1000, 2800) = 2800 and max =
            ' max(3300, 3200) = 3300. The floor is 1000 and the range is always at least 500 wide.
            Dim recommendedMin = Math.Max(1000, Math.Min(stats.AverageBodyChars, stats.MedianBodyChars))
            Dim recommendedMax = Math.Max(recommendedMin + 500, Math.Max(stats.AverageBodyChars, stats.MedianBodyChars))
            ' CInt rounds to the nearest integer (halves go to even), then the result is clamped
            ' to 4..10: an average of 2.3 becomes 4, and 14.6 becomes 15 and then 10.
            Dim recommendedH2Count = Math.Max(4, Math.Min(10, CInt(stats.AverageH2Count)))
            ' The recommended H2 count also caps how many clusters reach the outline.
            Dim clusters = ClusterCommonH2Headings(succeeded, recommendedH2Count)
            Dim sb As New StringBuilder()

            If asMarkdown Then
                BuildMarkdownDraft(sb, topicLabel, succeeded, stats, topWords, recommendedMin, recommendedMax, clusters)
            Else
                BuildPlainTextDraft(sb, topicLabel, succeeded, stats, topWords, recommendedMin, recommendedMax, clusters)
            End If

            Return sb.ToString()
        End Function

        ' ─────────────────────────────────────────────────
        '  Markdown 構成案生成
        ' ─────────────────────────────────────────────────
        Private Shared Sub BuildMarkdownDraft(sb As StringBuilder, topicLabel As String, succeeded As List(Of SerpPageResult),
                                              stats As SerpSummaryStats, topWords As IReadOnlyList(Of WordFrequencyItem),
                                              recommendedMin As Integer, recommendedMax As Integer,
                                              clusters As List(Of HeadingCluster))
            sb.AppendLine("# 記事構成案たたき台：" & topicLabel)
            sb.AppendLine()

            ' --- リサーチサマリー ---
            sb.AppendLine("## 1. リサーチ結果サマリー（執筆の目安）")
            sb.AppendLine($"- **解析成功サイト数**：{stats.SuccessCount} / {stats.TotalTargets} サイト")
            sb.AppendLine($"- **目標本文文字数**：約 {recommendedMin:N0}〜{recommendedMax:N0} 文字（平均 {stats.AverageBodyChars:N0} / 中央値 {stats.MedianBodyChars:N0} / 最小 {stats.MinBodyChars:N0} / 最大 {stats.MaxBodyChars:N0}）")
            ' Clamps the average title length into 28..36.
            sb.AppendLine($"- **タイトル文字数目安**：約 {Math.Max(28, Math.Min(36, stats.AverageTitleChars))} 文字前後（SEO推奨 28〜34文字）")
            sb.AppendLine($"- **ディスクリプション目安**：約 {Math.Max(90, Math.Min(120, stats.AverageDescriptionChars))} 文字前後（推奨 90〜120文字）")
            sb.AppendLine($"- **見出し・画像目安**：H2 約 {stats.AverageH2Count:F1}個 / H3 約 {stats.AverageH3Count:F1}個 / 画像 約 {stats.AverageImageCount:F1}枚")
            sb.AppendLine()

            ' --- 共起語・キーワード ---
            sb.AppendLine("## 2. 必ず網羅したい重要キーワード・共起語候補（TOP20）")
            If topWords IsNot Nothing AndAlso topWords.Count > 0 Then
                ' At most 20 words, each shown with the number of sites it appeared on.
                Dim keywordLine = topWords.Take(20).Select(Function(w) $"`{w.Word}`({w.SiteCount}サイト)")
                sb.AppendLine(String.Join(" / ", keywordLine))
            Else
                sb.AppendLine("- （集計データなし）")
            End If
            sb.AppendLine()

            ' --- 構成案 ---
            sb.AppendLine("## 3. 推奨記事構成案（H1 / H2 / H3 たたき台）")
            sb.AppendLine()
            sb.AppendLine($"### 【H1 / 記事タイトル案】{topicLabel}の完全ガイド")
            sb.AppendLine("- **導入文（リード）**：検索意図への結論を先出しし、この記事を読むメリットを提示（200〜350文字）")
            sb.AppendLine()

            ' Numbering continues after the clusters, so with 5 clusters FAQ becomes H2-6 and the
            ' summary H2-7.
            Dim index As Integer = 1
            For Each item In clusters
                sb.AppendLine($"### H2-{index}. {item.RepresentativeText}  _(上位{item.SourceRanks.Count}サイトで言及)_")
                If item.ChildH3Samples.Count > 0 Then
                    ' Shows at most 3 of the up to 6 stored samples, in the order they were first
                    ' met across pages.
                    For Each h3 In item.ChildH3Samples.Take(3)
                        sb.AppendLine("  - **H3**：" & h3)
                    Next
                Else
                    ' Placeholder used when no H3 ever followed an H2 that joined this cluster.
                    sb.AppendLine("  - **H3**：具体例・手順・比較ポイント")
                End If
                index += 1
            Next
            sb.AppendLine($"### H2-{index}. よくある質問（FAQ）・注意点")
            sb.AppendLine("  - **H3**：初心者がつまずきやすいポイント")
            sb.AppendLine($"### H2-{index + 1}. まとめ：{topicLabel}のポイント総整理")
            sb.AppendLine("  - 記事全体の要点を3〜5点で整理し、次のアクション（CTA）へ誘導")
            sb.AppendLine()

            ' --- 参考見出し ---
            sb.AppendLine("## 4. 参考：上位サイトの見出し一覧（抜粋）")
            ' Takes the first 10 successful pages in input order; they are not re-sorted by rank
            ' here.
            For Each page In succeeded.Take(10)
                sb.AppendLine($"### {page.Rank}位：{page.DisplayTitle}（{page.BodyCharCount:N0}文字）")
                sb.AppendLine($"- URL: {page.Url}")
                ' Only levels up to 2 are listed, at most 12 per page; anything that is not level
                ' 1 is labelled H2.
                For Each h In page.Headings.Where(Function(x) x.Level <= 2).Take(12)
                    Dim prefix = If(h.Level = 1, "  - [H1] ", "  - [H2] ")
                    sb.AppendLine(prefix & h.Text)
                Next
                sb.AppendLine()
            Next
        End Sub

        ' ─────────────────────────────────────────────────
        '  プレーンテキスト構成案生成
        ' ─────────────────────────────────────────────────
        Private Shared Sub BuildPlainTextDraft(sb As StringBuilder, topicLabel As String, succeeded As List(Of SerpPageResult),
                                               stats As SerpSummaryStats, topWords As IReadOnlyList(Of WordFrequencyItem),
                                               recommendedMin As Integer, recommendedMax As Integer,
                                               clusters As List(Of HeadingCluster))
            ' Same four sections as the Markdown builder, but it leaves out the description target
            ' and the H3 lines under FAQ and summary, lists at most 10 reference headings per page
            ' and labels them with each heading's own TagName.
            sb.AppendLine("======================================================================")
            sb.AppendLine(" 記事構成案たたき台：" & topicLabel)
            sb.AppendLine("======================================================================")
            sb.AppendLine()

            sb.AppendLine("【1. リサーチ結果サマリー】")
            sb.AppendLine($"・解析成功サイト数：{stats.SuccessCount} / {stats.TotalTargets} サイト")
            sb.AppendLine($"・目標本文文字数　：約 {recommendedMin:N0}〜{recommendedMax:N0} 文字（平均 {stats.AverageBodyChars:N0} / 中央値 {stats.MedianBodyChars:N0} / 最小 {stats.MinBodyChars:N0} / 最大 {stats.MaxBodyChars:N0}）")
            sb.AppendLine($"・タイトル目安　　：約 {Math.Max(28, Math.Min(36, stats.AverageTitleChars))} 文字前後")
            sb.AppendLine($"・見出し／画像目安：H2 約 {stats.AverageH2Count:F1}個 / H3 約 {stats.AverageH3Count:F1}個 / 画像 約 {stats.AverageImageCount:F1}枚")
            sb.AppendLine()

            sb.AppendLine("【2. 重要キーワード・共起語候補（TOP20）】")
            If topWords IsNot Nothing AndAlso topWords.Count > 0 Then
                Dim keywordLine = topWords.Take(20).Select(Function(w) $"{w.Word}({w.SiteCount}サイト)")
                sb.AppendLine(String.Join("、", keywordLine))
            Else
                sb.AppendLine("（集計データなし）")
            End If
            sb.AppendLine()

            sb.AppendLine("【3. 推奨記事構成案（H1 / H2 / H3 たたき台）】")
            sb.AppendLine($"[H1] {topicLabel}の完全ガイド")
            sb.AppendLine("  └ 導入文：結論と読むメリットを簡潔に提示（200〜350文字）")
            sb.AppendLine()

            Dim index As Integer = 1
            For Each item In clusters
                sb.AppendLine($"[H2-{index}] {item.RepresentativeText}（上位{item.SourceRanks.Count}サイトで言及）")
                If item.ChildH3Samples.Count > 0 Then
                    For Each h3 In item.ChildH3Samples.Take(3)
                        sb.AppendLine("  ├─ [H3] " & h3)
                    Next
                Else
                    sb.AppendLine("  ├─ [H3] 具体例・手順・比較ポイント")
                End If
                index += 1
            Next
            sb.AppendLine($"[H2-{index}] よくある質問（FAQ）・注意点")
            sb.AppendLine($"[H2-{index + 1}] まとめ：{topicLabel}のポイント総整理")
            sb.AppendLine()

            sb.AppendLine("【4. 参考：上位サイトの主要見出し一覧】")
            For Each page In succeeded.Take(10)
                sb.AppendLine($"■ {page.Rank}位：{page.DisplayTitle}（{page.BodyCharCount:N0}文字）")
                sb.AppendLine("  URL: " & page.Url)
                For Each h In page.Headings.Where(Function(x) x.Level <= 2).Take(10)
                    sb.AppendLine($"  [{h.TagName}] {h.Text}")
                Next
                sb.AppendLine()
            Next
        End Sub

        ' ─────────────────────────────────────────────────
        '  H2 見出しのクラスタリング
        ' ─────────────────────────────────────────────────
        Private Shared Function ClusterCommonH2Headings(pages As List(Of SerpPageResult), maxClusters As Integer) As List(Of HeadingCluster)
            Dim clusters As New List(Of HeadingCluster)()

            ' Pages are walked in list order, so an earlier page founds a cluster and its heading
            ' text becomes the representative.
            For Each page In pages
                ' Reset for each page, so H3s before a page's first H2 are ignored and never
                ' attach to the previous page's cluster.
                Dim currentParent As HeadingCluster = Nothing

                For Each heading In page.Headings
                    If heading.Level = 2 Then
                        Dim headingTokens = ExtractHeadingTokens(heading.Text)
                        Dim matched = FindBestCluster(clusters, headingTokens, heading.Text)

                        If matched Is Nothing Then
                            ' No match was found, so this heading founds a new cluster and seeds
                            ' it with its own tokens.
                            matched = New HeadingCluster() With {.RepresentativeText = heading.Text}
                            For Each token In headingTokens
                                matched.Tokens.Add(token)
                            Next
                            clusters.Add(matched)
                        End If

                        matched.SourceRanks.Add(page.Rank)
                        currentParent = matched
                    ElseIf heading.Level = 3 AndAlso currentParent IsNot Nothing Then
                        ' Caps samples at six and skips case-insensitive duplicates; the builders
                        ' then show only the first three.
                        If currentParent.ChildH3Samples.Count < 6 AndAlso Not currentParent.ChildH3Samples.Any(Function(x) String.Equals(x, heading.Text, StringComparison.OrdinalIgnoreCase)) Then
                            currentParent.ChildH3Samples.Add(heading.Text)
                        End If
                    End If
                Next
            Next

            ' Most distinct pages first, and ties go to the cluster with the best (lowest) rank.
            ' Min is safe because every cluster received a rank when it was matched or created.
            Return clusters _
                .OrderByDescending(Function(c) c.SourceRanks.Count) _
                .ThenBy(Function(c) c.SourceRanks.Min()) _
                .Take(maxClusters) _
                .ToList()
        End Function

        ''' <summary>
        ''' An exact case-insensitive text match returns the first such cluster at once. Otherwise,
        ''' a candidate qualifies with Jaccard similarity of at least 0.34 or at least two shared
        ''' tokens. Example: {a,b,c} against {b,c,d,e} shares 2 of 5, giving 0.4, so it qualifies;
        ''' {a} against {a,b,c,d} gives 0.25 with one shared token, so it is rejected. Returns
        ''' Nothing when no cluster qualifies.
        ''' </summary>
        Private Shared Function FindBestCluster(clusters As List(Of HeadingCluster), tokens As HashSet(Of String), text As String) As HeadingCluster
            Dim result As HeadingCluster = Nothing
            Dim bestScore As Double = 0.0

            For Each cluster In clusters
                If String.Equals(cluster.RepresentativeText, text, StringComparison.OrdinalIgnoreCase) Then
                    Return cluster
                End If

                ' Headings without tokens can only join a cluster by exact text match.
                If tokens.Count = 0 OrElse cluster.Tokens.Count = 0 Then Continue For

                Dim common = Enumerable.Count(tokens, Function(t) cluster.Tokens.Contains(t))
                If common = 0 Then Continue For

                Dim union = tokens.Count + cluster.Tokens.Count - common
                ' VB's / yields a Double here; the Max guard keeps the divisor at least 1.
                Dim jaccard As Double = common / Math.Max(1, union)
                If jaccard >= 0.34 OrElse common >= 2 Then
                    ' The strict comparison means the earliest cluster wins ties; any qualifying
                    ' score is above the initial 0 because at least one token is shared.
                    If jaccard > bestScore Then
                        bestScore = jaccard
                        result = cluster
                    End If
                End If
            Next

            Return result
        End Function

        Private Shared Function ExtractHeadingTokens(text As String) As HashSet(Of String)
            Dim tokens As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
            If String.IsNullOrWhiteSpace(text) Then Return tokens

            ' NFKC folds full-width Latin letters and half-width katakana to standard forms first,
            ' so both spellings of a word produce the same lowercase token.
            For Each m As Match In TokenExtractRegex.Matches(text.Normalize(NormalizationForm.FormKC))
                tokens.Add(m.Value.ToLowerInvariant())
            Next
            Return tokens
        End Function

    End Class

End Namespace
