' Builds export text for search-result pages and word-frequency items. It writes comparison and
' heading tables as CSV files or as tab-separated strings for the clipboard, and heading outlines
' as Markdown. Each table has one builder that takes the delimiter as a parameter, and every cell
' passes through JoinRow, EscapeField and NeutralizeFormulaPrefix. All file output goes through
' WriteAllTextSafely, which creates the parent folder and writes UTF-8 with a BOM. Any exception
' it raises goes to the caller unhandled.
Option Strict On
Option Explicit On

Imports System.IO
Imports System.Text
Imports SerpHeadingAnalyzer.Models

Namespace Services
    ''' <summary>
    ''' CSV／Markdownファイルおよびクリップボード向けテキストの組み立てを担うサービス。
    ''' </summary>
    Public NotInheritable Class ExportService
        ' Excel で日本語を正しく認識させるため UTF-8 BOM 付きで出力する。
        Private Shared ReadOnly Utf8BomEncoding As New UTF8Encoding(True)

        Private Sub New()
        End Sub

        ''' <summary>比較データをCSVファイルに保存する（カンマ区切り）。</summary>
        Public Shared Sub SaveComparisonCsv(filePath As String, results As IReadOnlyList(Of SerpPageResult))
            ' The CSV and TSV forms differ only in delimiter, so the comparison column order is
            ' defined once, in BuildComparisonDelimited.
            WriteAllTextSafely(filePath, BuildComparisonDelimited(results, ","c))
        End Sub

        ''' <summary>比較テーブル全体をTSV文字列で構築する（タブ区切り・見出し付き、クリップボード用）。</summary>
        Public Shared Function BuildComparisonTsv(results As IReadOnlyList(Of SerpPageResult)) As String
            Return BuildComparisonDelimited(results, ControlChars.Tab)
        End Function

        ''' <summary>比較テーブル本体を指定デリミタで構築する共通処理。</summary>
        Private Shared Function BuildComparisonDelimited(results As IReadOnlyList(Of SerpPageResult),
                                                         delimiter As Char) As String
            Dim sb As New StringBuilder()

            ' ヘッダー行
            sb.AppendLine(JoinRow(delimiter, New String() {
                                  "順位", "状態", "タイトル", "タイトル文字数",
                                  "メタディスクリプション", "説明文字数", "本文文字数",
                                  "画像枚数", "H1数", "H2数", "H3数",
                                  "ドメイン", "URL", "エラー詳細"}))

            ' A Nothing results list still yields the header row, so the output is never empty.
            If results IsNot Nothing Then
                For Each r As SerpPageResult In results
                    ' Field order must match the header array above. Failed pages still get a row,
                    ' carrying their StatusText and ErrorMessage.
                    sb.AppendLine(JoinRow(delimiter, New String() {
                                          r.Rank.ToString(), r.StatusText, r.DisplayTitle,
                                          r.TitleCharCount.ToString(),
                                          r.MetaDescription, r.DescriptionCharCount.ToString(),
                                          r.BodyCharCount.ToString(),
                                          r.ImageCount.ToString(),
                                          r.H1Count.ToString(),
                                          r.H2Count.ToString(),
                                          r.H3Count.ToString(),
                                          r.Domain, r.Url, r.ErrorMessage}))
                Next
            End If

            Return sb.ToString()
        End Function

        ''' <summary>成功したページの見出し構成をCSVファイルに保存する（カンマ区切り）。</summary>
        Public Shared Sub SaveHeadingsCsv(filePath As String, results As IReadOnlyList(Of SerpPageResult))
            Dim sb As New StringBuilder()
            sb.AppendLine(JoinRow(","c, New String() {
                                  "順位", "サイトタイトル", "タグ", "見出しテキスト", "見出し文字数", "ドメイン", "URL"}))
            If results IsNot Nothing Then
                For Each r As SerpPageResult In results
                    ' Only successful pages contribute, one row per heading, so a successful page
                    ' with no headings adds no row; this table is always comma-separated.
                    If r.IsSuccess Then
                        For Each h As HeadingItem In r.Headings
                            sb.AppendLine(JoinRow(","c, New String() {
                                                  r.Rank.ToString(), r.DisplayTitle, h.TagName, h.Text,
                                                  h.CharCount.ToString(), r.Domain, r.Url}))
                        Next
                    End If
                Next
            End If
            WriteAllTextSafely(filePath, sb.ToString())
        End Sub

        ''' <summary>全ページの見出し構成をMarkdown文字列で構築する。</summary>
        Public Shared Function BuildHeadingsMarkdown(results As IReadOnlyList(Of SerpPageResult)) As String
            Dim sb As New StringBuilder()
            ' A Nothing list returns empty; Nothing entries inside the list are skipped by
            ' AppendSingleSiteHeadingsMarkdown.
            If results Is Nothing Then Return String.Empty
            For Each r As SerpPageResult In results
                AppendSingleSiteHeadingsMarkdown(sb, r)
            Next
            Return sb.ToString()
        End Function

        ''' <summary>単一ページの見出し構成をMarkdown文字列で構築する。</summary>
        Public Shared Function BuildSingleSiteHeadingsMarkdown(page As SerpPageResult) As String
            If page Is Nothing Then Return String.Empty
            Dim sb As New StringBuilder()
            AppendSingleSiteHeadingsMarkdown(sb, page)
            Return sb.ToString()
        End Function

        ''' <summary>1サイト分の見出し構成Markdownを組み立てる（セクション見出し＋スペース2つインデント付箇条書き）。</summary>
        Private Shared Sub AppendSingleSiteHeadingsMarkdown(sb As StringBuilder, r As SerpPageResult)
            If r Is Nothing Then Return
            ' {2:N0} adds thousands separators in the current culture; for example, BodyCharCount
            ' 12345 prints as 12,345 where the separator is a comma.
            sb.AppendLine(String.Format("## {0}位：{1}（{2:N0}文字）", r.Rank, r.DisplayTitle, r.BodyCharCount))
            sb.AppendLine("- URL: " & r.Url)
            ' Failed pages get only the URL and status lines, plus a blank line so the next
            ' section stays separate.
            If Not r.IsSuccess Then
                sb.AppendLine("- 状態: " & r.StatusText & " " & r.ErrorMessage)
                sb.AppendLine()
                Return
            End If
            For Each h As HeadingItem In r.Headings
                ' The indent is two spaces per level below 1: Level 1 gives none and Level 3 gives
                ' four, so H3 items nest under H2. Math.Max stops Level 0 or below from passing a
                ' negative count to the String constructor, which would throw.
                Dim indent As String = New String(" "c, Math.Max(0, (h.Level - 1) * 2))
                sb.AppendLine(String.Format("{0}- [{1}] {2}", indent, h.TagName, h.Text))
            Next
            sb.AppendLine()
        End Sub

        ''' <summary>単語出現頻度データをCSVファイルに保存する（カンマ区切り）。</summary>
        Public Shared Sub SaveWordFrequencyCsv(filePath As String, items As IReadOnlyList(Of WordFrequencyItem))
            WriteAllTextSafely(filePath, BuildWordFrequencyDelimited(items, ","c))
        End Sub

        ''' <summary>単語出現頻度テーブル全体をTSV文字列で構築する（タブ区切り・見出し付き）。</summary>
        Public Shared Function BuildWordFrequencyTsv(items As IReadOnlyList(Of WordFrequencyItem)) As String
            Return BuildWordFrequencyDelimited(items, ControlChars.Tab)
        End Function

        ''' <summary>単語出現頻度テーブル本体を指定デリミタで構築する共通処理。</summary>
        Private Shared Function BuildWordFrequencyDelimited(items As IReadOnlyList(Of WordFrequencyItem),
                                                            delimiter As Char) As String
            Dim sb As New StringBuilder()
            sb.AppendLine(JoinRow(delimiter, New String() {
                                  "順位", "キーワード", "種別", "出現サイト数", "対象サイト数",
                                  "出現率(%)", "総出現回数", "見出し内出現回数"}))
            If items IsNot Nothing Then
                For Each it As WordFrequencyItem In items
                    ' SiteCoveragePercent is formatted with F1, so 66.666 becomes 66.7. The
                    ' decimal separator follows the current culture, and a comma separator makes
                    ' EscapeField quote the CSV field.
                    sb.AppendLine(JoinRow(delimiter, New String() {
                                          it.Rank.ToString(), it.Word, it.Category,
                                          it.SiteCount.ToString(),
                                          it.TotalSuccessSites.ToString(),
                                          it.SiteCoveragePercent.ToString("F1"),
                                          it.TotalOccurrences.ToString(),
                                          it.HeadingOccurrences.ToString()}))
                Next
            End If
            Return sb.ToString()
        End Function

        ''' <summary>任意のテキストをそのままファイルに保存する。Nothing は空文字として扱う。</summary>
        Public Shared Sub SaveTextDocument(filePath As String, content As String)
            WriteAllTextSafely(filePath, If(content, String.Empty))
        End Sub

        ''' <summary>親フォルダが無ければ作成し、UTF-8 BOM付きでファイルに書き込む。</summary>
        Private Shared Sub WriteAllTextSafely(filePath As String, content As String)
            ' A bare file name gives an empty directory, so folder creation is skipped and the
            ' file is written relative to the current directory.
            Dim parent As String = Path.GetDirectoryName(filePath)
            If Not String.IsNullOrEmpty(parent) AndAlso Not Directory.Exists(parent) Then
                Directory.CreateDirectory(parent)
            End If

            ' 書き込み権限の問題に素早く気づけるようにFileStream経由で書く。
            Using fs As New FileStream(filePath, FileMode.Create, FileAccess.Write, FileShare.None)
                ' FileMode.Create truncates an existing file, and FileShare.None makes opening
                ' fail with an IOException while another process holds the file. The writer emits
                ' the BOM before the content, and disposing it flushes and closes fs.
                Using sw As New StreamWriter(fs, Utf8BomEncoding)
                    sw.Write(content)
                End Using
            End Using
        End Sub

        ''' <summary>
        ''' 各フィールドをエスケープし、指定デリミタで連結する共通ヘルパー。
        ''' </summary>
        Private Shared Function JoinRow(delimiter As Char, fields As IEnumerable(Of String)) As String
            ' Each field is escaped for the same delimiter that joins the fields.
            Return String.Join(delimiter.ToString(), fields.Select(Function(f) EscapeField(f, delimiter)))
        End Function

        ''' <summary>
        ''' フィールドが区切り文字・改行・ダブルクオートを含む場合にエスケープして返す。
        ''' カンマ区切りは RFC 4180、タブ区切りはシート貼付き時の崩れを避けスペース置換。
        ''' </summary>
        Private Shared Function EscapeField(value As String, delimiter As Char) As String
            ' Formula neutralizing runs before quoting, so =SUM(A1) becomes '=SUM(A1); it is then
            ' quoted only if it also contains a delimiter, a quote or a line break.
            Dim v As String = NeutralizeFormulaPrefix(If(value, String.Empty))
            ' For TSV, CR LF is replaced before lone CR and LF, so a Windows line break becomes
            ' one space rather than two; embedded tabs also become spaces, and nothing is quoted.
            If delimiter = ControlChars.Tab Then
                ' TSV は行区切りになる改行をスペースに置換する（クオートでは防げない）。
                Return v.Replace(vbCrLf, " ").Replace(vbCr, " ").Replace(vbLf, " ").Replace(vbTab, " ")
            End If

            ' CSV quoting doubles inner quotes and wraps the field; for example, say "hi", ok
            ' becomes "say ""hi"", ok".
            If v.IndexOf(delimiter) >= 0 OrElse v.IndexOf(""""c) >= 0 OrElse v.IndexOf(ControlChars.Lf) >= 0 OrElse v.IndexOf(ControlChars.Cr) >= 0 Then
                Return """" & v.Replace("""", """""") & """"
            End If
            Return v
        End Function

        ''' <summary>
        ''' 表計算ソフトで貼り付け・保存した際に数式として解釈されてしまう先頭文字を無効化する。
        ''' 一般的な対策として、先頭に ' を差し込んで文字列として扱わせる。
        ''' </summary>
        Private Shared Function NeutralizeFormulaPrefix(value As String) As String
            If String.IsNullOrEmpty(value) Then Return value
            ' Only the first character is checked, so text such as -5 is also written as '-5; a
            ' value starting with CR or a tab gets the apostrophe before the TSV space replacement
            ' runs.
            Select Case value(0)
                Case "="c, "+"c, "-"c, "@"c, ControlChars.Cr, ControlChars.Tab
                    Return "'" & value
            End Select
            Return value
        End Function

    End Class

End Namespace
