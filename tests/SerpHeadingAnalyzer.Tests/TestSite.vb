''' <summary>
''' Three short Japanese article pages on a LocalHttpServer (/a, /b, /c), sharing words and H2 topics so that
''' every result tab has something to show; any other path answers 404.
''' </summary>
Public NotInheritable Class TestSite
    ''' <summary>
    ''' Keyed by the request's absolute path, so a query string does not change which page is
    ''' served.
    ''' </summary>
    Private Shared ReadOnly Pages As New Dictionary(Of String, String) From {
        {"/a", Page("コーヒーの淹れ方入門", "ハンドドリップでコーヒーを淹れる基本", "ハンドドリップの基本",
                    {"必要な道具とコーヒー豆", "お湯の温度と蒸らし", "コーヒー豆の挽き方"})},
        {"/b", Page("おいしいコーヒーの淹れ方", "コーヒー豆とお湯の温度で味が変わる", "コーヒーの淹れ方",
                    {"コーヒー豆の選び方", "お湯の温度のコツ", "ドリップの手順"})},
        {"/c", Page("ドリップコーヒーのコツ", "ドリップで失敗しないコーヒー豆の使い方", "ドリップのコツ",
                    {"コーヒー豆の量", "お湯の温度と時間", "よくある失敗"})}
    }

    Private Shared Function Page(title As String, description As String, h1 As String, h2s As String()) As String
        ' Each H2 is followed by a paragraph and an H3 numbered from 1, so every page has three H2
        ' and three H3 headings that share coffee words.
        Dim body = String.Join("", h2s.Select(Function(h, i) $"<h2>{h}</h2><p>{h}について、コーヒー豆とお湯の温度を中心に説明します。</p><h3>{h}のポイント{i + 1}</h3><p>ドリップの手順を守ると味が安定します。</p>"))
        ' Besides the headings, each page has one image, a description paragraph and a script
        ' block whose text is not part of the article.
        Return $"<html><head><meta charset=""utf-8""><title>{title}</title><meta name=""description"" content=""{description}""></head>" &
               $"<body><h1>{h1}</h1><img src=""x.png""><p>{description}。</p>{body}<script>var hidden = 'スクリプト';</script></body></html>"
    End Function

    Public Shared Function Start() As LocalHttpServer
        ' The handler works synchronously and returns an already completed task; unknown paths get
        ' a plain-text 404.
        Return New LocalHttpServer(Function(context)
                                       Dim html As String = Nothing
                                       If Pages.TryGetValue(context.Request.Url.AbsolutePath, html) Then
                                           LocalHttpServer.ReplyHtml(context, html)
                                       Else
                                           LocalHttpServer.Reply(context, 404, "text/plain", Text.Encoding.UTF8.GetBytes("not found"))
                                       End If
                                       Return Task.CompletedTask
                                   End Function)
    End Function
End Class
