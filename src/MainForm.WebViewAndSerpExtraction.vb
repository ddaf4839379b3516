' Hosts an embedded WebView2 browser in the form and pulls organic result URLs out of a Google
' results page shown in it. InitializeWebViewAsync builds the control on a per-user data folder,
' wires its events and sets _isWebViewReady, which ExtractSerpUrlsFromBrowserAsync checks before
' it injects the extraction script. The extraction parses the script's JSON and rejects
' robot-check or non-result pages. It then passes the items to ResolveSerpLinksAsync, which swaps
' redirect links for their destinations and reports why it may have stopped short. The
' _isExtractingUrls and _isAnalyzing flags block overlapping runs, and UpdateCommandAvailability
' follows every change to them or to readiness.
Imports System.IO
Imports System.Threading
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports Microsoft.Web.WebView2.Core
Imports Microsoft.Web.WebView2.WinForms
Imports SerpHeadingAnalyzer.Models
Imports SerpHeadingAnalyzer.Services

Partial Public Class MainForm
    Inherits DevExpress.XtraEditors.XtraForm

#Region "WebView / SERP Extraction"

    ''' <summary> Applies a consistent standalone dock presentation so every top command row matches. </summary>
    Private Shared Sub ConfigureStandaloneDockControl(dockCtrl As StandaloneBarDockControl, name As String)
        dockCtrl.AutoSize = True
        ' With CausesValidation off, moving focus to this toolbar row does not raise validation on
        ' the editor that had focus.
        dockCtrl.CausesValidation = False
        dockCtrl.Dock = DockStyle.Top
        dockCtrl.Name = name
    End Sub

    ''' <summary> Applies a consistent presentation to a standalone toolbar row. </summary>
    Private Shared Sub ConfigureStandaloneBar(bar As Bar,
                                              barName As String,
                                              caption As String,
                                              dockCtrl As StandaloneBarDockControl)
        bar.BarName = barName
        bar.CanDockStyle = BarCanDockStyle.Standalone
        ' Row and column 0 with a whole-row bar make each standalone toolbar fill its own dock
        ' control's width, so the rows line up.
        bar.DockCol = 0
        bar.DockRow = 0
        bar.DockStyle = BarDockStyle.Standalone
        bar.StandaloneBarDockControl = dockCtrl
        bar.OptionsBar.AllowQuickCustomization = False
        bar.OptionsBar.DisableClose = True
        bar.OptionsBar.DisableCustomization = True
        bar.OptionsBar.DrawDragBorder = False
        bar.OptionsBar.UseWholeRow = True
        bar.Text = caption
    End Sub

    ''' <summary> Creates the WebView2 control and opens a temporary blank page. </summary>
    Private Async Function InitializeWebViewAsync() As Task
        Try
            SetFooterStatus("内蔵ブラウザを準備しています...")

            ' The environment variable is read first; when it is unset or blank, the
            ' special-folder lookup supplies the same location.
            Dim localAppData As String = Environment.GetEnvironmentVariable("LOCALAPPDATA")
            If String.IsNullOrWhiteSpace(localAppData) Then
                localAppData = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData)
            End If

            Dim userDataFolder As String = Path.Combine(
                localAppData,
                "WELDALIA",
                "SerpHeadingAnalyzer",
                "WebView2Data")

            ' CreateDirectory does nothing when the folder already exists; a write failure here
            ' goes to the UnauthorizedAccessException handler below.
            Directory.CreateDirectory(userDataFolder)

            _webView = New WebView2 With {
                .Dock = DockStyle.Fill
            }

            ' Clearing the panel first drops any earlier content, such as a fallback, so only one
            ' browser control is hosted.
            pnlWebViewHost.Controls.Clear()
            pnlWebViewHost.Controls.Add(_webView)

            ' A null browser folder selects the installed runtime and null options use defaults;
            ' the fixed user data folder keeps cookies and session data between runs.
            Dim webViewEnvironment As CoreWebView2Environment = Await CoreWebView2Environment.CreateAsync(
                Nothing,
                userDataFolder,
                Nothing)
            ' CoreWebView2 is Nothing until this completes, so the settings and handlers below
            ' must come after it.
            Await _webView.EnsureCoreWebView2Async(webViewEnvironment)

            _webView.CoreWebView2.Settings.IsStatusBarEnabled = False
            _webView.CoreWebView2.Settings.AreDefaultContextMenusEnabled = True

            AddHandler _webView.CoreWebView2.SourceChanged, AddressOf WebView_SourceChanged
            AddHandler _webView.CoreWebView2.NavigationCompleted, AddressOf WebView_NavigationCompleted
            AddHandler _webView.CoreWebView2.NewWindowRequested, AddressOf WebView_NewWindowRequested
            AddHandler _webView.CoreWebView2.ProcessFailed, AddressOf WebView_ProcessFailed

            ' Readiness is set before navigation and before UpdateCommandAvailability so the
            ' command buttons are enabled on the refresh below.
            _isWebViewReady = True
            _webView.CoreWebView2.Navigate("about:blank")

            beiBrowserUrl.EditValue = String.Empty
            SetFooterStatus("準備完了：キーワードを入力して「Google検索」を押すか、「URL一括貼り付け」タブにURLを入力してください。")
            UpdateCommandAvailability()

        Catch ex As UnauthorizedAccessException
            ' The runtime binaries or user data folder may be blocked by endpoint-security software.
            _isWebViewReady = False
            ShowWebViewUnavailableFallback("内蔵ブラウザの作業用フォルダに書き込めませんでした。セキュリティソフトの設定等をご確認ください。")
            SetFooterStatus("内蔵ブラウザを準備できませんでした。「URL一括貼り付け」タブをご利用いただけます。")
            UpdateCommandAvailability()

        Catch ex As Exception
            ' Do not show raw exceptions in the UI; environments differ and the stack is for developers.
            _isWebViewReady = False
            ShowWebViewUnavailableFallback("お使いの環境で内蔵ブラウザを起動できませんでした。")
            SetFooterStatus("内蔵ブラウザを起動できませんでした。「URL一括貼り付け」タブをご利用いただけます。")
            UpdateCommandAvailability()
        End Try
    End Function

    ''' <summary> Calls the script extractor and converts the JSON payload into a UI-friendly response. </summary>
    Private Async Function ExtractSerpUrlsFromBrowserAsync() As Task(Of SerpExtractionResponse)
        ' A busy form returns Nothing with no message; every failure path in this method also
        ' returns Nothing, which callers treat as "no URLs".
        If _isExtractingUrls OrElse _isAnalyzing Then Return Nothing
        If Not _isWebViewReady OrElse _webView Is Nothing OrElse _webView.CoreWebView2 Is Nothing Then
            XtraMessageBox.Show(
                Me,
                "内蔵ブラウザの準備が完了していません。" & ControlChars.CrLf &
                "先に左側でGoogle検索を行うか、「URL一括貼り付け」タブへ解析したいURLを入力してください。",
                "解析対象がありません",
                MessageBoxButtons.OK,
                MessageBoxIcon.Information)
            Return Nothing
        End If

        ' Source can be Nothing before any navigation. A URL containing /sorry passes this check
        ' so the script can detect the robot-check page and show the specific message below.
        Dim currentUrl As String = If(_webView.CoreWebView2.Source, String.Empty)
        If Not SerpUrlExtractorScript.IsGoogleSearchResultUrl(currentUrl) AndAlso
           currentUrl.IndexOf("/sorry", StringComparison.OrdinalIgnoreCase) < 0 Then
            XtraMessageBox.Show(
                Me,
                "解析対象の検索結果がまだ表示されていません。" & ControlChars.CrLf &
                "先に左側でGoogle検索を行うか、「URL一括貼り付け」タブへ解析したいURLを入力してください。",
                "解析対象がありません",
                MessageBoxButtons.OK,
                MessageBoxIcon.Information)
            txtKeyword.Focus()
            Return Nothing
        End If

        ' The flag is set before Try so the Finally block always clears it, whatever path leaves
        ' the method.
        _isExtractingUrls = True
        UpdateCommandAvailability()
        Try
            Dim maxCount As Integer = GetSelectedTopCount()
            Dim script As String = SerpUrlExtractorScript.BuildExtractionScript(maxCount)
            ' ExecuteScriptAsync returns the script's value JSON-encoded; ParseScriptResult turns
            ' that text into the response object.
            Dim jsonResult As String = Await _webView.CoreWebView2.ExecuteScriptAsync(script)
            Dim extraction As SerpExtractionResponse = SerpUrlExtractorScript.ParseScriptResult(jsonResult)

            If extraction.IsCaptcha Then
                XtraMessageBox.Show(
                    Me,
                    "Googleのロボット確認画面が表示されています。" & ControlChars.CrLf &
                    "左側の内蔵ブラウザ上で確認を完了し、検索結果が表示されてから再度「一括解析を実行」を押してください。",
                    "ロボット確認を解消してください",
                    MessageBoxButtons.OK,
                    MessageBoxIcon.Information)
                Return Nothing
            End If

            ' 現在の表示が検索結果ページでない場合は解析を行わない。
            If Not SerpUrlExtractorScript.IsGoogleSearchResultUrl(extraction.CurrentUrl) Then
                XtraMessageBox.Show(
                    Me,
                    "内蔵ブラウザに表示中のページは、Googleの検索結果ページではありません。" & ControlChars.CrLf &
                    "先に左側でGoogle検索を行うか、「URL一括貼り付け」タブへ解析したいURLを入力してください。",
                    "検索結果ページではありません",
                    MessageBoxButtons.OK,
                    MessageBoxIcon.Information)
                txtKeyword.Focus()
                Return Nothing
            End If

            ' Both counts are taken before resolution replaces Items, because the messages and
            ' notice below compare against the original list.
            Dim rawCount As Integer = extraction.Items.Count
            Dim redirectCount As Integer = extraction.Items.Where(Function(x) x.IsGoogleRedirect).Count()
            ' Resolve the result links to their final destinations so the URLs shown are never
            ' Google's redirect links. Cancellation goes through _extractionCts, as for the extraction.
            Dim resolveOutcome As SerpResolveOutcome = Await ResolveSerpLinksAsync(extraction.Items, maxCount, redirectCount)
            extraction.Items = resolveOutcome.Items
            If extraction.Items.Count = 0 Then
                Dim message As String
                If resolveOutcome.StoppedByCaptcha Then
                    message = "Googleのロボット確認が求められたため、検索結果のリンク先URLを確認できませんでした。" & ControlChars.CrLf &
                        "少し時間をおいてから左側の内蔵ブラウザで検索し直し、確認画面が出た場合は解消してから、もう一度お試しください。"
                ElseIf resolveOutcome.StoppedByThrottle Then
                    message = "Googleから、しばらく待つよう求められたため、検索結果のリンク先URLを確認できませんでした。" & ControlChars.CrLf &
                        "数分おいてから、もう一度お試しください。"
                ElseIf rawCount > 0 AndAlso redirectCount > 0 Then
                    message = "検索結果のリンク先URLを確認できませんでした。" & ControlChars.CrLf &
                        "インターネット接続を確認し、少し時間をおいてからもう一度お試しください。"
                Else
                    message = "自然検索結果のURLを抽出できませんでした。" & ControlChars.CrLf &
                        "先に左側でGoogle検索を行うか、「URL一括貼り付け」タブへ解析したいURLを入力してください。"
                End If

                SetFooterStatus("検索結果からURLを取り出せませんでした。")
                XtraMessageBox.Show(
                    Me,
                    message,
                    "抽出結果なし",
                    MessageBoxButtons.OK,
                    MessageBoxIcon.Information)
                Return Nothing
            End If

            ' Example: 10 selected, 8 extracted, 5 resolved before Google stopped gives "上位 8 件のうち
            ' 5 件"; Math.Min uses 8 because only 8 items existed.
            If resolveOutcome.StoppedByCaptcha OrElse resolveOutcome.StoppedByThrottle Then
                ' Keep whatever destinations were confirmed before Google cut the requests off, so the
                ' partial result is still usable. Explain why it stopped short of the selected count.
                extraction.Notice =
                    $"Googleの制限により、上位 {Math.Min(maxCount, rawCount)} 件のうち {extraction.Items.Count} 件のリンク先だけを確認できました。残りは数分おいてから再度お試しください。"
            End If

            Dim statusMessage As String =
                $"検索結果から自然検索の上位 {extraction.Items.Count} 件のURLを取り出しました。"
            ' Links that could not be resolved were dropped, so the count shown excludes them and
            ' this suffix explains the gap.
            If resolveOutcome.UnresolvedCount > 0 Then
                statusMessage &= $"（リンク先を確認できなかった {resolveOutcome.UnresolvedCount} 件を除いています）"
            End If
            ' A non-empty notice takes precedence in the footer over the normal success message.
            SetFooterStatus(If(extraction.Notice.Length > 0, extraction.Notice, statusMessage))

            Return extraction

        Catch ex As OperationCanceledException
            SetFooterStatus("検索結果のリンク先URLの確認を中止しました。")
            Return Nothing

        Catch ex As Exception
            XtraMessageBox.Show(
                Me,
                "内蔵ブラウザからのURL抽出中にエラーが発生しました。" & ControlChars.CrLf &
                "検索結果ページの読み込みが完了してからもう一度お試しください。",
                "URL抽出エラー",
                MessageBoxButtons.OK,
                MessageBoxIcon.Warning)
            Return Nothing

        Finally
            _isExtractingUrls = False
            UpdateCommandAvailability()
        End Try
    End Function

    ''' <summary> Resolves each result link to its destination, so the URLs displayed are the final
    ''' destinations rather than Google redirect links. When a link cannot be resolved it is dropped,
    ''' never returned to the caller.
    ''' Returns the resolved links together with flags that explain a shortfall: when Google stops
    ''' answering, the remaining links are skipped so the partial result can be displayed. </summary>
    Private Async Function ResolveSerpLinksAsync(
        items As List(Of ExtractedSerpUrl),
        maxCount As Integer,
        redirectCount As Integer) As Task(Of SerpResolveOutcome)

        ' With no redirect links, the call passes no resolver, no progress callback and an
        ' uncancellable token, and the analyzing state is never entered.
        If redirectCount = 0 Then
            Return Await SerpRedirectResolver.ResolveItemsAsync(items, maxCount, Nothing, Nothing, CancellationToken.None)
        End If

        ' This stays the "cancelled" text unless the resolution Await completes, so cancellations
        ' and exceptions both end with it.
        Dim finalStatusMessage As String =
            "検索結果のリンク先URLの確認を中止しました。"

        ' Each resolution run gets a new source, which the Finally block disposes.
        _extractionCts = New CancellationTokenSource()
        SetAnalyzingState(True, "検索結果のリンク先URLを確認しています...")
        Try
            Dim resolver As New SerpLinkResolver() With {
                .WaitNotifier = Sub(seconds)
                                    ' SerpLinkResolver calls this with the number of seconds it
                                    ' will wait, so the footer explains the pause.
                                    SetFooterStatus($"Googleの指定により、約 {seconds} 秒待ってから続けます...")
                                End Sub
            }

            ' Progress is 15 + 50 × done / total, clamped to at least 10, so the bar moves from 15
            ' to 65. For example, 3 of 10 done gives 30. Math.Max(total, 1) avoids dividing by
            ' zero, and a total of 0 gives 15.
            Dim outcome As SerpResolveOutcome =
                Await SerpRedirectResolver.ResolveItemsAsync(
                    items,
                    maxCount,
                    AddressOf resolver.ResolveAsync,
                    Sub(done, total) ApplyAnalysisProgress(
                        New AnalysisProgressInfo(Math.Max(10, 15 + CInt(50 * done / Math.Max(total, 1))),
                                                 $"検索結果のリンク先URLを確認しています...（{done}/{total} 件完了）")),
                    _extractionCts.Token)

            finalStatusMessage = $"検索結果のリンク先URLを確認しました（{outcome.Items.Count} 件）。"
            Return outcome
        Finally
            ' The field is cleared before Dispose so it never refers to a disposed source.
            Dim cts As CancellationTokenSource = _extractionCts
            _extractionCts = Nothing
            If cts IsNot Nothing Then cts.Dispose()
            ' This runs on success, cancellation or error, so the analyzing state is always left
            ' with the final message.
            SetAnalyzingState(False, finalStatusMessage)
        End Try
    End Function

#End Region

End Class
