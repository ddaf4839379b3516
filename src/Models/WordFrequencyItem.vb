' One keyword row of frequency analysis: rank, category, total and in-heading occurrences, and how
' many successfully fetched sites contain the word, shown as text and as a percentage.
Namespace Models

    ''' <summary>
    ''' キーワード分析結果の1行ぶん
    ''' </summary>
    Public Class WordFrequencyItem

        Public Property Rank As Integer

        Public Property Word As String = String.Empty

        Public Property Category As String = String.Empty

        Public Property SiteCount As Integer

        Public Property TotalSuccessSites As Integer

        Public Property TotalOccurrences As Integer

        Public Property HeadingOccurrences As Integer

        Public ReadOnly Property SiteCoverageText As String
            Get
                Return $"{Me.SiteCount} / {Me.TotalSuccessSites} サイト"
            End Get
        End Property

        Public ReadOnly Property SiteCoveragePercent As Double
            Get
                If Me.TotalSuccessSites <= 0 Then
                    Return 0.0
                End If

                ' Rounded to one decimal, so 3 of 7 sites gives 42.857… → 42.9. A zero or negative
                ' total returns 0 instead of dividing.
                Return Math.Round(CDbl(Me.SiteCount) / CDbl(Me.TotalSuccessSites) * 100.0, 1)
            End Get
        End Property

    End Class

End Namespace
