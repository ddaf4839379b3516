' Carries what ParseScriptResult reads from the extraction script's JSON: the page URL, a CAPTCHA
' flag and the ranked links, with strings and Items initialised so readers need no null checks.
Imports System.Collections.Generic

Namespace Services

    ''' <summary>
    ''' SERP画面のJavaScript抽出結果を保持するDTO。
    ''' </summary>
    Public Class SerpExtractionResponse

        ''' <summary>抽出時点のSERP画面URL。</summary>
        Public Property CurrentUrl As String = String.Empty

        ''' <summary>CAPTCHA画面である場合にTrue。</summary>
        Public Property IsCaptcha As Boolean

        ''' <summary>抽出された順位付きURL一覧。</summary>
        Public Property Items As List(Of ExtractedSerpUrl) = New List(Of ExtractedSerpUrl)()

        Public Property Notice As String = String.Empty

    End Class

End Namespace
