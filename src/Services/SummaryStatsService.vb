' Turns a list of scraped search-result pages into summary figures and into a flat list of tree
' nodes linked by parent id. Calculate counts successes and failures, then computes body, title,
' description, image and heading statistics over successful pages only, using CalculateMedian on a
' pre-sorted list. BuildHeadingTreeNodes gives each page a root node and nests its headings
' beneath it by level, drawing every id from one shared counter so ids stay unique across pages.
Imports SerpHeadingAnalyzer.Models

Namespace Services
Public NotInheritable Class SummaryStatsService

    Private Sub New()
    End Sub

    Public Shared Function Calculate(results As IReadOnlyList(Of SerpPageResult)) As SerpSummaryStats
        Dim summary As New SerpSummaryStats()
        ' Null or empty input returns a summary with every field at its default instead of
        ' throwing.
        If results Is Nothing OrElse results.Count = 0 Then
            Return summary
        End If

        summary.TotalTargets = results.Count

        ' Null entries are dropped here but still counted in TotalTargets, so they land in
        ' FailedCount.
        Dim successful = results.Where(Function(r) r IsNot Nothing AndAlso r.IsSuccess).ToList()
        summary.SuccessCount = successful.Count
        summary.FailedCount = summary.TotalTargets - summary.SuccessCount

        ' Returns early because Average on an empty sequence throws.
        If successful.Count = 0 Then
            Return summary
        End If

        ' Sorted ascending so the median can index directly and First and Last give the minimum
        ' and maximum.
        Dim bodyChars = successful.Select(Function(r) r.BodyCharCount).OrderBy(Function(c) c).ToList()
        summary.AverageBodyChars = CInt(Math.Round(bodyChars.Average()))
        summary.MedianBodyChars = CalculateMedian(bodyChars)
        summary.MinBodyChars = bodyChars.First()
        summary.MaxBodyChars = bodyChars.Last()

        summary.AverageTitleChars = CInt(Math.Round(successful.Average(Function(r) r.TitleCharCount)))
        summary.AverageDescriptionChars = CInt(Math.Round(successful.Average(Function(r) r.DescriptionCharCount)))
        summary.AverageImageCount = Math.Round(successful.Average(Function(r) r.ImageCount), 1)
        summary.AverageH2Count = Math.Round(successful.Average(Function(r) r.H2Count), 1)
        summary.AverageH3Count = Math.Round(successful.Average(Function(r) r.H3Count), 1)

        Return summary
    End Function

    ''' <summary>
    ''' Expects ascending input; for an even count it averages the two middle values, and
    ''' Math.Round's default rounding sends a tie to the even integer, e.g. 1,2,3,4 gives mid 2,
    ''' (2+3)/2 = 2.5, result 2.
    ''' </summary>
    Private Shared Function CalculateMedian(sortedValues As List(Of Integer)) As Integer
        Dim count = sortedValues.Count
        If count = 0 Then Return 0

        Dim mid = count \ 2
        If count Mod 2 = 1 Then
            Return sortedValues(mid)
        Else
            Return CInt(Math.Round((CDbl(sortedValues(mid - 1)) + CDbl(sortedValues(mid))) / 2))
        End If
    End Function

    Public Shared Function BuildHeadingTreeNodes(results As IReadOnlyList(Of SerpPageResult)) As List(Of HeadingTreeNode)
        Dim nodes As New List(Of HeadingTreeNode)()
        If results Is Nothing Then Return nodes

        ' Ids start at 1 because ParentId 0 marks a page's root node.
        Dim nextId As Integer = 1
        For Each r As SerpPageResult In results
            If r Is Nothing Then Continue For

            Dim pageNodeId As Integer = nextId
            nextId += 1

            Dim rootText As String = If(r.IsSuccess,
                $"{r.DisplayTitle}（本文 {r.BodyCharCount:N0}文字 / 見出し {r.TotalHeadingCount}件）",
                $"{r.DisplayTitle}（{r.StatusText}）")

            nodes.Add(New HeadingTreeNode() With {
                .NodeId = pageNodeId,
                .ParentId = 0,
                .Rank = r.Rank,
                .TagLabel = $"{r.Rank}位",
                .HeadingText = rootText,
                .CharCount = r.BodyCharCount,
                .Domain = r.Domain,
                .Url = r.Url
            })

            ' Failed pages keep only their root node.
            If Not r.IsSuccess Then Continue For

            ' Holds the most recent H1 node, or the page node when no H1 has appeared yet.
            Dim lastH1Id As Integer = pageNodeId
            ' Reset for each page so headings never attach to another page's nodes; an H3 or
            ' deeper heading before any H1 or H2 falls back to the page node.
            Dim lastH1OrH2Id As Integer = pageNodeId

            For Each heading As HeadingItem In r.Headings
                Dim nodeId As Integer = nextId
                nextId += 1

                Dim parentId As Integer
                Select Case heading.Level
                    Case 1
                        parentId = pageNodeId
                        lastH1Id = nodeId
                        lastH1OrH2Id = nodeId
                    Case 2
                        parentId = If(lastH1Id <> pageNodeId, lastH1Id, pageNodeId)
                        lastH1OrH2Id = nodeId
                    Case Else
                        parentId = If(lastH1OrH2Id <> pageNodeId, lastH1OrH2Id, lastH1Id)
                End Select

                nodes.Add(New HeadingTreeNode() With {
                    .NodeId = nodeId,
                    .ParentId = parentId,
                    .Rank = r.Rank,
                    .TagLabel = heading.TagName,
                    .HeadingText = heading.Text,
                    .CharCount = heading.CharCount,
                    .Domain = r.Domain,
                    .Url = r.Url
                })
            Next
        Next

        Return nodes
    End Function

End Class
End Namespace
