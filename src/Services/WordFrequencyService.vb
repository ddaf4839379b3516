' Ranks the words that recur across successfully fetched search-result pages, using regular
' expressions instead of a morphological analyser. AnalyzeFrequencies first builds a
' case-insensitive exclusion set from the query keyword and any custom words. For each page it
' passes two texts to ExtractAndAccumulate: the title plus headings, then the meta description
' plus body. ExtractAndAccumulate normalises the text, strips URLs and e-mail addresses, and runs
' four pattern passes; RegisterToken checks each match and adds it to a shared per-word
' WordAccumulator dictionary. The accumulated words are then filtered by site count and
' occurrences, sorted, cut to topN and turned into ranked WordFrequencyItem objects.
Imports System.Text
Imports System.Text.RegularExpressions
Imports SerpHeadingAnalyzer.Models

Namespace Services
''' <summary>
''' SERP 各サイトから抽出した見出し・本文テキストを解析し、
''' 全サイト横断で頻出する単語の SERP 出現サイト数や本文出現回数などを集計します。
''' 
''' <para>
''' 本クラスは「形態素解析を行わず、正規表現ベースで候補語を抽出する」方式です。
''' 日本語の文字種（漢字・カタカナ・英数字混在語）を正規表現で選択的に抽出し、
''' ストップワードとクエリキーワードを除外する軽量な戦略を採っています。
''' </para>
'''
''' <para>
''' 本クラスは UI へ依存せず、解析結果（List(Of WordFrequencyItem)）のみを返却します。
''' UI への描画は呼び出し側の責務です。
''' </para>
''' </summary>
Public Class WordFrequencyService

    ''' <summary>URL 検出用の事前コンパイル済み正規表現（<c>https?://</c> で開始する絶対 URL のみ対象）。</summary>
    Private Shared ReadOnly UrlRegex As New Regex(
        "https?://\S+", RegexOptions.IgnoreCase Or RegexOptions.Compiled)

    ''' <summary>E メールアドレス検出用の事前コンパイル済み正規表現。</summary>
    Private Shared ReadOnly EmailRegex As New Regex(
        "[\w\.\-]+@[\w\.\-]+\.[a-zA-Z]{2,}", RegexOptions.Compiled)
    ''' <summary>複合語（英数字＋漢字/カタカナ、漢字＋カタカナ、カタカナ＋漢字、漢字/カタカナ＋英数字）検出用の事前コンパイル済み正規表現。</summary>
    Private Shared ReadOnly CompoundRegex As New Regex(
        "(?:[A-Za-z][A-Za-z0-9\+\#\-]{1,12}[\u4E00-\u9FFF々ヶ\u30A1-\u30FA\u30FC]{1,8}|[\u4E00-\u9FFF々ヶ]{1,6}[\u30A1-\u30FA\u30FC]{2,10}|[\u30A1-\u30FA\u30FC]{2,10}[\u4E00-\u9FFF々ヶ]{1,6}|[\u4E00-\u9FFF々ヶ\u30A1-\u30FA\u30FC]{2,8}[A-Za-z][A-Za-z0-9\+\#]{1,8})",
        RegexOptions.Compiled)

    ''' <summary>漢字 2 文字以上の連続を検出する事前コンパイル済み正規表現（<c>々</c> / <c>ヶ</c> を含む）。</summary>
    Private Shared ReadOnly KanjiRegex As New Regex(
        "[\u4E00-\u9FFF々ヶ]{2,8}", RegexOptions.Compiled)

    ''' <summary>カタカナ 2 文字以上の連続を検出する事前コンパイル済み正規表現（長音符 <c>ー</c> を含む）。</summary>
    Private Shared ReadOnly KatakanaRegex As New Regex(
        "[\u30A1-\u30FA\u30FC]{2,16}", RegexOptions.Compiled)

    ''' <summary>英数字混在語（英字先頭、長さ 2〜24、後続は英数字・記号<c>+ # - .</c> 対応）を検出する事前コンパイル済み正規表現。</summary>
    Private Shared ReadOnly AlphaNumRegex As New Regex(
        "(?<![A-Za-z0-9])[A-Za-z][A-Za-z0-9\+\#\-\.]{1,23}(?![A-Za-z0-9])", RegexOptions.Compiled)

    ''' <summary>数字のみ（または数字と記号のみ）から成る語を検出する事前コンパイル済み正規表現。</summary>
    Private Shared ReadOnly DigitsOnlyRegex As New Regex(
        "^[0-9\.\-\+]+$", RegexOptions.Compiled)

    ''' <summary>クエリキーワード入力からトークン分割するためのセパレーター正規表現。</summary>
    ''' <remarks>
    ''' 半角・全角スペース、中黒、読点、カンマ、ピリオド、スラッシュ、縦棒、ハイフンを分割点とする。
    ''' </remarks>
    Private Shared ReadOnly QuerySplitRegex As New Regex(
        "[\s\u3000・、,./／\|｜\-]+", RegexOptions.Compiled)

    ''' <summary>頻出語解析から除外するストップワード辞書（日本語汎用語・記事ナビゲーション語・Web 定型語など）。</summary>
    Private Shared ReadOnly StopWords As HashSet(Of String) = CreateStopWords()

    ''' <summary>日本語の汎用語・記事ナビゲーション語・Web 定型語から成るストップワード辞書を生成します。</summary>
    ''' <returns>大文字小文字を区別しない <see cref="HashSet(Of String)"/> 辞書。</returns>
    Private Shared Function CreateStopWords() As HashSet(Of String)
        ' The list mixes generic Japanese nouns, site navigation labels, URL and HTML fragments,
        ' common English words and month abbreviations; any candidate whose lowercased form is in
        ' this list is discarded.
        Dim words As String() = {
            "こと", "もの", "ため", "よう", "それ", "これ", "あれ", "どれ", "ここ", "そこ",
            "どこ", "こちら", "そちら", "あちら", "どちら", "今回", "現在", "最初", "最後", "以上",
            "以下", "以外", "以内", "以前", "以降", "同時", "同様", "同様の", "場合", "状態",
            "状況", "部分", "内容", "方法", "手順", "必要", "可能", "利用", "使用", "確認",
            "設定", "実行", "選択", "表示", "入力", "出力", "作成", "追加", "削除", "変更",
            "更新", "保存", "開始", "終了", "対応", "対象", "詳細", "情報", "一覧", "目次",
            "概要", "まとめ", "解説", "紹介", "説明", "参考", "注意", "ポイント", "メリット", "デメリット",
            "おすすめ", "ランキング", "比較", "記事", "サイト", "ページ", "ブログ", "ウェブ", "ホーム", "トップ",
            "メニュー", "カテゴリ", "カテゴリー", "タグ", "検索", "結果", "関連", "最新", "人気", "新着",
            "記事一覧", "運営", "運営者", "会社概要", "お問い合わせ", "プライバシーポリシー", "利用規約", "免責事項", "著作権", "コピーライト",
            "シェア", "ツイート", "フォロー", "コメント", "プロフィール", "クリック", "タップ", "ボタン", "リンク", "画像",
            "写真", "動画", "テキスト", "データ", "サービス", "システム", "ツール", "ソフト", "アプリ", "ユーザー",
            "クライアント", "無料", "有料", "公式", "公式サイト", "限定", "特典", "登録", "会員登録", "ログイン",
            "新規登録", "ダウンロード", "インストール", "購入", "申込", "申し込み", "無料体験",
            "http", "https", "www", "com", "co", "jp", "net", "org", "html", "htm",
            "php", "xml", "amp", "utm", "src", "href", "alt", "img", "div", "span",
            "class", "style", "script", "copyright", "rights", "reserved", "all", "the", "and", "for",
            "with", "from", "this", "that", "you", "your", "are", "was", "were", "have",
            "has", "not", "but", "can", "will", "more", "read", "next", "prev", "back",
            "home", "menu", "search", "login", "sign", "jan", "feb", "mar", "apr", "may",
            "jun", "jul", "aug", "sep", "oct", "nov", "dec",
            "年", "月", "日", "時", "分", "秒", "円", "個", "件", "名",
            "人", "回", "度", "点", "平成", "令和", "昭和", "今日", "明日", "昨日",
            "今年", "来年", "昨年", "一つ", "二つ", "三つ", "一方", "一般", "一部", "全体",
            "基本", "具体的", "実際", "非常", "大変", "重要", "効果", "理由", "原因", "特徴",
            "種類", "違い", "意味", "問題", "課題", "解決", "改善", "向上", "増加", "減少",
            "影響", "関係", "目的", "時間", "期間", "費用", "料金", "価格", "金額", "予算",
            "無料版", "有料版", "初心者", "上級者", "専門家", "担当者", "企業", "個人", "法人", "自社",
            "他社", "日本", "国内", "海外", "世界", "全国", "東京", "大阪"}
        ' OrdinalIgnoreCase makes a scraped "HTTP" or "The" hit the lowercase entries, even though
        ' RegisterToken also lowercases keys.
        Return New HashSet(Of String)(words, StringComparer.OrdinalIgnoreCase)
    End Function

#Region "公開 API"

    ''' <summary>
    ''' SERP 各サイトの見出し・本文を頻出語分析にかけ、ランク順結果リストを返却します。
    ''' </summary>
    ''' <param name="pages">解析対象となる <see cref="SerpPageResult"/> のリスト。</param>
    ''' <param name="topN">返却する上位語の数量（ランク順先頭から <c>topN</c> 語、既定は 50）。</param>
    ''' <param name="excludeQueryKeyword">
    ''' 検索キーワード（クエリキーワード）。全体および分割トークンを
    ''' 頻出語ランキングから除外します（省略可）。
    ''' </param>
    ''' <param name="customExcludedWords">クエリ・分割トークン以外に頻出語分析から除外したいユーザー定義の単語リスト（省略可）。</param>
    ''' <returns>
    ''' <see cref="WordFrequencyItem"/> の List（ランク順にソートされ、先頭が最上位）。
    ''' 解析対象が無い場合やすべて除外された場合は空リスト。
    ''' </returns>
    Public Function AnalyzeFrequencies(pages As IReadOnlyList(Of SerpPageResult),
                                       Optional topN As Integer = 50,
                                       Optional excludeQueryKeyword As String = "",
                                       Optional customExcludedWords As IEnumerable(Of String) = Nothing) As List(Of WordFrequencyItem)

        ' Null entries and pages with IsSuccess False are dropped here, so site indices and
        ' TotalSuccessSites refer only to this filtered list.
        Dim successPages = pages.Where(Function(p) p IsNot Nothing AndAlso p.IsSuccess).ToList()
        If successPages.Count = 0 Then Return New List(Of WordFrequencyItem)()

        ' クエリキーワードの分割トークンをストップワード化するためのセットを構築
        Dim queryExclusions = BuildQueryExclusionSet(excludeQueryKeyword)

        ' ユーザー定義の除外語
        If customExcludedWords IsNot Nothing Then
            ' Custom words go into the same set as the query tokens, after NFKC normalisation,
            ' trimming and lowercasing, so they are matched the way RegisterToken builds its keys.
            For Each w In customExcludedWords
                If Not String.IsNullOrWhiteSpace(w) Then
                    queryExclusions.Add(w.Normalize(NormalizationForm.FormKC).Trim().ToLowerInvariant())
                End If
            Next
        End If

        ' ── 集計バッファ ──
        ' キー: 単語（小文字）; 値: 単語情報バッファ
        Dim accumulators As New Dictionary(Of String, WordAccumulator)(StringComparer.OrdinalIgnoreCase)

        ' siteIdx is the position in successPages and is what WordAccumulator.SiteIndices stores
        ' to count distinct pages.
        For siteIdx = 0 To successPages.Count - 1
            Dim page = successPages(siteIdx)

            ' ── 見出し連結（タイトル + 多階層見出しテキスト）──
            Dim headingBuf As New StringBuilder()
            If Not String.IsNullOrWhiteSpace(page.PageTitle) Then
                headingBuf.AppendLine(page.PageTitle)
            End If
            ' Each heading is written on its own line; no extraction pattern matches a newline, so
            ' words at the end of one heading and the start of the next can never merge into a
            ' single token.
            For Each h In page.Headings
                headingBuf.AppendLine(h.Text)
            Next
            ' The page title is counted in the heading pass, so words in it raise
            ' HeadingOccurrences as well as TotalOccurrences.
            ExtractAndAccumulate(headingBuf.ToString(), siteIdx, isHeading:=True, queryExclusions, accumulators)

            ' ── メタディスクリプション + 本文テキストの取得 ──
            Dim bodyBuf As New StringBuilder()
            If Not String.IsNullOrWhiteSpace(page.MetaDescription) Then
                bodyBuf.AppendLine(page.MetaDescription)
            End If
            If Not String.IsNullOrWhiteSpace(page.BodyText) Then
                bodyBuf.AppendLine(page.BodyText)
            End If
            ' The meta description is treated as body text, so it adds only to TotalOccurrences
            ' and site coverage.
            ExtractAndAccumulate(bodyBuf.ToString(), siteIdx, isHeading:=False, queryExclusions, accumulators)
        Next

        ' ── 最低出現サイト数のしきい値の決定 ──
        ' 総サイト数が少ない場合は 1 サイトのみの語も対象とする
        ' SERP が 3 サイト以上の場合は、1 サイトのみの語を除外する
        Dim totalSuccess = successPages.Count
        ' With 5 successful pages a word must appear on at least 2 of them; with 1 or 2 pages, a
        ' word found on a single page is allowed.
        Dim minSites As Integer = If(totalSuccess >= 3, 2, 1)

        ' ── フィルタリング（SERP 出現サイト数 minSites 以上かつ総出現回数 2 回以上）──
        Dim filtered = accumulators.Values _
            .Where(Function(a) a.SiteIndices.Count >= minSites AndAlso a.TotalOccurrences >= 2) _
            .ToList()

        ' 条件に該当する語が少ない場合は、全体出現回数 2 回以上のものへ条件緩和
        If filtered.Count < Math.Min(15, topN) Then
            ' Relaxation happens when fewer than Math.Min(15, topN) words pass, for example fewer
            ' than 15 with the default topN of 50. The site-count requirement is then dropped
            ' entirely. If topN is 0 or negative this branch never runs.
            filtered = accumulators.Values _
                .Where(Function(a) a.TotalOccurrences >= 2) _
                .ToList()
        End If

        ' ── ソート ──
        ' 順序優先度: 1) 出現 SERP サイト数 2) 見出し出現数 3) 総出現回数 4) 文字数の長さ 5) 語彙の序数順
        Dim ordered = filtered _
            .OrderByDescending(Function(a) a.SiteIndices.Count) _
            .ThenByDescending(Function(a) a.HeadingOccurrences) _
            .ThenByDescending(Function(a) a.TotalOccurrences) _
            .ThenByDescending(Function(a) a.Key.Length) _
            .ThenBy(Function(a) a.Key, StringComparer.Ordinal) _
            .Take(Math.Max(1, topN)) _
            .ToList()

        ' ── Models への変換 ──
        Dim items As New List(Of WordFrequencyItem)(ordered.Count)
        ' Ranks are consecutive from 1 in sorted order. Because the last sort key is the word
        ' itself compared ordinally, ties are broken the same way on every run.
        Dim rank = 1
        For Each acc In ordered
            items.Add(New WordFrequencyItem() With {
                .Rank = rank,
                .Word = acc.GetPreferredDisplayWord(),
                .Category = acc.Category,
                .SiteCount = acc.SiteIndices.Count,
                .TotalSuccessSites = totalSuccess,
                .TotalOccurrences = acc.TotalOccurrences,
                .HeadingOccurrences = acc.HeadingOccurrences
            })
            rank += 1
        Next
        Return items
    End Function

#End Region

#Region "語抽出・集計処理（内部）"

    ''' <summary>
    ''' テキストから抽出パターンに従って語の候補抽出・検証を行い、
    ''' 集計バッファ辞書への積算を行います。
    ''' </summary>
    ''' <remarks>
    ''' 抽出の順序:
    ''' 1) 複合語（英数字＋漢字/カタカナ、漢字＋カタカナ、カタカナ＋漢字、漢字/カタカナ＋英数字）
    ''' 2) 漢字連続 2~8 文字
    ''' 3) カタカナ連続 2~16 文字（長音符を含む）
    ''' 4) 英数字混在 2~24 文字
    ''' </remarks>
    Private Shared Sub ExtractAndAccumulate(rawText As String,
                                            siteIdx As Integer,
                                            isHeading As Boolean,
                                            queryExclusions As HashSet(Of String),
                                            accumulators As Dictionary(Of String, WordAccumulator))

        ' A page with no meta description and no body text produces an empty buffer and
        ' contributes nothing here.
        If String.IsNullOrWhiteSpace(rawText) Then Return

        ' 正規化処理
        Dim normalized = rawText.Normalize(NormalizationForm.FormKC)

        ' URL / E メールアドレスを除去
        normalized = UrlRegex.Replace(normalized, " ")
        ' Matches are replaced with a space rather than removed, so the text on either side of a
        ' URL or address cannot join into a new token.
        normalized = EmailRegex.Replace(normalized, " ")

        ' 1) 複合語
        For Each m As Match In CompoundRegex.Matches(normalized)
            ' The passes overlap. For "データ分析", the compound pass registers the whole string, the
            ' kanji pass then registers "分析" separately, and the katakana pass registers "データ",
            ' which the stop list rejects. The same characters can therefore count toward several
            ' words.
            RegisterToken(m.Value, "複合語", siteIdx, isHeading, queryExclusions, accumulators)
        Next

        ' 2) 漢字連続 2~8 文字
        For Each m As Match In KanjiRegex.Matches(normalized)
            ' Normalising to NFKC before these passes turns full-width Latin letters into ASCII
            ' and half-width katakana into full-width forms, so the fixed character ranges in the
            ' patterns can match them.
            RegisterToken(m.Value, "漢字", siteIdx, isHeading, queryExclusions, accumulators)
        Next

        ' 3) カタカナ 2~16 文字
        For Each m As Match In KatakanaRegex.Matches(normalized)
            RegisterToken(m.Value, "カタカナ", siteIdx, isHeading, queryExclusions, accumulators)
        Next

        ' 4) 英数字混在 2~24 文字（前後のピリオド・ハイフンはトリミング）
        For Each m As Match In AlphaNumRegex.Matches(normalized)
            ' The pattern allows trailing periods and hyphens, so "Node.js." at the end of a
            ' sentence becomes "Node.js" after trimming.
            RegisterToken(m.Value.Trim("."c, "-"c), "英数字", siteIdx, isHeading, queryExclusions, accumulators)
        Next

    End Sub

    ''' <summary>
    ''' 単語候補の検証を行い、集計バッファ辞書へ積算する。
    ''' </summary>
    Private Shared Sub RegisterToken(rawToken As String,
                                     category As String,
                                     siteIdx As Integer,
                                     isHeading As Boolean,
                                     queryExclusions As HashSet(Of String),
                                     accumulators As Dictionary(Of String, WordAccumulator))

        ' Tokens arrive already matched by a pattern, but the length check below is still needed
        ' because trimming in the caller can shorten a match.
        If String.IsNullOrWhiteSpace(rawToken) Then Return

        Dim token = rawToken.Trim()

        ' 長さ候補フィルタ（2 〜 24 文字）
        If token.Length < 2 OrElse token.Length > 24 Then Return

        ' 数字のみの語、同一文字の繰り返しのみの語を除外
        If DigitsOnlyRegex.IsMatch(token) Then Return
        ' Runs of one repeated character, such as "ーー" or "aa", are rejected; so are tokens made
        ' only of digits and signs, such as "3.14".
        If token.All(Function(c) c = token(0)) Then Return

        ' 単語名キー（ストップワード辞書等の一貫参照時のため小文字）
        Dim key = token.ToLowerInvariant()

        ' ストップワードフィルタリング
        If StopWords.Contains(key) Then Return

        ' クエリキーワードから派生した語の除外
        If queryExclusions.Contains(key) Then Return

        ' accumulator への積算
        Dim acc As WordAccumulator = Nothing
        ' A word keeps the category of its first match. The only later change is an upgrade to
        ' "複合語", which can happen when a kanji-only match was seen on an earlier page and the same
        ' word later matches the compound pattern.
        If Not accumulators.TryGetValue(key, acc) Then
            acc = New WordAccumulator() With {.Key = key, .Category = category}
            accumulators(key) = acc
        Else
            ' 新たに複合語として抽出された場合は複合語を優先
            If category = "複合語" AndAlso acc.Category <> "複合語" Then
                acc.Category = "複合語"
            End If
        End If
        ' Every match counts, including repeats within one page; HeadingOccurrences is a subset of
        ' this total.
        acc.TotalOccurrences += 1
        If isHeading Then acc.HeadingOccurrences += 1
        ' Adding to the HashSet is idempotent, so repeated hits on the same page leave the site
        ' count unchanged.
        acc.SiteIndices.Add(siteIdx)
        ' The surface form keeps its original case (trimmed, not lowercased), so the display word
        ' can be "AI" even though the key is "ai".
        acc.AddSurface(token)
    End Sub

    ''' <summary>
    ''' 検索キーワードをトークン分割した除外語セットを構築します。
    ''' </summary>
    ''' <param name="queryKeyword">SEO 検索キーワードの文字列</param>
    ''' <returns>除外語の小文字セットを返却します。</returns>
    Private Shared Function BuildQueryExclusionSet(queryKeyword As String) As HashSet(Of String)
        ' The set is created even when no keyword is given, so callers can always add custom words
        ' to it.
        Dim exclusions As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        If String.IsNullOrWhiteSpace(queryKeyword) Then Return exclusions

        ' キーワード全体を除外語として追加
        Dim full = queryKeyword.Normalize(NormalizationForm.FormKC).Trim()
        ' The whole keyword is added whatever its length, while split tokens must be at least 2
        ' characters long.
        exclusions.Add(full.ToLowerInvariant())

        ' 正規化後、セパレーター正規表現でトークン分割して除外語を追加
        Dim parts = QuerySplitRegex.Split(full)
        ' Example: "Python 入門・基礎" adds "python 入門・基礎", "python", "入門" and "基礎".
        For Each p In parts
            Dim t = p.Trim()
            ' This skips single characters and the empty strings that Split returns when the
            ' keyword starts or ends with a separator.
            If t.Length >= 2 Then
                exclusions.Add(t.ToLowerInvariant())
            End If
        Next

        Return exclusions
    End Function

#End Region

#Region "集計バッファ（内部クラス）"

    ''' <summary>
    ''' 単語ごとの出現回数・SERP 出現サイトの重複排除・表記の集計を行う内部コンテナ。
    ''' </summary>
    ''' <remarks>
    ''' SiteIndices は <see cref="HashSet(Of Integer)"/> のため、
    ''' 同一サイトの複数箇所での出現は単一サイトとしてカウントします。
    ''' </remarks>
    Private Class WordAccumulator
        ''' <summary>単語（小文字化されたキー）。</summary>
        Public Property Key As String = String.Empty
        ''' <summary>語の種別（<c>複合語</c> / <c>漢字</c> / <c>カタカナ</c> / <c>英数字</c>）。</summary>
        Public Property Category As String = String.Empty
        ''' <summary>総出現回数の累計。</summary>
        Public Property TotalOccurrences As Integer
        ''' <summary>総出現回数のうち見出し領域に属するものの累計。</summary>
        Public Property HeadingOccurrences As Integer
        ''' <summary>当該単語が出現する SERP サイトのインデックス（自動で重複排除）。</summary>
        Public ReadOnly Property SiteIndices As New HashSet(Of Integer)
        ''' <summary>実際に出現した表記ごとの出現回数（例: <c>AI</c> vs <c>ai</c>）。</summary>
        Public ReadOnly Property SurfaceCounts As New Dictionary(Of String, Integer)(StringComparer.Ordinal)

        ''' <summary>出現した表記を加算します。</summary>
        Public Sub AddSurface(surface As String)
            Dim c As Integer = 0
            ' When the surface is new, TryGetValue leaves c at 0, so the first call stores 1.
            SurfaceCounts.TryGetValue(surface, c)
            SurfaceCounts(surface) = c + 1
        End Sub

        ''' <summary>最多出現の表記を表示単語として返却します。</summary>
        ''' <returns>最多出現の表記。未登録時は小文字キーを返却。</returns>
        Public Function GetPreferredDisplayWord() As String
            Dim best As String = Key
            ' The starting value of -1 lets the first entry win even if its count were 0, so any
            ' stored surface beats the Key fallback.
            Dim bestCount As Integer = -1
            For Each kvp In SurfaceCounts
                ' Because the comparison is strict, a tie keeps the surface that was reached first
                ' in enumeration; for example, "AI" ×3 against "ai" ×3 keeps whichever appears
                ' first.
                If kvp.Value > bestCount Then
                    bestCount = kvp.Value
                    best = kvp.Key
                End If
            Next
            Return best
        End Function
    End Class

#End Region

End Class
End Namespace
