Option Strict On
Option Explicit On

Namespace Services
    ''' <summary>
    ''' 通信エラーの分類結果を保持するデータクラス。状態概要・ユーザー向けメッセージ・オフライン判定をまとめる。
    ''' </summary>
    Public Class NetworkErrorInfo

        ''' <summary>ページ一覧の「状態」列などに表示する短い状態概要。</summary>
        Public Property StatusText As String = String.Empty

        ''' <summary>ユーザーにそのまま見せることができる説明文（日本語）。</summary>
        Public Property UserMessage As String = String.Empty

        ''' <summary>オフライン（ネットワーク未接続）状態と判定されたかどうか。</summary>
        Public Property IsLikelyOffline As Boolean

    End Class
End Namespace
