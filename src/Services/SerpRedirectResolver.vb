' Turns extracted SERP entries into a ranked list of external destination URLs, following Google
' redirect links through a callback the caller supplies. ResolveItemsAsync walks the entries in
' order. Direct links and cached redirects skip the callback, while other redirects are resolved
' one at a time, and successful results go into a shared cache guarded by a lock that lives as
' long as the process. Every candidate then passes the same filter: it must be an absolute
' http/https URL, not on a Google or ad host, and not already taken. A CAPTCHA or throttle result
' stops the walk at once, and the outcome keeps the entries gathered so far, with flags telling
' why it stopped.
Imports System.Collections.Generic
Imports System.Threading
Imports System.Threading.Tasks

Namespace Services

    ''' <summary>
    ''' リダイレクト解決結果を表すDTO。
    ''' </summary>
    Public NotInheritable Class RedirectResolveResult

        ''' <summary>解決状態。</summary>
        Public Property Status As RedirectResolveStatus

        ''' <summary>解決後のURL。Status=Resolvedの場合のみ値を持つ。</summary>
        Public Property Url As String = String.Empty

        ''' <summary>状態のみを保持する結果を生成する補助ファクトリメソッド。</summary>
        Public Shared Function FromStatus(ByVal status As RedirectResolveStatus, Optional ByVal url As String = "") As RedirectResolveResult
            ' If(url, String.Empty) turns an explicit Nothing into an empty string, so Url is
            ' never null even when a caller passes Nothing instead of omitting the argument.
            Return New RedirectResolveResult() With {
                .Status = status,
                .Url = If(url, String.Empty)
            }
        End Function

    End Class

    ''' <summary>
    ''' 抽出結果の連続遷移解決バッチ結果。
    ''' </summary>
    Public NotInheritable Class SerpResolveOutcome

        ''' <summary>解決後のURL一覧。</summary>
        Public Property Items As List(Of ExtractedSerpUrl) = New List(Of ExtractedSerpUrl)()

        ''' <summary>途中でCAPTCHAに遷移し解決を中断したことを表す。</summary>
        Public Property StoppedByCaptcha As Boolean

        ''' <summary>途中でレート制限等により解決を中断したことを表す。</summary>
        Public Property StoppedByThrottle As Boolean

        ''' <summary>連続遷移で解決できなかったエントリ数。</summary>
        Public Property UnresolvedCount As Integer

    End Class

    ''' <summary>
    ''' Google内部遷移URLの解決を行うリゾルバ。
    ''' </summary>
    Public NotInheritable Class SerpRedirectResolver

        ''' <summary>
        ''' The private constructor means the class cannot be created; only its shared members are
        ''' used.
        ''' </summary>
        Private Sub New()
        End Sub

        ''' <summary>解決済みURLのキャッシュ（redirectUrl → destination）。</summary>
        Private Shared ReadOnly ResolvedCache As New Dictionary(Of String, String)(StringComparer.Ordinal)

        ''' <summary>キャッシュアクセス用ロック。</summary>
        Private Shared ReadOnly CacheLock As New Object()

        ''' <summary>キャッシュの最大エントリ数。これを超えたら全削除する簡易戦略を採る。</summary>
        Private Const MaxCacheEntries As Integer = 500

        ''' <summary>
        ''' Reads under CacheLock because the dictionary is shared by all concurrent calls to
        ''' ResolveItemsAsync, and Dictionary is not safe for concurrent reads and writes.
        ''' </summary>
        Private Shared Function TryGetCached(ByVal redirectUrl As String, ByRef url As String) As Boolean
            SyncLock CacheLock
                Return ResolvedCache.TryGetValue(redirectUrl, url)
            End SyncLock
        End Function

        ''' <summary>
        ''' Empty keys or values are never stored, so a cache hit always yields a non-empty URL.
        ''' </summary>
        Private Shared Sub AddToCache(ByVal redirectUrl As String, ByVal url As String)
            If String.IsNullOrEmpty(redirectUrl) OrElse String.IsNullOrEmpty(url) Then Return
            SyncLock CacheLock
                ' A full cache is emptied before the new entry goes in, so it never holds more
                ' than 500 entries: the 501st distinct redirect starts a fresh cache with one
                ' entry.
                If ResolvedCache.Count >= MaxCacheEntries Then
                    ResolvedCache.Clear()
                End If
                ResolvedCache(redirectUrl) = url
            End SyncLock
        End Sub

        ''' <summary>解決後URLが内部遷移ではないGoogleドメインまたは広告ドメインかを判定する。</summary>
        Private Shared Function IsGoogleOrAdHost(ByVal host As String) As Boolean
            Dim value As String = If(host, String.Empty).ToLowerInvariant()
            If value.StartsWith("google.", StringComparison.Ordinal) OrElse value.Contains(".google.") Then
                Return True
            End If
            For Each blocked As String In New String() {
                "googleadservices.com",
                "doubleclick.net",
                "googlesyndication.com",
                "googleusercontent.com",
                "gstatic.com",
                "googleapis.com"
            }
                ' Matches the domain itself or any subdomain, so ad.doubleclick.net is rejected,
                ' while the leading dot keeps a host like notgstatic.com from matching
                ' gstatic.com.
                If value = blocked OrElse value.EndsWith("." & blocked, StringComparison.Ordinal) Then
                    Return True
                End If
            Next
            Return False
        End Function

        ''' <summary>
        ''' 抽出結果に含まれる内部遷移URLを、コールバックで順次解決する。
        ''' </summary>
        ''' <remarks>
        ''' resolveOneは各内部遷移URLに対し遷移結果を判定して <see cref="RedirectResolveResult"/> を返す責務を持つ。
        ''' 採用した件数が maxCount 件に達するまで解決を試み、成功時はURLをキャッシュする。
        ''' CAPTCHA・レート制限を検知した場合は即座に中断し、それまでの結果を返す。
        ''' </remarks>
        Public Shared Async Function ResolveItemsAsync(
                ByVal items As IEnumerable(Of ExtractedSerpUrl),
                ByVal maxCount As Integer,
                ByVal resolveOne As Func(Of String, CancellationToken, Task(Of RedirectResolveResult)),
                ByVal progress As Action(Of Integer, Integer),
                ByVal cancellationToken As CancellationToken) As Task(Of SerpResolveOutcome)

            Dim outcome As New SerpResolveOutcome()
            ' A null sequence yields an empty outcome with no flags set and no callback calls.
            If items Is Nothing Then Return outcome

            Dim list As List(Of ExtractedSerpUrl) = items.ToList()
            ' maxCount is clamped to the range 0 to list.Count: maxCount 10 with 7 entries gives
            ' 7, and a negative maxCount gives 0, so the loop exits before touching any entry.
            Dim limit As Integer = Math.Min(Math.Max(0, maxCount), list.Count)
            ' Tracks accepted destinations case-insensitively, so two redirects leading to the
            ' same page produce one entry.
            Dim seenResolvedUrls As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

            For Each item As ExtractedSerpUrl In list
                ' The limit counts accepted entries, not attempts, so rejected or unresolved
                ' entries let later ones fill the remaining slots; cancellation is checked before
                ' each entry.
                If outcome.Items.Count >= limit Then Exit For
                cancellationToken.ThrowIfCancellationRequested()

                Dim resolvedUrl As String = item.Url
                If Not item.IsGoogleRedirect Then
                    ' Google内部遷移でない場合はJavaScript抽出時に解決済みのため、
                    ' 採用可否の判定だけ行う。
                    GoTo AddResolved
                End If

                ' 解決済みのGoogle内部遷移はキャッシュから取得する。
                Dim cached As String = Nothing
                ' A cache hit skips both the progress report and the callback.
                If TryGetCached(item.Url, cached) Then
                    resolvedUrl = cached
                    GoTo AddResolved
                End If

                If progress IsNot Nothing Then
                    ' Progress is reported only before a callback call, as the slot about to be
                    ' filled and the total: with limit 5 and 2 entries accepted, it reports (3,
                    ' 5).
                    progress(Math.Min(limit, outcome.Items.Count + 1), limit)
                End If

                ' The callback is expected to return a result object, and its Status alone decides
                ' what happens next.
                Dim result As RedirectResolveResult = Await resolveOne(item.Url, cancellationToken)
                Select Case result.Status
                    Case RedirectResolveStatus.Resolved
                        resolvedUrl = result.Url
                        AddToCache(item.Url, result.Url)
                    Case RedirectResolveStatus.Captcha
                        outcome.StoppedByCaptcha = True
                        ' Exit For leaves Items holding only what was accepted before this entry.
                        Exit For
                    Case RedirectResolveStatus.Throttled
                        outcome.StoppedByThrottle = True
                        Exit For
                    Case Else
                        ' Any other status counts as unresolved and skips the entry without adding
                        ' it.
                        outcome.UnresolvedCount += 1
                        Continue For
                End Select

AddResolved:
                ' Resolved results with an empty URL, and direct entries with no URL, are dropped
                ' here without being counted.
                If String.IsNullOrEmpty(resolvedUrl) Then Continue For

                Dim parsed As Uri = Nothing
                If Uri.TryCreate(resolvedUrl, UriKind.Absolute, parsed) Then
                    If parsed.Scheme = Uri.UriSchemeHttp OrElse parsed.Scheme = Uri.UriSchemeHttps Then
                        If Not IsGoogleOrAdHost(parsed.Host) Then
                            Dim dedupKey As String = parsed.AbsoluteUri.TrimEnd("/"c)
                            If seenResolvedUrls.Add(dedupKey) Then
                                ' Rank is renumbered from the accepted count, so ranks run 1, 2, 3
                                ' without gaps whatever the source ranks were; the title is
                                ' carried over from the source entry.
                                outcome.Items.Add(New ExtractedSerpUrl() With {
                                    .Rank = outcome.Items.Count + 1,
                                    .Url = parsed.AbsoluteUri,
                                    .Title = item.Title
                                })
                            End If
                        End If
                    End If
                End If
            Next

            Return outcome
        End Function

    End Class

End Namespace
