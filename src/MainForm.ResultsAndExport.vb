' Turns the analyzed page results into what the form shows and exports. The active result set is
' filtered, summary statistics are computed, and then the comparison grid, heading tree,
' word-frequency grid and outline draft are rebound in a fixed order, because later steps read the
' fields that earlier ones set. The shared fields _currentResults, _currentStats and
' _currentWordFreqs, plus the outline text box, are the source for every copy and save command.
' Style handlers color grid rows and tree nodes by status, coverage and heading level. Saves share
' one dialog, one file-name builder and one exception wrapper, and copies share one clipboard
' helper, so successes are reported in the footer the same way.
Imports System.ComponentModel
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports DevExpress.Utils
Imports System.IO
Imports System.Text
Imports DevExpress.XtraTreeList
Imports SerpHeadingAnalyzer.Models
Imports SerpHeadingAnalyzer.Services

Partial Public Class MainForm

    ' ===== 結果バインド =====
    Private Sub ApplyActiveResultFiltersAndBind()
        ' _allAnalyzedResults stays untouched and only a filtered copy is bound, so restoring
        ' excluded sites can rebind the full set. Null entries, URLs the user excluded and domains
        ' excluded in settings are all dropped here.
        Dim activeResults = _allAnalyzedResults.
            Where(Function(r) r IsNot Nothing AndAlso
                  Not _excludedSiteUrls.Contains(r.Url) AndAlso
                  Not IsDomainExcludedBySettings(r.Domain)).
            ToList()

        ' This counts the excluded URL set itself, not how many results the filter actually
        ' removed.
        Dim excludedCount = _excludedSiteUrls.Count
        bbiTabRestoreExcludedSites.Visibility = If(excludedCount > 0, BarItemVisibility.Always, BarItemVisibility.Never)
        ' The caption is refreshed only while the button is visible; when it is hidden a stale
        ' count is never seen.
        If excludedCount > 0 Then
            bbiTabRestoreExcludedSites.Caption = String.Format("除外サイトを復元 ({0}件)", excludedCount)
        End If

        BindAllResults(activeResults)
    End Sub

    Private Sub BindAllResults(results As List(Of SerpPageResult))
        ' A null argument becomes an empty list, so every later step and each EnsureHasResults
        ' check can read Count without a null test.
        _currentResults = If(results, New List(Of SerpPageResult)())
        ' Stats must be computed before the summary bar and the outline draft, because both read
        ' _currentStats.
        _currentStats = SummaryStatsService.Calculate(_currentResults)
        UpdateSummaryBarText()

        gridComparison.DataSource = New BindingList(Of SerpPageResult)(_currentResults)
        viewComparison.RefreshData()

        treeHeadings.DataSource = SummaryStatsService.BuildHeadingTreeNodes(_currentResults)
        treeHeadings.RefreshDataSource()
        ' The tree opens only to the first level, leaving deeper heading nodes collapsed.
        treeHeadings.ExpandToLevel(1)

        ' Word frequencies are rebuilt before the outline, because the outline generator reads
        ' _currentWordFreqs.
        RefreshWordFrequencyAndOutline()
        UpdateCommandAvailability()
    End Sub

    Private Sub UpdateSummaryBarText()
        ' Three states are shown: placeholders when there are no stats or no targets, full figures
        ' when at least one page succeeded, and a zero-success line that still shows the target
        ' total.
        If _currentStats Is Nothing OrElse _currentStats.TotalTargets = 0 Then
            lblSummaryBar.Text = "<color=#64748B>解析成功:</color> <b>- / -</b>  <color=#CBD5E1>｜</color>  <color=#64748B>平均文字数:</color> <b>-</b>  <color=#CBD5E1>｜</color>  <color=#64748B>中央値:</color> <b>-</b>  <color=#CBD5E1>｜</color>  <color=#64748B>範囲:</color> <b>- 〜 -</b>"
            lblSummaryBar.ToolTip = "解析を実行すると、成功件数・本文文字数の平均値・中央値・範囲と平均H2数・平均画像数などの詳細が表示されます。"
            bsiSummaryBadge.Caption = "解析結果：0件"
            Return
        End If

        ' ステータスバッジ（常に更新）
        bsiSummaryBadge.Caption = $"解析結果：成功 {_currentStats.SuccessCount} / {_currentStats.TotalTargets}件"

        ' Body-character figures use N0, so an average of 1234.5 shows as "1,235"; H2, H3 and
        ' image averages use F1 and keep one decimal.
        If _currentStats.SuccessCount > 0 Then
            ' RichText（バー直表示用）
            lblSummaryBar.Text = $"<color=#64748B>解析成功:</color> <b>{_currentStats.SuccessCount} / {_currentStats.TotalTargets}</b>  <color=#CBD5E1>｜</color>  <color=#64748B>平均文字数:</color> <b>{_currentStats.AverageBodyChars:N0}文字</b>  <color=#CBD5E1>｜</color>  <color=#64748B>中央値:</color> <b>{_currentStats.MedianBodyChars:N0}文字</b>  <color=#CBD5E1>｜</color>  <color=#64748B>範囲:</color> <b>{_currentStats.MinBodyChars:N0} 〜 {_currentStats.MaxBodyChars:N0}</b>"
            lblSummaryBar.ToolTip =
                $"解析成功：{_currentStats.SuccessCount} / {_currentStats.TotalTargets} 件（失敗 {_currentStats.FailedCount} 件）" & ControlChars.CrLf &
                $"本文文字数：平均 {_currentStats.AverageBodyChars:N0}文字 ／ 中央値 {_currentStats.MedianBodyChars:N0}文字 ／ 範囲 {_currentStats.MinBodyChars:N0}〜{_currentStats.MaxBodyChars:N0}文字" & ControlChars.CrLf &
                $"タイトル平均：{_currentStats.AverageTitleChars}文字 ／ メタ説明平均：{_currentStats.AverageDescriptionChars}文字" & ControlChars.CrLf &
                $"H2平均：{_currentStats.AverageH2Count:F1}件 ／ H3平均：{_currentStats.AverageH3Count:F1}件 ／ 画像平均：{_currentStats.AverageImageCount:F1}枚"
        Else
            ' With no successful page, the numeric fields stay as dashes, because averages over
            ' zero pages have nothing to show.
            lblSummaryBar.Text = $"<color=#64748B>解析成功:</color> <b>0 / {_currentStats.TotalTargets}</b>  <color=#CBD5E1>｜</color>  <color=#64748B>平均文字数:</color> <b>-</b>  <color=#CBD5E1>｜</color>  <color=#64748B>中央値:</color> <b>-</b>  <color=#CBD5E1>｜</color>  <color=#64748B>範囲:</color> <b>- 〜 -</b>"
            lblSummaryBar.ToolTip = $"解析対象 {_currentStats.TotalTargets} 件中、有効に取得できたサイトはありませんでした（失敗 {_currentStats.FailedCount} 件）。"
        End If
    End Sub

    Private Sub RefreshWordFrequencyAndOutline()
        ' When the search-query exclusion box is unchecked, an empty string is passed, so the
        ' keyword itself may appear in the ranking.
        Dim queryExclusion As String = If(IsExcludeSearchQueryChecked, _currentKeyword, String.Empty)
        ' The 50 passed here matches the "top50" used in the word export file name.
        _currentWordFreqs = _wordFrequencyService.AnalyzeFrequencies(_currentResults, 50, queryExclusion, _customExcludedWords)
        gridWordFreq.DataSource = New BindingList(Of Models.WordFrequencyItem)(_currentWordFreqs)
        viewWordFreq.RefreshData()
        RegenerateOutlineDraft()
    End Sub

    Private Sub RegenerateOutlineDraft()
        ' Format index 0 means Markdown, and any other index produces plain text.
        Dim isMarkdown As Boolean = (SelectedOutlineFormatIndex = 0)
        txtOutlineDraft.Text = OutlineDraftGenerator.Generate(_currentKeyword, _currentResults, _currentStats, _currentWordFreqs, isMarkdown)
        ' This also runs after BindAllResults, so command states follow the new draft text,
        ' including when only the outline format changes.
        UpdateCommandAvailability()
    End Sub

    ' ===== 一覧比較グリッドの行背景色制御(セル単位制御) =====
    Private Sub viewComparison_RowCellStyle(sender As Object, e As DevExpress.XtraGrid.Views.Grid.RowCellStyleEventArgs) Handles viewComparison.RowCellStyle
        ' Negative handles are non-data rows, such as group rows, which have no SerpPageResult
        ' behind them.
        If e.RowHandle < 0 Then Return
        Dim rowData = TryCast(viewComparison.GetRow(e.RowHandle), SerpPageResult)
        If rowData Is Nothing Then Return

        ' 失敗・スキップ時は行全体をエラー色または警告色にする
        If Not rowData.IsSuccess Then
            ' A status starting with "スキップ" or exactly equal to "タイムアウト" gets warning colors; any
            ' other failure text gets error colors.
            If rowData.StatusText.StartsWith("スキップ", StringComparison.Ordinal) OrElse
               String.Equals(rowData.StatusText, "タイムアウト", StringComparison.Ordinal) Then
                e.Appearance.ForeColor = ColorStatusWarnText
                e.Appearance.BackColor = ColorStatusWarnBg
            Else
                e.Appearance.ForeColor = ColorStatusErrorText
                e.Appearance.BackColor = ColorStatusErrorBg
            End If
            ' Returning here colors every cell of a failed row the same way, so the per-column
            ' styling below applies only to successful rows.
            Return
        End If

        Dim fieldName = e.Column.FieldName

        If fieldName = "StatusText" Then
            ' ステータス列は文字色と背景色を変更
            e.Appearance.ForeColor = ColorStatusOkText
            e.Appearance.BackColor = ColorStatusOkBg
        ElseIf fieldName = "BodyCharCount" Then
            ' 本文文字数は視認性を高めるため太字＆メインカラー
            e.Appearance.Font = _gridBoldFont
            e.Appearance.ForeColor = ColorPrimaryMain
        End If
    End Sub

    ' ===== 語彙頻度グリッドの行背景色制御(セル単位制御) =====
    Private Sub viewWordFreq_RowCellStyle(sender As Object, e As DevExpress.XtraGrid.Views.Grid.RowCellStyleEventArgs) Handles viewWordFreq.RowCellStyle
        ' Only data rows are styled; negative handles are skipped.
        If e.RowHandle >= 0 Then
            Dim rowData = TryCast(viewWordFreq.GetRow(e.RowHandle), WordFrequencyItem)
            ' The threshold is inclusive: a word at 60.0 percent coverage is highlighted, and one
            ' at 59.9 is not.
            If rowData IsNot Nothing AndAlso rowData.SiteCoveragePercent >= 60.0 Then
                Dim fieldName = e.Column.FieldName
                ' 重要キーワード行は「単語列」と「サイト網羅率列」に対して太字＆緑テキストを適用
                If fieldName = "Word" OrElse fieldName = "SiteCoveragePercent" Then
                    e.Appearance.Font = _gridBoldFont
                    e.Appearance.ForeColor = ColorStatusOkText
                    e.Appearance.BackColor = ColorStatusOkBg
                End If
            End If
        End If
    End Sub

    ' ===== 結果一覧グリッドのダブルクリックイベント結線（サイト見出し詳細の表示） =====
    Private Sub viewComparison_DoubleClick(sender As Object, e As EventArgs) Handles viewComparison.DoubleClick
        ' DoubleClick carries no location, so the current mouse position is converted to grid
        ' coordinates and hit-tested.
        Dim pt = gridComparison.PointToClient(Control.MousePosition)
        Dim hitInfo = viewComparison.CalcHitInfo(pt)
        ' Double-clicks on headers, empty space or non-data rows do nothing; only a real data row
        ' opens the detail view.
        If hitInfo.InRow AndAlso hitInfo.RowHandle >= 0 Then
            Dim rowData = TryCast(viewComparison.GetRow(hitInfo.RowHandle), SerpPageResult)
            If rowData IsNot Nothing Then
                ShowSiteHeadingDetail(rowData)
            End If
        End If
    End Sub

    ' ===== 見出し構成ツリー (TreeList) のスタイリング・順位行強調ハンドラ =====
    Private Sub treeHeadings_NodeCellStyle(sender As Object, e As GetCustomNodeCellStyleEventArgs) Handles treeHeadings.NodeCellStyle
        ' A missing or non-string value becomes an empty string, so the suffix and equality checks
        ' below cannot fail on null.
        Dim tagLabel = TryCast(e.Node.GetValue("TagLabel"), String)
        If tagLabel Is Nothing Then tagLabel = String.Empty

        ' 1. 順位行の強調
        If tagLabel.EndsWith("位", StringComparison.Ordinal) Then
            e.Appearance.Font = _treeSiteFont
            e.Appearance.ForeColor = ColorPrimaryMain
            Return
        End If

        ' 2. H1/H2/H3 の階層を色・太さで視覚化
        If tagLabel = "H1" Then
            e.Appearance.Font = _treeHeadingBoldFont
            e.Appearance.ForeColor = ColorAccentBlue
        ElseIf tagLabel = "H2" Then
            e.Appearance.Font = _treeHeadingBoldFont
        ElseIf tagLabel = "H3" Then
            e.Appearance.ForeColor = ColorTextSecondary
        End If
    End Sub

    ' ===== Export一括エントリー =====
    Private Sub ExportComparisonCsv()
        ' Every export follows the same order: check for data, ask for a path, treat an empty path
        ' as a cancelled dialog, then save through ExecuteFileSave.
        If Not EnsureHasResults() Then Return
        Dim filePath = PromptSaveFile("一覧比較CSVの保存", "CSVファイル (*.csv)|*.csv", BuildSafeFileName("serp_comparison", "csv"))
        If String.IsNullOrEmpty(filePath) Then Return
        ' The service writes a BOM, which marks the file as UTF-8 for the Japanese text.
        ExecuteFileSave(filePath, Sub() ExportService.SaveComparisonCsv(filePath, _currentResults), "一覧比較CSVを保存しました：", "一覧比較CSVを保存しました。")
    End Sub

    Private Sub CopyComparisonTsv()
        If Not EnsureHasResults() Then Return
        CopyToClipboardWithFeedback(ExportService.BuildComparisonTsv(_currentResults), "一覧比較データをクリップボードへコピーしました（Excelへそのまま貼付できます）。")
    End Sub

    Private Sub ExportHeadingsCsv()
        If Not EnsureHasResults() Then Return
        Dim filePath = PromptSaveFile("見出し構成CSVの保存", "CSVファイル (*.csv)|*.csv", BuildSafeFileName("serp_headings", "csv"))
        If String.IsNullOrEmpty(filePath) Then Return
        ExecuteFileSave(filePath, Sub() ExportService.SaveHeadingsCsv(filePath, _currentResults), "見出し構成CSVを保存しました：", "見出し構成CSVを保存しました。")
    End Sub

    Private Sub CopyHeadingsMarkdown()
        If Not EnsureHasResults() Then Return
        CopyToClipboardWithFeedback(ExportService.BuildHeadingsMarkdown(_currentResults), "見出し構成（Markdown形式）をクリップボードへコピーしました。")
    End Sub

    Private Sub ExportWordsCsv()
        ' Word exports check _currentWordFreqs rather than _currentResults, because the ranking is
        ' the data being written.
        If _currentWordFreqs.Count = 0 Then
            XtraMessageBox.Show(Me, "保存できる頻出語データがまだありません。", "データなし", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If
        Dim filePath = PromptSaveFile("頻出語ランキングCSVの保存", "CSVファイル (*.csv)|*.csv", BuildSafeFileName("serp_keywords_top50", "csv"))
        If String.IsNullOrEmpty(filePath) Then Return
        ExecuteFileSave(filePath, Sub() ExportService.SaveWordFrequencyCsv(filePath, _currentWordFreqs), "頻出語ランキングCSVを保存しました：", "頻出語ランキングCSVを保存しました。")
    End Sub

    Private Sub CopyWordsTsv()
        If _currentWordFreqs.Count = 0 Then
            XtraMessageBox.Show(Me, "コピーできる頻出語データがまだありません。", "データなし", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If
        CopyToClipboardWithFeedback(ExportService.BuildWordFrequencyTsv(_currentWordFreqs), "頻出語ランキングをクリップボードへコピーしました。")
    End Sub

    Private Sub SaveOutlineDraft()
        ' Whitespace-only text counts as empty, so a blank draft cannot be saved or copied.
        If String.IsNullOrWhiteSpace(txtOutlineDraft.Text) Then
            XtraMessageBox.Show(Me, "保存できる記事構成案がまだありません。", "データなし", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If
        Dim isMarkdown As Boolean = (SelectedOutlineFormatIndex = 0)
        ' The chosen format's filter is listed first so the dialog preselects it, and the default
        ' extension below matches it.
        Dim filter = If(isMarkdown,
                        "Markdownファイル (*.md)|*.md|テキストファイル (*.txt)|*.txt",
                        "テキストファイル (*.txt)|*.txt|Markdownファイル (*.md)|*.md")
        Dim ext = If(isMarkdown, "md", "txt")
        Dim filePath = PromptSaveFile("記事構成案たたき台の保存", filter, BuildSafeFileName("article_outline", ext))
        If String.IsNullOrEmpty(filePath) Then Return
        ' UTF8Encoding(True) writes a byte-order mark so editors detect UTF-8 in the Japanese
        ' draft.
        ExecuteFileSave(filePath, Sub() File.WriteAllText(filePath, txtOutlineDraft.Text, New UTF8Encoding(True)), "記事構成案たたき台を保存しました：", "記事構成案たたき台を保存しました。")
    End Sub

    Private Sub CopyOutlineDraft()
        If String.IsNullOrWhiteSpace(txtOutlineDraft.Text) Then
            XtraMessageBox.Show(Me, "コピーできる記事構成案がまだありません。", "データなし", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If
        CopyToClipboardWithFeedback(txtOutlineDraft.Text, "記事構成案たたき台をクリップボードへコピーしました。")
    End Sub

    ' ===== 共通実行：ファイル保存系の例外ラップ・フィードバック出力・ダイアログ表示 =====
    Private Sub ExecuteFileSave(filePath As String, saveAction As Action, statusPrefix As String, dialogMessage As String)
        Try
            ' The save directory is remembered only after the action succeeds, because a failed
            ' write throws before reaching that line.
            saveAction.Invoke()
            RememberLastSaveDirectory(filePath)
            SetFooterStatus(statusPrefix & filePath)
            XtraMessageBox.Show(Me, dialogMessage & ControlChars.CrLf & filePath, "保存完了", MessageBoxButtons.OK, MessageBoxIcon.Information)

        Catch ex As Exception
            Dim errMsg = Services.ErrorMessageHelper.BuildFileSaveErrorMessage(filePath, ex)
            SetFooterStatus("ファイルの保存に失敗しました（使用中または権限不足の可能性があります）。")
            XtraMessageBox.Show(Me, errMsg, "保存できませんでした", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

        End Try
    End Sub

    ' ===== 実行前チェック：解析結果のあるときのみ本処理続行 =====
    Private Function EnsureHasResults() As Boolean
        ' This relies on _currentResults being non-null, which BindAllResults guarantees once it
        ' has run.
        If _currentResults.Count = 0 Then
            XtraMessageBox.Show(Me, "解析結果がまだありません。先に左側でGoogle検索またはURL入力を行い、上部の「一括解析を実行」を押してください。", "データなし", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return False
        End If
        Return True
    End Function

    ' ===== 保存ダイアログの一個所化 =====
    Private Function PromptSaveFile(title As String, filter As String, defaultFileName As String) As String
        Using dlg As New SaveFileDialog()
            dlg.Title = title
            dlg.Filter = filter
            dlg.FileName = defaultFileName
            ' OverwritePrompt makes the user confirm before an existing file is replaced.
            dlg.OverwritePrompt = True
            dlg.RestoreDirectory = False
            ' The starting folder comes from the last successful save, as recorded by
            ' ExecuteFileSave.
            dlg.InitialDirectory = UserSettingsService.ResolveInitialSaveDirectory(_userSettings.LastSaveDirectory)
            ' Cancel returns an empty string, which every caller treats as "do nothing".
            Return If(dlg.ShowDialog(Me) = DialogResult.OK, dlg.FileName, String.Empty)
        End Using
    End Function

    ' ===== 日付・キーワードを含むファイル名の生成 =====
    Private Function BuildSafeFileName(prefix As String, ext As String) As String
        ' The minute-level stamp keeps names distinct across runs, although two saves with the
        ' same prefix in the same minute produce the same name.
        Dim stamp = DateTime.Now.ToString("yyyyMMdd_HHmm")
        Dim kw = _currentKeyword.Trim()
        ' Characters the OS forbids in file names become underscores; for example, "SEO 対策/比較"
        ' becomes "SEO 対策_比較".
        For Each ch In Path.GetInvalidFileNameChars()
            kw = kw.Replace(ch, "_"c)
        Next
        ' Both ASCII spaces and the U+3000 full-width space become underscores, so the example
        ' becomes "SEO_対策_比較".
        kw = kw.Replace(" "c, "_"c).Replace(ChrW(&H3000), "_"c)
        ' Keywords longer than 24 characters keep only the first 24.
        If kw.Length > 24 Then kw = kw.Substring(0, 24)
        ' An empty or all-whitespace keyword leaves the keyword part out, giving prefix_stamp.ext
        ' instead of a name with a double underscore.
        If String.IsNullOrEmpty(kw) Then
            Return $"{prefix}_{stamp}.{ext}"
        Else
            Return $"{prefix}_{kw}_{stamp}.{ext}"
        End If
    End Function

    ' ===== クリップボードコピーとフィードバック出力の一体化 =====
    Private Sub CopyToClipboardWithFeedback(text As String, message As String)
        Try
            ' Clipboard.SetText throws on null or empty text and when the clipboard is in use, so
            ' failures go to the dialog and the footer is updated only on success.
            Clipboard.SetText(text)
            SetFooterStatus(message)
        Catch ex As Exception
            XtraMessageBox.Show(Me, Services.ErrorMessageHelper.BuildClipboardErrorMessage("コピー", ex), "コピーエラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

#Region "サイトを開く操作"

    ' ===== Webブラウザでサイトを開く共通処理 =====
    Private Sub OpenUrlInDefaultBrowser(url As String)
        Try
            ' UseShellExecute is required for the shell to open a URL with the default browser
            ' instead of treating it as an executable path.
            Dim startInfo As New ProcessStartInfo(url) With {
                .UseShellExecute = True
            }
            ' Mono on Linux looks up xdg-open for a URL but never runs it ("file not found"), so it is named there.
            If Environment.OSVersion.Platform = PlatformID.Unix Then startInfo = New ProcessStartInfo("xdg-open", """" & url & """")
            ' The Process handle is released at once; the browser keeps running on its own.
            Using Process.Start(startInfo)
            End Using
        Catch ex As Exception
            XtraMessageBox.Show(Me,
                "既定のWebブラウザを開けませんでした。" & ControlChars.CrLf &
                "URL：" & url,
                "ブラウザ起動エラー",
                MessageBoxButtons.OK,
                MessageBoxIcon.Warning)
        End Try
    End Sub

    ' ===== ステータスバーの一か所化 =====
    Private Sub SetFooterStatus(message As String)
        ' All footer messages go through this one setter.
        bsiStatusText.Caption = message
    End Sub

#End Region

End Class
