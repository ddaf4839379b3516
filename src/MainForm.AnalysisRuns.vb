' Runs batch heading analysis from the main form, using either the Google results shown in the
' embedded browser or a pasted URL list, and can also preview the extracted URLs without analyzing
' them. Both analysis paths check the busy flags, network availability and the excluded-domain
' filter. They then meet in RunBatchAnalysisAsync, which owns the _isAnalyzing flag and a fresh
' CancellationTokenSource, reports progress, and stores the results before they are re-filtered
' and bound. The toolbar button picks a path based on the selected tab, and the Shown handler lays
' out the form and awaits the WebView before it refreshes the command states.
Imports System.Threading
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports SerpHeadingAnalyzer.Models
Imports SerpHeadingAnalyzer.Services

Partial Public Class MainForm
    Inherits XtraForm

    ' SERP から抽出した URL をプレビュー表示するだけで、解析は行わない。
    ' タブに依存しない（Google 検索タブからも手入力タブからも保険として呼び出し可能）。
    Private Async Function PreviewExtractedUrlsAsync() As Task
        ' A Nothing response ends the preview without showing anything from this method.
        Dim response = Await ExtractSerpUrlsFromBrowserAsync()
        If response Is Nothing Then
            Return
        End If

        Dim excludedCount As Integer = 0
        ' excludedCount receives the number of items removed by the excluded-domain setting and
        ' stays 0 when none are removed; the note below is shown only when the count is positive.
        Dim targets = FilterTargetsByExcludedDomains(response.Items, excludedCount)

        Dim builder As New Text.StringBuilder()
        builder.AppendLine($"広告を除外して {targets.Count} 件の自然検索URLを検出しました：")
        If excludedCount > 0 Then
            builder.AppendLine($"（※詳細設定の除外ドメインにより {excludedCount} 件を除外しています）")
        End If
        ' Notice is tested through Length, so it must be a non-Nothing string; a non-empty notice
        ' is appended as an extra line.
        If response.Notice.Length > 0 Then
            builder.AppendLine(response.Notice)
        End If
        builder.AppendLine()
        For Each u In targets
            builder.AppendLine($"{u.Rank}. {u.Title}")
            builder.AppendLine("   " & u.Url)
        Next

        XtraMessageBox.Show(Me, builder.ToString(), "抽出URL確認（自然検索のみ）",
                            MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Function

    Private Async Function ExecuteSerpAnalysisAsync() As Task
        ' Clicks that arrive while a batch or a URL extraction is running are ignored, so two runs
        ' cannot overlap.
        If _isAnalyzing OrElse _isExtractingUrls Then
            Return
        End If

        ' The page check runs only when the WebView is ready. A page that is not a Google result
        ' page is rejected, for example a blank start page, which shows the message and focuses
        ' the keyword box. A "/sorry" URL is let through so that extraction can deal with it.
        If _isWebViewReady AndAlso _webView IsNot Nothing AndAlso _webView.CoreWebView2 IsNot Nothing Then
            Dim currentSearchUrl As String = If(_webView.CoreWebView2.Source, String.Empty)
            If Not SerpUrlExtractorScript.IsGoogleSearchResultUrl(currentSearchUrl) AndAlso
               currentSearchUrl.IndexOf("/sorry", StringComparison.OrdinalIgnoreCase) < 0 Then
                XtraMessageBox.Show(Me,
                                    "解析対象の検索結果がまだ表示されていません。" & vbCrLf &
                                    "先に左側でGoogle検索を行うか、「URL一括貼り付け」タブへ解析したいURLを入力してください。",
                                    "解析対象がありません",
                                    MessageBoxButtons.OK, MessageBoxIcon.Information)
                txtKeyword.Focus()
                Return
            End If
        End If

        ' Connectivity is checked before extraction, so no browser work is started while offline.
        If Not ErrorMessageHelper.IsNetworkAvailable() Then
            SetFooterStatus("オフライン状態のため一括解析を実行できません。")
            XtraMessageBox.Show(Me,
                                ErrorMessageHelper.BuildOfflineGuidanceMessage("上位サイトの一括解析"),
                                "オフラインエラー",
                                MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        Dim response = Await ExtractSerpUrlsFromBrowserAsync()
        If response Is Nothing Then
            Return
        End If

        ' The notice is informational only; the run continues with the items that were returned.
        If response.Notice.Length > 0 Then
            XtraMessageBox.Show(Me,
                                response.Notice & vbCrLf & vbCrLf & "確認できたサイトだけで解析を続けます。",
                                "一部のリンク先を確認できませんでした",
                                MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If

        Dim excludedCount As Integer = 0
        Dim targets = FilterTargetsByExcludedDomains(response.Items, excludedCount)
        ' An empty list after filtering stops the run before any busy state is set.
        If targets.Count = 0 Then
            XtraMessageBox.Show(Me,
                                "抽出されたすべてのURLが詳細設定の「除外ドメイン」に一致したため、解析対象が0件になりました。" & vbCrLf &
                                "右上の「詳細設定」から除外ドメイン設定をご確認ください。",
                                "解析対象が0件です",
                                MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        ' The keyword comes from the query of the page URL. The trimmed keyword box text is used
        ' only when no query can be read.
        Dim keyword As String = SerpUrlExtractorScript.ExtractSearchQuery(response.CurrentUrl)
        If String.IsNullOrEmpty(keyword) Then
            keyword = txtKeyword.Text.Trim()
        End If

        Await RunBatchAnalysisAsync(targets, keyword)
    End Function

    Private Async Function ExecuteManualUrlsAnalysisAsync() As Task
        If _isAnalyzing OrElse _isExtractingUrls Then
            Return
        End If

        Dim skippedInvalidUrlCount As Integer = 0
        ' Input is validated before the network check here, which is the reverse of the SERP path,
        ' so an empty list is reported even when offline.
        Dim targets = SerpUrlExtractorScript.ParseManualUrlList(txtManualUrls.Text, skippedInvalidUrlCount)
        If targets.Count = 0 Then
            XtraMessageBox.Show(Me,
                                "解析対象のURLが入力されていません。" & vbCrLf &
                                "先に左側でGoogle検索を行うか、「URL一括貼り付け」タブへ解析したいURLを1行1件で入力してください。",
                                "解析対象がありません",
                                MessageBoxButtons.OK, MessageBoxIcon.Information)
            txtManualUrls.Focus()
            Return
        End If

        If Not ErrorMessageHelper.IsNetworkAvailable() Then
            SetFooterStatus("オフライン状態のためURLリストの一括解析を実行できません。")
            XtraMessageBox.Show(Me,
                                ErrorMessageHelper.BuildOfflineGuidanceMessage("URLリストの一括解析"),
                                "オフラインエラー",
                                MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        Dim excludedCount As Integer = 0
        Dim filteredTargets = FilterTargetsByExcludedDomains(targets, excludedCount)
        If filteredTargets.Count = 0 Then
            XtraMessageBox.Show(Me,
                                "入力されたすべてのURLが詳細設定の「除外ドメイン」に一致したため、解析対象が0件になりました。" & vbCrLf &
                                "右上の「詳細設定」から除外ドメイン設定をご確認ください。",
                                "解析対象が0件です",
                                MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        ' On this path the keyword always comes from the keyword box, because there is no search
        ' URL to read it from.
        Await RunBatchAnalysisAsync(filteredTargets, txtKeyword.Text.Trim())
    End Function

    Private Async Function RunBatchAnalysisAsync(targets As List(Of ExtractedSerpUrl),
                                                 keyword As String) As Task
        ' This second guard protects the shared runner, since both entry points call it.
        If _isAnalyzing Then
            Return
        End If

        _isAnalyzing = True
        Dim statusMessage As String = $"0 / {targets.Count} サイト解析を開始しています..."
        SetAnalyzingState(True, statusMessage)

        ' The previous token source is disposed and replaced, so each run gets its own token.
        If _analysisCts IsNot Nothing Then
            _analysisCts.Dispose()
        End If
        _analysisCts = New CancellationTokenSource()
        ' Progress(Of T) is created on the UI thread, so its ApplyAnalysisProgress callbacks are
        ' posted back to the form's context.
        Dim progressReporter As New Progress(Of AnalysisProgressInfo)(AddressOf ApplyAnalysisProgress)

        Try
            Dim results = Await _pageAnalyzer.AnalyzeUrlsAsync(targets, progressReporter, _analysisCts.Token)

            ' Keyword, exclusions and results are replaced only after a run succeeds. A cancelled
            ' or failed run leaves the previous results in place.
            _currentKeyword = keyword
            _excludedSiteUrls.Clear()
            ' A Nothing result becomes an empty list, so later filtering and the Any check below
            ' never see Nothing.
            _allAnalyzedResults = If(results, New List(Of SerpPageResult)())
            ApplyActiveResultFiltersAndBind()

            ' _currentStats is read after the rebind call, so the summary reflects whatever that
            ' call computed for the new results.
            statusMessage = $"解析完了：成功 {_currentStats.SuccessCount}件 / 失敗 {_currentStats.FailedCount}件（平均 {_currentStats.AverageBodyChars:N0}文字・中央値 {_currentStats.MedianBodyChars:N0}文字）"
            SetStatusProgress(100)
            SetFooterStatus(statusMessage)

            ' The warning needs zero successes and at least one result, plus either an
            ' offline-type error or a currently offline machine. For example, 10 results with 0
            ' successes and working connectivity show only the footer summary.
            If _currentStats.SuccessCount = 0 AndAlso _allAnalyzedResults.Count > 0 Then
                If _allAnalyzedResults.Any(AddressOf ErrorMessageHelper.IsOfflineError) OrElse
                   Not ErrorMessageHelper.IsNetworkAvailable() Then
                    XtraMessageBox.Show(Me,
                                        "すべてのサイトで通信に失敗しました。" & vbCrLf &
                                        "インターネット接続やセキュリティソフトの通信制限をご確認のうえ、再度お試しください。",
                                        "ネットワーク接続を確認してください",
                                        MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End If
            End If
        Catch ex As OperationCanceledException
            ' A cancellation updates only the footer; no dialog is shown.
            statusMessage = "解析をキャンセルしました。"
            SetFooterStatus(statusMessage)
        Catch ex As Exception
            statusMessage = "解析中にエラーが発生しました。"
            SetFooterStatus(statusMessage)
            XtraMessageBox.Show(Me, "解析中に問題が発生しました。時間をおいて再度お試しください。", "解析エラー",
                                MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' The flag and the busy UI are always reset, using whichever status message the try or
            ' catch branch set last.
            _isAnalyzing = False
            SetAnalyzingState(False, statusMessage)
        End Try
    End Function

    Private Async Sub MainForm_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ' Sizing and splitter placement run before the WebView await, so the layout is settled
        ' first. UpdateCommandAvailability runs afterwards, so the buttons reflect the WebView's
        ' readiness.
        ApplyDpiSafeSizing()
        ApplySavedSplitterPosition()
        Await InitializeWebViewAsync()
        UpdateCommandAvailability()
        If tabSource.SelectedTabPage Is pageGoogleSearch Then
            txtKeyword.Focus()
        End If
    End Sub

    ' メイン画面から実行するボタン（選択中のタブに応じてGoogle検索結果の抽出、または手入力URL解析を実行）
    Private Async Sub bbiRunActiveAnalysis_ItemClick(sender As Object, e As ItemClickEventArgs) Handles bbiRunActiveAnalysis.ItemClick
        ' Any tab other than the manual URL tab takes the SERP path.
        If tabSource.SelectedTabPage Is pageManualUrls Then
            Await ExecuteManualUrlsAnalysisAsync()
        Else
            Await ExecuteSerpAnalysisAsync()
        End If
    End Sub

End Class
