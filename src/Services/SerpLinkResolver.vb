Imports System.Net.Http

Namespace Services

    ''' <summary>
    ''' Google検索結果の内部遷移リンクを、Google外の遷移先URLへ解決するリゾルバ。
    ''' Googleへのリクエストが集中しないよう、連続するリクエストは一定の間隔をあけて送る。
    ''' </summary>
    Public Class SerpLinkResolver

        ''' <summary>連続するリクエストの開始間隔（ミリ秒）。</summary>
        Private Const RequestSpacingMs As Integer = 800

        ''' <summary>1リクエストあたりのタイムアウト（秒）。</summary>
        Private Const RequestTimeoutSeconds As Integer = 10

        ''' <summary>Google内でたどる転送の上限回数。</summary>
        Private Const MaxHops As Integer = 8

        ''' <summary>待機指定がこの秒数以下であれば、待ってから1回だけ再試行する。</summary>
        Private Const MaxRetryWaitSeconds As Integer = 30

        ''' <summary>転送は自前でたどるため、自動リダイレクトを無効にしたクライアントを全インスタンスで共有する。</summary>
        Private Shared ReadOnly Client As HttpClient = CreateClient()

        ''' <summary>間隔の管理は全インスタンス共通とし、続けて実行された解決もまとめて一定ペースに保つ。</summary>
        Private Shared ReadOnly PaceGate As New SemaphoreSlim(1, 1)
        Private Shared ReadOnly PaceClock As Stopwatch = Stopwatch.StartNew()
        Private Shared _lastRequestMs As Long = -RequestSpacingMs

        ''' <summary>Googleから待機を指定されたとき、待機する秒数を受け取って呼び出される。</summary>
        Public Property WaitNotifier As Action(Of Integer)

        ''' <summary>
        ''' 内部遷移リンクを要求し、Google内の転送をたどって最初のGoogle外のURLを返す。
        ''' ロボット確認（/sorry/）に達した場合は Captcha、HTTP 429・503 は Throttled、それ以外の失敗は Failed。
        ''' </summary>
        Public Async Function ResolveAsync(redirectUrl As String, cancellationToken As CancellationToken) As Task(Of RedirectResolveResult)
            Dim current As Uri = Nothing
            If Not Uri.TryCreate(redirectUrl, UriKind.Absolute, current) Then
                Return RedirectResolveResult.FromStatus(RedirectResolveStatus.Failed)
            End If
            ' The link's own host counts as Google, whatever its name.
            Dim linkHost As String = current.Host
            Dim retried As Boolean = False
            Dim hops As Integer = 0

            Do
                If IsGoogleHost(current.Host, linkHost) AndAlso
                   current.AbsolutePath.StartsWith("/sorry", StringComparison.OrdinalIgnoreCase) Then
                    Return RedirectResolveResult.FromStatus(RedirectResolveStatus.Captcha)
                End If

                Await WaitForTurnAsync(cancellationToken)
                Dim status As Integer
                Dim location As String = Nothing
                Dim retryAfter As TimeSpan? = Nothing
                Using timeoutCts As CancellationTokenSource = CancellationTokenSource.CreateLinkedTokenSource(cancellationToken)
                    timeoutCts.CancelAfter(TimeSpan.FromSeconds(RequestTimeoutSeconds))
                    Try
                        Using response As HttpResponseMessage =
                            Await Client.GetAsync(current, HttpCompletionOption.ResponseHeadersRead, timeoutCts.Token)
                            status = CInt(response.StatusCode)
                            Dim values As IEnumerable(Of String) = Nothing
                            If response.Headers.TryGetValues("Location", values) Then location = values.FirstOrDefault()
                            retryAfter = ReadRetryAfter(response)
                        End Using
                    Catch ex As Exception When cancellationToken.IsCancellationRequested
                        Throw New OperationCanceledException("リンク先URLの確認がキャンセルされました。", ex, cancellationToken)
                    Catch ex As Exception
                        ' A timeout or network failure leaves this link unresolved.
                        Return RedirectResolveResult.FromStatus(RedirectResolveStatus.Failed)
                    End Try
                End Using

                If status = 429 OrElse status = 503 Then
                    If retried OrElse Not retryAfter.HasValue OrElse retryAfter.Value.TotalSeconds > MaxRetryWaitSeconds Then
                        Return RedirectResolveResult.FromStatus(RedirectResolveStatus.Throttled)
                    End If
                    retried = True
                    Dim seconds As Integer = Math.Max(1, CInt(Math.Ceiling(retryAfter.Value.TotalSeconds)))
                    If WaitNotifier IsNot Nothing Then WaitNotifier.Invoke(seconds)
                    Await Task.Delay(TimeSpan.FromSeconds(seconds), cancellationToken)
                    Continue Do
                End If

                If status < 300 OrElse status >= 400 OrElse String.IsNullOrWhiteSpace(location) OrElse hops >= MaxHops Then
                    Return RedirectResolveResult.FromStatus(RedirectResolveStatus.Failed)
                End If

                ' Combining with the current URL handles relative, root-relative and absolute Location values alike.
                Dim nextUrl As Uri = Nothing
                If Not Uri.TryCreate(current, location.Trim(), nextUrl) OrElse
                   (nextUrl.Scheme <> Uri.UriSchemeHttp AndAlso nextUrl.Scheme <> Uri.UriSchemeHttps) Then
                    Return RedirectResolveResult.FromStatus(RedirectResolveStatus.Failed)
                End If
                If Not IsGoogleHost(nextUrl.Host, linkHost) Then
                    Return RedirectResolveResult.FromStatus(RedirectResolveStatus.Resolved, nextUrl.AbsoluteUri)
                End If
                current = nextUrl
                hops += 1
            Loop
        End Function

        Private Shared Function IsGoogleHost(host As String, linkHost As String) As Boolean
            Dim value As String = If(host, String.Empty).ToLowerInvariant()
            Return value = linkHost.ToLowerInvariant() OrElse
                   value.StartsWith("google.", StringComparison.Ordinal) OrElse
                   value.Contains(".google.")
        End Function

        ''' <summary>Retry-After ヘッダーの秒数または日時から待機時間を求める。ヘッダーがなければ Nothing。</summary>
        Private Shared Function ReadRetryAfter(response As HttpResponseMessage) As TimeSpan?
            Dim header = response.Headers.RetryAfter
            If header Is Nothing Then Return Nothing
            If header.Delta.HasValue Then Return header.Delta.Value
            If header.Date.HasValue Then
                Dim wait As TimeSpan = header.Date.Value - DateTimeOffset.UtcNow
                Return If(wait < TimeSpan.Zero, TimeSpan.Zero, wait)
            End If
            Return Nothing
        End Function

        ''' <summary>前回のリクエスト開始から間隔が空くまで待つ。待機はキャンセルで中断される。</summary>
        Private Shared Async Function WaitForTurnAsync(cancellationToken As CancellationToken) As Task
            Await PaceGate.WaitAsync(cancellationToken)
            Try
                Dim waitMs As Long = _lastRequestMs + RequestSpacingMs - PaceClock.ElapsedMilliseconds
                If waitMs > 0 Then Await Task.Delay(CInt(waitMs), cancellationToken)
                _lastRequestMs = PaceClock.ElapsedMilliseconds
            Finally
                PaceGate.Release()
            End Try
        End Function

        Private Shared Function CreateClient() As HttpClient
            Dim handler As New HttpClientHandler() With {.AllowAutoRedirect = False}
            Dim client As New HttpClient(handler) With {.Timeout = Timeout.InfiniteTimeSpan}
            client.DefaultRequestHeaders.TryAddWithoutValidation("User-Agent", PageAnalyzerService.BrowserUserAgent)
            client.DefaultRequestHeaders.TryAddWithoutValidation("Accept-Language", "ja,en-US;q=0.7,en;q=0.3")
            Return client
        End Function

    End Class

End Namespace
