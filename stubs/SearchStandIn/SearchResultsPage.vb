' Stand-in for Google's search pages: finds the local sites in pages/ that hold every word of a query
' and writes the results page in Google's markup (#search holding the ad block #tads and the organic
' list #rso, each result an a[href] around its h3 title), which the program's extraction script reads.
Imports System.Text.RegularExpressions

Module SearchResultsPage

    Class PageMatch
        Public FileName As String
        Public Title As String
        Public Description As String
        Public Occurrences As Integer
    End Class

    ' Words are split on white space (full-width included) and matched case-insensitively in the
    ' page's visible text; a page must hold them all. Most occurrences first, then by file name.
    Function FindPages(pagesFolder As String, query As String) As List(Of PageMatch)
        Dim words = query.Split(CType(Nothing, Char()), StringSplitOptions.RemoveEmptyEntries)
        Dim found As New List(Of PageMatch)()
        If words.Length = 0 OrElse Not Directory.Exists(pagesFolder) Then Return found
        For Each pageFile In Directory.GetFiles(pagesFolder, "*.html")
            Dim html = File.ReadAllText(pageFile, Encoding.UTF8)
            Dim text = VisibleText(html)
            Dim total = 0
            For Each word In words
                Dim count = CountOccurrences(text, word)
                If count = 0 Then
                    total = 0
                    Exit For
                End If
                total += count
            Next
            If total > 0 Then
                found.Add(New PageMatch With {
                    .FileName = Path.GetFileName(pageFile),
                    .Title = FirstMatch(html, "<title[^>]*>(.*?)</title>"),
                    .Description = FirstMatch(html, "<meta\s+name=[""']description[""']\s+content=[""']([^""']*)[""']"),
                    .Occurrences = total})
            End If
        Next
        Return found.OrderByDescending(Function(m) m.Occurrences).ThenBy(Function(m) m.FileName, StringComparer.Ordinal).ToList()
    End Function

    ' The second organic result (or the only one) is linked through /url?q=, as Google sometimes does.
    Function Build(query As String, matches As List(Of PageMatch), httpPort As Integer) As String
        Dim q = Encode(query)
        Dim siteRoot = $"http://127.0.0.1:{httpPort}/"
        Dim page As New StringBuilder()
        page.Append("<!DOCTYPE html><html lang=""ja""><head><meta charset=""utf-8""><title>").Append(q).Append(" - Google 検索</title>")
        page.Append("<style>body{font-family:sans-serif;margin:0;color:#202124}form{padding:20px 28px;border-bottom:1px solid #ebebeb}")
        page.Append("form b{font-size:24px;color:#4285f4;margin-right:16px}form input{width:440px;padding:8px 12px;border:1px solid #dfe1e5;border-radius:20px}")
        page.Append("#center_col{margin:0 0 40px 150px;max-width:650px}#result-stats,cite,.VwiC3b{color:#4d5156;font-size:14px;font-style:normal}")
        page.Append(".g{margin:24px 0}.g a{text-decoration:none}h3{color:#1a0dab;font-size:20px;font-weight:normal;margin:4px 0}</style></head><body>")
        page.Append("<form action=""/search"" method=""get"" role=""search""><b>Google</b><input type=""text"" name=""q"" value=""").Append(q).Append("""></form>")
        page.Append("<div id=""center_col""><div id=""result-stats"">約 ").Append(matches.Count).Append(" 件</div><div id=""search"">")
        If matches.Count > 0 Then
            page.Append("<div id=""tads"" aria-label=""広告""><div class=""uEierd""><div class=""g""><div><span>スポンサー</span></div>")
            page.Append("<div><a href=""").Append(siteRoot).Append("""><h3>").Append(q).Append(" なら専門ストアへ｜送料無料</h3><br><cite>")
            page.Append(siteRoot).Append("</cite></a></div><div class=""VwiC3b"">").Append(q).Append(" の人気アイテムをまとめてチェック。</div></div></div></div>")
        End If
        page.Append("<div id=""rso"">")
        For i = 0 To matches.Count - 1
            Dim target = siteRoot & Uri.EscapeDataString(matches(i).FileName)
            Dim href = If(i = Math.Min(1, matches.Count - 1), "/url?q=" & Uri.EscapeDataString(target) & "&sa=U", target)
            page.Append("<div class=""g""><div><a href=""").Append(Encode(href)).Append("""><h3>")
            page.Append(Encode(matches(i).Title)).Append("</h3><br><cite>").Append(Encode(target))
            page.Append("</cite></a></div><div class=""VwiC3b"">").Append(Encode(matches(i).Description)).Append("</div></div>")
        Next
        If matches.Count = 0 Then
            page.Append("<div><p>「").Append(q).Append("」に一致する情報は見つかりませんでした。</p></div>")
        End If
        page.Append("</div></div><div id=""foot"">日本</div></div></body></html>")
        Return page.ToString()
    End Function

    ' The list of the local sites, answered at "/" of the HTTP side (the ad links there).
    Function BuildIndex(pagesFolder As String) As String
        Dim page As New StringBuilder("<!DOCTYPE html><html lang=""ja""><head><meta charset=""utf-8""><title>ローカルサイト一覧</title></head><body><h1>ローカルサイト一覧</h1><ul>")
        If Directory.Exists(pagesFolder) Then
            For Each pageFile In Directory.GetFiles(pagesFolder, "*.html").OrderBy(Function(f) f, StringComparer.Ordinal)
                Dim name = Path.GetFileName(pageFile)
                Dim title = FirstMatch(File.ReadAllText(pageFile, Encoding.UTF8), "<title[^>]*>(.*?)</title>")
                page.Append("<li><a href=""").Append(Uri.EscapeDataString(name)).Append(""">").Append(Encode(title)).Append("</a></li>")
            Next
        End If
        Return page.Append("</ul></body></html>").ToString()
    End Function

    ' Escapes only the markup characters, so the Japanese text stays as it is.
    Private Function Encode(text As String) As String
        Return text.Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;").Replace("""", "&quot;")
    End Function

    Private Function VisibleText(html As String) As String
        Dim text = Regex.Replace(html, "<(script|style)\b.*?</\1>|<!--.*?-->", " ", RegexOptions.Singleline Or RegexOptions.IgnoreCase)
        Return WebUtility.HtmlDecode(Regex.Replace(text, "<[^>]*>", " "))
    End Function

    Private Function CountOccurrences(text As String, word As String) As Integer
        Dim count = 0
        Dim index = text.IndexOf(word, StringComparison.OrdinalIgnoreCase)
        Do While index >= 0
            count += 1
            index = text.IndexOf(word, index + word.Length, StringComparison.OrdinalIgnoreCase)
        Loop
        Return count
    End Function

    Private Function FirstMatch(html As String, pattern As String) As String
        Dim found = Regex.Match(html, pattern, RegexOptions.Singleline Or RegexOptions.IgnoreCase)
        Return If(found.Success, WebUtility.HtmlDecode(found.Groups(1).Value).Trim(), String.Empty)
    End Function

End Module
