' Carries one URL taken from a search results page, with its rank, its title and a flag for Google
' redirect links.
Namespace Services

    ''' <summary>
    ''' 抽出された検索結果URL
    ''' </summary>
    Public Class ExtractedSerpUrl

        Public Property Rank As Integer

        Public Property Url As String = String.Empty

        Public Property Title As String = String.Empty

        Public Property IsGoogleRedirect As Boolean

    End Class

End Namespace
