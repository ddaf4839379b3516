' Aggregate figures across all analysed sites: success and failure counts, and the average,
' median, minimum and maximum body length. Per-site averages cover title and description length as
' integers, and image, H2 and H3 counts as doubles.
Namespace Models

    ''' <summary>
    ''' 全体統計
    ''' </summary>
    Public Class SerpSummaryStats

        Public Property TotalTargets As Integer

        Public Property SuccessCount As Integer

        Public Property FailedCount As Integer

        Public Property AverageBodyChars As Integer

        Public Property MedianBodyChars As Integer

        Public Property MinBodyChars As Integer

        Public Property MaxBodyChars As Integer

        Public Property AverageTitleChars As Integer

        Public Property AverageDescriptionChars As Integer

        Public Property AverageImageCount As Double

        Public Property AverageH2Count As Double

        Public Property AverageH3Count As Double

    End Class

End Namespace
