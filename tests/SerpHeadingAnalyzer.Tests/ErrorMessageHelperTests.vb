''' <summary>
''' Checks how ErrorMessageHelper turns exceptions into a status text, an offline flag and a user
''' message, and how it words file-save failures. Classify flattens a network classification to
''' "StatusText|IsLikelyOffline" so that each expectation is a single string comparison. The network
''' test depends on the machine. When IsNetworkAvailable reports no network, it checks only the
''' offline answer and stops. Otherwise it tries bare and wrapped WebException and SocketException
''' cases.
''' </summary>
Public Class ErrorMessageHelperTests
    Private Shared Function Classify(ex As Exception) As String
        Dim info = ErrorMessageHelper.ClassifyNetworkException(ex)
        ' Concatenating the Boolean renders it as True or False, so expected strings end in |True
        ' or |False.
        Return info.StatusText & "|" & info.IsLikelyOffline
    End Function

    <Fact>
    Public Sub ClassifyNetworkException_ReadsWebAndSocketErrorsInsideWrappers()
        ' The branch is chosen at run time, so on a disconnected machine none of the per-status
        ' cases below run.
        If Not ErrorMessageHelper.IsNetworkAvailable() Then
            ' With no network every error is reported as offline.
            Assert.Equal("オフライン|True", Classify(New Exception("x")))
            Return
        End If
        ' Builds a SocketException from its SocketError code, so the same errors can be tried bare
        ' or as the inner exception of a WebException or IOException.
        Dim sock = Function(e As Net.Sockets.SocketError) New Net.Sockets.SocketException(CInt(e))
        ' The deciding status sits two levels down, under HttpRequestException, so the helper has
        ' to look inside wrappers.
        Assert.Equal("接続不可（DNS）|True", Classify(New Net.Http.HttpRequestException("x", New Net.WebException("y", Net.WebExceptionStatus.NameResolutionFailure))))
        Assert.Equal("接続失敗|True", Classify(New Net.WebException("y", Net.WebExceptionStatus.ConnectFailure)))
        Assert.Equal("SSLエラー|False", Classify(New Net.WebException("y", Net.WebExceptionStatus.TrustFailure)))
        Assert.Equal("タイムアウト|False", Classify(New Net.WebException("y", Net.WebExceptionStatus.Timeout)))
        Assert.Equal("プロキシエラー|True", Classify(New Net.WebException("y", Net.WebExceptionStatus.ProxyNameResolutionFailure)))
        ' The outer status is ProtocolError, yet the refused-connection text is expected, so here
        ' the inner SocketError decides the result.
        Assert.Equal("接続拒否|False", Classify(New Net.WebException("y", sock(Net.Sockets.SocketError.ConnectionRefused), Net.WebExceptionStatus.ProtocolError, Nothing)))
        ' TryAgain under an IOException is expected to give the same DNS text as
        ' NameResolutionFailure.
        Assert.Equal("接続不可（DNS）|True", Classify(New IOException("x", sock(Net.Sockets.SocketError.TryAgain))))
        Assert.Equal("オフライン|True", Classify(sock(Net.Sockets.SocketError.NetworkUnreachable)))
        Assert.Equal("タイムアウト|False", Classify(sock(Net.Sockets.SocketError.TimedOut)))
        Dim other = ErrorMessageHelper.ClassifyNetworkException(New Exception("outer", New Exception("inner")))
        ' A chain with no web or socket error falls back to the generic status, and the message
        ' quotes the inner exception's text, "inner", not "outer".
        Assert.Equal("通信エラー|通信エラーが発生しました（inner）。", other.StatusText & "|" & other.UserMessage)
        Assert.Equal("通信エラー|False", Classify(sock(Net.Sockets.SocketError.AccessDenied)))
        ' Nothing is accepted and leaves the brackets empty.
        Assert.Equal("通信エラーが発生しました（）。", ErrorMessageHelper.ClassifyNetworkException(Nothing).UserMessage)
    End Sub

    <Fact>
    Public Sub BuildFileSaveErrorMessage_ExplainsEachFailureKind()
        Dim f = "/data/out.csv"
        Dim msg = Function(ex As Exception) ErrorMessageHelper.BuildFileSaveErrorMessage(f, ex)
        Assert.StartsWith("指定した場所への書き込み権限がないため", msg(New UnauthorizedAccessException()))
        Assert.StartsWith("指定した場所への書き込み権限がないため", msg(New System.Security.SecurityException()))
        Assert.StartsWith("保存先のファイルパスが長すぎる", msg(New PathTooLongException()))
        Assert.StartsWith("保存先のフォルダが見つかりませんでした", msg(New DirectoryNotFoundException()))
        ' These HResult values select dedicated messages, and the in-use text names only the file
        ' name. An IOException without one gets the generic write-error text instead.
        Assert.StartsWith("ファイル「out.csv」は他のアプリ", msg(New IOException("x", -2147024864)))
        Assert.StartsWith("ファイル「out.csv」は他のアプリ", msg(New IOException("x", -2147024863)))
        Assert.StartsWith("保存先ドライブの空き容量が不足", msg(New IOException("x", -2147024784)))
        Dim io = msg(New IOException("disk gone"))
        Assert.StartsWith("ファイルの書き込み中にエラー", io)
        ' Generic messages end with the full path and then the exception's message, joined by
        ' vbCrLf.
        Assert.EndsWith("対象ファイル：" & f & vbCrLf & "詳細：disk gone", io)
        Assert.EndsWith("対象ファイル：" & f & vbCrLf & "詳細：boom", msg(New InvalidOperationException("boom")))
        Assert.StartsWith("ファイルの保存中に予期しない", msg(Nothing))
        ' The dedicated messages end with a different path label and have no detail line.
        For Each m In {msg(New UnauthorizedAccessException()), msg(New PathTooLongException()), msg(New DirectoryNotFoundException()), msg(New IOException("x", -2147024784))}
            Assert.EndsWith("対象パス：" & f, m)
        Next
        ' A whitespace-only path is shown as the unspecified placeholder rather than echoed.
        Assert.EndsWith("対象パス：（未指定）", ErrorMessageHelper.BuildFileSaveErrorMessage(" ", New PathTooLongException()))
    End Sub
End Class
