' Turns failures into Japanese messages for users. It covers offline guidance, file-save errors
' chosen by exception type and by the HRESULT of an IOException, clipboard errors, and HTTP status
' descriptions. ClassifyNetworkException first asks IsNetworkAvailable whether the machine is
' online. It then uses FindInnerException to look through the exception chain for a WebException,
' then for a SocketException, and falls back to a generic message. IsOfflineError depends on the
' exact StatusText strings that ClassifyNetworkException writes, compared against
' OfflineStatusTexts, so the two must stay in step. All members are shared, and the class cannot
' be instantiated.
Option Strict On
Option Explicit On

Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Net.NetworkInformation
Imports System.Runtime.InteropServices

Namespace Services
    ''' <summary>
    ''' ネットワーク状態の判定、オフライン・HTTP・ファイル書き込みエラー時の
    ''' ユーザー向け日本語メッセージ生成を担う共通ヘルパー。
    ''' </summary>
    Public NotInheritable Class ErrorMessageHelper
        ' FileIO で頻出する IOException の原因別判定に使うHResult定数。
        Private Const HResultSharingViolation As Integer = -2147024864
        Private Const HResultLockViolation As Integer = -2147024863
        ''' <summary>
        ''' Both disk-full codes lead to the same free-space message; they are compared with the
        ''' value Marshal.GetHRForException returns for the IOException.
        ''' </summary>
        Private Const HResultDiskFull As Integer = -2147024784
        Private Const HResultHandleDiskFull As Integer = -2147024857

        ''' <summary>
        ''' The private constructor, together with NotInheritable, stops instantiation, so the type
        ''' is used only through its shared functions.
        ''' </summary>
        Private Sub New()
        End Sub

        ''' <summary>OSレベルでネットワーク接続が確立されているかを確認する。取得に失敗した場合は接続有りと仮定する。</summary>
        Public Shared Function IsNetworkAvailable() As Boolean
            Try
                Return NetworkInterface.GetIsNetworkAvailable()
            Catch
                ' A failure to query the adapters counts as online, so ClassifyNetworkException
                ' goes on to inspect the exception instead of reporting offline.
                Return True
            End Try
        End Function

        ''' <summary>ネットワークアクセスを伴う操作を行う前に接続を確認する場合のオフラインメッセージを組み立てる。</summary>
        Public Shared Function BuildOfflineGuidanceMessage(actionLabel As String) As String
            ' actionLabel is inserted verbatim at {0}; String.Format renders a Nothing label as an
            ' empty string.
            Return String.Format(
                "現在インターネットに接続されていない（オフライン状態の）ため、{0}を実行できません。" & vbCrLf & vbCrLf &
                "■ ご確認いただきたい点：" & vbCrLf &
                "・Wi-Fi または有線LANケーブルが接続されているか" & vbCrLf &
                "・機内モードがオンになっていないか" & vbCrLf &
                "・社内ネットワークやVPNの接続が切れていないか" & vbCrLf & vbCrLf &
                "ネットワーク接続を回復してからもう一度お試しください。",
                actionLabel)
        End Function

        ''' <summary>ファイル保存時に発生した例外の種類を判定し、対処法を提示したユーザー向けメッセージを組み立てる。</summary>
        Public Shared Function BuildFileSaveErrorMessage(filePath As String, ex As Exception) As String
            ' A blank path becomes a placeholder, so every message has something after its path
            ' label.
            Dim displayPath As String = If(String.IsNullOrWhiteSpace(filePath), "（未指定）", filePath)
            Dim fileName As String = String.Empty
            Try
                ' If GetFileName throws, the catch uses the whole display path as the file name; a
                ' blank path leaves fileName empty.
                If Not String.IsNullOrWhiteSpace(filePath) Then fileName = Path.GetFileName(filePath)
            Catch
                fileName = displayPath
            End Try

            ' Checks run from specific to general. PathTooLongException and
            ' DirectoryNotFoundException derive from IOException, so they must be tested before
            ' the IOException branch, or they would get the generic write message. A Nothing ex
            ' matches no TypeOf test and falls to the last return.
            If TypeOf ex Is UnauthorizedAccessException OrElse TypeOf ex Is System.Security.SecurityException Then
                Return "指定した場所への書き込み権限がないため保存できませんでした。" & vbCrLf & vbCrLf &
                       "■ 対処方法：" & vbCrLf &
                       "・ファイルが「読み取り専用」になっていないか確認してください。" & vbCrLf &
                       "・Program Files やシステム保護フォルダではなく、ドキュメントやデスクトップ等へ保存してください。" & vbCrLf &
                       "・Windowsセキュリティの「コントロールされたフォルダーアクセス」が有効な場合は許可設定をご確認ください。" & vbCrLf & vbCrLf &
                       "対象パス：" & displayPath
            End If

            If TypeOf ex Is PathTooLongException Then
                Return "保存先のファイルパスが長すぎるため保存できませんでした。" & vbCrLf &
                       "ファイル名を短くするか、より浅い階層のフォルダへ保存してください。" & vbCrLf & vbCrLf &
                       "対象パス：" & displayPath
            End If

            If TypeOf ex Is DirectoryNotFoundException Then
                Return "保存先のフォルダが見つかりませんでした。" & vbCrLf &
                       "指定したドライブ・フォルダが存在するか確認し、別の保存先を選択してください。" & vbCrLf & vbCrLf &
                       "対象パス：" & displayPath
            End If

            Dim ioEx As IOException = TryCast(ex, IOException)
            If ioEx IsNot Nothing Then
                ' Sharing and lock violations give the file-in-use message naming the file, the
                ' disk-full codes give the free-space message, and any other IOException gets the
                ' generic write message with ex.Message appended.
                Dim hr As Integer = Marshal.GetHRForException(ioEx)
                If hr = HResultSharingViolation OrElse hr = HResultLockViolation Then
                    Return String.Format(
                        "ファイル「{0}」は他のアプリ（Microsoft Excel など）で開かれているため保存できませんでした。" & vbCrLf & vbCrLf &
                        "■ 対処方法：" & vbCrLf &
                        "1. 開いている Excel などのアプリで該当ファイルを閉じてから再度保存してください。" & vbCrLf &
                        "2. または別のファイル名を指定して保存してください。" & vbCrLf & vbCrLf &
                        "対象ファイル：{1}",
                        fileName, displayPath)
                End If
                If hr = HResultDiskFull OrElse hr = HResultHandleDiskFull Then
                    Return "保存先ドライブの空き容量が不足しているため保存できませんでした。" & vbCrLf &
                           "不要なファイルを削除して空き容量を確保するか、別のドライブへ保存してください。" & vbCrLf & vbCrLf &
                           "対象パス：" & displayPath
                End If
                Return "ファイルの書き込み中にエラーが発生しました。" & vbCrLf &
                       "保存先ドライブの接続状態やファイルが他のアプリで使用中でないかご確認ください。" & vbCrLf & vbCrLf &
                       "対象ファイル：" & displayPath & vbCrLf &
                       "詳細：" & ioEx.Message
            End If

            ' Reached for non-IO exceptions and for a Nothing ex, which gives an empty detail.
            Return "ファイルの保存中に予期しないエラーが発生しました。" & vbCrLf & vbCrLf &
                   "対象ファイル：" & displayPath & vbCrLf &
                   "詳細：" & If(ex IsNot Nothing, ex.Message, String.Empty)
        End Function

        ''' <summary>クリップボード操作時の例外に対しユーザー向けメッセージを返す。他プロセスが排他利用中の場面を考慮する。</summary>
        Public Shared Function BuildClipboardErrorMessage(actionLabel As String, ex As Exception) As String
            ' Failures that surface as ExternalException, including its subclass COMException, are
            ' treated as another process holding the clipboard; any other exception reports its
            ' own message.
            If TypeOf ex Is ExternalException Then
                Return String.Format(
                    "他のアプリがクリップボードを使用中のため、{0}できませんでした。" & vbCrLf &
                    "少し待ってからもう一度お試しください。", actionLabel)
            End If
            Return String.Format(
                "クリップボードの{0}に失敗しました。" & vbCrLf &
                "詳細：{1}", actionLabel, If(ex IsNot Nothing, ex.Message, String.Empty))
        End Function

        ''' <summary>HTTPステータスコードに対応する日本語の状態説明文を返す（主要なもの）。</summary>
        Public Shared Function DescribeHttpStatus(statusCode As Integer, reasonPhrase As String) As String
            ' Only the listed codes get tailored text. For example, 410 with reasonPhrase "Gone"
            ' falls to Case Else and yields the generic sentence containing 410 and Gone; a
            ' Nothing reasonPhrase prints as empty.
            Select Case statusCode
                Case 400
                    Return "リクエスト形式エラー（HTTP 400）：URLが正しくない可能性があります。"
                Case 401
                    Return "認証が必要（HTTP 401）：ログインが必要なページのため取得できませんでした。"
                Case 403
                    Return "アクセス拒否（HTTP 403）：サイト側のアクセス制限またはボット対策により取得できませんでした。"
                Case 404
                    Return "ページ不存在（HTTP 404）：指定されたページが見つかりませんでした。"
                Case 408
                    Return "サーバータイムアウト（HTTP 408）：相手サーバーの応答が遅延しました。"
                Case 429
                    Return "アクセス制限（HTTP 429）：短時間にリクエストが集中したため一時的に制限されました。"
                ' The four listed 5xx codes share one message with the code substituted; other 5xx
                ' codes such as 501 go to Case Else.
                Case 500, 502, 503, 504
                    Return String.Format("サーバーエラー（HTTP {0}）：相手サイト側で一時的な障害またはメンテナンスが発生しています。", statusCode)
                Case Else
                    Return String.Format("HTTPステータス {0}（{1}）のためページを取得できませんでした。", statusCode, reasonPhrase)
            End Select
        End Function

        ''' <summary>
        ''' 通信例外を分類して、状態概要・ユーザー向けメッセージ・オフライン判定をまとめた
        ''' <see cref="NetworkErrorInfo"/>を返す。
        ''' </summary>
        Public Shared Function ClassifyNetworkException(ex As Exception) As NetworkErrorInfo
            ' Each branch sets all three fields and returns at once, so the first matching rule
            ' wins.
            Dim info As New NetworkErrorInfo()

            ' The OS-level check runs before any exception is inspected, so when the machine
            ' reports no network, every exception, of any type, is classified as offline.
            If Not IsNetworkAvailable() Then
                info.StatusText = "オフライン"
                info.UserMessage = "インターネットに接続されていません。Wi-FiやLAN接続を確認してください。"
                info.IsLikelyOffline = True
                Return info
            End If

            ' The search covers ex itself and then its InnerException chain, so a WebException
            ' wrapped in another exception is still found.
            Dim webEx As WebException = FindInnerException(Of WebException)(ex)
            If webEx IsNot Nothing Then
                ' WebException statuses not listed here fall through to the socket check and then
                ' to the generic message.
                Select Case webEx.Status
                    Case WebExceptionStatus.NameResolutionFailure
                        info.StatusText = "接続不可（DNS）"
                        info.UserMessage = "サーバー名を解決できませんでした。オフライン状態か、URLのドメインが誤っている可能性があります。"
                        info.IsLikelyOffline = True
                        Return info
                    Case WebExceptionStatus.ConnectFailure
                        info.StatusText = "接続失敗"
                        info.UserMessage = "相手サーバーへ接続できませんでした。ネットワーク接続やファイアウォール設定をご確認ください。"
                        info.IsLikelyOffline = True
                        Return info
                    ' SSL and timeout results set IsLikelyOffline to False and use StatusText
                    ' values absent from OfflineStatusTexts, so IsOfflineError never treats them
                    ' as offline.
                    Case WebExceptionStatus.TrustFailure, WebExceptionStatus.SecureChannelFailure
                        info.StatusText = "SSLエラー"
                        info.UserMessage = "SSL証明書の検証に失敗したため安全に接続できませんでした。"
                        info.IsLikelyOffline = False
                        Return info
                    Case WebExceptionStatus.Timeout
                        info.StatusText = "タイムアウト"
                        info.UserMessage = "相手サーバーからの応答が時間内に返ってきませんでした。"
                        info.IsLikelyOffline = False
                        Return info
                    Case WebExceptionStatus.ProxyNameResolutionFailure
                        info.StatusText = "プロキシエラー"
                        info.UserMessage = "プロキシサーバーに接続できませんでした。Windowsのネットワーク設定をご確認ください。"
                        info.IsLikelyOffline = True
                        Return info
                End Select
            End If

            ' Reached when no WebException was found or its status was unlisted; the chain is
            ' searched again, this time for a SocketException.
            Dim socketEx As SocketException = FindInnerException(Of SocketException)(ex)
            If socketEx IsNot Nothing Then
                Select Case socketEx.SocketErrorCode
                    ' These DNS-type socket errors reuse the DNS StatusText of the WebException
                    ' branch, so both map to the same entry in OfflineStatusTexts.
                    Case SocketError.HostNotFound, SocketError.TryAgain, SocketError.NoData
                        info.StatusText = "接続不可（DNS）"
                        info.UserMessage = "ドメインが見つかりませんでした。オフライン状態かURLに誤りがないか確認してください。"
                        info.IsLikelyOffline = True
                        Return info
                    Case SocketError.NetworkDown, SocketError.NetworkUnreachable, SocketError.HostUnreachable
                        info.StatusText = "オフライン"
                        info.UserMessage = "ネットワークへ到達できませんでした。インターネット接続をご確認ください。"
                        info.IsLikelyOffline = True
                        Return info
                    Case SocketError.ConnectionRefused
                        info.StatusText = "接続拒否"
                        info.UserMessage = "相手サーバーによって接続が拒否されました。"
                        info.IsLikelyOffline = False
                        Return info
                    Case SocketError.TimedOut
                        info.StatusText = "タイムアウト"
                        info.UserMessage = "接続がタイムアウトしました。"
                        info.IsLikelyOffline = False
                        Return info
                End Select
            End If

            ' Uses the immediate inner exception's message when there is one, otherwise
            ' ex.Message, and an empty string for a Nothing ex. For example, an inner message M
            ' produces 通信エラーが発生しました（M）。
            Dim baseMessage As String = If(ex IsNot Nothing AndAlso ex.InnerException IsNot Nothing, ex.InnerException.Message, If(ex IsNot Nothing, ex.Message, String.Empty))
            info.StatusText = "通信エラー"
            info.UserMessage = "通信エラーが発生しました（" & baseMessage & "）。"
            info.IsLikelyOffline = False
            Return info
        End Function

        ''' <summary>ClassifyNetworkException がオフラインの可能性が高いと判定する場合の状態概要。</summary>
        Private Shared ReadOnly OfflineStatusTexts As String() = {"オフライン", "接続不可（DNS）", "接続失敗", "プロキシエラー"}

        ''' <summary>
        ''' 取得に失敗したページのうち、HTTP応答がなく、その通信エラーがオフラインの可能性が高いと判定されたものかを返す。
        ''' </summary>
        Public Shared Function IsOfflineError(result As Models.SerpPageResult) As Boolean
            ' A result qualifies only if it failed and its HttpStatusCode is 0; a page that
            ' received any HTTP status, even an error, is never reported as offline.
            If result Is Nothing OrElse result.IsSuccess OrElse result.HttpStatusCode <> 0 Then Return False
            ' Matching is by exact string, so renaming a StatusText in ClassifyNetworkException
            ' without updating OfflineStatusTexts silently stops this check from matching it.
            Return OfflineStatusTexts.Contains(result.StatusText)
        End Function

        ''' <summary>例外とその内部例外をたどり、指定した型の最初の例外を返す。見つからなければ Nothing。</summary>
        Private Shared Function FindInnerException(Of T As Exception)(ex As Exception) As T
            ' Walks from ex through successive InnerException links and returns the first one that
            ' is a T; a Nothing ex returns Nothing at once.
            Dim current As Exception = ex
            While current IsNot Nothing
                Dim match As T = TryCast(current, T)
                If match IsNot Nothing Then Return match
                current = current.InnerException
            End While
            Return Nothing
        End Function

    End Class
End Namespace
