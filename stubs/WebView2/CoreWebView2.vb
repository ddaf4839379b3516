' Stand-in for Microsoft's WebView2 control: the browsing is handed to chromium through PuppeteerSharp.
' CoreWebView2 drives one chromium tab and raises its events on the UI thread.
Imports System.IO
Imports PuppeteerSharp

Namespace Microsoft.Web.WebView2.Core

    Public Class CoreWebView2
        Private ReadOnly _owner As WinForms.WebView2
        Private ReadOnly _browser As IBrowser
        Private ReadOnly _page As IPage
        ' The UI thread: PuppeteerSharp reports from its own threads, and all state lives on this one.
        Private ReadOnly _ui As SynchronizationContext
        ' Page events are handled one after another, each after the one before has finished.
        Private _chain As Task = Task.CompletedTask
        Private _closed As Boolean
        Private _source As String
        Private _canGoBack As Boolean
        Private _canGoForward As Boolean
        Private _viewport As Size
        ' The main frame's current navigation, and its error until chromium's error page has loaded.
        Private _navigationUrl As String
        Private _navigationError As CoreWebView2WebErrorStatus?

        Public Event SourceChanged As EventHandler(Of CoreWebView2SourceChangedEventArgs)
        Public Event NavigationCompleted As EventHandler(Of CoreWebView2NavigationCompletedEventArgs)
        Public Event NewWindowRequested As EventHandler(Of CoreWebView2NewWindowRequestedEventArgs)
        Public Event ProcessFailed As EventHandler(Of CoreWebView2ProcessFailedEventArgs)

        Friend Sub New(owner As WinForms.WebView2, browser As IBrowser, page As IPage, viewport As Size)
            _owner = owner
            _browser = browser
            _page = page
            _viewport = viewport
            _source = page.Url
            _ui = If(SynchronizationContext.Current, New WindowsFormsSynchronizationContext())
            AddHandler page.Request, AddressOf Page_Request
            AddHandler page.RequestFailed, AddressOf Page_RequestFailed
            AddHandler page.FrameNavigated, AddressOf Page_FrameNavigated
            AddHandler page.Load, AddressOf Page_Load
            AddHandler browser.TargetCreated, AddressOf Browser_TargetCreated
            AddHandler browser.Disconnected, AddressOf Browser_Disconnected
        End Sub

        Public ReadOnly Property Settings As New CoreWebView2Settings()

        Public ReadOnly Property Source As String
            Get
                Return _source
            End Get
        End Property

        Public ReadOnly Property CanGoBack As Boolean
            Get
                Return _canGoBack
            End Get
        End Property

        Public ReadOnly Property CanGoForward As Boolean
            Get
                Return _canGoForward
            End Get
        End Property

        ' These start the navigation and return at once, as WebView2 does; the events tell how it went.
        Public Sub Navigate(uri As String)
            Forget(_page.GoToAsync(uri))
        End Sub

        Public Sub GoBack()
            Forget(_page.GoBackAsync())
        End Sub

        Public Sub GoForward()
            Forget(_page.GoForwardAsync())
        End Sub

        Public Sub Reload()
            Forget(_page.ReloadAsync())
        End Sub

        ''' <summary>
        ''' Runs the script in the top-level document and returns its value JSON-encoded: a string comes back as a
        ''' quoted JSON string, and undefined, an unencodable value or a script that throws as "null".
        ''' </summary>
        Public Async Function ExecuteScriptAsync(javaScript As String) As Task(Of String)
            Dim value As IJSHandle
            Try
                value = Await _page.EvaluateExpressionHandleAsync(javaScript)
            Catch ex As EvaluationFailedException
                Return "null"
            End Try
            Dim json As String = Await value.EvaluateFunctionAsync(Of String)(
                "v => { try { const j = JSON.stringify(v); return j === undefined ? 'null' : j; } catch (e) { return 'null'; } }")
            Await value.DisposeAsync()
            Return json
        End Function

        ''' <summary> Sizes the page to the control and shows a screenshot of it. </summary>
        Friend Sub RefreshPicture()
            Enqueue(AddressOf ShowPictureAsync)
        End Sub

        ''' <summary> Closes chromium. </summary>
        Friend Sub Close()
            If _closed Then Return
            _closed = True
            Try
                ' On a pool thread, so that PuppeteerSharp's continuations don't wait for this blocked UI thread.
                Task.Run(Function() _browser.CloseAsync()).Wait(TimeSpan.FromSeconds(5))
            Catch ex As AggregateException
            End Try
            Try
                If Not _browser.Process.HasExited Then _browser.Process.Kill()
            Catch ex As InvalidOperationException
            End Try
        End Sub

        ' ---- PuppeteerSharp's events, on its threads: what they carry is read here, the rest runs on the UI thread.

        Private Sub Page_Request(sender As Object, e As RequestEventArgs)
            If Not e.Request.IsNavigationRequest OrElse e.Request.Frame IsNot _page.MainFrame Then Return
            Dim url As String = e.Request.Url
            Enqueue(Function()
                        _navigationUrl = url
                        _navigationError = Nothing
                        Return Task.CompletedTask
                    End Function)
        End Sub

        Private Sub Page_RequestFailed(sender As Object, e As RequestEventArgs)
            If Not e.Request.IsNavigationRequest OrElse e.Request.Frame IsNot _page.MainFrame Then Return
            Dim url As String = e.Request.Url
            Dim status As CoreWebView2WebErrorStatus = MapNetError(e.Request.FailureText)
            Enqueue(Async Function()
                        If url = _navigationUrl AndAlso status <> CoreWebView2WebErrorStatus.OperationCanceled Then
                            ' Chromium shows its error page for this one; it completes when that page has loaded.
                            _navigationError = status
                        Else
                            ' A cancelled or overtaken navigation leaves the page as it was.
                            Await UpdateHistoryAsync()
                            RaiseOnUi(Sub() RaiseEvent NavigationCompleted(Me, New CoreWebView2NavigationCompletedEventArgs(False, status)))
                        End If
                    End Function)
        End Sub

        Private Sub Page_FrameNavigated(sender As Object, e As FrameNavigatedEventArgs)
            If e.Frame IsNot _page.MainFrame Then Return
            Dim url As String = e.Frame.Url
            ' A page restored from chromium's back-forward cache fires no load event: it completes here.
            Dim restored As Boolean = e.Type = Cdp.Messaging.NavigationType.BackForwardCacheRestore
            Enqueue(Async Function()
                        ' On chromium's error page the source stays the address that failed, as in WebView2.
                        If url.StartsWith("chrome-error:", StringComparison.Ordinal) Then url = If(_navigationUrl, _source)
                        Await UpdateHistoryAsync()
                        If url <> _source Then
                            _source = url
                            RaiseOnUi(Sub() RaiseEvent SourceChanged(Me, New CoreWebView2SourceChangedEventArgs()))
                        End If
                        If restored Then Await CompleteNavigationAsync(False)
                    End Function)
        End Sub

        Private Sub Page_Load(sender As Object, e As EventArgs)
            Dim isErrorPage As Boolean = _page.Url.StartsWith("chrome-error:", StringComparison.Ordinal)
            Enqueue(Async Function()
                        Await UpdateHistoryAsync()
                        Await CompleteNavigationAsync(isErrorPage)
                    End Function)
        End Sub

        Private Sub Browser_TargetCreated(sender As Object, e As TargetChangedArgs)
            ' A window the page opens (window.open, a target=_blank link) is reported and closed.
            If e.Target.Opener Is Nothing Then Return
            Dim url As String = e.Target.Url
            Forget(ClosePopupAsync(e.Target))
            Enqueue(Function()
                        RaiseOnUi(Sub() RaiseEvent NewWindowRequested(Me, New CoreWebView2NewWindowRequestedEventArgs(url)))
                        Return Task.CompletedTask
                    End Function)
        End Sub

        Private Sub Browser_Disconnected(sender As Object, e As EventArgs)
            ' Closing the control disconnects too; only an exit on chromium's own is a failure.
            RaiseOnUi(Sub() RaiseEvent ProcessFailed(Me, New CoreWebView2ProcessFailedEventArgs(CoreWebView2ProcessFailedKind.BrowserProcessExited)))
        End Sub

        ' ---- On the UI thread.

        Private Sub Enqueue(work As Func(Of Task))
            RaiseOnUi(Sub() _chain = RunAfterAsync(_chain, work))
        End Sub

        Private Async Function RunAfterAsync(previous As Task, work As Func(Of Task)) As Task
            Await previous
            If _closed Then Return
            Try
                Await work()
            Catch ex As Exception
                ' The page or chromium went away half-way; the next event starts afresh.
            End Try
        End Function

        ''' <summary> Runs on the UI thread, after what was posted before it; nothing runs once closed. </summary>
        Private Sub RaiseOnUi(action As Action)
            _ui.Post(Sub(state)
                         If Not _closed Then action()
                     End Sub, Nothing)
        End Sub

        ''' <summary> Shows the loaded page, then tells how its navigation ended. </summary>
        Private Async Function CompleteNavigationAsync(isErrorPage As Boolean) As Task
            Await ShowPictureAsync()
            Dim args As CoreWebView2NavigationCompletedEventArgs = Nothing
            If Not isErrorPage Then
                args = New CoreWebView2NavigationCompletedEventArgs(True, CoreWebView2WebErrorStatus.Unknown)
            ElseIf _navigationError.HasValue Then
                args = New CoreWebView2NavigationCompletedEventArgs(False, _navigationError.Value)
                _navigationError = Nothing
            End If
            If args IsNot Nothing Then RaiseOnUi(Sub() RaiseEvent NavigationCompleted(Me, args))
        End Function

        Private Async Function UpdateHistoryAsync() As Task
            Dim history As Text.Json.JsonElement
            Try
                history = (Await _page.Client.SendAsync("Page.getNavigationHistory")).Value
            Catch ex As MessageException
                ' Chromium answers "not attached" while it swaps the page's process; the load after it asks again.
                Return
            End Try
            Dim index As Integer = history.GetProperty("currentIndex").GetInt32()
            _canGoBack = index > 0
            _canGoForward = index < history.GetProperty("entries").GetArrayLength() - 1
        End Function

        Private Async Function ShowPictureAsync() As Task
            Dim size As New Size(Math.Max(1, _owner.ClientSize.Width), Math.Max(1, _owner.ClientSize.Height))
            If size <> _viewport Then
                Await _page.SetViewportAsync(New ViewPortOptions With {.Width = size.Width, .Height = size.Height})
                _viewport = size
            End If
            Dim png As Byte() = Await _page.ScreenshotDataAsync()
            Using stream As New MemoryStream(png), picture As Image = Image.FromStream(stream)
                _owner.ShowPicture(New Bitmap(picture))
            End Using
        End Function

        ' ---- Helpers.

        Private Shared Async Function ClosePopupAsync(target As ITarget) As Task
            Dim popup As IPage = Await target.PageAsync()
            If popup IsNot Nothing Then Await popup.CloseAsync()
        End Function

        Private Shared Sub Forget(started As Task)
            ' The outcome arrives through the page's events; a failure is only observed.
            started.ContinueWith(Function(t) t.Exception, TaskContinuationOptions.OnlyOnFaulted)
        End Sub

        ''' <summary> Maps chromium's net error (e.g. "net::ERR_NAME_NOT_RESOLVED") to WebView2's status. </summary>
        Private Shared Function MapNetError(failureText As String) As CoreWebView2WebErrorStatus
            Select Case If(failureText, "").Replace("net::", "")
                Case "ERR_NAME_NOT_RESOLVED", "ERR_NAME_RESOLUTION_FAILED"
                    Return CoreWebView2WebErrorStatus.HostNameNotResolved
                Case "ERR_CONNECTION_REFUSED", "ERR_CONNECTION_FAILED", "ERR_ADDRESS_UNREACHABLE"
                    Return CoreWebView2WebErrorStatus.CannotConnect
                Case "ERR_CONNECTION_ABORTED"
                    Return CoreWebView2WebErrorStatus.ConnectionAborted
                Case "ERR_CONNECTION_RESET", "ERR_CONNECTION_CLOSED"
                    Return CoreWebView2WebErrorStatus.ConnectionReset
                Case "ERR_INTERNET_DISCONNECTED"
                    Return CoreWebView2WebErrorStatus.Disconnected
                Case "ERR_TIMED_OUT", "ERR_CONNECTION_TIMED_OUT"
                    Return CoreWebView2WebErrorStatus.Timeout
                Case "ERR_ABORTED"
                    Return CoreWebView2WebErrorStatus.OperationCanceled
                Case Else
                    Return CoreWebView2WebErrorStatus.Unknown
            End Select
        End Function
    End Class

End Namespace
