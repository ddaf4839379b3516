Namespace Models

    ''' <summary>
    ''' ユーザー設定
    ''' </summary>
    Public Class UserAppSettings

        ''' <summary>
        ''' ウィンドウ位置・サイズを復元すべきか
        ''' </summary>
        Public Property HasWindowBounds As Boolean

        ''' <summary>
        ''' ウィンドウ左座標
        ''' </summary>
        Public Property WindowX As Integer

        ''' <summary>
        ''' ウィンドウ上座標
        ''' </summary>
        Public Property WindowY As Integer

        ''' <summary>
        ''' ウィンドウ幅
        ''' </summary>
        Public Property WindowWidth As Integer = 1020

        ''' <summary>
        ''' ウィンドウ高さ
        ''' </summary>
        Public Property WindowHeight As Integer = 760

        ''' <summary>
        ''' 最大化状態か
        ''' </summary>
        Public Property IsMaximized As Boolean

        ''' <summary>
        ''' 保存時のDPI
        ''' </summary>
        Public Property WindowDpi As Integer

        ''' <summary>
        ''' 左右分割比率
        ''' </summary>
        Public Property SplitterRatio As Double = 0.42

        ''' <summary>
        ''' 最後に開いた保存先フォルダ
        ''' </summary>
        Public Property LastSaveDirectory As String = String.Empty

        ''' <summary>
        ''' 上位件数の選択インデックス
        ''' </summary>
        Public Property LastTopCountIndex As Integer = 1

        ''' <summary>
        ''' ソースタブの選択インデックス
        ''' </summary>
        Public Property LastSourceTabIndex As Integer = 0

        ''' <summary>
        ''' アウトライン出力形式の選択インデックス
        ''' </summary>
        Public Property LastOutlineFormatIndex As Integer = 0

        Public Property ExcludeSearchQuery As Boolean = False

        ''' <summary>
        ''' No range is enforced here, so zero or negative values reach callers as stored.
        ''' </summary>
        Public Property RequestTimeoutSeconds As Integer = 15

        ''' <summary>
        ''' Defaults to four parallel requests and is not checked against zero or negatives here.
        ''' </summary>
        Public Property MaxConcurrency As Integer = 4

        ''' <summary>
        ''' Milliseconds, default 0; like the other request settings, it is not range-checked here.
        ''' </summary>
        Public Property RequestIntervalMs As Integer = 0

        ''' <summary>
        ''' キーワード分析から除外するドメイン一覧
        ''' </summary>
        Public Property ExcludedDomains As New List(Of String)()

        ''' <summary>
        ''' キーワード分析から除外するユーザー補足キーワード一覧
        ''' </summary>
        Public Property CustomExcludedWords As New List(Of String)()

        ''' <summary>
        ''' 最後に選ばれた上位件数から実数を返す
        ''' </summary>
        Public Function GetMaxAnalyzeCount() As Integer
            ' Index 0 means top 5, and any other index, including out-of-range values, means top
            ' 10, so the default index 1 yields 10.
            Select Case Me.LastTopCountIndex
                Case 0
                    Return 5
                Case Else
                    Return 10
            End Select
        End Function

    End Class

End Namespace
