''' <summary>Builds pages for the service tests; each heading is "level" & "text", e.g. "2Intro".</summary>
Public Module TestData
    Public Function Page(rank As Integer, ok As Boolean, body As String, ParamArray hs() As String) As SerpPageResult
        Dim p As New SerpPageResult With {.Rank = rank, .IsSuccess = ok, .BodyText = body, .Url = $"https://s{rank}.example/", .Domain = $"s{rank}.example", .PageTitle = $"Site{rank}"}
        For i = 0 To hs.Length - 1
            p.Headings.Add(New HeadingItem With {.Order = i + 1, .Level = CInt(hs(i).Substring(0, 1)), .Text = hs(i).Substring(1)})
        Next
        Return p
    End Function
End Module
